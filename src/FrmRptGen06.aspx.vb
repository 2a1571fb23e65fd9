Imports System.Data.SqlClient
Imports ToolsFun.MsDbFun, ToolsFun.WebMsgFun

Public Class FrmRptGen06
    Inherits System.Web.UI.Page
    Private strRptFlag As String
    Private intAcmYear, intAcmNoPrv, intAcmNo, intAcmNo1, intAcpPayYear, intAcpPayNo As Integer
    Private strAcmWordNum As String
    Private strRptStyle As String

    ''' <summary>
    ''' CInt raises a conversion error for non-numeric year or number values, while the pay number
    ''' goes through Val and becomes 0 when missing or non-numeric.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        strRptFlag = Request.QueryString("rptflag")
        intAcmYear = CInt(Request.QueryString("acmYear"))
        intAcmNo = CInt(Request.QueryString("AcmNo"))
        intAcmNo1 = CInt(Request.QueryString("AcmNo1"))
        intAcpPayYear = CInt(Request.QueryString("AcpPayYear"))
        intAcpPayNo = Val(Request.QueryString("AcpPayNo") & "")
        strAcmWordNum = Request.QueryString("AcmWordNum")
        strRptStyle = Val(Request.QueryString("rptstyle") & "")

        ' A pay number of 0 is replaced by the value from GetAutoTmpPayNoVal, keyed by year, acmNo
        ' and acmNo1, before the report is fetched.
        If intAcpPayNo = 0 Then intAcpPayNo = DB.BaseSql.DAT.BasePayVal.GetAutoTmpPayNoVal(intAcmYear, intAcmNo, intAcmYear, intAcmNo1, Nothing, Nothing, Nothing)

        '取得報表資料
        Dim objDT As DataTable
        objDT = DB.ActReports.DAT.CDC.GetGen06DT(intAcmYear, intAcmNo, strAcmWordNum, intAcpPayYear, intAcpPayNo, Nothing, Nothing, Nothing)
        ' The table is exported even when it is empty; PrintExcel then only shows a message.
        PrintExcel("Gen06", objDT)
    End Sub

    ''' <summary>
    ''' Exports ordered by GroupNo. A Nothing table does nothing; an empty one shows a message.
    ''' </summary>
    Public Shared Sub PrintExcel(ByVal parReportName As String, ByVal objDT As DataTable)
        Dim strOrderTxt, strGroupCols As String
        strGroupCols = "1"
        If Not objDT Is Nothing Then
            If objDT.Rows.Count > 0 Then
                ExcelHelper.ShowExcelObj.ShowExcel(objDT, parReportName & ".xls", "GroupNo", True, Nothing, True, Nothing, 1, 0, strGroupCols, Nothing, Nothing)
            Else
                Show("找不到該筆資料列印。")
            End If
        End If
    End Sub

End Class
