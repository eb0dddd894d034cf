' Builds an HTML table of completed insurance procedure requests for a date range and writes it
' straight to the page response, for an AJAX caller to insert. The request method parses the two
' date strings with fallbacks, fetches rows from InsuranceBLL.GetProcedureRequests, and turns each
' row into a ten-cell table row. Markup collects in one StringBuilder and is written only at the
' end. Any exception is logged and swallowed, so a failure yields no output from this method.
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.UI.WebControls
Imports System.Web.UI

Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Dates are expected as dd/MM/yyyy strings. Blank or unparseable input falls back to a default
    ''' instead of failing.
    ''' </summary>
    Private Sub INS_ApprovedProRequests(ByVal fromDate As String, ByVal todate As String, Optional ByVal Status As String = "All", Optional ByVal Insurance As String = "All", Optional ByVal tpa As String = "All")
        Dim gen As New GenFunction
        Dim insBLL As New InsuranceBLL
        Dim opBLL As New OutPatientBLL
        Dim aptBLL As New AppointmentBLL
        Dim docDt As New DataTable
        Dim SBHTML As New Text.StringBuilder
        Dim FromDt As Date
        Dim ToDt As Date
        Dim setbll As New SettingsBLL
        Dim hospitalSettings As New HospitalSettingsDto
        Dim refbll As New ReferenceBLL
        Dim invBLL As New InvestigationBLL
        Dim docbll As New DoctorBLL

        Try
            Dim dt As New DataTable

            ' A blank start date, or one that ConvertToDate rejects (such as text in MM/dd form
            ' with a month above twelve), becomes today.
            If fromDate = "" Then
                FromDt = Date.Today

            Else
                If gen.ConvertToDate(fromDate, FromDt, "dd/MM/yyyy") = False Then
                    FromDt = Date.Today
                End If
            End If
            ' The end date falls back to the resolved start date, so omitting both dates queries
            ' today only.
            If todate = "" Then
                ToDt = FromDt
            Else
                If gen.ConvertToDate(todate, ToDt, "dd/MM/yyyy") = False Then
                    ToDt = FromDt
                End If
            End If
            ' Apart from the two dates, every argument is a fixed literal, so the result depends
            ' only on the date range.
            dt = insBLL.GetProcedureRequests(FromDt, ToDt, "Completed", "Comp", "", "", "", "", "ALL")
            ' The header declares ten columns, and each data row below must emit exactly ten cells
            ' in the same order to stay aligned.
            SBHTML.AppendLine("<div id='DivDashBoardOP' class='LGBorder' style='height: 470px;width:100%;margin: 0px;box-sizing:border-box'>")
            SBHTML.AppendLine("   <h1 style='margin:1px;'>Completed Procedure Request List</h1>")
            SBHTML.AppendLine("   	<div id='DivOutPatListPending' style='height:430px;overflow:hidden;   width:100%;padding-top:0%' >")
            SBHTML.AppendLine("    <table id=""tblOpWaiting"" width='100%'  border='0' cellspacing='0' cellpadding='0' class='CommonTable'>")
            SBHTML.AppendLine("    <thead>")
            SBHTML.AppendLine("      <tr>")
            SBHTML.AppendLine("        <th align='center'>Sl#</th>")
            SBHTML.AppendLine("        <th>Policy/Card No</th>")
            SBHTML.AppendLine("        <th>Patient ID</th>")
            SBHTML.AppendLine("        <th>Patient Name</th>")
            SBHTML.AppendLine("        <th>Age/Gender</th>")
            SBHTML.AppendLine("        <th>Type</th>")
            SBHTML.AppendLine("        <th>Doctor Name</th>")
            SBHTML.AppendLine("        <th>Completed Date </th>")
            SBHTML.AppendLine("        <th>Priority</th>")
            SBHTML.AppendLine("        <th></th>")
            SBHTML.AppendLine("      </tr>")
            SBHTML.AppendLine("     </thead>")
            SBHTML.AppendLine("     <tbody >")
            ' slno both numbers the rows and, when still zero after the loop, marks an empty
            ' result.
            Dim slno As Integer = 0
            Dim str As String = ""
            For Each dr As DataRow In dt.Rows
                slno = slno + 1

                SBHTML.AppendLine("<tr>")

                SBHTML.AppendLine("<td align='left' style='padding-left: 7px;'>" & slno & "</td>")

                ' A null policy number still emits an empty cell so the later columns do not shift
                ' left.
                If Not IsDBNull(dr("INS_POLICYNO")) Then
                    SBHTML.AppendLine("<td>" & Server.HtmlEncode(dr("INS_POLICYNO").ToString()) & "</td>")
                Else
                    SBHTML.AppendLine("<td></td>")
                End If
                SBHTML.AppendLine("<td>" & Server.HtmlEncode(dr("PatientNo").ToString()) & "</td>")

                SBHTML.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                ' Dots are stripped from the salutation and one ". " is appended, so "Mr." and
                ' "Mr" both render as "Mr. Name". An icon is added for each of sfilepath and
                ' apprfilepath that is not null.
                SBHTML.AppendLine(Server.HtmlEncode(dr("SalDesc").ToString.Replace(".", "")) & ". " & Server.HtmlEncode(dr("PatientName").ToString()) & IIf(IsDBNull(dr("sfilepath")), "", "  <img title='Claim Form Attached' src='../img/Attach.png' style='width:16px;' id='img_PatientAttachement' />") & IIf(IsDBNull(dr("apprfilepath")), "", "  <img title='Approved Files' src='../img/attach_grey.png' style='width:16px;' id='img_PatientAttachement' />") & "</td>")

                ' The age is built only from non-zero parts. For example, 0 years, 5 months and 3
                ' days gives "5M 3D". If every part is zero or null, the cell shows just " / " and
                ' the gender.
                str = ""
                If Not IsDBNull(dr("YearAge")) Then
                    If dr("YearAge") > 0 Then str = "<span style='color:orangered;'>" & dr("YearAge") & "</span>" & "Y "
                End If
                If Not IsDBNull(dr("MonthAge")) Then
                    If dr("MonthAge") > 0 Then str = str & "<span style='color:orangered;'>" & dr("MonthAge") & "</span>" & "M "
                End If
                If Not IsDBNull(dr("DayAge")) Then
                    If dr("DayAge") > 0 Then str = str & "<span style='color:orangered;'>" & dr("DayAge") & "</span>" & "D"
                End If
                ' Concatenating with "" turns a DBNull Sex value into an empty string before
                ' GetGender sees it.
                SBHTML.AppendLine("<td>" & str & " / " & GetGender("" & dr("Sex")) & "</td>")
                If Not IsDBNull(dr("IPOP")) Then
                    SBHTML.AppendLine("<td>" & Server.HtmlEncode(StrConv(dr("IPOP"), VbStrConv.Uppercase)) & "</td>")
                Else
                    SBHTML.AppendLine("<td></td>")
                End If

                If Not IsDBNull(dr("DOC_NAME")) Then
                    SBHTML.AppendLine("<td>" & Server.HtmlEncode(StrConv(dr("DOC_NAME"), VbStrConv.ProperCase)) & "</td>")
                Else

                    SBHTML.AppendLine("<td></td>")
                End If

                ' The date value is converted to a string and passed through StrConv, so it shows
                ' in its default string form rather than a fixed format.
                If Not IsDBNull(dr("INS_DATE")) Then
                    SBHTML.AppendLine("<td>" & Server.HtmlEncode(StrConv(dr("INS_DATE"), VbStrConv.ProperCase)) & "</td>")
                Else
                    SBHTML.AppendLine("<td></td>")
                End If
                Dim dataAttrs As String = ""
                ' Only "H" and "L" map to labels. Any other code, or null, gives a narrow blank
                ' cell.
                If Not IsDBNull(dr("INS_PRIORITY")) Then
                    If (dr("INS_PRIORITY") = "H") Then
                        SBHTML.AppendLine("<td>High</td>")
                    ElseIf (dr("INS_PRIORITY") = "L") Then
                        SBHTML.AppendLine("<td>Low</td>")
                    Else
                        SBHTML.AppendLine("<td style='width:5px'></td>")
                    End If
                Else
                    SBHTML.AppendLine("<td style='width:5px'></td>")
                End If


                ' The hidden tenth cell carries the patient number, INC_SLNO and INC_CLOSE as data
                ' attributes for client script to read. It matches the blank last header.
                dataAttrs = "data-ptno='" & Server.HtmlEncode(dr("PatientNo").ToString()) & "' "
                dataAttrs = dataAttrs & "data-Slno='" & Server.HtmlEncode(dr("INC_SLNO").ToString()) & "' "
                dataAttrs = dataAttrs & "data-screen='" & Server.HtmlEncode(dr("INC_CLOSE").ToString()) & "' "
                SBHTML.AppendLine("<td class='PLink' " & dataAttrs & " style='width:5px;display:none'></td>")

                dataAttrs = ""
                SBHTML.AppendLine("</tr>")
            Next
            ' With no rows, one placeholder row spanning the table replaces the body.
            If slno = 0 Then
                SBHTML.AppendLine("<tr>")
                SBHTML.AppendLine("<td colspan='20' style='text-align:center'>No Procedure Requests !</td>")
                SBHTML.AppendLine("</tr>")
            End If
            SBHTML.AppendLine("        </tbody></table>")
            SBHTML.AppendLine("    </div>")
            SBHTML.AppendLine("    </div>")

            ' The response is written once, after the loop. An exception partway through therefore
            ' discards all the markup built so far.
            Response.Write(SBHTML.ToString)
        Catch ex As Exception
            ' The log entry records the method name, the message and the raw request URL. The
            ' exception is not rethrown.
            Dim gen1 As New GenFunction
            gen1.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
