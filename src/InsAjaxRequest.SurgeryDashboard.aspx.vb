' Builds the HTML for a surgery-request dashboard and writes it straight into the page response. A
' date range is resolved from optional text inputs, and then up to two tables are rendered. One is
' a pending-request table whose rows come from a query with a "P"-prefixed status. The other is a
' general surgery list whose rows come from the same query using the plain status. The FilterBy
' code decides which tables appear and narrows rows by the first letter of INS_STATUS. All markup
' collects in one StringBuilder and is written only once at the end, so a failure part-way
' produces no HTML and is only logged.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.UI
Imports System.IO
Imports System.Text

Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core

Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Renders the dashboard for the given status, TPA, insurance and dates. Doctor is accepted but
    ''' never passed to either query. FilterBy "ALL" shows both tables unfiltered. Two-letter codes
    ''' such as "PS" or "SS" pick one table and keep only rows whose INS_STATUS equals the code's
    ''' first letter.
    ''' </summary>
    Private Sub INS_DashBoardPSRequestSUR(Optional Status As String = "All", Optional TPA As String = "",
                                  Optional Insurance As String = "", Optional Doctor As String = "",
                                    Optional fromDate As String = "", Optional todate As String = "", Optional FilterBy As String = "ALL")

        Dim GenFN As New GenFunction
        Dim TotalRow As Integer
        Dim objSetting As SettingsBLL = New SettingsBLL
        Dim objHosSetting As New HospitalSettingsDto
        Dim FromDt, ToDt As DateTime
        Dim objInsBLL = New InsuranceBLL
        Dim objRef As New ReferenceBLL
        Dim objOP As OutPatientBLL = New OutPatientBLL
        Dim objAppt As AppointmentBLL = New AppointmentBLL
        Dim objInvB As InvestigationBLL
        Dim objDoc As DoctorBLL
        Dim dtList As DataTable = New DataTable
        Dim objmenu As MenuBLL
        Dim sb As StringBuilder = New StringBuilder
        objInvB = New InvestigationBLL
        objDoc = New DoctorBLL
        objmenu = New MenuBLL
        Dim strAge As String
        Dim dtPenSrgRequeset As Data.DataTable
        Dim AllRequest As DataTable
        Dim strout As String = ""
        Dim dr As DataRow
        Dim dr2 As DataRow
        Try
            ' The hospital settings supply WebImagePath, which is used later to build patient
            ' photo URLs.
            objHosSetting = objSetting.GetHospitalSettings()
            dtPenSrgRequeset = New Data.DataTable
            ' An empty or unparsable from-date falls back to today, and parsing expects
            ' day/month/year order.
            If (fromDate = "") Then
                FromDt = Date.Today
            Else
                If Not GenFN.ConvertToDate(fromDate, FromDt, "dd/MM/yyyy") Then
                    FromDt = Date.Today
                End If
            End If
            ' The to-date defaults to the resolved from-date, not to today, so a lone valid
            ' from-date gives a one-day range. With both inputs empty or invalid, the range is
            ' today only.
            If (todate = "") Then
                ToDt = FromDt
            Else
                If Not GenFN.ConvertToDate(todate, ToDt, "dd/MM/yyyy") Then
                    ToDt = FromDt
                End If
            End If
            Dim dtmenu1 As New DataTable
            dtmenu1 = objmenu.GetMenuFromUniqId("PATIENT_SEARCH", "")
            Dim strurl As String
            If dtmenu1.Rows.Count > 0 Then
                Dim varsubmenu1 As Object = IIf(IsDBNull(dtmenu1.Rows(0)("NSUBMENU_ID")), "", dtmenu1.Rows(0)("NSUBMENU_ID"))
                Dim varModule1 As Object = IIf(IsDBNull(dtmenu1.Rows(0)("CMODULE")), "", dtmenu1.Rows(0)("CMODULE"))
                Dim varmenu1 As Object = IIf(IsDBNull(dtmenu1.Rows(0)("NMAIN_MENU")), "", dtmenu1.Rows(0)("NMAIN_MENU"))
                Dim varmenuurl1 As Object = IIf(IsDBNull(dtmenu1.Rows(0)("CMENU_URL")), "", dtmenu1.Rows(0)("CMENU_URL"))
                strurl = varmenuurl1 & "&Nsubmenuid=" & varsubmenu1 & "&Submenuid=" & varmenu1 & "&Module=" & varModule1

            End If
            ' The pending query receives the status with a "P" in front, so the default "All"
            ' becomes "PAll". The remaining filter arguments are passed as empty strings.
            dtPenSrgRequeset = objInsBLL.GetSurgeryRequests("P" & Status, "", TPA, Insurance, "", FromDt, ToDt, "", "")

            '_________________________PENDING REQUEST_______________________________________

            sb.AppendLine("<div id='DivDashBoardOP' style='width:100%;margin-top: -2%' class='LGShadow' >")
            sb.AppendLine("   	<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
            If FilterBy = "PS" Or FilterBy = "ALL" Or FilterBy = "IS" Or FilterBy = "ES" Then
                sb.AppendLine("   <h1>Pending Surgery Request List</h1>")
                sb.AppendLine("   	<div id='DivOutPatListCompleted'  >")
                ' The header has 19 cells, alternating data columns with blank spacer columns.
                ' Every row below must emit exactly that many cells in the same order to stay
                ' aligned.
                sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblDashBoardPops'>")
                sb.AppendLine("    <thead>")
                sb.AppendLine("      <tr>")
                sb.AppendLine("        <th align='center'>Sl#</th>")
                sb.AppendLine("        <th>Patient ID</th>")
                sb.AppendLine("        <th>Patient Name</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Surgery</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>TPA</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Insurance</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Doctor</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Nursing Station</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Surgery Date </th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Booked Date</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Status</th>")
                sb.AppendLine("      </tr>")
                sb.AppendLine("     </thead>")
                sb.AppendLine("     <tbody >")

                ' The counter is reset before the loop because it serves both as the visible
                ' serial number and as the empty-table check after the loop.
                TotalRow = 0
                ' IIf evaluates both branches, so the Select with the first letter of FilterBy
                ' runs even for "ALL", although only the Rows collection is used then. For "IS"
                ' the filter expression becomes INS_STATUS='I'. For Each works over either the
                ' DataRowCollection or the DataRow array returned.
                For Each dr In IIf(FilterBy = "ALL", dtPenSrgRequeset.Rows, dtPenSrgRequeset.Select("INS_STATUS='" & FilterBy.Substring(0, 1) & "'"))
                    TotalRow = TotalRow + 1
                    sb.AppendLine("<tr>")
                    ' The serial number restarts at 1 in each table and counts only the rows
                    ' actually rendered after filtering.
                    sb.AppendLine("<td>" & TotalRow & "</td>")
                    sb.AppendLine("<td>" & HtmlText(dr("PatientNo")) & "</td>")
                    sb.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px ;' class='PInfoTd' valign='middle'>")
                    ' A missing photo falls back to a bundled placeholder image. Otherwise the
                    ' file name is appended to WebImagePath under a PatientPhoto folder.
                    If IsDBNull(dr("PATIENTPHOTO")) Then
                        sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        sb.AppendLine("<img src='" & objHosSetting.WebImagePath & "/PatientPhoto/" & HtmlText(dr("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                    End If
                    ' Dots are stripped from the salutation before a single ". " is appended, so
                    ' "Mr." and "Mr" both render as "Mr. " before the patient name.
                    sb.AppendLine(HtmlText(dr("SalDesc").ToString.Replace(".", "")) & ". " & HtmlText(dr("PatientName")) & "</td>")
                    sb.AppendLine("<td style='width:5px'></td>")
                    strAge = ""
                    If Not IsDBNull(dr("YearAge")) Then
                        If dr("YearAge") > 0 Then strAge = "<span style='color:orangered;'>" & dr("YearAge") & "</span>" & "Y "
                    End If
                    If Not IsDBNull(dr("MonthAge")) Then
                        If dr("MonthAge") > 0 Then strAge = strAge & "<span style='color:orangered;'>" & dr("MonthAge") & "</span>" & "M "
                    End If
                    If Not IsDBNull(dr("DayAge")) Then
                        If dr("DayAge") > 0 Then strAge = strAge & "<span style='color:orangered;'>" & dr("DayAge") & "</span>" & "D"
                    End If

                    ' The surgery text is proper-cased and cut to 20 characters plus "..." when
                    ' longer, and the full text is kept in the title tooltip. A 25-character
                    ' description shows its first 20 characters followed by "...". A null value
                    ' still emits a cell so the column count holds.
                    If Not IsDBNull(dr("SRC_DESC")) Then
                        Dim SurgeryDesc As String = StrConv(dr("SRC_DESC"), VbStrConv.ProperCase).ToString
                        If SurgeryDesc.Length > 20 Then
                            sb.AppendLine("<td title='" & HtmlText(StrConv(dr("SRC_DESC"), VbStrConv.ProperCase)) & "'>" & HtmlText(SurgeryDesc.Substring(0, 20)) & "...</td>")
                        Else
                            sb.AppendLine("<td title='" & HtmlText(SurgeryDesc) & "'>" & HtmlText(SurgeryDesc) & "</td>")
                        End If
                    Else
                        sb.AppendLine("<td style='width:5px'></td>")
                    End If
                    sb.AppendLine("<td style='width:5px'></td>")
                    ' TPA names longer than 5 characters show only the first 5 plus "...". For
                    ' example, a 12-character name shows 5 characters, and the whole name appears
                    ' on hover.
                    If Not IsDBNull(dr("TPA_NAME")) Then
                        Dim TpaName As String = StrConv(dr("TPA_NAME"), VbStrConv.ProperCase)
                        If TpaName.Length > 5 Then
                            sb.AppendLine("<td title='" & HtmlText(StrConv(dr("TPA_NAME"), VbStrConv.ProperCase)) & "'>" & HtmlText(TpaName.Substring(0, 5)) & "...</td>")
                        Else
                            sb.AppendLine("<td title='" & HtmlText(TpaName) & "'>" & HtmlText(TpaName) & "</td>")
                        End If
                    Else
                        sb.AppendLine("<td style='width:5px'></td>")
                    End If
                    sb.AppendLine("<td style='width:5px'></td>")
                    ' Insurance names are cut at 8 characters with the same tooltip pattern. A
                    ' null value falls back to a plain narrow cell.
                    If Not IsDBNull(dr("INC_DESC")) Then
                        Dim InsuranceName As String = StrConv(dr("INC_DESC"), VbStrConv.ProperCase)
                        If InsuranceName.Length > 8 Then
                            sb.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(dr("INC_DESC"), VbStrConv.ProperCase)) & "'>" & HtmlText(InsuranceName.Substring(0, 8)) & "...</td>")
                        Else
                            sb.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(InsuranceName) & "'>" & HtmlText(InsuranceName) & "</td>")
                        End If
                    Else
                        sb.AppendLine("<td style='width:5px'></td>")
                    End If
                    sb.AppendLine("<td style='width:5px'></td>")
                    ' Doctor and nursing-station names are shown in full, proper-cased. A null
                    ' value renders an empty cell so later columns do not shift left.
                    If Not IsDBNull(dr("DOC_NAME")) Then
                        sb.AppendLine("<td>" & HtmlText(StrConv(dr("DOC_NAME"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        sb.AppendLine("<td></td>")
                    End If
                    sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(dr("NSC_DESC")) Then
                        sb.AppendLine("<td>" & HtmlText(StrConv(dr("NSC_DESC"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        sb.AppendLine("<td></td>")
                    End If
                    sb.AppendLine("<td style='width:5px'></td>")
                    ' The surgery and booked date values are converted to text through StrConv, so
                    ' they appear in whatever string form the column value converts to,
                    ' proper-cased.
                    If Not IsDBNull(dr("TBD_DATE")) Then
                        sb.AppendLine("<td>" & HtmlText(StrConv(dr("TBD_DATE"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        sb.AppendLine("<td style='width:5px'></td>")
                    End If
                    sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(dr("BKD_DATE")) Then
                        sb.AppendLine("<td>" & HtmlText(StrConv(dr("BKD_DATE"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        sb.AppendLine("<td style='width:5px'></td>")
                    End If

                    ' The row's patient number, serial number and status code are gathered into
                    ' data- attributes for the following cell.
                    strout = ""
                    strout = "data-ptno='" & HtmlText(dr("PatientNo")) & "' "
                    strout = strout & "data-Slno='" & HtmlText(dr("TB_SLNO")) & "' "
                    strout = strout & "data-screen='" & HtmlText(dr("INS_STATUS")) & "' "


                    ' This cell sits in the spacer slot just before Status and has no visible
                    ' content. It exists to carry the row's identifying data attributes under the
                    ' PLink class.
                    sb.AppendLine("<td class='PLink' " & strout & " style='width:5px'></td>")
                    If dr("INS_STATUS") = "P" Then
                        sb.AppendLine("<td><div class='Completed RowLegend'>Pending</div></td>")
                    ElseIf dr("INS_STATUS") = "S" Then
                        sb.AppendLine("<td><div class='Consulted RowLegend'>Sent</div></td>")
                    ElseIf dr("INS_STATUS") = "A" Then
                        sb.AppendLine("<td><div class='Arrived RowLegend'>Approved</div></td>")
                    ElseIf dr("INS_STATUS") = "R" Then
                        sb.AppendLine("<td><div class='Pre-Consult RowLegend'>Rejected</div></td>")

                    ElseIf dr("INS_STATUS") = "Q" Then
                        sb.AppendLine("<td><div title='Ext. Query Asked' class='Pre-Consult RowLegend'>Ext. Query Asked</div></td>")
                    ElseIf dr("INS_STATUS") = "D" Then
                        sb.AppendLine("<td><div title='Ext. Query Replied' class='Pre-Consult RowLegend'>Ext. Query Replied</div></td>")
                    ElseIf dr("INS_STATUS") = "I" Then
                        sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: #BEF781 !important' title='Internal Query Asked'>Int. Query Asked</div></td>")
                    ElseIf dr("INS_STATUS") = "E" Then
                        sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: rgba(88, 77, 252, 0.39) !important' title='Internal Query Replied'>Int. Query Replied</div></td>")
                    End If

                    sb.AppendLine("</tr>")
                Next dr
                ' When no row was rendered, one centred message row is written instead. Its
                ' colspan is wide enough to span the whole table.
                If TotalRow = 0 Then
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td colspan='26' style='text-align:center'>No Pending Surgery Requests !</td>")
                    sb.AppendLine("</tr>")
                End If

                sb.AppendLine("        </tbody></table>")
                sb.AppendLine("    </div>")
            End If
            ' The second query uses the status exactly as supplied, without the "P" prefix, and
            ' shares the same date range and TPA/insurance filters.
            AllRequest = objInsBLL.GetSurgeryRequests(Status, "", TPA, Insurance, "", FromDt, ToDt, "", "")


            ' The general list is built for "ALL" or the codes "SS", "AS", "RS", "QS", "DS" and
            ' "WS", which narrow rows to statuses S, A, R, Q, D and W. No single code shows both
            ' tables.
            If FilterBy = "ALL" Or FilterBy = "SS" Or FilterBy = "AS" Or FilterBy = "RS" Or FilterBy = "QS" Or FilterBy = "DS" Or FilterBy = "WS" Then
                sb.AppendLine("   <h1>Surgery List" & IIf(FilterBy = "ALL", "", "") & "</h1>")
                sb.AppendLine("   	<div id='DivOutPatListCompleted'  >")
                ' This header has 17 cells and adds Age/Gender, but it has no TPA or Insurance
                ' columns. The row cells below follow this layout, not the pending table's layout.
                sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblDashBoardPops'>")
                sb.AppendLine("    <thead>")
                sb.AppendLine("      <tr>")
                sb.AppendLine("        <th align='center'>Sl#</th>")
                sb.AppendLine("        <th>Patient ID</th>")
                sb.AppendLine("        <th>Patient Name</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Age/Gender</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Surgery</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Doctor</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Nursing Station</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Surgery Date </th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Booked Date</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Status</th>")
                sb.AppendLine("      </tr>")
                sb.AppendLine("     </thead>")
                sb.AppendLine("     <tbody >")

                TotalRow = 0
                ' Filtering works the same way as the pending loop, so "WS" becomes
                ' INS_STATUS='W'. Both IIf branches are evaluated here too.
                For Each dr2 In IIf(FilterBy = "ALL", AllRequest.Rows, AllRequest.Select("INS_STATUS='" & FilterBy.Substring(0, 1) & "'"))
                    TotalRow = TotalRow + 1
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td>" & TotalRow & "</td>")
                    sb.AppendLine("<td>" & HtmlText(dr2("PatientNo")) & "</td>")
                    sb.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                    If IsDBNull(dr2("PATIENTPHOTO")) Then
                        sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        sb.AppendLine("<img src='" & objHosSetting.WebImagePath & "/PatientPhoto/" & HtmlText(dr2("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                    End If
                    sb.AppendLine(HtmlText(dr2("SalDesc").ToString.Replace(".", "")) & ". " & HtmlText(dr2("PatientName")) & "</td>")
                    sb.AppendLine("<td style='width:5px'></td>")
                    ' Years, months and days are appended only when non-null and greater than
                    ' zero, each number in an orange-red span. For example, 3 years, 0 months and
                    ' 12 days gives "3Y 12D", and a newborn with all three at zero gets an empty
                    ' age.
                    strAge = ""
                    If Not IsDBNull(dr2("YearAge")) Then
                        If dr2("YearAge") > 0 Then strAge = "<span style='color:orangered;'>" & dr2("YearAge") & "</span>" & "Y "
                    End If
                    If Not IsDBNull(dr2("MonthAge")) Then
                        If dr2("MonthAge") > 0 Then strAge = strAge & "<span style='color:orangered;'>" & dr2("MonthAge") & "</span>" & "M "
                    End If
                    If Not IsDBNull(dr2("DayAge")) Then
                        If dr2("DayAge") > 0 Then strAge = strAge & "<span style='color:orangered;'>" & dr2("DayAge") & "</span>" & "D"
                    End If
                    ' Joining an empty string with Sex turns a DBNull into an empty string before
                    ' GetGender sees it, so a missing sex does not fail here.
                    sb.AppendLine("<td>" & strAge & " / " & GetGender("" & dr2("Sex")) & "</td>")

                    sb.AppendLine("<td style='width:5px'></td>")
                    ' This table allows 22 characters of surgery text and adds no ellipsis when
                    ' cutting. A 30-character description shows its first 22 characters, with the
                    ' full text only in the tooltip.
                    If Not IsDBNull(dr2("SRC_DESC")) Then
                        Dim SurgeryDesc As String = StrConv(dr2("SRC_DESC"), VbStrConv.ProperCase).ToString
                        If SurgeryDesc.Length > 22 Then
                            sb.AppendLine("<td title='" & HtmlText(StrConv(dr2("SRC_DESC"), VbStrConv.ProperCase)) & "'>" & HtmlText(SurgeryDesc.Substring(0, 22)) & "</td>")
                        Else
                            sb.AppendLine("<td title='" & HtmlText(StrConv(dr2("SRC_DESC"), VbStrConv.ProperCase)) & "'>" & HtmlText(StrConv(dr2("SRC_DESC"), VbStrConv.ProperCase)) & "</td>")
                        End If
                    Else
                        sb.AppendLine("<td></td>")
                    End If

                    sb.AppendLine("<td style='width:5px'></td>")
                    ' A null doctor, nursing station or date still emits a narrow empty cell,
                    ' keeping all 17 columns aligned.
                    If Not IsDBNull(dr2("DOC_NAME")) Then
                        sb.AppendLine("<td>" & HtmlText(StrConv(dr2("DOC_NAME"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        sb.AppendLine("<td  style='width:5px'></td>")
                    End If
                    sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(dr2("NSC_DESC")) Then
                        sb.AppendLine("<td>" & HtmlText(StrConv(dr2("NSC_DESC"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        sb.AppendLine("<td  style='width:5px'></td>")
                    End If
                    sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(dr2("TBD_DATE")) Then
                        sb.AppendLine("<td>" & HtmlText(StrConv(dr2("TBD_DATE"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        sb.AppendLine("<td  style='width:5px'></td>")
                    End If
                    sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(dr2("BKD_DATE")) Then
                        sb.AppendLine("<td>" & HtmlText(StrConv(dr2("BKD_DATE"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        sb.AppendLine("<td  style='width:5px'></td>")
                    End If
                    ' The same three data attributes as in the pending table are built for this
                    ' row's PLink cell.
                    strout = ""
                    strout = "data-ptno='" & HtmlText(dr2("PatientNo")) & "' "
                    strout = strout & "data-Slno='" & HtmlText(dr2("TB_SLNO")) & "' "
                    strout = strout & "data-screen='" & HtmlText(dr2("INS_STATUS")) & "' "


                    sb.AppendLine("<td class='PLink' " & strout & " style='width:5px'></td>")
                    ' P, S, A and R share their labels with the pending table. Q and D instead use
                    ' explicitly coloured Legend1 badges with longer tooltips.
                    If dr2("INS_STATUS") = "P" Then
                        sb.AppendLine("<td><div class='Completed RowLegend'>Pending</div></td>")
                    ElseIf dr2("INS_STATUS") = "S" Then
                        sb.AppendLine("<td><div class='Consulted RowLegend'>Sent</div></td>")
                    ElseIf dr2("INS_STATUS") = "A" Then
                        sb.AppendLine("<td><div class='Arrived RowLegend'>Approved</div></td>")
                    ElseIf dr2("INS_STATUS") = "R" Then
                        sb.AppendLine("<td><div class='Pre-Consult RowLegend'>Rejected</div></td>")

                    ElseIf dr2("INS_STATUS") = "Q" Then
                        sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: coral !important' title='External Query Asked'>Ext. Query Asked</div></td>")
                    ElseIf dr2("INS_STATUS") = "D" Then
                        sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: aquamarine !important' title='External Query Replied'>Ext. Query Replied</div></td>")
                    ElseIf dr2("INS_STATUS") = "I" Then
                        sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: #BEF781 !important' title='Internal Query Asked'>Int. Query Asked</div></td>")
                    ElseIf dr2("INS_STATUS") = "E" Then
                        sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: rgba(88, 77, 252, 0.39) !important' title='Internal Query Replied'>Int. Query Replied</div></td>")
                    ElseIf dr2("INS_STATUS") = "W" Then
                        ' The "External Query Submitted" status W is recognised only in this
                        ' table, which matches the "WS" filter code accepted for this section.
                        sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: #CCC !important' title='External Query Submitted'>Ext. Query Submitted</div></td>")
                    End If

                    sb.AppendLine("</tr>")
                Next dr2
                ' The empty-state row is written when filtering or the query left nothing to
                ' render, mirroring the pending table.
                If TotalRow = 0 Then
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td colspan='26' style='text-align:center'>No  Surgery Requests !</td>")
                    sb.AppendLine("</tr>")
                End If

                sb.AppendLine("        </tbody></table>")
                sb.AppendLine("    </div>")
            End If
            ' This closes the outer wrapper opened before both sections, so the markup stays
            ' balanced even when neither table is rendered.
            sb.AppendLine(" </div>")


            ' The whole fragment is written to the response in one call. Any earlier exception
            ' jumps to the handler before anything is written, so the client gets no partial
            ' table.
            Response.Write(sb.ToString)

        Catch ex As Exception
            ' Failures are only logged, with the method name, the message and the request's raw
            ' URL. Nothing is written to the response, so the caller receives no dashboard HTML
            ' and no error text.
            Dim objGen As GenFunction = New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
