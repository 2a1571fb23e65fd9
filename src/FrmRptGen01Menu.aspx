<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.ActReports.Web.FrmRptGen01Menu" %>
<!DOCTYPE html>
<html>
<head runat="server"><meta charset="utf-8" /><title>憑證黏存單選擇</title></head>
<body>
<form id="form1" runat="server">
<asp:Label ID="Label1" runat="server" Text="審核：" />
<asp:DropDownList ID="DDLAcpPassFlag" runat="server">
  <asp:ListItem Value="-1" Text="全部" />
  <asp:ListItem Value="0" Text="未審核" />
  <asp:ListItem Value="1" Text="已審核" />
</asp:DropDownList>
摘要：<asp:TextBox ID="TBAcmMemo" runat="server" />
<asp:Button ID="BtnList" runat="server" Text="查詢" />
<input type="hidden" id="TBOrderTxt" runat="server" />
<asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="false" AllowSorting="true">
  <Columns>
    <asp:TemplateField HeaderText="選取"><ItemTemplate><asp:CheckBox ID="CBdgSelect" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:BoundField DataField="acmWordNum" HeaderText="字號" SortExpression="acmWordNum" />
    <asp:BoundField DataField="BgtDepName" HeaderText="預算單位" SortExpression="BgtDepName" />
    <asp:BoundField DataField="acpPayNo" HeaderText="付款編號" SortExpression="acpPayNo" />
    <asp:BoundField DataField="acpMoney" HeaderText="金額" SortExpression="acpMoney" />
    <asp:BoundField DataField="acpMemo" HeaderText="摘要" SortExpression="acpMemo" />
  </Columns>
</asp:GridView>
<asp:CheckBox ID="CBFormat" runat="server" Text="Excel" />
<asp:Button ID="BtnPrint" runat="server" Text="列印" />
</form>
</body>
</html>
