''' <summary>
''' Checks the reimbursement pages over inclusive date ranges: four status reports, each selecting
''' requests by a different date, and INS_Reimbursment, which places each request in a pending table
''' or a processed table and writes summary counts. Part cuts out the text between two markers, and
''' Counts uses it to read the four summary numbers as one string. Empty ranges are expected to show
''' fixed messages and, on INS_Reimbursment, all-zero counts. Patient number, name and bill number
''' filters are checked through the rows listed and through the counts.
''' </summary>
Public Class ReimbursementTests

    ''' <summary>
    ''' The empty message shared by all four status reports.
    ''' </summary>
    Private Const NoData As String = "No Data Found !"

    <Fact>
    Public Sub ReimbursementStatusListsTheReceivedRangeWithBothBounds()
        ' The lower bound itself is a listed date, which shows the range includes both ends.
        Dim body = Ask("ReimbursementStatus", "fdte=02/03/2026", "tdte=10/03/2026")
        Assert.Contains("RI-201", body)
        Assert.Contains("RI-202", body)
        Assert.Contains("RI-203", body)
        Assert.DoesNotContain("RI-204", body)
        Assert.DoesNotContain("RI-205", body)
        Assert.Contains("<td>Deepa Raman</td>", body)
        Assert.Contains("<td>02/03/2026</td>", body)
        Assert.DoesNotContain(NoData, body)
        Assert.Contains(NoData, Ask("ReimbursementStatus", "fdte=01/01/2026", "tdte=31/01/2026"))
    End Sub

    <Fact>
    Public Sub ReimbursementStatus1ListsByCheckDate()
        Dim body = Ask("ReimbursementStatus1", "fdte=10/03/2026", "tdte=12/03/2026")
        Assert.Contains("RI-202", body)
        Assert.Contains("RI-203", body)
        Assert.DoesNotContain("RI-201", body)
        Assert.DoesNotContain("RI-204", body)
        Assert.Contains("<td>12/03/2026</td>", body)
        Assert.Contains(NoData, Ask("ReimbursementStatus1", "fdte=02/03/2026", "tdte=09/03/2026"))
    End Sub

    <Fact>
    Public Sub ReimbursementStatus2ListsByAcknowledgeDate()
        Dim body = Ask("ReimbursementStatus2", "fdte=15/03/2026", "tdte=22/03/2026")
        Assert.Contains("RI-203", body)
        Assert.Contains("RI-204", body)
        Assert.DoesNotContain("RI-202", body)
        Assert.Contains("<td>15/03/2026</td>", body)
        Assert.Contains(NoData, Ask("ReimbursementStatus2", "fdte=10/03/2026", "tdte=14/03/2026"))
    End Sub

    <Fact>
    Public Sub ReimbursementStatus3ListsByReturnDate()
        Dim body = Ask("ReimbursementStatus3", "fdte=25/03/2026", "tdte=25/03/2026")
        Assert.Contains("RI-204", body)
        Assert.DoesNotContain("RI-203", body)
        Assert.Contains("<td>25/03/2026</td>", body)
        Assert.Contains(NoData, Ask("ReimbursementStatus3", "fdte=26/03/2026", "tdte=31/03/2026"))
    End Sub

    <Fact>
    Public Sub ReimbursmentPutsEachStatusInItsTableAndCount()
        Dim body = Ask("INS_Reimbursment", "FromDate=02/03/2026", "ToDate=01/04/2026")
        ' The pending table runs from "tblOpWaiting" up to "tblFBCompleted", and the processed
        ' table runs from there up to "DivRightSummary". This relies on the tables appearing in
        ' that order.
        Dim requests = Part(body, "tblOpWaiting", "tblFBCompleted")
        Dim processed = Part(body, "tblFBCompleted", "DivRightSummary")
        ' Both bounds are included, and the latest received request comes first.
        Assert.True(requests.IndexOf("RI-205") >= 0 AndAlso requests.IndexOf("RI-205") < requests.IndexOf("RI-201"))
        Assert.Contains("DEEPA RAMAN", requests)
        Assert.Contains("Op Consolidate", requests)
        Assert.Contains("1500.50", requests)
        Assert.DoesNotContain("RI-202", requests)
        Assert.Contains("RI-202", processed)
        Assert.Contains("RI-203", processed)
        Assert.Contains("Processed</div>", processed)
        Assert.Contains("Acknowledged</div>", processed)
        Assert.DoesNotContain("RI-201", processed)
        Assert.DoesNotContain("RI-204", body)
        ' There are 2 pending requests and 1 each in C and A, so the TPRE total is 2 + 1 + 1 = 4.
        Assert.Equal("2 1 1 4", Counts(body))

        body = Ask("INS_Reimbursment", "FromDate=01/01/2026", "ToDate=31/01/2026")
        Assert.Contains("No Pending Reimbursement Requests !", body)
        Assert.Contains("No  Reimbursement Pending Requests !", body)
        Assert.Equal("0 0 0 0", Counts(body))
    End Sub

    <Fact>
    Public Sub ReimbursmentFiltersByConvertedPatientNumberAndName()
        ' A short patient number is expected to be padded to ten digits, echoed into the patient
        ' box's script, and to match only RI-201, giving 1 0 0 1.
        Dim body = Ask("INS_Reimbursment", "FromDate=02/03/2026", "ToDate=01/04/2026", "pt_no=201")
        Assert.Contains("$('#txtPatientID').val('0000000201')", body)
        Assert.Contains("RI-201", body)
        Assert.DoesNotContain("RI-205", body)
        Assert.Equal("1 0 0 1", Counts(body))

        ' A mixed-case fragment of the name still matches, leaving one processed request: 0 1 0 1.
        body = Ask("INS_Reimbursment", "FromDate=02/03/2026", "ToDate=01/04/2026", "pt_name=mAtH")
        Assert.Contains("RI-202", body)
        Assert.Equal("0 1 0 1", Counts(body))
    End Sub

    <Fact>
    Public Sub ReimbursmentPadsTheBillNumber()
        ' A short bill number still finds RI-201's bill and leaves out RI-205.
        Dim body = Ask("INS_Reimbursment", "FromDate=02/03/2026", "ToDate=01/04/2026", "bill_no=123")
        Assert.Contains("RI-201", body)
        Assert.DoesNotContain("RI-205", body)
        Assert.Equal("1 0 0 1", Counts(body))
    End Sub

    <Fact>
    Public Sub ReimbursmentWithoutFromDateReachesBackByTheConfiguredPeriod()
        ' inc_periodrange is 30: received five days ago is listed, forty days ago is not.
        Dim body = Ask("INS_Reimbursment")
        Assert.Contains("RI-207", body)
        Assert.DoesNotContain("RI-208", body)
    End Sub

    ''' <summary>
    ''' The text between the first marker and the next one after it.
    ''' </summary>
    Private Shared Function Part(ByVal body As String, ByVal fromMarker As String, ByVal toMarker As String) As String
        ' The search for toMarker starts at start, so earlier copies of it are ignored. The result
        ' includes fromMarker but not toMarker. A missing fromMarker gives -1, and IndexOf or
        ' Substring then throws; a missing toMarker gives a negative length, and Substring throws.
        Dim start = body.IndexOf(fromMarker)
        Return body.Substring(start, body.IndexOf(toMarker, start) - start)
    End Function

    ''' <summary>
    ''' The summary counts R, C, A and TPRE, space-separated.
    ''' </summary>
    Private Shared Function Counts(ByVal body As String) As String
        ' For code R, Part returns e.g. "class='SummaryCount' page_code='R'>2". Splitting on '>'
        ' gives two pieces, and piece 1 is "2". The four numbers are joined with spaces.
        Return String.Join(" ", {"R", "C", "A", "TPRE"}.Select(Function(c) Part(body, "class='SummaryCount' page_code='" & c & "'>", "</div>").Split(">"c)(1)))
    End Function

End Class
