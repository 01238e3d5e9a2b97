Imports MySql.Data.MySqlClient

Namespace ClsWebInventory
    ''' <summary>
    ''' One shop row, filled by Shops.InventoryDefault.
    ''' </summary>
    Public Class Shop_Data
        Public ShopID As Integer
        Public ShopName As String
    End Class

    Public Class Shops
        ' Fills objShopList with the shops (inventories) that the staff role may work in.
        Public Shared Function InventoryDefault(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer, ByVal objShopList As List(Of Shop_Data), ByRef strError As String) As Boolean
            ' The inner join keeps only shops with an access row for the role, so a role with none
            ' still returns True with an empty list; two access rows for one shop would list it
            ' twice.
            Return objDB.ReadInto("select s.shopid, s.shopname from shop_data s inner join staffroleaccessshop a on a.shopid=s.shopid where a.staffroleid=@staffRoleID order by s.shopid", objCnn, objShopList,
                                  Function(r) New Shop_Data With {.ShopID = r.GetInt32(0), .ShopName = r.GetString(1)}, strError, New MySqlParameter("@staffRoleID", staffRoleID))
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
