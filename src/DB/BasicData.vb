Imports System.Configuration

Namespace Global.DB.LSBAct.DAT
    Public Class BasicData
        ''' <summary>
        ''' Without a signed-in user (the main system puts the user's name into the session at sign-in),
        ''' sends the browser to the main system's sign-in page (the "SignInUrl" setting), which returns
        ''' to this page afterwards; the page goes no further.
        ''' </summary>
        Public Shared Sub CheckSession(ByVal parPage As Page, ByVal parUserName As Object, ByVal parMode As Integer)
            If parUserName & "" <> "" Then Return
            parPage.Response.Redirect(VirtualPathUtility.ToAbsolute(ConfigurationManager.AppSettings("SignInUrl")) & "?ReturnUrl=" & HttpUtility.UrlEncode(parPage.Request.RawUrl))
        End Sub
    End Class
End Namespace
