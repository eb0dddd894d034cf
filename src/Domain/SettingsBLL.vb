Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' The hospital's settings row and the scheme and organisation look-ups.
    ''' </summary>
    Public Class SettingsBLL

        Public Function GetHospitalSettings() As HospitalSettingsDto
            Return New HospitalSettingsDto With {.WebImagePath = Convert.ToString(New InsuranceBLL().Getweblink().Rows(0)(0))}
        End Function

        ''' <summary>
        ''' SCHEMECODE, SCHEMENAME of the schemes whose name holds the word, whatever its case.
        ''' </summary>
        Public Function GetScheme(ByVal word As String) As DataTable
            Return DataAccess.GetTable("SELECT schemecode, schemename FROM scheme WHERE strpos(upper(schemename), upper(@p0)) > 0 ORDER BY schemename", word)
        End Function

        ''' <summary>
        ''' ORGANISATIONCODE, ORGANISATION of the insurance organisations whose name holds the word,
        ''' whatever its case.
        ''' </summary>
        Public Function GetInsuranceOrganisation(ByVal word As String) As DataTable
            Return DataAccess.GetTable("SELECT organisationcode, organisation FROM organisation WHERE strpos(upper(organisation), upper(@p0)) > 0 ORDER BY organisation", word)
        End Function

    End Class

End Namespace
