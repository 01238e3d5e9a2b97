Imports System.Configuration
Imports System.Data
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    Public Class CDBUtil
        Public Function EstablishConnection() As MySqlConnection
            Dim objCnn As New MySqlConnection(ConfigurationManager.ConnectionStrings("Inventory").ConnectionString)
            objCnn.Open()
            Return objCnn
        End Function

        Public Function List(ByVal strSQL As String, ByVal objCnn As MySqlConnection) As DataTable
            Dim dt As New DataTable
            Using objAdapter As New MySqlDataAdapter(strSQL, objCnn)
                objAdapter.Fill(dt)
            End Using
            Return dt
        End Function
    End Class
End Namespace
