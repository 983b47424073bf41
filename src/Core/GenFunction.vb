Imports System.Configuration
Imports System.Web.Hosting

Namespace Cylaza.Sysatro.CAS.Core
    Public Class GenFunction
        ''' <summary>Appends a line with the time, the message and the exception to the log file that the setting LogFile names.</summary>
        Public Sub AddToLogFile(ByVal Message As String, ByVal ex As Exception, ByVal UserCode As String, ByVal FormName As String)
            IO.File.AppendAllText(HostingEnvironment.MapPath(ConfigurationManager.AppSettings("LogFile")),
                DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " | " & Message & " | " & ex.ToString() & " | " & UserCode & " " & FormName & Environment.NewLine)
        End Sub
    End Class
End Namespace
