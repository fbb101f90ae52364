Imports Datamate.Mediware.CAS.Core

Namespace Datamate.Mediware.CAS.Domain
    Public Class PatientBLL
        'Filter: a condition in SQL on the columns of patient.
        Public Function GetPatientList(ByVal Filter As String) As DataTable
            Return DataHelper.GetDataTable("SELECT * FROM patient WHERE " & Filter)
        End Function
    End Class
End Namespace
