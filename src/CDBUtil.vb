Imports System.Configuration
Imports System.Data
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    Public Class CDBUtil
        ''' <summary>
        ''' Opens a new connection from the "Inventory" connection string and returns it already
        ''' open; nothing here closes it, so the caller must close or dispose it.
        ''' </summary>
        Public Function EstablishConnection() As MySqlConnection
            Dim objCnn As New MySqlConnection(ConfigurationManager.ConnectionStrings("Inventory").ConnectionString)
            objCnn.Open()
            Return objCnn
        End Function

        ''' <summary>
        ''' Fill opens and closes the connection itself when it is closed and leaves it open when it
        ''' is already open; the adapter is disposed after filling, but the connection is not.
        ''' </summary>
        Public Function List(ByVal strSQL As String, ByVal objCnn As MySqlConnection) As DataTable
            Dim dt As New DataTable
            Using objAdapter As New MySqlDataAdapter(strSQL, objCnn)
                objAdapter.Fill(dt)
            End Using
            Return dt
        End Function

        ' Runs the SQL with its parameters and adds an item a row to the list; False with the message in strError on a database error.
        Public Function ReadInto(Of T)(ByVal strSQL As String, ByVal objCnn As MySqlConnection, ByVal list As List(Of T), ByVal toItem As Func(Of MySqlDataReader, T), ByRef strError As String, ByVal ParamArray params() As MySqlParameter) As Boolean
            ' Only MySqlException is caught, so an exception thrown inside toItem, such as a
            ' failed cast, reaches the caller; items added before any failure stay in the list.
            Try
                Dim cmd As New MySqlCommand(strSQL, objCnn)
                cmd.Parameters.AddRange(params)
                Using reader As MySqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        list.Add(toItem(reader))
                    End While
                End Using
                Return True
            Catch ex As MySqlException
                strError = ex.Message
                Return False
            End Try
        End Function
    End Class
End Namespace
