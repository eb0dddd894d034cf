''' <summary>
''' Checks the page's search lists. Each test sends a word through Ask and looks for the JavaScript
''' call the page writes for each match, such as InsertTPA('MEDI ASSIST','T01'), and for the matched
''' part wrapped in the Red span. The tests pin down matching that ignores case, takes quotes and
''' the pattern characters % and _ literally, narrows by extra codes such as TpaCode or spe, and
''' HTML-encodes names. A word with no match gives a body that differs by action: empty text, "No
''' Items Found", "No list Found" or "No Insurace companies !".
''' </summary>
Public Class LookupTests

    ''' <summary>
    ''' This is the opening tag the page puts around the matched part of a name; the span holds the
    ''' word as the caller typed it, so 'medi' shows inside 'MEDI ASSIST'.
    ''' </summary>
    Private Const Red As String = "<span style='color:red'>"

    <Fact>
    Public Sub TpaListHoldsOnlyTpasWhoseNameHoldsTheWordWhateverItsCase()
        Dim body = Ask("FB_GetTPAList", "sWord=medi")
        Assert.Contains("InsertTPA('MEDI ASSIST','T01')", body)
        Assert.Contains(Red & "medi</span> ASSIST", body)
        Assert.DoesNotContain("CORP", body)
        Assert.Equal("", Ask("FB_GetTPAList", "sWord=zzz"))
    End Sub

    <Fact>
    Public Sub TpaPayerListHandsOnThePayer()
        Assert.Contains("InsertTPAPayer('VIDAL HEALTH','Vidal Payer')", Ask("FB_GetTPAListPayer", "sWord=Vidal"))
        Assert.Equal("", Ask("FB_GetTPAListPayer", "sWord=zzz"))
    End Sub

    <Fact>
    Public Sub TpaChartListTakesQuotesAndPatternCharactersLiterally()
        Assert.Contains(Red & "o&#39;neil</span> CARE", Ask("FB_GetTPAForChart", "sWord=o'neil"))
        ' Ask escapes % as %25, so the page gets a literal percent sign, and T73 must stay out, so
        ' % is not taken as a wildcard.
        Dim body = Ask("FB_GetTPAForChart", "sWord=100%")
        Assert.Contains("InsertTPAForChart('100% CARE','T72')", body)
        Assert.DoesNotContain("T73", body)
        Assert.Equal("", Ask("FB_GetTPAForChart", "sWord=zzz"))
    End Sub

    <Fact>
    Public Sub InsuranceChartListKeepsToTheTpaAndTheWord()
        Dim body = Ask("FB_GetInsuranceListForChart", "TpaCode=T01", "sWord=india")
        Assert.Contains("'UNITED INDIA','I02'", body)
        Assert.DoesNotContain("I03", body)
        ' An apostrophe in the word must still find I71.
        Assert.Contains("'I71'", Ask("FB_GetInsuranceListForChart", "TpaCode=T01", "sWord=john's"))
        Assert.Equal("", Ask("FB_GetInsuranceListForChart", "TpaCode=T01", "sWord=zzz"))
    End Sub

    <Fact>
    Public Sub InsuranceTableListsTheCompaniesOfTheTpa()
        Dim body = Ask("INS_GetInsuranceAsTable", "TPACode=T01")
        Assert.Contains("<td>STAR HEALTH</td>", body)
        Assert.Contains("data-insCode='I02'", body)
        Assert.DoesNotContain("NEW INDIA", body)
        Assert.Contains("No Insurace companies !", Ask("INS_GetInsuranceAsTable", "TPACode=T99"))
    End Sub

    <Fact>
    Public Sub PolicyTableListsThePoliciesOfTheCompanyAndTpa()
        Dim body = Ask("INS_GetPolicyAsTable", "InsCode=I01", "TpaCode=T01")
        Assert.Contains("<td>Family Floater</td>", body)
        Assert.Contains("data-insCode='P02'", body)
        Assert.DoesNotContain("P03", body)
        Assert.Contains("No Insurace companies !", Ask("INS_GetPolicyAsTable", "InsCode=I03", "TpaCode=T01"))
    End Sub

    <Fact>
    Public Sub DoctorListTakesAnyHospitalAndNarrowsBySpeciality()
        ' An empty spe means no speciality filter.
        Dim body = Ask("INS_GetDoctor", "sWord=ANI", "spe=")
        Assert.Contains("InsertDoctor('Dr Anil Joseph','D03')", body)
        Assert.Contains("Dr " & Red & "ANI</span>l Joseph", body)
        Assert.Contains("'D01'", Ask("INS_GetDoctor", "sWord=an", "spe=S01"))
        Assert.Equal("", Ask("INS_GetDoctor", "sWord=an", "spe=S02"))
    End Sub

    <Fact>
    Public Sub SchemeListTakesPatternCharactersLiterally()
        ' The underscore must match only itself, so SC3 stays out.
        Dim body = Ask("INS_SchemeList", "sWord=a_b", "Topup=")
        Assert.Contains("InsertScheme('SC2','A_B Cover')", body)
        Assert.Contains(Red & "a_b</span> Cover", body)
        Assert.DoesNotContain("SC3", body)
        Assert.Equal("", Ask("INS_SchemeList", "sWord=zzz", "Topup="))
    End Sub

    <Fact>
    Public Sub OrganisationListMatchesWhateverTheCase()
        Assert.Contains("InsertinOrganisation('OR1','Government of Kerala')", Ask("INS_inOrganisationList", "sWord=KERALA", "Topup="))
        Assert.Equal("", Ask("INS_inOrganisationList", "sWord=zzz", "Topup="))
    End Sub

    <Fact>
    Public Sub RejectionCategoriesMeetTheCallersCondition()
        Dim body = Ask("INSGetCatCode", "sWord=no")
        Assert.Contains("InsertCatCode('NODOC','Documents missing')", body)
        ' The word can match inside a code, here NOAUTH, and is highlighted in the caller's case.
        Assert.Contains(Red & "no</span>AUTH", body)
        Assert.DoesNotContain("EXCL", body)
        Assert.Equal("", Ask("INSGetCatCode", "sWord=zzz"))
    End Sub

    <Fact>
    Public Sub RelationListOrNoItemsFound()
        ' This action takes the lowercase parameter sword.
        Dim body = Ask("IT_GetRelation", "sword=THER")
        Assert.Contains("FillRelation('Father','R1'", body)
        ' Matching is by substring, so THER is found inside Mother.
        Assert.Contains("Mo" & Red & "THER</span>", body)
        Assert.DoesNotContain("Spouse", body)
        Assert.Contains("No Items Found", Ask("IT_GetRelation", "sword=zzz"))
    End Sub

    <Fact>
    Public Sub SpecialityListOrNoItemsFound()
        Assert.Contains("InsertSpeciality('Cardiology','S01'", Ask("GetSpeciality", "sword=CARD"))
        Assert.Contains("No Items Found", Ask("GetSpeciality", "sword=zzz"))
    End Sub

    <Fact>
    Public Sub PatientListMatchesTheNumberAndGivesTheBirthDate()
        Dim body = Ask("IT_GetPatient", "sword=070")
        Assert.Contains("FillPatient('Esha Pillai','0000000702','F','05/03/1990')", body)
        ' A patient with no birth date gets an empty last argument.
        Assert.Contains("FillPatient('Dev Raj','0000000701','M','')", body)
        ' Only the number is searched, so a patient's name finds nothing.
        Assert.Contains("No Items Found", Ask("IT_GetPatient", "sword=Esha"))
    End Sub

    <Fact>
    Public Sub DiscountAuthoritiesAllForNoWord()
        ' With no arguments, Ask sends only Type, and every authority is listed.
        Dim body = Ask("GetDiscAuthority")
        Assert.Contains("'DA1'", body)
        Assert.Contains("'DA2'", body)
        ' A word filters the list: manager leaves DA1 out.
        Assert.DoesNotContain("DA1", Ask("GetDiscAuthority", "sFilterConditions=manager"))
        Assert.Contains("No list Found", Ask("GetDiscAuthority", "sFilterConditions=zzz"))
    End Sub

    <Fact>
    Public Sub DiscountCategoriesMatchWhateverTheCase()
        Assert.Contains("InsertCategory('Staff','DC1'", Ask("GetDiscCategory", "sFilterConditions=STAFF"))
        Assert.Contains("No list Found", Ask("GetDiscCategory", "sFilterConditions=zzz"))
    End Sub

    <Fact>
    Public Sub NamesWithMarkupComeBackEncoded()
        Dim body = Ask("FB_GetTPAList", "sWord=r&r")
        ' The ampersand and angle brackets are encoded both inside and outside the highlight.
        Assert.Contains(Red & "r&amp;r</span> &lt;CARE&gt;", body)
        Assert.DoesNotContain("<CARE>", body)
        ' sword=103 finds this patient by number, and the tags in the name come back as text.
        Assert.Contains("Chris &lt;b&gt;Jacob&lt;/b&gt;", Ask("IT_GetPatient", "sword=103"))
    End Sub

End Class
