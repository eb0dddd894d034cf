' Builds an HTML fragment for the insurance procedure-request dashboard and writes it directly
' into the page response. A single private method does the work in four steps: it parses the date
' range, picks one of two layouts from ppage, queries InsuranceBLL for request rows, and appends
' all table markup into one StringBuilder. The "Insprereq" layout lists each request together with
' its procedure lines. Any other ppage value renders up to two tables, one of pending requests and
' one of sent requests, and the FilterBy code decides which of them appear and which rows they
' keep. Nothing reaches the response until all markup is built, and any exception is logged
' instead of rethrown.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.IO
Imports System.Data
Imports System.Web
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.Linq
Imports System.Web.Security
Imports System.Web.Configuration
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.Page
Imports System.Web.HttpResponse
Imports System.Web.Services.WebService
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Reflection

Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Dates arrive as dd/MM/yyyy strings, and the result goes to Response instead of being
    ''' returned. Status is forwarded to the queries, and the pending query gets it with a "P"
    ''' prefix. TPA and Insurance narrow every request query, while ptno is passed only to the
    ''' Insprereq query. ppage selects the layout, and FilterBy is a two-letter code whose first
    ''' letter is matched against INC_CLOSE.
    ''' </summary>
    Private Sub INS_DashBoardPSRequestPRO(ByVal fromDate As String, ByVal todate As String, Optional ByVal Status As String = "All", Optional ByVal TPA As String = "", Optional ByVal Insurance As String = "",
                                               Optional ByVal ppage As String = "", Optional ByVal ptno As String = "", Optional ByVal FilterBy As String = "ALL")
        ' cnt numbers only the Insprereq requests that actually print. incrNumber does the same
        ' job for the two dashboard tables and also serves as their empty-table test.
        Dim cnt As Integer = 0
        Dim GenFun As New GenFunction
        Dim ObjInsBLL As New InsuranceBLL
        Dim ObjOpBll As New OutPatientBLL
        Dim AppointBll As New AppointmentBLL
        Dim DtFillDashboard As New DataTable
        Dim Strfilling As New System.Text.StringBuilder
        Dim incrNumber As Integer
        Dim sAge As String
        Dim dataAttrs As String = ""
        incrNumber = 0

        Dim ObjSett As New SettingsBLL
        Dim hospSettings As HospitalSettingsDto = ObjSett.GetHospitalSettings()
        Dim objRef As New ReferenceBLL
        Dim objinvt As New InvestigationBLL
        Dim ObjDoc As New DoctorBLL
        Dim objMenu As New MenuBLL

        ' A blank FilterBy or the literal text "undefined" both become "ALL", so both dashboard
        ' tables render unfiltered and without the single-table height override.
        If FilterBy = "" Or FilterBy = "undefined" Then
            FilterBy = "ALL"
        End If
        Try
            Dim dynMenulink As String
            Dim dtpMenu As DataTable
            Dim dt, dtProc As New DataTable
            Dim dtf, dtt As Date
            Dim NSUBMENU_ID, CMODULE, NMAIN_MENU, MENU_URL As Object
            Dim dr As DataRow
            ' A missing fromDate, or one that ConvertToDate rejects as not matching dd/MM/yyyy,
            ' falls back to today's date.
            If fromDate = "" Then
                dtf = DateTime.Today
            Else
                If GenFun.ConvertToDate(fromDate, dtf, "dd/MM/yyyy") = False Then
                    dtf = DateTime.Today
                End If
            End If
            ' todate falls back to dtf, not to today, so a missing or bad end date collapses the
            ' range to the start day. For example, empty fromDate and empty todate query today
            ' only, while a valid fromDate with an unparsable todate queries just that start day.
            If todate = "" Then
                dtt = dtf
            Else
                If GenFun.ConvertToDate(todate, dtt, "dd/MM/yyyy") = False Then
                    dtt = dtf
                End If
            End If
            dtpMenu = New DataTable
            dtpMenu = objMenu.GetMenuFromUniqId("PATIENT_SEARCH", "")
            If dtpMenu.Rows.Count > 0 Then
                NSUBMENU_ID = IIf(IsDBNull(dtpMenu.Rows(0)("NSUBMENU_ID")), "", (dtpMenu.Rows(0)("NSUBMENU_ID")))
                CMODULE = IIf(IsDBNull(dtpMenu.Rows(0)("CMODULE")), "", (dtpMenu.Rows(0)("CMODULE")))
                NMAIN_MENU = IIf(IsDBNull(dtpMenu.Rows(0)("NMAIN_MENU")), "", (dtpMenu.Rows(0)("NMAIN_MENU")))
                MENU_URL = IIf(IsDBNull(dtpMenu.Rows(0)("CMENU_URL")), "", (dtpMenu.Rows(0)("CMENU_URL")))

                dynMenulink = MENU_URL & "&Nsubmenuid=" & NSUBMENU_ID & "&Submenuid=" & NMAIN_MENU & "&Module=" & CMODULE
            End If

            ' Only the exact value "Insprereq" selects the per-procedure layout. Every other ppage
            ' value, including an empty one, takes the dashboard branch further down.
            If ppage = "Insprereq" Then
                ' An omitted optional argument already defaults to "", so this guard only matters
                ' when a caller passes Nothing explicitly.
                If Insurance Is Nothing Then
                    Insurance = ""
                End If
                ' The status, screen and close arguments are fixed here, so only the date range,
                ' TPA, Insurance and ptno narrow the request list. Status is applied instead to
                ' each request's procedure lines in the loop below.
                dt = ObjInsBLL.GetProcedureRequests(dtf, dtt, "ALL", "Insprereq", TPA, Insurance, "", ptno, "ALL")
                Strfilling.AppendLine("<div id='DivDashBoardOP' class='LGShadow' style='width: 98%;margin-top: -2%' >")
                Strfilling.AppendLine("   	<div id='DivOutPatListCompleted'   >")
                Strfilling.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable' id='tblDashBoardPops'>")
                Strfilling.AppendLine("    <thead>")
                Strfilling.AppendLine("      <tr>")
                Strfilling.AppendLine("        <th style='width:5%;text-align:center'>Sl#</th>")
                Strfilling.AppendLine("        <th style='width:10%;'>Policy/Card No.</th>")
                Strfilling.AppendLine("        <th style='width:10%;'>Patient ID</th>")
                Strfilling.AppendLine("        <th style='width:10%;'>Patient Name</th>")
                Strfilling.AppendLine("        <th style='width:10%;'>TPA</th>")
                Strfilling.AppendLine("        <th style='width:10%;'>Insurance</th>")
                Strfilling.AppendLine("        <th style='width:10%;'>Req. Date</th>")
                Strfilling.AppendLine("        <th style='width:10%;'>Procedure</th>")
                Strfilling.AppendLine("        <th style='width:5%;'>Qty</th>")
                Strfilling.AppendLine("        <th style='width:5%;'>Rate</th>")
                Strfilling.AppendLine("        <th style='width:10%;  padding-right: 2%;'>Discount</th>")
                Strfilling.AppendLine("        <th style='width:10%;  padding-right: 2%;'>NetAmount</th>")
                Strfilling.AppendLine("        <th style='width:10%;'>Status</th>")
                Strfilling.AppendLine("      </tr>")
                Strfilling.AppendLine("    </thead>")
                Strfilling.AppendLine("    <tbody>")
                If dt.Rows.Count > 0 Then
                    For i As Integer = 0 To dt.Rows.Count - 1
                        ' This issues one extra query per request, using its INC_SLNO to fetch
                        ' procedure lines filtered by Status and the fixed "N" flag. A request
                        ' with no matching lines is skipped entirely, and neither its row nor a
                        ' serial number appears.
                        dtProc = ObjInsBLL.GetProcedureDetails(dt.Rows(i)("INC_SLNO").ToString, Status, "N")
                        If dtProc.Rows.Count > 0 Then
                            ' cnt advances only for requests that print. For example, if the
                            ' second of three requests has no lines, the printed serials are 1 and
                            ' 2, not 1 and 3.
                            cnt += 1
                            Strfilling.AppendLine("      <tr>")
                            Strfilling.AppendLine("      <td style='width:5%;text-align:center'>" & cnt & "</td>")
                            ' Every request field passes through StrConv ProperCase before output,
                            ' including identifiers. A policy number such as "ABC123" therefore
                            ' prints as "Abc123".
                            Strfilling.AppendLine("      <td style='width:10%;'>" & HtmlText(IIf(IsDBNull(dt.Rows(i)("INS_POLICYNO")), "", StrConv(dt.Rows(i)("INS_POLICYNO").ToString, VbStrConv.ProperCase))) & "</td>")
                            Strfilling.AppendLine("      <td style='width:10%;'>" & HtmlText(IIf(IsDBNull(dt.Rows(i)("PatientNo")), "", StrConv(dt.Rows(i)("PatientNo").ToString, VbStrConv.ProperCase))) & "</td>")
                            Strfilling.AppendLine("      <td style='width:10%;'>" & HtmlText(IIf(IsDBNull(dt.Rows(i)("PTC_PTNAME")), "", StrConv(dt.Rows(i)("PTC_PTNAME").ToString, VbStrConv.ProperCase))) & "</td>")
                            Strfilling.AppendLine("      <td style='width:5%;'>" & HtmlText(IIf(IsDBNull(dt.Rows(i)("TPA_NAME")), "", StrConv(dt.Rows(i)("TPA_NAME").ToString, VbStrConv.ProperCase))) & "</td>")
                            Strfilling.AppendLine("      <td style='width:10%;'>" & HtmlText(IIf(IsDBNull(dt.Rows(i)("INC_DESC")), "", StrConv(dt.Rows(i)("INC_DESC").ToString, VbStrConv.ProperCase))) & "</td>")
                            Strfilling.AppendLine("      <td style='width:10%;'> " & HtmlText(IIf(IsDBNull(dt.Rows(i)("INS_DATE")), "", StrConv(dt.Rows(i)("INS_DATE").ToString, VbStrConv.ProperCase))) & "</td>")
                            ' The first procedure line continues the request's own row. Each later
                            ' line closes that row and opens a new one padded with seven empty
                            ' cells, so its values line up under the Procedure to Status headers.
                            ' A request with three lines yields three rows, with the serial and
                            ' patient details only in the first.
                            For j As Integer = 0 To dtProc.Rows.Count - 1
                                If j <> 0 Then
                                    Strfilling.AppendLine("      </tr>")
                                    Strfilling.AppendLine("      <tr>")
                                    Strfilling.AppendLine("      <td style='width:5%;text-align:left'></td>")
                                    Strfilling.AppendLine("      <td style='width:10%;'></td>")
                                    Strfilling.AppendLine("      <td style='width:10%;'></td>")
                                    Strfilling.AppendLine("      <td style='width:10%;'></td>")
                                    Strfilling.AppendLine("      <td style='width:5%;'></td>")
                                    Strfilling.AppendLine("      <td style='width:10%;'></td>")
                                    Strfilling.AppendLine("      <td style='width:10%;'></td>")
                                End If
                                Strfilling.AppendLine("      <td style='width:15%;'>" & HtmlText(IIf(IsDBNull(dtProc.Rows(j)("PDC_DESC")), "", StrConv(dtProc.Rows(j)("PDC_DESC").ToString, VbStrConv.ProperCase))) & "</td>")
                                Strfilling.AppendLine("      <td style='width:10%;'>" & HtmlText(IIf(IsDBNull(dtProc.Rows(j)("PRN_QTY")), "", dtProc.Rows(j)("PRN_QTY").ToString)) & "</td>")
                                ' Rate, discount and net amount all go through Val. A null first
                                ' becomes "0" and then 0, text such as "12.5x" yields 12.5, and
                                ' text with no leading number yields 0. Format then applies
                                ' decimalformate to that number.
                                Strfilling.AppendLine("      <td style='width:10%;text-align:right; padding-right: 2%;'>" & Format(Val(IIf(IsDBNull(dtProc.Rows(j)("SCN_OPRATE")), "0", dtProc.Rows(j)("SCN_OPRATE").ToString)), decimalformate) & "</td>")
                                Strfilling.AppendLine("      <td style='width:10%;text-align:right; padding-right: 2%;'>" & Format(Val(IIf(IsDBNull(dtProc.Rows(j)("SCN_DISCOUNTPER")), "0", dtProc.Rows(j)("SCN_DISCOUNTPER").ToString)), decimalformate) & "</td>")
                                Strfilling.AppendLine("      <td style='width:10%;text-align:right; padding-right: 2%;'>" & Format(Val(IIf(IsDBNull(dtProc.Rows(j)("NetAmnt")), "0", dtProc.Rows(j)("NetAmnt").ToString)), decimalformate) & "</td>")
                                ' A null status prints as "0" here, whereas the other text columns
                                ' print empty for a null.
                                Strfilling.AppendLine("      <td style='width:10%;text-align:right; padding-right: 2%;'>" & HtmlText(StrConv(IIf(IsDBNull(dtProc.Rows(j)("Status")), "0", dtProc.Rows(j)("Status").ToString), VbStrConv.ProperCase)) & "</td>")

                            Next
                            ' This closes the row left open by the last procedure line, so each
                            ' printed request ends with exactly one closing tag.
                            Strfilling.AppendLine("      </tr>")
                        End If
                    Next
                Else
                    ' The message appears only when the request query returns no rows. If requests
                    ' exist but none has matching procedure lines, the body stays empty, because
                    ' this test reads dt rather than cnt.
                    Strfilling.AppendLine("      <tr>")
                    Strfilling.AppendLine("      <td colspan='14' style='text-align:center;'> No procedure Requests</td>")
                    Strfilling.AppendLine("      </tr>")
                End If
                Strfilling.AppendLine("    </tbody>")
                Strfilling.AppendLine("</table>")
                Strfilling.AppendLine("</div>")
                Strfilling.AppendLine("</div>")

            Else
                ' In the pending query Status gets a "P" prefix and the last argument is "ALL".
                ' The sent query further down uses the bare Status with "S". TPA and Insurance
                ' apply to both queries, and ptno to neither.
                dt = ObjInsBLL.GetProcedureRequests(dtf, dtt, "P" & Status, "", TPA, Insurance, "", "", "ALL")
                Strfilling.AppendLine("<div id='DivDashBoardOP' style='width:100%;margin-top: -2%' class='LGShadow' >")
                Strfilling.AppendLine("   	<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
                If FilterBy = "NP" Or FilterBy = "ALL" Or FilterBy = "IP" Or FilterBy = "EP" Then
                    ' When the filter is not ALL, only this table is shown, so it gets a fixed 92%
                    ' height.
                    Strfilling.AppendLine("   	<div id='DivOutPatListCompleted' name='PP' " & IIf(FilterBy = "ALL", "", "style='height:92% !important;'") & " >")

                    Strfilling.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblDashBoardPops'>")
                    Strfilling.AppendLine("    <thead>")
                    Strfilling.AppendLine("      <tr>")
                    Strfilling.AppendLine("        <th align='center'>Sl#</th>")
                    Strfilling.AppendLine("        <th>Policy No</th>")
                    Strfilling.AppendLine("        <th>Patient ID</th>")
                    Strfilling.AppendLine("        <th>Patient Name</th>")
                    Strfilling.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    Strfilling.AppendLine("        <th>Type</th>")
                    Strfilling.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    Strfilling.AppendLine("        <th>TPA</th>")
                    Strfilling.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    Strfilling.AppendLine("        <th>Insurance</th>")
                    Strfilling.AppendLine("        <th>Doctor</th>")
                    Strfilling.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    Strfilling.AppendLine("        <th>Req. Date </th>")
                    Strfilling.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    Strfilling.AppendLine("        <th>Priority</th>")
                    Strfilling.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    Strfilling.AppendLine("        <th>Status</th>")
                    Strfilling.AppendLine("      </tr>")
                    Strfilling.AppendLine("     </thead>")
                    Strfilling.AppendLine("     <tbody >")

                    incrNumber = 0
                    ' IIf evaluates both arguments, so dt.Select runs even for ALL, where it
                    ' builds "INC_CLOSE='A'" and its result is discarded. The loop walks an Object
                    ' through late binding, which accepts either the DataRowCollection or the
                    ' DataRow array. Example: FilterBy "IP" keeps only rows whose INC_CLOSE is
                    ' "I".
                    For Each dr In IIf(FilterBy = "ALL", dt.Rows, dt.Select("INC_CLOSE='" & FilterBy.Substring(0, 1) & "'"))

                        ' The serial is counted from rows actually iterated, so after filtering it
                        ' still runs 1, 2, 3 with no gaps.
                        incrNumber = incrNumber + 1
                        Strfilling.AppendLine("<tr>")

                        Strfilling.AppendLine("<td>" & incrNumber & "</td>")
                        If Not IsDBNull(dr("INS_POLICYNO")) Then
                            Strfilling.AppendLine("<td>" & HtmlText(dr("INS_POLICYNO")) & "</td>")
                        Else : Strfilling.AppendLine("<td></td>")
                        End If
                        Strfilling.AppendLine("<td>" & HtmlText(IIf(IsDBNull(dr("PatientNo")), "", dr("PatientNo"))) & "</td>")
                        Strfilling.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                        ' A null photo shows the fixed placeholder image. Otherwise the source is
                        ' WebImagePath from the hospital settings, followed by "/PatientPhoto/"
                        ' and the stored file name.
                        If IsDBNull(dr("PATIENTPHOTO")) Then
                            Strfilling.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            Strfilling.AppendLine("<img src='" & hospSettings.WebImagePath & "/PatientPhoto/" & HtmlText(IIf(IsDBNull(dr("PATIENTPHOTO")), "", dr("PATIENTPHOTO"))) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If

                        ' Periods are stripped from the salutation and a single ". " is added
                        ' back, so "Mr." and "Mr" both print "Mr. " before the name. A null
                        ' SalDesc turns into "", and the cell then starts with ". ".
                        Strfilling.AppendLine(HtmlText(dr("SalDesc").ToString.Replace(".", "")) & ". " & HtmlText(IIf(IsDBNull(dr("PatientName")), "", dr("PatientName"))) & "</td>")
                        Strfilling.AppendLine("<td style='width:5px'></td>")
                        sAge = ""
                        If Not IsDBNull(dr("YearAge")) AndAlso dr("YearAge") > 0 Then
                            sAge = "<span style='color:orangered;'>" & IIf(IsDBNull(dr("YearAge")), "", dr("YearAge")) & "</span>" & "Y "
                        End If
                        If Not IsDBNull(dr("MonthAge")) AndAlso dr("MonthAge") > 0 Then
                            sAge = sAge & "<span style='color:orangered;'>" & IIf(IsDBNull(dr("MonthAge")), "", dr("MonthAge")) & "</span>" & "M "
                        End If
                        If Not IsDBNull(dr("DayAge")) AndAlso dr("DayAge") > 0 Then
                            sAge = sAge & "<span style='color:orangered;'>" & IIf(IsDBNull(dr("DayAge")), "", dr("DayAge")) & "</span>" & "D"
                        End If
                        ' The patient type is shown upper-cased, so "ip" prints as "IP". A null
                        ' type prints an empty cell, which keeps the column count the same.
                        If Not IsDBNull(dr("IPOP")) Then
                            Strfilling.AppendLine("<td>" & HtmlText(StrConv((IIf(IsDBNull(dr("IPOP")), "", dr("IPOP"))), VbStrConv.Uppercase)) & "</td>")
                        Else : Strfilling.AppendLine("<td></td>")
                        End If
                        Strfilling.AppendLine("<td style='width:5px'></td>")

                        If Not IsDBNull(dr("TPA_NAME")) Then
                            Strfilling.AppendLine("<td>" & HtmlText(StrConv((IIf(IsDBNull(dr("TPA_NAME")), "", dr("TPA_NAME"))), VbStrConv.ProperCase)) & "</td>")
                        Else : Strfilling.AppendLine("<td></td>")
                        End If
                        Strfilling.AppendLine("<td style='width:5px'></td>")
                        If Not IsDBNull(dr("INC_DESC")) Then
                            Strfilling.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;'>" & HtmlText(StrConv((IIf(IsDBNull(dr("INC_DESC")), "", dr("INC_DESC"))), VbStrConv.ProperCase)) & "</td>")
                        Else : Strfilling.AppendLine("<td></td>")
                        End If
                        If Not IsDBNull(dr("DOC_NAME")) Then
                            Strfilling.AppendLine("<td>" & HtmlText(StrConv((IIf(IsDBNull(dr("DOC_NAME")), "", dr("DOC_NAME"))), VbStrConv.ProperCase)) & "</td>")
                        Else : Strfilling.AppendLine("<td></td>")
                        End If
                        Strfilling.AppendLine("<td style='width:5px'></td>")
                        If Not IsDBNull(dr("INS_DATE")) Then
                            Strfilling.AppendLine("<td>" & HtmlText(StrConv((IIf(IsDBNull(dr("INS_DATE")), "", dr("INS_DATE"))), VbStrConv.ProperCase)) & "</td>")
                        Else : Strfilling.AppendLine("<td></td>")
                        End If
                        Strfilling.AppendLine("<td style='width:5px'></td>")
                        dataAttrs = ""
                        ' Only "H" and "L" get a label. Any other priority code, or a null, yields
                        ' an empty narrow cell so the Status column stays aligned.
                        If Not IsDBNull(dr("INS_PRIORITY")) Then
                            If IIf(IsDBNull(dr("INS_PRIORITY")), "", dr("INS_PRIORITY")) = "H" Then
                                Strfilling.AppendLine("<td>High</td>")
                            ElseIf IIf(IsDBNull(dr("INS_PRIORITY")), "", dr("INS_PRIORITY")) = "L" Then
                                Strfilling.AppendLine("<td>Low</td>")
                            Else : Strfilling.AppendLine("<td style='width:5px'></td>")
                            End If
                        Else : Strfilling.AppendLine("<td style='width:5px'></td>")
                        End If

                        ' The row's identifiers travel as data-ptno, data-Slno and data-screen
                        ' attributes on an empty cell with class PLink. data-screen carries the
                        ' raw INC_CLOSE code rather than its label.
                        dataAttrs = "data-ptno='" & HtmlText(IIf(IsDBNull(dr("PatientNo")), "", dr("PatientNo"))) & "' "
                        dataAttrs = dataAttrs + "data-Slno='" & HtmlText(IIf(IsDBNull(dr("INC_SLNO")), "", dr("INC_SLNO"))) & "' "
                        dataAttrs = dataAttrs + "data-screen='" & HtmlText(IIf(IsDBNull(dr("INC_CLOSE")), "", dr("INC_CLOSE"))) & "' "

                        Strfilling.AppendLine("<td class='PLink' " & dataAttrs & " style='width:5px'></td>")
                        If IIf(IsDBNull(dr("INC_CLOSE")), "", dr("INC_CLOSE")) = "N" Then
                            Strfilling.AppendLine("<td><div title='Pending' class='Completed RowLegend'>Pending</div></td>")
                        ElseIf IIf(IsDBNull(dr("INC_CLOSE")), "", dr("INC_CLOSE")) = "S" Then
                            Strfilling.AppendLine("<td><div title='Sent' class='Consulted RowLegend'>Sent</div></td>")
                        ElseIf IIf(IsDBNull(dr("INC_CLOSE")), "", dr("INC_CLOSE")) = "Y" Then
                            Strfilling.AppendLine("<td><div title='Completed' class='Arrived RowLegend'>Completed</div></td>")
                        ElseIf IIf(IsDBNull(dr("INC_CLOSE")), "", dr("INC_CLOSE")) = "R" Then
                            Strfilling.AppendLine("<td><div title='Rejected' class='Pre-Consult RowLegend'>Rejected</div></td>")
                        ElseIf IIf(IsDBNull(dr("INC_CLOSE")), "", dr("INC_CLOSE")) = "Q" Then
                            Strfilling.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: coral !important' title='External Query Asked'>Ext. Query Asked</div></td>")
                        ElseIf IIf(IsDBNull(dr("INC_CLOSE")), "", dr("INC_CLOSE")) = "D" Then
                            Strfilling.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: aquamarine !important' title='External Query Replied'>Ext. Query Replied</div></td>")
                        ElseIf IIf(IsDBNull(dr("INC_CLOSE")), "", dr("INC_CLOSE")) = "I" Then
                            Strfilling.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background:  #BEF781 !important' title='Internal Query Asked'>Int. Query Asked</div></td>")
                        ElseIf IIf(IsDBNull(dr("INC_CLOSE")), "", dr("INC_CLOSE")) = "E" Then
                            Strfilling.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: rgba(88, 77, 252, 0.39) !important' title='Internal Query Replied'>Int. Query Replied</div></td>")
                        End If


                        Strfilling.AppendLine("</tr>")

                    Next

                    ' incrNumber is still 0 only when the loop saw no rows, either because the
                    ' query returned none or because the FilterBy letter matched none.
                    If incrNumber = 0 Then
                        Strfilling.AppendLine("<tr>")
                        Strfilling.AppendLine("<td colspan='25' style='text-align:center'>No Pending Procedure Requests !</td>")
                        Strfilling.AppendLine("</tr>")
                    End If
                    Strfilling.AppendLine("        </tbody></table>")
                    Strfilling.AppendLine("    </div>")
                End If
                ' The sent-request query runs for every non-Insprereq call, even when FilterBy
                ' hides the sent table.
                DtFillDashboard = ObjInsBLL.GetProcedureRequests(dtf, dtt, Status, "All", TPA, Insurance, "", "", "S")

                If FilterBy = "SP" Or FilterBy = "ALL" Or FilterBy = "QP" Or FilterBy = "DP" Or FilterBy = "YP" Or FilterBy = "WP" Then
                    Strfilling.AppendLine("   	<div id='DivOutPatListCompleted'  name='SP' " & IIf(FilterBy = "ALL", "", "style='height:100%; !important'") & " >")
                    Strfilling.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblDashBoardPops'>")
                    Strfilling.AppendLine("    <thead>")
                    Strfilling.AppendLine("      <tr>")
                    Strfilling.AppendLine("        <th align='center'>Sl#</th>")
                    Strfilling.AppendLine("        <th>Policy/Card No</th>")
                    Strfilling.AppendLine("        <th>Patient ID</th>")
                    Strfilling.AppendLine("        <th>Patient Name</th>")
                    Strfilling.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    Strfilling.AppendLine("        <th>Type</th>")
                    Strfilling.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    Strfilling.AppendLine("        <th>TPA</th>")
                    Strfilling.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    Strfilling.AppendLine("        <th>Insurance</th>")
                    Strfilling.AppendLine("        <th>Doctor </th>")
                    Strfilling.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    Strfilling.AppendLine("        <th>Req. Date </th>")
                    Strfilling.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    Strfilling.AppendLine("        <th>Sent Date</th>")
                    Strfilling.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    Strfilling.AppendLine("        <th>Priority</th>")
                    Strfilling.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    Strfilling.AppendLine("        <th>Status</th>")
                    Strfilling.AppendLine("      </tr>")
                    Strfilling.AppendLine("     </thead>")
                    Strfilling.AppendLine("     <tbody >")

                    incrNumber = 0
                    ' This uses the same filter pattern as the pending loop, over DtFillDashboard.
                    ' For example, FilterBy "DP" keeps only rows whose INC_CLOSE is "D", and ALL
                    ' keeps every row.
                    For Each dr In IIf(FilterBy = "ALL", DtFillDashboard.Rows, DtFillDashboard.Select("INC_CLOSE='" & FilterBy.Substring(0, 1) & "'"))

                        incrNumber = incrNumber + 1
                        Strfilling.AppendLine("<tr>")

                        Strfilling.AppendLine("<td>" & incrNumber & "</td>")
                        If Not IsDBNull(dr("INS_POLICYNO")) Then
                            Strfilling.AppendLine("<td>" & HtmlText(dr("INS_POLICYNO")) & "</td>")
                        Else : Strfilling.AppendLine("<td></td>")
                        End If
                        Strfilling.AppendLine("<td>" & HtmlText(IIf(IsDBNull(dr("PatientNo")), "", dr("PatientNo"))) & "</td>")
                        Strfilling.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                        If IsDBNull(dr("PATIENTPHOTO")) Then
                            Strfilling.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            Strfilling.AppendLine("<img src='" & hospSettings.WebImagePath & "/PatientPhoto/" & HtmlText(IIf(IsDBNull(dr("PATIENTPHOTO")), "", dr("PATIENTPHOTO"))) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If
                        Strfilling.AppendLine(HtmlText(dr("SalDesc").ToString.Replace(".", "")) & ". " & HtmlText(IIf(IsDBNull(dr("PatientName")), "", dr("PatientName"))) & "</td>")
                        Strfilling.AppendLine("<td style='width:5px'></td>")
                        sAge = ""
                        ' Each age part is added only when its column is non-null and greater than
                        ' zero. For example, 2 years, 0 months and 5 days give the year and day
                        ' parts only.
                        If Not IsDBNull(dr("YearAge")) AndAlso dr("YearAge") > 0 Then
                            sAge = "<span style='color:orangered;'>" & dr("YearAge") & "</span>" & "Y "
                        End If
                        If Not IsDBNull(dr("MonthAge")) AndAlso dr("MonthAge") > 0 Then
                            sAge = sAge & "<span style='color:orangered;'>" & dr("MonthAge") & "</span>" & "M "
                        End If
                        If Not IsDBNull(dr("DayAge")) AndAlso dr("DayAge") > 0 Then
                            sAge = sAge & "<span style='color:orangered;'>" & dr("DayAge") & "</span>" & "D"
                        End If

                        If Not IsDBNull(dr("IPOP")) Then
                            Strfilling.AppendLine("<td>" & HtmlText(StrConv(dr("IPOP"), VbStrConv.Uppercase)) & "</td>")
                        Else : Strfilling.AppendLine("<td></td>")
                        End If
                        Strfilling.AppendLine("<td style='width:5px'></td>")


                        If Not IsDBNull(dr("TPA_NAME")) Then
                            Strfilling.AppendLine("<td>" & HtmlText(StrConv(dr("TPA_NAME"), VbStrConv.ProperCase)) & "</td>")
                        Else : Strfilling.AppendLine("<td></td>")
                        End If

                        Strfilling.AppendLine("<td style='width:5px'></td>")
                        If Not IsDBNull(dr("INC_DESC")) Then
                            Strfilling.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;'>" & HtmlText(StrConv(dr("INC_DESC"), VbStrConv.ProperCase)) & "</td>")
                        Else : Strfilling.AppendLine("<td></td>")
                        End If

                        If Not IsDBNull(dr("DOC_NAME")) Then
                            Strfilling.AppendLine("<td>" & HtmlText(StrConv(dr("DOC_NAME"), VbStrConv.ProperCase)) & "</td>")
                        Else : Strfilling.AppendLine("<td></td>")
                        End If
                        Strfilling.AppendLine("<td style='width:5px'></td>")
                        If Not IsDBNull(dr("INS_DATE")) Then
                            Strfilling.AppendLine("<td>" & HtmlText(StrConv(dr("INS_DATE"), VbStrConv.ProperCase)) & "</td>")
                        End If
                        Strfilling.AppendLine("<td style='width:5px'></td>")
                        ' A null sent date still emits a cell, so the Priority and Status columns
                        ' keep their positions.
                        If Not IsDBNull(dr("INS_SENDDATE")) Then
                            Strfilling.AppendLine("<td>" & HtmlText(StrConv(dr("INS_SENDDATE"), VbStrConv.ProperCase)) & "</td>")
                        Else
                            Strfilling.AppendLine("<td style='width:5px'></td>")
                        End If
                        Strfilling.AppendLine("<td style='width:5px'></td>")
                        dataAttrs = ""
                        If Not IsDBNull(dr("INS_PRIORITY")) Then
                            If dr("INS_PRIORITY") = "H" Then
                                Strfilling.AppendLine("<td>High</td>")
                            ElseIf dr("INS_PRIORITY") = "L" Then
                                Strfilling.AppendLine("<td>Low</td>")
                            Else : Strfilling.AppendLine("<td style='width:5px'></td>")
                            End If
                        Else : Strfilling.AppendLine("<td style='width:5px'></td>")
                        End If
                        ' These attributes carry the same identifiers as in the pending table.
                        ' This table has its own handler for the status codes, and the label
                        ' mapping below adds a W case.
                        dataAttrs = "data-ptno='" & HtmlText(dr("PatientNo")) & "' "
                        dataAttrs = dataAttrs + "data-Slno='" & HtmlText(dr("INC_SLNO")) & "' "
                        dataAttrs = dataAttrs + "data-screen='" & HtmlText(dr("INC_CLOSE")) & "' "

                        Strfilling.AppendLine("<td class='PLink' " & dataAttrs & "style='width:5px'></td>")
                        ' The mapping matches the pending table, plus W for Ext. Query Submitted.
                        ' Any other code leaves the row without a status cell.
                        If dr("INC_CLOSE") = "N" Then
                            Strfilling.AppendLine("<td><div title='Pending' class='Completed RowLegend'>Pending</div></td>")
                        ElseIf dr("INC_CLOSE") = "S" Then
                            Strfilling.AppendLine("<td><div title='Sent' class='Consulted RowLegend'>Sent</div></td>")
                        ElseIf dr("INC_CLOSE") = "Y" Then
                            Strfilling.AppendLine("<td><div title='Completed' class='Arrived RowLegend'>Completed</div></td>")
                        ElseIf dr("INC_CLOSE") = "R" Then
                            Strfilling.AppendLine("<td><div title='Rejected' class='Pre-Consult RowLegend'>Rejected</div></td>")
                        ElseIf dr("INC_CLOSE") = "Q" Then
                            Strfilling.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: coral !important' title='External Query Asked'>Ext. Query Asked</div></td>")
                        ElseIf dr("INC_CLOSE") = "D" Then
                            Strfilling.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: aquamarine !important' title='External Query Replied'>Ext. Query Replied</div></td>")
                        ElseIf dr("INC_CLOSE") = "I" Then
                            Strfilling.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: #BEF781 !important' title='Internal Query Asked'>Int. Query Asked</div></td>")
                        ElseIf dr("INC_CLOSE") = "E" Then
                            Strfilling.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: rgba(88, 77, 252, 0.39) !important' title='Internal Query Replied'>Int. Query Replied</div></td>")
                        ElseIf dr("INC_CLOSE") = "W" Then
                            Strfilling.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: #CCC !important' title='External Query Submitted'>Ext. Query Submitted</div></td>")
                        End If


                        Strfilling.AppendLine("</tr>")

                    Next

                    ' Here the empty message spans 14 columns. The pending table's message uses a
                    ' span of 25.
                    If incrNumber = 0 Then
                        Strfilling.AppendLine("<tr>")
                        Strfilling.AppendLine("<td colspan='14' style='text-align:center'>No  Procedure Requests !</td>")
                        Strfilling.AppendLine("</tr>")
                    End If
                    Strfilling.AppendLine("        </tbody></table>")
                    Strfilling.AppendLine("    </div>")

                End If
                ' This closes the DivDashBoardOP wrapper after whichever tables rendered. A code
                ' found in neither list, such as "RP", writes only the wrapper and its hidden
                ' Summary tab.
                Strfilling.AppendLine(" </div>")
            End If
            ' The response is written only after all markup is built. An exception anywhere above
            ' therefore leaves no partial fragment in the response.
            Response.Write(Strfilling.ToString)

        Catch ex As Exception
            Dim LogErr As New GenFunction
            ' The log entry combines the method name, the exception message and the raw request
            ' URL. The exception is swallowed, so this method writes nothing to the response on
            ' failure.
            LogErr.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
