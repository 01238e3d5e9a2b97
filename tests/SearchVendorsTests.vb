' Drives the page served by "./run.sh test" (tests/data.sql loaded) as a browser does.
Public Class SearchVendorsTests
    Const PageUrl As String = "http://127.0.0.1:8080/SearchVendors.aspx?InvenID=1&requestFormID=PurchaseOrder&DocumentID=7&DocumentShopID=1&StaffID=2&LangID=2"
    ''' <summary>
    ''' One client is shared by all tests; the two-minute timeout allows for large pages of 1000
    ''' rows.
    ''' </summary>
    Shared ReadOnly Client As New HttpClient With {.Timeout = TimeSpan.FromMinutes(2)}

    Private Shared Function GetPage(Optional ByVal url As String = PageUrl) As String
        ' .Result blocks until the page arrives, so tests stay synchronous.
        Return Client.GetStringAsync(url).Result
    End Function

    ' Posts the form back with its hidden fields, the page chosen in ddlDisplay, and the given name/value pairs.
    Private Shared Function PostBack(ByVal html As String, ByVal target As String, ByVal ParamArray fields() As String) As String
        ' Defaults match an untouched form: search by code, empty text, group 0; any pair in
        ' fields overwrites them.
        Dim form As New Dictionary(Of String, String) From {{"__EVENTTARGET", target}, {"__EVENTARGUMENT", ""}, {"RdoSearch", "1"}, {"txtVendorCode", ""}, {"ddlVendorGroup", "0"}}
        ' The view state and event validation are copied back unchanged so the server accepts the
        ' postback; the pattern needs name before id with equal values.
        For Each m As Match In Regex.Matches(html, "name=""(__VIEWSTATE|__EVENTVALIDATION)"" id=""\1"" value=""([^""]*)""")
            form(m.Groups(1).Value) = m.Groups(2).Value
        Next
        ' Only options with numeric text match, which in practice is ddlDisplay, so the current
        ' page is kept unless fields set it.
        Dim page As Match = Regex.Match(html, "<option value=""(\d+)"" selected=""selected"">\d+</option>")
        If page.Success Then form("ddlDisplay") = page.Groups(1).Value
        ' fields is read as name, value pairs; an odd count makes fields(i + 1) go out of range.
        For i As Integer = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        ' Always posts to PageUrl, whatever page html came from; a failing status fails the test
        ' instead of parsing an error page.
        Return Client.PostAsync(PageUrl, New FormUrlEncodedContent(form)).Result.EnsureSuccessStatusCode().Content.ReadAsStringAsync().Result
    End Function

    ' "row number, vendor code" of each row of the vendor table.
    Private Shared Function Rows(ByVal html As String) As List(Of String)
        ' Joins the centered row-number cell with the text of the following link, e.g. "1 D001".
        Return Regex.Matches(html, "<td style=""text-align:center;"">(\d+)</td><td><a [^>]*>([^<]*)</a>").Select(Function(m) m.Groups(1).Value & " " & m.Groups(2).Value).ToList()
    End Function

    Private Shared Function Options(ByVal html As String, ByVal selectName As String) As List(Of String)
        ' Singleline lets .*? cross lines and stops at the first </select>; a missing select
        ' yields an empty string and so an empty list.
        Dim list As String = Regex.Match(html, "<select name=""" & selectName & """.*?</select>", RegexOptions.Singleline).Value
        Return Regex.Matches(list, "<option[^>]*value=""([^""]*)""[^>]*>([^<]*)</option>").Select(Function(m) m.Groups(1).Value & " " & m.Groups(2).Value).ToList()
    End Function

    <Fact>
    Public Sub FirstGetListsGroupsAndTheFirstPageOfTheShopsVendors()
        Dim html As String = GetPage()
        Assert.Equal({"0 -- Select --", "3 Branch goods", "4 Bulk", "2 Drinks", "1 Food"}, Options(html, "ddlVendorGroup"))
        Dim vendors As List(Of String) = Rows(html)
        ' A page holds 1000 rows, and the shop's vendors fill two pages.
        Assert.Equal(1000, vendors.Count)
        Assert.Equal({"1 D001", "2 M0001"}, vendors.Take(2))
        Assert.Equal({"1 1", "2 2"}, Options(html, "ddlDisplay"))
    End Sub

    <Fact>
    Public Sub PickingAGroupListsItsVendorsInItsShop()
        ' The event target is the dropdown itself, as its auto postback would send.
        Assert.Equal({"1 B001"}, Rows(PostBack(GetPage(), "ddlVendorGroup", "ddlVendorGroup", "3")))
    End Sub

    <Fact>
    Public Sub SearchByCode()
        Assert.Equal({"1 V001", "2 V002"}, Rows(PostBack(GetPage(), "txtVendorCode", "txtVendorCode", "V00")))
    End Sub

    <Fact>
    Public Sub SearchByName()
        ' RdoSearch 2 switches to name search, and the apostrophe checks that the name reaches the
        ' query intact.
        Assert.Equal({"1 V002"}, Rows(PostBack(GetPage(), "txtVendorCode", "RdoSearch", "2", "txtVendorCode", "O'Brien")))
    End Sub

    <Fact>
    Public Sub PagingShowsTheChosenPage()
        ' An empty target posts just the page change; row numbers continue across pages, so page 2
        ' starts at 1001.
        Dim html As String = PostBack(GetPage(), "", "ddlDisplay", "2")
        Assert.Equal("1001 M0999", Rows(html).First())
        Assert.Matches("<option value=""2"" selected=""selected"">", html)
    End Sub

    <Fact>
    Public Sub VendorLinkSendsTheOpenerToTheDocument()
        ' HtmlDecode turns the encoded quotes in the onclick attribute back into characters before
        ' comparing.
        Dim link As String = WebUtility.HtmlDecode(Regex.Match(GetPage(), "onclick=""([^""]*)"">D001<").Groups(1).Value)
        Assert.Equal("javascript:window.parent.opener.document.location.href='PurchaseOrder.aspx?&LangID=2&StaffID=2&StaffRoleID=2&headHQOrBranch=0&DocumentTypeID=0&RequestDocumentTypeID=0&TranferDocumentTypeID=3&InvenID=1&DocumentID=7&DocumentShopID=1&vendorID=3&vendorGroupID=2';window.close();", link)
    End Sub

    <Fact>
    Public Sub SearchThatFindsNothingShowsAnEmptyTableAndPageList()
        Dim html As String = PostBack(GetPage(), "txtVendorCode", "txtVendorCode", "ZZZ")
        Assert.Empty(Rows(html))
        ' With no rows there are no pages, so ddlDisplay has no options at all.
        Assert.Empty(Options(html, "ddlDisplay"))
    End Sub

    <Fact>
    Public Sub NonNumericDocumentIDIsIgnored()
        Assert.Equal(1000, Rows(GetPage(PageUrl.Replace("DocumentID=7", "DocumentID=x"))).Count)
    End Sub
End Class
