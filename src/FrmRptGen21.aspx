<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.ActReports.Web.FrmRptGen21" %>
<!DOCTYPE html>
<html>
<head runat="server"><meta charset="utf-8" /><title>公文簽呈</title></head>
<body>
<form id="form1" runat="server">
</form>
</body>
</html>
