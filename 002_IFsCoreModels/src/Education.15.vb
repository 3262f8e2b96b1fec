Option Strict Off
Option Explicit On
Imports IFs.Data
Imports IFs.Data.Extensions
Imports Microsoft.EntityFrameworkCore.ChangeTracking
Imports NLog
Imports System.Buffers.Text

Partial Public Module Education

    Private Sub IFsEducPri1AllButFirstYear(context As IFs.Data.IForecastContext)
        sErrorSub = "IFsEducPri All years but First Before Budget: Primary: "
        Dim cGenOne As Single
        Dim NewGF As Single
        Dim RR As Integer
        Dim gg As Integer
        Dim SurvMult As Single
        Dim gMaleSurvFtr As Single
        Dim SurvRate As Single
        'The Primary Enrollments are to be calculated with Intake and Survival
        'The students already in Secower are to be transferred into next level through the survival rates

        '*Education Module: EducationFile* !
        '*MISC* Education Module: Primary: All years but First Before Budget *Science1*
        For R = 1 To NR
            Dim cCountryName As String = context.GetDimension(DimensionType.Region).Buckets(CShort(R))

            sErrorSub = "IFsEducPri All years but First Before Budget: Primary: " + cCountryName

            'Variables
            'edpriintn Gross Intake Percentage for Primary (%)
            'edpriintnm Policy Slider for edpriintn (DMNL)
            'edpriintngr Ratio of Effect of Yrs of Edn on edpriintn (DMNL)
            'EDPRIINT Primary Intake Rate (%/Year)
            'EDPRIINTN Net Intake Rate For Primary (%)
            'EDPRIPERTOT Private Enrollment Percent of Total Enrollment (%)
            'edprisur Gross Survival Rate for Primary (%)
            'edprisurm Policy Slider for edprisur (DMNL)
            'edprisurgr Ratio of Effect of Yrs of Edn on edprisur (DMNL)
            'EDPRISUR Net Survival Rate Primary (%)
            'EDPRITOT Primary Enrollments (Persons)

            '*ReadIntEducCalcPrimary
            Call InitTots(R, "Pri")
            cGenOne = 0
            ' Index NGender holds the total. Only the gender slots are looped, while growth and
            ' multiplier values at NGender apply to every gender.
            For gg = 1 To NGender - 1
                If gg = 1 Then
                    If context.HistoricMode = True Then
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Net Intake Rate Male(1992)", (GDPPCP(R)), cGenOne, context) 'lookup table for male intake rate given gdp
                    Else
                        TbName = "GDP/Capita (PPP 2011) Versus Primary Net Intake Rate Male (MostRecent) Log"
                        Call XYTABL(TbName, (GDPPCP(R)), cGenOne, context) 'lookup table for male intake rate given gdp
                    End If
                Else
                    If context.HistoricMode = True Then
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Net Intake Rate Female(1992)", (GDPPCP(R)), cGenOne, context) 'lookup table for female intake rate given gdp
                    Else
                        TbName = "GDP/Capita (PPP 2011) Versus Primary Net Intake Rate Female (MostRecent) Log"
                        Call XYTABL(TbName, (GDPPCP(R)), cGenOne, context) 'lookup table for female intake rate given gdp
                    End If
                End If
                '*Variable_Shift*

                RR = If(edpriintnshift(R, gg) > 0, 500, 15)
                cGenOne += ConvergeOverTimeSmooth(edpriintnshift(R, gg), 0, RR, True)

                Dim SetIntkSurv As Boolean = True
                Dim x1, x2, xx1 As Single
                x1 = 0
                x2 = 0
                xx1 = 0
                If SetIntkSurv = True Then
                    If context.HistoricMode = False Then
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Net Intake Rate Total(1992)", (GDPPCP(R)), x1, context)
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Net Intake Rate Total(2000)", (GDPPCP(R)), x2, context)
                        x2 = AMAX(1, x2)
                        x1 = AMAX(1, Amin(x2, x1))
                        ' GDPPCP * 10 is clamped to 10..20, so poorer regions close the gap
                        ' between the older and newer tables faster.
                        xx1 = AMAX(10, Amin(20, GDPPCP(R) * 10))
                        ' The added term grows with IY and is never negative, because x1 is held
                        ' at or below x2. With GDPPCP 1.5 (xx1 = 15), x1 40, x2 70 and IY 4: 3 /
                        ' 15 * 30 = 6.
                        cGenOne = cGenOne + (((IY - 1) / xx1) * (x2 - x1))
                    End If
                End If
                EDPRIINTN(R, gg) = AMAX(1, cGenOne)

                ' Kept before the 1..100 clamp and the goals so that the impact step can rescale
                ' it.
                iEdIntk(R, gg, 1) = EDPRIINTN(R, gg)

                '    'Variable_Shift
                EDPRIINTN(R, gg) = AMAX(1, Amin(100, EDPRIINTN(R, gg)))
                ' The goal result lands in gEDPRIINTN, which later serves as a floor for intake.
                Call FlowGoals(gEDPRIINTN(R, gg), EDPRIINTN(R, gg), edpriintngr(R, gg), edpriintngr(R, NGender), 50, 100, 3, edpriintntrgtyr(R), iEDPRIINTN(R, gg))
            Next gg
            Call GenderParityCalc(edprigndreqintn(R), EDPRIINTN(R, 1), EDPRIINTN(R, 2), "Pri")

            cGenOne = 0
            NewGF = 0
            SurvMult = 0
            gMaleSurvFtr = 0
            For gg = 1 To NGender - 1
                If gg = 1 Then
                    If context.HistoricMode = True Then
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Survival Rate Male(1970)", GDPPCP(R), cGenOne, context) 'Lookup table for primary gross survival rate as a function of gdp for male
                    Else
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Survival Rate Male(1970)", GDPPCP(R), NewGF, context) 'Lookup table for primary gross survival rate as a function of gdp for male
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Survival Rate Male(1995)", GDPPCP(R), SurvMult, context) 'Lookup table for primary gross survival rate as a function of gdp for male
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Survival Rate Male(2000)", GDPPCP(R), gMaleSurvFtr, context)
                        TbName = "GDP/Capita (PPP 2011) Versus Primary Survival Rate Male (MostRecent) Log"
                        Call XYTABL(TbName, GDPPCP(R), cGenOne, context)
                    End If
                Else
                    If context.HistoricMode = True Then
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Survival Rate Female(1970)", GDPPCP(R), cGenOne, context) 'Lookup table for primary gross survival rate as a function of gdp for female
                    Else
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Survival Rate Female(1970)", GDPPCP(R), NewGF, context) 'Lookup table for primary gross survival rate as a function of gdp for female
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Survival Rate Female(1995)", GDPPCP(R), SurvMult, context) 'Lookup table for primary gross survival rate as a function of gdp for female
                        Call XYTABL("GDP/Capita (PPP) Versus Primary Survival Rate Female(2000)", GDPPCP(R), gMaleSurvFtr, context)
                        TbName = "GDP/Capita (PPP 2011) Versus Primary Survival Rate Female (MostRecent) Log"
                        Call XYTABL(TbName, GDPPCP(R), cGenOne, context)
                    End If
                End If
                'Variable_Shift
                RR = If(edprisurshift(R, gg) > 0, 500, 20)
                SurvRate = AMAX(1, cGenOne + ConvergeOverTimeSmooth(edprisurshift(R, gg), 0, RR, True))

                Dim x1, xx2 As Single
                Dim SetIntkSurv As Boolean = True
                x1 = 0
                If SetIntkSurv = True Then
                    If context.HistoricMode = False Then
                        SurvMult = AMAX(1, SurvMult)
                        NewGF = AMAX(1, Amin(SurvMult, NewGF))
                        x1 = AMAX(30, Amin(40, GDPPCP(R) * 20))
                        ' Same scheme as intake, with the divisor clamped to 30..40. GDPPCP 1.8
                        ' gives 36; IY 10 with tables 60 and 80 gives 9 / 36 * 20 = 5.
                        sEDPRISUR_SS(R, gg) = ((IY - 1) / x1) * (SurvMult - NewGF)
                        SurvRate = SurvRate + sEDPRISUR_SS(R, gg)
                    End If
                End If

                xx2 = 1
                EDPRISUR(R, gg) = AMAX(1, SurvRate * xx2)

                ' The impact is capped at plus or minus 5 points and taken from column 1 for both
                ' genders.
                EDPRISUR(R, gg) = EDPRISUR(R, gg) + AMAX(-5, Amin(5, EdEnrSecurImpact(R, 1)))

                ' Kept before clamp and goals, like the intake value.
                iEdSurv(R, gg, 1) = EDPRISUR(R, gg)

                '     'Variable_Shift
                EDPRISUR(R, gg) = AMAX(1, Amin(100, EDPRISUR(R, gg)))
                Call FlowGoals(gEDPRISUR(R, gg), EDPRISUR(R, gg), edprisurgr(R, gg), edprisurgr(R, NGender), 65, 100, 3, edprisurtrgtyr(R), iEDPRISUR(R, gg))
            Next gg
            Call GenderParityCalc(edprigndreqsur(R), EDPRISUR(R, 1), EDPRISUR(R, 2), "Pri")

            '*SurvIntkTogether
            For gg = 1 To NGender - 1
                Call OverAgeCalcNew(R, gg)
                EDPRIINT(R, gg) = EDPRIINTN(R, gg) + OverageInGr1Pcnt(R, gg)
                ' Intake is floored at one above pristudents(2, R, gg).
                EDPRIINT(R, gg) = AMAX(EDPRIINT(R, gg), pristudents(2, R, gg) + 1)

                ud_EdEnrGCt(R, gg, 1) = pripop(R, gg) * CalcEnrfromIntakeNSurv(CInt(edprilen(R)), EDPRIINT(R, gg), EDPRISUR(R, gg), 9999) / 100
                ' Above 90 the dropout share is small, so the shift is instead converged toward
                ' zero over 20.
                If iEDPRISUR(R, gg) > 90 Then
                    edPrienrgshiftCur(R, gg) = ConvergeOverTime1(edPrienrgshift(R, gg), 0, 20)
                Else
                    ' Survival below 90 scales the off-age enrollment shift by the ratio of
                    ' dropout shares; with shift 4, mEdPriSur 70 and iEDPRISUR 80 it becomes 4 *
                    ' 30 / 20 = 6. The denominator is then at least 10.
                    edPrienrgshiftCur(R, gg) = (edPrienrgshift(R, gg) * (100 - mEdPriSur(R, gg))) / (100 - iEDPRISUR(R, gg))
                End If

                ud_EdEnrGCt(R, gg, 1) = ud_EdEnrGCt(R, gg, 1) + pripop(R, gg) * edPrienrgshiftCur(R, gg) / 100
                '     'Variable_Shift
                NewGF = AMAX(1, Amin(100, iEdIntk(R, gg, 1) * sIntakeImpact(R, gg, 1)))

                '*PR This will work only if weview intake is aggregated to National
                If edpriintngr(R, gg) > 0 Or edpriintngr(R, NGender) > 0 Or edpriintntrgtyr(R) > 0 Then
                    EDPRIINTN(R, gg) = AMAX(gEDPRIINTN(R, gg), NewGF)
                ElseIf edpriintngr(R, gg) < 0 Or edpriintngr(R, NGender) < 0 Then
                    EDPRIINTN(R, gg) = Amin(EDPRIINTN(R, gg), NewGF)
                Else
                    EDPRIINTN(R, gg) = NewGF
                End If

                '     'Variable_Shift
                EDPRISUR(R, gg) = AMAX(1, Amin(100, iEdSurv(R, gg, 1) * sSurvImpact(R, gg, 1)))

                If (edprisurtrgtyr(R) > 0) Or (edprisurgr(R, gg) > 0) Or (edprisurgr(R, NGender) > 0) Then EDPRISUR(R, gg) = AMAX(gEDPRISUR(R, gg), EDPRISUR(R, gg))

            Next gg
            ' Parity is applied again because the rates were replaced after the first parity call.
            Call GenderParityCalc(edprigndreqintn(R), EDPRIINTN(R, 1), EDPRIINTN(R, 2), "Pri")
            Call GenderParityCalc(edprigndreqsur(R), EDPRISUR(R, 1), EDPRISUR(R, 2), "Pri")

            For gg = 1 To NGender - 1
                'Variable_Shift
                EDPRIINTN(R, gg) = AMAX(1, Amin(100, EDPRIINTN(R, gg) * If(edpriintnm(R, NGender) <> 1, edpriintnm(R, NGender), edpriintnm(R, gg))))
                EDPRISUR(R, gg) = AMAX(1, Amin(100, EDPRISUR(R, gg) * If(edprisurm(R, NGender) <> 1, edprisurm(R, NGender), edprisurm(R, gg))))

                ' Intake is rebuilt from the final net intake, without the floor applied earlier.
                EDPRIINT(R, gg) = EDPRIINTN(R, gg) + OverageInGr1Pcnt(R, gg)

                iEdIntk(R, gg, 1) = EDPRIINTN(R, gg)
                iEdSurv(R, gg, 1) = EDPRISUR(R, gg)

                Call GradeWiseEnrollmentCalc(R, gg, edpristart(R), edprilen(R), EDPRIINT(R, gg), EDPRISUR(R, gg), pristudents, SaveStudentCohorts, 1, EDPRITOT(R, gg), 8888, True, "Pri")

                ' Off-age enrollment is added on top of the grade-wise total, as for ud_EdEnrGCt.
                EDPRITOT(R, gg) = EDPRITOT(R, gg) + pripop(R, gg) * edPrienrgshiftCur(R, gg) / 100
            Next gg
        Next R

        ' The error label is restored on normal exit.
        sErrorSub = PrevsErrorSub
    End Sub

    Private Sub EducAttainRead(ByRef EducAttain(,,) As Single, NAGNo As Integer, valtbl As IEnumerable(Of IFs.Data.EduCohortRegion), GenderIdx As Integer, Optional MinVal As Single = 0.0001)
        Dim v As Single, cohort As Integer

        For Each rr In valtbl
            For Each kvp In rr.Cohorts
                v = kvp.Value
                ' Keys are "AgeGroup" followed by a number. CInt raises an error when what remains
                ' is not numeric.
                cohort = CInt(kvp.Key.Replace("AgeGroup", ""))
                ' A later row for the same cohort and region overwrites an earlier one.
                EducAttain(cohort, rr.RegionId, GenderIdx) = v
            Next
        Next

        For R = 1 To NR
            'FOR THE AGES BEYOND THE AGE GROUPS IN THE EXCEL INPUT TABLE, SET EQUAL TO THE VALUE OF THE LAST AGE GROUP
            For cohort = NAGNo + 1 To NCohorts
                ' Cohorts past NAGNo copy the last cohort read, so NAGNo must already be filled.
                EducAttain(cohort, R, GenderIdx) = EducAttain(NAGNo, R, GenderIdx)
            Next cohort
        Next R
    End Sub


    Private Sub RecAttPriTotPivt(R As Integer, gndr As Integer, Optional StrtAG As Integer = 4, Optional RatStrt As Integer = 1)
        Dim ETot As Double, PrG As Single, NPG As Single
        Dim PrTot As Double
        Dim EmpSh As Integer
        Dim PrWt As Single
        Dim Totalweight As Single
        Dim PrimPop As Double, SecPop As Double, TeriaryPop As Single
        Dim WtRecWorking As Single, WtNonRecWorking As Single, Wtrec As Single, WtRec4 As Single

        PrimPop = 0.01 * EdPriPopPerTotWIC(4, R, gndr) * Population.agedst(4, R, gndr)
        ' The whole of cohort 4, while PrimPop is only its share.
        SecPop = (Population.agedst(4, R, gndr))

        EmpSh = 0
        PrWt = 0
        WtRecWorking = 0
        WtNonRecWorking = 0
        WtRec4 = 0
        Wtrec = 0

        For cagegrp = 5 To 7
            PrWt = PrWt + 0.01 * EdPriPopPerTotWIC(cagegrp, R, gndr) * RatStrt * Population.agedst(cagegrp, R, gndr)
            WtRecWorking = WtRecWorking + Population.agedst(cagegrp, R, gndr)
        Next
        For cagegrp = 8 To NCohorts
            WtNonRecWorking = WtNonRecWorking + 0.01 * EdPriPopPerTotWIC(cagegrp, R, gndr) * Population.agedst(cagegrp, R, gndr)
            WtRec4 = WtRec4 + Population.agedst(cagegrp, R, gndr)
        Next

        TeriaryPop = PrWt + WtNonRecWorking
        Wtrec = WtRecWorking + WtRec4
        PrTot = Wtrec + SecPop
        ' Target enrollments over cohort 4 and up, minus the part already held by cohort 4.
        ETot = 0.01 * EDPRIPERTOT(R, gndr) * PrTot - PrimPop
        ' NPG and PrG share the same denominator, so they are equal. A zero denominator yields an
        ' infinite or NaN value in Double arithmetic, not an exception.
        NPG = (ETot) / TeriaryPop
        PrG = (ETot) / (PrWt + WtNonRecWorking)
        Totalweight = PrG * 3

        ' Cohort 5 and up are scaled once by NPG; cohort 4 keeps its share.
        For cagegrp = 5 To NCohorts
            EdPriPopPerTotWIC(cagegrp, R, gndr) = EdPriPopPerTotWIC(cagegrp, R, gndr) * NPG

        Next
    End Sub

    <IFsModelInit(ExecutionStage.RebuildDb)>
    Public Sub Configure(context As IFs.Data.IRebuildContext)
    End Sub

    <IFsModelInit(ExecutionStage.Forecast)>
    Public Sub Configure(context As IFs.Data.IForecastContext)
    End Sub

End Module
