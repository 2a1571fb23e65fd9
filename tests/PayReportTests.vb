Imports Xunit

''' <summary>The payment reports made through CDC.PrintExcel: FrmRptGen01, Gen03, Gen031 and Gen21.</summary>
Public Class PayReportTests
    Private Const Y As Integer = 102

    ''' <summary>Voucher W102-1 with payment Y/1 (lines P01/O1 100 and 50 of its unit B01, P02/O1 200 of unit C01) and its part 1,
    ''' and payment Y/2 (P04); voucher W102-2 under the same top word number with its own payment line.</summary>
    Public Sub New()
        Clear(Y)
        Insert("actMain", "acmYear, acmNo, acmWordNum, acmKidNum, acmBgtUnitNo, acmWorkUnitNo", Y, 1, "W102-1", "Other", "B01", "B01")
        ' W102-2 has W102-1 as its top word number and no budget unit. Its line P03 shows in
        ' W102-1's Gen01 list only with printaddvisa 0.
        Insert("actMain", "acmYear, acmNo, acmWordNum, acmKidNum, acmTopWordNum, acmWorkUnitNo", Y, 2, "W102-2", "Other", "W102-1", "B01")
        Insert("actMainDoc", "acmYear, acmNo, acmNo1, docNo, docSubject, docContent", Y, 1, 0, "D102", "採購案", "請核示")
        Insert("actPay", "acmYear, acmNo, acmNo1, acpPayYear, acpPayNo", Y, 1, 0, Y, 1)
        Insert("actPay", "acmYear, acmNo, acmNo1, acpPayYear, acpPayNo", Y, 2, 0, Y, 1)
        ' This is voucher 1's second payment, Y/2, whose line P04 is listed only when the report
        ' is opened from W102-2.
        Insert("actPay", "acmYear, acmNo, acmNo1, acpPayYear, acpPayNo", Y, 1, 0, Y, 2)
        Insert("actPay1", "acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1", Y, 1, Y, 1, 1)
        Dim cols As String = "acmYear, acmNo, acpPayYear, acpPayNo, acvSerNo, acvPlanCode, acvOutlayCode, acvBgtUnitNo, acvMoney"
        ' These two lines are on P01/O1 with no budget unit. Gen03 sums them to 150, and Gen031
        ' counts them under the voucher's unit B01.
        Insert("actPayVisa", cols, Y, 1, Y, 1, 1, "P01", "O1", DBNull.Value, 100)
        Insert("actPayVisa", cols, Y, 1, Y, 1, 2, "P01", "O1", DBNull.Value, 50)
        Insert("actPayVisa", cols, Y, 1, Y, 1, 3, "P02", "O1", "C01", 200)
        Insert("actPayVisa", cols, Y, 2, Y, 1, 1, "P03", "O1", DBNull.Value, 30)
        Insert("actPayVisa", cols, Y, 1, Y, 2, 1, "P04", "O1", DBNull.Value, 40)
        Insert("actPayVisa1", "acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1, acvSerNo, acvPlanCode, acvMoney", Y, 1, Y, 1, 1, 1, "P09", 70)
    End Sub

    ''' <summary>The report page as the menu's frame opens it.</summary>
    Private Shared Function Report(page As String, Optional style As Integer = 0, Optional stage As String = "P", Optional addVisa As String = "0", Optional payNo As Integer = 1, Optional acmNo As Integer = 1) As Site
        ' Substring(6) drops the FrmRpt prefix, so FrmRptGen01 sends rptflag=Gen01.xls. The part
        ' number is always 1.
        Return New Site("B01", Y).Open($"{page}.aspx?acmYear={Y}&acmNo={acmNo}&acmno1=0&acppayyear={Y}&acppayno={payNo}&acppayno1=1&page1qty=0&page2qty=0" &
                                       $"&acmwordnum=W102-{acmNo}&rptstyle={style}&printaddvisa={addVisa}&rptflag={page.Substring(6)}.xls&VisaStage={stage}")
    End Function

    <Fact>
    Public Sub Gen01GivesThePaymentsPastingSheetAsAWorkbook()
        Dim s As Site = Report("FrmRptGen01", style:=2, addVisa:="1")
        Assert.Equal("Gen01.xls", s.FileName)
        Dim rows = s.Sheet()
        ' rows(0) is the title and rows(1) holds the column heads.
        Assert.Equal({"GroupNo", "字號", "付款編號", "計畫代碼", "用途別代碼", "摘要", "金額"}, rows(1))
        Assert.Equal({"1", "W102-1", "1", "P02", "O1", "", "200"}, rows(4))
        ' The five rows are the title, the header and the three lines P01, P01 and P02 of payment
        ' Y/1.
        Assert.Equal(5, rows.Count)
    End Sub

    <Theory>
    <InlineData("P", "1", "P01|P01|P02")>
    <InlineData("P", "0", "P01|P01|P02|P03")>
    <InlineData("P", "0", "P01|P01|P02|P04|P03", 2)>
    <InlineData("P1", "1", "P09")>
    Public Sub Gen01TakesItsLinesFromTheStageAndAddsVouchersUnderTheTopWordNumber(stage As String, addVisa As String, plans As String, Optional acmNo As Integer = 1)
        ' Opened from W102-2, every line of top voucher W102-1, including payment Y/2's P04, comes
        ' before W102-2's own P03. Stage P1 reads only the part-1 table's P09.
        Dim rows = Report("FrmRptGen01", stage:=stage, addVisa:=addVisa, acmNo:=acmNo).Table()
        ' Column 3 of each data row is the plan code.
        Assert.Equal(plans, String.Join("|", rows.Skip(1).Select(Function(r) r(3))))
    End Sub

    <Fact>
    Public Sub Gen03Gen031AndGen21SumAndShowThePaymentTheirWay()
        ' Gen03 sums lines per plan and outlay, so P01's 100 and 50 give 150.
        Assert.Equal({({"1", "W102-1", "1", "P01", "O1", "150"}), ({"1", "W102-1", "1", "P02", "O1", "200"})}, Report("FrmRptGen03").Table().Skip(1))
        ' Gen031 sums per budget unit, with the null units falling under the voucher's B01, and
        ' shows each unit's name.
        Assert.Equal({({"W102-1", "1", "B01", "總務處", "150"}), ({"W102-1", "1", "C01", "資訊中心", "200"})}, Report("FrmRptGen031").Table().Skip(1))
        Dim s As Site = Report("FrmRptGen21", style:=2)
        Assert.Equal("Gen21.xls", s.FileName)
        ' Row 2 carries the actMainDoc row: word, document number, subject and content.
        Assert.Equal({"W102-1", "D102", "採購案", "請核示"}, s.Sheet()(2))
    End Sub

    <Fact>
    Public Sub PaymentWithoutLinesGivesAMessage()
        ' Payment 9 does not exist, so there are no lines to print.
        Dim s As Site = Report("FrmRptGen031", payNo:=9)
        Assert.Contains("找不到該筆資料列印。", s.Html)
        ' With no Content-Disposition header, the answer is the HTML page.
        Assert.Null(s.FileName)
    End Sub

    <Fact>
    Public Sub Gen01IsMadeOnlyForASignedInUser()
        Dim s As Site = New Site().Open($"FrmRptGen01.aspx?acmYear={Y}&acmNo=1&acppayyear={Y}&acppayno=1&acppayno1=0&rptstyle=2&printaddvisa=1&rptflag=Gen01.xls&VisaStage=P")
        Assert.Null(s.FileName)
        ' Without a sign-in, the request ends on the sign-in page instead of a file.
        Assert.StartsWith(Site.Root & "SignIn.ashx?ReturnUrl=", s.Address.ToString())
    End Sub
End Class
