Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' Runs one parameterised query on the hospital database (connection string "EMR" in
    ''' web.config). The values are bound in order to @p0, @p1, ... of the SQL text.
    ''' </summary>
    Friend Module Database
        Friend Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            Using da As New NpgsqlDataAdapter(sql, ConfigurationManager.ConnectionStrings("EMR").ConnectionString)
                For i As Integer = 0 To values.Length - 1
                    da.SelectCommand.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
                Next
                da.Fill(dt)
            End Using
            Return dt
        End Function
    End Module
End Namespace
