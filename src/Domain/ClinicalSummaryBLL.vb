Imports Datamate.Mediware.CAS.Core

Namespace Datamate.Mediware.CAS.Domain
    Public Class ClinicalSummaryBLL
        'The sections of the pre-discharge summary: each one's column of ip_clinical_summary and its heading.
        Public Function ClinicalSummaryTemplate() As DataTable
            Return DataHelper.GetDataTable("SELECT dtc_predisdbcoulmnname, dtc_displaydesc FROM clinical_summary_template ORDER BY dtc_order")
        End Function

        'The doctor's newest clinical summary of the admission, of the consultation OpnKey where one is given.
        Public Function GetClinicalSummary(ByVal IpNo As String, ByVal DoCode As String, ByVal PtNo As String, ByVal SpecName As String, ByVal OpnKey As String) As DataTable
            Return DataHelper.GetDataTable("SELECT * FROM ip_clinical_summary WHERE ip_no = @p0 AND do_code = @p1 AND pt_no = @p2 AND (@p3 = 0 OR opn_key = @p3) " &
                "ORDER BY cs_slno DESC LIMIT 1", IpNo, DoCode, PtNo, CInt(Val(OpnKey)))
        End Function

        'The admission's operations.
        Public Function GetSurgeryDetails(ByVal IpNo As String, ByVal PtNo As String, ByVal DoCode As String, ByVal OtType As String, ByVal OtDate As Date) As DataTable
            Return DataHelper.GetDataTable("SELECT o.* FROM ot_surgery o JOIN inpatient i ON i.ip_no = o.ip_no WHERE o.ip_no = @p0 AND i.pt_no = @p1 ORDER BY o.ot_date", IpNo, PtNo)
        End Function
    End Class
End Namespace
