Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PrintTableList

        Public Property PrintTables As New List(Of PrintTable)

        Public Function GetPrintTable(ByVal key As String) As PrintTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
