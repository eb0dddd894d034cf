Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' The hospital's settings as the page reads them.
    ''' </summary>
    Public Class HospitalSettingsDto
        Public Property WebImagePath As String
    End Class

End Namespace
