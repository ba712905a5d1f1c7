' Holds one column of a print table, parsed from a template line by GenFunction.GetPrintTable.
Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PrintField

        Public Property Id As String
        Public Property Title As String
        ''' <summary>
        ''' In the tests, a third part of N gives False and a missing one gives True.
        ''' </summary>
        Public Property Visible As Boolean
        Public Property HeaderStyle As String
        Public Property ItemStyle As String

    End Class

End Namespace
