Imports System.IO

''' <summary>
''' Several assertions find a request's row with RowOf by its number and check the labels, links and
''' counts inside it.
''' </summary>
Public Class ProcedureTests

    <Fact>
    Public Sub DashboardCountsPendingSentAndCompletedRequestsOfTheRange()
        ' Over the range, the chart data must give 1 pending, 5 sent and 1 completed request.
        Dim body = Ask("INS_DASHBOARD", "Fdate=01/03/2024", "Tdate=31/03/2024")
        Assert.Contains("<set label='Pending' value='1'", body)
        Assert.Contains("<set label='Sent' value='5'", body)
        Assert.Contains("<set label='Completed' value='1'", body)
    End Sub

    <Fact>
    Public Sub DashboardLogsAReversedRangeAndWritesNothing()
        ' A reversed range and an impossible day of 32 must both leave the body empty. The log
        ' named by INS_LOG must hold the range message, which it is read for only after both
        ' calls.
        Assert.Equal("", Ask("INS_DASHBOARD", "Fdate=31/03/2024", "Tdate=01/03/2024"))
        Assert.Equal("", Ask("INS_DASHBOARD", "Fdate=32/03/2024", "Tdate=31/03/2024"))
        Assert.Contains("From Date cannot be greater than To Date", File.ReadAllText(Environment.GetEnvironmentVariable("INS_LOG")))
    End Sub

    <Fact>
    Public Sub PSRequestPROSplitsPendingFromSentAndCounts()
        Dim body = Ask("INS_PSRequestPRO", "fromDate=01/03/2024", "todate=31/03/2024")
        ' parts(0) is the pending list before the "Sent Procedure Request List" heading, and
        ' parts(1) is the sent list after it. Without the heading, Split returns one element and
        ' parts(1) throws.
        Dim parts = body.Split({"Sent Procedure Request List"}, StringSplitOptions.None)
        For Each slno In {"PR301", "PR302", "PR303"}
            Assert.Contains("data-Slno='" & slno & "'", parts(0))
            Assert.DoesNotContain("data-Slno='" & slno & "'", parts(1))
        Next
        For Each slno In {"PR304", "PR305", "PR306", "PR307", "PR308", "PR309", "PR310"}
            Assert.Contains("data-Slno='" & slno & "'", parts(1))
            Assert.DoesNotContain("data-Slno='" & slno & "'", parts(0))
        Next
        Assert.DoesNotContain("PR311", body)
        Assert.Contains("Ravi Shankar", RowOf(parts(0), "PR301"))
        Assert.Contains("Int. Query Asked", RowOf(parts(0), "PR302"))
        ' The spacing inside these attributes differs from code to code and is matched literally.
        ' TP is 10 because the 3 pending requests and the 7 sent ones are all in the range.
        Assert.Contains("page_code='NP'  style='cursor:pointer;' >1<", body)
        Assert.Contains("page_code='IP'  style='cursor:pointer;'>1<", body)
        Assert.Contains("page_code='SP'  style='cursor:pointer;'>5<", body)
        Assert.Contains("page_code='QP'  style='cursor:pointer;'>1<", body)
        Assert.Contains("page_code='YP'  style='cursor:pointer;'>1<", body)
        Assert.Contains("page_code='TP'  style='cursor:pointer;'>10<", body)

        Dim doctor = Ask("INS_PSRequestPRO", "fromDate=01/03/2024", "todate=31/03/2024", "Doctor=D02", "ptno=302")
        ' Where keeps the order of the candidate list, so Assert.Equal compares that order rather
        ' than the order of the body.
        Assert.Equal({"PR302", "PR305", "PR308"}, {"PR301", "PR302", "PR303", "PR304", "PR305", "PR306", "PR307", "PR308", "PR309", "PR310"}.Where(Function(s) doctor.Contains("data-Slno='" & s & "'")))

        Dim none = Ask("INS_PSRequestPRO", "fromDate=01/01/2023", "todate=31/01/2023")
        Assert.Contains("No Pending Procedure Requests !", none)
        Assert.Contains("No  Procedure Requests !", none)
    End Sub

    <Fact>
    Public Sub PSRequestPROSentStatusComesFromTheProcedureCounts()
        ' FilterBy=SP removes the pending list. Each sent label is worked out from that request's
        ' procedure lines.
        Dim body = Ask("INS_PSRequestPRO", "fromDate=01/03/2024", "todate=31/03/2024", "FilterBy=SP")
        Assert.DoesNotContain("Pending Procedure Request List", body)
        Assert.Contains(">Completed(F)<", RowOf(body, "PR304"))
        ' Y, N and a not required line.
        Assert.Contains(">Partialy Approved<", RowOf(body, "PR305"))
        ' N and R with nothing approved.
        Assert.Contains(">Partialy Rejected<", RowOf(body, "PR306"))
        Assert.Contains(">Completed(R)<", RowOf(body, "PR307"))
        Assert.Contains(">Sent<", RowOf(body, "PR308"))
        ' PR309 is in the range but is expected to be left out of this view.
        Assert.DoesNotContain("PR309", body)
    End Sub

    <Fact>
    Public Sub PSRequestPRODetailLabelsEachRequestFromItsMarks()
        ' The detail view puts spaces inside the label cells, as in "> Completed(F) <", unlike the
        ' list view's ">Completed(F)<".
        Dim body = Ask("INS_PSRequestPRO", "fromDate=01/03/2024", "todate=31/03/2024", "ppage=Insprereq")
        Assert.Contains("Not Sent", RowOf(body, "P-301"))
        Assert.Contains("Int. Query Asked", RowOf(body, "P-302"))
        Assert.Contains("> Completed(F) <", RowOf(body, "P-304"))
        Assert.Contains("> Partialy Approved <", RowOf(body, "P-305"))
        Assert.Contains("> Partialy Rejected <", RowOf(body, "P-306"))
        Assert.Contains("> Completed(R) <", RowOf(body, "P-307"))
        Assert.Contains("> Sent <", RowOf(body, "P-308"))
        Assert.Contains("> Completed(F) <", RowOf(body, "P-309"))
        Dim row = RowOf(body, "P-304")
        Assert.Contains("Angioplasty", row)
        Assert.Contains("1500.5", row)
        Assert.Contains("06/04/2024", row)
        Assert.Contains("http://localhost/images/PatientDocs/0000000301/ProcedureRequest/appr304.pdf", row)
        Assert.Contains("Not Required", body)

        ' Status=Y keeps only requests with an approved line (P-304, P-305, P-307, P-309), and the
        ' detail lines of other requests are dropped.
        Dim approved = Ask("INS_PSRequestPRO", "fromDate=01/03/2024", "todate=31/03/2024", "ppage=Insprereq", "Status=Y")
        Assert.Equal({"P-304", "P-305", "P-307", "P-309"}, {"P-301", "P-302", "P-303", "P-304", "P-305", "P-306", "P-307", "P-308", "P-309", "P-310"}.Where(Function(s) approved.Contains(s)))
        Assert.DoesNotContain("Physiotherapy", approved)
    End Sub

    <Fact>
    Public Sub ApprovedProRequestsListsOnlyCompletedRequests()
        Dim body = Ask("INS_ApprovedProRequests", "fromDate=01/03/2024", "todate=31/03/2024")
        Dim row = RowOf(body, "PR309")
        Assert.Contains("Mr. Ravi Shankar", row)
        ' This row expects years followed directly by days, with no month segment between them.
        Assert.Contains(">40</span>Y <span style='color:orangered;'>26</span>D / Male<", row)
        Assert.Contains("Dr Anil Joseph", row)
        Assert.Contains("31/03/2024", row)
        ' Splitting on "data-Slno=" and skipping the first piece leaves one piece per row, so
        ' exactly one request is listed.
        Assert.Single(body.Split({"data-Slno="}, StringSplitOptions.None).Skip(1))
        Assert.Contains("No Procedure Requests !", Ask("INS_ApprovedProRequests", "fromDate=01/01/2023", "todate=31/01/2023"))
    End Sub

    <Fact>
    Public Sub AnAgesDaysCountFromTheLastMonthAnniversary()
        ' Born 25/12/1975, asked 18/03/2025: 49 years 2 months on 25/02/2025, then 21 days.
        Dim body = Ask("INS_ApprovedProRequests", "fromDate=18/03/2025", "todate=18/03/2025")
        ' Each part of the age is its own orangered span, and the gender follows after " / ".
        Assert.Contains(">49</span>Y <span style='color:orangered;'>2</span>M <span style='color:orangered;'>21</span>D / Female<", RowOf(body, "PR312"))
    End Sub

    <Fact>
    Public Sub PSRequestPROWithoutFromDateReachesBackByTheConfiguredPeriod()
        ' Called with no arguments at all, the page must still reach a request inside its default
        ' period.
        Assert.Contains("data-Slno='PR313'", Ask("INS_PSRequestPRO"))
    End Sub

    <Fact>
    Public Sub DashBoardPSRequestPROFiltersByTpaAndInsurance()
        Dim all = {"PR301", "PR302", "PR303", "PR304", "PR305", "PR306", "PR307", "PR308", "PR309", "PR310"}
        Dim tpa = Ask("INS_DashBoardPSRequestPRO", "fromDate=01/03/2024", "todate=31/03/2024", "TPA=T02")
        ' A TPA filter and an insurance filter each keep only their own requests. PR310 appears
        ' here with its own query label.
        Assert.Equal({"PR302", "PR305", "PR308", "PR310"}, all.Where(Function(s) tpa.Contains("data-Slno='" & s & "'")))
        Assert.Contains("Ext. Query Asked", RowOf(tpa, "PR310"))
        Dim insurance = Ask("INS_DashBoardPSRequestPRO", "fromDate=01/03/2024", "todate=31/03/2024", "Insurance=I02")
        Assert.Equal({"PR303", "PR306"}, all.Where(Function(s) insurance.Contains("data-Slno='" & s & "'")))
        Dim pending = Ask("INS_DashBoardPSRequestPRO", "fromDate=01/03/2024", "todate=31/03/2024", "FilterBy=IP")
        Assert.Equal({"PR302"}, all.Where(Function(s) pending.Contains("data-Slno='" & s & "'")))
        Dim none = Ask("INS_DashBoardPSRequestPRO", "fromDate=01/01/2023", "todate=31/01/2023")
        Assert.Contains("No Pending Procedure Requests !", none)
        Assert.Contains("No  Procedure Requests !", none)
    End Sub

    <Fact>
    Public Sub DashBoardPSRequestPRODetailListsTheLinesOfTheMarks()
        ' Status and patient number together leave only the rejected Biopsy line of P-306.
        Dim body = Ask("INS_DashBoardPSRequestPRO", "fromDate=01/03/2024", "todate=31/03/2024", "ppage=Insprereq", "Status=R", "ptno=0000000303")
        Dim row = RowOf(body, "P-306")
        Assert.Contains("Biopsy", row)
        Assert.Contains("06/03/2024", row)
        Assert.Contains("Rejected", row)
        Assert.DoesNotContain("Endoscopy", body)
        Assert.DoesNotContain("P-307", body)
        ' The detail view's empty message uses a lowercase "procedure".
        Assert.Contains("No procedure Requests", Ask("INS_DashBoardPSRequestPRO", "fromDate=01/01/2023", "todate=31/01/2023", "ppage=Insprereq"))
    End Sub

End Class
