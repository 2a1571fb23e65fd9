Imports System.Data.SqlClient
Imports ToolsFun

Namespace Global.DB.BasicData.DAT
    ''' <summary>Code tables for the filters of the report pages: each gives (code, name) rows.</summary>
    Public Class BasicDataDT

        ''' <summary>Subject kinds.</summary>
        Public Shared Function GetAccKindDT(Optional ByVal parCode As String = Nothing, Optional ByVal parName As String = Nothing, Optional ByVal parFilter As String = Nothing, Optional ByVal parOrder As String = Nothing, Optional ByVal parSelect As String = Nothing) As DataTable
            Return GetCodeDT("Select acdCode, acdName From codAccKind Where 1=1", "acdCode", parCode)
        End Function

        ''' <summary>Budget sources of the year.</summary>
        Public Shared Function GetBgtSourceDT(Optional ByVal parCode As String = Nothing, Optional ByVal parYear As Integer = 0, Optional ByVal parName As String = Nothing, Optional ByVal parFilter As String = Nothing, Optional ByVal parLevel As Integer = 0, Optional ByVal parKind As String = Nothing, Optional ByVal parDateStr As String = Nothing, Optional ByVal parOrder As String = Nothing, Optional ByVal parSelect As String = Nothing) As DataTable
            Return GetCodeDT("Select bsoCode, bsoName From codBgtSource Where codCodeVer=@Year", "bsoCode", parCode, New SqlParameter("@Year", parYear))
        End Function

        ''' <summary>Units, or the one unit parDepCode; with parDateStr only those not stopped by that date.</summary>
        Public Shared Function GetDepDT(Optional ByVal parKind As String = Nothing, Optional ByVal parDepCode As String = Nothing, Optional ByVal parName As String = Nothing, Optional ByVal parDateStr As String = Nothing, Optional ByVal parLevel As Integer = 0, Optional ByVal parFullName As Boolean = False, Optional ByVal parFilter As String = Nothing, Optional ByVal parOrder As String = Nothing) As DataTable
            Dim strSql As String = "Select dptCode, dptName From codDepartName Where 1=1"
            If parDateStr <> Nothing Then strSql &= " And (dptStopDate Is Null Or dptStopDate>@Date)"
            Return GetCodeDT(strSql, "dptCode", parDepCode, New SqlParameter("@Date", parDateStr & ""))
        End Function

        ''' <summary>Teams (accounts), or the one team parTeamCode.</summary>
        Public Shared Function GetTeamDT(Optional ByVal parKind As String = Nothing, Optional ByVal parTeamCode As String = Nothing, Optional ByVal parName As String = Nothing, Optional ByVal parDateStr As String = Nothing, Optional ByVal parFilter As String = Nothing, Optional ByVal parOrder As String = Nothing) As DataTable
            Return GetCodeDT("Select teaCode, teaName From codTeam Where 1=1", "teaCode", parTeamCode)
        End Function

        ''' <summary>The businesses of the year that the unit (every unit when none) runs, with the caller's select list over A (unit-business) and W (business).</summary>
        Public Shared Function GetCtrlDepBizDT(ByVal parSelect As String, ByVal parYear As Integer, Optional ByVal parDepCode As String = Nothing, Optional ByVal parBizCode As String = Nothing, Optional ByVal parFilter As String = Nothing, Optional ByVal parOrder As String = Nothing, Optional ByVal parCtrlFlag As String = Nothing) As DataTable
            Dim strSql As String = parSelect & " From codDepBiz A Join codBiz W On W.codCodeVer=A.codCodeVer And W.BizCode=A.dpzBizCode Where A.codCodeVer=@Year"
            If parDepCode <> Nothing Then strSql &= " And A.dpzDepCode=@DepCode"
            Return MsDbFun.GetDbTable(strSql & " Order By 1", {New SqlParameter("@Year", parYear), New SqlParameter("@DepCode", parDepCode & "")})
        End Function

        ''' <summary>The code table, or its one row parCode when that is given.</summary>
        Private Shared Function GetCodeDT(ByVal parSql As String, ByVal parCodeCol As String, ByVal parCode As String, ByVal ParamArray parParams() As SqlParameter) As DataTable
            If parCode <> Nothing Then parSql &= " And " & parCodeCol & "=@Code"
            Return MsDbFun.GetDbTable(parSql & " Order By 1", parParams.Concat({New SqlParameter("@Code", parCode & "")}).ToArray())
        End Function

    End Class
End Namespace
