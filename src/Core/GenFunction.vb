Namespace Cylaza.Mediware.CAS.Core
    Public Class GenFunction
        ' Appends a line to the log file whose path Web.config's appSetting LogFile names.
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal userName As String, ByVal pageName As String)
            ' MapPath resolves the app-relative setting to a disk path, so this needs a current
            ' HttpContext, that is, a request being served.
            Dim logFile As String = System.Web.HttpContext.Current.Server.MapPath(System.Configuration.ConfigurationManager.AppSettings("LogFile"))
            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(logFile))
            ' Writes one header line of timestamp, user, page and message, then ex.ToString() with
            ' its stack trace; ex must not be Nothing.
            System.IO.File.AppendAllText(logFile, Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + userName + " " + pageName + " " + message + vbCrLf + ex.ToString() + vbCrLf)
        End Sub

        Public Function GetDateString(ByVal value As Object, ByVal format As String) As String
            ' CDate reads strings by the current culture.
            Return CDate(value).ToString(format)
        End Function
    End Class
End Namespace
