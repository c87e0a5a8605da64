<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="RewardSpecial.aspx.vb" Inherits="RewardPointSetting.RewardSpecial" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Reward Special</title></head>
<body>
<form id="form1" runat="server">
<h2><asp:Label ID="lblHeader" runat="server" /></h2>
<table class="blue">
<tr><td><asp:Label ID="lblSpecialFor" runat="server" /></td><td><asp:RadioButton ID="rdoSpecialDay1" runat="server" GroupName="SpecialDay" AutoPostBack="true" Checked="true" /></td>
<td><asp:Label ID="lblSpecialFor2" runat="server" /></td><td><asp:RadioButton ID="rdoSpecialDay2" runat="server" GroupName="SpecialDay" AutoPostBack="true" /></td></tr>
<tr><td><asp:Label ID="lblStartDate" runat="server" /></td><td><span id="date_startdate" runat="server"></span> <span id="validate_startdate" runat="server"></span></td>
<td><asp:Label ID="lblBirthdayCondition" runat="server" /></td><td><asp:RadioButtonList ID="rdoIsInMonthOfBirthDay" runat="server" RepeatDirection="Horizontal" /></td></tr>
<tr><td><asp:Label ID="lblEndDate" runat="server" /></td><td><span id="date_enddate" runat="server"></span></td>
<td><asp:Label ID="lblBeforeBirthday" runat="server" /></td><td><asp:TextBox ID="txtBefore" runat="server" /> <asp:Label ID="lblBeforeBirthdayDay" runat="server" /></td></tr>
<tr><td></td><td></td>
<td><asp:Label ID="lblAfterBirthDay" runat="server" /></td><td><asp:TextBox ID="txtAfter" runat="server" /> <asp:Label ID="lblAfterBirthDayDay" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblSpecialDayCondition" runat="server" /></td>
<td><asp:TextBox ID="txtPriceForSpecialDay" runat="server" /> <asp:Label ID="lbforPriceForSpecialDay" runat="server" /> / <asp:TextBox ID="txtPointForSpecialDay" runat="server" /> <asp:Label ID="lblForPointForSpecialDay" runat="server" /> <asp:Label ID="lbRewardTypeValidateForSpecialDay" runat="server" /></td>
<td><asp:Label ID="lblBirhdayCondition" runat="server" /></td>
<td><asp:TextBox ID="txtPrice" runat="server" /> <asp:Label ID="lbforPrice" runat="server" /> / <asp:TextBox ID="txtPoint" runat="server" /> <asp:Label ID="lblForPoint" runat="server" /> <asp:Label ID="lbRewardTypeValidate" runat="server" /></td></tr>
</table>
<asp:Button ID="btnSave" runat="server" /> <asp:Button ID="btnUpdate" runat="server" Visible="false" /> <asp:Button ID="btnCancelUpdate" runat="server" Visible="false" /> <asp:Button ID="btnCancel" runat="server" />
<div id="ErrorMessage" runat="server"></div>
<table class="blue">
<tr><th>#</th><th><asp:Label ID="lblRewardUseFor" runat="server" /></th><th><asp:Label ID="lblRewardStartDate" runat="server" /></th>
<th><asp:Label ID="lblRewardEndDate" runat="server" /></th><th><asp:Label ID="lblRewardCondition" runat="server" /></th>
<th><asp:Label ID="lblRewardCalculateBeforeBirthday" runat="server" /></th><th><asp:Label ID="lblRewardCalculateAfterBirthday" runat="server" /></th>
<th><asp:Label ID="lblRewardCalculateCondition" runat="server" /></th><th><asp:Label ID="lblRewardEdit" runat="server" /></th><th><asp:Label ID="lblRewardDelete" runat="server" /></th></tr>
<asp:Label ID="lbResultText" runat="server" />
</table>
</form>
</body>
</html>
