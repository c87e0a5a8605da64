<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="RedeemManagement.aspx.vb" Inherits="RewardPointSetting.RedeemManagement" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Redeem Point Setting</title></head>
<body>
<form id="form1" runat="server">
<h2><asp:Label ID="lblHeader" runat="server" /></h2>
<p><a href="RedeemEdit.aspx"><asp:Label ID="lblAddRedeemPoint" runat="server" /></a></p>
<table class="blue">
<tr><th>#</th><th><asp:Label ID="lblRedeemStatus" runat="server" /></th><th><asp:Label ID="lblActivate" runat="server" /></th>
<th><asp:Label ID="lblRedeemName" runat="server" /></th><th><asp:Label ID="lblRedeemType" runat="server" /></th>
<th><asp:Label ID="lblRedeemDetail" runat="server" /></th><th><asp:Label ID="lblRedeemShop" runat="server" /></th>
<th><asp:Label ID="lblEdit" runat="server" /></th><th><asp:Label ID="lblDelete" runat="server" /></th></tr>
<asp:Label ID="lbResultText" runat="server" />
</table>
</form>
</body>
</html>
