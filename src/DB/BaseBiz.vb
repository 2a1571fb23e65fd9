Imports ToolsFun

Namespace Global.DB.Base.BIZ
    Public Class BaseBiz
        ''' <summary>An AD date ("2026/12/1") as the ROC date the users read ("115/12/01").</summary>
        Public Shared Function WDateToCDate(ByVal parWDate As String) As String
            Dim dtmDate As Date = CDate(WebDateFun.StrToDate(parWDate))
            Return (dtmDate.Year - 1911) & "/" & dtmDate.ToString("MM/dd", Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The date that code tables are checked against for a report month: its last day (AD).</summary>
        Public Shared Function GetBasicDataStopDate(ByVal parYear As Integer, ByVal parMonth As Integer) As String
            Return WebDateFun.StrToDate(parYear & "/" & parMonth, 31)
        End Function
    End Class
End Namespace
