Imports System.Configuration
Imports Npgsql

Namespace Datamate.Mediware.CAS.Core
    Friend Module DataAccess
        ''' <summary>
        ''' Runs strSql with the given parameters against the connection string named "HMS" and
        ''' returns every row it yields; the connection, command and adapter are all disposed before
        ''' the table is returned.
        ''' </summary>
        Function GetDataTable(ByVal strSql As String, ByVal ParamArray objParameters() As NpgsqlParameter) As DataTable
            Dim dt As New DataTable
            Using objConnection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("HMS").ConnectionString)
                Using objCommand As New NpgsqlCommand(strSql, objConnection)
                    objCommand.Parameters.AddRange(objParameters)
                    Using objAdapter As New NpgsqlDataAdapter(objCommand)
                        ' Fill opens the still-closed connection itself and closes it again
                        ' afterwards.
                        objAdapter.Fill(dt)
                    End Using
                End Using
            End Using
            Return dt
        End Function
    End Module
End Namespace
