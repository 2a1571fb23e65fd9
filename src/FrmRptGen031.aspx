<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.ActReports.Web.FrmRptGen031" %>
<!DOCTYPE html>
<html>
<head runat="server"><meta charset="utf-8" /><title>支出機關分攤表</title></head>
<body>
<form id="form1" runat="server">
</form>
</body>
</html>
