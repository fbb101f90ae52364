Namespace Datamate.Mediware.CAS.Core
    Public Class GenFunction

        'Sends a browser that has no signed-in user to the sign-in page, which brings it back to this address.
        Public Sub CheckSession()
            If HttpContext.Current.Session("UserCode") Is Nothing Then
                ' Response.Redirect ends the request here, so nothing after the caller's
                ' CheckSession runs for a signed-out browser. RawUrl keeps the query string for
                ' the way back.
                HttpContext.Current.Response.Redirect("~/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(HttpContext.Current.Request.RawUrl))
            End If
        End Sub

        Public Sub RunScript(ByVal oPage As System.Web.UI.Page, ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
            If addScriptTag Then
                ' addScriptTag only defers the script to jQuery's document ready.
                ' RegisterClientScriptBlock adds the script element itself either way.
                Script = "$(document).ready(function() {   " & Script & "});"
            End If
            ' A block whose type and key are already registered is not added again. The key
            ' therefore mixes the time to the second with a random number, so several scripts of
            ' one request all run.
            oPage.ClientScript.RegisterClientScriptBlock(oPage.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
        End Sub

        'Appends the message and the exception to the log file named by the setting LogFile.
        Public Sub AddToLogFile(ByVal Message As String, ByVal ex As Exception, ByVal ModuleName As String, ByVal UserCode As String)
            Dim strPath As String = HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("LogFile"))
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(strPath))
            IO.File.AppendAllText(strPath, DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") & " " & Message & vbCrLf & ex.ToString() & vbCrLf)
        End Sub

        Public Function GetGender(ByVal Sex As String) As String
            ' Trimming and upper case let "m " or "f" match. Any other value, even a blank one, is
            ' returned as passed, untrimmed.
            Select Case Sex.Trim().ToUpper()
                Case "M"
                    Return "Male"
                Case "F"
                    Return "Female"
                Case Else
                    Return Sex
            End Select
        End Function

        Public Function GetDateString(ByVal dDate As Date, ByVal Format As String) As String
            Return dDate.ToString(Format, System.Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
