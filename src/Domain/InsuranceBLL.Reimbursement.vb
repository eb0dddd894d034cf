Namespace Cylaza.Mediware.CAS.Domain

    Partial Public Class InsuranceBLL

        ''' <summary>
        ''' The reimbursements received in the range, bounds included; the received date is
        ''' RID_RECVDDATE.
        ''' </summary>
        Public Function GetReimbursementStatus(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return ReimbursementsByDate("rid_recvddate", fromDate, toDate)
        End Function

        ''' <summary>
        ''' The reimbursements checked in the range, bounds included; the check date is
        ''' RID_RECVDDATE.
        ''' </summary>
        Public Function GetReimbursementStatus1(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return ReimbursementsByDate("rid_checkdate", fromDate, toDate)
        End Function

        ''' <summary>
        ''' The reimbursements acknowledged in the range, bounds included; the acknowledge date is
        ''' RID_RECVDDATE.
        ''' </summary>
        Public Function GetReimbursementStatus2(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return ReimbursementsByDate("rid_ackdate", fromDate, toDate)
        End Function

        ''' <summary>
        ''' The reimbursements returned in the range, bounds included; the return date is
        ''' RID_RECVDDATE.
        ''' </summary>
        Public Function GetReimbursementStatus3(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return ReimbursementsByDate("rid_returndate", fromDate, toDate)
        End Function

        ''' <summary>
        ''' RI_NO, RID_DATE, pt_no, ptc_ptname, billno, billdate, RID_RECVDDATE (the given date
        ''' column) and RID_DUEDATE of the reimbursements whose date column falls in the range,
        ''' dates as dd/MM/yyyy text.
        ''' </summary>
        Private Function ReimbursementsByDate(ByVal dateColumn As String, ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return DataAccess.GetTable(
                "SELECT r.ri_no, to_char(r.rid_date, 'DD/MM/YYYY') AS rid_date, r.pt_no, p.ptc_ptname, r.billno," &
                " to_char(r.billdate, 'DD/MM/YYYY') AS billdate, to_char(r." & dateColumn & ", 'DD/MM/YYYY') AS rid_recvddate," &
                " to_char(r.rid_duedate, 'DD/MM/YYYY') AS rid_duedate" &
                " FROM reimbursement r JOIN patient p ON p.pt_no = r.pt_no" &
                " WHERE r." & dateColumn & " BETWEEN @p0::date AND @p1::date" &
                " ORDER BY r." & dateColumn & ", r.ri_no", fromDate, toDate)
        End Function

        ''' <summary>
        ''' The reimbursement bills received in the range, bounds included, with RID_RECVDDATE as a
        ''' date and billdate as dd/MM/yyyy text. An empty patient number, name or bill number and
        ''' "SEL" for the bill type or status mean all; the name matches any part, whatever its case.
        ''' </summary>
        Public Function GetBillDetailsIndmode(ByVal fromDate As Date, ByVal toDate As Date, ByVal patientNo As String, ByVal patientName As String, ByVal billNo As String, ByVal billType As String, ByVal reimbStatus As String, ByVal p8 As String, ByVal p9 As String, ByVal p10 As String) As DataTable
            Return DataAccess.GetTable(
                "SELECT r.rid_recvddate, r.reimb_status, r.billno, r.ri_no, r.pt_no, p.ptc_ptname," &
                " to_char(r.billdate, 'DD/MM/YYYY') AS billdate, r.bltype, d.doc_name, r.credit, r.billslno, r.ric_slno" &
                " FROM reimbursement r JOIN patient p ON p.pt_no = r.pt_no LEFT JOIN doctor d ON d.do_code = r.do_code" &
                " WHERE r.rid_recvddate BETWEEN @p0::date AND @p1::date" &
                " AND (@p2 = '' OR r.pt_no = @p2)" &
                " AND (@p3 = '' OR strpos(lower(p.ptc_ptname), lower(@p3)) > 0)" &
                " AND (@p4 = '' OR r.billno = @p4)" &
                " AND (@p5 = 'SEL' OR r.bltype = @p5)" &
                " AND (@p6 = 'SEL' OR r.reimb_status = @p6)",
                fromDate, toDate, patientNo, patientName, billNo, billType, reimbStatus)
        End Function

    End Class

End Namespace
