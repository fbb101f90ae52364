' Stand-in for the EMR's sign-in, a service that this project does not hold (/Login.aspx, mapped in web.config).
' It checks no password: it takes the user's HoCode, UserCode and UserName, puts them into the session,
' and returns the browser to the page it came from (ReturnUrl).
Public Class SignInStub
    Implements IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        If context.Request.HttpMethod = "POST" AndAlso context.Request.Form("UserCode") <> "" Then
            context.Session("HoCode") = context.Request.Form("HoCode")
            context.Session("UserCode") = context.Request.Form("UserCode")
            context.Session("UserName") = context.Request.Form("UserName")
            context.Response.Redirect(context.Request.QueryString("ReturnUrl"))
        Else
            context.Response.Write("<html><body><form method='post'>HoCode <input name='HoCode' /> UserCode <input name='UserCode' /> " &
                "UserName <input name='UserName' /> <input type='submit' value='Sign in' /></form></body></html>")
        End If
    End Sub
End Class
