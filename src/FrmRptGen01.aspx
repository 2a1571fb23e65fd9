<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.ActReports.Web.FrmRptGen01" %>
<!DOCTYPE html>
<html>
<head runat="server"><meta charset="utf-8" /><title>憑證黏存單</title></head>
<body>
<form id="form1" runat="server">
<asp:TextBox ID="TBAcmWordNum" runat="server" />
<asp:DropDownList ID="DDLBgtDepName" runat="server" />
<asp:DropDownList ID="DDLAcpPassFlag" runat="server" />
<asp:TextBox ID="TBAcpMemo" runat="server" />
<asp:Label ID="LBMemo" runat="server" />
<asp:Button ID="BtnList" runat="server" Text="查詢" />
<asp:Button ID="BtnListSubject" runat="server" Text="科目" />
<asp:GridView ID="GridView1" runat="server" />
<asp:GridView ID="GVGroupPlan" runat="server" />
<asp:DataGrid ID="DataGrid1" runat="server" />
<asp:CheckBox ID="CBFormat" runat="server" Text="Excel" />
<asp:Button ID="BtnPrint" runat="server" Text="列印" />
</form>
</body>
</html>
