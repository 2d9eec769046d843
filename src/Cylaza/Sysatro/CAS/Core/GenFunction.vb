Imports System.Globalization

Namespace Cylaza.Sysatro.CAS.Core

    Public Class GenFunction

        ' The session key that holds the signed-in user.
        Public Const SessionUserKey As String = "UserName"

        ' Sends a browser with no signed-in user to the sign-in page, which brings it back here.
        Public Sub CheckSession()
            Dim Ctx As HttpContext = HttpContext.Current
            If Ctx.Session(SessionUserKey) Is Nothing Then
                Ctx.Response.Redirect(ConfigurationManager.AppSettings("SignInUrl") & "?ReturnUrl=" & HttpUtility.UrlEncode(Ctx.Request.RawUrl))
            End If
        End Sub

        Public Function GetDateString(ByVal DtDate As DateTime, ByVal StrFormat As String) As String
            Return DtDate.ToString(StrFormat, CultureInfo.InvariantCulture)
        End Function

        Public Sub AddToLogFile(ByVal StrText As String, ByVal ex As Exception, ByVal StrInfo1 As String, ByVal StrInfo2 As String)
            Dim objLog As New AppSettings
            objLog.SaveTextToFile(StrText, ex, StrInfo1, StrInfo2)
        End Sub

    End Class

End Namespace
