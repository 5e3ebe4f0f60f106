<%@ Page AutoEventWireup="false" CodeBehind="SearchMaterials.aspx.vb" Inherits="Inventory_SearchMaterials" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Search materials</title>
</head>
<body>
    <form id="form1" runat="server">
        <div id="condition" runat="server">
            <h3><asp:Label ID="lb1" runat="server" /></h3>
            <table>
                <tr>
                    <td><asp:Label ID="lb2" runat="server" /></td>
                    <td>
                        <asp:RadioButtonList ID="RdoSearch" runat="server" RepeatDirection="Horizontal">
                            <asp:ListItem Value="1" Selected="True" />
                            <asp:ListItem Value="2" />
                        </asp:RadioButtonList>
                    </td>
                </tr>
                <tr>
                    <td><asp:Label ID="lb3" runat="server" /></td>
                    <td><asp:TextBox ID="txtMaterialCode" runat="server" AutoPostBack="true" /></td>
                </tr>
                <tr>
                    <td><asp:Label ID="lb4" runat="server" /></td>
                    <td><asp:DropDownList ID="ddlMaterialGroup" runat="server" AutoPostBack="true" /></td>
                </tr>
                <tr>
                    <td><asp:Label ID="lb5" runat="server" /></td>
                    <td><asp:DropDownList ID="ddlMaterialDept" runat="server" AutoPostBack="true" /></td>
                </tr>
            </table>
            <button id="btnSearch" runat="server" type="button"></button>
            <button id="btnAddMultiMaterials" runat="server" type="button"></button>
            <div id="responseText" runat="server"></div>
        </div>
        <asp:Label ID="msgResponse" runat="server" />
    </form>
</body>
</html>
