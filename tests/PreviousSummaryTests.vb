''' <summary>
''' Tests the previous discharge summary pages for patient P906: the PrvDisSum list of discharges
''' and the PrvDisSumD view of the one chosen.
''' </summary>
Public Class PreviousSummaryTests
    <Fact>
    Public Sub ListsDischargesNewestActiveAndShowsTheChosenOne()
        Dim strList As String = GetPage(SummaryUrl & "CallFrom=PrvDisSum&Pt_No=P906")
        ' The newest discharge, IP906B, must carry the MenuActive class, and its summary must show
        ' alongside the list.
        AssertContainsAll(strList, "<li class='MenuActive'  data-ipno=IP906B data-docode=D91 data-admdate=01/10/2026 data-disdate=05/10/2026 data-trslno= data-cvslno= data-dsslno=9062>",
            "<span class='DClass'>05/10/2026</span> <span class='DDClass'>Dr. Anita Rao</span><span class='MHClass'>Hospital/Clinic : City General Hospital</span>",
            "<li  data-ipno=IP906A", "<span class='DClass'>10/03/2025</span> <span class='DDClass'>Dr. Vikram Nair</span><span class='MHClass'>Hospital/Clinic : Riverside Clinic</span>",
            "$('#DivPageToolBar').show();", "Course of the second admission")
        ' Choosing IP906A by DsSlno must show only that admission, along with a script that
        ' matches list items on the given discharge date.
        Dim strChosen As String = GetPage(SummaryUrl & "CallFrom=PrvDisSumD&Pt_No=P906&IpNo=IP906A&DsSlno=9061&Disdate=10/03/2025")
        AssertContainsAll(strChosen, "Course of the first admission", "Riverside Clinic</th>", "DEPARTMENT OF ORTHOPAEDIC SURGERY AND TRAUMATOLOGY",
            "if ($(this).attr('data-disdate') == '10/03/2025')")
        Assert.DoesNotContain("Course of the second admission", strChosen)
        ' IP906C has no hospital code, yet the page must still show City General Hospital and the
        ' cardiology department.
        Dim strNoHospital As String = GetPage(SummaryUrl & "CallFrom=PrvDisSumD&Pt_No=P906&IpNo=IP906C&DsSlno=9063&Disdate=05/01/2024")
        AssertContainsAll(strNoHospital, "Course of the admission without a hospital code", "City General Hospital</th>", "DEPARTMENT OF CARDIOLOGY")
    End Sub
End Class
