' Serves autocomplete fragments for the insurance AJAX page: each lookup method sends the typed
' word to InsuranceBLL, then writes an HTML list of clickable items straight to the Response. Each
' item calls a client-side script function such as InsertCatCode, FillRelation or FillPatient with
' values from its row, passed through JsArg so they stay valid quoted script arguments inside an
' onclick attribute. HighlightMatch builds the visible label and wraps each occurrence of the
' search word in a red span. Most lookups write a red empty-result entry when no rows come back,
' and errors are either logged or written out as the exception message.
Imports Cylaza.Mediware.CAS.Domain
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports System.IO
Imports System.Data
Imports System.Web
Imports System.Web.UI

Partial Class InsAjaxRequest
    Inherits System.Web.UI.Page

    Private Sub INSGetCatCode(ByVal sWord As String)
        Dim ibl As New InsuranceBLL
        Dim dtCat As New DataTable
        Dim sb As New System.Text.StringBuilder
        Try

            ' The filter is a SQL fragment. Both the column and the word are upper-cased, so the
            ' contains match ignores case, and single quotes are doubled so the word stays inside
            ' its literal; for example, O'Neil becomes '%O''NEIL%'.
            dtCat = ibl.RejectionCategoryofBillsettlement("D", "S", "Upper(Rjc_Code)  LIKE '%" & sWord.ToUpper.Replace("'", "''") & "%' ")
            ' Unlike the other lookups, this one writes no empty-result entry, so zero rows
            ' produce an empty response.
            If dtCat.Rows.Count > 0 And Not IsNothing(dtCat) Then
                sb.AppendLine("<Ul>")
            End If
            For Each row As DataRow In dtCat.Rows
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertCatCode('" + JsArg(row("Code")) & "','" & JsArg(row("Description")) & "');"">" & HighlightMatch(row("Code").ToString, sWord) + "</a></li>")
            Next
            If dtCat.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)

        Catch ex As Exception
            Dim genfun As New GenFunction
            ' Failures are only logged here, so the client receives nothing rather than the
            ' exception message.
            genfun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " & HttpContext.Current.Request.RawUrl & "", ex)
        End Try


    End Sub
    Private Sub IT_GetRelation(ByVal sword As String)

        Dim ibl As New InsuranceBLL
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Try

            dt = ibl.GetRelation(sword)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    ' FillRelation receives the description first and then the code, and the
                    ' description is the label that is shown and highlighted.
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:FillRelation('" & JsArg(dr("REC_DESC")) & "','" & JsArg(dr("RE_CODE")) & "'  );"">" & HighlightMatch(dr("REC_DESC").ToString(), sword) + "</a></li>")
                Next
                sb.AppendLine("</Ul>")

            Else
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><a><span style='color:red'>No Items Found </span></a><li>")
                sb.AppendLine("</Ul>")

            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            ' On failure the exception message is written instead of a list, so the client shows
            ' that text where the results would be.
            Response.Write(ex.Message)
        End Try


    End Sub
    Private Sub GetSpeciality(ByVal sword As String)

        Dim ibl As New InsuranceBLL
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Try

            dt = ibl.GetSpeciality(sword)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    ' InsertSpeciality receives the description and then the code; only the
                    ' description is visible in the list.
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertSpeciality('" & JsArg(dr("Descr")) & "','" & JsArg(dr("code")) & "'  );"">" & HighlightMatch(dr("Descr").ToString(), sword) + "</a></li>")
                Next
                sb.AppendLine("</Ul>")

            Else
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><a><span style='color:red'>No Items Found </span></a><li>")
                sb.AppendLine("</Ul>")

            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Response.Write(ex.Message)
        End Try
    End Sub
    Private Sub IT_GetPatient(ByVal sword As String)

        Dim ibl As New InsuranceBLL
        Dim genfun As New GenFunction
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Try
            dt = ibl.GetPatient(sword)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    Dim sDobFrom As String = ""
                    ' A DBNull birth date becomes an empty string, which skips the parsing below
                    ' and reaches FillPatient as ''.
                    sDobFrom = If(IsDBNull(dr("PTD_DOB")), "", dr("PTD_DOB").ToString())
                    Dim dDobFrom As DateTime
                    If sDobFrom.Trim.Length > 0 Then
                        ' When ConvertToDate succeeds, the date is written again as dd/MM/yyyy
                        ' with the invariant culture, so its separators don't follow the server
                        ' culture. On failure, the raw database string is passed on unchanged.
                        If genfun.ConvertToDate(sDobFrom, dDobFrom, "dd/MM/yyyy ") Then
                            sDobFrom = dDobFrom.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                        End If
                    End If
                    ' The label shows the highlighted patient number followed by the HTML-encoded
                    ' name in italics. FillPatient receives the name, number, sex code and birth
                    ' date, in that order.
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:FillPatient('" & JsArg(dr("PTC_PTNAME")) & "','" & JsArg(dr("PT_NO")) & "','" & JsArg(dr("PTC_SEX")) & "','" & JsArg(sDobFrom) & "');"">" & HighlightMatch(dr("PT_NO").ToString(), sword) + "<i style=" & """padding-left:10px;""" & "> " + HttpUtility.HtmlEncode(dr("PTC_PTNAME").ToString) + "</i></a></li>")
                Next
                sb.AppendLine("</Ul>")

            Else
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><a><span style='color:red'>No Items Found </span></a><li>")
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Response.Write(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' JavaScript-encodes first, so quotes and backslashes can't end the single-quoted script
    ''' literal, and then HTML-attribute-encodes, because the browser HTML-decodes the onclick value
    ''' before running it. Reversing the order would leave the result encoded wrongly for one of the
    ''' two layers. Nothing and DBNull both come out as an empty string.
    ''' </summary>
    Private Function JsArg(ByVal value As Object) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(value)))
    End Function

    ''' <summary>
    ''' Walks the matches left to right: the text between the previous match end (iPos) and each
    ''' match is HTML-encoded, and then the red span is added. For example, 'Cardiology' with the
    ''' word 'card' matches at index 0 with length 4, giving an empty prefix, the span, iPos = 4 and
    ''' then the tail 'iology'.
    ''' </summary>
    Private Function HighlightMatch(ByVal sText As String, ByVal sWord As String) As String
        If String.IsNullOrEmpty(sWord) Then Return HttpUtility.HtmlEncode(sText)
        Dim sbOut As New System.Text.StringBuilder
        Dim iPos As Integer = 0
        ' Regex.Escape makes characters such as '.' or '(' in the typed word match literally, and
        ' the matching ignores case.
        For Each m As Match In Regex.Matches(sText, Regex.Escape(sWord), RegexOptions.IgnoreCase)
            sbOut.Append(HttpUtility.HtmlEncode(sText.Substring(iPos, m.Index - iPos)))
            ' The span holds sWord as typed rather than the matched slice, so the highlighted part
            ' takes the casing of the search word.
            sbOut.Append("<span style='color:red'>").Append(HttpUtility.HtmlEncode(sWord)).Append("</span>")
            iPos = m.Index + m.Length
        Next
        sbOut.Append(HttpUtility.HtmlEncode(sText.Substring(iPos)))
        Return sbOut.ToString
    End Function

    ''' <summary>
    ''' Maps a one-letter gender code to its label; any other code, including an empty one, yields
    ''' Other.
    ''' </summary>
    Private Function GetGender(ByVal GenderCode As String) As String
        Select Case GenderCode
            Case "M"
                Return "Male"
            Case "F"
                Return "Female"
            Case "T"
                Return "Transgender"
            Case "O"
                Return "Other"
            Case Else
                Return "Other"
        End Select
    End Function
    Private Sub GetDiscAuthority(Optional ByVal sFilterConditions As String = "")

        Dim ibl As New InsuranceBLL
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Try

            ' The same string serves as the filter passed to the data layer and as the highlight
            ' word. With the default empty value, HighlightMatch only HTML-encodes each
            ' description.
            dt = ibl.LoadDiscountAuthority(sFilterConditions)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertAuthority('" & JsArg(dr("DAC_DESC")) & "','" & JsArg(dr("DA_CODE")) & "'  );"">" & HighlightMatch(dr("DAC_DESC").ToString(), sFilterConditions) + "</a></li>")
                Next
                sb.AppendLine("</Ul>")

            Else
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><a><span style='color:red'>No list Found </span></a><li>")
                sb.AppendLine("</Ul>")

            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Response.Write(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors GetDiscAuthority for discount categories and calls InsertCategory with DCC_DESC and
    ''' then DC_CODE.
    ''' </summary>
    Private Sub GetDiscCategory(Optional ByVal sFilterConditions As String = "")

        Dim ibl As New InsuranceBLL
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Try
            dt = ibl.LoadDiscountCategory(sFilterConditions)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertCategory('" & JsArg(dr("DCC_DESC")) & "','" & JsArg(dr("DC_CODE")) & "'  );"">" & HighlightMatch(dr("DCC_DESC").ToString(), sFilterConditions) + "</a></li>")
                Next
                sb.AppendLine("</Ul>")

            Else
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><a><span style='color:red'>No list Found </span></a><li>")
                sb.AppendLine("</Ul>")

            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Response.Write(ex.Message)
        End Try
    End Sub
End Class
