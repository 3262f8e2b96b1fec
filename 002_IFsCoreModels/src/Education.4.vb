' Sets up and advances lower and upper secondary education for every region, taking male and
' female separately. One sub takes one of three paths. In the first year it calibrates shifts
' between observed data and GDP-per-capita table values, then builds grade cohorts, dropout and
' repeater rates. In later years before the budget it moves those shifts toward zero, applies
' multipliers and targets, and rolls the grade cohorts forward. After the budget it scales intake
' and graduation by a budget-impact factor. The later-year paths read shifts, cohort snapshots and
' initial rates that earlier calls stored in module arrays, so the first-year path must have run
' first.
Option Strict Off
Option Explicit On
Imports ifs.data
Imports ifs.core

Partial Public Module Education
#Region "Education Decliners"

    ''' <summary>
    ''' A SECFUN of 2 selects the after-budget adjustment. Any other value runs the first-year
    ''' calibration when IY is 1 or less, otherwise the yearly before-budget update. The gender
    ''' loops run MM from 1 to NGender - 1, and index NGender holds the all-gender inputs that can
    ''' override the per-gender ones.
    ''' </summary>
    Private Sub IFsEducSec_new_init(ByVal SECFUN As Integer, ByVal context As IFs.Data.IForecastContext)

        '     ******************************************************
        '     *****INTIALIZE VARIABLES*******
        '     *****DO FOR ALL REGIONS******
        '     ******************************************************

        Dim seclowrablok As Integer
        Dim ldr As Integer
        Dim tit As Single
        Dim endnrop As Single
        Dim seclowrenrgrd1 As Single
        Dim seclowrabloka As Integer
        Dim seclowrdrpt As Double
        Dim seclowrstr14 As Single
        Dim seclowrallsrvraw As Single
        Dim i As Integer
        Dim Reg As Integer
        Dim MM As Integer
        Dim impliedEnrRate As Single
        Dim seclowuppr1trreg As Single
        Dim seclowuppr2grregR As Single
        Dim XX As Integer
        Dim sectoto As Single
        Dim yrshift As Integer
        Dim chgrate As Single
        Dim chg As Integer
        Dim chlen As Integer
        Dim intkstuds As Integer
        Dim tw As Single
        Dim yy As Single
        Dim add As Single
        Dim tt As Single
        Dim dkl As Single
        Dim enx As Single
        Dim ims As Single
        Dim secupprgrraw As Single
        Dim SECSTUD As Single
        Dim flag As Boolean
        Dim RatShift As Single
        Dim gr1rptr As Single
        Dim iTranDelta As Single
        Dim iSurvDelta As Single
        Dim sugradelta As Single
        Dim seclowrsur2rs As Single
        Dim secuppsur2rs As Single

        ' sErrorSub labels the current step for error reports. It is rewritten per region below so
        ' a failure can be traced to a region.
        sErrorSub = "IFsEduc " & SECFUN & " : First Year: Lower and Upper Sec"

        ' These limits bound the after-budget intake and graduation values to a window around last
        ' year's pre-quality values, 3 points down and 6 points up. Only the SECFUN = 2 branch
        ' reads them.
        MxIntDown = 3
        MxIntUp = 6
        MxSurDown = 3
        MxSurUp = 6

        ' Every value of SECFUN except 2 runs the before-budget work. SECFUN = 2 goes to the
        ' budget branch at the end.
        If SECFUN <> 2 Then

            ' IY of 1 or less is the first simulated year, where observed data are turned into
            ' shifts and initial cohorts.
            If IY <= 1 Then

                '**************************
                '*   First Years: PHASE 1, 2 & 3
                '**************************

                ' DO FOR ALL REGIONS
                For Reg = 1 To NR

                    ' The region name is appended so an error points at the region being
                    ' processed.
                    sErrorSub = "IFsEduc " & SECFUN & " : First Year: Lower and Upper Sec : " & GRPS(1, Reg)

                    '     ***SECONDARY LOWER***

                    'INITIALIZE NON-DYNAMIC TOTALS

                    InitTots(Reg, "Sec")

                    'DO FOR MALE AND FEMALE

                    For MM = 1 To NGender - 1

                        'INTAKE RATES
                        'PRIMARY TO SECONDARY LOWER TRANSITION RATES:

                        If MM = 1 Then
                            ' XYTABL fills endnrop with the table value at the region's GDP per
                            ' capita, using the male or female table depending on MM.
                            XYTABL("GDP/Capita (PPP 2011) Versus Transition From Primary to Lower Sec Male (MostRecent) Log", GDPPCP(Reg), endnrop, context)
                        Else
                            XYTABL("GDP/Capita (PPP 2011) Versus Transition From Primary to Lower Sec Female (MostRecent) Log", GDPPCP(Reg), endnrop, context)
                        End If
                        ' The shift is observed minus table value. Later years add a shrinking
                        ' copy of this shift back onto the table value, so the first forecast year
                        ' starts from the observed rate.
                        EdSLTranShift(Reg, MM) = EDSECLOWRTRAN(Reg, MM) - endnrop

                        'SECONDARY LOWER GRADUATION RATE:

                        If MM = 1 Then
                            ' The graduation-rate table value goes into tit, and the matching
                            ' shift is stored on the next line.
                            XYTABL("GDP/Capita (PPP 2011) Versus Secondary Lower Graduation Rate, All, Male (MostRecent) Log", GDPPCP(Reg), tit, context)
                        Else
                            XYTABL("GDP/Capita (PPP 2011) Versus Secondary Lower Graduation Rate, All, Female (MostRecent) Log", GDPPCP(Reg), tit, context)
                        End If

                        EdSecLowrGRateShift(Reg, MM) = EDSECLOWRGRATE(Reg, MM) - tit

                        'CALCULATE INITIAL DROPOUT RATES AND NEW STUDENT AMOUNTS AND REPEATER RATES
                        'CALC INITIAL ENROLLMENT ASSUMPTIONS IF NOT ENTERED

                        If EDSECLOWRENRGGRD(Reg, 1, MM) > 0 And EDSECLOWRENRGGRD(Reg, 1, MM) < 999 Then

                            seclowrablok = EdSecLowrLen(Reg)
                            For ldr = 1 To seclowrablok
                                seclowrstudents(ldr, Reg, MM) = EDSECLOWRENRGGRD(Reg, ldr, MM)
                            Next ldr
                        Else

                            ' Entrants equal last-grade primary enrollment minus its repeaters,
                            ' times the transition rate. For example, 90 × (1 − 0.1) × 80 / 100 =
                            ' 64.8.
                            seclowrenrgrd1 = EdPriEnrgGrd(Reg, EdPriLen(Reg), MM) * (1 - edPriRptrGr(EdPriLen(Reg), Reg, MM)) * EDSECLOWRTRAN(Reg, MM) / 100

                            ' A constant per-grade dropout is solved from graduation over
                            ' entrants. For a graduation rate of 60, 80 entrants and 3 grades,
                            ' (0.75)^(1/3) ≈ 0.909, so dropout ≈ 0.091. AMAX stops it going
                            ' negative when graduation exceeds entry.
                            seclowrdrpt = AMAX(0, 1 - ((EDSECLOWRGRATE(Reg, MM) / seclowrenrgrd1) ^ (1 / EdSecLowrLen(Reg))))

                            ' This is the survivors, per 100 entrants, reaching the last grade at
                            ' that dropout rate. With 0.909 and 3 grades it gives 100 × 0.909² ≈
                            ' 82.6.
                            seclowrstr14 = 100 * (1 - seclowrdrpt) ^ (EdSecLowrLen(Reg) - 1)

                            ' GradeSpread receives the start age, the length, the entrants, the
                            ' last-grade survival and the general (non-vocational) enrollment
                            ' rate. It fills seclowrstudents and EdSecLowrDropoutByGrade, which
                            ' the following loops copy and read.
                            GradeSpread(Reg, MM, EdPriStart(Reg) + EdPriLen(Reg), EdSecLowrLen(Reg), seclowrenrgrd1, seclowrstr14, EDSECLOWRENRG(Reg, MM) * (1 - EDSECLOWRVOC(Reg, MM) / 100), seclowrstudents, EdSecLowrDropoutByGrade)

                            seclowrablok = EdSecLowrLen(Reg)
                            For ldr = 1 To seclowrablok
                                ' The computed grade profile is written back into the input array,
                                ' so both arrays hold the same values from here on.
                                EDSECLOWRENRGGRD(Reg, ldr, MM) = seclowrstudents(ldr, Reg, MM)
                            Next ldr
                        End If

                        ' The total is the enrollment rate, a percentage, applied to the age
                        ' population.
                        EDSECLOWRTOT(Reg, MM) = EDSECLOWRENRG(Reg, MM) * POPEDSECLOWR(Reg, MM) / 100

                        '   Set Enrollment Above Typical Grade Range to 0

                        For seclowrabloka = EdSecLowrLen(Reg) + 1 To NPriGr
                            ' Grades past the lower-secondary length, up to NPriGr, are zeroed so
                            ' stale values are not counted as enrollment.
                            seclowrstudents(seclowrabloka, Reg, MM) = 0.0
                            EDSECLOWRENRGGRD(Reg, seclowrabloka, MM) = 0.0
                        Next seclowrabloka

                        '   Set Dropouts to Initial Levels
                        seclowrablok = EdSecLowrLen(Reg)
                        For i = 1 To seclowrablok - 1

                            ' A dropout entry of 999 or more means none was entered and takes the
                            ' computed value. A real entry overrides the computed one. Either way
                            ' the result is kept in i1EdSecLowrDropoutByGrade as the baseline that
                            ' later years move toward zero.
                            If EDSECLOWRDRPGRD(Reg, i, MM) >= 999 Then
                                EDSECLOWRDRPGRD(Reg, i, MM) = EdSecLowrDropoutByGrade(i, Reg, MM)
                            Else
                                EdSecLowrDropoutByGrade(i, Reg, MM) = EDSECLOWRDRPGRD(Reg, i, MM)
                            End If
                            i1EdSecLowrDropoutByGrade(i, Reg, MM) = EDSECLOWRDRPGRD(Reg, i, MM)
                        Next i

                        ' Survival starts at 100 and is multiplied by (1 − dropout) for grades 1
                        ' to length − 1. With dropouts 0.05 and 0.1 it gives 100 × 0.95 × 0.9 =
                        ' 85.5.
                        EDSECLOWRSUR(Reg, MM) = 100
                        seclowrablok = EdSecLowrLen(Reg)
                        For ldr = 1 To seclowrablok - 1
                            EDSECLOWRSUR(Reg, MM) = EDSECLOWRSUR(Reg, MM) * (1 - EdSecLowrDropoutByGrade(ldr, Reg, MM))
                        Next ldr
                        ' ilEdSecLowrSur keeps this first-year survival. Later years compare
                        ' against it to choose between convergence paths and to measure how much
                        ' of the gap to 100 has closed.
                        ilEdSecLowrSur(Reg, MM) = EDSECLOWRSUR(Reg, MM)
                        sEdSecLowrSur(Reg, MM) = EDSECLOWRSUR(Reg, MM)

                        '   SECONDARY LOWER GENERAL SURVIVAL RATE 2020:

                        If MM = 1 Then
                            XYTABL("GDP/Capita (PPP 2011) Versus Secondary Lower Survival Rate, General, Male (2020) Log", GDPPCP(Reg), seclowrallsrvraw, context)
                        Else
                            XYTABL("GDP/Capita (PPP 2011) Versus Secondary Lower Survival Rate, General, Female (2020) Log", GDPPCP(Reg), seclowrallsrvraw, context)
                        End If

                        ' The survival shift is kept like the transition shift, so later survival
                        ' starts from the observed value.
                        EdSecLowrSurShift(Reg, MM) = EDSECLOWRSUR(Reg, MM) - seclowrallsrvraw

                        'CALCULATE INITIAL REPEATER RATES

                        seclowrenrgrd1 = EdPriEnrgGrd(Reg, EdPriLen(Reg), MM) * EDSECLOWRTRAN(Reg, MM) / 100

                        ' Grade 1
                        If seclowrstudents(1, Reg, MM) <= 0 Then
                            ' An empty grade 1 has no repeaters. Its enrollment-to-entrant ratio
                            ' is set to 1 so later years apply no correction.
                            EdSecLowrRptrGr(1, Reg, MM) = 0
                            edSecLowrenrggr1shift(Reg, MM) = 1
                        Else

                            If seclowrenrgrd1 > 0 Then
                                ' This ratio of enrolled to expected entrants is reused later.
                                ' When it is below 1 it is moved toward 1 to scale grade-1
                                ' enrollment.
                                edSecLowrenrggr1shift(Reg, MM) = EDSECLOWRENRGGRD(Reg, 1, MM) / seclowrenrgrd1
                            Else
                                edSecLowrenrggr1shift(Reg, MM) = 1
                            End If

                            ' The grade-1 repeater share is the enrollment above new entrants, as
                            ' a share of enrollment. For 100 enrolled and 80 entrants it is 0.2.
                            ' The result is capped to the range 0 to 0.9.
                            EdSecLowrRptrGr(1, Reg, MM) = Amin(0.9, AMAX(0, (EDSECLOWRENRGGRD(Reg, 1, MM) - seclowrenrgrd1) / EDSECLOWRENRGGRD(Reg, 1, MM)))

                        End If

                        ' Grades 2 to last grade
                        For i = 2 To EdSecLowrLen(Reg)

                            ' For higher grades, repeaters are enrollment minus the previous
                            ' grade's promoted students, over enrollment. Promoted students are
                            ' the previous grade × (1 − its dropout − its repeater rate). That
                            ' factor is floored at 0.001, and the result is capped to 0 to 0.9.
                            If seclowrstudents(i, Reg, MM) = 0 Then
                                EdSecLowrRptrGr(i, Reg, MM) = 0
                            Else

                                '       Cap at 90% and 0% (avoid Artihmetic Exception)
                                EdSecLowrRptrGr(i, Reg, MM) = Amin(0.9, AMAX(0, (EDSECLOWRENRGGRD(Reg, i, MM) - EDSECLOWRENRGGRD(Reg, i - 1, MM) * AMAX(0.001, 1 - EDSECLOWRDRPGRD(Reg, i - 1, MM) - EdSecLowrRptrGr(i - 1, Reg, MM))) / EDSECLOWRENRGGRD(Reg, i, MM)))
                            End If

                        Next i

                        'Enrollment Shift Logic
                        impliedEnrRate = Amin(150, EDSECLOWRTOT(Reg, MM) / AMAX(0.001, POPEDSECLOWR(Reg, MM)) * 100)
                        ' Lower secondary starts with no enrollment shift, while upper secondary
                        ' below stores observed minus implied enrollment.
                        edseclowrenrgshift(Reg, MM) = 0

                        '   SECONDARY LOWER TOTAL
                        EDSECLOWRTOT(Reg, MM) = AMAX(0.001, seclowrpop(Reg, MM)) * EDSECLOWRENRG(Reg, MM) / 100

                        '   SECONDARY LOWER GRAD (GRADS)

                        EDSECLOWRGRADS(Reg, MM) = fagedst(secStart(Reg) + EdSecLowrLen(Reg), Reg, MM) * (EDSECLOWRGRATE(Reg, MM) / 100)

                        '     ******************************************
                        '     ***SECONDARY UPPER********
                        '     *****CALCULATE INITIAL VARIABLES**
                        '     ******************************************

                        If MM = 1 Then
                            ' Upper secondary is calibrated the same way: the table value first,
                            ' then the observed-minus-table shift.
                            XYTABL("GDP/Capita (PPP 2011) Versus Transition From Lower to Upper Sec Male (MostRecent) Log", GDPPCP(Reg), seclowuppr1trreg, context)
                        Else
                            XYTABL("GDP/Capita (PPP 2011) Versus Transition From Lower to Upper Sec Female (MostRecent) Log", GDPPCP(Reg), seclowuppr1trreg, context)
                        End If

                        EdSUTranShift(Reg, MM) = EDSECUPPRTRAN(Reg, MM) - seclowuppr1trreg

                        'SECONDARY UPPER GRADUATION RATE:

                        If MM = 1 Then
                            XYTABL("GDP/Capita (PPP 2011) Versus Secondary Upper Graduation Rate, All, Male (MostRecent) Log", GDPPCP(Reg), seclowuppr2grregR, context)
                        Else
                            XYTABL("GDP/Capita (PPP 2011) Versus Secondary Upper Graduation Rate, All, Female (MostRecent) Log", GDPPCP(Reg), seclowuppr2grregR, context)
                        End If

                        ' The upper graduation shift is stored here and converged in later years
                        ' in the same way as the lower shifts.
                        EdSecUpprGRateShift(Reg, MM) = EDSECUPPRGRATE(Reg, MM) - seclowuppr2grregR

                        ' A one-grade upper level uses a fixed dropout of 0.05. Otherwise dropout
                        ' is solved geometrically from entrants, which are last-grade lower
                        ' enrollment × transition. For entrants of 85 × 70% = 59.5, graduation of
                        ' 50 and 3 grades, this gives 1 − 0.840^(1/3) ≈ 0.056.
                        If EdSecUpprLen(Reg) = 1 Then
                            Dropoutrate = 0.05
                        Else
                            Dropoutrate = AMAX(0, 1 - ((EDSECUPPRGRATE(Reg, MM) / (EDSECLOWRENRGGRD(Reg, EdSecLowrLen(Reg), MM) * EDSECUPPRTRAN(Reg, MM) / 100)) ^ (1 / EdSecUpprLen(Reg))))
                        End If

                        ' GradeWiseEnrollmentInit gets the upper start age, length, entrants and
                        ' dropout rate. It fills the upper grade cohorts in secupprstudents and an
                        ' upper total in EDSECUPPRTOT.
                        GradeWiseEnrollmentInit(Reg, MM, secStart(Reg) + EdSecLowrLen(Reg), EdSecUpprLen(Reg), EDSECLOWRENRGGRD(Reg, EdSecLowrLen(Reg), MM) * EDSECUPPRTRAN(Reg, MM) / 100, secupprstudents, Dropoutrate, drpoutgr, EDSECUPPRTOT(Reg, MM))

                        'CONVERT ENROLLMENT FROM STUDENTS TO PERCENT OF ENROLLMENT, THEN BACK TO TOTAL ENROLLMENT
                        impliedEnrRate = Amin(150, EDSECUPPRTOT(Reg, MM) / AMAX(0.001, secupprpop(Reg, MM)) * 100)
                        ' The shift is the gap between the observed enrollment rate and the rate
                        ' implied by the cohorts, capped at 150. The total is then reset to the
                        ' observed rate, so the first year matches the data.
                        edsecUpprenrgshift(Reg, MM) = EDSECUPPRENRG(Reg, MM) - impliedEnrRate
                        EDSECUPPRTOT(Reg, MM) = AMAX(0.001, secupprpop(Reg, MM)) * EDSECUPPRENRG(Reg, MM) / 100

                        '     SECONDARY UPPER GRAD (GRADS)

                        EDSECUPPRGRADS(Reg, MM) = fagedst(secStart(Reg) + EdSecLowrLen(Reg) + EdSecUpprLen(Reg), Reg, MM) * (EDSECUPPRGRATE(Reg, MM) / 100)

                        ' SpreadAdultSec is called once per gender, after both secondary levels
                        ' are set for that gender.
                        SpreadAdultSec(Reg, MM, usec(Reg), EdUpprSecPopPer, SEPPRI(Reg, MM), ESPShft(Reg, MM), ESPShft15to24(Reg, MM), ESPShft20to24(Reg, MM))

                    Next MM

                    ' EdSecTotShifts runs once per region, after the gender loop, so it sees both
                    ' genders' values.
                    EdSecTotShifts(Reg, seclowrpop, secupprpop, EdSecEnrNShift, context)

                    ' The adult totals take last-grade lower-secondary enrollment for gender 1 and
                    ' gender 2 separately.
                    SecondaryTotals_New_Init(Reg, AdultPop(Reg, 1), AdultPop(Reg, 2), seclowrstudents(EDSECLOWRLEN(Reg), Reg, 1), seclowrstudents(EDSECLOWRLEN(Reg), Reg, 2), AdultPop15to24(Reg, 1), AdultPop15to24(Reg, 2), AdultPop20to24(Reg, 1), AdultPop20to24(Reg, 2))

                Next Reg

            Else

                '     ******************************************
                '     ***ALL YEARS BUT THE FIRST YEAR (BEFORE BUDGET)***
                '     ******************************************

                Commons.sErrorSub = "IFsEduc All years but First Before Budget: Secondary "

                ' Later years repeat the work per region in a fixed order. Lower transition is
                ' done first, then lower graduation and survival, then lower cohorts and totals,
                ' then upper transition, upper graduation and upper cohorts. Each step reads
                ' values the earlier steps just wrote.
                For Reg = 1 To NR

                    sErrorSub = "IFsEduc All years but First Before Budget: Secondary " & SECFUN & " : " & GRPS(1, Reg)

                    ' InitTots is called again every year before the totals are rebuilt.
                    InitTots(Reg, "Sec")

                    '     INTAKE RATES
                    '     PRIMARY TO SECONDARY LOWER TRANSITION RATES:

                    For MM = 1 To NGender - 1

                        If MM = 1 Then
                            ' tw receives the current table value of the lower transition rate.
                            XYTABL("GDP/Capita (PPP 2011) Versus Transition From Primary to Lower Sec Male (MostRecent) Log", GDPPCP(Reg), tw, context)
                        Else
                            XYTABL("GDP/Capita (PPP 2011) Versus Transition From Primary to Lower Sec Female (MostRecent) Log", GDPPCP(Reg), tw, context)
                        End If

                        'convergence
                        yrshift = If(EdSLTranShift(Reg, MM) > 0, 500, 15)

                        ' The stored first-year shift is passed to ConvergeOverTimeSmooth with
                        ' target 0. Its horizon argument is 500 when the shift is positive and 15
                        ' otherwise, and the result is added to the table value.
                        SECSTUD = tw + ConvergeOverTimeSmooth(EdSLTranShift(Reg, MM), 0, yrshift, True)

                        flag = True

                        If flag Then

                            ' Outside historic mode, part of the rise between the two table values
                            ' is added and grows with the year. yy is clamped to the range 1 to
                            ' add, so the increment is never negative. For GDPPCP 1.5, tt = 15,
                            ' and at IY = 6 the added amount is 5/15 of (add − yy).
                            If context.HistoricMode = False Then
                                XYTABL("GDP/Capita (PPP 2011) Versus Transition From Primary to Lower Sec Total (2000) Log", GDPPCP(Reg), yy, context)
                                XYTABL("GDP/Capita (PPP 2011) Versus Transition From Primary to Lower Sec Total (2012) Log", GDPPCP(Reg), add, context)
                                add = AMAX(1, add)

                                yy = AMAX(1, Amin(add, yy))

                                tt = AMAX(10, Amin(20, GDPPCP(Reg) * 10))
                                SECSTUD = SECSTUD + (IY - 1) / tt * (add - yy)
                            End If
                        End If
                        SECSTUD = AMAX(1, SECSTUD)

                        ' The unmultiplied transition is saved in iEdIntk slot 2. Later steps
                        ' rebuild the rate from this saved value after quality impacts.
                        iEdIntk(Reg, MM, 2) = SECSTUD

                        EDSECLOWRTRAN(Reg, MM) = AMAX(1, Amin(100, SECSTUD))

                        ' FlowGoals gets the gender's and the all-gender growth inputs and the
                        ' target year. It produces gEdSecLowrTran, which serves as a floor below
                        ' only when one of those inputs is positive.
                        FlowGoals(gEdSecLowrTran(Reg, MM), EDSECLOWRTRAN(Reg, MM), edseclowrtrangr(Reg, MM), edseclowrtrangr(Reg, NGender), 60, 100, 3, edseclowrtrantrgtyr(Reg), iEdSecLowrTran(Reg, MM))

                    Next MM
                    ' The gender-parity call is given the male and female rates together, which is
                    ' why it sits outside the gender loop.
                    GenderParityCalc(edseclowrgndreqtran(Reg), EDSECLOWRTRAN(Reg, 1), EDSECLOWRTRAN(Reg, 2), "SecLowr")

                    For MM = 1 To NGender - 1

                        '     SECONDARY LOWER GRADUATION RATE:

                        If MM = 1 Then
                            XYTABL("GDP/Capita (PPP 2011) Versus Secondary Lower Graduation Rate, All, Male (MostRecent) Log", GDPPCP(Reg), dkl, context)
                        Else
                            XYTABL("GDP/Capita (PPP 2011) Versus Secondary Lower Graduation Rate, All, Female (MostRecent) Log", GDPPCP(Reg), dkl, context)
                        End If

                        'convergence
                        chlen = If(EdSecLowrGRateShift(Reg, MM) > 0, 500, 15)

                        ' Graduation converges the same way as transition: horizon 500 for a
                        ' positive shift, 15 otherwise. The result is floored at 1.
                        EDSECLOWRGRATE(Reg, MM) = AMAX(1, dkl + ConvergeOverTimeSmooth(EdSecLowrGRateShift(Reg, MM), 0, chlen, True))

                        ' Each addition is capped at ±5 points, so the security term and each
                        ' marriage term can move the rate by no more than 5 points per year. The
                        ' marriage terms are zero when MARRIEDFEMSHR is zero or marriedfemshrm
                        ' equals 1.
                        EDSECLOWRGRATE(Reg, MM) = EDSECLOWRGRATE(Reg, MM) + AMAX(-5, Amin(5, EdEnrSecurImpact(Reg, 2)))
                        EDSECLOWRGRATE(Reg, MM) = EDSECLOWRGRATE(Reg, MM) + AMAX(-5, Amin(5, marriageedseclowr(Reg, 1) * MARRIEDFEMSHR(Reg, 1) * (1 / AMAX(0.00001, marriedfemshrm(Reg, 1)) - 1)))
                        EDSECLOWRGRATE(Reg, MM) = EDSECLOWRGRATE(Reg, MM) + AMAX(-5, Amin(5, marriageedseclowr(Reg, 2) * MARRIEDFEMSHR(Reg, 2) * (1 / AMAX(0.00001, marriedfemshrm(Reg, 2)) - 1)))
                        EDSECLOWRGRATE(Reg, MM) = AMAX(1, EDSECLOWRGRATE(Reg, MM))

                        ' The unmultiplied graduation rate is saved in iEdSurv slot 2 for the
                        ' quality step below.
                        iEdSurv(Reg, MM, 2) = EDSECLOWRGRATE(Reg, MM)

                        '     SECONDARY LOWER GENERAL SURVIVAL RATE 2020:

                        If MM = 1 Then
                            XYTABL("GDP/Capita (PPP 2011) Versus Secondary Lower Survival Rate, General, Male (2020) Log", GDPPCP(Reg), enx, context)
                        Else
                            XYTABL("GDP/Capita (PPP 2011) Versus Secondary Lower Survival Rate, General, Female (2020) Log", GDPPCP(Reg), enx, context)
                        End If

                        'convergence
                        yrshift = If(EdSecLowrSurShift(Reg, MM) > 0, 500, 15)

                        ' Survival uses ConvergeOverTime1 instead of the smooth form and is kept
                        ' between 1 and 100.
                        EDSECLOWRSUR(Reg, MM) = Amin(100, AMAX(1, enx + ConvergeOverTime1(EdSecLowrSurShift(Reg, MM), 0, yrshift)))

                        FlowGoals(gEDSECLOWRGRate(Reg, MM), EDSECLOWRGRATE(Reg, MM), edseclowrgradgr(Reg, MM), edseclowrgradgr(Reg, NGender), 70, 100, 3, edseclowrgratrgtyr(Reg), iEDSECLOWRGRate(Reg, MM))
                    Next MM
                    'gender parity
                    GenderParityCalc(edseclowrgndreqgrad(Reg), EDSECLOWRGRATE(Reg, 1), EDSECLOWRGRATE(Reg, 2), "SecLowr")

                    For MM = 1 To NGender - 1

                        ' enrollment at start of secondary lower = last grade of primary * intake rate to secondary lower
                        seclowrenrgrd1 = SaveStudentCohorts(Reg, EDPRILEN(Reg), MM, 1) * EDSECLOWRTRAN(Reg, MM) / 100

                        ' Calc Enrollment from Intake
                        ud_EdEnrGCt(Reg, MM, 2) = seclowrpop(Reg, MM) * CalcEnrfromIntakeNSurv(EDSECLOWRLEN(Reg), seclowrenrgrd1, 100 * EDSECLOWRGRATE(Reg, MM) / seclowrenrgrd1, 9999) / 100

                        'Calculate Enrollment Shift
                        If iEDSECLOWRGRate(Reg, MM) > 85 Or edseclowrenrgshift(Reg, MM) < 0 Then
                            edseclowrenrgshiftCur(Reg, MM) = ConvergeOverTimeSmooth(edseclowrenrgshift(Reg, MM), 0, 20, True)
                        Else
                            edseclowrenrgshiftCur(Reg, MM) = edseclowrenrgshift(Reg, MM) * AMAX(0.0, 100 - mEDSECLOWRGRate(Reg, MM)) / (100 - iEDSECLOWRGRate(Reg, MM))
                        End If

                        ud_EdEnrGCt(Reg, MM, 2) = ud_EdEnrGCt(Reg, MM, 2) + seclowrpop(Reg, MM) * edseclowrenrgshiftCur(Reg, MM) / 100

                        'Qualitity Shifts
                        EDSECLOWRTRAN(Reg, MM) = AMAX(1, Amin(100, iEdIntk(Reg, MM, 2) * sIntakeImpact(Reg, MM, 2)))

                        ' only assign targets if targeting turned on
                        If edseclowrtrangr(Reg, MM) > 0 Or edseclowrtrangr(Reg, NGender) > 0 Or edseclowrtrantrgtyr(Reg) > 0 Then
                            ' When targeting is on, the target is a floor only. Higher computed
                            ' rates are kept.
                            EDSECLOWRTRAN(Reg, MM) = AMAX(gEdSecLowrTran(Reg, MM), EDSECLOWRTRAN(Reg, MM))
                        End If

                        'Qualitity Shifts
                        EDSECLOWRGRATE(Reg, MM) = AMAX(1, iEdSurv(Reg, MM, 2) * sSurvImpact(Reg, MM, 2))

                        ' The all-gender multiplier at index NGender overrides the per-gender one
                        ' whenever it is not 1. The same pattern is used for every multiplier
                        ' below.
                        EDSECLOWRTRAN(Reg, MM) = EDSECLOWRTRAN(Reg, MM) * If(edseclowrtranm(Reg, NGender) <> 1, edseclowrtranm(Reg, NGender), edseclowrtranm(Reg, MM))
                        EDSECLOWRGRATE(Reg, MM) = EDSECLOWRGRATE(Reg, MM) * If(edseclowrgram(Reg, NGender) <> 1, edseclowrgram(Reg, NGender), edseclowrgram(Reg, MM))

                        'EDSECLOWR Quality Multipliers
                        EDSECLOWRTRAN(Reg, MM) = AMAX(1, Amin(100, EDSECLOWRTRAN(Reg, MM)))

                        ' Graduation is capped by last-grade enrollment, so it cannot exceed the
                        ' students present in the final grade.
                        EDSECLOWRGRATE(Reg, MM) = AMAX(1, Amin(seclowrstudents(EdSecLowrLen(Reg), Reg, MM), EDSECLOWRGRATE(Reg, MM)))

                    Next MM
                    ' Parity is called again because the multipliers and targets have changed both
                    ' genders' rates.
                    GenderParityCalc(edseclowrgndreqtran(Reg), EDSECLOWRTRAN(Reg, 1), EDSECLOWRTRAN(Reg, 2), "SecLowr")
                    GenderParityCalc(edseclowrgndreqgrad(Reg), EDSECLOWRGRATE(Reg, 1), EDSECLOWRGRATE(Reg, 2), "SecLowr")

                    ' ***************************************
                    ' ***Secondary Lower Drop out rate by grade
                    ' ***************************************
                    For MM = 1 To NGender - 1
                        ' INIT VARIABLEs
                        iEdIntk(Reg, MM, 2) = EDSECLOWRTRAN(Reg, MM)
                        ' The adjusted rates become next year's saved intake and graduation
                        ' values.
                        iEdSurv(Reg, MM, 2) = EDSECLOWRGRATE(Reg, MM)

                        ' enrollment at start of secondary lower = last grade of primary * intake rate to secondary lower
                        seclowrenrgrd1 = SaveStudentCohorts(Reg, EDPRILEN(Reg), MM, 1) * EDSECLOWRTRAN(Reg, MM) / 100

                        ' Below 95 initial survival, RatShift is the share of the gap to 100
                        ' closed so far. For an initial value of 80 and sEdSecLowrSur of 90, this
                        ' is 0.5. At 95 or above it is 1, and gr1rptr converges over a horizon of
                        ' the repeater rate in hundredths, at least 5. A rate of 0.07 gives 7.
                        If ilEdSecLowrSur(Reg, MM) < 95 Then
                            RatShift = (sEdSecLowrSur(Reg, MM) - ilEdSecLowrSur(Reg, MM)) / (100 - ilEdSecLowrSur(Reg, MM))
                            gr1rptr = ConvergeOverPath(EdSecLowrRptrGr(1, Reg, MM), 0, sEdSecLowrSur(Reg, MM), ilEdSecLowrSur(Reg, MM), 95)

                        Else
                            RatShift = 1
                            chgrate = EdSecLowrRptrGr(1, Reg, MM)
                            chg = Fix(Math.Abs(chgrate / 0.01))
                            gr1rptr = ConvergeOverTime(EdSecLowrRptrGr(1, Reg, MM), 0, AMAX(5, chg))
                        End If

                        ' Repeater rates by grade
                        For i = 1 To EdSecLowrLen(Reg)
                            ' A repeater rate follows the survival path when initial survival is
                            ' under 99 and the rate is positive. Otherwise it converges to 0 over
                            ' 10.
                            If ilEdSecLowrSur(Reg, MM) < 99 And EdSecLowrRptrGr(i, Reg, MM) > 0 Then
                                RptGr(i) = ConvergeOverPath(EdSecLowrRptrGr(i, Reg, MM), 0, sEdSecLowrSur(Reg, MM), ilEdSecLowrSur(Reg, MM), 100)
                            Else
                                RptGr(i) = ConvergeOverTime1(EdSecLowrRptrGr(i, Reg, MM), 0, 10)
                            End If
                        Next i

                        For i = 1 To EdSecLowrLen(Reg)

                            ' Below 90 initial survival, each dropout is its baseline × (1 −
                            ' RatShift). A baseline of 0.1 with RatShift 0.5 gives 0.05. Otherwise
                            ' it converges to 0 over 15. The multiplier result is kept between 0
                            ' and 0.9.
                            If ilEdSecLowrSur(Reg, MM) < 90 Then
                                EdSecLowrDropoutByGrade(i, Reg, MM) = AMAX(0, Amin(0.9, (i1EdSecLowrDropoutByGrade(i, Reg, MM) + RatShift * (0 - i1EdSecLowrDropoutByGrade(i, Reg, MM)))))
                            Else
                                EdSecLowrDropoutByGrade(i, Reg, MM) = ConvergeOverTime1(i1EdSecLowrDropoutByGrade(i, Reg, MM), 0, 15)
                            End If

                            EdSecLowrDropoutByGrade(i, Reg, MM) = AMAX(0, Amin(0.9, EdSecLowrDropoutByGrade(i, Reg, MM) * If(edseclowrdrpgrdm(Reg, NGender) <> 1, edseclowrdrpgrdm(Reg, NGender), edseclowrdrpgrdm(Reg, MM))))

                        Next i

                        ' Last year's cohorts are copied to slot 2 before being overwritten,
                        ' because each new grade is built from the previous year's grade below.
                        For i = 1 To EdSecLowrLen(Reg)
                            SaveStudentCohorts(Reg, i, MM, 2) = seclowrstudents(i, Reg, MM)
                        Next i
                        ' Grade 1 is entrants grossed up for repeaters. For example, 64.8 / (1 −
                        ' 0.2) = 81.
                        seclowrstudents(1, Reg, MM) = seclowrenrgrd1 / (1 - RptGr(1))

                        ' A first-year enrollment-to-entrant ratio below 1 is moved toward 1 and
                        ' replaces the grade-1 value. It follows survival when initial survival is
                        ' under 97, or converges over 15 years otherwise.
                        If edSecLowrenrggr1shift(Reg, MM) < 1 Then
                            If ilEdSecLowrSur(Reg, MM) < 97 Then
                                seclowrstudents(1, Reg, MM) = seclowrenrgrd1 * ConvergeOverPath(edSecLowrenrggr1shift(Reg, MM), 1, EDSECLOWRSUR(Reg, MM), ilEdSecLowrSur(Reg, MM), 99)
                            Else
                                seclowrstudents(1, Reg, MM) = seclowrenrgrd1 * ConvergeOverTime(edSecLowrenrggr1shift(Reg, MM), 1, 15)
                            End If
                        End If

                        ' Each grade gets last year's lower grade × (1 − dropout − repeat),
                        ' floored at 1, plus its own repeaters, and is then scaled by the
                        ' enrollment multiplier, clamped to 0.05 to 3. For example, 100 × 0.85 +
                        ' 90 × 0.1 = 94.
                        For i = 2 To EdSecLowrLen(Reg)
                            seclowrstudents(i, Reg, MM) = AMAX(1, SaveStudentCohorts(Reg, i - 1, MM, 2) * (1 - EdSecLowrDropoutByGrade(i - 1, Reg, MM) - RptGr(i - 1)))
                            seclowrstudents(i, Reg, MM) = seclowrstudents(i, Reg, MM) + SaveStudentCohorts(Reg, i, MM, 2) * RptGr(i)
                            seclowrstudents(i, Reg, MM) = seclowrstudents(i, Reg, MM) * Amin(3, AMAX(0.05, If(edseclowrenrm(Reg, NGender) <> 1, edseclowrenrm(Reg, NGender), edseclowrenrm(Reg, MM))))
                        Next i
                        ' The grade multiplier is applied to every grade, including grade 1, which
                        ' the loop above does not touch.
                        For i = 1 To EdSecLowrLen(Reg)
                            seclowrstudents(i, Reg, MM) = seclowrstudents(i, Reg, MM) * If(edseclowrenrgrdm(Reg, NGender) <> 1, edseclowrenrgrdm(Reg, NGender), edseclowrenrgrdm(Reg, MM))
                        Next i

                        'SECLOWER VOCATIONAL MAIN SCHOOL ENROLLMENT AS PERCENT OF SECLOWER EDUCATION
                        sectoto = 0
                        seclowrablok = EdSecLowrLen(Reg)
                        For XX = 1 To seclowrablok
                            ' Lower cohorts are saved in slot 1 because the upper-secondary intake
                            ' below reads the last lower grade from there. sectoto turns each
                            ' grade's percentage into persons by the single-age population for
                            ' that grade.
                            SaveSecLowUpStudentCohorts(Reg, XX, MM, 1) = seclowrstudents(XX, Reg, MM)
                            sectoto = sectoto + CSng(fagedst(EdPriStart(Reg) + EdPriLen(Reg) + XX - 1, Reg, MM) * seclowrstudents(XX, Reg, MM) / 100)
                        Next XX

                        ' For vocational additions, slot 3 overrides the per-gender value when it
                        ' is non-zero. The share is kept between 0 and 70, so the divisor below is
                        ' at least 0.3.
                        EDSECLOWRVOC(Reg, MM) = AMAX(0, Amin(70, EDSECLOWRVOCI(Reg, MM) + If(edseclowrvocadd(Reg, 3) <> 0, edseclowrvocadd(Reg, 3), edseclowrvocadd(Reg, MM))))

                        ' General students are grossed up to include vocational ones. For example,
                        ' 900 with 10% vocational gives 1000.
                        EDSECLOWRTOT(Reg, MM) = (sectoto) / (1 - EDSECLOWRVOC(Reg, MM) / 100)

                        EDSECLOWRTOT(Reg, MM) = EDSECLOWRTOT(Reg, MM) + seclowrpop(Reg, MM) * edseclowrenrgshiftCur(Reg, MM) / 100

                        ' After the enrollment shift is added, the total is capped at 150% of the
                        ' age population.
                        EDSECLOWRTOT(Reg, MM) = Amin(1.5 * seclowrpop(Reg, MM), EDSECLOWRTOT(Reg, MM))

                        '  SEC-UPP TRANSITION RATES

                        If MM = 1 Then
                            XYTABL("GDP/Capita (PPP 2011) Versus Transition From Lower to Upper Sec Male (MostRecent) Log", GDPPCP(Reg), ims, context)
                        Else
                            XYTABL("GDP/Capita (PPP 2011) Versus Transition From Lower to Upper Sec Female (MostRecent) Log", GDPPCP(Reg), ims, context)
                        End If

                        ' Upper transition converges with horizon 500 for a positive shift and 20
                        ' otherwise, and is then floored at 1.
                        intkstuds = If(EdSUTranShift(Reg, MM) > 0, 500, 20)
                        EDSECUPPRTRAN(Reg, MM) = ims + ConvergeOverTimeSmooth(EdSUTranShift(Reg, MM), 0, intkstuds, True)

                        EDSECUPPRTRAN(Reg, MM) = AMAX(1, EDSECUPPRTRAN(Reg, MM))

                        ' The unmultiplied upper transition is saved in iEdIntk slot 3 for the
                        ' quality step.
                        iEdIntk(Reg, MM, 3) = EDSECUPPRTRAN(Reg, MM)

                        EDSECUPPRTRAN(Reg, MM) = AMAX(1, Amin(100, EDSECUPPRTRAN(Reg, MM)))

                        FlowGoals(gEdSecUpprTran(Reg, MM), EDSECUPPRTRAN(Reg, MM), edsecupprtrangr(Reg, MM), edsecupprtrangr(Reg, NGender), 50, 100, 3, edsecupprtrantrgtyr(Reg), iEdSecUpprTran(Reg, MM))

                    Next MM
                    'GENDER PARITY
                    GenderParityCalc(edsecupprgndreqtran(Reg), EDSECUPPRTRAN(Reg, 1), EDSECUPPRTRAN(Reg, 2), "SecUppr")

                    '     SECONDARY UPPER GRADUATION RATE:
                    For MM = 1 To NGender - 1

                        If MM = 1 Then
                            ' Upper graduation follows the lower pattern: convergence, capped
                            ' security and marriage additions, a floor at 1, then goals.
                            XYTABL("GDP/Capita (PPP 2011) Versus Secondary Upper Graduation Rate, All, Male (MostRecent) Log", GDPPCP(Reg), secupprgrraw, context)
                        Else
                            XYTABL("GDP/Capita (PPP 2011) Versus Secondary Upper Graduation Rate, All, Female (MostRecent) Log", GDPPCP(Reg), secupprgrraw, context)
                        End If

                        'convergence
                        yrshift = If(EdSecUpprGRateShift(Reg, MM) > 0, 500, 20)

                        EDSECUPPRGRATE(Reg, MM) = AMAX(1, secupprgrraw + ConvergeOverTimeSmooth(EdSecUpprGRateShift(Reg, MM), 0, yrshift, True))

                        EDSECUPPRGRATE(Reg, MM) = EDSECUPPRGRATE(Reg, MM) + AMAX(-5, Amin(5, EdEnrSecurImpact(Reg, 2)))
                        EDSECUPPRGRATE(Reg, MM) = EDSECUPPRGRATE(Reg, MM) + AMAX(-5, Amin(5, marriageedsecuppr(Reg, 1) * MARRIEDFEMSHR(Reg, 1) * (1 / AMAX(0.00001, marriedfemshrm(Reg, 1)) - 1)))
                        EDSECUPPRGRATE(Reg, MM) = EDSECUPPRGRATE(Reg, MM) + AMAX(-5, Amin(5, marriageedsecuppr(Reg, 2) * MARRIEDFEMSHR(Reg, 2) * (1 / AMAX(0.00001, marriedfemshrm(Reg, 2)) - 1)))
                        EDSECUPPRGRATE(Reg, MM) = AMAX(1, EDSECUPPRGRATE(Reg, MM))

                        ' The unmultiplied upper graduation rate is saved in iEdSurv slot 3.
                        iEdSurv(Reg, MM, 3) = EDSECUPPRGRATE(Reg, MM)

                        FlowGoals(gEDSECUPPRGRate(Reg, MM), EDSECUPPRGRATE(Reg, MM), edsecupprgradgr(Reg, MM), edsecupprgradgr(Reg, NGender), 70, 100, 3, edsecupprgratrgtyr(Reg), iEDSECUPPRGRate(Reg, MM))
                    Next MM
                    GenderParityCalc(edsecupprgndreqgrad(Reg), EDSECUPPRGRATE(Reg, 1), EDSECUPPRGRATE(Reg, 2), "SecUppr")

                    For MM = 1 To NGender - 1

                        ' enrollment at start of secondary upper = last grade of secondary lower * intake rate to secondary upper
                        seclowrenrgrd1 = SaveSecLowUpStudentCohorts(Reg, EdSecLowrLen(Reg), MM, 1) * EDSECUPPRTRAN(Reg, MM) / 100

                        ' Calc Enrollment from Intake
                        ud_EdEnrGCt(Reg, MM, 3) = secupprpop(Reg, MM) * CalcEnrfromIntakeNSurv(EdSecUpprLen(Reg), seclowrenrgrd1, 100 * EDSECUPPRGRATE(Reg, MM) / seclowrenrgrd1, 9999) / 100

                        'Calculate Enrollment Shift
                        If iEDSECUPPRGRate(Reg, MM) > 80 Or edsecUpprenrgshift(Reg, MM) < 0 Then
                            edsecUpprenrgshiftCur(Reg, MM) = ConvergeOverTimeSmooth(edsecUpprenrgshift(Reg, MM), 0, 20, True)
                        Else
                            edsecUpprenrgshiftCur(Reg, MM) = edsecUpprenrgshift(Reg, MM) * AMAX(0.0, 100 - mEDSECUPPRGRate(Reg, MM)) / (100 - iEDSECUPPRGRate(Reg, MM))
                        End If

                        ud_EdEnrGCt(Reg, MM, 3) = ud_EdEnrGCt(Reg, MM, 3) + secupprpop(Reg, MM) * edsecUpprenrgshiftCur(Reg, MM) / 100

                        'Qualitity Shifts
                        EDSECUPPRTRAN(Reg, MM) = AMAX(1, Amin(100, iEdIntk(Reg, MM, 3) * sIntakeImpact(Reg, MM, 3)))

                        ' only assign targets if targeting turned on
                        If edsecupprtrangr(Reg, MM) > 0 Or edsecupprtrangr(Reg, NGender) > 0 Or edsecupprtrantrgtyr(Reg) > 0 Then
                            EDSECUPPRTRAN(Reg, MM) = AMAX(gEdSecUpprTran(Reg, MM), EDSECUPPRTRAN(Reg, MM))
                        End If

                        EDSECUPPRGRATE(Reg, MM) = AMAX(1, iEdSurv(Reg, MM, 3) * sSurvImpact(Reg, MM, 3))

                        EDSECUPPRTRAN(Reg, MM) = EDSECUPPRTRAN(Reg, MM) * If(edsecupprtranm(Reg, NGender) <> 1, edsecupprtranm(Reg, NGender), edsecupprtranm(Reg, MM))
                        EDSECUPPRGRATE(Reg, MM) = EDSECUPPRGRATE(Reg, MM) * If(edsecupprgram(Reg, NGender) <> 1, edsecupprgram(Reg, NGender), edsecupprgram(Reg, MM))

                        'EDSECUPPR Quality Multipliers
                        EDSECUPPRTRAN(Reg, MM) = AMAX(1, Amin(100, EDSECUPPRTRAN(Reg, MM)))

                        ' Upper graduation is capped by last-grade upper enrollment.
                        EDSECUPPRGRATE(Reg, MM) = AMAX(1, Amin(secupprstudents(EdSecUpprLen(Reg), Reg, MM), EDSECUPPRGRATE(Reg, MM)))

                    Next MM
                    GenderParityCalc(edsecupprgndreqtran(Reg), EDSECUPPRTRAN(Reg, 1), EDSECUPPRTRAN(Reg, 2), "SecUppr")
                    GenderParityCalc(edsecupprgndreqgrad(Reg), EDSECUPPRGRATE(Reg, 1), EDSECUPPRGRATE(Reg, 2), "SecUppr")

                    For MM = 1 To NGender - 1
                        ' INIT VARIABLEs
                        iEdIntk(Reg, MM, 3) = EDSECUPPRTRAN(Reg, MM)
                        ' The adjusted upper rates become next year's saved values. Dropoutrate is
                        ' then solved geometrically from graduation and entrants, as in the first
                        ' year.
                        iEdSurv(Reg, MM, 3) = EDSECUPPRGRATE(Reg, MM)

                        '       DEFINITIONS:
                        '  THE NUMBER OF STUDENTS WHO START THE 1ST LEVEL OF PROGRAM
                        '    IN SECONDARY LOWER, SECONDARY UPPER RESPECTIVELY IN T
                        '      REPEATERS IN THE CURRENT SCHOOL YEAR ARE NOT INCLUDED

                        Dropoutrate = AMAX(0, 1 - ((EDSECUPPRGRATE(Reg, MM) / (SaveSecLowUpStudentCohorts(Reg, EdSecLowrLen(Reg), MM, 1) * EDSECUPPRTRAN(Reg, MM) / 100)) ^ (1 / EdSecUpprLen(Reg))))

                        ' Previous upper cohorts are saved in slot 3 before
                        ' GradeWiseEnrollmentCalc recomputes secupprstudents. The budget branch
                        ' reads the last grade from that slot.
                        For i = 1 To EdSecUpprLen(Reg)
                            SaveStudentCohorts(Reg, i, MM, 3) = secupprstudents(i, Reg, MM)
                        Next i
                        ' GradeWiseEnrollmentCalc receives the entrants, the cohort arrays, slot 2
                        ' and the solved dropout rate, and produces the upper cohorts and
                        ' EDSECUPPRTOT.
                        GradeWiseEnrollmentCalc(Reg, MM, secStart(Reg) + EdSecLowrLen(Reg), EdSecUpprLen(Reg), SaveSecLowUpStudentCohorts(Reg, EdSecLowrLen(Reg), MM, 1) * EDSECUPPRTRAN(Reg, MM) / 100, 0, secupprstudents, SaveSecLowUpStudentCohorts, 2, EDSECUPPRTOT(Reg, MM), Dropoutrate, True, "All")

                        EDSECUPPRVOC(Reg, MM) = AMAX(0, Amin(70, EDSECUPPRVOCI(Reg, MM) + If(edsecupprvocadd(Reg, 3) <> 0, edsecupprvocadd(Reg, 3), edsecupprvocadd(Reg, MM))))

                        ' The shift is added, then the total is held between 1% and 150% of the
                        ' age population.
                        EDSECUPPRTOT(Reg, MM) = EDSECUPPRTOT(Reg, MM) + secupprpop(Reg, MM) * edsecUpprenrgshiftCur(Reg, MM) / 100

                        'Stop Silly response of sub one enr and above 1.5
                        EDSECUPPRTOT(Reg, MM) = AMAX(0.01 * secupprpop(Reg, MM), Amin(1.5 * secupprpop(Reg, MM), EDSECUPPRTOT(Reg, MM)))

                    Next MM

                Next Reg

                ' The error label saved before this call is restored when the later-year branch
                ' finishes.
                sErrorSub = PrevsErrorSub
            End If

        Else
            sErrorSub = "IFsEduc All years but First After Budget: Secondary "
            '     ************************************************* **
            '     ***ALL YEARS BUT THE FIRST YEAR (AFTER BUDGET)***
            '     ************************************************* **

            For Reg = 1 To NR

                sErrorSub = "IFsEduc All years but First After Budget: Secondary " & SECFUN & " " & GRPS(1, Reg)
                ' With the budget switch at 0, only AfterSecBudgetImpact_new_init runs. Otherwise
                ' intake and graduation are first scaled by the budget-impact factor.
                If edbudgon(Reg) = 0 Then

                    '  PER STUDENT LEVEL 2 PROGRAM COST AFTER BUDGET IMPACT
                    AfterSecBudgetImpact_new_init(Reg, context)

                Else
                    ' SECLOWR
                    BudgetImpactParam = CalcBudgetImpact("SecLowr", Reg, spendcostRI(Reg))

                    ' The lower-secondary budget factor is stored in slot 2 and the upper one in
                    ' slot 3.
                    EXTRASTDRATIO(Reg, 2) = BudgetImpactParam

                    For MM = 1 To NGender - 1

                        intakefactor(MM) = FlowFactor(BudgetImpactParam, EDSECLOWRTRAN(Reg, MM), 100, EDSECLOWRTRAN(Reg, MM), EDSECLOWRLEN(Reg), "Intk")
                        iTranDelta = 100 * (BudgetImpactParam - 1) * intakefactor(MM)

                        If sCostPerDelta(Reg, 2) > 1 Then
                            iTranDelta = AMAX(0, iTranDelta)
                        End If

                        ' The new intake is rate × (1 + (factor − 1) × (100 − rate)/100), with the
                        ' factor floored at 0.95. Rate 80 and factor 1.1 give 81.6; factor 0.8
                        ' gives 79.2. With no active multiplier, the result must also stay within
                        ' 3 down and 6 up of last year's pre-quality value.
                        If edseclowrtranm(Reg, NGender) <> 1 Or edseclowrtranm(Reg, MM) <> 1 Or gdsm(Reg, 3) <> 1 Then
                            fEdIntk(Reg, MM, 2) = Amin(100, AMAX(1, EDSECLOWRTRAN(Reg, MM) * (1 + (AMAX(BudgetImpactParam, 0.95) - 1) * ((100 - EDSECLOWRTRAN(Reg, MM)) / 100))))
                        Else
                            fEdIntk(Reg, MM, 2) = Amin(sEdSecLowrTran_pre_qtql(Reg, MM) + MxIntUp, AMAX(sEdSecLowrTran_pre_qtql(Reg, MM) - MxIntDown, EDSECLOWRTRAN(Reg, MM) * (1 + (AMAX(BudgetImpactParam, 0.95) - 1) * ((100 - EDSECLOWRTRAN(Reg, MM)) / 100))))
                        End If

                        EDSECLOWRTRAN(Reg, MM) = AMAX(0.0001, Amin(100, fEdIntk(Reg, MM, 2)))
                        ' The value before the quality multiplier is stored for next year's
                        ' window, so the window is not applied to a value that already includes
                        ' quality.
                        sEdSecLowrTran_pre_qtql(Reg, MM) = EDSECLOWRTRAN(Reg, MM)
                        EDSECLOWRTRAN(Reg, MM) = AMAX(0.0001, Amin(100, EDSECLOWRTRAN(Reg, MM) * edqtqltrm(Reg, 2)))

                        'sur

                        sugradelta = FlowFactor(BudgetImpactParam, EDSECLOWRGRATE(Reg, MM), 100, seclowrsur2rs, EdSecLowrLen(Reg), "Sur")

                        iSurvDelta = 100 * (BudgetImpactParam - 1) * sugradelta
                        If sCostPerDelta(Reg, 2) > 1 Then
                            iSurvDelta = AMAX(0, iSurvDelta)
                        End If

                        ' Graduation uses the same formula, with the gap term built from the rate
                        ' capped at 100 and an upper cap of 120. It uses the 3 down and 6 up
                        ' survival window.
                        If edseclowrgram(Reg, NGender) <> 1 Or edseclowrgram(Reg, MM) <> 1 Or gdsm(Reg, 3) <> 1 Then
                            fEdSurv(Reg, MM, 2) = Amin(120, AMAX(1, EDSECLOWRGRATE(Reg, MM) * (1 + (AMAX(BudgetImpactParam, 0.95) - 1) * ((100 - Amin(EDSECLOWRGRATE(Reg, MM), 100)) / 100))))

                        Else
                            fEdSurv(Reg, MM, 2) = Amin(sEdSecLowrGRate_pre_qtql(Reg, MM) + MxSurUp, AMAX(sEdSecLowrGRate_pre_qtql(Reg, MM) - MxSurDown, EDSECLOWRGRATE(Reg, MM) * (1 + (AMAX(BudgetImpactParam, 0.95) - 1) * ((100 - Amin(EDSECLOWRGRATE(Reg, MM), 100)) / 100))))
                        End If

                        sEdSecLowrGRate_pre_qtql(Reg, MM) = fEdSurv(Reg, MM, 2)
                        ' After the quality multiplier, graduation is capped by the last lower
                        ' grade saved in slot 2.
                        EDSECLOWRGRATE(Reg, MM) = AMAX(1, Amin(SaveStudentCohorts(Reg, EdSecLowrLen(Reg), MM, 2), fEdSurv(Reg, MM, 2) * edqtqltrm(Reg, 2)))

                    Next MM

                    'SECUPPR
                    BudgetImpactParam = CalcBudgetImpact("SecUppr", Reg, spendcostRI(Reg))
                    ' Upper secondary repeats the budget steps with its own factor, multipliers
                    ' and saved pre-quality values.
                    EXTRASTDRATIO(Reg, 3) = BudgetImpactParam

                    For MM = 1 To NGender - 1

                        intakefactor(MM) = FlowFactor(BudgetImpactParam, EDSECUPPRTRAN(Reg, MM), 100, EDSECUPPRTRAN(Reg, MM), EdSecUpprLen(Reg), "Intk")

                        iTranDelta = 100 * (BudgetImpactParam - 1) * intakefactor(MM)

                        If sCostPerDelta(Reg, 3) > 1 Then
                            iTranDelta = AMAX(0, iTranDelta)
                        End If

                        If edsecupprtranm(Reg, NGender) <> 1 Or edsecupprtranm(Reg, MM) <> 1 Or gdsm(Reg, 3) <> 1 Then
                            fEdIntk(Reg, MM, 3) = Amin(100, AMAX(1, EDSECUPPRTRAN(Reg, MM) * (1 + (AMAX(BudgetImpactParam, 0.95) - 1) * ((100 - EDSECUPPRTRAN(Reg, MM)) / 100))))
                        Else
                            fEdIntk(Reg, MM, 3) = Amin(sEdSecUpprTran_pre_qtql(Reg, MM) + MxIntUp, AMAX(sEdSecUpprTran_pre_qtql(Reg, MM) - MxIntDown, EDSECUPPRTRAN(Reg, MM) * (1 + (AMAX(BudgetImpactParam, 0.95) - 1) * ((100 - EDSECUPPRTRAN(Reg, MM)) / 100))))
                        End If

                        EDSECUPPRTRAN(Reg, MM) = AMAX(0.0001, Amin(100, fEdIntk(Reg, MM, 3)))
                        sEdSecUpprTran_pre_qtql(Reg, MM) = EDSECUPPRTRAN(Reg, MM)
                        EDSECUPPRTRAN(Reg, MM) = AMAX(0.0001, Amin(100, EDSECUPPRTRAN(Reg, MM) * edqtqltrm(Reg, 3)))

                        sugradelta = FlowFactor(BudgetImpactParam, EDSECUPPRGRATE(Reg, MM), 100, secuppsur2rs, EdSecUpprLen(Reg), "Sur")

                        iSurvDelta = 100 * (BudgetImpactParam - 1) * sugradelta

                        If sCostPerDelta(Reg, 3) > 1 Then
                            iSurvDelta = AMAX(0, iSurvDelta)
                        End If

                        If edsecupprgram(Reg, NGender) <> 1 Or edsecupprgram(Reg, MM) <> 1 Or gdsm(Reg, 3) <> 1 Then
                            fEdSurv(Reg, MM, 3) = Amin(120, AMAX(1, EDSECUPPRGRATE(Reg, MM) * (1 + (AMAX(BudgetImpactParam, 0.95) - 1) * ((100 - Amin(EDSECUPPRGRATE(Reg, MM), 100)) / 100))))
                        Else
                            fEdSurv(Reg, MM, 3) = Amin(sEdSecUpprGRate_pre_qtql(Reg, MM) + MxSurUp, AMAX(sEdSecUpprGRate_pre_qtql(Reg, MM) - MxSurDown, EDSECUPPRGRATE(Reg, MM) * (1 + (AMAX(BudgetImpactParam, 0.95) - 1) * ((100 - Amin(EDSECUPPRGRATE(Reg, MM), 100)) / 100))))
                        End If

                        sEdSecUpprGRate_pre_qtql(Reg, MM) = fEdSurv(Reg, MM, 3)
                        ' Upper graduation is capped by the last upper grade saved in slot 3.
                        EDSECUPPRGRATE(Reg, MM) = AMAX(1, Amin(SaveStudentCohorts(Reg, EdSecUpprLen(Reg), MM, 3), fEdSurv(Reg, MM, 3) * edqtqltrm(Reg, 3)))

                    Next MM
                    ' In this branch AfterSecBudgetImpact_new_init runs after the budget-adjusted
                    ' rates are written, so it sees the adjusted values.
                    AfterSecBudgetImpact_new_init(Reg, context)
                End If
            Next Reg
        End If

    End Sub

#End Region
End Module
