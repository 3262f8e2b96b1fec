' Computes average years of schooling for adult age bands by region and gender. Full years for
' people who completed primary, secondary or tertiary are added to partial years for those who
' left mid-level, and the sum is calibrated to base-year values that later years converge from.
' AverageEducationYearsLowrUppr writes per-cohort years into module arrays that
' EducationYearsByCohort also fills. In years after the first it reads prior-year rates saved by
' EducSaveForNextYear, so saving must follow each year's computation. SpendSumCalc and EdCostDelta
' track spending by education level, GenderParityCalc pulls the lagging gender's rate toward
' parity, and IFsEducQual1FirstYear stores base-year gaps between observed quality scores and
' table values.
Option Strict Off
Option Explicit On

Partial Public Module Education

    'be sure to update also gSaveForNextYear()
    Private Sub AverageEducationYearsLowrUppr(ByVal IY As Integer, ByVal R As Integer, ByVal AdultAge As Single,
     ByVal pristudents(,,) As Single, ByVal seclowrstudents(,,) As Single, ByVal secupprstudents(,,) As Single, ByVal terstudents(,,) As Single,
     ByRef EDYRSAdultMale As Single, ByRef EDYRSAdultFemale As Single, ByRef EDYRSAdultTotal As Single, ByRef edyrsadultdifiMale As Single, ByRef edyrsadultdifiFemale As Single,
     ByVal EdPriPopPer(,,) As Single, ByVal EdUpprSecPopPer(,,) As Single, ByVal EdTerPopPer(,,) As Single, ByRef EdPartialPopPer(,,) As Single, ByRef sEdPartialPopPer(,,) As Single, Optional ByVal AdultAgeEnd As Single = 9999)
        ' The gender loop skips the last gender index, whose slot holds combined or override
        ' values. In the first year the ByRef EDYRSAdultMale and EDYRSAdultFemale are read as the
        ' values to calibrate to; afterwards they are outputs.
        Dim Y As Integer
        ' Cohorts are five-year bands numbered from 1, so an AdultAge of 15 gives 15\5+1 = 4 and
        ' an AdultAge of 25 gives 6.
        Y = AdultAge \ 5 + 1
        Dim YEnd As Integer
        ' The default 9999 means an open band running to the last cohort; otherwise an end age of
        ' 24 gives 24\5+1 = 5, so the 15 to 24 band covers cohorts 4 and 5.
        If AdultAgeEnd = 9999 Then
            YEnd = Commons.NCohorts
        Else
            YEnd = AdultAgeEnd \ 5 + 1
        End If
        Dim F2 As Single, EdsecProductivityInc As Single
        Dim Edupprsecpoplen As Integer
        Dim EdTerPoplen As Single, PartialLen As Single
        Dim TotalEducYrs As Single, Total As Single, TotalParts As Single
        Dim TotalEducYrsSecLowr As Single, TotalEducYrsSecUppr As Single, TotalEducYrsTer As Single
        Dim EDYRSAdult As Single, EDYRSAdultAdj As Single, counter As Single
        Dim S2 As Single, F2Start As Integer
        Dim EDYRSAdultMalesav As Single, EDYRSAdultFemalesav As Single
        Dim EDPoptotPri As Single, edpoptot As Single
        Dim EDPoptot2 As Single
        Dim j1 As Integer, j As Integer, k As Integer
        Dim edpoptotsav As Single, EDYRSAdultdif As Single, EDYRSAdultdifiMin As Single


        ' Each gender pass builds the band average from four parts: full primary, full secondary,
        ' full tertiary and partial years.
        For j1 = 1 To Commons.NGender - 1
            '   Find total primary population above AdultAge (ex. >=15)
            EDPoptotPri = 0
            edpoptot = 0
            'The loop starts at the Primary Education "5" year step that is just below the adult age
            For j = Y To YEnd
                EDPoptotPri = EDPoptotPri + (EdPriPopPer(j, R, j1) / 100 * Population.agedst(j, R, j1) * DeclareVars.edprilen(R))
                edpoptot = edpoptot + Population.agedst(j, R, j1)
            Next j
            ' Average full primary years per adult is the completion share times primary length,
            ' weighted by cohort population over the band total; the 0.0000001 floor keeps an
            ' empty band from dividing by zero.
            edpoptotsav = EDPoptotPri / Commons.AMAX(0.0000001, edpoptot)

            '   Find total years of primary education by individuals above AdultAge
            TotalEducYrs = 0
            ' EdsecProductivityInc is reused here and below as a per-grade dropout rate, the rate
            ' that compounds to the survival rate over the grades after the first: survival 80
            ' over a 6-year cycle gives 1 - 0.8^(1/5), about 0.044.
            EdsecProductivityInc = CSng(Commons.AMAX(0, 1 - ((DeclareVars.EDPRISUR(R, j1) / 100) ^ (1 / (DeclareVars.edprilen(R) - 1)))))
            '  Find premature deaths (total deaths - expected deaths) * school length
            'The loop ends at the Primary Education step that is just below the adult age
            'Population.agedst is pop of sex j1 in age cohort NAB
            For k = 2 To DeclareVars.edprilen(R)
                ' F2 is the number enrolled in grade k, read from fagedst at index
                ' edpristart(R)+k-1. A dropout from grade k leaves with k-1 completed years, which
                ' is why grade 1 adds nothing.
                F2 = Population.fagedst(DeclareVars.edpristart(R) + k - 1, R, j1) * pristudents(k, R, j1) / 100
                TotalEducYrs = TotalEducYrs + (F2 * EdsecProductivityInc * (k - 1))
            Next k
            'Total educ is higher than regression determined, so dividing by edpoptot must be done

            EDPoptot2 = 0
            ' Upper-secondary completers are credited with both the lower and upper secondary
            ' lengths, then averaged per adult like primary.
            For j = Y To YEnd
                EDPoptot2 = EDPoptot2 + (EdUpprSecPopPer(j, R, j1) / 100 * Population.agedst(j, R, j1) * (DeclareVars.edseclowrlen(R) + DeclareVars.edsecupprlen(R)))
            Next j
            EDPoptot2 = EDPoptot2 / Commons.AMAX(0.0000001, edpoptot)

            TotalEducYrsSecLowr = 0
            ' The entry ratio to lower secondary is the saved primary completion rate times the
            ' transition rate. The next line turns graduation over that entry ratio into a
            ' per-grade dropout rate across the full lower-secondary length.
            EdsecProductivityInc = sEDPRICR(R, j1) * DeclareVars.EDSECLOWRTRAN(R, j1) / 100

            EdsecProductivityInc = CSng(Commons.AMAX(0, 1 - ((DeclareVars.EDSECLOWRGRATE(R, j1) / (EdsecProductivityInc)) ^ (1 / DeclareVars.edseclowrlen(R)))))
            For k = 2 To DeclareVars.edseclowrlen(R)
                F2Start = seclowrStart(R) + k - 1

                'The errors in the following line result from projecting past the end of the database.
                If F2Start <= AdultAge + 4 Then ' tons of errors if I don't project past the end of the database, seclowrStart is a future year, AdultAge is a past year. 4=edseclowrlen-1
                    F2 = Population.fagedst(F2Start, R, j1) * seclowrstudents(k, R, j1) / 100
                    TotalEducYrsSecLowr = TotalEducYrsSecLowr + (F2 * EdsecProductivityInc * (k - 1))
                End If
            Next k

            TotalEducYrsSecUppr = 0
            ' Partial upper-secondary years are counted only for cycles longer than one year,
            ' since a one-year cycle has no grade 2.
            If DeclareVars.edsecupprlen(R) > 1 Then

                ' The first year uses the current lower-secondary graduation rate for the entry
                ' ratio; later years use the value EducSaveForNextYear saved the year before.
                If IY = 1 Then EdsecProductivityInc = DeclareVars.EDSECLOWRGRATE(R, j1) * DeclareVars.EDSECUPPRTRAN(R, j1) / 100
                If Not IY = 1 Then EdsecProductivityInc = sEDSECLOWRGRate(R, j1) * DeclareVars.EDSECUPPRTRAN(R, j1) / 100
                EdsecProductivityInc = CSng(Commons.AMAX(0, 1 - ((DeclareVars.EDSECUPPRGRATE(R, j1) / (EdsecProductivityInc)) ^ (1 / DeclareVars.edsecupprlen(R)))))
                For k = 2 To DeclareVars.edsecupprlen(R)
                    F2Start = secupprStart(R) + k - 1

                    'The errors in the following line result from projecting past the end of the database.
                    If F2Start <= AdultAge + 4 Then ' tons of errors if I don't project past the end of the database, seclowrStart is a future year, AdultAge is a past year. 4=edseclowrlen-1
                        F2 = Population.fagedst(F2Start, R, j1) * secupprstudents(k, R, j1) / 100
                        TotalEducYrsSecUppr = TotalEducYrsSecUppr + (F2 * EdsecProductivityInc * (k - 1))
                    End If
                Next k
            End If

            EdTerPoplen = 0
            ' Tertiary completers get a fixed 4 years, and the same 4 bounds the tertiary grade
            ' loop and the per-cohort totals below, while terlen(R) only sets the dropout
            ' exponent.
            Edupprsecpoplen = 4
            For j = Y To YEnd
                EdTerPoplen = EdTerPoplen + (EdTerPopPer(j, R, j1) / 100 * Population.agedst(j, R, j1) * Edupprsecpoplen)
            Next j
            EdTerPoplen = EdTerPoplen / Commons.AMAX(0.0000001, edpoptot)


            TotalEducYrsTer = 0
            EdsecProductivityInc = CSng(Commons.AMAX(0, 1 - ((DeclareVars.EDTERGRATE(R, j1) / (DeclareVars.EDTERINT(R, j1))) ^
             (1 / terlen(R)))))
            For k = 2 To 4
                F2Start = terstart(R) + k - 1

                If F2Start <= AdultAge + 4 Then ' tons of errors if I don't project past the end of the database, seclowrStart is a future year, AdultAge is a past year. 4=edseclowrlen-1
                    F2 = Population.fagedst(F2Start, R, j1) * terstudents(k, R, j1) / 100
                    TotalEducYrsTer = TotalEducYrsTer + (F2 * EdsecProductivityInc * (k - 1))

                End If
            Next k

            ' A person-year total of partial schooling across all four levels, not yet divided per
            ' person.
            TotalParts = TotalEducYrs + TotalEducYrsSecLowr + TotalEducYrsSecUppr + TotalEducYrsTer

            'Instead of + 1 * Tot Num of Partial Educ, take weighted average of partial educ corresp to that ave age.
            'Shift the entire series 1 position plus blend in current year shock.
            If IY = 1 Then
                EdPartialPopPer(Y, R, j1) = TotalParts / Commons.AMAX(0.0000001, Population.agedst(Y, R, j1))
                S2 = EdPartialPopPer(Y, R, j1) / Commons.AMAX(0.0000001, EdPriPopPer(Y, R, j1))
                For j = Y + 1 To YEnd
                    EdPartialPopPer(j, R, j1) = EdPriPopPer(j, R, j1) * S2
                Next j
                ' The saved copy is what next year's shift reads, so it is refreshed only after
                ' all new values are set.
                For j = Y To YEnd
                    sEdPartialPopPer(j, R, j1) = EdPartialPopPer(j, R, j1)
                Next j
            Else
                EdPartialPopPer(Y, R, j1) = TotalParts / Commons.AMAX(0.0000001, Population.agedst(Y, R, j1))
                ' Later years age the profile: each older cohort moves one fifth of the way toward
                ' last year's value of the cohort below it, as a five-year band passes a fifth of
                ' its members up each year. Old 0.5 beside a younger 1.0 gives 0.6. Only saved
                ' values are read, so the descending order does not change the result.
                For j = YEnd To Y + 1 Step -1
                    EdPartialPopPer(j, R, j1) = sEdPartialPopPer(j, R, j1) + sEdPartialPopPer(j - 1, R, j1) / 5 - sEdPartialPopPer(j, R, j1) / 5
                Next j
                For j = Y To YEnd
                    sEdPartialPopPer(j, R, j1) = EdPartialPopPer(j, R, j1)
                Next j
            End If

            'Find total partial years by individuals above AdultAge
            Total = 0
            ' The loop ends at the Primary Education step that is just below the adult age
            For j = Y To YEnd
                Total = Total + (EdPartialPopPer(j, R, j1) * Population.agedst(j, R, j1))
            Next j
            ' Partial years per adult, weighted by cohort population.
            PartialLen = Total / Commons.AMAX(0.0000001, edpoptot)

            ' The raw estimate of average adult years, before calibration.
            EDYRSAdult = edpoptotsav + EDPoptot2 + EdTerPoplen + PartialLen

            ' In the first year the incoming value for this gender is taken as given. Its gap to
            ' the raw estimate goes to the ByRef difference outputs, and the value itself is
            ' stored as the base-year level, but only for the 15+, 25+, 15 to 24 and 20 to 29
            ' bands.
            If IY = 1 Then

                If j1 = 1 Then
                    EDYRSAdultAdj = EDYRSAdultMale
                Else
                    EDYRSAdultAdj = EDYRSAdultFemale
                End If

                EDYRSAdultdif = EDYRSAdultAdj - EDYRSAdult
                If j1 = 1 Then edyrsadultdifiMale = EDYRSAdultdif Else edyrsadultdifiFemale = EDYRSAdultdif
                If AdultAgeEnd = 9999 Then
                    If AdultAge = 15 Then iEdYrsAg15Tot(R) = EDYRSAdultAdj Else If AdultAge = 25 Then iEdYrsAg25Tot(R) = EDYRSAdultAdj
                ElseIf AdultAge = 15 And AdultAgeEnd = 24 Then
                    iEdYrsAg15to24Tot(R) = EDYRSAdultAdj
                ElseIf AdultAge = 20 And AdultAgeEnd = 29 Then
                    iEdYrsAg20to29Tot(R) = EDYRSAdultAdj
                End If
            Else
                ' Later years start from the stored first-year gap for this gender and the
                ' base-year level for this band.
                If j1 = 1 Then
                    EDYRSAdultdif = edyrsadultdifiMale
                Else
                    EDYRSAdultdif = edyrsadultdifiFemale
                End If
                If AdultAgeEnd = 9999 Then
                    If AdultAge = 15 Then EDYRSAdultdifiMin = iEdYrsAg15Tot(R) Else If AdultAge = 25 Then EDYRSAdultdifiMin = iEdYrsAg25Tot(R)
                ElseIf AdultAge = 15 And AdultAgeEnd = 24 Then
                    EDYRSAdultdifiMin = iEdYrsAg15to24Tot(R)
                ElseIf AdultAge = 20 And AdultAgeEnd = 29 Then
                    EDYRSAdultdifiMin = iEdYrsAg20to29Tot(R)
                End If
                ' Bands ending below 35 pass the gap to ConvergeOverTime with 250. Open bands use
                ' 1500 divided by the base-year level when the gap is positive (a level of 6 years
                ' gives 250, 10 gives 150) and 125 when it is negative. Each result is floored at
                ' 0.01.
                If AdultAgeEnd < 35 Then
                    EDYRSAdultAdj = Commons.AMAX(0.01, EDYRSAdult + Commons.ConvergeOverTime(EDYRSAdultdif, 0, 250)) ' works for 15-65, 15-64
                Else
                    If EDYRSAdultdif > 0 Then
                        EDYRSAdultAdj = Commons.AMAX(0.01, EDYRSAdult + Commons.ConvergeOverTime(EDYRSAdultdif, 0, (1500 / EDYRSAdultdifiMin)))
                    Else
                        EDYRSAdultAdj = Commons.AMAX(0.01, EDYRSAdult + Commons.ConvergeOverTime(EDYRSAdultdif, 0, (125)))
                    End If
                End If
            End If

            ' The band population is kept for the weighted total at the end. A multiplier other
            ' than 1 in the last gender slot overrides the gender's own multiplier, and the
            ' product is capped at 20 years.
            If j1 = 1 Then
                EDYRSAdultMalesav = edpoptot
                EDYRSAdultMale = EDYRSAdultAdj
                If Not DeclareVars.edyrsagm(R, Commons.NGender) = 1 Then
                    EDYRSAdultMale = EDYRSAdultMale * DeclareVars.edyrsagm(R, Commons.NGender)
                Else
                    EDYRSAdultMale = EDYRSAdultMale * DeclareVars.edyrsagm(R, j1)
                End If
                EDYRSAdultMale = Commons.Amin(20, EDYRSAdultMale)
            Else
                EDYRSAdultFemalesav = edpoptot
                EDYRSAdultFemale = EDYRSAdultAdj
                If Not DeclareVars.edyrsagm(R, Commons.NGender) = 1 Then
                    EDYRSAdultFemale = EDYRSAdultFemale * DeclareVars.edyrsagm(R, Commons.NGender)
                Else
                    EDYRSAdultFemale = EDYRSAdultFemale * DeclareVars.edyrsagm(R, j1)
                End If
                EDYRSAdultFemale = Commons.Amin(20, EDYRSAdultFemale)
            End If
            ' Per-cohort averages are written only for open bands: cohorts below the band are
            ' zeroed, and each adult cohort gets full-level plus partial years per person, in
            ' EdYears for age 15 and EdYears25 for age 25. Other start ages write nothing here.
            If AdultAgeEnd = 9999 Then
                For j = 0 To Y - 1
                    If AdultAge = 15 Then EdYears(j, R, j1) = 0
                    If AdultAge = 25 Then EdYears25(j, R, j1) = 0
                Next j
                For j = Y To YEnd
                    counter = 0
                    counter = counter + (EdPriPopPer(j, R, j1) / 100 * Population.agedst(j, R, j1) * DeclareVars.edprilen(R))
                    counter = counter + (EdUpprSecPopPer(j, R, j1) / 100 * Population.agedst(j, R, j1) * (DeclareVars.edseclowrlen(R) + DeclareVars.edsecupprlen(R)))
                    counter = counter + (EdTerPopPer(j, R, j1) / 100 * Population.agedst(j, R, j1) * CSng(Edupprsecpoplen))
                    counter = counter + (EdPartialPopPer(j, R, j1) * Population.agedst(j, R, j1))
                    'added dividing by Population.agedst(j,R,j1)>0 in case all drop out of school
                    'e.g. 65-79, pop=3.239766  tot edu yrs=0  partial population percent=1   in total pop=3.239766
                    If EDYRSAdult > 0 And Population.agedst(j, R, j1) > 0 Then counter = counter / Population.agedst(j, R, j1) Else counter = 0
                    If AdultAge = 15 Then EdYears(j, R, j1) = counter
                    If AdultAge = 25 Then EdYears25(j, R, j1) = counter
                Next
            End If
        Next j1
        ' For 25 and over, slot 3 becomes the population-weighted average of genders 1 and 2, or 0
        ' when both cohorts are empty.
        If AdultAgeEnd = 9999 And AdultAge = 25 Then
            For j = Y To YEnd
                counter = (EdYears25(j, R, 2) * Population.agedst(j, R, 2) + EdYears25(j, R, 1) * Population.agedst(j, R, 1))
                If Population.agedst(j, R, 2) + Population.agedst(j, R, 1) > 0 Then counter = counter / (Population.agedst(j, R, 2) + Population.agedst(j, R, 1)) Else counter = 0
                If AdultAge = 15 Then EdYears(j, R, 3) = counter
                If AdultAge = 25 Then EdYears25(j, R, 3) = counter
            Next j
        End If

        ' The total is the two gender results weighted by their band populations, capped at 20;
        ' the 0.0001 floor covers an empty band.
        EDYRSAdultTotal = Commons.Amin(20, ((EDYRSAdultMalesav * EDYRSAdultMale + EDYRSAdultFemalesav * EDYRSAdultFemale) / Commons.AMAX(0.0001, EDYRSAdultMalesav + EDYRSAdultFemalesav)))
    End Sub

    ''' <summary>
    ''' Rebuilds per-cohort average years for every gender except the last index. All cohorts are
    ''' zeroed, then from cohort 4 on each gets completed-level years per person plus partial years.
    ''' Cohorts 4 and 5 (15 to 24 under the age\5+1 numbering) take partial years from
    ''' EdPartialPopPer15to24, and older cohorts take them from EdPartialPopPer.
    ''' </summary>
    Private Sub EducationYearsByCohort(ByVal IY As Integer, ByVal R As Integer, ByRef EdYears(,,) As Single,
     ByRef EdPriPopPer(,,) As Single, ByRef EdUpprSecPopPer(,,) As Single, ByRef EdTerPopPer(,,) As Single,
     ByRef EdPartialPopPer15to24(,,) As Single, ByRef EdPartialPopPer(,,) As Single)
        Dim Edupprsecpoplen As Integer
        Dim counter As Single
        Dim j1 As Integer, j As Integer

        For j1 = 1 To Commons.NGender - 1
            For j = 0 To Commons.NCohorts
                EdYears(j, R, j1) = 0
            Next j
        Next j1

        ' Tertiary completers count 4 years, matching AverageEducationYearsLowrUppr.
        Edupprsecpoplen = 4
        For j1 = 1 To Commons.NGender - 1
            For j = 4 To Commons.NCohorts
                counter = 0
                counter = counter + (EdPriPopPer(j, R, j1) / 100 * Population.agedst(j, R, j1) * DeclareVars.edprilen(R))
                counter = counter + (EdUpprSecPopPer(j, R, j1) / 100 * Population.agedst(j, R, j1) * (DeclareVars.edseclowrlen(R) + DeclareVars.edsecupprlen(R)))
                counter = counter + (EdTerPopPer(j, R, j1) / 100 * Population.agedst(j, R, j1) * CSng(Edupprsecpoplen))
                EdYears(j, R, j1) = counter / Commons.AMAX(0.0000001, Population.agedst(j, R, j1))
                If j < 6 Then
                    EdYears(j, R, j1) = EdYears(j, R, j1) + EdPartialPopPer15to24(j, R, j1)
                Else
                    EdYears(j, R, j1) = EdYears(j, R, j1) + EdPartialPopPer(j, R, j1)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' For each level (1 primary, 2 lower secondary, 3 upper secondary, 4 tertiary), smooths the
    ''' ratio of current per-student spending to its initial value, keeping 80 percent old and
    ''' blending in 20 percent new. An old 1.0 and a current ratio of 1.5 give 1.1, so the smoothed
    ''' value trails sudden changes.
    ''' </summary>
    Private Sub EdCostDelta(ByVal R As Integer, ByRef sCostPerDelta(,) As Single, ByVal iEDEXPERPRI As Single, ByVal iEDEXPERSECLOWR As Single, ByVal iEDEXPERSECUPPR As Single, ByVal iEDEXPERTER As Single)
        sCostPerDelta(R, 1) = 0.8 * sCostPerDelta(R, 1) + 0.2 * DeclareVars.EDEXPERPRI(R) / iEDEXPERPRI
        sCostPerDelta(R, 2) = 0.8 * sCostPerDelta(R, 2) + 0.2 * DeclareVars.EDEXPERSECLOWR(R) / iEDEXPERSECLOWR
        sCostPerDelta(R, 3) = 0.8 * sCostPerDelta(R, 3) + 0.2 * DeclareVars.EDEXPERSECUPPR(R) / iEDEXPERSECUPPR
        sCostPerDelta(R, 4) = 0.8 * sCostPerDelta(R, 4) + 0.2 * DeclareVars.EDEXPERTER(R) / iEDEXPERTER

    End Sub
    ''' <summary>
    ''' Spending for each level is per-student spending as a percent of GDP per capita, times GDP
    ''' per capita, times enrolled students of genders 1 and 2, divided by 100; the four levels are
    ''' summed and returned.
    ''' </summary>
    Public Function SpendSumCalc(ByVal R As Integer) As Single
        Dim EDEXPSUM As Single
        Dim sSpendingPri As Single
        Dim sSpendingSecLowr As Single
        Dim sSpendingSecUppr As Single
        Dim sSpendingTer As Single
        Dim sSpendingSecTot As Single
        Dim sGDP As Single

        'Educational spending broken out by level relative to total GDP
        sSpendingPri = DeclareVars.EDEXPERPRI(R) * DeclareVars.GDPPC(R) * (DeclareVars.EDPRITOT(R, 1) + DeclareVars.EDPRITOT(R, 2)) / 100
        sSpendingSecLowr = DeclareVars.EDEXPERSECLOWR(R) * DeclareVars.GDPPC(R) * (DeclareVars.EDSECLOWRTOT(R, 1) + DeclareVars.EDSECLOWRTOT(R, 2)) / 100
        sSpendingSecUppr = DeclareVars.EDEXPERSECUPPR(R) * DeclareVars.GDPPC(R) * (DeclareVars.EDSECUPPRTOT(R, 1) + DeclareVars.EDSECUPPRTOT(R, 2)) / 100
        sSpendingTer = DeclareVars.EDEXPERTER(R) * DeclareVars.GDPPC(R) * (DeclareVars.EDTERTOT(R, 1) + DeclareVars.EDTERTOT(R, 2)) / 100
        sSpendingSecTot = sSpendingSecLowr + sSpendingSecUppr
        EDEXPSUM = sSpendingPri + sSpendingSecTot + sSpendingTer

        ' Combined secondary per-student spending, as a percent of GDP per capita, is rederived
        ' from the summed lower and upper spending over total secondary enrolment.
        DeclareVars.EDEXPERSEC(R) = (100 * sSpendingSecTot / (DeclareVars.EDSECTOT(R, 1) + DeclareVars.EDSECTOT(R, 2))) / DeclareVars.GDPPC(R)

        'Educational spending broken out by level relative to total education spending
        sGDP = EDEXPSUM
        ' sGDP holds total education spending, so GDSED gets each level's fraction of it: 60, 20,
        ' 10 and 10 give 0.6, 0.2, 0.1 and 0.1.
        DeclareVars.GDSED(R, 1) = sSpendingPri / Commons.AMAX(0.0000001, sGDP)
        DeclareVars.GDSED(R, 2) = sSpendingSecLowr / Commons.AMAX(0.0000001, sGDP)
        DeclareVars.GDSED(R, 3) = sSpendingSecUppr / Commons.AMAX(0.0000001, sGDP)
        DeclareVars.GDSED(R, 4) = sSpendingTer / Commons.AMAX(0.0000001, sGDP)
        Return EDEXPSUM
    End Function

    ''' <summary>
    ''' Raises the lower of the male and female rates toward parity by TargetYr, timed by the global
    ''' Commons.IY. A zero target year or zero rate skips everything, which also keeps the divisions
    ''' below away from zero.
    ''' </summary>
    Private Sub GenderParityCalc(ByVal TargetYr As Single, ByRef RateMale As Single, ByRef RateFemale As Single, ByVal level As String)
        Dim ClosingWt As Integer, ClosingRateRatio As Single
        Dim ClosingWt1 As Single, IYweight As Single

        If TargetYr = 0 Then GoTo 1000
        If RateMale = 0 Then GoTo 1000
        If RateFemale = 0 Then GoTo 1000
        ClosingWt = 1
        If (level = "SecLowr" Or level = "SecUppr") And RateMale < RateFemale Then ClosingWt = 5 '5x strength of Esp if Male rates behind Females, - Move primary out for now.
        ClosingRateRatio = RateMale / RateFemale
        ClosingWt1 = Commons.AMAX(1, TargetYr * (10 * Math.Abs(ClosingRateRatio - 1)))
        ClosingWt1 = ClosingWt1 * ClosingWt
        ' The allowed male/female ratio slides linearly from the current ratio to 1 as IY reaches
        ' TargetYr, then stays at 1. With male 80, female 60, TargetYr 20 and IY 5 it is 1.333 -
        ' 0.333*0.25 = 1.25, so female becomes 80/1.25 = 64.
        IYweight = ClosingRateRatio + (1 - ClosingRateRatio) * Commons.Amin(1, Commons.IY / TargetYr)
        If (RateFemale < RateMale) Then
            RateFemale = Commons.AMAX(0.01, RateMale / IYweight)
        ElseIf RateMale < RateFemale Then
            RateMale = Commons.AMAX(0.01, RateFemale * IYweight)
        End If
1000:
    End Sub

    'Be sure to update AverageEducationYearsLowrUppr if adding variables to this.
    Private Sub EducSaveForNextYear(ByVal R As Integer, ByVal gndr As Integer)
        ' Copies this year's rates for the region and gender into the saved arrays read the next
        ' year, such as sEDSECLOWRGRate in AverageEducationYearsLowrUppr. sEDPRIINT_Max keeps a
        ' running maximum of primary intake.
        sEDPRIINT(R, gndr) = DeclareVars.EDPRIINT(R, gndr)
        If DeclareVars.EDPRIINT(R, gndr) > sEDPRIINT_Max(R, gndr) Then sEDPRIINT_Max(R, gndr) = DeclareVars.EDPRIINT(R, gndr)
        sedpriintn(R, gndr) = DeclareVars.EDPRIINTN(R, gndr)
        ' The m arrays ratchet: they never fall, rise toward the current rate by at most 1 per
        ' call, and stay at or below 100. With m at 70, a rate of 75 gives 71 and a rate of 65
        ' keeps 70.
        mEdPriSur(R, gndr) = Commons.Amin(100, Commons.Amin(mEdPriSur(R, gndr) + 1, Commons.AMAX(DeclareVars.EDPRISUR(R, gndr), mEdPriSur(R, gndr))))
        sEdPriEnrn(R, gndr) = DeclareVars.EDPRIENRN(R, gndr)
        sEDPRISUR(R, gndr) = DeclareVars.EDPRISUR(R, gndr)
        sEdSecEnrN(R, gndr) = DeclareVars.EDSECENRN(R, gndr)
        sedseclowrenrg(R, gndr) = DeclareVars.EDSECLOWRENRG(R, gndr)
        sEdSecUpprEnrG(R, gndr) = DeclareVars.EDSECUPPRENRG(R, gndr)
        sEdTerEnrG(R, gndr) = DeclareVars.EDTERENRG(R, gndr)
        sEdSecLowrShareVoc(R, gndr) = DeclareVars.EDSECLOWRVOC(R, gndr)
        sEdSecUpprShareVoc(R, gndr) = DeclareVars.EDSECUPPRVOC(R, gndr)
        sEdSecLowrTran(R, gndr) = DeclareVars.EDSECLOWRTRAN(R, gndr)
        sEDSECLOWRGRate(R, gndr) = DeclareVars.EDSECLOWRGRATE(R, gndr)
        sEDSECUPPRGRate(R, gndr) = DeclareVars.EDSECUPPRGRATE(R, gndr)
        mEDSECLOWRGRate(R, gndr) = Commons.Amin(100, Commons.Amin(mEDSECLOWRGRate(R, gndr) + 1, Commons.AMAX(DeclareVars.EDSECLOWRGRATE(R, gndr), mEDSECLOWRGRate(R, gndr))))
        mEDSECUPPRGRate(R, gndr) = Commons.Amin(100, Commons.Amin(mEDSECUPPRGRate(R, gndr) + 1, Commons.AMAX(DeclareVars.EDSECUPPRGRATE(R, gndr), mEDSECUPPRGRate(R, gndr))))
        sEdSecUpprTran(R, gndr) = DeclareVars.EDSECUPPRTRAN(R, gndr)
        sEDTERINT(R, gndr) = DeclareVars.EDTERINT(R, gndr)
        sEDTERGRATE(R, gndr) = DeclareVars.EDTERGRATE(R, gndr)
        sEDSECPER(R, gndr) = DeclareVars.EDSECPER(R, gndr)
        sEDSECPER15to24(R, gndr) = DeclareVars.EDSECPER15TO24(R, gndr)
        sEDSECPER20to24(R, gndr) = DeclareVars.EDSECPER20TO24(R, gndr)
        sEdTerPer(R, gndr) = DeclareVars.EDTERPER(R, gndr)
    End Sub

    ''' <summary>
    ''' Base-year setup for education quality. The ReDim statements clear the shift arrays, which
    ''' are then filled per region with gaps between observed values and values looked up from named
    ''' tables. The error label is set per region and the previous one is restored at the end.
    ''' </summary>
    Public Sub IFsEducQual1FirstYear(ByVal context As IFs.Data.IForecastContext)
        PrevsErrorSub = Commons.sErrorSub
        Dim R As Integer, j As Integer, Y As Integer, EX As String, EdQualAg25 As Single, Edexpperpri As Single
        Dim GDPPCPP As Single
        ReDim EdQualPriSciShift2Tot(Commons.NR, Commons.NGender), EdQualPriReadShift2Tot(Commons.NR, Commons.NGender), EdQualPriMathShift2Tot(Commons.NR, Commons.NGender)
        ReDim EdQualSecSciShift2Tot(Commons.NR, Commons.NGender), EdQualSecReadShift2Tot(Commons.NR, Commons.NGender), EdQualSecMathShift2Tot(Commons.NR, Commons.NGender)
        ReDim EdQualPriAllShift(Commons.NR, Commons.NGender), EdQualSecAllShift(Commons.NR, Commons.NGender)
        ReDim EdQualPriSciGRShift(Commons.NR), EdQualPriReadGRShift(Commons.NR), EdQualPriMathGRShift(Commons.NR)
        ReDim EdQualSecSciGRShift(Commons.NR), EdQualSecReadGRShift(Commons.NR), EdQualSecMathGRShift(Commons.NR)
        ReDim EdQualAgeDst(Commons.NCohorts, Commons.NR, Commons.NGender), EdQualPriAgeDst(Commons.NCohorts, Commons.NR, Commons.NGender), EdQualSecAgeDst(Commons.NCohorts, Commons.NR, Commons.NGender)
        ReDim EdexpperSecShift(Commons.NR), sSpendingContribSec(Commons.NR), edexpperPriShift(Commons.NR), sSpendingContribPri(Commons.NR)

        Commons.sErrorSub = "IFs_Educ_Qual First Year: "
        For R = 1 To Commons.NR
            Commons.sErrorSub = "IFs_Educ_Qual First Year: " & Commons.GRPS(1, R)
            EX = "Educational Years (25+) Versus Education Quality Scores, Primary, All (" & Commons.BaseYear & ") Lin"
            ' The table name is resolved for the base year or the most recent year; the lookup
            ' input is combined (index 3) years of education at 25 and over, and the value read
            ' back lands in EdQualAg25.
            EX = Commons.getFunctionNameYrOrMstRct(EX, CInt(Commons.BaseYear), context)
            Commons.XYTABL(EX, Population.SEDYRSAG25(R, 3), EdQualAg25, context)
            ' Historic runs use the 1970 spending table and other runs the most recent one; the
            ' looked-up value is floored at 1 before the shift is taken.
            If context.HistoricMode Then
                Commons.XYTABL("GDP/Capita (PPP) Versus Primary Expenditures Per Student as % of GDPPC (1970)", Economy.sGDPPCP(R), Edexpperpri, context)
            Else
                Commons.XYTABL("GDP/Capita (PPP) Versus Primary Expenditures Per Student as % of GDPPC (MostRecent)", Economy.sGDPPCP(R), Edexpperpri, context)
            End If

            Edexpperpri = Commons.AMAX(1, Edexpperpri)

            edexpperPriShift(R) = DeclareVars.EDEXPERPRI(R) - Edexpperpri
            EdQualPriAllShift(R, 3) = DeclareVars.EDQUALPRIALL(R, 3) - EdQualAg25
            EdQualPriReadShift2Tot(R, 3) = DeclareVars.EDQUALPRIREAD(R, 3) - DeclareVars.EDQUALPRIALL(R, 3)
            EdQualPriSciShift2Tot(R, 3) = DeclareVars.EDQUALPRISCI(R, 3) - DeclareVars.EDQUALPRIALL(R, 3)
            EdQualPriMathShift2Tot(R, 3) = DeclareVars.EDQUALPRIMATH(R, 3) - DeclareVars.EDQUALPRIALL(R, 3)

            ' Gender ratio shifts compare the observed female (index 2) to male (index 1) score
            ' ratio with the table value for GDP per capita.
            Commons.XYTABL("GDP/Capita (PPP 2011) Versus Gender Ratio in Primary Reading Scores (Log)", DeclareVars.GDPPCP(R), GDPPCPP, context)
            ''Initial adjusted ratio of female:male score
            EdQualPriReadGRShift(R) = (DeclareVars.EDQUALPRIREAD(R, 2) / DeclareVars.EDQUALPRIREAD(R, 1)) - GDPPCPP

            Commons.XYTABL("GDP/Capita (PPP 2011) Versus Gender Ratio in Primary Science Scores (Log)", DeclareVars.GDPPCP(R), GDPPCPP, context)
            EdQualPriSciGRShift(R) = (DeclareVars.EDQUALPRISCI(R, 2) / DeclareVars.EDQUALPRISCI(R, 1)) - GDPPCPP

            Commons.XYTABL("GDP/Capita (PPP 2011) Versus Gender Ratio in Primary Math Scores (Log)", DeclareVars.GDPPCP(R), GDPPCPP, context)
            EdQualPriMathGRShift(R) = (DeclareVars.EDQUALPRIMATH(R, 2) / DeclareVars.EDQUALPRIMATH(R, 1)) - GDPPCPP

            ' EdQualAg25 and Edexpperpri are reused for the secondary lookups, so the primary
            ' values must already be consumed above.
            EX = "Educational Years (25+) Versus Education Quality Scores, Secondary, All (" & Commons.BaseYear & ") Lin"
            EX = Commons.getFunctionNameYrOrMstRct(EX, CInt(Commons.BaseYear), context)
            Commons.XYTABL(EX, Population.SEDYRSAG25(R, 3), EdQualAg25, context)
            If context.HistoricMode Then
                Commons.XYTABL("GDP/Capita (PPP) Versus Secondary Expenditures Per Student as % of GDPPC (1970)", Economy.sGDPPCP(R), Edexpperpri, context)
            Else
                Commons.XYTABL("GDP/Capita (PPP) Versus Secondary Expenditures Per Student as % of GDPPC (MostRecent)", Economy.sGDPPCP(R), Edexpperpri, context)
            End If
            Edexpperpri = Commons.AMAX(1, Edexpperpri)
            EdexpperSecShift(R) = DeclareVars.EDEXPERSEC(R) - Edexpperpri

            'Shift Educ Quality Given actual '80 value and adjusted initial education year in 1985
            EdQualSecAllShift(R, 3) = DeclareVars.EDQUALSECALL(R, 3) - EdQualAg25

            'Shift reading & math scores given quality score at age 25 (Covers literacy). Scores are based in differentials from the total scores.
            EdQualSecReadShift2Tot(R, 3) = DeclareVars.EDQUALSECREAD(R, 3) - DeclareVars.EDQUALSECALL(R, 3)
            EdQualSecSciShift2Tot(R, 3) = DeclareVars.EDQUALSECSCI(R, 3) - DeclareVars.EDQUALSECALL(R, 3)
            EdQualSecMathShift2Tot(R, 3) = DeclareVars.EDQUALSECMATH(R, 3) - DeclareVars.EDQUALSECALL(R, 3)

            Commons.XYTABL("GDP/Capita (PPP 2011) Versus Gender Ratio in Secondary Reading Scores (Log)", DeclareVars.GDPPCP(R), GDPPCPP, context)
            EdQualSecReadGRShift(R) = (DeclareVars.EDQUALSECREAD(R, 2) / DeclareVars.EDQUALSECREAD(R, 1)) - GDPPCPP

            Commons.XYTABL("GDP/Capita (PPP 2011) Versus Gender Ratio in Secondary Science Scores (Log)", DeclareVars.GDPPCP(R), GDPPCPP, context)
            EdQualSecSciGRShift(R) = (DeclareVars.EDQUALSECSCI(R, 2) / DeclareVars.EDQUALSECSCI(R, 1)) - GDPPCPP

            Commons.XYTABL("GDP/Capita (PPP 2011) Versus Gender Ratio in Secondary Math Scores (Log)", DeclareVars.GDPPCP(R), GDPPCPP, context)
            EdQualSecMathGRShift(R) = (DeclareVars.EDQUALSECMATH(R, 2) / DeclareVars.EDQUALSECMATH(R, 1)) - GDPPCPP

            ' Every cohort from 4 onward for genders 1 and 2 starts with that gender's age-15
            ' quality score.
            For j = 1 To 2
                For Y = 4 To Commons.NCohorts
                    EdQualPriAgeDst(Y, R, j) = DeclareVars.EDQUALAG15PRI(R, j)
                    EdQualSecAgeDst(Y, R, j) = DeclareVars.EDQUALAG15SEC(R, j)
                Next Y
            Next j
        Next R
        Commons.sErrorSub = PrevsErrorSub
    End Sub

End Module
