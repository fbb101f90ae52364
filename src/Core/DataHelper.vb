Imports Npgsql

Namespace Datamate.Mediware.CAS.Core
    Public Class DataHelper
        'Runs the query on the EMR database with Values as its parameters @p0, @p1, ... and returns its rows.
        Public Shared Function GetDataTable(ByVal Sql As String, ByVal ParamArray Values() As Object) As DataTable
            Dim dtResult As New DataTable
            Using oConnection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("EMR").ConnectionString)
                Using oCommand As New NpgsqlCommand(Sql, oConnection)
                    For i As Integer = 0 To Values.Length - 1
                        oCommand.Parameters.AddWithValue("p" & i, If(Values(i), DBNull.Value))
                    Next
                    Using oAdapter As New NpgsqlDataAdapter(oCommand)
                        oAdapter.Fill(dtResult)
                    End Using
                End Using
            End Using
            Return dtResult
        End Function
    End Class
End Namespace
