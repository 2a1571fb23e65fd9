Imports System.Data.SqlClient
Imports ToolsFun.MsDbFun, ToolsFun.WebMsgFun

Public Class FrmRptGen21
    Inherits System.Web.UI.Page
    Private strRptFlag As String
    Private intAcmYear, intAcmNo, intAcmNo1, intAcpPayYear, intAcpPayNo As Integer
    Private strAcmWordNum As String
    Private strRptStyle As String

    ''' <summary>
    ''' Year, acmNo and pay values go through CInt, so a non-numeric value raises an error.
    ''' intAcmNo1 is never set here, so 0 is passed.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        strRptFlag = Request.QueryString("rptflag")
        intAcmYear = CInt(Request.QueryString("acmYear"))
        intAcmNo = CInt(Request.QueryString("AcmNo"))
        intAcpPayYear = CInt(Request.QueryString("AcpPayYear"))
        intAcpPayNo = CInt(Request.QueryString("AcpPayNo"))
        strAcmWordNum = Request.QueryString("AcmWordNum")
        strRptStyle = Val(Request.QueryString("rptstyle") & "")
        ' The query-string word number is passed on, and both page quantities are 0; fetching and
        ' exporting happen in CDC.PrintExcel.
        DB.ActReports.DAT.CDC.PrintExcel(strRptFlag, intAcmYear, intAcmNo, intAcmNo1, -1, intAcpPayYear, intAcpPayNo, 0, Nothing, strAcmWordNum, -1, Nothing, Nothing, Nothing, 0, 0, 2, Nothing, Nothing, Nothing, "2", Nothing, "0")
    End Sub


End Class
