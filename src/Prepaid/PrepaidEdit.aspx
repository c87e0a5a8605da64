<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="PrepaidEdit.aspx.vb" Inherits="RewardPointSetting.PrepaidEdit" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Prepaid Product</title></head>
<body>
<form id="form1" runat="server">
<h2><asp:Label ID="lblHeader" runat="server" /></h2>
<table class="blue">
<tr><td><asp:Label ID="lblPrepaidProductCode" runat="server" /></td><td><asp:TextBox ID="txtPrepaidProductCode" runat="server" /> <span id="selectProductText" runat="server"></span> <asp:Label ID="lblPrepaidProductValidate" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblPrepaidProductName" runat="server" /></td><td><asp:TextBox ID="txtPrepaidProductName" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblPrepaidAmount" runat="server" /></td><td><asp:TextBox ID="txtPrepaidAmount" runat="server" /> <asp:Label ID="lblPrepaidAmountValidate" runat="server" /></td></tr>
<tr id="trExpireDate" runat="server"><td><asp:Label ID="lblExpireDate" runat="server" /></td><td>
<asp:RadioButton ID="optNoExpire" runat="server" GroupName="Expire" /><br />
<asp:RadioButton ID="optExpireDate" runat="server" GroupName="Expire" /> <span id="date_enddate" runat="server"></span> <asp:Label ID="lblExpireDateValidate" runat="server" /><br />
<asp:RadioButton ID="optExpireAfter" runat="server" GroupName="Expire" /> <asp:TextBox ID="txtExpireAfterDay" runat="server" /> <asp:Label ID="lblExpireAfterDay" runat="server" /> <asp:Label ID="lblExpireAfterDayValidate" runat="server" /></td></tr>
</table>
<asp:Button ID="btnSave" runat="server" /> <asp:Button ID="btnUpdate" runat="server" /> <asp:Button ID="btnCancel" runat="server" />
<div id="ErrorMessage" runat="server"></div>
</form>
</body>
</html>
