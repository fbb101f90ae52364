Imports Datamate.Mediware.CAS.Core

Namespace Datamate.Mediware.CAS.Domain
    Public Class IpDiagnosisBLL
        'The diagnoses of the consultation OpnKey or, OpnKey 0, of all the patient's consultations with the doctor.
        Public Function LoadDiagnosis(ByVal PtNo As String, ByVal OpnKey As Integer, ByVal VisitDate As Object, ByVal DoCode As String, ByVal DiagnosisType As String, ByVal CallFrom As String) As DataTable
            ' Diagnoses reach the patient and the doctor through ip_consultation. OpnKey 0 makes
            ' @p2 = 0 true and returns every such diagnosis, ordered by consultation key (newest
            ' first), then icd_level, then latest visit. A code missing from icd_master is
            ' dropped.
            Return DataHelper.GetDataTable("SELECT d.opn_key, d.icd_level, d.vsd_date, d.icd_type, d.icd_code, i.icd_desc FROM ip_diagnosis d " &
                "JOIN icd_master i ON i.icd_code = d.icd_code JOIN ip_consultation c ON c.opn_key = d.opn_key " &
                "WHERE c.pt_no = @p0 AND c.do_code = @p1 AND (@p2 = 0 OR d.opn_key = @p2) ORDER BY d.opn_key DESC, d.icd_level, d.vsd_date DESC", PtNo, DoCode, OpnKey)
        End Function
    End Class
End Namespace
