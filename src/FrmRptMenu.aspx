<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.ActReports.Web.FrmRptMenu" %>
<!DOCTYPE html>
<html>
<head runat="server"><meta charset="utf-8" /><title>報表列印</title></head>
<body>
<form id="form1" runat="server">
字號：<asp:Label ID="LBAacmWordNum" runat="server" />
<asp:CheckBox ID="CBPrintThisDataOnly" runat="server" Text="只列印此筆資料" />
<asp:RadioButtonList ID="RBRptList" runat="server" />
<asp:Label ID="LBMsg" runat="server" Text="此階段沒有可列印的報表。" Visible="false" />
<asp:Label ID="LBMsg1" runat="server" Text="此案已有 M1 簽文資料，請由 M1 列印。" Visible="false" />
<asp:Button ID="BtnList" runat="server" Text="瀏覽" />
<asp:Button ID="BtnPrint" runat="server" Text="列印" />
<asp:CheckBox ID="CBExcel" runat="server" Text="Excel" />
<br />
<iframe id="FrameRpt" name="FrameRpt" src="<%= strFrameSrc %>" style="width:100%;height:600px"></iframe>
</form>
</body>
</html>
