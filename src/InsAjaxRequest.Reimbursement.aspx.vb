' Builds the HTML for a reimbursement dashboard and writes it straight to the response of a page
' that keeps session state. INS_Reimbursment works out a date window, normalises the patient and
' bill filters, and loads bill details from InsuranceBLL twice. It then renders up to two tables
' plus a summary panel from those DataTables. HtmlText encodes every cell value, and FilterLiteral
' escapes each value spliced into a DataTable.Select filter. The finished markup is written once,
' at the end, and kept in the _strbulder field.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports System
Imports System.Text
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.UI.HtmlControls
Imports System.IO
Imports System.Data
Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

Partial Class InsAjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Holds the StringBuilder from the last successful render, assigned just before the markup is
    ''' written; it stays unset if rendering throws.
    ''' </summary>
    Dim _strbulder As StringBuilder


    ''' <summary>
    ''' FromDate and ToDate are expected as dd/MM/yyyy. FilterBy picks the sections: "ALL" renders
    ''' both tables, "R" only the request table, and "C" or "A" only the second table. Any other
    ''' value renders neither table, but the summary panel still appears.
    ''' </summary>
    Private Sub INS_Reimbursment(FromDate As String, Optional ToDate As String = "", Optional pt_no As String = "", Optional pt_name As String = "", Optional bill_no As String = "", Optional bill_type As String = "", Optional Status As String = "All", Optional FilterBy As String = "ALL")
        Dim strbuild As New System.Text.StringBuilder
        Dim ObjPatientOldBll As New PatientBLL
        Dim ObjInsuranceBLL As New InsuranceBLL
        Dim objOPAdvancebll As New OPAdvanceBLL
        Dim objPatientBll As New PatientBLL
        Dim objSettingBLL As New SettingsBLL
        Dim objhospset As New HospitalSettingsDto
        Dim _WhereClause As String = ""
        Dim dt_billdetails_comp As New DataTable
        Dim dt_billdetails As New DataTable
        Dim dt As Data.DataTable
        Dim Gen As New GenFunction
        Dim dtbilldetailsWait As DataTable, dtBillDetailsIPList As DataTable, dtBillDetailsIPListReady As DataTable
        Dim tempBillDetailsIPListReady As DataTable
        Dim FromDatetime As DateTime
        Dim ToDatetime As DateTime
        objhospset = objSettingBLL.GetHospitalSettings()
        ' With no start date, the window ends today and reaches back by the configured insurance
        ' period. If no range is configured, the window is just today.
        If FromDate = "" Then
            FromDatetime = Date.Today
            Dim dtInsurance As DataTable = ObjInsuranceBLL.GetInsurancePeriodRange()
            Dim rangeDays As String
            ' The range is applied only when the settings table has a row and its first row holds
            ' a non-null INC_PERIODRANGE. A non-numeric value makes CDbl throw, and that happens
            ' outside the Try below.
            If (dtInsurance.Rows.Count > 0 Or dtInsurance.Rows.Count <> 0) AndAlso IsDBNull(dtInsurance.Rows(0).Item("INC_PERIODRANGE")) = False Then
                rangeDays = IIf(IsDBNull(dtInsurance.Rows(0).Item("INC_PERIODRANGE")), "", dtInsurance.Rows(0).Item("INC_PERIODRANGE"))
                ' The start goes back the range in days from today on any day of the month, e.g.
                ' the 20th with a range of 7 gives the 13th.
                FromDatetime = FromDatetime.AddDays(-CDbl(rangeDays))
            End If
        Else
            ' If ConvertToDate reports failure for the dd/MM/yyyy text, the start falls back to
            ' today rather than stopping the request.
            If Gen.ConvertToDate(FromDate, FromDatetime, "dd/MM/yyyy") = False Then
                FromDatetime = Date.Today
            End If
        End If

        ' A missing end date means today. An unparseable one collapses the window onto the start
        ' date, so only that single day is queried.
        If ToDate = "" Then
            ToDatetime = Date.Today
        Else
            If Gen.ConvertToDate(ToDate, ToDatetime, "dd/MM/yyyy") = False Then
                ToDatetime = FromDatetime
            End If
        End If


        ' Normalises the patient number through PatientBLL and echoes it back into #txtPatientID.
        ' JavaScriptStringEncode keeps quotes in the value from ending the script's string
        ' literal.
        If pt_no.Trim.Length > 0 Then
            Dim ObjpatientoldBLL2 As New PatientBLL
            pt_no = objPatientBll.PatientNumberConvert(pt_no.Trim)
            RunScript("$('#txtPatientID').val('" & HttpUtility.JavaScriptStringEncode(pt_no) & "')", False)
            _WhereClause = "a"
        Else
            pt_no = ""
        End If
        If pt_name.Trim.Length > 0 Then
            pt_name = pt_name.Trim
            _WhereClause = "a"
        Else
            pt_name = ""
        End If
        ' Bill numbers are left-padded to six digits so they compare with the stored billno text.
        ' For example, "123" becomes "000123", and a value already six or more characters long is
        ' unchanged.
        If bill_no.Trim.Length > 0 Then
            _WhereClause = "a"
            bill_no = bill_no.PadLeft(6, "0")
        Else
            bill_no = ""
        End If

        ' Translates the bill type label from the screen into its three-letter code. A label
        ' outside this list leaves bill_type as it was.
        If bill_type = "--Select--" Then
            bill_type = "SEL"
            _WhereClause = "a"
        ElseIf bill_type = "Op direct" Then
            bill_type = "RPC"
            _WhereClause = "a"
        ElseIf bill_type = "Billing" Then
            bill_type = "BIL"
            _WhereClause = "a"
        ElseIf bill_type = "Pharamcy" Then
            bill_type = "PBL"
            _WhereClause = "a"
        ElseIf bill_type = "IP Consolidate" Then

            bill_type = "IPC"
            _WhereClause = "a"
        ElseIf bill_type = "Op Consolidate" Then
            bill_type = "OPC"
            _WhereClause = "a"
        End If

        _WhereClause = _WhereClause.Trim()
        If Microsoft.VisualBasic.Right(_WhereClause.ToUpper(), 4) = " AND" Then
            _WhereClause = _WhereClause.Substring(0, _WhereClause.Length - 4)
        ElseIf Microsoft.VisualBasic.Right(_WhereClause.ToUpper(), 3) = " OR" Then
            _WhereClause = _WhereClause.Substring(0, _WhereClause.Length - 3)
        End If

        Dim reimb_status As String = "SEL"
        Dim Cancel As String = "N"
        Dim objdt_billdeatils As New DataTable
        Dim _dtvdataview As DataView
        ' The first load passes an empty bill number, so the request table is narrowed by bill
        ' later, in its Select filter. Sorting and then calling ToTable gives a copy whose row
        ' order is newest received date first, which the loops below keep.
        objdt_billdeatils = ObjInsuranceBLL.GetBillDetailsIndmode(FromDatetime, ToDatetime, pt_no, pt_name, "", "SEL", reimb_status, "Y", "", "Y")
        _dtvdataview = New DataView(objdt_billdeatils)
        _dtvdataview.Sort = "RID_RECVDDATE desc"

        dt_billdetails = _dtvdataview.ToTable()


        Dim t_DoctorFee As String, creditFormat As String
        ' creditFormat is the Format pattern later applied to each Val-converted credit amount in
        ' both tables.
        creditFormat = ObjInsuranceBLL.FormatDecimal()

        Try
            objhospset = objSettingBLL.GetHospitalSettings()

            strbuild.AppendLine("<div id='DivDashBoardOP' class='LGShadow'  >")
            strbuild.AppendLine("   " & vbTab & "<div id='DivRight1' class='Sidetab' style='display:none'>Summary Information</div>")
            ' The request table, rendered only for FilterBy "R" or "ALL".
            If FilterBy = "R" Or FilterBy = "ALL" Then
                strbuild.AppendLine("   <h1>Reimbursement Request" + "<img id='btnMaxMinOpPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 5px;margin-right: 3px;' title='Maximize'> </h1>")
                strbuild.AppendLine("   " & vbTab & "<div id='DivOutPatListPending'   >")

                strbuild.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting'>")
                strbuild.AppendLine("    <thead>")
                strbuild.AppendLine("      <tr>")
                strbuild.AppendLine("        <th align='center'>Sl#</th>")
                strbuild.AppendLine("        <th>Reimb.#</th>")
                strbuild.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbuild.AppendLine("        <th>Req. Date</th>")
                strbuild.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbuild.AppendLine("        <th>Patient ID</th>")
                strbuild.AppendLine("        <th>Patient Name</th>")
                strbuild.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbuild.AppendLine("        <th>Bill #</th>")
                strbuild.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbuild.AppendLine("        <th>Bill Date  </th>")
                strbuild.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbuild.AppendLine("        <th>Bill Type  </th>")
                strbuild.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbuild.AppendLine("        <th>Doctor</th>")
                strbuild.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbuild.AppendLine("        <th style='text-align: right;'>Amount</th>")
                strbuild.AppendLine("        <th>&nbsp;&nbsp;</th>")

                strbuild.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbuild.AppendLine("      </tr>")
                strbuild.AppendLine("     </thead>")
                strbuild.AppendLine("     <tbody >")

                Dim strstatus As String

                ' j serves both as the serial number shown in each row and as the test for the
                ' empty-table message.
                Dim j = 0
                Dim sParam As String = ""
                ' Both branches select status 'R', because this block only runs for "R" or "ALL".
                ' A bill number adds an extra condition, e.g. "000123" yields "reimb_status='R'
                ' and billno='000123'". FilterLiteral doubles any quote so the literal stays
                ' intact.
                For Each dr As Data.DataRow In IIf(FilterBy = "ALL", dt_billdetails.Select("reimb_status='R'" & IIf(bill_no = "", "", " and billno='" & FilterLiteral(bill_no) & "'")), dt_billdetails.Select("reimb_status='" & FilterLiteral(FilterBy.Substring(0, 1)) & "'" & IIf(bill_no = "", "", " and billno='" & FilterLiteral(bill_no) & "'")))
                    j += 1
                    strbuild.AppendLine("<tr>")
                    strbuild.AppendLine("<td>" & j & "</td>")
                    strbuild.AppendLine("<td>")
                    strbuild.AppendLine(HtmlText(dr("Ri_no")))
                    strbuild.AppendLine("</td>")
                    strbuild.AppendLine("<td style='width:5px'></td>")
                    strbuild.AppendLine("<td>")
                    strbuild.AppendLine(HtmlText(dr("RID_RECVDDATE")))
                    strbuild.AppendLine("</td>")
                    strbuild.AppendLine("<td style='width:5px'></td>")
                    strbuild.AppendLine("<td>" & HtmlText(dr("pt_no")) & "</td>")
                    ' Names longer than ten characters after trimming are shown bold, with the
                    ' full uppercased name also in a tooltip. Shorter names get a plain cell.
                    If dr("ptc_ptname").ToString.Trim.Length > 10 Then
                        strbuild.AppendLine("<td style='font-weight:bold' title='" & HttpUtility.HtmlEncode(StrConv(dr("ptc_ptname"), VbStrConv.Uppercase)) & "'>" & HttpUtility.HtmlEncode(StrConv(dr("ptc_ptname"), VbStrConv.Uppercase)) & "</td>")
                    Else
                        strbuild.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(dr("ptc_ptname"), VbStrConv.Uppercase)) & "</td>")
                    End If
                    strbuild.AppendLine("<td style='width:5px'></td>")

                    strbuild.AppendLine("<td>")
                    strbuild.AppendLine(HtmlText(dr("billno")))
                    strbuild.AppendLine("</td>")
                    strbuild.AppendLine("<td style='width:5px'></td>")

                    strbuild.AppendLine("<td>")
                    strbuild.AppendLine(HtmlText(dr("billdate")))
                    strbuild.AppendLine("</td>")
                    strbuild.AppendLine("<td style='width:5px'></td>")

                    strbuild.AppendLine("<td>")
                    ' Turns the stored bill type code back into a readable label. An unrecognised
                    ' code leaves the cell empty.
                    If (dr("bltype") = "OPC") Then
                        strbuild.AppendLine("Op Consolidate")
                    ElseIf (dr("bltype") = "IPC") Then
                        strbuild.AppendLine("Ip Consolidate")
                    ElseIf (dr("bltype") = "BIL") Then
                        strbuild.AppendLine("Billing")
                    ElseIf (dr("bltype") = "RPC") Then
                        strbuild.AppendLine("Op Direct")
                    ElseIf (dr("bltype") = "PBL") Then
                        strbuild.AppendLine("Pharmacy")
                    End If
                    strbuild.AppendLine("</td>")
                    strbuild.AppendLine("<td style='width:5px'></td>")

                    strbuild.AppendLine("<td style=''>")
                    strbuild.AppendLine(HtmlText(dr("doc_name")))
                    strbuild.AppendLine("</td>")
                    strbuild.AppendLine("<td style='width:5px;'></td>")

                    strbuild.AppendLine("<td style='text-align:right'>")
                    strbuild.AppendLine(Format(Val(dr("credit")), creditFormat))
                    strbuild.AppendLine("</td>")


                    sParam = ""
                    ' The link cell carries the bill serial, bill type and ric serial as encoded
                    ' data- attributes. FormType is REQ for every row in this table.
                    sParam = "data-billslno='" & HtmlText(dr("billslno")) & "'"
                    sParam += "data-billtype='" & HtmlText(dr("bltype")) & "'"
                    sParam += "data-ricslno='" & HtmlText(dr("ric_slno")) & "'"

                    sParam += "data-FormType='REQ'"
                    strbuild.AppendLine("<td class='PLink' " & sParam & "  style='width:5px'></td>")
                    strbuild.AppendLine("<td><div class='Completed RowLegend' title='Pending'>Requested</div></td>")
                    strbuild.AppendLine("</tr>")
                Next
                ' When no row matched, a single placeholder row spans the table instead of leaving
                ' the body empty.
                If j = 0 Then
                    strbuild.AppendLine("<tr>")
                    strbuild.AppendLine("<td colspan='22' style='text-align:center'>No Pending Reimbursement Requests !</td>")
                    strbuild.AppendLine("</tr>")
                End If
                strbuild.AppendLine("        </tbody></table>")
                strbuild.AppendLine("    </div>")
            End If
            ' The second load passes bill_no to the business layer itself. The loop below and the
            ' summary counts still apply their own billno condition.
            objdt_billdeatils = ObjInsuranceBLL.GetBillDetailsIndmode(FromDatetime, ToDatetime, pt_no, pt_name, bill_no, "SEL", reimb_status, "Y", "", "Y")
            Dim _dtvdataview2 As DataView
            _dtvdataview2 = New DataView(objdt_billdeatils)
            _dtvdataview2.Sort = "RID_RECVDDATE desc"
            dt_billdetails_comp = _dtvdataview2.ToTable()
            ' The processed/acknowledged table, rendered for "ALL", "C" or "A".
            If FilterBy = "ALL" Or FilterBy = "C" Or FilterBy = "A" Then
                strbuild.AppendLine("   <h1>Reimbursement Pending Request " + "<img id='btnMaxMinOpCompletedList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 7px;margin-right: 3px;' title='Maximize'></h1>")
                strbuild.AppendLine("   " & vbTab & "<div id='DivOutPatListCompleted'  >")

                strbuild.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblFBCompleted'>")
                strbuild.AppendLine("    <thead>")
                strbuild.AppendLine("      <tr>")
                strbuild.AppendLine("        <th align='center'>Sl#</th>")
                strbuild.AppendLine("        <th>Reimb.#</th>")
                strbuild.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbuild.AppendLine("        <th>Req. Date</th>")
                strbuild.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbuild.AppendLine("        <th>Patient ID</th>")
                strbuild.AppendLine("        <th>Patient Name</th>")
                strbuild.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbuild.AppendLine("        <th>Bill #</th>")
                strbuild.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbuild.AppendLine("        <th>Bill Date  </th>")
                strbuild.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbuild.AppendLine("        <th>Bill Type  </th>")
                strbuild.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbuild.AppendLine("        <th>Doctor</th>")
                strbuild.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbuild.AppendLine("        <th style='text-align: right;'>Amount</th>")
                strbuild.AppendLine("        <th>&nbsp;&nbsp;</th>")

                strbuild.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbuild.AppendLine("      </tr>")
                strbuild.AppendLine("     </thead>")
                strbuild.AppendLine("     <tbody >")

                Dim strstatus As String

                Dim j = 0
                Dim sParam As String = ""
                ' For "ALL", every row is taken, narrowed only by bill number when one is given.
                ' For "C" or "A", the filter selects that status letter.
                For Each dr As Data.DataRow In IIf(FilterBy = "ALL", IIf(bill_no = "", dt_billdetails_comp.Rows, dt_billdetails_comp.Select("billno='" & FilterLiteral(bill_no) & "'")), dt_billdetails_comp.Select("reimb_status='" & FilterLiteral(FilterBy.Substring(0, 1)) & "'" & IIf(bill_no = "", "", " and billno='" & FilterLiteral(bill_no) & "'")))
                    ' Rows with status R or Y are skipped, so under "ALL" this table shows the
                    ' rest. For example, with statuses R, C, A, Y, it renders only the C and A
                    ' rows, numbered 1 and 2.
                    If dr("reimb_status") <> "R" And dr("reimb_status") <> "Y" Then
                        j += 1
                        strbuild.AppendLine("<tr>")
                        strbuild.AppendLine("<td>" & j & "</td>")
                        strbuild.AppendLine("<td>")
                        strbuild.AppendLine(HtmlText(dr("Ri_no")))
                        strbuild.AppendLine("</td>")
                        strbuild.AppendLine("<td style='width:5px'></td>")
                        strbuild.AppendLine("<td>")
                        strbuild.AppendLine(HtmlText(dr("RID_RECVDDATE")))
                        strbuild.AppendLine("</td>")
                        strbuild.AppendLine("<td style='width:5px'></td>")

                        strbuild.AppendLine("<td>" & HtmlText(dr("pt_no")) & "</td>")

                        ' Unlike the request table, every name here is bold, with no length test;
                        ' overly long text is meant to be cut off by the ellipsis style.
                        strbuild.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                        strbuild.AppendLine(HttpUtility.HtmlEncode(StrConv(dr("ptc_ptname"), VbStrConv.Uppercase)))
                        strbuild.AppendLine("</td>")
                        strbuild.AppendLine("<td style='width:5px'></td>")

                        strbuild.AppendLine("<td>")
                        strbuild.AppendLine(HtmlText(dr("billno")))
                        strbuild.AppendLine("</td>")
                        strbuild.AppendLine("<td style='width:5px'></td>")

                        strbuild.AppendLine("<td>")
                        strbuild.AppendLine(HtmlText(dr("billdate")))
                        strbuild.AppendLine("</td>")
                        strbuild.AppendLine("<td style='width:5px'></td>")

                        strbuild.AppendLine("<td>")
                        If (dr("bltype") = "OPC") Then
                            strbuild.AppendLine("Op Consolidate")
                        ElseIf (dr("bltype") = "IPC") Then
                            strbuild.AppendLine("Ip Consolidate")
                        ElseIf (dr("bltype") = "BIL") Then
                            strbuild.AppendLine("Billing")
                        ElseIf (dr("bltype") = "RPC") Then
                            strbuild.AppendLine("Op Direct")
                        ElseIf (dr("bltype") = "PBL") Then
                            strbuild.AppendLine("Pharmacy")
                        End If
                        strbuild.AppendLine("</td>")
                        strbuild.AppendLine("<td style='width:5px'></td>")

                        strbuild.AppendLine("<td >")
                        strbuild.AppendLine(HtmlText(dr("doc_name")))
                        strbuild.AppendLine("</td>")
                        strbuild.AppendLine("<td style='width:5px'></td>")

                        strbuild.AppendLine("<td style='text-align:right'>")
                        strbuild.AppendLine(Format(Val(dr("credit")), creditFormat))
                        strbuild.AppendLine("</td>")


                        sParam = ""
                        sParam = "data-billslno='" & HtmlText(dr("billslno")) & "'"
                        sParam += "data-billtype='" & HtmlText(dr("bltype")) & "'"
                        sParam += "data-ricslno='" & HtmlText(dr("ric_slno")) & "'"
                        ' C rows open as CHK and A rows as ACK. A row with any other status gets
                        ' neither a FormType attribute nor a status legend cell.
                        If dr("reimb_status") = "C" Then
                            sParam += "data-FormType='CHK'"
                        ElseIf dr("reimb_status") = "A" Then
                            sParam += "data-FormType='ACK'"
                        End If
                        strbuild.AppendLine("<td class='PLink' " & sParam & "  style='width:5px'></td>")
                        If dr("reimb_status") = "C" Then
                            strbuild.AppendLine("<td><div class='Consulted RowLegend' title='Sent'>Processed</div></td>")
                        ElseIf dr("reimb_status") = "A" Then
                            strbuild.AppendLine("<td><div class='Arrived RowLegend' title='Approved'>Acknowledged</div></td>")
                        End If
                        strbuild.AppendLine("</tr>")
                    End If
                Next
                ' Placeholder row shown when nothing survived the status test above.
                If j = 0 Then
                    strbuild.AppendLine("<tr>")
                    strbuild.AppendLine("<td colspan='22' style='text-align:center'>No  Reimbursement Pending Requests !</td>")
                    strbuild.AppendLine("</tr>")
                End If
                strbuild.AppendLine("        </tbody></table>")
                strbuild.AppendLine("    </div>")
            End If
            strbuild.AppendLine(" </div>")
            ' The summary panel is built regardless of FilterBy, so its counts cover all statuses
            ' even when a table is hidden.
            Dim _TotalRequests As Integer = 0
            Dim statusCount As Integer
            Dim _Numarray As String = ""
            Dim _DivSumm As New DataTable

            strbuild.AppendLine("         <div id='DivRightSummary' class='LGShadow Clsdisplay'  >                  ")
            strbuild.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt='' style='top: 200px;position: absolute;left: -3px;'/></div>                  ")
            strbuild.AppendLine(" " & vbTab & "<h1 style='margin-top: 0px;'>Summary Information</h1>             ")

            strbuild.AppendLine("      <!-- Summary Values and Notes -->   <div style='height: 392px;overflow: auto;'>                              ")
            strbuild.AppendLine("     <div class='SummaryMain'>                                        ")
            ' Counts the R rows in the first table under the same bill filter as the request loop.
            ' The LINQ projection adds nothing beyond the row count.
            statusCount = (From rows In dt_billdetails.Select("[reimb_status]='R'" & IIf(bill_no = "", "", " and billno='" & FilterLiteral(bill_no) & "'")) Select rows.Item(0)).Count
            _TotalRequests = _TotalRequests + statusCount
            strbuild.AppendLine("     " & vbTab & "<div class='SummaryCount' page_code='R'>" & statusCount & "</div>")
            strbuild.AppendLine("         <div class='SummaryNote' page_code='R'>Requests</div>          ")
            strbuild.AppendLine("     </div>")

            'Claimed Reimb
            statusCount = (From rows In dt_billdetails_comp.Select("[reimb_status]='C'" & IIf(bill_no = "", "", " and billno='" & FilterLiteral(bill_no) & "'")) Select rows.Item(0)).Count
            ' Processed (C) rows come from the second table. Each count is added to
            ' _TotalRequests.
            _TotalRequests = _TotalRequests + statusCount
            strbuild.AppendLine("     <div class='SummaryMain'>                                        ")
            strbuild.AppendLine("     " & vbTab & "<div class='SummaryCount' page_code='C'>" & statusCount & "</div>")
            strbuild.AppendLine("         <div class='SummaryNote' page_code='C'>Processed</div>          ")
            strbuild.AppendLine("     </div>")

            'Received Reimb
            statusCount = (From rows In dt_billdetails_comp.Select("[reimb_status]='A'" & IIf(bill_no = "", "", " and billno='" & FilterLiteral(bill_no) & "'")) Select rows.Item(0)).Count
            ' Acknowledged (A) rows also come from the second table. Y rows, and any status other
            ' than R, C or A, are not counted anywhere.
            _TotalRequests = _TotalRequests + statusCount
            strbuild.AppendLine("     <div class='SummaryMain'>                                        ")
            strbuild.AppendLine("     " & vbTab & "<div class='SummaryCount' page_code='A'>" & statusCount & "</div>")
            strbuild.AppendLine("         <div class='SummaryNote' page_code='A'>Acknowledged</div>        ")
            strbuild.AppendLine("     </div>")

            strbuild.AppendLine("     <div class='SummaryMain'>                                        ")
            ' The total is the sum of the three counts, e.g. 4 requests, 2 processed and 1
            ' acknowledged give 7. The page_code values tie each summary box to a status letter,
            ' with TPRE for the total.
            strbuild.AppendLine("     " & vbTab & "<div class='SummaryCount' page_code='TPRE'>" & _TotalRequests & "</div>")
            strbuild.AppendLine("         <div class='SummaryNote' page_code='TPRE'><b class='DocName'>Total Requests</b></div>  ")
            strbuild.AppendLine("     </div>")


            strbuild.AppendLine("     </div>")

            strbuild.AppendLine(" </div> ")
            ' The field is assigned only after the whole document has been built, so it never
            ' holds a partial render.
            _strbulder = strbuild
            ' All markup goes out in this single write. An exception anywhere earlier in the Try
            ' therefore sends none of this HTML.
            Response.Write(strbuild.ToString)

        Catch ex As Exception
            Dim objclsFunctions As New GenFunction
            ' Failures are logged with the method name, message and raw request URL, then
            ' swallowed, so the caller receives no HTML and no error.
            objclsFunctions.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Concatenating with an empty string turns any value into text, with Nothing becoming empty,
    ''' before HTML encoding.
    ''' </summary>
    Private Shared Function HtmlText(value As Object) As String
        Return HttpUtility.HtmlEncode("" & value)
    End Function

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a quoted DataTable.Select literal, e.g.
    ''' O'Neil becomes O''Neil.
    ''' </summary>
    Private Shared Function FilterLiteral(value As String) As String
        Return value.Replace("'", "''")
    End Function


End Class
