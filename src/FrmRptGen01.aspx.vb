Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DB.BasicData.DAT
Imports DB.SystemData.DAT
Imports DB.LSBAct.DAT
Imports DB.ActReports.DAT
Imports ToolsFun.MsDbFun
Imports ToolsFun.StrFun

Public Class FrmRptGen01
    Inherits System.Web.UI.Page
    Protected WithEvents DataGrid1 As System.Web.UI.WebControls.DataGrid
    Protected WithEvents TBAcmWordNum As System.Web.UI.WebControls.TextBox
    Protected WithEvents DDLBgtDepName As System.Web.UI.WebControls.DropDownList
    Protected WithEvents DDLAcpPassFlag As System.Web.UI.WebControls.DropDownList
    Protected WithEvents TBAcpMemo As System.Web.UI.WebControls.TextBox
    Protected WithEvents LBMemo As System.Web.UI.WebControls.Label
    Protected WithEvents BtnList As System.Web.UI.WebControls.Button
    Protected WithEvents GridView1 As System.Web.UI.WebControls.GridView
    Protected WithEvents BtnListSubject As System.Web.UI.WebControls.Button
    Protected WithEvents GVGroupPlan As System.Web.UI.WebControls.GridView
    Protected WithEvents BtnPrint As System.Web.UI.WebControls.Button
    Protected WithEvents CBFormat As System.Web.UI.WebControls.CheckBox

    Dim strRptFlag As String
    Dim intAcmYear As Int32
    Dim intAcmNoPrv As Int32
    Dim intAcmNo1 As Int32 = 0
    Dim intAcmNo2 As Int32 = 0
    Dim intAcpPayYear As Int32
    Dim intAcpPayNo As Int32
    Dim intAcpPayNo1 As Int32 = 0
    Dim strAcmWordNum As String
    Dim strAcmKidNum As String
    Dim strBgtDepCode As String
    Dim strWorkDepCode As String
    Dim strDefUserNo As String
    Dim strDirectPrintFlag As String
    Dim strVisaStage As String
    Dim strPrintAddVisaFlag As String = "0"
    Dim intAcmNo As Integer = 0

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The session user is checked before the unit and user numbers are read from the session
        ' below.
        DB.LSBAct.DAT.BasicData.CheckSession(Me, Session("Default_UserName"), 1)
        strBgtDepCode = Session("Default_UnitNo")
        strDefUserNo = Session("Default_UserNo")

        ' If(...) turns a missing rptflag into an empty string so it is never Nothing when passed
        ' to PrintExcel.
        strRptFlag = If(Request.QueryString("rptflag"), "")
        intAcmYear = Request.QueryString("acmYear")
        intAcmNoPrv = Request.QueryString("AcmNoPrv") '原請核編號
        intAcmNo = Request.QueryString("AcmNo") '原請核編號
        intAcmNo1 = Val(Request.QueryString("acmno1"))
        intAcpPayYear = Request.QueryString("AcpPayYear") '付款傳票年度
        intAcpPayNo = Request.QueryString("AcpPayNo") '付款傳票編號
        ' Like the other direct conversions, a missing AcpPayNo1 becomes 0 but non-numeric text
        ' raises a conversion error, unlike acmno1 above, which goes through Val.
        intAcpPayNo1 = Request.QueryString("AcpPayNo1") '付款傳票編號
        strAcmKidNum = If(Request.QueryString("acmkidNum"), "") '收支類別
        strAcmWordNum = If(Request.QueryString("acmWordNum"), "")
        strDirectPrintFlag = Request.QueryString("directprint")
        strVisaStage = If(Request.QueryString("VisaStage"), "")
        ' Val returns a Double that is stored as text, so a missing or non-numeric flag becomes
        ' "0" and "1" stays "1".
        strPrintAddVisaFlag = Val(Request.QueryString("printAddvisa")) '列印持續憑證

        ' A payment year that is absent or 0 falls back to the accounting year, e.g. acmYear=112
        ' with no AcpPayYear gives 112.
        If intAcpPayYear = 0 Then intAcpPayYear = intAcmYear

        ' IIf sends AcmNoPrv when it is non-zero and otherwise AcmNo, e.g. AcmNoPrv=0 and AcmNo=15
        ' sends 15; IIf evaluates both values either way.
        DB.ActReports.DAT.CDC.PrintExcel(strRptFlag, intAcmYear, IIf(intAcmNoPrv = 0, intAcmNo, intAcmNoPrv), intAcmNo1,
                   -1, intAcpPayYear, intAcpPayNo, intAcpPayNo1, Nothing, strAcmWordNum, -1, Nothing, Nothing, Nothing, 0, 0, 2, Nothing, Nothing, Nothing, "2", strVisaStage, strPrintAddVisaFlag)

    End Sub

    '依列印格式設定實際名稱
    Function SetBookPlanCodeName(ByVal DetailDT As DataTable, Optional ByVal PK_Year As Int32 = 0) '列印書類-一級計畫
        ' The code table is loaded once for the given year; each row's PrintPlanName is then
        ' resolved through it for levels "3~4", and setLevel indents each level after a "－". Rows
        ' are changed in place and the same table is returned.
        Dim i As Int32
        Dim dsCode As DataSet = New DataSet()
        ' The year is an Int32, so concatenating it into the SQL text yields only a number; the
        ' default 0 selects codCodeVer=0.
        dsCode.Tables.Add(GetDbTable("SELECT plnPlanCode as Code, plnPlanName FROM codPlanCode WHERE codCodeVer=" & PK_Year & " ORDER BY 1", Nothing, Nothing, Nothing, -1))
        For i = 0 To DetailDT.Rows.Count - 1
            DetailDT.Rows(i)("PrintPlanName") = setLevel(GetNameRanks(GetNameRowsAry(dsCode, "|", DetailDT.Rows(i)("PrintPlanName") & ""), "3~4", "－", Nothing), "－") '實際內容
        Next
        Return DetailDT
    End Function

    '依列印格式設定實際名稱
    Function SetBookOutlayCodeName(ByVal DetailDT As DataTable, Optional ByVal PK_Year As Int32 = 0) '列印書類-二級計畫
        Dim i As Int32
        Dim dsCode As DataSet = New DataSet()
        dsCode.Tables.Add(GetDbTable("SELECT oulOutlayCode as Code, oulOutlayName FROM codOutlayCode WHERE codCodeVer=" & PK_Year & " ORDER BY 1", Nothing, Nothing, Nothing, -1))
        For i = 0 To DetailDT.Rows.Count - 1
            ' This works the same way as the plan version, but uses the outlay code table and
            ' levels "1~3".
            DetailDT.Rows(i)("PrintOutlayName") = setLevel(GetNameRanks(GetNameRowsAry(dsCode, "|", DetailDT.Rows(i)("PrintOutlayName") & ""), "1~3", "－", Nothing), "－") '實際內容
        Next
        Return DetailDT
    End Function

    '把傳入格式套入等級
    Public Function setLevel(ByVal oName As String, _
                             ByVal oStr As String, _
                             Optional ByVal levStr As String = "　", _
                             Optional ByVal levStart As Int32 = 1) As String
        Dim strArray() As String
        Dim strReturn As String = ""
        Dim idx As Integer

        ' Split breaks the name on the separator; a name with no separator gives one piece and is
        ' returned unchanged.
        strArray = Split(oName, oStr)
        If strArray.Length = 1 Then Return oName
        For idx = 0 To strArray.Length - 1
            strReturn &= strArray(idx) & IIf(idx < strArray.Length - 1, _
                                             oStr & StrDup(idx + levStart, levStr), "")
        Next

        Return strReturn

    End Function


End Class
