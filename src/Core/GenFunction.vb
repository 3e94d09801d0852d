Namespace Cylaza.Mediware.CAS.Core
    Public Class GenFunction
        ''' <summary>
        ''' Only text that matches format exactly, under the invariant culture, parses; "31/02/2003"
        ''' with "dd/MM/yyyy" returns False, and on failure TryParseExact overwrites the caller's
        ''' variable with Date.MinValue.
        ''' </summary>
        Public Function ConvertToDate(ByVal text As String, ByRef result As Date, ByVal format As String) As Boolean
            Return Date.TryParseExact(text, format, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, result)
        End Function

        ''' <summary>Appends one line to App_Data/ErrorLog.txt: time, message, exception and the two strings.</summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal a As String, ByVal b As String)
            ' Fields are separated by tabs, and the exception text loses its CR characters while
            ' each LF becomes a space, so one call always writes exactly one line; ex.ToString()
            ' is called, so ex has to be an actual exception.
            Dim line As String = String.Join(vbTab, Now.ToString("yyyy-MM-dd HH:mm:ss"), message, ex.ToString().Replace(vbCr, "").Replace(vbLf, " "), a, b)
            ' The path is rooted at the application folder rather than the process's current
            ' directory, and AppendAllText creates ErrorLog.txt when it is absent.
            IO.File.AppendAllText(IO.Path.Combine(Web.HttpRuntime.AppDomainAppPath, "App_Data", "ErrorLog.txt"), line & vbLf)
        End Sub

        ''' <summary>Ends the request with 401 "Session expired" when it has no session state.</summary>
        Public Sub CheckSession()
            Dim context As Web.HttpContext = Web.HttpContext.Current
            If context.Session Is Nothing Then
                context.Response.StatusCode = 401
                context.Response.StatusDescription = "Session expired"
                ' Response.End stops the rest of the request by throwing ThreadAbortException, so
                ' code after a CheckSession call runs only when a session exists.
                context.Response.End()
            End If
        End Sub
    End Class
End Namespace
