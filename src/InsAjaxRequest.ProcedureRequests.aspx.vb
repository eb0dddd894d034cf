Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Text
Imports System.Web
Imports System.Configuration


Partial Class InsAjaxRequest
    Inherits System.Web.UI.Page


#Region "PriorAuthoriation Request"
    ''' <summary>
    ''' Writes an HTML fragment for procedure pre-authorization requests straight to the response.
    ''' Dates are "dd/MM/yyyy", and empty or unparseable dates get the defaults below. ppage
    ''' "Insprereq" selects the detailed list; otherwise FilterBy picks which lists render.
    ''' </summary>
    Private Sub INS_PSRequestPRO(ByVal fromDate As String, ByVal todate As String, Optional ByVal Status As String = "All", Optional ByVal TPA As String = "", Optional ByVal Insurance As String = "", Optional ByVal Doctor As String = "", Optional ByVal ppage As String = "", Optional ByVal ptno As String = "", Optional ByVal FilterBy As String = "ALL")
        Dim iCount As Integer = 0
        Dim gn As GenFunction = New GenFunction
        Dim insbll As New InsuranceBLL
        Dim OPbll As New OutPatientBLL
        Dim apptbll As New AppointmentBLL
        Dim mnthtodate As Date

        ' ds is filled only in the dashboard branch, by the sent-list query. It feeds the sent
        ' table and the S, Q, D, W and Y summary counts. The detailed Insprereq branch never fills
        ' it.
        Dim ds As New DataTable
        Dim sb As New StringBuilder()
        ' slno numbers the rows of the pending and sent lists. Each list resets it to 0 before its
        ' loop, and iCount numbers the detailed list separately, so the counters never mix.
        Dim slno As Integer = 0
        ' sMarkStatus is shared by every mark row of every request. Each mark row overwrites it
        ' before it is compared, so a value from one row is never read for the next.
        Dim sMarkStatus As String = ""
        Dim indb As String

        ' hospSettings supplies WebImagePath, the base of the patient photo URLs in both dashboard
        ' lists. The detailed list does not use it.
        Dim setbll As New SettingsBLL()
        Dim hospSettings As New HospitalSettingsDto()

        Dim Rbll As New ReferenceBLL
        Dim INRbll As New InvestigationBLL
        Dim udbll As New DoctorBLL
        Dim menbll As New MenuBLL
        Dim patbll As New PatientBLL

        ' FilterBy must be non-empty because its first character is taken with Substring(0, 1)
        ' further down. In VB, Nothing also compares equal to "", so a missing value becomes "ALL"
        ' as well.
        If FilterBy = "" Or FilterBy = "undefined" Then FilterBy = "ALL"

        Try
            ' The settings are read first inside the Try, so a failure here also ends in the Catch
            ' and writes nothing.
            hospSettings = setbll.GetHospitalSettings()

            ' bllob is a second InsuranceBLL. It reads the web link here and the approval files of
            ' the detailed list. insbll runs the request, procedure, mark and period-range
            ' queries.
            Dim bllob As New InsuranceBLL
            Dim dsweb As Data.DataTable = bllob.Getweblink()
            ' Row 0 of Getweblink must exist and hold a value. An empty table or a null value
            ' throws into the Catch below, and the page then writes nothing.
            If IsDBNull(dsweb.Rows(0)(0)) Then
                Throw New Exception("Field HOC_WEB_IMAGEPATH in hospital table is empty")
            End If
            ' imageurl is the base of the approval-file links in the detailed list only. Patient
            ' photos in the dashboard lists are built from hospSettings.WebImagePath instead.
            Dim imageurl As String = dsweb.Rows(0)(0).ToString()

            Dim dsCdoc As New DataTable
            ' dtProcData is refilled for each request in the detailed list. Whether it has rows
            ' decides if the request is shown at all, and its rows become the procedure cells.
            Dim dtProcData As New DataTable
            ' dtMarks is refilled for each Sent or closed request in the detailed list. It is read
            ' only for its INS_MARK column to set the three status flags.
            Dim dtMarks As New DataTable
            Dim mnthfromdate As Date
            indb = ""

            ' With no from-date, the start goes back INC_PERIODRANGE days from today.
            If fromDate = "" Then
                ' The start of the range begins at today's date. The period range, when present,
                ' is then subtracted from it.
                mnthfromdate = Date.Today
                Dim dsmnth As DataTable = insbll.GetInsurancePeriodRange()
                ' With no row, or a null range, the start stays at today.
                If (dsmnth.Rows.Count > 0 Or Not dsmnth.Rows.Count = 0) AndAlso Not IsDBNull(dsmnth.Rows(0).Item("INC_PERIODRANGE")) Then
                    Dim Perdays As String
                    Dim perioddays As Double
                    ' The null branch of IIf cannot be taken here because the If above already
                    ' excluded DBNull. CDbl of a non-numeric value throws into the Catch, so
                    ' nothing is written.
                    perioddays = CDbl(IIf(IsDBNull(dsmnth.Rows(0).Item("INC_PERIODRANGE")), "", dsmnth.Rows(0).Item("INC_PERIODRANGE")))
                    ' Perdays is the day of the month minus the range. Example: on day 10 with a
                    ' range of 30, Perdays is -20 and the start moves into an earlier month. The
                    ' recomputation below, from Date.Now, lands on the same day 30 days back.
                    Perdays = mnthfromdate.Day - perioddays
                    mnthfromdate = mnthfromdate.AddDays(-perioddays)

                    If Perdays < 0 Then
                        mnthfromdate = DateAdd(DateInterval.Day, -perioddays, Date.Now).Date
                    End If
                End If

            Else
                ' An unparseable from-date falls back to today.
                If gn.ConvertToDate(fromDate, mnthfromdate, "dd/MM/yyyy") = False Then
                    ' Only a False result from ConvertToDate substitutes today. A from-date that
                    ' parses is left as parsed.
                    mnthfromdate = Date.Today
                End If
            End If
            ' With no to-date, the range ends today. Together with an empty from-date, this gives
            ' the period-range window ending today.
            If todate = "" Then
                mnthtodate = Date.Today
            Else
                ' An unparseable to-date falls back to the from-date, which gives a one-day range.
                If gn.ConvertToDate(todate, mnthtodate, "dd/MM/yyyy") = False Then
                    ' Example: to-date "31/31/2020" does not parse, so the range becomes the
                    ' from-date alone.
                    mnthtodate = mnthfromdate
                End If
            End If
            ' A blank patient number skips the conversion entirely and passes "" to every query
            ' below.
            If ptno <> "" Then
                ' The entered number is converted first. A result of Nothing, or of eight or ten
                ' zero characters, is cleared to "", the same value a blank entry gives.
                ptno = patbll.PatientNumberConvert(ptno)
                If ptno = "0000000000" Or ptno Is Nothing Or ptno = "00000000" Then
                    ptno = ""
                End If
            Else
                ' Any empty entry stays "", so ptno is never Nothing when it reaches the queries.
                ptno = ""
            End If
            ' Both dates are converted a second time from the raw strings, after the defaults
            ' above have been applied. The queries receive whatever these calls leave in place, so
            ' moving or removing them changes the range.
            gn.ConvertToDate(fromDate, mnthfromdate, "dd/MM/yyyy")
            gn.ConvertToDate(todate, mnthtodate, "dd/MM/yyyy")
            Dim url As String
            Dim nsubmenuid As Object
            Dim module1 As Object
            Dim MainMenuId As Object
            Dim MenuUrl As Object

            Dim DtMenu As New DataTable
            ' The PATIENT_SEARCH menu row supplies the base of the View Patient Record link.
            ' Without that row, url stays Nothing and data-url carries only the query part,
            ' starting at "&Access=S".
            DtMenu = menbll.GetMenuFromUniqId("PATIENT_SEARCH", "")

            ' With no PATIENT_SEARCH row, the four Object variables stay Nothing and url is never
            ' assigned. The View Patient Record links below then start directly with the query
            ' parameters.
            If DtMenu.Rows.Count > 0 Then
                ' Each DBNull column becomes "", so a missing piece leaves an empty parameter
                ' value. For example, a null CMODULE ends the URL with "&Module=".
                nsubmenuid = IIf(IsDBNull(DtMenu.Rows(0)("NSUBMENU_ID")), "", DtMenu.Rows(0)("NSUBMENU_ID"))
                module1 = IIf(IsDBNull(DtMenu.Rows(0)("CMODULE")), "", DtMenu.Rows(0)("CMODULE"))
                MainMenuId = IIf(IsDBNull(DtMenu.Rows(0)("NMAIN_MENU")), "", DtMenu.Rows(0)("NMAIN_MENU"))
                MenuUrl = IIf(IsDBNull(DtMenu.Rows(0)("CMENU_URL")), "", DtMenu.Rows(0)("CMENU_URL"))
                ' The link is the menu URL followed by the submenu id, main menu and module as
                ' query parameters.
                url = MenuUrl & "&Nsubmenuid=" & nsubmenuid & "&Submenuid=" & MainMenuId & "&Module=" & module1
            End If

            ' "Insprereq" renders only the detailed per-procedure list. Any other ppage renders
            ' the pending and sent lists plus the summary.
            If ppage = "Insprereq" Then
                ' Only this branch replaces a Nothing Insurance with "". The dashboard branch
                ' passes Insurance to its queries unchanged.
                If Insurance Is Nothing Then
                    Insurance = ""
                End If
                ' The dates and the TPA, Insurance, Doctor and ptno filters reach the query. The
                ' two "ALL" arguments keep it from narrowing by request status.
                dsCdoc = insbll.GetProcedureRequests(mnthfromdate, mnthtodate, "ALL", "Insprereq", TPA, Insurance, Doctor, ptno, "ALL")

                ' The table has nineteen columns: eight request columns from Sl# to Status, then
                ' eleven procedure columns from Procedure to Approval File. Every body row below
                ' writes exactly that many cells.
                sb.AppendLine("<div id='DivDashBoardOP' class='' style='' >")
                sb.AppendLine("   	<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
                sb.AppendLine("   	<div id='DivOutPatListPending'>")
                sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable' id='tblInsOpWaiting'>")
                sb.AppendLine("    <thead>")
                sb.AppendLine("      <tr>")
                sb.AppendLine("        <th style='width:2%;text-align:center'>Sl#</th>")
                sb.AppendLine("        <th style='width:5%;'>Policy/Card No.</th>")
                sb.AppendLine("        <th style='width:5%;padding-right: 2%;'>Patient ID</th>")
                sb.AppendLine("        <th style='width:5%;'>Patient Name</th>")
                sb.AppendLine("        <th style='width:5%;'>TPA</th>")
                sb.AppendLine("        <th style='width:5%;'>Insurance</th>")
                sb.AppendLine("        <th style='width:5%;'>Req. Date</th>")
                sb.AppendLine("        <th style='width:5%;'>Status</th>")
                sb.AppendLine("        <th style='width:5%;'>Procedure</th>")
                sb.AppendLine("        <th style='width:5%;'>Qty</th>")
                sb.AppendLine("        <th style='width:5%;text-align:right;'>Rate</th>")
                sb.AppendLine("        <th style='width:5%;  padding-right: 2%;'>Discount</th>")
                sb.AppendLine("        <th style='width:5%;  padding-right: 2%;'>NetAmount</th>")
                sb.AppendLine("        <th style='width:5%;'>Proc.Status</th>")
                sb.AppendLine("        <th style='width:5%; padding-right: 1%;'>Appr/Rej Date</th>")
                sb.AppendLine("        <th style='width:5%; padding-right: 1%;'>Appr Code</th>")
                sb.AppendLine("        <th style='width:5%; padding-right: 1%;'>App.Exp. Date</th>")
                sb.AppendLine("        <th style='width:5%; padding-right: 1%;'>Remark</th>")
                sb.AppendLine("        <th style='width:5%; '>Approval File</th>")
                sb.AppendLine("      </tr>")
                sb.AppendLine("    </thead>")
                sb.AppendLine("    <tbody>")
                ' An empty result leaves the tbody with no rows. Unlike the dashboard lists, this
                ' list writes no placeholder row.
                If dsCdoc.Rows.Count > 0 Then
                    For i As Integer = 0 To dsCdoc.Rows.Count - 1

                        ' Status filters procedures, not requests. The request query above is
                        ' given "ALL", and a request with no procedure matching Status is skipped
                        ' here, so iCount numbers only the rows actually shown.
                        dtProcData = insbll.GetProcedureDetails_pro(dsCdoc.Rows(i)("INC_SLNO").ToString(), Status, "N")
                        If dtProcData.Rows.Count > 0 Then
                            iCount = iCount + 1
                            sb.AppendLine("      <tr>")
                            ' iCount rises only for requests that have matching procedures, so the
                            ' serial numbers stay consecutive. For example, they run 1, 2, 3 even
                            ' when a request fetched between them was skipped.
                            sb.AppendLine("      <td style='width:2%;text-align:center'>" & iCount & "</td>")
                            ' ProperCase capitalises the first letter of each word and lowers the
                            ' rest, so a policy number "ABC123" prints as "Abc123". The result
                            ' then passes through HtmlText before it is written.
                            sb.AppendLine("      <td style='width:5%;'>" & HtmlText(IIf(IsDBNull(dsCdoc.Rows(i)("INS_POLICYNO")), "", StrConv(dsCdoc.Rows(i)("INS_POLICYNO").ToString(), VbStrConv.ProperCase))) & "</td>")
                            sb.AppendLine("      <td style='width:5%;'>" & HtmlText(IIf(IsDBNull(dsCdoc.Rows(i)("PatientNo")), "", StrConv(dsCdoc.Rows(i)("PatientNo").ToString(), VbStrConv.ProperCase))) & "</td>")
                            ' The name cell is left open so the VIP image below lands inside it;
                            ' it is closed after the PType check.
                            sb.AppendLine("      <td style='width:5%;text-overflow: ellipsis;max-width: 110px;' title='" & HtmlText(IIf(IsDBNull(dsCdoc.Rows(i)("PTC_PTNAME")), "", StrConv(dsCdoc.Rows(i)("PTC_PTNAME").ToString(), VbStrConv.ProperCase))) & "'>" & HtmlText(IIf(IsDBNull(dsCdoc.Rows(i)("PTC_PTNAME")), "", StrConv(dsCdoc.Rows(i)("PTC_PTNAME").ToString(), VbStrConv.ProperCase))))

                            ' PType is proper-cased before the comparison below, so the test is
                            ' effectively case-insensitive for the two VIP codes.
                            Dim PType As Object = IIf(IsDBNull(dsCdoc.Rows(i)("PType")), "", StrConv(dsCdoc.Rows(i)("PType").ToString(), VbStrConv.ProperCase))
                            ' PType has been proper-cased, so "VI" or "vi" arrive here as "Vi",
                            ' and "VV" as "Vv".
                            If PType = "Vi" Then
                                ' vip.png is used for "Vi" and vvip.png for "Vv". Any other value,
                                ' including a null PType turned into "", adds no image to the name
                                ' cell.
                                sb.AppendLine(" <img src='../Img/vip.png' title='' style=' '>")
                            ElseIf PType = "Vv" Then
                                sb.AppendLine(" <img src='../Img/vvip.png' title='' style=' '>")
                            End If
                            sb.AppendLine("</td>")
                            sb.AppendLine("      <td style='width:5%;'>" & HtmlText(IIf(IsDBNull(dsCdoc.Rows(i)("TPA_NAME")), "", StrConv(dsCdoc.Rows(i)("TPA_NAME").ToString(), VbStrConv.ProperCase))) & "</td>")
                            sb.AppendLine("      <td style='width:5%;text-overflow: ellipsis;max-width: 60px;' title='" & HtmlText(IIf(IsDBNull(dsCdoc.Rows(i)("INC_DESC")), "", StrConv(dsCdoc.Rows(i)("INC_DESC").ToString(), VbStrConv.ProperCase))) & "'>" & HtmlText(IIf(IsDBNull(dsCdoc.Rows(i)("INC_DESC")), "", StrConv(dsCdoc.Rows(i)("INC_DESC").ToString(), VbStrConv.ProperCase))) & "</td>")
                            ' INS_DATE is printed in whatever text form ToString gives the column
                            ' value, then proper-cased. No date format is applied here.
                            sb.AppendLine("      <td style='width:5%;'> " & HtmlText(IIf(IsDBNull(dsCdoc.Rows(i)("INS_DATE")), "", StrConv(dsCdoc.Rows(i)("INS_DATE").ToString(), VbStrConv.ProperCase))) & "</td>")
                            ' The three flags are declared inside the request loop, so marks from
                            ' one request never carry over into the next.
                            Dim openApp As Integer = 0
                            Dim openPend As Integer = 0
                            Dim openRej As Integer = 0
                            ' Only S and Y consult the procedure marks. N prints Not Sent, and R,
                            ' Q, D, I, E and W print fixed labels. A null INC_CLOSE becomes ""
                            ' and, like any code not listed, writes no Status cell.
                            If IIf(IsDBNull(dsCdoc.Rows(i)("INC_CLOSE")), "", dsCdoc.Rows(i)("INC_CLOSE")) = "N" Then
                                sb.AppendLine("<td style='width:5%;text-align:left;'> Not Sent </td>")
                            ElseIf IIf(IsDBNull(dsCdoc.Rows(i)("INC_CLOSE")), "", dsCdoc.Rows(i)("INC_CLOSE")) = "S" Then
                                ' For a Sent request the label comes from the INS_MARK values of
                                ' its procedures. Y and N together, with or without R, give
                                ' Partialy Approved. R alone, or Y with R, gives Completed(R). Y
                                ' alone gives Completed(F). N with R gives Partialy Rejected.
                                ' Anything else, such as only N marks or no rows, falls back to
                                ' Sent.
                                dtMarks = insbll.GetProcedureDetails(IIf(IsDBNull(dsCdoc.Rows(i)("INC_SLNO")), "", dsCdoc.Rows(i)("INC_SLNO")), "Y,N,R", "N")
                                ' The flags only ever move from 0 to 1, so the order of the mark
                                ' rows does not matter and one row of a kind is enough. Example:
                                ' marks Y, Y, R set openApp and openRej, giving Completed(R).
                                For m As Integer = 0 To dtMarks.Rows.Count - 1
                                    sMarkStatus = IIf(IsDBNull(dtMarks.Rows(m)("INS_MARK")), "", dtMarks.Rows(m)("INS_MARK").ToString())
                                    If sMarkStatus = "Y" Then
                                        openApp = 1
                                    ElseIf sMarkStatus = "N" Then
                                        openPend = 1
                                    ElseIf sMarkStatus = "R" Then
                                        openRej = 1
                                    End If
                                Next
                                ' Example: marks Y and N give openApp 1, openPend 1 and openRej 0,
                                ' so the first test holds and the cell reads Partialy Approved.
                                ' Marks N, N give only openPend, which reaches the final Else and
                                ' prints Sent.
                                If (openApp = 1 And openPend = 1 And openRej = 1) Or (openApp = 1 And openPend = 1 And openRej = 0) Then
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Partialy Approved/Pending/Rejected'> Partialy Approved </td>")
                                ElseIf (openApp = 1 And openPend = 0 And openRej = 1) Or (openApp = 0 And openPend = 0 And openRej = 1) Then
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Partially Approved&PartiallyRejected or fully Rejected'> Completed(R) </td>")
                                ElseIf openApp = 1 And openPend = 0 And openRej = 0 Then
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Fully Approved'> Completed(F) </td>")
                                ElseIf openApp = 0 And openPend = 1 And openRej = 1 Then
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Partialy Pending/Rejected'> Partialy Rejected </td>")
                                Else
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Sent'> Sent </td>")
                                End If
                            ElseIf IIf(IsDBNull(dsCdoc.Rows(i)("INC_CLOSE")), "", dsCdoc.Rows(i)("INC_CLOSE")) = "Y" Then
                                ' The table left from an earlier request's lookup is emptied
                                ' before the reference is replaced by this request's lookup.
                                dtMarks.Clear()
                                ' The Y branch uses the same mark-to-label mapping as the S branch
                                ' above, so the two must change together.
                                dtMarks = insbll.GetProcedureDetails(IIf(IsDBNull(dsCdoc.Rows(i)("INC_SLNO")), "", dsCdoc.Rows(i)("INC_SLNO")), "Y,N,R", "N")

                                ' The same accumulation as the S branch. The flags are still 0
                                ' here because each request declares them afresh.
                                For m As Integer = 0 To dtMarks.Rows.Count - 1
                                    sMarkStatus = IIf(IsDBNull(dtMarks.Rows(m)("INS_MARK")), "", dtMarks.Rows(m)("INS_MARK").ToString())
                                    If sMarkStatus = "Y" Then
                                        openApp = 1
                                    ElseIf sMarkStatus = "N" Then
                                        openPend = 1
                                    ElseIf sMarkStatus = "R" Then
                                        openRej = 1
                                    End If
                                Next
                                If (openApp = 1 And openPend = 1 And openRej = 1) Or (openApp = 1 And openPend = 1 And openRej = 0) Then
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Partialy Approved/Pending/Rejected'> Partialy Approved </td>")
                                ElseIf (openApp = 1 And openPend = 0 And openRej = 1) Or (openApp = 0 And openPend = 0 And openRej = 1) Then
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Partially Approved&PartiallyRejected or fully Rejected'> Completed(R) </td>")
                                ElseIf openApp = 1 And openPend = 0 And openRej = 0 Then
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Fully Approved'> Completed(F) </td>")
                                ElseIf openApp = 0 And openPend = 1 And openRej = 1 Then
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Partialy Pending/Rejected'> Partialy Rejected </td>")
                                Else
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Sent'> Sent </td>")
                                End If
                            ElseIf IIf(IsDBNull(dsCdoc.Rows(i)("INC_CLOSE")), "", dsCdoc.Rows(i)("INC_CLOSE")) = "R" Then
                                ' R and the query codes Q, D, I, E and W map straight to fixed
                                ' labels without any procedure lookup.
                                sb.AppendLine("<td style='width:5%;text-align:left;'> Rejected </td>")
                            ElseIf IIf(IsDBNull(dsCdoc.Rows(i)("INC_CLOSE")), "", dsCdoc.Rows(i)("INC_CLOSE")) = "Q" Then
                                sb.AppendLine("<td style='width:5%;text-align:left;'> Ext. Query Asked </td>")
                            ElseIf IIf(IsDBNull(dsCdoc.Rows(i)("INC_CLOSE")), "", dsCdoc.Rows(i)("INC_CLOSE")) = "D" Then
                                sb.AppendLine("<td style='width:5%;text-align:left;'> Ext. Query Replied </td>")
                            ElseIf IIf(IsDBNull(dsCdoc.Rows(i)("INC_CLOSE")), "", dsCdoc.Rows(i)("INC_CLOSE")) = "I" Then
                                sb.AppendLine("<td style='width:5%;text-align:left;'> Int. Query Asked </td>")
                            ElseIf IIf(IsDBNull(dsCdoc.Rows(i)("INC_CLOSE")), "", dsCdoc.Rows(i)("INC_CLOSE")) = "E" Then
                                sb.AppendLine("<td style='width:5%;text-align:left;'> Int. Query Replied </td>")
                            ElseIf IIf(IsDBNull(dsCdoc.Rows(i)("INC_CLOSE")), "", dsCdoc.Rows(i)("INC_CLOSE")) = "W" Then
                                sb.AppendLine("<td style='width:5%;text-align:left;'> Ext. Query Submitted </td>")

                            End If
                            Dim scanfile As Integer = 0
                            ' Each procedure row in dtProcData writes eleven cells. A request with
                            ' three matching procedures therefore spans three table rows: the
                            ' first shares the request cells and the other two start with blanks.
                            For d As Integer = 0 To dtProcData.Rows.Count - 1
                                ' The first procedure shares the request's row. Each later
                                ' procedure closes that row and opens a new one with eight blank
                                ' cells, one for each request column from Sl# to Status, so its
                                ' cells line up under Procedure.
                                If d <> 0 Then
                                    ' The previous row is closed here, at the start of the next
                                    ' procedure, rather than at the end of each iteration. This
                                    ' lets the first procedure reuse the row that was opened with
                                    ' the request cells.
                                    sb.AppendLine("      </tr>")
                                    sb.AppendLine("      <tr>")
                                    sb.AppendLine("      <td style='width:5%;text-align:left'></td>")
                                    sb.AppendLine("      <td style='width:5%;'></td>")
                                    sb.AppendLine("      <td style='width:5%;'></td>")
                                    sb.AppendLine("      <td style='width:5%;'></td>")
                                    sb.AppendLine("      <td style='width:5%;'></td>")
                                    sb.AppendLine("      <td style='width:5%;'></td>")
                                    sb.AppendLine("      <td style='width:5%;'></td>")
                                    sb.AppendLine("      <td style='width:5%;'></td>")
                                End If
                                ' The full proper-cased description goes in the title, so the
                                ' tooltip shows it when the 100px ellipsis cuts the visible text.
                                sb.AppendLine("      <td style='width:5%;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(IIf(IsDBNull(dtProcData.Rows(d)("PDC_DESC")), "", StrConv(dtProcData.Rows(d)("PDC_DESC").ToString(), VbStrConv.ProperCase))) & "'>" & HtmlText(IIf(IsDBNull(dtProcData.Rows(d)("PDC_DESC")), "", StrConv(dtProcData.Rows(d)("PDC_DESC").ToString(), VbStrConv.ProperCase))) & "</td>")
                                ' The quantity is printed as stored, without decimalformate, and a
                                ' null quantity prints as an empty cell.
                                sb.AppendLine("      <td style='width:5%;'>" & HtmlText(IIf(IsDBNull(dtProcData.Rows(d)("PRN_QTY")), "", dtProcData.Rows(d)("PRN_QTY").ToString())) & "</td>")
                                ' A null rate, discount or net amount is read as "0" and formatted
                                ' with decimalformate. Val reads a dot as the decimal separator
                                ' regardless of culture.
                                sb.AppendLine("      <td style='width:5%;text-align:right;'>" & Format(Val(IIf(IsDBNull(dtProcData.Rows(d)("SCN_OPRATE")), "0", dtProcData.Rows(d)("SCN_OPRATE").ToString())), decimalformate) & "</td>")
                                ' Example: a discount stored as "12.5" gives Val 12.5, which is
                                ' then formatted. A value with a thousands comma such as "1,250"
                                ' stops reading at the comma and gives 1.
                                sb.AppendLine("      <td style='width:5%;text-align:right; padding-right: 2%;'>" & Format(Val(IIf(IsDBNull(dtProcData.Rows(d)("SCN_DISCOUNTPER")), "0", dtProcData.Rows(d)("SCN_DISCOUNTPER").ToString())), decimalformate) & "</td>")
                                sb.AppendLine("      <td style='width:5%;text-align:right; padding-right: 2%;'>" & Format(Val(IIf(IsDBNull(dtProcData.Rows(d)("NetAmnt")), "0", dtProcData.Rows(d)("NetAmnt").ToString())), decimalformate) & "</td>")
                                ' A null procedure status prints as "0", whereas the other null
                                ' columns print empty.
                                sb.AppendLine("      <td style='width:5%;text-align:left; padding-right: 2%;'>" & HtmlText(StrConv(IIf(IsDBNull(dtProcData.Rows(d)("Status")), "0", dtProcData.Rows(d)("Status").ToString()), VbStrConv.ProperCase)) & "</td>")
                                ' The approval date, approval code and expiry date are each turned
                                ' into text with ToString and proper-cased. A null value prints
                                ' empty.
                                sb.AppendLine("      <td style='width:5%;text-align:left; padding-right: 2%;'>" & HtmlText(StrConv(IIf(IsDBNull(dtProcData.Rows(d)("INS_APPDATE")), "", dtProcData.Rows(d)("INS_APPDATE").ToString()), VbStrConv.ProperCase)) & "</td>")
                                sb.AppendLine("      <td style='width:5%;text-align:left; padding-right: 2%;'>" & HtmlText(StrConv(IIf(IsDBNull(dtProcData.Rows(d)("approvalcode")), "", dtProcData.Rows(d)("approvalcode").ToString()), VbStrConv.ProperCase)) & "</td>")
                                sb.AppendLine("      <td style='width:5%;text-align:left; padding-right: 2%;'>" & HtmlText(StrConv(IIf(IsDBNull(dtProcData.Rows(d)("INS_EXPDATE")), "", dtProcData.Rows(d)("INS_EXPDATE").ToString()), VbStrConv.ProperCase)) & "</td>")
                                ' The tooltip and the cell text both proper-case the remark before
                                ' HtmlText, so the two show the same string.
                                sb.AppendLine("      <td style='width:5%;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(IIf(IsDBNull(dtProcData.Rows(d)("procremarks")), "", StrConv(dtProcData.Rows(d)("procremarks").ToString(), VbStrConv.ProperCase))) & "'>" & HtmlText(StrConv(IIf(IsDBNull(dtProcData.Rows(d)("procremarks")), "", dtProcData.Rows(d)("procremarks").ToString()), VbStrConv.ProperCase)) & "</td>")
                                ' Approval files belong to the request rather than the procedure,
                                ' so they are listed once, in the first procedure row, and later
                                ' rows get an empty cell. scanfile is declared inside the request
                                ' loop, so it starts at 0 for every request.
                                If scanfile = 0 Then
                                    ' The key "inc_slno" in lowercase reaches the same column as
                                    ' INC_SLNO, because DataRow lookup by column name ignores case
                                    ' when there is no exact match.
                                    Dim dsScan As DataTable
                                    ' The file lookup is limited to the same date range as the
                                    ' list.
                                    dsScan = bllob.GetApproveFile_detl(dsCdoc.Rows(i)("inc_slno"), mnthfromdate, mnthtodate, "")

                                    ' The Approval File cell is opened before the lookup result is
                                    ' examined, so it is written even when no files are found.
                                    ' This keeps the row at nineteen cells.
                                    sb.AppendLine("<td style='width:5%;'>")
                                    ' Each file row with a path adds one attachment icon to the
                                    ' same cell. Two files give two icons side by side.
                                    If dsScan.Rows.Count > 0 Then
                                        For k As Integer = 0 To dsScan.Rows.Count - 1
                                            ' A file row with a null IDC_FILEPATH adds no icon and
                                            ' is passed over.
                                            If Not IsDBNull(dsScan.Rows(k)("IDC_FILEPATH")) Then
                                                ' PatientFileFolder sets the folder segment. A
                                                ' missing key gives "PatientDocs/", an empty value
                                                ' gives no segment, and "Files" gives
                                                ' imageurl/Files/<PatientNo>/ProcedureRequest/<IDC_FILEPATH>.
                                                Dim fileFolder As String = ConfigurationManager.AppSettings("PatientFileFolder")

                                                ' IsNothing tells a missing key apart from one that
                                                ' is present but blank. Only a missing key gets the
                                                ' default folder.
                                                If IsNothing(fileFolder) = True Then
                                                    fileFolder = "PatientDocs/"
                                                Else
                                                    If String.IsNullOrEmpty(fileFolder) = True Then
                                                        fileFolder = ""
                                                    Else
                                                        fileFolder = fileFolder & "/"
                                                    End If
                                                End If

                                                ' The whole href passes through HtmlText, and the
                                                ' file path also serves as the icon's tooltip.
                                                ' Example: imageurl "X", default folder, patient
                                                ' "P1" and path "a.pdf" give
                                                ' "X/PatientDocs/P1/ProcedureRequest/a.pdf".
                                                sb.AppendLine("<a id='_a_claim' runat='server' href='" & HtmlText(imageurl & "/" & fileFolder & dsCdoc.Rows(i)("PatientNo") & "/ProcedureRequest/" & dsScan.Rows(k)("IDC_FILEPATH")) & "' target='_blank'><img src='../img/attach_grey.png' title='" & HtmlText(dsScan.Rows(k)("IDC_FILEPATH")) & "' style='width:20px'></a>")

                                            End If

                                        Next
                                    End If
                                    sb.AppendLine("</td>")
                                    ' Setting scanfile after the first procedure sends every later
                                    ' procedure of the same request to the empty-cell branch
                                    ' below.
                                    scanfile = 1
                                Else
                                    ' This empty cell keeps later procedure rows at nineteen
                                    ' cells, level with the Approval File column.
                                    sb.AppendLine("      <td style='width:5%;'></td>")
                                End If
                            Next

                            ' This closes the row of the last procedure. Earlier procedure rows
                            ' were closed at the top of the next iteration.
                            sb.AppendLine("      </tr>")
                        End If

                    Next
                End If
                ' This closes the tbody, the table and DivOutPatListPending, in that order.
                sb.AppendLine("    </tbody>")
                sb.AppendLine("</table>")
                sb.AppendLine("</div>")
                ' Closes DivDashBoardOP.
                sb.AppendLine("</div>")
            Else

                dsCdoc = insbll.GetProcedureRequests(mnthfromdate, mnthtodate, "P" & Status, "", TPA, Insurance, Doctor, ptno, "ALL")
                ' In this branch, DivDashBoardOP holds one or both lists and is closed before the
                ' summary block. The summary is written after it as a separate block.
                sb.AppendLine("<div id='DivDashBoardOP' class='LGShadow' >")
                sb.AppendLine("   	<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
                ' These codes match the page_code values written in the summary block. NP, IP and
                ' EP show only this pending table. SP, QP, DP, YP and WP show only the sent table.
                ' ALL shows both. TP is in neither list, so it renders only the summary.
                If FilterBy = "NP" Or FilterBy = "ALL" Or FilterBy = "IP" Or FilterBy = "EP" Then

                    ' The heading carries the maximise icon btnMaxMinOpPendingList, which is
                    ' written only when the pending table itself is rendered.
                    sb.AppendLine("   <h1>Pending Procedure Request List <img id='btnMaxMinOpPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 5px;margin-right: 3px;' title='Maximize'> </h1>")
                    ' When a single list is filtered it gets 92% height, since the other list is
                    ' not rendered.
                    sb.AppendLine("   	<div id='DivOutPatListPending' name='PP' " & IIf(FilterBy = "ALL", "", "style='height:92% !important;'") & " >")
                    ' The header has twenty cells, and each data row writes twenty in the same
                    ' order. The PLink cell sits under the blank header after Priority, and the
                    ' view and attachment icons sit under the last two blanks.
                    sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting'>")

                    sb.AppendLine("    <thead>")
                    sb.AppendLine("      <tr>")
                    sb.AppendLine("        <th align='center'>Sl#</th>")

                    sb.AppendLine("        <th>Policy/Card No</th>")

                    sb.AppendLine("        <th>Patient ID</th>")
                    sb.AppendLine("        <th>Patient Name</th>")

                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Type</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")

                    sb.AppendLine("        <th>TPA</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Insurance</th>")

                    sb.AppendLine("        <th>Doctor</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Req. Date </th>")

                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Priority</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Status</th>")
                    sb.AppendLine("        <th>Info</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")

                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("      </tr>")
                    sb.AppendLine("     </thead>")
                    ' The tbody stays open through the loop and the optional placeholder row, and
                    ' is closed together with the table afterwards.
                    sb.AppendLine("     <tbody >")
                    ' slno restarts for each list and also serves as the empty-table check after
                    ' the loop.
                    slno = 0

                    ' The first character of FilterBy is the INC_CLOSE code to keep, e.g. "IP"
                    ' keeps rows with INC_CLOSE='I'. IIf evaluates both branches, so under "ALL"
                    ' Select still runs (as INC_CLOSE='A') and its result is discarded.
                    For Each drow As DataRow In IIf(FilterBy = "ALL", dsCdoc.Rows, dsCdoc.Select("INC_CLOSE='" & FilterBy.Substring(0, 1) & "'"))
                        slno = slno + 1

                        sb.AppendLine("<tr>")

                        sb.AppendLine("<td>" & slno & "</td>")
                        If Not IsDBNull(drow("INS_POLICYNO")) Then
                            ' Unlike the detailed list, this list prints the policy number without
                            ' proper-casing.
                            sb.AppendLine("<td>" & HtmlText(drow("INS_POLICYNO")) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If


                        ' The patient number is printed as stored. The same value later fills
                        ' data-ptno and the search link.
                        sb.AppendLine("<td>" & HtmlText(IIf(IsDBNull(drow("PatientNo")), "", drow("PatientNo"))) & "</td>")

                        ' One cell holds the photo, the salutation and the name, cut with an
                        ' ellipsis at 150px.
                        sb.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 150px;' class='PInfoTd' valign='middle'>")
                        If IsDBNull(drow("PATIENTPHOTO")) Then
                            sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            ' The photo URL is WebImagePath, then "/PatientPhoto/", then the
                            ' PATIENTPHOTO value. The IIf null branch cannot occur, because this
                            ' Else runs only for a non-null photo.
                            sb.AppendLine("<img src='" & HtmlText(hospSettings.WebImagePath & "/PatientPhoto/" & IIf(IsDBNull(drow("PATIENTPHOTO")), "", drow("PATIENTPHOTO"))) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If
                        ' Periods are stripped from SalDesc and a single ". " is added, so "Mr."
                        ' and "Mr" both print as "Mr. ".
                        sb.AppendLine(HtmlText(drow("SalDesc").ToString().Replace(".", "")) & ". " & HtmlText(IIf(IsDBNull(drow("PatientName")), "", drow("PatientName"))))
                        ' PType is read here but used only later, for the icon in the Info cell
                        ' after the status legend.
                        Dim PType As Object = IIf(IsDBNull(drow("PType")), "", StrConv(drow("PType").ToString(), VbStrConv.ProperCase))
                        sb.AppendLine("</td>")
                        sb.AppendLine("<td style='width:5px'></td>")
                        Dim patage As String = ""

                        If Not IsDBNull(drow("YearAge")) Then
                            If drow("YearAge") > 0 Then
                                patage = "<span style='color:orangered;'>" & IIf(IsDBNull(drow("YearAge")), "", drow("YearAge")) & "</span>Y "
                            End If
                        End If
                        If Not IsDBNull(drow("MonthAge")) Then
                            If drow("MonthAge") > 0 Then
                                patage = patage & "<span style='color:orangered;'>" & IIf(IsDBNull(drow("MonthAge")), "", drow("MonthAge")) & "</span>M "
                            End If
                        End If
                        If Not IsDBNull(drow("DayAge")) Then
                            If drow("DayAge") > 0 Then
                                patage = patage & "<span style='color:orangered;'>" & IIf(IsDBNull(drow("DayAge")), "", drow("DayAge")) & "</span>D"
                            End If
                        End If

                        If Not IsDBNull(drow("IPOP")) Then
                            ' IPOP is upper-cased, so "op" prints as "OP" under the Type header. A
                            ' null IPOP gives an empty cell that keeps the column count.
                            sb.AppendLine("<td>" & HtmlText(StrConv(IIf(IsDBNull(drow("IPOP")), "", drow("IPOP")), VbStrConv.Uppercase)) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        sb.AppendLine("<td style='width:5px;'></td>")
                        If Not IsDBNull(drow("TPA_NAME")) Then
                            ' The TPA name is proper-cased in both the tooltip and the visible
                            ' text, so a long name truncated by the ellipsis is still readable on
                            ' hover.
                            sb.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(IIf(IsDBNull(drow("TPA_NAME")), "", drow("TPA_NAME")), VbStrConv.ProperCase)) & "'>" & HtmlText(StrConv(IIf(IsDBNull(drow("TPA_NAME")), "", drow("TPA_NAME")), VbStrConv.ProperCase)) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        sb.AppendLine("<td style='width:5px;'></td>")
                        If Not IsDBNull(drow("INC_DESC")) Then
                            sb.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(IIf(IsDBNull(drow("INC_DESC")), "", drow("INC_DESC")), VbStrConv.ProperCase)) & "'>" & HtmlText(StrConv(IIf(IsDBNull(drow("INC_DESC")), "", drow("INC_DESC")), VbStrConv.ProperCase)) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If

                        ' No spacer cell comes before the doctor cell, matching the header, where
                        ' Doctor follows Insurance directly.
                        If Not IsDBNull(drow("DOC_NAME")) Then
                            sb.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(IIf(IsDBNull(drow("DOC_NAME")), "", drow("DOC_NAME")), VbStrConv.ProperCase)) & "'>" & HtmlText(StrConv(IIf(IsDBNull(drow("DOC_NAME")), "", drow("DOC_NAME")), VbStrConv.ProperCase)) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        sb.AppendLine("<td style='width:5px'></td>")
                        ' A null INS_DATE writes no cell at all for Req. Date, while the cells
                        ' after it are still written.
                        If Not IsDBNull(drow("INS_DATE")) Then
                            sb.AppendLine("<td>" & HtmlText(StrConv(IIf(IsDBNull(drow("INS_DATE")), "", drow("INS_DATE")), VbStrConv.ProperCase)) & "</td>")

                        End If
                        sb.AppendLine("<td style='width:5px'></td>")
                        Dim dataAttrs As String = ""
                        'status priority
                        If Not IsDBNull(drow("INS_PRIORITY")) Then
                            ' Only "H" and "L" get a label. Any other non-null priority, like a
                            ' null one, writes an empty 5px cell, so the Priority column is always
                            ' present.
                            If IIf(IsDBNull(drow("INS_PRIORITY")), "", drow("INS_PRIORITY")) = "H" Then
                                sb.AppendLine("<td>" & "High" & "</td>")
                            ElseIf IIf(IsDBNull(drow("INS_PRIORITY")), "", drow("INS_PRIORITY")) = "L" Then
                                sb.AppendLine("<td>" & "Low" & "</td>")
                            Else
                                sb.AppendLine("<td style='width:5px'></td>")
                            End If
                        Else
                            sb.AppendLine("<td style='width:5px'></td>")
                        End If

                        ' The four data- attributes carry the patient number, request serial,
                        ' INC_CLOSE code and TPA name on the PLink cell. Each value goes through
                        ' HtmlText, with "" for a null.
                        dataAttrs = "data-ptno='" & HtmlText(IIf(IsDBNull(drow("PatientNo")), "", drow("PatientNo"))) & "' "
                        dataAttrs = dataAttrs & "data-Slno='" & HtmlText(IIf(IsDBNull(drow("INC_SLNO")), "", drow("INC_SLNO"))) & "' "
                        dataAttrs = dataAttrs & "data-screen='" & HtmlText(IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE"))) & "' "
                        dataAttrs = dataAttrs & "data-tpa='" & HtmlText(IIf(IsDBNull(drow("TPA_NAME")), "", drow("TPA_NAME"))) & "' "
                        sb.AppendLine("<td class='PLink' " & dataAttrs & " style='width:5px'></td>")

                        sb.AppendLine("<td>")
                        If IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "N" Then
                            sb.AppendLine("<div title='Pending' class='Completed RowLegend'>Pending</div>")
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "S" Then
                            sb.AppendLine("<div title='Sent' class='Consulted RowLegend'>Sent</div>")
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "Y" Then
                            sb.AppendLine("<div title='Completed' class='Arrived RowLegend'>Completed</div>")
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "R" Then
                            sb.AppendLine("<div title='Rejected' class='Pre-Consult RowLegend'>Rejected</div>")
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "Q" Then
                            sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: coral !important' title='External Query Asked'>Ext. Query Asked</div>")
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "D" Then
                            sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: aquamarine !important' title='External Query Replied'>Ext. Query Replied</div>")
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "I" Then
                            sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background:  #BEF781 !important' title='Internal Query Asked'>Int. Query Asked</div>")
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "E" Then
                            sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: rgba(88, 77, 252, 0.39) !important' title='Internal Query Replied'>Int. Query Replied</div>")
                        End If
                        ' A resubmitted request (inn_resubcount > 0, with null read as 0) gets an
                        ' extra "R" badge after its status.
                        If IIf(IsDBNull(drow("inn_resubcount")), 0, Val(drow("inn_resubcount").ToString())) > 0 Then sb.AppendLine("<div  class=""Completed RowLegend"" style=""background-color: aqua;border-radius: 8px;"" title='Resubmitted'>R</div>")

                        sb.AppendLine("</td>")
                        sb.AppendLine("<td>")
                        ' The Info cell starts with the VIP icon, chosen from the PType read while
                        ' the name cell was written.
                        If PType = "Vi" Then
                            sb.AppendLine(" <img src='../Img/vip.png' title='' style=' '>")
                        ElseIf PType = "Vv" Then
                            sb.AppendLine(" <img src='../Img/vvip.png' title='' style=' '>")
                        End If

                        If IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "N" Then
                            sb.AppendLine("&nbsp;&nbsp;")
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "S" Then
                            sb.AppendLine("&nbsp;&nbsp;")
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "Y" Then
                            sb.AppendLine("&nbsp;&nbsp;")
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "R" Then
                            sb.AppendLine("&nbsp;&nbsp;")
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "Q" Then
                            ' The four query branches write identical badges, so a change to one
                            ' belongs in all four. The sent list repeats them with "External" in
                            ' the titles.
                            If IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "I" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                            ElseIf IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "D" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                            ElseIf IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "N" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                            End If
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "D" Then
                            If IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "I" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                            ElseIf IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "D" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                            ElseIf IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "N" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                            End If
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "I" Then
                            If IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "I" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                            ElseIf IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "D" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                            ElseIf IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "N" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                            End If
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "E" Then
                            If IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "I" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                            ElseIf IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "D" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                            ElseIf IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "N" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                            End If
                        End If

                        sb.AppendLine("</td>")
                        ' data-url is url followed by the search parameters. Example: url "M" and
                        ' patient "P1" give "M&Access=S&SearchBy=patient id&SearchValue=P1". Only
                        ' the patient number passes through HtmlText.
                        sb.AppendLine("<td style='width:5px'><img title='View Patient Record' src='../img/view.png' style='width:20px;' id='img_PatientRecord' data-url='" & url & "&Access=S&SearchBy=patient id&SearchValue=" & HtmlText(drow("PatientNo")) & "'/></td>")
                        ' The claim-form icon appears when sfilepath is non-null and the
                        ' approved-files icon when apprfilepath is non-null. A row may show
                        ' either, both or neither.
                        sb.AppendLine("<td style='width:5px'>" & IIf(IsDBNull(drow("sfilepath")), "", "<img title='Claim Form Attached' src='../img/Attach.png' style='width:16px;' id='img_PatientAttachement' />") & "" & IIf(IsDBNull(drow("apprfilepath")), "", "  <img title='Approved Files' src='../img/attach_grey.png' style='width:16px;' id='img_PatientAttachement' />") & "</td>")
                        dataAttrs = ""

                        sb.AppendLine("</tr>")
                    Next
                    ' If slno is still 0, no row matched, so a single placeholder row spans the
                    ' table.
                    If slno = 0 Then
                        sb.AppendLine("<tr>")
                        ' The colspan of 20 matches the twenty header cells, so the message spans
                        ' the full table width.
                        sb.AppendLine("<td colspan='20' style='text-align:center'>No Pending Procedure Requests !</td>")
                        sb.AppendLine("</tr>")
                    End If
                    ' This closes the tbody and table, then DivOutPatListPending. DivDashBoardOP
                    ' stays open for the sent list.
                    sb.AppendLine("        </tbody></table>")
                    sb.AppendLine("    </div>")

                End If

                ' The sent-list query runs even when FilterBy hides that table, because the
                ' summary counts for S, Q, D, W and Y below are read from ds.
                ds = insbll.GetProcedureRequests(mnthfromdate, mnthtodate, Status, "All", TPA, Insurance, Doctor, ptno, "S")
                ' The sent table is shown for ALL and for the sent-side codes. The first letter of
                ' FilterBy again selects the INC_CLOSE value, so "QP" keeps Q rows and "YP" keeps
                ' Y rows.
                If FilterBy = "SP" Or FilterBy = "ALL" Or FilterBy = "QP" Or FilterBy = "DP" Or FilterBy = "YP" Or FilterBy = "WP" Then

                    ' The heading carries its own maximise icon, btnMaxMinOpCompletedList,
                    ' separate from the pending list's.
                    sb.AppendLine("   <h1>Sent Procedure Request List <img id='btnMaxMinOpCompletedList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 7px;margin-right: 3px;' title='Maximize'></h1>")
                    ' As with the pending list, a single filtered list gets the 92% height, and
                    ' under ALL the two lists share the space.
                    sb.AppendLine("   	<div id='DivOutPatListCompleted'  name='SP' " & IIf(FilterBy = "ALL", "", "style='height:92%; !important'") & " >")

                    ' The header has twenty-two cells: the pending layout plus Sent Date and its
                    ' spacer after Req. Date. Each data row below writes twenty-two cells in the
                    ' same order.
                    sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblFBCompleted'>")
                    sb.AppendLine("    <thead>")
                    sb.AppendLine("      <tr>")
                    sb.AppendLine("        <th align='center'>Sl#</th>")

                    sb.AppendLine("        <th>Policy/Card No</th>")

                    sb.AppendLine("        <th>Patient ID</th>")
                    sb.AppendLine("        <th>Patient Name</th>")

                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Type</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>TPA</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Insurance</th>")

                    sb.AppendLine("        <th>Doctor </th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Req. Date </th>")

                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Sent Date</th>")

                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Priority</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Status</th>")
                    sb.AppendLine("        <th>Info</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")

                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("      </tr>")
                    sb.AppendLine("     </thead>")

                    sb.AppendLine("     <tbody >")


                    slno = 0
                    ' IIf evaluates both branches here too, so ds.Select also runs under "ALL" and
                    ' its result is discarded.
                    For Each drow As DataRow In IIf(FilterBy = "ALL", ds.Rows, ds.Select("INC_CLOSE='" & FilterBy.Substring(0, 1) & "'"))

                        ' The count restarts at 1 for the sent list, independent of how many
                        ' pending rows were written.
                        slno = slno + 1

                        sb.AppendLine("<tr>")

                        sb.AppendLine("<td>" & slno & "</td>")
                        If Not IsDBNull(drow("INS_POLICYNO")) Then
                            sb.AppendLine("<td>" & HtmlText(drow("INS_POLICYNO")) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        ' The patient number is printed as stored, matching the pending list.
                        sb.AppendLine("<td>" & HtmlText(IIf(IsDBNull(drow("PatientNo")), "", drow("PatientNo"))) & "</td>")
                        sb.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                        If IsDBNull(drow("PATIENTPHOTO")) Then
                            sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            ' The photo URL follows the same rule as the pending list:
                            ' WebImagePath, "/PatientPhoto/", then the stored file name.
                            sb.AppendLine("<img src='" & HtmlText(hospSettings.WebImagePath & "/PatientPhoto/" & IIf(IsDBNull(drow("PATIENTPHOTO")), "", drow("PATIENTPHOTO"))) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If
                        ' As in the pending list, periods are stripped from the salutation and ".
                        ' " is added. A null SalDesc gives "" from ToString, so only ". " precedes
                        ' the name.
                        sb.AppendLine(HtmlText(drow("SalDesc").ToString().Replace(".", "")) & ". " & HtmlText(IIf(IsDBNull(drow("PatientName")), "", drow("PatientName"))))
                        ' PType is used only later, for the VIP icon in this row's Info cell.
                        Dim PType As Object = IIf(IsDBNull(drow("PType")), "", StrConv(drow("PType").ToString(), VbStrConv.ProperCase))

                        sb.AppendLine("</td>")
                        sb.AppendLine("<td style='width:5px'></td>")
                        Dim patagetd As String = ""

                        If Not IsDBNull(drow("YearAge")) Then
                            If drow("YearAge") > 0 Then
                                patagetd = "<span style='color:orangered;'>" & drow("YearAge") & "</span>Y "
                            End If
                        End If
                        If Not IsDBNull(drow("MonthAge")) Then
                            If drow("MonthAge") > 0 Then
                                patagetd = patagetd & "<span style='color:orangered;'>" & drow("MonthAge") & "</span>M "
                            End If
                        End If
                        If Not IsDBNull(drow("DayAge")) Then
                            If drow("DayAge") > 0 Then
                                patagetd = patagetd & "<span style='color:orangered;'>" & drow("DayAge") & "</span>D"
                            End If
                        End If

                        If Not IsDBNull(drow("IPOP")) Then
                            ' StrConv gets the column value directly, since the null case was
                            ' excluded just above.
                            sb.AppendLine("<td>" & HtmlText(StrConv(drow("IPOP"), VbStrConv.Uppercase)) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        sb.AppendLine("<td style='width:5px' ></td>")
                        If Not IsDBNull(drow("TPA_NAME")) Then
                            sb.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(drow("TPA_NAME"), VbStrConv.ProperCase)) & "'>" & HtmlText(StrConv(drow("TPA_NAME"), VbStrConv.ProperCase)) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        sb.AppendLine("<td style='width:5px'></td>")
                        If Not IsDBNull(drow("INC_DESC")) Then
                            sb.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(drow("INC_DESC"), VbStrConv.ProperCase)) & "'>" & HtmlText(StrConv(drow("INC_DESC"), VbStrConv.ProperCase)) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        If Not IsDBNull(drow("DOC_NAME")) Then
                            sb.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(drow("DOC_NAME"), VbStrConv.ProperCase)) & "'>" & HtmlText(StrConv(drow("DOC_NAME"), VbStrConv.ProperCase)) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        sb.AppendLine("<td style='width:5px'></td>")
                        If Not IsDBNull(drow("INS_DATE")) Then
                            sb.AppendLine("<td>" & HtmlText(StrConv(drow("INS_DATE"), VbStrConv.ProperCase)) & "</td>")

                        End If
                        sb.AppendLine("<td style='width:5px'></td>")
                        ' A null sent date still writes a 5px cell, unlike a null Req. Date above,
                        ' which writes none.
                        If Not IsDBNull(drow("INS_SENDDATE")) Then
                            sb.AppendLine("<td>" & HtmlText(StrConv(drow("INS_SENDDATE"), VbStrConv.ProperCase)) & "</td>")
                        Else
                            sb.AppendLine("<td style='width:5px'></td>")
                        End If
                        sb.AppendLine("<td style='width:5px'></td>")
                        'status priority
                        Dim dataAttrs As String = ""
                        If Not IsDBNull(drow("INS_PRIORITY")) Then
                            ' The priority is compared directly to "H" and "L". Any other non-null
                            ' value falls to the empty cell.
                            If drow("INS_PRIORITY") = "H" Then
                                sb.AppendLine("<td>" & "High" & "</td>")
                            ElseIf drow("INS_PRIORITY") = "L" Then
                                sb.AppendLine("<td>" & "Low" & "</td>")
                            Else
                                sb.AppendLine("<td style='width:5px'></td>")
                            End If
                        Else
                            sb.AppendLine("<td style='width:5px'></td>")
                        End If
                        ' These columns are passed without IsDBNull checks because HtmlText
                        ' already turns DBNull into "".
                        dataAttrs = "data-ptno='" & HtmlText(drow("PatientNo")) & "' "
                        ' The same four attributes as the pending list, in the same order.
                        dataAttrs = dataAttrs & "data-Slno='" & HtmlText(drow("INC_SLNO")) & "' "
                        dataAttrs = dataAttrs & "data-screen='" & HtmlText(drow("INC_CLOSE")) & "' "
                        dataAttrs = dataAttrs & "data-tpa='" & HtmlText(drow("TPA_NAME")) & "' "
                        ' The PLink cell sits under the blank header after Priority, as in the
                        ' pending list.
                        sb.AppendLine("<td class='PLink' " & dataAttrs & "style='width:5px'></td>")
                        ' The five counters are declared inside the loop, so each request starts
                        ' from zero and counts never carry across rows.
                        Dim APPROVED As Integer = 0
                        Dim REJECTED As Integer = 0
                        Dim PENDING As Integer = 0
                        Dim NOTREQUIRED As Integer = 0
                        Dim TOTAL As Integer = 0
                        ' N prints Pending. S and Y take their label from the count columns. R, Q,
                        ' D, I, E and W print fixed legends, and W is listed here but not in the
                        ' pending list.
                        If drow("INC_CLOSE") = "N" Then
                            sb.AppendLine("<td><div title='Pending' class='Completed RowLegend'>Pending</div></td>")
                        ElseIf drow("INC_CLOSE") = "S" Or drow("INC_CLOSE") = "Y" Then
                            ' A null count column counts as zero.
                            If Not IsDBNull(drow("APPROVED")) Then
                                ' Each non-null count is converted to Integer on assignment. A
                                ' null count keeps its starting 0.
                                APPROVED = drow("APPROVED")
                            End If
                            If Not IsDBNull(drow("REJECTED")) Then
                                REJECTED = drow("REJECTED")
                            End If
                            If Not IsDBNull(drow("PENDING")) Then
                                PENDING = drow("PENDING")
                            End If
                            If Not IsDBNull(drow("NOTREQUIRED")) Then
                                NOTREQUIRED = drow("NOTREQUIRED")
                            End If

                            ' In the sent list the status comes from the request's count columns,
                            ' not from per-procedure lookups. Example: TOTAL 4 with APPROVED 2,
                            ' PENDING 1 and REJECTED 1 gives Partialy Approved. TOTAL 3 with
                            ' APPROVED 1, REJECTED 1, NOTREQUIRED 1 and no pending gives
                            ' Completed(R), since 1 + 1 + 0 = 3 - 1.
                            TOTAL = drow("TOTAL")
                            ' This check comes first, so a request whose APPROVED equals TOTAL is
                            ' Completed(F) whatever the other counts hold.
                            If APPROVED = TOTAL Then
                                ' A request with TOTAL 0 and no approvals also satisfies APPROVED
                                ' = TOTAL and shows Completed(F).
                                sb.AppendLine("<td><div title='Fully Approved' class='Arrived RowLegend'>Completed(F)</div></td>")
                            ElseIf PENDING > 0 And (APPROVED + REJECTED) > 0 Then
                                ' This branch needs something pending plus at least one approval
                                ' or rejection. Example: TOTAL 3 with PENDING 2, REJECTED 1 and
                                ' APPROVED 0 fails the first test, but 2 + 1 = 3 - 0, so it shows
                                ' Partialy Rejected. If neither test holds, no status cell is
                                ' written.
                                If APPROVED > 0 And APPROVED + PENDING + REJECTED = TOTAL - NOTREQUIRED Then
                                    sb.AppendLine("<td><div class='Pre-Consult_pro RowLegend'  title='Partialy Approved/Pending/Rejected' id='divLegendpart_appr' style='background: #97d0d0 !important'>Partialy Approved</div></td>")
                                ElseIf PENDING + REJECTED = TOTAL - NOTREQUIRED Then
                                    sb.AppendLine("<td><div class='Pre-Consult_pro RowLegend'  title='Partialy Pending/Rejected' id='divLegendpart_rej' style='background: #c3f8f8 !important'>Partialy Rejected</div></td>")
                                End If
                            ElseIf PENDING = 0 Then
                                ' With nothing pending, procedures counted as not required are
                                ' taken off TOTAL before the comparison.
                                If APPROVED + REJECTED + PENDING = TOTAL - NOTREQUIRED Then
                                    ' Example: TOTAL 3 with APPROVED 1 and REJECTED 2 gives 1 + 2
                                    ' + 0 = 3 - 0, so Completed(R). If the sum misses TOTAL minus
                                    ' NOTREQUIRED, no status cell is written for the row.
                                    sb.AppendLine("<td><div class='Pre-Consult_pro RowLegend' title='Partially Approved & PartiallyRejected or fully Rejected' id='divLegendpart_appr_part_rej' style='background: #90b3c7 !important'>Completed(R)</div></td>")
                                End If

                            Else
                                ' This is reached only when PENDING is above zero while APPROVED
                                ' plus REJECTED is 0. Example: TOTAL 2 with PENDING 2 shows Sent.
                                sb.AppendLine("<td><div title='Sent' class='Consulted RowLegend'>Sent</div></td>")
                            End If
                        ElseIf drow("INC_CLOSE") = "R" Then
                            ' The remaining codes map to fixed legends with their own background
                            ' colours, matching the pending list except for W.
                            sb.AppendLine("<td><div title='Rejected' class='Pre-Consult RowLegend'>Rejected</div></td>")
                        ElseIf drow("INC_CLOSE") = "Q" Then
                            sb.AppendLine("<td><div class='Completed RowLegend' style='background: coral !important' title='External Query Asked'>Ext. Query Asked</div></td>")
                        ElseIf drow("INC_CLOSE") = "D" Then
                            sb.AppendLine("<td><div class='Completed RowLegend' style='background: aquamarine !important' title='External Query Replied'>Ext. Query Replied</div></td>")
                        ElseIf drow("INC_CLOSE") = "I" Then
                            sb.AppendLine("<td><div class='Completed RowLegend' style='background: #BEF781 !important' title='Internal Query Asked'>Int. Query Asked</div></td>")
                        ElseIf drow("INC_CLOSE") = "E" Then
                            sb.AppendLine("<td><div class='Completed RowLegend'style='background: rgba(88, 77, 252, 0.39) !important' title='Internal Query Replied'>Int. Query Replied</div></td>")
                        ElseIf drow("INC_CLOSE") = "W" Then
                            sb.AppendLine("<td><div class='Completed RowLegend' style='background: #CCC !important' title='External Query Submitted'>Ext. Query Submitted</div></td>")

                        End If
                        ' The Info cell opens with the VIP icon from this row's PType.
                        sb.AppendLine("<td>")
                        If PType = "Vi" Then
                            sb.AppendLine(" <img src='../Img/vip.png' title='' style=' '>")
                        ElseIf PType = "Vv" Then
                            sb.AppendLine(" <img src='../Img/vvip.png' title='' style='  '>")
                        End If


                        If IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "N" Then
                            sb.AppendLine("&nbsp;&nbsp;")
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "S" Then
                            sb.AppendLine("&nbsp;&nbsp;")
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "Y" Then
                            sb.AppendLine("&nbsp;&nbsp;")
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "R" Then
                            sb.AppendLine("&nbsp;&nbsp;")
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "Q" Then
                            ' These badges use the same IQC_QUERYASKTO codes and colours as the
                            ' pending list. Only the title reads "External Query Asked To".
                            If IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "I" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                            ElseIf IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "D" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                            ElseIf IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "N" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                            End If
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "D" Then
                            If IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "I" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                            ElseIf IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "D" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                            ElseIf IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "N" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                            End If
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "I" Then
                            If IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "I" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                            ElseIf IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "D" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                            ElseIf IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "N" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                            End If
                        ElseIf IIf(IsDBNull(drow("INC_CLOSE")), "", drow("INC_CLOSE")) = "E" Then
                            If IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "I" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                            ElseIf IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "D" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                            ElseIf IIf(IsDBNull(drow("IQC_QUERYASKTO")), "", drow("IQC_QUERYASKTO")) = "N" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                            End If
                        End If
                        sb.AppendLine("</td>")
                        ' The view icon here uses id img_SentPatientRecord rather than
                        ' img_PatientRecord. Its data-url is built the same way from url and the
                        ' patient number.
                        sb.AppendLine("<td style='width:5px'><img title='View Patient Record' src='../img/view.png' style='width:20px;' id='img_SentPatientRecord' data-url='" & url & "&Access=S&SearchBy=patient id&SearchValue=" & HtmlText(drow("PatientNo")) & "'/></td>")

                        ' As in the pending list, the claim-form and approved-files icons depend
                        ' on sfilepath and apprfilepath being non-null. A row can show either,
                        ' both or neither.
                        sb.AppendLine("<td style='width:5px'>" & IIf(IsDBNull(drow("sfilepath")), "", "<img title='Claim Form Attached' src='../img/Attach.png' style='width:16px;' id='img_SentPatientAttach' />") & "" & IIf(IsDBNull(drow("apprfilepath")), "", "  <img title='Approved Files' src='../img/attach_grey.png' style='width:16px;' id='img_PatientAttachement' />") & "</td>")
                        sb.AppendLine("</tr>")
                    Next
                    If slno = 0 Then
                        sb.AppendLine("<tr>")
                        ' The colspan of 22 matches the sent list's twenty-two header cells.
                        sb.AppendLine("<td colspan='22' style='text-align:center'>No  Procedure Requests !</td>")
                        sb.AppendLine("</tr>")
                    End If
                    sb.AppendLine("        </tbody></table>")
                    sb.AppendLine("    </div>")
                End If
                ' This closes DivDashBoardOP. The summary block that follows is a separate block
                ' beside it, not inside it.
                sb.AppendLine(" </div>")

                Dim totcount As Integer = 0
                Dim brflead As String = ""
                Dim dt As New DataTable
                Dim scount As Integer


                ' The summary is written on every dashboard request, whatever FilterBy is. Its
                ' counts come from the full query results, not from the filtered rows shown in the
                ' lists.
                sb.AppendLine("         <div id='DivRightSummary' class='LGShadow' >                  ")
                sb.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt='' style='top: 200px;position: absolute;left: -3px;'/></div>                  ")
                sb.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
                sb.AppendLine("      <!-- Summary Values and Notes -->  <div id='SummaryValues' style='height: 425px;overflow: auto;' >                            ")

                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                scount = dsCdoc.Select("[INC_CLOSE]='N'").Count()

                totcount = totcount + scount
                ' Counts above zero get a pointer cursor, and each page_code matches a FilterBy
                ' value accepted above.
                sb.AppendLine("     	<div class='SummaryCount' page_code='NP' " & IIf(scount > 0, " style='cursor:pointer;'", "") & " >" & scount & "</div>")
                sb.AppendLine("         <div class='SummaryNote' page_code='NP' " & IIf(scount > 0, " style='cursor:pointer;'", "") & ">Pending Procedure Requests</div>          ")
                sb.AppendLine("     </div>")

                ' Sent requests are counted from ds, the sent-list query, even when that table is
                ' hidden by FilterBy.
                scount = ds.Select("[INC_CLOSE]='S'").Count()
                totcount = totcount + scount
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount' page_code='SP' " & IIf(scount > 0, " style='cursor:pointer;'", "") & ">" & scount & "</div>")
                sb.AppendLine("         <div class='SummaryNote' page_code='SP' " & IIf(scount > 0, " style='cursor:pointer;'", "") & ">Sent Procedure Requests</div>          ")
                sb.AppendLine("     </div>")


                scount = ds.Select("[INC_CLOSE]='Q'").Count()

                totcount = totcount + scount
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount' page_code='QP' " & IIf(scount > 0, " style='cursor:pointer;'", "") & ">" & scount & "</div>")
                sb.AppendLine("         <div class='SummaryNote' page_code='QP' " & IIf(scount > 0, " style='cursor:pointer;'", "") & ">Ext. Query Asked</div>          ")
                sb.AppendLine("     </div>")

                scount = ds.Select("[INC_CLOSE]='D'").Count()
                totcount = totcount + scount
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount' page_code='DP' " & IIf(scount > 0, " style='cursor:pointer;'", "") & ">" & scount & "</div>")
                sb.AppendLine("         <div class='SummaryNote' page_code='DP' " & IIf(scount > 0, " style='cursor:pointer;'", "") & ">Ext. Query Replied</div>          ")
                sb.AppendLine("     </div>")

                scount = ds.Select("[INC_CLOSE]='W'").Count()
                totcount = totcount + scount
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount' page_code='WP' " & IIf(scount > 0, " style='cursor:pointer;'", "") & ">" & scount & "</div>")
                sb.AppendLine("         <div class='SummaryNote' page_code='WP' " & IIf(scount > 0, " style='cursor:pointer;'", "") & ">Ext. Query Submitted</div>          ")
                sb.AppendLine("     </div>")

                scount = dsCdoc.Select("[INC_CLOSE]='I'").Count()
                totcount = totcount + scount
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount' page_code='IP' " & IIf(scount > 0, " style='cursor:pointer;'", "") & ">" & scount & "</div>")
                sb.AppendLine("         <div class='SummaryNote' page_code='IP' " & IIf(scount > 0, " style='cursor:pointer;'", "") & ">Int. Query Asked</div>          ")
                sb.AppendLine("     </div>")


                scount = dsCdoc.Select("[INC_CLOSE]='E'").Count()
                totcount = totcount + scount
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount' page_code='EP' " & IIf(scount > 0, " style='cursor:pointer;'", "") & ">" & scount & "</div>")
                sb.AppendLine("         <div class='SummaryNote' page_code='EP' " & IIf(scount > 0, " style='cursor:pointer;'", "") & ">Int. Query Replied</div>          ")
                sb.AppendLine("     </div>")

                scount = ds.Select("[INC_CLOSE]='Y'").Count()
                totcount = totcount + scount
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount' page_code='YP' " & IIf(scount > 0, " style='cursor:pointer;'", "") & ">" & scount & "</div>")
                sb.AppendLine("         <div class='SummaryNote' page_code='YP' " & IIf(scount > 0, " style='cursor:pointer;'", "") & ">Completed Request</div>          ")
                sb.AppendLine("     </div>")

                ' The total is the sum of the eight counts above. Example: 3 pending, 2 sent, 1
                ' external query asked and 1 completed give 7. TP matches neither list's FilterBy
                ' codes, so it shows only this summary.
                scount = totcount

                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount' page_code='TP' " & IIf(scount > 0, " style='cursor:pointer;'", "") & ">" & scount & "</div>")
                sb.AppendLine("         <div class='SummaryNote' page_code='TP' " & IIf(scount > 0, " style='cursor:pointer;'", "") & "><b class='DocName'>Total Requests</b></div>  ")
                sb.AppendLine("     </div>")

                ' This closes SummaryValues and DivRightSummary, the last markup added to sb
                ' before the single write.
                sb.AppendLine(" </div> ")
                sb.AppendLine(" </div> ")
            End If
            ' All markup is buffered in sb and written only here, so an exception anywhere above
            ' leaves the response empty rather than half-built.
            Response.Write(sb.ToString)
        Catch ex As Exception
            ' Any exception in the Try lands here, such as a failed query, a missing web-link row
            ' or a failed numeric conversion. A fresh GenFunction is used for logging.
            Dim objGen As New GenFunction
            ' The failure is logged with the method name, message and request URL, and nothing is
            ' written, so the caller receives an empty body.
            objGen.AddToLogFile("Method : " & Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

End Class
