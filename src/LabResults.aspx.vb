Imports Datamate.Mediware.CAS.Domain
Imports Datamate.Mediware.CAS.Core

'The patient's lab results from Fdate to Tdate (LabResults.aspx, mapped in web.config): the page that the discharge summary opens.
Public Class EMR_LabResults
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Writes the whole page as one HTML string and adds it as a single LiteralControl, so it
    ''' renders exactly as built.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim objGenFunctions As New GenFunction
        Dim sHtml As New System.Text.StringBuilder("")
        Dim strResults As String
        ' Runs before any output or query: a signed-out browser is redirected and the request ends
        ' here.
        objGenFunctions.CheckSession()
        sHtml.AppendLine("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">")
        sHtml.AppendLine("<html xmlns=""http://www.w3.org/1999/xhtml""><head><title>Lab Results</title></head><body>")
        sHtml.AppendLine("<div id='divLabResults'>")
        Try
            ' Fdate and Tdate pass through unchanged, so a blank one leaves that end of the range
            ' open. The other arguments are fixed.
            strResults = New LabResultBLL().LoadLabResult(Request("DoCode"), Request("Pt_No"), "", Request("IpNo"), Request("Fdate"), Request("Tdate"), "", "", "", "", "", "", "", "",
                                                          Request("Page"), "", "", "", "", "N", False, False, "", "", "", "N")
            If strResults <> "" Then
                sHtml.AppendLine(strResults)
            Else
                sHtml.AppendLine("<div class='cssNoContent'>Lab Results Not Found</div>")
            End If
        Catch ex As Exception
            ' A failure, such as a date not in dd/MM/yyyy, is logged. The page still closes its
            ' div and body, so the browser gets an empty section instead of an error page.
            objGenFunctions.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        sHtml.AppendLine("</div></body></html>")
        Controls.Add(New System.Web.UI.LiteralControl(sHtml.ToString()))
    End Sub
End Class
