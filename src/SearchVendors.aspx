<%@ Page Language="VB" AutoEventWireup="false" Inherits="Inventory_SearchVendors" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Search Vendors</title>
</head>
<body>
    <form id="form1" runat="server">
        <div id="condition" runat="server">
            <asp:Label ID="lb1" runat="server" Text="Search Vendors" Font-Bold="true" /><br />
            <asp:Label ID="lb2" runat="server" Text="Search by" />
            <asp:RadioButtonList ID="RdoSearch" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
                <asp:ListItem Value="1" Text="Vendor code" Selected="True" />
                <asp:ListItem Value="2" Text="Vendor name" />
            </asp:RadioButtonList><br />
            <asp:Label ID="lb3" runat="server" Text="Vendor code / name" />
            <asp:TextBox ID="txtVendorCode" runat="server" AutoPostBack="true" /><br />
            <asp:Label ID="lb4" runat="server" Text="Vendor group" />
            <asp:DropDownList ID="ddlVendorGroup" runat="server" AutoPostBack="true" />
            <button id="btnAddMultiMaterials" runat="server" type="button" visible="false"></button>
        </div>
        <asp:Label ID="msgResponse" runat="server" />
        <div id="responseText" runat="server"></div>
    </form>
</body>
</html>
