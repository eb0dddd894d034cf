Public Class SurgeryTests

    ''' <summary>
    ''' The pending part (before the "Surgery List" heading) and the rest of a dashboard body.
    ''' </summary>
    Private Shared Function Sections(ByVal body As String) As String()
        Dim at = body.IndexOf("<h1>Surgery List")
        Return {body.Substring(0, at), body.Substring(at)}
    End Function

    <Fact>
    Public Sub PSRequestSURListsPendingAndAllRequestsWithCounts()
        Dim parts = Sections(Ask("INS_PSRequestSUR", "fromDate=01/03/2025", "todate=31/03/2025"))
        ' Pending: P, I and E only, both bounds of the range included.
        Assert.Equal({"SR401", "SR402", "SR403"}, Slnos(parts(0)))
        Assert.Contains("Ravi Shankar", parts(0))
        ' All: every status in the range, none outside it.
        Assert.Equal({"SR404", "SR401", "SR402", "SR405", "SR406", "SR407", "SR403"}, Slnos(parts(1)))
        Dim years = Date.Today.Year - 1980 + If(Date.Today < New Date(Date.Today.Year, 3, 5), -1, 0)
        Assert.Contains("<span style='color:orangered;'>" & years & "</span>Y ", parts(1))
        Assert.Contains(" / Male", parts(1))
        For Each count In {"PS'>1<", "SS'>1<", "AS'>1<", "RS'>1<", "QS'>0<", "DS'>0<", "WS'>1<", "IS'>1<", "ES'>1<", "TS'>7<"}
            Assert.Contains("page_code='" & count, parts(1))
        Next

        Dim empty = Ask("INS_PSRequestSUR", "fromDate=01/01/2024", "todate=31/01/2024")
        Assert.Contains("No Pending Surgery Requests !", empty)
        Assert.Contains("No  Surgery Requests !", empty)
        Assert.Contains("page_code='TS'>0<", empty)
    End Sub

    <Fact>
    Public Sub DashBoardPSRequestSURListsPendingAndAllRequests()
        Dim parts = Sections(Ask("INS_DashBoardPSRequestSUR", "fromDate=01/03/2025", "todate=31/03/2025"))
        Assert.Equal({"SR401", "SR402", "SR403"}, Slnos(parts(0)))
        ' A short surgery name is shown, and the photo has the configured image path.
        Assert.Contains(">Appendectomy</td>", parts(0))
        Assert.Contains("http://localhost/images/PatientPhoto/p401.jpg", parts(0))
        Assert.Equal(7, Slnos(parts(1)).Length)
        Assert.Contains(" / Female", parts(1))
        ' SR403 has no booked date.
        Assert.Equal(Cells(parts(0), "SR401"), Cells(parts(0), "SR403"))
        ' Short TPA and insurer names are shown.
        Dim may = Ask("INS_DashBoardPSRequestSUR", "fromDate=01/05/2025", "todate=31/05/2025")
        Assert.Contains("<td title='Mdi'>Mdi</td>", may)
        Assert.Contains("title='Lic'>Lic</td>", may)
        AssertBalanced(Ask("INS_DashBoardPSRequestSUR", "fromDate=01/03/2025", "todate=31/03/2025", "FilterBy=PS"))

        Dim empty = Ask("INS_DashBoardPSRequestSUR", "fromDate=01/01/2024", "todate=31/01/2024")
        Assert.Contains("No Pending Surgery Requests !", empty)
        Assert.Contains("No  Surgery Requests !", empty)
    End Sub

    <Fact>
    Public Sub AFilterByCodeKeepsOnlyItsStatusAndSection()
        Dim body = Ask("INS_PSRequestSUR", "fromDate=01/03/2025", "todate=31/03/2025", "FilterBy=IS")
        Assert.Equal({"SR402"}, Slnos(body))
        Assert.DoesNotContain("<h1>Surgery List", body)
        AssertBalanced(body)

        body = Ask("INS_PSRequestSUR", "fromDate=01/03/2025", "todate=31/03/2025", "FilterBy=WS")
        Assert.Equal({"SR406"}, Slnos(body))
        Assert.DoesNotContain("Pending Surgery Request List", body)
    End Sub

    <Fact>
    Public Sub TpaDoctorPatientAndStatusNarrowTheRows()
        Dim range = {"fromDate=01/03/2025", "todate=31/03/2025"}
        Dim parts = Sections(Ask("INS_PSRequestSUR", range.Concat({"TPA=T02"}).ToArray()))
        Assert.Equal({"SR402"}, Slnos(parts(0)))
        Assert.Equal({"SR402", "SR405"}, Slnos(parts(1)))
        Assert.Equal({"SR401", "SR407", "SR403"}, Slnos(Sections(Ask("INS_PSRequestSUR", range.Concat({"Doctor=D01"}).ToArray()))(1)))
        Assert.Equal({"SR404", "SR401", "SR407"}, Slnos(Sections(Ask("INS_PSRequestSUR", range.Concat({"ptno=401"}).ToArray()))(1)))
        Assert.Equal({"SR405"}, Slnos(Sections(Ask("INS_DashBoardPSRequestSUR", range.Concat({"Status=A"}).ToArray()))(1)))
    End Sub

    <Fact>
    Public Sub AnEmptyFromDateReachesBackByTheConfiguredPeriod()
        ' The page reaches back the 30 days of inc_periodrange on any day of the month.
        Dim parts = Sections(Ask("INS_PSRequestSUR"))
        Assert.Equal({"SR410"}, Slnos(parts(0)))
    End Sub

    ''' <summary>
    ''' The number of cells in the row of the request.
    ''' </summary>
    Private Shared Function Cells(ByVal part As String, ByVal slno As String) As Integer
        Return Text.RegularExpressions.Regex.Matches(RowOf(part, "data-Slno='" & slno & "'"), "</td>").Count
    End Function

    ''' <summary>
    ''' Each table and div of the body is closed once.
    ''' </summary>
    Private Shared Sub AssertBalanced(ByVal body As String)
        For Each tag In {"table", "div"}
            Assert.Equal(Text.RegularExpressions.Regex.Matches(body, "<" & tag & "\b").Count, Text.RegularExpressions.Regex.Matches(body, "</" & tag & ">").Count)
        Next
    End Sub

    ''' <summary>
    ''' The request numbers of the rows in a part, in order.
    ''' </summary>
    Private Shared Function Slnos(ByVal part As String) As String()
        Return Text.RegularExpressions.Regex.Matches(part, "data-Slno='([^']*)'").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

End Class
