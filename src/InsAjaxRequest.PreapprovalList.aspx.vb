' Answers AJAX calls on a page by writing HTML fragments straight into the response, with no page
' markup. Each Sub asks InsuranceBLL for a DataTable, builds the markup in a StringBuilder and
' sends it with one Response.Write as its last step. If any step throws, the Sub logs through
' GenFunction and the response gets nothing. The pre-approval list renders a 24-column table with
' formatted amounts and attachment links; the insurance and policy Subs render checkbox tables
' that carry codes in data-insCode. The TPA and doctor Subs render suggestion lists whose anchors
' call client functions with arguments escaped by JsArgument.
Imports System
Imports System.Data
Imports System.Configuration
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebParts
Imports System.Web.UI.HtmlControls
Imports System.Web.Script.Services
Imports System.Web.Services
Imports System.Text
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Domain.HospitalBLLTableAdapters
Imports Cylaza.Mediware.CAS.Domain.SecurityBLLTableAdapters
Imports System.Reflection

Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Format pattern applied to the six amount columns of the pre-approval table; all amounts in a
    ''' row share this one pattern.
    ''' </summary>
    Dim decimalformate As String
    
#Region "PreApproval request"

    ''' <summary>
    ''' Note the parameter order: tdate, the end of the range, comes before fdate, the start. ptno
    ''' defaults to empty, and the BLL receives it unchanged. The header row has 24 columns and each
    ''' data row writes exactly 24 cells in the same order, so any added column needs both a th and
    ''' a td.
    ''' </summary>
    Private Sub INS_PREAPPROVAL(ByVal tdate As String, ByVal fdate As String, ByVal status As String, ByVal insurance As String, ByVal tpa As String, Optional ByVal ptno As String = "")
        Dim tFromDate, tToDate As DateTime
        Dim objGenFun As New GenFunction
        Dim objInsBLL = New Cylaza.Mediware.CAS.Domain.InsuranceBLL
        Dim dt = New DataTable()
        Try
            Dim strBuild As New StringBuilder
            ' Both dates are parsed with the day-first dd/MM/yyyy pattern, so "05/03/2024" is read
            ' as 5 March. The parsed DateTime values, not the raw strings, reach the list query
            ' and the attachment lookup.
            objGenFun.ConvertToDate(fdate, tFromDate, "dd/MM/yyyy")
            objGenFun.ConvertToDate(tdate, tToDate, "dd/MM/yyyy")

            dt = objInsBLL.GetPreapprovalRequestList(tFromDate, tToDate, status, insurance, tpa, ptno)
            ' rcnt is not changed in this method, so it stays 0 and every row takes the attachment
            ' branch below.
            Dim rcnt As Integer = 0
            strBuild.AppendLine("<div id='DivDashBoardOP' class='LGShadow' style='width: 100%;' >")
            strBuild.AppendLine("   	<div id='DivOutPatListPending'>")

            strBuild.AppendLine(" <table  id='TblPreApprovalList' width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable'  >")
            strBuild.AppendLine("    <thead>")
            strBuild.AppendLine("       <tr>")
            strBuild.AppendLine("           <th>Sl#</th>")
            strBuild.AppendLine("           <th>Patient ID</th>")
            strBuild.AppendLine("           <th>Patient Name</th>")
            strBuild.AppendLine("           <th>TPA</th>")
            strBuild.AppendLine("           <th>Insurance</th>")
            strBuild.AppendLine("           <th>Policy</th>")
            strBuild.AppendLine("           <th>Policy/Card No.&nbsp</th>")
            strBuild.AppendLine("           <th>Days</th>")
            strBuild.AppendLine("           <th>Bed No</th>")
            strBuild.AppendLine("           <th>Req.Date</th>")
            strBuild.AppendLine("           <th style='text-align:right;'>Req.Amt</th>")
            strBuild.AppendLine("           <th>Appr.Date</th>")
            strBuild.AppendLine("           <th>Appr.Code</th>")
            strBuild.AppendLine("           <th style='text-align:right;padding-right:1%;'>Appr.Amt</th>")
            strBuild.AppendLine("           <th>Status</th>")
            strBuild.AppendLine("           <th>Ext.Status</th>")
            strBuild.AppendLine("           <th>Ext.Days</th>")
            strBuild.AppendLine("           <th>Ext.Date</th>")
            strBuild.AppendLine("           <th style='text-align:right;'>Ext.Amt</th>")
            strBuild.AppendLine("           <th>Ext.Appr.Date</th>")
            strBuild.AppendLine("           <th>Ext.Appr.Code</th>")
            strBuild.AppendLine("           <th style='text-align:right;padding-right:1%;'>Ext.Appr.Amt</th>")
            strBuild.AppendLine("           <th>Remarks</th>")
            strBuild.AppendLine("           <th>Attachment File</th>")
            strBuild.AppendLine("       </tr>")
            strBuild.AppendLine("    </thead>")
            strBuild.AppendLine("    <tbody>")
            ' With no rows the table still renders, with headers and an empty tbody.
            If dt.Rows.Count > 0 Then

                For count As Integer = 0 To dt.Rows.Count - 1 Step 1

                    ' The comparison is exact and case-sensitive, so only rows whose extension
                    ' status is literally "Extended" get the yellow background.
                    If dt.Rows(count).Item("exstatus").ToString = "Extended" Then
                        strBuild.AppendLine("       <tr style='background-color:lightyellow;'>")
                    Else
                        strBuild.AppendLine("       <tr>")
                    End If
                    strBuild.AppendLine("           <td>" & count + 1 & "</td>")
                    ' Every text cell is proper-cased before it is HTML-encoded, so "JOHN SMITH"
                    ' shows as "John Smith". Codes are changed too, for example "AB12X" becomes
                    ' "Ab12x". The truncated cells repeat the same encoded text in the title
                    ' attribute, so the full value shows on hover.
                    strBuild.AppendLine("           <td>" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("patientno").ToString, VbStrConv.ProperCase)) & "</td>")
                    strBuild.AppendLine("           <td style='text-overflow: ellipsis;max-width: 70px;' title='" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("patientname").ToString, VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("patientname").ToString, VbStrConv.ProperCase)) & "</td>")
                    strBuild.AppendLine("           <td style='text-overflow: ellipsis;max-width: 70px;' title='" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("tpa").ToString, VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("tpa").ToString, VbStrConv.ProperCase)) & "</td>")
                    strBuild.AppendLine("           <td style='text-overflow: ellipsis;max-width: 70px;' title='" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("insurance").ToString, VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("insurance").ToString, VbStrConv.ProperCase)) & "</td>")
                    strBuild.AppendLine("           <td style='text-overflow: ellipsis;max-width: 70px;' title='" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("PolicyName").ToString, VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("PolicyName").ToString, VbStrConv.ProperCase)) & "</td>")

                    strBuild.AppendLine("           <td style='text-overflow: ellipsis;max-width: 70px;' title='" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("PolicyNo").ToString, VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("PolicyNo").ToString, VbStrConv.ProperCase)) & "</td>")
                    strBuild.AppendLine("           <td>" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("Days").ToString, VbStrConv.ProperCase)) & "</td>")
                    strBuild.AppendLine("           <td>" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("BedNo").ToString, VbStrConv.ProperCase)) & "</td>")
                    strBuild.AppendLine("           <td>" & HttpUtility.HtmlEncode(dt.Rows(count).Item("ReqDate").ToString) & " </td>")
                    ' Val reads leading numeric characters only. An empty or DBNull value gives ""
                    ' and therefore 0. "1250.5" gives 1250.5, but "1,250" stops at the comma and
                    ' gives 1. The result is then formatted with decimalformate. Amounts are not
                    ' HTML-encoded because the formatted number is built only from the parsed
                    ' value.
                    strBuild.AppendLine("           <td style='text-align:right;' >" & Format(Val(dt.Rows(count).Item("PreReqAmt").ToString), decimalformate) & "</td>")
                    strBuild.AppendLine("           <td>" & HttpUtility.HtmlEncode(dt.Rows(count).Item("ApprDate").ToString) & " </td>")
                    strBuild.AppendLine("           <td>" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("Approvalcode").ToString, VbStrConv.ProperCase)) & "</td>")
                    strBuild.AppendLine("           <td style='text-align:right;padding-right:1%;' >" & Format(Val(dt.Rows(count).Item("ApprovdAmt").ToString), decimalformate) & "</td>")
                    strBuild.AppendLine("           <td style='text-overflow: ellipsis;max-width: 70px;' title='" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("status").ToString, VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("status").ToString, VbStrConv.ProperCase)) & "</td>")
                    strBuild.AppendLine("           <td>" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("Exstatus").ToString, VbStrConv.ProperCase)) & "</td>")
                    strBuild.AppendLine("           <td>" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("ExDays").ToString, VbStrConv.ProperCase)) & "</td>")
                    strBuild.AppendLine("           <td>" & HttpUtility.HtmlEncode(dt.Rows(count).Item("ExReqDate").ToString) & " </td>")
                    strBuild.AppendLine("           <td style='text-align:right;' >" & Format(Val(dt.Rows(count).Item("ExPreReqAmt").ToString), decimalformate) & "</td>")
                    strBuild.AppendLine("           <td>" & HttpUtility.HtmlEncode(dt.Rows(count).Item("ExApprDate").ToString) & " </td>")
                    strBuild.AppendLine("           <td>" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("ExApprovalcode").ToString, VbStrConv.ProperCase)) & "</td>")
                    strBuild.AppendLine("           <td style='text-align:right;padding-right:1%;' >" & Format(Val(dt.Rows(count).Item("ExApprovdAmt").ToString), decimalformate) & "</td>")
                    strBuild.AppendLine("           <td style='text-overflow: ellipsis;max-width: 100px;' title='" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("Remarks").ToString, VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(StrConv(dt.Rows(count).Item("Remarks").ToString, VbStrConv.ProperCase)) & "</td>")
                    ' Every row runs this branch, so the web path and the attachment list are
                    ' queried once per row.
                    If rcnt = 0 Then
                        Dim objAttachBLL As New Cylaza.Mediware.CAS.Domain.InsuranceBLL
                        Dim dtWebLink = objAttachBLL.Getweblink()
                        Dim oDt As New DataTable
                        Dim HURL As String
                        ' Only the first cell of the first row is read. A null value raises the
                        ' explicit error. An empty result table makes Rows(0) throw instead. In
                        ' both cases the Catch logs the error and the whole response is dropped.
                        If IsDBNull(dtWebLink.Rows(0).Item(0)) Then
                            Throw New Exception("Field HOC_WEB_IMAGEPATH in hospital table is empty")
                        Else
                            HURL = dtWebLink.Rows(0).Item(0).ToString
                        End If

                        ' Attachments are looked up by the row's trimmed slno together with the
                        ' same date range and the "Preapproval" type. Each attachment row with a
                        ' non-null IDC_FILEPATH becomes one icon link in the single attachment
                        ' cell.
                        oDt = objAttachBLL.GetApproveFile_detl(Trim(dt.Rows(count).Item("slno")), tFromDate, tToDate, "Preapproval")
                        strBuild.AppendLine("<td style='width:5%;'>")

                        If oDt.Rows.Count > 0 Then
                            For icount As Integer = 0 To oDt.Rows.Count - 1 Step 1
                                If Not IsDBNull(oDt.Rows(icount).Item("IDC_FILEPATH")) Then
                                    ' The folder segment depends on the PatientFileFolder setting.
                                    ' If the key is missing, "PatientDocs/" is used. If the value
                                    ' is empty, no folder segment is added. Otherwise the value is
                                    ' used with a trailing "/" appended.
                                    Dim strFileFolder As String = System.Configuration.ConfigurationManager.AppSettings("PatientFileFolder")
                                    If IsNothing(strFileFolder) Then
                                        strFileFolder = "PatientDocs/"
                                    ElseIf String.IsNullOrEmpty(strFileFolder) Then
                                        strFileFolder = ""
                                    Else
                                        strFileFolder = strFileFolder & "/"
                                    End If
                                    ' Example: base H, setting "Docs", patient "P1" and file
                                    ' "a.pdf" give H/Docs/P1/PreApprovalRequest/a.pdf. The patient
                                    ' number comes from the raw column, not the proper-cased
                                    ' display text, so the path keeps its original case.
                                    Dim strFileUrl As String = HURL & "/" & strFileFolder & "" & dt.Rows(count).Item("patientno").ToString & "/PreApprovalRequest/" & oDt.Rows(icount).Item("IDC_FILEPATH").ToString
                                    ' The URL and the file name are HTML-encoded because they sit
                                    ' inside single-quoted attributes. The file name becomes the
                                    ' icon tooltip.
                                    strBuild.AppendLine("<a id='_a_claim' runat='server' href='" & HttpUtility.HtmlEncode(strFileUrl) & "' target='_blank'><img src='../img/attach_grey.png' title='" & HttpUtility.HtmlEncode(oDt.Rows(icount).Item("IDC_FILEPATH").ToString) & "' style='width:20px'></a>")
                                End If
                            Next
                        End If
                        strBuild.AppendLine("</td>")
                    Else
                        strBuild.AppendLine("      <td style='width:5%;'></td>")
                    End If

                    strBuild.AppendLine("       </tr>")
                Next
            End If
          
            strBuild.AppendLine("    </tbody>")

            strBuild.AppendLine(" </table>")

            strBuild.AppendLine("</div>")
            strBuild.AppendLine("</div>")

            ' The fragment is written only after the whole table has been built, so a failure
            ' midway leaves the client with no partial markup.
            Response.Write(strBuild.ToString())
        Catch ex As Exception
            ' The log line records the method name, the message and the raw request URL. Nothing
            ' is rethrown, so the caller sees an empty but successful response.
            objGenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region
#Region "Insurance Tab"

    ''' <summary>
    ''' The three trailing empty strings are passed to the BLL as-is, so the only filter here is the
    ''' TPA code.
    ''' </summary>
    Private Sub INS_GetInsuranceAsTable(ByVal TPACode As String)
        Dim objGenFun As New GenFunction
        Dim objInsBLL As New InsuranceBLL
        Dim dt = New DataTable()
        Try
            Dim ipCode As String
            Dim count As Integer = 0
            Dim selectClass As String = ""
            Dim strBuild As New StringBuilder
            dt = objInsBLL.GetInsuranceList(TPACode, "", "", "")
            strBuild.AppendLine("<div id='DivDashBoardIP' class='LGShadow' >")
            strBuild.AppendLine("   <h1>Insurance Companies</h1>")
            strBuild.AppendLine("   	<div id='DivInPatListPending' style='width: 100%;'>")
            strBuild.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblIpList' >")
            strBuild.AppendLine("    <thead>")
            strBuild.AppendLine("      <tr>")
            strBuild.AppendLine("        <th><input type='checkbox' class='inschecAll'></th>")
            strBuild.AppendLine("        <th>Insurance Name</th>")
            strBuild.AppendLine("        <th></th>")
            strBuild.AppendLine("      </tr>")
            strBuild.AppendLine("     </thead>")
            strBuild.AppendLine("     <tbody >")
            count = 0
            ' count tracks whether any row was written; dt.Rows.Count would answer the same
            ' question.
            For Each row As DataRow In dt.Rows
                count = count + 1
                strBuild.AppendLine("<tr>")
                strBuild.AppendLine("<td><input type='checkbox' class='chk'></td>")
                strBuild.AppendLine("<td>" & HttpUtility.HtmlEncode(row("NAME").ToString) & "</td>")
                ' The insurance code travels in a data-insCode attribute on a hidden image with
                ' class PLink, and client script reads it from there. The code is HTML-encoded
                ' because the attribute is single-quoted.
                Dim InsCode As String = "data-insCode='" & HttpUtility.HtmlEncode(row("CODE").ToString) & "' "
                strBuild.AppendLine("<td  ><img src='../Img/Clear.png' style='display:none' class='PLink' " & InsCode & "></td>")
                strBuild.AppendLine("</tr>")
            Next
            ' When the list is empty, one placeholder row is written so the tbody is never empty.
            If count = 0 Then
                strBuild.AppendLine("<tr>")
                strBuild.AppendLine("<td colspan='14' style='text-align:center'>No Insurace companies !</td>")
                strBuild.AppendLine("</tr>")
            End If

            strBuild.AppendLine("        </tbody></table>")
            strBuild.AppendLine("    </div>")
            strBuild.AppendLine(" </div>")

            ' Same single-write pattern as the pre-approval list: a failure writes nothing.
            Response.Write(strBuild.ToString)

        Catch ex As Exception
            Dim objGenFunction As New GenFunction
            objGenFunction.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Produces the same markup, ids and classes as the insurance table, so the same client script
    ''' can drive both. Only the heading and the source columns differ.
    ''' </summary>
    Private Sub INS_GetPolicyAsTable(ByVal InsCode As String, ByVal TpaCode As String)
        Dim objGenFun As New GenFunction
        Dim objInsBLL As New InsuranceBLL
        Dim dt = New DataTable()
        Try
            Dim ipCode As String
            Dim count As Integer = 0
            Dim selectClass As String = ""
            ' Policies are filtered by both the insurance code and the TPA code; the remaining two
            ' arguments are empty strings.
            dt = objInsBLL.GetPolicy(InsCode, TpaCode, "", "")
            Dim strBuild As New StringBuilder
            strBuild.AppendLine("<div id='DivDashBoardIP' class='LGShadow' >")
            strBuild.AppendLine("   <h1>Insurance Policy</h1>")
            strBuild.AppendLine("   	<div id='DivInPatListPending' style='width: 100%;'>")
            strBuild.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblIpList' >")
            strBuild.AppendLine("    <thead>")
            strBuild.AppendLine("      <tr>")
            strBuild.AppendLine("        <th><input type='checkbox' class='inschecAll'></th>")
            strBuild.AppendLine("        <th>Policy Name</th>")
            strBuild.AppendLine("        <th></th>")
            strBuild.AppendLine("      </tr>")
            strBuild.AppendLine("     </thead>")
            strBuild.AppendLine("     <tbody >")
            count = 0
            For Each row As DataRow In dt.Rows
                count = count + 1
                strBuild.AppendLine("<tr>")
                strBuild.AppendLine("<td><input type='checkbox' class='chk'></td>")
                strBuild.AppendLine("<td>" & HttpUtility.HtmlEncode(row("POC_NAME").ToString) & "</td>")
                ' The policy code PO_CODE is placed in data-insCode, the same attribute name the
                ' insurance table uses.
                Dim strInsCode As String = "data-insCode='" & HttpUtility.HtmlEncode(row("PO_CODE").ToString) & "' "
                strBuild.AppendLine("<td  ><img src='../Img/Clear.png' style='display:none' class='PLink' " & strInsCode & "></td>")
                strBuild.AppendLine("</tr>")
            Next
            If count = 0 Then
                strBuild.AppendLine("<tr>")
                strBuild.AppendLine("<td colspan='14' style='text-align:center'>No Insurace companies !</td>")
                strBuild.AppendLine("</tr>")
            End If

            strBuild.AppendLine("        </tbody></table>")
            strBuild.AppendLine("    </div>")
            strBuild.AppendLine(" </div>")

            Response.Write(strBuild.ToString)

        Catch ex As Exception
            Dim objGenFunction As New GenFunction
            objGenFunction.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Builds a suggestion list of TPAs matching the typed word. Clicking an entry calls InsertTPA
    ''' with the name and CODE.
    ''' </summary>
    Private Sub FB_GetTPAList(ByVal sWord As String)

        Dim objInsBLL = New InsuranceBLL
        Dim dt = New DataTable
        Dim sbr = New StringBuilder
        Try
            ' The word is upper-cased and single quotes are doubled before the lookup, so "o'neil"
            ' is sent as "O''NEIL". Display highlighting below uses the original sWord.
            dt = objInsBLL.GetTPA(sWord.ToUpper.Replace("'", "''"))

            ' The opening Ul depends on the total row count, but the loop lists only TYPE 'T'
            ' rows. If rows exist but none has type 'T', an empty list is written.
            If dt.Rows.Count > 0 And Not IsNothing(dt) Then
                sbr.AppendLine("<Ul>")
            End If
            ' DataTable.Select filters in memory. TYPE is bracketed in the expression, and rows of
            ' any other type are skipped.
            For Each row As DataRow In dt.Select("[TYPE]='T'")
                sbr.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertTPA('" + JsArgument(row("NAME")) & "','" & JsArgument(row("CODE")) & "');"">" & HighlightWord(row("NAME").ToString(), sWord) & "</a></li>")
            Next


            ' Mirrors the opening condition, so the Ul tags stay paired.
            If dt.Rows.Count > 0 Then
                sbr.AppendLine("</Ul>")
            End If

            ' With no matches the response body is empty, which the client can treat as "no
            ' suggestions".
            Response.Write(sbr.ToString)
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Suggests doctors for a typed word and a speciality, limited by the HoCode held in session
    ''' state.
    ''' </summary>
    Private Sub INS_GetDoctor(ByVal sWord As String, ByVal spe As String)


        Dim objGenFun As New GenFunction
        Dim objBLL As New InsuranceBLL
        Dim Dt = New DataTable()

      
        Try


            ' Unlike the TPA lookups, sWord is passed without upper-casing or quote doubling.
            Dt = objBLL.GetDoctors(sWord, spe, Session("HoCode"))
            Dim sbr = New Text.StringBuilder


            If Dt.Rows.Count > 0 Then
                sbr.AppendLine("<Ul>")
            End If

            For Each row As DataRow In Dt.Rows
                ' This anchor puts the call in a javascript: href rather than an onclick
                ' attribute. For such URLs the browser percent-decodes the text before it runs the
                ' script, which is why JsArgument escapes "%".
                sbr.AppendLine("<li><a href=""javascript:InsertDoctor('" & JsArgument(row("DOCNAME")) & "','" & JsArgument(row("DOCODE")) & "');"">" & HighlightWord(row("DOCNAME").ToString(), sWord) & "</a></li>")
            Next


            If Dt.Rows.Count > 0 Then
                sbr.AppendLine("</Ul>")
            End If
            Response.Write(sbr.ToString)

        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as FB_GetTPAList, but each entry passes the PAYER column instead of CODE, and
    ''' calls InsertTPAPayer.
    ''' </summary>
    Private Sub FB_GetTPAListPayer(ByVal sWord As String)

        Dim objInsBLL = New InsuranceBLL
        Dim dt = New DataTable
        Dim sbr = New StringBuilder
        Try
            dt = objInsBLL.GetTPA(sWord.ToUpper.Replace("'", "''"))

            If dt.Rows.Count > 0 And Not IsNothing(dt) Then
                sbr.AppendLine("<Ul>")
            End If
            For Each row As DataRow In dt.Select("[TYPE]='T'")
                ' Only the second argument and the client function differ from the TPA list. The
                ' name is still escaped through JsArgument and highlighted against the unmodified
                ' sWord.
                sbr.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertTPAPayer('" + JsArgument(row("NAME")) & "','" & JsArgument(row("PAYER")) & "');"">" & HighlightWord(row("NAME").ToString(), sWord) & "</a></li>")
            Next


            If dt.Rows.Count > 0 Then
                sbr.AppendLine("</Ul>")
            End If

            Response.Write(sbr.ToString)
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Makes a value safe to place inside a single-quoted JavaScript string that itself sits in an
    ''' HTML attribute. Convert.ToString turns DBNull or Nothing into "".
    ''' </summary>
    Private Shared Function JsArgument(ByVal value As Object) As String
        Return HttpUtility.HtmlEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(value)).Replace("%", "\u0025"))
    End Function

End Class
