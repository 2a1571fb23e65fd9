Imports System.Data.SqlClient
Imports ToolsFun.MsDbFun, ToolsFun.WebMsgFun

Public Class FrmRptGen03
    Inherits System.Web.UI.Page

    Dim intAcmYear, intAcmNo, intAcmNo1, intAcpPayYear, intAcpPayNo, intAcpPayNo1 As Integer
    Dim strRptStyle As String = "0"
    Dim strRptFlag As String
    Dim intPage1Qty, intPage2Qty As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Every numeric parameter goes through Val, so a missing or non-numeric value becomes 0
        ' instead of failing.
        strRptFlag = Request.QueryString("RptFlag")  '報表類別
        intAcmYear = Val(Request.QueryString("acmyear") & "")  '年度
        intAcmNo = Val(Request.QueryString("acmno") & "")  '會計科目主檔 支出編號
        intAcmNo1 = Val(Request.QueryString("acmno1") & "")  '會計科目主檔(一般歲入歲出)
        intAcpPayYear = Val(Request.QueryString("acppayyear") & "")  '核定撥款單 撥款年度
        intAcpPayNo = Val(Request.QueryString("acppayno") & "")  '核定撥款單 撥款單號
        intAcpPayNo1 = Val(Request.QueryString("acppayno1") & "")  '將此撥款單號傳進存摺內  (處理預付總撥款時用)
        ' Val returns a number, which is stored as its text, so a missing rptstyle becomes "0".
        strRptStyle = Val(Request.QueryString("rptstyle") & "")
        intPage1Qty = Val(Request.QueryString("page1qty") & "")
        intPage2Qty = Val(Request.QueryString("page2qty") & "")
        ' Defaults to 5 when page1qty is missing or 0; page2qty keeps 0.
        If intPage1Qty = 0 Then intPage1Qty = 5
        ' The page does no query itself; fetching and exporting are handed to CDC.PrintExcel with
        ' the values read above.
        DB.ActReports.DAT.CDC.PrintExcel(strRptFlag, intAcmYear, intAcmNo, intAcmNo1, -1, intAcpPayYear, intAcpPayNo, intAcpPayNo1, Nothing, Nothing, -1, Nothing, Nothing, Nothing, intPage1Qty, intPage2Qty, 2, Nothing, Nothing, Nothing, "2", Nothing, "0")
    End Sub

End Class
