Namespace Cylaza.Mediware.CAS.Domain

    Partial Public Class InsuranceBLL

        ''' <summary>
        ''' TYPE, NAME, CODE, PAYER of the payers of every type whose name holds the word, whatever
        ''' its case. The callers double its quotes, so a doubled quote matches one quote.
        ''' </summary>
        Public Function GetTPA(ByVal word As String) As DataTable
            Return DataAccess.GetTable("SELECT tpa_type AS type, tpa_name AS name, tpa_code AS code, payer FROM tpa WHERE strpos(upper(tpa_name), upper(@p0)) > 0 ORDER BY tpa_name", word.Replace("''", "'"))
        End Function

        ''' <summary>
        ''' NAME, CODE of the insurance companies of the TPA whose name holds the word, whatever its
        ''' case (all of them for ""). A doubled quote in the word matches one quote.
        ''' </summary>
        Public Function GetInsuranceList(ByVal tpaCode As String, ByVal word As String, ByVal p3 As String, ByVal p4 As String) As DataTable
            Return DataAccess.GetTable("SELECT inc_desc AS name, inc_code AS code FROM insurance_company WHERE tpa_code = @p0 AND strpos(upper(inc_desc), upper(@p1)) > 0 ORDER BY inc_desc", tpaCode, word.Replace("''", "'"))
        End Function

        ''' <summary>
        ''' POC_NAME, PO_CODE of the policies of the insurance company and TPA.
        ''' </summary>
        Public Function GetPolicy(ByVal insCode As String, ByVal tpaCode As String, ByVal p3 As String, ByVal p4 As String) As DataTable
            Return DataAccess.GetTable("SELECT poc_name, po_code FROM policy WHERE inc_code = @p0 AND tpa_code = @p1 ORDER BY poc_name", insCode, tpaCode)
        End Function

        ''' <summary>
        ''' DOCNAME, DOCODE of the doctors whose name holds the word, whatever its case, of the
        ''' speciality code and hospital code when given ("" or Nothing: any).
        ''' </summary>
        Public Function GetDoctors(ByVal word As String, ByVal speciality As String, ByVal hoCode As Object) As DataTable
            Return DataAccess.GetTable("SELECT doc_name AS docname, do_code AS docode FROM doctor WHERE strpos(upper(doc_name), upper(@p0)) > 0 AND (@p1 = '' OR sp_code = @p1) AND (@p2 = '' OR ho_code = @p2) ORDER BY doc_name", word, speciality, Convert.ToString(hoCode))
        End Function

        ''' <summary>
        ''' Code, Description of the rejection categories that meet the caller's SQL condition.
        ''' </summary>
        Public Function RejectionCategoryofBillsettlement(ByVal p1 As String, ByVal p2 As String, ByVal condition As String) As DataTable
            Return DataAccess.GetTable("SELECT rjc_code AS code, rjc_desc AS description FROM rejection_category WHERE " & condition & " ORDER BY rjc_code")
        End Function

        ''' <summary>
        ''' REC_DESC, RE_CODE of the relations whose name holds the word, whatever its case.
        ''' </summary>
        Public Function GetRelation(ByVal word As String) As DataTable
            Return DataAccess.GetTable("SELECT rec_desc, re_code FROM relation WHERE strpos(upper(rec_desc), upper(@p0)) > 0 ORDER BY rec_desc", word)
        End Function

        ''' <summary>
        ''' Descr, code of the specialities whose name holds the word, whatever its case.
        ''' </summary>
        Public Function GetSpeciality(ByVal word As String) As DataTable
            Return DataAccess.GetTable("SELECT sp_desc AS descr, sp_code AS code FROM speciality WHERE strpos(upper(sp_desc), upper(@p0)) > 0 ORDER BY sp_desc", word)
        End Function

        ''' <summary>
        ''' PT_NO, PTC_PTNAME, PTC_SEX and PTD_DOB (dd/MM/yyyy text) of the patients whose number
        ''' holds the word.
        ''' </summary>
        Public Function GetPatient(ByVal word As String) As DataTable
            Return DataAccess.GetTable("SELECT pt_no, ptc_ptname, ptc_sex, to_char(ptd_dob, 'DD/MM/YYYY') AS ptd_dob FROM patient WHERE strpos(pt_no, @p0) > 0 ORDER BY pt_no", word)
        End Function

        ''' <summary>
        ''' DAC_DESC, DA_CODE of the discount authorities whose name holds the word, whatever its
        ''' case (all of them for "").
        ''' </summary>
        Public Function LoadDiscountAuthority(ByVal word As String) As DataTable
            Return DataAccess.GetTable("SELECT dac_desc, da_code FROM discount_authority WHERE strpos(upper(dac_desc), upper(@p0)) > 0 ORDER BY dac_desc", word)
        End Function

        ''' <summary>
        ''' DCC_DESC, DC_CODE of the discount categories whose name holds the word, whatever its
        ''' case (all of them for "").
        ''' </summary>
        Public Function LoadDiscountCategory(ByVal word As String) As DataTable
            Return DataAccess.GetTable("SELECT dcc_desc, dc_code FROM discount_category WHERE strpos(upper(dcc_desc), upper(@p0)) > 0 ORDER BY dcc_desc", word)
        End Function
    End Class

End Namespace
