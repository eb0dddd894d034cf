Namespace Cylaza.Mediware.CAS.Domain

    Partial Public Class InsuranceBLL

        Public Function GetSubmissionEclaim(ByVal fromDate As Date, ByVal toDate As Date, ByVal company As String, ByVal tpa As String) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function GetReSubmissionEclaim(ByVal fromDate As Date, ByVal toDate As Date, ByVal company As String, ByVal tpa As String) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function GetFileuploadedDetailsEcliam(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function GetUploadedFilesEcliam(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Throw New NotImplementedException()
        End Function
        Public Function GetSubmFilesDetails(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class

End Namespace
