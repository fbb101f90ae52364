Imports Datamate.Mediware.CAS.Core

Namespace Datamate.Mediware.CAS.Domain
    ''' <summary>
    ''' Defaults to False, which GetDoctorSettings returns when the doctor code matches no row.
    ''' </summary>
    Public Class DoctorSettingsDto
        Public Property EnableTextSelection As Boolean
    End Class

    Public Class HospitalSettingsDto
        'Summaries of admissions before this date need the right to access them; Nothing: no such rule.
        Public Property dDsAccessFrom As Date
    End Class

    Public Class SettingsBLL
        Public Function GetDoctorSettings(ByVal DoCode As String) As DoctorSettingsDto
            Dim oDoctorSettings As New DoctorSettingsDto
            Dim dtDoctor As DataTable = DataHelper.GetDataTable("SELECT enabletextselection FROM doctor WHERE docode = @p0", DoCode)
            If dtDoctor.Rows.Count > 0 Then
                oDoctorSettings.EnableTextSelection = dtDoctor.Rows(0)("enabletextselection")
            End If
            Return oDoctorSettings
        End Function

        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim oHospitalSettings As New HospitalSettingsDto
            ' Rows with a NULL date are excluded. With several rows, the first one returned wins,
            ' as there is no ORDER BY.
            Dim dtSettings As DataTable = DataHelper.GetDataTable("SELECT dsaccessfrom FROM hospital_settings WHERE dsaccessfrom IS NOT NULL")
            If dtSettings.Rows.Count > 0 Then
                ' A value found here replaces Date.MinValue and so turns the rule on.
                oHospitalSettings.dDsAccessFrom = dtSettings.Rows(0)("dsaccessfrom")
            End If
            Return oHospitalSettings
        End Function
    End Class
End Namespace
