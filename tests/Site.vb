Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Npgsql
Imports NPOI.HSSF.UserModel
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A browser on the running site (started by start.sh): what it was last answered, and its form.</summary>
Public Class Site
    ''' <summary>
    ''' Root ends in a slash, so relative paths passed to Open resolve beneath it.
    ''' </summary>
    Public Const Root As String = "http://127.0.0.1:8080/UI.ActReports.Web/"
    ''' <summary>
    ''' Each Site has its own client and cookie container, so its sign-in cookie lasts through every
    ''' later Open and Post.
    ''' </summary>
    Private ReadOnly client As HttpClient
    ''' <summary>
    ''' Html, Body, Address and FileName describe only the last answer, and every Open or Post
    ''' replaces all four.
    ''' </summary>
    Public Html As String
    Public Body As Byte()
    Public Address As Uri
    Public FileName As String

    ''' <summary>A browser, signed in through the sign-in stand-in when a unit is given.</summary>
    Public Sub New(Optional unit As String = Nothing, Optional year As Integer = 0, Optional month As Integer = 12)
        ' HttpClient follows redirects by default, so a redirect to sign-in leaves Address on that
        ' page.
        client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(Root)}
        If unit IsNot Nothing Then Open($"SignIn.ashx?UserName=tester&UserNo=T01&UnitNo={unit}&Year={year}&Month={month}")
    End Sub

    Public Function Open(path As String) As Site
        Return Take(client.GetAsync(path).Result)
    End Function

    ''' <summary>Posts the form back as a browser does: with a button's click, or an event target and argument.</summary>
    Public Function Post(Optional button As String = Nothing, Optional fields As Dictionary(Of String, String) = Nothing, Optional target As String = "", Optional argument As String = "") As Site
        ' Starting from the page's own fields sends its hidden fields back too, as a browser
        ' would.
        Dim form As Dictionary(Of String, String) = FormFields()
        ' Both keys are always sent, empty for a button click. WebForms reads a link's postback,
        ' such as a grid sort, from them.
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = argument
        ' Any value marks a submit button as pressed. FormFields never includes buttons, so only
        ' the named one is posted.
        If button IsNot Nothing Then form(button) = "click"
        If fields IsNot Nothing Then
            For Each kv In fields
                ' A Nothing value removes the field, which is how an unticked checkbox is posted.
                If kv.Value Is Nothing Then form.Remove(kv.Key) Else form(kv.Key) = kv.Value
            Next
        End If
        ' The action is decoded and resolved against the current address, so a relative action
        ' posts back beside the page.
        Dim action As String = WebUtility.HtmlDecode(Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        Return Take(client.PostAsync(New Uri(Address, action), New FormUrlEncodedContent(form)).Result)
    End Function

    Private Function Take(resp As HttpResponseMessage) As Site
        Body = resp.Content.ReadAsByteArrayAsync().Result
        Html = Text.Encoding.UTF8.GetString(Body)
        ' On failure the message names the status and address, and quotes the error page's
        ' exception paragraph when there is one. Singleline lets .*? cross lines.
        Assert.True(resp.IsSuccessStatusCode, $"{resp.StatusCode} from {resp.RequestMessage.RequestUri}: {Regex.Match(Html, "Exception\s*</h\d>\s*<p>.*?</p>", RegexOptions.Singleline).Value}")
        ' RequestMessage.RequestUri is the last request made, after any redirects.
        Address = resp.RequestMessage.RequestUri
        ' This is Nothing when the answer has no Content-Disposition, which is how tests tell an
        ' HTML page from a download.
        FileName = resp.Content.Headers.ContentDisposition?.FileName
        Return Me
    End Function

    Private Shared Function Attrs(tag As String) As Dictionary(Of String, String)
        Dim a As New Dictionary(Of String, String)
        ' Names may hold $ and -, as WebForms names like GridView1$ctl02$CBdgSelect do. Only
        ' double-quoted attributes are read, and a repeated name keeps its last value.
        For Each m As Match In Regex.Matches(tag, "([\w$-]+)=""([^""]*)""")
            a(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        Return a
    End Function

    ''' <summary>The fields the form would post (no buttons).</summary>
    Public Function FormFields() As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input\b[^>]*>")
            Dim a = Attrs(m.Value)
            Dim type As String = If(a.GetValueOrDefault("type"), "text")
            If Not a.ContainsKey("name") OrElse type = "submit" Then Continue For
            ' An unchecked box or radio is skipped, as a browser would skip it. The check is a
            ' plain substring test on the whole tag.
            If (type = "checkbox" OrElse type = "radio") AndAlso Not m.Value.Contains("checked") Then Continue For
            ' Without a value attribute, a checkbox posts on, as browsers do, and any other input
            ' posts empty.
            form(a("name")) = If(a.GetValueOrDefault("value"), If(type = "checkbox", "on", ""))
        Next
        For Each m As Match In Regex.Matches(Html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            ' A selected option sorts first, or else the first option is taken. An empty select
            ' yields the default tuple, whose Nothing value leaves the field out.
            Dim chosen = Options(Attrs(m.Groups(1).Value)("id")).OrderByDescending(Function(o) o.Selected).FirstOrDefault()
            If chosen.Value IsNot Nothing Then form(Attrs(m.Groups(1).Value)("name")) = chosen.Value
        Next
        Return form
    End Function

    ''' <summary>The items of a drop-down or radio list: value, text and whether it is chosen.</summary>
    Public Function Options(id As String) As List(Of (Value As String, Text As String, Selected As Boolean))
        Dim items As New List(Of (Value As String, Text As String, Selected As Boolean))
        Dim sel As Match = Regex.Match(Html, "<select\b[^>]*id=""" & id & """[^>]*>(.*?)</select>", RegexOptions.Singleline)
        ' When there is no such select, the id is read as a radio list: inputs named id or id$n,
        ' each followed by its label.
        Dim pattern As String = If(sel.Success, "(<option\b[^>]*>)([^<]*)</option>", "(<input\b[^>]*name=""" & id & "(?:\$\d+)?""[^>]*>)\s*<label[^>]*>([^<]*)</label>")
        For Each m As Match In Regex.Matches(If(sel.Success, sel.Groups(1).Value, Html), pattern)
            items.Add((Attrs(m.Groups(1).Value)("value"), WebUtility.HtmlDecode(m.Groups(2).Value), m.Groups(1).Value.Contains("selected") OrElse m.Groups(1).Value.Contains("checked")))
        Next
        Return items
    End Function

    ''' <summary>Whether the page shows the control (a hidden one is not written).</summary>
    Public Function Shows(id As String) As Boolean
        ' WebForms writes no markup for an invisible control, so an absent id means the control is
        ' hidden.
        Return Html.Contains($"id=""{id}""")
    End Function

    ''' <summary>The rows of the first table (of the table with that id) as texts.</summary>
    Public Function Table(Optional id As String = Nothing) As List(Of String())
        Dim tbl As String = Regex.Match(Html, "<table\b[^>]*" & If(id Is Nothing, "", "id=""" & id & """[^>]*") & ">(.*?)</table>", RegexOptions.Singleline).Groups(1).Value
        ' Header cells count too, so row 0 is the header. A br becomes a line feed, tags are
        ' dropped, entities are decoded and the text is trimmed.
        Return (From tr As Match In Regex.Matches(tbl, "<tr\b[^>]*>(.*?)</tr>", RegexOptions.Singleline)
                Select (From td As Match In Regex.Matches(tr.Groups(1).Value, "<t[dh]\b[^>]*>(.*?)</t[dh]>", RegexOptions.Singleline)
                        Select WebUtility.HtmlDecode(Regex.Replace(Regex.Replace(td.Groups(1).Value, "<br\s*/?>", vbLf), "<[^>]+>", "")).Trim()).ToArray()).ToList()
    End Function

    ''' <summary>The rows of the workbook's first sheet as texts (the title row first).</summary>
    Public Function Sheet() As List(Of String())
        Dim ws = New HSSFWorkbook(New MemoryStream(Body)).GetSheetAt(0)
        ' LastRowNum is zero-based, hence the +1. Missing rows are skipped, so indexes count only
        ' existing rows. LastCellNum is -1 for an empty row, hence Max, and a missing cell gives
        ' an empty string.
        Return (From r In Enumerable.Range(0, ws.LastRowNum + 1) Let row = ws.GetRow(r) Where row IsNot Nothing
                Select (From c In Enumerable.Range(0, Math.Max(0, CInt(row.LastCellNum))) Select If(row.GetCell(c)?.ToString(), "")).ToArray()).ToList()
    End Function
End Class

''' <summary>The test data in the site's database.</summary>
Public Module Db
    Private Const Conn As String = "Host=127.0.0.1;Username=actreports;Password=actreports;Database=actreports"

    Public Sub Exec(sql As String, ParamArray values() As Object)
        Using c As New NpgsqlConnection(Conn)
            c.Open()
            Using cmd As New NpgsqlCommand(sql, c)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, values(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub Insert(table As String, columns As String, ParamArray values() As Object)
        ' Table and column names go into the SQL text and only values become parameters, so the
        ' values must match the columns in count and order.
        Exec($"Insert Into {table} ({columns}) Values ({String.Join(",", values.Select(Function(v, i) "@p" & i))})", values)
    End Sub

    ''' <summary>A menu row of that mode.</summary>
    Public Sub Menu(id As String, mode As String)
        ' Deleting first lets the same menu row be set again without a duplicate.
        Exec("Delete From sysMenu Where mnuNo=@p0", id)
        Insert("sysMenu", "mnuNo, mnuMode", id, mode)
    End Sub

    ''' <summary>Plan P01 and outlay O1 of the year, plan P02 and outlay O2 of the year before.</summary>
    Public Sub PlanCodes(year As Integer)
        ' Both years are cleared first, so calling this twice leaves one set of codes.
        Exec("Delete From codPlanCode Where codCodeVer In (@p0, @p1)", year, year - 1)
        Exec("Delete From codOutlayCode Where codCodeVer In (@p0, @p1)", year, year - 1)
        Insert("codPlanCode", "codCodeVer, plnPlanCode, plnPlanName, plnLevel", year, "P01", "本年計畫", 1)
        Insert("codPlanCode", "codCodeVer, plnPlanCode, plnPlanName, plnLevel", year - 1, "P02", "舊計畫", 1)
        Insert("codOutlayCode", "codCodeVer, oulOutlayCode, oulOutlayName, oulLevel", year, "O1", "本年用途", 1)
        Insert("codOutlayCode", "codCodeVer, oulOutlayCode, oulOutlayName, oulLevel", year - 1, "O2", "舊用途", 1)
    End Sub

    ''' <summary>Removes the vouchers, payments and budgets of a year that tests own.</summary>
    Public Sub Clear(year As Integer)
        ' Each of these tables is cleared by acmYear, the voucher year, so rows with a later
        ' payment year still go with their voucher. Classes using distinct years leave each
        ' other's rows alone.
        For Each t In {"actMain", "actMain1", "actMainDoc", "actMainTrl", "actVisa", "actDtlProd", "actPay", "actPayVisa", "actPay1", "actPayVisa1", "actPayDtlProd", "actPayDtlExtraTrl"}
            Exec($"Delete From {t} Where acmYear=@p0", year)
        Next
        Exec("Delete From bgtMonth Where bgtYear=@p0", year)
        Exec("Delete From bgtBudget Where bgtYear=@p0", year)
    End Sub
End Module
