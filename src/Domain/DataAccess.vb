Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Domain

    '''<summary>
    '''The hospital database (PostgreSQL, connection string "CAS" in Web.config). A query's parameters @p0, @p1, ...
    '''take the values that follow it, in order; Nothing is NULL.
    '''</summary>
    Friend Module DataAccess

        Friend Function NewConnection() As NpgsqlConnection
            Return New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
        End Function

        Friend Function NewCommand(ByVal con As NpgsqlConnection, ByVal sql As String, ByVal values As Object()) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, con)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" + i.ToString(), If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        Friend Function GetTable(ByVal sql As String, ByVal ParamArray values As Object()) As DataTable
            Dim dt As New DataTable()
            Using con As NpgsqlConnection = NewConnection()
                Using da As New NpgsqlDataAdapter(NewCommand(con, sql, values))
                    da.Fill(dt)
                End Using
            End Using
            Return dt
        End Function

    End Module

End Namespace
