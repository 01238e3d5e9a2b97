Imports System.Data
Imports System.Web
Imports MySql.Data.MySqlClient
Imports POSInventoryPOROModule
Imports pRoMiSeLanguage
Imports System.Text
Imports ClsWebInventory

''' <summary>
''' Serves a popup page that lists vendors as an HTML table. Clicking a vendor code sends the opener
''' window to a URL built from requestFormID and pms_url, then closes the popup.
''' </summary>
Public Class Inventory_SearchVendors
    Inherits System.Web.UI.Page

    Protected WithEvents lb1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lb2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents RdoSearch As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents lb3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtVendorCode As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lb4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlVendorGroup As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnAddMultiMaterials As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents responseText As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents condition As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents msgResponse As Global.System.Web.UI.WebControls.Label
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' objDB and objCnn are opened in Page_Load before anything else runs and closed in
    ''' Page_Unload; objInv and ShowReport both depend on this connection.
    ''' </summary>
    Dim objDB As New POSMySQL.POSControl.CDBUtil
    Dim objCnn As New MySqlConnection
    Dim docData As Document_Data
    Dim docDataTemplate As DocumentTemplate_Data
    Dim objInv As POSInventoryPOROModule.POSInventoryPOROModule
    Dim ListLangData As New List(Of Language_Data)
    ''' <summary>
    ''' These defaults apply when the query string omits a value. InvId later decides
    ''' headHQOrBranch: 1 gives 0, any other value gives 1.
    ''' </summary>
    Private InvId As Integer = 1
    Private langID As Integer = 2
    Private staffID As Integer = 2
    Private staffRoleID As Integer = 2

    Private documentID As Integer = 0
    Private documentShopID As Integer = 0
    ''' <summary>
    ''' The value starts as 0 but is replaced in Page_Load by the raw requestFormID query value,
    ''' which can be Nothing; ShowReport guards that case with If(requestFormID, "").
    ''' </summary>
    Private requestFormID As String = 0
    Private documentTypeID As Integer = 0
    Private RequestDocumentTypeID As Integer = 0
    Private TranferDocumentTypeID As Integer = 3
    Private headHQOrBranch As Integer = 0
    ''' <summary>
    ''' pms_url holds a query-string fragment that starts with "&amp;". It is built once per request
    ''' and appended after "?" in every vendor link, so the calling page gets its context back.
    ''' </summary>
    Dim pms_url As String = ""
    Dim lh1 As String = ""
    Dim lh2 As String = ""

    Dim objDBHQ As New POSMySQL.POSControl.CDBUtil
    Dim objCnnHQ As New MySqlConnection
    Private IPServer As String = ""
    Private DBName As String = ""
    Dim checkConHQ As Boolean = True

    Dim msgSave As String = ""
    Dim msgApprove As String = ""
    Dim msgCancel As String = ""
    Dim msgDelete As String = ""
    Dim msgCheckHQ As String = ""

    ''' <summary>
    ''' These values double as actionBy codes for ShowReport: 1 lists a vendor group, 2 searches by
    ''' code, and the literal 3 searches by name. They are also compared with
    ''' RdoSearch.SelectedValue, where "1" means search by code and "2" means search by name.
    ''' </summary>
    Public Enum ActionForm
        LoadOldDocument = 1
        LoadNewDocument = 2
    End Enum

    ''' <summary>
    ''' The steps run in a fixed order: read the query string, settle InvId and headHQOrBranch,
    ''' build pms_url, then create objInv. The vendor group list and vendor table can only be shown
    ''' after all of that.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        objCnn = objDB.EstablishConnection
        Dim objShopList As List(Of Shop_Data)
        Dim strError As String = ""

        ' These four values are converted with CInt whenever the key is present, so a non-numeric
        ' value raises an error here. The later keys are first checked with IsNumeric instead.
        If (Not Request.QueryString("LangID") Is Nothing) Then : langID = CInt(Request.QueryString("LangID")) : End If
        If (Not Request.QueryString("StaffID") Is Nothing) Then : staffID = CInt(Request.QueryString("StaffID")) : End If
        If (Not Request.QueryString("StaffRoleID") Is Nothing) Then : staffRoleID = CInt(Request.QueryString("StaffRoleID")) : End If
        If (Not Request.QueryString("headHQOrBranch") Is Nothing) Then : headHQOrBranch = CInt(Request.QueryString("headHQOrBranch")) : End If

        If (IsNumeric(Request.QueryString("InventoryID"))) Then
            InvId = CInt(Request.QueryString("InventoryID"))
        End If

        objShopList = New List(Of Shop_Data)
        ' The shop list is filled using the staff role; it must run after objCnn is open.
        Shops.InventoryDefault(objDB, objCnn, staffRoleID, objShopList, strError)

        ' InvenID is read after InventoryID, so it wins when both are numeric. For example,
        ' InventoryID=2&InvenID=3 gives InvId 3 and headHQOrBranch 1, which also overrides any
        ' headHQOrBranch taken from the query string.
        If (IsNumeric(Request.QueryString("InvenID"))) Then : InvId = CInt(Request.QueryString("InvenID")) : End If
        If (InvId = 1) Then
            headHQOrBranch = 0
        Else
            headHQOrBranch = 1
        End If

        requestFormID = Request.QueryString("requestFormID")
        If (IsNumeric(Request.QueryString("documentTypeID"))) Then : documentTypeID = CInt(Request.QueryString("documentTypeID")) : End If
        If (IsNumeric(Request.QueryString("RequestDocumentTypeID"))) Then : RequestDocumentTypeID = CInt(Request.QueryString("RequestDocumentTypeID")) : End If
        If (IsNumeric(Request.QueryString("TranferDocumentTypeID"))) Then : TranferDocumentTypeID = CInt(Request.QueryString("TranferDocumentTypeID")) : End If
        If (IsNumeric(Request.QueryString("DocumentShopID"))) Then : documentShopID = CInt(Request.QueryString("DocumentShopID")) : End If
        If (IsNumeric(Request.QueryString("DocumentID"))) Then : documentID = CInt(Request.QueryString("DocumentID")) : End If

        ' The numeric fields go in as parsed, so defaults appear when keys were missing.
        ' DocumentID and DocumentShopID are not included here; ShowReport adds them to each link
        ' from the query string.
        pms_url = "&LangID=" & langID & _
                    "&StaffID=" & staffID & _
                    "&StaffRoleID=" & staffRoleID & _
                    "&headHQOrBranch=" & headHQOrBranch & _
                    "&DocumentTypeID=" & documentTypeID & _
                    "&RequestDocumentTypeID=" & RequestDocumentTypeID & _
                    "&TranferDocumentTypeID=" & TranferDocumentTypeID & _
                    "&InvenID=" & HttpUtility.UrlEncode(Request.QueryString("InvenID"))

        If (Not Request.QueryString("from") Is Nothing) Then : pms_url &= "&from=" & HttpUtility.UrlEncode(Request.QueryString("from")) : End If
        If (Not Request.QueryString("DocumentBatchShopID") Is Nothing) Then : pms_url &= "&DocumentBatchShopID=" & HttpUtility.UrlEncode(Request.QueryString("DocumentBatchShopID")) : End If
        If (Not Request.QueryString("DocumentBatchID") Is Nothing) Then : pms_url &= "&DocumentBatchID=" & HttpUtility.UrlEncode(Request.QueryString("DocumentBatchID")) : End If
        If (Not Request.QueryString("InventoryID") Is Nothing) Then : pms_url &= "&InventoryID=" & HttpUtility.UrlEncode(Request.QueryString("InventoryID")) : End If
        If (Not Request.QueryString("Action") Is Nothing) Then : pms_url &= "&Action=" & HttpUtility.UrlEncode(Request.QueryString("Action")) : End If

        ' objInv must exist before ShowVendorGroup or ShowReport is called, because both read
        ' vendor data through it.
        objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)

        ' On the first request the dropdown is filled and its "-- Select --" item is selected. The
        ' first listing therefore runs with vendorGroupID 0.
        If (Not Page.IsPostBack) Then
            ShowVendorGroup()
            ShowReport(CInt(ddlVendorGroup.SelectedValue), ActionForm.LoadOldDocument, "")
        End If

        ' The pager select is rendered inside responseText and posted back with the form whenever
        ' it has options. This block then redraws the table for the chosen page using the current
        ' search mode, before any control event handler runs.
        If Not Request.Form("ddlDisplay") Is Nothing Then
            If IsNumeric(Request.Form("ddlDisplay")) Then
                Select Case RdoSearch.SelectedValue
                    Case ActionForm.LoadOldDocument
                        ShowReport(CInt(ddlVendorGroup.SelectedValue), ActionForm.LoadNewDocument, txtVendorCode.Text)
                        txtVendorCode.Focus()
                    Case ActionForm.LoadNewDocument
                        ShowReport(CInt(ddlVendorGroup.SelectedValue), 3, txtVendorCode.Text)
                        txtVendorCode.Focus()
                    Case Else
                        ShowReport(CInt(ddlVendorGroup.SelectedValue), ActionForm.LoadOldDocument, "")
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' ShowVendorGroup appends one item per vendor group returned by objInv. It then inserts the
    ''' placeholder at index 0, so the dropdown always has at least the value "0" for
    ''' CInt(SelectedValue), even when the lookup fails or returns nothing.
    ''' </summary>
    Sub ShowVendorGroup()
        Dim list_vendorgroup As New List(Of ListVendorGroup_Data)
        Dim strError As String = ""

        If objInv.Vendor_ListVendorGroup(list_vendorgroup, strError) Then
            If list_vendorgroup.Count > 0 Then
                Dim objItem As ListItem
                For i As Integer = 0 To list_vendorgroup.Count - 1
                    objItem = New ListItem
                    objItem.Text = list_vendorgroup(i).VendorGroupName
                    objItem.Value = list_vendorgroup(i).VendorGroupID
                    ddlVendorGroup.Items.Add(objItem)
                Next
            End If
        End If
        ddlVendorGroup.Items.Insert(0, "-- Select --")
        ddlVendorGroup.Items(0).Value = "0"
    End Sub

    ''' <summary>
    ''' ShowReport fetches vendors according to actionBy, renders the page of rows selected by
    ''' ddlDisplay at 1000 rows per page, and writes a footer pager. The finished HTML replaces
    ''' responseText.InnerHtml.
    ''' </summary>
    Sub ShowReport(ByVal vendorGroupID As Integer, ByVal actionBy As Integer, ByVal vendorCodeOrName As String)
        Dim strError As String = ""
        Dim dt As New DataTable
        Dim dtFilter As New DataTable
        Dim html As String = ""
        Dim dtData As New DataTable
        Dim action As Integer = 0
        Dim strsql As String = ""
        Dim intDocStatusID As Integer = 0

        Dim vat As Double = 0
        Dim total As Double = 0
        Dim totalInvoice As Double = 0
        Dim exclusiveVat As Double = 0
        Dim inclusiveVat As Double = 0
        Dim totalBalanceToReceive As Double = 0
        Dim totalReceivedQty As Double = 0
        Dim totalAllItemDisc As Double = 0
        Dim totalAllDocDisc As Double = 0
        Dim chkForUpdated As Integer = 0
        Dim chkSubmitDoc As Integer = 0

        Dim total_bath As Double = 0
        Dim total_usd As Double = 0
        Dim total_eur As Double = 0

        Dim view As Integer = 0
        Dim total_rows As Integer = 0
        Dim page_rows As Integer = 1000
        Dim total_pages As Integer = 0

        Dim video As Integer = 0
        Dim start_index As Integer = 0
        Dim last_index As Integer = 0

        Dim total_row_doctemplate As Integer = 0

        Dim totalQtyFoc As Integer = 0
        Dim urlHref As String = ""
        Dim dfstartdate As String = ""
        Dim dftodate As String = ""

        ' With no posted ddlDisplay, view is 1. If the posted value is not numeric, the query
        ' string is tried next; failing that, view stays 0.
        If Request.Form("ddlDisplay") Is Nothing Then
            view = 1
        Else
            If IsNumeric(Request.Form("ddlDisplay")) Then
                view = CInt(Request.Form("ddlDisplay"))
            ElseIf IsNumeric(Request.QueryString("ddlDisplay")) Then
                view = CInt(Request.QueryString("ddlDisplay"))
            End If
        End If

        page_rows = 1000
        total_pages = 0
        video = 0
        start_index = 0
        last_index = 0
        total_row_doctemplate = 0

        ' The target page name is escaped and joined to pms_url. For example, requestFormID "PO"
        ' gives "PO.aspx?&LangID=2&StaffID=2...".
        urlHref = Uri.EscapeDataString(If(requestFormID, "")) & ".aspx?" & pms_url
        dfstartdate = ""
        dftodate = ""
        strsql = ""

        Dim data_row As Integer = 0

        Dim strHtml As New StringBuilder
        strHtml.Append("<table class=""adminlist"" cellspacing=""1"">")
        strHtml.Append("<thead>")
        strHtml.Append("<tr style=""height:30px;"">")
        strHtml.Append("<th style=""width:5%;"">#</th>")
        strHtml.Append("<th nowrap=""nowrap"" style=""width:20%;"">VendorCode</th>")
        strHtml.Append(" <th nowrap=""nowrap"">VendorName</th>")
        strHtml.Append("</tr>")
        strHtml.Append("</thead>")
        strHtml.Append("<tbody>")

        Dim listVendor As New List(Of ListVendorDetail_Data)
        Dim dtVendorGroup As DataTable
        Dim shopID As Integer

        ' The shop of the selected vendor group feeds the group listing. If no row matches, as
        ' with the placeholder group 0, shop 1 is used.
        dtVendorGroup = objDB.List("select * from vendorgroup where vendorgroupid=" & vendorGroupID, objCnn)
        If dtVendorGroup.Rows.Count > 0 Then
            shopID = CInt(dtVendorGroup.Rows(0).Item("shopid"))
        Else
            shopID = 1
        End If

        ' Any other actionBy leaves listVendor empty. That renders an empty body and a pager with
        ' no options.
        Select Case actionBy
            Case 1
                objInv.Vendor_ListVendor(vendorGroupID, shopID, listVendor, strError)
            Case 2
                objInv.Vendor_SearchVendorByCode(vendorCodeOrName, listVendor, strError)
            Case 3
                objInv.Vendor_SearchVendorByName(vendorCodeOrName, listVendor, strError)
            Case Else

        End Select

        If listVendor.Count > 0 Then
            total_rows = listVendor.Count
            ' Worked example: 2500 vendors give 3 pages. View 2 covers indexes 1000 to 1999; view
            ' 3 covers 2000 to 2499. A view of 5 is clamped to 3.
            total_pages = CInt(Math.Ceiling(total_rows / page_rows))

            If (view > total_pages) Then
                view = total_pages
                start_index = (total_pages - 1) * page_rows
            Else
                start_index = (view - 1) * page_rows
            End If

            If view = total_pages Then
                last_index = total_rows - 1
            Else
                last_index = start_index + (page_rows - 1)
            End If

            For i As Integer = start_index To last_index
                ' data_row alternates the row1 and row0 classes on successive rows.
                If data_row = 0 Then
                    strHtml.Append("<tr class=""row1"" >")
                    data_row = 1
                Else
                    strHtml.Append("<tr class=""row0"" >")
                    data_row = 0
                End If

                ' The row number is the index across all pages, so page 2 starts at 1001.
                strHtml.Append("<td style=""text-align:center;"">" & (i + 1) & "</td>")

                ' The link carries the raw DocumentID and DocumentShopID from this request's query
                ' string, plus the chosen vendor and its group, each URL-encoded.
                Dim selectUrl As String = urlHref & "&DocumentID=" & HttpUtility.UrlEncode(Request.QueryString("DocumentID")) & "&DocumentShopID=" & HttpUtility.UrlEncode(Request.QueryString("DocumentShopID")) & "&vendorID=" & HttpUtility.UrlEncode(CStr(listVendor(i).VendorID)) & "&vendorGroupID=" & HttpUtility.UrlEncode(CStr(listVendor(i).VendorGroupID))
                ' Encoding is layered. The URL is escaped for a JavaScript string, the whole
                ' script is escaped for an HTML attribute, and the vendor code is escaped as text.
                ' Clicking navigates window.parent.opener and closes this window.
                strHtml.Append("<td><a href=""#"" onclick=""" & HttpUtility.HtmlAttributeEncode("javascript:window.parent.opener.document.location.href='" & HttpUtility.JavaScriptStringEncode(selectUrl) & "';window.close();") & """>" & HttpUtility.HtmlEncode(listVendor(i).VendorCode) & "</a></td>")
                strHtml.Append("<td>" & HttpUtility.HtmlEncode(listVendor(i).VendorName) & "</td>")

                strHtml.Append("</tr>")
            Next
        End If
        strHtml.Append("</tbody>")
        strHtml.Append("<tfoot>")
        strHtml.Append("<tr>")
        strHtml.Append("<td colspan=""3"">")
        strHtml.Append("<div class=""pagination"">")
        ' The select is named ddlDisplay so its value comes back in Request.Form, and its onchange
        ' submits the form. Page_Load and this method both read that posted value.
        strHtml.Append("<select name=""ddlDisplay"" id=""ddlDisplay"" style=""width:50px;"" onchange=""submit()"">")
        ' When total_pages is 0 the loop renders no options, so the select posts nothing on the
        ' next postback.
        For i As Integer = 1 To total_pages
            If i = view Then
                strHtml.Append("<option value=""" & i & """ selected=""selected"">" & i & "</option>")
            Else
                strHtml.Append("<option value=""" & i & """>" & i & "</option>")
            End If

        Next
        strHtml.Append("</select>")
        strHtml.Append("</div>")
        strHtml.Append("</td>")
        strHtml.Append("</tr>")
        strHtml.Append("</tfoot>")
        strHtml.Append("</table>")

        responseText.InnerHtml = strHtml.ToString
    End Sub

    ''' <summary>
    ''' Unload closes both connections. objCnnHQ is closed as well, even though nothing on this page
    ''' opens it.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
        objCnnHQ.Close()
    End Sub

    ''' <summary>
    ''' Changing the group lists that group's vendors. The page number comes from the posted
    ''' ddlDisplay, which is clamped to the new group's page count.
    ''' </summary>
    Protected Sub ddlVendorGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlVendorGroup.SelectedIndexChanged
        ShowReport(CInt(ddlVendorGroup.SelectedValue), ActionForm.LoadOldDocument, "")
    End Sub

    ''' <summary>
    ''' Entering text searches by code or by name according to the radio choice, as the ddlDisplay
    ''' block in Page_Load does. With no choice, the selected group is listed instead.
    ''' </summary>
    Protected Sub txtVendorCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVendorCode.TextChanged
        Select Case RdoSearch.SelectedValue
            Case ActionForm.LoadOldDocument
                ShowReport(CInt(ddlVendorGroup.SelectedValue), ActionForm.LoadNewDocument, txtVendorCode.Text)
                txtVendorCode.Focus()
            Case ActionForm.LoadNewDocument
                ShowReport(CInt(ddlVendorGroup.SelectedValue), 3, txtVendorCode.Text)
                txtVendorCode.Focus()
            Case Else
                ShowReport(CInt(ddlVendorGroup.SelectedValue), ActionForm.LoadOldDocument, "")
        End Select
    End Sub
End Class
