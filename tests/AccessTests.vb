''' <summary>
''' Checks who may open summary 9005 of patient P905. GetPage with its defaults gets the no-rights
''' message and the script hiding #divTools1, without the summary text. GetPage with U92, or with
''' U91 plus NORTENIX or SUPERVISOR, shows the text. A plain HttpClient without a session lands on
''' /Login.aspx with its UserCode field, while GetPage still gets the no-rights page.
''' </summary>
Public Class AccessTests
    Private Const P905 As String = SummaryUrl & "PT_NO=P905&IpNo=IP905&DsSlno=9005"

    <Fact>
    Public Sub AdmissionBeforeTheAccessDateNeedsARight()
        Dim strHtml As String = GetPage(P905)
        AssertContainsAll(strHtml, "<div class='cssNoContent'>No Rights to access Discharge summary</div>", "$('#divTools1').hide();")
        Assert.DoesNotContain("Course of the old admission", strHtml)
    End Sub

    <Fact>
    Public Sub MenuRightNortenixOrSupervisorMayAccess()
        Assert.Contains("Course of the old admission", GetPage(P905, "U92"))
        Assert.Contains("Course of the old admission", GetPage(P905, "U91", "NORTENIX"))
        Assert.Contains("Course of the old admission", GetPage(P905, "U91", "SUPERVISOR"))
    End Sub

    <Fact>
    Public Sub WithoutSessionTheBrowserSignsInFirst()
        Using oClient As New HttpClient()
            Dim oResponse As HttpResponseMessage = oClient.GetAsync(BaseUrl & P905).Result
            Assert.Equal("/Login.aspx", oResponse.RequestMessage.RequestUri.AbsolutePath)
            Assert.Contains("name='UserCode'", oResponse.Content.ReadAsStringAsync().Result)
        End Using
        Assert.Contains("No Rights to access Discharge summary", GetPage(P905))
    End Sub
End Class
