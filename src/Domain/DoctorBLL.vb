Imports Datamate.Mediware.CAS.Core

Namespace Datamate.Mediware.CAS.Domain
    Public Class DoctorBLL
        'The doctors that the criteria select (fields: the columns of doctor) with their departments; a doctor serves in every hospital.
        Public Function RetrieveAsDt(ByVal oCriteria As Criteria, ByVal MhCode As String) As DataTable
            Dim lstValues As New List(Of Object)
            Return DataHelper.GetDataTable("SELECT d.*, p.dpc_desc, p.dpc_headdissummprint FROM doctor d JOIN department p ON p.dpc_code = d.dpc_code " &
                "WHERE true" & oCriteria.ToSql(lstValues), lstValues.ToArray())
        End Function
    End Class
End Namespace
