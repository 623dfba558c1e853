Imports System.Configuration
Imports System.Data
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Opens the PostgreSQL connection named by the "CareDesk" connection string
    ''' (Web.config), or by the CAREDESK_DB environment variable where it is set.
    ''' </summary>
    Friend Module DataAccess
        Friend Function ConnectionString() As String
            Dim sConnection As String = Environment.GetEnvironmentVariable("CAREDESK_DB")
            If String.IsNullOrEmpty(sConnection) Then
                sConnection = ConfigurationManager.ConnectionStrings("CareDesk").ConnectionString
            End If
            Return sConnection
        End Function

        ''' <summary>
        ''' Runs a query and returns its rows; parameters are given as name, value pairs.
        ''' </summary>
        Friend Function GetDataTable(ByVal sSql As String, ByVal ParamArray parameters() As Object) As DataTable
            Dim dt As New DataTable
            Using con As New NpgsqlConnection(ConnectionString())
                Using cmd As New NpgsqlCommand(sSql, con)
                    For i As Integer = 0 To parameters.Length - 1 Step 2
                        cmd.Parameters.AddWithValue(CStr(parameters(i)), If(parameters(i + 1), DBNull.Value))
                    Next
                    con.Open()
                    Using reader As NpgsqlDataReader = cmd.ExecuteReader()
                        dt.Load(reader)
                    End Using
                End Using
            End Using
            Return dt
        End Function
    End Module
End Namespace
