<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="RedeemEdit.aspx.vb" Inherits="RewardPointSetting.RedeemEdit" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Redeem Point Setting</title></head>
<body>
<form id="form1" runat="server">
<h2><asp:Label ID="lblHeader" runat="server" /></h2>
<table class="blue">
<tr><td><asp:Label ID="lblRedeemName" runat="server" /></td><td><asp:TextBox ID="txtRewardName" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblStartDate" runat="server" /></td><td><span id="date_startdate" runat="server"></span> <span id="validate_startdate" runat="server"></span></td></tr>
<tr><td><asp:Label ID="lblEndDate" runat="server" /></td><td><span id="date_enddate" runat="server"></span></td></tr>
<tr><td><asp:Label ID="lblRedeemType" runat="server" /></td><td><asp:DropDownList ID="ddlRedeemType" runat="server" AutoPostBack="true" /></td></tr>
<tr><td><asp:Label ID="lblRedeemPoint" runat="server" /></td><td><asp:TextBox ID="txtPoint" runat="server" /> <asp:Label ID="lblForPoint" runat="server" /> <asp:Label ID="lbPointValidate" runat="server" /></td></tr>
<tr id="RowPaymentAmount" runat="server" style="display:none;"><td><asp:Label ID="lblPaymentAmount" runat="server" /></td><td><asp:TextBox ID="txtPrice" runat="server" /> <asp:Label ID="lbforPrice" runat="server" /></td></tr>
<tr id="RowCoupon" runat="server" style="display:none;"><td><asp:Label ID="lblCouponVoucher" runat="server" /></td><td><asp:DropDownList ID="ddlCouponVoucher" runat="server" AppendDataBoundItems="true"><asp:ListItem Value="-1" Text="" /></asp:DropDownList> <asp:Label ID="lbCouponValidate" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblRemark" runat="server" /></td><td><asp:TextBox ID="txtRemark" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td><asp:Label ID="lblActivate" runat="server" /></td><td><asp:RadioButtonList ID="rdoActivate" runat="server" RepeatDirection="Horizontal" /></td></tr>
</table>
<asp:Button ID="btnSave" runat="server" /> <asp:Button ID="btnUpdate" runat="server" Visible="false" /> <asp:Button ID="btnCancel" runat="server" />
<asp:Label ID="lbError" runat="server" />
</form>
</body>
</html>
