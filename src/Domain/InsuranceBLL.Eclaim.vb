Namespace Cylaza.Mediware.CAS.Domain

    Partial Public Class InsuranceBLL

        ''' <summary>
        ''' The bills held from submission with invoice dates in the range (COMPANY, SUBGROUP, PTNO,
        ''' INVNO, INVDATE, AMT); company is an inc_code and tpa a tpa_code, "" for any.
        ''' </summary>
        Public Function GetSubmissionEclaim(ByVal fromDate As Date, ByVal toDate As Date, ByVal company As String, ByVal tpa As String) As DataTable
            Return GetHeldBills("S", fromDate, toDate, company, tpa)
        End Function

        ''' <summary>
        ''' The same as GetSubmissionEclaim for the bills held from re-submission.
        ''' </summary>
        Public Function GetReSubmissionEclaim(ByVal fromDate As Date, ByVal toDate As Date, ByVal company As String, ByVal tpa As String) As DataTable
            Return GetHeldBills("R", fromDate, toDate, company, tpa)
        End Function

        ''' <summary>
        ''' The held bills of one stage: S held from submission, R from re-submission.
        ''' </summary>
        Private Function GetHeldBills(ByVal stage As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal company As String, ByVal tpa As String) As DataTable
            Return DataAccess.GetTable("SELECT c.inc_desc AS company, b.ehb_subgroup AS subgroup, b.pt_no AS ptno, b.ehb_invno AS invno, b.ehb_invdate AS invdate, b.ehb_amt AS amt " &
                                       "FROM ec_held_bill b JOIN insurance_company c ON c.inc_code = b.inc_code " &
                                       "WHERE b.ehb_stage = @p0 AND b.ehb_invdate BETWEEN @p1::date AND @p2::date AND (@p3 = '' OR b.inc_code = @p3) AND (@p4 = '' OR b.tpa_code = @p4) " &
                                       "ORDER BY b.ehb_invdate, b.ehb_invno", stage, fromDate, toDate, company, tpa)
        End Function

        ''' <summary>
        ''' The claim files last uploaded in the range (FSTATUS, SUBDATE, RESUBDATE, rem_no,
        ''' FILENAME, NETAMT, PAIDAMT, REJ, REC_COUNT).
        ''' </summary>
        Public Function GetFileuploadedDetailsEcliam(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return DataAccess.GetTable("SELECT ecf_status AS fstatus, ecf_subdate AS subdate, ecf_resubdate AS resubdate, ecf_remno AS rem_no, ecf_filename AS filename, " &
                                       "ecf_netamt AS netamt, ecf_paidamt AS paidamt, ecf_rejamt AS rej, ecf_reccount AS rec_count " &
                                       "FROM ec_file WHERE COALESCE(ecf_resubdate, ecf_subdate) BETWEEN @p0::date AND @p1::date " &
                                       "ORDER BY COALESCE(ecf_resubdate, ecf_subdate), ecf_slno", fromDate, toDate)
        End Function

        ''' <summary>
        ''' The same files as GetFileuploadedDetailsEcliam.
        ''' </summary>
        Public Function GetUploadedFilesEcliam(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return GetFileuploadedDetailsEcliam(fromDate, toDate)
        End Function

        ''' <summary>
        ''' The claim submissions sent in the range (CUSTOMERNAME: the payer, COMPANY, SUBNO,
        ''' dhpono, BILLCOUNT, SUBAMT, SDATE).
        ''' </summary>
        Public Function GetSubmFilesDetails(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return DataAccess.GetTable("SELECT t.tpa_name AS customername, c.inc_desc AS company, s.ecs_subno AS subno, s.ecs_dhpono AS dhpono, " &
                                       "s.ecs_billcount AS billcount, s.ecs_subamt AS subamt, s.ecs_sdate AS sdate " &
                                       "FROM ec_submission s JOIN tpa t ON t.tpa_code = s.tpa_code JOIN insurance_company c ON c.inc_code = s.inc_code " &
                                       "WHERE s.ecs_sdate BETWEEN @p0::date AND @p1::date ORDER BY s.ecs_sdate, s.ecs_subno", fromDate, toDate)
        End Function
    End Class

End Namespace
