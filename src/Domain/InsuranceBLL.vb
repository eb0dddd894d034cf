Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' The insurance desk's queries. Each group of actions has its members in a file of its own
    ''' (InsuranceBLL.*.vb); the hospital's settings that they share are read here.
    ''' </summary>
    Partial Public Class InsuranceBLL

        ''' <summary>
        ''' The Format pattern for amounts, from the hospital's settings row.
        ''' </summary>
        Public Function FormatDecimal() As String
            Return Convert.ToString(DataAccess.GetTable("SELECT hoc_decimalformat FROM hospital").Rows(0)(0))
        End Function

        ''' <summary>
        ''' INC_PERIODRANGE: the days that an empty from-date reaches back.
        ''' </summary>
        Public Function GetInsurancePeriodRange() As DataTable
            Return DataAccess.GetTable("SELECT inc_periodrange FROM hospital")
        End Function

        ''' <summary>
        ''' One row whose first column is the hospital's web image path.
        ''' </summary>
        Public Function Getweblink() As DataTable
            Return DataAccess.GetTable("SELECT hoc_web_imagepath FROM hospital")
        End Function

        ''' <summary>
        ''' The files attached to one request: docType "" for a procedure request, "Preapproval"
        ''' for a pre-approval request.
        ''' </summary>
        Public Function GetApproveFile_detl(ByVal requestSlNo As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal docType As String) As DataTable
            Return DataAccess.GetTable("SELECT idc_filepath FROM ins_document WHERE idc_reqslno = @p0 AND idc_doctype = @p1 ORDER BY idc_slno", requestSlNo, docType)
        End Function

    End Class

End Namespace
