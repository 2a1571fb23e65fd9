Namespace Global.ToolsFun
    Public Class WebMsgFun
        ''' <summary>Shows the message as an alert on the page being answered.</summary>
        Public Shared Sub Show(ByVal parMsg As String)
            HttpContext.Current.Response.Write("<script type=""text/javascript"">alert('" & HttpUtility.JavaScriptStringEncode(parMsg) & "');</script>")
        End Sub
    End Class
End Namespace
