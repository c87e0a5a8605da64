<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="PrepaidManagement.aspx.vb" Inherits="RewardPointSetting.PrepaidManagement" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Prepaid Product Setting</title></head>
<body>
<form id="form1" runat="server">
<h2><asp:Label ID="lblHeader" runat="server" /></h2>
<asp:DropDownList ID="cboPrepaidSystemType" runat="server" AutoPostBack="true" />
<p><a id="aLink" runat="server" href="PrepaidEdit.aspx"><asp:Label ID="lblAddPrepaid" runat="server" /></a></p>
<table class="blue">
<tr><th>#</th><th id="thProductName" runat="server"><asp:Label ID="lblPrepaidProductName" runat="server" /></th>
<th id="thPrepaidPrice" runat="server"><asp:Label ID="lblPrepaidPrice" runat="server" /></th>
<th id="thExpireDate" runat="server"><asp:Label ID="lblExpireDate" runat="server" /></th>
<th id="thEdit" runat="server"><asp:Label ID="lblEdit" runat="server" /></th>
<th id="thDelete" runat="server"><asp:Label ID="lblDelete" runat="server" /></th></tr>
<asp:Label ID="lbResultText" runat="server" />
</table>
</form>
</body>
</html>
