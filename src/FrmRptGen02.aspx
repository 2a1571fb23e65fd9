<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.ActReports.Web.FrmRptGen02" %>
<!DOCTYPE html>
<html>
<head runat="server"><meta charset="utf-8" /><title>分批(期)付款表</title></head>
<body>
<form id="form1" runat="server">
</form>
</body>
</html>
