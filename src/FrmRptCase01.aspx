<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.ActReports.Web.FrmRptCase01" %>
<!DOCTYPE html>
<html>
<head runat="server"><meta charset="utf-8" /><title>經費動支請示單</title></head>
<body>
<form id="form1" runat="server">
</form>
</body>
</html>
