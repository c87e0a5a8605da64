<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="RewardEdit.aspx.vb" Inherits="RewardPointSetting.RewardEdit" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Reward Point Setting</title></head>
<body>
<form id="form1" runat="server">
<h2><asp:Label ID="lblHeader" runat="server" /></h2>
<table class="blue">
<tr><td><asp:Label ID="lblRewardName" runat="server" /></td><td><asp:TextBox ID="txtRewardName" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblStartDate" runat="server" /></td><td><span id="date_startdate" runat="server"></span> <span id="validate_startdate" runat="server"></span></td></tr>
<tr><td><asp:Label ID="lblEndDate" runat="server" /></td><td><span id="date_enddate" runat="server"></span></td></tr>
<tr><td><asp:Label ID="lblRewardBaseOn" runat="server" /></td><td><asp:DropDownList ID="ddlRewardPointBaseOn" runat="server" AutoPostBack="true" /></td></tr>
<tr><td></td><td><asp:TextBox ID="txtPrice" runat="server" /> <asp:Label ID="lbforPrice" runat="server" /> / <asp:TextBox ID="txtPoint" runat="server" /> <asp:Label ID="lblPerPoint" runat="server" /> <asp:Label ID="lbRewardTypeValidate" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblStartCalculate" runat="server" /></td><td><asp:TextBox ID="txtStartCalculate" runat="server" /> <asp:Label ID="lbForStartCalculateValidate" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblPointRounding" runat="server" /></td><td><asp:DropDownList ID="ddlRounding" runat="server" /></td></tr>
<tr id="row1" runat="server" style="display:none;"><td><asp:Label ID="lblPayType" runat="server" /></td><td><asp:CheckBoxList ID="cbkPaytype" runat="server" /> <asp:Label ID="lbForPaytypeValidate" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblRemark" runat="server" /></td><td><asp:TextBox ID="txtRemark" runat="server" TextMode="MultiLine" /></td></tr>
<tr id="row2" runat="server"><td><asp:Label ID="lblCalculateServiceCharge" runat="server" /></td><td><asp:RadioButtonList ID="rdoServiceCharge" runat="server" RepeatDirection="Horizontal" /></td></tr>
<tr id="row3" runat="server"><td><asp:Label ID="lblIncludeBonusProduct" runat="server" /></td><td><asp:RadioButtonList ID="rdoBonusProduct" runat="server" RepeatDirection="Horizontal" /></td></tr>
<tr><td><asp:Label ID="lblActivate" runat="server" /></td><td><asp:RadioButtonList ID="rdoActivate" runat="server" RepeatDirection="Horizontal" /></td></tr>
</table>
<asp:Button ID="btnSave" runat="server" /> <asp:Button ID="btnUpdate" runat="server" Visible="false" /> <asp:Button ID="btnCancel" runat="server" />
<div id="ErrorMessage" runat="server"></div>
</form>
</body>
</html>
