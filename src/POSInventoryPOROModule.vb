Imports MySql.Data.MySqlClient

Namespace POSInventoryPOROModule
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
        Private objCnn As MySqlConnection

        Public Sub New(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal invID As Integer, ByVal langID As Integer)
            Me.objCnn = objCnn
        End Sub

        Public Function Vendor_ListVendorGroup(ByVal list As List(Of ListVendorGroup_Data), ByRef strError As String) As Boolean
            Try
                Using reader As MySqlDataReader = New MySqlCommand("select vendorgroupid, vendorgroupname from vendorgroup order by vendorgroupname", objCnn).ExecuteReader()
                    While reader.Read()
                        list.Add(New ListVendorGroup_Data With {.VendorGroupID = reader.GetInt32(0), .VendorGroupName = reader.GetString(1)})
                    End While
                End Using
                Return True
            Catch ex As MySqlException
                strError = ex.Message
                Return False
            End Try
        End Function

        ' Group 0 lists every group of the shop.
        Public Function Vendor_ListVendor(ByVal vendorGroupID As Integer, ByVal shopID As Integer, ByVal list As List(Of ListVendorDetail_Data), ByRef strError As String) As Boolean
            Return ListVendors("g.shopid=@shopID and (@vendorGroupID=0 or v.vendorgroupid=@vendorGroupID)", list, strError, New MySqlParameter("@shopID", shopID), New MySqlParameter("@vendorGroupID", vendorGroupID))
        End Function

        Public Function Vendor_SearchVendorByCode(ByVal vendorCode As String, ByVal list As List(Of ListVendorDetail_Data), ByRef strError As String) As Boolean
            Return ListVendors("v.vendorcode like concat('%', @text, '%')", list, strError, New MySqlParameter("@text", vendorCode))
        End Function

        Public Function Vendor_SearchVendorByName(ByVal vendorName As String, ByVal list As List(Of ListVendorDetail_Data), ByRef strError As String) As Boolean
            Return ListVendors("v.vendorname like concat('%', @text, '%')", list, strError, New MySqlParameter("@text", vendorName))
        End Function

        Private Function ListVendors(ByVal where As String, ByVal list As List(Of ListVendorDetail_Data), ByRef strError As String, ByVal ParamArray params() As MySqlParameter) As Boolean
            Try
                Dim cmd As New MySqlCommand("select v.vendorid, v.vendorgroupid, v.vendorcode, v.vendorname from vendors v inner join vendorgroup g on g.vendorgroupid=v.vendorgroupid where " & where & " order by v.vendorcode", objCnn)
                cmd.Parameters.AddRange(params)
                Using reader As MySqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        list.Add(New ListVendorDetail_Data With {.VendorID = reader.GetInt32(0), .VendorGroupID = reader.GetInt32(1), .VendorCode = reader.GetString(2), .VendorName = reader.GetString(3)})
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
