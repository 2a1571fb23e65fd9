Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>FrmRptMenu: the reports a voucher can print at its stage, opened in the page's frame.</summary>
Public Class MenuTests
    Private Const Y As Integer = 101

    Public Sub New()
        Clear(Y)
    End Sub

    ''' <summary>Voucher Y/1 with payment Y/1 (and its part 1), its lines on the given number of plans, and what the flags ask for.</summary>
    Private Shared Sub Voucher(word As String, kind As String, Optional prodLevel As String = "0", Optional autoPrePay As String = "0", Optional doc As Boolean = False,
                               Optional plans As Integer = 1, Optional m1 As Boolean = False, Optional top As String = Nothing, Optional payYear As Integer = Y)
        ' CObj gives If a common type, so a missing top word number is written as a database null.
        Insert("actMain", "acmYear, acmNo, acmWordNum, acmKidNum, acmProdLevelKind, acmAutoPrePayFlag, acmTopWordNum, acmBgtUnitNo, acmWorkUnitNo",
               Y, 1, word, kind, prodLevel, autoPrePay, If(top, CObj(DBNull.Value)), "B01", "B01")
        ' The payment year may differ from the voucher year Y; the frame test uses Y+1.
        Insert("actPay", "acmYear, acmNo, acmNo1, acpPayYear, acpPayNo, acpMoney, acpMemo", Y, 1, 0, payYear, 1, 300, "款")
        Insert("actPay1", "acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1, acpMoney", Y, 1, payYear, 1, 1, 300)
        ' Line i gets plan P0i, money 100×i and memo 線i in both the payment table and the part-1
        ' table. The two-plan theory rows expect 支出科目分攤表 as an extra last title.
        For i As Integer = 1 To plans
            Insert("actPayVisa", "acmYear, acmNo, acpPayYear, acpPayNo, acvSerNo, acvPlanCode, acvOutlayCode, acvMoney, acvMemo", Y, 1, payYear, 1, i, "P0" & i, "O1", 100 * i, "線" & i)
            Insert("actPayVisa1", "acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1, acvSerNo, acvPlanCode, acvMoney", Y, 1, payYear, 1, 1, i, "P0" & i, 100 * i)
        Next
        ' Only the rows with doc set expect 公文簽呈 among the titles.
        If doc Then Insert("actMainDoc", "acmYear, acmNo, acmNo1, docNo, docSubject", Y, 1, 0, "D1", "主旨")
        ' A part-1 voucher row stops the menu at stage M, and at stage M1 it lets the list fill.
        If m1 Then Insert("actMain1", "acmYear, acmNo, acmNo1, AcmKidNum", Y, 1, 1, kind)
    End Sub

    Private Shared Function Menu(word As String, stage As String, Optional payYear As Integer = Y, Optional no1 As Integer = 0, Optional payNo1 As Integer = 0) As Site
        ' Voucher and payment numbers are fixed at 1, while no1 and payNo1 select the parts.
        Return New Site("B01", Y).Open($"FrmRptMenu.aspx?acmWordNum={word}&visastage={stage}&acmno=1&acmno1={no1}&acpPayYear={payYear}&acpPayNo=1&acpPayNo1={payNo1}&page1qty=0&page2qty=0")
    End Function

    Private Shared Function Titles(s As Site) As String
        Return String.Join("|", s.Options("RBRptList").Select(Function(o) o.Text))
    End Function

    Private Shared Function Frame(s As Site) As String
        ' HTML-decoding turns &amp; back into &, so the src can be compared with plain query
        ' strings.
        Return WebUtility.HtmlDecode(Regex.Match(s.Html, "<iframe[^>]*src=""([^""]*)""").Groups(1).Value)
    End Function

    Private Shared Function Choose(s As Site, rpt As String, button As String, Optional excel As Boolean = False) As String
        Dim fields As New Dictionary(Of String, String) From {{"RBRptList", rpt}}
        If excel Then fields("CBExcel") = "on"
        Return Frame(s.Post(button, fields))
    End Function

    <Fact>
    Public Sub SignedInUserSeesTheVouchersReportsAndOpensOneInTheFrame()
        Voucher("W101-1", "Other")
        Dim s As Site = Menu("W101-1", "P")
        Assert.Contains("W101-1", s.Html)
        Assert.Equal("憑證黏存單|支出機關分攤表|分批(期)付款表", Titles(s))

        Dim src As String = Choose(s, "Gen01.xls", "BtnList")
        ' The page name comes from rptflag without its extension, and a list gives rptstyle=0.
        Assert.Equal($"../UI.ActReports.Web/FrmRptGen01.aspx?acmYear={Y}&acmNo=1&acmno1=0&acppayyear={Y}&acppayno=1&acppayno1=0&page1qty=0&page2qty=0&acmwordnum=W101-1&rptstyle=0&printaddvisa=0&rptflag=Gen01.xls&VisaStage=P", src)
        ' The relative src is resolved against the menu's address and opened in the same signed-in
        ' session.
        s.Open(New Uri(s.Address, src).ToString())
        ' Table() takes the page's first table. The row reads group, word, payment, plan, outlay,
        ' memo and money.
        Assert.Contains({"1", "W101-1", "1", "P01", "O1", "線1", "100"}, s.Table())
    End Sub

    <Theory>
    <InlineData("M", "Prod", "1", "1", True, 1, False, "財務請購(修)單|經費動支請示單|預付款申請單|公文簽呈")>
    <InlineData("M", "STrl", "0", "0", False, 1, False, "經費動支請示單|出差派遣單")>
    <InlineData("M1", "Case", "0", "0", False, 1, True, "經費動支請示單")>
    <InlineData("P", "Other", "0", "0", True, 1, False, "憑證黏存單|公文簽呈|支出機關分攤表|分批(期)付款表")>
    <InlineData("P", "STrl", "0", "0", False, 2, False, "憑證黏存單|誤餐夜點費證明冊|支出機關分攤表|分批(期)付款表|支出科目分攤表")>
    <InlineData("P1", "Other", "0", "0", False, 2, False, "憑證黏存單|支出機關分攤表|支出科目分攤表")>
    Public Sub EachStageListsWhatItsDataAllows(stage As String, kind As String, prodLevel As String, autoPrePay As String, doc As Boolean, plans As Integer, m1 As Boolean, expected As String)
        Voucher("W101-2", kind, prodLevel, autoPrePay, doc, plans, m1)
        ' no1 is 1 only with a part-1 row, so stage M1 has a voucher part to read.
        Assert.Equal(expected, Titles(Menu("W101-2", stage, no1:=If(m1, 1, 0), payNo1:=1)))
    End Sub

    <Fact>
    Public Sub StageMStopsWhenAnM1RecordExists()
        Voucher("W101-3", "Case", m1:=True)
        Dim s As Site = Menu("W101-3", "M")
        ' LBMsg1 and LBMsg are distinct: the part-1 stop shows the first, not the empty-list
        ' message.
        Assert.True(s.Shows("LBMsg1"))
        Assert.Empty(s.Options("RBRptList"))
        Assert.False(s.Shows("LBMsg"))
    End Sub

    <Fact>
    Public Sub EmptyListShowsMessageAndSingleEntryIsPreselected()
        Voucher("W101-4", "Case")
        Dim s As Site = Menu("W101-4", "M1", no1:=1)
        Assert.Empty(s.Options("RBRptList"))
        Assert.True(s.Shows("LBMsg"))

        Dim one = Menu("W101-4", "M").Options("RBRptList")
        ' Stage M of a Case voucher offers one report, and it comes back with Selected set to
        ' True.
        Assert.Equal({("Case01.xls", "經費動支請示單", True)}, one)
    End Sub

    <Fact>
    Public Sub PrintThisDataOnlyShowsForAnOtherVoucherWithATopWordNumber()
        Voucher("W101-5", "Other", top:="W101-0")
        Assert.True(Menu("W101-5", "P").Shows("CBPrintThisDataOnly"))
        ' Clear is needed because Voucher inserts the same keys again.
        Clear(Y)
        Voucher("W101-5", "Other")
        Assert.False(Menu("W101-5", "P").Shows("CBPrintThisDataOnly"))
    End Sub

    <Fact>
    Public Sub FrameAddressCarriesThePaymentYearStyleAndOtherApplicationsKeys()
        ' Payment year Y+1 differs from the voucher year, so the addresses must carry the
        ' payment's own year.
        Voucher("W101-6", "STrl", payYear:=Y + 1)
        Insert("actMainTrl", "acmYear, acmNo, acmTrlNo", Y, 1, 7)
        Insert("actPayDtlExtraTrl", "acmYear, acmNo, acpPayYear, acpPayNo, acpExtNo", Y, 1, Y + 1, 1, 9)
        Dim s As Site = Menu("W101-6", "P", payYear:=Y + 1)
        Dim src As String = Choose(s, "Gen02.xls", "BtnList")
        ' Gen02 takes a single strMainCode: voucher year, number, part, payment year, payment
        ' number and word, joined by colons.
        Assert.Equal($"../UI.ActReports.Web/FrmRptGen02.aspx?strMainCode={Y}:1:0:{Y + 1}:1:W101-6", src)
        ' A fresh Site that never signed in still gets the Gen02 workbook.
        Assert.Contains({"W101-6", $"{Y + 1}", "1", "300", "款"}, New Site().Open(New Uri(s.Address, src).ToString()).Sheet())
        ' A print gives rptstyle 1, or 2 when CBExcel is ticked.
        Assert.Contains("&rptstyle=1&", Choose(s, "Gen031.xls", "BtnPrint"))
        Assert.Contains("&rptstyle=2&", Choose(s, "Gen031.xls", "BtnPrint", excel:=True))
        ' The other application gets the voucher year and acpExtNo 9 from the actPayDtlExtraTrl
        ' row.
        Assert.Equal($"../NF.Web/RptGetExtraTrl.aspx?y={Y}&n=9", Choose(s, "GetExtraTrl.xls", "BtnList"))
        ' GetTrlProd is offered at stage M and carries acmTrlNo 7.
        Assert.Equal($"../NF.Web/RptGetTrlProd.aspx?strMainCode={Y}:7", Choose(Menu("W101-6", "M"), "GetTrlProd.xls", "BtnList"))
    End Sub
End Class
