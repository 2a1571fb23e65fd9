Imports Xunit

''' <summary>FrmRptAdm01: the case status report (Report30) behind its menu row.</summary>
Public Class Adm01Tests
    ''' <summary>
    ''' Y is the ROC working year; Y - 1 marks last year's plan rows, and the expected texts are
    ''' built from it.
    ''' </summary>
    Private Const Y As Integer = 105

    ''' <summary>Menu rows T30A (mod=2) and T30B (mod=1); plan P01/outlay O1, plan P03/outlay O3 and last year's P02/O2 budgeted
    ''' for unit B01; voucher W105-1 of B01 on this year's P01, and W105-2 of budget unit C01 on last year's P02/O2.</summary>
    Public Sub New()
        ' xUnit makes a new instance for each test, so this data is set up again before every
        ' test.
        Clear(Y)
        Menu("T30A", "mod=2")
        Menu("T30B", "mod=1")
        PlanCodes(Y)
        ' O3 exists for year Y only, so it shows in DDLOul only while no plan narrows the list.
        Insert("codOutlayCode", "codCodeVer, oulOutlayCode, oulOutlayName, oulLevel", Y, "O3", "他用途", 1)
        Insert("bgtBudget", "bgtYear, bgtNo, bgtOutlayYear, bgtPlanCode, bgtOutlayCode, bgtDepCode, bgtMoney", Y, 1, Y, "P01", "O1", "B01", 1000)
        Insert("bgtBudget", "bgtYear, bgtNo, bgtOutlayYear, bgtPlanCode, bgtOutlayCode, bgtDepCode, bgtMoney", Y, 2, Y, "P03", "O3", "B01", 300)
        ' This budget's outlay year is Y - 1, which is why DDLPlan offers last year's P02 under
        ' the "104:" prefix.
        Insert("bgtBudget", "bgtYear, bgtNo, bgtOutlayYear, bgtPlanCode, bgtOutlayCode, bgtDepCode, bgtMoney", Y, 3, Y - 1, "P02", "O2", "B01", 500)
        Dim cols As String = "acmYear, acmNo, acmWordNum, acmBgtUnitNo, acmWorkUnitNo, acmBgtKind, acmUserNo, acmFinalStatus"
        Insert("actMain", cols, Y, 1, "W105-1", "B01", "B01", "0", "U1", "0")
        ' W105-2's budget unit is C01, so it is listed only after the unit filter is cleared.
        Insert("actMain", cols, Y, 2, "W105-2", "C01", "B01", "1", "U2", "1")
        cols = "acmYear, acmNo, acvSerNo, acvOutlayYear, acvPlanCode, acvOutlayCode, acvAccKind, acvBgtSourceCode, acvMoney"
        Insert("actVisa", cols, Y, 1, 1, Y, "P01", "O1", "1", "10", 100)
        ' The second voucher line points at last year's P02/O2, which ties W105-2 to plan choices
        ' "B" and "104:P02".
        Insert("actVisa", cols, Y, 2, 1, Y - 1, "P02", "O2", "1", "10", 200)
    End Sub

    ''' <summary>
    ''' With Nothing the query string is left out entirely; the month 3 passed to Site matches the
    ''' default dates asserted below.
    ''' </summary>
    Private Shared Function Page(Optional menuId As String = "T30A") As Site
        Return New Site("B01", Y, 3).Open("FrmRptAdm01.aspx" & If(menuId Is Nothing, "", "?MenuID=" & menuId))
    End Function

    <Fact>
    Public Sub FillsItsFiltersListsAndPrintsTheUnitsCases()
        Dim s As Site = Page()
        Assert.Equal($"{Y}/03/01", s.FormFields()("TBBDate"))
        Assert.Equal($"{Y}/03/31", s.FormFields()("TBEDate"))
        ' This year's plan keeps the "Y:" prefix and last year's has "Y-1:", each after the blank
        ' item and the "A" and "B" choices.
        Assert.Equal({"", "A", "B", $"{Y}:P01", $"{Y - 1}:P02"}, s.Options("DDLPlan").Select(Function(o) o.Value))
        Assert.Equal("P02 (104年度)舊計畫", s.Options("DDLPlan")(4).Text)
        ' O2 has no year prefix, unlike the outlays of year Y.
        Assert.Equal({"", $"{Y}:O1", $"{Y}:O3", "O2"}, s.Options("DDLOul").Select(Function(o) o.Value))

        s.Post("BtnList")
        ' The first row of the table is the heading; a count of 2 means only B01's case, W105-1,
        ' is listed under the preselected unit.
        Assert.Equal({"W105-1", "總務處", "總務處", "", $"{Y}", "P01", "O1", "100", "U1", "未結案"}, s.Table("DataGrid1")(1))
        Assert.Equal(2, s.Table("DataGrid1").Count)
        ' Clearing the unit through its own postback lets the printout cover both cases.
        s.Post(target:="DDLBgtDep", fields:=New Dictionary(Of String, String) From {{"DDLBgtDep", ""}})
        s.Post("BtnPrint", New Dictionary(Of String, String) From {{"CBExcel", "on"}})
        Assert.Equal("Report30.xls", s.FileName)
        Assert.Equal({"W105-1", "W105-2"}, s.Sheet().Skip(2).Select(Function(r) r(0)))
    End Sub

    <Theory>
    <InlineData(Nothing)>
    <InlineData("NONE")>
    Public Sub RefusesWithoutAKnownMenu(menuId As String)
        Dim s As Site = Page(menuId)
        Assert.Contains("您沒有權限進入此單元。", s.Html)
        Assert.False(s.Shows("DDLBgtDep"))
    End Sub

    <Fact>
    Public Sub ModTwoListsEveryUnitOtherwiseOnlyTheUsers()
        ' Under mod=2 every unit is offered and the user's unit B01 comes preselected; under mod=1
        ' B01 is the only choice.
        Assert.Equal({"", "A01", "B01", "C01"}, Page("T30A").Options("DDLBgtDep").Select(Function(o) o.Value))
        Assert.Equal("B01", Page("T30A").Options("DDLBgtDep").Single(Function(o) o.Selected).Value)
        Assert.Equal({"B01"}, Page("T30B").Options("DDLBgtDep").Select(Function(o) o.Value))
    End Sub

    <Fact>
    Public Sub PlanChoiceNarrowsTheOutlaysAndAUnitChangeRefillsThem()
        Dim s As Site = Page().Post(target:="DDLPlan", fields:=New Dictionary(Of String, String) From {{"DDLPlan", $"{Y}:P01"}})
        ' Choosing this year's P01 drops O3 but keeps the unprefixed O2; a later change of unit
        ' restores the full list, even though O1 was posted.
        Assert.Equal({"", $"{Y}:O1", "O2"}, s.Options("DDLOul").Select(Function(o) o.Value))
        s.Post(target:="DDLBgtDep", fields:=New Dictionary(Of String, String) From {{"DDLOul", $"{Y}:O1"}, {"DDLBgtDep", ""}})
        Assert.Equal({"", $"{Y}:O1", $"{Y}:O3", "O2"}, s.Options("DDLOul").Select(Function(o) o.Value))
    End Sub

    <Theory>
    <InlineData("A", "W105-1")>
    <InlineData("B", "W105-2")>
    <InlineData("104:P02", "W105-2")>
    <InlineData("105:P01", "W105-1")>
    Public Sub PlanChoiceFiltersTheCases(plan As String, word As String)
        ' The unit is cleared first so that both cases can match; "A" picks the case on this
        ' year's plan and "B" the one on last year's.
        Dim s As Site = Page().Post(target:="DDLBgtDep", fields:=New Dictionary(Of String, String) From {{"DDLBgtDep", ""}})
        s.Post("BtnList", New Dictionary(Of String, String) From {{"DDLPlan", plan}})
        Assert.Equal({word}, s.Table("DataGrid1").Skip(1).Select(Function(r) r(0)))
    End Sub
End Class
