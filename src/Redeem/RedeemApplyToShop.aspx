<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="../ApplyToShop.aspx.vb" Inherits="RewardPointSetting.RedeemApplyToShop" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>RedeemApplyToShop</title></head>
<body>
<form id="form1" runat="server">
<h2><asp:Label ID="lblHeader" runat="server" /></h2>
<span id="lbLink" runat="server"></span>
<asp:Label ID="lbResultText" runat="server" />
<asp:Button ID="btnUpdate" runat="server" /> <asp:Button ID="btnBackToList" runat="server" />
<asp:Label ID="lbResponseText" runat="server" />
</form>
</body>
</html>
