Imports System.Text.RegularExpressions

Public Class PreapprovalTests

    ''' <summary>
    ''' Counts literal occurrences of text in body. Regex.Escape makes characters such as '.' and
    ''' '(' match only themselves, so the dot in "&gt;Ext. Query Submitted&lt;" cannot stand for any
    ''' character. Matches never overlap.
    ''' </summary>
    Private Shared Function Count(ByVal body As String, ByVal text As String) As Integer
        Return Regex.Matches(body, Regex.Escape(text)).Count
    End Function

    ''' <summary>
    ''' Each patient in the range must appear exactly twice, and a patient whose request falls
    ''' outside it must not appear at all. Searching for '&gt;name&lt;' counts the name only as cell
    ''' text, not inside attribute values.
    ''' </summary>
    <Fact>
    Public Sub PreApprovalListsTheRangeAndNothingOutsideIt()
        ' tdate comes first: the range is 01/03/2025 to 31/03/2025.
        Dim body = Ask("INS_PREAPPROVAL", "tdate=31/03/2025", "fdate=01/03/2025", "status=ALL", "insurance=", "tpa=")
        Assert.Equal(2, Count(body, ">Deepak Rao<"))
        Assert.Equal(2, Count(body, ">Fathima Beevi<"))
        Assert.Equal(2, Count(body, ">Gita Pillai<"))
        Assert.DoesNotContain("Hari Das", body)
        Assert.Contains(">Ext. Query Submitted<", body)
        Assert.Contains(">25000.00<", body)

        ' A range with no requests must still write the table shell, but no row numbered 1.
        Dim none = Ask("INS_PREAPPROVAL", "tdate=28/02/2025", "fdate=01/02/2025", "status=ALL", "insurance=", "tpa=")
        Assert.Contains("TblPreApprovalList", none)
        Assert.DoesNotContain("<td>1</td>", none)
    End Sub

    ''' <summary>
    ''' The status is written as "ALL", "All" and empty in different calls, and every form is
    ''' expected to leave the status unfiltered while another filter narrows the rows.
    ''' </summary>
    <Fact>
    Public Sub PreApprovalNarrowsByStatusInsuranceTpaAndPatient()
        ' Status A keeps only one of this patient's two rows, so the expected count drops from 2
        ' to 1.
        Dim byStatus = Ask("INS_PREAPPROVAL", "tdate=31/03/2025", "fdate=01/03/2025", "status=A", "insurance=", "tpa=")
        Assert.Equal(1, Count(byStatus, ">Fathima Beevi<"))
        Assert.DoesNotContain("Deepak Rao", byStatus)

        Dim byInsurance = Ask("INS_PREAPPROVAL", "tdate=31/03/2025", "fdate=01/03/2025", "status=All", "insurance=I01", "tpa=")
        Assert.Equal(2, Count(byInsurance, ">Deepak Rao<"))
        Assert.DoesNotContain("Gita Pillai", byInsurance)

        Dim byTpa = Ask("INS_PREAPPROVAL", "tdate=31/03/2025", "fdate=01/03/2025", "status=", "insurance=", "tpa=T02")
        Assert.Equal(2, Count(byTpa, ">Fathima Beevi<"))
        Assert.DoesNotContain("Deepak Rao", byTpa)

        ' The patient number is given here already padded to ten digits.
        Dim byPatient = Ask("INS_PREAPPROVAL", "tdate=31/03/2025", "fdate=01/03/2025", "status=ALL", "insurance=", "tpa=", "ptno=0000000503")
        Assert.Equal(2, Count(byPatient, ">Gita Pillai<"))
        Assert.DoesNotContain("Fathima Beevi", byPatient)
    End Sub

    <Fact>
    Public Sub PreApprovalMarksTheExtendedRowAndLinksTheAttachment()
        Dim body = Ask("INS_PREAPPROVAL", "tdate=31/03/2025", "fdate=01/03/2025", "status=ALL", "insurance=", "tpa=")
        Assert.Equal(1, Count(body, "lightyellow"))
        ' The highlighted row is cut from the first "lightyellow" up to the next "</tr>", so the
        ' assertions below see only that row's cells. If either marker is missing, IndexOf returns
        ' -1 and Substring throws, which fails the test.
        Dim yellowRow = body.Substring(body.IndexOf("lightyellow"))
        yellowRow = yellowRow.Substring(0, yellowRow.IndexOf("</tr>"))
        Assert.Contains(">Fathima Beevi<", yellowRow)
        Assert.Contains(">Ext9<", yellowRow)
        Assert.Contains(">4000.00<", yellowRow)
        ' The attachment link joins the localhost image base, the patient number, the request
        ' folder and the file name, and must appear exactly once.
        Assert.Equal(1, Count(body, "href='http://localhost/images/PatientDocs/0000000501/PreApprovalRequest/a501.pdf'"))
    End Sub

    <Fact>
    Public Sub PreApprovalTakesAnUnreadableFromDateAsNoLowerBound()
        ' An fdate that is not a date removes the lower bound, so only rows up to the upper bound
        ' are counted: 1 each here against 2 each for the full range.
        Dim body = Ask("INS_PREAPPROVAL", "tdate=10/03/2025", "fdate=March", "status=ALL", "insurance=", "tpa=")
        Assert.Equal(1, Count(body, ">Deepak Rao<"))
        Assert.Equal(1, Count(body, ">Fathima Beevi<"))
        Assert.Equal(1, Count(body, ">Gita Pillai<"))

        ' An empty tdate must still produce the table instead of an error. No rows are checked.
        Dim noTo = Ask("INS_PREAPPROVAL", "tdate=", "fdate=01/03/2025", "status=ALL", "insurance=", "tpa=")
        Assert.Contains("TblPreApprovalList", noTo)
    End Sub

    <Fact>
    Public Sub PreRequestSplitsPendingFromTheFullListAndCountsEachStatus()
        Dim body = Ask("INS_PreRequest", "FromDate=01/03/2025", "ToDate=31/03/2025")
        ' Everything before the "btnMaxMinOpCompletedList" marker is the pending section (3
        ' links), and everything from it onwards is the full list (6 links).
        Dim pending = body.Substring(0, body.IndexOf("btnMaxMinOpCompletedList"))
        Assert.Equal(3, Count(pending, "class='PLink'"))
        Assert.Contains("data-screen='N'", pending)
        Assert.Contains("data-screen='I'", pending)
        Assert.Contains("data-screen='E'", pending)
        Dim full = body.Substring(body.IndexOf("btnMaxMinOpCompletedList"))
        Assert.Equal(6, Count(full, "class='PLink'"))
        Assert.Equal(1, Count(full, "<span class='UserName span1' >E</span>"))
        ' Each of these six codes counts 1 and RPRE counts 0, so the TPRE total is 6 × 1 = 6.
        For Each code In {"NPRE", "SPRE", "APRE", "WPRE", "IPRE", "EPRE"}
            Assert.Contains("page_code='" & code & "'>1<", body)
        Next
        Assert.Contains("page_code='RPRE'>0<", body)
        Assert.Contains("page_code='TPRE'>6<", body)

        ' A FilterBy code drops the pending section completely and leaves only that status's
        ' single request.
        Dim approved = Ask("INS_PreRequest", "FromDate=01/03/2025", "ToDate=31/03/2025", "FilterBy=APRE")
        Assert.DoesNotContain("btnMaxMinOpPendingList", approved)
        Assert.Equal(1, Count(approved, "class='PLink'"))
        Assert.Contains("data-ReqNo='2'", approved)

        Dim none = Ask("INS_PreRequest", "FromDate=01/01/2025", "ToDate=31/01/2025")
        Assert.Contains("No Pending Pre-Approval Requests !", none)
        ' The second empty message has two spaces and is matched literally.
        Assert.Contains("No  Pre-Approval Requests !", none)
        Assert.Contains("page_code='TPRE'>0<", none)
    End Sub

    <Fact>
    Public Sub DashBoardPreRequestListsPendingAndTheWeqsFilter()
        Dim body = Ask("INS_DashBoardPreRequest", "FromDate=01/03/2025", "ToDate=31/03/2025")
        ' The dashboard holds both sections, so the 3 pending links plus the 6 links of the full
        ' list give 9.
        Assert.Equal(3 + 6, Count(body, "class='PLink'"))
        Assert.Contains("Mr. Deepak Rao", body)
        Assert.DoesNotContain("Hari Das", body)
        Dim general = body.Substring(body.IndexOf("<h1>Pre-Approval Requests"))
        Assert.Contains("title='Star Health'>Star Health</td>", general)

        ' Request 8 has a short TPA name and no insurer.
        Dim may = Ask("INS_DashBoardPreRequest", "FromDate=01/05/2025", "ToDate=31/05/2025")
        general = may.Substring(may.IndexOf("<h1>Pre-Approval Requests"))
        Assert.Contains("<td title='Mdi'>Mdi</td>", general)
        ' The header cells of the general table (each "</th>" before "</thead>") must equal the
        ' cells in request 8's row, so a short TPA name or a missing insurer must neither drop nor
        ' add a cell.
        Assert.Equal(Count(general.Substring(0, general.IndexOf("</thead>")), "</th>"), Count(RowOf(general, "data-ReqNo='8'"), "</td>"))

        Dim submitted = Ask("INS_DashBoardPreRequest", "FromDate=01/03/2025", "ToDate=31/03/2025", "FilterBy=WEQS")
        Assert.Equal(1, Count(submitted, "class='PLink'"))
        ' data-ReqNo is expected to be followed directly by data-screen, with no space between
        ' them.
        Assert.Contains("data-ReqNo='5'data-screen='W'", submitted)

        Dim pendingOnly = Ask("INS_DashBoardPreRequest", "FromDate=01/03/2025", "ToDate=31/03/2025", "FilterBy=IPRE")
        Assert.Equal(1, Count(pendingOnly, "class='PLink'"))
        Assert.Contains("data-ReqNo='3'", pendingOnly)

        Dim none = Ask("INS_DashBoardPreRequest", "FromDate=01/01/2025", "ToDate=31/01/2025")
        Assert.Contains("No Pending Pre-Approval Requests !", none)
        Assert.Contains("No  Pre-Approval Requests !", none)
    End Sub

End Class
