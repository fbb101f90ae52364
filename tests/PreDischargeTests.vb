''' <summary>
''' Tests the pre-discharge summary, which is the discharge summary page called with
''' CallFrom=PreDischargeSummary for doctor D91. One case builds it from a named consultation and
''' checks its diagnoses, history, findings, allergies, medicines, advice and investigations. The
''' other case omits OpnKey and checks the fallback to earlier consultations and the dropping of
''' empty sections.
''' </summary>
Public Class PreDischargeTests
    ''' <summary>
    ''' The trailing &amp; lets each test append patient parameters directly.
    ''' </summary>
    Private Const PreDischargeUrl As String = SummaryUrl & "CallFrom=PreDischargeSummary&DoCode=D91&CvSlno=1&"

    <Fact>
    Public Sub BuildsTheSummaryFromTheCurrentConsultation()
        Dim strHtml As String = GetPage(PreDischargeUrl & "IPNo=IP910&pt_no=P910&OpnKey=9102")
        ' Fragments such as the vbLf-joined table cells, the &amp; entity and the script that
        ' hides divTools1 must match exactly, whitespace included.
        AssertContainsAll(strHtml, "PRE - DISCHARGE SUMMARY", "DEPARTMENT OF CARDIOLOGY", "In Patient", "T91.0 - Acute myocardial infarction of anterior wall",
            "<b>? " & vbLf & "T91.1 - Essential hypertension", "Dyslipidaemia", "History of present illness", "Breathlessness on exertion",
            "Bilateral basal crepitations", "Improved with diuretics", "Pacemaker implantation", "Sick sinus syndrome",
            "<td class='TableData'>1</td>" & vbLf & "<td class='TableData'> Sulpha Drugs</td>", "Ecosprin 75 (Aspirin)", ">After food &amp; water<", "Walk daily", "Lipid profile after a month",
            "Troponin I", "Echocardiogram", "$(document).ready(function() {   $('#divTools1').hide();});")
        Assert.DoesNotContain("Atorva", strHtml)
    End Sub

    <Fact>
    Public Sub FallsBackToEarlierConsultationsAndLeavesOutEmptySections()
        ' With no OpnKey, the diagnosis and medicine must come from earlier consultations.
        Dim strHtml As String = GetPage(PreDischargeUrl & "IPNo=IP911&pt_no=P911")
        AssertContainsAll(strHtml, "T91.3 - Fracture of neck of femur", "Glycomet 500 (Metformin)")
        Assert.DoesNotContain("T91.2", strHtml)
        ' This reuses the first test's patient to show that a section with no content gets no
        ' heading at all.
        Assert.DoesNotContain("Past medical history", GetPage(PreDischargeUrl & "IPNo=IP910&pt_no=P910&OpnKey=9102"))
    End Sub
End Class
