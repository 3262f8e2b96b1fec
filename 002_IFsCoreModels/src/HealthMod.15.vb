' Computes population attributable fractions for several health risk factors and adjusts old-age
' mortality and population in the health model. Each PAF function compares a risk-weighted mix of
' exposure groups against a reference mix or constant. The longevity routine extends
' cause-specific rates beyond cohort 20 with logistic curves and moves them toward GDP-linked
' targets. The centenarian routine pools the cohort 21+ population, spreads it down those rates,
' saves it to the base-case store and recomputes deaths. Module arrays such as modmordstdet
' (cohort, region, type, with type = (cause - 1)*2 + gender), agedst and fagedst carry state
' between routines, and first-year setup is keyed on IY = 1.
Imports IFs.IO
Imports IFs.Data
Imports IFs.Dimensions
Imports IFs.Variables
Imports IFs.Containers
Imports System.Math
Imports System.Data.Common
Imports Microsoft.VisualBasic.CompilerServices
Imports NLog

Imports Microsoft.EntityFrameworkCore
Imports Microsoft.EntityFrameworkCore.Metadata
Imports Microsoft.EntityFrameworkCore.Query
Imports IFs.Data.Context
Imports IFs.Variables.VariableBase

Partial Public Module HealthMod

#Region "Private Members"


#End Region


#Region "Private Functions"

''' <summary>
''' Splits the population into four groups with a standard normal centred where the cumulative share
''' equals Pm2: cat(4) lies more than one unit below that point, cat(3) is the rest of Pm2, cat(2)
''' is the next unit above, and cat(1) is the remainder. rr must be indexed 1 to 4. The result is
''' the relative excess of the population's mean RR over the reference mix's mean RR, so it is
''' negative when exposure is below the reference.
''' </summary>
Public Function PAF(Pm2 As Single, SAM As Single, rr() As Single) As Single ''Calculates overall PAF for Underweight=Overweight+SAM
    Dim i As Integer
    Dim normm2 As Single
    Dim cat(4) As Single
    Dim NHI2005(4) As Single
    Dim Tt As Single
    Dim B As Single

    PAF = 0.0

    ' Out-of-range proportions only print a debug note and return 0.
    If Pm2 > 1.0 Or Pm2 < 0.0 Then
        Debug.Print("Invalid Malnutrition proportion, value has to be between 0 and 1, PAF")
    Else
        normm2 = CalcNormalInverse(Pm2, 0, 1)
        ''Same three categories distribution used elsewhere

        If samrrsw = 0 Then
            ' With samrrsw zero the severe group is derived: for Pm2 = 0.5, normm2 = 0 and cat(4)
            ' = CDF(-1) ≈ 0.1587, so cat(3) ≈ 0.3413, cat(2) ≈ 0.3413 and cat(1) ≈ 0.1587.
            cat(4) = CalcNormalCDF(normm2 - 1, 0, 1)
        Else
            ' Otherwise the supplied SAM share is used as is, and cat(3) is Pm2 minus it.
            cat(4) = SAM

        End If
        cat(3) = Pm2 - cat(4)
        cat(2) = CalcNormalCDF(normm2 + 1, 0, 1) - Pm2
        cat(1) = 1 - cat(2) - cat(3) - cat(4)  ''normal

        ''Reference distribution over the four categories

        NHI2005(1) = 0.8414
        ' The four reference shares sum to 1.0000.
        NHI2005(2) = 0.1359
        NHI2005(3) = 0.0214
        NHI2005(4) = 0.0013
        Tt = 0
        B = 0
        For i = 1 To 4
            Tt = Tt + cat(i) * rr(i)
            B = B + NHI2005(i) * rr(i)
        Next i

        ' Example: a population mean RR Tt of 1.25 against a reference B of 1.0 gives PAF =
        ' 0.25/1.25 = 0.2.
        PAF = (Tt - B) / Tt


    End If
End Function

''' <summary>
''' Integrates an age-specific RR over a normal BMI distribution whose SD is 10% of avgBMI. RR is 1
''' up to BMI 21 and grows by a factor of RRcvAge per BMI unit above it. The integral is compared
''' with a fixed per-age constant RRlin, not with a reference distribution. rrCV needs entries 1 to
''' 5.
''' </summary>
Public Function PAFBMI(avgBMI As Single, sAge As String, sGender As String, rrCV() As Single) As Single  ''Calculates overall PAF for BMI Based on Danaei et al 2011 
    Dim i As Single
    ''Age specific RRs for cardiovascular disease
    ''RR threshhold at BMI 21


    Dim normm2 As Single
    Dim I2 As Single
    Dim mean As Single
    Dim border As Single  ''Standard deviation of BMI
    Dim interval As Single ''Integration step
    Dim BMIK As Single
    Dim PI As Double = Math.PI
    Dim y As Single
    Dim RRcvAge As Single
    Dim RRlin As Single

    PAFBMI = 0.0

    ' Averages below 21 return zero without integrating.
    If avgBMI < 21 Then  ''Not by definition but as calculated by the authors

        PAFBMI = 0.0
    Else


        normm2 = avgBMI
        mean = avgBMI
        border = 0.1 * mean '' Standard deviation of BMI
        ' Example: avgBMI 25 gives SD 2.5 and step 0.15; with i running 1 to 100, BMIK spans 17.65
        ' to 32.5, about -2.94 to +3 SD.
        interval = 6 * border / 100 ''100 steps covering 3 standard deviations on each side of the mean

        ' An age label not listed here leaves RRcvAge and RRlin at zero, so points above 21 add
        ' nothing to the integral.
        Select Case sAge
            Case "30-44"
                RRcvAge = rrCV(1)
                RRlin = 1.328882
            Case "45-59"
                RRcvAge = rrCV(2)
                RRlin = 1.186402
            Case "60-69"
                RRcvAge = rrCV(3)
                RRlin = 1.161536
            Case "70-79"
                RRcvAge = rrCV(4)
                RRlin = 1.093189
            Case "80+"
                RRcvAge = rrCV(5)
                RRlin = 1.033211
        End Select

        I2 = 0
        For i = 1 To 100 '' Integration over the normal distribution of BMI
            BMIK = normm2 + interval * (i - 50)
            ' y times interval approximates the probability mass of each step; the masses sum to
            ' roughly 1, so I2 is the mean RR over the distribution.
            y = 1 / ((2 * PI * border ^ 2) ^ 0.5) * Exp(-(BMIK - normm2) ^ 2 / (2 * border ^ 2))
            '' This is the height (Ordinate) of the normal distribution
            If BMIK > 21 Then
                I2 = I2 + RRcvAge ^ (BMIK - 21) * y * interval   'Integrating under the Curve
            Else
                I2 = I2 + y * interval
            End If
        Next i


        ' Example: I2 = 1.4 for the 30-44 group gives PAF = (1.4 - 1.328882)/1.4 ≈ 0.051.
        PAFBMI = (I2 - RRlin) / I2

    End If

End Function


''' <summary>
''' Shares are percentages from 0 to 100. Water categories 1 to 3 are first reduced by region R's
''' filter percentages, and whatever is removed goes to category 4, which carries RR 1. Water and
''' sanitation PAFs are each 1 - 1/mean RR and are then combined as independent fractions.
''' </summary>
Public Function PAFWATSAN(WATSAFE1 As Single, WATSAFE2 As Single, WATSAFE3 As Single, SANITATION3 As Single, ByRef WATFILT(,) As Single, SanitationRR As Single, ByRef WatSafeRR() As Single, R As Integer) As Single

    Dim WaterPAF As Single
    Dim SanitationPAF As Single
    Dim Watsafe(4) As Single

    Watsafe(1) = WATSAFE1 * (1 - WATFILT(R, 1) / 100)  ''Set level of Filters
    Watsafe(2) = WATSAFE2 * (1 - WATFILT(R, 2) / 100)
    Watsafe(3) = WATSAFE3 * (1 - WATFILT(R, 3) / 100)
    ' Category 4 takes the remainder, so the four water shares always sum to 100.
    Watsafe(4) = 100 - (Watsafe(1) + Watsafe(2) + Watsafe(3))

    ' Only the SANITATION3 share has RR 1; the rest has SanitationRR. Example: 60% and RR 2 give a
    ' mean of 0.6 + 0.8 = 1.4 and a PAF of about 0.286.
    SanitationPAF = 1 - 1 / (SANITATION3 / 100 + SanitationRR * (1 - SANITATION3 / 100))

    WaterPAF = 1 - 1 / (Watsafe(4) / 100 + WatSafeRR(1) * Watsafe(1) / 100 + WatSafeRR(2) * Watsafe(2) / 100 + WatSafeRR(3) * Watsafe(3) / 100)

    ' Example: sanitation 0.286 and water 0.2 combine to 1 - 0.714 × 0.8 ≈ 0.429, which is less
    ' than their sum.
    Return 1 - (1 - SanitationPAF) * (1 - WaterPAF)

End Function


''' <summary>
''' Takes the mean RR over three stove types, weighted by the region's household shares in
''' Environment.SCOOKSTOVESPHH, and returns 1 - 1/mean RR. Each key is the stove number, then
''' sGender if non-empty, then sAge; a missing key makes the dictionary lookup throw.
''' </summary>
Public Function PAFCOOKST(ByVal rr As Dictionary(Of String, Single), sGender As String, sAge As String, RegIdx As Integer) As Single  ''Cooking Stoves


    Dim RRST As Single
    RRST = 0
    For i As Integer = 1 To 3  ''Types of cook stove, range of RRs
        Dim s As String = i
        ' Any non-empty gender string compares greater than the empty string, so an empty or
        ' Nothing gender is left out of the key.
        If sGender > "" Then s &= sGender
        RRST += rr(s & sAge) * Environment.SCOOKSTOVESPHH(RegIdx, i)

    Next i
    ' Example: RRs 1, 2, 1 with shares 0.5, 0.3, 0.2 give RRST 1.3 and a PAF of about 0.231; a
    ' mean RR of exactly 1 gives 0.
    PAFCOOKST = 1 - (1 / (RRST))



End Function

''' <summary>
''' Same calculation as PAFCOOKST, but the stove shares come from the COOKSTOVESDD argument instead
''' of the environment array.
''' </summary>
Public Function PAFCOOKSTDD(ByVal rr As Dictionary(Of String, Single), sGender As String, sAge As String, RegIdx As Integer, COOKSTOVESDD(,) As Single) As Single  ''Cooking Stoves

    Dim RRDD As Single
    RRDD = 0
    For i As Integer = 1 To 3
        Dim s As String = CStr(i)
        If sGender > "" Then s &= sGender
        RRDD = RRDD + rr(s & sAge) * COOKSTOVESDD(RegIdx, i)
    Next i
    PAFCOOKSTDD = 1 - (1 / (RRDD))

End Function

''' <summary>
''' STUNTCHL is a fraction; rrCV(1) is the RR of children who are not stunted and rrCV(2) that of
''' stunted children. The reference mix has 0.25% stunted.
''' </summary>
Function PAFSTUNTCHL(STUNTCHL As Single, rrCV() As Single) As Single  ''Calculates PAF for Stunting. 
    Dim mean As Single
    Dim normal As Single

    ''A weighted average of the rr of stunted and not stunted children

    mean = 0.0025 * rrCV(2) + 0.9975 * rrCV(1) ' Mean RR for 0.0025 Stunted
    normal = STUNTCHL * rrCV(2) + (1 - STUNTCHL) * rrCV(1) ''Weighted average of the rr, not a weighted average of the log of the rr
    ' Example: STUNTCHL 0.3 with RRs 1 and 2 gives normal 1.3, mean 1.0025 and a PAF of about
    ' 0.229; prevalence below 0.25% gives a negative value.
    PAFSTUNTCHL = (normal - mean) / normal

End Function

''' <summary>
''' For each region, gender and cause, replaces rates for cohorts 21 and above with a logistic curve
''' anchored at cohort 20 and builds a second logistic target curve from alpha and beta in the first
''' year. From the second year it moves rates toward that target, partly held back by a
''' health-spending gap. Alpha, beta, the target curve and ageSt persist in module arrays created
''' when IY is 1, so the first-year call must come before later ones.
''' </summary>
Private Sub IfsExtendedLongevityMortality(ByRef modmordstdet(,,) As Double, Ntypes As Integer, context As IForecastContext) ''mortality at Ntypes is total age specific mortality.
    Dim G(CInt(Ntypes / 2)) As Single ''Mortality change fraction
    Dim c, i, j, k As Integer ''Country or region, cause, cohort, gender
    Dim polyAlpha As Single

    If IY = 1 Then
        ReDim modmordstdetT(0 To NCohorts, 0 To NR, 0 To Ntypes)
        ReDim modmordstdetTI(0 To NCohorts, 0 To NR, 0 To Ntypes)
        ReDim ageSt(0 To Ntypes)
        For i = 1 To CInt(Ntypes / 2)
            If hllongvtystartage(i) > 0 Then
                ' Converts a start age to a cohort index: 85 gives 85/5 + 1 = 18. A non-positive
                ' age starts the target at cohort 0.
                ageSt(i) = CInt(hllongvtystartage(i) / 5 + 1)
            Else
                ageSt(i) = 0
            End If
        Next i

    End If
    Dim X(NR, Ntypes, 2) As Single  '''Rate of increase in mortality
    Dim XT(NR, Ntypes, 2) As Single
    If IY = 1 Then
        ReDim BetasT(NR, Ntypes, 2)
        ReDim alphasT(NR, Ntypes, 2)
        ReDim alphaFxs(Ntypes, 2)
        ' Fills the names of the GDP-to-alpha functions that XYTABL uses, one per cause and
        ' gender.
        LoadAlphaFxs(alphaFxs) '' alphaFxs
    End If
    ' Re-dimensioning zeroes the shifts on every call; they are set only while region 1 is
    ' processed.
    ReDim alphaShifts(Ntypes, 2)
    ' The reference region is the dimension-1 bucket whose value matches that name, and its key
    ' indexes the region arrays.
    Dim RefC As Integer = context.GetDimension(1).Buckets.First(Function(S) S.Value.Equals("Japan")).Key
    If RefC = -1 Then RefC = 0
    For c = 1 To NR
        For k = 1 To 2 ''gender
            For i = 1 To CInt(Ntypes / 2)   ''Causes
                X(c, i, k) = 0.11
                ' XT is the odds of the cohort-20 rate (per 1000) divided by exp(X*95). Cohort 20
                ' starts at age (20-1)*5 = 95, so the curve below returns exactly that rate at
                ' cohort 20.
                XT(c, i, k) = modmordstdet(20, c, (i - 1) * 2 + k) / 1000 / (1 - modmordstdet(20, c, (i - 1) * 2 + k) / 1000) / Exp(X(c, i, k) * 95)
                If hllongvtyalpharatio(i, k) > 0 Then
                    ''Long-run upper bound estimates and shift for a specific country
                    If c <> RefC Then
                        ' XYTABL gets the cause and gender function name and this region's GDPPCP,
                        ' with alphasT(c,i,k) as its target. The reference region keeps its own
                        ' alpha and is not looked up.
                        XYTABL(alphaFxs(i, k), GDPPCP(c), alphasT(c, i, k), context)
                        ' Region 1 is handled before the reference region, so the reference values
                        ' are built here. The reference alpha is its XT times the ratio, and the
                        ' shift is the gap between that alpha and the function at the reference
                        ' GDP. Adding the shift to every other region makes the function pass
                        ' through the reference value.
                        If c = 1 Then
                            If IY = 1 Then
                                X(RefC, i, k) = 0.11
                                XT(RefC, i, k) = modmordstdet(20, RefC, (i - 1) * 2 + k) / 1000 / (1 - modmordstdet(20, RefC, (i - 1) * 2 + k) / 1000) / Exp(X(RefC, i, k) * 95)
                                alphasT(RefC, i, k) = XT(RefC, i, k) * hllongvtyalpharatio(i, k)
                            End If
                            XYTABL(alphaFxs(i, k), GDPPCP(RefC), polyAlpha, context)
                            alphaShifts(i, k) = alphasT(RefC, i, k) - polyAlpha
                        End If
                        alphasT(c, i, k) = alphasT(c, i, k) + alphaShifts(i, k)
                    End If
                ElseIf hllongvtyalpharatio(i, 3) > 0 Then
                    ''Long-run upper bound estimates and shift for a specific country
                    If c <> RefC Then
                        ' Same as above, using the both-gender ratio in column 3.
                        XYTABL(alphaFxs(i, k), GDPPCP(c), alphasT(c, i, k), context)
                        If c = 1 Then
                            If IY = 1 Then
                                X(RefC, i, k) = 0.11
                                XT(RefC, i, k) = modmordstdet(20, RefC, (i - 1) * 2 + k) / 1000 / (1 - modmordstdet(20, RefC, (i - 1) * 2 + k) / 1000) / Exp(X(RefC, i, k) * 95)
                                alphasT(RefC, i, k) = XT(RefC, i, k) * hllongvtyalpharatio(i, 3)
                            End If
                            XYTABL(alphaFxs(i, k), GDPPCP(RefC), polyAlpha, context)
                            alphaShifts(i, k) = alphasT(RefC, i, k) - polyAlpha
                        End If
                        alphasT(c, i, k) = alphasT(c, i, k) + alphaShifts(i, k)
                    End If
                Else  ''Not a shift as a ratio
                    ' Explicit alphas: -1 for the gender falls back to column 3, and a remaining
                    ' -1 disables the target curve. Other values are stored in millionths and
                    ' divided by 1,000,000.
                    alphasT(c, i, k) = hllongvtyalpha(c, i, k)
                    If alphasT(c, i, k) = -1 Then alphasT(c, i, k) = hllongvtyalpha(c, i, 3)
                    If alphasT(c, i, k) > -1 Then alphasT(c, i, k) = alphasT(c, i, k) / 1000000

                End If
                If hllongvtybetaratio(i, k) > 0 Then
                    ' Ratio-based betas are set only in the first year and are then kept in
                    ' BetasT.
                    If IY = 1 Then BetasT(c, i, k) = X(c, i, k) * hllongvtybetaratio(i, k)
                ElseIf hllongvtybetaratio(i, 3) > 0 Then
                    If IY = 1 Then BetasT(c, i, k) = X(c, i, k) * hllongvtybetaratio(i, 3)
                Else  ''Not a shift as a ratio
                    BetasT(c, i, k) = hllongvtybeta(c, i, k)
                    ' An explicit gender beta of exactly 0.11 is replaced by the column-3 value.
                    If BetasT(c, i, k) = 0.11 Then BetasT(c, i, k) = hllongvtybeta(c, i, 3)
                End If
                ''Basecase old mortality
                For j = 21 To NCohorts
                    If modmordstdet(20, c, (i - 1) * 2 + k) > 0 Then
                        ' Cause 15 copies the cohort-20 rate unchanged to all older cohorts.
                        If i = 15 Then
                            modmordstdet(j, c, (i - 1) * 2 + k) = modmordstdet(20, c, (i - 1) * 2 + k) ''Mortality of this cause does not increase at the oldest ages
                        Else
                            ' Example: a cohort-20 rate of 100 gives odds 0.1111; at cohort 21
                            ' this grows by exp(0.55) ≈ 1.733 to 0.1926, giving 1000 ×
                            ' 0.1926/1.1926 ≈ 161.5. Rates stay below 1000.
                            modmordstdet(j, c, (i - 1) * 2 + k) = CSng(1000 * XT(c, i, k) * Exp(X(c, i, k) * (j - 1) * 5) / (1 + XT(c, i, k) * Exp(X(c, i, k) * (j - 1) * 5))) ''Hyperbolic rate of growth
                        End If
                    Else
                        ' A zero anchor rate keeps the whole tail at zero.
                        modmordstdet(j, c, (i - 1) * 2 + k) = 0
                    End If
                Next j
                ' The target curve is built once, in the first year, from ageSt(i) up. It is
                ' skipped when alpha or beta is -1 or below, and cohorts with a zero anchor stay
                ' zero from the re-dimensioning.
                If IY = 1 And alphasT(c, i, k) > -1 And BetasT(c, i, k) > -1 Then
                    For j = ageSt(i) To NCohorts
                        If modmordstdet(20, c, (i - 1) * 2 + k) > 0 Then
                            modmordstdetTI(j, c, (i - 1) * 2 + k) = 1000 * alphasT(c, i, k) * Exp(BetasT(c, i, k) * (j - 1) * 5) / (1 + alphasT(c, i, k) * Exp(BetasT(c, i, k) * (j - 1) * 5))
                        End If
                    Next j
                End If
            Next i
            If IY > 2 Then
                ' A negative gap becomes a positive blend weight G = -gap × SGDPinPOP / SHLCOST,
                ' the same for every cause. G stays zero in the first two years and whenever the
                ' gap is not negative.
                If SHealthExpToCostGap(c) < 0 Then
                    For i = 1 To CInt(Ntypes / 2)
                        G(i) = -1 * SHealthExpToCostGap(c) * SGDPinPOP(c) / SHLCOST(c)  ''Total Annual Cost of Gap 
                    Next i
                Else
                    For i = 1 To CInt(Ntypes / 2)
                        G(i) = 0
                    Next i
                End If
            Else
                For i = 1 To CInt(Ntypes / 2)
                    G(i) = 0
                Next i
            End If
            For i = 1 To CInt(Ntypes / 2)

                ' Runs from the second year only for causes whose alpha is above -1, from ageSt(i)
                ' to the last cohort.
                If alphasT(c, i, k) > -1 And IY > 1 Then
                    For j = ageSt(i) To NCohorts


                        If G(i) > 0 Then
                            ' G blends the target with the basecase tail: G = 0.25 gives 75%
                            ' target and 25% basecase, clamped to the range 0 to 1000.
                            modmordstdetT(j, c, (i - 1) * 2 + k) = Amin(AMAX(modmordstdetTI(j, c, (i - 1) * 2 + k) * (1 - G(i)) + modmordstdet(j, c, (i - 1) * 2 + k) * G(i), 0), 1000)
                        Else
                            modmordstdetT(j, c, (i - 1) * 2 + k) = modmordstdetTI(j, c, (i - 1) * 2 + k)
                        End If
                        ' Until year hllongvtyalphaconv + 1, the rate converges from its current
                        ' value toward the target over that many years; afterwards it equals the
                        ' target.
                        If hllongvtyalphaconv(c, i) + 1 > IY Then
                            modmordstdet(j, c, (i - 1) * 2 + k) = ConvergeOverTime(modmordstdet(j, c, (i - 1) * 2 + k), modmordstdetT(j, c, (i - 1) * 2 + k), hllongvtyalphaconv(c, i) + 1)
                        Else
                            modmordstdet(j, c, (i - 1) * 2 + k) = modmordstdetT(j, c, (i - 1) * 2 + k)
                        End If
                    Next j
                End If
            Next i
        Next k
    Next c
End Sub


''' <summary>
''' Fills the function names for 15 causes, with the first index as cause and the second as gender
''' (1 males, 2 females), so alphaFxs must have bounds of at least 15 by 2.
''' </summary>
Private Sub LoadAlphaFxs(alphaFxs(,) As String)
    alphaFxs(1, 1) = "GDP/Capita (PPP 2011) Versus Alpha for Other Communicable Diseases Males (Logit)"
    alphaFxs(1, 2) = "GDP/Capita (PPP 2011) Versus Alpha for Other Communicable Diseases Females (Logit)"
    alphaFxs(2, 1) = "GDP/Capita (PPP 2011) Versus Alpha for Malignant Neoplasms Males (Log)"
    alphaFxs(2, 2) = "GDP/Capita (PPP 2011) Versus Alpha for Malignant Neoplasms Females (Log)"
    alphaFxs(3, 1) = "GDP/Capita (PPP 2011) Versus Alpha for Cardiovascular Disease Males (Logit)"
    alphaFxs(3, 2) = "GDP/Capita (PPP 2011) Versus Alpha for Cardiovascular Disease Females (Logit)"
    alphaFxs(4, 1) = "GDP/Capita (PPP 2011) Versus Alpha for Digestive Diseases Males (Log)"
    alphaFxs(4, 2) = "GDP/Capita (PPP 2011) Versus Alpha for Digestive Diseases Females (Log)"
    alphaFxs(5, 1) = "GDP/Capita (PPP 2011) Versus Alpha for Respiratory Disease Males (Logit)"
    alphaFxs(5, 2) = "GDP/Capita (PPP 2011) Versus Alpha for Respiratory Disease Females (Logit)"
    alphaFxs(6, 1) = "GDP/Capita (PPP 2011) Versus Alpha for Other non-Communicable Diseases Males (Logit)"
    alphaFxs(6, 2) = "GDP/Capita (PPP 2011) Versus Alpha for Other non-Communicable Diseases Females (Logit)"
    alphaFxs(7, 1) = "GDP/Capita (PPP 2011) Versus Alpha for Traffic Males (Logit)"
    alphaFxs(7, 2) = "GDP/Capita (PPP 2011) Versus Alpha for Traffic Females (Logit)"
    alphaFxs(8, 1) = "GDP/Capita (PPP 2011) Versus Alpha for Unintentional Injuries Males (Logit)"
    alphaFxs(8, 2) = "GDP/Capita (PPP 2011) Versus Alpha for Unintentional Injuries Females (Logit)"
    alphaFxs(9, 1) = "GDP/Capita (PPP 2011) Versus Alpha for Intentional Injuries Males (Logit)"
    alphaFxs(9, 2) = "GDP/Capita (PPP 2011) Versus Alpha for Intentional Injuries Females (Logit)"
    alphaFxs(10, 1) = "GDP/Capita (PPP 2011) Versus Alpha for Diabetes Males"
    alphaFxs(10, 2) = "GDP/Capita (PPP 2011) Versus Alpha for Diabetes Females"
    alphaFxs(11, 1) = "GDP/Capita (PPP 2011) Versus Alpha for AIDS Males (Logit)"
    alphaFxs(11, 2) = "GDP/Capita (PPP 2011) Versus Alpha for AIDS Females (Logit)"
    alphaFxs(12, 1) = "GDP/Capita (PPP 2011) Versus Alpha for Diarrhea Males (Logit)"
    alphaFxs(12, 2) = "GDP/Capita (PPP 2011) Versus Alpha for Diarrhea Females (Logit)"
    alphaFxs(13, 1) = "GDP/Capita (PPP 2011) Versus Alpha for Malaria Males (Logit)"
    alphaFxs(13, 2) = "GDP/Capita (PPP 2011) Versus Alpha for Malaria Females (Logit)"
    alphaFxs(14, 1) = "GDP/Capita (PPP 2011) Versus Alpha for Resp. Inf. Males (Logit)"
    alphaFxs(14, 2) = "GDP/Capita (PPP 2011) Versus Alpha for Resp. Inf. Females (Logit)"
    alphaFxs(15, 1) = "GDP/Capita (PPP 2011) Versus Alpha for Mental Health Males"
    alphaFxs(15, 2) = "GDP/Capita (PPP 2011) Versus Alpha for Mental Health Females"
End Sub


''' <summary>
''' For each region and sex, pools the population of cohorts 21 and above and hands it down cohort
''' by cohort using each cohort's summed all-cause rate. It writes five single-year slots in fagedst
''' and the 5-year total in agedst. The result is saved to the base-case population store, deaths d
''' are recomputed, and the single-year slots are rescaled to match their cohort.
''' </summary>
Private Sub PopRedistributionofCentenarians(ByRef modmordstdet(,,) As Double, ByRef agedst(,,) As Double, Ntypes As Integer, context As IForecastContext)

    ''Changes cause specific mortality by applying changes in all cause mortality.
    Dim j, k, i, T As Integer
    Dim contmort As Single
    Dim SUMTot As Single
    Dim ALLMORT As Single
    Dim sql As String
    Dim scalar As Double
    Dim scalar2 As Double
    Dim x As Double
    Dim ssql As String
    For k = 1 To NR
        For T = 1 To 2
            SUMTot = 0
            For i = 21 To NCohorts
                SUMTot = SUMTot + CSng(agedst(i, k, T))
            Next i
            contmort = SUMTot
            For i = 21 To NCohorts
                ALLMORT = 0
                For j = 1 To Ntypes
                    ' And binds tighter than Or, so odd types are summed for males (T = 1) and
                    ' even types for females (T = 2).
                    If j Mod 2 = 1 And T = 1 Or j Mod 2 = 0 And T = 2 Then
                        ALLMORT = ALLMORT + CSng(modmordstdet(i, k, j))
                    End If
                Next
                ' The summed rate is per 1000 and is capped at 1000, a certain death.
                If ALLMORT > 1000 Then
                    ALLMORT = 1000
                End If
                ' The final open cohort gets no single-year slots here; it is copied to
                ' fagedst(NAges) at the end.
                If i < NCohorts Then
                    ' Running j from 5 down to 1 fills slots i*5-5 through i*5-1 in age order,
                    ' each taking ALLMORT/1000 of what is still left.
                    For j = 5 To 1 Step -1
                        fagedst(i * 5 - j, k, T) = AMAX(Math.Round(contmort * ALLMORT / 1000, 6), 0)
                        contmort = AMAX(contmort - fagedst(i * 5 - j, k, T), 0)

                    Next
                End If
                ' Example: a pool of 1000 at rate 200 gives 1 - 0.8^5 ≈ 0.672, so cohort 21 gets
                ' 672.32 and 327.68 passes on. The single-year slots get 200, 160, 128, 102.4 and
                ' 81.92, the same total.
                ALLMORT = (1 - (1 - ALLMORT / 1000) ^ 5)
                agedst(i, k, T) = AMAX(Math.Round(SUMTot * ALLMORT, 6), 0)
                SUMTot = AMAX(SUMTot - agedst(i, k, T), 0)
            Next i
        Next
    Next

    Using command As DbCommand = conn3.CreateCommand()
        ' Removes rows of cohorts above 20 for FirstYear. The new rows below carry TimeId IY +
        ' FirstYear - 1, which equals FirstYear only when IY is 1.
        sql = "DELETE FROM pop_base_case WHERE NCohorts > 20 AND TimeId = @TimeId"
        With command
            .CommandText = sql
            Dim param As DbParameter = .CreateParameter()
            param.ParameterName = "@TimeId"
            param.Value = CInt(FirstYear)
            .Parameters.Add(param)
            .ExecuteNonQuery()

        End With
    End Using


    ' Rows are queued per cohort and region and written by Flush before the context is disposed.
    Using db As IBasecase = BasecaseContext.Open(False, context, sIFsPopFile)
        For i = 21 To NCohorts
            For j = 1 To NR
                db.Add(New PopBasecase With {
          .TimeId = CShort(CShort(IY + FirstYear) - 1),
          .RegionId = CShort(j),
          .CohortId = CShort(i),
          .PopulationMales = CSng(Math.Round(agedst(i, j, 1), 6)),
          .PopulationFemales = CSng(Math.Round(agedst(i, j, 2), 6))
              })
            Next


        Next
        db.Flush()
    End Using
    ''Calculates deaths from the population by type and mortality all types.
    For k = 1 To NR

        For T = 1 To 2
            For i = 21 To NCohorts
                ALLMORT = 0
                For j = 1 To Ntypes
                    If j Mod 2 = 1 And T = 1 Or j Mod 2 = 0 And T = 2 Then
                        ALLMORT = ALLMORT + modmordstdet(i, k, j)
                    End If
                Next
                If ALLMORT > 1000 Then
                    ALLMORT = 1000
                End If
                ' Deaths use the redistributed population and the capped rate, limited to between
                ' 0 and the cohort's population.
                d(i, k, T) = AMAX(0, Amin(agedst(i, k, T), Math.Round(agedst(i, k, T) * ALLMORT / 1000, 6)))
            Next i
        Next
    Next

    For k = 1 To NR

        For i = 21 To NCohorts
            If i < NCohorts Then
                For T = 1 To 2
                    ' Sums the five single-year slots for cohort i, starting at index i*5-5.
                    x = fagedst(i * 5 - 5, k, T) + fagedst(i * 5 - 4, k, T) + fagedst(i * 5 - 3, k, T) + fagedst(i * 5 - 2, k, T) + fagedst(i * 5 - 1, k, T)
                    If x <> agedst(i, k, T) Then
                        If agedst(i, k, T) > 0 And x > 0 Then
                            ' Rescales the slots proportionally so they add up to the cohort
                            ' total; this is skipped when either total is zero.
                            scalar = agedst(i, k, T) / x
                            For j = 5 To 1 Step -1
                                fagedst(i * 5 - j, k, T) = Math.Round(fagedst(i * 5 - j, k, T) * scalar, 6)
                            Next
                            scalar2 = fagedst(i * 5 - 5, k, T) + fagedst(i * 5 - 4, k, T) + fagedst(i * 5 - 3, k, T) + fagedst(i * 5 - 2, k, T) + fagedst(i * 5 - 1, k, T)
                            ' After rounding to 6 places, a leftover above 0.000005 is reported
                            ' only through Debug.Print, and only when bShowMsg is set.
                            If Math.Abs(scalar2 - agedst(i, k, T)) > 0.000005 And bShowMsg Then
                                ssql = "There is an error in spreading populuation to 1-year cohorts"
                                ssql += " for " & GRPS(1, k) & " " & GRPS(23, T) & " at age " & CStr((i - 1) * 5)
                                Debug.Print(ssql)

                            End If
                        End If
                    End If
                Next
            Else
                For T = 1 To 2
                    fagedst(NAges, k, T) = agedst(i, k, T)
                Next
            End If
        Next
    Next

End Sub


''' <summary>
''' Redistributes intentional-injury mortality, types 17 (males) and 18 (females), for each region
''' from its death totals. x holds rate times population per cohort, with extra rows for all ages
''' (NCohorts+1), cohorts 4 and above (+2) and cohorts 0 to 3 (+3). All shares come from x, computed
''' before any rate changes, so all four allocations follow the original age and sex pattern.
''' </summary>
Private Sub UpdateIntInj()

    Dim K, T, i As Integer
    Dim x(NCohorts + 3, 2) As Double

    For k = 1 To NR
        For T = 1 To 2
            x(NCohorts + 1, T) = 0
            x(NCohorts + 2, T) = 0
            x(NCohorts + 3, T) = 0
            For i = 0 To NCohorts
                x(i, T) = modmordstdet(i, k, 16 + T) * agedst(i, k, T) ''Count of dead by cause
                x(NCohorts + 1, T) = x(NCohorts + 1, T) + modmordstdet(i, k, 16 + T) * agedst(i, k, T)
                If i > 3 Then
                    x(NCohorts + 2, T) = x(NCohorts + 2, T) + modmordstdet(i, k, 16 + T) * agedst(i, k, T)
                Else
                    x(NCohorts + 3, T) = x(NCohorts + 3, T) + modmordstdet(i, k, 16 + T) * agedst(i, k, T)
                End If
            Next i

        Next
        ' A region with no existing intentional-injury deaths keeps its rates unchanged for this
        ' allocation.
        If x(NCohorts + 1, 1) + x(NCohorts + 1, 2) > 0 Then
            For T = 1 To 2
                For i = 0 To NCohorts
                    If (agedst(i, k, T) > 0 ) Then
                        ' Conflict, police and self-harm totals replace the existing rates, spread
                        ' over both sexes and all cohorts by share of existing deaths. A cohort
                        ' holding 10% of the combined x gets 10% of that total, divided by 1000
                        ' times its population to give a rate.
                        modmordstdet(i, k, 16 + T) = (SVDTHSCONFLICTTOT(k) _
                            + SVDTHSPOLICSTOT(k) + SVDTHSSELFHARMTOT(k)) / (1000 * agedst(i, k, T)) _
                             * x(i, T) / (x(NCohorts + 1, 1) + x(NCohorts + 1, 2))
                    End If
                Next i
            Next
        End If
        If x(NCohorts + 2, 1) > 0 Then
            For i = 4 To NCohorts
                If agedst(i, k, 1) > 0 Then
                    ' Other-intervention deaths are added to male rates of cohorts 4 and up only.
                    modmordstdet(i, k, 17) = modmordstdet(i, k, 17) + SVDTHSOTHERINTERTOT(k) / (1000 * agedst(i, k, 1)) _
                    * x(i, 1) / x(NCohorts + 2, 1)
                End If
            Next
        End If
        If x(NCohorts + 2, 2) > 0 Then
            T = 2
            For i = 4 To NCohorts
                If agedst(i, k, 2) > 0 Then
                    ' The women total is added to female rates of cohorts 4 and up.
                    modmordstdet(i, k, 18) = modmordstdet(i, k, 18) + SVDTHSWOMENTOT(k) / (1000 * agedst(i, k, 2)) _
                       * x(i, 2) / x(NCohorts + 2, 2)
                End If
            Next
        End If
        If x(NCohorts + 3, 1) + x(NCohorts + 3, 2) > 0 Then
            For T = 1 To 2

                For i = 0 To 3
                    If agedst(i, k, T) > 0 Then
                        ' The children total is added to both sexes in cohorts 0 to 3, shared by
                        ' their combined x.
                        modmordstdet(i, k, 16 + T) = modmordstdet(i, k, 16 + T) + SVDTHSCHILTOT(k) / (1000 * agedst(i, k, T)) _
                             * x(i, T) / (x(NCohorts + 3, 1) + x(NCohorts + 3, 2))
                    End If
                Next
            Next
        End If
    Next
End Sub

''' <summary>
''' For each region and cause with hlmortconstsw set, restores every cohort's rate for both genders
''' from smodmordstdet.
''' </summary>
Private Sub KeepMortalityConstant()    ''This change is a kludge for reasons of data inconsistency cross countries 
    Dim k, i, T, t0 As Integer
    For k = 1 To NR
        For i = 1 To CInt(Ntypes / 2)
            If hlmortconstsw(k, i) > 0 Then
                For T = 1 To 2
                    For t0 = 0 To NCohorts
                        ' Mod binds tighter than minus, so T = 1 gives type 2i-1 and T = 2 gives
                        ' 2i, matching the (cause - 1)*2 + gender layout.
                        modmordstdet(t0, k, 2 * i - T Mod 2) = smodmordstdet(t0, k, 2 * i - T Mod 2)
                    Next t0
                Next T
            End If
        Next i
    Next
End Sub

#End Region

#Region "Public Members"

#End Region

#Region "Friend Functions and Subroutines"


#End Region

#Region "Events and Event Handlers"


#End Region

End Module
