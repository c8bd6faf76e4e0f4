<%@ Page Language="C#" AutoEventWireup="false" Inherits="Inventory_AddMultiMaterials" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>Materials</title>
</head>
<body>
    <form id="form1" runat="server">
        <asp:HiddenField ID="hdfDocumentID" runat="server" />
        <asp:HiddenField ID="hdfDocumentShopID" runat="server" />
        <asp:HiddenField ID="hdfIndexList" runat="server" />
        <asp:HiddenField ID="hdfTotalrecord" runat="server" />
        <asp:HiddenField ID="hdfDisplayCurrentPage" runat="server" />
        <div id="condition" runat="server">
            <p>
                <asp:Label ID="lb1" runat="server" />
                <asp:DropDownList ID="ddlMaterialGroup" runat="server" AutoPostBack="true" />
                <asp:Label ID="lb4" runat="server" />
                <asp:DropDownList ID="ddlMaterialDept" runat="server" AutoPostBack="true" />
            </p>
            <div id="responseText" runat="server"></div>
            <p>
                <button id="cmdSaveMaterial" runat="server" type="button"></button>
                <button id="btnClosewindow" runat="server" type="button"></button>
            </p>
        </div>
        <asp:Label ID="msgResponse" runat="server" />
        <%-- Column headings: the page copies their texts into the table. --%>
        <div style="display:none;">
            <asp:Label ID="lblMaterialCode" runat="server" />
            <asp:Label ID="lblMaterialName" runat="server" />
            <asp:Label ID="lblOrderAmount" runat="server" />
            <asp:Label ID="lblAmount" runat="server" />
            <asp:Label ID="lblUnitName" runat="server" />
            <asp:Label ID="lblStock" runat="server" />
            <asp:Label ID="lM1" runat="server" />
            <asp:Label ID="lM2" runat="server" />
        </div>
    </form>
</body>
</html>
