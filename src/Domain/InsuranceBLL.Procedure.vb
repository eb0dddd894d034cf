Namespace Cylaza.Mediware.CAS.Domain

    Partial Public Class InsuranceBLL

        Public Function GetProcedureRequests(ByVal fromDate As Date, ByVal toDate As Date, ByVal status As String, ByVal mode As String, ByVal tpa As String, ByVal insurance As String, ByVal doctor As String, ByVal patientNo As String, ByVal closeFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function GetProcedureDetails(ByVal requestSlNo As String, ByVal marks As String, ByVal p3 As String) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function GetProcedureDetails_pro(ByVal requestSlNo As String, ByVal status As String, ByVal p3 As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class

End Namespace
