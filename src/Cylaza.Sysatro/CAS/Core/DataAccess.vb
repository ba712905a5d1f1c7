Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Core

    ' The connection plumbing the BLLs share: the "EMR" connection string of web.config,
    ' parameterized queries whose values are @p0, @p1, ... in the order given. A failing query is
    ' logged through GenFunction.AddToLogFile and thrown on to the BLL's caller.
    Public Class DataAccess

        ''' <summary>
        ''' Each call opens a new connection. The caller owns it and must dispose it; GetDataTable
        ''' and ExecuteNonQuery do this through Using.
        ''' </summary>
        Public Shared Function OpenConnection() As NpgsqlConnection
            Dim con As New NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("EMR").ConnectionString)
            con.Open()
            Return con
        End Function

        Private Shared Function NewCommand(ByVal con As NpgsqlConnection, ByVal sql As String, ByVal args() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, con)
            For i As Integer = 0 To args.Length - 1
                ' Arguments are bound by position as p0, p1, and so on, so the index must match
                ' the @pN placeholders. A Nothing argument becomes DBNull, which the query sees as
                ' SQL NULL. For example, args ("5", Nothing) bind @p0 = '5' and @p1 = NULL.
                cmd.Parameters.AddWithValue("p" & i, If(args(i), DBNull.Value))
            Next
            Return cmd
        End Function

        Public Shared Function GetDataTable(ByVal sql As String, ParamArray args() As Object) As DataTable
            Dim dt As New DataTable()
            Try
                ' The connection and the adapter are both disposed when the block ends, even when
                ' Fill throws.
                Using con As NpgsqlConnection = OpenConnection(), da As New NpgsqlDataAdapter(NewCommand(con, sql, args))
                    da.Fill(dt)
                End Using
            Catch ex As Exception
                Log(sql, ex)
                ' A bare Throw keeps the original stack trace after logging, so the BLL's caller
                ' sees the provider's exception.
                Throw
            End Try
            Return dt
        End Function

        Public Shared Function ExecuteNonQuery(ByVal sql As String, ParamArray args() As Object) As Integer
            Try
                Using con As NpgsqlConnection = OpenConnection(), cmd As NpgsqlCommand = NewCommand(con, sql, args)
                    ' Returns the affected row count; callers treat a count above 0 as success.
                    Return cmd.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                Log(sql, ex)
                Throw
            End Try
        End Function

        Private Shared Sub Log(ByVal sql As String, ByVal ex As Exception)
            Dim objGen As New Domain.GenFunction
            ' The module name and user name are passed as empty strings.
            objGen.AddToLogFile("Method : DataAccess, Query: " & sql & ", Exception: " & ex.Message, ex, "", "")
        End Sub

    End Class

End Namespace
