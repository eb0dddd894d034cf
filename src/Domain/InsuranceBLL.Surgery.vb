Namespace Cylaza.Mediware.CAS.Domain

    Partial Public Class InsuranceBLL

        Public Function GetSurgeryRequests(ByVal status As String, ByVal p2 As String, ByVal tpa As String, ByVal insurance As String, ByVal doctor As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal p8 As String, ByVal patientNo As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class

End Namespace
