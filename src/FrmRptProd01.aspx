<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.ActReports.Web.FrmRptProd01" %>
<!DOCTYPE html>
<html>
<head runat="server"><meta charset="utf-8" /><title>財務請購(修)單</title></head>
<body>
<form id="form1" runat="server">
<asp:GridView ID="GridView1" runat="server" />
<asp:GridView ID="GridView2" runat="server" />
</form>
</body>
</html>
