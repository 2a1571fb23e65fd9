<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.ActReports.Web.FrmRptGen06" %>
<!DOCTYPE html>
<html>
<head runat="server"><meta charset="utf-8" /><title>預付款申請單</title></head>
<body>
<form id="form1" runat="server">
</form>
</body>
</html>
