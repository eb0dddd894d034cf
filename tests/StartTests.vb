Public Class StartTests

    <Fact>
    Public Sub ATypeThatNamesNoActionWritesNothing()
        Assert.Equal("", Ask("NoSuchAction"))
        Assert.Equal("", Ask("HtmlText", "value=x"))
        Assert.Equal("", Ask("RunScript", "script=alert(1)", "p2=True"))
        Assert.Equal("", Ask("Page_Load"))
    End Sub

    <Fact>
    Public Sub ArgumentsAreReadUnderTheSubsParameterNamesAndAbsentOptionalOnesTakeTheirDefaults()
        ' FilterBy defaults to ALL, which shows both the request table and the processed table.
        Dim body = Ask("INS_Reimbursment", "fromdate=02/03/2026", "TODATE=01/04/2026")
        Assert.Contains("RI-201", body)
        Assert.Contains("RI-202", body)
    End Sub

    <Fact>
    Public Sub AnUnreadableOrAbsentDateFallsBackToToday()
        ' The Sub converts each date twice; a failed conversion must leave today in place.
        Dim body = Ask("ReimbursementStatus", "fdte=31/02/2026")
        Assert.Contains("RI-206", body)
        Assert.DoesNotContain("RI-201", body)
    End Sub

End Class
