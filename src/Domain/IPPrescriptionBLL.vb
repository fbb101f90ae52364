Imports Datamate.Mediware.CAS.Core

Namespace Datamate.Mediware.CAS.Domain
    Public Class IPPrescriptionBLL
        'The medicines prescribed in the consultation OpnKey.
        Public Function LoadPrescription(ByVal OpnKey As Integer, ByVal PresType As String, ByVal CvSlno As String, ByVal TrSlno As String, ByVal ItemCode As String,
                                         ByVal IsDischarge As String, ByVal IsStopped As String, ByVal IsPrint As String, ByVal FromDate As String, ByVal ToDate As String,
                                         ByVal IsTemplate As String) As DataTable
            ' Rows come in ipp_slno order.
            Return DataHelper.GetDataTable("SELECT * FROM ip_prescription WHERE opn_key = @p0 ORDER BY ipp_slno", OpnKey)
        End Function

        'The patient's last prescription in the admission IpNo.
        Public Function LoadPreviousPrescription(ByVal PtNo As String, ByVal DoCode As String, ByVal OpnKey As Integer, ByVal IpNo As String, ByVal IsOutPatient As Boolean) As DataTable
            ' The subquery takes the admission's latest consultation that has at least one
            ' prescription line, so a newer consultation with none is skipped. If no such
            ' consultation exists, it yields NULL, opn_key = NULL matches nothing and the table is
            ' empty.
            Return DataHelper.GetDataTable("SELECT * FROM ip_prescription WHERE opn_key = (SELECT c.opn_key FROM ip_consultation c " &
                "WHERE c.pt_no = @p0 AND c.ip_no = @p1 AND EXISTS (SELECT 1 FROM ip_prescription r WHERE r.opn_key = c.opn_key) " &
                "ORDER BY c.consultdate DESC LIMIT 1) ORDER BY ipp_slno", PtNo, IpNo)
        End Function
    End Class
End Namespace
