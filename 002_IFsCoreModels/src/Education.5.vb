Option Strict Off

Imports IFs.Data

Partial Public Module Education

    Private Sub AfterSecBudgetImpact_new_init(ByVal R As Integer, context As IFs.Data.IForecastContext)

        EDSECTOT(R, 3) = 0
        EDSECLOWRTOT(R, 3) = 0
        EDSECLOWRGRADS(R, 3) = 0
        EDSECUPPRTOT(R, 3) = 0
        EDSECUPPRGRADS(R, 3) = 0

        Dim i As Integer
        For G = 1 To NGender - 1
            ' Blends four fifths of the old impact with one fifth scaled by final over initial,
            ' e.g. a ratio of 1.1 raises the impact by 2%.
            sIntakeImpact(R, G, 2) = 0.8 * sIntakeImpact(R, G, 2) + 0.2 * sIntakeImpact(R, G, 2) * fEdIntk(R, G, 2) / iEdIntk(R, G, 2)
            sSurvImpact(R, G, 2) = 0.8 * sSurvImpact(R, G, 2) + 0.2 * sSurvImpact(R, G, 2) * fEdSurv(R, G, 2) / iEdSurv(R, G, 2)
            sIntakeImpact(R, G, 3) = 0.8 * sIntakeImpact(R, G, 3) + 0.2 * sIntakeImpact(R, G, 3) * fEdIntk(R, G, 3) / iEdIntk(R, G, 3)
            sSurvImpact(R, G, 3) = 0.8 * sSurvImpact(R, G, 3) + 0.2 * sSurvImpact(R, G, 3) * fEdSurv(R, G, 3) / iEdSurv(R, G, 3)
            Dim LowrDropShare As Single = SaveStudentCohorts(R, edprilen(R), G, 1) * EDSECLOWRTRAN(R, G) / 100
            'Base Shift on Survival Rate
            Dim SurvShift As Single
            Dim RptGrShift As Single
            If ilEdSecLowrSur(R, G) < 95 Then
                ' Fraction of the gap to 100 closed since the base year, e.g. base 80, now 90
                ' gives (90-80)/(100-80) = 0.5.
                SurvShift = (sEdSecLowrSur(R, G) - ilEdSecLowrSur(R, G)) / (100 - ilEdSecLowrSur(R, G))
                RptGrShift = ConvergeOverPath(EdSecLowrRptrGr(1, R, G), 0.0, sEdSecLowrSur(R, G), ilEdSecLowrSur(R, G), 95)
            Else
                SurvShift = 1
                ' One period per 0.01 of the repeat rate, e.g. 0.12 gives 12, never fewer than 5.
                Dim Periods As Integer = Int(System.Math.Abs(EdSecLowrRptrGr(1, R, G)) / 0.01)
                RptGrShift = ConvergeOverTime(EdSecLowrRptrGr(1, R, G), 0.0, AMAX(5, Periods))
            End If
            For i = 1 To edseclowrlen(R)
                If ilEdSecLowrSur(R, G) < 99 And EdSecLowrRptrGr(i, R, G) > 0 Then
                    RptGr(i) = ConvergeOverPath(EdSecLowrRptrGr(i, R, G), 0.0, sEdSecLowrSur(R, G), ilEdSecLowrSur(R, G), 100)
                Else
                    RptGr(i) = ConvergeOverTime1(EdSecLowrRptrGr(i, R, G), 0.0, 10)
                End If
            Next i

            '6-14, 15-17 Shift factor for dropouts
            '6-14,15-17 Define Enrg shift
            '6-14,15-17 Calculate shift in net enr
            For i = 1 To edseclowrlen(R)
                If ilEdSecLowrSur(R, G) < 90 Then
                    ' Dropout falls in step with the survival shift, e.g. 0.1 with shift 0.5 gives
                    ' 0.05, kept within 0 to 0.9.
                    EdSecLowrDropoutByGrade(i, R, G) = AMAX(0.0,
                        Amin(0.9, i1EdSecLowrDropoutByGrade(i, R, G) + SurvShift * (-i1EdSecLowrDropoutByGrade(i, R, G))))
                Else
                    EdSecLowrDropoutByGrade(i, R, G) = ConvergeOverTime1(i1EdSecLowrDropoutByGrade(i, R, G), 0, 15)
                End If
                ' The all-gender multiplier (column NGender) wins whenever it differs from 1.0;
                ' otherwise the gender's own multiplier applies.
                EdSecLowrDropoutByGrade(i, R, G) = AMAX(0.0,
                   Amin(0.9, EdSecLowrDropoutByGrade(i, R, G) * If(edseclowrdrpgrdm(R, NGender) <> 1.0, edseclowrdrpgrdm(R, NGender), edseclowrdrpgrdm(R, G))))
                EDSECLOWRDRPGRD(R, i, G) = EdSecLowrDropoutByGrade(i, R, G)
            Next i
            ' Entrants gross up for repeaters, e.g. 800 entrants with a 0.2 repeat rate gives
            ' 1000; replaced below when the grade-1 shift is under 1.
            seclowrstudents(1, R, G) = LowrDropShare / (1 - RptGr(1))
            If edSecLowrenrggr1shift(R, G) < 1.0 Then
                If ilEdSecLowrSur(R, G) < 97 Then
                    seclowrstudents(1, R, G) = LowrDropShare * ConvergeOverPath(edSecLowrenrggr1shift(R, G), 1.0,
                        EDSECLOWRSUR(R, G), ilEdSecLowrSur(R, G), 99)
                Else
                    seclowrstudents(1, R, G) = LowrDropShare * ConvergeOverTime(edSecLowrenrggr1shift(R, G), 1.0, 15)
                End If
            End If
            'edseclowrenr_init.net   
            sEdSecLowrSur(R, G) = EDSECLOWRSUR(R, G)
            For i = 2 To edseclowrlen(R)
                ' Promotion uses last year's cohort (column 2) of the grade below, net of its
                ' dropout and repeat rates, never below 1.
                seclowrstudents(i, R, G) = AMAX(1.0, SaveStudentCohorts(R, i - 1, G, 2) * (1 - EdSecLowrDropoutByGrade(i - 1, R, G) - RptGr(i - 1)))
                'REPEATERS
                seclowrstudents(i, R, G) = seclowrstudents(i, R, G) + SaveStudentCohorts(R, i, G, 2) * RptGr(i)
                ' Multiplier is held between 0.05 and 3.
                seclowrstudents(i, R, G) = seclowrstudents(i, R, G) *
                      Amin(3.0, AMAX(0.05, If(edseclowrenrm(R, NGender) <> 1.0, edseclowrenrm(R, NGender), edseclowrenrm(R, G))))
            Next i
            'Calculate net enr
            For i = 1 To edseclowrlen(R)
                seclowrstudents(i, R, G) = seclowrstudents(i, R, G) *
                   If(edseclowrenrgrdm(R, NGender) <> 1.0, edseclowrenrgrdm(R, NGender), edseclowrenrgrdm(R, G))
            Next i
            Dim Totsec1 As Single = 0
            For i = 1 To edseclowrlen(R)
                ' Column 1 keeps this year's grades; the upper secondary entrants are taken from
                ' its last grade.
                SaveSecLowUpStudentCohorts(R, i, G, 1) = seclowrstudents(i, R, G)
                ' Grade values are percentages of the single-age population at that grade's age.
                Totsec1 = Totsec1 + CSng(Population.fagedst(CInt(edpristart(R) + edprilen(R) + i - 1),
                        R, G) * seclowrstudents(i, R, G) / 100)  'LEAVE CHKBOX OUT
            Next i
            'Next loop calculates pops by grade for selection into secondary
            'Put population of selected students in each secondary grade 
            'Selection will go straight into enr in grade 1...doesn't exist in primary (droprate...)
            'Add reselection into enrolment
            '6k - 14 yr olds
            'Calculate secondary population and population by grade
            For i = 1 To edseclowrlen(R)
                EDSECLOWRENRGGRD(R, i, G) = seclowrstudents(i, R, G)
            Next i
            ' Grosses up for vocational students, e.g. 900 general with 10% vocational gives 1000.
            EDSECLOWRTOT(R, G) = Totsec1 / (1 - EDSECLOWRVOC(R, G) / 100)

            Dim LowerEnrolRate As Single
            LowerEnrolRate = Amin(150, EDSECLOWRTOT(R, G) / AMAX(0.0000001, seclowrpop(R, G)) * 100)
            EDSECLOWRENRG(R, G) = LowerEnrolRate + edseclowrenrgshiftCur(R, G)
            ' Total is rebuilt from the shifted rate so the two stay consistent.
            EDSECLOWRTOT(R, G) = seclowrpop(R, G) * EDSECLOWRENRG(R, G) / 100

            EDSECLOWRGRADS(R, G) = Population.fagedst(CInt(secStart(R) + edseclowrlen(R)),
                 R, G) * (EDSECLOWRGRATE(R, G) / 100)           'LEAVE CHKGRATRAW OUT
            ' Column 3 holds the sum over genders and is reset before the loop.
            EDSECLOWRTOT(R, 3) = EDSECLOWRTOT(R, 3) + EDSECLOWRTOT(R, G)
            EDSECLOWRGRADS(R, 3) = EDSECLOWRGRADS(R, 3) + EDSECLOWRGRADS(R, G)

            ' Population-weighted rate, e.g. 80% of 100 and 100% of 300 gives 95.
            EDBASENRG(R, G) = (EDSECLOWRENRG(R, G) * seclowrpop(R, G) + EDPRIENRG(R, G) * pripop(R, G)) / (seclowrpop(R, G) + pripop(R, G))
            '======================================================================================================
            'Calculate number and proportion by grade
            'Secondary upper
            '============================================================================================================================

            Dim UprDropShare As Single = SaveSecLowUpStudentCohorts(R, edseclowrlen(R), G, 1) * EDSECUPPRTRAN(R, G) / 100
            ' Per-grade dropout that, compounded over edsecupprlen grades, turns entrants into
            ' graduates, e.g. grate 50, share 80, 3 grades gives 1-(0.625)^(1/3) ≈ 0.145; floored
            ' at 0 when graduates exceed entrants.
            Dropoutrate = AMAX(0.0, 1 - ((EDSECUPPRGRATE(R, G)) / UprDropShare) ^ (1 / edsecupprlen(R)))

            GradeWiseEnrollmentCalc(R, G, secStart(R) + edseclowrlen(R), edsecupprlen(R), UprDropShare, 0,
                secupprstudents, SaveSecLowUpStudentCohorts, 2, EDSECUPPRTOT(R, G), Dropoutrate, False, "All")

            'Calculate Gross Enrol
            Dim UppEnrolRate As Single
            'potential CORR for USERENR...skipped
            UppEnrolRate = Amin(150, EDSECUPPRTOT(R, G) / AMAX(0.001, secupprpop(R, G)) * 100)
            EDSECUPPRENRG(R, G) = AMAX(1, Amin(150, UppEnrolRate + edsecUpprenrgshiftCur(R, G)))
            EDSECUPPRTOT(R, G) = secupprpop(R, G) * EDSECUPPRENRG(R, G) / 100
            ' Keeps the graduation rate at least one point above tertiary graduation and at least
            ' 1, but no higher than the enrollment-based ceiling; the ceiling wins if the two
            ' conflict.
            EDSECUPPRGRATE(R, G) = AMAX(1, Amin(sEdSecUpprEnrG(R, G) *
                    AMAX(1.0, If(edsecupprenrm(R, NGender) <> 1.0, edsecupprenrm(R, NGender), edsecupprenrm(R, G))) - 1, AMAX(sEDTERGRATE(R, G) + 1, EDSECUPPRGRATE(R, G))))
            EDSECUPPRGRADS(R, G) = Population.fagedst(CInt(secStart(R) + edseclowrlen(R) +
                 edsecupprlen(R)), R, G) * (EDSECUPPRGRATE(R, G) / 100)
            'CALCSECPOPS
            'Estimate secondary population age distribution
            For I = 4 To usec(R) - 1
                EdUpprSecPopPer(I, R, G) = 0
            Next
            ' Runs from the oldest cohort down so each step reads the younger cohort's value
            ' before it is updated; each cohort moves a fifth of the way toward the one below it,
            ' e.g. 40 with 60 below gives 44.
            For I = NCohorts To usec(R) + 2 Step -1
                EdUpprSecPopPer(I, R, G) = EdUpprSecPopPer(I, R, G) + EdUpprSecPopPer(I - 1, R, G) / 5 - EdUpprSecPopPer(I, R, G) / 5
            Next
            Dim MakeMinus As Single
            ' Share of cohort usec already past the end of upper secondary age, e.g. usec 4 with
            ' 6+6+3+3 school years gives (20-1-18)/5 = 0.2.
            MakeMinus = (usec(R) * 5 - 1 - (edpristart(R) + edprilen(R) + edseclowrlen(R) + edsecupprlen(R))) / 5
            'Changes minimum 5 year old to minimum 10 year old population
            Dim SaveUsec As Single
            ' Graduation rate held between 1 and 100 before being applied to the cohort.
            SaveUsec = AMAX(1, Amin(100, EDSECUPPRGRATE(R, G)))
            ' Values above 1 are converged over 150 steps, others over 15.
            If SEPPRI(R, G) > 1 Then
                SaveUsec = AMAX(1, Amin(100, SaveUsec * ConvergeOverTime(SEPPRI(R, G), 1.0, 150)))
            Else
                SaveUsec = AMAX(1, Amin(100, SaveUsec * ConvergeOverTime(SEPPRI(R, G), 1.0, 15)))
            End If
            'These smoothing calcs make sure smooth trends offset price effect
            EdUpprSecPopPer(usec(R) + 1, R, G) = AMAX(0.001, Amin(100, (EdUpprSecPopPer(usec(R) + 1, R, G) * 4 + SaveUsec) / 5))

            ' With no part of the cohort past school age, none of it counts as completed.
            If MakeMinus = 0 Then
                EdUpprSecPopPer(usec(R), R, G) = 0
            Else
                EdUpprSecPopPer(usec(R), R, G) = Amin(100, AMAX(0.001, MakeMinus * SaveUsec))
            End If

            EDSECPER(R, G) = 0
            For I = NCohorts To usec(R) Step -1
                EDSECPER(R, G) = EDSECPER(R, G) + CSng(EdUpprSecPopPer(I, R, G) * Population.agedst(I, R, G))
            Next
            EDSECPER(R, G) = AMAX(0.05, EDSECPER(R, G) / AMAX(0.0000001, AdultPop(R, G)) + ConvergeOverTime(ESPShft(R, G), 0.0, 90))
            ' When usec is below 5, cohort 4 is also counted toward the 15 to 24 share.
            If usec(R) < 5 Then
                EDSECPER15TO24(R, G) = EdUpprSecPopPer(4, R, G) * Population.agedst(4, R, G) + EdUpprSecPopPer(5, R, G) * Population.agedst(5, R, G)
            Else
                EDSECPER15TO24(R, G) = EdUpprSecPopPer(5, R, G) * Population.agedst(5, R, G)
            End If

            EDSECPER15TO24(R, G) = EDSECPER15TO24(R, G) / AMAX(0.0000001, AdultPop15to24(R, G)) + ConvergeOverTime(ESPShft15to24(R, G), 0.0, 700)
            EDSECPER20TO24(R, G) = EdUpprSecPopPer(5, R, G) * Population.agedst(5, R, G)
            EDSECPER20TO24(R, G) = EDSECPER20TO24(R, G) / AMAX(0.0000001, AdultPop20to24(R, G)) + ConvergeOverTime(ESPShft20to24(R, G), 0.0, 700)
            ' Clamps to 1 to 100 only after the shifts are added, since those can push the share
            ' outside that range.
            EDSECPER(R, G) = AMAX(1, Amin(100, EDSECPER(R, G)))
            EDSECPER15TO24(R, G) = AMAX(1, Amin(100, EDSECPER15TO24(R, G)))
            EDSECPER20TO24(R, G) = AMAX(1, Amin(100, EDSECPER20TO24(R, G)))
            '============================================================================================================================
            EDSECTOT(R, G) = EDSECLOWRTOT(R, G) + EDSECUPPRTOT(R, G)
            secpop = seclowrpop(R, G) + secupprpop(R, G)

            CalEdSecEnrG = Amin(150, EDSECTOT(R, G) / AMAX(0.0000001, secpop) * 100)
            EDSECENRG(R, G) = CalEdSecEnrG
            EDSECTOT(R, 3) = EDSECTOT(R, 3) + EDSECTOT(R, G)
            CalcSecondaryNet(R, G, CalEDSECENRN, sEdSecEnrN(R, G), EdSecEnrNShift(R, G), 100, 100, 100, context)
            '=========================================================================================================

        Next G

        ' Passes the last lower secondary grade for both genders.
        SecondaryTotals_New_Init(R, AdultPop(R, 1), AdultPop(R, 2), seclowrstudents(edseclowrlen(R), R, 1),
                seclowrstudents(edseclowrlen(R), R, 2), AdultPop15to24(R, 1), AdultPop15to24(R, 2),
                AdultPop20to24(R, 1), AdultPop20to24(R, 2))
    End Sub
    Private Sub IFsEducPri_new_init(ByVal PRIFUN As Integer, context As IFs.Data.IForecastContext)
        Dim I As Integer
        Dim k As Double

        ' The label is put back from this saved value at the end of the region loop.
        PrevsErrorSub = sErrorSub
        sErrorSub = "IFsEducPri First Year: Primary: "
        MxIntDown = 3
        MxIntUp = 6
        MxSurDown = 3
        MxSurUp = 6

        'Calculate Age distribution of enrolled students as they
        'are enrolled...educprig1_init
        If PRIFUN = 2 Then
            ' PRIFUN 2 uses a separate routine and skips everything below.
            ifsEducPri2_new_init()
            Exit Sub
        End If

        'NOTE: We assume the beginning population never has students over age 17
        'Primary intake

        If IY > 1 Then
            ' Only the first year runs the code below, so the base-year arrays are re-dimensioned
            ' only then.
            ifsEducPri_new_init_AllButFirst(context)
            Exit Sub
        End If

        ReDim i1EdPriDropoutByGrade(10, NR, NGender)
        ReDim i1EdPriSur(NR, NGender)
        ReDim i1EdPriIntN(NR, NGender)
        ReDim sEDPRICR(NR, NGender)


        For R = 1 To NR
            sErrorSub = "IFsEducPri First Year: Primary: " & GRPS(1, R)
            'This routine initializes those variables that will be recomputed by the child programs
            InitTots(R, "Pri")
            For G = 1 To NGender - 1

                ComputePriSurShift(R, G, edprisurshift(R, G), context)

                Dim OutFilter As System.Nullable(Of Double), InFilter As Double = 0
                Dim Result2count As System.Nullable(Of Double)

                'Define input entrants directly if it exists
                If EDPRIENRGGRD(R, 1, G) > 0 And EDPRIENRGGRD(R, 1, G) < 999 Then
                    For i = 1 To edprilen(R)
                        pristudents(i, R, G) = EDPRIENRGGRD(R, i, G)
                    Next i
                Else
                    'estimate enroll by grade (Commons.cs)
                    GradeSpread(R, G, edpristart(R), CInt(edprilen(R)), EDPRIINT(R, G), EDPRISUR(R, G), EDPRIENRG(R, G), pristudents, EdPriDropoutByGrade)
                    ' Writes the spread grades back so later steps read grade data either way.
                    For i = 1 To edprilen(R)
                        EDPRIENRGGRD(R, i, G) = pristudents(i, R, G)
                    Next i
                End If
                EDPRITOT(R, G) = EDPRIENRG(R, G) * POPEDPRI(R, G) / 100
                'set all grades above edprilen = 0
                For i = edprilen(R) + 1 To NPriGr
                    pristudents(i, R, G) = 0
                    EDPRIENRGGRD(R, i, G) = 0
                Next i
                'i.educator.cs
                'GradeSpread requires DROPOUT RATES
                For i = 1 To edprilen(R)
                    EdPriDropoutByGrade(i, R, G) = EDPRIDRPGRD(R, i, G)
                    ' The i1 copy keeps the base-year dropout rates.
                    i1EdPriDropoutByGrade(i, R, G) = EDPRIDRPGRD(R, i, G)
                Next i

                i1EdPriSur(R, G) = EDPRISUR(R, G)
                'Compute grade 1 shift
                edPrienrggr1shift(R, G) = EDPRIENRGGRD(R, 1, G) / EDPRIINT(R, G)
                edPrienrggrshift(1, R, G) = EDPRIENRGGRD(R, 1, G) / EDPRIINT(R, G)
                'Compute all other grade shifts
                For i = 2 To edprilen(R)
                    'Calculation for Grade Shift with less volatility
                    'Prev grade enr * 1 - sur
                    edPrienrggrshift(i, R, G) = EDPRIENRGGRD(R, i, G) / (EDPRIENRGGRD(R, i - 1, G) *
                        AMAX(0.001, 1 - EDPRIDRPGRD(R, i - 1, G)))
                Next i
                'Calculate rptr
                'Repeaters by grade
                If pristudents(1, R, G) = 0 Then
                    edPriRptrGr(1, R, G) = 0.0!
                Else
                    ' Grade-1 enrollment above intake counts as repeaters, e.g. 110 enrolled, 100
                    ' intake gives 0.091.
                    edPriRptrGr(1, R, G) = Amin(0.9, AMAX(0.0, (EDPRIENRGGRD(R, 1, G) - EDPRIINT(R, G)) / EDPRIENRGGRD(R, 1, G)))
                End If
                For I = 2 To edprilen(R)
                    ' Skips the ratio when the grade is empty; pristudents equals the grade data
                    ' here.
                    If pristudents(I, R, G) = 0 Then
                        edPriRptrGr(I, R, G) = 0.0!
                    Else
                        ' Expected enrollment is last grade times (1 - dropout - repeat); the
                        ' excess counts as repeaters, e.g. 100*(1-0.05-0.1)=85 against 95 enrolled
                        ' gives 10/95 ≈ 0.105, capped at 0.9.
                        edPriRptrGr(I, R, G) = Amin(0.9, AMAX(0.0, (EDPRIENRGGRD(R, I, G) - (EDPRIENRGGRD(R, I - 1, G) * AMAX(0.001, 1 - EDPRIDRPGRD(R, I - 1, G) - edPriRptrGr(I - 1, R, G)))) / EDPRIENRGGRD(R, I, G)))
                    End If
                Next I
                ' user graduation rate targets are now reports only...user does not control graduates in PRI and SECLOWR
                'EDSECNENR already includes graduates...here we add them back
                'user predicts intake for students 3 years older, 14 year olds
                'Consequently want to take graduates out of consideration (do not want to take out
                'possible over-age - USE EDPRIINT TOTAL AS CONTROL.
                EDPRIGRADS(R, G) = Population.fagedst(CInt(edpristart(R) + edprilen(R)), R, G) * (EDPRICR(R, G) / 100)
                EDPRITOT(R, 3) = EDPRITOT(R, 3) + EDPRITOT(R, G)
                EDPRIGRADS(R, 3) = EDPRIGRADS(R, 3) + EDPRIGRADS(R, G)

                'NOTE, NOW THAT SECONDARY DROPOUTS ARE LOADED INTO PRIMARY POP, THEY DO NOT
                'COME OUT OF THE SECONDARY INTAKE AS DO DROPOUTS FROM HIGHER EDUCATION.  SUBTRACTION OF DROPOUTS IS CONCEPTUALLY CORRECT

                'Calculate current intake
                ProcessPriNet_new_init(R, G, edpriintnshift(R, G), edprienrnshift(R, G), spridropoutnet(R, G), PristudentsNet, drpoutgr, pripop(R, G), context)
                'assumes EDPRIENRNEXT initted by trends...
                PrimAgeG1Shift(R, G) = AMAX(0.0, PristudentsNet(1, R, G) - EDPRIINTN(R, G))

                EdPriIntnRat(R, G) = EDPRIINTNEXT(R, G) / EDPRIINTN(R, G)
                i1EdPriIntN(R, G) = EDPRIINTN(R, G)
                'I_EDUCATORNET.CS
                'Note: shifts, and level regulated to result in level DROPOUT not rates, a
                'as in i1EDPriDropoutBygrade
                'If we regulate to grade dropout, but shift the enrollments from shift in dropouts, results will be inconsistent
                For I = 1 To edprilen(R)
                    EdPriDropoutByGradeNet(I, R, G) = EDPRIDRPGRD(R, I, G)
                Next
                'EDPRINNENR not computed yet, so just apply dropout rates

                'Reset EDPRINNENR & compute differently
                'THIS isn't always lower that EDPRINNENR
                k = Population.fagedst(CInt(edpristart(R)), R, G) * (100 - EDPRIINTN(R, G)) / 100

                ' Persons in grade 1 above net intake.
                Dim i2NewTest As Double = Population.fagedst(CInt(edpristart(R)), R, G) * (PristudentsNet(1, R, G) - EDPRIINTN(R, G)) / 100

                'Calculate overage in 1st grade
                'EDPRITOT(R, G) is total sum of EdPriInt, therefore, overage is a subset

                'Get rate from 1st to 2nd grade, return to zero year & add diff
                Dim SumTot As System.Nullable(Of Double) = 0
                For I = 2 To edprilen(R)
                    ' Adds enrolled persons of each later grade at its own age.
                    i2NewTest = i2NewTest + Population.fagedst(CInt(edpristart(R) + I - 1), R, G) * PristudentsNet(I, R, G) / 100
                    SumTot = SumTot + Population.fagedst(CInt(edpristart(R) + I - 1), R, G)
                Next

                ' Population of grade ages not enrolled, floored at 0.
                OutFilter = AMAX(0.0, SumTot - i2NewTest)

                For I = 1 To edprilen(R) - 1
                    ' Dropouts in persons for every grade but the last.
                    InFilter = InFilter + pristudents(I, R, G) * EdPriDropoutByGrade(I, R, G) * Population.fagedst(CInt(edpristart(R) + I - 1), R, G) / 100
                Next
                Result2count = k + OutFilter + InFilter

                '.......I_EDUCATORNET - calculate AGE-GRADE -CORRECTION
                OverageInGr1Count(R, G) = AMAX(0.0, EDPRIINT(R, G) - EDPRIINTNEXT(R, G)) * Population.fagedst(CInt(edpristart(R)), R, G) / 100
                ' Guards the division when the count is not positive.
                If Result2count > 0 Then
                    RetGr1Pcnt(R, G) = OverageInGr1Count(R, G) / Result2count
                Else
                    RetGr1Pcnt(R, G) = 0.0!
                End If
                OverageInGr1Pcnt(R, G) = AMAX(0.0, EDPRIINT(R, G) - EDPRIINTNEXT(R, G))

                'Save fagedst and update fagedst to last year - build function SpreadAdultPri
                For I = 1 To NAges
                    ' Keeps a copy of the age distribution before SpreadAdultPri runs.
                    sfagedst(I, R, G) = Population.fagedst(I, R, G)
                Next I
                SpreadAdultPri(R, G, AdultPop(R, G), AdultPop15to24(R, G), EdPriPopPer, PEPPRI(R, G), _
                               EPPShft(R, G), EPPShft15to24(R, G))
                iiEdPrIInt(R, G) = EDPRIINT(R, G)
                sEDPRICR(R, G) = EDPRICR(R, G)
            Next G    'PRI(cont)

            'PRIMARY SUMMARY VARIABLES
            PrimaryTotals_new_init(R, AdultPop(R, 1), AdultPop(R, 2), AdultPop15to24(R, 1), AdultPop15to24(R, 2))

        Next R
        sErrorSub = PrevsErrorSub
    End Sub
End Module
