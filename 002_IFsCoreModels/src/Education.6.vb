' For each region, advances primary education by one year after the first. When the region's
' budget flag is set, a spending-driven impact ratio adjusts intake and survival for each gender.
' Per-grade dropout and repetition then move toward zero as survival rises. Grade enrolments are
' rolled forward from the prior year's saved cohorts, giving gross and net enrolment, completion,
' graduates and adult attainment shares. Module arrays carry state between years, including saved
' cohorts, PristudentsNet, spridropoutnet and EdPriPopPer. PrimaryTotals_new_init then aggregates
' each region once its gender loop ends.
Imports IFs.Data
Imports IFs.Data.WorkingStorage
Imports NLog

Partial Public Module Education

    Private Sub ifsEducPri2_new_init()
        ' sErrorSub names the stage being computed so an error report can say where it failed, and
        ' it is updated with the region name inside the loop.
        sErrorSub = "IFsEducPri All years but First After Budget: Primary: "

        Dim temporary_eqn As Single

        For gd = 1 To NR
            sErrorSub = "IFsEducPri All years but First After Budget: Primary: " & GRPS(1, gd)
            ' Intake and survival are adjusted only when the budget flag is nonzero; otherwise
            ' fEdIntk and fEdSurv keep their earlier contents, which the impact trackers still
            ' read further down.
            If edbudgon(gd) <> 0 Then
                ' The impact ratio is treated as a multiplier where 1 means no change; it is also
                ' stored in EXTRASTDRATIO column 1.
                BudgetImpactParam = CalcBudgetImpact("Primary", gd, spendcostRI(gd))
                EXTRASTDRATIO(gd, 1) = BudgetImpactParam
                For g = 1 To NGender - 1
                    Dim fl As Single = FlowFactor(BudgetImpactParam, EDPRIINTN(gd, g), 100, sedpriintn(gd, g), edprilen(gd), "Intk")
                    Dim adj As Single = 100 * (BudgetImpactParam - 1) * fl
                    If sCostPerDelta(gd, 1) > 1 Then
                        adj = AMAX(0, adj)
                    End If
                    ' If any intake multiplier or gdsm(gd,3) differs from 1, intake is only
                    ' clamped to 1..100; otherwise the step is held within MxIntUp/MxIntDown of
                    ' last year's pre-quality value. Example: intake 80, ratio 1.1 gives
                    ' 80*(1+0.1*0.2)=81.6; ratio 0.9 is floored to 0.98, giving 79.68.
                    If edpriintnm(gd, g) <> 1 Or edpriintnm(gd, NGender) <> 1 Or gdsm(gd, 3) <> 1 Then
                        fEdIntk(gd, g, 1) = Amin(100, AMAX(1, EDPRIINTN(gd, g) * (1 + (AMAX(BudgetImpactParam, 0.98) - 1) * ((100 - EDPRIINTN(gd, g)) / 100))))
                    Else
                        fEdIntk(gd, g, 1) = Amin(sEdPriIntN_pre_qtql(gd, g) + MxIntUp, AMAX(sEdPriIntN_pre_qtql(gd, g) - MxIntDown, EDPRIINTN(gd, g) * (1 + (AMAX(BudgetImpactParam, 0.98) - 1) * ((100 - EDPRIINTN(gd, g)) / 100))))
                    End If
                    EDPRIINTN(gd, g) = AMAX(0.0001, Amin(100, fEdIntk(gd, g, 1)))
                    ' Saved before the quality multiplier is applied, so next year's band is
                    ' measured from the unmultiplied value.
                    sEdPriIntN_pre_qtql(gd, g) = EDPRIINTN(gd, g)
                    ' Net-to-gross-next intake ratio converges to 1 as survival moves from its
                    ' initial value toward 90, or over 10 years once initial survival is already
                    ' 90 or more.
                    If i1EdPriSur(gd, g) < 90 Then
                        EDPRIINTNEXT(gd, g) = EDPRIINTN(gd, g) * ConvergeOverPath(EdPriIntnRat(gd, g), 1, EDPRISUR(gd, g), i1EdPriSur(gd, g), 90)
                    Else
                        EDPRIINTNEXT(gd, g) = EDPRIINTN(gd, g) * ConvergeOverTime1(EdPriIntnRat(gd, g), 1, 10)
                    End If
                    ' Gross intake adds grade-1 overage entrants, scaled by current over initial
                    ' net intake, capped at 270.
                    EDPRIINT(gd, g) = AMAX(0.0001, Amin(270, EDPRIINTNEXT(gd, g) + OverageInGr1Pcnt(gd, g) * EDPRIINTN(gd, g) / iEdIntk(gd, g, 1)))
                    ' The quality multiplier scales both intakes, so EDPRIINTNEXT is recomputed
                    ' from the adjusted net intake.
                    EDPRIINTN(gd, g) = AMAX(0.0001, Amin(100, EDPRIINTN(gd, g) * edqtqltrm(gd, 1)))
                    EDPRIINT(gd, g) = AMAX(0.0001, Amin(270, EDPRIINT(gd, g) * edqtqltrm(gd, 1)))
                    If i1EdPriSur(gd, g) < 90 Then
                        EDPRIINTNEXT(gd, g) = EDPRIINTN(gd, g) * ConvergeOverPath(EdPriIntnRat(gd, g), 1, EDPRISUR(gd, g), i1EdPriSur(gd, g), 90)
                    Else
                        EDPRIINTNEXT(gd, g) = EDPRIINTN(gd, g) * ConvergeOverTime1(EdPriIntnRat(gd, g), 1, 10)
                    End If
                Next

                ' Survival follows the intake pattern, but the unbanded branch caps at 120 before
                ' the final clamp to 100.
                For g = 1 To NGender - 1
                    Dim fl As Single = FlowFactor(BudgetImpactParam, EDPRISUR(gd, g), 100, sEDPRISUR(gd, g), edprilen(gd), "Sur")
                    Dim adj As Single = 100 * (BudgetImpactParam - 1) * fl
                    If sCostPerDelta(gd, 1) > 1 Then
                        adj = AMAX(0, adj)
                    End If
                    If edprisurm(gd, NGender) <> 1 Or edprisurm(gd, g) <> 1 Or gdsm(gd, 3) <> 1 Then
                        fEdSurv(gd, g, 1) = Amin(120, AMAX(1, EDPRISUR(gd, g) * (1 + (AMAX(BudgetImpactParam, 0.98) - 1) * ((100 - EDPRISUR(gd, g)) / 100))))
                    Else
                        fEdSurv(gd, g, 1) = Amin(sEdPriSur_pre_qtql(gd, g) + MxSurUp, AMAX(sEdPriSur_pre_qtql(gd, g) - MxSurDown, EDPRISUR(gd, g) * (1 + (AMAX(BudgetImpactParam, 0.98) - 1) * ((100 - EDPRISUR(gd, g)) / 100))))
                    End If
                    EDPRISUR(gd, g) = AMAX(0.0001, Amin(100, fEdSurv(gd, g, 1)))
                    sEdPriSur_pre_qtql(gd, g) = EDPRISUR(gd, g)
                    EDPRISUR(gd, g) = AMAX(0.0001, Amin(100, EDPRISUR(gd, g) * edqtqltrm(gd, 1)))
                Next
            End If

            ' Index 3 holds the sum over genders, so it is reset before the gender loop
            ' accumulates into it.
            EDPRITOT(gd, 3) = 0
            EDPRIGRADS(gd, 3) = 0
            For g = 1 To NGender - 1
                ' Each impact tracker is scaled by 0.8+0.2*(current/initial); a ratio of 1.5
                ' raises it by 10%.
                sIntakeImpact(gd, g, 1) = 0.8 * sIntakeImpact(gd, g, 1) + 0.2 * sIntakeImpact(gd, g, 1) * fEdIntk(gd, g, 1) / iEdIntk(gd, g, 1)
                sSurvImpact(gd, g, 1) = 0.8 * sSurvImpact(gd, g, 1) + 0.2 * sSurvImpact(gd, g, 1) * fEdSurv(gd, g, 1) / iEdSurv(gd, g, 1)
                ' Only drpoutgr(1) from this spread is used, for first-grade dropouts; drpoutgr is
                ' overwritten per grade further down.
                DropoutSpread(edprilen(gd), EDPRISUR(gd, g), drpoutgr)
                EDPRITOT(gd, g) = 0
                DropOut1st_No(gd, g) = drpoutgr(1) * fagedst(edpristart(gd) + 1, gd, g) * SaveStudentCohorts(gd, 1, g, 1) / 100
                ' With initial survival above 90, grade dropout decays toward 0 over 15 years.
                ' Otherwise it closes the share of its distance to 0 that survival has gained
                ' toward 100, and a fall in survival may raise it by up to 20%. Example: initial
                ' 60, now 80 gives 0.5, so dropout halves.
                If i1EdPriSur(gd, g) > 90 Then
                    For j As Integer = 1 To edprilen(gd)
                        EdPriDropoutByGrade(j, gd, g) = ConvergeOverTime1(i1EdPriDropoutByGrade(j, gd, g), 0, 15)
                    Next
                Else
                    temporary_eqn = AMAX(-0.2, Amin(1, (EDPRISUR(gd, g) - i1EdPriSur(gd, g)) / (100 - i1EdPriSur(gd, g))))
                    For j As Integer = 1 To edprilen(gd)
                        EdPriDropoutByGrade(j, gd, g) = AMAX(0.0, Amin(0.9, i1EdPriDropoutByGrade(j, gd, g) + temporary_eqn * (0 - i1EdPriDropoutByGrade(j, gd, g))))
                    Next
                End If

                ' Repetition rates converge to 0 along the survival path toward 100, or over 10
                ' years once initial survival reaches 95.
                For j As Integer = 1 To edprilen(gd)
                    If i1EdPriSur(gd, g) < 95 Then
                        RptGr(j) = ConvergeOverPath(edPriRptrGr(j, gd, g), 0, EDPRISUR(gd, g), i1EdPriSur(gd, g), 100)
                    Else
                        RptGr(j) = ConvergeOverTime1(edPriRptrGr(j, gd, g), 0, 10)
                    End If
                Next

                ' The last grade is skipped because its dropout is recomputed from completion
                ' below.
                For j As Integer = 1 To edprilen(gd) - 1
                    EdPriDropoutByGrade(j, gd, g) = AMAX(0.0, Amin(0.9, EdPriDropoutByGrade(j, gd, g) * (If(edpridrpgrdm(gd, NGender) <> 1, edpridrpgrdm(gd, NGender), edpridrpgrdm(gd, g)))))
                Next

                ' Grade 1 is inflated by repeaters: intake 100 with repetition 0.2 gives 125.
                pristudents(1, gd, g) = EDPRIINT(gd, g) / (1 - RptGr(1))

                If edPrienrggr1shift(gd, g) < 1 Then
                    If i1EdPriSur(gd, g) < 90 Then
                        pristudents(1, gd, g) = AMAX(5, EDPRIINT(gd, g) + sEDPRIINT(gd, g) * (ConvergeOverPath(edPrienrggr1shift(gd, g), 1, EDPRISUR(gd, g), i1EdPriSur(gd, g), 90) - 1))
                    Else
                        pristudents(1, gd, g) = AMAX(5, EDPRIINT(gd, g) + sEDPRIINT(gd, g) * (ConvergeOverTime(edPrienrggr1shift(gd, g), 1, 10) - 1))
                    End If
                End If

                ' Grade j takes last year's grade j-1 minus dropouts and repeaters, plus grade j's
                ' own repeaters. Example: 90*(1-0.05-0.1)=76.5 before repeaters, floored at 5.
                For j As Integer = 2 To edprilen(gd)
                    pristudents(j, gd, g) = AMAX(5, SaveStudentCohorts(gd, j - 1, g, 1) * (1 - EdPriDropoutByGrade(j - 1, gd, g) - RptGr(j - 1)))
                    pristudents(j, gd, g) = pristudents(j, gd, g) + SaveStudentCohorts(gd, j, g, 1) * RptGr(j)
                    pristudents(j, gd, g) = pristudents(j, gd, g) * Amin(3, AMAX(0.05, If(edprienrm(gd, NGender) <> 1, edprienrm(gd, NGender), edprienrm(gd, g))))
                Next

                EDPRITOT(gd, g) = 0
                ' Dropout per grade is copied into drpoutgr, and enrolment rates are weighted by
                ' each grade's age-share to form a headcount.
                For j As Integer = 1 To edprilen(gd)
                    drpoutgr(j) = EdPriDropoutByGrade(j, gd, g)
                    pristudents(j, gd, g) = pristudents(j, gd, g) * (If(edprienrgrdm(gd, NGender) <> 1, edprienrgrdm(gd, NGender), edprienrgrdm(gd, g)))
                    EDPRITOT(gd, g) = EDPRITOT(gd, g) + fagedst(edpristart(gd) + j - 1, gd, g) * pristudents(j, gd, g) / 100
                Next

                ' Completion is last-grade enrolment surviving its dropout, floored at 5;
                ' last-grade dropout is then re-derived so it stays consistent with that floor.
                ' Example: 80 with 0.1 gives 72, and (80-72)/80=0.1.
                temporary_eqn = pristudents(edprilen(gd), gd, g) * (1 - drpoutgr(edprilen(gd)))
                EDPRICR(gd, g) = AMAX(5, temporary_eqn)
                EdPriDropoutByGrade(edprilen(gd), gd, g) = AMAX(0.005, (pristudents(edprilen(gd), gd, g) - EDPRICR(gd, g)) / pristudents(edprilen(gd), gd, g))

                For j As Integer = 1 To edprilen(gd)
                    EDPRIENRGGRD(gd, j, g) = pristudents(j, gd, g)
                    EDPRIDRPGRD(gd, j, g) = EdPriDropoutByGrade(j, gd, g)
                Next

                sEDPRICR(gd, g) = EDPRICR(gd, g)
                EDPRIGRADS(gd, g) = fagedst(edpristart(gd) + edprilen(gd), gd, g) * (EDPRICR(gd, g) / 100)

                ' Gross enrolment is a percent of primary-age population capped at 250; after the
                ' shift is added, the headcount is rebuilt so both agree.
                EDPRIENRG(gd, g) = Amin(250, EDPRITOT(gd, g) / AMAX(0.0000001, pripop(gd, g)) * 100)
                EDPRIENRG(gd, g) = EDPRIENRG(gd, g) + edPrienrgshiftCur(gd, g)
                EDPRITOT(gd, g) = EDPRIENRG(gd, g) * pripop(gd, g) / 100

                EDPRITOT(gd, 3) = EDPRITOT(gd, 3) + EDPRITOT(gd, g)
                EDPRIGRADS(gd, 3) = EDPRIGRADS(gd, 3) + EDPRIGRADS(gd, g)

                ' Survival is turned into an equivalent dropout per transition over edprilen-1
                ' steps. Example: edprilen 3 with survival 81 gives 1-0.9=0.1. This needs edprilen
                ' above 1.
                Dim s_ As Double = AMAX(0, 1 - (EDPRISUR(gd, g) / 100) ^ (1 / (edprilen(gd) - 1)))
                Dim ss_ As Double = AMAX(0, 1 - (sEDPRISUR(gd, g) / 100) ^ (1 / (edprilen(gd) - 1)))

                ' Net dropout follows the ratio of current to prior equivalent dropout. Near zero,
                ' the implied survival is moved toward 100 at a rate limited to 30.
                If ss_ > 0.01 Then
                    temporary_eqn = AMAX(0, spridropoutnet(gd, g) * (s_ / ss_))
                Else
                    Dim currentPct As Double = Amin(100, 100 * (1 - spridropoutnet(gd, g)) ^ (edprilen(gd) - 1))
                    Dim delta As Integer = Math.Floor(100 - currentPct)
                    currentPct = ConvergeOverTimeRate(currentPct, 100, Amin(30, delta))
                    temporary_eqn = AMAX(0, 1 - (currentPct / 100) ^ (1 / (edprilen(gd) - 1)))
                End If
                spridropoutnet(gd, g) = temporary_eqn

                For j As Integer = 1 To edprilen(gd)
                    EdPriDropoutByGradeNet(j, gd, g) = EdPriDropoutByGrade(j, gd, g)
                Next

                If i1EdPriSur(gd, g) = 100 Then
                    temporary_eqn = 1
                Else
                    temporary_eqn = (sEDPRISUR(gd, g) - i1EdPriSur(gd, g)) / (100 - i1EdPriSur(gd, g))
                End If

                ' This must run before the roll-forward below overwrites PristudentsNet, since a
                ' non-unit grade multiplier is rescaled by last year's net-to-gross ratio.
                For j As Integer = 1 To edprilen(gd)
                    NByGGrd(j) = If(edprienrgrdm(gd, NGender) <> 1, edprienrgrdm(gd, NGender), edprienrgrdm(gd, g))
                    If Not NByGGrd(j) = 1 Then
                        NByGGrd(j) = NByGGrd(j) * PristudentsNet(j, gd, g) / SaveStudentCohorts(gd, j, g, 1)
                    End If
                Next

                ' The loop runs downward so each grade reads last year's value of the grade below
                ' before that value is replaced.
                For j As Integer = edprilen(gd) To 2 Step -1
                    PristudentsNet(j, gd, g) = PristudentsNet(j - 1, gd, g) * (1 - EdPriDropoutByGradeNet(j - 1, gd, g))
                    ' Only the final grade receives an enrolment shift, and only when it exceeds
                    ' 1.
                    If j = edprilen(gd) And edPrienrggrshift(j, gd, g) > 1 Then
                        If i1EdPriSur(gd, g) < 90 Then
                            PristudentsNet(j, gd, g) = AMAX(5, PristudentsNet(j, gd, g) * ConvergeOverPath(edPrienrggrshift(j, gd, g), 1, EDPRISUR(gd, g), i1EdPriSur(gd, g), 90))
                        Else
                            PristudentsNet(j, gd, g) = AMAX(5, PristudentsNet(j, gd, g) * ConvergeOverTime(edPrienrggrshift(j, gd, g), 1, 10))
                        End If
                    End If
                    PristudentsNet(j, gd, g) = PristudentsNet(j, gd, g) * Amin(2, AMAX(1, If(edpriintnm(gd, NGender) <> 1, edpriintnm(gd, NGender), edpriintnm(gd, g))))
                    PristudentsNet(j, gd, g) = PristudentsNet(j, gd, g) * Amin(3, AMAX(0.05, If(edprienrm(gd, NGender) <> 1, edprienrm(gd, NGender), edprienrm(gd, g))))
                Next

                ' Grade-1 net enrolment is net intake plus an age shift that converges to 0.
                If i1EdPriSur(gd, g) < 95 Then
                    PristudentsNet(1, gd, g) = AMAX(5, EDPRIINTN(gd, g) + ConvergeOverPath(PrimAgeG1Shift(gd, g), 0, sEDPRISUR(gd, g), i1EdPriSur(gd, g), 100))
                Else
                    PristudentsNet(1, gd, g) = AMAX(5, EDPRIINTN(gd, g) + ConvergeOverTime1(PrimAgeG1Shift(gd, g), 0, 10))
                End If

                ' Grades above 1 are capped at 100 after the multiplier, then weighted by
                ' age-share into a net headcount.
                Dim netEnrolled As Double = 0
                For j As Integer = 1 To edprilen(gd)
                    PristudentsNet(j, gd, g) = PristudentsNet(j, gd, g) * NByGGrd(j)
                    If j > 1 Then
                        PristudentsNet(j, gd, g) = Amin(100, PristudentsNet(j, gd, g))
                    End If
                    netEnrolled = netEnrolled + fagedst(edpristart(gd) + j - 1, gd, g) * PristudentsNet(j, gd, g) / 100
                Next

                EDPRIENRN(gd, g) = Amin(100, 100 * netEnrolled / pripop(gd, g))
                EDPRIPER(gd, g) = 0
                ' Each five-year age cohort moves a fifth of the way toward the younger cohort's
                ' attainment share. Running downward lets cohort j-1 still hold its old value when
                ' it is read.
                For j = NCohorts To 5 Step -1
                    EdPriPopPer(j, gd, g) = EdPriPopPer(j, gd, g) + EdPriPopPer(j - 1, gd, g) / 5 - EdPriPopPer(j, gd, g) / 5
                    EDPRIPER(gd, g) = EDPRIPER(gd, g) + EdPriPopPer(j, gd, g) * agedst(j, gd, g)
                Next

                temporary_eqn = AMAX(1, Amin(100, EDPRICR(gd, g)))
                ' New completers enter cohort 4 at the completion rate, scaled by PEPPRI
                ' converging to 1 over 15 years, and blended 4:1 with the old value.
                temporary_eqn = AMAX(1, Amin(100, temporary_eqn * ConvergeOverTime(PEPPRI(gd, g), 1, 15)))

                EdPriPopPer(4, gd, g) = Amin(100, AMAX(0.000001, (4 * EdPriPopPer(4, gd, g) + temporary_eqn) / 5))
                EDPRIPER(gd, g) = EDPRIPER(gd, g) + EdPriPopPer(4, gd, g) * agedst(4, gd, g)
                ' The weighted attainment total becomes a percent of adults, plus a shift fading
                ' to 0 over 70 years; the 15-24 figure uses cohorts 4 and 5 only.
                EDPRIPER(gd, g) = AMAX(1, Amin(100, EDPRIPER(gd, g) / AMAX(0.0000001, AdultPop(gd, g)) + ConvergeOverTime(EPPShft(gd, g), 0, 70)))
                EDPRIPER15TO24(gd, g) = EdPriPopPer(4, gd, g) * agedst(4, gd, g) + EdPriPopPer(5, gd, g) * agedst(5, gd, g)
                EDPRIPER15TO24(gd, g) = AMAX(1, Amin(100, EDPRIPER15TO24(gd, g) / AMAX(0.0000001, AdultPop15to24(gd, g)) + ConvergeOverTime(EPPShft15to24(gd, g), 0, 70)))
            Next
            ' Region totals use the adult populations of genders 1 and 2.
            PrimaryTotals_new_init(gd, AdultPop(gd, 1), AdultPop(gd, 2), AdultPop15to24(gd, 1), AdultPop15to24(gd, 2))
        Next
        ' The previous error label is restored so outer code reports its own stage.
        sErrorSub = PrevsErrorSub
    End Sub

End Module
