''' <summary>
''' Checks discharge summary pages by fetching them through GetPage and looking for exact substrings
''' of their HTML. Expected text must therefore match the markup character for character, including
''' vbLf line breaks, doubled spaces and &amp;amp; for an ampersand. Summaries 9001 to 9004 cover
''' sections, titles, review periods, diets, diagnoses, multi-dose medicines, page scripts and the
''' doctor's text-selection setting. Summary 9007 makes the page fail, and the last test reads the
''' log entry that failure leaves.
''' </summary>
Public Class DischargeSummaryTests
    ''' <summary>
    ''' DoCode D91 also appears in the expected signature image address, which AjaxRequest serves.
    ''' </summary>
    Private Const P901 As String = SummaryUrl & "PT_NO=P901&IpNo=IP901&DsSlno=9001&DoCode=D91"

    <Fact>
    Public Sub ShowsEverySectionOfTheSummary()
        ' The checks cover the hospital header, department, doctors in both columns, patient
        ' details, findings, advice and the embedded lab and radiology sections. Values from the
        ' data appear HTML-encoded.
        AssertContainsAll(GetPage(P901), "City General Hospital", "12 Lake Road, Kochi<br/>Phone : 0484-2555000", ">DISCHARGE SUMMARY</th>",
            "DEPARTMENT OF CARDIOLOGY", "TblDoctor'", "Dr. Anita Rao MD, DM", "Dr. Leela Menon", "TblDoctorRight'", "Dr. Vikram Nair MS Ortho",
            "Ravi Kumar", "Male/66 Years", "W2-14", "Central", "14 &amp; 15 Temple Street", "28/11/2026 11:00:00 AM", "130 / 80 mm Hg", "72.5 Kg",
            "Final Diagnosis", "Old healed tuberculosis", "Cardiology OPD with reports", "Penicillin", "Surgery Details",
            "Chest pain for two hours", "Hypertensive for ten years", "Smoker", "Admitted with anterior wall MI", "Pulse 96, chest clear",
            "Cardiomegaly on chest X-ray", "05/12/2026 10:00:00 AM", "Explained the prognosis", "Surgical Details", "LAD block",
            "Thrombolysed; uneventful stay", "Thrombolysis and antiplatelets", "Stabilised before angiography", "No complications after angiography",
            "Single vessel disease", "Stable at discharge", "Advice on Discharge", "Ecosprin 75 (Aspirin)", " Once Daily", ">After food &amp; at bedtime<",
            "Other Advice on Discharge", ">Walking &amp; yoga<", "30 minutes a day", "Avoid strenuous work", "For Emergency Contact  : 0484-2555999",
            "12/12/2026 09:30:00 AM", "Review after 2 Weeks", "Diabetic Diet,5(gms) Salt,", "ECG: ST elevation V1-V4",
            "Prepared By</span><span style='font-weight: bold;font-size: 12px;'>Dr. Leela Menon", "Signed By</span> <span style='font-weight: bold;font-size: 12px;'>Dr. Anita Rao",
            "<img SRC='../AjaxRequest.aspx?ReqType=EMR-GetDocSignature&docode=D91'>", "Lab Results", "Haemoglobin", "Radiology Results", "Chest X-ray PA")
    End Sub

    <Fact>
    Public Sub WithoutSummarySaysNotFoundAndHidesPrint()
        ' DsSlno 0 with an admission that has no summary gives the not-found message and the
        ' script hiding the print tools.
        Dim strHtml As String = GetPage(SummaryUrl & "PT_NO=P999&IpNo=IP999&DsSlno=0")
        AssertContainsAll(strHtml, ">Previous Discharge Summary Not Found</div>", "$('#imgPrint,#DivPageToolBar').hide();")
    End Sub

    <Fact>
    Public Sub TitleIsDeathOrTreatmentSummary()
        Dim strDeath As String = GetPage(SummaryUrl & "PT_NO=P902&IpNo=IP902&DsSlno=9002")
        ' A death summary carries the cause and date of death and no review line. Summary 9003
        ' carries the treatment title instead.
        AssertContainsAll(strDeath, ">DEATH SUMMARY</th>", "Cause of death", "Cardiogenic shock", "Death Date", "03/11/2026 09:30:00 AM")
        Assert.DoesNotContain("Review after", strDeath)
        Assert.Contains(">TREATMENT SUMMARY</th>", GetPage(SummaryUrl & "PT_NO=P903&IpNo=IP903&DsSlno=9003"))
    End Sub

    <Fact>
    Public Sub ReviewAfterDaysOrMonthsAndTheOtherDiets()
        Dim strDays As String = GetPage(SummaryUrl & "PT_NO=P903&IpNo=IP903&DsSlno=9003")
        AssertContainsAll(strDays, "Review after 3 Days", ">Normal Diet, </td>")
        ' Diet parts are joined with commas, so a single diet still ends in a comma and a space.
        AssertContainsAll(GetPage(SummaryUrl & "PT_NO=P904&IpNo=IP904&DsSlno=9004"), "Review after 1 Months",
            ">CRF Diet,1800(C) Calories,40 Protein,2(meqv) Potassium,1.5(Ltrs) Fluids </td>")
    End Sub

    <Fact>
    Public Sub DiagnosisIsAListForInPatientsElseANumberedTable()
        Dim strList As String = GetPage(P901 & "&OPIP=IP")
        ' With OPIP=IP, diagnoses sit in an article, each later code after "? " and a line feed.
        ' Without it they form a numbered table with the code in bold.
        AssertContainsAll(strList, "<article>" & vbLf & "T91.0 - Acute myocardial infarction of anterior wall </b></article>", "<b>? " & vbLf & "T91.1 - Essential hypertension")
        Assert.DoesNotContain("Diagnosis Name", strList)
        AssertContainsAll(GetPage(P901), "Diagnosis Name", "<td class='TableData'>2</td>" & vbLf & "<td class='TableData'>Essential hypertension" & vbLf, "<b>T91.1</td>")
    End Sub

    <Fact>
    Public Sub MultiDoseMedicineShowsEachDoseOrItsQuantityWhenADoseIsZero()
        AssertContainsAll(GetPage(P901), "Metolar 25 (Metoprolol)", "> 2Tab</br>0.5Tab</br></td>", "> Morning  for 10 days</br>Night  for 20 days</br></td>")
        ' For summary 9004 the quantity cell holds a single 2Tab, while the timing cell still
        ' lists both doses.
        AssertContainsAll(GetPage(SummaryUrl & "PT_NO=P904&IpNo=IP904&DsSlno=9004"), "Shelcal (Calcium)", "> 2Tab</td>", "> Morning  for 30 days</br>Night  for 30 days</br></td>")
    End Sub

    <Fact>
    Public Sub PageScriptsPrintCloseAndOpenLabResults()
        Dim strHtml As String = GetPage(P901 & "&OPIP=IP&Popup=1&ViewType=IPV&AdmitDate=20/11/2026")
        ' The query values reappear inside the page's script strings. Popup=1 adds the ready
        ' script that hides the close button, which is absent without it.
        AssertContainsAll(strHtml, "javascript:window.print();", "RequestUrl = ""EMRPatientRecord.aspx?Pt_No="" + 'P901' + ""&ViewType="" + 'IPV';",
            "$(document).ready(function() {   $('#imgbtnclose').hide();});", "if ('1' == ""1"")",
            "RequestUrl = ""LabResults.aspx?Pt_No="" + 'P901' + ""&IpNo="" + 'IP901' + ""&DoCode="" + 'D91' + ""&AdmitDate="" + '20/11/2026' + ""&Page=Treatment&Fdate="" + '20/11/2026'")
        Assert.DoesNotContain("$('#imgbtnclose').hide();", GetPage(P901))
    End Sub

    <Fact>
    Public Sub DoctorsTextSelectionSetting()
        Dim strSelectable As String = GetPage(SummaryUrl & "PT_NO=P904&IpNo=IP904&DsSlno=9004&DoCode=D92")
        ' Doctor D92's setting yields the AddSelectClass script, the hidden value Y and a
        ' selectable style. The P901 page for D91 has N and no such script.
        AssertContainsAll(strSelectable, "$(document).ready(function() {   AddSelectClass();});", "id=""hdnDocSelEnable"" type=""hidden"" value=""Y""", "padding:4px;-webkit-user-select:text;'>")
        Dim strNotSelectable As String = GetPage(P901)
        Assert.Contains("id=""hdnDocSelEnable"" type=""hidden"" value=""N""", strNotSelectable)
        Assert.DoesNotContain("AddSelectClass();}", strNotSelectable)
    End Sub

    <Fact>
    Public Sub FailureIsWrittenToTheLogAndThePageAnswers()
        ' The log path is resolved two folders above the test binaries' folder, into
        ' src/App_Data/Logs.
        Dim strLog As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "src", "App_Data", "Logs", "EMR.log")
        ' Only text appended after the recorded length is read, so older log entries cannot
        ' satisfy the check. A missing file counts as length 0.
        Dim lngBefore As Long = If(IO.File.Exists(strLog), New IO.FileInfo(strLog).Length, 0)
        Assert.Contains("id=""frmDisSummary""", GetPage(SummaryUrl & "PT_NO=P907&IpNo=IP907&DsSlno=9007"))
        Using oReader As New IO.StreamReader(New IO.FileStream(strLog, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite))
            oReader.BaseStream.Seek(lngBefore, IO.SeekOrigin.Begin)
            Assert.Contains("Method : LoadDischargeSummary , Exception: There is no row at position 0. Exception Path : /EMR/IPDischargeSummary.aspx?PT_NO=P907", oReader.ReadToEnd())
        End Using
    End Sub
End Class
