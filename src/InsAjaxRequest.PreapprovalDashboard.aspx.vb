' Builds an HTML dashboard of insurance pre-approval requests for a date range and writes it
' straight to the HTTP response. One routine parses the dates and fetches the request list twice
' from InsuranceBLL: first with the status prefixed by "P" for the pending table, then with the
' status as given for the general table. FilterBy decides which of the two tables is emitted, and
' its first letter picks rows by PreReqStatus. Both tables go into one StringBuilder. That builder
' is also kept in the page-level _strbulder field, and it is written out only after both tables
' are complete.
Imports App_Code
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.IO
Imports System.Text
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core

Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page

    
    ''' <summary>
    ''' Renders the pre-approval dashboard fragment. FromDate and ToDate are "dd/MM/yyyy" strings.
    ''' Status is passed on to the list query. FilterBy is either "ALL" or a four-letter code whose
    ''' first letter is a PreReqStatus value. The code then decides which table or tables appear:
    ''' for example "IPRE" shows only the pending table filtered to status I, while "APRE" shows
    ''' only the general table filtered to status A.
    ''' </summary>
    Private Sub INS_DashBoardPreRequest(ByVal FromDate As String, Optional ByVal ToDate As String = "", Optional ByVal Status As String = "All", Optional ByVal FilterBy As String = "ALL")
        Dim objGen As New GenFunction
        Dim objHspDto As New HospitalSettingsDto
        Dim objInsBLL As New InsuranceBLL
        Dim objInvestigationBLL As InvestigationBLL
        Dim objOutPatientBLL As New OutPatientBLL
        Dim FormattedString As String = ""
        Dim objAppointBLL As New AppointmentBLL
        Dim dtAppoint As New DataTable
        Dim objRefBLL As ReferenceBLL
        Dim objdocBLL As DoctorBLL
        Dim StrBuil As New StringBuilder
        Dim objSetBll As SettingsBLL
        Dim FromDateValue As Date
        Dim ToDateValue As Date
        Dim i As Integer = 0
        Dim strAge As String
        Dim AttribStr As String = ""
        i = 0
        ' Hospital settings are loaded before the Try, so a failure here is not logged by the
        ' Catch below and reaches the caller instead. The settings supply WebImagePath for patient
        ' photos.
        objSetBll = New SettingsBLL
        objHspDto = objSetBll.GetHospitalSettings()
        objRefBLL = New ReferenceBLL
        objInvestigationBLL = New InvestigationBLL
        objdocBLL = New DoctorBLL
        Try
            Dim drItem As DataRow
            Dim dtReqList As New DataTable

            ' An empty or unparsable FromDate falls back to today. ConvertToDate reports success
            ' as a Boolean and fills FromDateValue itself.
            If (FromDate = "") Then
                FromDateValue = Date.Today
            ElseIf Not (objGen.ConvertToDate(FromDate, FromDateValue, "dd/MM/yyyy")) Then
                FromDateValue = Date.Today
            End If
            ' An empty or unparsable ToDate falls back to FromDateValue. Passing only FromDate
            ' therefore gives a one-day range.
            If (ToDate = "") Then
                ToDateValue = FromDateValue
            ElseIf Not (objGen.ConvertToDate(ToDate, ToDateValue, "dd/MM/yyyy")) Then
                ToDateValue = FromDateValue
            End If
            ' The pending list is queried with "P" prepended to Status (the default "All" becomes
            ' "PAll"). The empty last argument is passed unchanged to InsuranceBLL.
            dtReqList = objInsBLL.GetInsurancePreRequestList(FromDateValue, ToDateValue, "P" & Status, "")
            ' The outer container opened here wraps both tables and is closed once, after the
            ' second table's block.
            StrBuil.AppendLine("<div id='DivDashBoardOP' style='width:100%;margin-top: -2%' class='LGShadow' >")
            StrBuil.AppendLine("   	<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
            ' The pending table appears for "ALL" and for the four pending-side codes. Any other
            ' FilterBy value skips it entirely.
            If FilterBy = "NPRE" Or FilterBy = "ALL" Or FilterBy = "IPRE" Or FilterBy = "EPRE" Then
                StrBuil.AppendLine("   <h1>Pending Pre-Approval Requests</h1>")
                StrBuil.AppendLine("   	<div id='DivOutPatListCompleted'   >")
                StrBuil.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblDashBoardPops'>")
                StrBuil.AppendLine("    <thead>")
                StrBuil.AppendLine("      <tr>")
                ' This header has 21 cells, including the blank spacer columns. The colspan of the
                ' empty-list row below must match that count.
                StrBuil.AppendLine("        <th align='center'>Sl#</th>")
                StrBuil.AppendLine("        <th>Patient ID</th>")
                StrBuil.AppendLine("        <th>Patient Name</th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th>TPA  </th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th>Insurance </th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th>Policy </th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th>Policy/Card No</th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th>Doctor Name</th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th>Bed No</th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th style='text-align: right;'>Req. Amt</th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th>Status</th>")
                StrBuil.AppendLine("      </tr>")
                StrBuil.AppendLine("     </thead>")
                StrBuil.AppendLine("     <tbody >")
                ' The row counter is reset per table, so the Sl# column restarts at 1 and i can
                ' detect an empty table afterwards.
                i = 0
                ' With "ALL" every row is listed. Otherwise only rows whose PreReqStatus equals
                ' FilterBy's first letter are listed, e.g. "NPRE" gives the filter
                ' PreReqStatus='N'. The letter can only come from the fixed codes accepted above.
                ' IIf evaluates both branches, so the Select runs even for "ALL".
                For Each drItem In IIf(FilterBy = "ALL", dtReqList.Rows, dtReqList.Select("PreReqStatus='" & FilterBy.Substring(0, 1) & "'"))
                    i = i + 1
                    StrBuil.AppendLine("<tr>")
                    StrBuil.AppendLine("<td>" & i & "</td>")
                    ' Every value taken from the row is HTML-encoded before it is placed in
                    ' markup.
                    StrBuil.AppendLine("<td>" & HttpUtility.HtmlEncode(drItem("PatientNo").ToString()) & "</td>")
                    StrBuil.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                    ' A NULL photo falls back to a placeholder image. Otherwise the URL is
                    ' WebImagePath, then "/PatientPhoto/", then the encoded file name.
                    If IsDBNull(drItem("PATIENTPHOTO")) Then
                        StrBuil.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        StrBuil.AppendLine("<img src='" & objHspDto.WebImagePath & "/PatientPhoto/" & HttpUtility.HtmlEncode(drItem("PATIENTPHOTO").ToString()) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                    End If
                    ' Dots are stripped from the salutation and ". " is appended, so "Mr." and
                    ' "Mr" both render as "Mr. " before the name.
                    StrBuil.AppendLine(HttpUtility.HtmlEncode(drItem("SalDesc").ToString().Replace(".", "")) & ". " & HttpUtility.HtmlEncode(drItem("PatientName").ToString()))
                    ' Rows whose ExtendStatus is "E" get a small "E" badge after the patient name.
                    If drItem("ExtendStatus") = "E" Then
                        StrBuil.AppendLine(" <span class='UserName span1' >E</span>")
                    End If
                    StrBuil.AppendLine("</td>")
                    StrBuil.AppendLine("<td style='width:5px'></td>")
                    ' strAge is rebuilt from scratch for each row. Parts that are NULL or zero are
                    ' skipped, so YearAge 2, MonthAge 0 and DayAge 5 give the 2Y and 5D spans with
                    ' no month part.
                    strAge = ""
                    If Not IsDBNull(drItem("YearAge")) Then
                        If (drItem("YearAge") > 0) Then
                            strAge = "<span style='color:orangered;'>" & drItem("YearAge") & "</span>Y "
                        End If
                    End If
                    If Not IsDBNull(drItem("MonthAge")) Then
                        If (drItem("MonthAge") > 0) Then
                            strAge = strAge & "<span style='color:orangered;'>" & drItem("MonthAge") & "</span>M "
                        End If
                    End If
                    If Not IsDBNull(drItem("DayAge")) Then
                        If (drItem("DayAge") > 0) Then
                            strAge = strAge & "<span style='color:orangered;'>" & drItem("DayAge") & "</span>D"
                        End If
                    End If
                    ' A NULL TPA name still emits a narrow empty cell, which keeps the column
                    ' count aligned with the header.
                    If Not IsDBNull(drItem("TpaName")) Then
                        StrBuil.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(drItem("TpaName"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        StrBuil.AppendLine("<td style='width:5px'></td>")
                    End If
                    StrBuil.AppendLine("<td style='width:5px'></td>")
                    ' The insurance description gets the same treatment: proper-cased when
                    ' present, and an empty placeholder cell when NULL.
                    If Not IsDBNull(drItem("InsDesc")) Then
                        StrBuil.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;'>" & HttpUtility.HtmlEncode(StrConv(drItem("InsDesc"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        StrBuil.AppendLine("<td style='width:5px'></td>")
                    End If
                    StrBuil.AppendLine("<td style='width:5px'></td>")
                    ' PolicyName has no NULL check here, unlike the neighbouring columns.
                    StrBuil.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;'>" & HttpUtility.HtmlEncode(StrConv(drItem("PolicyName"), VbStrConv.ProperCase)) & "</td>")
                    StrBuil.AppendLine("<td style='width:4px'></td>")
                    AttribStr = ""
                    ' In this table the policy or card number is upper-cased. The general table
                    ' below proper-cases it instead.
                    StrBuil.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(drItem("PolicyNo"), VbStrConv.Uppercase)) & "</td>")
                    StrBuil.AppendLine("<td  style='width:3px'></td>")
                    If Not IsDBNull(drItem("DoctorName")) Then
                        StrBuil.AppendLine("<td >" & HttpUtility.HtmlEncode(StrConv(drItem("DoctorName"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        StrBuil.AppendLine("<td style='width:5px'></td>")
                    End If
                    StrBuil.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(drItem("BedNo")) Then
                        StrBuil.AppendLine("<td>" & HttpUtility.HtmlEncode(drItem("BedNo").ToString()) & "</td>")
                    Else
                        StrBuil.AppendLine("<td style='width:5px'></td>")
                    End If
                    StrBuil.AppendLine("<td style='width:2px'></td>")
                    StrBuil.AppendLine("<td style='width:1px'></td>")
                    ' Val of a NULL amount's empty string gives 0, so a missing amount shows as a
                    ' formatted zero. The display format comes from decimalformate.
                    StrBuil.AppendLine("<td style='text-align:right'>" & Format(Val(drItem("PreReqAmnt").ToString), decimalformate) & "</td>")
                    StrBuil.AppendLine("<td style='width:4px'></td>")
                    ' This empty PLink cell carries the patient number, request serial and status
                    ' as data- attributes, so client script can open the matching request from the
                    ' row.
                    AttribStr = "data-ptno='" & HttpUtility.HtmlEncode(drItem("PatientNo").ToString()) & "'"
                    AttribStr = AttribStr & "data-ReqNo='" & HttpUtility.HtmlEncode(drItem("PreReqSlNo").ToString()) & "'"
                    AttribStr = AttribStr & "data-screen='" & HttpUtility.HtmlEncode(drItem("PreReqStatus").ToString()) & "'"
                    StrBuil.AppendLine("<td class='PLink' " & AttribStr & "  style='width:5px'></td>")
                    ' Each status letter maps to a label and a CSS class. Several letters share
                    ' the Pre-Consult class and are told apart by an inline background colour. A
                    ' code outside these nine letters leaves the row without a status cell.
                    If (drItem("PreReqStatus") = "N") Then
                        StrBuil.AppendLine("<td><div class='Completed RowLegend' title='Pending'>Pending</div></td>")
                    ElseIf (drItem("PreReqStatus") = "S") Then
                        StrBuil.AppendLine("<td><div class='Consulted RowLegend' title='Sent' >Sent</div></td>")
                    ElseIf (drItem("PreReqStatus") = "A") Then
                        StrBuil.AppendLine("<td><div class='Arrived RowLegend' title='Approved' >Approved</div></td>")
                    ElseIf (drItem("PreReqStatus") = "R") Then
                        StrBuil.AppendLine("<td><div class='Pre-Consult RowLegend' title='Rejected' >Rejected</div></td>")
                    ElseIf (drItem("PreReqStatus") = "Q") Then
                        StrBuil.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Asked' style='background:coral !important'>Ext. Query Asked</div></td>")
                    ElseIf (drItem("PreReqStatus") = "D") Then
                        StrBuil.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Replied' style='background:aquamarine !important'>Ext. Query Replied</div></td>")
                    ElseIf (drItem("PreReqStatus") = "I") Then
                        StrBuil.AppendLine("<td><div class='Pre-Consult RowLegend' title='Internal Query Asked' style='background:#BEF781 !important'>Int. Query Asked</div></td>")
                    ElseIf (drItem("PreReqStatus") = "E") Then
                        StrBuil.AppendLine("<td><div class='Pre-Consult RowLegend' title='Internal Query Replied' style='background:rgba(88, 77, 252, 0.39) !important'>Int. Query Replied</div></td>")
                    ElseIf (drItem("PreReqStatus") = "W") Then
                        StrBuil.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Submitted' style='background: #CCC !important'>Ext. Query Submitted</div></td>")
                    End If

                    StrBuil.AppendLine("</tr>")
                Next
                ' No row matched the filter, so a single row spanning all 21 header columns
                ' explains that the list is empty.
                If i = 0 Then
                    StrBuil.AppendLine("<tr>")
                    StrBuil.AppendLine("<td colspan='21' style='text-align:center'>No Pending Pre-Approval Requests !</td>")
                    StrBuil.AppendLine("</tr>")
                End If
                StrBuil.AppendLine("        </tbody></table>")
                StrBuil.AppendLine("    </div>")
            End If
            ' The general list is fetched again with Status exactly as given, for the same date
            ' range. This replaces the pending rows held in dtReqList.
            dtReqList = objInsBLL.GetInsurancePreRequestList(FromDateValue, ToDateValue, Status, "")
            ' The general table appears for "ALL" and for the six codes A, S, R, Q, D and W. With
            ' "ALL", both tables are rendered one after the other.
            If FilterBy = "ALL" Or FilterBy = "APRE" Or FilterBy = "SPRE" Or FilterBy = "RPRE" _
                    Or FilterBy = "QPRE" Or FilterBy = "DPRE" Or FilterBy = "WEQS" Then
                StrBuil.AppendLine("   <h1>Pre-Approval Requests" & IIf(FilterBy = "ALL", "", "") & "</h1>")
                StrBuil.AppendLine("   	<div id='DivOutPatListCompleted' style='Height:92%;'  >")
                StrBuil.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblDashBoardPops'>")
                StrBuil.AppendLine("    <thead>")
                StrBuil.AppendLine("      <tr>")
                ' This header has 23 cells: it adds an Appr. Amt column and an extra spacer
                ' compared with the pending table.
                StrBuil.AppendLine("        <th align='center'>Sl#</th>")
                StrBuil.AppendLine("        <th>Patient ID</th>")
                StrBuil.AppendLine("        <th>Patient Name</th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th>TPA  </th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th>Insurance</th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th>Policy</th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th>Policy/Card No</th>")
                StrBuil.AppendLine("        <th>&nbsp;</th>")
                StrBuil.AppendLine("        <th>Doctor </th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th>Bed No</th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th style='text-align: right;'>Req. Amt</th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th style='text-align: right;'>Appr. Amt</th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th>&nbsp;&nbsp;</th>")
                StrBuil.AppendLine("        <th>Status</th>")
                StrBuil.AppendLine("      </tr>")
                StrBuil.AppendLine("     </thead>")
                StrBuil.AppendLine("     <tbody >")
                ' The counter restarts so the general table numbers its rows from 1, independently
                ' of the pending table.
                i = 0
                Dim PolicyNo As String
                Dim PolicyName As String
                Dim TPASTR As String
                Dim INSSTR As String
                ' The filtering is the same as in the pending loop: "WEQS" selects
                ' PreReqStatus='W', "QPRE" selects 'Q', and so on.
                For Each drItem In IIf(FilterBy = "ALL", dtReqList.Rows, dtReqList.Select("PreReqStatus='" & FilterBy.Substring(0, 1) & "'"))
                    i = i + 1
                    StrBuil.AppendLine("<tr>")
                    StrBuil.AppendLine("<td>" & i & "</td>")
                    StrBuil.AppendLine("<td>" & HttpUtility.HtmlEncode(drItem("PatientNo").ToString()) & "</td>")
                    StrBuil.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                    If IsDBNull(drItem("PATIENTPHOTO")) Then
                        StrBuil.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        StrBuil.AppendLine("<img src='" & objHspDto.WebImagePath & "/PatientPhoto/" & HttpUtility.HtmlEncode(drItem("PATIENTPHOTO").ToString()) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                    End If
                    StrBuil.AppendLine(HttpUtility.HtmlEncode(drItem("SalDesc").ToString().Replace(".", "")) & ". " & HttpUtility.HtmlEncode(drItem("PatientName").ToString()))
                    If drItem("ExtendStatus") = "E" Then
                        StrBuil.AppendLine(" <span class='UserName span1' >E</span>")
                    End If
                    StrBuil.AppendLine("</td>")
                    StrBuil.AppendLine("<td style='width:5px'></td>")
                    strAge = ""
                    If Not IsDBNull(drItem("YearAge")) Then
                        If (drItem("YearAge") > 0) Then
                            strAge = "<span style='color:orangered;'>" & drItem("YearAge") & "</span>Y "
                        End If
                    End If
                    If Not IsDBNull(drItem("MonthAge")) Then
                        If (drItem("MonthAge") > 0) Then
                            strAge = strAge & "<span style='color:orangered;'>" & drItem("MonthAge") & "</span>M "
                        End If
                    End If
                    If Not IsDBNull(drItem("DayAge")) Then
                        If (drItem("DayAge") > 0) Then
                            strAge = strAge & "<span style='color:orangered;'>" & drItem("DayAge") & "</span>D"
                        End If
                    End If
                    ' In this table an extra spacer cell comes before the TPA column, matching the
                    ' extra header spacer.
                    StrBuil.AppendLine("<td style='width:5px'></td>")
                    ' TPA names longer than 7 characters are cut to 7, followed by "...", with the
                    ' full proper-cased name kept in the title tooltip. For example, "Global
                    ' Health Services" shows as "Global ..." and the whole name appears on hover.
                    If Not IsDBNull(drItem("TpaName")) Then
                        TPASTR = StrConv(drItem("TpaName"), VbStrConv.ProperCase).ToString()
                        If TPASTR.Length > 7 Then
                            StrBuil.AppendLine("<td title='" & HttpUtility.HtmlEncode(StrConv(drItem("TpaName"), VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(TPASTR.Substring(0, 7)) & "...</td>")
                        Else
                            StrBuil.AppendLine("<td title='" & HttpUtility.HtmlEncode(TPASTR) & "'>" & HttpUtility.HtmlEncode(TPASTR) & "</td>")
                        End If
                    Else
                        StrBuil.AppendLine("<td style='width:5px'></td>")
                    End If
                    StrBuil.AppendLine("<td style='width:5px'></td>")
                    ' Both branches emit the description cell plus a trailing spacer, and the NULL
                    ' branch emits two empty cells. The column count is therefore the same either
                    ' way.
                    If Not IsDBNull(drItem("InsDesc")) Then
                        INSSTR = StrConv(drItem("InsDesc"), VbStrConv.ProperCase).ToString()
                        If INSSTR.Length > 12 Then
                            StrBuil.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HttpUtility.HtmlEncode(StrConv(drItem("InsDesc"), VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(INSSTR) & "</td>")
                        Else
                            StrBuil.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HttpUtility.HtmlEncode(INSSTR) & "'>" & HttpUtility.HtmlEncode(INSSTR) & "</td>")
                        End If
                        StrBuil.AppendLine("<td style='width:5px'></td>")
                    Else
                        StrBuil.AppendLine("<td style='width:5px'></td>")
                        StrBuil.AppendLine("<td style='width:5px'></td>")
                    End If
                    ' PolicyName is proper-cased here. The cell itself is built from the row value
                    ' again on the next line.
                    PolicyName = StrConv(drItem("PolicyName"), VbStrConv.ProperCase).ToString()

                    StrBuil.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HttpUtility.HtmlEncode(StrConv(drItem("PolicyName"), VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(StrConv(drItem("PolicyName"), VbStrConv.ProperCase)) & "</td>")
                    PolicyName = StrConv(drItem("PolicyName"), VbStrConv.ProperCase).ToString()
                    StrBuil.AppendLine("<td style='width:5px'></td>")
                    AttribStr = ""
                    ' Policy numbers longer than 10 characters show only their first 10
                    ' characters, with the full value in the tooltip. For example,
                    ' "abc12345678901" is proper-cased to "Abc12345678901" and displayed as
                    ' "Abc1234567".
                    PolicyNo = StrConv(drItem("PolicyNo"), VbStrConv.ProperCase).ToString()
                    If PolicyNo.Length > 10 Then
                        StrBuil.AppendLine("<td title='" & HttpUtility.HtmlEncode(StrConv(drItem("PolicyNo"), VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(PolicyNo.Substring(0, 10)) & "</td>")
                    Else
                        StrBuil.AppendLine("<td title='" & HttpUtility.HtmlEncode(StrConv(drItem("PolicyNo"), VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(StrConv(drItem("PolicyNo"), VbStrConv.ProperCase)) & "</td>")
                    End If
                    StrBuil.AppendLine("<td style='width:4px'></td>")
                    ' A missing doctor or bed gives a plain empty cell, so the row keeps the same
                    ' number of cells as the header.
                    If Not IsDBNull(drItem("DoctorName")) Then
                        StrBuil.AppendLine("<td >" & HttpUtility.HtmlEncode(StrConv(drItem("DoctorName"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        StrBuil.AppendLine("<td></td>")
                    End If
                    StrBuil.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(drItem("BedNo")) Then
                        StrBuil.AppendLine("<td>" & HttpUtility.HtmlEncode(drItem("BedNo").ToString()) & "</td>")
                    Else
                        StrBuil.AppendLine("<td></td>")
                    End If
                    StrBuil.AppendLine("<td style='width:3px'></td>")
                    ' Both the requested and the approved amounts go through Val and
                    ' decimalformate. A NULL approved amount therefore shows as zero, just like a
                    ' NULL requested amount.
                    StrBuil.AppendLine("<td style='text-align:right'>" & Format(Val(drItem("PreReqAmnt").ToString), decimalformate) & "</td>")
                    StrBuil.AppendLine("<td style='width:3px'></td>")
                    StrBuil.AppendLine("<td style='text-align:right'>" & Format(Val(drItem("ApprAmnt").ToString), decimalformate) & "</td>")
                    StrBuil.AppendLine("<td style='width:3px'></td>")
                    ' These are the same data- attributes as in the pending table, so client
                    ' script handles rows from both tables the same way.
                    AttribStr = "data-ptno='" & HttpUtility.HtmlEncode(drItem("PatientNo").ToString()) & "'"
                    AttribStr = AttribStr & "data-ReqNo='" & HttpUtility.HtmlEncode(drItem("PreReqSlNo").ToString()) & "'"
                    AttribStr = AttribStr & "data-screen='" & HttpUtility.HtmlEncode(drItem("PreReqStatus").ToString()) & "'"
                    StrBuil.AppendLine("<td class='PLink' " & AttribStr & "  style='width:5px'></td>")
                    ' The status legend mapping is identical to the pending table's, covering the
                    ' same nine letters with the same classes and colours.
                    If (drItem("PreReqStatus") = "N") Then
                        StrBuil.AppendLine("<td><div class='Completed RowLegend' title='Pending'>Pending</div></td>")
                    ElseIf (drItem("PreReqStatus") = "S") Then
                        StrBuil.AppendLine("<td><div class='Consulted RowLegend' title='Sent'>Sent</div></td>")
                    ElseIf (drItem("PreReqStatus") = "A") Then
                        StrBuil.AppendLine("<td><div class='Arrived RowLegend' title='Approved'>Approved</div></td>")
                    ElseIf (drItem("PreReqStatus") = "R") Then
                        StrBuil.AppendLine("<td><div class='Pre-Consult RowLegend' title='Rejected'>Rejected</div></td>")
                    ElseIf (drItem("PreReqStatus") = "Q") Then
                        StrBuil.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Asked' style='background:coral !important'>Ext. Query Asked</div></td>")
                    ElseIf (drItem("PreReqStatus") = "D") Then
                        StrBuil.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Replied' style='background:aquamarine !important'>Ext. Query Replied</div></td>")
                    ElseIf (drItem("PreReqStatus") = "I") Then
                        StrBuil.AppendLine("<td><div class='Pre-Consult RowLegend' title='Internal Query Asked' style='background:#BEF781 !important'>Int. Query Asked</div></td>")
                    ElseIf (drItem("PreReqStatus") = "E") Then
                        StrBuil.AppendLine("<td><div class='Pre-Consult RowLegend' title='Internal Query Replied' style='background:rgba(88, 77, 252, 0.39) !important'>Int. Query Replied</div></td>")
                    ElseIf (drItem("PreReqStatus") = "W") Then
                        StrBuil.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Submitted' style='background: #CCC !important'>Ext. Query Submitted</div></td>")
                    End If
                    StrBuil.AppendLine("</tr>")
                Next
                ' An empty filtered result gives one message row spanning all 23 header columns of
                ' this table.
                If i = 0 Then
                    StrBuil.AppendLine("<tr>")
                    StrBuil.AppendLine("<td colspan='23' style='text-align:center'>No  Pre-Approval Requests !</td>")
                    StrBuil.AppendLine("</tr>")
                End If

                StrBuil.AppendLine("        </tbody></table>")
                StrBuil.AppendLine("    </div>")
            End If
            ' This closes the outer DivDashBoardOP opened before the pending table.
            StrBuil.AppendLine(" </div>")


            ' The finished builder is stored in the page-level _strbulder field, so other code in
            ' this partial class can reuse the markup after this call.
            _strbulder = StrBuil

            ' The markup is written only here, after both tables are built. An exception anywhere
            ' earlier in the Try therefore sends no partial HTML.
            Response.Write(StrBuil.ToString)
        Catch ex As Exception
            ' Failures are logged with the method name, the message and the request's raw URL, and
            ' are not rethrown. The caller then receives an empty response instead of an error.
            Dim objErr As New GenFunction
            objErr.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
