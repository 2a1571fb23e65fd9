<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.ActReports.Web.FrmRptAdm01" %>
<%@ Register TagPrefix="ComponentArt" Namespace="ComponentArt.Web.UI" Assembly="Stubs" %>
<!DOCTYPE html>
<html>
<head runat="server"><meta charset="utf-8" /><title>案件狀態表</title></head>
<body>
<form id="form1" runat="server">
日期：<asp:TextBox ID="TBBDate" runat="server" /><ComponentArt:Calendar ID="UCBDate" runat="server" />
<asp:Label ID="Label2" runat="server" Text="～" />
<asp:TextBox ID="TBEDate" runat="server" /><ComponentArt:Calendar ID="UCEDate" runat="server" /><br />
科目：<asp:DropDownList ID="DDLAccKind" runat="server" />
預算來源：<asp:DropDownList ID="DDLBgtSource" runat="server" /><br />
預算單位：<asp:DropDownList ID="DDLBgtDep" runat="server" AutoPostBack="true" />
申請單位：<asp:DropDownList ID="DDLWorkDep" runat="server" /><br />
計畫：<asp:DropDownList ID="DDLPlan" runat="server" AutoPostBack="true" />
用途別：<asp:DropDownList ID="DDLOul" runat="server" /><br />
付款方式：<asp:DropDownList ID="DDLPayKind" runat="server">
  <asp:ListItem Value="" Text="全部" />
  <asp:ListItem Value="1" Text="一般付款" />
  <asp:ListItem Value="2" Text="預付款" />
</asp:DropDownList>
承辦人：<asp:TextBox ID="TBStaff" runat="server" />
字號：<asp:TextBox ID="TBAcmWordNum" runat="server" /><br />
摘要：<asp:TextBox ID="TBMemo" runat="server" />
金額：<asp:TextBox ID="TBMoney" runat="server" />
明細摘要：<asp:TextBox ID="TBAcvMemo" runat="server" />
明細金額：<asp:TextBox ID="TBacvMoney" runat="server" /><br />
結案：<asp:DropDownList ID="DDLFinalStatus" runat="server">
  <asp:ListItem Value="" Text="全部" />
  <asp:ListItem Value="0" Text="未結案" />
  <asp:ListItem Value="1" Text="已結案" />
</asp:DropDownList>
<asp:Button ID="BtnList" runat="server" Text="查詢" />
<asp:Button ID="BtnPrint" runat="server" Text="列印" />
<asp:CheckBox ID="CBExcel" runat="server" Text="Excel" />
<asp:DataGrid ID="DataGrid1" runat="server" />
</form>
</body>
</html>
