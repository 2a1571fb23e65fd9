Imports Xunit

''' <summary>FrmRptBgtMonth: the monthly budget allocation report (Bgt01) from its own SQL.</summary>
Public Class BgtMonthTests
    ''' <summary>
    ''' The budget dates use 2018, which is 107 + 1911, so they fall in ROC year Y.
    ''' </summary>
    Private Const Y As Integer = 107

    ''' <summary>Menu rows; budget sources, plan P01/outlay O1 of this year; a budget of 1,200 for unit B01 (passed, 100 a month) and one of 600
    ''' for unit C01 (dated June, 100 a month to June); a voucher of this year on last year's plan P02/outlay O2.</summary>
    Public Sub New()
        Clear(Y)
        Menu("T01A", "mod=2&RptStyle=1")
        Menu("T01B", "mod=2&RptStyle=2")
        Menu("T01C", "mod=1")
        PlanCodes(Y)
        ' Source codes for year Y are reset to "10" and "30"; every budget uses "10", so filtering
        ' on "30" totals 0.
        Exec("Delete From codBgtSource Where codCodeVer=@p0", Y)
        Insert("codBgtSource", "codCodeVer, bsoCode, bsoName", Y, "10", "公務預算")
        Insert("codBgtSource", "codCodeVer, bsoCode, bsoName", Y, "30", "資訊預算")
        Dim cols As String = "bgtYear, bgtNo, bgtDate, bgtOutlayYear, bgtPlanCode, bgtOutlayCode, bgtDepCode, bgtWorkUnitNo, bgtTeaCode, bgtBgtSourceCode, bgtAccKind, bgtKind, bgtMoney, bgtIndepFlag, PassFlag"
        ' B01's budget is passed (PassFlag "1"), dated in January, at 1,200.
        Insert("bgtBudget", cols, Y, 1, New Date(2018, 1, 5), Y, "P01", "O1", "B01", "B01", "1", "10", "1", "0", 1200, "0", "1")
        ' C01's budget is not passed and is dated 2018-06-01, which is ROC 107/06/01.
        Insert("bgtBudget", cols, Y, 2, New Date(2018, 6, 1), Y, "P01", "O1", "C01", "C01", "1", "10", "1", "0", 600, "0", "0")
        ' B01 gets 100 in each of the 12 months, and C01 100 in months 1 to 6 only, which is its
        ' 600.
        For m As Integer = 1 To 12
            Insert("bgtMonth", "bgtYear, bgtNo, bgtmMonth, bgtmMoney", Y, 1, m, 100)
            If m <= 6 Then Insert("bgtMonth", "bgtYear, bgtNo, bgtmMonth, bgtmMoney", Y, 2, m, 100)
        Next
        Insert("actMain", "acmYear, acmNo, acmWordNum, acmBgtUnitNo, acmWorkUnitNo", Y, 1, "W107-1", "B01", "B01")
        ' This voucher's 50 appears in none of the expected totals, which come from the budgets
        ' alone.
        Insert("actVisa", "acmYear, acmNo, acvSerNo, acvOutlayYear, acvPlanCode, acvOutlayCode, acvMoney", Y, 1, 1, Y - 1, "P02", "O2", 50)
    End Sub

    Private Shared Function Page(Optional menuId As String = "T01A") As Site
        Return New Site("B01", Y).Open("FrmRptBgtMonth.aspx" & If(menuId Is Nothing, "", "?MenuID=" & menuId))
    End Function

    ''' <summary>
    ''' Finds the single row whose first cell is name and joins its cells from the third on; Single
    ''' throws unless exactly one row matches.
    ''' </summary>
    Private Shared Function Row(rows As List(Of String()), name As String) As String
        Return String.Join(" ", rows.Single(Function(r) r(0) = name).Skip(2))
    End Function

    <Fact>
    Public Sub ListsEachUnitPlanAndOutlayWithItsMonthsAndTheTotal()
        Dim s As Site = Page().Post("BtnList")
        Dim rows = s.Table("DataGrid1")
        ' The budget is followed by four quarter groups, each a subtotal then three months: B01's
        ' 300 = 3 × 100 in each quarter.
        Assert.Equal("1,200 300 100 100 100 300 100 100 100 300 100 100 100 300 100 100 100", Row(rows, "B01總務處"))
        ' C01 has months only up to June, so its last two quarters are 0.
        Assert.Equal("600 300 100 100 100 300 100 100 100 0 0 0 0 0 0 0 0", Row(rows, "C01資訊中心"))
        ' The total row adds the two units column by column: 1,200 + 600 = 1,800 and 300 + 300 =
        ' 600.
        Assert.Equal("1,800 600 200 200 200 600 200 200 200 300 100 100 100 300 100 100 100", Row(rows, "總計"))
        ' Each unit is followed by its plan and outlay rows, and the total comes last.
        Assert.Equal({"B01總務處", "P01本年計畫", "O1本年用途", "C01資訊中心", "P01本年計畫", "O1本年用途", "總計"}, rows.Skip(1).Select(Function(r) r(0)))

        s.Post("BtnPrint", New Dictionary(Of String, String) From {{"CBExcel", "on"}})
        Assert.Equal("Bgt01.xls", s.FileName)
        ' The third cell of the last sheet row holds the overall budget.
        Assert.Equal("1,800", s.Sheet().Last()(2))
    End Sub

    <Theory>
    <InlineData("DDLBgtDep", "C01", "600")>
    <InlineData("DDLPassFlag", "1", "1,200")>
    <InlineData("TBEDate", "107/05/31", "1,200")>
    <InlineData("DDLPlan", "A", "1,800")>
    <InlineData("DDLBgtSource", "30", "0")>
    Public Sub FiltersNarrowTheList(field As String, value As String, total As String)
        Dim rows = Page().Post("BtnList", New Dictionary(Of String, String) From {{field, value}}).Table("DataGrid1")
        Assert.Equal(total, rows.Last()(2))
    End Sub

    <Fact>
    Public Sub MenuRowDecidesAccessAndUnits()
        Assert.Contains("您沒有權限進入此單元。", Page(Nothing).Html)
        ' An unknown menu row shows no grid at all.
        Assert.False(Page("NONE").Shows("DataGrid1"))
        Assert.Equal({"", "A01", "B01", "C01"}, Page().Options("DDLBgtDep").Select(Function(o) o.Value))
        Assert.Equal({"B01"}, Page("T01C").Options("DDLBgtDep").Select(Function(o) o.Value))
        ' The plan-level choices are 1 and 2.
        Assert.Equal({"1", "2"}, Page().Options("CBLPlanLevel").Select(Function(o) o.Value))
    End Sub

    <Fact>
    Public Sub WorkUnitFilterReadsTheWorkUnitAndOwnUnitModeStartsWithAllTeams()
        Exec("Delete From codTeam Where teaCode='2'")
        ' Team "2" is reset here so the added budgets can carry it.
        Insert("codTeam", "teaCode, teaName", "2", "特別公務")
        Dim cols As String = "bgtYear, bgtNo, bgtDate, bgtOutlayYear, bgtPlanCode, bgtOutlayCode, bgtDepCode, bgtWorkUnitNo, bgtTeaCode, bgtMoney"
        ' This budget's budget unit is A01 but its work unit is C01.
        Insert("bgtBudget", cols, Y, 3, New Date(2018, 1, 5), Y, "P01", "O1", "A01", "C01", "2", 300)
        Insert("bgtBudget", cols, Y, 4, New Date(2018, 1, 5), Y, "P01", "O1", "B01", "B01", "2", 100)
        Dim rows = Page().Post("BtnList", New Dictionary(Of String, String) From {{"DDLWorkDep", "C01"}}).Table("DataGrid1")
        ' Filtering on work unit C01 keeps budget 2 (600) and budget 3 (300); rows still group by
        ' budget unit, so A01 is listed and the total is 900.
        Assert.Equal({"A01會計室 300", "P01本年計畫 300", "O1本年用途 300", "C01資訊中心 600", "P01本年計畫 600", "O1本年用途 600", "總計 900"}, rows.Skip(1).Select(Function(r) r(0) & " " & r(2)))

        Dim s As Site = Page("T01C")
        ' Under mod=1 the team list starts blank with every team selectable, so B01's 1,200 plus
        ' the 100 of team "2" gives 1,300.
        Assert.Equal({"", "1", "2"}, s.Options("DDLTeamName").Select(Function(o) o.Value))
        Assert.Equal("1,300", s.Post("BtnList").Table("DataGrid1").Last()(2))
    End Sub

    <Fact>
    Public Sub PlanChoiceRefillsTheOutlays()
        ' A budget row with no money, on last year's P02/O2, is enough to put "Y-1:P02" into the
        ' plan list.
        Insert("bgtBudget", "bgtYear, bgtNo, bgtOutlayYear, bgtPlanCode, bgtOutlayCode, bgtDepCode", Y, 3, Y - 1, "P02", "O2", "B01")
        Dim s As Site = Page()
        Assert.Equal({"", "A", "B", $"{Y}:P01", $"{Y - 1}:P02"}, s.Options("DDLPlan").Select(Function(o) o.Value))
        Assert.Equal($"|{Y}:O1|O2", String.Join("|", s.Options("DDLOul").Select(Function(o) o.Value)))
        ' Each plan choice narrows the outlays: P01 leaves O1, while "B" and last year's P02 leave
        ' the unprefixed O2.
        For Each c In {($"{Y}:P01", $"|{Y}:O1"), ("B", "|O2"), ($"{Y - 1}:P02", "|O2")}
            s.Post(target:="DDLPlan", fields:=New Dictionary(Of String, String) From {{"DDLPlan", c.Item1}})
            Assert.Equal(c.Item2, String.Join("|", s.Options("DDLOul").Select(Function(o) o.Value)))
        Next
        ' "A" returns to this year's outlay O1 only.
        s.Post(target:="DDLPlan", fields:=New Dictionary(Of String, String) From {{"DDLPlan", "A"}})
        Assert.Equal($"|{Y}:O1", String.Join("|", s.Options("DDLOul").Select(Function(o) o.Value)))
    End Sub

    <Fact>
    Public Sub RptStyleTwoPrintsSixMonthColumnsWithTwoLinesACell()
        Dim s As Site = Page("T01B").Post("BtnPrint", New Dictionary(Of String, String) From {{"CBExcel", "on"}})
        Dim rows = s.Sheet()
        Assert.Equal({"項目名稱", "層級", "預算數", "第一期小計", "一月", "二月", "三月", "第二期小計", "四月", "五月", "六月"}, rows(1))
        ' Each cell stacks a month over the month six later: the first-period 600 is January to
        ' March for both units, and under it 300 is July to September for B01 alone; January's 200
        ' sits over July's 100.
        Assert.Equal({"總計", "0", "1,800", "600" & vbLf & "300", "200" & vbLf & "100"}, rows.Last().Take(5))
    End Sub
End Class
