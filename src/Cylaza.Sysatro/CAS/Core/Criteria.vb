Namespace Cylaza.Sysatro.CAS.Core

    ' Conditions a BLL adds to the WHERE of its query, each as "column operator @pN".
    Public Class Criteria

        Private ReadOnly _entries As New List(Of String())

        Public Sub Add(ByVal field As String, ByVal op As String, ByVal value As String, ByVal andOr As String)
            _entries.Add(New String() {field, op, value})
        End Sub

        Public Sub Clear()
            _entries.Clear()
        End Sub

        ' The entries as " AND column op @pN" for a query; columns maps the criteria's field names
        ' (e.g. DoCode) to the query's columns, and each value is appended to args.
        Public Function ToSql(ByVal columns As Dictionary(Of String, String), ByVal args As List(Of Object)) As String
            Dim sql As New System.Text.StringBuilder()
            For Each e As String() In _entries
                sql.Append(" AND " & columns(e(0)) & " " & e(1) & " @p" & args.Count)
                args.Add(e(2))
            Next
            Return sql.ToString()
        End Function

    End Class

End Namespace
