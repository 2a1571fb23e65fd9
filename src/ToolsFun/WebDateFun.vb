Namespace Global.ToolsFun
    ''' <summary>Dates as the users write them: ROC years (AD - 1911), "115/12/31" or "2026/12/31".</summary>
    Public Class WebDateFun

        ''' <summary>
        ''' The ROC year of the date plus parAddYear; without a date, the signed-in user's working year
        ''' (this year when there is none).
        ''' </summary>
        Public Shared Function GetWorkCYear(ByVal parDate As String, Optional ByVal parAddYear As Integer = 0) As Integer
            Dim strDate As String = StrToDate(parDate, 1)
            If strDate IsNot Nothing Then Return CDate(strDate).Year - 1911 + parAddYear
            Dim intYear As Integer = Val(HttpContext.Current?.Session?("Default_Year") & "")
            Return If(intYear > 0, intYear, Date.Today.Year - 1911) + parAddYear
        End Function

        ''' <summary>
        ''' The date as "yyyy/MM/dd" (AD), Nothing when it is not a date. A year under 1000 is an ROC
        ''' year. Without a day part the day is parDay (1: the first, 31: the last of the month).
        ''' </summary>
        Public Shared Function StrToDate(ByVal parDate As String, Optional ByVal parDay As Integer = 0) As String
            Dim aryPart() As String = Split(Trim(parDate & "").Replace("-", "/").Replace(".", "/"), "/")
            If aryPart.Length < 2 OrElse Not IsNumeric(aryPart(0)) OrElse Not IsNumeric(aryPart(1)) Then Return Nothing
            Dim intYear As Integer = CInt(aryPart(0))
            Dim intMonth As Integer = CInt(aryPart(1))
            If intYear < 1000 Then intYear += 1911
            If intMonth < 1 OrElse intMonth > 12 Then Return Nothing
            Dim intDays As Integer = Date.DaysInMonth(intYear, intMonth)
            Dim intDay As Integer = If(aryPart.Length > 2, CInt(Val(aryPart(2))), Math.Min(Math.Max(parDay, 1), intDays))
            If intDay < 1 OrElse intDay > intDays Then Return Nothing
            Return New Date(intYear, intMonth, intDay).ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture)
        End Function

    End Class
End Namespace
