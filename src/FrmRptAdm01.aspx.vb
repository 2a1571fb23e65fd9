Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports ToolsFun
Imports DB.Base.BIZ
Imports DB.BaseSql.DAT
Imports DB.ActReports.DAT
Imports DB.BasicData.DAT
Imports DB.LSBAct.DAT
Partial Class FrmRptAdm01
    Inherits System.Web.UI.Page

    Dim intDefYear As Integer, intDefMonth As Integer  '預設年月
    Dim strModFlag As String  '單位控制 1:資訊中心  2:其他單位
    Dim strDefDepNo As String   '優先使用單位(登入者所屬的單位)

    Private Sub GetInitData()
        Dim sMenuID As String '子選單代碼
        Dim MenuDt As SortedList
        Dim aryMode() As String
        Dim i As Integer

        sMenuID = Request.QueryString("MenuID")
        ' In VB, comparing a String with Nothing treats Nothing as "", so both a missing and an
        ' empty MenuID take the Else branch, which shows the message and ends the response.
        If sMenuID <> Nothing Then
            MenuDt = DB.SystemData.DAT.SysDataDT.GetMenuModeDT(sMenuID)
            ' Appending "" turns a missing or DBNull PK_MnuNo into "", so a menu lookup that finds
            ' no row is refused the same way.
            If MenuDt("PK_MnuNo") & "" = "" Then
                WebMsgFun.Show("您沒有權限進入此單元。")
                Response.End()
            Else
                ' mnuMode holds "key=value" pairs joined by "&"; for example "mod=2&x=1" sets
                ' strModFlag to "2". The key match ignores case, and a later "mod" pair overrides
                ' an earlier one.
                aryMode = Split(MenuDt("mnuMode") & "", "&")
                For i = 0 To UBound(aryMode)
                    If LCase(Split(aryMode(i), "=")(0)) = "mod" Then
                        strModFlag = Split(aryMode(i), "=")(1)
                    End If
                Next
            End If

        Else
            WebMsgFun.Show("您沒有權限進入此單元。")
            Response.End()
        End If

    End Sub

    ''' <summary>
    ''' Runs on every request, including postbacks, so the fields below and strModFlag are already
    ''' set before any button or dropdown handler uses them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim strStDate As String
        '驗證使用者的連線訊息
        BasicData.CheckSession(Me, Session("Default_UserName"), 1)
        ' The session year is stored so that adding 1911 gives the year DateTime expects; for
        ' example 113 becomes 2024.
        intDefYear = Session("Default_Year")   '設定預設年度
        intDefMonth = Session("Default_Month")  '設定預設月份
        strDefDepNo = Session("Default_UnitNo") '優先使用單位(登入者所屬的單位)
        '管控模式 單位控制 1:資訊中心  2:其他單位
        strModFlag = Request.QueryString("mod")

        strStDate = BaseBiz.GetBasicDataStopDate(intDefYear, intDefMonth)

        ' Called after the query-string "mod" is read, so a "mod" pair in the menu's mode string
        ' takes precedence over the URL value.
        Call GetInitData()

        ' Lists and default dates are filled only on the first load; on postback the controls keep
        ' their viewstate, and the cascading handlers refresh the plan lists.
        If Not IsPostBack Then
            '發生日
            TBBDate.Text = BaseBiz.WDateToCDate(CStr(intDefYear + 1911) & "/" & CStr(intDefMonth) & "/1")
            ' The default range spans the whole default month; for example year 113 and month 2
            ' give 2024/2/1 to 2024/2/29 before conversion by WDateToCDate.
            TBEDate.Text = BaseBiz.WDateToCDate(CStr(intDefYear + 1911) & "/" & CStr(intDefMonth) & "/" & CStr(DateTime.DaysInMonth(intDefYear + 1911, intDefMonth)))
            '會計科目
            WebDDListFun.SetItems(DDLAccKind, BasicDataDT.GetAccKindDT(), "......")
            '預算來源
            WebDDListFun.SetItems(DDLBgtSource, BasicDataDT.GetBgtSourceDT(, intDefYear), "......")
            '預算單位  
            If strModFlag = "2" Then
                '其他單位
                WebDDListFun.SetItems(DDLBgtDep, BasicDataDT.GetDepDT(), "......")
                ' In mode "2" every unit is listed with a blank "......" entry, and the login unit
                ' is preselected; in any other mode the list holds only the login unit and has no
                ' blank entry.
                DDLBgtDep.SelectedIndex = WebDDListFun.FindIdx(DDLBgtDep.Items, strDefDepNo)
            Else
                WebDDListFun.SetItems(DDLBgtDep, BasicDataDT.GetDepDT(, strDefDepNo))
            End If
            '工作單位  
            WebDDListFun.SetItems(DDLWorkDep, BasicDataDT.GetDepDT(), "......")
            '計畫代碼
            Call LoadPlanData()
            '工作計畫
            Call LoadOulData()
        End If

    End Sub

    Protected Sub BtnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPrint.Click
        ' Exports the same table that BtnList shows in the grid, so both buttons apply identical
        ' filters.
        ExcelHelper.ShowExcelObj.ShowExcel(GetStatusDT(), "Report30.xls", , CBExcel.Checked)

    End Sub

    Protected Sub BtnList_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnList.Click
        DataGrid1.DataSource = GetStatusDT()
        DataGrid1.DataBind()
    End Sub

    ''' <summary>
    ''' Builds the status query from the current filter controls. The plan dropdown becomes an extra
    ''' SQL fragment passed as the last argument, while the other controls are passed straight to
    ''' GetActStatusDT for the default year.
    ''' </summary>
    Private Function GetStatusDT() As DataTable
        Dim strSubSQL As String, aryStr() As String
        strSubSQL = ""
        ' "A" and "B" are the two entries that GetPreviousPlan inserts. "A" keeps rows whose
        ' acmBgtKind is null or '0', and "B" keeps all other rows.
        If DDLPlan.SelectedValue = "A" Then
            strSubSQL = " And IsNull(M.acmBgtKind, '0') ='0' "
        ElseIf DDLPlan.SelectedValue = "B" Then
            strSubSQL = " And IsNull(M.acmBgtKind, '0') <>'0' "
        ElseIf DDLPlan.SelectedValue <> "" Then
            ' A value such as "112:A01" (year:code, as built by the plan SQL) becomes
            ' acvOutlayYear = 112 And acvPlanCode Like 'A01%'. IndexOf > 0 requires text before
            ' the colon.
            If DDLPlan.SelectedValue.IndexOf(":") > 0 Then
                aryStr = Server.HtmlEncode(DDLPlan.SelectedValue).Split(":")
                strSubSQL = " And V.acvOutlayYear =" & Val(aryStr(0)) & " And V.acvPlanCode Like '" & aryStr(1) & "%'"
            Else
                ' A value without a year prefix matches any plan code that starts with it; an
                ' empty selection adds no plan condition.
                strSubSQL = " And V.acvPlanCode Like '" & Server.HtmlEncode(DDLPlan.SelectedValue) & "%'"
            End If
        End If
        Return ReportAdminDT.GetActStatusDT(intDefYear, 0, -1, , , TBAcmWordNum.Text, DDLAccKind.SelectedValue, DDLBgtSource.SelectedValue, DDLBgtDep.SelectedValue, DDLWorkDep.SelectedValue, , , DDLOul.SelectedValue, DDLPayKind.SelectedValue, TBStaff.Text, DDLFinalStatus.SelectedValue, , , , , strSubSQL)
    End Function

    '計畫代碼，動態更新
    Protected Sub DDLPlan_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DDLPlan.SelectedIndexChanged
        ' The work-plan list depends on the selected plan's year and code, so it is rebuilt
        ' whenever the plan changes.
        Call LoadOulData()
    End Sub
    '單位代碼，動態更新
    Protected Sub DDLBgtDep_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DDLBgtDep.SelectedIndexChanged
        ' Both lists are filtered by the budget unit. The plan list is reloaded first because
        ' LoadOulData reads the plan selection.
        Call LoadPlanData()
        Call LoadOulData()
    End Sub

    '載入計畫代碼
    Private Sub LoadPlanData()
        Dim strBDate As String
        ' The validity date is today when the default year is the current year, otherwise 31
        ' December of that year. It limits the list to codes that are active on that date.
        If intDefYear + 1911 = DateTime.Today.Year Then
            strBDate = intDefYear + 1911 & "/" & DateTime.Today.Month & "/" & DateTime.Today.Day
        Else
            strBDate = intDefYear + 1911 & "/12/31"
        End If
        ' Mode "2" lists plans for all units; any other mode restricts them to the unit selected
        ' in DDLBgtDep.
        If strModFlag = "2" Then '其他單位
            WebDDListFun.SetItems(DDLPlan, BaseCodeDT.GetDepPlanDT(, intDefYear, , , strBDate, , ":", , 2), "......")
        Else
            WebDDListFun.SetItems(DDLPlan, BaseCodeDT.GetDepPlanDT(, intDefYear, DDLBgtDep.SelectedValue, , strBDate, , ":", , 2), "......")
        End If
        ' Appends the earlier-year plans and the "A"/"B" entries after the current-year list has
        ' been set.
        GetPreviousPlan()
    End Sub
    '工作計畫代碼
    Private Sub LoadOulData()
        Dim strBDate As String
        Dim aryOul() As String, strV As String, stroul As String
        If intDefYear + 1911 = DateTime.Today.Year Then
            strBDate = intDefYear + 1911 & "/" & DateTime.Today.Month & "/" & DateTime.Today.Day
        Else
            strBDate = intDefYear + 1911 & "/12/31"
        End If
        ' The plan value is split into year and code. "A", "B" or "" produce one part, which
        ' leaves strV and stroul as Nothing, so the outlay list is not narrowed by plan.
        aryOul = Server.HtmlEncode(DDLPlan.SelectedValue).Split(":")

        If UBound(aryOul) = 1 Then
            strV = Val(aryOul(0))
            stroul = aryOul(1)
        End If
        ' The select expression makes each Code "version:outlayCode", the same year:code form used
        ' by the plan list.
        WebDDListFun.SetItems(DDLOul, BaseCodeDT.GetDepPlanOutlayDT(" DISTINCT  LTRIM(STR(A.codCodeVer))+':'+A.oulOutlayCode as Code, A.oulOutlayCode+ '   '+ A.oulOutlayName as Name ", strV, DDLBgtDep.SelectedValue, stroul, , strBDate, , ":", True), "......", , , False)

        ' Previous-year outlay entries are appended after the current-year ones.
        Call LoadPreviousOul()
    End Sub

    ''' <summary>
    ''' Appends plans used by vouchers of this year that reference an earlier outlay year, then
    ''' inserts the two "all" entries used by GetStatusDT.
    ''' </summary>
    Private Sub GetPreviousPlan()

        Dim dtb As DataTable
        Dim li As ListItem
        '最近年度計畫代碼
        If strModFlag = "2" Then '其他單位
            ' GetFlag 2 also matches a code when one of its child codes meets the conditions.
            dtb = MsDbFun.GetDbTable(GetLastPlanCodeSQL(, , , , , , , , , , 2))
        Else  '自己單位
            dtb = MsDbFun.GetDbTable(GetLastPlanCodeSQL(, DDLBgtDep.SelectedValue, , , , , , , , , 2))
        End If
        Dim i As Integer
        For i = 0 To dtb.Rows.Count - 1
            WebDDListFun.AddItem(DDLPlan.Items, dtb.Rows(i)(0), dtb.Rows(i)(1))
        Next
        li = New ListItem
        li.Value = "A"
        li.Text = "全部(本年度)"

        ' Inserting at index 1 and then 2 keeps these two entries right after the blank "......"
        ' item that SetItems placed at index 0; that leading item must already exist.
        DDLPlan.Items.Insert(1, li)
        li = New ListItem
        li.Value = "B"
        li.Text = "全部(以前年度)"
        DDLPlan.Items.Insert(2, li)

    End Sub

    ''' <summary>
    ''' Appends outlay codes from earlier-year vouchers. The custom select returns the bare outlay
    ''' code as Code, without a year prefix, and marks each Name as previous-year.
    ''' </summary>
    Private Sub LoadPreviousOul()

        Dim dtb As DataTable, strSelect As String
        Dim i As Integer
        strSelect = " Distinct A.oulOutlayCode as Code,A.oulOutlayCode +' '+'(以前年度)'+  A.oulOutlayName  As Name "
        If strModFlag = "2" Then '其他單位
            dtb = MsDbFun.GetDbTable(GetLastOulCodeSQL(, , , , , , , , strSelect, , 2))
        Else
            dtb = MsDbFun.GetDbTable(GetLastOulCodeSQL(, DDLBgtDep.SelectedValue, , , , , , , strSelect, , 2))
        End If

        ' If the current-year list came back empty, the blank entry is added first so the appended
        ' items do not become the default selection.
        If DDLOul.Items.Count = 0 Then
            WebDDListFun.AddItem(DDLOul.Items, "", "......")
        End If

        For i = 0 To dtb.Rows.Count - 1
            WebDDListFun.AddItem(DDLOul.Items, dtb.Rows(i)(0), dtb.Rows(i)(1))

        Next

    End Sub

    '以前年度計畫代碼 SQL
    Public Shared Function GetLastPlanCodeSQL(Optional ByVal WorkYear As Integer = 0, Optional ByVal DepCode As String = Nothing, Optional ByVal TeamKind As String = Nothing, Optional ByVal OutlayCode As String = Nothing, Optional ByVal LevelStr As String = Nothing, Optional ByVal DateStr As String = Nothing, Optional ByVal oulYear As Integer = 0, Optional ByVal Code As String = Nothing, Optional ByVal SelectField As String = Nothing, Optional ByVal Filter As String = Nothing, Optional ByVal GetFlag As Integer = 1, Optional ByVal FullNameFlag As Boolean = False, Optional ByVal JoinCodeFlag As String = ":") As String
        ' A SelectField that does not start with "," replaces the whole select list. One that
        ' starts with "," is appended as extra columns after the default Code and Name.
        Dim strSQL As String
        If SelectField <> Nothing AndAlso Not SelectField.StartsWith(",") Then
            strSQL = "SELECT " & SelectField
        Else
            If JoinCodeFlag <> "" Then
                ' With the default ":", Code becomes for example "112:A01" and Name becomes "A01
                ' (112年度)" followed by the plan name.
                strSQL = "SELECT DISTINCT LTRIM(STR(A.codCodeVer))+'" & JoinCodeFlag & "'+"
            Else
                strSQL = "SELECT DISTINCT "
            End If
            If FullNameFlag Then
                strSQL &= "A.plnPlanCode as Code,A.plnPlanCode +' '+'('+ Convert(varchar(3) ,A.codCodeVer)+'年度)'+CASE WHEN C.plnPlanCode IS NULL THEN A.plnPlanName WHEN C.plnPlanCode IS NOT NULL THEN C.plnPlanName + '－' + A.plnPlanName END As Name "
            Else
                strSQL &= "A.plnPlanCode as Code,A.plnPlanCode +' '+'('+Convert(varchar(3) ,A.codCodeVer)+'年度)'+A.plnPlanName as Name"
            End If
            If SelectField <> Nothing Then strSQL &= SelectField
        End If
        ' W.acmYear > W.acvOutlayYear keeps only vouchers charged to an earlier outlay year. An
        ' outlay year of 0 or an empty plan code on the voucher matches every plan, and otherwise
        ' plans match by version and code prefix.
        strSQL &= " FROM actVisa W JOIN actMain M ON M.acmYear=W.acmYear and M.acmNo=W.acmNo And W.acmYear>W.acvOutlayYear JOIN codPlanCode A ON (W.acvOutlayYear=0 or W.acvOutlayYear=A.codCodeVer) AND (W.acvPlanCode='' or  W.acvPlanCode Like A.plnPlanCode+'%')"
        If GetFlag > 0 Then
            ' B is any deeper code of the same version; '_%' requires at least one extra
            ' character. The level condition is also added to this join's ON clause.
            strSQL &= " LEFT OUTER JOIN codPlanCode B ON A.codCodeVer=B.codCodeVer AND B.plnPlanCode LIKE A.plnPlanCode + '_%'"
            If LevelStr <> Nothing Then
                ' A numeric LevelStr means "level at least n"; non-numeric text is appended as is,
                ' so it must be a complete comparison such as "= 3".
                If StrFun.atoi(LevelStr) <> 0 Then
                    strSQL = strSQL & " AND A.plnLevel >=" & StrFun.atoi(LevelStr) & " "
                Else
                    strSQL = strSQL & " AND A.plnLevel " & LevelStr & " "
                End If
            End If
        End If
        ' C is the parent exactly one level up, used to show the name as "parent－child".
        If FullNameFlag Then strSQL &= " LEFT OUTER JOIN codPlanCode C ON A.codCodeVer=C.codCodeVer AND A.plnPlanCode LIKE C.plnPlanCode + '_%' AND A.plnLevel = C.plnLevel + 1"
        Dim strWhere As String = ""
        If JoinCodeFlag <> "" Then
            Dim intYear As Integer = 0
            If Code <> Nothing AndAlso Code.IndexOf(JoinCodeFlag) >= 0 Then
                intYear = StrFun.atoi(Code)
            ElseIf OutlayCode <> Nothing AndAlso OutlayCode.IndexOf(JoinCodeFlag) >= 0 Then
                intYear = StrFun.atoi(OutlayCode)
            End If
            If intYear <> 0 Then oulYear = intYear
        End If
        ' When no year is given, it is derived from DateStr.
        If WorkYear = 0 Then WorkYear = WebDateFun.GetWorkCYear(DateStr, 0)
        strWhere = " W.acmYear=" & WorkYear
        If DateStr <> Nothing Then
            Dim strSDate As String, strEDate As String
            ' DateStr is either "start,end" or a single date used for both. A code is kept if it
            ' was created by the end date and is either not stopped or stopped after the start
            ' date.
            If DateStr.IndexOf(",") >= 0 Then
                Dim aryDate() As String = DateStr.Split(","c)
                strSDate = WebDateFun.StrToDate(aryDate(0), 1)
                strEDate = WebDateFun.StrToDate(aryDate(1), 31)
            Else
                strSDate = WebDateFun.StrToDate(DateStr, 1)
                strEDate = WebDateFun.StrToDate(DateStr, 31)
            End If
            strWhere = strWhere & "  AND (ISNULL( A.plnCreateDate,'')<='" & strEDate & "' AND ( ISNULL(A.plnStopFlag,'')<>'Y' OR A.plnStopDate>'" & strSDate & "')) "
        End If
        If Code <> Nothing Then
            If JoinCodeFlag <> Nothing AndAlso Code <> Nothing AndAlso Code.IndexOf(JoinCodeFlag) >= 0 Then
                ' A year-prefixed Code such as "112:A0%" filters on the part after the separator;
                ' Code is used as a LIKE pattern, so callers may include wildcards.
                strWhere = strWhere & " AND A.plnPlanCode Like '" & Code.Split(CChar(JoinCodeFlag))(1) & "' "
            Else
                strWhere = strWhere & " AND A.plnPlanCode Like '" & Code & "' "
            End If
        End If
        If LevelStr <> Nothing Then
            If StrFun.atoi(LevelStr) <> 0 Then
                strWhere = strWhere & " AND A.plnLevel >=" & StrFun.atoi(LevelStr) & " "
            Else
                strWhere = strWhere & " AND A.plnLevel " & LevelStr & " "
            End If
        End If
        ' The unit is the voucher's budget unit, or its work unit when the budget unit is empty.
        ' Single quotes are doubled.
        If DepCode <> Nothing Then strWhere = strWhere & " AND (IsNull(NullIF(M.acmBgtUnitNo,''),acmWorkUnitNo)='" & DepCode.Replace("'", "''") & "')"
        If OutlayCode <> Nothing Then
            If JoinCodeFlag <> Nothing AndAlso OutlayCode <> Nothing AndAlso OutlayCode.IndexOf(JoinCodeFlag) >= 0 Then
                strWhere = strWhere & " AND (W.acvOutlayCode='' OR W.acvOutlayCode Like '" & OutlayCode.Split(CChar(JoinCodeFlag))(1) & "')"
            Else
                strWhere = strWhere & " AND (W.acvOutlayCode='' OR W.acvOutlayCode Like '" & OutlayCode & "')"
            End If
        End If
        If Filter <> Nothing Then strWhere = strWhere & " AND " & Filter
        ' strWhere always starts with the year condition, so the WHERE branch is the one that
        ' runs.
        If strWhere <> Nothing Then
            strSQL = strSQL & " WHERE (" & strWhere & ")"
        Else
            strSQL &= " WHERE 1=1 "
        End If
        If GetFlag = 2 Then
            ' GetFlag 2 ORs a copy of the whole condition with " A." replaced by " B.". Only
            ' references preceded by a space switch to the child alias, while W and M conditions
            ' stay the same.
            strSQL = strSQL & " OR (" & strWhere.Replace(" A.", " B.") & ")"
        ElseIf GetFlag = 1 Then
            If FullNameFlag Then
                ' GetFlag 1 keeps only leaf codes (no B row). With FullNameFlag set, codes that
                ' have a parent are kept as well.
                strSQL &= " AND (C.plnPlanCode IS NOT NULL OR B.plnPlanCode IS NULL)"
            Else
                strSQL &= " AND B.plnPlanCode IS NULL"
            End If
        End If
        Return strSQL
    End Function

    '以前年度工作計畫代碼 SQL
    Public Shared Function GetLastOulCodeSQL(Optional ByVal WorkYear As Integer = 0, Optional ByVal DepCode As String = Nothing, Optional ByVal TeamKind As String = Nothing, Optional ByVal OutlayCode As String = Nothing, Optional ByVal LevelStr As String = Nothing, Optional ByVal DateStr As String = Nothing, Optional ByVal oulYear As Integer = 0, Optional ByVal Code As String = Nothing, Optional ByVal SelectField As String = Nothing, Optional ByVal Filter As String = Nothing, Optional ByVal GetFlag As Integer = 1, Optional ByVal FullNameFlag As Boolean = False, Optional ByVal JoinCodeFlag As String = ":") As String
        Dim strSQL As String
        If SelectField <> Nothing AndAlso Not SelectField.StartsWith(",") Then
            strSQL = "SELECT " & SelectField
        Else
            If JoinCodeFlag <> "" Then
                strSQL = "SELECT DISTINCT LTRIM(STR(A.codCodeVer))+'" & JoinCodeFlag & "'+"
            Else
                strSQL = "SELECT DISTINCT "
            End If
            If FullNameFlag Then
                strSQL &= "A.oulOutlayCode as Code,A.oulOutlayCode +' '+'('+ Convert(varchar(3) ,A.codCodeVer)+'年度)'+CASE WHEN C.oulOutlayCode IS NULL THEN A.oulOutlayName WHEN C.oulOutlayCode IS NOT NULL THEN C.oulOutlayName + '－' + A.oulOutlayName END As Name "
            Else
                strSQL &= "A.oulOutlayCode as Code,A.oulOutlayCode +' '+'('+Convert(varchar(3) ,A.codCodeVer)+'年度)'+A.oulOutlayName as Name"
            End If
            If SelectField <> Nothing Then strSQL &= SelectField
        End If
        ' Mirrors GetLastPlanCodeSQL with codOutlayCode and the voucher's acvOutlayCode in place
        ' of plan tables and columns.
        strSQL &= " FROM actVisa W JOIN actMain M ON M.acmYear=W.acmYear and M.acmNo=W.acmNo And W.acmYear>W.acvOutlayYear JOIN codOutlayCode A ON (W.acvOutlayYear=0 or W.acvOutlayYear=A.codCodeVer) AND (W.acvOutlayCode='' or  W.acvOutlayCode Like A.oulOutlayCode+'%')"
        If GetFlag > 0 Then
            strSQL &= " LEFT OUTER JOIN codOutlayCode B ON A.codCodeVer=B.codCodeVer AND B.oulOutlayCode LIKE A.oulOutlayCode + '_%'"
            If LevelStr <> Nothing Then
                If StrFun.atoi(LevelStr) <> 0 Then
                    strSQL = strSQL & " AND A.oulLevel >=" & StrFun.atoi(LevelStr) & " "
                Else
                    strSQL = strSQL & " AND A.oulLevel " & LevelStr & " "
                End If
            End If
        End If
        If FullNameFlag Then strSQL &= " LEFT OUTER JOIN codOutlayCode C ON A.codCodeVer=C.codCodeVer AND A.oulOutlayCode LIKE C.oulOutlayCode + '_%' AND A.oulLevel = C.oulLevel + 1"
        Dim strWhere As String = ""
        If JoinCodeFlag <> "" Then
            Dim intYear As Integer = 0
            If Code <> Nothing AndAlso Code.IndexOf(JoinCodeFlag) >= 0 Then
                intYear = StrFun.atoi(Code)
            ElseIf OutlayCode <> Nothing AndAlso OutlayCode.IndexOf(JoinCodeFlag) >= 0 Then
                intYear = StrFun.atoi(OutlayCode)
            End If
            If intYear <> 0 Then oulYear = intYear
        End If
        If WorkYear = 0 Then WorkYear = WebDateFun.GetWorkCYear(DateStr, 0)
        strWhere = " W.acmYear=" & WorkYear
        If DateStr <> Nothing Then
            Dim strSDate As String, strEDate As String
            If DateStr.IndexOf(",") >= 0 Then
                Dim aryDate() As String = DateStr.Split(","c)
                strSDate = WebDateFun.StrToDate(aryDate(0), 1)
                strEDate = WebDateFun.StrToDate(aryDate(1), 31)
            Else
                strSDate = WebDateFun.StrToDate(DateStr, 1)
                strEDate = WebDateFun.StrToDate(DateStr, 31)
            End If
            strWhere = strWhere & "  AND (ISNULL( A.oulCreateDate,'')<='" & strEDate & "' AND ( ISNULL(A.oulStopFlag,'')<>'Y' OR A.oulStopDate>'" & strSDate & "')) "
        End If
        If Code <> Nothing Then
            If JoinCodeFlag <> Nothing AndAlso Code <> Nothing AndAlso Code.IndexOf(JoinCodeFlag) >= 0 Then
                strWhere = strWhere & " AND A.oulOutlayCode Like '" & Code.Split(CChar(JoinCodeFlag))(1) & "' "
            Else
                strWhere = strWhere & " AND A.oulOutlayCode Like '" & Code & "' "
            End If
        End If
        If LevelStr <> Nothing Then
            If StrFun.atoi(LevelStr) <> 0 Then
                strWhere = strWhere & " AND A.oulLevel >=" & StrFun.atoi(LevelStr) & " "
            Else
                strWhere = strWhere & " AND A.oulLevel " & LevelStr & " "
            End If
        End If
        If DepCode <> Nothing Then strWhere = strWhere & " AND (IsNull(NullIF(M.acmBgtUnitNo,''),acmWorkUnitNo)='" & DepCode.Replace("'", "''") & "')"
        If OutlayCode <> Nothing Then
            If JoinCodeFlag <> Nothing AndAlso OutlayCode <> Nothing AndAlso OutlayCode.IndexOf(JoinCodeFlag) >= 0 Then
                strWhere = strWhere & " AND (W.acvOutlayCode='' OR W.acvOutlayCode Like '" & OutlayCode.Split(CChar(JoinCodeFlag))(1) & "')"
            Else
                strWhere = strWhere & " AND (W.acvOutlayCode='' OR W.acvOutlayCode Like '" & OutlayCode & "')"
            End If
        End If
        If Filter <> Nothing Then strWhere = strWhere & " AND " & Filter
        If strWhere <> Nothing Then
            strSQL = strSQL & " WHERE (" & strWhere & ")"
        Else
            strSQL &= " WHERE 1=1 "
        End If
        If GetFlag = 2 Then
            strSQL = strSQL & " OR (" & strWhere.Replace(" A.", " B.") & ")"
        ElseIf GetFlag = 1 Then
            If FullNameFlag Then
                strSQL &= " AND (C.oulOutlayCode IS NOT NULL OR B.oulOutlayCode IS NULL)"
            Else
                strSQL &= " AND B.oulOutlayCode IS NULL"
            End If
        End If
        ' Sorts by the first selected column, which is Code in both the default and the page's
        ' custom select lists.
        strSQL &= " Order By 1 "
        Return strSQL
    End Function

End Class
