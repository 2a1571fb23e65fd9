Imports System.Data.SqlClient
Imports ToolsFun
Imports DB.Base.BIZ
Imports DB.BasicData.DAT
Imports System.Text.RegularExpressions
Imports DB.SystemData.DAT
Imports DB.ActReports.DAT
Imports DB.LSBAct.DAT
Imports DB.BaseSql.DAT

Partial Public Class FrmRptBgtMonth
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Department code read from Session("Default_UnitNo") on every request. Outside mode 2 it
    ''' limits the business list to this one department, and it also seeds the department list on
    ''' first load.
    ''' </summary>
    Dim strDefDepCode As String
    ''' <summary>
    ''' Default budget year from Session("Default_Year"). The code adds 1911 to get a Gregorian year
    ''' and subtracts 1911 from Date.Today.Year to compare against it, so the value runs 1911 behind
    ''' the Gregorian count (e.g. 112 becomes 2023/01/01).
    ''' </summary>
    Dim intDefYear As Integer
    ''' <summary>
    ''' Value of the "mod" key in the menu's mnuMode string. "2" loads every team and department and
    ''' lets plans and previous-year codes span all departments. Any other value, or none, ties the
    ''' lists to the user's department or to the department chosen in DDLBgtDep.
    ''' </summary>
    Dim strModFlag As String
    Dim strDefTeamNo As String
    Dim strDefOulCode As String
    ''' <summary>
    ''' Report layout taken from the menu's "RptStyle" key; only BtnPrint_Click reads it. 2 selects
    ''' the six-column, two-line layout and anything else the twelve-month layout. It stays "1" when
    ''' the menu string has no such key.
    ''' </summary>
    Dim strRptStyle As String = "1"

    ''' <summary>
    ''' Runs on every request. It checks the session, reads year and department, then lets the menu
    ''' record decide access and mode before any list is touched. Lists and dates are filled only on
    ''' the first request, so postbacks do not rebuild them and overwrite the user's choices.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs before anything reads the Session values used below.
        Call BasicData.CheckSession(Me, Session("Default_UserName"), 1)
        intDefYear = Session("Default_Year")
        strDefDepCode = Session("Default_UnitNo")
        ' A request without MenuID never reaches the lists: the outer else shows the no-permission
        ' message and ends the response.
        Dim strMenuID As String = Request.QueryString("MenuID")
        If strMenuID <> Nothing Then
            ' GetMenuModeDT returns the menu's fields keyed by column name. An empty PK_MnuNo is
            ' treated as no permission for this menu.
            Dim sl As SortedList = SysDataDT.GetMenuModeDT(strMenuID, Nothing)
            ' Appending "" turns a missing key (Nothing) into an empty string, so the test covers
            ' both an absent and a blank menu number.
            If sl("PK_MnuNo") & "" = "" Then
                WebMsgFun.Show("您沒有權限進入此單元。")
                ' Response.End stops the page here, so nothing below runs for a user without the
                ' menu record.
                Response.End()
            Else
                ' mnuMode is a query-string style list. For example, "mod=2&RptStyle=2" splits
                ' into "mod=2" and "RptStyle=2", setting strModFlag and strRptStyle to "2". Keys
                ' are compared in lower case and unknown keys are ignored. A mod or RptStyle
                ' segment must carry an '=', since element 1 of its split is read.
                Dim strModes() As String = Split(sl("mnuMode") & "", "&")
                For I As Integer = 0 To UBound(strModes)
                    If LCase(Split(strModes(I), "=")(0)) = "mod" Then
                        strModFlag = Split(strModes(I), "=")(1)
                    ElseIf LCase(Split(strModes(I), "=")(0)) = LCase("RptStyle") Then
                        strRptStyle = Split(strModes(I), "=")(1)
                    End If
                Next
            End If
        Else
            WebMsgFun.Show("您沒有權限進入此單元。")
            Response.End()
        End If
        ' Stop date for month 12 of the default year. It is passed as the date argument of every
        ' department lookup in the first-load branch.
        Dim strBgtMonthDateStop As String = BaseBiz.GetBasicDataStopDate(intDefYear, 12)
        If Not IsPostBack Then
            LoadCBLData()
            TBBDate.Text = BaseBiz.WDateToCDate(intDefYear + 1911 & "/01/01")
            ' A past year shows 1 January to 31 December. The current or a later year shows the
            ' whole of today's month in that year; in March that is 3/1 to 3/31, with the last day
            ' taken from Date.DaysInMonth. The Gregorian strings go through WDateToCDate before
            ' reaching the text boxes.
            If intDefYear < Date.Today.Year - 1911 Then
                TBBDate.Text = BaseBiz.WDateToCDate(intDefYear + 1911 & "/01/01")
                TBEDate.Text = BaseBiz.WDateToCDate(intDefYear + 1911 & "/12/31")
            Else
                TBBDate.Text = BaseBiz.WDateToCDate(intDefYear + 1911 & "/" & Date.Today.Month & "/1")
                TBEDate.Text = BaseBiz.WDateToCDate(intDefYear + 1911 & "/" & Date.Today.Month & "/" & Date.DaysInMonth(intDefYear + 1911, Date.Today.Month))
            End If
            ' Leaves DDLBgtYear holding only the default year.
            LoadDDLBgtYearData()
            ' Mode 2 lists every team and department, each with a leading "......" entry. Other
            ' modes query only the default team and department. The department list there gets
            ' Nothing where the other lists get "......".
            If strModFlag = "2" Then
                WebDDListFun.SetItems(DDLTeamName, BasicDataDT.GetTeamDT(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing), "......", Nothing, False, False)
                WebDDListFun.SetItems(DDLBgtDep, BasicDataDT.GetDepDT(Nothing, Nothing, Nothing, strBgtMonthDateStop, 0, False, Nothing, Nothing), "......", Nothing, False, True)
            Else
                WebDDListFun.SetItems(DDLTeamName, BasicDataDT.GetTeamDT(Nothing, strDefTeamNo, Nothing, Nothing, Nothing, Nothing), "......", Nothing, False, False)
                WebDDListFun.SetItems(DDLBgtDep, BasicDataDT.GetDepDT(Nothing, strDefDepCode, Nothing, strBgtMonthDateStop, 0, False, Nothing, Nothing), Nothing, Nothing, False, True)
            End If
            ' Work department, account kind and budget source lists are the same in every mode.
            ' Budget sources are read for intDefYear only.
            WebDDListFun.SetItems(DDLWorkDep, BasicDataDT.GetDepDT(Nothing, Nothing, Nothing, strBgtMonthDateStop, 0, False, Nothing, Nothing), "......", Nothing, False, True)
            WebDDListFun.SetItems(DDLAccKind, BasicDataDT.GetAccKindDT(Nothing, Nothing, Nothing, Nothing, Nothing), "......", Nothing, False, True)
            WebDDListFun.SetItems(DDLBgtSource, BasicDataDT.GetBgtSourceDT(Nothing, intDefYear, Nothing, Nothing, 1, Nothing, Nothing, Nothing, Nothing), "......", Nothing, False, True)
            ' Order matters here. LoadBizData and LoadPlanData read DDLBgtDep.SelectedValue, so
            ' the department list must be filled first. LoadOulData branches on
            ' DDLPlan.SelectedValue, so it must follow LoadPlanData.
            LoadBizData()
            LoadPlanData()
            ' Rebuilds the outlay list for the plan now selected and, when strDefOulCode is set,
            ' preselects that outlay.
            LoadOulData(strDefOulCode)
        End If
    End Sub



    ''' <summary>
    ''' Binds the plan-level and outlay-level check lists from their name tables, using the level
    ''' number as value and the level name as text.
    ''' </summary>
    Private Sub LoadCBLData()
        With CBLPlanLevel
            .DataSource = GetPlanLevelNameDT()
            .DataTextField = "plnLevelName"
            .DataValueField = "plnLevel"
            .DataBind()
        End With
        With CBLOulLevel
            .DataSource = GetOulLevelNameDT()
            .DataTextField = "oulLevelName"
            .DataValueField = "oulLevel"
            .DataBind()
        End With
    End Sub

    ' 取得科目層級資料表
    Private Function GetPlanLevelNameDT() As DataTable
        Dim strSql As String = ""

        ' Rows come back ordered by level, so the check boxes run from the top level down.
        strSql &= " Select * From codPlanLevelName Order By plnLevel "

        Return MsDbFun.GetDbTable(strSql, Nothing, Nothing, Nothing, -1)
    End Function
    ' 取得用途層級資料表
    Private Function GetOulLevelNameDT() As DataTable
        Dim strSql As String = ""

        ' Same pattern as the plan-level table, ordered by outlay level.
        strSql &= " Select * From codOulLevelName Order By oulLevel "

        Return MsDbFun.GetDbTable(strSql, Nothing, Nothing, Nothing, -1)
    End Function


    '載入預算年度
    Private Sub LoadDDLBgtYearData()
        ' Adds the default year only when the list is empty, so a second call on the same control
        ' does not add a duplicate entry.
        If DDLBgtYear.Items.Count = 0 Then
            Dim li As New ListItem
            li.Value = intDefYear
            li.Text = intDefYear
            DDLBgtYear.Items.Add(li)
        End If
    End Sub
    '載入業務名稱
    Private Sub LoadBizData()
        ' Item values are "version:bizcode" strings built in the SQL text, e.g. version 112 with
        ' business code 05 gives "112:05". Mode 2 follows the department currently chosen in
        ' DDLBgtDep; other modes always use the session department.
        If strModFlag = "2" Then
            WebDDListFun.SetItems(DDLBizName, BasicDataDT.GetCtrlDepBizDT(" Select Distinct convert(varchar, A.codCodeVer) + ':' + Convert(varchar, A.dpzBizCode) as BizCode, W.BizName ", intDefYear, DDLBgtDep.SelectedValue, Nothing, Nothing, Nothing, "1"), "......", Nothing, False, True)
        Else
            WebDDListFun.SetItems(DDLBizName, BasicDataDT.GetCtrlDepBizDT(" Select Distinct convert(varchar, A.codCodeVer) + ':' + Convert(varchar, A.dpzBizCode) as BizCode, W.BizName ", intDefYear, strDefDepCode, Nothing, Nothing, Nothing, "1"), "......", Nothing, False, True)

        End If
    End Sub
    '載入科目計畫、 年月
    Private Sub LoadPlanData()
        ' Today's month and day placed in the default year, e.g. default year 112 on 15 May gives
        ' "2023/5/15". It is passed to GetDepPlanDT as the reference date.
        Dim strPlanDate As String = intDefYear + 1911 & "/" & Date.Today.Month & "/" & Date.Today.Day

        ' Mode 2 passes Nothing for the department so plans of all departments load; otherwise
        ' plans are limited to the chosen budget department. The ":" argument matches the
        ' separator that LoadOulData and GetBgtDT later split plan values on.
        If strModFlag = "2" Then
            WebDDListFun.SetItems(DDLPlan, BaseCodeDT.GetDepPlanDT(Nothing, intDefYear,
                                                                     Nothing, Nothing,
                                                                     strPlanDate, 1,
                                                                     ":",
                                                                     False,
                                                                     2, Nothing, Nothing, False, False), "......", Nothing, False, True)
        Else
            WebDDListFun.SetItems(DDLPlan, BaseCodeDT.GetDepPlanDT(Nothing, intDefYear,
                                                                     DDLBgtDep.SelectedValue, Nothing,
                                                                     strPlanDate, 1,
                                                                     ":",
                                                                     False,
                                                                     2, Nothing, Nothing, False, False), "......", Nothing, False, True)
        End If
        ' Must run after SetItems. It appends previous-year plans to the fresh list and inserts
        ' the A and B choices at positions 1 and 2, which the Select Case in LoadOulData and the
        ' parsing in GetBgtDT rely on.
        Call GetPreviousPlan()
    End Sub
    '載入用途別
    Private Sub LoadOulData(Optional ByVal parOulCode As String = Nothing)
        ' Rebuilds DDLOul from the plan choice and, when parOulCode is given, reselects it
        ' afterwards. Current-year outlay values are "version:code", while previous-year ones are
        ' bare codes.
        Select Case DDLPlan.SelectedValue
            ' B means all previous years. The list is emptied and GetPreviousOul fills it with
            ' previous-year outlays, adding its own "......" entry because the list is then empty.
            Case "B"    '已歸計畫科目'以前年度'
                DDLOul.Items.Clear()
                Call GetPreviousOul()
            Case "A" '全部(本年度)季預算數金額（計畫、用途別）每筆均要填入

                ' For "A" the split yields a single part, so intCodeVer stays 0 and strOulCode "".
                ' The outlay lookup then runs with no version and no plan code.
                Dim intCodeVer As Integer = 0
                Dim strOulCode As String = ""
                If DDLPlan.SelectedValue <> "" Then
                    Dim sP As String() = DDLPlan.SelectedValue.Split(":")
                    If UBound(sP) = 1 Then
                        intCodeVer = Val(sP(0))
                        strOulCode = sP(1)
                    Else
                        intCodeVer = 0
                        strOulCode = ""
                    End If
                End If

                ' Built like strPlanDate: today's month and day in the default year, used as the
                ' outlay lookup's reference date.
                Dim strOulDate As String = intDefYear + 1911 & "/" & Date.Today.Month & "/" & Date.Today.Day
                WebDDListFun.SetItems(DDLOul, BaseCodeDT.GetDepPlanOutlayDT(" DISTINCT  LTRIM(STR(A.codCodeVer))+':'+A.oulOutlayCode as Code, A.oulOutlayCode+ '   '+ A.oulOutlayName as Name ",
                                                                                intCodeVer, Nothing, strOulCode,
                                                           Nothing, strOulDate,
                                                           Nothing, ":",
                                                           True, Nothing, Nothing, Nothing), "......", Nothing, False, False)
                ' With intCodeVer 0 the lookup key is built from intDefYear, so parOulCode "X" in
                ' year 112 looks for the item "112:X".
                If parOulCode <> Nothing Then
                    DDLOul.SelectedIndex = WebDDListFun.FindIdx(DDLOul.Items, IIf(intCodeVer = 0, intDefYear & ":" & parOulCode, intCodeVer & ":" & parOulCode), False)
                End If
            ' A specific plan value "version:plan", e.g. "111:ABC", gives intCodeVer 111 and
            ' strOulCode "ABC" (the plan code). A blank value or one without exactly one colon
            ' leaves 0 and "".
            Case Else '指定科目計畫 每個計畫最後一層的結構用途別分配數 
                Dim intCodeVer As Integer = 0
                Dim strOulCode As String = ""
                If DDLPlan.SelectedValue <> "" Then
                    Dim sP As String() = DDLPlan.SelectedValue.Split(":")
                    If UBound(sP) = 1 Then
                        intCodeVer = Val(sP(0))
                        strOulCode = sP(1)
                    Else
                        intCodeVer = 0
                        strOulCode = ""
                    End If
                End If
                Dim strOulDate As String = intDefYear + 1911 & "/" & Date.Today.Month & "/" & Date.Today.Day
                ' Current-year outlays are listed when the plan belongs to the default year or no
                ' version is known.
                If intCodeVer = 0 OrElse intCodeVer = intDefYear Then   '本年度
                    WebDDListFun.SetItems(DDLOul, BaseCodeDT.GetDepPlanOutlayDT(" DISTINCT  LTRIM(STR(A.codCodeVer))+':'+A.oulOutlayCode as Code, A.oulOutlayCode+ '   '+ A.oulOutlayName as Name ",
                                                                  intCodeVer, Nothing, strOulCode,
                                                             Nothing, strOulDate,
                                                             Nothing, ":",
                                                             True, Nothing, Nothing, Nothing), "......", Nothing, False, False)

                End If
                ' Previous-year outlays are added when the plan's version is older. With a real
                ' older version (111 in year 112) the list is cleared first, so only previous-year
                ' codes remain. With version 0 (no plan chosen) the current-year list just loaded
                ' is kept and the previous-year codes follow it.
                If intCodeVer < intDefYear Then     '以前年度
                    If intCodeVer > 0 Then DDLOul.Items.Clear()

                    Call GetPreviousOul()
                End If

                ' Same key rule as in the A branch: version 0 falls back to intDefYear, otherwise
                ' the plan's own version forms the prefix.
                If parOulCode <> Nothing Then
                    DDLOul.SelectedIndex = WebDDListFun.FindIdx(DDLOul.Items, IIf(intCodeVer = 0, intDefYear & ":" & parOulCode, intCodeVer & ":" & parOulCode), False)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Appends the previous-year plan codes produced by FrmRptAdm01.GetLastPlanCodeSQL to DDLPlan,
    ''' then inserts the two "all" entries.
    ''' </summary>
    Private Sub GetPreviousPlan()
        '以前年度計畫 
        Dim dtB As DataTable
        ' 挑選前年度計畫代碼
        If strModFlag = "2" Then
            ' Mode 2 passes Nothing for the department, so previous-year plans of every department
            ' are listed.
            dtB = MsDbFun.GetDbTable(FrmRptAdm01.GetLastPlanCodeSQL(0, Nothing, Nothing,
                                                            Nothing, Nothing, Nothing, 0,
                                                            Nothing, Nothing, Nothing, 2,
                                                            False, ":"), Nothing, Nothing, Nothing, -1)
        Else
            ' Other modes restrict previous-year plans to the department chosen in DDLBgtDep.
            dtB = MsDbFun.GetDbTable(FrmRptAdm01.GetLastPlanCodeSQL(0, DDLBgtDep.SelectedValue, Nothing,
                                                            Nothing, Nothing, Nothing, 0,
                                                            Nothing, Nothing, Nothing, 2,
                                                            False, ":"), Nothing, Nothing, Nothing, -1)
        End If
        ' Column 0 becomes the item value and column 1 its text, the same order as the "......"
        ' item GetPreviousOul adds with an empty value.
        For I As Integer = 0 To dtB.Rows.Count - 1
            WebDDListFun.AddItem(DDLPlan.Items, dtB.Rows(I)(0), dtB.Rows(I)(1), -1)
        Next

        Dim li As ListItem = New ListItem
        li.Value = "A"
        li.Text = "全部(本年度)"
        ' Inserted after the appends so A and B land at indexes 1 and 2, directly below the first
        ' item. Insert needs at least one item already in the list. GetBgtDT maps A to BgtKind "0"
        ' and B to "1".
        DDLPlan.Items.Insert(1, li)

        li = New ListItem
        li.Value = "B"
        li.Text = "全部(以前年度)"
        DDLPlan.Items.Insert(2, li)

    End Sub
    ''' <summary>
    ''' Adds previous-year outlay codes to DDLOul. The field list selects the bare code as value,
    ''' with no version prefix, and marks the text with (以前年度). For this reason GetBgtDT treats an
    ''' outlay value without a colon as the whole code.
    ''' </summary>
    Private Sub GetPreviousOul()
        Dim dtB As DataTable
        Dim strOulCodeField As String = " Distinct A.oulOutlayCode as Code,A.oulOutlayCode +' '+'(以前年度)'+  A.oulOutlayName  As Name "
        ' 挑選用途代碼
        If strModFlag = "2" Then
            dtB = MsDbFun.GetDbTable(FrmRptAdm01.GetLastOulCodeSQL(0, Nothing,
                                                                 Nothing,
                                                          Nothing, Nothing, Nothing, 0, Nothing, strOulCodeField,
                                                          Nothing, 2, False, ":"), Nothing, Nothing, Nothing, -1)
        Else
            ' Other modes restrict the previous-year outlays to the department chosen in
            ' DDLBgtDep; mode 2 passes Nothing for it.
            dtB = MsDbFun.GetDbTable(FrmRptAdm01.GetLastOulCodeSQL(0, DDLBgtDep.SelectedValue,
                                                         Nothing,
                                                  Nothing, Nothing, Nothing, 0, Nothing, strOulCodeField,
                                                  Nothing, 2, False, ":"), Nothing, Nothing, Nothing, -1)
        End If
        ' Only an empty list gets the leading "......" entry, so appending after a current-year
        ' list that already has one does not add a second.
        If DDLOul.Items.Count = 0 Then WebDDListFun.AddItem(DDLOul.Items, "", "......", -1)
        For I As Integer = 0 To dtB.Rows.Count - 1
            WebDDListFun.AddItem(DDLOul.Items, dtB.Rows(I)(0), dtB.Rows(I)(1), -1)

        Next

    End Sub
    ''' <summary>
    ''' A new budget department changes which businesses and plans apply, so both lists are rebuilt.
    ''' LoadPlanData also re-adds the previous-year plans and the A/B entries.
    ''' </summary>
    Protected Sub DDLBgtDep_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDLBgtDep.SelectedIndexChanged
        Call LoadBizData()
        Call LoadPlanData()
    End Sub
    ''' <summary>
    ''' Rebuilding on every plan change keeps DDLOul in step with the selected plan's version. No
    ''' outlay is preselected here.
    ''' </summary>
    Protected Sub DDLPlan_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDLPlan.SelectedIndexChanged
        Call LoadOulData()
    End Sub

    '傳入表單參數字串 回傳所需的表單參數值清單 
    Private Function GetAllSubjectData(ByVal parAcmYear As Integer, Optional ByVal parBgtDepCode As String = Nothing _
                               , Optional ByVal parWorkDepCode As String = Nothing, Optional ByVal parDataSource As String = Nothing _
                               , Optional ByVal parTeamCode As String = Nothing, Optional ByVal parBgtSourCode As String = Nothing, Optional ByVal parAccKind As String = Nothing _
                               , Optional ByVal parBizCode As String = Nothing, Optional ByVal parOulYear As Integer = 0, Optional ByVal parPlanCode As String = Nothing _
                               , Optional ByVal parOulCode As String = Nothing, Optional ByVal parPassFlag As String = Nothing, Optional ByVal parBgtKind As String = Nothing, Optional ByVal parBgtKindSet As String = Nothing) As String
        ' Builds SQL returning the distinct budget keys the report groups over: year, outlay year,
        ' plan, outlay, departments, team, source, account kind, business and kind. parDataSource
        ' "1" reads only bgtBudget, "2" only actVisa joined to actMain, and any other value both
        ' joined by UNION. Its string filters use the same @ names that GetBgtDT adds to the
        ' command.
        Dim strSqlA, strSqlB, strSql As String
        ' Both halves alias their columns to one set of names (acmYear, acvPlanCode, acmBgtUnitNo
        ' and so on). This lets the UNION line up and lets the outer query in GetBgtMonthSqlV1
        ' refer to them as EV columns.
        If parDataSource <> "2" Then
            strSqlA = "Select Distinct " & vbCrLf & _
            "             bgtYear As acmYear  " & vbCrLf & _
            "           , bgtOutlayYear As acvOutlayYear, bgtPlanCode As acvPlanCode, bgtOutlayCode As acvOutlayCode  " & vbCrLf & _
            "           , bgtDepCode As acmBgtUnitNo, bgtWorkUnitNo As acmWorkUnitNo, bgtTeaCode As acmTeaCode  " & vbCrLf & _
            "           , bgtBgtSourceCode As acvBgtSourceCode, bgtAccKind As acvAccKind, bgtBizCode As acvBizCode, bgtKind   " & vbCrLf & _
            "           , bgtMoney,  bgtIndepFlag " & vbCrLf & _
            "     From  bgtBudget B  " & vbCrLf & _
            "     Where B.bgtYear = " & parAcmYear
            ' A row with a blank department or work unit still passes these filters. Entries
            ' without a department therefore appear under every department filter.
            If parBgtDepCode <> Nothing Then strSqlA &= " And (IsNull(bgtDepCode,'') ='' Or IsNull(bgtDepCode,'')= @parBgtDepCode) "
            If parWorkDepCode <> Nothing Then strSqlA &= " And (IsNull(bgtWorkUnitNo,'') ='' Or IsNull(bgtWorkUnitNo,'')= @parWorkDepCode) "
            If parTeamCode <> Nothing Then strSqlA &= " And B.bgtTeaCode=@parTeamCode"
            If parBgtSourCode <> Nothing Then strSqlA &= " And B.bgtBgtSourceCode=@parBgtSourCode"
            If parAccKind <> Nothing Then strSqlA &= " And B.bgtAccKind=@parAccKind"
            If parBizCode <> Nothing Then strSqlA &= " And B.bgtBizCode =@parBizCode"
            ' Year filters are inlined as numbers. String filters go through parameters, which
            ' must then exist on the command that runs the SQL.
            If parOulYear > 0 Then strSqlA &= " And B.bgtOutlayYear =" & parOulYear

            ' Plan and outlay use LIKE, leaving the pattern to the caller. GetBgtDT appends "%" to
            ' make them prefix matches, so plan "AB" becomes "AB%".
            If parPlanCode <> Nothing Then strSqlA &= " And IsNull(B.bgtPlanCode,'') Like @parPlanCode"
            If parOulCode <> Nothing Then strSqlA &= " And IsNull(B.bgtOutlayCode,'') Like @parOulCode"
            If parPassFlag <> Nothing Then strSqlA &= " And IsNull(B.PassFlag,'0') =@parPassFlag"
            ' "1" keeps rows whose outlay year is before the budget year, and any other non-empty
            ' value keeps same-year rows. VB compares "" equal to Nothing, so an empty string adds
            ' no condition.
            If parBgtKind <> Nothing Then
                If parBgtKind = "1" Then
                    strSqlA &= " And B.bgtOutlayYear < B.BgtYear "
                Else
                    strSqlA &= " And B.bgtOutlayYear = B.BgtYear "
                End If

            End If
            If parBgtKindSet <> Nothing Then strSqlA &= " And IsNull(B.BgtKindSet,'0') =@parBgtKindSet"
        End If

        ' Voucher half. The budget department falls back to the work unit when acmBgtUnitNo is
        ' null. bgtKind and bgtIndepFlag are fixed at 0 so the columns match the bgtBudget half.
        If parDataSource <> "1" Then
            ' UNION is added only when the bgtBudget half exists. With parDataSource "2", strSqlA
            ' is Nothing and contributes nothing to the concatenation.
            If strSqlA <> Nothing Then strSqlB = vbCrLf & " Union " & vbCrLf
            strSqlB &= "  Select Distinct " & vbCrLf & _
            "             V.acmYear, V.acvOutlayYear, V.acvPlanCode, V.acvOutlayCode " & vbCrLf & _
            "           , IsNull(acmBgtUnitNo, acmWorkUnitNo) As acmBgtUnitNo, acmWorkUnitNo, acmTeaCode  " & vbCrLf & _
            "           , V.acvBgtSourceCode, V.acvAccKind, V.acvBizCode , 0 As bgtKind " & vbCrLf & _
            "           , acvMoney, 0 As bgtIndepFlag " & vbCrLf & _
            "       From actVisa V Join actMain M On M.acmYear=V.acmYear And M.acmNo=V.acmNo " & vbCrLf & _
            "       Where 1=1  And V.acmYear =" & parAcmYear
            ' The department filter here matches the fallback expression exactly, with no
            ' allowance for blank departments as on the bgtBudget side.
            If parBgtDepCode <> Nothing Then strSqlB &= " And  IsNull(acmBgtUnitNo, acmWorkUnitNo) = @parBgtDepCode"
            If parWorkDepCode <> Nothing Then strSqlB &= " And acmWorkUnitNo = @parWorkDepCode"
            If parTeamCode <> Nothing Then strSqlB &= " And M.acmTeaCode=@parTeamCode"
            If parBgtSourCode <> Nothing Then strSqlB &= " And V.acvBgtSourceCode=@parBgtSourCode"
            If parAccKind <> Nothing Then strSqlB &= " And V.acvAccKind=@parAccKind"
            If parBizCode <> Nothing Then strSqlB &= " And V.acvBizCode =@parBizCode"
            If parOulYear > 0 Then strSqlB &= " And V.acvOutlayYear =" & parOulYear
            If parPlanCode <> Nothing Then strSqlB &= " And IsNull(V.acvPlanCode,'') Like @parPlanCode"
            If parOulCode <> Nothing Then strSqlB &= " And IsNull(V.acvOutlayCode,'') Like @parOulCode"
            If parPassFlag <> Nothing Then strSqlB &= " And IsNull(V.acmPassFlag,'0') = @parPassFlag"
            ' On this side parBgtKind is compared to acmBgtKind as a literal value, instead of by
            ' comparing outlay and budget years.
            If parBgtKind <> Nothing Then strSqlB &= " And M.acmBgtKind  ='" & parBgtKind & "'"
            If parBgtKindSet <> Nothing Then strSqlB &= " And IsNull(V.acvBgtKindSet,'0') =@parBgtKindSet"
        End If
        ' When parDataSource is "1" strSqlB is never assigned, so the result is the bgtBudget
        ' query alone.
        strSql = strSqlA & strSqlB
        Return strSql
    End Function

    '傳入第幾季、年月限制及其所有查詢條件，回傳查詢字串
    '用來獲取年資料：  
    Private Function GetBgtMonthSqlV1(ByVal GroupOrder As String, ByVal parAcmYear As Integer _
                               , Optional ByVal parBDate As String = Nothing, Optional ByVal parEDate As String = Nothing _
                               , Optional ByVal parTeamCode As String = Nothing, Optional ByVal parBgtSourCode As String = Nothing _
                               , Optional ByVal parAccKind As String = Nothing, Optional ByVal parBgtDepCode As String = Nothing _
                               , Optional ByVal parWorkDepCode As String = Nothing, Optional ByVal parBizCode As String = Nothing _
                               , Optional ByVal parOulYear As Integer = Nothing, Optional ByVal parPlanCode As String = Nothing _
                               , Optional ByVal parOulCode As String = Nothing, Optional ByVal parPlanLevel As String = Nothing _
                               , Optional ByVal parOulLevel As String = Nothing, Optional ByVal parPassFlag As String = Nothing,
                               Optional ByVal parBgtKind As String = Nothing, Optional ByVal parBgtKindSet As String = Nothing,
                               Optional ByVal parHierarchyFlag As String = Nothing,
                               Optional ByVal parTmpBgtTableName As String = Nothing) As String
        ' Builds the monthly-distribution query. Grouping keys come from GetAllSubjectData's
        ' bgtBudget rows and are joined to the plan and outlay code trees, so each key expands
        ' into one line per hierarchy level. Correlated subqueries over bgtBudget and bgtMonth
        ' recompute each line's amounts. GroupOrder names the dimensions a line matches: 計 plan, 用
        ' outlay, 預 budget department, 申 work unit, 帳 team, 來 source, 門 account kind, 承 business;
        ' 流 switches to flow columns.
        Dim strSqlHeader, strSqlFooter As String
        Dim blnHasIndepFlag As Boolean = False  '2016.07.12增加報表統計o獨立科目選項 blnHasIndepFlag=傳入欄位值(1與2是不統計,0與空白是要統計)
        '******************這是原本計算各科目的資料**********************
        Dim strSqlBGR As String = "預版計用"
        '******************************************************************
        strSqlHeader = "SELECT " & vbCrLf
        strSqlFooter = ""
        ' Two passes build two SELECT columns. Pass 0 builds the amount column 預算金額; pass 1 builds
        ' the month column 累計分配數, or 流入流出說明 when GroupOrder has 流. Each pass writes its own
        ' subquery, filters and alias, so both columns apply identical matching rules to
        ' bgtBudget.
        For JI As Integer = 0 To 1
            ' With a temp table name, the amounts are summed from that table's columns. GetBgtDT
            ' passes Nothing, which VB compares equal to "", so the report takes the bgtBudget
            ' branches below.
            If parTmpBgtTableName <> "" Then
                If JI = 1 Then
                    If blnHasIndepFlag Then
                        Exit For
                    End If
                    If GroupOrder.IndexOf("流") < 0 Then
                        If parHierarchyFlag = 2 Then
                            strSqlHeader &= " CASE WHEN GROUPING(" & strSqlBGR.Substring(strSqlBGR.LastIndexOf(",") + 1) & ") = 0 WHEN " & vbCrLf
                            strSqlHeader &= "ISNULL((SELECT SUM(累計分配數) " & vbCrLf
                        Else
                            strSqlHeader &= ",ISNULL((SELECT SUM(累計分配數) " & vbCrLf
                        End If

                        strSqlHeader &= " FROM " & parTmpBgtTableName & " B" & vbCrLf
                    Else
                        strSqlHeader &= ",ISNULL((SELECT MAX(流入流出說明) "
                        strSqlHeader &= " FROM " & parTmpBgtTableName & " B " & vbCrLf
                    End If
                Else
                    If parHierarchyFlag = 2 Then
                        strSqlHeader &= " CASE WHEN GROUPING(" & strSqlBGR.Substring(strSqlBGR.LastIndexOf(",") + 1) & ") = 0 WHEN " & vbCrLf
                    End If
                    strSqlHeader &= "ISNULL((SELECT " & vbCrLf
                    If GroupOrder.IndexOf("流") < 0 Then
                        strSqlHeader &= "     CONVERT(VARCHAR(20),SUM(預算金額))"
                        strSqlHeader &= "+';'+CONVERT(VARCHAR(20),SUM(預備金或追加減預算金額))"
                        strSqlHeader &= "+';'+CONVERT(VARCHAR(20),SUM(流入流出金額))"
                        If blnHasIndepFlag Then
                            strSqlHeader &= "+';'+CONVERT(VARCHAR(20),SUM(累計分配數))"
                        End If
                    Else
                        strSqlHeader &= "     CONVERT(VARCHAR(20),SUM(預算金額))"
                        strSqlHeader &= "+';'+CONVERT(VARCHAR(20),SUM(流入金額))"
                        strSqlHeader &= "+';'+CONVERT(VARCHAR(20),SUM(流出金額))"
                        If blnHasIndepFlag Then
                            strSqlHeader &= "+';'+MAX(流入流出說明)"
                        End If
                    End If
                    strSqlHeader &= " FROM " & parTmpBgtTableName & " B" & vbCrLf
                End If
            Else
                ' bgtBudget path. Pass 1 sums monthly distributions from bgtMonth, while pass 0
                ' sums bgtMoney itself.
                If JI = 1 Then
                    If GroupOrder.IndexOf("流") < 0 Then
                        If parHierarchyFlag = 2 Then
                            strSqlHeader &= " CASE WHEN GROUPING(" & strSqlBGR.Substring(strSqlBGR.LastIndexOf(",") + 1) & ") = 0 WHEN " & vbCrLf
                            strSqlHeader &= "ISNULL((SELECT SUM(bgtmMoney) " & vbCrLf
                        Else
                            ' Twelve sums, one per bgtmMonth, joined with ';' into one string such
                            ' as "100;0;250;0;0;0;0;0;0;0;0;0". GetBgtDT later splits it back into
                            ' months by position. Each month is wrapped in IsNull(Sum,0), so a
                            ' month without rows still yields "0" and the string always has twelve
                            ' parts.
                            strSqlHeader &= ", " & _
                                            "ISNULL((SELECT Convert(varChar, IsNull(Sum((Case When bgtmMonth=1 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=2 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=3 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=4 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=5 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=6 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=7 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=8 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=9 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=10 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=11 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=12 Then bgtmMoney Else 0 End)),0)) " & vbCrLf
                        End If
                        ' The kind test sits in the LEFT JOIN's ON clause. Budget rows of kind 1
                        ' or 2 are therefore kept but get no month rows, and add 0 to every month.
                        strSqlHeader &= " FROM   bgtBudget B LEFT OUTER JOIN bgtMonth BM ON B.bgtYear=BM.bgtYear AND B.bgtNo=BM.bgtNo " & vbCrLf
                        strSqlHeader &= " AND ISNULL(bgtKind,'0') NOT IN ('1','2')" & vbCrLf

                    Else
                        ' With 流, pass 1 returns the largest memo among kind-4 rows whose source
                        ' is in the fixed source list. It takes the row's own memo and falls back
                        ' to the bgtBudgetSet memo.
                        strSqlHeader &= ",ISNULL((SELECT MAX((CASE WHEN bgtKind='4' AND ISNULL(bgtBgtSourceCode,'0') IN ('0','3','4','7','10','80','90') THEN ISNULL(B.bgtMemo,BS.bgsMemo) END)) "
                        strSqlHeader &= " FROM   bgtBudget B LEFT OUTER JOIN bgtBudgetSet BS ON B.bgtYear=BS.bgsYear AND B.bgsNo=BS.bgsNo " & vbCrLf
                    End If
                Else
                    If parHierarchyFlag = 2 Then
                        strSqlHeader &= " CASE WHEN GROUPING(" & strSqlBGR.Substring(strSqlBGR.LastIndexOf(",") + 1) & ") = 0 WHEN " & vbCrLf
                    End If
                    strSqlHeader &= "ISNULL((SELECT " & vbCrLf
                    If GroupOrder.IndexOf("流") < 0 Then
                        ' Pass 0 without 流 gives three amounts joined by ';': rows from the fixed
                        ' source list, rows from any other source (both excluding kinds 1, 2 and
                        ' 4), and kind-4 rows. GetBgtDT shows only the first part. A null source
                        ' counts as '0', which is in the list, so such rows land in the first
                        ' part.
                        strSqlHeader &= "     CONVERT(VARCHAR(20),SUM(CASE WHEN ISNULL(bgtBgtSourceCode,'0') " & _
                                 "    IN ('0','3','4','7','10','80','90') AND ISNULL(bgtKind,'0') NOT IN ('1','2','4') THEN bgtMoney ELSE 0 END))"
                        strSqlHeader &= "+';'+CONVERT(VARCHAR(20),SUM(CASE WHEN ISNULL(bgtBgtSourceCode,'0') " & _
                                 "NOT IN ('0','3','4','7','10','80','90') AND ISNULL(bgtKind,'0') NOT IN ('1','2','4') THEN bgtMoney ELSE 0 END))"
                        strSqlHeader &= "+';'+CONVERT(VARCHAR(20),SUM(CASE WHEN bgtKind='4' THEN bgtMoney ELSE 0 END))"
                    Else
                        ' With 流, kind-4 rows from the listed sources are split by sign. Positive
                        ' amounts go to the second part and negative ones, negated, to the third;
                        ' +500 and -200 give 500 and 200.
                        strSqlHeader &= "     CONVERT(VARCHAR(20),SUM(CASE WHEN ISNULL(bgtBgtSourceCode,'0') " & _
                                 "IN ('0','3','4','7','10','80','90') AND ISNULL(bgtKind,'0') NOT IN ('1','2','4') THEN bgtMoney ELSE 0 END))"
                        strSqlHeader &= "+';'+CONVERT(VARCHAR(20),SUM(CASE WHEN bgtKind='4' AND bgtMoney>0 AND ISNULL(bgtBgtSourceCode,'0') " & _
                                 "IN ('0','3','4','7','10','80','90') THEN bgtMoney ELSE 0 END))"
                        strSqlHeader &= "+';'+CONVERT(VARCHAR(20),SUM(CASE WHEN bgtKind='4' AND bgtMoney<0 AND ISNULL(bgtBgtSourceCode,'0') " & _
                                 "IN ('0','3','4','7','10','80','90') THEN bgtMoney*-1 ELSE 0 END))"
                    End If
                    strSqlHeader &= " FROM   bgtBudget B" & vbCrLf
                End If
            End If

            ' Each filter below appends its condition followed by AND, so the chain always ends in
            ' the grouping conditions that follow.
            strSqlHeader &= " WHERE" & vbCrLf

            ' Same kind choice as in GetAllSubjectData: "0" keeps rows whose outlay year equals
            ' the budget year, "1" rows where they differ, and any other value adds nothing.
            If parBgtKind = "0" Then   '本年度
                strSqlHeader &= " B.bgtYear = B.bgtOutlayYear  And "
            ElseIf parBgtKind = "1" Then   '以前年度'
                strSqlHeader &= " B.bgtYear <> B.bgtOutlayYear  And "
            End If
            ' Each clause is added under the same test that makes GetBgtDT add the matching
            ' parameter: a non-empty control value, EndDate, or a positive outlay year. Changing
            ' one side without the other leaves the SQL naming an undeclared parameter.
            If parEDate <> Nothing Then strSqlHeader &= " B.bgtDate<=@paredate AND " & vbCrLf
            If parAcmYear > 0 Then strSqlHeader &= " B.bgtYear=@paracmYear AND " & vbCrLf
            ' Team, departments, business, plan and outlay use LIKE against their parameter.
            ' Source and account kind use IN with a single parameter, which matches one value.
            If parTeamCode <> Nothing Then strSqlHeader &= " ISNULL(B.bgtTeaCode,'') LIKE @parTeamCode AND " & vbCrLf
            If parBgtSourCode <> Nothing Then strSqlHeader &= " ISNULL(B.bgtBgtSourceCode,'') IN (@parBgtSourCode) AND " & vbCrLf
            If parAccKind <> Nothing Then strSqlHeader &= " ISNULL(B.bgtAccKind,'') IN (@parAccKind) AND " & vbCrLf
            ' The budget department falls back to the work unit when bgtDepCode is null. The next
            ' filter does the reverse for the work unit.
            If parBgtDepCode <> Nothing Then strSqlHeader &= " ISNULL(ISNULL(B.bgtDepCode,B.bgtWorkUnitNo),'') LIKE @parBgtDepCode AND " & vbCrLf
            If parWorkDepCode <> Nothing Then strSqlHeader &= " ISNULL(ISNULL(B.bgtWorkUnitNo,B.bgtDepCode),'') LIKE @parWorkDepCode AND " & vbCrLf
            If parBizCode <> Nothing Then strSqlHeader &= " ISNULL(B.bgtBizCode,'') LIKE @parBizCode And " & vbCrLf
            If parPlanCode <> Nothing Then strSqlHeader &= " ISNULL(B.bgtPlanCode,'') LIKE @parPlanCode AND " & vbCrLf
            If parOulCode <> Nothing Then strSqlHeader &= " ISNULL(B.bgtOutlayCode,'') LIKE @parOulCode  AND " & vbCrLf
            ' NULLIF(@acvOutlayYear,0) makes a zero parameter accept every outlay year.
            If parOulYear > 0 Then strSqlHeader &= " B.bgtOutlayYear=ISNULL(NULLIF(@acvOutlayYear,0),B.bgtOutlayYear) AND " & vbCrLf
            If parPassFlag <> Nothing Then strSqlHeader &= " IsNull(B.PassFlag ,'0') =@parPassFlag And "
            If parBgtKindSet <> Nothing Then strSqlHeader &= " IsNull(B.bgtKindSet ,'0') =@parBgtKindSet And "
            ' Opens the two alternatives that tie a budget row to the current result line. One is
            ' an exact match, where every dimension outside GroupOrder must be blank; the other is
            ' a prefix match that rolls child codes up into the line.
            strSqlHeader &= " (((1=1 " & vbCrLf
            ' Outlay years are compared whenever GroupOrder holds any of 承, 計, 用 or 工. A line
            ' whose outlay year is 0 or null accepts rows of any outlay year.
            If GroupOrder.IndexOfAny("承計用工".ToCharArray) >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtOutlayYear, B.bgtYear) = ISNULL(NULLIF(acvOutlayYear,0),ISNULL(B.bgtOutlayYear, B.bgtYear))" & vbCrLf
            End If

            ' Exact branch: each dimension named in GroupOrder must equal the line's value, and
            ' every other one must be blank on the row. With "預版計用", a row counts here only if
            ' plan, outlay and department equal the line's. Its team, source, account kind,
            ' business and work-unit expression (which falls back to bgtDepCode) must all be
            ' empty.
            If GroupOrder.IndexOf("計") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtPlanCode, '')  = ISNULL(plnPlanCode,'')" & vbCrLf
            Else
                strSqlHeader &= "  AND ISNULL(B.bgtPlanCode, '')  = ''" & vbCrLf
            End If
            If GroupOrder.IndexOf("用") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtOutlayCode, '') = ISNULL(oulOutlayCode,'')" & vbCrLf
            Else
                strSqlHeader &= "  AND ISNULL(B.bgtOutlayCode, '') = ''" & vbCrLf
            End If
            If GroupOrder.IndexOf("預") >= 0 Then
                strSqlHeader &= "  AND ISNULL(ISNULL(B.bgtDepCode,B.bgtWorkUnitNo), '')  = ISNULL(acmBgtUnitNo,'')" & vbCrLf
            Else
                strSqlHeader &= "  AND ISNULL(ISNULL(B.bgtDepCode,B.bgtWorkUnitNo), '')  = ''" & vbCrLf
            End If
            If GroupOrder.IndexOf("申") >= 0 Then
                strSqlHeader &= "  AND ISNULL(ISNULL(B.bgtWorkUnitNo,B.bgtDepCode), '')  = ISNULL(acmWorkUnitNo,'')" & vbCrLf
            Else
                strSqlHeader &= "  AND ISNULL(ISNULL(B.bgtWorkUnitNo,B.bgtDepCode), '')  = ''" & vbCrLf
            End If
            If GroupOrder.IndexOf("帳") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtTeaCode, '')  = ISNULL(acmTeaCode,'')" & vbCrLf
            Else
                strSqlHeader &= "  AND ISNULL(B.bgtTeaCode, '')  = ''" & vbCrLf
            End If
            If GroupOrder.IndexOf("來") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtBgtSourceCode, '')  = ISNULL(acvBgtSourceCode,'')" & vbCrLf
            Else
                strSqlHeader &= "  AND ISNULL(B.bgtBgtSourceCode, '')  = ''" & vbCrLf
            End If
            If GroupOrder.IndexOf("門") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtAccKind, '')  = ISNULL(acvAccKind,'')" & vbCrLf
            Else
                strSqlHeader &= "  AND ISNULL(B.bgtAccKind, '')  = ''" & vbCrLf
            End If
            If GroupOrder.IndexOf("承") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtBizCode, '')  = ISNULL(acvBizCode,'')" & vbCrLf
            Else
                strSqlHeader &= "  AND ISNULL(B.bgtBizCode, '')  = ''" & vbCrLf
            End If
            strSqlHeader &= " )" & vbCrLf
            strSqlHeader &= " OR" & vbCrLf

            ' Prefix branch: the row's codes must start with the line's codes, so a plan line "12"
            ' gathers rows of plans "12", "123" and "1245". Dimensions not named in GroupOrder are
            ' unconstrained here.
            strSqlHeader &= " (1=1 " & vbCrLf
            If GroupOrder.IndexOfAny("承計用工".ToCharArray) >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtOutlayYear, B.bgtYear) = ISNULL(NULLIF(acvOutlayYear,0),ISNULL(B.bgtOutlayYear, B.bgtYear))" & vbCrLf
            End If
            If GroupOrder.IndexOf("計") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtPlanCode, '')  LIKE ISNULL(plnPlanCode,'')+'%'" & vbCrLf
            End If
            If GroupOrder.IndexOf("用") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtOutlayCode, '') LIKE ISNULL(oulOutlayCode,'')+'%'" & vbCrLf
            End If
            If GroupOrder.IndexOf("預") >= 0 Then
                strSqlHeader &= "  AND ISNULL(ISNULL(B.bgtDepCode,B.bgtWorkUnitNo), '')  LIKE ISNULL(acmBgtUnitNo,'')+'%'" & vbCrLf
            End If
            If GroupOrder.IndexOf("申") >= 0 Then
                strSqlHeader &= "  AND ISNULL(ISNULL(B.bgtWorkUnitNo,B.bgtDepCode), '')  LIKE ISNULL(acmWorkUnitNo,'')+'%'" & vbCrLf
            End If
            If GroupOrder.IndexOf("帳") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtTeaCode, '')  LIKE ISNULL(acmTeaCode,'')+'%'" & vbCrLf
            End If
            If GroupOrder.IndexOf("來") >= 0 Then
                ' Source and account kind are matched exactly when the line has a value and match
                ' anything when it is blank. They are never prefix-matched.
                strSqlHeader &= "  AND ISNULL(B.bgtBgtSourceCode, '')  LIKE ISNULL(NULLIF(acvBgtSourceCode,''),'%')" & vbCrLf
            End If
            If GroupOrder.IndexOf("門") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtAccKind, '')  LIKE ISNULL(NULLIF(acvAccKind,''),'%')" & vbCrLf
            End If
            If GroupOrder.IndexOf("承") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtBizCode, '')  LIKE ISNULL(acvBizCode,'')+'%'" & vbCrLf
            End If
            ' Rows whose independence flag is '0' or null always roll up. Flag '2' rows roll up
            ' only under the condition that follows. Any other flag keeps a row out of this
            ' branch, so it counts only on a line it matches exactly.
            strSqlHeader &= "  AND (ISNULL(B.bgtIndepFlag,'0')='0'" & vbCrLf
            strSqlHeader &= "      OR (ISNULL(B.bgtIndepFlag,'0')='2' " & vbCrLf
            If parTmpBgtTableName <> "" Then
                strSqlHeader &= "          AND (上層=0" & vbCrLf
            Else
                ' A flag-'2' row is left out when another bgtBudget row, under the same filters
                ' and inside the same line, has codes that are prefixes of its own without being
                ' identical on every dimension and kind.
                strSqlHeader &= "          AND NOT EXISTS" & vbCrLf
                strSqlHeader &= "          (SELECT * FROM bgtBudget BZ" & vbCrLf
                strSqlHeader &= "           WHERE 1=1 " & vbCrLf
                If parEDate <> Nothing Then strSqlHeader &= "             AND BZ.bgtDate<=@parEdate " & vbCrLf
                If parAcmYear > 0 Then strSqlHeader &= "             AND BZ.bgtYear=@parAcmYear " & vbCrLf
                If parTeamCode <> Nothing Then strSqlHeader &= "             AND ISNULL(BZ.bgtTeaCode,'') LIKE @parTeamCode " & vbCrLf
                If parBgtSourCode <> Nothing Then strSqlHeader &= "             AND ISNULL(BZ.bgtBgtSourceCode,'') IN (@parBgtSourCode) " & vbCrLf
                If parAccKind <> Nothing Then strSqlHeader &= "             AND ISNULL(BZ.bgtAccKind,'') IN (@parAccKind) " & vbCrLf
                If parBgtDepCode <> Nothing Then strSqlHeader &= "             AND ISNULL(ISNULL(BZ.bgtDepCode,BZ.bgtWorkUnitNo),'') LIKE @parBgtDepCode " & vbCrLf
                If parWorkDepCode <> Nothing Then strSqlHeader &= "             AND ISNULL(ISNULL(BZ.bgtWorkUnitNo,BZ.bgtDepCode),'') LIKE @parWorkDepCode " & vbCrLf
                If parPassFlag <> Nothing Then strSqlHeader &= "  And IsNull(BZ.PassFlag ,'0') =@parPassFlag  "
                If parBgtKindSet <> Nothing Then strSqlHeader &= "  And  IsNull(BZ.bgtKindSet ,'0') =@parBgtKindSet"
                If parBizCode <> Nothing Then strSqlHeader &= "             AND ISNULL(BZ.bgtBizCode,'') LIKE @parBizCode " & vbCrLf
                If parPlanCode <> Nothing Then strSqlHeader &= "             AND ISNULL(BZ.bgtPlanCode,'') LIKE @parPlanCode " & vbCrLf
                If parOulCode <> Nothing Then strSqlHeader &= "             AND ISNULL(BZ.bgtOutlayCode,'') LIKE @parOulCode " & vbCrLf
                If parOulYear <> Nothing Then strSqlHeader &= "             AND BZ.bgtOutlayYear=ISNULL(NULLIF(@acvOutlayYear,0),BZ.bgtOutlayYear) " & vbCrLf

                If GroupOrder.IndexOfAny("承計用工".ToCharArray) >= 0 Then
                    strSqlHeader &= "             AND ISNULL(BZ.bgtOutlayYear, BZ.bgtYear) = ISNULL(NULLIF(acvOutlayYear,0),ISNULL(BZ.bgtOutlayYear, BZ.bgtYear))" & vbCrLf
                End If
                If GroupOrder.IndexOf("計") >= 0 Then
                    strSqlHeader &= "             AND ISNULL(BZ.bgtPlanCode, '')  LIKE ISNULL(plnPlanCode,'')+'%'" & vbCrLf
                End If
                If GroupOrder.IndexOf("用") >= 0 Then
                    strSqlHeader &= "             AND ISNULL(BZ.bgtOutlayCode, '') LIKE ISNULL(oulOutlayCode,'')+'%'" & vbCrLf
                End If
                If GroupOrder.IndexOf("預") >= 0 Then
                    strSqlHeader &= "             AND ISNULL(ISNULL(BZ.bgtDepCode,BZ.bgtWorkUnitNo), '')  LIKE ISNULL(acmBgtUnitNo,'')+'%'" & vbCrLf
                End If
                If GroupOrder.IndexOf("申") >= 0 Then
                    strSqlHeader &= "             AND ISNULL(ISNULL(BZ.bgtWorkUnitNo,BZ.bgtDepCode), '')  LIKE ISNULL(acmWorkUnitNo,'')+'%'" & vbCrLf
                End If
                If GroupOrder.IndexOf("帳") >= 0 Then
                    strSqlHeader &= "             AND ISNULL(BZ.bgtTeaCode, '')  LIKE ISNULL(acmTeaCode,'')+'%'" & vbCrLf
                End If
                If GroupOrder.IndexOf("來") >= 0 Then
                    strSqlHeader &= "             AND ISNULL(BZ.bgtBgtSourceCode, '')  LIKE ISNULL(NULLIF(acvBgtSourceCode,''),'%')" & vbCrLf
                End If
                If GroupOrder.IndexOf("門") >= 0 Then
                    strSqlHeader &= "             AND ISNULL(BZ.bgtAccKind, '')  LIKE ISNULL(NULLIF(acvAccKind,''),'%')" & vbCrLf
                End If
                If GroupOrder.IndexOf("承") >= 0 Then
                    strSqlHeader &= "             AND ISNULL(BZ.bgtBizCode, '')  LIKE ISNULL(acvBizCode,'')+'%'" & vbCrLf
                End If
                ' Rules out BZ rows identical to B on all nine dimensions plus kind, so B and its
                ' exact duplicates never suppress it.
                strSqlHeader &= "             AND NOT (ISNULL(B.bgtOutlayYear, B.bgtYear) = ISNULL(BZ.bgtOutlayYear, BZ.bgtYear)" & vbCrLf
                strSqlHeader &= "                      AND ISNULL(B.bgtPlanCode, '')  = ISNULL(BZ.bgtPlanCode,'')" & vbCrLf
                strSqlHeader &= "                      AND ISNULL(B.bgtOutlayCode, '') = ISNULL(BZ.bgtOutlayCode,'')" & vbCrLf
                strSqlHeader &= "                      AND ISNULL(ISNULL(B.bgtDepCode,B.bgtWorkUnitNo), '')  = ISNULL(ISNULL(BZ.bgtDepCode,BZ.bgtWorkUnitNo),'')" & vbCrLf
                strSqlHeader &= "                      AND ISNULL(ISNULL(B.bgtWorkUnitNo,B.bgtDepCode), '')  = ISNULL(ISNULL(BZ.bgtWorkUnitNo,BZ.bgtDepCode),'')" & vbCrLf
                strSqlHeader &= "                      AND ISNULL(B.bgtTeaCode, '')  = ISNULL(BZ.bgtTeaCode,'')" & vbCrLf
                strSqlHeader &= "                      AND ISNULL(B.bgtBgtSourceCode, '') = ISNULL(BZ.bgtBgtSourceCode,'')" & vbCrLf
                strSqlHeader &= "                      AND ISNULL(B.bgtAccKind, '')  = ISNULL(BZ.bgtAccKind,'')" & vbCrLf
                strSqlHeader &= "                      AND ISNULL(B.bgtBizCode, '')  = ISNULL(BZ.bgtBizCode,'')" & vbCrLf
                strSqlHeader &= "                      AND ISNULL(B.bgtKind, '')  = ISNULL(BZ.bgtKind,'')" & vbCrLf
                strSqlHeader &= "                     )" & vbCrLf
                ' BZ must cover B. It needs the same kind (or a blank kind on BZ) and the same
                ' outlay year (or none on BZ). Each of its codes must be a prefix of B's, and a
                ' blank source or account kind on BZ matches anything.
                strSqlHeader &= "             AND ISNULL(B.bgtKind, '')  LIKE ISNULL(NULLIF(BZ.bgtKind,''),'%')" & vbCrLf
                strSqlHeader &= "             AND ISNULL(B.bgtOutlayYear, B.bgtYear) = ISNULL(NULLIF(BZ.bgtOutlayYear,0),ISNULL(B.bgtOutlayYear, B.bgtYear))" & vbCrLf
                strSqlHeader &= "             AND ISNULL(B.bgtPlanCode, '')  LIKE ISNULL(BZ.bgtPlanCode,'')+'%'" & vbCrLf
                strSqlHeader &= "             AND ISNULL(B.bgtOutlayCode, '') LIKE ISNULL(BZ.bgtOutlayCode,'')+'%'" & vbCrLf
                strSqlHeader &= "             AND ISNULL(ISNULL(B.bgtDepCode,B.bgtWorkUnitNo), '')  LIKE ISNULL(ISNULL(BZ.bgtDepCode,BZ.bgtWorkUnitNo),'')+'%'" & vbCrLf
                strSqlHeader &= "             AND ISNULL(ISNULL(B.bgtWorkUnitNo,B.bgtDepCode), '')  LIKE ISNULL(ISNULL(BZ.bgtWorkUnitNo,BZ.bgtDepCode),'')+'%'" & vbCrLf
                strSqlHeader &= "             AND ISNULL(B.bgtTeaCode, '')  LIKE ISNULL(BZ.bgtTeaCode,'')+'%'" & vbCrLf
                strSqlHeader &= "             AND ISNULL(B.bgtBgtSourceCode,'') LIKE ISNULL(NULLIF(BZ.bgtBgtSourceCode,''),'%')" & vbCrLf
                strSqlHeader &= "             AND ISNULL(B.bgtAccKind, '')  LIKE ISNULL(NULLIF(BZ.bgtAccKind,''),'%')" & vbCrLf
                strSqlHeader &= "             AND ISNULL(B.bgtBizCode, '')  LIKE ISNULL(BZ.bgtBizCode,'')+'%'" & vbCrLf
            End If
            strSqlHeader &= "         ))" & vbCrLf
            strSqlHeader &= "     )" & vbCrLf

            ' Closes the prefix branch, the WHERE and the scalar subquery. The alias that follows
            ' depends on the pass.
            strSqlHeader &= " )))" & vbCrLf
            ' Pass 1 names the month string 累計分配數 with 0 as fallback, or names the memo 流入流出說明
            ' with '' as fallback when GroupOrder has 流.
            If JI = 1 Then
                If GroupOrder.IndexOf("流") < 0 Then
                    If parHierarchyFlag = 2 Then
                        strSqlHeader &= " ELSE 0 END) AS 累計分配數" & vbCrLf
                    Else
                        strSqlHeader &= "),0) AS 累計分配數" & vbCrLf
                    End If
                Else
                    strSqlHeader &= "),'') AS 流入流出說明" & vbCrLf
                End If
            Else
                If blnHasIndepFlag Then
                    If parHierarchyFlag = 2 Then
                        strSqlHeader &= " ELSE 0 END) " & vbCrLf
                    Else
                        strSqlHeader &= "),'0;0;0;0')" & vbCrLf
                    End If
                    If GroupOrder.IndexOf("流") < 0 Then
                        strSqlHeader &= " AS 預算金額,0.0 AS 預備金或追加減預算金額,0.0 AS 流入流出金額" & vbCrLf
                        strSqlHeader &= ",0.0 AS 累計分配數" & vbCrLf
                    Else
                        strSqlHeader &= " AS 原分配預算數,0.0 AS 流入金額,0.0 AS 流入百分比,0.0 AS 流出金額,0.0 AS 流出百分比,0.0 AS 流用後分配預算數 " & vbCrLf
                        strSqlHeader &= ",'' AS 流入流出說明" & vbCrLf
                    End If
                Else
                    If parHierarchyFlag = 2 Then
                        strSqlHeader &= " ELSE 0 END) " & vbCrLf
                    Else
                        ' With no matching row, each SUM is null and so is the whole
                        ' concatenation. ISNULL then supplies '0;0;0', which GetBgtDT can still
                        ' split. The 0.0 columns that follow are placeholders removed later in
                        ' GetBgtDT.
                        strSqlHeader &= "),'0;0;0')" & vbCrLf
                    End If
                    If GroupOrder.IndexOf("流") < 0 Then
                        strSqlHeader &= " AS 預算金額,0.0 AS 預備金或追加減預算金額,0.0 AS 流入流出金額" & vbCrLf
                    Else
                        strSqlHeader &= " AS 原分配預算數,0.0 AS 流入金額,0.0 AS 流入百分比,0.0 AS 流出金額,0.0 AS 流出百分比,0.0 AS 流用後分配預算數 " & vbCrLf
                    End If
                End If
            End If
        Next

        ' The first line is a SQL comment ending at its vbCrLf, so columns resume on the next
        ' line. 項目名稱 reads '總計' for the grand total. Other lines get '(111年度)' when the outlay
        ' year precedes the year, then outlay code and name, else plan alias (or code) and name,
        ' else department code and name. 層級 is 0 for the total, else plan level + outlay level +
        ' 1.
        strSqlHeader &= " --, acmBgtUnitNo, Max(BD.dptName) As BgtDepName, acvOutlayYear, plnPlanCode, Max(plnPlanName) As plnPlanName , oulOutlayCode, Max(oulOutlayCode) As oulOutlayName " & vbCrLf & _
        ", (Case When Grouping(acmBgtUnitNo)=1 Then '總計' " & vbCrLf & _
        "        Else  " & vbCrLf & _
        "           (Case When acvOutlayYear < Max(acmYear) Then '('+ Convert(varChar, acvOutlayYear) +'年度)' Else '' End ) + " & vbCrLf & _
        "           (Case When IsNull(oulOutlayCode,'')='' Then  " & vbCrLf & _
        "                           (Case When IsNull(plnPlanCode,'')='' Then  " & vbCrLf & _
        "                                       acmBgtUnitNo + IsNull(Max(BD.dptName),'')  " & vbCrLf & _
        "                                  Else  " & vbCrLf & _
        "                                       IsNull(Max(plnAliasNo), plnPlanCode) +  IsNull(Max(plnPlanName),'') " & vbCrLf & _
        "                             End)  " & vbCrLf & _
        "                     Else oulOutlayCode +  IsNull(Max(oulOutlayName),'')   " & vbCrLf & _
        "                End)  " & vbCrLf & _
        "   End ) As 項目名稱  " & vbCrLf & _
        " , (Case When Grouping(acmBgtUnitNo)=1 Then 0   " & vbCrLf & _
        "           Else Max(Isnull(plnLevel,0)) + Max(IsNull(oulLevel,0))+1    " & vbCrLf & _
        "   End) As 層級  " & vbCrLf
        ' EV only decides which lines exist, since every amount is recomputed by the correlated
        ' subqueries. Repeated EV rows collapse in GROUP BY and do not multiply the sums.
        strSqlFooter = " From  ( " & vbCrLf
        ' 結果 levelx,acvOutlayYear,acvPlanCode,acmTeaCode,acmBgtUnitNo,profCode,origsalary,initsalary,acmWorkUnitNo
        strSqlFooter &= GetAllSubjectData(intDefYear, parBgtDepCode, parWorkDepCode,
                                      "1", parTeamCode, parBgtSourCode, parAccKind, parBizCode,
                                      parOulYear, parPlanCode, parOulCode, parPassFlag, parBgtKind, parBgtKindSet) & vbCrLf
        ' Each key expands into hierarchy lines. CP matches every plan code that prefixes the
        ' key's plan in the outlay year's version, plus the blank row; a key with plan "123" where
        ' "1", "12" and "123" exist yields lines '', '1', '12', '123'. CU attaches outlay prefixes
        ' only beneath the CP row equal to the full plan. A blank plan, or a department missing
        ' from codDepartName, gets no CP row.
        strSqlFooter &= "       ) EV  " & vbCrLf & _
     "       Left Join  codDepartName BD ON  BD.dptCode = EV.acmBgtUnitNo  " & vbCrLf & _
     "       Left Join ( " & vbCrLf & _
     "                Select codCodeVer, plnAliasNo, plnPlanCode, plnPlanName , plnLevel From codPlanCode  " & vbCrLf & _
     "                   Union  " & vbCrLf & _
     "                Select Null As codCodeVer, ''As plnAliasNo,  '' As plnPlanCode, '' As plnPlanName , 0 As plnLevel  " & vbCrLf & _
     "                 )  " & vbCrLf & _
     "                CP ON  NullIF(EV.acvPlanCode,'') Like CP.plnPlanCode+'%' AND IsNull(CP.codCodeVer, EV.acvOutlayYear  ) =EV.acvOutlayYear   And BD.dptCode = EV.acmBgtUnitNo  " & vbCrLf & _
     "       Left Join (  " & vbCrLf & _
     "                Select codCodeVer, oulOutlayCode,  oulOutlayName, oulLevel From codOutlayCode   " & vbCrLf & _
     "                   Union  " & vbCrLf & _
     "               Select  Null As codCodeVer, '' As oulOutlayCode, '' As oulOutlayName , 0 As oulLevel    " & vbCrLf & _
     "               ) CU  " & vbCrLf & _
     "               ON  NullIF(EV.acvOutlayCode,'') Like CU.oulOutlayCode+'%' AND IsNull(CU.codCodeVer,EV.acvOutlayYear) =EV.acvOutlayYear And CP.plnPlanCode =EV.acvPlanCode  " & vbCrLf

        ' ROLLUP adds subtotal rows, but HAVING keeps only rows whose outlay is not rolled up plus
        ' the grand total. The department, plan and outlay lines come from the join expansion
        ' instead. ORDER BY lists each department's lines in code order, with the grand total's
        ' null keys sorting first.
        Dim strSqlGroup As String = " Group By  acmBgtUnitNo, acvOutlayYear, plnPlanCode, oulOutlayCode " & vbCrLf & _
    " With Rollup  " & vbCrLf & _
    " Having(Grouping(oulOutlayCode) = 0 Or Grouping(acmBgtUnitNo) = 1)  " & vbCrLf & _
    " Order by  acmBgtUnitNo, acvOutlayYear, plnPlanCode, oulOutlayCode "

        ' The header, FROM and GROUP BY parts are joined as-is, so each must carry its own leading
        ' spaces or line breaks.
        Return strSqlHeader & strSqlFooter & strSqlGroup
    End Function

    '傳入第幾季、年月限制及其所有查詢條件，回傳查詢字串
    '用來獲取年資料：  
    Private Function GetBgtMonthSql(ByVal GroupOrder As String, ByVal parAcmYear As Integer _
                               , Optional ByVal parBDate As String = Nothing, Optional ByVal parEDate As String = Nothing _
                               , Optional ByVal parTeamCode As String = Nothing, Optional ByVal parBgtSourCode As String = Nothing _
                               , Optional ByVal parAccKind As String = Nothing, Optional ByVal parBgtDepCode As String = Nothing _
                               , Optional ByVal parWorkDepCode As String = Nothing, Optional ByVal parBizCode As String = Nothing _
                               , Optional ByVal parOulYear As Integer = Nothing, Optional ByVal parPlanCode As String = Nothing _
                               , Optional ByVal parOulCode As String = Nothing, Optional ByVal parPlanLevel As String = Nothing _
                               , Optional ByVal parOulLevel As String = Nothing, Optional ByVal parPassFlag As String = Nothing,
                               Optional ByVal parBgtKind As String = Nothing, Optional ByVal parBgtKindSet As String = Nothing,
                               Optional ByVal parHierarchyFlag As String = Nothing,
                               Optional ByVal parTmpBgtTableName As String = Nothing) As String
        ' Same shape as GetBgtMonthSqlV1: two passes, exact and prefix matching, hierarchy joins
        ' and ROLLUP. In the main WHERE, team, departments, business, plan, outlay and outlay year
        ' are compared with the line's EV, CP and CU columns instead of parameters. The parameter
        ' test only switches each clause on. Item names show the plan code rather than an alias.
        Dim strSqlHeader, strSqlFooter As String
        Dim blnHasIndepFlag As Boolean = False  '2016.07.12增加報表統計o獨立科目選項 blnHasIndepFlag=傳入欄位值(1與2是不統計,0與空白是要統計)
        '******************這是原本計算各科目的資料**********************
        Dim strSqlBGR As String = "預版計用"
        '******************************************************************
        strSqlHeader = "SELECT " & vbCrLf
        strSqlFooter = ""
        For JI As Integer = 0 To 1
            If parTmpBgtTableName <> "" Then
                If JI = 1 Then
                    If blnHasIndepFlag Then
                        Exit For
                    End If
                    If GroupOrder.IndexOf("流") < 0 Then
                        If parHierarchyFlag = 2 Then
                            strSqlHeader &= " CASE WHEN GROUPING(" & strSqlBGR.Substring(strSqlBGR.LastIndexOf(",") + 1) & ") = 0 WHEN " & vbCrLf
                            strSqlHeader &= "ISNULL((SELECT SUM(累計分配數) " & vbCrLf
                        Else
                            strSqlHeader &= ",ISNULL((SELECT SUM(累計分配數) " & vbCrLf
                        End If

                        strSqlHeader &= " FROM " & parTmpBgtTableName & " B" & vbCrLf
                    Else
                        strSqlHeader &= ",ISNULL((SELECT MAX(流入流出說明) "
                        strSqlHeader &= " FROM " & parTmpBgtTableName & " B " & vbCrLf
                    End If
                Else
                    If parHierarchyFlag = 2 Then
                        strSqlHeader &= " CASE WHEN GROUPING(" & strSqlBGR.Substring(strSqlBGR.LastIndexOf(",") + 1) & ") = 0 WHEN " & vbCrLf
                    End If
                    strSqlHeader &= "ISNULL((SELECT " & vbCrLf
                    If GroupOrder.IndexOf("流") < 0 Then
                        strSqlHeader &= "     CONVERT(VARCHAR(20),SUM(預算金額))"
                        strSqlHeader &= "+';'+CONVERT(VARCHAR(20),SUM(預備金或追加減預算金額))"
                        strSqlHeader &= "+';'+CONVERT(VARCHAR(20),SUM(流入流出金額))"
                        If blnHasIndepFlag Then
                            strSqlHeader &= "+';'+CONVERT(VARCHAR(20),SUM(累計分配數))"
                        End If
                    Else
                        strSqlHeader &= "     CONVERT(VARCHAR(20),SUM(預算金額))"
                        strSqlHeader &= "+';'+CONVERT(VARCHAR(20),SUM(流入金額))"
                        strSqlHeader &= "+';'+CONVERT(VARCHAR(20),SUM(流出金額))"
                        If blnHasIndepFlag Then
                            strSqlHeader &= "+';'+MAX(流入流出說明)"
                        End If
                    End If
                    strSqlHeader &= " FROM " & parTmpBgtTableName & " B" & vbCrLf
                End If
            Else
                If JI = 1 Then
                    If GroupOrder.IndexOf("流") < 0 Then
                        If parHierarchyFlag = 2 Then
                            strSqlHeader &= " CASE WHEN GROUPING(" & strSqlBGR.Substring(strSqlBGR.LastIndexOf(",") + 1) & ") = 0 WHEN " & vbCrLf
                            strSqlHeader &= "ISNULL((SELECT SUM(bgtmMoney) " & vbCrLf
                        Else
                            strSqlHeader &= ", " & _
                                            "ISNULL((SELECT Convert(varChar, IsNull(Sum((Case When bgtmMonth=1 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=2 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=3 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=4 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=5 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=6 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=7 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=8 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=9 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=10 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=11 Then bgtmMoney Else 0 End)),0)) +';'+ " & vbCrLf & _
                                                   "Convert(varChar, IsNull(Sum((Case When bgtmMonth=12 Then bgtmMoney Else 0 End)),0)) " & vbCrLf
                        End If
                        strSqlHeader &= " FROM   bgtBudget B LEFT OUTER JOIN bgtMonth BM ON B.bgtYear=BM.bgtYear AND B.bgtNo=BM.bgtNo " & vbCrLf
                        strSqlHeader &= " AND ISNULL(bgtKind,'0') NOT IN ('1','2')" & vbCrLf

                    Else
                        strSqlHeader &= ",ISNULL((SELECT MAX((CASE WHEN bgtKind='4' AND ISNULL(bgtBgtSourceCode,'0') IN ('0','3','4','7','10','80','90') THEN ISNULL(B.bgtMemo,BS.bgsMemo) END)) "
                        strSqlHeader &= " FROM   bgtBudget B LEFT OUTER JOIN bgtBudgetSet BS ON B.bgtYear=BS.bgsYear AND B.bgsNo=BS.bgsNo " & vbCrLf
                    End If
                Else
                    If parHierarchyFlag = 2 Then
                        strSqlHeader &= " CASE WHEN GROUPING(" & strSqlBGR.Substring(strSqlBGR.LastIndexOf(",") + 1) & ") = 0 WHEN " & vbCrLf
                    End If
                    strSqlHeader &= "ISNULL((SELECT " & vbCrLf
                    If GroupOrder.IndexOf("流") < 0 Then
                        strSqlHeader &= "     CONVERT(VARCHAR(20),SUM(CASE WHEN ISNULL(bgtBgtSourceCode,'0') " & _
                                 "    IN ('0','3','4','7','10','80','90') AND ISNULL(bgtKind,'0') NOT IN ('1','2','4') THEN bgtMoney ELSE 0 END))"
                        strSqlHeader &= "+';'+CONVERT(VARCHAR(20),SUM(CASE WHEN ISNULL(bgtBgtSourceCode,'0') " & _
                                 "NOT IN ('0','3','4','7','10','80','90') AND ISNULL(bgtKind,'0') NOT IN ('1','2','4') THEN bgtMoney ELSE 0 END))"
                        strSqlHeader &= "+';'+CONVERT(VARCHAR(20),SUM(CASE WHEN bgtKind='4' THEN bgtMoney ELSE 0 END))"
                    Else
                        strSqlHeader &= "     CONVERT(VARCHAR(20),SUM(CASE WHEN ISNULL(bgtBgtSourceCode,'0') " & _
                                 "IN ('0','3','4','7','10','80','90') AND ISNULL(bgtKind,'0') NOT IN ('1','2','4') THEN bgtMoney ELSE 0 END))"
                        strSqlHeader &= "+';'+CONVERT(VARCHAR(20),SUM(CASE WHEN bgtKind='4' AND bgtMoney>0 AND ISNULL(bgtBgtSourceCode,'0') " & _
                                 "IN ('0','3','4','7','10','80','90') THEN bgtMoney ELSE 0 END))"
                        strSqlHeader &= "+';'+CONVERT(VARCHAR(20),SUM(CASE WHEN bgtKind='4' AND bgtMoney<0 AND ISNULL(bgtBgtSourceCode,'0') " & _
                                 "IN ('0','3','4','7','10','80','90') THEN bgtMoney*-1 ELSE 0 END))"
                    End If
                    strSqlHeader &= " FROM   bgtBudget B" & vbCrLf
                End If
            End If

            strSqlHeader &= " WHERE" & vbCrLf

            If parBgtKind = "0" Then   '本年度
                strSqlHeader &= " B.bgtYear = B.bgtOutlayYear  And "
            ElseIf parBgtKind = "1" Then   '以前年度'
                strSqlHeader &= " B.bgtYear <> B.bgtOutlayYear  And "
            End If
            If parEDate <> Nothing Then strSqlHeader &= " B.bgtDate<=@parEdate AND " & vbCrLf
            If parAcmYear > 0 Then strSqlHeader &= " B.bgtYear=@parAcmYear AND " & vbCrLf
            ' The team must LIKE EV.acmTeaCode, a column of the outer line, so the row is matched
            ' to the line's team rather than to the form's choice.
            If parTeamCode <> Nothing Then strSqlHeader &= " ISNULL(B.bgtTeaCode,'') LIKE EV.acmTeaCode AND " & vbCrLf
            If parBgtSourCode <> Nothing Then strSqlHeader &= " ISNULL(B.bgtBgtSourceCode,'') IN (@parBgtSourCode) AND " & vbCrLf
            If parAccKind <> Nothing Then strSqlHeader &= " ISNULL(B.bgtAccKind,'') IN (@parAccKind) AND " & vbCrLf
            If parBgtDepCode <> Nothing Then strSqlHeader &= " ISNULL(ISNULL(B.bgtDepCode,B.bgtWorkUnitNo),'') LIKE EV.acmBgtUnitNo AND " & vbCrLf
            If parWorkDepCode <> Nothing Then strSqlHeader &= " ISNULL(ISNULL(B.bgtWorkUnitNo,B.bgtDepCode),'') LIKE EV.acmWorkUnitNo AND " & vbCrLf
            If parBizCode <> Nothing Then strSqlHeader &= " ISNULL(B.bgtBizCode,'') LIKE EV.acvBizCode And " & vbCrLf
            ' CP.plnPlanCode is the whole pattern with no '%' appended, so this clause passes only
            ' rows whose plan equals the line's plan.
            If parPlanCode <> Nothing Then strSqlHeader &= " ISNULL(B.bgtPlanCode,'') LIKE CP.plnPlanCode AND " & vbCrLf
            If parOulCode <> Nothing Then strSqlHeader &= " ISNULL(B.bgtOutlayCode,'') LIKE CU.oulOutlayCode  AND " & vbCrLf
            If parOulYear > 0 Then strSqlHeader &= " B.bgtOutlayYear=ISNULL(NULLIF(EV.acvOutlayYear,0),B.bgtOutlayYear) AND " & vbCrLf
            If parPassFlag <> Nothing Then strSqlHeader &= " IsNull(B.PassFlag ,'0') =@parPassFlag And "
            If parBgtKindSet <> Nothing Then strSqlHeader &= " IsNull(B.bgtKindSet ,'0') =@parBgtKindSet And "
            strSqlHeader &= " (((1=1 " & vbCrLf
            If GroupOrder.IndexOfAny("承計用工".ToCharArray) >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtOutlayYear, B.bgtYear) = ISNULL(NULLIF(acvOutlayYear,0),ISNULL(B.bgtOutlayYear, B.bgtYear))" & vbCrLf
            End If

            If GroupOrder.IndexOf("計") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtPlanCode, '')  = ISNULL(plnPlanCode,'')" & vbCrLf
            Else
                strSqlHeader &= "  AND ISNULL(B.bgtPlanCode, '')  = ''" & vbCrLf
            End If
            If GroupOrder.IndexOf("用") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtOutlayCode, '') = ISNULL(oulOutlayCode,'')" & vbCrLf
            Else
                strSqlHeader &= "  AND ISNULL(B.bgtOutlayCode, '') = ''" & vbCrLf
            End If
            If GroupOrder.IndexOf("預") >= 0 Then
                strSqlHeader &= "  AND ISNULL(ISNULL(B.bgtDepCode,B.bgtWorkUnitNo), '')  = ISNULL(acmBgtUnitNo,'')" & vbCrLf
            Else
                strSqlHeader &= "  AND ISNULL(ISNULL(B.bgtDepCode,B.bgtWorkUnitNo), '')  = ''" & vbCrLf
            End If
            If GroupOrder.IndexOf("申") >= 0 Then
                strSqlHeader &= "  AND ISNULL(ISNULL(B.bgtWorkUnitNo,B.bgtDepCode), '')  = ISNULL(acmWorkUnitNo,'')" & vbCrLf
            Else
                strSqlHeader &= "  AND ISNULL(ISNULL(B.bgtWorkUnitNo,B.bgtDepCode), '')  = ''" & vbCrLf
            End If
            If GroupOrder.IndexOf("帳") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtTeaCode, '')  = ISNULL(acmTeaCode,'')" & vbCrLf
            Else
                strSqlHeader &= "  AND ISNULL(B.bgtTeaCode, '')  = ''" & vbCrLf
            End If
            If GroupOrder.IndexOf("來") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtBgtSourceCode, '')  = ISNULL(acvBgtSourceCode,'')" & vbCrLf
            Else
                strSqlHeader &= "  AND ISNULL(B.bgtBgtSourceCode, '')  = ''" & vbCrLf
            End If
            If GroupOrder.IndexOf("門") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtAccKind, '')  = ISNULL(acvAccKind,'')" & vbCrLf
            Else
                strSqlHeader &= "  AND ISNULL(B.bgtAccKind, '')  = ''" & vbCrLf
            End If
            If GroupOrder.IndexOf("承") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtBizCode, '')  = ISNULL(acvBizCode,'')" & vbCrLf
            Else
                strSqlHeader &= "  AND ISNULL(B.bgtBizCode, '')  = ''" & vbCrLf
            End If
            strSqlHeader &= " )" & vbCrLf
            strSqlHeader &= " OR" & vbCrLf

            strSqlHeader &= " (1=1 " & vbCrLf
            If GroupOrder.IndexOfAny("承計用工".ToCharArray) >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtOutlayYear, B.bgtYear) = ISNULL(NULLIF(acvOutlayYear,0),ISNULL(B.bgtOutlayYear, B.bgtYear))" & vbCrLf
            End If
            If GroupOrder.IndexOf("計") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtPlanCode, '')  LIKE ISNULL(plnPlanCode,'')+'%'" & vbCrLf
            End If
            If GroupOrder.IndexOf("用") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtOutlayCode, '') LIKE ISNULL(oulOutlayCode,'')+'%'" & vbCrLf
            End If
            If GroupOrder.IndexOf("預") >= 0 Then
                strSqlHeader &= "  AND ISNULL(ISNULL(B.bgtDepCode,B.bgtWorkUnitNo), '')  LIKE ISNULL(acmBgtUnitNo,'')+'%'" & vbCrLf
            End If
            If GroupOrder.IndexOf("申") >= 0 Then
                strSqlHeader &= "  AND ISNULL(ISNULL(B.bgtWorkUnitNo,B.bgtDepCode), '')  LIKE ISNULL(acmWorkUnitNo,'')+'%'" & vbCrLf
            End If
            If GroupOrder.IndexOf("帳") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtTeaCode, '')  LIKE ISNULL(acmTeaCode,'')+'%'" & vbCrLf
            End If
            If GroupOrder.IndexOf("來") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtBgtSourceCode, '')  LIKE ISNULL(NULLIF(acvBgtSourceCode,''),'%')" & vbCrLf
            End If
            If GroupOrder.IndexOf("門") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtAccKind, '')  LIKE ISNULL(NULLIF(acvAccKind,''),'%')" & vbCrLf
            End If
            If GroupOrder.IndexOf("承") >= 0 Then
                strSqlHeader &= "  AND ISNULL(B.bgtBizCode, '')  LIKE ISNULL(acvBizCode,'')+'%'" & vbCrLf
            End If
            strSqlHeader &= "  AND (ISNULL(B.bgtIndepFlag,'0')='0'" & vbCrLf
            strSqlHeader &= "      OR (ISNULL(B.bgtIndepFlag,'0')='2' " & vbCrLf
            If parTmpBgtTableName <> "" Then
                strSqlHeader &= "          AND (上層=0" & vbCrLf
            Else
                strSqlHeader &= "          AND NOT EXISTS" & vbCrLf
                strSqlHeader &= "          (SELECT * FROM bgtBudget BZ" & vbCrLf
                strSqlHeader &= "           WHERE 1=1 " & vbCrLf
                If parEDate <> Nothing Then strSqlHeader &= "             AND BZ.bgtDate<=@parEdate " & vbCrLf
                If parAcmYear > 0 Then strSqlHeader &= "             AND BZ.bgtYear=@parAcmYear " & vbCrLf
                If parTeamCode <> Nothing Then strSqlHeader &= "             AND ISNULL(BZ.bgtTeaCode,'') LIKE @parTeamCode " & vbCrLf
                If parBgtSourCode <> Nothing Then strSqlHeader &= "             AND ISNULL(BZ.bgtBgtSourceCode,'') IN (@parBgtSourCode) " & vbCrLf
                If parAccKind <> Nothing Then strSqlHeader &= "             AND ISNULL(BZ.bgtAccKind,'') IN (@parAccKind) " & vbCrLf
                ' Inside NOT EXISTS the departments compare with EV columns, while team, business,
                ' plan and outlay still use the parameters.
                If parBgtDepCode <> Nothing Then strSqlHeader &= "             AND ISNULL(ISNULL(BZ.bgtDepCode,BZ.bgtWorkUnitNo),'') LIKE EV.acmBgtUnitNo " & vbCrLf
                If parWorkDepCode <> Nothing Then strSqlHeader &= "             AND ISNULL(ISNULL(BZ.bgtWorkUnitNo,BZ.bgtDepCode),'') LIKE EV.acmWorkUnitNo " & vbCrLf
                If parPassFlag <> Nothing Then strSqlHeader &= "  And IsNull(BZ.PassFlag ,'0') =@parPassFlag  "
                If parBgtKindSet <> Nothing Then strSqlHeader &= "  And  IsNull(BZ.bgtKindSet ,'0') =@parBgtKindSet"
                If parBizCode <> Nothing Then strSqlHeader &= "             AND ISNULL(BZ.bgtBizCode,'') LIKE @parBizCode " & vbCrLf
                If parPlanCode <> Nothing Then strSqlHeader &= "             AND ISNULL(BZ.bgtPlanCode,'') LIKE @parPlanCode " & vbCrLf
                If parOulCode <> Nothing Then strSqlHeader &= "             AND ISNULL(BZ.bgtOutlayCode,'') LIKE @parOulCode " & vbCrLf
                If parOulYear <> Nothing Then strSqlHeader &= "             AND BZ.bgtOutlayYear=ISNULL(NULLIF(@acvOutlayYear,0),BZ.bgtOutlayYear) " & vbCrLf

                If GroupOrder.IndexOfAny("承計用工".ToCharArray) >= 0 Then
                    strSqlHeader &= "             AND ISNULL(BZ.bgtOutlayYear, BZ.bgtYear) = ISNULL(NULLIF(acvOutlayYear,0),ISNULL(BZ.bgtOutlayYear, BZ.bgtYear))" & vbCrLf
                End If
                If GroupOrder.IndexOf("計") >= 0 Then
                    strSqlHeader &= "             AND ISNULL(BZ.bgtPlanCode, '')  LIKE ISNULL(plnPlanCode,'')+'%'" & vbCrLf
                End If
                If GroupOrder.IndexOf("用") >= 0 Then
                    strSqlHeader &= "             AND ISNULL(BZ.bgtOutlayCode, '') LIKE ISNULL(oulOutlayCode,'')+'%'" & vbCrLf
                End If
                If GroupOrder.IndexOf("預") >= 0 Then
                    strSqlHeader &= "             AND ISNULL(ISNULL(BZ.bgtDepCode,BZ.bgtWorkUnitNo), '')  LIKE ISNULL(acmBgtUnitNo,'')+'%'" & vbCrLf
                End If
                If GroupOrder.IndexOf("申") >= 0 Then
                    strSqlHeader &= "             AND ISNULL(ISNULL(BZ.bgtWorkUnitNo,BZ.bgtDepCode), '')  LIKE ISNULL(acmWorkUnitNo,'')+'%'" & vbCrLf
                End If
                If GroupOrder.IndexOf("帳") >= 0 Then
                    strSqlHeader &= "             AND ISNULL(BZ.bgtTeaCode, '')  LIKE ISNULL(acmTeaCode,'')+'%'" & vbCrLf
                End If
                If GroupOrder.IndexOf("來") >= 0 Then
                    strSqlHeader &= "             AND ISNULL(BZ.bgtBgtSourceCode, '')  LIKE ISNULL(NULLIF(acvBgtSourceCode,''),'%')" & vbCrLf
                End If
                If GroupOrder.IndexOf("門") >= 0 Then
                    strSqlHeader &= "             AND ISNULL(BZ.bgtAccKind, '')  LIKE ISNULL(NULLIF(acvAccKind,''),'%')" & vbCrLf
                End If
                If GroupOrder.IndexOf("承") >= 0 Then
                    strSqlHeader &= "             AND ISNULL(BZ.bgtBizCode, '')  LIKE ISNULL(acvBizCode,'')+'%'" & vbCrLf
                End If
                strSqlHeader &= "             AND NOT (ISNULL(B.bgtOutlayYear, B.bgtYear) = ISNULL(BZ.bgtOutlayYear, BZ.bgtYear)" & vbCrLf
                strSqlHeader &= "                      AND ISNULL(B.bgtPlanCode, '')  = ISNULL(BZ.bgtPlanCode,'')" & vbCrLf
                strSqlHeader &= "                      AND ISNULL(B.bgtOutlayCode, '') = ISNULL(BZ.bgtOutlayCode,'')" & vbCrLf
                strSqlHeader &= "                      AND ISNULL(ISNULL(B.bgtDepCode,B.bgtWorkUnitNo), '')  = ISNULL(ISNULL(BZ.bgtDepCode,BZ.bgtWorkUnitNo),'')" & vbCrLf
                strSqlHeader &= "                      AND ISNULL(ISNULL(B.bgtWorkUnitNo,B.bgtDepCode), '')  = ISNULL(ISNULL(BZ.bgtWorkUnitNo,BZ.bgtDepCode),'')" & vbCrLf
                strSqlHeader &= "                      AND ISNULL(B.bgtTeaCode, '')  = ISNULL(BZ.bgtTeaCode,'')" & vbCrLf
                strSqlHeader &= "                      AND ISNULL(B.bgtBgtSourceCode, '') = ISNULL(BZ.bgtBgtSourceCode,'')" & vbCrLf
                strSqlHeader &= "                      AND ISNULL(B.bgtAccKind, '')  = ISNULL(BZ.bgtAccKind,'')" & vbCrLf
                strSqlHeader &= "                      AND ISNULL(B.bgtBizCode, '')  = ISNULL(BZ.bgtBizCode,'')" & vbCrLf
                strSqlHeader &= "                      AND ISNULL(B.bgtKind, '')  = ISNULL(BZ.bgtKind,'')" & vbCrLf
                strSqlHeader &= "                     )" & vbCrLf
                strSqlHeader &= "             AND ISNULL(B.bgtKind, '')  LIKE ISNULL(NULLIF(BZ.bgtKind,''),'%')" & vbCrLf
                strSqlHeader &= "             AND ISNULL(B.bgtOutlayYear, B.bgtYear) = ISNULL(NULLIF(BZ.bgtOutlayYear,0),ISNULL(B.bgtOutlayYear, B.bgtYear))" & vbCrLf
                strSqlHeader &= "             AND ISNULL(B.bgtPlanCode, '')  LIKE ISNULL(BZ.bgtPlanCode,'')+'%'" & vbCrLf
                strSqlHeader &= "             AND ISNULL(B.bgtOutlayCode, '') LIKE ISNULL(BZ.bgtOutlayCode,'')+'%'" & vbCrLf
                strSqlHeader &= "             AND ISNULL(ISNULL(B.bgtDepCode,B.bgtWorkUnitNo), '')  LIKE ISNULL(ISNULL(BZ.bgtDepCode,BZ.bgtWorkUnitNo),'')+'%'" & vbCrLf
                strSqlHeader &= "             AND ISNULL(ISNULL(B.bgtWorkUnitNo,B.bgtDepCode), '')  LIKE ISNULL(ISNULL(BZ.bgtWorkUnitNo,BZ.bgtDepCode),'')+'%'" & vbCrLf
                strSqlHeader &= "             AND ISNULL(B.bgtTeaCode, '')  LIKE ISNULL(BZ.bgtTeaCode,'')+'%'" & vbCrLf
                strSqlHeader &= "             AND ISNULL(B.bgtBgtSourceCode,'') LIKE ISNULL(NULLIF(BZ.bgtBgtSourceCode,''),'%')" & vbCrLf
                strSqlHeader &= "             AND ISNULL(B.bgtAccKind, '')  LIKE ISNULL(NULLIF(BZ.bgtAccKind,''),'%')" & vbCrLf
                strSqlHeader &= "             AND ISNULL(B.bgtBizCode, '')  LIKE ISNULL(BZ.bgtBizCode,'')+'%'" & vbCrLf
            End If
            strSqlHeader &= "         ))" & vbCrLf
            strSqlHeader &= "     )" & vbCrLf

            strSqlHeader &= " )))" & vbCrLf
            If JI = 1 Then
                If GroupOrder.IndexOf("流") < 0 Then
                    If parHierarchyFlag = 2 Then
                        strSqlHeader &= " ELSE 0 END) AS 累計分配數" & vbCrLf
                    Else
                        strSqlHeader &= "),0) AS 累計分配數" & vbCrLf
                    End If
                Else
                    strSqlHeader &= "),'') AS 流入流出說明" & vbCrLf
                End If
            Else
                If blnHasIndepFlag Then
                    If parHierarchyFlag = 2 Then
                        strSqlHeader &= " ELSE 0 END) " & vbCrLf
                    Else
                        strSqlHeader &= "),'0;0;0;0')" & vbCrLf
                    End If
                    If GroupOrder.IndexOf("流") < 0 Then
                        strSqlHeader &= " AS 預算金額,0.0 AS 預備金或追加減預算金額,0.0 AS 流入流出金額" & vbCrLf
                        strSqlHeader &= ",0.0 AS 累計分配數" & vbCrLf
                    Else
                        strSqlHeader &= " AS 原分配預算數,0.0 AS 流入金額,0.0 AS 流入百分比,0.0 AS 流出金額,0.0 AS 流出百分比,0.0 AS 流用後分配預算數 " & vbCrLf
                        strSqlHeader &= ",'' AS 流入流出說明" & vbCrLf
                    End If
                Else
                    If parHierarchyFlag = 2 Then
                        strSqlHeader &= " ELSE 0 END) " & vbCrLf
                    Else
                        strSqlHeader &= "),'0;0;0')" & vbCrLf
                    End If
                    If GroupOrder.IndexOf("流") < 0 Then
                        strSqlHeader &= " AS 預算金額,0.0 AS 預備金或追加減預算金額,0.0 AS 流入流出金額" & vbCrLf
                    Else
                        strSqlHeader &= " AS 原分配預算數,0.0 AS 流入金額,0.0 AS 流入百分比,0.0 AS 流出金額,0.0 AS 流出百分比,0.0 AS 流用後分配預算數 " & vbCrLf
                    End If
                End If
            End If
        Next

        ' Plan lines here show plnPlanCode and name, since this query's CP source has no alias
        ' column.
        strSqlHeader &= " --, acmBgtUnitNo, Max(BD.dptName) As BgtDepName, acvOutlayYear, plnPlanCode, Max(plnPlanName) As plnPlanName , oulOutlayCode, Max(oulOutlayCode) As oulOutlayName " & vbCrLf & _
        ", (Case When Grouping(acmBgtUnitNo)=1 Then '總計' " & vbCrLf & _
        "        Else  " & vbCrLf & _
        "           (Case When acvOutlayYear < Max(acmYear) Then '('+ Convert(varChar, acvOutlayYear) +'年度)' Else '' End ) + " & vbCrLf & _
        "           (Case When IsNull(oulOutlayCode,'')='' Then  " & vbCrLf & _
        "                           (Case When IsNull(plnPlanCode,'')='' Then  " & vbCrLf & _
        "                                       acmBgtUnitNo + IsNull(Max(BD.dptName),'')  " & vbCrLf & _
        "                                  Else  " & vbCrLf & _
        "                                       plnPlanCode +  IsNull(Max(plnPlanName),'') " & vbCrLf & _
        "                             End)  " & vbCrLf & _
        "                     Else oulOutlayCode +  IsNull(Max(oulOutlayName),'')   " & vbCrLf & _
        "                End)  " & vbCrLf & _
        "   End ) As 項目名稱  " & vbCrLf & _
        " , (Case When Grouping(acmBgtUnitNo)=1 Then 0   " & vbCrLf & _
        "           Else Max(Isnull(plnLevel,0)) + Max(IsNull(oulLevel,0))+1    " & vbCrLf & _
        "   End) As 層級  " & vbCrLf
        strSqlFooter = " From  ( " & vbCrLf
        ' 結果 levelx,acvOutlayYear,acvPlanCode,acmTeaCode,acmBgtUnitNo,profCode,origsalary,initsalary,acmWorkUnitNo
        strSqlFooter &= GetAllSubjectData(intDefYear, parBgtDepCode, parWorkDepCode,
                                      "1", parTeamCode, parBgtSourCode, parAccKind, parBizCode,
                                      parOulYear, parPlanCode, parOulCode, parPassFlag, parBgtKind, parBgtKindSet) & vbCrLf
        ' This CP source selects no plnAliasNo column, matching the 項目名稱 expression above.
        strSqlFooter &= "       ) EV  " & vbCrLf & _
     "       Left Join  codDepartName BD ON  BD.dptCode = EV.acmBgtUnitNo  " & vbCrLf & _
     "       Left Join ( " & vbCrLf & _
     "                Select codCodeVer, plnPlanCode, plnPlanName , plnLevel From codPlanCode  " & vbCrLf & _
     "                   Union  " & vbCrLf & _
     "                Select Null As codCodeVer, '' As plnPlanCode, '' As plnPlanName , 0 As plnLevel  " & vbCrLf & _
     "                 )  " & vbCrLf & _
     "                CP ON  NullIF(EV.acvPlanCode,'') Like CP.plnPlanCode+'%' AND IsNull(CP.codCodeVer, EV.acvOutlayYear  ) =EV.acvOutlayYear   And BD.dptCode = EV.acmBgtUnitNo  " & vbCrLf & _
     "       Left Join (  " & vbCrLf & _
     "                Select codCodeVer, oulOutlayCode,  oulOutlayName, oulLevel From codOutlayCode   " & vbCrLf & _
     "                   Union  " & vbCrLf & _
     "               Select  Null As codCodeVer, '' As oulOutlayCode, '' As oulOutlayName , 0 As oulLevel    " & vbCrLf & _
     "               ) CU  " & vbCrLf & _
     "               ON  NullIF(EV.acvOutlayCode,'') Like CU.oulOutlayCode+'%' AND IsNull(CU.codCodeVer,EV.acvOutlayYear) =EV.acvOutlayYear And CP.plnPlanCode =EV.acvPlanCode  " & vbCrLf

        Dim strSqlGroup As String = " Group By  acmBgtUnitNo, acvOutlayYear, plnPlanCode, oulOutlayCode " & vbCrLf & _
    " With Rollup  " & vbCrLf & _
    " Having(Grouping(oulOutlayCode) = 0 Or Grouping(acmBgtUnitNo) = 1)  " & vbCrLf & _
    " Order by  acmBgtUnitNo, acvOutlayYear, plnPlanCode, oulOutlayCode "

        Return strSqlHeader & strSqlFooter & strSqlGroup
    End Function

    ''' <summary>
    ''' The on-screen list always uses the twelve-month layout (GetBgtDT default "1"), whatever
    ''' RptStyle says.
    ''' </summary>
    Protected Sub BtnList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnList.Click
        DataGrid1.DataSource = GetBgtDT()
        DataGrid1.DataBind()
    End Sub
    ''' <summary>
    ''' Turns the form's choices into a parameterised command, runs the query from GetBgtMonthSqlV1,
    ''' then splits its ';'-joined strings into formatted columns. parDataType "1" gives twelve
    ''' month columns with four three-month subtotals. Any other value gives six month columns in
    ''' which each cell holds two lines: months 1–6 above months 7–12.
    ''' </summary>
    Private Function GetBgtDT(Optional ByVal parDataType As String = "1") As DataTable
        Dim sqlCmd As New SqlCommand
        Dim LastOulYear As String
        Dim PlanCode, OulCode As String
        Dim BgtKind As String = ""
        ' "A" limits to same-year rows (BgtKind "0"), "B" to previous-year rows ("1"), and a blank
        ' choice sets no kind. Any other value is a plan. "version:plan" such as "111:AB" gives
        ' LastOulYear "111" and PlanCode "AB". A value without a colon after its first character
        ' is taken whole as the plan code.
        If DDLPlan.SelectedValue <> "" Then
            If DDLPlan.SelectedValue = "A" Then
                BgtKind = "0"   '本年度
            ElseIf DDLPlan.SelectedValue = "B" Then
                BgtKind = "1"   '以前年度
            Else
                ' An empty BgtKind compares equal to Nothing in VB, so neither query builder adds
                ' a kind condition for a specific plan.
                BgtKind = ""
                If DDLPlan.SelectedValue.IndexOf(":") > 0 Then
                    LastOulYear = DDLPlan.SelectedValue.Split(":")(0)     '科目計畫的最後一個用途代碼 可以依此設定的用途代碼 查出在哪一會計科目
                    PlanCode = DDLPlan.SelectedValue.Split(":")(1)
                Else
                    PlanCode = DDLPlan.SelectedValue
                End If
            End If
        End If
        ' The outlay choice is parsed the same way, and a version prefix overrides LastOulYear:
        ' plan "111:AB" with outlay "112:C" filters on outlay year 112. Previous-year outlays from
        ' GetPreviousOul carry no prefix and keep the plan's year.
        If DDLOul.SelectedValue <> "" Then
            If DDLOul.SelectedValue.IndexOf(":") > 0 Then
                LastOulYear = DDLOul.SelectedValue.Split(":")(0)     '科目計畫的最後一個用途代碼 可以依此設定的用途代碼 查出在哪一會計科目
                OulCode = DDLOul.SelectedValue.Split(":")(1)
            Else
                OulCode = DDLOul.SelectedValue
            End If
        End If
        ' If(x, "") replaces a Nothing result from StrToDate with "", which VB compares equal to
        ' Nothing, so an unreadable date adds neither parameter nor clause. Only EndDate becomes a
        ' query parameter, bounding bgtDate from above.
        Dim BeginDate As String
        If TBBDate.Text <> "" Then
            BeginDate = If(WebDateFun.StrToDate(TBBDate.Text, 0), "")
        End If
        Dim EndDate As String
        If TBEDate.Text <> "" Then
            EndDate = If(WebDateFun.StrToDate(TBEDate.Text, 0), "")
        End If

        With sqlCmd
            ' Each parameter is added only when its value is non-empty, under the same tests
            ' GetBgtMonthSqlV1 and GetAllSubjectData use to emit the clauses that name it.
            ' @parAcmYear is always added because intDefYear is always passed.
            With .Parameters
                '獲取年資料
                .Add(New SqlParameter("@parAcmYear", intDefYear))
                If EndDate <> "" Then .Add(New SqlParameter("@parEDate", EndDate))
                If DDLBgtSource.SelectedValue <> Nothing Then .Add(New SqlParameter("@parBgtSourCode", DDLBgtSource.SelectedValue))
                If DDLAccKind.SelectedValue <> Nothing Then .Add(New SqlParameter("@parAccKind", DDLAccKind.SelectedValue))
                If DDLBgtDep.SelectedValue <> Nothing Then .Add(New SqlParameter("@parBgtDepCode", DDLBgtDep.SelectedValue))
                If DDLWorkDep.SelectedValue <> Nothing Then .Add(New SqlParameter("@parWorkDepCode", DDLWorkDep.SelectedValue))

                If DDLPassFlag.SelectedValue <> Nothing Then .Add(New SqlParameter("@parPassFlag", DDLPassFlag.SelectedValue))
                ' '%' turns plan and outlay into prefix filters for the LIKE clauses, so "AB"
                ' matches "AB", "AB1" and "AB12".
                If PlanCode <> Nothing Then .Add(New SqlParameter("@parPlanCode", PlanCode & "%"))
                If OulCode <> Nothing Then .Add(New SqlParameter("@parOulCode", OulCode & "%"))
                If DDLBgtKindSet.SelectedValue <> Nothing Then .Add(New SqlParameter("@parBgtKindSet", DDLBgtKindSet.SelectedValue))

                ' Val reads Nothing & "" as 0, so no outlay-year parameter is added when neither
                ' list supplied a version.
                If Val(LastOulYear & "") > 0 Then .Add(New SqlParameter("@acvOutlayYear", LastOulYear))
                If DDLTeamName.SelectedValue <> Nothing Then .Add(New SqlParameter("@parTeamCode", DDLTeamName.SelectedValue))
                If DDLBizName.SelectedValue <> Nothing Then .Add(New SqlParameter("@parBizCode", DDLBizName.SelectedValue))
            End With
            ' GroupOrder "預版計用" groups by budget department, plan and outlay, with outlay years
            ' compared. Level choices, hierarchy flag and temp-table name go in as Nothing.
            ' LastOulYear is converted to the Integer parOulYear, and Nothing becomes 0, which the
            ' builder treats as no outlay-year filter.
            sqlCmd.CommandText = GetBgtMonthSqlV1("預版計用", intDefYear, BeginDate, EndDate, DDLTeamName.SelectedValue, DDLBgtSource.SelectedValue, DDLAccKind.SelectedValue,
                                                DDLBgtDep.SelectedValue, DDLWorkDep.SelectedValue, DDLBizName.SelectedValue, LastOulYear, PlanCode, OulCode, Nothing, Nothing, DDLPassFlag.SelectedValue,
                                                BgtKind, DDLBgtKindSet.SelectedValue, Nothing, Nothing)
            sqlCmd.CommandType = CommandType.Text
        End With
        ' The result holds 項目名稱, 層級, the three-part 預算金額 string, the twelve-part 累計分配數 string and
        ' two 0.0 placeholder columns.
        Dim dt As DataTable = MsDbFun.GetDbTable(sqlCmd, Nothing, Nothing, -1)
        ' Display columns are appended after the query columns and in this order, which fixes the
        ' grid and spreadsheet column order. Each period subtotal sits before its months.
        dt.Columns.Add("預算數")
        dt.Columns.Add("第一期小計")
        dt.Columns.Add("一月")
        dt.Columns.Add("二月")
        dt.Columns.Add("三月")
        dt.Columns.Add("第二期小計")
        dt.Columns.Add("四月")
        dt.Columns.Add("五月")
        dt.Columns.Add("六月")
        ' The third and fourth periods get columns only in layout 1. Layout 2 puts months 7–12
        ' into the first six month columns as a second line.
        If parDataType = "1" Then
            dt.Columns.Add("第三期小計")
            dt.Columns.Add("七月")
            dt.Columns.Add("八月")
            dt.Columns.Add("九月")
            dt.Columns.Add("第四期小計")
            dt.Columns.Add("十月")
            dt.Columns.Add("十一月")
            dt.Columns.Add("十二月")
        End If
        For I As Integer = 0 To dt.Rows.Count - 1
            ' Only the first ';' part of 預算金額 is shown. Format "#,0" adds thousands separators and
            ' rounds to whole units, so 1234567.4 becomes "1,234,567".
            dt.Rows(I).Item("預算數") = Format(Val(dt.Rows(I).Item("預算金額").ToString.Split(";")(0)), "#,0")
            ' Months are read by position from 累計分配數: part 0 is January through part 11 December.
            dt.Rows(I).Item("一月") = Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(0)), "#,0")
            dt.Rows(I).Item("二月") = Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(1)), "#,0")
            dt.Rows(I).Item("三月") = Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(2)), "#,0")
            ' Subtotals re-read the formatted month cells, so commas are stripped first; Val stops
            ' at a comma and would read "1,000" as 1. Months "1,000", "2,500" and "0" give 第一期小計
            ' "3,500".
            dt.Rows(I).Item("第一期小計") = Format(Val(Replace(dt.Rows(I).Item("一月"), ",", "")) + Val(Replace(dt.Rows(I).Item("二月"), ",", "")) + Val(Replace(dt.Rows(I).Item("三月"), ",", "")), "#,0")
            dt.Rows(I).Item("四月") = Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(3)), "#,0")
            dt.Rows(I).Item("五月") = Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(4)), "#,0")
            dt.Rows(I).Item("六月") = Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(5)), "#,0")
            dt.Rows(I).Item("第二期小計") = Format(Val(Replace(dt.Rows(I).Item("四月"), ",", "")) + Val(Replace(dt.Rows(I).Item("五月"), ",", "")) + Val(Replace(dt.Rows(I).Item("六月"), ",", "")), "#,0")
            ' Layout 1 fills months 7–12 and the third and fourth subtotals the same way as the
            ' first half year.
            If parDataType = "1" Then
                dt.Rows(I).Item("七月") = Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(6)), "#,0")
                dt.Rows(I).Item("八月") = Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(7)), "#,0")
                dt.Rows(I).Item("九月") = Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(8)), "#,0")
                dt.Rows(I).Item("第三期小計") = Format(Val(Replace(dt.Rows(I).Item("七月"), ",", "")) + Val(Replace(dt.Rows(I).Item("八月"), ",", "")) + Val(Replace(dt.Rows(I).Item("九月"), ",", "")), "#,0")
                dt.Rows(I).Item("十月") = Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(9)), "#,0")
                dt.Rows(I).Item("十一月") = Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(10)), "#,0")
                dt.Rows(I).Item("十二月") = Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(11)), "#,0")
                dt.Rows(I).Item("第四期小計") = Format(Val(Replace(dt.Rows(I).Item("十月"), ",", "")) + Val(Replace(dt.Rows(I).Item("十一月"), ",", "")) + Val(Replace(dt.Rows(I).Item("十二月"), ",", "")), "#,0")
            Else
                ' Layout 2 appends months 7–12 beneath months 1–6 after a line feed: 一月 "1,000"
                ' plus a July value of 300 becomes "1,000", a line feed, then "300".
                dt.Rows(I).Item("一月") &= vbLf & Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(6)), "#,0")
                dt.Rows(I).Item("二月") &= vbLf & Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(7)), "#,0")
                dt.Rows(I).Item("三月") &= vbLf & Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(8)), "#,0")
                ' The second-line subtotal is summed from the raw parts, not from the cells. The
                ' first-line subtotals were taken before any cell got a second line. Val skips
                ' line feeds, so a two-line cell holding 1000 and 300 would read as 1000300.
                dt.Rows(I).Item("第一期小計") &= vbLf & Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(6)) + Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(7)) + Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(8)), "#,0")
                dt.Rows(I).Item("四月") &= vbLf & Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(9)), "#,0")
                dt.Rows(I).Item("五月") &= vbLf & Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(10)), "#,0")
                dt.Rows(I).Item("六月") &= vbLf & Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(11)), "#,0")
                dt.Rows(I).Item("第二期小計") &= vbLf & Format(Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(9)) + Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(10)) + Val(dt.Rows(I).Item("累計分配數").ToString.Split(";")(11)), "#,0")
            End If
        Next

        ' The raw strings and placeholder columns are dropped, so only 項目名稱, 層級 and the formatted
        ' columns reach the grid or the export.
        dt.Columns.Remove("預算金額")
        dt.Columns.Remove("累計分配數")
        dt.Columns.Remove("預備金或追加減預算金額")
        dt.Columns.Remove("流入流出金額")
        Return dt
    End Function

    ''' <summary>
    ''' Exports using RptStyle: 2 builds the two-line, six-column table, and any other value,
    ''' including the default "1", builds the twelve-month table. The Integer argument becomes the
    ''' String parDataType "1" or "2".
    ''' </summary>
    Protected Sub BtnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnPrint.Click
        Dim RptDataT As DataTable
        Select Case Val(strRptStyle)
            Case 2
                RptDataT = GetBgtDT(2)
            Case Else
                RptDataT = GetBgtDT(1)
        End Select

        ' Sends the prepared table to ShowExcel under the file name Bgt01.xls, passing
        ' CBExcel.Checked through with the other fixed arguments.
        ExcelHelper.ShowExcelObj.ShowExcel(RptDataT, "Bgt01.xls", Nothing, CBExcel.Checked, Nothing, True, Nothing, 1, 0, "1", Nothing, Nothing)

    End Sub


End Class
