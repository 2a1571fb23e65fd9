Imports System.Data.SqlClient
Imports ToolsFun

Namespace Global.DB.BaseSql.DAT
    ''' <summary>
    ''' Plan and outlay codes of a unit. A unit's codes are those its budgets (bgtBudget) are set on;
    ''' each row is (Code: code version, parJoinCodeFlag and code, Name).
    ''' </summary>
    Public Class BaseCodeDT

        ''' <summary>The plans of the year (of the unit parDepCode when given) in force on parDateStr, from level parLevelStr on.</summary>
        Public Shared Function GetDepPlanDT(Optional ByVal parSelect As String = Nothing, Optional ByVal parYear As Integer = 0, Optional ByVal parDepCode As String = Nothing, Optional ByVal parTeamKind As String = Nothing, Optional ByVal parDateStr As String = Nothing, Optional ByVal parLevelStr As String = Nothing, Optional ByVal parJoinCodeFlag As String = ":", Optional ByVal parFullNameFlag As Boolean = False, Optional ByVal parGetFlag As Integer = 1, Optional ByVal parCode As String = Nothing, Optional ByVal parFilter As String = Nothing, Optional ByVal parAliasFlag As Boolean = False, Optional ByVal parStopFlag As Boolean = False) As DataTable
            Dim strSql As String = "Select Distinct LTRIM(STR(A.codCodeVer))+@JoinCodeFlag+A.plnPlanCode As Code, A.plnPlanName As Name From codPlanCode A Where A.codCodeVer=@Year"
            If parDepCode <> Nothing Then strSql &= " And Exists (Select * From bgtBudget B Where B.bgtOutlayYear=A.codCodeVer And IsNull(B.bgtDepCode,B.bgtWorkUnitNo)=@DepCode And B.bgtPlanCode Like A.plnPlanCode+'%')"
            If parDateStr <> Nothing Then strSql &= " And (A.plnCreateDate Is Null Or A.plnCreateDate<=@Date) And (IsNull(A.plnStopFlag,'')<>'Y' Or A.plnStopDate>@Date)"
            If StrFun.atoi(parLevelStr) > 0 Then strSql &= " And A.plnLevel>=@Level"
            Return MsDbFun.GetDbTable(strSql & " Order By 1", {New SqlParameter("@JoinCodeFlag", parJoinCodeFlag), New SqlParameter("@Year", parYear), New SqlParameter("@DepCode", parDepCode & ""),
                                                             New SqlParameter("@Date", parDateStr & ""), New SqlParameter("@Level", StrFun.atoi(parLevelStr))})
        End Function

        ''' <summary>
        ''' The outlays, with the caller's select list over A (codOutlayCode), budgeted in code version
        ''' parCodeVer (when 0, the ROC year of parDateStr), for the unit parDepCode and under the plan parPlanCode when given,
        ''' in force on parDateStr.
        ''' </summary>
        Public Shared Function GetDepPlanOutlayDT(ByVal parSelect As String, Optional ByVal parCodeVer As Integer = 0, Optional ByVal parDepCode As String = Nothing, Optional ByVal parPlanCode As String = Nothing, Optional ByVal parTeamKind As String = Nothing, Optional ByVal parDateStr As String = Nothing, Optional ByVal parLevelStr As String = Nothing, Optional ByVal parJoinCodeFlag As String = ":", Optional ByVal parDistinctFlag As Boolean = True, Optional ByVal parCode As String = Nothing, Optional ByVal parFilter As String = Nothing, Optional ByVal parOrder As String = Nothing) As DataTable
            Dim strSql As String = "Select " & parSelect & " From codOutlayCode A Where Exists (Select * From bgtBudget B Where B.bgtOutlayYear=A.codCodeVer And B.bgtOutlayCode Like A.oulOutlayCode+'%'"
            If parDepCode <> Nothing Then strSql &= " And IsNull(B.bgtDepCode,B.bgtWorkUnitNo)=@DepCode"
            If parPlanCode <> Nothing Then strSql &= " And B.bgtPlanCode Like @PlanCode+'%'"
            strSql &= ")"
            If parCodeVer = 0 Then parCodeVer = WebDateFun.GetWorkCYear(parDateStr)
            If parCodeVer > 0 Then strSql &= " And A.codCodeVer=@CodeVer"
            If parDateStr <> Nothing Then strSql &= " And (A.oulCreateDate Is Null Or A.oulCreateDate<=@Date) And (IsNull(A.oulStopFlag,'')<>'Y' Or A.oulStopDate>@Date)"
            Return MsDbFun.GetDbTable(strSql & " Order By 1", {New SqlParameter("@DepCode", parDepCode & ""), New SqlParameter("@PlanCode", parPlanCode & ""),
                                                             New SqlParameter("@CodeVer", parCodeVer), New SqlParameter("@Date", parDateStr & "")})
        End Function

    End Class
End Namespace
