' Advances the population one year by single-year age, and sets the first-year marriage
' calibration. The yearly sub moves stunting counts in five-year cohorts (StuntingByAge) and
' single years of age (fStuntingByAge) for deaths, ageing and migration, then ages the single-year
' population fagedst and rebuilds the five-year cohorts agedst from it. Every step works on shared
' module arrays, and the yearly sub must run before deaths d and MIGRANTS are replaced for the
' next year. The marriage sub stores the gap between observed values and fitted functions, then
' calls IFsPopMarriage1AllYears, which runs with those gaps.
Imports IFs.Data

Partial Public Module Population

    ''' <summary>
    ''' Each zone runs its own pass: stunting for both sexes first, then ageing of the population,
    ''' then year totals and a retirement adjustment.
    ''' </summary>
    Public Sub ifsPOP4AllYears(context As IForecastContext)
        Dim T As Single '"missed population"
        Dim s1 As Integer
        Dim s3 As Single
        Dim scohort0 As Integer
        Dim scohort1 As Integer
        Dim s1mp As Single
        Dim mpf As Single
        Dim mr As Single
        Dim mpmr As Double
        Dim mpregmigrs As Single
        Dim workageretirement As Single
        Dim amp, cohort1 As Integer
        'this is all population variables 
        Dim zone, cohort, sexnum As Integer
        ' Keeps this year's life expectancy in SLIFEXPFin before the rest of the year runs.
        Array.Copy(LIFEXP, SLIFEXPFin, LIFEXP.Length)

        For zone = 1 To NR

            For sexnum = 1 To 2

                ' Cohorts run from oldest to youngest. Each step reads the last single age of its
                ' own cohort and of the cohort below before that younger cohort's single ages are
                ' rewritten.
                For cohort = NCohorts To 1 Step -1

                    ' s3 is the stunting held at the last single age of this cohort (age
                    ' 5*cohort-1), which ages out to the next cohort. The open-ended last cohort
                    ' has no outflow.
                    If cohort < NCohorts AndAlso agedst(cohort, zone, sexnum) > 0 Then
                        scohort0 = cohort * 5 - 1
                        s3 = fStuntingByAge(scohort0, zone, sexnum)
                    Else
                        s3 = 0
                    End If

                    ' s1mp is the stunting that ages into this cohort. For cohort 1 it comes from
                    ' age 0; otherwise it comes from the last single age of the cohort below.
                    If cohort = 1 Then
                        scohort0 = 0
                        s1mp = fStuntingByAge(scohort0, zone, sexnum)
                    Else
                        If agedst(cohort - 1, zone, sexnum) > 0 Then
                            scohort0 = (cohort - 1) * 5 - 1
                            s1mp = fStuntingByAge(scohort0, zone, sexnum)
                        Else
                            s1mp = 0
                        End If
                    End If

                    ' Calculate Children Stunting
                    If Migratebyage(cohort, 1).HasValue AndAlso agedst(cohort, zone, sexnum) > 0 Then
                        ' Migrants are assumed to carry the cohort's current stunting rate.
                        ' Example: 1000 migrants, male share 0.5, age share 0.02 and 4 stunted in
                        ' a cohort of 100 give mr = 1000*0.5*0.02/100*4 = 0.4.
                        If sexnum = 1 Then
                            'Male
                            ' Migration for Male
                            mr = MIGRANTS(zone) * malemigr * Migratebyage(cohort, 1) / agedst(cohort, zone, sexnum) * StuntingByAge(cohort, zone, sexnum)
                        Else
                            'Female
                            ' Migration for Female
                            mr = MIGRANTS(zone) * (1 - malemigr) * Migratebyage(cohort, 2) / agedst(cohort, zone, sexnum) * StuntingByAge(cohort, zone, sexnum)
                        End If
                    Else
                        mr = 0
                    End If

                    ' T is the stunted share of deaths: stunting after ageing in and out, times
                    ' the cohort death rate d/agedst. For cohort 1, the inflow from age 0 takes
                    ' age 0's own death rate.
                    If agedst(cohort, zone, sexnum) > 0 Then
                        If cohort = 1 Then
                            T = (StuntingByAge(cohort, zone, sexnum) - s3) * d(cohort, zone, sexnum) / agedst(cohort, zone, sexnum)
                            If agedst(0, zone, sexnum) > 0 Then
                                T = T + CSng(s1mp * d(0, zone, sexnum) / agedst(0, zone, sexnum))
                            End If
                        Else
                            T = (StuntingByAge(cohort, zone, sexnum) + s1mp - s3) * d(cohort, zone, sexnum) / agedst(cohort, zone, sexnum)
                        End If
                    Else
                        ' No Population then set it to 0
                        T = 0
                    End If

                    ' The floor at zero keeps outflow, deaths and out-migration from driving a
                    ' cohort's stunting count negative.
                    StuntingByAge(cohort, zone, sexnum) = AMAX(StuntingByAge(cohort, zone, sexnum) - T - s3 + s1mp + mr, 0)

                    ' Re-allocate migrant stunting by age
                    If T > 0 Or mr <> 0 Then
                        ' Net change mr - T is spread over the cohort's single ages by each age's
                        ' share of the cohort population. Cohort 1 covers ages 1 to 4.
                        If cohort = 1 Then
                            For cohort1 = 1 To 4
                                fStuntingByAge(cohort1, zone, sexnum) = AMAX((fStuntingByAge(cohort1, zone, sexnum) + (mr - T) * fagedst(cohort1, zone, sexnum) / agedst(cohort, zone, sexnum)), 0)
                            Next
                        Else
                            ' Middle cohorts span ages 5*(cohort-1) to 5*cohort-1. Example: cohort
                            ' 3 covers ages 10 to 14.
                            If cohort < NCohorts Then
                                scohort0 = 5 * (cohort - 1)
                                scohort1 = 5 * cohort - 1
                                For cohort1 = scohort0 To scohort1
                                    fStuntingByAge(cohort1, zone, sexnum) = AMAX((fStuntingByAge(cohort1, zone, sexnum) + (mr - T) * fagedst(cohort1, zone, sexnum) / agedst(cohort, zone, sexnum)), 0)
                                Next
                            Else
                                ' The open cohort puts the whole net change on its first single
                                ' age rather than spreading it.
                                scohort0 = 5 * (cohort - 1)
                                fStuntingByAge(scohort0, zone, sexnum) = AMAX((fStuntingByAge(scohort0, zone, sexnum) + (mr - T)), 0)
                            End If
                        End If
                    End If
                Next 'cohort

                ' handle newly born
                If agedst(0, zone, sexnum) > 0 Then
                    ' Newborn stunting loses deaths at the age-0 death rate and gains migrants in
                    ' the same way as the older cohorts.
                    T = StuntingByAge(0, zone, sexnum) * d(0, zone, sexnum) / agedst(0, zone, sexnum)
                Else
                    T = 0
                End If

                If Migratebyage(0, 1).HasValue And agedst(0, zone, sexnum) > 0 Then
                    If sexnum = 1 Then
                        'Male
                        ' Migration for Male
                        mr = MIGRANTS(zone) * malemigr * Migratebyage(0, 1) / agedst(0, zone, sexnum) * StuntingByAge(0, zone, sexnum)
                    Else
                        'Female
                        ' Migration for Female
                        mr = MIGRANTS(zone) * (1 - malemigr) * Migratebyage(0, 2) / agedst(0, zone, sexnum) * StuntingByAge(0, zone, sexnum)
                    End If
                Else
                    mr = 0
                End If

                StuntingByAge(0, zone, sexnum) = AMAX(StuntingByAge(0, zone, sexnum) - T + mr, 0)
                ' Single-year ageing: the age before the open-ended top age joins it. Each younger
                ' age then moves up by one.
                fStuntingByAge(NAges, zone, sexnum) = fStuntingByAge(NAges, zone, sexnum) + fStuntingByAge(NAges - 1, zone, sexnum)
                ' The loop runs downward so each age is copied before it is overwritten.
                For cohort = NAges - 2 To 0 Step -1
                    s1 = cohort
                    scohort0 = cohort + 1
                    fStuntingByAge(scohort0, zone, sexnum) = fStuntingByAge(s1, zone, sexnum)
                Next
                ' Age 0 starts from the updated newborn stunting count.
                fStuntingByAge(0, zone, sexnum) = StuntingByAge(0, zone, sexnum)

                'sexnum loop
            Next

            For sexnum = 1 To 2
                ' Same one-year shift for the single-year population, with newborns agedst(0)
                ' placed at age 0 and added to birthchk.
                fagedst(NAges, zone, sexnum) = fagedst(NAges, zone, sexnum) + fagedst(NAges - 1, zone, sexnum)
                For cohort = NAges - 2 To 0 Step -1
                    s1 = cohort
                    scohort0 = cohort + 1
                    fagedst(scohort0, zone, sexnum) = fagedst(s1, zone, sexnum)
                Next
                fagedst(0, zone, sexnum) = agedst(0, zone, sexnum)
                birthchk(zone) = birthchk(zone) + agedst(0, zone, sexnum)

                ' Deaths and migrants are now taken from the shifted single ages. deathchk adds up
                ' every death removed.
                For cohort = 0 To NCohorts
                    'last cohort
                    If cohort = NCohorts Then
                        ' The open-ended top age loses its cohort's deaths, with no migration
                        ' applied.
                        fagedst(NAges, zone, sexnum) = fagedst(NAges, zone, sexnum) - d(NCohorts, zone, sexnum)
                        deathchk(zone) = deathchk(zone) + d(NCohorts, zone, sexnum)

                        'cohort 0
                    ElseIf cohort = 0 Then
                        'only surviving lives can die at same year
                        fagedst(cohort, zone, sexnum) = fagedst(cohort, zone, sexnum) - d(cohort, zone, sexnum)
                        ' Age 0 only loses its deaths.
                        deathchk(zone) = deathchk(zone) + d(cohort, zone, sexnum)

                        'cohort 1
                    ElseIf cohort = 1 Then
                        ' Cohort 1 holds single ages 1 to 4. mpf is their total, used to share
                        ' deaths and migrants by age.
                        mpf = 0
                        For amp = -4 To -1
                            scohort0 = (cohort * 5) + amp
                            mpf = mpf + fagedst(scohort0, zone, sexnum)
                        Next
                        ' With no population in these ages, deaths and migrants are split evenly
                        ' over the four ages. These values then serve every age in the loop below.
                        If mpf = 0 Then
                            mpmr = d(cohort, zone, sexnum) / 4
                            If Migratebyage(cohort, 1).HasValue Then
                                If sexnum = 1 Then
                                    'Male
                                    mpregmigrs = MIGRANTS(zone) * malemigr * Migratebyage(cohort, 1) / 4
                                Else
                                    'Female
                                    mpregmigrs = MIGRANTS(zone) * (1 - malemigr) * Migratebyage(cohort, 2) / 4 'We divided by 4 here, because this is the overall distribution, and we will later divide by mpf 
                                End If
                            Else
                                mpregmigrs = 0
                            End If
                        End If
                        ' Example: an age holding 10 of mpf = 50, with cohort deaths 5 and cohort
                        ' migrants 10, gets mpmr = 1 and mpregmigrs = 2.
                        For amp = -4 To -1
                            scohort0 = (cohort * 5) + amp
                            If mpf <> 0 Then
                                mpmr = d(cohort, zone, sexnum) * fagedst(scohort0, zone, sexnum) / mpf

                                If Migratebyage(cohort, 1).HasValue Then
                                    If sexnum = 1 Then
                                        'Male
                                        mpregmigrs = MIGRANTS(zone) * malemigr * Migratebyage(cohort, 1) * fagedst(scohort0, zone, sexnum) / mpf
                                    Else
                                        'Female
                                        mpregmigrs = MIGRANTS(zone) * (1 - malemigr) * Migratebyage(cohort, 2) * fagedst(scohort0, zone, sexnum) / mpf
                                    End If
                                Else
                                    mpregmigrs = 0
                                End If
                            End If
                            'prevent back migration below zero for older cohorts
                            If mpregmigrs < (-0.16 * fagedst(scohort0, zone, sexnum)) Then mpregmigrs = -0.16 * fagedst(scohort0, zone, sexnum)
                            ' Out-migration is capped at 16% of the age, and the result never
                            ' falls below 20% of its prior value. Example: 10 with 1 death and
                            ' -1.6 migrants gives max(2, 7.4) = 7.4. deathchk still adds the full
                            ' mpmr even when the floor applies.
                            fagedst(scohort0, zone, sexnum) = AMAX(fagedst(scohort0, zone, sexnum) * 0.2, fagedst(scohort0, zone, sexnum) - mpmr + mpregmigrs)
                            deathchk(zone) = deathchk(zone) + mpmr
                        Next

                        'middle cohorts
                    ElseIf cohort > 1 AndAlso cohort < NCohorts Then
                        ' Middle cohorts hold five single ages, 5*cohort-5 to 5*cohort-1, shared
                        ' out in the same way as cohort 1.
                        mpf = 0
                        For amp = -5 To -1
                            scohort0 = (cohort * 5) + amp
                            mpf = mpf + fagedst(scohort0, zone, sexnum)
                        Next
                        If mpf = 0 Then
                            mpmr = d(cohort, zone, sexnum) / 5
                            If Migratebyage(cohort, 1).HasValue Then
                                If sexnum = 1 Then
                                    'Male
                                    mpregmigrs = MIGRANTS(zone) * malemigr * Migratebyage(cohort, 1) / 5
                                Else
                                    'Female
                                    mpregmigrs = MIGRANTS(zone) * (1 - malemigr) * Migratebyage(cohort, 2) / 5
                                End If
                            Else
                                mpregmigrs = 0
                            End If
                        End If
                        For amp = -5 To -1
                            scohort0 = (cohort * 5) + amp
                            If mpf <> 0 Then
                                mpmr = d(cohort, zone, sexnum) * fagedst(scohort0, zone, sexnum) / mpf

                                If Migratebyage(cohort, 1).HasValue Then
                                    If sexnum = 1 Then
                                        'Male
                                        mpregmigrs = MIGRANTS(zone) * malemigr * Migratebyage(cohort, 1) * fagedst(scohort0, zone, sexnum) / mpf
                                    Else
                                        'Female
                                        mpregmigrs = MIGRANTS(zone) * (1 - malemigr) * Migratebyage(cohort, 2) * fagedst(scohort0, zone, sexnum) / mpf
                                    End If
                                Else
                                    mpregmigrs = 0
                                End If
                            End If
                            'prevent back migration below zero for older cohorts
                            If mpregmigrs < (-0.16 * fagedst(scohort0, zone, sexnum)) Then mpregmigrs = -0.16 * fagedst(scohort0, zone, sexnum)

                            ' Out-migration is dropped entirely when it would leave the age below
                            ' 0.0001.
                            If (mpregmigrs < 0) AndAlso ((fagedst(scohort0, zone, sexnum) + mpregmigrs) < 0.0001) Then mpregmigrs = 0
                            'establishing a floor of 0.2 for population in a single age cohort
                            'address issue that in a cell with a value of zero,
                            'the value becomes a negative number in the next year
                            'in which outmigration magnitude becomes larger in magnitude than
                            'the non-migrating population in these age cohorts
                            fagedst(scohort0, zone, sexnum) = AMAX(fagedst(scohort0, zone, sexnum) * 0.2, fagedst(scohort0, zone, sexnum) - mpmr + mpregmigrs)
                            ' As in cohort 1, deathchk counts the full mpmr even if the 20% floor
                            ' applied.
                            deathchk(zone) = deathchk(zone) + mpmr
                        Next
                    End If
                Next

                ' The five-year cohorts are rebuilt from single ages. Cohort 0 stays zero, and
                ' cohort 1 sums ages 0 to 4 after the shift.
                For cohort = 0 To NCohorts
                    agedst(cohort, zone, sexnum) = 0
                    If cohort = 0 Then
                        agedst(cohort, zone, sexnum) = 0
                    ElseIf cohort <> 0 AndAlso cohort < NCohorts Then
                        For amp = -5 To -1
                            agedst(cohort, zone, sexnum) = agedst(cohort, zone, sexnum) + fagedst((cohort * 5) + amp, zone, sexnum)
                        Next
                    ElseIf cohort = NCohorts Then
                        ' The open cohort takes the open-ended top single age as it is.
                        agedst(cohort, zone, sexnum) = fagedst(NAges, zone, sexnum)
                    End If
                    ' Tiny remainders are zeroed. The stunting step tests agedst > 0 before
                    ' dividing by it.
                    If agedst(cohort, zone, sexnum) < 0.000001 Then agedst(cohort, zone, sexnum) = 0.0#
                Next
                'sexnum loop
            Next

            ' sPopTotal1 holds last year's total. In the first year it is backed out of the
            ' percent growth rate: POP 102 with POPR 2 gives 100.
            If IY = 1 Then
                sPopTotal1(zone) = POP(zone) / (1 + POPR(zone) / 100)
            Else
                sPopTotal1(zone) = sPOPTotal(zone)
            End If
            sPOPTotal(zone) = POP(zone)

            ' When retirement need exceeds the retirement capacity, sworkageretire grows by the
            ' ratio to the power 0.1. A ratio of 2 multiplies it by about 1.07.
            If HHRETIRENEED(zone) > CRETIRE(zone) Then
                If workageretirendpctuse(zone) > 0 Then
                    workageretirement = (HHRETIRENEED(zone) / CRETIRE(zone)) ^ 0.1
                    sworkageretire(zone) = sworkageretire(zone) * workageretirement
                End If
            End If
            'zone, end major loop
        Next ' R
    End Sub

    ''' <summary>
    ''' Sets per-region shifts so the marriage functions reproduce observed base-year values. Region
    ''' and sex loops start at 1, so index 0 stays zero.
    ''' </summary>
    Private Sub IFsPopMarriage1FirstYear(context As IForecastContext)
        MARRIEDFEMSHRShift = New Single(NR, 2) {}
        sMARRIEDFEMSHR = New Single(NR, 2) {}
        MARRIEDFEMSHRGR = New Single(NR, 2) {}
        ' Growth rates are loaded into the newly allocated arrays, so the allocation must come
        ' first.
        LoadGrowthRatesTwoDim("MARRIEDFEMSHRGR", MARRIEDFEMSHRGR, context)

        AGEOFMARRIAGEShift = New Single(NR, 3) {}
        sAGEOFMARRIAGE = New Single(NR, NGender) {}
        AGEOFMARRIAGEGR = New Single(NR, NGender) {}

        LoadGrowthRatesTwoDim("AGEOFMARRIAGEGR", AGEOFMARRIAGEGR, context)
        Dim label As String
        Dim result As Single
        For r = 1 To NR

            ' Historic runs read the function fitted for FirstYear, and forecast runs read the one
            ' for BaseYear. The label is passed through getFunctionNameYrOrMstRct with that year.
            If context.HistoricMode Then
                label = "Education (Both Sexes, 25+) Versus Women in Marriage or Union, 15 to 19 (" & FirstYear & ") Log"
                label = getFunctionNameYrOrMstRct(label, FirstYear, context)
            Else
                label = "Education (Both Sexes, 25+) Versus Women in Marriage or Union, 15 to 19 (" & BaseYear & ") Log"
                label = getFunctionNameYrOrMstRct(label, BaseYear, context)
            End If

            ' Adult education years are clamped to the range 1 to 16 before the table lookup. For
            ' example, 0.5 becomes 1 and 20 becomes 16.
            Call XYTABL(label, AMAX(1, Amin(16, EDYRSAG25(r, 3))), result, context)
            ' The shift is additive: an observed share of 30 against a fitted 25 gives 5.
            ' sMARRIEDFEMSHR keeps the observed base value.
            MARRIEDFEMSHRShift(r, 1) = MARRIEDFEMSHR(r, 1) - result
            sMARRIEDFEMSHR(r, 1) = MARRIEDFEMSHR(r, 1)
            If context.HistoricMode Then
                label = "Education (Both Sexes, 25+) Vs Married % Diff, 20_24 and 15_19, Women (" & FirstYear & ") Lin"
                label = getFunctionNameYrOrMstRct(label, FirstYear, context)
            Else
                label = "Education (Both Sexes, 25+) Vs Married % Diff, 20_24 and 15_19, Women (" & BaseYear & ") Cubic"
                label = getFunctionNameYrOrMstRct(label, BaseYear, context)
            End If
            'Use EDYRSAG25 to predict married % diff between 20 to 24 & 15 to 19
            Call XYTABL(label, AMAX(1, Amin(16, EDYRSAG25(r, 3))), result, context)
            ' The table predicts the gap between the 20 to 24 and 15 to 19 shares, so the shift is
            ' the observed gap minus that prediction.
            MARRIEDFEMSHRShift(r, 2) = MARRIEDFEMSHR(r, 2) - MARRIEDFEMSHR(r, 1) - result
            sMARRIEDFEMSHR(r, 2) = MARRIEDFEMSHR(r, 2)
            For j = 1 To 2
                If j = 1 Then
                    AnalFunc("AgeOfMarraigeMaleWB V. GDPPC (Log) & EdYears15Male (Log) (All Most Recent)", {GDPPCP(r), EDYRSAG15(r, 1)}, ageofmarriagecomp(j), {"GDPPC (Log)", "EdYearsAge15Male(MOSTRECENT) (Log)"}, context)
                Else
                    AnalFunc("AgeOfMarraigeWomenWB v. GDPPC (Log) & EdYears15Female (Log) (All Most Recent)", {GDPPCP(r), EDYRSAG15(r, 2)}, ageofmarriagecomp(j), {"GDPPC (Log)", "EdYearsAge15Female(MOSTRECENT) (Log)"}, context)
                End If
                ' The age-of-marriage shift is a ratio rather than a difference. An observed 24
                ' against a fitted 20 gives 1.2.
                AGEOFMARRIAGEShift(r, j) = AGEOFMARRIAGE(r, j) / ageofmarriagecomp(j)
                sAGEOFMARRIAGE(r, j) = AGEOFMARRIAGE(r, j)
            Next
        Next r

        ' IFsPopMarriage1AllYears runs here, after every shift and base value above is set.
        Call IFsPopMarriage1AllYears()

    End Sub

End Module
