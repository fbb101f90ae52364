Imports Datamate.Mediware.CAS.Core

Namespace Datamate.Mediware.CAS.Domain
    Public Class IPDischargeBLL
        'The patient's summary DsSlno or, DsSlno 0, the newest of the admission IpNo; with the admission date and the names of its doctors.
        Public Function GetDischargeSummary(ByVal PtNo As String, ByVal IpNo As String, ByVal DsSlno As Long, ByVal IsEditMode As Boolean) As DataTable
            ' DsSlno 9001 selects that summary whatever IpNo is, as long as it belongs to PtNo;
            ' DsSlno 0 selects the admission's highest ds_slno. The inner join drops a summary
            ' without an inpatient row. The three LEFT JOINs give NULL names for unset doctor
            ' codes instead of losing the row.
            Return DataHelper.GetDataTable("SELECT s.*, i.ipd_date, p.doc_name AS prepareddrname, g.doc_name AS signeddrname, a.doc_name AS approveddrname " &
                "FROM discharge_summary s JOIN inpatient i ON i.ip_no = s.ip_no LEFT JOIN doctor p ON p.docode = s.prepared_code " &
                "LEFT JOIN doctor g ON g.docode = s.signed_code LEFT JOIN doctor a ON a.docode = s.approvedcode " &
                "WHERE s.pt_no = @p0 AND (s.ds_slno = @p1 OR (@p1 = 0 AND s.ip_no = @p2)) ORDER BY s.ds_slno DESC LIMIT 1", PtNo, DsSlno, IpNo)
        End Function

        'The summary's doctors in its LEFT and RIGHT columns; ASSTDOC_NAME is the main doctor's own name where there is no assistant.
        Public Function LoadDepartmentDoctors(ByVal DsSlno As Long, ByVal IpNo As String, ByVal IsPrint As String) As DataTable
            ' The inner joins leave out a listed doctor who is missing from doctor or whose
            ' department is missing. Rows keep their dd_slno order.
            Return DataHelper.GetDataTable("SELECT d.leftright, p.dpc_desc AS spc_desc, m.doc_name AS maindoc_name, m.doc_qual, COALESCE(a.doc_name, m.doc_name) AS asstdoc_name " &
                "FROM discharge_doctor d JOIN doctor m ON m.docode = d.do_code JOIN department p ON p.dpc_code = m.dpc_code " &
                "LEFT JOIN doctor a ON a.docode = d.asstdo_code WHERE d.ds_slno = @p0 ORDER BY d.dd_slno", DsSlno)
        End Function

        Public Function LoadDischargeDiagnosis(ByVal PtNo As String, ByVal DsSlno As Long, ByVal DiagnosisType As String) As DataTable
            ' Only the summary's own codes are read. A code absent from icd_master drops out of
            ' the list, and rows follow odn_slno.
            Return DataHelper.GetDataTable("SELECT d.icd_code, i.icd_desc AS icc_desc, d.odn_report FROM discharge_diagnosis d JOIN icd_master i ON i.icd_code = d.icd_code " &
                "WHERE d.ds_slno = @p0 ORDER BY d.odn_slno", DsSlno)
        End Function

        Public Function LoadDischargeAllergies(ByVal PtNo As String) As DataTable
            ' Allergies belong to the patient, not to a summary, so every summary of the patient
            ' lists the same ones.
            Return DataHelper.GetDataTable("SELECT meddesc FROM patient_allergy WHERE pt_no = @p0", PtNo)
        End Function

        Public Function LoadDischargeSurgery(ByVal DsSlno As Long) As DataTable
            ' Same rows as LoadDischargeSurgicalDetails, narrowed to the date and the name, which
            ' is renamed surgery.
            Return DataHelper.GetDataTable("SELECT surgdate, surgname AS surgery FROM discharge_surgery WHERE ds_slno = @p0 ORDER BY surgdate", DsSlno)
        End Function

        Public Function LoadDischargeSurgicalDetails(ByVal DsSlno As Long) As DataTable
            Return DataHelper.GetDataTable("SELECT * FROM discharge_surgery WHERE ds_slno = @p0 ORDER BY surgdate", DsSlno)
        End Function

        Public Function LoadDischargePrescription(ByVal DsSlno As Long) As DataTable
            Return DataHelper.GetDataTable("SELECT * FROM discharge_medicine WHERE ds_slno = @p0 ORDER BY dsm_slno", DsSlno)
        End Function

        Public Function LoadDischargeOtherAdvice(ByVal DsSlno As Long) As DataTable
            ' There is no ORDER BY here, so the rows come in whatever order PostgreSQL returns.
            Return DataHelper.GetDataTable("SELECT other_med, other_rem FROM discharge_other_advice WHERE ds_slno = @p0", DsSlno)
        End Function

        'The doses of the summary's multi-dose medicines, a row a dose.
        Public Function GetDischargeMedicineMultiDosageDt(ByVal IpNo As String, ByVal DsSlno As String, ByVal ItemCode As String) As DataTable
            ' DsSlno arrives as text and CLng converts it, e.g. "9001" to 9001; a blank or
            ' non-numeric value throws InvalidCastException. The doses of every medicine of the
            ' summary come back together.
            Return DataHelper.GetDataTable("SELECT * FROM discharge_medicine_dose WHERE ds_slno = @p0 ORDER BY dmd_slno", CLng(DsSlno))
        End Function

        Public Function GetClinicalParamSettings() As DataTable
            Return DataHelper.GetDataTable("SELECT emergency_phno FROM clinical_param_settings")
        End Function

        'The discharge date that the admission's summary gives (one row; disdate NULL where there is none).
        Public Function GetDischargeDate(ByVal PtNo As String, ByVal IpNo As String, ByVal FromDate As String, ByVal ToDate As String, ByVal DoCode As String) As DataTable
            ' MAX picks the latest disdate when the admission has several summaries.
            Return DataHelper.GetDataTable("SELECT MAX(dsc_disdate) AS disdate FROM discharge_summary WHERE pt_no = @p0 AND ip_no = @p1", PtNo, IpNo)
        End Function
    End Class
End Namespace
