Namespace Cylaza.Sysatro.CAS.Domain

    ' The print tables of a template (GenFunction.GetPrintTable); empty when there is no template.
    Public Class PrintTableList

        Public Property PrintTables As New List(Of PrintTable)

        ' The table with that key (e.g. "[DivDocPanel]"), or Nothing when the template has none.
        Public Function GetPrintTable(ByVal key As String) As PrintTable
            For Each oTable As PrintTable In PrintTables
                If oTable.Key = key Then
                    Return oTable
                End If
            Next
            Return Nothing
        End Function

    End Class

End Namespace
