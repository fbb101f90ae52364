Imports Datamate.Mediware.CAS.Core

Namespace Datamate.Mediware.CAS.Domain
    Public Class DischargeSummaryBLL
        'The patient's discharges with their summaries, newest first; TopCount 0: all of them.
        Public Function GetDischargeDate(ByVal PtNo As String, ByVal TopCount As Integer) As DataTable
            ' NULLIF turns TopCount 0 into LIMIT NULL, which PostgreSQL reads as no limit, while
            ' TopCount 3 keeps the three newest. Only discharged admissions appear, and the LEFT
            ' JOINs keep a row whose doctor or hospital is missing, with a NULL name.
            Return DataHelper.GetDataTable("SELECT s.ip_no, s.do_code, i.ipd_date, i.ipd_disc, s.tr_slno, s.cv_slno, s.ds_slno, d.doc_name, h.hospitalname AS mhc_desc " &
                "FROM discharge_summary s JOIN inpatient i ON i.ip_no = s.ip_no LEFT JOIN doctor d ON d.docode = s.do_code LEFT JOIN hospital h ON h.mh_code = s.dsc_mhcode " &
                "WHERE s.pt_no = @p0 AND i.ipd_disc IS NOT NULL ORDER BY i.ipd_disc DESC, s.ds_slno DESC LIMIT NULLIF(@p1, 0)", PtNo, TopCount)
        End Function
    End Class
End Namespace
