' Advances the yearly ICT and infrastructure forecast for each region after the first year, and
' keeps running public-investment shares and electricity-access populations.
' IFsInfra1AllbutFirstYear sets ICT spending from a GDP-per-capita table and runs the mobile and
' fixed broadband forecasts. It then grows mobile broadband penetration per region, once for the
' scenario and, when a target is active, once more for a base forecast held in the BF arrays. Both
' passes read and write two-slot state arrays, where slot 1 holds last year's raw estimate and
' slot 2 last year's final value, so each call builds on the previous year's call.
' SubAllYearsForIFsInfra smooths public-investment shares and ends with computeICTBroadExp; the
' private functions compute a poverty percentage, road density and paved percentage from fitted
' formulas.
Imports ifs.Data
Imports Microsoft.VisualBasic

Partial Public Module Infrastructure

#Region "Module-level Variables"

#End Region

#Region "IFsInfra"

    Public Sub IFsInfra1AllbutFirstYear(context As IForecastContext)
        ' ReDim without Preserve resets the base-forecast investment arrays to zero on every call,
        ' with indices 0..NR and 0..NInfraType, so categories not written later stay zero.
        ReDim INFRAINVESTNEWBF(Commons.NR, Commons.NInfraType)
        ReDim INFRAINVESTMAINTBF(Commons.NR, Commons.NInfraType)
        ' Copies NR+1 elements, index 0 through NR, so every region's land area starts from the
        ' stored value.
        Array.Copy(sLANDAREA, LANDAREA, Commons.NR + 1)

        For R = 1 To Commons.NR
            Dim INSPEND As Single = 0

            ' Historic runs always use the 2005 table; otherwise the name is built from the base
            ' year and then resolved by getFunctionNameYrOrMstRct before lookup.
            If context.HistoricMode Then
                'make sure 149 coeff for historic mode
                TbName = "GDP/Capita (PPP 2000) Versus ICT Expenditures % GDP (2005) Linear"
                Commons.XYTABL(TbName, GDPPCP(R), INSPEND, context)
            Else
                TbName = "GDP/Capita (PPP 2000) Versus ICT Expenditures % GDP (" & CStr(Commons.BaseYear) & ") Linear"
                TbName = Commons.getFunctionNameYrOrMstRct(TbName, Commons.BaseYear, context)
                Commons.XYTABL(TbName, GDPPCP(R), INSPEND, context)
            End If

            ' The shift is added before the multiplier and the result is clamped to 0..100; for
            ' example table 4, shift 1, multiplier 1.5 gives 7.5, while table 80, shift 0,
            ' multiplier 1.5 gives 120, clamped to 100.
            ICTSPEND(R) = INSPEND + SPENDshift(R)
            ICTSPEND(R) = ICTSPEND(R) * ictspendm(R)
            ICTSPEND(R) = AMAX(Amin(ICTSPEND(R), 100), 0)
        Next


        ' Both forecasts run before the mobile broadband block and receive the freshly cleared BF
        ' investment arrays.
        ICTMobilForecast(SGOVREGQUAL, sGDPPCP, sPOPTotal, SMobil, ICTMobilGR, ICTMobilBF, sICTMobilBF, sMobilBF, ICTMobilGRBF, INFRAINVESTNEWBF, INFRAINVESTMAINTBF, Deppcnt(13), SICTMobil, context) 'Run maximum information before planning
        ICTFixedBBForecast(SGOVREGQUAL, sGDPPCP, sPOPTotal, SBroad, ICTBroadGR, ICTBroadBF, sICTBroadBF, sBroadBF, ICTBroadGRBF, INFRAINVESTNEWBF, INFRAINVESTMAINTBF, Deppcnt(14), SICTBroad, SSINFRATELE, SINFRATELE,
                           iICTBroad, ictbroadtrgtyr, ictbroadtrgtval, context) 'NEW Dec 05
        'OTHERWISE if BBs were prohibited through to 2000, these wouldn't be initialized here
        If context.HistoricMode AndAlso context.FirstYearHistory < 1990 Then
            ' For historic runs starting before 1990, mobile broadband penetration, growth, cost
            ' and investment column 15 are zeroed in both scenario and base forecast instead of
            ' being forecast.
            For R = 1 To Commons.NR
                ICTBROADMOBIL(R) = 0
                ICTBroadMobilGR(R) = 0
                ICTBROADMOBILCOST(R) = 0
                INFRAINVESTNEW(R, 15) = 0
                INFRAINVESTMAINT(R, 15) = 0
                ICTBroadMobilBF(R) = 0
                ICTBroadMobilGRBF(R) = 0
                INFRAINVESTNEWBF(R, 15) = 0
                INFRAINVESTMAINTBF(R, 15) = 0
            Next
        Else


            Dim s1 As Single = 0
            Dim BROADMOBILBASE As Single = 0
            Dim TOTINCTTERM As Single = 0
            Dim tempGRCalc As Single = 0
            Dim ICTGRCALC As Single = 0
            Dim correction As Single = 0
            Dim ICTGRWGHT As Single = 0
            Dim TOTINCTTERMBF As Single = 0
            Dim tempGRCalcBF As Single = 0
            Dim ICTGRCalcBF As Single = 0
            Dim correctionBF As Single = 0
            Dim ICTGRWGHTBF As Single = 0
            Dim BroadMobilShiftWgt As Single = 0
            For R = 1 To Commons.NR


                ' Fills s1, the function estimate used as this year's raw value below, and
                ' BROADMOBILBASE, which only feeds the standard-error shift.
                Commons.AnalFuncSE("ICT Broadband Mobile Access % of Population Rev 2010", New Single() {GDPPCP(R), SGOVREGQUAL(R)}, s1, BROADMOBILBASE, {"GDP2005PCPPP(MOSTRECENT)/ 1000 (Log)",
                        "GovernanceRegQual(MOSTRECENT)+ 2.5 (Linear)"}, context)

                'compute shift
                ' weight shift as a ramp - this allows a smooth return to the shift
                If BroadMOBILshift(R) > 0 Then
                    ' A positive shift is kept in full; a zero or negative one is passed through
                    ' ConvergeOverTime toward 0 with 100 as its last argument.
                    BroadMobilShiftWgt = BroadMOBILshift(R)
                Else
                    BroadMobilShiftWgt = Commons.ConvergeOverTime(BroadMOBILshift(R), 0, 100)
                End If

                ' The additive standard-error term applies only when setar is non-zero and no
                ' target year is set; the target-year path further down requires the opposite.
                If ictbroadmobilsetar(R) <> 0 And ictbroadmobiltrgtyr(R) = 0 Then

                    TOTINCTTERM = StdErrorAdditiveShift(BROADMOBILBASE, s1, BroadMobilShiftWgt,
                           BroadMOBILshift(R), ictbroadmobilsetar(R), FirstYear + ictbroadmobilseyrtar(R), FirstYear + IY - 1, FirstYear, -9999)
                Else : TOTINCTTERM = 0
                End If

                'extrapolate log-based predicted UNDER PLAN post 05 value
                'as ratio of actual to predicted 2005 value (correction)
                ICTBROADMOBIL(R) = s1 + BroadMobilShiftWgt + TOTINCTTERM
                ' The floor keeps the raw estimate positive before it is stored in slot 1.
                ICTBROADMOBIL(R) = AMAX(ICTBROADMOBIL(R), 0.0001)

                'reduces growth in PCP when past saturation point
                If s1 > SBroadMobil(R, 2) Then
                    ' When the estimate exceeds last year's value, its change is scaled down by
                    ' last/s1; for example raw 50, previous raw 40, last value 30, s1 48 gives
                    ' 10*30/48 = 6.25 instead of 10.
                    tempGRCalc = (ICTBROADMOBIL(R) - SBroadMobil(R, 1)) * SBroadMobil(R, 2) / Math.Abs(s1)
                Else
                    tempGRCalc = ICTBROADMOBIL(R) - SBroadMobil(R, 1)
                End If

                ' The capacity rate rises linearly from the low rate at zero to the region's high
                ' rate at the inflection point, then falls back to the low rate at saturation+10;
                ' with low 2, high 10, inflection 50 and last value 25 it is 8*25/50+2 = 6.
                If SBroadMobil(R, 2) < ictbroadmobiltecinflection Then
                    ICTGRCALC = (ictbroadmobiltechighrt(R) - ictbroadmobilteclowrt) *
                        SBroadMobil(R, 2) / ictbroadmobiltecinflection + ictbroadmobilteclowrt

                Else
                    ' Work with a max possible GR that is higher in crCurrMaxEnable IFs (10% above
                    ' current sat point, right now) but is scaled to be equal to the specified low 
                    ' rate at 100% penetration (this will cause more potential growth in "higher"
                    ' countries in EM-DAT type scenarios that use elevated sat points.   
                    ICTGRCALC = (ictbroadmobilteclowrt - ictbroadmobiltechighrt(R)) * (SBroadMobil(R, 2) _
                        - ictbroadmobiltecinflection) / (ictmobilsaturation + 10 - ictbroadmobiltecinflection) +
                        ictbroadmobiltechighrt(R)
                End If

                ' Slot 1 now holds this year's raw estimate, so next year's tempGRCalc measures
                ' the change in the estimate alone.
                SBroadMobil(R, 1) = ICTBROADMOBIL(R)

                ' Without a prior growth rate the increment is the plain sum; from year 3 the sum
                ' becomes a rate relative to last year's value (divisor at least 0.01), is blended
                ' from the prior rate with weight 25, and is scaled back; in year 2 the blend uses
                ' weight 5 on the plain sum.
                If Not (ICTBroadMobilGR(R).HasValue) Then
                    TOTINCTTERM = ICTGRCALC + tempGRCalc
                Else
                    If Commons.IY > 2 Then
                        correction = (ICTGRCALC + tempGRCalc) / AMAX(0.01, (SBroadMobil(R, 2)))
                        ICTGRWGHT = Commons.ConvergeOverTime(ICTBroadMobilGR(R).Value, correction, 25) 'was 30
                        TOTINCTTERM = ICTGRWGHT * (SBroadMobil(R, 2))
                    Else
                        correction = ICTGRCALC + tempGRCalc
                        ICTGRWGHT = Commons.ConvergeOverTime(ICTBroadMobilGR(R).Value, correction, 5)


                        TOTINCTTERM = ICTGRWGHT
                    End If
                End If

                ' Each year's increment is capped at a quarter of the gap to saturation+10; with
                ' saturation 100 and last value 70 the cap is (110-70)/4 = 10.
                ICTBROADMOBIL(R) = SBroadMobil(R, 2) + Amin(TOTINCTTERM, ((ictmobilsaturation + 10) - SBroadMobil(R, 2)) / 4)

                ' After year 5, values above saturation are pulled toward it, with the
                ' ConvergeOverTime argument 200 through year 10, 150 through year 15 and 96
                ' afterwards.
                If ICTBROADMOBIL(R) > ictmobilsaturation And Commons.IY > 5 Then
                    If Commons.IY > 15 Then
                        ICTBROADMOBIL(R) = ConvergeOverTime(ICTBROADMOBIL(R), ictmobilsaturation, 96)
                    ElseIf Commons.IY > 10 Then
                        ICTBROADMOBIL(R) = ConvergeOverTime(ICTBROADMOBIL(R), ictmobilsaturation, 150)
                    Else
                        ICTBROADMOBIL(R) = ConvergeOverTime(ICTBROADMOBIL(R), ictmobilsaturation, 200)
                    End If
                End If

                If ICTBroadMobilGR(R).HasValue Then
                    ' The growth rate is only updated once it exists, is capped at 1.3, and is
                    ' skipped when last year's value is zero; 30 to 36 gives 0.2.
                    If SBroadMobil(R, 2) <> 0 Then _
                                            ICTBroadMobilGR(R) = Commons.Amin(1.3, ICTBROADMOBIL(R) / SBroadMobil(R, 2) - 1)
                End If

                ' Slot 2 is saved before the target floor, multiplier and mobile cap below, so
                ' those adjustments do not feed next year's growth.
                SBroadMobil(R, 2) = ICTBROADMOBIL(R)

                'This adjustment is above so that physical constraints are considered first
                If ictbroadmobiltrgtyr(R) > 0 And ictbroadmobilsetar(R) = 0 Then
                    ' The target path runs linearly from the initial value to the target over
                    ' trgtyr years, capped at saturation, and only acts as a floor; initial 10,
                    ' target 60, trgtyr 20 in year 5 gives 10 + 4*50/20 = 20.
                    Dim iICT As Single = Commons.Amin(ictmobilsaturation, iICTBROADMOBIL(R) +
                        Amin(ictbroadmobiltrgtyr(R), CType(Commons.IY - 1, Single)) * (ictbroadmobiltrgtval(R) - iICTBROADMOBIL(R)) / ictbroadmobiltrgtyr(R))
                    ICTBROADMOBIL(R) = Commons.AMAX(ICTBROADMOBIL(R), iICT)
                    ' Mobile broadband cannot exceed mobile penetration, so mobile is raised to
                    ' match and its column 13 investment is recomputed from the change against
                    ' last year's stored mobile value and population.
                    If ICTMOBIL(R) < ICTBROADMOBIL(R) Then
                        ICTMOBIL(R) = ICTBROADMOBIL(R)
                        SMobil(R, 2) = ICTMOBIL(R)

                        Dim tnew As Double = CDbl(ICTMOBIL(R)) * POP(R) * 10

                        Dim tOLD As Double = CDbl(SICTMobil(R)) * sPOPTotal(R) * 10

                        CalcInfraInvest(tnew, tOLD, Deppcnt(13), ICTMOBILCOST(R), INFRAINVESTNEW(R, 13), INFRAINVESTMAINT(R, 13))
                    End If
                End If

                ' The multiplier is applied after slot 2 was saved, so it scales each year's
                ' output without compounding through the state.
                ICTBROADMOBIL(R) = ICTBROADMOBIL(R) * ictbroadmobilm(R)

                'keep from falling if some BB countries
                If ictbroadmobilm(R) >= 1 And ictbroadmobiltrgtyr(R) > 0 Then ICTBROADMOBIL(R) = Commons.AMAX(ICTBROADMOBIL(R), SICTBroadMobil(R))
                ' The final value never exceeds mobile penetration and stays at least 0.0001.
                ICTBROADMOBIL(R) = Amin(ICTBROADMOBIL(R), ICTMOBIL(R))
                ICTBROADMOBIL(R) = AMAX(ICTBROADMOBIL(R), 0.0001)

                ' Unit cost comes from GDP per capita between the upper and lower cost bounds and
                ' is then scaled by the cost multiplier.
                CalcInfraUnitCost(R, 10, 5, ictbroadmobilcostupper, ictbroadmobilcostlower, sGDPPCP(R), ICTBROADMOBILCOST(R), True)
                ICTBROADMOBILCOST(R) = ICTBROADMOBILCOST(R) * ictbroadmobilcostm(R)

                Dim Tnew1 As Double = CDbl(ICTBROADMOBIL(R)) * POP(R) * 10

                Dim Told1 As Double = CDbl(SICTBroadMobil(R)) * sPOPTotal(R) * 10

                ' Column 15 investment follows from this year's penetration times POP against last
                ' year's stored penetration times sPOPTotal.
                CalcInfraInvest(Tnew1, Told1, Deppcnt(15), ICTBROADMOBILCOST(R), INFRAINVESTNEW(R, 15), INFRAINVESTMAINT(R, 15))

                ' ----------------------------------------
                ' Same calculations for MOBIL forecast for Base Forecast - Step 1 is BF
                ' ----------------------------------------

                If (ictbroadmobiltrgtyr(R) > 0) Or (ictbroadmobilsetar(R) > 0) Then
                    ' The base forecast is only recomputed when a target year or setar is active;
                    ' it repeats the growth steps on the BF state but leaves out the
                    ' standard-error term, target floor, multiplier and mobile cap.
                    sICTBroadMobilBF(R) = ICTBroadMobilBF(R)
                    ' The base-forecast raw value is the function estimate plus the shift weight
                    ' only.
                    ICTBroadMobilBF(R) = s1 + BroadMobilShiftWgt

                    If s1 > SBroadMobilBF(R, 2) Then
                        tempGRCalcBF = (ICTBroadMobilBF(R) - SBroadMobilBF(R, 1)) * SBroadMobilBF(R, 2) / Math.Abs(s1)
                    Else
                        tempGRCalcBF = ICTBroadMobilBF(R) - SBroadMobilBF(R, 1)
                    End If

                    If SBroadMobilBF(R, 2) < ictbroadmobiltecinflection Then
                        ICTGRCalcBF = (ictbroadmobiltechighrt(R) - ictbroadmobilteclowrt) * SBroadMobilBF(R, 2) / ictbroadmobiltecinflection + ictbroadmobilteclowrt
                    Else
                        ' Work with a max possible GR that is higher in crCurrMaxEnable IFs (10% above
                        ' current sat point, right now) but is scaled to be equal to the specified low 
                        ' rate at 100% penetration (this will cause more potential growth in "higher"
                        ' countries in EM-DAT type scenarios that use elevated sat points.   
                        ICTGRCalcBF = (ictbroadmobilteclowrt - ictbroadmobiltechighrt(R)) * (SBroadMobilBF(R, 2) - ictbroadmobiltecinflection) / (ictmobilsaturation + 10 - _
                            ictbroadmobiltecinflection) + ictbroadmobiltechighrt(R)
                    End If

                    SBroadMobilBF(R, 1) = ICTBroadMobilBF(R)

                    If Not (ICTBroadMobilGRBF(R).HasValue) Then
                        TOTINCTTERMBF = ICTGRCalcBF + tempGRCalcBF
                    Else
                        If Commons.IY > 2 Then
                            correctionBF = (ICTGRCalcBF + tempGRCalcBF) / AMAX(0.01, SBroadMobilBF(R, 2))
                            ICTGRWGHTBF = Commons.ConvergeOverTime(ICTBroadMobilGRBF(R).Value, correctionBF, 25) 'was 30

                            TOTINCTTERMBF = ICTGRWGHTBF * (SBroadMobilBF(R, 2))
                        Else
                            correctionBF = ICTGRCalcBF + tempGRCalcBF
                            ICTGRWGHTBF = Commons.ConvergeOverTime(ICTBroadMobilGRBF(R).Value, correctionBF, 5)
                            TOTINCTTERMBF = ICTGRWGHTBF
                        End If
                    End If

                    ICTBroadMobilBF(R) = SBroadMobilBF(R, 2) + Amin(TOTINCTTERMBF, ((ictmobilsaturation + 10) - SBroadMobilBF(R, 2)) / 4)

                    If ICTBroadMobilBF(R) > ictmobilsaturation And Commons.IY > 5 Then
                        If Commons.IY > 15 Then
                            ICTBroadMobilBF(R) = ConvergeOverTime(ICTBroadMobilBF(R), ictmobilsaturation, 96)
                        ElseIf Commons.IY > 10 Then
                            ICTBroadMobilBF(R) = ConvergeOverTime(ICTBroadMobilBF(R), ictmobilsaturation, 150)
                        Else
                            ICTBroadMobilBF(R) = ConvergeOverTime(ICTBroadMobilBF(R), ictmobilsaturation, 200)
                        End If
                    End If

                    If ICTBroadMobilGRBF(R).HasValue Then
                        If SBroadMobilBF(R, 2) <> 0 Then _
                                        ICTBroadMobilGRBF(R) = Commons.Amin(1.3, ICTBroadMobilBF(R) / SBroadMobilBF(R, 2) - 1)
                    End If

                    SBroadMobilBF(R, 2) = ICTBroadMobilBF(R)

                    Dim tnewBF As Double = CDbl(ICTBroadMobilBF(R)) * POP(R) * 10
                    Dim toldBF As Double = CDbl(SICTBroadMobil(R)) * sPOPTotal(R) * 10

                    ' The base forecast reuses the scenario unit cost computed above.
                    CalcInfraInvest(tnewBF, toldBF, Deppcnt(15), ICTBROADMOBILCOST(R), INFRAINVESTNEWBF(R, 15), INFRAINVESTMAINTBF(R, 15))

                Else
                    ' Without any target the base-forecast investment simply equals the scenario
                    ' investment for column 15.
                    INFRAINVESTNEWBF(R, 15) = INFRAINVESTNEW(R, 15)
                    INFRAINVESTMAINTBF(R, 15) = INFRAINVESTMAINT(R, 15)
                End If

            Next R
        End If

        ' The error-location marker is set only after the whole run completes.
        sErrorSub = "IFsInfra1"
    End Sub

    Public Sub SubAllYearsForIFsInfra(context As IForecastContext)

        For R = 1 To NR

            ' In year 1 the three shares are column 1-3 public new investment over the column 16
            ' total, or defaults 0.25, 0.05 and 0.2 when that total is not positive; later years
            ' blend 80% old share with 20% current ratio and keep the old shares when the total is
            ' not positive.
            If IY = 1 Then
                If INFRAINVESTNEWPUB(R, 16) > 0 Then
                    iInfraInvestNewPubShr(R, 1) = INFRAINVESTNEWPUB(R, 1) / INFRAINVESTNEWPUB(R, 16)
                    iInfraInvestNewPubShr(R, 2) = INFRAINVESTNEWPUB(R, 2) / INFRAINVESTNEWPUB(R, 16)
                    iInfraInvestNewPubShr(R, 3) = INFRAINVESTNEWPUB(R, 3) / INFRAINVESTNEWPUB(R, 16)
                Else
                    iInfraInvestNewPubShr(R, 1) = 0.25
                    iInfraInvestNewPubShr(R, 2) = 0.05
                    iInfraInvestNewPubShr(R, 3) = 0.2
                End If
            Else
                If INFRAINVESTNEWPUB(R, 16) > 0 Then
                    iInfraInvestNewPubShr(R, 1) = 0.8 * iInfraInvestNewPubShr(R, 1) +
                                                    0.2 * INFRAINVESTNEWPUB(R, 1) / INFRAINVESTNEWPUB(R, 16)
                    iInfraInvestNewPubShr(R, 2) = 0.8 * iInfraInvestNewPubShr(R, 2) +
                                                    0.2 * INFRAINVESTNEWPUB(R, 2) / INFRAINVESTNEWPUB(R, 16)
                    iInfraInvestNewPubShr(R, 3) = 0.8 * iInfraInvestNewPubShr(R, 3) +
                                                    0.2 * INFRAINVESTNEWPUB(R, 3) / INFRAINVESTNEWPUB(R, 16)
                End If
            End If
            ' If the shares sum above 0.999 they are rescaled proportionally to sum to 0.999; 0.5,
            ' 0.3, 0.4 becomes about 0.416, 0.25, 0.333.
            Dim tpub As Single = iInfraInvestNewPubShr(R, 1) + iInfraInvestNewPubShr(R, 2) + iInfraInvestNewPubShr(R, 3)
            If tpub > 0.999 Then
                iInfraInvestNewPubShr(R, 1) = 0.999 * iInfraInvestNewPubShr(R, 1) / tpub
                iInfraInvestNewPubShr(R, 2) = 0.999 * iInfraInvestNewPubShr(R, 2) / tpub
                iInfraInvestNewPubShr(R, 3) = 0.999 * iInfraInvestNewPubShr(R, 3) / tpub
            End If

            ' Access percentages become populations: slot 3 uses total population, slot 1 urban
            ' population, and slot 2 is their difference.
            INFRAELECACCPOP(R, 3) = INFRAELECACC(R, 3) * POP(R) / 100.0F
            INFRAELECACCPOP(R, 1) = INFRAELECACC(R, 1) * SPOPURBAN(R) / 100.0F
            INFRAELECACCPOP(R, 2) = INFRAELECACCPOP(R, 3) - INFRAELECACCPOP(R, 1)
        Next R

        ' Runs once after all regions are updated.
        computeICTBroadExp(context)


    End Sub

    Private Function EstIncomeLt1PcntPrevious(ByVal R As Integer,
                    context As IForecastContext) As Single
        'resets to same value as was done earlier
        Dim outval As Single = 0
        ' The first estimate uses GDP per capita divided by (1 + growth), the previous year's
        ' level, and the second the current level; both are clamped to 0.001..100.
        Dim tempx As Single = 0
        'EXPECTED PCNT BELOW POVERTY LINE in baseyear.  No 2005 shift
        AnalFunc("Percent with Income Below $1.25 per day", New Single() {GDPPCP(R) / (1 + GDPPCPGR(R)), GINIDOM(R)},
                  tempx,
                  New String() {"GDP2005PCPPP(MOSTRECENT)/ 1000 (Log)", "GiniExtended(MOSTRECENT)/ 100 (Linear)"},
                  context)
        tempx = AMAX(0.001, Amin(100, tempx))
        Dim tempx1 As Single = 0
        AnalFunc("Percent with Income Below $1.25 per day", New Single() {GDPPCP(R), GINIDOM(R)}, tempx1,
                  New String() {"GDP2005PCPPP(MOSTRECENT)/ 1000 (Log)", "GiniExtended(MOSTRECENT)/ 100 (Linear)"},
                  context)
        tempx1 = AMAX(0.001, Amin(100, tempx1))
        ' Returns the stored count as a percent of population minus the change between the two
        ' estimates; stored 20%, estimates 30 then 27 gives 20 - (27-30) = 23, clamped to
        ' 0.001..100.
        outval = AMAX(0.001, Amin(100, 100 * INCOMELT125CS2005(R) / (AMAX(0.00001, POP(R))) - (tempx1 - tempx)))
        Return outval
    End Function

    Private Function ComputeRoadDensity(ByVal Income As Single, ByVal Population As Single,
                    ByVal LndArea As Single) As Single
        Dim pcinc As Single = 0
        Dim pcpop As Single = 0
        ' Land area is floored at 0.00001 to avoid division by zero, and income per land area is
        ' capped at 100000.
        pcinc = Amin(100000, Income * 1000 / (AMAX(0.00001, LndArea)))
        pcpop = Population / (AMAX(0.00001, LndArea))
        ' Density is a fitted power law rising with income and population per land area and
        ' falling slightly with land area itself.
        Return 0.0789105773431179 * (pcinc ^ 0.4834545) * (pcpop ^ 0.1827084) * (LndArea ^ -0.102367)
    End Function

    Private Function ComputePavePcnt(ByVal IncPCVar As Single, ByVal PopVar As Single, ByVal LandVar As Single,
                    ByVal RoadDensityVar As Single, Optional ByRef IncTerm As Double = 0,
                    Optional ByRef PopTerm As Double = 0, Optional ByRef LandTerm As Double = 0) As _
            Single
        'this should be called only during historical time period
        Dim PavePcnt As Single = 0
        ' The three terms are also returned through the ByRef arguments so callers can reuse them.
        IncTerm = IncPCVar ^ -0.832949
        PopTerm = PopVar ^ -0.756058
        LandTerm = LandVar ^ 0.7260397
        Dim RdTerm As Double = 0


        RdTerm = AMAX(RoadDensityVar, 0.0001) ^ 0.2669518
        ' The form 100/(1 + k*product) keeps the result between 0 and 100 for positive terms; when
        ' k times the product equals 1 the result is 50.
        PavePcnt = CSng(100 / (1 + 2.77860387967124 * IncTerm * PopTerm * LandTerm * RdTerm))
        Return PavePcnt
    End Function

#End Region

End Module
