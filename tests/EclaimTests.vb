''' <summary>
''' Checks the e-claim report actions of the page by calling Ask, which sends an HTTP GET with Type
''' set to the action name, and then searching the returned HTML for cell text. Each test asks for
''' March 2024 and then for January 2020, where it expects the NoData message. Some tests also add
''' company or tpa codes on top of the dates. The assertions match exact markup, including spacing
''' such as "&lt;td &gt;" and HTML-encoded ampersands, so they depend on both the page's output
''' format and the rows it reads.
''' </summary>
Public Class EclaimTests

    ''' <summary>
    ''' The page returns this text instead of a table when a query finds no rows; every test checks
    ''' it with a range in January 2020.
    ''' </summary>
    Private Const NoData As String = "No Data Found"

    <Fact>
    Public Sub HoldedSubmittedBillsListsTheRangeWithBothBounds()
        Dim body = Ask("EC_HoldedSubmittedBills", "fdte=01/03/2024", "tdte=31/03/2024")
        Assert.Contains("<td>INV601</td>", body)
        ' Dates are day first; INV601, dated 01/03/2024, shows that the start of the range is
        ' included.
        Assert.Contains("<td>01/03/2024</td>", body)
        Assert.Contains("<td>INV602</td>", body)
        Assert.Contains("<td>UNITED INDIA</td>", body)
        Assert.Contains("<td>SILVER</td>", body)
        Assert.Contains("<td>0000000602</td>", body)
        Assert.Contains("820.50", body)
        Assert.Contains("<td>INV603</td>", body)
        ' INV604, INV605 and INV611 must stay out; INV611 is a re-submission hold, which
        ' EC_HoldedResubmittedBills lists instead.
        Assert.DoesNotContain("INV604", body)
        Assert.DoesNotContain("INV605", body)
        Assert.DoesNotContain("INV611", body)
        Assert.Contains(NoData, Ask("EC_HoldedSubmittedBills", "fdte=01/01/2020", "tdte=31/01/2020"))
    End Sub

    <Fact>
    Public Sub HoldedResubmittedBillsListsOnlyTheReSubmissionHolds()
        Dim body = Ask("EC_HoldedResubmittedBills", "fdte=01/03/2024", "tdte=31/03/2024")
        Assert.Contains("<td>INV611</td>", body)
        Assert.Contains("<td>10/03/2024</td>", body)
        Assert.Contains("<td>INV612</td>", body)
        ' An ampersand in a name must come back encoded as &amp;.
        Assert.Contains("<td>VIP &amp; STAFF</td>", body)
        Assert.DoesNotContain("INV601", body)
        Assert.Contains(NoData, Ask("EC_HoldedResubmittedBills", "fdte=01/01/2020", "tdte=31/01/2020"))
    End Sub

    <Fact>
    Public Sub HeldBillsAreFilteredByCompanyAndTpaCodes()
        Dim byCompany = Ask("EC_HoldedSubmittedBills", "fdte=01/03/2024", "tdte=31/03/2024", "company=I02")
        Assert.Contains("INV602", byCompany)
        Assert.DoesNotContain("INV601", byCompany)
        Assert.DoesNotContain("INV603", byCompany)
        Dim byTpa = Ask("EC_HoldedSubmittedBills", "fdte=01/03/2024", "tdte=31/03/2024", "tpa=T01")
        Assert.Contains("INV601", byTpa)
        Assert.Contains("INV602", byTpa)
        Assert.DoesNotContain("INV603", byTpa)
        ' Company I03 with TPA T01 gives no rows, so both filters must hold at once.
        Assert.Contains(NoData, Ask("EC_HoldedSubmittedBills", "fdte=01/03/2024", "tdte=31/03/2024", "company=I03", "tpa=T01"))
        Dim resub = Ask("EC_HoldedResubmittedBills", "fdte=01/03/2024", "tdte=31/03/2024", "company=I01")
        Assert.Contains("INV612", resub)
        Assert.DoesNotContain("INV611", resub)
        ' T01 alone empties the re-submission list, even though the same filter keeps INV601 and
        ' INV602 on the submitted list.
        Assert.Contains(NoData, Ask("EC_HoldedResubmittedBills", "fdte=01/03/2024", "tdte=31/03/2024", "tpa=T01"))
    End Sub

    <Fact>
    Public Sub DetailsOfFilesListsOnlyReSubmittedFilesByTheirReSubmissionDate()
        Dim body = Ask("EC_GetDetailsOfFiles", "fdte=01/03/2024", "tdte=31/03/2024")
        Assert.Contains("<td>resub_0315.xml</td>", body)
        ' The shown date 10/02/2024 lies before the range, so the range must apply to a different
        ' date than the one displayed.
        Assert.Contains("<td>10/02/2024</td>", body)
        Assert.Contains("<td>ReSub</td>", body)
        Assert.DoesNotContain("claims_0301.xml", body)
        Assert.DoesNotContain("claims_0331.xml", body)
        Assert.DoesNotContain("resub_0401.xml", body)
        Assert.Contains(NoData, Ask("EC_GetDetailsOfFiles", "fdte=01/01/2020", "tdte=31/01/2020"))
    End Sub

    <Fact>
    Public Sub NotAttendedFilesListsTheOtherFilesWithBothBounds()
        Dim body = Ask("EC_GetDetailsOfNotAttendedFiles", "fdte=01/03/2024", "tdte=31/03/2024")
        ' This is an exact match: the page writes '<td >' with a space here, unlike in the reports
        ' above.
        Assert.Contains("<td >claims_0301.xml</td>", body)
        Assert.Contains("<td>01/03/2024</td>", body)
        Assert.Contains("R-101", body)
        Assert.Contains("<td >claims_0331.xml</td>", body)
        Assert.DoesNotContain("resub_0315.xml", body)
        Assert.DoesNotContain("claims_0229.xml", body)
        Assert.Contains(NoData, Ask("EC_GetDetailsOfNotAttendedFiles", "fdte=01/01/2020", "tdte=31/01/2020"))
    End Sub

    <Fact>
    Public Sub AttendedFilesShowTheClaimCount()
        ' This action takes FromDate and ToDate, not fdte and tdte.
        Dim body = Ask("EC_GetDetailsOfAttendedFiles", "FromDate=01/03/2024", "ToDate=31/03/2024")
        Assert.Contains("<td >claims_0301.xml</td>", body)
        ' The right-aligned 12 is the claim count cell.
        Assert.Contains("<td align='right'>12</td>", body)
        Assert.Contains("<td >claims_0331.xml</td>", body)
        Assert.DoesNotContain("resub_0315.xml", body)
        Assert.Contains(NoData, Ask("EC_GetDetailsOfAttendedFiles", "FromDate=01/01/2020", "ToDate=31/01/2020"))
    End Sub

    <Fact>
    Public Sub ClaimFilesListReSubmittedFilesWithTheirReSubmissionDate()
        Dim body = Ask("INS_GetClaimFiles", "fdte=01/03/2024", "tdte=31/03/2024")
        Assert.Contains("<td >resub_0315.xml</td>", body)
        Assert.Contains("<td >R&amp;D_0320.xml</td>", body)
        Assert.Contains("15/03/2024", body)
        ' A zero amount is printed with one decimal place.
        Assert.Contains("<td align='right'>0.0</td>", body)
        Assert.Contains("ReSubmitted", body)
        Assert.DoesNotContain("claims_0301.xml", body)
        Assert.DoesNotContain("resub_0401.xml", body)
        Assert.Contains(NoData, Ask("INS_GetClaimFiles", "fdte=01/01/2020", "tdte=31/01/2020"))
    End Sub

    <Fact>
    Public Sub ClaimBillsListTheSubmissionsWithBothBounds()
        Dim body = Ask("INS_GetClaimBills", "fdte=01/03/2024", "tdte=31/03/2024")
        Assert.Contains("<td>Medi Assist</td>", body)
        Assert.Contains("<td>Star Health</td>", body)
        Assert.Contains("SUB601", body)
        Assert.Contains("DHPO-1", body)
        Assert.Contains("01/03/2024", body)
        Assert.Contains("<td>Medi &amp; Corp</td>", body)
        Assert.Contains("SUB602", body)
        Assert.DoesNotContain("SUB603", body)
        Assert.Contains(NoData, Ask("INS_GetClaimBills", "fdte=01/01/2020", "tdte=31/01/2020"))
    End Sub

End Class
