Imports MySql.Data.MySqlClient

Namespace POSInventoryPOROModule
    ''' <summary>
    ''' One vendor group row, filled by Vendor_ListVendorGroup.
    ''' </summary>
    Public Class ListVendorGroup_Data
        Public VendorGroupID As Integer
        Public VendorGroupName As String
    End Class

    Public Class ListVendorDetail_Data
        Public VendorID As Integer
        Public VendorGroupID As Integer
        Public VendorCode As String
        Public VendorName As String
    End Class

    Public Class POSInventoryPOROModule
        ''' <summary>
        ''' Both fields come from the constructor and are reused by every list call; objCnn must
        ''' already be open, because ReadInto runs ExecuteReader on it.
        ''' </summary>
        Private objDB As POSMySQL.POSControl.CDBUtil
        Private objCnn As MySqlConnection

        Public Sub New(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal invID As Integer, ByVal langID As Integer)
            Me.objDB = objDB
            Me.objCnn = objCnn
        End Sub

        Public Function Vendor_ListVendorGroup(ByVal list As List(Of ListVendorGroup_Data), ByRef strError As String) As Boolean
            ' Groups are appended to the caller's list sorted by name; the list is not cleared
            ' first, so a reused list keeps its earlier items.
            Return objDB.ReadInto("select vendorgroupid, vendorgroupname from vendorgroup order by vendorgroupname", objCnn, list,
                                  Function(r) New ListVendorGroup_Data With {.VendorGroupID = r.GetInt32(0), .VendorGroupName = r.GetString(1)}, strError)
        End Function

        ' Group 0 lists every group of the shop.
        Public Function Vendor_ListVendor(ByVal vendorGroupID As Integer, ByVal shopID As Integer, ByVal list As List(Of ListVendorDetail_Data), ByRef strError As String) As Boolean
            ' With vendorGroupID 0 the parenthesis is true for every row, so only the shop filter
            ' applies; with 3 it keeps group 3 only. The shop test is on the group's shopid, not
            ' on the vendor.
            Return ListVendors("g.shopid=@shopID and (@vendorGroupID=0 or v.vendorgroupid=@vendorGroupID)", list, strError, New MySqlParameter("@shopID", shopID), New MySqlParameter("@vendorGroupID", vendorGroupID))
        End Function

        Public Function Vendor_SearchVendorByCode(ByVal vendorCode As String, ByVal list As List(Of ListVendorDetail_Data), ByRef strError As String) As Boolean
            ' concat wraps the text in % so it matches anywhere in the code, e.g. "V00" matches
            ' V001 and V002; % or _ typed in the text still act as wildcards.
            Return ListVendors("v.vendorcode like concat('%', @text, '%')", list, strError, New MySqlParameter("@text", vendorCode))
        End Function

        Public Function Vendor_SearchVendorByName(ByVal vendorName As String, ByVal list As List(Of ListVendorDetail_Data), ByRef strError As String) As Boolean
            ' The name goes in as a parameter, so a quote such as in O'Brien needs no escaping.
            Return ListVendors("v.vendorname like concat('%', @text, '%')", list, strError, New MySqlParameter("@text", vendorName))
        End Function

        Private Function ListVendors(ByVal where As String, ByVal list As List(Of ListVendorDetail_Data), ByRef strError As String, ByVal ParamArray params() As MySqlParameter) As Boolean
            ' The where clause is pasted into the SQL, so it must be a fixed string whose values
            ' arrive only through params; the inner join drops vendors with no matching group row,
            ' and results are sorted by vendor code.
            Return objDB.ReadInto("select v.vendorid, v.vendorgroupid, v.vendorcode, v.vendorname from vendors v inner join vendorgroup g on g.vendorgroupid=v.vendorgroupid where " & where & " order by v.vendorcode", objCnn, list,
                                  Function(r) New ListVendorDetail_Data With {.VendorID = r.GetInt32(0), .VendorGroupID = r.GetInt32(1), .VendorCode = r.GetString(2), .VendorName = r.GetString(3)}, strError, params)
        End Function
    End Class
End Namespace
