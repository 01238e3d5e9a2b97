Imports MySql.Data.MySqlClient

Namespace ClsWebInventory
    Public Class Shop_Data
        Public ShopID As Integer
        Public ShopName As String
    End Class

    Public Class Shops
        ' Fills objShopList with the shops (inventories) that the staff role may work in.
        Public Shared Function InventoryDefault(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer, ByVal objShopList As List(Of Shop_Data), ByRef strError As String) As Boolean
            Try
                Dim cmd As New MySqlCommand("select s.shopid, s.shopname from shop_data s inner join staffroleaccessshop a on a.shopid=s.shopid where a.staffroleid=@staffRoleID order by s.shopid", objCnn)
                cmd.Parameters.AddWithValue("@staffRoleID", staffRoleID)
                Using reader As MySqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        objShopList.Add(New Shop_Data With {.ShopID = reader.GetInt32(0), .ShopName = reader.GetString(1)})
                    End While
                End Using
                Return True
            Catch ex As MySqlException
                strError = ex.Message
                Return False
            End Try
        End Function
    End Class

    Public Class Document_Data
    End Class

    Public Class DocumentTemplate_Data
    End Class
End Namespace

Namespace pRoMiSeLanguage
    Public Class Language_Data
    End Class
End Namespace
