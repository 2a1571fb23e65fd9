' Lists the printable forms for one expense record, found by its word number and a signing stage,
' and builds the URL of the report page the user picks. Page_Load reads every key from the query
' string into fields on each request, runs one stage-specific query (M, M1, P or P1) and passes
' the result to CreateRptDT. CreateRptDT turns the first row's kind, flags and counts into
' file-name/title rows, which are bound to RBRptList. The print and list buttons call PrintRpt
' with a style flag; it joins the selected file name to a query string made from the same fields
' and stores the target page in strFrameSrc. ASP.NET runs Page_Load before click handlers, so the
' click path sees the same values the list was built from.
Imports System.Data.SqlClient
Imports InformationSecurityDefenseFramework20
Imports ToolsFun

Partial Public Class FrmRptMenu
    Inherits System.Web.UI.Page

    Dim strAcmWordNum As String
    ''' <summary>
    ''' intDefYear comes from the session, not the query string, so every query and report URL is
    ''' limited to the year held in the user's session.
    ''' </summary>
    Dim intDefYear, intAcmNo As Integer
    Dim intAcmNo1 As Integer = 0
    Dim intAcmNo2 As Integer = 0
    Dim intAcpPayYear As Integer = 0
    Dim intAcpPayNo As Integer = 0
    Dim intAcpPayNo1 As Integer = 0
    Dim intPage1Qty, intPage2Qty As Integer
    Dim strVisaStage As String        '簽文階段
    ''' <summary>
    ''' Stays empty until PrintRpt runs for a selected item; it then holds a relative URL to a
    ''' report page with all record keys in its query string.
    ''' </summary>
    Public strFrameSrc As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' These keys are read again on every request, postbacks included, because page fields do
        ' not survive between requests and the button handlers depend on them. Concatenating with
        ' "" turns a missing key into an empty string. Val then gives 0 for a missing or empty
        ' number and reads only the leading digits, so "12x" becomes 12.
        strAcmWordNum = Request.QueryString("acmWordNum") & ""
        intAcmNo = Val(Request.QueryString("acmno") & "")
        intAcmNo1 = Val(Request.QueryString("acmno1") & "")
        intAcmNo2 = Val(Request.QueryString("acmno2") & "")
        intAcpPayYear = Val(Request.QueryString("acpPayYear") & "")
        intAcpPayNo = Val(Request.QueryString("acpPayNo") & "")
        intAcpPayNo1 = Val(Request.QueryString("acpPayNo1") & "")
        intPage1Qty = Val(Request.QueryString("page1qty") & "")
        intPage2Qty = Val(Request.QueryString("page2qty") & "")

        ' A missing session value converts to 0 when assigned to the Integer field. The queries
        ' would then match year 0.
        intDefYear = Session("Default_Year")

        strVisaStage = Request.QueryString("visastage")

        If Not IsPostBack Then

            ' The word number is shown only after HTML encoding, because it comes straight from
            ' the query string.
            LBAacmWordNum.Text = Defense_XSS_Net20.XSSHtmlEncode_20(strAcmWordNum, 99)

            ' Runs before the stage query so CBPrintThisDataOnly is already visible or hidden when
            ' the list appears.
            ChkAcmWordNum()

            Dim dt As DataTable
            ' Each stage reads a different table: M reads actMain, M1 reads actMain1, P reads
            ' actPay and P1 reads actPay1. Any stage value not listed leaves dt unassigned.
            Select Case strVisaStage
                Case "M"
                    dt = GetMStageDT()
                Case "M1"
                    dt = GetM1StageDT()
                Case "M2"
                Case "P"
                    dt = GetPStageDT()
                Case "P1"
                    dt = GetP1StageDT()
            End Select
            With RBRptList
                ' In stage M, a word number that already has actMain1 rows shows LBMsg1 and leaves
                ' the list unbound and empty. Because of the early exit, LBMsg keeps its markup
                ' state in that case.
                If strVisaStage = "M" AndAlso ChkAcmWordNumInM1() > 0 Then
                    LBMsg1.Visible = True
                    Exit Sub
                End If
                .DataSource = dt
                .DataTextField = "rptTitleName"
                .DataValueField = "rptFileName"
                .DataBind()
                ' An empty list shows LBMsg. When exactly one form is offered it is preselected,
                ' so the user can press print straight away.
                If .Items.Count = 0 Then
                    LBMsg.Visible = True
                Else
                    LBMsg.Visible = False
                    If .Items.Count = 1 Then .Items(0).Selected = True
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Counts actMain1 rows in the session year whose parent actMain row matches the word number.
    ''' The parent's word number is taken as the top word number, else the source word number, else
    ''' its own acmWordNum. Quotes in the input are doubled to keep the SQL literal intact.
    ''' </summary>
    Private Function ChkAcmWordNumInM1() As Integer
        Dim strSQL As String
        strSQL = " Select Count(*) From actMain1 M1  " & vbCrLf & _
                 "       Where  M1.acmYear=" & intDefYear & vbCrLf & _
                 "           And M1.acmNo In (" & vbCrLf & _
                 "               Select acmNo From actMain M Where M.acmYear=M1.acmYear " & vbCrLf & _
                 "                        And IsNull(IsNull(M.acmTopWordNum, M.acmSourWordNum), M.acmWordNum)='" & Replace(strAcmWordNum, "'", "''") & "'" & vbCrLf & _
                 "               )"
        Return MsDbFun.GetDbVal(strSQL, Nothing, Nothing, Nothing, -1)
    End Function

    ''' <summary>
    ''' Shows the "print this data only" checkbox only when the first actMain row with this exact
    ''' word number has a kind equal to "other" (whole value, any case) and has a top or source word
    ''' number. Otherwise the box is hidden and unchecked, so a stale check cannot reach PrintRpt's
    ''' printaddvisa flag. This lookup is not filtered by year.
    ''' </summary>
    Private Sub ChkAcmWordNum()
        Dim strSQL As String
        strSQL = " Select * From actMain M Where M.acmWordNum='" & Replace(strAcmWordNum, "'", "''") & "'"
        Dim dt As DataTable = MsDbFun.GetDbTable(strSQL, Nothing, Nothing, Nothing, -1)
        ' No match behaves like a non-matching kind: the box is hidden and cleared.
        If dt.Rows.Count > 0 Then
            If LCase(dt.Rows(0).Item("acmKidNum") & "") = LCase("Other") AndAlso _
                    (dt.Rows(0).Item("acmTopWordNum") & "" <> "" OrElse _
                    dt.Rows(0).Item("acmSourWordNum") & "" <> "") Then
                CBPrintThisDataOnly.Visible = True
            Else
                With CBPrintThisDataOnly
                    .Visible = False
                    .Checked = False
                End With
            End If
        Else
            With CBPrintThisDataOnly
                .Visible = False
                .Checked = False
            End With
        End If
    End Sub

    ''' <summary>
    ''' Reads the main record for the word number in the session year. actMainDocFlag is "1" when an
    ''' actMainDoc row with empty or zero acmNo1 joins. ProdData counts the record's actDtlProd
    ''' rows. 簽文期標 defaults to "0". Distinct can still return several rows, but CreateRptDT reads
    ''' only the first.
    ''' </summary>
    Private Function GetMStageDT() As DataTable
        Dim strSQL As String
        strSQL = " Select Distinct IsNull(M.acmAutoPrePayFlag, '0') As acmAutoPrePayFlag " & vbCrLf & _
                 "           , M.AcmKidNum, IsNull(M.acmProdLevelKind,'0') As 簽文期標 " & vbCrLf & _
                 "           , (Case When IsNull(MD.acmNo,0)=0 Then '0' Else '1' End) As actMainDocFlag " & vbCrLf & _
                 "           , (Select Count(*) From actDtlProd PD Where PD.acmYear=M.acmYear And PD.acmNo=M.acmNo ) As ProdData " & vbCrLf & _
                 "                   From actMain M " & vbCrLf & _
                 "               Left Join actMainDoc MD On M.acmYear=MD.acmYear And M.acmNo=MD.acmNo And IsNull(MD.acmNo1,0)=0 " & vbCrLf & _
                 "                               Where M.acmYear =" & intDefYear & " And M.acmWordNum='" & Replace(strAcmWordNum, "'", "''") & "'"
        Dim dt As DataTable = MsDbFun.GetDbTable(strSQL, Nothing, Nothing, Nothing, -1)
        Return CreateRptDT(dt)
    End Function

    ''' <summary>
    ''' Works like the M stage but starts from actMain1 and filters by the acmNo1 passed in the
    ''' query string. The parent actMain row is matched by its effective word number (top, else
    ''' source, else own). ProdData counts only product rows for that acmNo1.
    ''' </summary>
    Private Function GetM1StageDT() As DataTable
        Dim strSQL As String
        strSQL = " Select Distinct " & vbCrLf & _
                 "                   IsNull(M1.acmAutoPrePayFlag, '0') As acmAutoPrePayFlag " & vbCrLf & _
                 "           , M.AcmKidNum, IsNull(M1.acmProdLevelKind,'0') As 簽文期標 " & vbCrLf & _
                 "               , M1.AcmKidNum, (Case When IsNull(MD.acmNo,0)=0 Then '0' Else '1' End) As actMainDocFlag " & vbCrLf & _
                 "           , (Select Count(*) From actDtlProd PD Where PD.acmYear=M1.acmYear And PD.acmNo=M1.acmNo And PD.acmNo1=M1.acmNo1 ) As ProdData " & vbCrLf & _
                 "       From actMain1 M1 " & vbCrLf & _
                 "               Left Join actMain M On M.acmYear=M1.acmYear And M.acmNo=M1.acmNo " & vbCrLf & _
                 "               Left Join actMainDoc MD On M.acmYear=MD.acmYear And M.acmNo=MD.acmNo And IsNull(MD.acmNo1,0)=0 " & vbCrLf & _
                 "                               Where M1.acmYear =" & intDefYear & vbCrLf & _
                 "                   And IsNull(IsNull(M.acmTopWordNum, M.acmSourWordNum),M.acmWordNum)='" & Replace(strAcmWordNum, "'", "''") & "'" & vbCrLf & _
                 "                   And M1.acmNo1=" & intAcmNo1
        Dim dt As DataTable = MsDbFun.GetDbTable(strSQL, Nothing, Nothing, Nothing, -1)
        Return CreateRptDT(dt)
    End Function

    ''' <summary>
    ''' Reads the payment record given by acpPayYear and acpPayNo. PlanCodeCnt and PlanCateCnt count
    ''' distinct plan codes and plan categories among its actPayVisa rows; a visa row belongs to the
    ''' record through acmNoPrv when set, else acmNo. acvPrePayFlag is the highest pre-pay flag
    ''' among those rows. ProdData counts payment product rows with acpPayNo1 = 0.
    ''' </summary>
    Private Function GetPStageDT() As DataTable
        Dim strSQL As String
        strSQL = " Select Distinct AcmKidNum, acmProdKind " & vbCrLf & _
                 "           , ( Select count(Distinct acvPlanCode) From actPayVisa PVD   " & vbCrLf & _
                 "                       Where PVD.acmYear=P.acmYear And IsNull(PVD.acmNoPrv, PVD.acmNo) =P.acmNo  " & vbCrLf & _
                 "                           And PVD.acpPayYear = P.acpPayYear And PVD.acpPayNo=P.acpPayNo ) As PlanCodeCnt " & vbCrLf & _
                 "           , ( Select count(Distinct acvPlanCateCode) From actPayVisa PVD   " & vbCrLf & _
                 "                       Where PVD.acmYear=P.acmYear And IsNull(PVD.acmNoPrv, PVD.acmNo) =P.acmNo  " & vbCrLf & _
                 "                           And PVD.acpPayYear = P.acpPayYear And PVD.acpPayNo=P.acpPayNo ) As PlanCateCnt " & vbCrLf & _
                 "           , (Case When IsNull(MD.acmNo,0)=0 Then '0' Else '1' End) As actMainDocFlag " & vbCrLf & _
                 "           , IsNull(acpAutoPrePayFlag,'0') As acmAutoPrePayFlag " & vbCrLf & _
                 "           , ( Select Max(IsNull(acvPrePayFlag, '0')) From actPayVisa PVD Where PVD.acmYear=P.acmYear And IsNull(PVD.acmNoPrv, PVD.acmNo)=P.acmNo And PVD.acpPayYear =P.acpPayYear And PVD.acpPayNo=P.acpPayNo) As acvPrePayFlag " & vbCrLf & _
                 "           ,( Select Count(acpPayNo1) From actPayDtlProd PP Where PP.acmYear = P.acmYear And PP.acmNo = P.acmNo And PP.acpPayYear = P.acpPayYear And PP.acpPayNo = P.acpPayNo And PP.acpPayNo1=0) As ProdData " & vbCrLf & _
                 "               From actPay P " & vbCrLf & _
                 "           Left Join actMain M On M.acmYear=P.acmYear And M.acmNo=P.acmNo " & vbCrLf & _
                 "           Left Join actMainDoc MD On M.acmYear=MD.acmYear And M.acmNo=MD.acmNo And IsNull(MD.acmNo1,0)=0 " & vbCrLf & _
                 "       Where P.acmYear =" & intDefYear & " And acmWordNum='" & Replace(strAcmWordNum, "'", "''") & "' " & vbCrLf & _
                 "               And P.acpPayYear=" & intAcpPayYear & " And P.acpPayNo=" & intAcpPayNo
        Dim dt As DataTable = MsDbFun.GetDbTable(strSQL, Nothing, Nothing, Nothing, -1)
        Return CreateRptDT(dt)
    End Function

    ''' <summary>
    ''' Reads the sub-payment row picked by acpPayNo1. It uses the same counts as the P stage, taken
    ''' from actPayVisa1 and limited to that acpPayNo1. This query has no actMainDoc flag and no
    ''' pre-pay columns, so CreateRptDT never adds Gen06 for this stage.
    ''' </summary>
    Private Function GetP1StageDT() As DataTable
        Dim strSQL As String
        strSQL = " Select Distinct AcmKidNum, acmProdKind " & vbCrLf & _
                 "           , ( Select count(Distinct acvPlanCode) From actPayVisa1 PV1D   " & vbCrLf & _
                 "                       Where PV1D.acmYear=P1.acmYear And IsNull(PV1D.acmNoPrv, PV1D.acmNo) =P1.acmNo  " & vbCrLf & _
                 "                         And PV1D.acpPayYear = P1.acpPayYear And PV1D.acpPayNo=P1.acpPayNo And PV1D.acpPayNo1=P1.acpPayNo1  " & vbCrLf & _
                 "              ) As PlanCodeCnt " & vbCrLf & _
                 "           , ( Select count(Distinct acvPlanCateCode) From actPayVisa1 PV1D   " & vbCrLf & _
                 "                       Where PV1D.acmYear=P1.acmYear And IsNull(PV1D.acmNoPrv, PV1D.acmNo) =P1.acmNo  " & vbCrLf & _
                 "                         And PV1D.acpPayYear = P1.acpPayYear And PV1D.acpPayNo=P1.acpPayNo And PV1D.acpPayNo1=P1.acpPayNo1  " & vbCrLf & _
                 "              ) As PlanCateCnt " & vbCrLf & _
                 "           , ( Select Count(acpPayNo1) From actPayDtlProd PP Where PP.acmYear=P1.acmYear And PP.acmNo=P1.acmNo " & vbCrLf & _
                 "                                   And PP.acpPayYear =P1.acpPayYear And PP.acpPayNo=P1.acpPayNo And PP.acpPayNo1=P1.acpPayNo1 " & vbCrLf & _
                 "               ) As ProdData " & vbCrLf & _
                 "       From actPay1 P1 " & vbCrLf & _
                 "           Left Join actMain M On M.acmYear=P1.acmYear And M.acmNo=P1.acmNo " & vbCrLf & _
                 "       Where P1.acmYear =" & intDefYear & " And M.acmWordNum='" & Replace(strAcmWordNum, "'", "''") & "' " & vbCrLf & _
                 "               And P1.acpPayYear=" & intAcpPayYear & " And P1.acpPayNo=" & intAcpPayNo & vbCrLf & _
                 "               And P1.acpPayNo1=" & intAcpPayNo1
        Dim dt As DataTable = MsDbFun.GetDbTable(strSQL, Nothing, Nothing, Nothing, -1)
        Return CreateRptDT(dt)
    End Function


    ''' <summary>
    ''' The style flag passed on is "2" when CBExcel is checked and "1" otherwise. The list button
    ''' passes "0".
    ''' </summary>
    Protected Sub BtnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnPrint.Click
        Dim PrintFlg As String
        If CBExcel.Checked Then
            PrintFlg = "2"
        Else
            PrintFlg = "1"
        End If
        PrintRpt(PrintFlg)
    End Sub

    Protected Sub BtnList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnList.Click
        PrintRpt("0")
    End Sub

    ''' <summary>
    ''' Builds the common key string once, then, for each selected list item, adds the
    ''' report-specific part and stores the target page. If nothing is selected, strFrameSrc is left
    ''' unchanged. The word number is URL-encoded because it is free text; the numeric keys need no
    ''' encoding.
    ''' </summary>
    Private Sub PrintRpt(ByVal parStyleFlag As String)
        Dim strRpt As String
        strRpt = "acmYear=" & intDefYear & "&acmNo=" & intAcmNo & "&acmno1=" & intAcmNo1 & "&acppayyear=" & intAcpPayYear & "&acppayno=" & intAcpPayNo & _
                 "&acppayno1=" & intAcpPayNo1 & "&page1qty=" & intPage1Qty & "&page2qty=" & intPage2Qty & _
                 "&acmwordnum=" & Server.UrlEncode(strAcmWordNum) & "&rptstyle=" & parStyleFlag & "&printaddvisa=" & IIf(CBPrintThisDataOnly.Checked, "1", "0")
        For I As Integer = 0 To RBRptList.Items.Count - 1
            If RBRptList.Items(I).Selected Then
                Select Case RBRptList.Items(I).Value
                    Case "Prod01.xls" '"財務請購(修)單"
                        strRpt &= "&rptflag=" & RBRptList.Items(I).Value
                        strFrameSrc = "../UI.ActReports.Web/FrmRptProd01.aspx?" & strRpt
                    Case "Prod02.xls"
                        strRpt &= "&rptflag=" & RBRptList.Items(I).Value
                        strFrameSrc = "../UI.ActReports.Web/FrmRptProd02.aspx?" & strRpt
                    Case "Gen01.xls" '"憑證黏存單"
                        ' Gen01 and Gen031 also receive the stage, because both are offered in
                        ' stages P and P1.
                        strRpt &= "&rptflag=" & RBRptList.Items(I).Value & "&VisaStage=" & Server.UrlEncode(strVisaStage)
                        strFrameSrc = "../UI.ActReports.Web/FrmRptGen01.aspx?" & strRpt
                    Case "Gen02.xls" '"分批(期)付款表"
                        ' This report replaces the whole query string instead of appending to it.
                        ' For example, default year 10, acmNo 5, acmNo1 0, payment year 11, acpPayNo 2
                        ' and word number A1 give "strMainCode=10:5:0:11:2:A1". The fourth slot carries
                        ' the payment year, which FrmRptGen02 reads as such.
                        strRpt = "strMainCode=" & intDefYear & ":" & intAcmNo & ":" & intAcmNo1 & ":" &
                            intAcpPayYear & ":" & intAcpPayNo & ":" & Server.UrlEncode(strAcmWordNum)
                        strFrameSrc = "../UI.ActReports.Web/FrmRptGen02.aspx?" & strRpt
                    Case "Gen03.xls" ' 支出科目分攤表
                        strRpt &= "&rptflag=" & RBRptList.Items(I).Value
                        strFrameSrc = "../UI.ActReports.Web/FrmRptGen03.aspx?" & strRpt
                    Case "Gen06.xls" ' 暫付款申請單
                        strRpt &= "&rptflag=" & RBRptList.Items(I).Value
                        strFrameSrc = "../UI.ActReports.Web/FrmRptGen06.aspx?" & strRpt
                    Case "Gen21.xls" ' 公文簽呈
                        strRpt &= "&rptflag=" & RBRptList.Items(I).Value
                        strFrameSrc = "../UI.ActReports.Web/FrmRptGen21.aspx?" & strRpt
                    Case "Gen031.xls" '"支出機關分攤表"
                        strRpt &= "&rptflag=" & RBRptList.Items(I).Value & "&VisaStage=" & Server.UrlEncode(strVisaStage)
                        strFrameSrc = "../UI.ActReports.Web/FrmRptGen031.aspx?" & strRpt
                    ' The travel form uses its own key rather than the common string. It takes the
                    ' first actMainTrl row for the record, for example year 10 and acmTrlNo 7,
                    ' which gives "strMainCode=10:7". With no row it sends "0:0".
                    Case "GetTrlProd.xls" '"出差派遣單"
                        Dim strTrlSQL As String = " Select " & vbCrLf & _
                                                  "        MT.acmYear, MT.acmTrlNo " & vbCrLf & _
                                                  "   From actMainTrl MT " & vbCrLf & _
                                                  "   Where MT.acmYear=" & intDefYear & " And MT.acmNo=" & intAcmNo
                        Dim dtTrl As DataTable = MsDbFun.GetDbTable(strTrlSQL, Nothing, Nothing, Nothing, -1)
                        If dtTrl.Rows.Count > 0 Then
                            strRpt = "strMainCode=" & dtTrl.Rows(0).Item("acmYear") & ":" & dtTrl.Rows(0).Item("acmTrlNo")
                        Else
                            strRpt = "strMainCode=0:0"
                        End If
                        strFrameSrc = "../NF.Web/RptGetTrlProd.aspx?" & strRpt
                    ' Uses the first extra-pay row for the record and payment, for example year 10
                    ' and acpExtNo 3, which gives "y=10&n=3". With no row it sends zeros.
                    Case "GetExtraTrl.xls" '"誤餐夜點費證明冊"
                        Dim strExtraSQL As String = " Select " & vbCrLf & _
                                                    "        ET.acmYear, ET.acpExtNo " & vbCrLf & _
                                                    "   From actPayDtlExtraTrl ET " & vbCrLf & _
                                                    "   Where ET.acmYear=" & intDefYear & " And ET.acmNo=" & intAcmNo & _
                                                        " And ET.acpPayYear=" & intAcpPayYear & " And ET.acpPayNo=" & intAcpPayNo
                        Dim dtExtra As DataTable = MsDbFun.GetDbTable(strExtraSQL, Nothing, Nothing, Nothing, -1)
                        If dtExtra.Rows.Count > 0 Then
                            strRpt = "y=" & dtExtra.Rows(0).Item("acmYear") & "&n=" & dtExtra.Rows(0).Item("acpExtNo")
                        Else
                            strRpt = "y=0&n=0"
                        End If
                        strFrameSrc = "../NF.Web/RptGetExtraTrl.aspx?" & strRpt
                    Case "Case01.xls" '"經費動支請示單"
                        strRpt &= "&rptflag=" & RBRptList.Items(I).Value
                        strFrameSrc = "../UI.ActReports.Web/FrmRptCase01.aspx?" & strRpt
                End Select
            End If
        Next

    End Sub

    Private Function GetActMainDocData() As DataTable

    End Function

    ''' <summary>
    ''' Turns the first row of a stage query into the ordered list of forms; the order rows are
    ''' added here is the order they are listed. AndAlso binds tighter than OrElse, so the first
    ''' test reads as (kind starts with "prod") or (ProdData &gt; 0). For example, kind "Case1" with
    ''' ProdData 2 still takes the first branch. An empty input returns a table with only the
    ''' columns.
    ''' </summary>
    Private Function CreateRptDT(ByVal parDT As DataTable) As DataTable
        Dim dt As New DataTable
        With dt
            .Columns.Add("rptTitleName")
            .Columns.Add("rptFileName")
            .Columns.Add("rptFilePath")
        End With
        With parDT
            If .Rows.Count > 0 Then
                ' The prefix test compares the first four lower-cased characters, so "ProdFix"
                ' matches while "Pro" does not.
                If .Columns.Contains("AcmKidNum") AndAlso _
                    Left(LCase(.Rows(0).Item("AcmKidNum") & ""), Len(LCase("Prod"))) = LCase("Prod") OrElse _
                    .Columns.Contains("ProdData") AndAlso Val(.Rows(0).Item("ProdData") & "") > 0 Then
                    ' M and M1 always offer Prod01 here. P and P1 offer it only when the payment
                    ' itself has product rows.
                    Select Case strVisaStage
                        Case "M"
                            RptDTAddRow(dt, "Prod01.xls", "財務請購(修)單")
                        Case "M1"
                            RptDTAddRow(dt, "Prod01.xls", "財務請購(修)單")
                        Case "P", "P1"
                            If .Columns.Contains("ProdData") AndAlso Val(.Rows(0).Item("ProdData") & "") > 0 Then
                                RptDTAddRow(dt, "Prod01.xls", "財務請購(修)單")
                            End If
                    End Select
                    ' Only the M and M1 queries return 簽文期標, so Case01 is added after Prod01 only
                    ' for those stages, when the value is above 0.
                    If .Columns.Contains("簽文期標") AndAlso Val(.Rows(0).Item("簽文期標") & "") > 0 Then
                        RptDTAddRow(dt, "Case01.xls", "經費動支請示單")
                    End If
                ElseIf .Columns.Contains("AcmKidNum") AndAlso _
                        Left(LCase(.Rows(0).Item("AcmKidNum") & ""), Len(LCase("Case"))) = LCase("Case") OrElse _
                    .Columns.Contains("ProdData") AndAlso Val(.Rows(0).Item("ProdData") & "") > 0 Then
                    Select Case strVisaStage
                        Case "M"
                            RptDTAddRow(dt, "Case01.xls", "經費動支請示單")
                        Case "M1"
                            RptDTAddRow(dt, "Case01.xls", "經費動支請示單")
                        Case "P", "P1"
                            If .Columns.Contains("ProdData") AndAlso Val(.Rows(0).Item("ProdData") & "") > 0 Then
                                RptDTAddRow(dt, "Prod01.xls", "財務請購(修)單")
                            End If
                    End Select
                Else
                    ' When the kind matches neither prefix and there is no product data, M and M1
                    ' still offer Case01. P and P1 add nothing in this step.
                    Select Case strVisaStage
                        Case "M"
                            RptDTAddRow(dt, "Case01.xls", "經費動支請示單")
                        Case "M1"
                            RptDTAddRow(dt, "Case01.xls", "經費動支請示單")
                    End Select
                End If
                ' A "1" in either column adds Gen06. acmAutoPrePayFlag comes from M, M1 and P;
                ' acvPrePayFlag comes only from P.
                If (.Columns.Contains("acmAutoPrePayFlag") AndAlso .Rows(0).Item("acmAutoPrePayFlag") & "" = "1") OrElse _
                    (.Columns.Contains("acvPrePayFlag") AndAlso .Rows(0).Item("acvPrePayFlag") & "" = "1") Then
                    RptDTAddRow(dt, "Gen06.xls", "預付款申請單")
                End If
                Select Case strVisaStage
                    Case "M"
                        If .Columns.Contains("actMainDocFlag") AndAlso .Rows(0).Item("actMainDocFlag") & "" = "1" Then
                            RptDTAddRow(dt, "Gen21.xls", "公文簽呈")
                        End If
                        ' The travel form is offered in stage M only, when the kind is exactly
                        ' STrl or Travel, ignoring case.
                        If .Columns.Contains("AcmKidNum") AndAlso _
                                (LCase(.Rows(0).Item("AcmKidNum") & "") = LCase("STrl") OrElse _
                                LCase(.Rows(0).Item("AcmKidNum") & "") = LCase("Travel")) Then
                            RptDTAddRow(dt, "GetTrlProd.xls", "出差派遣單")
                        End If
                    ' Every P result gets Gen01, Gen031 and Gen02. Gen21 is added only for kinds
                    ' starting with "other" that have a main document, and GetExtraTrl only for
                    ' kind STrl.
                    Case "P"
                        RptDTAddRow(dt, "Gen01.xls", "憑證黏存單")
                        If .Columns.Contains("AcmKidNum") AndAlso Left(LCase(.Rows(0).Item("AcmKidNum") & ""), Len(LCase("Other"))) = LCase("Other") Then
                            If .Columns.Contains("actMainDocFlag") AndAlso .Rows(0).Item("actMainDocFlag") & "" = "1" Then
                                RptDTAddRow(dt, "Gen21.xls", "公文簽呈")
                            End If
                        End If
                        If .Columns.Contains("AcmKidNum") AndAlso LCase(.Rows(0).Item("AcmKidNum") & "") = LCase("STrl") Then
                            RptDTAddRow(dt, "GetExtraTrl.xls", "誤餐夜點費證明冊")
                        End If
                        RptDTAddRow(dt, "Gen031.xls", "支出機關分攤表")
                        RptDTAddRow(dt, "Gen02.xls", "分批(期)付款表")
                    Case "P1"
                        RptDTAddRow(dt, "Gen01.xls", "憑證黏存單")
                        RptDTAddRow(dt, "Gen031.xls", "支出機關分攤表")
                End Select
                ' Only the P and P1 queries return these counts. Gen03 is added when the payment
                ' spans two or more plan codes or plan categories; a count of 1 is not enough.
                If (.Columns.Contains("PlanCodeCnt") AndAlso Val(.Rows(0).Item("PlanCodeCnt") & "") > 1) OrElse _
                        (.Columns.Contains("PlanCateCnt") AndAlso Val(.Rows(0).Item("PlanCateCnt") & "") > 1) Then
                    RptDTAddRow(dt, "Gen03.xls", "支出科目分攤表")   ' 支出科目分攤表
                End If
            End If
        End With
        Return dt
    End Function

    ''' <summary>
    ''' Follows CreateRptDT, with these differences: the Prod and Case branches test only the kind
    ''' prefix, with no ProdData fallback; 簽文期標 is never read; a kind matching neither prefix adds
    ''' nothing; and Gen06 carries a different title.
    ''' </summary>
    Private Function CreateRptDTV1(ByVal parDT As DataTable) As DataTable
        Dim dt As New DataTable
        With dt
            .Columns.Add("rptTitleName")
            .Columns.Add("rptFileName")
            .Columns.Add("rptFilePath")
        End With
        With parDT
            If .Rows.Count > 0 Then
                If .Columns.Contains("AcmKidNum") AndAlso Left(LCase(.Rows(0).Item("AcmKidNum") & ""), Len(LCase("Prod"))) = LCase("Prod") Then
                    Select Case strVisaStage
                        Case "M"
                            RptDTAddRow(dt, "Prod01.xls", "財務請購(修)單")
                        Case "M1"
                            RptDTAddRow(dt, "Prod01.xls", "財務請購(修)單")
                        Case "P", "P1"
                            If .Columns.Contains("ProdData") AndAlso Val(.Rows(0).Item("ProdData") & "") > 0 Then
                                RptDTAddRow(dt, "Prod01.xls", "財務請購(修)單")
                            End If
                    End Select
                ElseIf .Columns.Contains("AcmKidNum") AndAlso Left(LCase(.Rows(0).Item("AcmKidNum") & ""), Len(LCase("Case"))) = LCase("Case") Then
                    Select Case strVisaStage
                        Case "M"
                            RptDTAddRow(dt, "Case01.xls", "經費動支請示單")
                        Case "M1"
                            RptDTAddRow(dt, "Case01.xls", "經費動支請示單")
                        Case "P", "P1"
                            If .Columns.Contains("ProdData") AndAlso Val(.Rows(0).Item("ProdData") & "") > 0 Then
                                RptDTAddRow(dt, "Prod01.xls", "財務請購(修)單")
                            End If
                    End Select
                End If
                If (.Columns.Contains("acmAutoPrePayFlag") AndAlso .Rows(0).Item("acmAutoPrePayFlag") & "" = "1") OrElse _
                    (.Columns.Contains("acvPrePayFlag") AndAlso .Rows(0).Item("acvPrePayFlag") & "" = "1") Then
                    RptDTAddRow(dt, "Gen06.xls", "暫付款申請單")
                End If
                Select Case strVisaStage
                    Case "M"
                        If .Columns.Contains("actMainDocFlag") AndAlso .Rows(0).Item("actMainDocFlag") & "" = "1" Then
                            RptDTAddRow(dt, "Gen21.xls", "公文簽呈")
                        End If
                        If .Columns.Contains("AcmKidNum") AndAlso _
                                (LCase(.Rows(0).Item("AcmKidNum") & "") = LCase("STrl") OrElse _
                                LCase(.Rows(0).Item("AcmKidNum") & "") = LCase("Travel")) Then
                            RptDTAddRow(dt, "GetTrlProd.xls", "出差派遣單")
                        End If
                    Case "P"
                        RptDTAddRow(dt, "Gen01.xls", "憑證黏存單")
                        If .Columns.Contains("AcmKidNum") AndAlso Left(LCase(.Rows(0).Item("AcmKidNum") & ""), Len(LCase("Other"))) = LCase("Other") Then
                            If .Columns.Contains("actMainDocFlag") AndAlso .Rows(0).Item("actMainDocFlag") & "" = "1" Then
                                RptDTAddRow(dt, "Gen21.xls", "公文簽呈")
                            End If
                        End If
                        If .Columns.Contains("AcmKidNum") AndAlso LCase(.Rows(0).Item("AcmKidNum") & "") = LCase("STrl") Then
                            RptDTAddRow(dt, "GetExtraTrl.xls", "誤餐夜點費證明冊")
                        End If
                        RptDTAddRow(dt, "Gen031.xls", "支出機關分攤表")
                        RptDTAddRow(dt, "Gen02.xls", "分批(期)付款表")
                    Case "P1"
                        RptDTAddRow(dt, "Gen01.xls", "憑證黏存單")
                        RptDTAddRow(dt, "Gen031.xls", "支出機關分攤表")
                End Select
                If (.Columns.Contains("PlanCodeCnt") AndAlso Val(.Rows(0).Item("PlanCodeCnt") & "") > 1) OrElse _
                        (.Columns.Contains("PlanCateCnt") AndAlso Val(.Rows(0).Item("PlanCateCnt") & "") > 1) Then
                    RptDTAddRow(dt, "Gen03.xls", "支出科目分攤表")   ' 支出科目分攤表
                End If
            End If
        End With
        Return dt
    End Function

    ''' <summary>
    ''' Returns the same three-column empty table that the other builders start from. RptDTAddRow
    ''' never fills rptFilePath.
    ''' </summary>
    Private Function CreateRptDT() As DataTable
        Dim dt As New DataTable
        With dt
            .Columns.Add("rptTitleName")
            .Columns.Add("rptFileName")
            .Columns.Add("rptFilePath")
        End With
        Return dt
    End Function

    ''' <summary>
    ''' Sets the file name as the list value and the title as the shown text, matching the
    ''' DataValueField and DataTextField bound in Page_Load.
    ''' </summary>
    Private Sub RptDTAddRow(ByRef parDT As DataTable, ByVal parVal As String, ByVal parTxt As String)
        Dim dr As DataRow = parDT.NewRow
        dr.Item("rptFileName") = parVal
        dr.Item("rptTitleName") = parTxt
        parDT.Rows.Add(dr)
    End Sub

    ''' <summary>
    ''' DataRowCollection.Add rejects a row that belongs to another table, so the row passed in must
    ''' come from parDT, for example from parDT.NewRow.
    ''' </summary>
    Private Sub RptDTAddRow(ByRef parDT As DataTable, ByVal parRow As DataRow)
        parDT.Rows.Add(parRow)
    End Sub


End Class
