Namespace Cylaza.Mediware.CAS.Domain

    Partial Public Class InsuranceBLL

        ''' <summary>
        ''' The surgery requests whose surgery date falls in the range, bounds included. A leading
        ''' "P" asks for the pending ones (INS_STATUS P, I or E), "ALL" for any, one letter for
        ''' that INS_STATUS; a non-empty tpa, insurance, doctor or patient number narrows the rows.
        ''' </summary>
        Public Function GetSurgeryRequests(ByVal status As String, ByVal p2 As String, ByVal tpa As String, ByVal insurance As String, ByVal doctor As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal p8 As String, ByVal patientNo As String) As DataTable
            ' The length check makes a lone "P" the status letter P itself rather than a request
            ' for pending rows; "PI" is pending with the letter I.
            Dim pending As Boolean = status.Length > 1 AndAlso status.StartsWith("P")
            Dim letter As String = If(pending, status.Substring(1), status)
            ' "ALL" in any case, alone or after the prefix, becomes "" so that @p3 adds no status
            ' filter; "PALL" gives every pending row.
            If letter.ToUpper = "ALL" Then letter = ""
            Return DataAccess.GetTable(
                "SELECT s.tb_slno, s.pt_no AS patientno, p.patientphoto, p.sal_desc AS saldesc, p.ptc_ptname AS patientname, p.ptype," &
                " date_part('year', age(current_date, p.ptd_dob))::integer AS yearage," &
                " date_part('month', age(current_date, p.ptd_dob))::integer AS monthage," &
                " (current_date - (p.ptd_dob + date_trunc('month', age(current_date, p.ptd_dob)))::date) AS dayage," &
                " p.ptc_sex AS sex, s.src_desc, t.tpa_name, i.inc_desc, d.doc_name, s.nsc_desc," &
                " to_char(s.tbd_date, 'DD/MM/YYYY') AS tbd_date, to_char(s.bkd_date, 'DD/MM/YYYY') AS bkd_date," &
                " s.reqtype, s.ins_status, s.iqc_queryaskto, s.sfilepath, s.apprfilepath" &
                " FROM surgery_request s JOIN patient p ON p.pt_no = s.pt_no" &
                " LEFT JOIN tpa t ON t.tpa_code = s.tpa_code" &
                " LEFT JOIN insurance_company i ON i.inc_code = s.inc_code" &
                " LEFT JOIN doctor d ON d.do_code = s.do_code" &
                " WHERE s.tbd_date BETWEEN @p0::date AND @p1::date" &
                " AND (NOT @p2 OR s.ins_status IN ('P', 'I', 'E'))" &
                " AND (@p3 = '' OR s.ins_status = @p3)" &
                " AND (@p4 = '' OR s.tpa_code = @p4)" &
                " AND (@p5 = '' OR s.inc_code = @p5)" &
                " AND (@p6 = '' OR s.do_code = @p6)" &
                " AND (@p7 = '' OR s.pt_no = @p7)" &
                " ORDER BY s.tbd_date, s.tb_slno",
                fromDate, toDate, pending, letter, tpa, insurance, doctor, patientNo)
        End Function
    End Class

End Namespace
