' Stand-in for the InformationSecurityDefenseFramework20 library (an outside XSS-defence package
' that is not available here). Its encoding call hands on to HttpUtility.HtmlEncode.
Namespace InformationSecurityDefenseFramework20
    Public Class Defense_XSS_Net20
        Public Shared Function XSSHtmlEncode_20(ByVal text As String, ByVal level As Integer) As String
            Return System.Web.HttpUtility.HtmlEncode(text)
        End Function
    End Class
End Namespace
