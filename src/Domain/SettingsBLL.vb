Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' The hospital's settings row and the scheme and organisation look-ups.
    ''' </summary>
    Public Class SettingsBLL

        Public Function GetHospitalSettings() As HospitalSettingsDto
            Return New HospitalSettingsDto With {.WebImagePath = Convert.ToString(New InsuranceBLL().Getweblink().Rows(0)(0))}
        End Function

        Public Function GetScheme(ByVal word As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetInsuranceOrganisation(ByVal word As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
