Imports System.Data.SqlClient
Imports ToolsFun.MsDbFun, ToolsFun.WebMsgFun

Public Class FrmRptGen02
    Inherits System.Web.UI.Page
    Private strRptFlag As String
    Private intAcmYear, intAcmNoPrv, intAcmNo1, intAcpPayYear, intAcpPayNo As Integer
    Private strAcmWordNum As String
    Private strMainCode As String

    ''' <summary>
    ''' strMainCode holds six colon-separated parts: year, previous acmNo, acmNo1, pay year, pay
    ''' number, word number. Fewer than six parts raise an index error, and a non-numeric value in
    ''' the first five raises a conversion error.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        strMainCode = Request.QueryString("strMainCode")
        If strMainCode <> "" Then
            Dim strMainCodes() As String
            strMainCodes = Split(strMainCode, ":")
            intAcmYear = CInt(strMainCodes(0))
            intAcmNoPrv = CInt(strMainCodes(1))
            intAcmNo1 = CInt(strMainCodes(2))
            intAcpPayYear = CInt(strMainCodes(3))
            intAcpPayNo = CInt(strMainCodes(4))
            strAcmWordNum = strMainCodes(5)
        Else
            Call Show("無資料可列印")
            ' Stops here so the report query never runs with all-zero keys.
            Exit Sub
        End If

        Dim objDT As DataTable
        objDT = DB.ActReports.DAT.CDC.GetGen02DT(intAcmYear, intAcmNoPrv, intAcpPayYear, intAcpPayNo, intAcmNo1, Nothing, strAcmWordNum, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "2")

        ' Rows are exported as Excel; an empty result only shows a message.
        If objDT.Rows.Count > 0 Then
            PrintExcel("Gen02", objDT)
        Else
            Call Show("無資料可列印")
        End If
    End Sub

    ''' <summary>
    ''' Shared, so other pages can export a table without an instance. No sort order text is set
    ''' before the call, and the file is named after the report.
    ''' </summary>
    Public Shared Sub PrintExcel(ByVal parReportName As String, ByVal objDT As DataTable)
        Dim strOrderTxt, strGroupCols As String
        strGroupCols = "1"
        If Not objDT Is Nothing Then
            If objDT.Rows.Count > 0 Then
                ExcelHelper.ShowExcelObj.ShowExcel(objDT, parReportName & ".xls", strOrderTxt, True, Nothing, True, Nothing, 1, 0, strGroupCols, Nothing, Nothing)
            Else
                Show("找不到該筆資料列印。")
            End If
        End If
    End Sub

End Class
