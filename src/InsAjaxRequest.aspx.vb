' Answers the insurance pages' AJAX calls. Page_Load picks a private Sub by the request's Type
' value, fills that Sub's parameters from request values of the same names, and the Sub writes an
' HTML fragment straight to the response. Four reimbursement-status actions parse a from/to date
' pair, fetch a DataTable from InsuranceBLL for that range, and render it as a numbered,
' HTML-encoded table. INS_DASHBOARD counts procedure requests by close status into chart markup.
' Page_Load sets the shared decimalformate field from InsuranceBLL before any action runs, and
' each action catches and logs its own exceptions through GenFunction, so a failing action writes
' none of its own output.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Domain
Imports System.IO
Imports System.Data
Imports System.Text


Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The page's start: Type names the action Sub, and each of its arguments is read from the
    ''' request under the Sub's own parameter name. An absent Optional argument keeps the Sub's
    ''' default and an absent required one is "". A Type that names no action writes nothing.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' '"" & Request("Type")' turns an absent value into an empty name rather than Nothing,
        ' which GetMethod would reject with an exception. The binding flags limit the search to
        ' non-public instance members declared on this class. Protected members such as Page_Load
        ' and RunScript can still be found here, but they are rejected on the next line.
        Dim action = GetType(InsAjaxRequest).GetMethod("" & Request("Type"), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly)
        ' Only private Subs count as actions. IsPrivate rules out Protected members, and the Void
        ' check rules out Functions, so EncodeField cannot be reached from a request even though
        ' it is private. For example, Type=EncodeField finds the method but exits here.
        If action Is Nothing OrElse Not action.IsPrivate OrElse action.ReturnType IsNot GetType(Void) Then Exit Sub
        ' The field is set on every request that names a valid action, and always before that
        ' action is invoked.
        decimalformate = New InsuranceBLL().FormatDecimal()
        ' Each parameter is looked up by name through HttpRequest's indexer, which checks the
        ' query string, form, cookies and server variables. For example,
        ' Type=ReimbursementStatus&fdte=x gives args {"x", ""}. For INS_DASHBOARD with no Fdate,
        ' the Optional default "" is used. Values stay strings, which fits because every action
        ' parameter here is a String.
        Dim args = action.GetParameters().Select(Function(p) If(Request(p.Name), If(p.IsOptional, p.DefaultValue, ""))).ToArray()
        ' Invoke wraps any exception thrown inside the action in a TargetInvocationException. The
        ' actions here catch their own exceptions, so none normally reaches this point.
        action.Invoke(Me, args)
    End Sub

    ''' <summary>
    ''' The page answers with a fragment, so the script goes into it and the browser runs it when
    ''' it inserts the fragment.
    ''' </summary>
    Protected Sub RunScript(ByVal script As String, ByVal p2 As Boolean)
        ' The script text is written verbatim without encoding, so a caller must not pass text
        ' containing a closing script tag, or the block would end early in the browser.
        Response.Write("<script type='text/javascript'>" & script & "</script>")
    End Sub


    ''' <summary>
    ''' Writes a table of the rows that InsuranceBLL.GetReimbursementStatus returns for the date
    ''' range. ReimbursementStatus1, 2 and 3 repeat this body and differ only in the BLL method they
    ''' call and the eighth column heading. A layout change has to be made in all four to keep them
    ''' alike.
    ''' </summary>
    Private Sub ReimbursementStatus(ByVal fdte As String, ByVal tdte As String)
        Dim _GenFun As New GenFunction(), _ReimbursementStatusDt As New DataTable, _DtClaimStatus As New DataTable
        Dim _InsuranceBLL As New InsuranceBLL()
        Dim _SIno As Integer = 0, _SBilID As New StringBuilder
        Try
            Dim start As Date
            Dim ScuccessResult As New Object()
            ' A from-date that ConvertToDate rejects as dd/MM/yyyy is replaced by today. A
            ' rejected to-date is replaced by the from-date, so the range can collapse to a single
            ' day.
            If Not _GenFun.ConvertToDate(fdte, start, "dd/MM/yyyy") Then
                start = Date.Today
            End If
            Dim EndDate As Date
            If Not _GenFun.ConvertToDate(tdte, EndDate, "dd/MM/yyyy") Then
                EndDate = start
            End If
            Call _GenFun.ConvertToDate(fdte, start, "dd/MM/yyyy")
            Call _GenFun.ConvertToDate(tdte, EndDate, "dd/MM/yyyy")
            _ReimbursementStatusDt = _InsuranceBLL.GetReimbursementStatus(start, EndDate)

            ' The wrapper divs, their ids and the table id are the same in all four status
            ' actions; only the eighth heading changes between them.
            _SBilID.AppendLine("<div id='DivDashBoardOP' style='Height:85%;width:98%;margin-top: -1%' class='LGShadow LGBorder' >")
            _SBilID.AppendLine("   " & vbTab & "<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
            _SBilID.AppendLine("   " & vbTab & "<div id='DivEclaimUpload'   >")
            _SBilID.AppendLine("  <div style='overflow:auto;height: 539px;'>")
            _SBilID.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblHoldedDetails'>  ")
            _SBilID.AppendLine("     <tbody>")
            _SBilID.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);font-size:large'> ")
            _SBilID.AppendLine("        <td><b>SI#</b></td>  ")
            _SBilID.AppendLine("        <td><b>Reimbursement No</b></td>")
            _SBilID.AppendLine("        <td><b>Reimbursement date</b></td>")
            _SBilID.AppendLine("        <td><b>Patient No</b></td>")
            _SBilID.AppendLine("        <td><b>Patient Name</b></td>")
            _SBilID.AppendLine("        <td><b>Bill No</b></td>")
            _SBilID.AppendLine("        <td><b>Bill Date</b></td>")
            _SBilID.AppendLine("        <td><b>Receive Date</b></td>")
            _SBilID.AppendLine("        <td><b>Due Date</b></td>")
            _SBilID.AppendLine("      </tr>                ")

            ' Select() with no filter returns every row in table order. _SIno counts the rows, so
            ' it numbers the first column from 1 and afterwards also tells whether any row was
            ' found.
            For Each Row As DataRow In _ReimbursementStatusDt.Select()
                _SIno += 1
                _SBilID.AppendLine("<tr>")
                _SBilID.AppendLine("<td>" & _SIno & "</td>")
                ' Every field goes through EncodeField, so a patient name containing '<' or '&'
                ' appears as text rather than markup, and DBNull fields show as empty cells.
                _SBilID.AppendLine("<td>" & EncodeField(Row("RI_NO")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("RID_DATE")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("pt_no")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("ptc_ptname")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("billno")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("billdate")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("RID_RECVDDATE")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("RID_DUEDATE")) & "</td>")
                _SBilID.AppendLine("</tr>")
            Next
            ' With no rows, one message row follows the header so the table does not show only
            ' column titles.
            If _SIno = 0 Then
                _SBilID.AppendLine("<tr style='cursor:default'>")
                _SBilID.AppendLine("<td colspan='5' style='text-align:left'>No Data Found !</td>")
                _SBilID.AppendLine("</tr>")
            End If
            _SBilID.AppendLine("        </tbody></table>")
            _SBilID.AppendLine(" </div>")
            _SBilID.AppendLine(" </div>")
            _SBilID.AppendLine(" </div>")
            _SBilID.AppendLine(" </div>")

            ' The fragment is written only once it is fully built, so an exception during the
            ' query or the loop writes nothing and leaves only the log entry.
            Response.Write(_SBilID.ToString)
        Catch ex As Exception
            ' The log line records the method name and the raw URL, which includes the query
            ' string, so the failing action and its query-string arguments can be traced.
            _GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Same as ReimbursementStatus, but reads GetReimbursementStatus1 and heads the eighth column
    ''' "Check Date". The cell under that heading still comes from RID_RECVDDATE.
    ''' </summary>
    Private Sub ReimbursementStatus1(ByVal fdte As String, ByVal tdte As String)
        Dim _GenFun As New GenFunction(), _ReimbursementStatusDt As New DataTable, _DtClaimStatus As New DataTable
        Dim _InsuranceBLL As New InsuranceBLL()
        Dim _SIno As Integer = 0, _SBilID As New StringBuilder
        Try
            Dim start As Date
            Dim ScuccessResult As New Object()
            If Not _GenFun.ConvertToDate(fdte, start, "dd/MM/yyyy") Then
                start = Date.Today
            End If
            Dim EndDate As Date
            If Not _GenFun.ConvertToDate(tdte, EndDate, "dd/MM/yyyy") Then
                EndDate = start
            End If
            Call _GenFun.ConvertToDate(fdte, start, "dd/MM/yyyy")
            Call _GenFun.ConvertToDate(tdte, EndDate, "dd/MM/yyyy")
            _ReimbursementStatusDt = _InsuranceBLL.GetReimbursementStatus1(start, EndDate)

            _SBilID.AppendLine("<div id='DivDashBoardOP' style='Height:85%;width:98%;margin-top: -1%' class='LGShadow LGBorder' >")
            _SBilID.AppendLine("   " & vbTab & "<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
            _SBilID.AppendLine("   " & vbTab & "<div id='DivEclaimUpload'   >")
            _SBilID.AppendLine("  <div style='overflow:auto;height: 539px;'>")
            _SBilID.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblHoldedDetails'>  ")
            _SBilID.AppendLine("     <tbody>")
            _SBilID.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);font-size:large'> ")
            _SBilID.AppendLine("        <td><b>SI#</b></td>  ")
            _SBilID.AppendLine("        <td><b>Reimbursement No</b></td>")
            _SBilID.AppendLine("        <td><b>Reimbursement date</b></td>")
            _SBilID.AppendLine("        <td><b>Patient No</b></td>")
            _SBilID.AppendLine("        <td><b>Patient Name</b></td>")
            _SBilID.AppendLine("        <td><b>Bill No</b></td>")
            _SBilID.AppendLine("        <td><b>Bill Date</b></td>")
            _SBilID.AppendLine("        <td><b>Check Date</b></td>")
            _SBilID.AppendLine("        <td><b>Due Date</b></td>")
            _SBilID.AppendLine("      </tr>                ")

            For Each Row As DataRow In _ReimbursementStatusDt.Select()
                _SIno += 1
                _SBilID.AppendLine("<tr>")
                _SBilID.AppendLine("<td>" & _SIno & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("RI_NO")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("RID_DATE")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("pt_no")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("ptc_ptname")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("billno")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("billdate")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("RID_RECVDDATE")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("RID_DUEDATE")) & "</td>")
                _SBilID.AppendLine("</tr>")
            Next
            If _SIno = 0 Then
                _SBilID.AppendLine("<tr style='cursor:default'>")
                _SBilID.AppendLine("<td colspan='5' style='text-align:left'>No Data Found !</td>")
                _SBilID.AppendLine("</tr>")
            End If
            _SBilID.AppendLine("        </tbody></table>")
            _SBilID.AppendLine(" </div>")
            _SBilID.AppendLine(" </div>")
            _SBilID.AppendLine(" </div>")
            _SBilID.AppendLine(" </div>")

            Response.Write(_SBilID.ToString)
        Catch ex As Exception
            _GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Same as ReimbursementStatus, but reads GetReimbursementStatus2 and heads the eighth column
    ''' "Acknowledge Date". The cell under that heading still comes from RID_RECVDDATE.
    ''' </summary>
    Private Sub ReimbursementStatus2(ByVal fdte As String, ByVal tdte As String)
        Dim _GenFun As New GenFunction(), _ReimbursementStatusDt As New DataTable, _DtClaimStatus As New DataTable
        Dim _InsuranceBLL As New InsuranceBLL()
        Dim _SIno As Integer = 0, _SBilID As New StringBuilder
        Try
            Dim start As Date
            Dim ScuccessResult As New Object()
            If Not _GenFun.ConvertToDate(fdte, start, "dd/MM/yyyy") Then
                start = Date.Today
            End If
            Dim EndDate As Date
            If Not _GenFun.ConvertToDate(tdte, EndDate, "dd/MM/yyyy") Then
                EndDate = start
            End If
            Call _GenFun.ConvertToDate(fdte, start, "dd/MM/yyyy")
            Call _GenFun.ConvertToDate(tdte, EndDate, "dd/MM/yyyy")
            _ReimbursementStatusDt = _InsuranceBLL.GetReimbursementStatus2(start, EndDate)

            _SBilID.AppendLine("<div id='DivDashBoardOP' style='Height:85%;width:98%;margin-top: -1%' class='LGShadow LGBorder' >")
            _SBilID.AppendLine("   " & vbTab & "<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
            _SBilID.AppendLine("   " & vbTab & "<div id='DivEclaimUpload'   >")
            _SBilID.AppendLine("  <div style='overflow:auto;height: 539px;'>")
            _SBilID.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblHoldedDetails'>  ")
            _SBilID.AppendLine("     <tbody>")
            _SBilID.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);font-size:large'> ")
            _SBilID.AppendLine("        <td><b>SI#</b></td>  ")
            _SBilID.AppendLine("        <td><b>Reimbursement No</b></td>")
            _SBilID.AppendLine("        <td><b>Reimbursement date</b></td>")
            _SBilID.AppendLine("        <td><b>Patient No</b></td>")
            _SBilID.AppendLine("        <td><b>Patient Name</b></td>")
            _SBilID.AppendLine("        <td><b>Bill No</b></td>")
            _SBilID.AppendLine("        <td><b>Bill Date</b></td>")
            _SBilID.AppendLine("        <td><b>Acknowledge Date</b></td>")
            _SBilID.AppendLine("        <td><b>Due Date</b></td>")
            _SBilID.AppendLine("      </tr>                ")

            For Each Row As DataRow In _ReimbursementStatusDt.Select()
                _SIno += 1
                _SBilID.AppendLine("<tr>")
                _SBilID.AppendLine("<td>" & _SIno & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("RI_NO")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("RID_DATE")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("pt_no")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("ptc_ptname")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("billno")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("billdate")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("RID_RECVDDATE")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("RID_DUEDATE")) & "</td>")
                _SBilID.AppendLine("</tr>")
            Next
            If _SIno = 0 Then
                _SBilID.AppendLine("<tr style='cursor:default'>")
                _SBilID.AppendLine("<td colspan='5' style='text-align:left'>No Data Found !</td>")
                _SBilID.AppendLine("</tr>")
            End If
            _SBilID.AppendLine("        </tbody></table>")
            _SBilID.AppendLine(" </div>")
            _SBilID.AppendLine(" </div>")
            _SBilID.AppendLine(" </div>")
            _SBilID.AppendLine(" </div>")

            Response.Write(_SBilID.ToString)
        Catch ex As Exception
            _GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Same as ReimbursementStatus, but reads GetReimbursementStatus3 and heads the eighth column
    ''' "Return Date". The cell under that heading still comes from RID_RECVDDATE.
    ''' </summary>
    Private Sub ReimbursementStatus3(ByVal fdte As String, ByVal tdte As String)
        Dim _GenFun As New GenFunction(), _ReimbursementStatusDt As New DataTable, _DtClaimStatus As New DataTable
        Dim _InsuranceBLL As New InsuranceBLL()
        Dim _SIno As Integer = 0, _SBilID As New StringBuilder
        Try
            Dim start As Date
            Dim ScuccessResult As New Object()
            If Not _GenFun.ConvertToDate(fdte, start, "dd/MM/yyyy") Then
                start = Date.Today
            End If
            Dim EndDate As Date
            If Not _GenFun.ConvertToDate(tdte, EndDate, "dd/MM/yyyy") Then
                EndDate = start
            End If
            Call _GenFun.ConvertToDate(fdte, start, "dd/MM/yyyy")
            Call _GenFun.ConvertToDate(tdte, EndDate, "dd/MM/yyyy")
            _ReimbursementStatusDt = _InsuranceBLL.GetReimbursementStatus3(start, EndDate)

            _SBilID.AppendLine("<div id='DivDashBoardOP' style='Height:85%;width:98%;margin-top: -1%' class='LGShadow LGBorder' >")
            _SBilID.AppendLine("   " & vbTab & "<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
            _SBilID.AppendLine("   " & vbTab & "<div id='DivEclaimUpload'   >")
            _SBilID.AppendLine("  <div style='overflow:auto;height: 539px;'>")
            _SBilID.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblHoldedDetails'>  ")
            _SBilID.AppendLine("     <tbody>")
            _SBilID.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);font-size:large'> ")
            _SBilID.AppendLine("        <td><b>SI#</b></td>  ")
            _SBilID.AppendLine("        <td><b>Reimbursement No</b></td>")
            _SBilID.AppendLine("        <td><b>Reimbursement date</b></td>")
            _SBilID.AppendLine("        <td><b>Patient No</b></td>")
            _SBilID.AppendLine("        <td><b>Patient Name</b></td>")
            _SBilID.AppendLine("        <td><b>Bill No</b></td>")
            _SBilID.AppendLine("        <td><b>Bill Date</b></td>")
            _SBilID.AppendLine("        <td><b>Return Date</b></td>")
            _SBilID.AppendLine("        <td><b>Due Date</b></td>")
            _SBilID.AppendLine("      </tr>                ")

            For Each Row As DataRow In _ReimbursementStatusDt.Select()
                _SIno += 1
                _SBilID.AppendLine("<tr>")
                _SBilID.AppendLine("<td>" & _SIno & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("RI_NO")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("RID_DATE")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("pt_no")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("ptc_ptname")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("billno")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("billdate")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("RID_RECVDDATE")) & "</td>")
                _SBilID.AppendLine("<td>" & EncodeField(Row("RID_DUEDATE")) & "</td>")
                _SBilID.AppendLine("</tr>")
            Next
            If _SIno = 0 Then
                _SBilID.AppendLine("<tr style='cursor:default'>")
                _SBilID.AppendLine("<td colspan='5' style='text-align:left'>No Data Found !</td>")
                _SBilID.AppendLine("</tr>")
            End If
            _SBilID.AppendLine("        </tbody></table>")
            _SBilID.AppendLine(" </div>")
            _SBilID.AppendLine(" </div>")
            _SBilID.AppendLine(" </div>")
            _SBilID.AppendLine(" </div>")

            Response.Write(_SBilID.ToString)
        Catch ex As Exception
            _GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds the dashboard fragment: a chart element, inside a one-row table, that counts
    ''' procedure requests in the date range by INC_CLOSE status. Both dates are Optional, so
    ''' Page_Load passes "" when the request lacks them.
    ''' </summary>
    Private Sub INS_DASHBOARD(Optional ByVal Fdate As String = "", Optional ByVal Tdate As String = "")

        Dim _GenFun As New GenFunction(), _ProcedureRequestDt As New DataTable, _SurgeryRequestDt As New DataTable, _PreApprovalRequestDt As New DataTable
        Dim _InsuranceBLL As New InsuranceBLL()
        Dim StartDate As Date, EndDate As Date
        Dim StrBuild As New System.Text.StringBuilder

        Try
            ' Empty dates become today's date, formatted in the same dd/MM/yyyy pattern the
            ' parsers below expect. A request with neither date therefore covers today only.
            If Fdate = "" Then Fdate = Format(Date.Now, "dd/MM/yyyy")
            If Tdate = "" Then Tdate = Format(Date.Now, "dd/MM/yyyy")
            ' ParseExact throws on a from-date not in dd/MM/yyyy form, and the exception lands in
            ' the catch below with nothing written. The to-date goes through ConvertToDate
            ' instead, which reports failure rather than throwing.
            StartDate = Date.ParseExact(Fdate, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            Call _GenFun.ConvertToDate(Tdate, EndDate, "dd/MM/yyyy")

            ' A reversed range is thrown as an exception so it takes the same path as other
            ' failures: it is logged and no fragment is written.
            If StartDate > EndDate Then Throw New Exception("From Date cannot be greater than To Date")

            StrBuild.AppendLine(" <div id='div_Outer' style='background-color: #eaeaea;margin-right: 9%;position: absolute;top: 18%;left: 1%;right: 1%;'>")
            StrBuild.AppendLine("   <table>")
            StrBuild.AppendLine("       <tbody>")
            StrBuild.AppendLine("           <tr>")

            StrBuild.AppendLine("               <td style='width23%'>")
            ' Only the date range comes from the request; the other arguments are fixed at "ALL"
            ' or "".
            _ProcedureRequestDt = _InsuranceBLL.GetProcedureRequests(StartDate, EndDate, "ALL", "", "", "", "", "ALL", "ALL")
            StrBuild.AppendLine("<chart caption='Procedure Request' xAxisName='Status' ")
            StrBuild.AppendLine(" yAxisName='No.of Procedure Request' labelDisplay='Rotate' slantLabels='1'  >")
            Dim PendingRows() As DataRow, SentRows() As DataRow, CompletedRows() As DataRow
            ' Each status is counted by filtering on INC_CLOSE: N is Pending, S is Sent and Y is
            ' Completed. Rows with any other value fall in no bar. For example, rows N, N, S, Y, X
            ' give Pending 2, Sent 1 and Completed 1.
            PendingRows = _ProcedureRequestDt.Select("INC_CLOSE='N'")
            ' Every set element is written in both branches, so the chart always has all three
            ' labels even when a status has no rows.
            If PendingRows.Length > 0 Then
                StrBuild.AppendLine("<set label='Pending' value='" & PendingRows.Length & "' link='http://fusioncharts.com' />")
            Else
                StrBuild.AppendLine("<set label='Pending' value='0' link='http://fusioncharts.com' />")
            End If
            SentRows = _ProcedureRequestDt.Select("INC_CLOSE='S'")
            If SentRows.Length > 0 Then
                StrBuild.AppendLine("<set label='Sent' value='" & SentRows.Length & "' link='http://fusioncharts.com' />")
            Else
                StrBuild.AppendLine("<set label='Sent' value='0' link='http://fusioncharts.com' />")
            End If
            CompletedRows = _ProcedureRequestDt.Select("INC_CLOSE='Y'")
            If CompletedRows.Length > 0 Then
                StrBuild.AppendLine("<set label='Completed' value='" & CompletedRows.Length & "' link='http://fusioncharts.com' />")
            Else
                StrBuild.AppendLine("<set label='Completed' value='0' link='http://fusioncharts.com' />")
            End If
            ' Only the first cell holds a chart; the second and third cells are written empty.
            StrBuild.AppendLine("</chart> ")
            StrBuild.AppendLine("               </td>")

            StrBuild.AppendLine("               <td style='width23%'>")
            StrBuild.AppendLine("               </td>")

            StrBuild.AppendLine("               <td style='width23%'>")
            StrBuild.AppendLine("               </td>")
            StrBuild.AppendLine("           </tr>")
            StrBuild.AppendLine("       </tbody>")
            StrBuild.AppendLine("   </table>")
            StrBuild.AppendLine("</div>")
            _SurgeryRequestDt = _InsuranceBLL.GetSurgeryRequests("ALL", "", "", "", "", StartDate, EndDate, "", "")

            _PreApprovalRequestDt = _InsuranceBLL.GetPreapprovalRequestList(StartDate, EndDate, "ALL", "", "", "")
            ' The fragment is written only at the end, so any failure above, including a bad or
            ' reversed date, leaves the response without it.
            Response.Write(StrBuild.ToString)


        Catch ex As Exception
            _GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Every database field passes through here before it goes into the HTML. '"" &amp; value'
    ''' turns Nothing and DBNull into an empty string and turns other values into text by VB's
    ''' concatenation rules. HtmlEncode then escapes &lt;, &gt;, &amp; and quotes.
    ''' </summary>
    Private Function EncodeField(ByVal value As Object) As String
        Return System.Web.HttpUtility.HtmlEncode("" & value)
    End Function

End Class
