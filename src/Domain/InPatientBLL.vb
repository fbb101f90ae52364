Imports Datamate.Mediware.CAS.Core

Namespace Datamate.Mediware.CAS.Domain
    Public Class InPatientBLL
        Public Function GetPatientAdmissonsList(ByVal PtNo As String) As DataTable
            Return DataHelper.GetDataTable("SELECT * FROM inpatient WHERE pt_no = @p0 ORDER BY ipd_date DESC", PtNo)
        End Function

        'The admission with the patient's details and age at admission.
        Public Function GetInPatientInfo(ByVal IpNo As String) As DataTable
            ' age() runs from the birth date to the admission day (the ::date cast drops its
            ' time), so the age is as at admission. date_part splits the interval, e.g. 66 years 6
            ' mons 18 days into yearage 66, monthage 6, dayage 18. An admission with no patient
            ' row returns no row.
            Return DataHelper.GetDataTable("SELECT p.*, date_part('year', a.age)::int AS yearage, date_part('month', a.age)::int AS monthage, date_part('day', a.age)::int AS dayage, " &
                "i.ipd_date AS admitdate, i.bedno, i.ipd_disc AS dischargedate FROM inpatient i JOIN patient p ON p.pt_no = i.pt_no, " &
                "LATERAL (SELECT age(i.ipd_date::date, p.ptd_dob) AS age) a WHERE i.ip_no = @p0", IpNo)
        End Function
    End Class
End Namespace
