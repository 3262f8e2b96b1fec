' Computes the primary-school pass for every year after the first, plus two supporting routines,
' per region R and gender. The main routine reads intake and survival rates from GDP-per-capita
' lookup tables and adds fading shift terms. It caps the rates, passes them through FlowGoals and
' gender parity, then moves last year's grade cohorts forward using dropout and repetition rates.
' CalcPopAllLevels_New_Init fills pripop and the school-age population sums from the age
' distribution fagedst. The main routine reads pripop, and it reads sEDPRIINT and mEdPriSur, which
' EducSaveForNextYear_New_Init writes at the end of a year as values for the next year.
Imports IFs.Data

Partial Public Module Education
    ' Arrays for Primary only

    ' Arrays for Primary population

    Private Sub ifsEducPri_new_init_AllButFirst(ByVal context As IFs.Data.IForecastContext)
        Dim skf As Single
        Dim R As Integer, gndr As Integer, GCt As Integer
        Dim IntakeImpact As Single, runut68n As Single, runut69n As Single, runut65u As Single
        Dim ISURVIVEDU As Single, SurvRate95 As Single, SurvRate00 As Single, SurvBase As Single, SurvImpact As Single
        Dim doneut As Boolean, dOne As Boolean
        Dim runut30m As Integer
        Dim iIntkImpact As Single
        Dim intGrades As Integer, idummy As Integer, dmmy As Integer, fgh As Integer

        sErrorSub = "IFsEducPri All years but First Before Budget: Primary: "

        For R = 1 To NR
            sErrorSub = "IFsEducPri All years but First Before Budget: Primary: " & GRPS(1, R)
            Call InitTots(R, "Pri")

            For gndr = 1 To NGender - 1
                If gndr = 1 Then
                    If context.HistoricMode Then
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Net Intake Rate Male(1992)", GDPPCP(R), IntakeImpact, context)
                    Else
                        TbName = "GDP/Capita (PPP 2011) Versus Primary Net Intake Rate Male (" & BaseYear & ") Log"
                        TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, context)
                        Call XYTABL(TbName, GDPPCP(R), IntakeImpact, context)
                    End If
                Else
                    If context.HistoricMode Then
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Net Intake Rate Female(1992)", GDPPCP(R), IntakeImpact, context)
                    Else
                        TbName = "GDP/Capita (PPP 2011) Versus Primary Net Intake Rate Female (" & BaseYear & ") Log"
                        TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, context)
                        Call XYTABL(TbName, GDPPCP(R), IntakeImpact, context)
                    End If
                End If

                Dim intkyear As Integer
                ' A positive intake shift is given a 500-year horizon, so it barely fades. A zero
                ' or negative shift is given 15 years.
                intkyear = (If(edpriintnshift(R, gndr) > 0, 500, 15))
                IntakeImpact += ConvergeOverTimeSmooth(edpriintnshift(R, gndr), 0, intkyear, True) 'New(5/20/2020) EdPrimaryIntake.vba lines 19 ' Next year, assume this parameter "shift" retains some inertia and declines slightly
                doneut = True
                If doneut = True Then
                    If Not context.HistoricMode Then
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Net Intake Rate Total(1992)", GDPPCP(R), runut68n, context)
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Net Intake Rate Total(2000)", GDPPCP(R), runut69n, context)
                        runut69n = AMAX(1, runut69n)
                        runut68n = AMAX(1, Amin(runut69n, runut68n))
                        ' Clamps GDP per capita times 10 to the range 10..20. For example 0.5
                        ' gives 10, 1.5 gives 15 and 3 gives 20.
                        runut65u = AMAX(10, Amin(20, GDPPCP(R) * 10))
                        IntakeImpact += (IY - 1) / runut65u * (runut69n - runut68n)
                    End If
                End If
                EDPRIINTN(R, gndr) = AMAX(1, IntakeImpact)
                iEdIntk(R, gndr, 1) = EDPRIINTN(R, gndr)
                EDPRIINTN(R, gndr) = AMAX(1, Amin(100, EDPRIINTN(R, gndr)))
                FlowGoals(gEDPRIINTN(R, gndr), EDPRIINTN(R, gndr), edpriintngr(R, gndr), edpriintngr(R, NGender), 50, 100, 3, edpriintntrgtyr(R), iEDPRIINTN(R, gndr))
            Next gndr

            Call GenderParityCalc(edprigndreqintn(R), EDPRIINTN(R, 1), EDPRIINTN(R, 2), "Pri")

            For gndr = 1 To NGender - 1
                If gndr = 1 Then
                    If context.HistoricMode Then
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Survival Rate Male(1970)", GDPPCP(R), SurvBase, context)
                    Else
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Survival Rate Male(1970)", GDPPCP(R), ISURVIVEDU, context)
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Survival Rate Male(1995)", GDPPCP(R), SurvRate95, context)
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Survival Rate Male(2000)", GDPPCP(R), SurvRate00, context)
                        TbName = "GDP/Capita (PPP 2011) Versus Primary Survival Rate Male (" & BaseYear & ") Log"
                        TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, context)
                        Call XYTABL(TbName, GDPPCP(R), SurvBase, context)
                    End If
                Else
                    If context.HistoricMode Then
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Survival Rate Female(1970)", GDPPCP(R), SurvBase, context)
                    Else
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Survival Rate Female(1970)", GDPPCP(R), ISURVIVEDU, context)
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Survival Rate Female(1995)", GDPPCP(R), SurvRate95, context)
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Survival Rate Female(2000)", GDPPCP(R), SurvRate00, context)
                        TbName = "GDP/Capita (PPP 2011) Versus Primary Survival Rate Female (" & BaseYear & ") Log"
                        TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, context)
                        Call XYTABL(TbName, GDPPCP(R), SurvBase, context)
                    End If
                End If
                ' Same asymmetric horizon as intake: a positive survival shift gets 500 years,
                ' otherwise 20.
                Dim surv As Integer = If(edprisurshift(R, gndr) > 0, 500, 20)
                SurvImpact = AMAX(1, SurvBase + ConvergeOverTimeSmooth(edprisurshift(R, gndr), 0, surv, True))
                dOne = True
                If dOne = True Then
                    If Not context.HistoricMode Then
                        SurvRate95 = AMAX(1, SurvRate95)
                        ISURVIVEDU = AMAX(1, Amin(SurvRate95, ISURVIVEDU))
                        ' GDP per capita times 20, clamped to 30..40. For example 1.75 gives 35.
                        runut65u = AMAX(30, Amin(40, GDPPCP(R) * 20))
                        ' The drift toward the 1995 survival curve is stored in sEDPRISUR_SS as
                        ' well as added to SurvImpact.
                        sEDPRISUR_SS(R, gndr) = (IY - 1) / runut65u * (SurvRate95 - ISURVIVEDU)
                        SurvImpact = SurvImpact + sEDPRISUR_SS(R, gndr)
                    End If
                End If


                runut30m = CInt(1) '(1-dDisplEff) - the effects of displacement are ignored - 12/6/2016
                EDPRISUR(R, gndr) = AMAX(1, SurvImpact * runut30m)
                ' Adds the security effect, limited to ±5 points. Column 1 of EdEnrSecurImpact is
                ' used for both genders.
                EDPRISUR(R, gndr) = EDPRISUR(R, gndr) + AMAX(-5, Amin(5, EdEnrSecurImpact(R, 1)))
                ' As with intake, the uncapped survival value is recorded before it is clamped to
                ' 1..100.
                iEdSurv(R, gndr, 1) = EDPRISUR(R, gndr)
                EDPRISUR(R, gndr) = AMAX(1, Amin(100, EDPRISUR(R, gndr)))
                FlowGoals(gEDPRISUR(R, gndr), EDPRISUR(R, gndr), edprisurgr(R, gndr), edprisurgr(R, NGender), 65, 100, 3, edprisurtrgtyr(R), iEDPRISUR(R, gndr))
            Next gndr

            Call GenderParityCalc(edprigndreqsur(R), EDPRISUR(R, 1), EDPRISUR(R, 2), "Pri")

            For gndr = 1 To NGender - 1
                ' the EDUP      R Path
                If i1EdPriSur(R, gndr) < 90 Then
                    ' While last year's survival is under 90, the net-to-gross intake ratio moves
                    ' toward 1 as survival rises from i1EdPriSur toward 90. Otherwise it moves
                    ' toward 1 over 10 years.
                    EDPRIINTNEXT(R, gndr) = EDPRIINTN(R, gndr) * ConvergeOverPath(EdPriIntnRat(R, gndr), 1, EDPRISUR(R, gndr), i1EdPriSur(R, gndr), 90) ' R to '1 to '1
                Else
                    EDPRIINTNEXT(R, gndr) = EDPRIINTN(R, gndr) * ConvergeOverTime1(EdPriIntnRat(R, gndr), 1, 10)
                End If

                ' Runs before OverageInGr1Pcnt is added to form gross intake on the next line.
                Call OverAgeCalcNew_new_init(R, gndr)

                EDPRIINT(R, gndr) = EDPRIINTNEXT(R, gndr) + OverageInGr1Pcnt(R, gndr)

                ' Converts the enrollment rate from the intake and survival percentages into a
                ' headcount of the primary-age population.
                ud_EdEnrGCt(R, gndr, 1) = pripop(R, gndr) * CalcEnrfromIntakeNSurv(edprilen(R), EDPRIINT(R, gndr), EDPRISUR(R, gndr), 9999) / 100

                If iEDPRISUR(R, gndr) > 90 Then
                    edPrienrgshiftCur(R, gndr) = ConvergeOverTime1(edPrienrgshift(R, gndr), 0, 20)
                Else
                    ' Scales the enrollment shift by the remaining survival gap. With shift 4,
                    ' mEdPriSur 85 and iEDPRISUR 70, the result is 4*15/30 = 2. This branch needs
                    ' iEDPRISUR at 90 or below, so the divisor is at least 10.
                    edPrienrgshiftCur(R, gndr) = edPrienrgshift(R, gndr) * (100 - mEdPriSur(R, gndr)) / (100 - iEDPRISUR(R, gndr))
                End If

                ud_EdEnrGCt(R, gndr, 1) = ud_EdEnrGCt(R, gndr, 1) + pripop(R, gndr) * edPrienrgshiftCur(R, gndr) / 100

                ' Rebuilds intake from the stored uncapped value times sIntakeImpact, clamped to
                ' 1..100.
                iIntkImpact = AMAX(1, Amin(100, iEdIntk(R, gndr, 1) * sIntakeImpact(R, gndr, 1)))
                ' With any positive growth rate or a target year, intake is at least the FlowGoals
                ' goal. With a negative rate it can only fall. Otherwise the scaled value is used
                ' as is.
                If edpriintngr(R, gndr) > 0 Or edpriintngr(R, NGender) > 0 Or edpriintntrgtyr(R) > 0 Then
                    EDPRIINTN(R, gndr) = AMAX(gEDPRIINTN(R, gndr), iIntkImpact)
                ElseIf edpriintngr(R, gndr) < 0 Or edpriintngr(R, NGender) < 0 Then
                    EDPRIINTN(R, gndr) = Amin(EDPRIINTN(R, gndr), iIntkImpact)
                Else
                    EDPRIINTN(R, gndr) = iIntkImpact
                End If

                ' Survival gets the same treatment, but only the goal floor for positive growth or
                ' a target year applies.
                EDPRISUR(R, gndr) = AMAX(1, Amin(100, iEdSurv(R, gndr, 1) * sSurvImpact(R, gndr, 1)))
                If edprisurtrgtyr(R) > 0 Or edprisurgr(R, gndr) > 0 Or edprisurgr(R, NGender) > 0 Then
                    EDPRISUR(R, gndr) = AMAX(gEDPRISUR(R, gndr), EDPRISUR(R, gndr))
                End If
            Next gndr

            Call GenderParityCalc(edprigndreqintn(R), EDPRIINTN(R, 1), EDPRIINTN(R, 2), "Pri")
            Call GenderParityCalc(edprigndreqsur(R), EDPRISUR(R, 1), EDPRISUR(R, 2), "Pri")


            ' Enrollment/students calculations
            For GCt = 1 To NGender - 1
                ' Next R line(3/24/2020)
                EDPRIINTN(R, GCt) = AMAX(1, Amin(100, EDPRIINTN(R, GCt) * If(edpriintnm(R, NGender) <> 1, edpriintnm(R, NGender), edpriintnm(R, GCt))))
                ' A total-level multiplier (index NGender) other than 1 takes precedence over the
                ' gender-specific one. The result is clamped to 1..100, as is intake above.
                EDPRISUR(R, GCt) = AMAX(1, Amin(100, EDPRISUR(R, GCt) * If(edprisurm(R, NGender) <> 1, edprisurm(R, NGender), edprisurm(R, GCt))))
                ' the EDUP      R Path
                If i1EdPriSur(R, GCt) < 90 Then
                    EDPRIINTNEXT(R, GCt) = EDPRIINTN(R, GCt) * ConvergeOverPath(EdPriIntnRat(R, GCt), 1, EDPRISUR(R, GCt), i1EdPriSur(R, GCt), 90) ' R to '1 to '1
                Else
                    EDPRIINTNEXT(R, GCt) = EDPRIINTN(R, GCt) * ConvergeOverTime1(EdPriIntnRat(R, GCt), 1, 10)
                End If

                EDPRIINT(R, GCt) = EDPRIINTNEXT(R, GCt) + OverageInGr1Pcnt(R, GCt)
                iEdIntk(R, GCt, 1) = EDPRIINTN(R, GCt)
                iEdSurv(R, GCt, 1) = EDPRISUR(R, GCt)
                intGrades = CInt(edprilen(R))  ' Use temp variables to speed up next loop
                For idummy = 1 To intGrades
                    drpoutgr(idummy) = EdPriDropoutByGrade(idummy, R, GCt)
                Next idummy

                If i1EdPriSur(R, GCt) > 90 Then
                    For idummy = 1 To CInt(edprilen(R))
                        EdPriDropoutByGrade(idummy, R, GCt) = ConvergeOverTime1(i1EdPriDropoutByGrade(idummy, R, GCt), 0, 15)
                    Next idummy
                Else
                    ' skf is the share of the survival gap closed since last year. With i1EdPriSur
                    ' 80 and EDPRISUR 90, skf = 10/20 = 0.5, so a 0.10 dropout rate becomes 0.05.
                    ' The floor of -0.2 lets dropout rise by up to 20% when survival falls.
                    skf = AMAX(-0.2, Amin(1, (EDPRISUR(R, GCt) - i1EdPriSur(R, GCt)) / (100 - i1EdPriSur(R, GCt))))
                    For idummy = 1 To CInt(edprilen(R))
                        EdPriDropoutByGrade(idummy, R, GCt) = AMAX(0, Amin(0.9, i1EdPriDropoutByGrade(idummy, R, GCt) + skf * (0 - i1EdPriDropoutByGrade(idummy, R, GCt))))
                    Next idummy
                End If

                ' The dropout multiplier uses the same rule: total level first if not 1. Rates are
                ' kept within 0..0.9.
                For idummy = 1 To CInt(edprilen(R))
                    ' Next R line(3/24/2020)
                    EdPriDropoutByGrade(idummy, R, GCt) = AMAX(0, Amin(0.9, EdPriDropoutByGrade(idummy, R, GCt) * If(edpridrpgrdm(R, NGender) <> 1, edpridrpgrdm(R, NGender), edpridrpgrdm(R, GCt))))
                Next idummy

                ' Save the student cohorts before applying DV to the next year to account for slope-changing yearly
                For dmmy = 1 To CInt(edprilen(R))
                    ' Last year's cohorts are copied before pristudents is overwritten in place.
                    ' Each grade below needs the old values of both its own grade and the grade
                    ' before it.
                    SaveStudentCohorts(R, dmmy, GCt, 1) = pristudents(dmmy, R, GCt)

                Next dmmy

                For dmmy = 1 To CInt(edprilen(R))
                    If i1EdPriSur(R, GCt) < 95 Then
                        ' Repetition rates fall toward 0 as survival rises toward 100 (or over 10
                        ' years once survival is at 95 or above).
                        RptGr(dmmy) = ConvergeOverPath(edPriRptrGr(dmmy, R, GCt), 0, EDPRISUR(R, GCt), i1EdPriSur(R, GCt), 100)
                    Else
                        RptGr(dmmy) = ConvergeOverTime1(edPriRptrGr(dmmy, R, GCt), 0, 10)
                    End If
                Next dmmy

                ' Grade 1 entrants include repeaters. Intake 95 with a repetition rate of 0.05
                ' gives 95/0.95 = 100.
                pristudents(1, R, GCt) = EDPRIINT(R, GCt) / (1 - RptGr(1))
                'updated line from the Old one (3/24/2020)
                If edPrienrggr1shift(R, GCt) < 1 Then
                    If i1EdPriSur(R, GCt) < 90 Then
                        pristudents(1, R, GCt) = AMAX(5, EDPRIINT(R, GCt) + sEDPRIINT(R, GCt) * (ConvergeOverPath(edPrienrggr1shift(R, GCt), 1, EDPRISUR(R, GCt), i1EdPriSur(R, GCt), 90) - 1))
                    Else
                        pristudents(1, R, GCt) = AMAX(5, EDPRIINT(R, GCt) + sEDPRIINT(R, GCt) * (ConvergeOverTime(edPrienrggr1shift(R, GCt), 1, 10) - 1))
                    End If
                End If

                For dmmy = 2 To CInt(edprilen(R))
                    pristudents(dmmy, R, GCt) = AMAX(5, SaveStudentCohorts(R, dmmy - 1, GCt, 1) * (1 - EdPriDropoutByGrade(dmmy - 1, R, GCt) - RptGr(dmmy - 1)))
                    pristudents(dmmy, R, GCt) = pristudents(dmmy, R, GCt) + SaveStudentCohorts(R, dmmy, GCt, 1) * RptGr(dmmy)

                    ' The enrollment multiplier is clamped to 0.05..3. It applies to grades 2 and
                    ' up only, since this loop starts at 2.
                    pristudents(dmmy, R, GCt) = pristudents(dmmy, R, GCt) * Amin(3, AMAX(0.05, If(edprienrm(R, NGender) <> 1, edprienrm(R, NGender), edprienrm(R, GCt))))
                Next dmmy

                EDPRITOT(R, GCt) = 0
                For fgh = 1 To CInt(edprilen(R))
                    EdPriDropoutByGrade(fgh, R, GCt) = drpoutgr(fgh)    ' Reset dropout array from temp array
                    pristudents(fgh, R, GCt) = pristudents(fgh, R, GCt) * If(edprienrgrdm(R, NGender) <> 1, edprienrgrdm(R, NGender), edprienrgrdm(R, GCt))
                    ' Weights each grade's rate by the population at its age, edpristart+fgh−1,
                    ' and divides by 100 to get the headcount total.
                    EDPRITOT(R, GCt) = EDPRITOT(R, GCt) + fagedst(edpristart(R) + fgh - 1, R, GCt) * pristudents(fgh, R, GCt) / 100
                Next fgh
            Next GCt

        Next R

        ' Restores the error label that was overwritten during the region loop.
        sErrorSub = PrevsErrorSub
    End Sub
    ''' <summary>
    ''' Sets each level's start and end ages from the entry age and level lengths. It then adds the
    ''' population at each age from 1 to 100 into the level totals; the POPED arrays are added to,
    ''' not assigned, here.
    ''' </summary>
    Private Sub CalcPopAllLevels_New_Init()
        Dim nlengthTer As Integer ' Length of Tertiary Education level
        Dim nPriStart As Integer, nPriEnd As Integer, nSecLowrEnd As Integer, nSecUpprEnd As Integer
        Dim R As Integer, GCt As Integer, Aaa As Integer

        ' Tertiary length is fixed at 5 years for every region.
        nlengthTer = 5 ' Used to be 3 below for NGender 1 but since in the decomposition of SU 
        ' it's being declared everytime CalcPop is called, it became zero incase of new pyramid used for NGender 1 call of CalcPop (5/7/2021)

        For R = 1 To NR
            nPriStart = CInt(edpristart(R))
            nPriEnd = CInt(edpristart(R) + edprilen(R))
            nSecLowrEnd = CInt(nPriEnd + edseclowrlen(R))
            ' For example, start 6 with primary length 6 gives nPriEnd 12. Lower secondary of 3
            ' gives 15 and upper secondary of 3 gives 18, so tertiary covers ages 18-22 and its
            ' graduation age is 23.
            nSecUpprEnd = CInt(nSecLowrEnd + edsecupprlen(R))

            For GCt = 1 To NGender - 1
                pripop(R, GCt) = CalcPopFrom1Year(edpristart(R), edprilen(R), R, GCt)
                seclowrpop(R, GCt) = CalcPopFrom1Year(nPriEnd, edseclowrlen(R), R, GCt)
                secupprpop(R, GCt) = CalcPopFrom1Year(nSecLowrEnd, edsecupprlen(R), R, GCt)
                terpop(R, GCt) = CalcPopFrom1Year(nSecUpprEnd, nlengthTer, R, GCt)

                For Aaa = 1 To 100
                    ' Select Case stops at the first matching case. The entry age of each level is
                    ' handled only by its single-age case, which adds it to both the level total
                    ' and the intake or graduation total. The range case that follows covers the
                    ' rest of that level.
                    Select Case Aaa
                        Case nPriStart  ' Primary student population here

                            POPEDPRIINT(R, GCt) = POPEDPRIINT(R, GCt) + fagedst(Aaa, R, GCt)
                            POPEDPRI(R, GCt) = POPEDPRI(R, GCt) + fagedst(Aaa, R, GCt)

                        Case nPriStart To nPriEnd - 1
                            POPEDPRI(R, GCt) = POPEDPRI(R, GCt) + fagedst(Aaa, R, GCt)

                        ' The age right after primary counts both as primary graduation age and as
                        ' the first lower-secondary age.
                        Case nPriEnd
                            POPEDPRIGRAD(R, GCt) = POPEDPRIGRAD(R, GCt) + fagedst(Aaa, R, GCt)
                            POPEDSECLOWR(R, GCt) = POPEDSECLOWR(R, GCt) + fagedst(Aaa, R, GCt)

                        Case nPriEnd To nSecLowrEnd - 1
                            POPEDSECLOWR(R, GCt) = POPEDSECLOWR(R, GCt) + fagedst(Aaa, R, GCt)

                        Case nSecLowrEnd
                            POPEDSECLOWRGRAD(R, GCt) = POPEDSECLOWRGRAD(R, GCt) + fagedst(Aaa, R, GCt)

                            POPEDSECUPPR(R, GCt) = POPEDSECUPPR(R, GCt) + fagedst(Aaa, R, GCt)

                        Case nSecLowrEnd To nSecUpprEnd - 1
                            POPEDSECUPPR(R, GCt) = POPEDSECUPPR(R, GCt) + fagedst(Aaa, R, GCt)

                        Case nSecUpprEnd
                            POPEDSECUPPRGRAD(R, GCt) = POPEDSECUPPRGRAD(R, GCt) + fagedst(Aaa, R, GCt)

                            POPEDTER(R, GCt) = POPEDTER(R, GCt) + fagedst(Aaa, R, GCt)

                        Case nSecUpprEnd To nSecUpprEnd + nlengthTer - 1

                            POPEDTER(R, GCt) = POPEDTER(R, GCt) + fagedst(Aaa, R, GCt)

                        Case nSecUpprEnd + nlengthTer
                            POPEDTERGRAD(R, GCt) = POPEDTERGRAD(R, GCt) + fagedst(Aaa, R, GCt)

                        Case Else

                    End Select
                Next Aaa
            Next GCt
        Next R

    End Sub
    ''' <summary>
    ''' Stores this year's values as last-year values (the s arrays) for the next call of the
    ''' primary routine and the other levels. It also updates the running maxima.
    ''' </summary>
    Private Sub EducSaveForNextYear_New_Init(R As Integer, gndr As Integer)
        sEDPRIINT(R, gndr) = EDPRIINT(R, gndr)

        ' sEDPRIINT_Max only rises, tracking the highest gross intake seen so far.
        If EDPRIINT(R, gndr) > sEDPRIINT_Max(R, gndr) Then
            sEDPRIINT_Max(R, gndr) = EDPRIINT(R, gndr)
        End If

        sedpriintn(R, gndr) = EDPRIINTN(R, gndr)
        ' mEdPriSur follows survival upward by at most 1 point per call, never falls and stays at
        ' or below 100. With m=80 and survival 85 it becomes 81. With survival 70 it stays 80.
        mEdPriSur(R, gndr) = Amin(100, Amin(mEdPriSur(R, gndr) + 1, AMAX(EDPRISUR(R, gndr), mEdPriSur(R, gndr))))

        'New - Saving Enrollment by Level
        sEdPriEnrn(R, gndr) = EDPRIENRN(R, gndr)
        sEDPRISUR(R, gndr) = EDPRISUR(R, gndr)
        sEdSecEnrN(R, gndr) = EDSECENRN(R, gndr)
        sedseclowrenrg(R, gndr) = EDSECLOWRENRG(R, gndr)
        sEdSecUpprEnrG(R, gndr) = EDSECUPPRENRG(R, gndr)
        sEdTerEnrG(R, gndr) = EDTERENRG(R, gndr)

        sEdSecLowrShareVoc(R, gndr) = EDSECLOWRVOC(R, gndr)
        sEdSecUpprShareVoc(R, gndr) = EDSECUPPRVOC(R, gndr)
        sEdSecLowrTran(R, gndr) = EDSECLOWRTRAN(R, gndr)
        sEDSECLOWRGRate(R, gndr) = EDSECLOWRGRATE(R, gndr)
        sEDSECUPPRGRate(R, gndr) = EDSECUPPRGRATE(R, gndr)

        ' The secondary graduation-rate maxima follow the same rule: they rise by at most 1 point
        ' per call, never fall and are capped at 100.
        mEDSECLOWRGRate(R, gndr) = Amin(100, Amin(mEDSECLOWRGRate(R, gndr) + 1, AMAX(EDSECLOWRGRATE(R, gndr), mEDSECLOWRGRate(R, gndr))))
        mEDSECUPPRGRate(R, gndr) = Amin(100, Amin(mEDSECUPPRGRate(R, gndr) + 1, AMAX(EDSECUPPRGRATE(R, gndr), mEDSECUPPRGRate(R, gndr))))

        sEdSecUpprTran(R, gndr) = EDSECUPPRTRAN(R, gndr)
        sEDTERINT(R, gndr) = EDTERINT(R, gndr)
        sEDTERGRATE(R, gndr) = EDTERGRATE(R, gndr)

        sEDSECPER(R, gndr) = EDSECPER(R, gndr)

        sEDSECPER15to24(R, gndr) = EDSECPER15TO24(R, gndr)

        sEDSECPER20to24(R, gndr) = EDSECPER20TO24(R, gndr)
        sEdTerPer(R, gndr) = EDTERPER(R, gndr)
    End Sub

End Module
