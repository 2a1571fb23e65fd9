' Reads the report selection from the query string, converts it to numbers and text, and passes it
' with fixed arguments to DB.ActReports.DAT.CDC.PrintExcel, which builds the report.
Imports System.Data.SqlClient
Imports ExcelHelper
Imports DB.ActReports

Public Class FrmRptGen031
    Inherits System.Web.UI.Page
    Private intAcmYear As Integer
    Private intAcmNo As Integer
    Private intAcmNo1 As Integer
    Private intAcpPayYear As Integer
    Private intAcpPayNo As Integer
    Private intAcpPayNo1 As Integer = 0
    Private strRptStyle As String = "0"
    Private strRptFlag As String
    Private intPage1Qty As Integer
    Private intPage2Qty As Integer
    Private strVisaStage As String


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Path.GetFileName keeps only the last segment of RptFlag, so any directory part in the
        ' query is dropped.
        strRptFlag = System.IO.Path.GetFileName(Request.QueryString("RptFlag"))
        ' Appending "" turns a missing key into an empty string, so Val gives 0; trailing text is
        ' ignored, e.g. "12ab" gives 12.
        intAcmYear = Val(Request.QueryString("acmyear") & "")
        intAcmNo = Val(Request.QueryString("acmno") & "")
        intAcmNo1 = Val(Request.QueryString("acmno1") & "")
        intAcpPayYear = Val(Request.QueryString("acppayyear") & "")
        intAcpPayNo = Val(Request.QueryString("acppayno") & "")
        intAcpPayNo1 = Val(Request.QueryString("acppayno1") & "")

        ' The number is stored back as text, so a missing or non-numeric rptstyle becomes "0".
        strRptStyle = Val(Request.QueryString("rptstyle") & "")
        intPage1Qty = Val(Request.QueryString("page1qty") & "")
        intPage2Qty = Val(Request.QueryString("page2qty") & "")
        strVisaStage = Request.QueryString("VisaStage") & ""


        ' A zero page1qty, whether sent or missing, falls back to 5; page2qty stays 0.
        If intPage1Qty = 0 Then intPage1Qty = 5


        DB.ActReports.DAT.CDC.PrintExcel(strRptFlag, intAcmYear, intAcmNo, intAcmNo1, -1, intAcpPayYear, intAcpPayNo, intAcpPayNo1, Nothing, Nothing, -1, Nothing, Nothing, Nothing, intPage1Qty, intPage2Qty, 2, Nothing, Nothing, Nothing, "2", strVisaStage, "0")

    End Sub

End Class
