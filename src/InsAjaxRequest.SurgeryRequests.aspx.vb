Imports System.Web.Script.Serialization
Imports System.Text
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain


Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the surgery insurance dashboard as one HTML fragment: an optional pending list, an
    ''' optional list of processed requests, and a summary panel. fromDate and todate are parsed as
    ''' dd/MM/yyyy. The other filter strings are passed to the queries as given.
    ''' </summary>
    Private Sub INS_PSRequestSUR(Optional Status As String = "All", Optional TPA As String = "", Optional Insurance As String = "", Optional Doctor As String = "", Optional fromDate As String = "", Optional todate As String = "", Optional FilterBy As String = "ALL", Optional ptno As String = "")

        ' GenFunction supplies ConvertToDate for the two date filters. Each raw date string goes
        ' through it twice: once to choose a fallback, and once more after the fallbacks are set.
        Dim Common As New GenFunction
        ' SettingsBLL is used once, to read the hospital settings whose WebImagePath prefixes
        ' every patient photo URL in both lists.
        Dim SettingsBLL As New SettingsBLL
        ' The new HospitalSettingsDto is replaced by the GetHospitalSettings result inside the
        ' Try, so a settings failure is logged and does not escape the method.
        Dim HospitalDto As New HospitalSettingsDto
        ' This one InsuranceBLL instance serves the period-range lookup and both
        ' GetSurgeryRequests calls. The per-row Getweblink calls use separate instances created
        ' inside the loops.
        Dim SurgeryBLL As New InsuranceBLL
        Dim OpBLL As New OutPatientBLL
        Dim AppBLL As New AppointmentBLL
        ' surgeryDT receives the second query's rows. It is filled whatever FilterBy says, because
        ' six of the nine summary counts (S, A, R, Q, D and W) are taken from it.
        Dim surgeryDT As New DataTable

        Dim RefBll As ReferenceBLL
        ' Sb collects the whole fragment in order: the outer dashboard div, the pending list, the
        ' second list, then the summary panel.
        Dim Sb As New StringBuilder
        ' FromDt and ToDt are the lower and upper bounds handed unchanged to both
        ' GetSurgeryRequests calls, so the two lists and the summary cover the same period.
        Dim FromDt As DateTime
        Dim ToDt As DateTime
        Dim ageinfo As String = ""
        ' countforward is reset to zero before each list. It supplies the Sl# value of each
        ' rendered row and, after each loop, tells whether any row was written.
        Dim countforward As Integer = 0

        RefBll = New ReferenceBLL
        Dim InvBLL As New InvestigationBLL
        Dim docBll As New DoctorBLL
        Dim menuBll As New MenuBLL
        Dim PatBll As New PatientBLL

        Try
            ' WebImagePath from these settings is joined, without HtmlText, to "/PatientPhoto/"
            ' and the file name in each photo src.
            HospitalDto = SettingsBLL.GetHospitalSettings

            Dim MainPagePath As String
            Dim MainPageDetails As DataTable
            Dim dataAttrs As String
            Dim PendingTable As DataTable
            Dim PeriodTable As DataTable
            ' PeriodRange holds the INC_PERIODRANGE setting as text. It is converted with CDbl at
            ' each use, so a decimal such as "7.5" is accepted.
            Dim PeriodRange As String
            ' DayDiff is the day of the month minus the range. It is stored as a string and read
            ' back with CDbl, and it only decides whether the inner If below runs.
            Dim DayDiff As String
            Dim PrevDate As Date

            ' PendingTable starts empty and is replaced by the pending query's result before any
            ' use.
            PendingTable = New DataTable

            ' fromDate decides between three starts: today moved back by the configured range when
            ' it is empty, today when it cannot be parsed, and the parsed date otherwise.
            If fromDate = "" Then
                FromDt = DateTime.Today
                ' GetInsurancePeriodRange is consulted only when no start date is supplied. An
                ' explicit fromDate, even an unparseable one, skips it.
                PeriodTable = SurgeryBLL.GetInsurancePeriodRange()
                ' The period range is applied only when the settings query returns at least one
                ' row and INC_PERIODRANGE is not null. Otherwise the start stays today. A
                ' non-numeric value makes CDbl throw below, which ends in the Catch and sends no
                ' HTML.
                If (PeriodTable.Rows.Count > 0 Or Not PeriodTable.Rows.Count = 0) AndAlso Not IsDBNull(PeriodTable.Rows(0)("INC_PERIODRANGE")) Then
                    ' The null test inside IIf repeats the check on the If line, so at this point
                    ' the value is the column's own text.
                    PeriodRange = CStr(IIf(IsDBNull(PeriodTable.Rows(0)("INC_PERIODRANGE")), "", PeriodTable.Rows(0)("INC_PERIODRANGE")))
                    ' The start goes back the range from today on any day of the month.
                    DayDiff = CStr(FromDt.Day - CDbl(PeriodRange))
                    ' AddDays takes a Double, so a fractional range keeps a time part. A range of
                    ' 1.5 gives midday two days before today, while a whole number keeps midnight.
                    FromDt = FromDt.AddDays(-CDbl(PeriodRange))
                    ' With today as the 10th and a range of 15, DayDiff is -5, so this branch runs
                    ' and sets FromDt to the date part of Now minus 15 days. That is the same
                    ' calendar day AddDays gave. With today as the 20th, DayDiff is 5 and FromDt
                    ' keeps the AddDays value.
                    If CDbl(DayDiff) < 0 Then
                        ' DateAdd starts from Now, not from FromDt, which has already been moved
                        ' back. Starting from FromDt would subtract the range twice.
                        PrevDate = DateAdd(DateInterval.Day, -CDbl(PeriodRange), Now)
                        ' Now carries the time of day, which is dropped before it becomes the lower
                        ' bound.
                        FromDt = PrevDate.Date
                    End If
                End If
            ElseIf Not Common.ConvertToDate(fromDate, FromDt, "dd/MM/yyyy") Then
                ' An unparseable start date falls back to today, and the period range is not
                ' applied.
                FromDt = DateTime.Today
            End If

            If todate = "" Then
                ' An empty todate makes today the upper bound, whatever start date was chosen
                ' above.
                ToDt = DateTime.Today
            ElseIf Not Common.ConvertToDate(todate, ToDt, "dd/MM/yyyy") Then
                ' FromDt is already settled at this point, so an unparseable end date makes the
                ' range end on the start date. Moving the start-date block below this one would
                ' make the fallback read an unset date.
                ToDt = FromDt
            End If

            ' Both raw strings are converted again after the defaults above are set. If
            ' ConvertToDate writes to its date argument on an empty or invalid string, that value
            ' replaces the defaults, because these calls come last and their results feed both
            ' queries.
            Common.ConvertToDate(fromDate, FromDt, "dd/MM/yyyy")
            Common.ConvertToDate(todate, ToDt, "dd/MM/yyyy")

            ' ptno is overwritten in place with the PatientBLL conversion, so the zero-filled
            ' check and both queries see the converted form.
            ptno = PatBll.PatientNumberConvert(ptno)

            ' The converted number is checked here, not the raw ptno. Nothing, or a zero-filled
            ' result of 10 or 8 characters, clears the patient filter, so both queries receive an
            ' empty patient number.
            If (ptno = "0000000000" Or ptno Is Nothing Or ptno = "00000000") Then
                ptno = ""
            End If

            MainPageDetails = New DataTable
            ' The menu is looked up by the fixed id PATIENT_SEARCH with an empty second argument,
            ' and only the first returned row is read.
            MainPageDetails = menuBll.GetMenuFromUniqId("PATIENT_SEARCH", "")
            ' With no PATIENT_SEARCH menu row, MainPagePath stays Nothing, and each View Patient
            ' Record data-url starts directly with "&Access=S". Null menu columns become empty
            ' parts of the path.
            If (MainPageDetails.Rows.Count > 0) Then
                ' Each IIf evaluates both of its branches, so the column is read even when it is
                ' null. The result is an Object that the & joins below turn into text.
                Dim SubMenuId = IIf(IsDBNull(MainPageDetails.Rows(0)("NSUBMENU_ID")), "", MainPageDetails.Rows(0)("NSUBMENU_ID"))
                Dim ModuleId = IIf(IsDBNull(MainPageDetails.Rows(0)("CMODULE")), "", MainPageDetails.Rows(0)("CMODULE"))
                Dim MainMenuId = IIf(IsDBNull(MainPageDetails.Rows(0)("NMAIN_MENU")), "", MainPageDetails.Rows(0)("NMAIN_MENU"))
                Dim MenuUrl = IIf(IsDBNull(MainPageDetails.Rows(0)("CMENU_URL")), "", MainPageDetails.Rows(0)("CMENU_URL"))
                ' For example, a CMENU_URL of Search.aspx?x=1 with NSUBMENU_ID 5, NMAIN_MENU 2 and
                ' CMODULE M gives Search.aspx?x=1&Nsubmenuid=5&Submenuid=2&Module=M. NMAIN_MENU
                ' feeds the Submenuid parameter. The parts are joined with & only, so any ? must
                ' already be in CMENU_URL.
                MainPagePath = MenuUrl & "&Nsubmenuid=" & SubMenuId & "&Submenuid=" & MainMenuId & "&Module=" & ModuleId
            End If

            ' The pending list is queried with "P" in front of Status, so the default "All"
            ' becomes "PAll". The second list is queried with Status unchanged. Both calls share
            ' every other filter.
            PendingTable = SurgeryBLL.GetSurgeryRequests("P" + Status, "", TPA, Insurance, Doctor, FromDt, ToDt, "", ptno)

            ' DivDashBoardOP wraps both lists. It is closed before the summary panel, which is
            ' written after it as a sibling.
            Sb.AppendLine("<div id='DivDashBoardOP' class='LGShadow' >")
            ' DivRight1 is emitted with display:none, so it adds no visible content.
            Sb.AppendLine("   	<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")

            ' Two-letter FilterBy codes pick the section. PS, IS and ES show only this pending
            ' list. SS, AS, RS, QS, DS and WS show only the list below. ALL shows both. Any other
            ' value renders neither list but still renders the summary.
            If FilterBy = "PS" Or FilterBy = "ALL" Or FilterBy = "IS" Or FilterBy = "ES" Then

                ' The heading carries the btnMaxMinOpPendingList image. The second list uses
                ' btnMaxMinOpCompletedList, so the two headings have distinct ids.
                Sb.AppendLine("   <h1>Pending Surgery Request List<img id='btnMaxMinOpPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 5px;margin-right: 3px;' title='Maximize'></h1>")
                Sb.AppendLine("   	<div id='DivOutPatListPending'  >")
                ' tblOpWaiting has 22 header cells. Each row whose status has a badge writes
                ' exactly 22 cells. The unnamed header after Booked Date sits over the PLink cell,
                ' and the last two sit over the view and attachment cells.
                Sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting'>")
                Sb.AppendLine("    <thead>")
                Sb.AppendLine("      <tr>")
                Sb.AppendLine("        <th align='center'>Sl#</th>")
                Sb.AppendLine("        <th>Patient ID</th>")
                Sb.AppendLine("        <th>Patient Name</th>")
                Sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                Sb.AppendLine("        <th>Surgery</th>")
                Sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                Sb.AppendLine("        <th>TPA</th>")
                Sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                Sb.AppendLine("        <th>Insurance</th>")
                Sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                Sb.AppendLine("        <th>Doctor</th>")
                Sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                Sb.AppendLine("        <th>Nursing Station</th>")
                Sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                Sb.AppendLine("        <th>Surgery Date </th>")
                Sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                Sb.AppendLine("        <th>Booked Date</th>")
                Sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                Sb.AppendLine("        <th>Status</th>")
                Sb.AppendLine("        <th>Info</th>")
                Sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                Sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                Sb.AppendLine("      </tr>")
                Sb.AppendLine("     </thead>")
                Sb.AppendLine("     <tbody >")

                countforward = 0
                ' The first letter of FilterBy is the INS_STATUS to keep, so PS keeps 'P', IS
                ' keeps 'I' and ES keeps 'E'. IIf evaluates both branches, so Select also runs for
                ' ALL (as INS_STATUS='A') and its result is discarded. The For Each walks an
                ' Object that is either a DataRowCollection or a DataRow array.
                For Each dr As DataRow In IIf(FilterBy = "ALL", PendingTable.Rows, PendingTable.Select("INS_STATUS='" & FilterBy.Substring(0, 1) & "'"))
                    ' The counter rises only for rows that pass the status filter, so Sl# numbers
                    ' the visible rows from 1 without gaps.
                    countforward = countforward + 1
                    Sb.AppendLine("<tr>")
                    Sb.AppendLine("<td>" & countforward & "</td>")
                    ' PatientNo passes through HtmlText, like most database text in the row. The
                    ' reqtype badge and the query-to markers skip it, but they are written only
                    ' after their value has matched a fixed letter.
                    Sb.AppendLine("<td>" & HtmlText(dr("PatientNo")) & "</td>")
                    Sb.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                    ' A null PATIENTPHOTO shows nophoto.png. Otherwise the src is WebImagePath,
                    ' "/PatientPhoto/" and the file name, so a path of X and a photo of p1.jpg
                    ' give X/PatientPhoto/p1.jpg.
                    If (IsDBNull(dr("PATIENTPHOTO"))) Then
                        Sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        Sb.AppendLine("<img src='" & HospitalDto.WebImagePath & "/PatientPhoto/" & HtmlText(dr("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                    End If
                    ' Dots are stripped from the salutation and one ". " is appended, so "Mr." and
                    ' "Mr" both render as "Mr. " before the name. A null SalDesc becomes ""
                    ' through ToString, leaving ". " in front of the name.
                    Sb.AppendLine(HtmlText(dr("SalDesc").ToString.Replace(".", "")) & ". " & HtmlText(dr("PatientName")))
                    ' Proper case turns PType into "Vi" or "Vv" only for a two-letter value such
                    ' as "VI" or "vv". A longer value such as "VIP" becomes "Vip" and shows no
                    ' icon. DBNull gives "" and no icon.
                    Dim VIP = IIf(IsDBNull(dr("PType")), "", StrConv(dr("PType").ToString(), vbProperCase))
                    Sb.AppendLine("</td>")
                    Sb.AppendLine("<td style='width:5px'></td>")
                    ageinfo = ""
                    If (Not IsDBNull(dr("YearAge")) AndAlso dr("YearAge") > 0) Then
                        ageinfo = "<span style='color:orangered;'>" & dr("YearAge") & "</span>" & "Y "
                    End If
                    If (Not IsDBNull(dr("MonthAge")) AndAlso dr("MonthAge") > 0) Then
                        ageinfo = ageinfo & "<span style='color:orangered;'>" & dr("MonthAge") & "</span>" & "M "
                    End If
                    If (Not IsDBNull(dr("DayAge")) AndAlso dr("DayAge") > 0) Then
                        ageinfo = ageinfo & "<span style='color:orangered;'>" & dr("DayAge") & "</span>" & "D"
                    End If

                    If Not IsDBNull(dr("SRC_DESC")) Then
                        ' StrConv with vbProperCase capitalises the first letter of each word and
                        ' lowers the rest. An all-caps name such as KNEE REPLACEMENT becomes Knee
                        ' Replacement before its length is measured.
                        Dim st As String = StrConv(dr("SRC_DESC"), vbProperCase).ToString()

                        ' Long surgery names are cut to 20 characters plus "...", while the title
                        ' attribute keeps the full proper-cased text as a tooltip. For example,
                        ' "Laparoscopic Cholecystectomy" shows as "Laparoscopic Cholecy...". TPA
                        ' is cut at 5 characters and insurance at 8 below. A name of exactly 20
                        ' characters is shown whole.
                        If st.Length > 20 Then
                            Sb.AppendLine("<td title='" & HtmlText(StrConv(dr("SRC_DESC"), vbProperCase)) + "'>" & HtmlText(st.Substring(0, 20)) & "...</td>")

                        Else
                            Sb.AppendLine("<td title='" & HtmlText(StrConv(dr("SRC_DESC"), vbProperCase)) + "'>" & HtmlText(st) & "</td>")
                        End If
                    Else
                        ' A null surgery name still writes one cell, so the row keeps its column
                        ' count.
                        Sb.AppendLine("<td style='width:5px'></td>")
                    End If
                    Sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(dr("TPA_NAME")) Then
                        ' For example, ALPHA CARE becomes Alpha Care, which is longer than 5, so
                        ' the cell shows Alpha... with Alpha Care in the title.
                        Dim st As String = StrConv(dr("TPA_NAME"), vbProperCase).ToString()

                        If st.Length > 5 Then
                            Sb.AppendLine("<td title='" & HtmlText(StrConv(dr("TPA_NAME"), vbProperCase)) + "'>" & HtmlText(st.Substring(0, 5)) & "...</td>")
                        Else
                            Sb.AppendLine("<td title='" & HtmlText(StrConv(dr("TPA_NAME"), vbProperCase)) + "'>" & HtmlText(st) & "</td>")
                        End If

                    Else
                        Sb.AppendLine("<td style='width:5px'></td>")
                    End If
                    Sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(dr("INC_DESC")) Then
                        Dim st As String = StrConv(dr("INC_DESC"), vbProperCase).ToString()

                        ' For example, NATIONAL COVER becomes National Cover and shows as
                        ' National... with the full text in the title. A name of 8 characters or
                        ' fewer is shown whole.
                        If st.Length > 8 Then
                            Sb.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(dr("INC_DESC"), vbProperCase)) + "'>" & HtmlText(st.Substring(0, 8)) & "...</td>")
                        Else
                            Sb.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(dr("INC_DESC"), vbProperCase)) + "'>" & HtmlText(st) & "</td>")
                        End If
                    Else
                        Sb.AppendLine("<td style='width:5px'></td>")
                    End If
                    Sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(dr("DOC_NAME")) Then
                        ' Doctor names are proper-cased but not shortened, unlike the surgery, TPA
                        ' and insurance cells.
                        Sb.AppendLine("<td>" & HtmlText(StrConv(dr("DOC_NAME"), vbProperCase)) & "</td>")
                    Else
                        Sb.AppendLine("<td style='width:5px'></td>")
                    End If
                    Sb.AppendLine("<td style='width:5px'></td>")
                    ' The nursing station text follows the same rule as the doctor: proper case at
                    ' full length.
                    If Not IsDBNull(dr("NSC_DESC")) Then
                        Sb.AppendLine("<td>" & HtmlText(StrConv(dr("NSC_DESC"), vbProperCase)) & "</td>")
                    Else
                        Sb.AppendLine("<td style='width:5px'></td>")
                    End If
                    Sb.AppendLine("<td style='width:5px'></td>")
                    ' This cell is left open, and whichever reqtype branch runs must close it. A
                    ' reqtype of "S" adds its badge inside the same date cell. A null reqtype or
                    ' any other value just closes the cell.
                    If Not IsDBNull(dr("TBD_DATE")) Then
                        ' StrConv changes only letters, so a numeric date string keeps its digits
                        ' and separators. A month written in capitals, such as JAN, would show as
                        ' Jan.
                        Sb.AppendLine("<td>" & HtmlText(StrConv(dr("TBD_DATE"), vbProperCase)))
                    Else
                        Sb.AppendLine("<td>")
                    End If

                    If Not IsDBNull(dr("reqtype")) Then
                        ' Only a reqtype equal to S adds the badge. StrConv of S is S, so the
                        ' badge shows that letter.
                        If dr("reqtype") = "S" Then
                            Sb.AppendLine("<span style='background: hsla(277, 97%, 65%, 0.59);font-weight: bold;border-radius: 10px;'>&nbsp;" & StrConv(dr("reqtype"), vbProperCase) & "&nbsp;</span></td>")
                        Else
                            Sb.AppendLine("</td>")
                        End If
                    Else
                        Sb.AppendLine("</td>")
                    End If


                    Sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(dr("BKD_DATE")) Then
                        ' The booked date gets the same proper-case conversion as the surgery date
                        ' but no badge, and its cell is closed on the same line.
                        Sb.AppendLine("<td>" & HtmlText(StrConv(dr("BKD_DATE"), vbProperCase)) & "</td>")
                    Else
                        Sb.AppendLine("<td  style='width:5px'></td>")
                    End If
                    ' The row's patient number, TB_SLNO and status are written as attributes on
                    ' the PLink cell. Surgery-Reqtype is added only when reqtype is not null.
                    dataAttrs = ""
                    ' This assignment starts a new attribute string for the row, so nothing
                    ' carries over from the previous row.
                    dataAttrs = "data-ptno='" & HtmlText(dr("PatientNo")) & "' "

                    dataAttrs = dataAttrs + "data-Slno='" & HtmlText(dr("TB_SLNO")) & "' "
                    ' TB_SLNO is written as data-Slno and INS_STATUS as data-screen. These are the
                    ' names under which the values sit on the PLink cell.
                    dataAttrs = dataAttrs + "data-screen='" & HtmlText(dr("INS_STATUS")) & "' "
                    If Not IsDBNull(dr("reqtype")) Then
                        dataAttrs = dataAttrs + "Surgery-Reqtype='" & HtmlText(dr("reqtype")) & "' "
                    End If
                    ' The PLink cell has no content. It only carries the patient number, serial
                    ' and status attributes built above.
                    Sb.AppendLine("<td class='PLink' " & dataAttrs & " style='width:5px'></td>")

                    ' Each known status letter writes one badge cell. Any other letter writes no
                    ' cell here, so the remaining cells of that row sit one column to the left.
                    If dr("INS_STATUS") = "P" Then
                        Sb.AppendLine("<td><div class='Completed RowLegend'>Pending</div></td>")
                    ElseIf dr("INS_STATUS") = "S" Then
                        Sb.AppendLine("<td><div class='Consulted RowLegend'>Sent</div></td>")
                    ElseIf dr("INS_STATUS") = "A" Then
                        Sb.AppendLine("<td><div class='Arrived RowLegend'>Approved</div></td>")
                    ElseIf dr("INS_STATUS") = "R" Then
                        Sb.AppendLine("<td><div class='Pre-Consult RowLegend'>Rejected</div></td>")
                    ElseIf dr("INS_STATUS") = "Q" Then
                        ' In this list, Q and D use the Pre-Consult class, while the second list
                        ' gives them their own coloured backgrounds.
                        Sb.AppendLine("<td><div title='Ext. Query Asked' class='Pre-Consult RowLegend'>Ext. Query Asked</div></td>")
                    ElseIf dr("INS_STATUS") = "D" Then
                        Sb.AppendLine("<td><div title='Ext. Query Replied' class='Pre-Consult RowLegend'>Ext. Query Replied</div></td>")
                    ElseIf dr("INS_STATUS") = "I" Then
                        Sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: #BEF781 !important' title='Internal Query Asked'>Int. Query Asked</div></td>")
                    ElseIf dr("INS_STATUS") = "E" Then
                        Sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: rgba(88, 77, 252, 0.39) !important' title='Internal Query Replied'>Int. Query Replied</div></td>")
                    End If
                    ' The Info cell opened here holds the VIP icon followed by the
                    ' status-dependent spacing or query marker. It is closed after the status
                    ' branches.
                    Sb.AppendLine("<td>")

                    ' Proper casing comes first, so VI, vi and Vi all match "Vi" and show vip.png.
                    ' VV, vv and Vv show vvip.png.
                    If (VIP = "Vi") Then
                        Sb.AppendLine(" <img src='../Img/vip.png' title='' style=' '>")
                    ElseIf (VIP = "Vv") Then
                        Sb.AppendLine(" <img src='../Img/vvip.png' title='' style=' '>")
                    End If

                    ' P, S, A and R only add spacing. The four query states show a small marker
                    ' holding the IQC_QUERYASKTO letter, coloured aliceblue for I, cornsilk for N
                    ' and #FFE87C for D. A null or any other letter shows no marker. The tooltip
                    ' wording depends on the row status, not on the letter.
                    If dr("INS_STATUS") = "P" Then
                        Sb.AppendLine("&nbsp;&nbsp;")
                    ElseIf dr("INS_STATUS") = "S" Then
                        Sb.AppendLine("&nbsp;&nbsp;")
                    ElseIf dr("INS_STATUS") = "A" Then
                        Sb.AppendLine("&nbsp;&nbsp;")
                    ElseIf dr("INS_STATUS") = "R" Then
                        Sb.AppendLine("&nbsp;&nbsp;")
                    ElseIf dr("INS_STATUS") = "Q" Then

                        ' The same IIf expression is rebuilt for each comparison and again for the
                        ' marker text. A null IQC_QUERYASKTO becomes "" and matches none of I, N
                        ' or D.
                        If IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "I" Then
                            ' The marker text is StrConv of the matched letter, which leaves a
                            ' single capital unchanged, so the marker reads I, N or D.
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: aliceblue !important;width: 8px' title='External Query Asked To'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "N" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background:cornsilk  !important;width: 8px' title='External Query Asked To'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "D" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: #FFE87C !important;width: 8px' title='External Query Asked To'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        End If


                    ElseIf dr("INS_STATUS") = "D" Then
                        ' Q and D share the same colours and letters. Only the tooltip changes,
                        ' from Asked To to Replied From.
                        If IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "I" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: aliceblue !important;width: 8px' title='External Query Replied From'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "N" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background:cornsilk  !important;width: 8px' title='External Query Replied From'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "D" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: #FFE87C !important;width: 8px' title='External Query Replied From'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        End If

                    ElseIf dr("INS_STATUS") = "I" Then
                        If IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "I" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: aliceblue !important;width: 8px' title='Internal Query Asked To'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "N" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: cornsilk !important;width: 8px' title='Internal Query Asked To'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "D" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: #FFE87C !important;width: 8px' title='Internal Query Asked To'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        End If
                    ElseIf dr("INS_STATUS") = "E" Then
                        If IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "I" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: aliceblue !important;width: 8px' title='Internal Query Replied From'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "N" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: cornsilk !important;width: 8px' title='Internal Query Replied From'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "D" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: #FFE87C !important;width: 8px' title='Internal Query Replied From'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        End If
                    End If
                    ' Every branch above writes inside the Info cell, so this close is reached for
                    ' every status, including those that wrote nothing.
                    Sb.AppendLine("</td>")
                    ' data-url is MainPagePath followed by a patient-id search. For patient 123 it
                    ' ends in &Access=S&SearchBy=patient id&SearchValue=123, with the space in
                    ' "patient id" left as is.
                    Sb.AppendLine("<td style='width:5px'><img title='View Patient Record' src='../img/view.png' style='width:20px;' id='img_PatientRecord' data-url='" & MainPagePath & "&Access=S&SearchBy=patient id&SearchValue=" & HtmlText(dr("PatientNo")) & "'/></td>")

                    Dim InsuranceBLL2 = New InsuranceBLL
                    Dim dtWebLink As DataTable
                    dtWebLink = InsuranceBLL2.Getweblink()

                    ' Getweblink runs once for every row. If its first cell is null, this throws.
                    ' The HTML is only written at the end, so the Catch below then drops the whole
                    ' dashboard, not just this row. An empty result table also throws here, at
                    ' Rows(0).
                    If (IsDBNull(dtWebLink.Rows(0)(0))) Then
                        Throw New System.Exception("Field HOC_WEB_IMAGEPATH in hospital table is empty")
                    End If


                    Dim imagePath = dtWebLink.Rows(0)(0).ToString()


                    ' The claim-form icon appears when sfilepath is not null, and the
                    ' approved-files icon when apprfilepath is not null. Both can appear in the
                    ' same cell.
                    Sb.AppendLine("<td style='width:5px'>" & IIf(IsDBNull(dr("sfilepath")), "", "<img title='Claim Form Attached' src='../img/Attach.png' style='width:16px;' id='img_PatientAttach' />") & "" & IIf(IsDBNull(dr("apprfilepath")), "", "  <img title='Approved Files' src='../img/attach_grey.png' style='width:16px;' id='img_PatientAttachement' />") & "</td>")
                    Sb.AppendLine("</tr>")

                Next

                ' countforward counts only the rows that passed the status filter. The message
                ' therefore also shows when the query returned rows but none match FilterBy.
                If countforward = 0 Then
                    Sb.AppendLine("<tr>")
                    Sb.AppendLine("<td colspan='24' style='text-align:center'>No Pending Surgery Requests !</td>")
                    Sb.AppendLine("</tr>")
                End If
                ' The table body and DivOutPatListPending close inside the If, so a hidden pending
                ' section leaves no empty container.
                Sb.AppendLine("        </tbody></table>")
                Sb.AppendLine("    </div>")
            End If

            ' This list uses Status as passed in, with the same dates, TPA, insurance, doctor and
            ' patient filters as the pending query.
            surgeryDT = SurgeryBLL.GetSurgeryRequests(Status, "", TPA, Insurance, Doctor, FromDt, ToDt, "", ptno)

            ' This test runs after the query, so surgeryDT is filled even when the list is
            ' skipped, which the summary counts rely on.
            If FilterBy = "ALL" Or FilterBy = "SS" Or FilterBy = "AS" Or FilterBy = "RS" Or FilterBy = "QS" Or FilterBy = "DS" Or FilterBy = "WS" Then
                Sb.AppendLine("   <h1>Surgery List<img id='btnMaxMinOpCompletedList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 7px;margin-right: 3px;' title='Maximize'> </h1>")
                Sb.AppendLine("   	<div id='DivOutPatListCompleted'  >")
                ' tblFBCompleted has 20 header cells. It adds an Age/Gender column, drops the TPA
                ' and Insurance columns of the pending table, and each row below writes 20 cells.
                Sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblFBCompleted'>")
                Sb.AppendLine("    <thead>")
                Sb.AppendLine("      <tr>")
                Sb.AppendLine("        <th align='center'>Sl#</th>")
                Sb.AppendLine("        <th>Patient ID</th>")
                Sb.AppendLine("        <th>Patient Name</th>")
                Sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                Sb.AppendLine("        <th>Age/Gender</th>")
                Sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                Sb.AppendLine("        <th>Surgery</th>")
                Sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                Sb.AppendLine("        <th>Doctor</th>")
                Sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                Sb.AppendLine("        <th>Nursing Station</th>")
                Sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                Sb.AppendLine("        <th>Surgery Date </th>")
                Sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                Sb.AppendLine("        <th>Booked Date</th>")
                Sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                Sb.AppendLine("        <th>Status</th>")
                Sb.AppendLine("        <th>Info</th>")
                Sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                Sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                Sb.AppendLine("      </tr>")
                Sb.AppendLine("     </thead>")
                Sb.AppendLine("     <tbody >")

                countforward = 0
                ' The same first-letter rule as the pending list applies: SS keeps 'S', AS 'A', RS
                ' 'R', QS 'Q', DS 'D' and WS 'W'.
                For Each dr As DataRow In IIf(FilterBy = "ALL", surgeryDT.Rows, surgeryDT.Select("INS_STATUS='" & FilterBy.Substring(0, 1) & "'"))
                    ' Numbering restarts at 1 for this list, because countforward was reset just
                    ' before the loop.
                    countforward = countforward + 1
                    Sb.AppendLine("<tr>")
                    Sb.AppendLine("<td>" & countforward & "</td>")
                    Sb.AppendLine("<td>" & HtmlText(dr("PatientNo")) & "</td>")
                    Sb.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")

                    If (IsDBNull(dr("PATIENTPHOTO"))) Then
                        Sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        Sb.AppendLine("<img src='" & HospitalDto.WebImagePath & "/PatientPhoto/" & HtmlText(dr("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                    End If

                    ' The name cell follows the pending-list rule: dots are removed from the
                    ' salutation, then ". " and the name are added.
                    Sb.AppendLine(HtmlText(dr("SalDesc").ToString.Replace(".", "")) & ". " & HtmlText(dr("PatientName")))
                    ' VIP follows the pending-list rule: only a two-letter PType equal to VI or
                    ' VV, in any case, shows an icon.
                    Dim VIP = IIf(IsDBNull(dr("PType")), "", StrConv(dr("PType").ToString(), vbProperCase))
                    Sb.AppendLine("</td>")
                    Sb.AppendLine("<td style='width:5px'></td>")

                    ' Each part is added only when it is present and above zero. For example, 2
                    ' years, 0 months and 5 days renders as 2Y 5D. If all three are null or zero,
                    ' the cell shows only " / " and the gender.
                    ageinfo = ""
                    If (Not IsDBNull(dr("YearAge")) AndAlso dr("YearAge") > 0) Then
                        ageinfo = "<span style='color:orangered;'>" & dr("YearAge") & "</span>" & "Y "
                    End If
                    If (Not IsDBNull(dr("MonthAge")) AndAlso dr("MonthAge") > 0) Then
                        ageinfo = ageinfo & "<span style='color:orangered;'>" & dr("MonthAge") & "</span>" & "M "
                    End If
                    If (Not IsDBNull(dr("DayAge")) AndAlso dr("DayAge") > 0) Then
                        ageinfo = ageinfo & "<span style='color:orangered;'>" & dr("DayAge") & "</span>" & "D"
                    End If

                    ' ageinfo goes in without HtmlText because it holds the span markup built
                    ' above around numeric values.
                    Sb.AppendLine("<td>" & ageinfo & " / " & GetGender("" & dr("Sex")) & "</td>")
                    Sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(dr("SRC_DESC")) Then
                        Dim st As String = StrConv(dr("SRC_DESC"), vbProperCase).ToString()

                        ' This list cuts the name at 22 characters with no ellipsis. The title
                        ' attribute still holds the full text.
                        If st.Length > 22 Then
                            Sb.AppendLine("<td title='" & HtmlText(StrConv(dr("SRC_DESC"), vbProperCase)) + "'>" & HtmlText(st.Substring(0, 22)) & "</td>")
                        Else
                            ' The short branch recomputes the proper-cased text rather than
                            ' reusing st, which gives the same string.
                            Sb.AppendLine("<td title='" & HtmlText(StrConv(dr("SRC_DESC"), vbProperCase)) + "'>" & HtmlText(StrConv(dr("SRC_DESC"), vbProperCase)) & "</td>")
                        End If

                    Else
                        ' A null surgery name writes an empty cell without the width style used by
                        ' the pending list.
                        Sb.AppendLine("<td></td>")
                    End If

                    Sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(dr("DOC_NAME")) Then
                        Sb.AppendLine("<td>" & HtmlText(StrConv(dr("DOC_NAME"), vbProperCase)) & "</td>")
                    Else
                        Sb.AppendLine("<td  style='width:5px'></td>")
                    End If
                    Sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(dr("NSC_DESC")) Then
                        Sb.AppendLine("<td>" & HtmlText(StrConv(dr("NSC_DESC"), vbProperCase)) & "</td>")
                    Else
                        Sb.AppendLine("<td  style='width:5px'></td>")
                    End If

                    Sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(dr("TBD_DATE")) Then
                        ' As in the pending list, this date cell stays open until the reqtype
                        ' branch below closes it.
                        Sb.AppendLine("<td>" & HtmlText(StrConv(dr("TBD_DATE"), vbProperCase)))
                    Else
                        Sb.AppendLine("<td>")
                    End If

                    If Not IsDBNull(dr("reqtype")) Then
                        If dr("reqtype") = "S" Then
                            ' Only reqtype S adds the badge, and the closing tag is part of the
                            ' same line.
                            Sb.AppendLine("<span style='background: hsla(277, 97%, 65%, 0.59);font-weight: bold;border-radius: 10px;'>&nbsp;" & StrConv(dr("reqtype"), vbProperCase) & "&nbsp;</span></td>")
                        Else
                            Sb.AppendLine("</td>")
                        End If
                    Else
                        Sb.AppendLine("</td>")
                    End If


                    Sb.AppendLine("<td style='width:5px'></td>")

                    If Not IsDBNull(dr("BKD_DATE")) Then
                        Sb.AppendLine("<td>" & HtmlText(StrConv(dr("BKD_DATE"), vbProperCase)) & "</td>")
                    Else
                        Sb.AppendLine("<td  style='width:5px'></td>")
                    End If
                    dataAttrs = ""
                    ' The PLink attributes are built the same way as in the pending list, so both
                    ' tables expose the same attribute names.
                    dataAttrs = "data-ptno='" & HtmlText(dr("PatientNo")) & "' "

                    dataAttrs = dataAttrs + "data-Slno='" & HtmlText(dr("TB_SLNO")) & "' "
                    dataAttrs = dataAttrs + "data-screen='" & HtmlText(dr("INS_STATUS")) & "' "
                    If Not IsDBNull(dr("reqtype")) Then
                        dataAttrs = dataAttrs + "Surgery-Reqtype='" & HtmlText(dr("reqtype")) & "' "
                    End If
                    Sb.AppendLine("<td class='PLink' " & dataAttrs & " style='width:5px'></td>")

                    If dr("INS_STATUS") = "P" Then
                        Sb.AppendLine("<td><div class='Completed RowLegend'>Pending</div></td>")
                    ElseIf dr("INS_STATUS") = "S" Then
                        Sb.AppendLine("<td><div class='Consulted RowLegend'>Sent</div></td>")
                    ElseIf dr("INS_STATUS") = "A" Then
                        Sb.AppendLine("<td><div class='Arrived RowLegend'>Approved</div></td>")
                    ElseIf dr("INS_STATUS") = "R" Then
                        Sb.AppendLine("<td><div class='Pre-Consult RowLegend'>Rejected</div></td>")
                    ElseIf dr("INS_STATUS") = "Q" Then
                        ' Here Q and D carry coral and aquamarine backgrounds with tooltips,
                        ' unlike the Pre-Consult class used for the same statuses in the pending
                        ' list.
                        Sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: coral !important' title='External Query Asked'>Ext. Query Asked</div></td>")
                    ElseIf dr("INS_STATUS") = "D" Then
                        Sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: aquamarine !important' title='External Query Replied'>Ext. Query Replied</div></td>")
                    ElseIf dr("INS_STATUS") = "I" Then
                        Sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: #BEF781 !important' title='Internal Query Asked'>Int. Query Asked</div></td>")
                    ElseIf dr("INS_STATUS") = "E" Then
                        Sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: rgba(88, 77, 252, 0.39) !important' title='Internal Query Replied'>Int. Query Replied</div></td>")
                    ElseIf dr("INS_STATUS") = "W" Then
                        Sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: #CCC !important' title='External Query Submitted'>Ext. Query Submitted</div></td>")
                    End If
                    Sb.AppendLine("<td>")

                    If (VIP = "Vi") Then
                        Sb.AppendLine(" <img src='../Img/vip.png' title='' style=' '>")
                    ElseIf (VIP = "Vv") Then
                        Sb.AppendLine(" <img src='../Img/vvip.png' title='' style=' '>")
                    End If

                    ' W is not among these branches, so a W row's Info cell holds only its VIP
                    ' icon, if any.
                    If dr("INS_STATUS") = "P" Then
                        Sb.AppendLine("&nbsp;&nbsp;")
                    ElseIf dr("INS_STATUS") = "S" Then
                        Sb.AppendLine("&nbsp;&nbsp;")
                    ElseIf dr("INS_STATUS") = "A" Then
                        Sb.AppendLine("&nbsp;&nbsp;")
                    ElseIf dr("INS_STATUS") = "R" Then
                        Sb.AppendLine("&nbsp;&nbsp;")

                    ElseIf dr("INS_STATUS") = "Q" Then

                        If IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "I" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: aliceblue !important;width: 8px' title='External Query Asked To'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "N" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background:cornsilk  !important;width: 8px' title='External Query Asked To'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "D" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: #FFE87C !important;width: 8px' title='External Query Asked To'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        End If

                    ElseIf dr("INS_STATUS") = "D" Then
                        If IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "I" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: aliceblue !important;width: 8px' title='External Query Replied From'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "N" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: cornsilk !important;width: 8px' title='External Query Replied From'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "D" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: #FFE87C !important;width: 8px' title='External Query Replied From'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")

                        End If

                    ElseIf dr("INS_STATUS") = "I" Then
                        If IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "I" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: aliceblue !important;width: 8px' title='Internal Query Asked To'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "N" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background:cornsilk  !important;width: 8px' title='Internal Query Asked To'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "D" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: #FFE87C !important;width: 8px' title='Internal Query Asked To'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        End If
                    ElseIf dr("INS_STATUS") = "E" Then
                        If IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "I" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: aliceblue !important;width: 8px' title='Internal Query Replied From'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "N" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background:cornsilk  !important;width: 8px' title='Internal Query Replied From'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "D" Then
                            Sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: #FFE87C !important;width: 8px' title='Internal Query Replied From'>" & StrConv(IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")), vbProperCase) & "</div>")
                        End If
                    End If
                    Sb.AppendLine("</td>")
                    ' This view icon has the id img_SentPatientRecord, while the pending list uses
                    ' img_PatientRecord. The data-url is built the same way in both.
                    Sb.AppendLine("<td style='width:5px'><img title='View Patient Record' src='../img/view.png' style='width:20px;' id='img_SentPatientRecord' data-url='" & MainPagePath & "&Access=S&SearchBy=patient id&SearchValue=" & HtmlText(dr("PatientNo")) & "'/></td>")

                    Dim InsuranceBLL2 = New InsuranceBLL
                    Dim dtWebLink As DataTable
                    ' Getweblink is called for each row here too, with the same null check. If it
                    ' throws, the whole fragment is lost, as in the pending list.
                    dtWebLink = InsuranceBLL2.Getweblink()

                    If (IsDBNull(dtWebLink.Rows(0)(0))) Then
                        Throw New System.Exception("Field HOC_WEB_IMAGEPATH in hospital table is empty")
                    End If


                    Dim imagePath = dtWebLink.Rows(0)(0).ToString()

                    ' The claim-form icon id is img_SentPatientAttachement here and
                    ' img_PatientAttach in the pending list. The approved-files icon uses
                    ' img_PatientAttachement in both.
                    Sb.AppendLine("<td style='width:5px'>" & IIf(IsDBNull(dr("sfilepath")), "", "<img title='Claim Form Attached' src='../img/Attach.png' style='width:16px;' id='img_SentPatientAttachement' />") & "" & IIf(IsDBNull(dr("apprfilepath")), "", "  <img title='Approved Files' src='../img/attach_grey.png' style='width:16px;' id='img_PatientAttachement' />") & "</td>")

                    Sb.AppendLine("</tr>")
                Next
                ' The empty message appears when no row passed the status filter, counted the same
                ' way as in the pending list.
                If countforward = 0 Then
                    Sb.AppendLine("<tr>")
                    Sb.AppendLine("<td colspan='22' style='text-align:center'>No  Surgery Requests !</td>")
                    Sb.AppendLine("</tr>")
                End If
                Sb.AppendLine("        </tbody></table>")
                Sb.AppendLine("    </div>")
            End If
            ' This closes DivDashBoardOP. The summary panel that follows is its sibling, not its
            ' child.
            Sb.AppendLine(" </div>")

            ' countforall sums the nine per-status counts as each one is computed.
            Dim countforall As Integer = 0
            Dim tabletotal As String = ""
            Dim filtertotal As DataTable
            filtertotal = New DataTable


            ' The page_code values below are the same codes the FilterBy checks accept, plus TS
            ' for the total.
            Sb.AppendLine("         <div id='DivRightSummary' class='LGShadow Clsdisplay' >                  ")
            ' The summary caption image is placed absolutely, 200px from the top and 3px past the
            ' panel's left edge.
            Sb.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt='' style='top: 200px;position: absolute;left: -3px;'/></div>                  ")
            Sb.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            ' The counts sit in a 392px scrolling box, which is closed near the end together with
            ' the panel.
            Sb.AppendLine("      <!-- Summary Values and Notes -->   <div style='height: 392px;overflow: auto;'>                              ")
            Sb.AppendLine("     <div class='SummaryMain'>                                        ")

            Dim total1 As Integer
            ' The counts come from the query tables, not from the rendered rows. They therefore
            ' ignore FilterBy and show every category even when a list is hidden.
            total1 = PendingTable.Select("[INS_STATUS]='P'").Count
            countforall = countforall + total1
            Sb.AppendLine("     	<div class='SummaryCount' page_code='PS'>" & total1 & "</div>")
            Sb.AppendLine("         <div class='SummaryNote' page_code='PS'>Pending Surgery Requests</div>          ")
            Sb.AppendLine("     </div>")

            Dim total2 As Integer
            total2 = surgeryDT.Select("[INS_STATUS]='S'").Count
            countforall = countforall + total2
            Sb.AppendLine("     <div class='SummaryMain'>                                        ")
            Sb.AppendLine("     	<div class='SummaryCount' page_code='SS'>" & total2 & "</div>")
            Sb.AppendLine("         <div class='SummaryNote' page_code='SS'>Sent Surgery Requests</div>          ")
            Sb.AppendLine("     </div>")


            Dim total3 As Integer
            total3 = surgeryDT.Select("[INS_STATUS]='A'").Count
            countforall = countforall + total3


            Sb.AppendLine("     <div class='SummaryMain'>                                        ")
            Sb.AppendLine("     	<div class='SummaryCount' page_code='AS'>" & total3 & "</div>")
            Sb.AppendLine("         <div class='SummaryNote' page_code='AS'>Approved Surgery Requests</div>        ")
            Sb.AppendLine("     </div>")

            Dim total4 As Integer

            total4 = surgeryDT.Select("[INS_STATUS]='R'").Count
            countforall = countforall + total4

            Sb.AppendLine("      <div class='SummaryMain'>                                       ")
            Sb.AppendLine("     	<div class='SummaryCount' page_code='RS'>" & total4 & "</div> ")
            Sb.AppendLine("         <div class='SummaryNote' page_code='RS'>Rejected Surgery Requests</div>        ")
            Sb.AppendLine("     </div>  ")

            Dim total5 As Integer
            total5 = surgeryDT.Select("[INS_STATUS]='Q'").Count
            countforall = countforall + total5


            Sb.AppendLine("     <div class='SummaryMain'>                                        ")
            Sb.AppendLine("     	<div class='SummaryCount' page_code='QS'>" & total5 & "</div>")
            Sb.AppendLine("         <div class='SummaryNote' page_code='QS'>Ext. Query Asked</div>        ")
            Sb.AppendLine("     </div>")

            Dim total6 As Integer
            total6 = surgeryDT.Select("[INS_STATUS]='D'").Count
            countforall = countforall + total6

            Sb.AppendLine("      <div class='SummaryMain'>                                       ")
            Sb.AppendLine("     	<div class='SummaryCount' page_code='DS'>" & total6 & "</div> ")
            Sb.AppendLine("         <div class='SummaryNote' page_code='DS'>Ext. Query Replied</div>        ")
            Sb.AppendLine("     </div>  ")

            Dim total7 As Integer
            total7 = surgeryDT.Select("[INS_STATUS]='W'").Count
            countforall = countforall + total7

            Sb.AppendLine("      <div class='SummaryMain'>                                       ")
            Sb.AppendLine("     	<div class='SummaryCount' page_code='WS'>" & total7 & "</div> ")
            Sb.AppendLine("         <div class='SummaryNote' page_code='WS'>Ext. Query Submitted</div>        ")
            Sb.AppendLine("     </div>  ")


            Dim total8 As Integer
            ' The internal query counts come from PendingTable, the same table that holds the P
            ' rows.
            total8 = PendingTable.Select("[INS_STATUS]='I'").Count
            countforall = countforall + total8

            Sb.AppendLine("     <div class='SummaryMain'>                                        ")
            Sb.AppendLine("     	<div class='SummaryCount' page_code='IS'>" & total8 & "</div>")
            Sb.AppendLine("         <div class='SummaryNote' page_code='IS'>Int. Query Asked</div>        ")
            Sb.AppendLine("     </div>")

            Dim total9 As Integer
            total9 = PendingTable.Select("[INS_STATUS]='E'").Count
            countforall = countforall + total9

            Sb.AppendLine("      <div class='SummaryMain'>                                       ")
            Sb.AppendLine("     	<div class='SummaryCount' page_code='ES'>" & total9 & "</div> ")
            Sb.AppendLine("         <div class='SummaryNote' page_code='ES'>Int. Query Replied</div>        ")
            Sb.AppendLine("     </div>  ")

            ' The total is the sum of the nine counts above. Rows whose status is none of those
            ' letters are not included.
            Sb.AppendLine("     <div class='SummaryMain'>                                        ")
            Sb.AppendLine("     	<div class='SummaryCount' page_code='TS'>" & countforall & "</div>")
            Sb.AppendLine("         <div class='SummaryNote' page_code='TS'><b class='DocName'>Total Requests</b></div>  ")
            Sb.AppendLine("     </div>")

            ' These lines close the scrolling box and DivRightSummary. The final write sends them
            ' together with everything above.
            Sb.AppendLine("     </div>  ")
            Sb.AppendLine(" </div> ")

            ' All markup is built in Sb and written in this one call, so an exception anywhere
            ' above sends nothing from this method.
            Response.Write(Sb.ToString())
        Catch ex As Exception
            ' Logging uses a new GenFunction rather than Common. The exception object is passed
            ' along with two empty strings, and GetCurrentMethod gives the name INS_PSRequestSUR.
            Dim LogCommon As New GenFunction
            ' The log entry records the method name, the message and the request URL. The response
            ' stays empty, because nothing was written before the failure.
            LogCommon.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
