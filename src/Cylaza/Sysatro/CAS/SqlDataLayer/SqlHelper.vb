Imports Npgsql

Namespace Cylaza.Sysatro.CAS.SqlDataLayer

    Public Class SqlHelper

        ' Runs a query on the database named in Web.config; Values(i) is passed as parameter @p<i>.
        Public Function GetDataTable(ByVal StrSQL As String, ByVal ParamArray Values() As Object) As DataTable
            Dim DT As New DataTable
            Using Con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
                Using Cmd As New NpgsqlCommand(StrSQL, Con)
                    For i As Integer = 0 To Values.Length - 1
                        ' Names run p0, p1, … in argument order to match @p0, @p1 in the SQL;
                        ' AddWithValue infers each type from its value.
                        Cmd.Parameters.AddWithValue("p" & i, Values(i))
                    Next
                    Using DA As New NpgsqlDataAdapter(Cmd)
                        ' Fill opens and closes the connection itself; the Using blocks dispose
                        ' command and connection even when the query throws, and the exception
                        ' reaches the caller.
                        DA.Fill(DT)
                    End Using
                End Using
            End Using
            Return DT
        End Function

    End Class

End Namespace
