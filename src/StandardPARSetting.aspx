<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="StandardPARSetting.aspx.vb" Inherits="Inventory_PrefinishStock_StandardPARSetting" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <title>Standard PAR Setting</title>
</head>
<body>
    <form id="form1" runat="server">
        <h3><asp:Label ID="lb1" runat="server" /></h3>
        <asp:Label ID="lb4" runat="server" />
        <div id="condition" runat="server">
            <asp:Label ID="lM1" runat="server" /> <asp:DropDownList ID="ddlMaterialGroup" runat="server" AutoPostBack="true" />
            <asp:Label ID="lM2" runat="server" /> <asp:DropDownList ID="ddlMaterialDept" runat="server" AutoPostBack="true" />
        </div>
        <div style="display:none">
            <asp:Label ID="lblMaterialCode" runat="server" /><asp:Label ID="lblMaterialName" runat="server" /><asp:Label ID="lblPAR" runat="server" />
            <asp:Label ID="lblUnitName" runat="server" /><asp:Label ID="lblStock" runat="server" />
        </div>
        <asp:HiddenField ID="hdfIndexList" runat="server" />
        <asp:HiddenField ID="hdfTotalrecord" runat="server" />
        <asp:HiddenField ID="hdfDisplayCurrentPage" runat="server" />
        <div id="responseText" runat="server"></div>
        <asp:Label ID="msgResponse" runat="server" />
        <div>
            <button id="cmdSaveMaterial" type="button" runat="server"></button>
            <button id="btnClosewindow" type="button" runat="server"></button>
        </div>
    </form>
</body>
</html>
