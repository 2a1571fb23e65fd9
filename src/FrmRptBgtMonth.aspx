<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.ActReports.Web.FrmRptBgtMonth" %>
<%@ Register TagPrefix="ComponentArt" Namespace="ComponentArt.Web.UI" Assembly="Stubs" %>
<!DOCTYPE html>
<html>
<head runat="server"><meta charset="utf-8" /><title>月分配預算表</title></head>
<body>
<form id="form1" runat="server">
日期：<asp:TextBox ID="TBBDate" runat="server" /><ComponentArt:Calendar ID="UCBDate" runat="server" />
<asp:Label ID="Label2" runat="server" Text="～" />
<asp:TextBox ID="TBEDate" runat="server" /><ComponentArt:Calendar ID="UCEDate" runat="server" /><br />
預算年度：<asp:DropDownList ID="DDLBgtYear" runat="server" />
帳別：<asp:DropDownList ID="DDLTeamName" runat="server" />
預算來源：<asp:DropDownList ID="DDLBgtSource" runat="server" />
科目：<asp:DropDownList ID="DDLAccKind" runat="server" /><br />
預算單位：<asp:DropDownList ID="DDLBgtDep" runat="server" AutoPostBack="true" />
申請單位：<asp:DropDownList ID="DDLWorkDep" runat="server" />
業務：<asp:DropDownList ID="DDLBizName" runat="server" /><br />
核定：<asp:DropDownList ID="DDLPassFlag" runat="server">
  <asp:ListItem Value="" Text="全部" />
  <asp:ListItem Value="0" Text="未核定" />
  <asp:ListItem Value="1" Text="已核定" />
</asp:DropDownList>
預算類別：<asp:DropDownList ID="DDLBgtKindSet" runat="server">
  <asp:ListItem Value="" Text="全部" />
  <asp:ListItem Value="0" Text="一般" />
  <asp:ListItem Value="1" Text="專案" />
</asp:DropDownList><br />
計畫：<asp:DropDownList ID="DDLPlan" runat="server" AutoPostBack="true" />
<asp:CheckBoxList ID="CBLPlanLevel" runat="server" RepeatDirection="Horizontal" />
用途別：<asp:DropDownList ID="DDLOul" runat="server" />
<asp:CheckBoxList ID="CBLOulLevel" runat="server" RepeatDirection="Horizontal" />
<asp:Button ID="BtnList" runat="server" Text="查詢" />
<asp:Button ID="BtnPrint" runat="server" Text="列印" />
<asp:CheckBox ID="CBExcel" runat="server" Text="Excel" />
<asp:DataGrid ID="DataGrid1" runat="server" />
</form>
</body>
</html>
