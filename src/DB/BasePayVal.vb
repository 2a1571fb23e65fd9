Imports System.Data.Common
Imports System.Data.SqlClient
Imports ToolsFun

Namespace Global.DB.BaseSql.DAT
    ''' <summary>
    ''' Looks up voucher payment numbers for the automatic advance-payment flow.
    ''' </summary>
    Public Class BasePayVal
        ''' <summary>The voucher's temporary (automatic advance) payment number in that payment year; 0 when it has none.</summary>
        Public Shared Function GetAutoTmpPayNoVal(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcmNo1 As Integer, Optional ByVal parConn As DbConnection = Nothing, Optional ByVal parTrans As DbTransaction = Nothing, Optional ByVal parTimeout As Integer = -1) As Integer
            ' Max over the matching payments gives the highest flagged number. With no match, the
            ' & "" turns an empty result into text that Val reads as 0. A stored acmNo1 of null
            ' counts as 0, so pass 0 for a voucher without one.
            Return Val(MsDbFun.GetDbVal("Select Max(acpPayNo) From actPay Where acmYear=@acmYear And acmNo=@acmNo And acpPayYear=@acpPayYear And IsNull(acmNo1,0)=@acmNo1 And IsNull(acpAutoPrePayFlag,'0')='1'",
                {New SqlParameter("@acmYear", parAcmYear), New SqlParameter("@acmNo", parAcmNo), New SqlParameter("@acpPayYear", parAcpPayYear), New SqlParameter("@acmNo1", parAcmNo1)}, parConn, parTrans, parTimeout) & "")
        End Function
    End Class
End Namespace
