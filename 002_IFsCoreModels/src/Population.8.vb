' Computes each region's child malnutrition rate (MALNCHP), the severe share (MALNCHPSAM), SAM
' admission coverage, averted share and cost, malnourished child counts (MALNCHIL) and the
' population malnutrition rate (MALNPOPP). In the first year (IY = 1) it records starting values,
' model-versus-data shifts and ratios in the ByRef arrays. In later years it reads those arrays
' back, so the caller must keep them alive between calls. Forecasts start from the data and blend
' toward the equations. Within a region, MALNCHP is settled before MALNCHPSAM, which it caps, and
' admission scenarios then adjust both before the counts and MALNPOPP are computed.
Option Strict Off
Option Explicit On

Imports IFs.Data.AttributeFlags
Imports IFs.Data

Partial Public Module Population

    ''' <summary>
    ''' The ByRef arrays are written only when IY = 1 and are reused unchanged as baselines in later
    ''' years, except for SMalnChP and smalnpopmul, which carry each year's value into the next
    ''' call.
    ''' </summary>
    Private Sub ifsPopMALN(ByRef malnchpi() As Single, ByRef MalnChilCompI() As Single, ByRef smalnmul() As Single, ByRef CLPCi() As Single, ByRef malnchpsami() As Single, ByRef smalnsamcomp() As Single,
                           ByRef samadmshift() As Single, ByRef sSAMAVERTED() As Single, ByRef malnpoppi() As Single, ByRef smalnpopmul() As Single, ByRef MalnChilShift() As Single,
                           ByRef SMalnChP() As Single, context As IFs.Data.IForecastContext)
        Dim r As Integer
        Dim eq9 As Single, eq10 As Single, cont As Single, cont1 As Single, cont2 As Single, ratio1 As Single, ratiopsam As Single, it8 As Single
        Dim intervention As Single
        Dim kidpop As Double
        Dim caia As String

        Dim xinc1 As Single, xinc2 As Single
        Dim frag1 As Single, minf1 As Single, minf2 As Single
        Dim malnpoppcalc As Single
        Dim sam_calib As Single, malnpopmean As Single, SAMpop As Single

        If IY = 1 Then

            ' Keeps the first-year admission values, which samadmissionsw = 2 reuses in every
            ' later year.
            ReDim ISAMADMISSION(NR)

            For r = 1 To NR
                ' The 0.001 floor keeps the first-year value positive, so the shift ratio and
                ' later clamps never start from zero.
                malnchpi(r) = AMAX(0.001, MALNCHP(r))
                CLPCi(r) = CLPC(r, 4)

                If context.HistoricMode Then

                    ' In historic mode the computed rate comes from a table lookup on calories
                    ' instead of the logistic equation.
                    XYTABL("Calories per capita (2007) versus Malnourished Children", CLPCi(r), MalnChilCompI(r), context)

                Else

                    If watsafenewsw = 1 And watsafefwdsw = 1 Then
                        ' The share left over after the first two household water categories,
                        ' clamped to 0..100. For example, 50 and 30 give 20.
                        xinc1 = Amin(100.0F, AMAX(0.0F, 100.0F - (WATERHH(r, 1, 3) + WATERHH(r, 2, 3))))

                        xinc2 = Amin(100.0F, AMAX(0.0F, 100.0F - (SANITHH(r, 1, 3) + SANITHH(r, 2, 3))))

                        cont = 1.9212672 - (0.00069 * CLPC(r, 4)) - (0.011589 * xinc1) - (0.020278 * xinc2)
                    Else

                        cont = 1.9212672 - (0.00069 * CLPC(r, 4)) - (0.011589 * (WATSAFE(r, 2) + WATSAFE(r, 3))) - (0.020278 * (SANITATION(r, 2) +
                                              SANITATION(r, 3)))

                    End If

                    MalnChilCompI(r) = CSng((100.0# * Math.Exp(cont)) / (1.0# + Math.Exp(cont)))

                End If

                MalnChilCompI(r) = AMAX(0.001, MalnChilCompI(r))
                ' The observed-to-computed ratio, applied in later years. Observed 12 against
                ' computed 30 gives 0.4.
                MalnChilShift(r) = AMAX(0.001, malnchpi(r)) / MalnChilCompI(r)
                SMalnChP(r) = malnchpi(r)
                smalnmul(r) = 1.0F

                ' Capping the exponent at 709 keeps Math.Exp finite in Double, so the logistic
                ' below approaches 100 instead of giving NaN.
                cont = CSng(Amin(-2.455 - 0.103 * EDYRSAG25(r, 3) - 0.306 * GOVCORRUPT(r) + 0.114 * SFINTLWARMAG(r), 709.0#))
                smalnsamcomp(r) = CSng((100.0# * Math.Exp(cont)) / (1.0# + Math.Exp(cont)))

                malnchpsami(r) = MALNCHPSAM(r)
                SMALNCHPSAM(r) = MALNCHPSAM(r)
            Next

            ' The loop below reads SAMADMISSION and SAMAVERTED as they stand after this call.
            Call SAMAdmissionInitialization(context)

            For r = 1 To NR
                caia = "GDP/Capita (PPP 2011) Versus SAM Admissions (Linear)"
                XYTABL(caia, GDPPCP(r), eq9, context)
                ' The shift is additive, unlike the child-rate shift. The -9999 marker makes later
                ' years force admissions to zero when switch 1 is on and the data show none.
                samadmshift(r) = SAMADMISSION(r) - eq9
                If samadmissionsw = 1 AndAlso SAMADMISSION(r) = 0 Then samadmshift(r) = -9999.0F

                ISAMADMISSION(r) = SAMADMISSION(r)
                sSAMAVERTED(r) = SAMAVERTED(r)

                ' When both are 100, the divisor 1 - adm*averted would be zero, so the plain
                ' adjustment is used. Otherwise the factor is adj/(1 - adm/100*averted/100),
                ' capped at 5. For example, adm 50 and averted 60 give adj/0.7.
                If SAMADMISSION(r) = 100.0F AndAlso SAMAVERTED(r) = 100.0F Then
                    SAMADMISSIONTOTCOST(r) = MALNCHPSAM(r) * malnchpsamadj * SAMADMISSION(r) * POP0TO5(r) / 10000.0F * samadmissioncost(r)
                    MALNCHPSAMINC(r) = MALNCHPSAM(r) * malnchpsamadj
                Else
                    SAMADMISSIONTOTCOST(r) = MALNCHPSAM(r) * Amin(malnchpsamadj / (1.0F - SAMADMISSION(r) / 100.0F * SAMAVERTED(r) / 100.0F), 5.0F) * SAMADMISSION(
                                                 r) * POP0TO5(r) / 10000.0F * samadmissioncost(r)
                    MALNCHPSAMINC(r) = MALNCHPSAM(r) * Amin(malnchpsamadj / (1.0F - SAMADMISSION(r) / 100.0F * SAMAVERTED(r) / 100.0F), 5.0F)
                End If
            Next

        Else

            ' Later years work from the first-year baselines stored above.
            For r = 1 To NR

                If context.HistoricMode Then
                    ' eq10 uses current calories. The second lookup recomputes the first-year
                    ' value from the stored initial calories.
                    XYTABL("Calories per capita (2007) versus Malnourished Children", CLPC(r, 4), eq10, context)
                    XYTABL("Calories per capita (2007) versus Malnourished Children", CLPCi(r), MalnChilCompI(r), context)
                Else

                    If watsafenewsw = 1 And watsafefwdsw = 1 Then
                        xinc1 = Amin(100.0F, AMAX(0.0F, 100.0F - (sWaterHH(r, 1, 3) + sWaterHH(r, 2, 3))))
                        xinc2 = Amin(100.0F, AMAX(0.0F, 100.0F - (sSanitHH(r, 1, 3) + sSanitHH(r, 2, 3))))

                        cont = 1.9212672 - (0.00069 * CLPC(r, 4)) - (0.011589 * xinc1) - (0.020278 * xinc2)
                    Else

                        ' This branch reads the s-prefixed water and sanitation arrays rather than
                        ' the household ones used in the first year.
                        cont = Amin(1.9212672 - (0.00069 * CLPC(r, 4)) - (0.011589 * (sWATSAFE(r, 2) + sWATSAFE(r, 3))) - (0.020278 * (sSANITATION(r, 2) +
                                     sSANITATION(r, 3))), 709.0#)
                    End If

                    eq10 = CSng((100.0# * Math.Exp(cont)) / (1.0# + Math.Exp(cont)))

                End If

                eq10 = AMAX(0.001, eq10)

                it8 = malnconv
                ' When the model overstated the data (shift below 1), ConvergeOverTime gets three
                ' times malnconv as its third argument.
                If MalnChilShift(r) < 1 Then it8 *= 3.0F

                ' The formula value is multiplied by the first-year shift as passed through
                ' ConvergeOverTime toward a target of 1.
                eq10 *= ConvergeOverTime(MalnChilShift(r), 1.0F, it8)

                cont2 = 5.0F
                ' Limits the change to 5 points from last year's stored value. For example, a
                ' previous 20 and a computed 12 give 15.
                eq10 = AMAX(eq10, SMalnChP(r) - cont2)
                eq10 = Amin(eq10, SMalnChP(r) + cont2)
                MALNCHP(r) = eq10
                ' Storing the value before malnm is applied keeps the scenario multiplier from
                ' compounding year over year.
                SMalnChP(r) = MALNCHP(r)

                If malnhldsw = 0 Then
                    MALNCHP(r) = AMAX(0.001, Amin(MALNCHP(r) * malnm(r), 100.0F))
                Else
                    ' With the hold switch on, the rate stays at its first-year value.
                    MALNCHP(r) = AMAX(0.001, Amin(malnchpi(r), 100.0F))
                End If

                cont = CSng(Amin(-2.455 - 0.103 * SEDYRSAG25(r, 3) - 0.306 * GOVCORRUPT(r) + 0.114 * SSFINTLWARMAG(r), 709.0#))
                ' The blend weight grows by one each year until it reaches malnconv. With malnconv
                ' 10 and IY 4, eq9 takes 6/10 of the scaled initial value and 4/10 of the
                ' equation.
                frag1 = Amin(CSng(IY), malnconv)
                eq10 = CSng((100.0# * Math.Exp(cont)) / (1.0# + Math.Exp(cont)))

                cont1 = smalnsamcomp(r)
                ' Ratio of the current SAM equation to its first-year value. Zero or negative
                ' inputs fall back to fixed cases so that no division by zero happens.
                If eq10 <= 0 AndAlso cont1 <= 0 Then
                    ratio1 = 1.0F
                ElseIf eq10 <= 0 AndAlso cont1 > 0 Then
                    ratio1 = 0.0F
                ElseIf cont1 = 0 Then
                    ratio1 = eq10
                Else
                    ratio1 = eq10 / cont1
                End If

                ' A region with no initial SAM and calories above 3200 keeps SAM at zero.
                If malnchpsami(r) = 0 AndAlso CLPCi(r) > 3200.0F Then
                    eq9 = 0.0F
                Else
                    eq9 = (((malnchpsami(r) * ratio1 * (malnconv - frag1)) + (eq10 * frag1)) / malnconv)
                End If

                If malnhldsw = 0 Then
                    eq9 = eq9 * malnm(r)

                    If malnchpsamm(r) <> 1 Then
                        ' The extra SAM from malnchpsamm is also added to MALNCHP, so the two
                        ' rates move together.
                        ratiopsam = eq9 * (malnchpsamm(r) - 1)
                        MALNCHP(r) = AMAX(0.0F, Amin(MALNCHP(r) + ratiopsam, 100.0F))
                        eq9 += ratiopsam
                    End If

                    ' SAM may not exceed 91% of the child malnutrition rate.
                    MALNCHPSAM(r) = AMAX(0.0F, Amin(eq9, (0.91 * MALNCHP(r))))
                Else
                    MALNCHPSAM(r) = malnchpsami(r)
                End If

                caia = "GDP/Capita (PPP 2011) Versus SAM Admissions (Linear)"
                XYTABL(caia, GDPPCP(r), eq10, context)

                ' Mode 1 with the marker forces zero, mode 2 holds the first-year value, and any
                ' other mode applies the table value plus the stored shift.
                If samadmissionsw = 1 AndAlso samadmshift(r) = -9999.0F Then
                    SAMADMISSION(r) = 0.0F
                ElseIf samadmissionsw = 2 Then
                    SAMADMISSION(r) = ISAMADMISSION(r)
                Else
                    SAMADMISSION(r) = eq10 + samadmshift(r)
                End If

                SAMADMISSION(r) = AMAX(Amin(SAMADMISSION(r), 100.0F), 0.0F)
                ' The averted share moves from its first-year value toward 100.
                SAMAVERTED(r) = ConvergeOverTime(sSAMAVERTED(r), 100.0F, samavertedconvyr)

                If SAMADMISSION(r) = 100.0F AndAlso SAMAVERTED(r) = 100.0F Then
                    SAMADMISSIONTOTCOST(r) = MALNCHPSAM(r) * malnchpsamadj * SAMADMISSION(r) * POP0TO5(r) / 10000.0F * samadmissioncost(r)
                    MALNCHPSAMINC(r) = MALNCHPSAM(r) * malnchpsamadj
                Else
                    SAMADMISSIONTOTCOST(r) = MALNCHPSAM(r) * Amin(malnchpsamadj / (1.0F - SAMADMISSION(r) / 100.0F * SAMAVERTED(r) / 100.0F), 5.0F) * SAMADMISSION(
                                                 r) * POP0TO5(r) / 10000.0F * samadmissioncost(r)
                    MALNCHPSAMINC(r) = MALNCHPSAM(r) * Amin(malnchpsamadj / (1.0F - SAMADMISSION(r) / 100.0F * SAMAVERTED(r) / 100.0F), 5.0F)
                End If

                xinc1 = 0.0F
                xinc2 = 0.0F

                ' Runs only when a scenario multiplier differs from 1 or an additive admission
                ' change is set.
                If Not (samavertedm(r) = 1 AndAlso samadmissionm(r) = 1) OrElse Not (samadmissionadd(r) = 0) Then
                    ' xinc1 is the clamped change in admissions, so SAMADMISSION - xinc1 recovers
                    ' the pre-scenario level. For example, 40 with add 10 and m 1.5 becomes 75,
                    ' and xinc1 is 35.
                    xinc1 = (SAMADMISSION(r) + samadmissionadd(r)) * samadmissionm(r) - SAMADMISSION(r)
                    xinc1 = AMAX(Amin(xinc1, 100.0F - SAMADMISSION(r)), -1 * SAMADMISSION(r))
                    SAMADMISSION(r) = (SAMADMISSION(r) + samadmissionadd(r)) * samadmissionm(r)
                    SAMADMISSION(r) = AMAX(Amin(SAMADMISSION(r), 100.0F), 0.0F)

                    If xinc1 <> 0 Then
                        ' Cost is rescaled in proportion to admissions. It is rebuilt from scratch
                        ' when it was zero, and set to zero when the old level was not positive.
                        If SAMADMISSIONTOTCOST(r) = 0.0F Then
                            SAMADMISSIONTOTCOST(r) = MALNCHPSAM(r) * malnchpsamadj * SAMADMISSION(r) * POP0TO5(r) / 10000.0F * samadmissioncost(r)
                        ElseIf SAMADMISSION(r) - xinc1 > 0.0F Then
                            SAMADMISSIONTOTCOST(r) = SAMADMISSIONTOTCOST(r) * SAMADMISSION(r) / (SAMADMISSION(r) - xinc1)
                        Else
                            SAMADMISSIONTOTCOST(r) = 0.0F
                        End If
                    End If

                    ' xinc2 is the change in the averted share, clamped the same way as xinc1.
                    xinc2 = SAMAVERTED(r) * (samavertedm(r) - 1)
                    xinc2 = AMAX(Amin(xinc2, 100.0F - SAMAVERTED(r)), -1 * SAMAVERTED(r))
                    SAMAVERTED(r) = SAMAVERTED(r) * samavertedm(r)
                    SAMAVERTED(r) = Amin(SAMAVERTED(r), 100.0F)
                End If

                intervention = 0.0F
                minf1 = 0.0F

                If malnhldsw = 0 Then

                    If Not (samavertedm(r) = 1 AndAlso samadmissionm(r) = 1) OrElse Not (samadmissionadd(r) = 0) Then
                        intervention = MALNCHPSAM(r)
                        ' SAM is scaled by the ratio of untreated shares after and before the
                        ' scenario. Admissions 40 and averted 50 give 0.8 before, and 75 and 50
                        ' give 0.625 after, so SAM 5 becomes about 3.91 and intervention is about
                        ' 1.09.
                        MALNCHPSAM(r) = (1.0F - SAMADMISSION(r) / 100.0F * SAMAVERTED(r) / 100.0F) * (MALNCHPSAM(r) /
                                         (1.0F - ((SAMADMISSION(r) - xinc1) / 100.0F * (SAMAVERTED(r) - xinc2) / 100.0F)))

                        intervention -= MALNCHPSAM(r)

                        ' A switch value below 1 passes the fraction (1 - switch) of the SAM
                        ' reduction on to MALNCHP.
                        If samtomalnchpsw < 1.0F Then
                            MALNCHP(r) = AMAX(0.0F, Amin(MALNCHP(r) - intervention * (1.0F - samtomalnchpsw), 100.0F))
                        End If

                        ' The cap is applied again because MALNCHP may have dropped.
                        MALNCHPSAM(r) = AMAX(0.0F, Amin(MALNCHPSAM(r), (0.91 * MALNCHP(r))))
                    End If

                End If

            Next

        End If

        For r = 1 To NR
            ' MALNCHP is applied as a percentage of the first two age cohorts.
            kidpop = agedst(1, r, 1) + agedst(1, r, 2)
            MALNCHIL(r) = kidpop * MALNCHP(r) / 100.0#
        Next

        ' Switch 0 uses the regression method, and any other value uses the calorie distribution.
        If malnpoppsw = 0 Then
            For r = 1 To NR

                If IY = 1 Then
                    malnpoppi(r) = MALNPOPP(r)
                    smalnpopmul(r) = 1.0F
                Else
                    ' The same function is evaluated on current and first-year inputs. Both
                    ' results are exponentiated, and their ratio rescales the first-year rate.
                    Call AnalFunc("MALNPOPP using HHINC and CLPC", New Single() {CLPC(r, 4), HHINCDIS(r, 1) / labsups(r)}, eq9, ({"CLCP (log)", "HHINC (unskilled) / LABSUP (unskilled)"}), context)
                    Call AnalFunc("MALNPOPP using HHINC and CLPC", New Single() {CLPCi(r), hhinci(r) / labsupi(r)}, eq10, ({"CLCP (log)", "HHINC (unskilled) / LABSUP (unskilled)"}), context)
                    eq10 = CSng(Math.Exp(eq10))
                    eq9 = CSng(Math.Exp(eq9))
                    If eq9 <= 0.0F AndAlso eq10 <= 0.0F Then
                        ratio1 = 1.0F
                    ElseIf eq9 <= 0.0F AndAlso eq10 > 0.0F Then
                        ratio1 = 0.0F
                    ElseIf eq10 = 0.0F Then
                        ratio1 = eq9
                    Else
                        ratio1 = eq9 / eq10
                    End If
                    intervention = 0.05F
                    ' Limits the ratio to within 5% of last year's multiplier. For example,
                    ' previous 1.0 and a computed 1.2 give 1.05.
                    ratio1 = AMAX(smalnpopmul(r) * (1.0F - intervention), Amin(smalnpopmul(r) * (1.0F + intervention), ratio1))
                    smalnpopmul(r) = ratio1
                    ' Uses the same blend as SAM. frag1 was set for this year in the child loop
                    ' above.
                    malnpoppcalc = ((malnpoppi(r) * ratio1 * (malnconv - frag1)) + (eq9 * frag1)) / malnconv
                    If MALNPOPP(r) < (0.001) AndAlso MALNCHP(r) > 0.01 Then MALNPOPP(r) = CSng(0.1 * MALNCHP(r))
                    ' Children who are not malnourished can't be in the malnourished population.
                    ' With POP 100, kids 15 and MALNCHIL 3, the upper bound is 88 percent.
                    intervention = CSng((agedst(1, r, 1) + agedst(1, r, 2)) - MALNCHIL(r))
                    If POP(r) > 0.0F Then
                        sam_calib = (1.0F - (intervention / POP(r))) * 100.0F
                    Else
                        sam_calib = 100.0F
                    End If
                    MALNPOPP(r) = AMAX(0.0F, Amin(malnpoppcalc, sam_calib))

                End If

            Next

        Else

            ' The first year stores ratios of the data to the equations, which later years
            ' multiply back in.
            If IY = 1 Then

                ReDim CLPCCVShift(NR)
                ReDim CLPCMDERShift(NR)
                ReDim SCLPCCV(NR)

                For r = 1 To NR
                    ' clpccvr selects the coefficient-of-variation source: 0 is the multi-input
                    ' function, 2 to 4 are GDP tables, and in later years 1 keeps the previous
                    ' value.
                    intervention = clpccvr(r)

                    If intervention = 0 Then
                        caia = "Coeff. of Var. (Linear) versus GDPPCP, GINIDOM, LABPARR(Female), Youth Dep."

                        AnalFunc(caia, New Single() {GDPPCP(r), GINIDOM(r), LABPARR(r, 2),
                                                     100.0F * POPLE15(r) / POP(r)}, eq10, ({"GDPPCP", "GINIDOM", "LABPARR(Female)", "Youth Dep."}), context)
                    ElseIf intervention = 2 Then
                        caia = "Coef. of Variance versus GDP per Capita at PPP (Power) (Median)"
                        XYTABL(caia, GDPPCP(r), eq10, context)
                    ElseIf intervention = 3 Then
                        caia = "Coef. of Variance versus GDP per Capita at PPP (Power) (Optimistic)"
                        XYTABL(caia, GDPPCP(r), eq10, context)
                    ElseIf intervention = 4 Then
                        caia = "Coef. of Variance versus GDP per Capita at PPP (Power) (Pessimistic)"
                        XYTABL(caia, GDPPCP(r), eq10, context)
                    End If

                    ' A zero equation value leaves the shift at 1 so that no division by zero
                    ' happens.
                    If eq10 <> 0.0F Then
                        CLPCCVShift(r) = CLPCCV(r) / eq10
                    Else
                        CLPCCVShift(r) = 1.0F
                    End If

                    SCLPCCV(r) = CLPCCV(r)

                    caia = "CLPCMDER (Linear) versus POPMEDAGE (X^2)"
                    XYTABL(caia, POPMEDAGE(r), eq10, context)

                    If eq10 <> 0.0F Then
                        CLPCMDERShift(r) = CLPCMDER(r) / eq10
                    Else
                        CLPCMDERShift(r) = 1.0F
                    End If
                Next

            Else

                For r = 1 To NR
                    intervention = clpccvr(r)

                    If intervention = 0 Then
                        caia = "Coeff. of Var. (Linear) versus GDPPCP, GINIDOM, LABPARR(Female), Youth Dep."

                        AnalFunc(caia, New Single() {GDPPCP(r), sGINIDOM(r), LABPARR(r, 2),
                                                    100.0F * POPLE15(r) / POP(r)}, eq10, ({"GDPPCP", "GINIDOM", "LABPARR(Female)", "Youth Dep."}), context)
                        CLPCCV(r) = CLPCCVShift(r) * eq10
                    ElseIf intervention = 1 Then
                        CLPCCV(r) = SCLPCCV(r)
                    ElseIf intervention = 2 Then
                        caia = "Coef. of Variance versus GDP per Capita at PPP (Power) (Median)"
                        XYTABL(caia, GDPPCP(r), eq10, context)
                        CLPCCV(r) = CLPCCVShift(r) * eq10
                    ElseIf intervention = 3 Then
                        caia = "Coef. of Variance versus GDP per Capita at PPP (Power) (Optimistic)"
                        XYTABL(caia, GDPPCP(r), eq10, context)
                        CLPCCV(r) = CLPCCVShift(r) * eq10
                    ElseIf intervention = 4 Then
                        caia = "Coef. of Variance versus GDP per Capita at PPP (Power) (Pessimistic)"
                        XYTABL(caia, GDPPCP(r), eq10, context)
                        CLPCCV(r) = CLPCCVShift(r) * eq10
                    End If

                    ' The scenario multiplier is applied after the shift and then stored as next
                    ' year's carried value.
                    CLPCCV(r) = CLPCCV(r) * CLPCCVM(r)
                    SCLPCCV(r) = CLPCCV(r)

                    caia = "CLPCMDER (Linear) versus POPMEDAGE (X^2)"
                    XYTABL(caia, POPMEDAGE(r), eq10, context)
                    CLPCMDER(r) = CLPCMDERShift(r) * eq10
                    CLPCMDER(r) = CLPCMDER(r) * CLPCMDERM(r)

                Next

            End If

            For r = 1 To NR
                ' A zero CV or threshold would break the logarithms, so the current rate is kept.
                If CLPCCV(r) = 0.0F Or CLPCMDER(r) = 0.0F Then
                    sam_calib = MALNPOPP(r)
                Else
                    ' Lognormal calorie distribution: sigma = sqrt(ln(cv²+1)) and mu = ln(mean) -
                    ' sigma²/2. With CLPC 2500, CV 0.3 and threshold 1800, z ≈ -0.97, which gives
                    ' about 16.6%.
                    malnpopmean = CSng((Math.Log((CLPCCV(r) ^ 2) + 1.0#)) ^ 0.5)
                    minf2 = CSng(Math.Log(CLPC(r, 4)) - (((malnpopmean) ^ 2) / 2.0#))
                    SAMpop = CSng((Math.Log(CLPCMDER(r)) - minf2) / malnpopmean)
                    sam_calib = CSng(CalcNormalCDF(SAMpop, 0.0#, 1.0#) * 100.0)
                End If

                If IY = 1 Then
                    ' The first year stores the gap between data and distribution. Later years add
                    ' that gap as it converges toward 0 with argument 30, floored at 0.
                    malnpoppi(r) = MALNPOPP(r) - sam_calib
                Else
                    MALNPOPP(r) = AMAX(sam_calib + ConvergeOverTime(malnpoppi(r), 0.0F, 30), 0.0F)
                End If
            Next

        End If

    End Sub


End Module
