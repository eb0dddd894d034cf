Namespace Cylaza.Mediware.CAS.Domain

    Partial Public Class InsuranceBLL

        Public Function GetReimbursementStatus(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function GetReimbursementStatus1(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function GetReimbursementStatus2(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function GetReimbursementStatus3(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function GetBillDetailsIndmode(ByVal fromDate As Date, ByVal toDate As Date, ByVal patientNo As String, ByVal patientName As String, ByVal billNo As String, ByVal billType As String, ByVal reimbStatus As String, ByVal p8 As String, ByVal p9 As String, ByVal p10 As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class

End Namespace
