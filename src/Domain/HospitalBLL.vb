Imports Datamate.Mediware.CAS.Core

Namespace Datamate.Mediware.CAS.Domain
    Public Class HospitalBLL
        Public Function RetrieveAsDt() As DataTable
            Return DataHelper.GetDataTable("SELECT * FROM hospital ORDER BY mh_code")
        End Function

        'The hospital of MhCode that the criteria select; an empty MhCode selects no one hospital: all of them, as RetrieveAsDt().
        Public Function RetrieveAsDt(ByVal oCriteria As Criteria, ByVal MhCode As String) As DataTable
            Dim lstValues As New List(Of Object) From {MhCode}
            Return DataHelper.GetDataTable("SELECT * FROM hospital WHERE (mh_code = @p0 OR @p0 = '')" & oCriteria.ToSql(lstValues) & " ORDER BY mh_code", lstValues.ToArray())
        End Function
    End Class
End Namespace
