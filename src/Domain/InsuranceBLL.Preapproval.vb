Namespace Cylaza.Mediware.CAS.Domain

    Partial Public Class InsuranceBLL

        Public Function GetPreapprovalRequestList(ByVal fromDate As Date, ByVal toDate As Date, ByVal status As String, ByVal insurance As String, ByVal tpa As String, ByVal patientNo As String) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function GetInsurancePreRequestList(ByVal fromDate As Date, ByVal toDate As Date, ByVal status As String, ByVal p4 As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class

End Namespace
