''' <summary>
''' Shared helpers for the web pages. Dates are formatted and parsed against one exact pattern in
''' the invariant culture. Client script is registered on a page, and exceptions are appended to a
''' log file under the application root.
''' </summary>
Public Class GenFunction
    Public Function GetDateString(value As Date, format As String) As String
        Return value.ToString(format, CultureInfo.InvariantCulture)
    End Function

    Public Function ConvertToDate(text As String, ByRef value As Date, format As String) As Boolean
        ' On failure it returns False and value becomes Date.MinValue, which GetMedBillList takes
        ' as no bound.
        Return Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
    End Function

    Public Sub RunScript(page As Page, script As String, addScriptTag As Boolean)
        If addScriptTag Then script = "$(document).ready(function() {   " & script & "});"
        ' A fresh GUID key keeps each call a separate block, even for the same script twice, and
        ' True makes the script tags.
        ScriptManager.RegisterClientScriptBlock(page, page.GetType(), Guid.NewGuid().ToString(), script, True)
    End Sub

    Public Sub AddToLogFile(message As String, ex As Exception, text1 As String, text2 As String)
        Dim logFile As String = Path.Combine(HttpRuntime.AppDomainAppPath, ConfigurationManager.AppSettings("LogFile"))
        Directory.CreateDirectory(Path.GetDirectoryName(logFile))
        File.AppendAllText(logFile, Date.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & " " & message & " " & text1 & " " & text2 & Environment.NewLine & ex.ToString() & Environment.NewLine)
    End Sub
End Class
