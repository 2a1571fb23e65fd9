Imports DB.BasicData.DAT
Imports DB.ActReports.DAT

Public Class FrmRptCase01
    Inherits System.Web.UI.Page
    Dim strRptFlag As String
    Dim intAcmYear As Integer
    Dim intAcmNo As Integer
    Dim intAcmNo1 As Integer
    Dim strAcmWordNum As String
    Dim bolDownLoadFlag As Boolean = False
    Dim intPage1Qty As Integer
    Dim intPage2Qty As Integer
    Dim strRptStyle As String = "0"

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        '擺置開始
        strRptFlag = Request.QueryString("RptFlag")
        ' Request.QueryString returns a String that is converted to Integer implicitly; a missing
        ' parameter becomes 0, while text that is not a number raises a conversion error instead
        ' of falling back.
        intAcmYear = Request.QueryString("AcmYear")
        intAcmNo = Request.QueryString("AcmNo")
        intAcmNo1 = Request.QueryString("AcmNo1")
        strAcmWordNum = Request.QueryString("AcmWordNum")
        ' Val, unlike the implicit conversions above, yields 0 for a missing or non-numeric page
        ' quantity, so these two counts never raise an error here.
        intPage1Qty = Val(Request.QueryString("page1qty"))
        intPage2Qty = Val(Request.QueryString("page2qty"))
        ' The style keeps its field default "0" only when the rptstyle parameter is absent; an
        ' empty value is passed through as it is.
        strRptStyle = If(Request.QueryString("rptstyle"), strRptStyle)
        ActCDCCase01()
    End Sub

    Private Sub ActCDCCase01()
        Dim dtPrintDT As DataTable
        dtPrintDT = DB.ActReports.DAT.CDC.GetCase01DT(intAcmYear, intAcmNo,
                                                      Nothing, strAcmWordNum, -1, Nothing, Nothing, Nothing, intAcmNo1,
                                                      intPage1Qty, intPage2Qty, strRptStyle, Nothing, Nothing, Nothing, Nothing)

        ' The flag is used unchanged only when a dot appears after its first character, so
        ' "Case01" becomes "Case01.xls" while "Case01.xlsx" is kept; a flag starting with a dot,
        ' such as ".xls", gets ".xls" appended again.
        If strRptFlag.IndexOf(".") > 0 Then
            strRptFlag = strRptFlag
        Else
            strRptFlag = strRptFlag & ".xls"
        End If
        '傳入時間
        Dim strCreateDate As String = ""

        Call ExcelHelper.ShowExcelObj.ShowExcel(dtPrintDT, strRptFlag, strCreateDate, strRptStyle, Nothing, True, Nothing, 1, 0, "1", Nothing, Nothing)
    End Sub

End Class
