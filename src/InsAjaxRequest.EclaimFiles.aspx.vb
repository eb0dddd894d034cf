' Builds HTML fragments for the e-claim and chart-lookup screens and writes each one directly to
' the page response. The three file listings and the held-bills listing share one flow. They turn
' two dd/MM/yyyy strings into a date range, fetch a DataTable through InsuranceBLL, and emit one
' table row per record with a running serial number. If nothing matched, they emit a "No Data
' Found" row instead. The two chart lookups render a UL of clickable names whose onclick passes
' the name and code to a client-side function, with HighlightWord marking the search text. Each
' method logs any exception through GenFunction and skips its Response.Write.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web
Imports System.Linq
Imports Cylaza.Mediware.CAS.Web
Imports System
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.IO
Imports System.Text
Partial Class InsAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Lists the files returned by GetFileuploadedDetailsEcliam whose FSTATUS is 1. If fdte cannot
    ''' be parsed, FD becomes today. If tdte also fails, TD equals FD, so the query covers that
    ''' single day.
    ''' </summary>
    Private Sub EC_GetDetailsOfFiles(ByVal fdte As String, ByVal tdte As String)
        Dim gn As New GenFunction
        Try

            ' With As New, ld and dt each get their own table. ld stays empty when no row matches,
            ' so the loop below runs zero times and the "No Data Found" row is written.
            Dim ld, dt As New DataTable
            Dim IDB As New InsuranceBLL
            Dim Sb As New StringBuilder
            Dim icnt As Integer = 0, id As Object = New Object

            Dim FD As Date
            Dim TD As Date
            If (gn.ConvertToDate(fdte, FD, "dd/MM/yyyy") = False) Then
                FD = Date.Today
            End If
            If (gn.ConvertToDate(tdte, TD, "dd/MM/yyyy") = False) Then
                TD = FD
            End If

            gn.ConvertToDate(fdte, FD, "dd/MM/yyyy")
            gn.ConvertToDate(tdte, TD, "dd/MM/yyyy")

            dt = IDB.GetFileuploadedDetailsEcliam(FD, TD)
            ' CopyToDataTable throws when given no rows, which is why the copy into ld happens
            ' only when Select found at least one row.
            Dim rows As DataRow() = dt.Select("FSTATUS=1")
            If rows.Length > 0 Then ld = rows.CopyToDataTable


            Sb.AppendLine(" <div id='DivEclaimUpload' style='width:98%;margin-top: -1%' class='LGShadow LGBorder'  >")
            Sb.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblfilesDetails'>  ")
            Sb.AppendLine("     <tbody>")
            Sb.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);'  > ")
            Sb.AppendLine("        <td><b>SI#</b></td>  ")
            Sb.AppendLine("        <td><b>Submission Date</b></td>")
            Sb.AppendLine("        <td><b>Rem No</b></td>")
            Sb.AppendLine("        <td><b>File Name</b></td>")
            Sb.AppendLine("        <td align='right' ><b>Net Amt</b></td>")
            Sb.AppendLine("        <td align='right'><b>Paid Amt</b></td>")
            Sb.AppendLine("        <td align='right'><b>Rejected Amt</b></td>")
            Sb.AppendLine("        <td>&nbsp;&nbsp;</td>")
            Sb.AppendLine("        <td><b>Status</b></td>")
            Sb.AppendLine("      </tr>                ")
            ' Select with no filter returns every row of ld in order. icnt both numbers the rows
            ' from 1 and records whether any row was written.
            For Each r As DataRow In ld.Select
                icnt += 1

                Sb.AppendLine("<td>" & icnt & "</td>")
                ' SUBDATE is formatted through GenFunction as dd/MM/yyyy. The text columns that
                ' follow are HTML-encoded before they go into the markup.
                Dim sdate As String = gn.GetDateString(r("SUBDATE"), "dd/MM/yyyy")
                Sb.AppendLine("<td>" & sdate & "</td>")
                Sb.AppendLine("<td>" & HttpUtility.HtmlEncode(r("rem_no")) & "</td>")
                Sb.AppendLine("<td>" & HttpUtility.HtmlEncode(r("FILENAME")) & "</td>")
                ' Amounts go through CDbl and FormatNumber with two decimals, so 1234.5 shows as
                ' 1234.50 with the culture's digit grouping. A DBNull amount makes CDbl throw,
                ' which sends the request to the Catch block with no output.
                Sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(r("NETAMT")), 2) & "</td>")
                Sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(r("PAIDAMT")), 2) & "</td>")
                Sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(r("REJ")), 2) & "</td>")
                Sb.AppendLine("<td></td>")
                ' The Status column holds the fixed text ReSub for every listed file.
                Sb.AppendLine("<td>ReSub</td>")
                Sb.AppendLine("</tr>")

            Next
            ' Runs only when no data row was written, keeping the header row visible above the
            ' message.
            If icnt = 0 Then
                Sb.AppendLine("<tr style='cursor:default'>")
                Sb.AppendLine("<td colspan='7' style='text-align:left'>No Data Found !</td>")
                Sb.AppendLine("</tr>")
            End If
            Sb.AppendLine("        </tbody></table>")
            Sb.AppendLine(" </div>")

            ' The whole fragment is built in memory first, so an exception part way through writes
            ' nothing rather than a partial table.
            Response.Write(Sb.ToString)
        Catch ex As Exception
            ' The log line carries the method name, the exception message and the raw request URL,
            ' so failures can be traced to a specific call.
            gn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Lists the files from GetUploadedFilesEcliam whose FSTATUS is not '1', the complement of the
    ''' filter used by the method above. The date fallbacks work the same way: an unparsed start
    ''' becomes today and an unparsed end becomes the start.
    ''' </summary>
    Private Sub EC_GetDetailsOfNotAttendedFiles(ByVal fdte As String, ByVal tdte As String)
        Dim gn As New GenFunction
        Try

            Dim ld, dt As New DataTable
            Dim IDB As New InsuranceBLL
            Dim Sb As New StringBuilder
            Dim icnt As Integer = 0, id As Object = New Object

            Dim FD As Date
            Dim TD As Date
            If (gn.ConvertToDate(fdte, FD, "dd/MM/yyyy") = False) Then
                FD = Date.Today
            End If
            If (gn.ConvertToDate(tdte, TD, "dd/MM/yyyy") = False) Then
                TD = FD
            End If

            gn.ConvertToDate(fdte, FD, "dd/MM/yyyy")
            gn.ConvertToDate(tdte, TD, "dd/MM/yyyy")

            dt = IDB.GetUploadedFilesEcliam(FD, TD)
            ' The comparison here is against the string '1', while EC_GetDetailsOfFiles compares
            ' FSTATUS with the number 1.
            Dim rows As DataRow() = dt.Select("FSTATUS<>'1'")
            If rows.Length > 0 Then ld = rows.CopyToDataTable


            Sb.AppendLine("   	<div id='DivEclaimUpload' style='width:97%;margin-top: -2%' class='LGShadow LGBorder'   >")
            Sb.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblfilesDetails'>  ")
            Sb.AppendLine("     <tbody>")
            Sb.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);'> ")
            Sb.AppendLine("        <td><b>SI#</b></td>  ")
            Sb.AppendLine("        <td><b>Submission Date</b></td>")

            ' Rem No is right-aligned here and followed by an empty spacer column, so each data
            ' row below also emits an empty cell after rem_no to stay aligned.
            Sb.AppendLine("        <td align='right'><b>Rem No</b></td>")
            Sb.AppendLine("        <td>&nbsp;&nbsp;</td>")

            Sb.AppendLine("        <td><b>File Name</b></td>")
            Sb.AppendLine("        <td align='right'><b>Submitted Amt</b></td>")
            Sb.AppendLine("        <td align='right'><b>Paid Amt</b></td>")
            Sb.AppendLine("        <td align='right'><b>Rejected Amt</b></td>")
            Sb.AppendLine("        <td>&nbsp;&nbsp;</td>")
            Sb.AppendLine("      </tr>                ")
            For Each r As DataRow In ld.Select
                icnt += 1

                Sb.AppendLine("<td>" & icnt & "</td>")
                Dim sdate As String = gn.GetDateString(r("SUBDATE"), "dd/MM/yyyy")
                Sb.AppendLine("<td>" & sdate & "</td>")
                Sb.AppendLine("<td align='right'>" & HttpUtility.HtmlEncode(r("rem_no")) & "</td>")
                Sb.AppendLine("<td></td>")
                Sb.AppendLine("<td >" & HttpUtility.HtmlEncode(r("FILENAME")) & "</td>")
                ' NETAMT fills the column headed Submitted Amt. PAIDAMT and REJ follow with the
                ' same two-decimal formatting.
                Sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(r("NETAMT")), 2) & "</td>")
                Sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(r("PAIDAMT")), 2) & "</td>")
                Sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(r("REJ")), 2) & "</td>")
                Sb.AppendLine("<td></td>")
                Sb.AppendLine("</tr>")

            Next
            ' Shown only when the filter left no rows to list.
            If icnt = 0 Then
                Sb.AppendLine("<tr style='cursor:default'>")
                Sb.AppendLine("<td colspan='7' style='text-align:left'>No Data Found !</td>")
                Sb.AppendLine("</tr>")
            End If
            Sb.AppendLine("        </tbody></table>")
            Sb.AppendLine(" </div>")

            Response.Write(Sb.ToString)
        Catch ex As Exception
            gn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same source and the same FSTATUS filter as EC_GetDetailsOfNotAttendedFiles, and
    ''' adds a No Of Claims column taken from REC_COUNT. ToDate is optional. When it fails to parse,
    ''' TD falls back to FD, giving a one-day range.
    ''' </summary>
    Private Sub EC_GetDetailsOfAttendedFiles(ByVal FromDate As String, Optional ByVal ToDate As String = "")
        Dim gn As New GenFunction
        Dim Idb As New InsuranceBLL
        Dim pdb As New OutPatientBLL
        Dim appdb As New AppointmentBLL
        Dim dtIP As New DataTable
        Dim Sb As New StringBuilder
        Dim refdb As New ReferenceBLL
        Dim hs As New Cylaza.Mediware.CAS.Core.HospitalSettingsDto
        Dim sdb As New SettingsBLL
        Dim invdb As New InvestigationBLL
        Dim ward As String = ""
        Dim sno As Integer = 0
        Dim ddb As New DoctorBLL
        Try
            Dim dt As New DataTable
            Dim ld As New DataTable

            Dim FD As Date
            Dim TD As Date
            ' The fallback order matters here: FD is settled first, so a failed ToDate can copy
            ' it.
            If (gn.ConvertToDate(FromDate, FD, "dd/MM/yyyy") = False) Then
                FD = Date.Today
            End If
            If (gn.ConvertToDate(ToDate, TD, "dd/MM/yyyy") = False) Then
                TD = FD
            End If

            gn.ConvertToDate(FromDate, FD, "dd/MM/yyyy")
            gn.ConvertToDate(ToDate, TD, "dd/MM/yyyy")
            dt = Idb.GetUploadedFilesEcliam(FD, TD)
            Dim rows As DataRow() = dt.Select("FSTATUS<>'1'")
            ' The guard avoids the exception CopyToDataTable raises on an empty row array. In that
            ' case ld keeps its empty initial table.
            If rows.Length > 0 Then ld = rows.CopyToDataTable

            Sb.AppendLine("   	<div id='DivEclaimUpload' style='width:98%;margin-top: -1%' class='LGShadow LGBorder' >")
            Sb.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable dataTable ' id='tblfilesDetails'>  ")
            Sb.AppendLine("     <tbody>")
            Sb.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);'> ")
            Sb.AppendLine("        <td><b>SI#</b></td>  ")
            Sb.AppendLine("        <td><b>Submission Date</b></td>")

            Sb.AppendLine("        <td><b>Rem No</b></td>")

            Sb.AppendLine("        <td><b>File Name</b></td>")
            Sb.AppendLine("        <td align='right'><b>Net Amt</b></td>")
            Sb.AppendLine("        <td align='right'><b>Paid Amt</b></td>")
            Sb.AppendLine("        <td align='right'><b>Rejected Amt</b></td>")
            Sb.AppendLine("        <td align='right'><b>No Of Claims</b></td>")
            Sb.AppendLine("        <td>&nbsp;&nbsp;</td>")
            Sb.AppendLine("      </tr>                ")
            ' sno numbers the rows from 1 and doubles as the row count checked after the loop.
            For Each r As DataRow In ld.Select
                sno += 1
                Sb.AppendLine("<td>" & sno & "</td>")
                Dim sdate As String = gn.GetDateString(r("SUBDATE"), "dd/MM/yyyy")
                Sb.AppendLine("<td>" & sdate & "</td>")
                Sb.AppendLine("<td>" & HttpUtility.HtmlEncode(r("rem_no")) & "</td>")
                Sb.AppendLine("<td >" & HttpUtility.HtmlEncode(r("FILENAME")) & "</td>")
                Sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(r("NETAMT")), 2) & "</td>")
                Sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(r("PAIDAMT")), 2) & "</td>")
                Sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(r("REJ")), 2) & "</td>")
                ' REC_COUNT is written as encoded text rather than through FormatNumber, so it
                ' appears exactly as the data layer returns it.
                Sb.AppendLine("<td align='right'>" & HttpUtility.HtmlEncode(r("REC_COUNT")) & "</td>")
                Sb.AppendLine("<td></td>")
                Sb.AppendLine("</tr>")


            Next
            ' Runs only when the filtered table yielded no rows.
            If sno = 0 Then
                Sb.AppendLine("<tr style='cursor:default'>")
                Sb.AppendLine("<td colspan='5' style='text-align:left'>No Data Found !</td>")
                Sb.AppendLine("</tr>")
            End If
            Sb.AppendLine("        </tbody></table>")
            Sb.AppendLine(" </div>")
            Response.Write(Sb.ToString)
        Catch ex As Exception
            ' A fresh GenFunction is created here because gn is declared outside this Try block.
            Dim gnn As New GenFunction
            gnn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Renders TPA search results as a list of links. The search word is upper-cased and its single
    ''' quotes are doubled before it reaches GetTPA, while the original sWord is used for
    ''' highlighting.
    ''' </summary>
    Private Sub FB_GetTPAForChart(ByVal sWord As String)

        Dim IDB As New InsuranceBLL
        Dim dt As New DataTable
        Dim Sb As New StringBuilder

        Try

            dt = IDB.GetTPA(sWord.ToUpper.Replace("'", "''"))
            ' The opening tag depends on the total row count. When rows exist but none has TYPE
            ' 'T', the output is an empty list.
            If dt.Rows.Count > 0 And Not IsNothing(dt) Then
                Sb.AppendLine("<Ul>")
            End If
            ' Only rows whose TYPE column is 'T' become list items.
            For Each r As DataRow In dt.Select("[TYPE]='T'")
                ' NAME and CODE are JavaScript-string-encoded and then HTML-attribute-encoded, so
                ' a quote in a name cannot end the onclick argument or the attribute. The visible
                ' text comes from HighlightWord, which does its own HTML encoding.
                Sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertTPAForChart('" + HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(r("NAME").ToString())) + "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(r("CODE").ToString())) & "');"">" & HighlightWord(r("NAME").ToString(), sWord) & "</a></li>")
            Next


            ' Mirrors the opening condition so the list tag is closed whenever it was opened.
            If dt.Rows.Count > 0 Then
                Sb.AppendLine("</Ul>")
            End If
            Response.Write(Sb.ToString)
        Catch ex As Exception
            Dim gnn As New GenFunction
            gnn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Lists insurance companies for the given TpaCode whose names match sWord. Every returned row
    ''' becomes a link that calls InsertInsuranceForChart with the encoded name and code.
    ''' </summary>
    Private Sub FB_GetInsuranceListForChart(ByVal TpaCode As String, ByVal sWord As String)
        Dim IDB As New InsuranceBLL
        Dim dt As New DataTable
        Dim Sb As New StringBuilder
        Try
            ' The search word goes through the same upper-casing and quote doubling as in
            ' FB_GetTPAForChart.
            dt = IDB.GetInsuranceList(TpaCode, sWord.ToUpper.Replace("'", "''"), "", "")
            If dt.Rows.Count > 0 And Not IsNothing(dt) Then
                Sb.AppendLine("<Ul>")
            End If

            ' Unlike the TPA list, every returned row is listed here, with no TYPE filter.
            For Each r As DataRow In dt.Rows
                Sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertInsuranceForChart('" + HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(r("NAME").ToString())) + "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(r("CODE").ToString())) & "');"">" & HighlightWord(r("NAME").ToString(), sWord) & "</a></li>")
            Next

            If dt.Rows.Count > 0 Then
                Sb.AppendLine("</Ul>")
            End If
            Response.Write(Sb.ToString)
        Catch ex As Exception
            Dim gnn As New GenFunction
            gnn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Splits text wherever word occurs, ignoring case, HTML-encodes each piece, and joins the
    ''' pieces with a red span holding the encoded search word. Regex.Escape makes characters such
    ''' as dots or brackets in word match literally. For example, text "Global Care" with word
    ''' "care" splits into "Global " and an empty piece, giving "Global &lt;span
    ''' style='color:red'&gt;care&lt;/span&gt;". The highlight therefore shows the word as typed,
    ''' not the text's own casing. An empty word returns the whole text encoded.
    ''' </summary>
    Private Shared Function HighlightWord(ByVal text As String, ByVal word As String) As String
        If String.IsNullOrEmpty(word) Then Return HttpUtility.HtmlEncode(text)
        Dim marked As String = "<span style='color:red'>" & HttpUtility.HtmlEncode(word) & "</span>"
        Dim parts As String() = System.Text.RegularExpressions.Regex.Split(text, System.Text.RegularExpressions.Regex.Escape(word), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        Return String.Join(marked, parts.Select(Function(p) HttpUtility.HtmlEncode(p)).ToArray())
    End Function

    ''' <summary>
    ''' Lists held submitted bills in the date range, optionally narrowed by company and tpa, which
    ''' are passed straight to GetSubmissionEclaim. No status filter is applied, and each row gets
    ''' its own tr.
    ''' </summary>
    Private Sub EC_HoldedSubmittedBills(ByVal fdte As String, ByVal tdte As String, Optional company As String = "", Optional tpa As String = "")
        Dim gn As New GenFunction
        Try

            Dim ld, dt As New DataTable
            Dim IDB As New InsuranceBLL
            Dim Sb As New StringBuilder
            Dim icnt As Integer = 0, id As Object = New Object

            Dim FD As Date

            Dim TD As Date
            ' An unparsed fdte becomes today, and an unparsed tdte takes the value of FD.
            If (gn.ConvertToDate(fdte, FD, "dd/MM/yyyy") = False) Then
                FD = Date.Today
            End If
            If (gn.ConvertToDate(tdte, TD, "dd/MM/yyyy") = False) Then
                TD = FD
            End If

            gn.ConvertToDate(fdte, FD, "dd/MM/yyyy")
            gn.ConvertToDate(tdte, TD, "dd/MM/yyyy")
            dt = IDB.GetSubmissionEclaim(FD, TD, company, tpa)


            Sb.AppendLine("<div id='DivDashBoardOP' style='width:98%;margin-top: -1%' class='CommonTable' >")
            ' This side tab is rendered hidden, and its text is fixed.
            Sb.AppendLine("   	<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
            Sb.AppendLine("   	<div id='DivEclaimUpload'   >")
            Sb.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblHoldedDetails'>  ")
            Sb.AppendLine("     <tbody>")
            Sb.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);font-size:large'> ")
            Sb.AppendLine("        <td><b>SI#</b></td>  ")
            Sb.AppendLine("        <td><b>Company</b></td>")
            Sb.AppendLine("        <td><b>Sub Group</b></td>")
            Sb.AppendLine("        <td><b>Patient No</b></td>")
            Sb.AppendLine("        <td><b>Invoice No</b></td>")
            Sb.AppendLine("        <td><b>Invoice Date</b></td>")
            Sb.AppendLine("        <td align='right'><b>Amount</b></td>")
            Sb.AppendLine("      </tr>                ")

            ' Every row returned by GetSubmissionEclaim is listed in the order the data layer
            ' returns it.
            For Each r As DataRow In dt.Select
                icnt += 1
                Sb.AppendLine("<tr>")
                Sb.AppendLine("<td>" & icnt & "</td>")

                ' COMPANY, SUBGROUP, PTNO and INVNO are HTML-encoded because they are inserted as
                ' cell text.
                Sb.AppendLine("<td>" & HttpUtility.HtmlEncode(r("COMPANY")) & "</td>")
                Sb.AppendLine("<td>" & HttpUtility.HtmlEncode(r("SUBGROUP")) & "</td>")
                Sb.AppendLine("<td>" & HttpUtility.HtmlEncode(r("PTNO")) & "</td>")
                Sb.AppendLine("<td>" & HttpUtility.HtmlEncode(r("INVNO")) & "</td>")

                ' INVDATE is formatted as dd/MM/yyyy through GenFunction, the same way SUBDATE is
                ' in the file listings.
                Dim sdate As String = gn.GetDateString(r("INVDATE"), "dd/MM/yyyy")
                Sb.AppendLine("<td>" & sdate & "</td>")
                ' AMT is shown with two decimals. A DBNull value makes CDbl throw, so nothing is
                ' written and the error is logged.
                Sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(r("AMT")), 2) & "</td>")

                Sb.AppendLine("</tr>")

            Next
            ' Written only when GetSubmissionEclaim returned no rows.
            If icnt = 0 Then
                Sb.AppendLine("<tr style='cursor:default'>")
                Sb.AppendLine("<td colspan='6' style='text-align:left'>No Data Found !</td>")
                Sb.AppendLine("</tr>")
            End If
            Sb.AppendLine("        </tbody></table>")
            Sb.AppendLine(" </div>")
            Sb.AppendLine(" </div>")
            Sb.AppendLine(" </div>")
            ' The fragment is written in one call, only after every row has been built without
            ' error.
            Response.Write(Sb.ToString)
        Catch ex As Exception
            gn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
