Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>FrmRptGen01Menu: the unit's payments of one kind, listed, sorted, ticked and printed.</summary>
Public Class Gen01MenuTests
    ''' <summary>
    ''' Clear(Y) in the constructor wipes this year's rows, so each test starts from exactly the
    ''' three vouchers below.
    ''' </summary>
    Private Const Y As Integer = 104

    ''' <summary>Unit B01's vouchers W104-1 (budget unit C01, passed), W104-2 (A01, not passed) and the current W104-3 (its own budget).</summary>
    Public Sub New()
        Clear(Y)
        ' Tuples are (number, budget unit, pass flag, memo). Voucher n's one line has plan P0n and
        ' money n×100, which is how the printed rows are told apart.
        For Each v In {(1, "C01", "1", "甲款"), (2, "A01", "0", "乙款"), (3, "B01", "1", "丙款")}
            Insert("actMain", "acmYear, acmNo, acmWordNum, acmKidNum, acmBgtUnitNo, acmWorkUnitNo", Y, v.Item1, "W104-" & v.Item1, "Other", v.Item2, "B01")
            Insert("actPay", "acmYear, acmNo, acmNo1, acpPayYear, acpPayNo, acpMoney, acpMemo, acpPassFlag", Y, v.Item1, 0, Y, 1, 100 * v.Item1, v.Item4, v.Item3)
            Insert("actPayVisa", "acmYear, acmNo, acpPayYear, acpPayNo, acvSerNo, acvPlanCode, acvOutlayCode, acvMoney", Y, v.Item1, Y, 1, 1, "P0" & v.Item1, "O1", 100 * v.Item1)
        Next
    End Sub

    ''' <summary>
    ''' Presses BtnList as payment Y/1 of voucher 3. rptFlag names the printed file, so Gen01 gives
    ''' Gen01.xls.
    ''' </summary>
    Private Shared Function Listed(rptFlag As String, Optional word As String = "W104-3", Optional fields As Dictionary(Of String, String) = Nothing) As Site
        Return New Site("B01", Y).Open($"FrmRptGen01Menu.aspx?acmno=3&acppayno=1&acppayyear={Y}&acmkidNum=Other&acmWordNum={word}&rptflag={rptFlag}").Post("BtnList", fields)
    End Function

    Private Shared Function Words(s As Site) As String
        Return String.Join("|", s.Table("GridView1").Skip(1).Select(Function(r) r(1)))
    End Function

    ''' <summary>Ticks the rows of those word numbers and unticks the others.</summary>
    Private Shared Function Ticked(s As Site, ParamArray words() As String) As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String) From {{"CBFormat", "on"}}
        ' Pairs each row's checkbox name with the text of the next cell, which is the row's word
        ' number.
        For Each m As Match In Regex.Matches(s.Html, "name=""(GridView1\$\w+\$CBdgSelect)""[^>]*/></td><td>([^<]*)</td>")
            ' A Nothing value makes Post drop the field, just as a browser omits an unticked box.
            fields(m.Groups(1).Value) = If(words.Contains(m.Groups(2).Value), "on", Nothing)
        Next
        Return fields
    End Function

    <Fact>
    Public Sub ListsTheUnitsPaymentsFiltersAndPrintsTheTickedOnes()
        Dim s As Site = Listed("Gen01")
        Assert.Equal("W104-3", Words(s).Split("|")(0))
        Assert.Equal({"W104-1", "W104-2", "W104-3"}, Words(s).Split("|").OrderBy(Function(w) w))
        ' Pass flag 1 drops W104-2 (flag 0), yet the current W104-3 still comes first.
        Assert.Equal("W104-3|W104-1", Words(Listed("Gen01", fields:=New Dictionary(Of String, String) From {{"DDLAcpPassFlag", "1"}})))
        ' W104-3 stays in the list although its memo does not match, because the current payment
        ' is listed whatever the filters say.
        Assert.Equal("W104-3|W104-2", Words(Listed("Gen01", fields:=New Dictionary(Of String, String) From {{"TBAcmMemo", "乙款"}})))
        Assert.Equal("W104-3|W104-2", Words(Listed("Gen01", fields:=New Dictionary(Of String, String) From {{"TBAcmMemo", "乙"}})))

        s.Post("BtnPrint", Ticked(s, "W104-1", "W104-2"))
        Assert.Equal("Gen01.xls", s.FileName)
        ' Skip(2) passes the title and header rows. Only the ticked vouchers print, so W104-3 is
        ' absent.
        Assert.Equal({({"1", "W104-1", "1", "P01", "O1", "", "100"}), ({"2", "W104-2", "1", "P02", "O1", "", "200"})}, s.Sheet().Skip(2))
    End Sub

    <Fact>
    Public Sub ColumnHeaderSortsAndAgainReverses()
        ' A header click arrives as a postback with GridView1 as the target and Sort$ plus the
        ' column as the argument.
        Dim s As Site = Listed("Gen01").Post(target:="GridView1", argument:="Sort$acmWordNum")
        Assert.Equal("W104-1|W104-2|W104-3", Words(s))
        Assert.Equal("字號▲", s.Table("GridView1")(0)(1))
        s.Post(target:="GridView1", argument:="Sort$acmWordNum")
        Assert.Equal("W104-3|W104-2|W104-1", Words(s))
        Assert.Equal("字號▼", s.Table("GridView1")(0)(1))
    End Sub

    <Fact>
    Public Sub WithoutTicksPrintsTheCurrentPaymentOrSaysNothingIsFound()
        Dim s As Site = Listed("Gen03")
        ' With nothing ticked, only the current payment prints. Gen03's sheet has no memo column.
        s.Post("BtnPrint", Ticked(s))
        Assert.Equal("Gen03.xls", s.FileName)
        Assert.Equal({({"1", "W104-3", "1", "P03", "O1", "300"})}, s.Sheet().Skip(2))

        ' W104-9 matches no voucher, so a print with nothing ticked answers with the message
        ' instead of a file.
        s = Listed("Gen01", word:="W104-9")
        Assert.Contains("找不到該筆資料列印。", s.Post("BtnPrint", Ticked(s)).Html)
    End Sub

    <Fact>
    Public Sub RefusesWithoutASignedInUser()
        Dim s As Site = New Site().Open($"FrmRptGen01Menu.aspx?acmno=3&acppayno=1&acppayyear={Y}&acmkidNum=Other&acmWordNum=W104-3&rptflag=Gen01")
        ' HttpClient follows the redirect, so Address is the sign-in page's address.
        Assert.StartsWith(Site.Root & "SignIn.ashx?ReturnUrl=", s.Address.ToString())
        Assert.False(s.Shows("GridView1"))
    End Sub
End Class
