' Stand-in for the hospital system's sign-in service, which is outside this code.
' It puts the user name it is given into the session and sends the browser back to
' the address it carried. No passwords, no user table.
Public Class SignIn
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

    Public Sub ProcessRequest(ByVal Ctx As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim ReturnUrl As String = Ctx.Request("ReturnUrl")
        If String.IsNullOrEmpty(Ctx.Request("UserName")) Then
            Ctx.Response.Write("<form method='get'>User name <input name='UserName'/><input type='hidden' name='ReturnUrl' value='" &
                HttpUtility.HtmlAttributeEncode(ReturnUrl) & "'/> <input type='submit' value='Sign in'/></form>")
        Else
            Ctx.Session(Cylaza.Sysatro.CAS.Core.GenFunction.SessionUserKey) = Ctx.Request("UserName")
            Ctx.Response.Redirect(ReturnUrl)
        End If
    End Sub

End Class
