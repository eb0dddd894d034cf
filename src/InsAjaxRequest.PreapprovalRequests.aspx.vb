Imports System.Web
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core

Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Builds the pre-approval dashboard for a date range in three parts and writes the HTML
    ''' straight to the response: the pending table, the table of other requests, and the summary
    ''' panel. Dates are parsed as dd/MM/yyyy. FilterBy picks which tables appear and, through its
    ''' first letter, which status they show.
    ''' </summary>
    Private Sub INS_PreRequest(ByVal FromDate As String, Optional ByVal ToDate As String = "", Optional ByVal Status As String = "All", Optional ByVal FilterBy As String = "ALL")

        ' Each business object here is created with New before the Try. oInsurance supplies the
        ' period range, both request lists and the currency format. oSettBll supplies the hospital
        ' settings, and oGen does the date parsing.
        Dim oOPAppt As New Cylaza.Mediware.CAS.Domain.AppointmentBLL()
        ' dtReqList starts as an empty table and is replaced by the second fetch. That fetch runs
        ' whatever FilterBy is, because the summary counts read dtReqList even when its table is
        ' not drawn.
        Dim dtReqList As New DataTable
        ' oGen parses both dates with the fixed dd/MM/yyyy pattern, so a text like 05/03 with a
        ' four-digit year is read as day 5 of month 3.
        Dim oGen As New GenFunction
        ' oStr gathers the whole response in document order. First comes the dashboard div with
        ' whichever tables FilterBy selects, then the summary panel as a sibling after that div.
        Dim oStr As New System.Text.StringBuilder
        Dim FrmDate As DateTime
        Dim ToDt As DateTime
        ' MyPgeVars is rebuilt for every row from that row's patient number, request number and
        ' status, so no value carries over from one row to the next.
        Dim MyPgeVars As String = ""
        ' TotalRecords is shared by both tables. It is reset before each loop and numbers that
        ' loop's rows. If it is still 0 after a loop, that table's empty-table message is written.
        Dim TotalRecords As Integer = 0
        ' oHSett is replaced by the stored hospital settings inside the Try. Its WebImagePath is
        ' the only setting read, and it is used as the prefix of patient photo URLs.
        Dim oSettBll As New SettingsBLL
        Dim oHSett As New HospitalSettingsDto
        Dim oInvest As New InvestigationBLL
        Dim oDoctor As New DoctorBLL
        Dim oRef As New ReferenceBLL
        Dim oInsurance As New InsuranceBLL
        Dim oOutPatientBLL As New OutPatientBLL()
        ' This call and the constructors above run outside the Try, so an exception from them is
        ' not logged by the handler below and reaches the caller.
        Dim cur_format As String = oInsurance.FormatDecimal()
        Dim dtPendingList As DataTable
        Try
            ' The settings are loaded before any date is worked out. If this call throws,
            ' everything after it is skipped and the failure is only logged, so the response stays
            ' empty.
            oHSett = oSettBll.GetHospitalSettings()

            dtPendingList = New DataTable
            ' Only an exactly empty FromDate takes the look-back branch. Any other text, including
            ' spaces, goes to ConvertToDate in the Else part.
            If FromDate = "" Then  'if no date provided then return today 
                ' Date.Today gives midnight of the current day, and AddDays keeps that time. A
                ' look-back of N days therefore starts at midnight N days ago.
                FrmDate = Date.Today

                ' With no FromDate, the start moves back from today by the configured period
                ' range. If no range row or no range value exists, it stays today.
                Dim dtPeriod As DataTable = oInsurance.GetInsurancePeriodRange()
                ' PreReqPeriodRange holds the configured range as text. The arithmetic below
                ' converts it implicitly, and AddDays converts it again with CDbl.
                Dim PreReqPeriodRange, PrevMonth, LYear, LMonth As String
                ' Rows.Count = 0 = False groups as (Rows.Count = 0) = False, so both halves mean
                ' "at least one row". Rows(0) is read only when the period table has a row, and
                ' with no row the start date stays today.
                If dtPeriod.Rows.Count > 0 Or dtPeriod.Rows.Count = 0 = False Then
                    If IsDBNull(dtPeriod.Rows(0)("INC_PERIODRANGE")) = False Then

                        ' IIf evaluates both branches, but the value is already known to be
                        ' non-null from the check above.
                        PreReqPeriodRange = IIf(IsDBNull(dtPeriod.Rows(0)("INC_PERIODRANGE")) = True, "", dtPeriod.Rows(0)("INC_PERIODRANGE"))
                        ' Subtracting the range text from an Integer forces a numeric conversion.
                        ' A non-numeric range therefore already throws on this line, before the
                        ' CDbl further down is reached, and lands in the Catch.
                        LMonth = FrmDate.Day() - PreReqPeriodRange
                        PrevMonth = FrmDate.Month()
                        LYear = FrmDate.Year()

                        ' With a configured range of 7, the start date becomes one week before
                        ' today. CDbl throws on a non-numeric range; that lands in the Catch, and
                        ' no HTML is written.
                        FrmDate = FrmDate.AddDays(-CDbl(PreReqPeriodRange))

                    End If
                End If
            Else
                ' An unparseable FromDate falls back to today, while an empty one uses the
                ' configured look-back above instead.
                If oGen.ConvertToDate(FromDate, FrmDate, "dd/MM/yyyy") = False Then FrmDate = Date.Today

            End If
            ' FrmDate has to be settled before this block, because an unparseable ToDate takes
            ' FrmDate as its own value and the range then covers a single day.
            If ToDate = "" Then  'if no date provided then return today 
                ToDt = Date.Today
            Else
                ' An empty ToDate means today, but an unparseable one collapses the range to the
                ' single start date.
                If oGen.ConvertToDate(ToDate, ToDt, "dd/MM/yyyy") = False Then ToDt = FrmDate
            End If
            ' The pending list is fetched with the status prefixed by "P", so the default "All"
            ' becomes "PAll". The second list below gets Status unchanged, and each table and
            ' summary count depends on which of the two lists it reads.
            dtPendingList = oInsurance.GetInsurancePreRequestList(FrmDate, ToDt, "P" & Status, "")
            ' The dashboard div opens here whatever FilterBy is, and it closes after both optional
            ' tables. A code in neither list, such as TPRE, still produces a balanced but empty
            ' dashboard, followed by the summary panel.
            oStr.AppendLine("<div id='DivDashBoardOP' class='LGShadow'  >")

            ' The side tab is written with display:none, and nothing in this method changes that.
            oStr.AppendLine("   	<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")

            ' NPRE, IPRE and EPRE show this table only, and the second-list codes show only the
            ' other table. ALL shows both tables. For example, IPRE draws just the pending rows
            ' whose status is I.
            If FilterBy = "NPRE" Or FilterBy = "ALL" Or FilterBy = "IPRE" Or FilterBy = "EPRE" Then
                ' The header lists 23 columns, spacer columns included, in the same order as the
                ' cells each row writes. A new column needs both a th here and a matching td
                ' inside the loop.
                oStr.AppendLine("   <h1>Pending Pre-Approval Requests <img id='btnMaxMinOpPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 5px;margin-right: 3px;' title='Maximize'> </h1>")
                oStr.AppendLine("   	<div id='DivOutPatListPending'   >")
                oStr.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting'>")
                oStr.AppendLine("    <thead>")
                oStr.AppendLine("      <tr>")
                oStr.AppendLine("        <th align='center'>Sl#</th>")
                oStr.AppendLine("        <th>Patient ID</th>")
                oStr.AppendLine("        <th>Patient Name</th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th>TPA  </th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th>Insurance </th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th>Policy </th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th>Policy/Card No</th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th>Doctor</th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th>Bed No</th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th style='text-align: right;'>Req. Amt</th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th>Status</th>")
                oStr.AppendLine("        <th>Info</th>")
                oStr.AppendLine("      </tr>")
                oStr.AppendLine("     </thead>")
                oStr.AppendLine("     <tbody >")

                ' Resetting here makes the serial numbers start at 1, even though TotalRecords is
                ' declared for the whole method.
                TotalRecords = 0
                ' IIf evaluates both arguments, so Select runs even when FilterBy is "ALL"
                ' (filtering on "A"), and its result is then discarded. FilterBy reaches this loop
                ' only after matching the fixed list above, so the first letter put into the
                ' filter expression is always one of those codes. IIf returns an Object, which For
                ' Each enumerates late-bound whether it holds the Rows collection or a DataRow
                ' array.
                For Each row As DataRow In IIf(FilterBy = "ALL", dtPendingList.Rows, dtPendingList.Select("PreReqStatus='" + FilterBy.Substring(0, 1) + "'"))

                    ' The count is raised before the row is written, so the first row shows 1 and
                    ' the last row shows how many rows were drawn.
                    TotalRecords = TotalRecords + 1
                    oStr.AppendLine("<tr>")
                    ' Serial numbers restart at 1 for each table and count only rows that passed
                    ' the filter.
                    oStr.AppendLine("<td>" & TotalRecords & "</td>")
                    ' Convert.ToString turns DBNull into an empty string, so a missing patient
                    ' number gives an empty cell instead of an exception.
                    oStr.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(row("PatientNo"))) & "</td>")


                    ' This one cell holds the photo, the salutation with the name, and the
                    ' optional E badge, all inline and in that order.
                    oStr.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")


                    ' Only DBNull selects the placeholder image. Any other photo value is joined
                    ' to WebImagePath and the PatientPhoto folder to form the image URL.
                    If IsDBNull(row("PATIENTPHOTO")) Then
                        oStr.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        ' Only the photo file name is encoded; WebImagePath from the hospital
                        ' settings is inserted as stored.
                        oStr.AppendLine("<img src='" + oHSett.WebImagePath + "/PatientPhoto/" & HttpUtility.HtmlEncode(Convert.ToString(row("PATIENTPHOTO"))) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                    End If
                    ' Dots are stripped from the salutation before one ". " is added, so "Dr." and
                    ' "Dr" both render as "Dr. " before the name. A null SalDesc gives an empty
                    ' string through ToString, leaving ". " in front of the name.
                    oStr.AppendLine(HttpUtility.HtmlEncode(row("SalDesc").ToString().Replace(".", "") + ". " & Convert.ToString(row("PatientName"))))

                    ' The type is proper-cased before the "Vi" and "Vv" checks below, so "VI" and
                    ' "vi" both match "Vi". A null type becomes "" and shows no badge.
                    Dim TempPType = IIf(IsDBNull(row("PType")) = True, "", StrConv(row("PType").ToString(), VbStrConv.ProperCase))
                    ' Only the exact code E in ExtendStatus adds the E badge after the name. Any
                    ' other value adds nothing to the cell.
                    If row("ExtendStatus") = "E" Then
                        oStr.AppendLine(" <span class='UserName span1' >E</span>")
                    End If


                    oStr.AppendLine("</td>")

                    ' One spacer follows the name cell here, while the second table writes two.
                    ' Each matches the blank headers of its own table.
                    oStr.AppendLine("<td style='width:5px'></td>")

                    Dim ConcatAge As String
                    ConcatAge = ""
                    If IsDBNull(row("YearAge")) = False Then
                        If row("YearAge") > 0 Then
                            ConcatAge = "<span style='color:orangered;'>" & row("YearAge") & "</span>Y "
                        End If
                    End If
                    If IsDBNull(row("MonthAge")) = False Then
                        If row("MonthAge") > 0 Then
                            ConcatAge = ConcatAge & "<span style='color:orangered;'>" & row("MonthAge") & "</span>M "
                        End If
                    End If
                    If IsDBNull(row("DayAge")) = False Then
                        If row("DayAge") > 0 Then
                            ConcatAge = ConcatAge & "<span style='color:orangered;'>" & row("DayAge") & "</span>D"
                        End If
                    End If
                    ' A null TPA still writes one cell, so every cell after it stays under its
                    ' header.
                    If IsDBNull(row("TpaName")) = False Then
                        ' TPA names longer than 10 characters show their first 10 followed by
                        ' "...", with the full name in the tooltip; the second table cuts to 7
                        ' instead.
                        Dim strTpaName As String = StrConv(row("TpaName"), VbStrConv.ProperCase).ToString()
                        ' Proper-cased, a 14-character name such as abcdefghijklmn becomes
                        ' Abcdefghij... on screen, with Abcdefghijklmn as its tooltip.
                        If strTpaName.Length > 10 Then
                            oStr.AppendLine("<td title='" + HttpUtility.HtmlEncode(StrConv(row("TpaName"), VbStrConv.ProperCase)) + "'>" & HttpUtility.HtmlEncode(strTpaName.Substring(0, 10)) + "...</td>")

                        Else

                            ' Names of 10 characters or fewer print in full and get no tooltip.
                            oStr.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(row("TpaName"), VbStrConv.ProperCase)) & "</td>")

                        End If

                    Else
                        oStr.AppendLine("<td style='width:5px'></td>")
                    End If
                    oStr.AppendLine("<td style='width:5px'></td>")


                    ' A null insurance name writes one spacer, the same number of cells as a name
                    ' would, so the columns stay aligned.
                    If IsDBNull(row("InsDesc")) = False Then
                        Dim strInsDesc As String = row("InsDesc").ToString()
                        ' Insurance names are not cut in code. Past 20 characters only a tooltip
                        ' is added, and any clipping is left to the cell's style. Unlike the
                        ' second table, the text keeps its stored casing.
                        If strInsDesc.Length > 20 Then
                            oStr.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HttpUtility.HtmlEncode(strInsDesc) & "'>" & HttpUtility.HtmlEncode(strInsDesc) & "</td>")
                        Else
                            oStr.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;'>" & HttpUtility.HtmlEncode(strInsDesc) & "</td>")
                        End If
                    Else
                        oStr.AppendLine("<td style='width:5px'></td>")
                    End If

                    oStr.AppendLine("<td style='width:5px'></td>")
                    ' Both branches write two cells: the policy cell plus a spacer, or two
                    ' spacers. A null policy name therefore keeps the later cells aligned.
                    If IsDBNull(row("PolicyName")) = False Then
                        Dim strPolicyName As String = StrConv(row("PolicyName"), VbStrConv.ProperCase).ToString()
                        If strPolicyName.Length > 20 Then

                            ' A policy name over 20 characters keeps its full text and only gains
                            ' a tooltip. Unlike doctor names, it is not cut to 20 characters in
                            ' code.
                            oStr.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HttpUtility.HtmlEncode(StrConv(row("PolicyName"), VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(strPolicyName))
                            oStr.AppendLine("</td>")
                        Else
                            oStr.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;'>" & HttpUtility.HtmlEncode(StrConv(row("PolicyName"), VbStrConv.ProperCase)) & "")
                            oStr.AppendLine("</td>")
                        End If
                        oStr.AppendLine("<td style='width:5px'></td>")
                    Else
                        oStr.AppendLine("<td style='width:5px'></td>")
                        oStr.AppendLine("<td style='width:5px'></td>")
                    End If
                    MyPgeVars = ""

                    oStr.AppendLine("<td style='width:5px'></td>")
                    ' The pending table shows the full policy number in upper case, while the
                    ' second table proper-cases it and cuts it to 10 characters.
                    oStr.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(row("PolicyNo"), VbStrConv.Uppercase)) & "</td>")
                    oStr.AppendLine("<td  style='width:3px'></td>")
                    ' A null doctor name gives one spacer cell in place of the name, keeping the
                    ' column count.
                    If IsDBNull(row("DoctorName")) = False Then
                        Dim strDoctorName As String = StrConv(row("DoctorName"), VbStrConv.ProperCase).ToString()
                        ' Doctor names over 20 characters show the first 20 plus "...", with the
                        ' full name in the tooltip.
                        If strDoctorName.Length > 20 Then
                            oStr.AppendLine("<td title='" & HttpUtility.HtmlEncode(StrConv(row("DoctorName"), VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(strDoctorName.Substring(0, 20)) & "...</td>")
                        Else
                            oStr.AppendLine("<td >" & HttpUtility.HtmlEncode(StrConv(row("DoctorName"), VbStrConv.ProperCase)) & "</td>")
                        End If

                    Else
                        oStr.AppendLine("<td style='width:5px'></td>")

                    End If
                    oStr.AppendLine("<td style='width:5px'></td>")
                    ' A null bed number gives a 5px spacer here, while the second table writes an
                    ' empty cell instead.
                    If IsDBNull(row("BedNo")) = False Then
                        oStr.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(row("BedNo"))) & "</td>")
                    Else
                        oStr.AppendLine("<td style='width:5px'></td>")
                    End If

                    ' These two narrow cells line up with the two blank headers just before Req.
                    ' Amt.
                    oStr.AppendLine("<td style='width:2px'></td>")
                    oStr.AppendLine("<td style='width:1px'></td>")

                    ' Val reads the leading numeric part of the text, so a null amount (an empty
                    ' string) shows as 0 formatted with cur_format instead of failing.
                    oStr.AppendLine("<td style='text-align:right'>" & Format(Val(row("PreReqAmnt").ToString()), cur_format) & "</td>")

                    oStr.AppendLine("<td style='width:4px'></td>")


                    ' The PLink cell carries the patient number, request number and status code as
                    ' data attributes for the client side, and each value is HTML-encoded.
                    MyPgeVars = "data-ptno='" & HttpUtility.HtmlEncode(Convert.ToString(row("PatientNo"))) & "'"
                    MyPgeVars = MyPgeVars + "data-ReqNo='" & HttpUtility.HtmlEncode(Convert.ToString(row("PreReqSlNo"))) & "'"
                    MyPgeVars = MyPgeVars + "data-screen='" & HttpUtility.HtmlEncode(Convert.ToString(row("PreReqStatus"))) & "'"
                    ' The PLink cell has no visible text. Its class and the data attributes built
                    ' above, including the raw status code as data-screen, are all it carries.
                    oStr.AppendLine("<td class='PLink' " & MyPgeVars & "  style='width:5px'></td>")

                    If row("PreReqStatus") = "N" Then
                        oStr.AppendLine("<td><div class='Completed RowLegend' title='Pending'>Pending</div></td>")
                    ElseIf row("PreReqStatus") = "S" Then
                        oStr.AppendLine("<td><div class='Consulted RowLegend' title='Sent' >Sent</div></td>")

                    ElseIf row("PreReqStatus") = "A" Then
                        oStr.AppendLine("<td><div class='Arrived RowLegend' title='Approved' >Approved</div></td>")

                    ElseIf row("PreReqStatus") = "R" Then
                        oStr.AppendLine("<td><div class='Pre-Consult RowLegend' title='Rejected' >Rejected</div></td>")

                    ElseIf row("PreReqStatus") = "Q" Then
                        oStr.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Asked' style='background:coral !important'>Ext. Query Asked</div></td>")


                    ElseIf row("PreReqStatus") = "D" Then
                        oStr.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Replied' style='background:aquamarine !important'>Ext. Query Replied</div></td>")

                    ElseIf row("PreReqStatus") = "I" Then
                        oStr.AppendLine("<td><div class='Pre-Consult RowLegend' title='Internal Query Asked' style='background:#BEF781 !important'>Int. Query Asked</div></td>")

                    ElseIf row("PreReqStatus") = "E" Then
                        oStr.AppendLine("<td><div class='Pre-Consult RowLegend' title='Internal Query Replied' style='background:rgba(88, 77, 252, 0.39) !important'>Int. Query Replied</div></td>")

                    ElseIf row("PreReqStatus") = "W" Then
                        oStr.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Submitted' style='background: #CCC !important'>Ext. Query Submitted</div></td>")

                    End If

                    oStr.AppendLine("<td>")
                    ' TempPType must equal Vi or Vv exactly after proper-casing. A stored VIP
                    ' becomes Vip and shows neither image.
                    If TempPType = "Vi" Then
                        oStr.AppendLine(" <img src='../Img/vip.png' title='' style=' '>")
                    ElseIf TempPType = "Vv" Then
                        oStr.AppendLine(" <img src='../Img/vvip.png' title='' style=' '>")

                    End If


                    If row("PreReqStatus") = "N" Then

                        oStr.AppendLine("&nbsp;&nbsp;")
                    ElseIf row("PreReqStatus") = "S" Then

                        oStr.AppendLine("&nbsp;&nbsp;")
                    ElseIf row("PreReqStatus") = "A" Then

                        oStr.AppendLine("&nbsp;&nbsp;")
                    ElseIf row("PreReqStatus") = "R" Then

                        oStr.AppendLine("&nbsp;&nbsp;")
                    ElseIf row("PreReqStatus") = "Q" Then

                        ' A null IQC_QUERYASKTO is treated as "" and matches none of the three
                        ' values, so no badge appears.
                        If IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "I" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                        ElseIf IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "D" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                        ElseIf IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "N" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                        End If


                    ElseIf row("PreReqStatus") = "D" Then

                        ' The reply statuses read the same IQC_QUERYASKTO column as the asked
                        ' statuses. The party shown as replying is therefore the one the query was
                        ' sent to.
                        If IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "I" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Replied From' style='background:aliceblue;width:8px !important'>Insurance</div>")
                        ElseIf IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "D" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Replied From' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                        ElseIf IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "N" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Replied From' style='background:cornsilk;width:8px !important'>Nurse</div>")
                        End If


                    ElseIf row("PreReqStatus") = "I" Then

                        If IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "I" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                        ElseIf IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "D" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                        ElseIf IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "N" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                        End If

                    ElseIf row("PreReqStatus") = "E" Then

                        If IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "I" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Replied From' style='background:aliceblue;width:8px !important'>Insurance</div>")
                        ElseIf IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "D" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Replied From' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                        ElseIf IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "N" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Replied From' style='background:cornsilk;width:8px !important'>Nurse</div>")
                        End If


                    End If

                    ' The Info cell is closed whatever the row's status is, so every row ends with
                    ' it even when nothing was added inside.
                    oStr.AppendLine("</td>")

                    oStr.AppendLine("</tr>")
                Next
                ' The empty-row message spans 24 columns here and 28 in the second table.
                If TotalRecords = 0 Then
                    ' This message row is written only when no row passed the filter, which
                    ' includes an empty list.
                    oStr.AppendLine("<tr>")
                    oStr.AppendLine("<td colspan='24' style='text-align:center'>No Pending Pre-Approval Requests !</td>")
                    oStr.AppendLine("</tr>")
                End If
                ' The table and its list div close inside the If, so no pending-section markup is
                ' written when FilterBy skips it.
                oStr.AppendLine("        </tbody></table>")
                oStr.AppendLine("    </div>")
            End If


            ' The second list is fetched with Status unchanged. It feeds the second table and the
            ' S, A, R, Q, D and W counts.
            dtReqList = oInsurance.GetInsurancePreRequestList(FrmDate, ToDt, Status, "")

            ' NPRE, IPRE and EPRE are not in this list, so they hide this table. For example, APRE
            ' hides the pending table and shows here only the rows whose status is A.
            If FilterBy = "ALL" Or FilterBy = "APRE" Or FilterBy = "SPRE" Or FilterBy = "RPRE" Or FilterBy = "QPRE" Or FilterBy = "DPRE" Or FilterBy = "WPRE" Then
                oStr.AppendLine("   <h1>Pre-Approval Requests <img id='btnMaxMinOpCompletedList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 7px;margin-right: 3px;' title='Maximize'></h1>")
                oStr.AppendLine("   	<div id='DivOutPatListCompleted'  >")
                oStr.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblFBCompleted'>")
                oStr.AppendLine("    <thead>")
                oStr.AppendLine("      <tr>")
                ' This header lists 25 columns, and each row below writes 25 cells in the same
                ' order, counting the two empty-name branches as two cells each.
                oStr.AppendLine("        <th align='center'>Sl#</th>")
                oStr.AppendLine("        <th>Patient ID</th>")
                oStr.AppendLine("        <th>Patient Name</th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th>TPA  </th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th>Insurance</th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th>Policy</th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th>Policy/Card No</th>")
                oStr.AppendLine("        <th>&nbsp;</th>")
                oStr.AppendLine("        <th>Doctor </th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th>Bed No</th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th style='text-align: right;'>Req. Amt</th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th style='text-align: right;'>Appr. Amt</th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("        <th>Status</th>")
                oStr.AppendLine("        <th>Info</th>")
                oStr.AppendLine("        <th>&nbsp;&nbsp;</th>")
                oStr.AppendLine("      </tr>")
                oStr.AppendLine("     </thead>")
                oStr.AppendLine("     <tbody >")

                ' The count is reset so this table numbers its own rows from 1, independent of the
                ' pending table's count.
                TotalRecords = 0
                ' This is the same selection as the pending loop. Here FilterBy has matched the
                ' second list, so the letter is A, S, R, Q, D or W; for "ALL" the Select result is
                ' discarded.
                For Each row As DataRow In IIf(FilterBy = "ALL", dtReqList.Rows, dtReqList.Select("PreReqStatus='" + FilterBy.Substring(0, 1) + "'"))
                    TotalRecords = TotalRecords + 1
                    oStr.AppendLine("<tr>")
                    oStr.AppendLine("<td>" & TotalRecords & "</td>")
                    oStr.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(row("PatientNo"))) & "</td>")

                    ' The photo, name and E badge follow the same rules as in the pending table,
                    ' including the DBNull placeholder image and the salutation handling.
                    oStr.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                    If IsDBNull(row("PATIENTPHOTO")) Then
                        oStr.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        oStr.AppendLine("<img src='" + oHSett.WebImagePath + "/PatientPhoto/" & HttpUtility.HtmlEncode(Convert.ToString(row("PATIENTPHOTO"))) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                    End If
                    oStr.AppendLine(HttpUtility.HtmlEncode(row("SalDesc").ToString().Replace(".", "") + ". " & Convert.ToString(row("PatientName"))))
                    Dim TempPType = IIf(IsDBNull(row("PType")) = True, "", StrConv(row("PType").ToString(), VbStrConv.ProperCase))
                    If row("ExtendStatus") = "E" Then
                        oStr.AppendLine(" <span class='UserName span1' >E</span>")
                    End If
                    oStr.AppendLine("</td>")

                    ' Two spacers follow the name cell here, one on this line and one a little
                    ' further down, matching the two blank headers after Patient Name.
                    oStr.AppendLine("<td style='width:5px'></td>")

                    Dim ConcatAge As String
                    ConcatAge = ""
                    If IsDBNull(row("YearAge")) = False Then
                        If row("YearAge") > 0 Then
                            ConcatAge = "<span style='color:orangered;'>" & row("YearAge") & "</span>Y "
                        End If
                    End If
                    If IsDBNull(row("MonthAge")) = False Then
                        If row("MonthAge") > 0 Then
                            ConcatAge = ConcatAge & "<span style='color:orangered;'>" & row("MonthAge") & "</span>M "
                        End If
                    End If
                    If IsDBNull(row("DayAge")) = False Then
                        If row("DayAge") > 0 Then
                            ConcatAge = ConcatAge & "<span style='color:orangered;'>" & row("DayAge") & "</span>D"
                        End If
                    End If


                    oStr.AppendLine("<td style='width:5px'></td>")


                    ' A null TPA writes one spacer cell, so the cell count stays the same as for a
                    ' named TPA.
                    If IsDBNull(row("TpaName")) = False Then
                        Dim STR As String = StrConv(row("TpaName"), VbStrConv.ProperCase).ToString()
                        If STR.Length > 10 Then
                            ' A name over 10 characters shows only its first 7 plus "...". A
                            ' 12-character name shows 7 characters here but 10 in the pending
                            ' table.
                            oStr.AppendLine("<td title='" & HttpUtility.HtmlEncode(StrConv(row("TpaName"), VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(STR.Substring(0, 7)) & "...</td>")
                        Else
                            ' Short TPA names here still get a tooltip, unlike in the pending
                            ' table, where names of 10 characters or fewer have none.
                            oStr.AppendLine("<td title='" & HttpUtility.HtmlEncode(StrConv(row("TpaName"), VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(STR) & "</td>")
                        End If

                    Else
                        oStr.AppendLine("<td style='width:5px'></td>")
                    End If

                    oStr.AppendLine("<td style='width:5px'></td>")

                    ' A non-null insurance name writes its cell plus a trailing spacer, and a null
                    ' one writes two spacers. Both paths add two cells.
                    If IsDBNull(row("InsDesc")) = False Then

                        Dim STR As String = row("InsDesc").ToString()
                        If STR.Length > 20 Then
                            oStr.AppendLine()
                            ' Here the tooltip and the short form are proper-cased, while a long
                            ' name's visible text keeps its stored casing.
                            oStr.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HttpUtility.HtmlEncode(StrConv(row("InsDesc"), VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(STR))
                            oStr.AppendLine("</td>")
                        Else

                            oStr.AppendLine()
                            ' A short insurance name is proper-cased for display here, while the
                            ' pending table prints it as stored.
                            oStr.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;'>")
                            oStr.AppendLine(HttpUtility.HtmlEncode(StrConv(row("InsDesc"), VbStrConv.ProperCase)))
                            oStr.AppendLine("</td>")
                        End If

                        oStr.AppendLine("<td style='width:5px'></td>")
                    Else
                        oStr.AppendLine("<td style='width:5px'></td>")
                        oStr.AppendLine("<td style='width:5px'></td>")
                    End If

                    ' The policy name cell is written whatever the value, with no null branch, and
                    ' is followed by one spacer. Names over 20 characters gain a tooltip but are
                    ' not cut.
                    Dim PolName As String = StrConv("" & row("PolicyName"), VbStrConv.ProperCase).ToString()
                    If PolName.Length > 20 Then
                        oStr.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HttpUtility.HtmlEncode(StrConv(row("PolicyName"), VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(PolName) & "")
                        oStr.AppendLine("</td>")

                    Else
                        oStr.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' >" & HttpUtility.HtmlEncode(PolName) & "")
                        oStr.AppendLine("</td>")
                    End If
                    oStr.AppendLine("<td style='width:5px'></td>")
                    MyPgeVars = ""

                    ' For example, "ab12345678xy" shows as "Ab12345678", with the full
                    ' proper-cased value in the tooltip and no "..." added.
                    Dim PolicyNo As String = StrConv(row("PolicyNo"), VbStrConv.ProperCase).ToString()
                    If PolicyNo.Length > 10 Then
                        oStr.AppendLine("<td title='" & HttpUtility.HtmlEncode(StrConv(row("PolicyNo"), VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(PolicyNo.Substring(0, 10)) & "</td>")

                    Else
                        oStr.AppendLine("<td >" & HttpUtility.HtmlEncode(StrConv(row("PolicyNo"), VbStrConv.ProperCase)) & "</td>")

                    End If
                    oStr.AppendLine("<td style='width:4px'></td>")
                    ' Doctor names follow the same 20-character cut and tooltip as in the pending
                    ' table, and a null name gives a spacer cell.
                    If IsDBNull(row("DoctorName")) = False Then
                        Dim STR As String = StrConv(row("DoctorName"), VbStrConv.ProperCase).ToString()
                        If STR.Length > 20 Then
                            oStr.AppendLine("<td title='" & HttpUtility.HtmlEncode(StrConv(row("DoctorName"), VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(STR.Substring(0, 20)) & "...</td>")
                        Else
                            oStr.AppendLine("<td >" & HttpUtility.HtmlEncode(StrConv(row("DoctorName"), VbStrConv.ProperCase)) & "</td>")
                        End If


                    Else
                        oStr.AppendLine("<td style='width:5px'></td>")
                    End If
                    oStr.AppendLine("<td style='width:5px'></td>")
                    ' A null bed number gives an empty cell here, rather than the pending table's
                    ' 5px spacer.
                    If IsDBNull(row("BedNo")) = False Then
                        oStr.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(row("BedNo"))) & "</td>")
                    Else
                        oStr.AppendLine("<td></td>")
                    End If
                    oStr.AppendLine("<td style='width:3px'></td>")
                    ' Val reads the amount's text with a period as the decimal point and stops at
                    ' the first other character. So 1250.75 is formatted as 1250.75 under
                    ' cur_format, while a text like 12,5 would give 12.
                    oStr.AppendLine("<td style='text-align:right'>" & Format(Val(row("PreReqAmnt").ToString()), cur_format) & "</td>")
                    oStr.AppendLine("<td style='width:4px'></td>")
                    ' The approved amount gets the same Val and Format handling as the requested
                    ' amount, so a null approved amount shows as 0.
                    oStr.AppendLine("<td style='text-align:right'>" & Format(Val(row("ApprAmnt").ToString()), cur_format) & "</td>")
                    oStr.AppendLine("<td style='width:4px'></td>")

                    ' These are the same three data attributes as in the pending table, so the
                    ' PLink cells in both tables carry identical attribute names.
                    MyPgeVars = "data-ptno='" & HttpUtility.HtmlEncode(Convert.ToString(row("PatientNo"))) & "'"
                    MyPgeVars = MyPgeVars + "data-ReqNo='" & HttpUtility.HtmlEncode(Convert.ToString(row("PreReqSlNo"))) & "'"
                    MyPgeVars = MyPgeVars + "data-screen='" & HttpUtility.HtmlEncode(Convert.ToString(row("PreReqStatus"))) & "'"

                    oStr.AppendLine("<td class='PLink' " & MyPgeVars & "  style='width:5px'></td>")

                    ' This label chain matches the pending table code for code, so a row with any
                    ' of the nine statuses gets the same label in either table.
                    If row("PreReqStatus") = "N" Then
                        oStr.AppendLine("<td><div class='Completed RowLegend' title='Pending'>Pending</div></td>")
                    ElseIf row("PreReqStatus") = "S" Then
                        oStr.AppendLine("<td><div class='Consulted RowLegend' title='Sent'>Sent</div></td>")

                    ElseIf row("PreReqStatus") = "A" Then
                        oStr.AppendLine("<td><div class='Arrived RowLegend' title='Approved'>Approved</div></td>")

                    ElseIf row("PreReqStatus") = "R" Then
                        oStr.AppendLine("<td><div class='Pre-Consult RowLegend' title='Rejected'>Rejected</div></td>")

                    ElseIf row("PreReqStatus") = "Q" Then
                        oStr.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Asked' style='background:coral !important'>Ext. Query Asked</div></td>")

                    ElseIf row("PreReqStatus") = "D" Then
                        oStr.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Replied' style='background:aquamarine !important'>Ext. Query Replied</div></td>")

                    ElseIf row("PreReqStatus") = "I" Then
                        oStr.AppendLine("<td><div class='Pre-Consult RowLegend' title='Internal Query Asked' style='background:#BEF781 !important'>Int. Query Asked</div></td>")

                    ElseIf row("PreReqStatus") = "E" Then
                        oStr.AppendLine("<td><div class='Pre-Consult RowLegend' title='Internal Query Replied' style='background:rgba(88, 77, 252, 0.39) !important'>Int. Query Replied</div></td>")

                    ElseIf row("PreReqStatus") = "W" Then
                        oStr.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Submitted' style='background: #CCC !important'>Ext. Query Submitted</div></td>")

                    End If

                    oStr.AppendLine("<td>")

                    If TempPType = "Vi" Then
                        oStr.AppendLine(" <img src='../Img/vip.png' title='' style=' '>")
                    ElseIf TempPType = "Vv" Then
                        oStr.AppendLine(" <img src='../Img/vvip.png' title='' style=' '>")

                    End If

                    ' As in the pending table, N, S, A and R add two non-breaking spaces after any
                    ' VIP image, and W adds nothing.
                    If row("PreReqStatus") = "N" Then

                        oStr.AppendLine("&nbsp;&nbsp;")
                    ElseIf row("PreReqStatus") = "S" Then

                        oStr.AppendLine("&nbsp;&nbsp;")
                    ElseIf row("PreReqStatus") = "A" Then

                        oStr.AppendLine("&nbsp;&nbsp;")
                    ElseIf row("PreReqStatus") = "R" Then

                        oStr.AppendLine("&nbsp;&nbsp;")
                    ElseIf row("PreReqStatus") = "Q" Then

                        If IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "I" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:aliceblue;width:8px  !important'>Insurance</div>")
                        ElseIf IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "D" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                        ElseIf IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "N" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                        End If


                    ElseIf row("PreReqStatus") = "D" Then

                        If IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "I" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Replied From' style='background:aliceblue;width:8px  !important'>Insurance</div>")
                        ElseIf IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "D" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Replied From' style='background:#FFE87C;width:8px  !important'>Doctor</div>")
                        ElseIf IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "N" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Replied From' style='background:cornsilk;width:8px !important'>Nurse</div>")
                        End If


                    ElseIf row("PreReqStatus") = "I" Then

                        If IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "I" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                        ElseIf IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "D" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                        ElseIf IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "N" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                        End If

                    ElseIf row("PreReqStatus") = "E" Then

                        If IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "I" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Replied From' style='background:aliceblue;width:8px !important'>Insurance</div>")
                        ElseIf IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "D" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Replied From' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                        ElseIf IIf(IsDBNull(row("IQC_QUERYASKTO")) = True, "", row("IQC_QUERYASKTO")) = "N" Then
                            oStr.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Replied From' style='background:cornsilk;width:8px !important'>Nurse</div>")
                        End If

                    End If
                    oStr.AppendLine("</td>")
                    ' This closing 6px cell lines up with the last blank header of this table,
                    ' which the pending table does not have.
                    oStr.AppendLine("<td style='width:6px'></td>")

                    oStr.AppendLine("</tr>")
                Next
                If TotalRecords = 0 Then
                    oStr.AppendLine("<tr>")
                    oStr.AppendLine("<td colspan='28' style='text-align:center'>No  Pre-Approval Requests !</td>")
                    oStr.AppendLine("</tr>")
                End If
                oStr.AppendLine("        </tbody></table>")
                oStr.AppendLine("    </div>")

            End If
            ' This closes the dashboard div opened before the tables. It sits outside both If
            ' blocks, so it is written whichever tables were drawn.
            oStr.AppendLine(" </div>")

            ' TotalcountTRow starts at 0, and each of the nine status counts below is added to it
            ' before that count's block is written.
            Dim TotalcountTRow As Integer = 0

            Dim FiltRow As String = ""
            Dim dtSlot As New DataTable

            ' The summary panel is written for every FilterBy value, after the dashboard div
            ' closes, and it always shows all nine counts plus the total.
            oStr.AppendLine("         <div id='DivRightSummary' class='LGShadow Clsdisplay'  >                  ")
            oStr.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt='' style='top: 200px;position: absolute;left: -3px;'/></div>                  ")
            oStr.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            ' The scroll area opened here is closed after the total block, one level inside the
            ' panel's own closing div.
            oStr.AppendLine("      <!-- Summary Values and Notes -->   <div style='height: 392px;overflow: auto;'>                              ")

            oStr.AppendLine("     <div class='SummaryMain'>                                        ")

            ' The N count ignores FilterBy. With FilterBy set to APRE, the pending table is
            ' hidden, but this count still covers every N row of dtPendingList.
            Dim TotalcountNRow As Integer = dtPendingList.Select("[PreReqStatus]='N'").Count

            TotalcountTRow = TotalcountTRow + TotalcountNRow
            ' Each count and its note carry a page_code equal to a FilterBy value this method
            ' accepts, NPRE here. The total uses TPRE, which is in neither table list.
            oStr.AppendLine("     	<div class='SummaryCount' page_code='NPRE'>" & TotalcountNRow & "</div>")

            oStr.AppendLine("         <div class='SummaryNote' page_code='NPRE'>Pending Pre-Approval Requests</div>          ")
            oStr.AppendLine("     </div>")

            ' The S count is taken from the whole of dtReqList, regardless of FilterBy. If
            ' FilterBy is NPRE, the second table is hidden but this figure still appears.
            Dim TotalcountSRow As Integer = dtReqList.Select("[PreReqStatus]='S'").Count

            TotalcountTRow = TotalcountTRow + TotalcountSRow

            oStr.AppendLine("     <div class='SummaryMain'>                                        ")
            oStr.AppendLine("     	<div class='SummaryCount' page_code='SPRE'>" & TotalcountSRow & "</div>")

            oStr.AppendLine("         <div class='SummaryNote' page_code='SPRE'>Sent Pre-Approval Requests</div>          ")
            oStr.AppendLine("     </div>")

            ' Each count matches exactly one status code, so no row is counted twice within the
            ' same list.
            Dim TotalcountARow As Integer = dtReqList.Select("[PreReqStatus]='A'").Count

            TotalcountTRow = TotalcountTRow + TotalcountARow

            oStr.AppendLine("     <div class='SummaryMain'>                                        ")
            oStr.AppendLine("     	<div class='SummaryCount' page_code='APRE'>" & TotalcountARow & "</div>")
            oStr.AppendLine("         <div class='SummaryNote' page_code='APRE'>Approved Pre-Approval Requests</div>        ")
            oStr.AppendLine("     </div>")

            Dim TotalcountRRow As Integer = dtReqList.Select("[PreReqStatus]='R'").Count

            TotalcountTRow = TotalcountTRow + TotalcountRRow

            oStr.AppendLine("      <div class='SummaryMain'>                                       ")
            oStr.AppendLine("     	<div class='SummaryCount' page_code='RPRE'>" & TotalcountRRow & "</div> ")
            oStr.AppendLine("         <div class='SummaryNote' page_code='RPRE'>Rejected Pre-Approval Requests</div>        ")
            oStr.AppendLine("     </div>  ")

            Dim TotalcountQRow As Integer = dtReqList.Select("[PreReqStatus]='Q'").Count

            TotalcountTRow = TotalcountTRow + TotalcountQRow

            oStr.AppendLine("     <div class='SummaryMain'>                                        ")
            oStr.AppendLine("     	<div class='SummaryCount' page_code='QPRE'>" & TotalcountQRow & "</div>")

            oStr.AppendLine("         <div class='SummaryNote' page_code='QPRE'>Ext. Query Asked</div>  ")
            oStr.AppendLine("     </div>")

            Dim TotalcountDRow As Integer = dtReqList.Select("[PreReqStatus]='D'").Count

            TotalcountTRow = TotalcountTRow + TotalcountDRow

            oStr.AppendLine("     <div class='SummaryMain'>                                        ")
            oStr.AppendLine("     	<div class='SummaryCount' page_code='DPRE'>" & TotalcountDRow & "</div>")

            oStr.AppendLine("         <div class='SummaryNote' page_code='DPRE'>Ext. Query Replied</div>  ")
            oStr.AppendLine("     </div>")

            Dim TotalcountWRow As Integer = dtReqList.Select("[PreReqStatus]='W'").Count

            TotalcountTRow = TotalcountTRow + TotalcountWRow

            oStr.AppendLine("     <div class='SummaryMain'>                                        ")
            oStr.AppendLine("     	<div class='SummaryCount' page_code='WPRE'>" & TotalcountWRow & "</div>")

            oStr.AppendLine("         <div class='SummaryNote' page_code='WPRE'>Ext. Query Submitted</div>  ")
            oStr.AppendLine("     </div>")

            Dim TotalcountIRow As Integer = dtPendingList.Select("[PreReqStatus]='I'").Count


            TotalcountTRow = TotalcountTRow + TotalcountIRow

            oStr.AppendLine("     <div class='SummaryMain'>                                        ")
            oStr.AppendLine("     	<div class='SummaryCount' page_code='IPRE'>" & TotalcountIRow & "</div>")

            oStr.AppendLine("         <div class='SummaryNote' page_code='IPRE'>Int. Query Asked</div>  ")

            oStr.AppendLine("     </div>")

            Dim TotalcountERow As Integer = dtPendingList.Select("[PreReqStatus]='E'").Count

            TotalcountTRow = TotalcountTRow + TotalcountERow

            oStr.AppendLine("     <div class='SummaryMain'>                                        ")
            oStr.AppendLine("     	<div class='SummaryCount' page_code='EPRE'>" & TotalcountERow & "</div>")

            oStr.AppendLine("         <div class='SummaryNote' page_code='EPRE'>Int. Query Replied</div>  ")

            oStr.AppendLine("     </div>")

            ' The total is the sum of the nine status counts above, not a row count. For example,
            ' 3 pending, 2 approved and 1 rejected give 6, and rows with any other status code are
            ' left out.
            oStr.AppendLine("     <div class='SummaryMain'>                                        ")
            oStr.AppendLine("     	<div class='SummaryCount' page_code='TPRE'>" & TotalcountTRow & "</div>")

            oStr.AppendLine("         <div class='SummaryNote' page_code='TPRE'><b class='DocName'>Total Requests</b></div>  ")

            oStr.AppendLine("     </div>")

            ' This closes the scroll area, and the next closing div ends the summary panel.
            oStr.AppendLine("     </div>")

            oStr.AppendLine(" </div> ")

            ' The same builder is kept in _strbulder, so the field holds exactly what is written
            ' below.
            _strbulder = oStr

            ' All HTML is written in one call at the end, so an exception anywhere earlier writes
            ' none of it; the Catch only logs.
            Response.Write(oStr.ToString())

        Catch ex As Exception
            ' The log entry carries the method name, the exception message and the raw request
            ' URL, and the exception itself is passed along for the log.
            Dim oGenFun As New GenFunction
            ' GetCurrentMethod().Name evaluates to INS_PreRequest here, so the log names this
            ' method. Nothing is written to the response after the failure.
            oGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message + " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
