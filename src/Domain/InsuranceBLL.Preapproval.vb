Namespace Cylaza.Mediware.CAS.Domain

    Partial Public Class InsuranceBLL

        ''' <summary>
        ''' The pre-approval requests made in the range, each with its extension: exstatus is
        ''' "Extended" for an extended one. Status "ALL"/"All" or "" means any status; a non-empty
        ''' insurance, tpa or patient number narrows the rows.
        ''' </summary>
        Public Function GetPreapprovalRequestList(ByVal fromDate As Date, ByVal toDate As Date, ByVal status As String, ByVal insurance As String, ByVal tpa As String, ByVal patientNo As String) As DataTable
            ' The inner join on patient drops requests that have no patient row. The left joins
            ' keep requests without a TPA, company, policy or extension, with those columns left
            ' NULL, which is why exstatus tests the extension join; a request with several
            ' extension rows comes back once per row. Both date bounds are cast to date and count
            ' as inside. Status is compared after upper, so "all" in any case means every status.
            ' "A" keeps only pre_status A, shown as "Approved", and a code missing from the CASE
            ' list shows a NULL status.
            Return DataAccess.GetTable(
                "SELECT r.pre_slno::text AS slno, r.pt_no AS patientno, pt.ptc_ptname AS patientname," &
                "       t.tpa_name AS tpa, i.inc_desc AS insurance, p.poc_name AS policyname, r.pre_policyno AS policyno," &
                "       r.pre_days AS days, r.pre_bedno AS bedno, to_char(r.pre_reqdate, 'DD/MM/YYYY') AS reqdate," &
                "       r.pre_reqamt AS prereqamt, to_char(r.pre_apprdate, 'DD/MM/YYYY') AS apprdate," &
                "       r.pre_apprcode AS approvalcode, r.pre_appramt AS approvdamt," &
                "       CASE r.pre_status WHEN 'N' THEN 'Pending' WHEN 'S' THEN 'Sent' WHEN 'A' THEN 'Approved'" &
                "            WHEN 'R' THEN 'Rejected' WHEN 'Q' THEN 'Ext. Query Asked' WHEN 'D' THEN 'Ext. Query Replied'" &
                "            WHEN 'I' THEN 'Int. Query Asked' WHEN 'E' THEN 'Int. Query Replied'" &
                "            WHEN 'W' THEN 'Ext. Query Submitted' END AS status," &
                "       CASE WHEN x.pre_slno IS NULL THEN '' ELSE 'Extended' END AS exstatus, x.pex_days AS exdays," &
                "       to_char(x.pex_reqdate, 'DD/MM/YYYY') AS exreqdate, x.pex_reqamt AS exprereqamt," &
                "       to_char(x.pex_apprdate, 'DD/MM/YYYY') AS exapprdate, x.pex_apprcode AS exapprovalcode," &
                "       x.pex_appramt AS exapprovdamt, r.pre_remarks AS remarks" &
                "  FROM preapproval_request r" &
                "  JOIN patient pt ON pt.pt_no = r.pt_no" &
                "  LEFT JOIN tpa t ON t.tpa_code = r.tpa_code" &
                "  LEFT JOIN insurance_company i ON i.inc_code = r.inc_code" &
                "  LEFT JOIN policy p ON p.po_code = r.po_code" &
                "  LEFT JOIN preapproval_extension x ON x.pre_slno = r.pre_slno" &
                " WHERE r.pre_reqdate BETWEEN @p0::date AND @p1::date" &
                "   AND (upper(@p2) IN ('', 'ALL') OR r.pre_status = @p2)" &
                "   AND (@p3 = '' OR r.inc_code = @p3)" &
                "   AND (@p4 = '' OR r.tpa_code = @p4)" &
                "   AND (@p5 = '' OR r.pt_no = @p5)" &
                " ORDER BY r.pre_reqdate, r.pre_slno",
                fromDate, toDate, status, insurance, tpa, patientNo)
        End Function

        ''' <summary>
        ''' The pre-approval requests made in the range, in the dashboard's shape. A leading "P" asks
        ''' for the pending ones (PreReqStatus N, I or E); the rest, "All" or one status letter,
        ''' narrows by status.
        ''' </summary>
        Public Function GetInsurancePreRequestList(ByVal fromDate As Date, ByVal toDate As Date, ByVal status As String, ByVal p4 As String) As DataTable
            ' Only an upper-case "P" prefix counts. "PN" becomes pending with status "N", "PAll"
            ' pending with any status, and a bare "P" pending with status "". So a plain status
            ' letter P can never be asked for through this method.
            Dim pending As Boolean = status.StartsWith("P")
            ' The prefix is cut off so that the rest reaches @p3 as an ordinary status filter,
            ' where "All" or "" leaves the status open.
            If pending Then status = status.Substring(1)
            Return DataAccess.GetTable(
                "SELECT r.pre_slno::text AS prereqslno, r.pt_no AS patientno, pt.patientphoto, pt.sal_desc AS saldesc," &
                "       pt.ptc_ptname AS patientname, pt.ptype, r.pre_status AS prereqstatus," &
                "       CASE WHEN x.pre_slno IS NULL THEN '' ELSE 'E' END AS extendstatus," &
                "       date_part('year', age(pt.ptd_dob))::integer AS yearage," &
                "       date_part('month', age(pt.ptd_dob))::integer AS monthage," &
                "       (current_date - (pt.ptd_dob + date_trunc('month', age(pt.ptd_dob)))::date) AS dayage," &
                "       t.tpa_name AS tpaname, i.inc_desc AS insdesc, COALESCE(p.poc_name, '') AS policyname," &
                "       r.pre_policyno AS policyno, d.doc_name AS doctorname, r.pre_bedno AS bedno," &
                "       r.pre_reqamt AS prereqamnt, r.pre_appramt AS appramnt, r.pre_queryaskto AS iqc_queryaskto" &
                "  FROM preapproval_request r" &
                "  JOIN patient pt ON pt.pt_no = r.pt_no" &
                "  LEFT JOIN tpa t ON t.tpa_code = r.tpa_code" &
                "  LEFT JOIN insurance_company i ON i.inc_code = r.inc_code" &
                "  LEFT JOIN policy p ON p.po_code = r.po_code" &
                "  LEFT JOIN doctor d ON d.do_code = r.do_code" &
                "  LEFT JOIN preapproval_extension x ON x.pre_slno = r.pre_slno" &
                " WHERE r.pre_reqdate BETWEEN @p0::date AND @p1::date" &
                "   AND (NOT @p2 OR r.pre_status IN ('N', 'I', 'E'))" &
                "   AND (upper(@p3) IN ('', 'ALL') OR r.pre_status = @p3)" &
                " ORDER BY r.pre_reqdate, r.pre_slno",
                fromDate, toDate, pending, status)
        End Function
    End Class

End Namespace
