Namespace Cylaza.Mediware.CAS.Domain

    ' The page creates these business classes but calls none of their members.

    Public Class OutPatientBLL
    End Class

    Public Class AppointmentBLL
    End Class

    Public Class ReferenceBLL
    End Class

    Public Class InvestigationBLL
    End Class

    Public Class DoctorBLL
    End Class

    Public Class OPAdvanceBLL
    End Class

End Namespace
