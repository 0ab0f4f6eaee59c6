Imports System.Globalization
Imports System.IO
Imports System.Web

Namespace Cylaza.Sysatro.CAS.Core

    ' Common helpers for dates and the site's error log.
    Public Class GenFunction

        ' Formats a date value. An empty (DBNull) value, such as a bag not yet processed, gives "".
        Public Function GetDateString(ByVal objDate As Object, ByVal strFormat As String) As String
            If IsDBNull(objDate) Then Return ""
            Return CDate(objDate).ToString(strFormat, CultureInfo.InvariantCulture)
        End Function

        ' Parses strDate exactly in strFormat. On text that does not parse, dDate is left as it was.
        Public Sub ConvertToDate(ByVal strDate As String, ByRef dDate As DateTime, ByVal strFormat As String)
            Dim dParsed As DateTime
            If DateTime.TryParseExact(strDate, strFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, dParsed) Then
                dDate = dParsed
            End If
        End Sub

        ' Appends the message and the exception to ErrorLog.txt under the application path.
        Public Sub AddToLogFile(ByVal strMessage As String, ByVal ex As Exception)
            Dim strLogPath As String = Path.Combine(HttpRuntime.AppDomainAppPath, "ErrorLog.txt")
            File.AppendAllText(strLogPath, DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") & " " & strMessage & Environment.NewLine & ex.ToString & Environment.NewLine)
        End Sub

    End Class

End Namespace
