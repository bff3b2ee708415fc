Imports System.Configuration
Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' The database helpers that the BLL classes share. The connection string is the "CAS" entry of
    ''' Web.config; every value reaches the SQL as a parameter.
    ''' </summary>
    Public Class ClassDbFunctions

        Public Function GetConnection() As MySqlConnection
            Return New MySqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
        End Function

        ''' <summary>
        ''' Runs a query and returns its rows. The table keeps its columns when no row matches.
        ''' </summary>
        Public Function GetDataTable(ByVal sSql As String, ByVal ParamArray oParams() As MySqlParameter) As DataTable
            Dim dt As New DataTable
            Using con As MySqlConnection = GetConnection()
                Using cmd As New MySqlCommand(sSql, con)
                    cmd.Parameters.AddRange(oParams)
                    Using da As New MySqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                End Using
            End Using
            Return dt
        End Function

    End Class

End Namespace
