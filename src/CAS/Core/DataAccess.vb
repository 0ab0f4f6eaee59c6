Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Core

    ' Runs queries against the database named by the CAS connection string in Web.config.
    Public Class DataAccess

        ' Fills a table from strSql, every value passed as a parameter.
        Public Shared Function GetDataTable(ByVal strSql As String, ByVal ParamArray arrParams() As NpgsqlParameter) As DataTable
            Dim dtData As New DataTable
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
                Using da As New NpgsqlDataAdapter(strSql, conn)
                    da.SelectCommand.Parameters.AddRange(arrParams)
                    da.Fill(dtData)
                End Using
            End Using
            Return dtData
        End Function

    End Class

End Namespace
