' Runs the yearly primary-education update after the first year, region by region. Where a budget
' is on, a ratio from CalcBudgetImpact nudges each gender's net intake and survival rates, which
' are bounded and then scaled by edqtqltrm. AfterPriBudgetImpact then rebuilds grade cohorts,
' gross and net enrollment, completion, net dropout and attainment from those rates. The two
' routines share module-level arrays, so the rates must be updated before AfterPriBudgetImpact
' reads them. Per-gender totals are summed into column 3.
Imports System.Math
Imports IFs.Data

Partial Public Module Education

    Private Sub IFsEducPri2AllYearsButFirst(context As IForecastContext)

        Dim gend, ic As Integer

        sErrorSub = "IFsEducPri All years but First After Budget: Primary: "

        For ic = 1 To NR
            Dim countryName = context.GetDimension(1).Buckets(CShort(ic))
            ' The region name is added to the error context so a failure can be traced to the
            ' region being processed.
            sErrorSub = "IFsEducPri All years but First After Budget: Primary: " & countryName

            ' With the budget switched off, the intake and survival rates keep their incoming
            ' values and only the derived quantities are recomputed.
            If edbudgon(ic) = 0 Then
                AfterPriBudgetImpact(ic)

            Else

                ' The ratio is also kept in EXTRASTDRATIO column 1, so later code can read the
                ' primary budget impact for this region.
                BudgetImpactParam = CalcBudgetImpact("Primary", ic, spendcostRI(ic))
                EXTRASTDRATIO(ic, 1) = BudgetImpactParam

                'NOW IMPLEMENT THE BUDGET IMPACT BY REVISING KEY VARIABLES
                For gend = 1 To NGender - 1

                    'update intake rates
                    Dim intakeFlow As Single = FlowFactor(BudgetImpactParam, EDPRIINTN(ic, gend), 100, sedpriintn(ic, gend), edprilen(ic), "Intk")
                    Dim EdBudgetImpact = 100 * (BudgetImpactParam - 1) * intakeFlow
                    If sCostPerDelta(ic, 1) > 1 Then EdBudgetImpact = AMAX(0, EdBudgetImpact)   ' ASSURE POSITIVE WHEN ADDING RESOURCES

                    ' The change is damped by the room left below 100 and floored at 0.98. For
                    ' intake 80 and ratio 1.1: 80*(1+0.1*0.2)=81.6. For ratio 0.9, the floor gives
                    ' 80*(1-0.02*0.2)=79.68. With a user multiplier set, only the 1..100 bound
                    ' applies; otherwise the move is held within MxIntUp/MxIntDown of last year's
                    ' value.
                    If edpriintnm(ic, gend) <> 1.0 Or edpriintnm(ic, NGender) <> 1.0 Then
                        fEdIntk(ic, gend, 1) = Amin(100.0, AMAX(1, EDPRIINTN(ic, gend) *
                                    (1.0 + (AMAX(BudgetImpactParam, 0.98) - 1.0) * ((100.0F - EDPRIINTN(ic, gend)) / 100.0F))))
                    Else
                        'This code limits increases.
                        fEdIntk(ic, gend, 1) = Amin(sEdPriIntN_pre_qtql(ic, gend) + MxIntUp, AMAX(sEdPriIntN_pre_qtql(ic, gend) - MxIntDown,
                                    EDPRIINTN(ic, gend) * (1.0 + (AMAX(BudgetImpactParam, 0.98) - 1.0) * ((100.0F - EDPRIINTN(ic, gend)) / 100.0F))))
                    End If
                    EDPRIINTN(ic, gend) = AMAX(0.0001, Amin(100.0F, fEdIntk(ic, gend, 1)))
                    ' This is stored before the edqtqltrm scaling, so next year's up/down limits
                    ' are measured from the value without that term.
                    sEdPriIntN_pre_qtql(ic, gend) = EDPRIINTN(ic, gend)
                    ' Gross intake adds over-age entrants, scaled by how far net intake has moved
                    ' from its initial value iEdIntk. It may exceed 100 but is capped at 170.
                    EDPRIINT(ic, gend) = AMAX(0.0001, Amin(170.0F, EDPRIINTN(ic, gend) + OverageInGr1Pcnt(ic, gend) *
                                    EDPRIINTN(ic, gend) / iEdIntk(ic, gend, 1)))
                    ' Net and gross intake are both scaled by the same edqtqltrm factor after the
                    ' pre-scaling value is saved.
                    EDPRIINTN(ic, gend) = AMAX(0.0001, Amin(100, EDPRIINTN(ic, gend) * edqtqltrm(ic, 1)))
                    EDPRIINT(ic, gend) = AMAX(0.0001, Amin(170, EDPRIINT(ic, gend) * edqtqltrm(ic, 1)))

                Next

                'update survival rates
                For gend = 1 To NGender - 1
                    Dim survivalFlow As Single = FlowFactor(BudgetImpactParam, EDPRISUR(ic, gend), 100, sEDPRISUR(ic, gend), edprilen(ic), "Sur")
                    Dim EdBudgetImpact = 100 * (BudgetImpactParam - 1) * survivalFlow
                    If sCostPerDelta(ic, 1) > 1 Then EdBudgetImpact = AMAX(0, EdBudgetImpact)   ' ASSURE POSITIVE WHEN ADDING RESOURCES

                    ' Same damping and limits as intake, but the first branch allows up to 120
                    ' before the 0..100 clamp below.
                    If edprisurm(ic, NGender) <> 1.0 Or edprisurm(ic, gend) <> 1.0 Then
                        fEdSurv(ic, gend, 1) = Amin(120.0, AMAX(1, EDPRISUR(ic, gend) *
                                (1 + (AMAX(BudgetImpactParam, 0.98) - 1) * ((100.0F - EDPRISUR(ic, gend)) / 100.0F))))
                    Else
                        'This code limits increases.
                        fEdSurv(ic, gend, 1) = Amin(sEdPriSur_pre_qtql(ic, gend) + MxSurUp, AMAX(sEdPriSur_pre_qtql(ic, gend) - MxSurDown,
                                EDPRISUR(ic, gend) * (1 + (AMAX(BudgetImpactParam, 0.98) - 1) * ((100.0F - EDPRISUR(ic, gend)) / 100.0F))))
                    End If

                    EDPRISUR(ic, gend) = AMAX(0.0001, Amin(100.0F, fEdSurv(ic, gend, 1)))

                    ' As with intake, the saved value precedes the edqtqltrm scaling that feeds
                    ' next year's limits.
                    sEdPriSur_pre_qtql(ic, gend) = EDPRISUR(ic, gend)
                    EDPRISUR(ic, gend) = AMAX(0.0001, Amin(100.0F, EDPRISUR(ic, gend) * edqtqltrm(ic, 1)))

                Next

                AfterPriBudgetImpact(ic)

            End If

        Next ic

        ' Restores the caller's error context once all regions are done.
        sErrorSub = PrevsErrorSub
    End Sub

    ''' <summary>
    ''' Derives one region's primary enrollment, completion, graduates, net dropout and attainment
    ''' from the current intake and survival rates. Totals for both genders accumulate in column 3,
    ''' which is reset first.
    ''' </summary>
    Private Sub AfterPriBudgetImpact(R As Integer)

        EDPRITOT(R, 3) = 0

        EDPRIGRADS(R, 3) = 0
        For gend = 1 To NGender - 1

            ' Moves 20% of the way toward the old value times final/initial intake. A ratio of 1.1
            ' multiplies the stored impact by 0.8+0.22=1.02.
            sIntakeImpact(R, gend, 1) = 0.8 * sIntakeImpact(R, gend, 1) + 0.2 * sIntakeImpact(R, gend, 1) * fEdIntk(R, gend, 1) / iEdIntk(R, gend, 1)
            sSurvImpact(R, gend, 1) = 0.8 * sSurvImpact(R, gend, 1) + 0.2 * sSurvImpact(R, gend, 1) * fEdSurv(R, gend, 1) / iEdSurv(R, gend, 1)

            ' Fills drpoutgr with per-grade dropout rates consistent with the survival rate and
            ' cycle length.
            DropoutSpread(edprilen(R), EDPRISUR(R, gend), drpoutgr)

            EDPRITOT(R, gend) = 0

            DropOut1st_No(R, gend) = drpoutgr(1) * fagedst(CInt(EDPRISTART(R)) + 1, R, gend) * SaveStudentCohorts(R, 1, gend, 1) / 100.0

            Dim outOfSchoolStudents As Single = 0
            For Byage = 1 To 10
                outOfSchoolStudents = outOfSchoolStudents + outofschoolbyage(Byage, R, gend)
            Next Byage
            Dim outOfSchoolStudentsS As Single

            ' Each grade takes last year's next-lower grade less its dropouts. Grade 1 is set from
            ' gross intake after the loop.
            For ob = CInt(edprilen(R)) To 2 Step -1

                pristudents(ob, R, gend) = SaveStudentCohorts(R, ob - 1, gend, 1) * (1.0F - drpoutgr(ob - 1))

                'Allocate out-of-school persons to entering cohorts when the intake multiplier exceeds 1.
                If edpriintnm(R, NGender) > 1 Or edpriintnm(R, gend) > 1 Then
                    outOfSchoolStudentsS = 0
                    For Byage = 1 To 10
                        outOfSchoolStudentsS = outOfSchoolStudentsS + outofschoolbyage(Byage, R, gend)
                    Next Byage
                    ' Reads from out-of-school stock only while the region's out-of-school total,
                    ' summed before the loop, is positive and some stock remains.
                    If outOfSchoolStudents > 0 And outOfSchoolStudentsS > 0 Then
                        Dim Pristudents0 As Single
                        Dim coef As Double
                        Pristudents0 = pristudents(ob, R, gend)     'before
                        coef = If(edpriintnm(R, NGender) > 1, edpriintnm(R, NGender), edpriintnm(R, gend))
                        ' The excess multiplier is doubled for grade 2, taken 1.25 times for grade
                        ' 3 and halved above. A multiplier of 1.2 gives 1.4, 1.25 and 1.1; the
                        ' result is kept within 1..3.
                        If ob = 2 Then
                            coef = 1 + (coef - 1) * 2
                        ElseIf ob = 3 Then
                            coef = 1 + (coef - 1) * 1.25
                        Else
                            coef = 1 + (coef - 1) * 0.5
                        End If
                        pristudents(ob, R, gend) *= Amin(3, AMAX(1, coef))
                        'below shifts persons from out of school to in cohort pri.
                        Dim netInc As Double = (pristudents(ob, R, gend) - Pristudents0) * fagedst(EDPRISTART(R) + ob - 1, R, gend) / 100.0
                        If netInc > 0 Then
                            For Byage = 1 To 10
                                outofschoolbyage(Byage, R, gend) = AMAX(0, outofschoolbyage(Byage, R, gend) - netInc * outofschoolbyage(Byage, R, gend) / outOfSchoolStudents)
                            Next Byage
                        End If

                    End If
                End If
                ' Adds the persons at this grade's age to gross enrollment, using the rate as a
                ' percent of that age group.
                EDPRITOT(R, gend) = EDPRITOT(R, gend) + fagedst(CInt(EDPRISTART(R)) + ob - 1, R, gend) * pristudents(ob, R, gend) / 100.0
            Next ob

            pristudents(1, R, gend) = EDPRIINT(R, gend)
            EDPRITOT(R, gend) = EDPRITOT(R, gend) + fagedst(EDPRISTART(R), R, gend) * pristudents(1, R, gend) / 100.0

            Dim gradsat, ENRDIF As Single
            gradsat = pristudents(CInt(edprilen(R)), R, gend) * (1 - drpoutgr(CInt(edprilen(R))))
            ' Completion is the last grade less its dropouts, plus a shift fading to 0 over 30
            ' years, with a floor of 5. Graduates apply it to the cohort at the age just past the
            ' cycle.
            EDPRICR(R, gend) = AMAX(5.0F, gradsat + ConvergeOverTime1(EDPRICRShift(R, gend), 0.0F, 30))
            sEDPRICR(R, gend) = EDPRICR(R, gend)
            EDPRIGRADS(R, gend) = fagedst(EDPRISTART(R) + edprilen(R), R, gend) * (EDPRICR(R, gend) / 100.0F)

            ' Gross enrollment rate is capped at 150 before the shift is added. The total is then
            ' recomputed from the shifted rate so both agree.
            ENRDIF = Amin(150.0F, EDPRITOT(R, gend) / AMAX(0.0000001, pripop(R, gend)) * 100.0F)
            EDPRIENRG(R, gend) = ENRDIF + edPrienrgshiftCur(R, gend)
            EDPRITOT(R, gend) = EDPRIENRG(R, gend) * pripop(R, gend) / 100.0F

            EDPRITOT(R, 3) += EDPRITOT(R, gend)
            EDPRIGRADS(R, 3) += EDPRIGRADS(R, gend)

            ' Converts cycle survival into a per-grade dropout rate. With survival 81% and length
            ' 3, the rate is 1-0.81^0.5=0.1. Net dropout is then scaled by the current/reference
            ' ratio.
            Dim LifeExpectancy As Double = AMAX(0, 1 - ((EDPRISUR(R, gend) / 100.0F) ^ (1 / (edprilen(R) - 1F))))
            Dim RefLifeExpectancy As Double = AMAX(0, 1 - ((sEDPRISUR(R, gend) / 100.0F) ^ (1 / (edprilen(R) - 1F))))
            Dim Calc As Single = 0
            If RefLifeExpectancy > 0.01 Then
                Calc = AMAX(0, spridropoutnet(R, gend) * (LifeExpectancy / RefLifeExpectancy))
            Else
                ' With a near-zero reference, survival implied by net dropout moves toward 100, at
                ' most 30 points or its remaining gap, and is converted back to a rate.
                Dim SurvPercent As Single = Amin(100, 100 * ((1 - spridropoutnet(R, gend)) ^ (edprilen(R) - 1F)))
                Dim MaxMove = CInt(Floor(100 - SurvPercent))
                SurvPercent = ConvergeOverTimeRate(SurvPercent, 100, Amin(30, MaxMove))
                Calc = AMAX(0, 1 - ((SurvPercent / 100.0F) ^ (1 / (edprilen(R) - 1F))))
            End If
            spridropoutnet(R, gend) = Calc


            Dim i As Single = 0
            ' Runs from the top grade down, so each grade reads last year's lower grade before
            ' that grade is overwritten.
            For jj = CInt(edprilen(R)) To 2 Step -1
                PristudentsNet(jj, R, gend) = PristudentsNet(jj - 1, R, gend) * (1.0F - spridropoutnet(R, gend))
                i = i + fagedst(CInt(EDPRISTART(R)) + jj - 1, R, gend) * PristudentsNet(jj, R, gend) / 100.0
            Next

            PristudentsNet(1, R, gend) = EDPRIINTN(R, gend)
            i = i + fagedst(EDPRISTART(R), R, gend) * PristudentsNet(1, R, gend) / 100.0

            ' Net enrollment adds a shift fading over 40 years and is capped at 100.
            DeclareVars.EDPRIENRN(R, gend) = Amin(100.0F, 100.0F * i / pripop(R, gend) +
                                                ConvergeOverTime1(edprienrnshift(R, gend), 0.0F, 40))

            Dim sEDPRIPER As Single = 0
            Dim gECurrent As Single

            ' Each cohort from the oldest down to 5 moves a fifth of the way toward its younger
            ' neighbour. Going downward keeps the neighbour's prior value as the input.
            For ages = CInt(Commons.NCohorts) To 5 Step -1      'start smoothing backwards
                EdPriPopPer(ages, R, gend) = EdPriPopPer(ages, R, gend) + EdPriPopPer(ages - 1, R, gend) / 5.0F - EdPriPopPer(ages, R, gend) / 5.0F
                sEDPRIPER = sEDPRIPER + EdPriPopPer(ages, R, gend) * agedst(ages, R, gend)
            Next ages

            gECurrent = AMAX(1.0F, Amin(100.0F, EDPRICR(R, gend)))

            ' Completion feeds cohort 4, adjusted by PEPPRI fading to 1 over 15 years, and is
            ' blended in at one fifth.
            gECurrent = AMAX(1.0F, Amin(100.0F, gECurrent * ConvergeOverTime(PEPPRI(R, gend), 1.0F, 15)))

            EdPriPopPer(4, R, gend) = Amin(100.0F, AMAX(0.000001, (4.0F * EdPriPopPer(4, R, gend) + gECurrent) / 5.0F))

            sEDPRIPER = sEDPRIPER + EdPriPopPer(4, R, gend) * agedst(4, R, gend)

            ' The population-weighted attainment share is divided by adult population, plus a
            ' shift fading over 70 years, and kept within 1..100.
            EDPRIPER(R, gend) = AMAX(1.0F, Amin(100.0F, sEDPRIPER / AMAX(0.0000001, AdultPop(R, gend)) +
                                    ConvergeOverTime(EPPShft(R, gend), 0.0F, 70)))

            ' Cohorts 4 and 5 alone give the 15-to-24 share, divided by AdultPop15to24 below.
            EDPRIPER15TO24(R, gend) = CSng(EdPriPopPer(4, R, gend) * agedst(4, R, gend) + EdPriPopPer(5, R, gend) * agedst(5, R, gend))

            EDPRIPER15TO24(R, gend) = AMAX(1.0F, Amin(100.0F, EDPRIPER15TO24(R, gend) / AMAX(0.0000001, AdultPop15to24(R, gend)) + ConvergeOverTime(EPPShft15to24(R, gend), 0.0F, 70)))

        Next gend

        ' Passes both genders' adult and 15-to-24 populations for the regional primary totals.
        PrimaryTotals(R, AdultPop(R, 1), AdultPop(R, 2), AdultPop15to24(R, 1), AdultPop15to24(R, 2))  'pass 15 to 24 values
    End Sub
End Module
