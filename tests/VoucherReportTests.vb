Imports Xunit

''' <summary>The reports that read their own data: FrmRptGen02, Gen06, Case01 and Prod01.</summary>
Public Class VoucherReportTests
    Private Const Y As Integer = 103

    ''' <summary>Voucher W103-1 (extra payment, lines on sources 10 and 30, a product row) with payments Y/1 to Y/3,
    ''' the temporary payment Y/5 and a product row on payment Y/1.</summary>
    Public Sub New()
        Clear(Y)
        ' acmEtcPayment is set, and acmMemo shows up in the Case01 sheet.
        Insert("actMain", "acmYear, acmNo, acmWordNum, acmKidNum, acmEtcPayment, acmWorkUnitNo, acmMemo", Y, 1, "W103-1", "Prod", "1", "B01", "購置")
        ' These are voucher-level lines on budget sources 10 and 30, of 600 and 400, which Case01
        ' reads.
        Insert("actVisa", "acmYear, acmNo, acvSerNo, acvPlanCode, acvOutlayCode, acvBgtSourceCode, acvMoney", Y, 1, 1, "P01", "O1", "10", 600)
        Insert("actVisa", "acmYear, acmNo, acvSerNo, acvPlanCode, acvOutlayCode, acvBgtSourceCode, acvMoney", Y, 1, 2, "P02", "O1", "30", 400)
        Insert("actDtlProd", "acmYear, acmNo, acmNo1, prdSerNo, prdName, prdQty, prdPrice, prdMoney", Y, 1, 0, 1, "筆電", 1, 1000, 1000)
        For Each n In {1, 2, 3, 5}
            ' Payments 1, 2, 3 and 5 carry money 100×n. Only payment 5 has acpAutoPrePayFlag 1,
            ' which Gen06 looks for.
            Insert("actPay", "acmYear, acmNo, acmNo1, acpPayYear, acpPayNo, acpMoney, acpMemo, acpAutoPrePayFlag", Y, 1, 0, Y, n, 100 * n, "第" & n & "期", If(n = 5, "1", "0"))
            Insert("actPayVisa", "acmYear, acmNo, acpPayYear, acpPayNo, acvSerNo, acvPlanCode, acvOutlayCode, acvBgtSourceCode, acvMoney", Y, 1, Y, n, 1, "P0" & n, "O1", "10", 100 * n)
        Next
        ' This product row sits on payment Y/1 and differs from the voucher's own, so Prod01 shows
        ' which source it read.
        Insert("actPayDtlProd", "acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1, prdSerNo, prdName, prdQty, prdPrice, prdMoney", Y, 1, Y, 1, 0, 1, "滑鼠", 2, 50, 100)
    End Sub

    Private Shared Function Report(page As String, query As String) As Site
        ' The voucher keys and word number are fixed, and each test adds its payment and style
        ' keys.
        Return New Site("B01", Y).Open($"{page}.aspx?acmYear={Y}&acmNo=1&acmno1=0&acmwordnum=W103-1&page1qty=0&page2qty=0&{query}")
    End Function

    <Fact>
    Public Sub Gen02ListsTheInstalmentsUpToThePayment()
        ' There is no sign-in, and all keys travel in one colon-joined strMainCode: voucher year,
        ' number, part, payment year, payment number and word.
        Dim s As Site = New Site().Open($"FrmRptGen02.aspx?strMainCode={Y}:1:0:{Y}:2:W103-1")
        Assert.Equal("Gen02.xls", s.FileName)
        ' Payment 2 lists payments 1 and 2, and the word number is written on the first row only.
        Assert.Equal({({"W103-1", $"{Y}", "1", "100", "第1期"}), ({"", $"{Y}", "2", "200", "第2期"})}, s.Sheet().Skip(2))

        ' Without strMainCode the page answers with a message and no file.
        s.Open("FrmRptGen02.aspx")
        Assert.Contains("無資料可列印", s.Html)
        Assert.Null(s.FileName)
    End Sub

    <Fact>
    Public Sub Gen06FindsTheTemporaryPaymentWhenNoneIsGiven()
        ' Payment 0/0 makes it pick payment 5, the flagged one, so row 2 shows its line P05 with
        ' 500.
        Dim s As Site = Report("FrmRptGen06", "acppayyear=0&acppayno=0&rptstyle=0&rptflag=Gen06.xls")
        Assert.Equal("Gen06.xls", s.FileName)
        Assert.Equal({"1", "W103-1", "5", "P05", "O1", "", "500"}, s.Sheet()(2))

        ' After Clear there is no flagged payment to find.
        Clear(Y)
        Assert.Contains("找不到該筆資料列印。", Report("FrmRptGen06", "acppayyear=0&acppayno=0&rptstyle=0&rptflag=Gen06.xls").Html)
    End Sub

    <Fact>
    Public Sub Case01GivesTheRequestWithItsBudgetLines()
        Dim s As Site = Report("FrmRptCase01", "rptstyle=1&rptflag=Case01")
        Assert.Equal("Case01.xls", s.FileName)
        ' rptstyle=1 gives the workbook, and row 3 holds the second voucher line, with source 30
        ' and 400.
        Assert.Equal({"", "總務處", "購置", "P02", "O1", "30", "400"}, s.Sheet()(3))
        ' Style 0, or no style at all, gives an HTML table of the header and the two lines.
        Assert.Equal(3, Report("FrmRptCase01", "rptstyle=0&rptflag=Case01.xls").Table().Count)
        Assert.Equal(3, Report("FrmRptCase01", "rptflag=Case01.xls").Table().Count)
    End Sub

    <Fact>
    Public Sub Prod01TakesVoucherOrPaymentRowsAndNamesItsTemplateFromThem()
        ' Payment 0/0 takes the voucher's own product rows, and the file is named Prod011-1.xls.
        Dim s As Site = Report("FrmRptProd01", "acppayyear=0&acppayno=0&rptstyle=1&rptflag=Prod01.xls")
        Assert.Equal("Prod011-1.xls", s.FileName)
        Assert.Equal("筆電", s.Sheet()(2)(2))

        ' With a payment given, the payment's own product row is used and the file is Prod011.xls.
        ' The column holding the name moves from 2 to 3.
        s = Report("FrmRptProd01", $"acppayyear={Y}&acppayno=1&acppayno1=0&rptstyle=2&rptflag=Prod01.xls")
        Assert.Equal("Prod011.xls", s.FileName)
        Assert.Equal("滑鼠", s.Sheet()(2)(3))

        s = Report("FrmRptProd01", $"acppayyear={Y}&acppayno=1&acppayno1=0&rptstyle=0&rptflag=Prod01.xls")
        ' Style 0 answers with a page, not a file.
        Assert.Null(s.FileName)
        Assert.Equal("滑鼠", s.Table()(1)(3))

        s = Report("FrmRptProd01", "acppayyear=0&acppayno=0&rptflag=Prod01.xls")
        Assert.Null(s.FileName)
        Assert.Equal("筆電", s.Table()(1)(2))
    End Sub
End Class
