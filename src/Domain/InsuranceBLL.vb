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

    End Class

End Namespace
