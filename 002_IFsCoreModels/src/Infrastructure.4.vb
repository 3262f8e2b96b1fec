' Advances water, sanitation and wastewater access by one year, region by region, and turns the
' new shares into infrastructure spending. For each region a three-category logit splits the
' population among sanitation levels and among safe-water levels. Initial-year shifts, smoothed
' growth, multipliers, ratchets, linear targets and exogenous values then adjust the shares, which
' are renormalised to 100. A parallel BF set leaves out the target adjustments and gets its own
' investment figures when a target is active. Wastewater collection and treatment come from
' logistic curves capped by the improved-sanitation share. Lagged s-prefixed arrays are read
' before they are overwritten, so the order of steps inside a region matters.
Option Strict Off
Option Explicit On

Imports ifs.Data
Imports System.Threading.Tasks.Dataflow

Partial Public Module Infrastructure

    Public Sub IFsInfraWATSAN1AllbutFirstYear(ByVal context As IForecastContext)
        ' DYFRAC holds the extra additive shift that StdErrorAdditiveShift gives when a
        ' standard-error target is set, and 0 otherwise.
        Dim DYFRAC As Single = 0
        ' NickFunc is a scratch value reused throughout. It receives each AnalFunc result, then
        ' holds a category share, then holds a running sum of the three categories.
        Dim NickFunc As Single
        Dim CalcWTP2ClusterA As Single
        Dim CalcWTP2Cluster As Single
        Dim sanitdenom As Double
        Dim sanitbasenum As Double
        Dim sanitnocebasenum As Double
        Dim sanitimpbasenom As Double
        Dim SANIT0LT50 As Single
        Dim SANITTargValue As Single
        Dim SANITCity As Single
        Dim SANITRuralTemp As Single
        Dim SafeWATTemp1 As Single
        Dim SANITStretch As Single
        Dim WatSafeCity As Single
        Dim WatSafeRuralTemp As Single
        Dim Watwastretch As Double
        Dim preconverge As Single

        Dim wasteold As Double
        Dim temp2 As Double
        Dim GoForLength As Single

        ' Regions run from 1 to NR. A multiplier error inside the loop returns from the whole Sub,
        ' which skips the remaining regions and the database write after the loop.
        For R = 1 To NR
            ' Rural share in percent, used as the first driver of the full water model. If
            ' sPOPTotal(R) is 0 this division produces NaN or infinity.
            SANIT0LT50 = (sPOPTotal(R) - SPOPURBAN(R)) / sPOPTotal(R) * 100 '% of population in rural areas
            CalcWTP2ClusterA = sHlthExpPcntGDP(R)
            ' Population with income under the INCOMELT1 threshold, as a percent of total
            ' population.
            CalcWTP2Cluster = (SINCOMELT1CS(R) / sPOPTotal(R)) * 100

            '*****SANITATION******
            If DeclareVars.sanithldsw = 0 Then
                NickFunc = 0
                ' The value AnalFunc leaves in NickFunc is a log-odds score for the no-access
                ' category, relative to the improved-with-HC category that acts as the base.
                AnalFunc("Percent of People with No Access to Sanitation Full Model", {CalcWTP2ClusterA, sGDPPCP(R), SEDYRSAG25(R, 3), CalcWTP2Cluster},
                 NickFunc, {"GovtHl%GDP", "GDPPCP", "Educ25", "INCOMELT1"}, context)
                ' Exponentiating the two scores gives odds a and b. The three shares are then
                ' a/(1+a+b), b/(1+a+b) and 1/(1+a+b), and they always add to 100. Example: scores
                ' 0 and 0 give a=b=1, so each category gets 33.33.
                sanitdenom = Math.Exp(CDbl(NickFunc))
                AnalFunc("Percent of People with Access to Improved Sanitation but no HC Full Model",
                         {CalcWTP2ClusterA, sGDPPCP(R), SEDYRSAG25(R, 3), CalcWTP2Cluster}, NickFunc, {"GovtHl%GDP", "GDPPCP", "Educ25", "INCOMELT1"}, context)
                sanitbasenum = Math.Exp(CDbl(NickFunc))
                NickFunc = CSng(sanitdenom / (1.0# + sanitdenom + sanitbasenum) * 100.0#)
                preconverge = 0
                ' Starts the gap between model and data at the category's initial shift and moves
                ' it toward 0 through ConvergeOverTime, with watsanconv as the convergence
                ' argument.
                preconverge = ConvergeOverTime(SANITATIONShift(R, 1), 0, watsanconv)
                If DeclareVars.sanitnoconsetar(R) <> 0 Then
                    GoForLength = 10 '6% error in 5yrs, 20% error in 10 yrs; .20 / 5 ^ 5 = .0333; 
                    ' Adds a shift that steers the no-access share toward sanitnoconsetar(R) by
                    ' year FirstYear+sanitnoconseyrtar(R). The current year is computed as
                    ' FirstYear+IY-1.
                    DYFRAC = StdErrorAdditiveShift(GoForLength, NickFunc, preconverge, SANITATIONShift(R, 1), DeclareVars.sanitnoconsetar(R), CInt(FirstYear + DeclareVars.sanitnoconseyrtar(R)), CShort(FirstYear + IY) - 1, FirstYear, -9999)
                Else
                    DYFRAC = 0
                End If
                ' Category 1 gets the model share, the converging shift and the target shift, then
                ' is clamped to 0..100.
                DeclareVars.SANITATION(R, 1) = NickFunc + preconverge + DYFRAC
                DeclareVars.SANITATION(R, 1) = AMAX(Amin(DeclareVars.SANITATION(R, 1), 100), 0)
                ' Saves last year's BF value in sSanitationBF before overwriting it. The BF value
                ' leaves out DYFRAC, so it shows the path without the error-target push.
                sSanitationBF(R, 1) = SANITATIONBF(R, 1)
                SANITATIONBF(R, 1) = AMAX(Amin(NickFunc + preconverge, 100), 0)

                NickFunc = CSng(sanitbasenum / (1.0# + sanitdenom + sanitbasenum) * 100.0#)
                'No HM Improved Sanitation

                If SANITATIONShift(R, 2) < 0 Then
                    If iSanitation(R, 3) < 95 Then
                        DeclareVars.SANITATION(R, 2) = NickFunc + ConvergeOverTime(SANITATIONShift(R, 2), 0, 30)
                    Else
                        DeclareVars.SANITATION(R, 2) = NickFunc + ConvergeOverTime(SANITATIONShift(R, 2), 0, 150)
                    End If
                Else
                    DeclareVars.SANITATION(R, 2) = NickFunc + ConvergeOverTime(SANITATIONShift(R, 2), 0, watsanconv)
                End If
                DeclareVars.SANITATION(R, 2) = AMAX(Amin(DeclareVars.SANITATION(R, 2), 100), 0)
                sSanitationBF(R, 2) = SANITATIONBF(R, 2)
                ' SANITATIONBF(R,2) takes the value before the growth smoothing below.
                ' SANITATIONBF(R,3) is taken after it.
                SANITATIONBF(R, 2) = DeclareVars.SANITATION(R, 2)
                NickFunc = CSng(1.0# / (1.0# + sanitdenom + sanitbasenum) * 100.0#)

                DeclareVars.SANITATION(R, 3) = NickFunc + ConvergeOverTime(SANITATIONShift(R, 3), 0, watsanconv)
                DeclareVars.SANITATION(R, 3) = AMAX(Amin(DeclareVars.SANITATION(R, 3), 100), 0)

                ' When a previous pre-multiplier value exists, the share is not set directly.
                ' Instead its growth rate is exponentially smoothed: 15% of the new implied change
                ' plus 85% of the previous rate, clamped to plus or minus 10% a year. A rate of
                ' -9999 means no previous rate, so only the new change is used.
                If sSanitationPreMult(R, 2) <> 0 Then
                    If SanitationGR(R, 2) > -9999 Then
                        ' Example: previous value 40, raw new value 44, previous rate 0.02. The
                        ' rate becomes 0.15×0.1 + 0.85×0.02 = 0.032, so the share becomes 40×1.032
                        ' = 41.28.
                        SanitationGR(R, 2) = AMAX(-0.1, Amin(0.1, 0.15 * (DeclareVars.SANITATION(R, 2) / sSanitationPreMult(R, 2) - 1) + 0.85 * SanitationGR(R, 2)))
                    Else
                        SanitationGR(R, 2) = AMAX(-0.1, Amin(0.1, 0.15 * (DeclareVars.SANITATION(R, 2) / sSanitationPreMult(R, 2) - 1)))
                    End If
                    ' Re-bases on the previous value and keeps the result in 1..100. That result
                    ' becomes next year's base, before any multiplier is applied.
                    DeclareVars.SANITATION(R, 2) = Amin(100, AMAX(1, sSanitationPreMult(R, 2) * (1 + SanitationGR(R, 2))))
                    sSanitationPreMult(R, 2) = DeclareVars.SANITATION(R, 2)
                End If
                ' Same smoothing for the HC category, with weights 0.2 and 0.8, so it reacts a
                ' little faster than category 2.
                If sSanitationPreMult(R, 3) <> 0 Then
                    If SanitationGR(R, 3) > -9999 Then
                        SanitationGR(R, 3) = AMAX(-0.1, Amin(0.1, 0.2 * (DeclareVars.SANITATION(R, 3) / sSanitationPreMult(R, 3) - 1) + 0.8 * SanitationGR(R, 3)))
                    Else
                        SanitationGR(R, 3) = AMAX(-0.1, Amin(0.1, 0.2 * (DeclareVars.SANITATION(R, 3) / sSanitationPreMult(R, 3) - 1)))
                    End If
                    DeclareVars.SANITATION(R, 3) = Amin(100, AMAX(1, sSanitationPreMult(R, 3) * (1 + SanitationGR(R, 3))))
                    sSanitationPreMult(R, 3) = DeclareVars.SANITATION(R, 3)
                End If
                sSanitationBF(R, 3) = SANITATIONBF(R, 3)
                SANITATIONBF(R, 3) = DeclareVars.SANITATION(R, 3)

                ' Multipliers are applied after the BF values are stored, so BF shares never
                ' include them.
                DeclareVars.SANITATION(R, 1) = DeclareVars.SANITATION(R, 1) * DeclareVars.sanitationm(R, 1)
                DeclareVars.SANITATION(R, 2) = DeclareVars.SANITATION(R, 2) * DeclareVars.sanitationm(R, 2)
                DeclareVars.SANITATION(R, 3) = DeclareVars.SANITATION(R, 3) * DeclareVars.sanitationm(R, 3)
                NickFunc = DeclareVars.SANITATION(R, 1) + DeclareVars.SANITATION(R, 2) + DeclareVars.SANITATION(R, 3)
                ' If the multipliers zero out every category, the first category with a positive
                ' multiplier is set to 1 so the renormalisation below has a non-zero divisor. With
                ' no positive multiplier the routine logs a message and returns.
                If NickFunc = 0 Then
                    Select Case True
                        Case DeclareVars.sanitationm(R, 1) > 0
                            DeclareVars.SANITATION(R, 1) = 1
                            NickFunc = 1
                        Case DeclareVars.sanitationm(R, 2) > 0
                            DeclareVars.SANITATION(R, 2) = 1
                            NickFunc = 1
                        Case DeclareVars.sanitationm(R, 3) > 0
                            DeclareVars.SANITATION(R, 3) = 1
                            NickFunc = 1
                    End Select
                    If NickFunc = 0 Then
                        Debug.WriteLine("At least one of the sanitation multipliers has to be non-zero for " & GRPS(1, R) & "-Water and Sanitation")
                        Return
                    End If
                End If
                ' Ratchets: a multiplier of at least 1 on HC keeps that share from falling below
                ' last year's pre-budget value, and a multiplier of at most 1 on no access keeps
                ' that share from rising above it. The sum is recomputed after each change.
                If DeclareVars.sanitationm(R, 3) >= 1 Then
                    DeclareVars.SANITATION(R, 3) = AMAX(sPreBudSanitation(R, 3), DeclareVars.SANITATION(R, 3))
                    NickFunc = DeclareVars.SANITATION(R, 1) + DeclareVars.SANITATION(R, 2) + DeclareVars.SANITATION(R, 3)
                End If
                If DeclareVars.sanitationm(R, 1) <= 1 Then
                    DeclareVars.SANITATION(R, 1) = Amin(sPreBudSanitation(R, 1), DeclareVars.SANITATION(R, 1))
                    NickFunc = DeclareVars.SANITATION(R, 1) + DeclareVars.SANITATION(R, 2) + DeclareVars.SANITATION(R, 3)
                End If

                ' Rescales the three categories to total 100. Example: 30, 20 and 60 (sum 110)
                ' become 27.27, 18.18 and 54.55.
                DeclareVars.SANITATION(R, 1) = DeclareVars.SANITATION(R, 1) / NickFunc * 100
                DeclareVars.SANITATION(R, 2) = DeclareVars.SANITATION(R, 2) / NickFunc * 100
                DeclareVars.SANITATION(R, 3) = DeclareVars.SANITATION(R, 3) / NickFunc * 100


                ' The BF shares get the same zero-sum guard and rescaling, but no ratchets or
                ' targets.
                NickFunc = SANITATIONBF(R, 1) + SANITATIONBF(R, 2) + SANITATIONBF(R, 3)
                If NickFunc = 0 Then
                    Select Case True
                        Case DeclareVars.sanitationm(R, 1) > 0
                            SANITATIONBF(R, 1) = 1
                            NickFunc = 1
                        Case DeclareVars.sanitationm(R, 2) > 0
                            SANITATIONBF(R, 2) = 1
                            NickFunc = 1
                        Case DeclareVars.sanitationm(R, 3) > 0
                            SANITATIONBF(R, 3) = 1
                            NickFunc = 1
                    End Select
                    If NickFunc = 0 Then
                        Debug.WriteLine("At least one of the sanitation multipliers has to be non-zero for " & GRPS(1, R) & "-Water and Sanitation")
                        Return
                    End If
                End If
                SANITATIONBF(R, 1) = SANITATIONBF(R, 1) / NickFunc * 100
                SANITATIONBF(R, 2) = SANITATIONBF(R, 2) / NickFunc * 100
                SANITATIONBF(R, 3) = SANITATIONBF(R, 3) / NickFunc * 100

                If DeclareVars.sanitationtrgtyr(R) > 0 Then
                    ' Linear target path from the initial HH share iSanitationHH(R) to
                    ' sanitationtrgtval(R). Elapsed years are IY-1, capped at sanitationtrgtyr(R),
                    ' and the path is capped at 100. Example: initial 40, target 80 over 10 years,
                    ' IY=6 gives 40 + 5×40/10 = 60.
                    SANITTargValue = Amin(100.0#, iSanitationHH(R) + (Amin(CSng(DeclareVars.sanitationtrgtyr(R)), CSng(IY - 1)) * (DeclareVars.sanitationtrgtval(R) - iSanitationHH(R)) / DeclareVars.sanitationtrgtyr(R)))
                    SANITCity = DeclareVars.SANITATION(R, 3)
                    ' The target only raises HC. Any gain is taken from categories 1 and 2 in
                    ' proportion to their sizes, so the total stays 100.
                    DeclareVars.SANITATION(R, 3) = AMAX(SANITCity, SANITTargValue)
                    SANITRuralTemp = DeclareVars.SANITATION(R, 3) - SANITCity
                    If SANITRuralTemp > 0 Then 'Move population to improved sanit.
                        SafeWATTemp1 = DeclareVars.SANITATION(R, 1) + DeclareVars.SANITATION(R, 2)
                        DeclareVars.SANITATION(R, 1) = DeclareVars.SANITATION(R, 1) - (SANITRuralTemp * DeclareVars.SANITATION(R, 1) / SafeWATTemp1)
                        DeclareVars.SANITATION(R, 2) = DeclareVars.SANITATION(R, 2) - (SANITRuralTemp * DeclareVars.SANITATION(R, 2) / SafeWATTemp1)
                    End If
                End If

                ' Measures how far last year's final HC share SSANITATION(R,3) ended above the
                ' pre-budget value this routine stored last year. It must be read before
                ' sPreBudSanitation is overwritten on the next lines.
                SANITStretch = AMAX(0, SSANITATION(R, 3) - sPreBudSanitation(R, 3))
                For ind = 1 To 3
                    ' Stores this year's pre-budget shares, before the carried-over uplift is
                    ' added. The ratchets and the stretch next year compare against these.
                    sPreBudSanitation(R, ind) = DeclareVars.SANITATION(R, ind)
                Next ind
                ''Exponentially converge to open defecation''Shift up
                DeclareVars.SANITATION(R, 3) = Amin(100.0#, DeclareVars.SANITATION(R, 3) + SANITStretch)
                ' Shrinks categories 1 and 2 in proportion so that all three again sum to 100.
                ' Example: HC 70 leaves 30, so values 20 and 20 become 15 and 15.
                WatSafeCity = 100 - (DeclareVars.SANITATION(R, 3))
                WatSafeRuralTemp = DeclareVars.SANITATION(R, 1) + DeclareVars.SANITATION(R, 2)
                If WatSafeRuralTemp > 0 Then
                    DeclareVars.SANITATION(R, 1) = Amin(100.0#, AMAX(0.0#, DeclareVars.SANITATION(R, 1) * WatSafeCity / WatSafeRuralTemp))
                    DeclareVars.SANITATION(R, 2) = Amin(100.0#, AMAX(0.0#, DeclareVars.SANITATION(R, 2) * WatSafeCity / WatSafeRuralTemp))
                End If

            Else
                ' With the hold switch on, last year's shares are kept unchanged.
                For Index = 1 To 3
                    DeclareVars.SANITATION(R, Index) = SSANITATION(R, Index)
                Next Index
            End If


            ' Exogenous values override a category only when they are above -100. Any value of
            ' -100 or below leaves the computed share in place.
            If DeclareVars.sanitationexovals(R, 1) > -100 Then DeclareVars.SANITATION(R, 1) = DeclareVars.sanitationexovals(R, 1)
            If DeclareVars.sanitationexovals(R, 2) > -100 Then DeclareVars.SANITATION(R, 2) = DeclareVars.sanitationexovals(R, 2)
            If DeclareVars.sanitationexovals(R, 3) > -100 Then DeclareVars.SANITATION(R, 3) = DeclareVars.sanitationexovals(R, 3)
            If DeclareVars.ifsexomodelid > 0 Then
                ReplaceVarWithExogenousForecastxReg("SANITATION", "Improved", "", CStr(CShort(FirstYear + IY) - 1), R, context, False, 0, -5)
            End If

            ' A second, two-driver model fills SANITATION2 separately. Only the sign of each shift
            ' decides whether it converges away or stays constant.
            If DeclareVars.hlwatsansw > 0 Then
                NickFunc = 0
                AnalFunc("Percent of People with No Access to Sanitation", {sGDPPCP(R), SEDYRSAG25(R, 3)},
                 NickFunc, {"GDPPCP", "Educ25"}, context)
                sanitdenom = Math.Exp(CDbl(NickFunc))
                AnalFunc("Percent of People with Access to Improved Sanitation but no HC",
                         {sGDPPCP(R), SEDYRSAG25(R, 3)}, NickFunc, {"GDPPCP", "Educ25"}, context)
                sanitbasenum = Math.Exp(CDbl(NickFunc))
                NickFunc = CSng(sanitdenom / (1.0# + sanitdenom + sanitbasenum) * 100.0#)

                ' On no access, a positive shift converges toward 0 while a zero or negative shift
                ' is kept in full. HC below uses the opposite sign rule.
                If SANITATIONShift2(R, 1) > 0 Then
                    SANITATION2(R, 1) = NickFunc + ConvergeOverTime(SANITATIONShift2(R, 1), 0, watsanconv)
                Else
                    SANITATION2(R, 1) = NickFunc + SANITATIONShift2(R, 1)
                End If
                SANITATION2(R, 1) = AMAX(Amin(SANITATION2(R, 1), 100), 0)
                NickFunc = CSng(sanitbasenum / (1.0# + sanitdenom + sanitbasenum) * 100.0#)

                If SANITATIONShift2(R, 2) > 0 Then
                    ' Category 2 shifts close over 20 when positive and over 50 otherwise.
                    SANITATION2(R, 2) = NickFunc + ConvergeOverTime(SANITATIONShift2(R, 2), 0, 20)
                Else
                    SANITATION2(R, 2) = NickFunc + ConvergeOverTime(SANITATIONShift2(R, 2), 0, 50)
                End If
                SANITATION2(R, 2) = AMAX(Amin(SANITATION2(R, 2), 100), 0)
                NickFunc = CSng(1.0# / (1.0# + sanitdenom + sanitbasenum) * 100.0#)

                If SANITATIONShift2(R, 3) < 0 Then
                    SANITATION2(R, 3) = NickFunc + ConvergeOverTime(SANITATIONShift2(R, 3), 0, watsanconv)
                Else
                    SANITATION2(R, 3) = NickFunc + SANITATIONShift2(R, 3)
                End If
                SANITATION2(R, 3) = AMAX(Amin(SANITATION2(R, 3), 100), 0)
                NickFunc = SANITATION2(R, 1) + SANITATION2(R, 2) + SANITATION2(R, 3)
                ' Rescales the SANITATION2 shares to 100. The sum is not guarded for zero here.
                SANITATION2(R, 1) = SANITATION2(R, 1) / NickFunc * 100
                SANITATION2(R, 2) = SANITATION2(R, 2) / NickFunc * 100
                SANITATION2(R, 3) = SANITATION2(R, 3) / NickFunc * 100
            End If

            ' Unit cost for HC sanitation depends on GDP per capita, with upper and lower bounds.
            ' The result lands in SANITATIONCOST(R) and is then scaled by the user multiplier.
            CalcInfraUnitCost(R, 10, 5, DeclareVars.sanitationcostupper, DeclareVars.sanitationcostlower, sGDPPCP(R), DeclareVars.SANITATIONCOST(R), True)
            DeclareVars.SANITATIONCOST(R) = DeclareVars.SANITATIONCOST(R) * DeclareVars.sanitationcostm(R)
            ' HC sanitation is costed per household: share × POP × 10 / HHSIZE for this year
            ' against the same quantity from last year's arrays. CalcInfraInvest fills new and
            ' maintenance spending in slot 9.
            wasteold = CDbl(DeclareVars.SANITATION(R, 3)) * (DeclareVars.POP(R) * 10.0F / DeclareVars.HHSIZE(R))
            temp2 = CDbl(SSANITATION(R, 3)) * sPOPTotal(R) * 10.0# / sHHSIZEWS(R)
            CalcInfraInvest(wasteold, temp2, DeppcntWS(9), DeclareVars.SANITATIONCOST(R), DeclareVars.INFRAINVESTNEW(R, 9), DeclareVars.INFRAINVESTMAINT(R, 9))

            CalcInfraUnitCost(R, 10, 5, DeclareVars.sanitationimpcostupper, DeclareVars.sanitationimpcostlower, sGDPPCP(R), DeclareVars.SANITATIONIMPCOST(R), True)
            DeclareVars.SANITATIONIMPCOST(R) = DeclareVars.SANITATIONIMPCOST(R) * DeclareVars.sanitationimpcostm(R)
            ' Improved sanitation without HC is costed per person, with no household divisor, into
            ' slot 10.
            wasteold = CDbl(DeclareVars.SANITATION(R, 2)) * (DeclareVars.POP(R) * 10.0F)
            temp2 = CDbl(SSANITATION(R, 2)) * sPOPTotal(R) * 10.0#
            CalcInfraInvest(wasteold, temp2, DeppcntWS(10), DeclareVars.SANITATIONIMPCOST(R), DeclareVars.INFRAINVESTNEW(R, 10), DeclareVars.INFRAINVESTMAINT(R, 10))
            ' Copies the spending into the BF slots first. When no target is active, the BF
            ' figures equal the actual ones.
            INFRAINVESTNEWBF(R, 9) = DeclareVars.INFRAINVESTNEW(R, 9)
            INFRAINVESTMAINTBF(R, 9) = DeclareVars.INFRAINVESTMAINT(R, 9)
            INFRAINVESTNEWBF(R, 10) = DeclareVars.INFRAINVESTNEW(R, 10)
            INFRAINVESTMAINTBF(R, 10) = DeclareVars.INFRAINVESTMAINT(R, 10)
            ' With a linear or standard-error target active, BF spending is recomputed from the BF
            ' shares. The gap between the two sets is then the extra spending the targets require.
            If DeclareVars.sanitationtrgtyr(R) > 0 Or DeclareVars.sanitnoconsetar(R) > 0 Then
                wasteold = CDbl(SANITATIONBF(R, 3)) * (DeclareVars.POP(R) * 10.0F / DeclareVars.HHSIZE(R))
                temp2 = CDbl(SSANITATION(R, 3)) * sPOPTotal(R) * 10.0# / sHHSIZEWS(R)
                CalcInfraInvest(wasteold, temp2, DeppcntWS(9), DeclareVars.SANITATIONCOST(R), INFRAINVESTNEWBF(R, 9), INFRAINVESTMAINTBF(R, 9))
                wasteold = CDbl(SANITATIONBF(R, 2)) * (DeclareVars.POP(R) * 10.0F)
                temp2 = CDbl(SSANITATION(R, 2)) * sPOPTotal(R) * 10.0#
                CalcInfraInvest(wasteold, temp2, DeppcntWS(10), DeclareVars.SANITATIONIMPCOST(R), INFRAINVESTNEWBF(R, 10), INFRAINVESTMAINTBF(R, 10))
            End If


            '***************************************************
            '************WATER SAFE*****************************
            '***************************************************
            If DeclareVars.watsafhldsw = 0 Then
                NickFunc = 0
                ' The full water model adds the rural share as a first driver. Its three
                ' categories are no access, improved without HC, and HC (which the exogenous step
                ' below calls Piped).
                AnalFunc("Percent of People with No Access to Clean Water Full Model",
                         {SANIT0LT50, CalcWTP2ClusterA, sGDPPCP(R), SEDYRSAG25(R, 3), CalcWTP2Cluster}, NickFunc, {"PopRural%", "GovtHl%GDP", "GDPPCP", "Educ25", "INCOMELT1"}, context)
                sanitdenom = Math.Exp(CDbl(NickFunc))
                AnalFunc("Percent of People with Improved Access to Clean Water but No HC Full Model",
                         {SANIT0LT50, CalcWTP2ClusterA, sGDPPCP(R), SEDYRSAG25(R, 3), CalcWTP2Cluster}, NickFunc, {"PopRural%", "GovtHl%GDP", "GDPPCP", "Educ25", "INCOMELT1"}, context)
                sanitbasenum = Math.Exp(CDbl(NickFunc))
                NickFunc = CSng(sanitdenom / (1.0# + sanitdenom + sanitbasenum) * 100.0#)

                'Converge to watsafe over time
                preconverge = 0
                preconverge = ConvergeOverTime(WATSAFEShift(R, 1), 0, watsanconv)
                GoForLength = 0
                If DeclareVars.watsafenoconsetar(R) <> 0 Then
                    GoForLength = 6
                    ' Same target mechanism as sanitation, but with a GoForLength of 6 instead of
                    ' 10.
                    DYFRAC = StdErrorAdditiveShift(GoForLength, NickFunc, preconverge, WATSAFEShift(R, 1), DeclareVars.watsafenoconsetar(R), CInt(FirstYear + DeclareVars.watsafenoconseyrtar(R)), CShort(FirstYear + IY) - 1, FirstYear, -9999)
                Else
                    DYFRAC = 0
                End If
                DeclareVars.WATSAFE(R, 1) = NickFunc + preconverge + DYFRAC
                DeclareVars.WATSAFE(R, 1) = AMAX(Amin(DeclareVars.WATSAFE(R, 1), 100), 0)
                sWatSafeBF(R, 1) = WatSafeBF(R, 1)
                WatSafeBF(R, 1) = AMAX(Amin(NickFunc + preconverge, 100), 0)
                NickFunc = CSng(sanitbasenum / (1.0# + sanitdenom + sanitbasenum) * 100.0#)

                ' A negative category 2 shift always closes over 30 here. There is no second test
                ' like the one sanitation uses.
                If WATSAFEShift(R, 2) < 0 Then
                    DeclareVars.WATSAFE(R, 2) = NickFunc + ConvergeOverTime(WATSAFEShift(R, 2), 0, 30)
                Else
                    DeclareVars.WATSAFE(R, 2) = NickFunc + ConvergeOverTime(WATSAFEShift(R, 2), 0, watsanconv)
                End If
                DeclareVars.WATSAFE(R, 2) = AMAX(Amin(DeclareVars.WATSAFE(R, 2), 100), 0)
                sWatSafeBF(R, 2) = WatSafeBF(R, 2)
                WatSafeBF(R, 2) = DeclareVars.WATSAFE(R, 2)
                NickFunc = CSng(1.0# / (1.0# + sanitdenom + sanitbasenum) * 100.0#)

                DeclareVars.WATSAFE(R, 3) = NickFunc + ConvergeOverTime(WATSAFEShift(R, 3), 0, watsanconv)
                DeclareVars.WATSAFE(R, 3) = AMAX(Amin(DeclareVars.WATSAFE(R, 3), 100), 0)

                ' Growth smoothing identical to sanitation: 0.15/0.85 weights for category 2 and
                ' 0.2/0.8 for category 3, rates clamped to plus or minus 10%, values kept in
                ' 1..100.
                If sWATSAFEPreMult(R, 2) <> 0 Then
                    If WatSafeGR(R, 2) > -9999 Then
                        WatSafeGR(R, 2) = AMAX(-0.1, Amin(0.1, 0.15 * (DeclareVars.WATSAFE(R, 2) / sWATSAFEPreMult(R, 2) - 1) + 0.85 * WatSafeGR(R, 2)))
                    Else
                        WatSafeGR(R, 2) = AMAX(-0.1, Amin(0.1, 0.15 * (DeclareVars.WATSAFE(R, 2) / sWATSAFEPreMult(R, 2) - 1)))
                    End If
                    DeclareVars.WATSAFE(R, 2) = Amin(100, AMAX(1, sWATSAFEPreMult(R, 2) * (1 + WatSafeGR(R, 2))))
                    sWATSAFEPreMult(R, 2) = DeclareVars.WATSAFE(R, 2)
                End If
                If sWATSAFEPreMult(R, 3) <> 0 Then
                    If WatSafeGR(R, 3) > -9999 Then
                        WatSafeGR(R, 3) = AMAX(-0.1, Amin(0.1, 0.2 * (DeclareVars.WATSAFE(R, 3) / sWATSAFEPreMult(R, 3) - 1) + 0.8 * WatSafeGR(R, 3)))
                    Else
                        WatSafeGR(R, 3) = AMAX(-0.1, Amin(0.1, 0.2 * (DeclareVars.WATSAFE(R, 3) / sWATSAFEPreMult(R, 3) - 1)))
                    End If
                    DeclareVars.WATSAFE(R, 3) = Amin(100, AMAX(1, sWATSAFEPreMult(R, 3) * (1 + WatSafeGR(R, 3))))
                    sWATSAFEPreMult(R, 3) = DeclareVars.WATSAFE(R, 3)
                End If
                sWatSafeBF(R, 3) = WatSafeBF(R, 3)
                WatSafeBF(R, 3) = DeclareVars.WATSAFE(R, 3)

                DeclareVars.WATSAFE(R, 1) = DeclareVars.WATSAFE(R, 1) * DeclareVars.watsafem(R, 1)
                DeclareVars.WATSAFE(R, 2) = DeclareVars.WATSAFE(R, 2) * DeclareVars.watsafem(R, 2)
                DeclareVars.WATSAFE(R, 3) = DeclareVars.WATSAFE(R, 3) * DeclareVars.watsafem(R, 3)
                NickFunc = DeclareVars.WATSAFE(R, 1) + DeclareVars.WATSAFE(R, 2) + DeclareVars.WATSAFE(R, 3)
                If NickFunc = 0 Then
                    Select Case True
                        Case DeclareVars.watsafem(R, 1) > 0
                            DeclareVars.WATSAFE(R, 1) = 1
                            NickFunc = 1
                        Case DeclareVars.watsafem(R, 2) > 0
                            DeclareVars.WATSAFE(R, 2) = 1
                            NickFunc = 1
                        Case DeclareVars.watsafem(R, 3) > 0
                            DeclareVars.WATSAFE(R, 3) = 1
                            NickFunc = 1
                    End Select
                    If NickFunc = 0 Then
                        Debug.WriteLine("At least one of the safe water multipliers has to be non-zero for " & GRPS(1, R) & "-Water and Sanitation")
                        Return
                    End If
                End If
                ' Same ratchets as sanitation: HC cannot fall and no access cannot rise against
                ' last year's pre-budget values when their multipliers allow it.
                If DeclareVars.watsafem(R, 3) >= 1 Then
                    DeclareVars.WATSAFE(R, 3) = AMAX(sPreBudWATSAFE(R, 3), DeclareVars.WATSAFE(R, 3))
                    NickFunc = DeclareVars.WATSAFE(R, 1) + DeclareVars.WATSAFE(R, 2) + DeclareVars.WATSAFE(R, 3)
                End If
                If DeclareVars.watsafem(R, 1) <= 1 Then
                    DeclareVars.WATSAFE(R, 1) = Amin(sPreBudWATSAFE(R, 1), DeclareVars.WATSAFE(R, 1))
                    NickFunc = DeclareVars.WATSAFE(R, 1) + DeclareVars.WATSAFE(R, 2) + DeclareVars.WATSAFE(R, 3)
                End If
                DeclareVars.WATSAFE(R, 1) = DeclareVars.WATSAFE(R, 1) / NickFunc * 100
                DeclareVars.WATSAFE(R, 2) = DeclareVars.WATSAFE(R, 2) / NickFunc * 100
                DeclareVars.WATSAFE(R, 3) = DeclareVars.WATSAFE(R, 3) / NickFunc * 100
                NickFunc = WatSafeBF(R, 1) + WatSafeBF(R, 2) + WatSafeBF(R, 3)
                If NickFunc = 0 Then
                    Select Case True
                        Case DeclareVars.watsafem(R, 1) > 0
                            WatSafeBF(R, 1) = 1
                            NickFunc = 1
                        Case DeclareVars.watsafem(R, 2) > 0
                            WatSafeBF(R, 2) = 1
                            NickFunc = 1
                        Case DeclareVars.watsafem(R, 3) > 0
                            WatSafeBF(R, 3) = 1
                            NickFunc = 1
                    End Select
                    If NickFunc = 0 Then
                        Debug.WriteLine("At least one of the safe water multipliers has to be non-zero for " & GRPS(1, R) & "-Water and Sanitation")
                        Return
                    End If
                End If
                WatSafeBF(R, 1) = WatSafeBF(R, 1) / NickFunc * 100
                WatSafeBF(R, 2) = WatSafeBF(R, 2) / NickFunc * 100
                WatSafeBF(R, 3) = WatSafeBF(R, 3) / NickFunc * 100
                If DeclareVars.watsafetrgtyr(R) > 0 Then
                    Dim CalcWATSAFETargValue As Single
                    Dim CalcWATSAFERuralTemp As Single
                    Dim CalcWATSAFECity As Single
                    ' Unlike sanitation, the water target is a path for the no-access share,
                    ' running from iWatSafeNone(R) toward watsafetrgtval(R). It only lowers
                    ' category 1.
                    CalcWATSAFETargValue = iWatSafeNone(R) + (Amin(CSng(DeclareVars.watsafetrgtyr(R)), CSng(IY - 1)) * (DeclareVars.watsafetrgtval(R) - iWatSafeNone(R)) / DeclareVars.watsafetrgtyr(R))
                    CalcWATSAFECity = DeclareVars.WATSAFE(R, 1)
                    DeclareVars.WATSAFE(R, 1) = Amin(CalcWATSAFECity, CalcWATSAFETargValue)
                    CalcWATSAFERuralTemp = CalcWATSAFECity - DeclareVars.WATSAFE(R, 1)
                    ' The share removed from no access is added to categories 2 and 3 in
                    ' proportion to their sizes, so the total stays 100.
                    If CalcWATSAFERuralTemp > 0 Then 'Move population to safe water
                        Dim WATSAFETempUnsafe As Single
                        WATSAFETempUnsafe = DeclareVars.WATSAFE(R, 2) + DeclareVars.WATSAFE(R, 3)
                        DeclareVars.WATSAFE(R, 2) = DeclareVars.WATSAFE(R, 2) + (CalcWATSAFERuralTemp * DeclareVars.WATSAFE(R, 2) / WATSAFETempUnsafe)
                        DeclareVars.WATSAFE(R, 3) = DeclareVars.WATSAFE(R, 3) + (CalcWATSAFERuralTemp * DeclareVars.WATSAFE(R, 3) / WATSAFETempUnsafe)
                    End If
                End If
                Dim CalcWATSAFEWatSafeCity As Single
                Dim CalcWATSAFEWatSafeRuralTemp As Single
                ' The variable name is reused. Here it first holds last year's HC uplift above the
                ' stored pre-budget value, and after the HC update it holds the room left for
                ' categories 1 and 2.
                CalcWATSAFEWatSafeCity = Amax(0.0#, SWATSAFE(R, 3) - sPreBudWATSAFE(R, 3))
                For ind = 1 To 3
                    sPreBudWATSAFE(R, ind) = DeclareVars.WATSAFE(R, ind)
                Next ind
                ''Exponentially converge to open defecation''Shift up
                DeclareVars.WATSAFE(R, 3) = Amin(100.0#, DeclareVars.WATSAFE(R, 3) + CalcWATSAFEWatSafeCity)
                CalcWATSAFEWatSafeCity = 100 - (DeclareVars.WATSAFE(R, 3))
                CalcWATSAFEWatSafeRuralTemp = DeclareVars.WATSAFE(R, 1) + DeclareVars.WATSAFE(R, 2)
                If CalcWATSAFEWatSafeRuralTemp > 0 Then
                    DeclareVars.WATSAFE(R, 1) = Amin(100.0#, Amax(0.0#, DeclareVars.WATSAFE(R, 1) * CalcWATSAFEWatSafeCity / CalcWATSAFEWatSafeRuralTemp))
                    DeclareVars.WATSAFE(R, 2) = Amin(100.0#, Amax(0.0#, DeclareVars.WATSAFE(R, 2) * CalcWATSAFEWatSafeCity / CalcWATSAFEWatSafeRuralTemp))
                End If
            Else
                For Index = 1 To 3
                    DeclareVars.WATSAFE(R, Index) = SWATSAFE(R, Index)
                Next Index
            End If

            ' Exogenous water values override a category only when they are above -100.
            If DeclareVars.watsafeexovals(R, 1) > -100 Then DeclareVars.WATSAFE(R, 1) = DeclareVars.watsafeexovals(R, 1)
            If DeclareVars.watsafeexovals(R, 2) > -100 Then DeclareVars.WATSAFE(R, 2) = DeclareVars.watsafeexovals(R, 2)
            If DeclareVars.watsafeexovals(R, 3) > -100 Then DeclareVars.WATSAFE(R, 3) = DeclareVars.watsafeexovals(R, 3)
            If DeclareVars.ifsexomodelid > 0 Then
                ReplaceVarWithExogenousForecastxReg("WATSAFE", "Piped", "", CStr(CShort(FirstYear + IY) - 1), R, context, False, 0, -5)
            End If

            If DeclareVars.hlwatsansw > 0 Then
                NickFunc = 0
                AnalFunc("Percent of People with No Access to Clean Water", {sGDPPCP(R), SEDYRSAG25(R, 3)},
                 NickFunc, {"GDPPCP", "Educ25"}, context)
                sanitdenom = Math.Exp(CDbl(NickFunc))
                AnalFunc("Percent of People with Improved Access to Clean Water but No HC",
                         {sGDPPCP(R), SEDYRSAG25(R, 3)}, NickFunc, {"GDPPCP", "Educ25"}, context)
                sanitbasenum = Math.Exp(CDbl(NickFunc))
                NickFunc = CSng(sanitdenom / (1.0# + sanitdenom + sanitbasenum) * 100.0#)

                ' WATSAFE2 uses the same sign rules and convergence periods as SANITATION2.
                If WATSAFEShift2(R, 1) > 0 Then
                    WATSAFE2(R, 1) = NickFunc + ConvergeOverTime(WATSAFEShift2(R, 1), 0, watsanconv)
                Else
                    WATSAFE2(R, 1) = NickFunc + WATSAFEShift2(R, 1)
                End If
                WATSAFE2(R, 1) = AMAX(Amin(WATSAFE2(R, 1), 100), 0)
                NickFunc = CSng(sanitbasenum / (1.0# + sanitdenom + sanitbasenum) * 100.0#)

                If WATSAFEShift2(R, 2) > 0 Then
                    WATSAFE2(R, 2) = NickFunc + ConvergeOverTime(WATSAFEShift2(R, 2), 0, 20)
                Else
                    WATSAFE2(R, 2) = NickFunc + ConvergeOverTime(WATSAFEShift2(R, 2), 0, 50)
                End If
                WATSAFE2(R, 2) = AMAX(Amin(WATSAFE2(R, 2), 100), 0)
                NickFunc = CSng(1.0# / (1.0# + sanitdenom + sanitbasenum) * 100.0#)

                If WATSAFEShift2(R, 3) < 0 Then
                    WATSAFE2(R, 3) = NickFunc + ConvergeOverTime(WATSAFEShift2(R, 3), 0, watsanconv)
                Else
                    WATSAFE2(R, 3) = NickFunc + WATSAFEShift2(R, 3)
                End If
                WATSAFE2(R, 3) = AMAX(Amin(WATSAFE2(R, 3), 100), 0)
                NickFunc = WATSAFE2(R, 1) + WATSAFE2(R, 2) + WATSAFE2(R, 3)
                WATSAFE2(R, 1) = WATSAFE2(R, 1) / NickFunc * 100
                WATSAFE2(R, 2) = WATSAFE2(R, 2) / NickFunc * 100
                WATSAFE2(R, 3) = WATSAFE2(R, 3) / NickFunc * 100
            End If

            ' Water investment mirrors sanitation: HC is costed per household into slot 7, and
            ' improved without HC is costed per person into slot 8.
            CalcInfraUnitCost(R, 10, 5, DeclareVars.watsafecostupper, DeclareVars.watsafecostlower, sGDPPCP(R), DeclareVars.WATSAFECOST(R), True)
            DeclareVars.WATSAFECOST(R) = DeclareVars.WATSAFECOST(R) * DeclareVars.watsafecostm(R)
            wasteold = CDbl(DeclareVars.WATSAFE(R, 3)) * (DeclareVars.POP(R) * 10.0F / DeclareVars.HHSIZE(R))
            temp2 = CDbl(SWATSAFE(R, 3)) * sPOPTotal(R) * 10.0# / sHHSIZEWS(R)
            CalcInfraInvest(wasteold, temp2, DeppcntWS(7), DeclareVars.WATSAFECOST(R), DeclareVars.INFRAINVESTNEW(R, 7), DeclareVars.INFRAINVESTMAINT(R, 7))

            CalcInfraUnitCost(R, 10, 5, DeclareVars.watsafeimpcostupper, DeclareVars.watsafeimpcostlower, sGDPPCP(R), DeclareVars.WATSAFEIMPCOST(R), True)
            DeclareVars.WATSAFEIMPCOST(R) = DeclareVars.WATSAFEIMPCOST(R) * DeclareVars.watsafeimpcostm(R)
            wasteold = CDbl(DeclareVars.WATSAFE(R, 2)) * (DeclareVars.POP(R) * 10.0F)
            temp2 = CDbl(SWATSAFE(R, 2)) * sPOPTotal(R) * 10.0#
            CalcInfraInvest(wasteold, temp2, DeppcntWS(8), DeclareVars.WATSAFEIMPCOST(R), DeclareVars.INFRAINVESTNEW(R, 8), DeclareVars.INFRAINVESTMAINT(R, 8))
            INFRAINVESTNEWBF(R, 7) = DeclareVars.INFRAINVESTNEW(R, 7)
            INFRAINVESTMAINTBF(R, 7) = DeclareVars.INFRAINVESTMAINT(R, 7)
            INFRAINVESTNEWBF(R, 8) = DeclareVars.INFRAINVESTNEW(R, 8)
            INFRAINVESTMAINTBF(R, 8) = DeclareVars.INFRAINVESTMAINT(R, 8)
            ' BF water spending is recomputed only when a linear or standard-error water target is
            ' active.
            If DeclareVars.watsafetrgtyr(R) > 0 Or DeclareVars.watsafenoconsetar(R) > 0 Then
                wasteold = CDbl(WatSafeBF(R, 3)) * (DeclareVars.POP(R) * 10.0F / DeclareVars.HHSIZE(R))
                temp2 = CDbl(SWATSAFE(R, 3)) * sPOPTotal(R) * 10.0# / sHHSIZEWS(R)
                CalcInfraInvest(wasteold, temp2, DeppcntWS(7), DeclareVars.WATSAFECOST(R), INFRAINVESTNEWBF(R, 7), INFRAINVESTMAINTBF(R, 7))
                wasteold = CDbl(WatSafeBF(R, 2)) * (DeclareVars.POP(R) * 10.0F)
                temp2 = CDbl(SWATSAFE(R, 2)) * sPOPTotal(R) * 10.0#
                CalcInfraInvest(wasteold, temp2, DeppcntWS(8), DeclareVars.WATSAFEIMPCOST(R), INFRAINVESTNEWBF(R, 8), INFRAINVESTMAINTBF(R, 8))
            End If


            'WATWASTE

            sanitnocebasenum = 100 * SPOPURBAN(R) / sPOPTotal(R)
            ' Logistic share of last year's HC sanitation expected to have wastewater collection.
            ' It rises with current GDP per capita and with the urban percent just stored in
            ' sanitnocebasenum.
            sanitnocebasenum = SSANITATION(R, 3) / (1 + Math.Exp(2.339779 - 0.042719 * DeclareVars.GDPPCP(R) -
                            0.041923 * sanitnocebasenum))
            Prediction = CSng(sanitnocebasenum)
            sanitimpbasenom = 100 * sPopUrban1(R) / sPopTotal1(R)
            ' The same curve evaluated on the earlier-period inputs, including sGDPPCP before it
            ' is updated at the end of the loop. The two predictions give a year-on-year change.
            sanitnocebasenum = sssanitation(R, 3) / (1 + Math.Exp(2.339779 - 0.042719 * sGDPPCP(R) -
                    0.041923 * sanitimpbasenom))
            Prediction1 = CSng(sanitnocebasenum)
            Dim changefinaldem As Single = 0
            If Prediction > Prediction1 Then
                ' The relative change in the prediction is capped at 0.3. When the prediction does
                ' not rise, a tiny positive rate is used instead, so no decline comes from this
                ' term.
                changefinaldem = Amin(0.3, (Prediction - Prediction1) / AMAX(0.001, Prediction1))
            Else
                changefinaldem = 0.000005
            End If
            Dim wastedempercent As Single = 0

            If Prediction > PreMultWATWASTE(R) Then
                Dim change As Double = (Prediction / AMAX(PreMultWATWASTE(R), 0.001))
                ' Annualises the gap between the prediction and last year's pre-multiplier value.
                ' The horizon is the value rounded up to the next multiple of 5 and limited to
                ' 1..40 years. Example: previous 12 and prediction 15 give a horizon of 15 and a
                ' rate of 1.25^(1/15)-1 ≈ 0.015.
                Dim divider As Double = AMAX(1.0#, Amin(40.0#, (Math.Floor(PreMultWATWASTE(R) / 5) + 1) * 5))
                wastedempercent = Amin(0.3, change ^ (1 / divider) - 1)
            Else
                wastedempercent = 0.000005
            End If

            ' Once a growth rate exists, it is blended as 80% of the old rate, 5% of the change in
            ' the prediction and 15% of the gap-closing rate. On the first pass, the prediction
            ' plus a converging shift sets the level and the implied rate.
            If WATWASTEGR(R) IsNot Nothing Then
                WATWASTEGR(R) = CSng(WATWASTEGR(R) * 0.8 + 0.05 * changefinaldem + 0.15 * wastedempercent)
                DeclareVars.WATWASTE(R) = PreMultWATWASTE(R) * (1 + WATWASTEGR(R))
            Else
                If WatWasteColShift(R) < 0 Then
                    DeclareVars.WATWASTE(R) = Prediction +
                        ConvergeOverTime(WatWasteColShift(R), 0, 25)
                Else
                    DeclareVars.WATWASTE(R) = Prediction +
                        ConvergeOverTime(WatWasteColShift(R), 0, 250)
                End If
                WATWASTEGR(R) = CSng(DeclareVars.WATWASTE(R) / sWATWASTE(R) - 1)
            End If

            ' The pre-multiplier level is stored capped by the HC sanitation share. It is capped
            ' again after the multiplier, so collection never exceeds HC sanitation.
            PreMultWATWASTE(R) = Amin(DeclareVars.SANITATION(R, 3), DeclareVars.WATWASTE(R))
            DeclareVars.WATWASTE(R) = DeclareVars.WATWASTE(R) * DeclareVars.watwastem(R)
            DeclareVars.WATWASTE(R) = Amin(DeclareVars.SANITATION(R, 3), DeclareVars.WATWASTE(R))

            'WATWASTETREAT
            Prediction = 100 / (1 + Math.Exp(2.4821024086192 - 0.0382380937051429 * sGDPPCP(R) -
                0.0288342684215034 * DeclareVars.WATWASTE(R)))
            ' The treatment shift converges over 25 when negative and over 250 otherwise.
            changefinaldem = 0
            If WatWasteTreatShift(R) < 0 Then
                changefinaldem = ConvergeOverTime(WatWasteTreatShift(R), 0, 25)
            Else
                changefinaldem = ConvergeOverTime(WatWasteTreatShift(R), 0, 250)
            End If

            If DeclareVars.watwastetreatsetar(R) <> 0 Then
                GoForLength = 18.8 '12%error 3yrs out,  20% error 5 yrs out: .16*(3/5)^2.6=.077; 100(.2/(.05^3))^.38=18.8
                ' GoForLength 18.8 comes from the error figures noted in the comment above. The
                ' last argument is 100 here instead of -9999.
                DYFRAC = StdErrorAdditiveShift(GoForLength, Prediction, changefinaldem, WatWasteTreatShift(R), DeclareVars.watwastetreatsetar(R), CInt(FirstYear + DeclareVars.watwastetreatseyrtar(R)), CShort(FirstYear + IY) - 1, FirstYear, 100)
            Else
                DYFRAC = 0
            End If

            DeclareVars.WATWASTETREAT(R) = Prediction + changefinaldem + DYFRAC

            DeclareVars.WATWASTETREAT(R) = DeclareVars.WATWASTETREAT(R) * DeclareVars.watwastetreatm(R)
            ' A multiplier of at least 1 stops treatment from falling below last year's level.
            ' Treatment is then capped by collection.
            If DeclareVars.watwastetreatm(R) >= 1 Then
                DeclareVars.WATWASTETREAT(R) = AMAX(SWATWASTETREAT(R), DeclareVars.WATWASTETREAT(R))
            End If

            DeclareVars.WATWASTETREAT(R) = Amin(DeclareVars.WATWASTE(R), DeclareVars.WATWASTETREAT(R))
            ' Change in the number of people with treated wastewater: this year's share × POP /
            ' 100 minus last year's.
            Watwastretch = DeclareVars.WATWASTETREAT(R) * DeclareVars.POP(R) / 100.0F - CDbl(SWATWASTETREAT(R)) * sPOPTotal(R) / 100.0#
            CalcInfraUnitCost(R, 10, 5, DeclareVars.watwastetreatcostupper, DeclareVars.watwastetreatcostlower, sGDPPCP(R), DeclareVars.WATWASTETREATCOST(R), True)
            DeclareVars.WATWASTETREATCOST(R) = DeclareVars.WATWASTETREATCOST(R) * DeclareVars.watwastetreatcostm(R)

            ' Only growth in treated population is charged as new spending. Maintenance is charged
            ' on last year's treated population at the slot 11 depreciation rate.
            DeclareVars.INFRAINVESTNEW(R, 11) = AMAX(Watwastretch, 0.0F) * DeclareVars.WATWASTETREATCOST(R)
            DeclareVars.INFRAINVESTMAINT(R, 11) = CSng(CDbl(SWATWASTETREAT(R)) * sPOPTotal(R) * DeppcntWS(11) * DeclareVars.WATWASTETREATCOST(R) / 100.0#)
            INFRAINVESTNEWBF(R, 11) = DeclareVars.INFRAINVESTNEW(R, 11)
            INFRAINVESTMAINTBF(R, 11) = DeclareVars.INFRAINVESTMAINT(R, 11)

            ' Updates lagged GDP per capita only after every use in this region, so the next
            ' year's call sees this year's value.
            sGDPPCP(R) = DeclareVars.GDPPCP(R)

        Next R
        ' Proxy drivers are written only when both water switches are below 1, and only if no
        ' multiplier error caused an early return.
        If DeclareVars.watsafenewsw < 1 And DeclareVars.watsafefwdsw < 1 Then
            ' The lambdas run later on the buffer's consumer, so they get the year and copies of
            ' DeclareVars.SANITATION and DeclareVars.WATSAFE as they are when posted.
            If MultiThreading Then
            Dim sanCopy = DirectCast(DeclareVars.SANITATION.Clone(), Single(,)), watCopy = DirectCast(DeclareVars.WATSAFE.Clone(), Single(,)), proxYear = CShort(IY + FirstYear) - 1
            ifs_buffer.Post(Sub() ifsPopWorkDB.BulkInsertHLProxDrivers(sanCopy, NR, proxYear, "SANITATION", 3))
            ifs_buffer.Post(Sub() ifsPopWorkDB.BulkInsertHLProxDrivers(watCopy, NR, proxYear, "WATSAFE", 3))
            Else
                ' Without threading the insert runs immediately, so the live arrays can be passed
                ' without copying.
                ifsPopWorkDB.BulkInsertHLProxDrivers(DeclareVars.SANITATION, NR, CShort(IY + FirstYear) - 1, "SANITATION", 3)
                ifsPopWorkDB.BulkInsertHLProxDrivers(DeclareVars.WATSAFE, NR, CShort(IY + FirstYear) - 1, "WATSAFE", 3)
            End If
        End If
    End Sub

End Module
