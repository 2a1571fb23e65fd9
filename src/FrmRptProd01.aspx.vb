' Exports an Excel report from one of two CDC queries. Page_Load fills the fields from the
' request, and the payment numbers pick the branch: ActAcpPayProd01 when either is above zero,
' otherwise ActCDCProd01. Both branches scan the rows for two markers and add them to the template
' name before handing table and name to ShowExcel, so the file name depends on the data.
Imports DB.ActReports
Imports DB.ActReports.DAT

Public Class FrmRptProd01
    Inherits System.Web.UI.Page

    Private strRptFlag As String
    Private intAcmYear As Integer
    Private intAcmNo As Integer
    Private intAcmNo1 As Integer
    Private strAcmWordNum As String
    Private intAcpPayYear As Integer = 0
    Private intAcpPayNo As Integer = 0
    Private intAcpPayNo1 As Integer = 0
    Private bolDownLoadFlag As Boolean = False
    Private intPage1Qty As Integer
    Private intPage2Qty As Integer
    Private strRptStyle As String = "0"
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        strRptFlag = System.IO.Path.GetFileName(Request.QueryString("RptFlag"))
        ' These use implicit conversion rather than Val: a missing key becomes 0, but non-numeric
        ' text throws.
        intAcmYear = Request.QueryString("AcmYear")
        intAcmNo = Request.QueryString("AcmNo")
        intAcmNo1 = Request.QueryString("AcmNo1")
        strAcmWordNum = Request.QueryString("AcmWordNum")

        intAcpPayYear = Val(Request.QueryString("acppayyear") & "")
        intAcpPayNo = Val(Request.QueryString("acppayno") & "")
        intAcpPayNo1 = Val(Request.QueryString("acppayno1") & "")

        intPage1Qty = Val(Request.QueryString("page1qty") & "")
        intPage2Qty = Val(Request.QueryString("page2qty") & "")

        ' The "0" default survives only when rptstyle is absent; the text is later passed through
        ' CBool, where "0" is False and "1" True.
        strRptStyle = If(Request.QueryString("rptstyle"), strRptStyle)
        If intAcpPayNo > 0 OrElse intAcpPayNo1 > 0 Then
            ActAcpPayProd01()
            Exit Sub
        End If

        ActCDCProd01()
    End Sub


    Private Sub ActCDCProd01()
        Dim dtProd01 As DataTable
        Dim strOrderByX As String
        Dim strEtcPayFlag As String
        Dim strIT_Flag As String

        dtProd01 = DB.ActReports.DAT.CDC.GetPord01DT(intAcmYear, intAcmNo, Nothing, strAcmWordNum, -1, Nothing, Nothing, Nothing, intAcmNo1, intPage1Qty, intPage2Qty, strRptStyle, Nothing, Nothing, Nothing, Nothing)
        Dim intRowNum As Integer
        strEtcPayFlag = ""
        strIT_Flag = ""
        For intRowNum = 0 To dtProd01.Rows.Count - 1
            ' The "1" is converted to a number for the comparison, so the first row whose
            ' acmEtcPayment reads as 1 sets the flag and ends the scan.
            If Val(dtProd01.Rows(intRowNum).Item("acmEtcPayment") & "") = "1" Then
                strEtcPayFlag = "1"
                Exit For
            End If
        Next

        For intRowNum = 0 To dtProd01.Rows.Count - 1
            ' A DBNull budget source gives an empty string here and never matches "30".
            If dtProd01.Rows(intRowNum).Item("acvBgtSourceCode").ToString = "30" Then
                strIT_Flag = "-1"
                Exit For
            End If
        Next
        ' Only the text before the first dot is kept and ".xls" is added after the flags, e.g.
        ' "Prod01.xls" with both flags becomes "Prod011-1.xls"; a name starting with a dot takes
        ' the else branch.
        If strRptFlag.IndexOf(".") > 0 Then
            strRptFlag = strRptFlag.Split(New Char() {"."c})(0) & strEtcPayFlag & strIT_Flag & ".xls"
        Else
            strRptFlag = strRptFlag & strEtcPayFlag & strIT_Flag & ".xls"
        End If

        strOrderByX = ""

        ExcelHelper.ShowExcelObj.ShowExcel(dtProd01, strRptFlag, strOrderByX, CBool(strRptStyle), Nothing, True, Nothing, 1, 0, "1", Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' This follows the same steps as ActCDCProd01, but the query also takes the payment year and
    ''' payment number range.
    ''' </summary>
    Private Sub ActAcpPayProd01()
        Dim dtProd01 As DataTable
        Dim strOrderByX As String
        Dim strEtcPayFlag As String
        Dim strIT_Flag As String

        dtProd01 = DB.ActReports.DAT.CDC.GetAcpPayPord01DT(intAcmYear, intAcmNo, intAcpPayYear, intAcpPayNo, intAcpPayNo1, intAcmNo1, Nothing, strAcmWordNum, -1, Nothing, Nothing, Nothing, -1, intPage1Qty, intPage2Qty, strRptStyle, Nothing, Nothing, Nothing, Nothing)
        Dim intRowNum As Integer
        strEtcPayFlag = ""
        For intRowNum = 0 To dtProd01.Rows.Count - 1
            If Val(dtProd01.Rows(intRowNum).Item("acmEtcPayment") & "") = "1" Then
                strEtcPayFlag = "1"
                Exit For
            End If
        Next
        strIT_Flag = ""
        For intRowNum = 0 To dtProd01.Rows.Count - 1
            If dtProd01.Rows(intRowNum).Item("acvBgtSourceCode").ToString = "30" Then
                strIT_Flag = "-1"
                Exit For
            End If
        Next
        If strRptFlag.IndexOf(".") > 0 Then
            strRptFlag = strRptFlag.Split(New Char() {"."c})(0) & strEtcPayFlag & strIT_Flag & ".xls"
        Else
            strRptFlag = strRptFlag & strEtcPayFlag & strIT_Flag & ".xls"
        End If

        strOrderByX = ""
        ExcelHelper.ShowExcelObj.ShowExcel(dtProd01, strRptFlag, strOrderByX, CBool(strRptStyle), Nothing, True, Nothing, 1, 0, "1", Nothing, Nothing)
    End Sub
End Class
