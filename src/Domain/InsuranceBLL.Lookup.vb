Namespace Cylaza.Mediware.CAS.Domain

    Partial Public Class InsuranceBLL

        Public Function GetTPA(ByVal word As String) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function GetInsuranceList(ByVal tpaCode As String, ByVal word As String, ByVal p3 As String, ByVal p4 As String) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function GetPolicy(ByVal insCode As String, ByVal tpaCode As String, ByVal p3 As String, ByVal p4 As String) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function GetDoctors(ByVal word As String, ByVal speciality As String, ByVal hoCode As Object) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function RejectionCategoryofBillsettlement(ByVal p1 As String, ByVal p2 As String, ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function GetRelation(ByVal word As String) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function GetSpeciality(ByVal word As String) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function GetPatient(ByVal word As String) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function LoadDiscountAuthority(ByVal word As String) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function LoadDiscountCategory(ByVal word As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class

End Namespace
