<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="RedeemAddProducts.aspx.vb" Inherits="RewardPointSetting.RedeemAddProducts" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Redeem Products</title></head>
<body>
<form id="form1" runat="server">
<h2><asp:Label ID="lblHeader" runat="server" /></h2>
<span id="lbLink" runat="server"></span>
<asp:DropDownList ID="ddlShopInfo" runat="server" AutoPostBack="true" />
<asp:DropDownList ID="ddlProductGroup" runat="server" AutoPostBack="true" />
<asp:DropDownList ID="ddlProductDept" runat="server" AutoPostBack="true" />
<asp:HiddenField ID="hdViewPage" runat="server" />
<p><asp:LinkButton ID="LbtnDeleteProd" runat="server" /></p>
<asp:Label ID="lbResultText" runat="server" />
<asp:Button ID="btnUpdate" runat="server" /> <asp:Button ID="btnBackToList" runat="server" />
<asp:Label ID="lbResponseText" runat="server" />
</form>
</body>
</html>
