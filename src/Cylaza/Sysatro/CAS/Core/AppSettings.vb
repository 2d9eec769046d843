Imports System.IO

Namespace Cylaza.Sysatro.CAS.Core

    Public Class AppSettings

        ' Appends a dated line, and the exception where one is given, to the log file named in Web.config.
        Public Sub SaveTextToFile(ByVal StrText As String, ByVal ex As Exception, ByVal StrInfo1 As String, ByVal StrInfo2 As String)
            Dim StrPath As String = Hosting.HostingEnvironment.MapPath(ConfigurationManager.AppSettings("LogFile"))
            Directory.CreateDirectory(Path.GetDirectoryName(StrPath))
            File.AppendAllText(StrPath, DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") & " " & StrText & If(ex Is Nothing, "", " " & ex.ToString()) & Environment.NewLine)
        End Sub

    End Class

End Namespace
