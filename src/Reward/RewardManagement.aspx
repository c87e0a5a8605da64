<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="RewardManagement.aspx.vb" Inherits="RewardPointSetting.RewardManagement" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Reward Point Setting</title></head>
<body>
<form id="form1" runat="server">
<h2><asp:Label ID="lblHeader" runat="server" /></h2>
<p><a href="RewardEdit.aspx"><asp:Label ID="lblAddRewardPoint" runat="server" /></a></p>
<table class="blue">
<tr><th>#</th><th><asp:Label ID="lblRewardStatus" runat="server" /></th><th><asp:Label ID="lblActivate" runat="server" /></th>
<th><asp:Label ID="lblRewardName" runat="server" /></th><th><asp:Label ID="lblSpecialSetting" runat="server" /></th>
<th><asp:Label ID="lblMemberGroup" runat="server" /></th><th><asp:Label ID="lblRewardProduct" runat="server" /></th>
<th><asp:Label ID="lblRewardBranch" runat="server" /></th><th><asp:Label ID="lblEdit" runat="server" /></th><th><asp:Label ID="lblDelete" runat="server" /></th></tr>
<asp:Label ID="lbResultText" runat="server" />
</table>
</form>
</body>
</html>
