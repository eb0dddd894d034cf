Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Patient numbers as they are stored.
    ''' </summary>
    Public Class PatientBLL

        ''' <summary>
        ''' Stored patient numbers are ten zero-padded digits, so "123" becomes "0000000123".
        ''' </summary>
        Public Function PatientNumberConvert(ByVal patientNo As String) As String
            Return patientNo.Trim.PadLeft(10, "0"c)
        End Function

    End Class

End Namespace
