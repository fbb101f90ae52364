'The running site (start.sh) as a browser sees it; the rows it shows are those of tests/sample.sql.
Public Module Site
    Public Const BaseUrl As String = "http://127.0.0.1:8080"
    Public Const SummaryUrl As String = "/EMR/IPDischargeSummary.aspx?"

    'Opens the address, which sends the browser to sign in, signs in as the user, and returns the page that the browser comes back to.
    Public Function GetPage(ByVal Url As String, Optional ByVal UserCode As String = "U91", Optional ByVal UserName As String = "DOC") As String
        Using oClient As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
            Dim oSignIn As HttpResponseMessage = oClient.GetAsync(BaseUrl & Url).Result
            Dim oForm As New FormUrlEncodedContent(New Dictionary(Of String, String) From {{"HoCode", "H91"}, {"UserCode", UserCode}, {"UserName", UserName}})
            Return oClient.PostAsync(oSignIn.RequestMessage.RequestUri, oForm).Result.Content.ReadAsStringAsync().Result
        End Using
    End Function

    Public Sub AssertContainsAll(ByVal Html As String, ByVal ParamArray Expected() As String)
        For Each strExpected As String In Expected
            Assert.Contains(strExpected, Html)
        Next
    End Sub
End Module
