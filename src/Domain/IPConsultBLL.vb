Imports Datamate.Mediware.CAS.Core

Namespace Datamate.Mediware.CAS.Domain
    ''' <summary>
    ''' Carries the consultation's key and its three free-text notes. A fresh instance, returned
    ''' when nothing matches, has OpnKey 0 and Nothing notes.
    ''' </summary>
    Public Class IPConsultDto
        Public Property OpnKey As Integer
        Public Property IPOthrAdvice As String
        Public Property IPOthrInvestigation As String
        Public Property IPOthrDiagnosis As String
    End Class

    Public Class IPConsultBLL
        'The doctor's newest consultation of the patient in the admission up to ConsultDate; OpnKey 0 where there is none.
        Public Function GetIPConsultation(ByVal IpNo As String, ByVal PtNo As String, ByVal DoCode As String, ByVal ConsultDate As Date,
                                          ByVal ConsultType As String, ByVal CallFrom As String, ByVal FromDate As Date) As IPConsultDto
            Dim oIPConsultDto As New IPConsultDto
            ' consultdate <= @p3 with descending order and LIMIT 1 picks the latest consultation
            ' not after ConsultDate. For ConsultDate 10:00, a consultation at 10:05 is passed
            ' over.
            Dim dtConsult As DataTable = DataHelper.GetDataTable("SELECT * FROM ip_consultation WHERE ip_no = @p0 AND pt_no = @p1 AND do_code = @p2 AND consultdate <= @p3 " &
                "ORDER BY consultdate DESC LIMIT 1", IpNo, PtNo, DoCode, ConsultDate)
            If dtConsult.Rows.Count > 0 Then
                oIPConsultDto.OpnKey = dtConsult.Rows(0)("opn_key")
                ' ToString turns a NULL note (DBNull) into "", so once a row is found the notes
                ' are never Nothing.
                oIPConsultDto.IPOthrAdvice = dtConsult.Rows(0)("ipothradvice").ToString()
                oIPConsultDto.IPOthrInvestigation = dtConsult.Rows(0)("ipothrinvestigation").ToString()
                oIPConsultDto.IPOthrDiagnosis = dtConsult.Rows(0)("ipothrdiagnosis").ToString()
            End If
            Return oIPConsultDto
        End Function
    End Class
End Namespace
