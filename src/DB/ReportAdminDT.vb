Imports System.Data.SqlClient
Imports ToolsFun

Namespace Global.DB.ActReports.DAT
    ''' <summary>
    ''' Builds the voucher-line query for the case status report.
    ''' </summary>
    Public Class ReportAdminDT
        ''' <summary>
        ''' The case status report (Report30): the voucher lines (M: actMain, V: actVisa) of the year that
        ''' the given filters select; parSqlFilter is a ready SQL condition over M and V. An outlay is
        ''' "code" or "code version:code".
        ''' </summary>
        Public Shared Function GetActStatusDT(ByVal parYear As Integer, Optional ByVal parAcmNo As Integer = 0, Optional ByVal parPassFlag As Integer = -1, Optional ByVal parBDate As String = Nothing, Optional ByVal parEDate As String = Nothing,
                                              Optional ByVal parWordNum As String = Nothing, Optional ByVal parAccKind As String = Nothing, Optional ByVal parBgtSource As String = Nothing, Optional ByVal parBgtDep As String = Nothing, Optional ByVal parWorkDep As String = Nothing,
                                              Optional ByVal parPlanCode As String = Nothing, Optional ByVal parTeamCode As String = Nothing, Optional ByVal parOulCode As String = Nothing, Optional ByVal parPayKind As String = Nothing, Optional ByVal parStaff As String = Nothing,
                                              Optional ByVal parFinalStatus As String = Nothing, Optional ByVal parMemo As String = Nothing, Optional ByVal parMoney As String = Nothing, Optional ByVal parAcvMemo As String = Nothing, Optional ByVal parAcvMoney As String = Nothing,
                                              Optional ByVal parSqlFilter As String = Nothing) As DataTable
            ' BD resolves the budget unit (the voucher's, else its work unit) and WD the applying
            ' unit. Both Left Joins keep lines whose unit codes are missing from codDepartName.
            ' The status reads '1' as closed and anything else, null included, as open.
            Dim strSql As String = "Select M.acmWordNum As 字號, BD.dptName As 預算單位, WD.dptName As 申請單位, M.acmMemo As 事由, V.acvOutlayYear As 年度, V.acvPlanCode As 計畫代碼, V.acvOutlayCode As 用途別代碼, V.acvMoney As 金額, M.acmUserNo As 承辦人" &
                                   ", (Case IsNull(M.acmFinalStatus,'0') When '1' Then '已結案' Else '未結案' End) As 狀態" &
                                   " From actMain M Join actVisa V On V.acmYear=M.acmYear And V.acmNo=M.acmNo" &
                                   " Left Join codDepartName BD On BD.dptCode=IsNull(M.acmBgtUnitNo, M.acmWorkUnitNo) Left Join codDepartName WD On WD.dptCode=M.acmWorkUnitNo" &
                                   " Where M.acmYear=@Year"
            ' Splitting on ":" parses the outlay. "114:5101" gives {"114","5101"}, plain "5101"
            ' gives {"5101"}, and Nothing gives {""}. The code is always the last element; the
            ' year is the first only when there are two.
            Dim aryOul() As String = Split(parOulCode & "", ":")
            If parWordNum <> Nothing Then strSql &= " And M.acmWordNum Like @WordNum+'%'"
            If parAccKind <> Nothing Then strSql &= " And V.acvAccKind=@AccKind"
            If parBgtSource <> Nothing Then strSql &= " And V.acvBgtSourceCode=@BgtSource"
            If parBgtDep <> Nothing Then strSql &= " And IsNull(M.acmBgtUnitNo, M.acmWorkUnitNo)=@BgtDep"
            If parWorkDep <> Nothing Then strSql &= " And M.acmWorkUnitNo=@WorkDep"
            ' The version filter applies only when a year prefix was given. @OulYear takes the
            ' first part through StrFun.atoi.
            If aryOul.Length > 1 Then strSql &= " And V.acvOutlayYear=@OulYear"
            ' This is a prefix match, so "51" also selects 5101 and 5102.
            If parOulCode <> Nothing Then strSql &= " And V.acvOutlayCode Like @OulCode+'%'"
            If parPayKind <> Nothing Then strSql &= " And M.acmPayKind=@PayKind"
            ' Staff matches anywhere in the user number, not only at its start.
            If parStaff <> Nothing Then strSql &= " And M.acmUserNo Like '%'+@Staff+'%'"
            ' A null status compares as '0', the same way the 狀態 column reads it.
            If parFinalStatus <> Nothing Then strSql &= " And IsNull(M.acmFinalStatus,'0')=@FinalStatus"
            ' parSqlFilter is pasted in as SQL text after the built conditions, so it must start
            ' with " And ". The parameters for filters that were left out are still sent; SQL
            ' Server accepts names the text does not use. parAcmNo, parPassFlag, the dates, plan,
            ' team, memo and money arguments are not read.
            Return MsDbFun.GetDbTable(strSql & parSqlFilter & " Order By M.acmWordNum, V.acvSerNo",
                {New SqlParameter("@Year", parYear), New SqlParameter("@WordNum", parWordNum & ""), New SqlParameter("@AccKind", parAccKind & ""), New SqlParameter("@BgtSource", parBgtSource & ""),
                 New SqlParameter("@BgtDep", parBgtDep & ""), New SqlParameter("@WorkDep", parWorkDep & ""), New SqlParameter("@OulYear", StrFun.atoi(aryOul(0))), New SqlParameter("@OulCode", aryOul(aryOul.Length - 1)),
                 New SqlParameter("@PayKind", parPayKind & ""), New SqlParameter("@Staff", parStaff & ""), New SqlParameter("@FinalStatus", parFinalStatus & "")})
        End Function
    End Class
End Namespace
