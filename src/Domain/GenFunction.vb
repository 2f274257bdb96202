Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Web.Hosting

Namespace Cylaza.Mediware.CAS.Domain
    Public Class GenFunction
        Private Shared ReadOnly LogLock As New Object

        ''' <summary>Appends the message and the exception to the log file of the LogFile setting.</summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, Optional ByVal formName As String = "", Optional ByVal userCode As String = "")
            Dim logFile As String = HostingEnvironment.MapPath(ConfigurationManager.AppSettings("LogFile"))
            SyncLock LogLock
                Directory.CreateDirectory(Path.GetDirectoryName(logFile))
                File.AppendAllText(logFile, String.Join(" ", Date.Now.ToString("yyyy-MM-dd HH:mm:ss"), message, formName, userCode).TrimEnd() & Environment.NewLine & ex.ToString() & Environment.NewLine)
            End SyncLock
        End Sub

        ''' <summary>Parses text exactly in format; leaves value as it is when the text is empty or does not fit.</summary>
        Public Sub ConvertToDate(ByVal text As String, ByRef value As DateTime, ByVal format As String)
            Dim parsed As DateTime
            If DateTime.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) Then value = parsed
        End Sub

        Public Function GetDateString(ByVal value As Object, ByVal format As String) As String
            Return CDate(value).ToString(format, CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
