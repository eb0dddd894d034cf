Namespace Cylaza.Mediware.CAS.Domain

    Partial Public Class InsuranceBLL

        ''' <summary>
        ''' The procedure requests dated fromDate to toDate, bounds included, one row per request
        ''' with every column that any caller reads (mode only names the caller). status "ALL"/"All"
        ''' is any, a leading "P" the pending ones (INC_CLOSE N, I, E), "Completed" the completed
        ''' ones (Y); closeFilter "S" keeps those past pending (S, Q, D, W, Y). Non-empty tpa,
        ''' insurance, doctor and patientNo narrow the rows; patientNo "ALL" is any. The ages are
        ''' the patient's on the request date; APPROVED, REJECTED, PENDING, NOTREQUIRED and TOTAL
        ''' count the request's procedure lines by INS_MARK (Y, R, N, X, all).
        ''' </summary>
        Public Function GetProcedureRequests(ByVal fromDate As Date, ByVal toDate As Date, ByVal status As String, ByVal mode As String, ByVal tpa As String, ByVal insurance As String, ByVal doctor As String, ByVal patientNo As String, ByVal closeFilter As String) As DataTable
            Return DataAccess.GetTable(
                "SELECT r.inc_slno, r.inc_close, r.ins_policyno, r.pt_no AS patientno, p.ptc_ptname, " &
                "p.ptc_ptname AS patientname, p.sal_desc AS saldesc, p.ptype, p.patientphoto, p.ptc_sex AS sex, " &
                "extract(year FROM a.age)::integer AS yearage, extract(month FROM a.age)::integer AS monthage, " &
                "(r.ins_date - (p.ptd_dob + date_trunc('month', a.age))::date) AS dayage, r.ipop, t.tpa_name, i.inc_desc, d.doc_name, " &
                "to_char(r.ins_date, 'DD/MM/YYYY') AS ins_date, to_char(r.ins_senddate, 'DD/MM/YYYY') AS ins_senddate, " &
                "r.ins_priority, r.iqc_queryaskto, r.inn_resubcount, r.sfilepath, " &
                "(SELECT min(idc_filepath) FROM ins_document WHERE idc_reqslno = r.inc_slno AND idc_doctype = '') AS apprfilepath, " &
                "l.approved, l.rejected, l.pending, l.notrequired, l.total " &
                "FROM procedure_request r " &
                "JOIN patient p ON p.pt_no = r.pt_no " &
                "LEFT JOIN tpa t ON t.tpa_code = r.tpa_code " &
                "LEFT JOIN insurance_company i ON i.inc_code = r.inc_code " &
                "LEFT JOIN doctor d ON d.do_code = r.do_code " &
                "CROSS JOIN LATERAL (SELECT age(r.ins_date, p.ptd_dob) AS age) a " &
                "CROSS JOIN LATERAL (SELECT count(*) FILTER (WHERE ins_mark = 'Y')::integer AS approved, " &
                "count(*) FILTER (WHERE ins_mark = 'R')::integer AS rejected, " &
                "count(*) FILTER (WHERE ins_mark = 'N')::integer AS pending, " &
                "count(*) FILTER (WHERE ins_mark = 'X')::integer AS notrequired, count(*)::integer AS total " &
                "FROM procedure_line WHERE inc_slno = r.inc_slno) l " &
                "WHERE r.ins_date BETWEEN @p0::date AND @p1::date " &
                "AND CASE WHEN @p2 LIKE 'P%' THEN r.inc_close IN ('N', 'I', 'E') " &
                "WHEN @p2 = 'Completed' THEN r.inc_close = 'Y' ELSE true END " &
                "AND (@p3 <> 'S' OR r.inc_close IN ('S', 'Q', 'D', 'W', 'Y')) " &
                "AND (COALESCE(@p4::text, '') = '' OR r.tpa_code = @p4) " &
                "AND (COALESCE(@p5::text, '') = '' OR r.inc_code = @p5) " &
                "AND (COALESCE(@p6::text, '') = '' OR r.do_code = @p6) " &
                "AND (COALESCE(@p7::text, '') IN ('', 'ALL') OR r.pt_no = @p7) " &
                "ORDER BY r.ins_date, r.inc_slno",
                fromDate, toDate, status, closeFilter, tpa, insurance, doctor, patientNo)
        End Function

        ''' <summary>
        ''' The procedure lines of one request in entry order, with Status worked out from INS_MARK.
        ''' marks is a comma list of INS_MARK letters; "All"/"ALL" is any.
        ''' </summary>
        Public Function GetProcedureDetails(ByVal requestSlNo As String, ByVal marks As String, ByVal p3 As String) As DataTable
            Return DataAccess.GetTable(
                "SELECT pdc_desc, prn_qty, scn_oprate, scn_discountper, scn_netamount AS netamnt, ins_mark, " &
                "CASE ins_mark WHEN 'Y' THEN 'Approved' WHEN 'N' THEN 'Pending' WHEN 'R' THEN 'Rejected' " &
                "WHEN 'X' THEN 'Not Required' END AS status, to_char(ins_appdate, 'DD/MM/YYYY') AS ins_appdate, " &
                "approvalcode, to_char(ins_expdate, 'DD/MM/YYYY') AS ins_expdate, procremarks " &
                "FROM procedure_line " &
                "WHERE inc_slno = @p0 AND (upper(@p1) = 'ALL' OR ins_mark = ANY (string_to_array(@p1, ','))) " &
                "ORDER BY prl_slno",
                requestSlNo, marks)
        End Function

        ''' <summary>
        ''' The same procedure lines as GetProcedureDetails, for the detailed list.
        ''' </summary>
        Public Function GetProcedureDetails_pro(ByVal requestSlNo As String, ByVal status As String, ByVal p3 As String) As DataTable
            Return GetProcedureDetails(requestSlNo, status, p3)
        End Function
    End Class

End Namespace
