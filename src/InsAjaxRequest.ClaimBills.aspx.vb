Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports System.Text.RegularExpressions
Imports System
Imports System.Web
Imports System.Web.Services
Imports Cylaza.Mediware.CAS
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Dynamic
Imports System.Web.ui
Imports System.Security.Cryptography
Imports System.Math
Imports System.Web.HttpContext


Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes an HTML table of the resubmitted bills for the date range straight to the response,
    ''' one row per bill with company, sub group, patient, invoice and amount. An empty company or
    ''' tpa, the default, is handed to GetReSubmissionEclaim as it stands, and no status filter is
    ''' applied to the rows that come back.
    ''' </summary>
    Private Sub EC_HoldedResubmittedBills(fdte As String, tdte As String, Optional company As String = "", Optional tpa As String = "")

        Dim obj As New GenFunction
        Dim dt, dt1 As DataTable
        Dim ESBLL As New Cylaza.Mediware.CAS.Domain.InsuranceBLL
        Dim strHTML As New StringBuilder
        Dim Fdate, Tdate, Tto As DateTime
        Dim arr1 = New Object
        Dim val = 0
        Dim i As Integer = 0
        Dim FormErrormsg As String = ""

        Try
            dt = New DataTable
            dt1 = New DataTable
            strHTML = New StringBuilder
            i = 0
            arr1 = New Object
            ' Dates are read as dd/MM/yyyy. A missing or unreadable start date becomes today, and
            ' a bad end date falls back to the start date, so a single good start date gives a
            ' one-day range.
            If obj.ConvertToDate(fdte, Fdate, "dd/MM/yyyy") = False Then
                Fdate = Date.Today
            End If
            ' The end date is settled after the start date because its fallback reads Fdate.
            If obj.ConvertToDate(tdte, Tdate, "dd/MM/yyyy") = False Then
                Tdate = Fdate
            End If
            obj.ConvertToDate(fdte, Fdate, "dd/MM/yyyy")
            obj.ConvertToDate(tdte, Tdate, "dd/MM/yyyy")


            dt1 = ESBLL.GetReSubmissionEclaim(Fdate, Tdate, company, tpa)

            strHTML.AppendLine("<div id='DivDashBoardOP' style='Height:85%;width:98%;margin-top: -1%' class='LGShadow LGBorder' >")
            strHTML.AppendLine("   	<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
            strHTML.AppendLine("   	<div id='DivEclaimUpload'   >")
            strHTML.AppendLine("  <div style='overflow:auto;height: 539px;'>")
            strHTML.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblHoldedDetails'>  ")
            strHTML.AppendLine("     <tbody>")
            strHTML.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);font-size:large'> ")
            strHTML.AppendLine("        <td><b>SI#</b></td>  ")
            strHTML.AppendLine("        <td><b>Company</b></td>")
            strHTML.AppendLine("        <td><b>Sub Group</b></td>")
            strHTML.AppendLine("        <td><b>Patient No</b></td>")
            strHTML.AppendLine("        <td><b>Invoice No</b></td>")

            strHTML.AppendLine("        <td><b>Invoice Date</b></td>")
            strHTML.AppendLine("        <td align='right'><b>Amount</b></td>")

            strHTML.AppendLine("      </tr>                ")
            ' Select() with no filter returns every row. The length check only skips the loop when
            ' the table is empty.
            If dt1.Select().Length > 0 Then
                Dim ESEclaimRow As DataRow

                For Each ESEclaimRow In dt1.Select()
                    ' i gives the serial number in the first cell and is also the count checked
                    ' below for the empty-result row.
                    i = i + 1

                    strHTML.AppendLine("<tr>")
                    strHTML.AppendLine("<td>" & i & "</td>")

                    ' Text columns from the data are HTML-encoded before they go into the cells.
                    ' The serial number, date and amount come from formatting and go out as they
                    ' are.
                    strHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(ESEclaimRow("COMPANY")) & "</td>")
                    strHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(ESEclaimRow("SUBGROUP")) & "</td>")
                    strHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(ESEclaimRow("PTNO")) & "</td>")
                    strHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(ESEclaimRow("INVNO")) & "</td>")

                    ' Invoice dates go out as dd/MM/yyyy, the same format the range is read in.
                    strHTML.AppendLine("<td>" & obj.GetDateString(ESEclaimRow("INVDATE"), "dd/MM/yyyy") & "</td>")
                    ' CDbl needs a numeric AMT. A null throws, the catch logs it and nothing is
                    ' written. FormatNumber with 2 gives two decimals, so 1234.5 shows as 1,234.50
                    ' under an English culture.
                    strHTML.AppendLine("<td align='right'>" & FormatNumber(CDbl(ESEclaimRow("AMT")), 2) & "</td>")
                    strHTML.AppendLine("</tr>")

                Next

            End If
            ' With no rows, one message row spanning all seven header cells stands in for the
            ' data.
            If i = 0 Then
                strHTML.AppendLine("<tr style='cursor:default'>")
                strHTML.AppendLine("<td colspan='7' style='text-align:left'>No Data Found !</td>")
                strHTML.AppendLine("</tr>")
            End If
            strHTML.AppendLine("        </tbody></table>")

            strHTML.AppendLine(" </div>")
            strHTML.AppendLine(" </div>")
            strHTML.AppendLine(" </div>")
            strHTML.AppendLine(" </div>")
            ' The whole fragment is written in one call at the end, so a failure anywhere above
            ' sends an empty body instead of half a table.
            Response.Write(strHTML.ToString())
        Catch ex As Exception
            ' Errors are only logged, with the method name, message and raw request URL. The
            ' caller sees no error text.
            obj.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Writes the claim submissions for the date range as an HTML table with customer, company,
    ''' submission number, unique number, bill count, amount and date. Empty spacer cells sit
    ''' between the numeric columns, which is why the header and each row have eleven cells.
    ''' </summary>
    Private Sub INS_GetClaimBills(fdte As String, tdte As String)
        Dim obj As New GenFunction
        Dim dt As DataTable
        Dim dt1 As DataTable
        Dim ESBLL As New Cylaza.Mediware.CAS.Domain.InsuranceBLL
        Dim strHTML As New StringBuilder
        Dim Fdate, Tdate, Tto As DateTime
        Dim arr1 = New Object
        Dim i As Integer = 0
        Dim val = 0

        Try
            dt = New DataTable
            dt1 = New DataTable
            strHTML = New StringBuilder
            i = 0
            arr1 = New Object
            ' Same fallbacks as the other lists: a bad start date becomes today and a bad end date
            ' becomes the start date.
            If obj.ConvertToDate(fdte, Fdate, "dd/MM/yyyy") = False Then
                Fdate = Date.Today
            End If
            If obj.ConvertToDate(tdte, Tdate, "dd/MM/yyyy") = False Then
                Tdate = Fdate
            End If
            obj.ConvertToDate(fdte, Fdate, "dd/MM/yyyy")
            obj.ConvertToDate(tdte, Tdate, "dd/MM/yyyy")


            ' Only the date range is passed here, with no company or administrator filter.
            dt1 = ESBLL.GetSubmFilesDetails(Fdate, Tdate)


            strHTML.AppendLine("<div id='DivDashBoardOP' style='Height:75%;width:99%;margin-top: -3%;margin-left: 3%;' class='LGShadow LGBorder' >")
            strHTML.AppendLine("   	<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
            strHTML.AppendLine("   	<div id='DivEclaimUpload'   >")
            strHTML.AppendLine("  <div style='overflow:auto;height: 539px;'>")
            strHTML.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblRADetails'>  ")
            strHTML.AppendLine("     <tbody>")
            strHTML.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);font-size:large'> ")
            strHTML.AppendLine("        <td align='center'><b>SI#</b></td>  ")
            strHTML.AppendLine("        <td><b>Customer Name</b></td>")
            strHTML.AppendLine("        <td><b>Company</b></td>")
            strHTML.AppendLine("        <td align='right' style='width:5%'><b>Submission No</b></td>")
            strHTML.AppendLine("        <td>&nbsp;&nbsp;</td>")
            strHTML.AppendLine("        <td align='right' style='width:5%'><b>Unique No</b></td>")
            strHTML.AppendLine("        <td>&nbsp;&nbsp;</td>")
            strHTML.AppendLine("        <td align='right' style='width:5%'><b>Bill Count</b></td>")
            strHTML.AppendLine("        <td>&nbsp;&nbsp;</td>")
            strHTML.AppendLine("        <td align='right' style='width:5%'><b>Submitted Amount</b></td>")
            strHTML.AppendLine("        <td align='right' style='padding-right: 1%;width:14%;'><b> Submitted Date</b></td>")

            strHTML.AppendLine("      </tr>                ")
            If dt1.Select().Length > 0 Then
                Dim ESEclaimRow As DataRow
                For Each ESEclaimRow In dt1.Select()
                    i = i + 1
                    strHTML.AppendLine("<tr>")
                    strHTML.AppendLine("<td align='center' style='width: 2%;'>" & i & "</td>")
                    ' StrConv with vbProperCase capitalises each word, so "CITY GENERAL CLINIC"
                    ' becomes "City General Clinic". Encoding is applied after the case change.
                    strHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(ESEclaimRow("CUSTOMERNAME"), vbProperCase)) & "</td>")
                    strHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(ESEclaimRow("COMPANY"), vbProperCase)) & "</td>")
                    ' The submission and unique numbers are HTML-encoded and right-aligned like
                    ' the other numeric columns.
                    strHTML.AppendLine("<td align='right' >" & HttpUtility.HtmlEncode(ESEclaimRow("SUBNO")) & "</td>")
                    strHTML.AppendLine("<td></td>")
                    strHTML.AppendLine("<td align='right' >" & HttpUtility.HtmlEncode(ESEclaimRow("dhpono")) & "</td>")
                    strHTML.AppendLine("<td></td>")

                    ' BILLCOUNT is written as returned, with no encoding or formatting.
                    strHTML.AppendLine("<td align='right'>" & ESEclaimRow("BILLCOUNT") & "</td>")
                    strHTML.AppendLine("<td></td>")

                    strHTML.AppendLine("<td align='right' style='width: 5%;'>" & FormatNumber(CDbl(ESEclaimRow("SUBAMT")), 2) & "</td>")
                    ' Only the submission date is checked for null. A null gives an empty cell
                    ' that keeps its padding and width, so the column stays aligned.
                    If (Not IsDBNull(ESEclaimRow("SDATE"))) Then

                        strHTML.AppendLine("<td align='right' style='padding-right: 3%;width:7%;'>" & obj.GetDateString(ESEclaimRow("SDATE"), "dd/MM/yyyy") & "</td>")
                    Else
                        strHTML.AppendLine("<td align='right' style='padding-right: 3%;width:7%;'></td>")

                    End If

                    strHTML.AppendLine("</tr>")

                Next

            End If
            If i = 0 Then
                strHTML.AppendLine("<tr style='cursor:default'>")
                ' The colspan of 11 matches the eleven header cells, spacers included.
                strHTML.AppendLine("<td colspan='11' style='text-align:left'>No Data Found !</td>")
                strHTML.AppendLine("</tr>")
            End If
            strHTML.AppendLine("        </tbody></table>")

            strHTML.AppendLine(" </div>")
            strHTML.AppendLine(" </div>")
            strHTML.AppendLine(" </div>")
            strHTML.AppendLine(" </div>")
            Response.Write(strHTML.ToString())
        Catch ex As Exception
            obj.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes the claim files for the date range whose status is 1, each labelled ReSubmitted, as
    ''' an HTML table of resubmission date, remittance number, file name and amounts. The rows match
    ''' those that EC_GetDetailsOfFiles lists from the same source with the label ReSub.
    ''' </summary>
    Private Sub INS_GetClaimFiles(fdte As String, tdte As String)
        Dim obj As New GenFunction
        Dim objInv As Cylaza.Mediware.CAS.Domain.InvestigationBLL
        Dim objESCbl As New Cylaza.Mediware.CAS.Domain.InsuranceBLL
        Dim objHospSetupdto As Cylaza.Mediware.CAS.Core.HospitalSettingsDto
        Dim OPBLL As New Cylaza.Mediware.CAS.Domain.OutPatientBLL
        Dim AppBLL As New Cylaza.Mediware.CAS.Domain.AppointmentBLL
        Dim dt As New DataTable
        Dim FileMax As String = ""
        Dim refbll As Cylaza.Mediware.CAS.Domain.ReferenceBLL
        Dim Strhtml As New StringBuilder
        Dim objSetngbll As Cylaza.Mediware.CAS.Domain.SettingsBLL
        Dim Fdate, Tdate As DateTime
        Dim val = 0
        Dim i As Integer = 0
        Dim resubstatus As Integer
        objSetngbll = New Cylaza.Mediware.CAS.Domain.SettingsBLL
        objHospSetupdto = New Cylaza.Mediware.CAS.Core.HospitalSettingsDto
        refbll = New Cylaza.Mediware.CAS.Domain.ReferenceBLL
        objInv = New Cylaza.Mediware.CAS.Domain.InvestigationBLL
        Dim objDocBll = New Cylaza.Mediware.CAS.Domain.DoctorBLL

        Try
            Dim objds, dt1 As New DataTable
            If obj.ConvertToDate(fdte, Fdate, "dd/MM/yyyy") = False Then
                Fdate = Date.Today
            End If
            If obj.ConvertToDate(tdte, Tdate, "dd/MM/yyyy") = False Then
                Tdate = Fdate
            End If
            obj.ConvertToDate(fdte, Fdate, "dd/MM/yyyy")
            obj.ConvertToDate(tdte, Tdate, "dd/MM/yyyy")

            dt1 = objESCbl.GetFileuploadedDetailsEcliam(Fdate, Tdate)
            ' Only rows whose FSTATUS equals 1 are kept.
            Dim fileRows As DataRow() = dt1.Select("FSTATUS='1'")
            If fileRows.Length > 0 Then
                ' CopyToDataTable throws when it is given no rows, hence the length check.
                dt = fileRows.CopyToDataTable
            Else
                ' Clone copies the columns but no rows, so an empty match still gives a table the
                ' loop can read, and the empty-result row is shown.
                dt = dt1.Clone()
            End If

            Strhtml.AppendLine("   	<div id='DivEclaimUpload' style='width:99%;margin-top: -3%;margin-left: 3%;height:75%; ' class='LGShadow LGBorder' >")
            Strhtml.AppendLine("  <div style='overflow:auto;height: 539px;'>")
            Strhtml.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable dataTable ' id='tblRfilesDetails' style='overflow:auto;'>  ")
            Strhtml.AppendLine("     <tbody>")
            Strhtml.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);font-size:large'> ")
            Strhtml.AppendLine("        <td align='center'><b>SI#</b></td>  ")
            Strhtml.AppendLine("        <td style='padding-left: 1%;'><b>ReSubmission Date</b></td>")
            Strhtml.AppendLine("        <td align='right'><b>Rem No</b></td>")
            Strhtml.AppendLine("        <td>&nbsp;&nbsp;</td>")
            Strhtml.AppendLine("        <td><b>File Name</b></td>")
            Strhtml.AppendLine("        <td align='right'><b>RA Amt</b></td>")
            Strhtml.AppendLine("        <td align='right'><b>Paid Amt</b></td>")
            Strhtml.AppendLine("        <td align='right'><b>Rejected Amt</b></td>")
            Strhtml.AppendLine("        <td>&nbsp;&nbsp;</td>")

            Strhtml.AppendLine("        <td style='width:5%'><b>Status</b></td>")

            Strhtml.AppendLine("      </tr>                ")
            ' i counts the rows written and decides below whether the message row is needed.
            If dt.Select().Length > 0 Then
                Dim ESEclaimRow As DataRow
                For Each ESEclaimRow In dt.Select()
                    i = i + 1
                    Strhtml.AppendLine("<tr>")
                    Strhtml.AppendLine("<td align='center' style='width: 2%;'>" & i & "</td>")
                    Strhtml.AppendLine("<td style='padding-left: 1%;'>" & obj.GetDateString(ESEclaimRow("RESUBDATE"), "dd/MM/yyyy") & "</td>")
                    Strhtml.AppendLine("<td align='right'>" & HttpUtility.HtmlEncode(ESEclaimRow("rem_no")) & "</td>")
                    Strhtml.AppendLine("<td></td>")

                    Strhtml.AppendLine("<td >" & HttpUtility.HtmlEncode(ESEclaimRow("FILENAME")) & "</td>")
                    Strhtml.AppendLine("<td align='right'>" & FormatNumber(CDbl(ESEclaimRow("NETAMT")), 2) & "</td>")
                    ' A zero paid amount prints the fixed text 0.0, while any other amount goes
                    ' through FormatNumber with two decimals.
                    If ESEclaimRow("PAIDAMT") = 0 Then
                        Strhtml.AppendLine("<td align='right'>0.0</td>")
                    Else
                        Strhtml.AppendLine("<td align='right'>" & FormatNumber(CDbl(ESEclaimRow("PAIDAMT")), 2) & "</td>")
                    End If
                    ' REJ must be numeric for CDbl. A null throws, and the catch leaves the
                    ' response empty.
                    Strhtml.AppendLine("<td align='right'>" & FormatNumber(CDbl(ESEclaimRow("REJ")), 2) & "</td>")
                    Strhtml.AppendLine("<td></td>")


                    ' Every row gets the same status text, since the filter above already limits
                    ' the list to status 1.
                    Strhtml.AppendLine("<td style='padding-right: 2%;'>ReSubmitted</td>")


                    Strhtml.AppendLine("</tr>")
                Next
            End If
            If i = 0 Then
                Strhtml.AppendLine("<tr style='cursor:default'>")
                ' The colspan of 10 covers all ten header cells.
                Strhtml.AppendLine("<td colspan='10' style='text-align:left'>No Data Found !</td>")
                Strhtml.AppendLine("</tr>")
            End If
            Strhtml.AppendLine("        </tbody></table>")

            Strhtml.AppendLine(" </div>")
            Strhtml.AppendLine(" </div>")
            Response.Write(Strhtml.ToString())
        Catch ex As Exception
            obj.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a search-as-you-type list of schemes whose name contains sWord in any case, each
    ''' entry calling InsertScheme with the scheme code and name.
    ''' </summary>
    Private Sub INS_SchemeList(ByVal sWord As String, Topup As String)
        Dim objSettingBll As New Cylaza.Mediware.CAS.Domain.SettingsBLL
        Dim dt As New DataTable
        Dim obj As New GenFunction
        Dim Strhtml As New StringBuilder

        Try
            ' GetScheme passes sWord as a query parameter, matches it anywhere in the name
            ' ignoring case, and orders the results by name.
            dt = objSettingBll.GetScheme(sWord)
            ' The list tags are written only when there are rows, so no match writes an empty
            ' body.
            If dt.Rows.Count > 0 Then
                Strhtml.AppendLine("<Ul>")
            End If
            For Each row As DataRow In dt.Rows
                ' The code and name go through JsArgument because they end up inside a quoted
                ' script string inside an href attribute.
                Strhtml.AppendLine("<li><a href=""javascript:InsertScheme('" & JsArgument(row("SCHEMECODE").ToString()) & "','" & JsArgument(row("SCHEMENAME").ToString()) & "');"">" & HighlightMatch(row("SCHEMENAME").ToString(), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                Strhtml.AppendLine("</Ul>")
            End If
            Response.Write(Strhtml.ToString())
        Catch ex As Exception
            obj.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Works the same way as the scheme list, but for insurance organisations, each entry calling
    ''' InsertinOrganisation with the organisation code and name.
    ''' </summary>
    Private Sub INS_inOrganisationList(ByVal sWord As String, Topup As String)
        Dim objSettingBll As New Cylaza.Mediware.CAS.Domain.SettingsBLL
        Dim dt As New DataTable
        Dim obj As New GenFunction
        Dim Strhtml As New StringBuilder

        Try
            ' GetInsuranceOrganisation matches the word anywhere in the organisation name,
            ' ignoring case, and orders by name.
            dt = objSettingBll.GetInsuranceOrganisation(sWord)
            If dt.Rows.Count > 0 Then
                Strhtml.AppendLine("<Ul>")
            End If
            For Each row As DataRow In dt.Rows
                ' The values are encoded through JsArgument exactly as in the scheme list.
                Strhtml.AppendLine("<li><a href=""javascript:InsertinOrganisation('" & JsArgument(row("ORGANISATIONCODE").ToString()) & "','" & JsArgument(row("ORGANISATION").ToString()) & "');"">" & HighlightMatch(row("ORGANISATION").ToString(), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                Strhtml.AppendLine("</Ul>")
            End If
            Response.Write(Strhtml.ToString())
        Catch ex As Exception
            obj.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Prepares a value for a single-quoted JavaScript string inside a javascript: href. The
    ''' browser first undoes the attribute encoding, then percent-decodes the URL and then runs the
    ''' script, so the steps here are applied in the reverse of that order.
    ''' </summary>
    Private Function JsArgument(value As String) As String
        ' Without the %25 step, a % in a value would be read as the start of a percent escape when
        ' the URL is decoded. With it, "10% Cover" is written as "10%25 Cover" and the script
        ' receives "10% Cover".
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(value).Replace("%", "%25"))
    End Function


End Class
