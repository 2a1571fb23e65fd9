' Stand-in for the main system's sign-in, which is not part of these pages: it puts the signed-in
' user's name, number, unit, working year (ROC) and month into the session, as the main system does,
' and returns to the page asked for. A GET without a user shows a plain form.
Imports System.Web
Imports System.Web.SessionState

Namespace MainSystemStandIn
    Public Class SignInHandler
        Implements IHttpHandler, IRequiresSessionState

        Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
            Get
                Return True
            End Get
        End Property

        Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
            Dim req As HttpRequest = context.Request
            Dim strReturn As String = If(req("ReturnUrl"), "")
            If req("UserName") & "" = "" Then
                Dim enc As Func(Of String, String) = AddressOf HttpUtility.HtmlAttributeEncode
                context.Response.ContentType = "text/html"
                context.Response.Write("<!DOCTYPE html><html><head><meta charset=""utf-8"" /><title>Sign in</title></head><body><form method=""post"">" &
                    "<input type=""hidden"" name=""ReturnUrl"" value=""" & enc(strReturn) & """ />" &
                    "User <input name=""UserName"" /> No <input name=""UserNo"" /> Unit <input name=""UnitNo"" />" &
                    " Year <input name=""Year"" value=""" & (Date.Today.Year - 1911) & """ /> Month <input name=""Month"" value=""" & Date.Today.Month & """ />" &
                    " <input type=""submit"" value=""Sign in"" /></form></body></html>")
                Return
            End If
            Dim session As HttpSessionState = context.Session
            session("Default_UserName") = req("UserName")
            session("Default_UserNo") = req("UserNo")
            session("Default_UnitNo") = req("UnitNo")
            session("Default_Year") = CInt(Val(If(req("Year"), (Date.Today.Year - 1911).ToString())))
            session("Default_Month") = CInt(Val(If(req("Month"), Date.Today.Month.ToString())))
            If strReturn.StartsWith("/") Then context.Response.Redirect(strReturn)
            context.Response.Write("Signed in as " & HttpUtility.HtmlEncode(req("UserName")) & ".")
        End Sub
    End Class
End Namespace
