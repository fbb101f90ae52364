''' <summary>
''' Checks two pages of the running site: that the lab results page shows results only within the
''' given date range, and that the doctor signature request returns an image body matching a fixed
''' byte string.
''' </summary>
Public Class LabAndSignatureTests
    <Fact>
    Public Sub LabResultsPageShowsResultsBetweenTheDates()
        ' Fdate and Tdate bound the range, and the Haemoglobin reading at 22/11/2026 08:00 falls
        ' inside it.
        Dim strHtml As String = GetPage("/EMR/LabResults.aspx?Pt_No=P901&IpNo=IP901&DoCode=D91&AdmitDate=20/11/2026&Page=Treatment&Fdate=20/11/2026&Tdate=28/11/2026")
        AssertContainsAll(strHtml, "22/11/2026 08:00", "Haemoglobin", "13.2")
        Assert.DoesNotContain("Serum Sodium", strHtml)
    End Sub

    <Fact>
    Public Sub SignatureAddressReturnsTheStoredImage()
        Using oClient As New HttpClient()
            ' This uses a plain client with no sign-in step, unlike GetPage.
            Dim oResponse As HttpResponseMessage = oClient.GetAsync(BaseUrl & "/AjaxRequest.aspx?ReqType=EMR-GetDocSignature&docode=D91").Result
            Assert.Equal("image/png", oResponse.Content.Headers.ContentType.MediaType)
            ' BitConverter yields dash-separated uppercase pairs, so stripping dashes and lowering
            ' case gives the same form as the expected hex, and the whole body must then match
            ' byte for byte.
            Assert.Equal("89504e470d0a1a0a0000000d494844520000003c000000140803000000e6ddae1b00000006504c5445fcfcfc3a3a3a4c1a13630000002b4944415438cb6360180574008c8c8c646b24472799dac0fac8b58fdeeea4b7ffc8b18fa288274fe3c803006966002d731309330000000049454e44ae426082",
                BitConverter.ToString(oResponse.Content.ReadAsByteArrayAsync().Result).Replace("-", "").ToLower())
        End Using
    End Sub
End Class
