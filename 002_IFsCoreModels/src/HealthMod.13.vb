' Turns detailed mortality by cause into calibration factors for each cohort and region, then
' records them with a set of health driver values. ComputeFactorsNormScalShift first compares the
' sum of detailed causes with the modelled total mortality in each sex. From that it builds one
' normalisation factor per sex and one ratio per cause. It also derives additive or ratio shifts
' that tie the malnutrition, BMI, solid fuel and stunting formulas to observed values. The results
' are written through ifsPopWorkDB, either right away or queued on ifs_buffer.
' SaveTransitionFactors then computes a second set of factors for low-income regions.
Imports ifs.Data
Imports System.Threading.Tasks.Dataflow

Partial Public Module HealthMod

    ''' <summary>
    ''' Fills NormFactors, Factors, MNfactors, SAMfactors, BMIfactorsM/F, ENSOLFUELShift and
    ''' HLSTUNTCHLShift for regions 1 to NR. Slots 21 and 22 of modmordstdet may also be changed
    ''' when the causes do not fit the total.
    ''' </summary>
    Private Sub ComputeFactorsNormScalShift(ByVal mordstDet As Double(,,), ByVal popgdr As Double(,), ByVal Ntypes As Integer, ByVal context As IForecastContext)

        Dim t, a, r, s As Integer
        Dim denom1, denom2 As Double
                Dim bflag As Boolean
                Dim F, F2 As Single
                For r = 1 To NR
                    For a = 0 To NCohorts
                        denom1 = 0
                        denom2 = 0

                        ' Odd types 1 to 19 are summed for the first sex, which uses total slot 1
                        ' and slot 21. Even types 2 to 20 are summed for the second sex, which
                        ' uses slot 2 and slot 22.
                        For t = 1 To 19 Step 2
                            ' A value of -1 marks a missing observation, so the modelled value is
                            ' counted in its place.
                            If (mordstDet(a, r, t) = -1) Then
                                denom1 += modmordstdet(a, r, t)
                            Else
                                denom1 += mordstDet(a, r, t)
                            End If
                        Next t

                        ' The factor scales the summed causes to the total that is left after slot
                        ' 21. A zero sum gives a factor of 0 rather than a division by zero.
                        If (denom1 <> 0) Then
                            denom1 = (modmordst(a, r, 1) - modmordstdet(a, r, 21)) / denom1
                            ' A negative result means slot 21 is larger than the total. For
                            ' example, total 10, slot 21 = 12 and sum 4 give -0.5. Dividing by -2
                            ' gives 0.25, which is 1/sum. Slot 21 then becomes 9.5, and the factor
                            ' becomes 0.5 × 0.25 = 0.125.
                            If denom1 < 0 Then
                                F = modmordstdet(a, r, 21)
                                denom1 = denom1 / (modmordst(a, r, 1) - modmordstdet(a, r, 21))
                                modmordstdet(a, r, 21) = CSng(modmordst(a, r, 1) * 0.95)
                                denom1 = (modmordst(a, r, 1) - modmordstdet(a, r, 21)) * denom1
                                ' The amount taken out of slot 21 (12 - 9.5 = 2.5 in the example)
                                ' is added to slot 22. It is scaled by the agedst ratio of sex 1
                                ' to sex 2, or added unscaled when agedst(a, r, 2) is not
                                ' positive.
                                If agedst(a, r, 2) > 0.0 Then
                                    modmordstdet(a, r, 22) = modmordstdet(a, r, 22) + (F - modmordstdet(a, r, 21)) * agedst(a, r, 1) / agedst(a, r, 2)
                                Else
                                    modmordstdet(a, r, 22) = modmordstdet(a, r, 22) + (F - modmordstdet(a, r, 21))
                                End If
                            End If
                        Else
                            denom1 = 0.0
                        End If

                        For t = 2 To 20 Step 2
                            If (mordstDet(a, r, t) = -1) Then
                                denom2 += modmordstdet(a, r, t)
                            Else
                                denom2 += mordstDet(a, r, t)
                            End If
                        Next t

                        If (denom2 <> 0) Then
                            denom2 = (modmordst(a, r, 2) - modmordstdet(a, r, 22)) / denom2
                            ' This mirrors the first-sex correction. Because slot 21 grows here,
                            ' denom1 must be rebuilt from its 1/sum form against the new
                            ' remainder.
                            If denom2 < 0 Then
                                F = modmordstdet(a, r, 22)
                                denom2 = denom2 / (modmordst(a, r, 2) - modmordstdet(a, r, 22))
                                modmordstdet(a, r, 22) = CSng(modmordst(a, r, 2) * 0.95)
                                denom2 = (modmordst(a, r, 2) - modmordstdet(a, r, 22)) * denom2
                                ' bflag keeps the code from dividing by a zero remainder. When it
                                ' is False, denom1 keeps its earlier value.
                                bflag = (modmordst(a, r, 1) - modmordstdet(a, r, 21) <> 0.0)
                                If bflag Then denom1 = denom1 / (modmordst(a, r, 1) - modmordstdet(a, r, 21))
                                If agedst(a, r, 1) > 0.0 Then
                                    modmordstdet(a, r, 21) = modmordstdet(a, r, 21) + (F - modmordstdet(a, r, 22)) * agedst(a, r, 2) / agedst(a, r, 1)
                                Else
                                    modmordstdet(a, r, 21) = modmordstdet(a, r, 21) + (F - modmordstdet(a, r, 22))
                                End If
                                If bflag Then
                                    denom1 = (modmordst(a, r, 1) - modmordstdet(a, r, 21)) * denom1
                                    ' After slot 21 has taken in the female excess, its remainder
                                    ' can turn negative. In that case the factor is set to 1
                                    ' instead.
                                    If denom1 < 0 Then
                                        denom1 = 1
                                    End If
                                End If
                            End If
                        Else
                            denom2 = 0.0
                        End If

                ' Each type takes its own sex's normalisation factor: odd types take denom1 and
                ' even types take denom2.
                for s = 1 to Ntypes
                    If s Mod 2 = 0 Then
                        NormFactors(a, r, s) = denom2
                    Else
                        NormFactors(a, r, s) = denom1
                    End If

                    ' The factor is observed over modelled. A missing observation gives 1, and so
                    ' does the case where both values are zero.
                    If (mordstDet(a, r, s) = -1) Then
                        Factors(a, r, s) = 1.0
                    ElseIf (modmordstDet(a, r, s) <> 0.0) Then
                        Factors(a, r, s) = mordstDet(a, r, s) / modmordstDet(a, r, s)
                    Else
                        If mordstDet(a, r, s) = 0 Then
                            Factors(a, r, s) = 1
                        Else
                            ' When the modelled value is zero but the observed one is not, 1e-10
                            ' is used as the divisor and is stored back. For example, an observed
                            ' 0.002 gives a factor of 2e7, and later use of Factors × modmordstDet
                            ' gets back 0.002.
                            Factors(a, r, s) = CSng(mordstDet(a, r, s) / 0.0000000001)
                            modmordstDet(a, r, s) = 0.0000000001
                        End If
                    End If

                Next s
            Next a

            'generate factors on anthro data from sturctural models

            F = -0.714297 - 0.58979 * Math.Log(GDPPCP(r)) - 0.544938 * Math.Log(EDYRSAG25(r, 3))
            ' Both of these formulas turn a linear score into a percentage with 100·e^F/(1+e^F).
            ' MNfactors and SAMfactors hold the gap between observed and predicted as an additive
            ' shift.
            F = 100 * Math.Exp(F) / (1 + Math.Exp(F))
            MNfactors(r) = MALNCHP(r) - F

            F2 = -2.821 - 0.118 * Math.Log(GDPPCP(r)) - 0.45 * Math.Log(EDYRSAG25(r, 3))
            F2 = 100 * Math.Exp(F2) / (1 + Math.Exp(F2))
            SAMfactors(r) = MALNCHPSAM(r) - F2

            AnalFunc("BMI Male (2005)", New Single() {GDPPCP(r), EDYRSAG25(r, 3)}, F, New String() {"GDPPCP", "Educ25"}, context)
            ' The BMI factors are ratios of observed HLBMI to the F left by the AnalFunc call for
            ' that sex.
            BMIfactorsM(r) = HLBMI(r, 1) / F

            AnalFunc("BMI Female (2005)", New Single() {GDPPCP(r), EDYRSAG25(r, 3)}, F, New String() {"GDPPCP", "Educ25"}, context)
            BMIfactorsF(r) = HLBMI(r, 2) / F

            AnalFunc("Percent of People using Primarily Solid Fuels (Distal 2010)", New Single() {GDPPCP(r), EDYRSAG25(r, 3)}, F, New String() {"GDPPCP", "Educ25"}, context)
            ' 100/(e^(-F)+1) is the same logistic percentage. The cap at 709 keeps Math.Exp inside
            ' the Double range. The shift is observed over predicted.
            ENSOLFUELShift(r) = ENSOLFUEL(r) / (100 / (Math.Exp(Amin(-1 * F, 709)) + 1))

            AnalFunc("Child Stunting (2017) versus GDPPCP and EDYRSAG25", New Single() {GDPPCP(r), EDYRSAG25(r, 3)}, F, New String() {"GDPPCP[0](2017) (Log)", "EDYRSAG25[0],Total(2017) (Log)"}, context)
            ' F is floored at 0.01 so that a zero or tiny prediction cannot blow up the stunting
            ' ratio.
            F = AMAX(F, 0.01)
            HLSTUNTCHLShift(r) = HLSTUNTCHL(r) / F

                Next r
                If (MultiThreading) Then
                    ' Queued actions run later, so they get the year and copies of the driver
                    ' arrays as they are now. NormFactors and Factors are set only here.
                    Dim pyear = IY + FirstYear - 1
                    Dim malnCopy = DirectCast(MALNCHP.Clone(), Single()), bmiCopy = DirectCast(HLBMI.Clone(), Single(,)), popgdrCopy = DirectCast(popgdr.Clone(), Double(,))
                    Dim solfuelCopy = DirectCast(ENSOLFUEL.Clone(), Single()), pm25Copy = DirectCast(ENVPM2PT5.Clone(), Single()), stuntchlCopy = DirectCast(HLSTUNTCHL.Clone(), Single())
                    ' The posting order matches the direct calls in the Else branch, so both modes
                    ' write the same records in the same order.
                    Dim gaction = New Action(Sub() ifsPopWorkDB.BulkInsertMorDetNormFactors(NormFactors, NCohorts, NR))
                    ifs_buffer.Post(gaction)
                    Dim getMortalityDetail = New Action(Sub() ifsPopWorkDB.BulkInsertMorDetFactors(Factors, NCohorts, NR))
                    ifs_buffer.Post(getMortalityDetail)
                    Dim getHLproxDrivers = New Action(Sub() ifsPopWorkDB.BulkInsertHLProxDrivers(malnCopy, NR, pyear, "MALNCHP"))
                    ifs_buffer.Post(getHLproxDrivers)
                    getHLproxDrivers = New Action(Sub() ifsPopWorkDB.BulkInsertHLProxDrivers(bmiCopy, NR, pyear, "HLBMI", 2))
                    ifs_buffer.Post(getHLproxDrivers)
                    ifs_buffer.Post(New Action(Sub() ifsPopWorkDB.BulkInsertHLProxDriversT(bmiCopy, popgdrCopy, NR, pyear, "HLBMI")))
                    getHLproxDrivers = New Action(Sub() ifsPopWorkDB.BulkInsertHLProxDrivers(solfuelCopy, NR, pyear, "ENSOLFUEL"))
                    ifs_buffer.Post(getHLproxDrivers)
                    ' Passes the constant 1.0F instead of a regional array, so "ensfvent" is
                    ' written as 1 for the year.
                    getHLproxDrivers = New Action(Sub() ifsPopWorkDB.BulkInsertHLProxDrivers(1.0F, NR, pyear, "ensfvent"))
                    ifs_buffer.Post(getHLproxDrivers)
                    getHLproxDrivers = New Action(Sub() ifsPopWorkDB.BulkInsertHLProxDrivers(pm25Copy, NR, pyear, "ENVPM2PT5"))
                    ifs_buffer.Post(getHLproxDrivers)
                    getHLproxDrivers = New Action(Sub() ifsPopWorkDB.BulkInsertHLProxDrivers(stuntchlCopy, NR, pyear, "HLSTUNTCHL"))
                    ifs_buffer.Post(getHLproxDrivers)
                Else
                    ' Without multithreading, each write finishes before the next starts, using
                    ' the live arrays and the year at this point.
                    ifsPopWorkDB.BulkInsertMorDetNormFactors(NormFactors, NCohorts, NR)
                    ifsPopWorkDB.BulkInsertMorDetFactors(Factors, NCohorts, NR)
                    ifsPopWorkDB.BulkInsertHLProxDrivers(MALNCHP, NR, IY + FirstYear - 1, "MALNCHP")
                    ifsPopWorkDB.BulkInsertHLProxDrivers(HLBMI, NR, IY + FirstYear - 1, "HLBMI", 2)
                    ifsPopWorkDB.BulkInsertHLProxDriversT(HLBMI, popgdr, NR, IY + FirstYear - 1, "HLBMI")

                    ifsPopWorkDB.BulkInsertHLProxDrivers(ENSOLFUEL, NR, IY + FirstYear - 1, "ENSOLFUEL")
                    ifsPopWorkDB.BulkInsertHLProxDrivers(1.0F, NR, IY + FirstYear - 1, "ensfvent")
                    ifsPopWorkDB.BulkInsertHLProxDrivers(ENVPM2PT5, NR, IY + FirstYear - 1, "ENVPM2PT5")
                    ifsPopWorkDB.BulkInsertHLProxDrivers(HLSTUNTCHL, NR, IY + FirstYear - 1, "HLSTUNTCHL")
                End If
                ' This runs once, after every region is done and in both modes. It therefore sees
                ' slots 21 and 22 as adjusted above.
                SaveTransitionFactors(mordstDet, Ntypes)
    End Sub

    ''' <summary>
    ''' Builds NormFactors2 and Factors2 only for regions where GDPPCIP is below 3. Other regions
    ''' keep whatever those arrays already held. It does the same sum as above, but fills missing
    ''' observations from modmordstdet2. mordstDet is only read.
    ''' </summary>
    Private Sub SaveTransitionFactors(ByRef mordstDet As Double(,,), ByVal Ntypes As Integer)
        ' Save overall factors

        Dim t, a, r As Integer
        Dim denom1, denom2 As Single

        For r = 1 To NR


            ' Regions at or above 3 are skipped completely, so their secondary factors are not
            ' refreshed here.
            If GDPPCIP(r) < 3 Then
                'part 3.  save overall factors
                For a = 0 To NCohorts
                    denom1 = 0.0
                    denom2 = 0.0

                    ' Missing observations (-1) are filled from modmordstdet2 here, not from
                    ' modmordstdet.
                    For t = 1 To 19 Step 2
                        If (mordstDet(a, r, t) = -1) Then
                            denom1 += modmordstdet2(a, r, t)
                        Else
                            denom1 += mordstDet(a, r, t)
                        End If
                    Next t

                    ' The numerator still comes from modmordst and modmordstdet slot 21, after any
                    ' move to 95% above. Since there is no negative correction here, this factor
                    ' can come out negative.
                    If (denom1 <> 0) Then
                        'for males
                        denom1 = (modmordst(a, r, 1) - modmordstdet(a, r, 21)) / denom1
                    Else
                        denom1 = 0.0
                    End If

                    For t = 2 To 20 Step 2
                        If (mordstDet(a, r, t) = -1) Then
                            denom2 += modmordstdet2(a, r, t)
                        Else
                            denom2 += mordstDet(a, r, t)
                        End If
                    Next t

                    If (denom2 <> 0) Then
                        'for females
                        denom2 = (modmordst(a, r, 2) - modmordstdet(a, r, 22)) / denom2
                    Else
                        denom2 = 0.0
                    End If


                    ' Odd types get the first-sex factor and even types the second-sex factor, as
                    ' in ComputeFactorsNormScalShift.
                    For t = 1 To Ntypes

                        If t Mod 2 = 0 Then
                            NormFactors2(a, r, t) = denom2
                        Else
                            NormFactors2(a, r, t) = denom1
                        End If

                        ' The ratio cases match the ones above, but divide by modmordstdet2.
                        If (mordstDet(a, r, t) = -1) Then
                            Factors2(a, r, t) = 1.0
                        ElseIf (modmordstdet2(a, r, t) <> 0.0) Then
                            Factors2(a, r, t) = mordstDet(a, r, t) / modmordstdet2(a, r, t)
                        Else
                            If mordstDet(a, r, t) = 0 Then
                                Factors2(a, r, t) = 1
                            Else
                                ' As above, a nonzero observation over a zero model uses the
                                ' divisor 1e-10, which is then stored back into modmordstdet2.
                                Factors2(a, r, t) = CSng(mordstDet(a, r, t) / 0.0000000001)
                                modmordstdet2(a, r, t) = 0.0000000001
                            End If
                        End If

                    Next t
                Next a
            End If
        Next r

    End Sub

End Module
