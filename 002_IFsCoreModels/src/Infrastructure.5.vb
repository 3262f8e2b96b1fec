' Updates each region's drinking-water, sanitation and wastewater-treatment shares for the year,
' and shapes them by infrastructure funding when infrafinon is 1. Each share is turned into a
' count of households or persons and handed to a budget routine. CalcInfraBudgetImpact is used
' when sInfraBudImpact is below 1, and CalcInfraUseExtraBudget when it is above 1. The returned
' count is turned back into a percentage, and the gain or loss is moved between the three tiers.
' The routine then copies the current values into the S-prefixed arrays that its next call reads
' as previous values, totals investment columns 1 to 15 into column 16, and scales WATERFILTERED.
Imports IFs.Common
Imports IFs.Core.BaseControlVariables
Imports IFs.Core.BaseModels
Imports IFs.Data

Partial Public Module Infrastructure

    Sub IFsInfraWATSAN2AllbutFirstYear(context As IForecastContext)
        ' ReDim without Preserve resets both arrays to zero for every region and type on each
        ' call.
        ReDim INFRAINVESTNEWBF(NR, NInfraType), INFRAINVESTMAINTBF(NR, NInfraType)
        Dim TEMP2 As Single = 0
        Dim TEMP1 As Double
        For RRR = 1 To NR
            ' Locals declared inside the loop without an initializer keep their values across
            ' regions, but each branch below writes them before reading them.
            Dim TEMP3, TEMP4, TEMP5, TEMP6, TEMP7, TEMP8 As Single
            Dim sThousands As Double
            ' Drinking water and sanitation infrastructure variables *********************************
            If infrafinon = 1 Then
                ' A ratio of exactly 1 matches neither this test nor the ElseIf, so the shares are
                ' left as they are.
                If sInfraBudImpact(RRR) < 1 Then
                    ' Drinking water and sanitation infrastructure percentage change derivation - respectively from investment variable
                    If watsafenewsw < 1 Then
                        ' Tier 3 is counted in households, as percent times POP*10/HHSIZE. For
                        ' example, 60 percent with POP 2 and HHSIZE 4 gives 300.
                        TEMP1 = CDbl(WATSAFE(RRR, 3)) * (POP(RRR) * 10 / HHSIZE(RRR)) 'actual pop with basepop growth rate
                        sWatSafeThousands = CDbl(SWATSAFE(RRR, 3)) * Population.sPOPTotal(RRR) * 10 / sHHSIZEWS(RRR) 'not needed in the calc here
                        ' The trailing number matches the column of INFRAINVESTNEW used for the
                        ' same item in the surplus branch: 7 water, 8 and 10 the improved tiers, 9
                        ' sanitation, 11 wastewater.
                        CalcInfraBudgetImpact(RRR, TEMP1, sWatSafeThousands, WATSAFECOST(RRR), 7, False)

                        TEMP2 = WATSAFE(RRR, 3)
                        ' Converts whatever count came back into a percentage. With the numbers
                        ' above, a returned 240 gives 240*4/2/10 = 48, and TEMP4 becomes 12 points
                        ' lost.
                        WATSAFE(RRR, 3) = TEMP1 * HHSIZE(RRR) / POP(RRR) / 10
                        TEMP4 = TEMP2 - WATSAFE(RRR, 3)
                        ' Tier 2 is counted per person, so there is no household-size divisor
                        ' here.
                        TEMP1 = CDbl(WATSAFE(RRR, 2)) * (POP(RRR) * 10) 'actual pop with basepop growth rate
                        sThousands = CDbl(SWATSAFE(RRR, 2)) * Population.sPOPTotal(RRR) * 10
                        CalcInfraBudgetImpact(RRR, TEMP1, sThousands, WATSAFEIMPCOST(RRR), 8, False)

                        TEMP3 = WATSAFE(RRR, 2)
                        WATSAFE(RRR, 2) = TEMP1 / POP(RRR) / 10
                        ' TEMP4 is now the combined loss from tiers 3 and 2. Those points are
                        ' handed down so that the tiers still sum to about 100.
                        TEMP4 = TEMP4 + (TEMP3 - WATSAFE(RRR, 2))
                        If TEMP4 > 0 Then
                            ' If the previous tiers 1 and 2 together were above zero, tier 2 is
                            ' refilled up to its previous value first and the rest goes to tier 1.
                            ' Example: TEMP4 12, tier 2 at 20, previous 25, so tier 2 becomes 25
                            ' and tier 1 gets 7.
                            TEMP5 = SWATSAFE(RRR, 1) + SWATSAFE(RRR, 2)

                            If TEMP5 > 0 Then
                                TEMP6 = WATSAFE(RRR, 2)
                                If WATSAFE(RRR, 2) < SWATSAFE(RRR, 2) Then WATSAFE(RRR, 2) = Amin(SWATSAFE(RRR, 2), WATSAFE(RRR, 2) + TEMP4)
                                TEMP7 = WATSAFE(RRR, 2) - TEMP6
                                If TEMP7 < -0.01 Then Stop
                                TEMP8 = TEMP4 - AMAX(0, TEMP7)
                                WATSAFE(RRR, 1) = WATSAFE(RRR, 1) + TEMP8
                            Else
                                ' With no previous tier 1 or 2 share, a loss below 0.75 points
                                ' goes to tier 2 and a larger loss goes to tier 1.
                                If TEMP4 < 0.75 Then
                                    WATSAFE(RRR, 2) = WATSAFE(RRR, 2) + TEMP4
                                Else
                                    WATSAFE(RRR, 1) = WATSAFE(RRR, 1) + TEMP4
                                End If
                            End If
                            ' Write user-specified drinking water and sanitation values to arrays ****************
                            ' Drinking water
                            If watsafeexovals(RRR, 1) > -100 Then WATSAFE(RRR, 1) = watsafeexovals(RRR, 1)
                            ' These overrides are applied only when TEMP4 is positive. A value of
                            ' -100 or below leaves the computed share in place.
                            If watsafeexovals(RRR, 2) > -100 Then WATSAFE(RRR, 2) = watsafeexovals(RRR, 2)
                            If watsafeexovals(RRR, 3) > -100 Then WATSAFE(RRR, 3) = watsafeexovals(RRR, 3)
                        End If
                        ' Clamps every tier to 0..100 after the reallocation and any overrides.
                        For WSTWSTGRPS = 1 To 3
                            WATSAFE(RRR, WSTWSTGRPS) = AMAX(0.0F, Amin(100.0F, WATSAFE(RRR, WSTWSTGRPS)))
                        Next
                        ' Sanitation repeats the water steps: a household count for tier 3, a
                        ' person count for tier 2, and the loss handed down to tier 1 or 2.
                        TEMP1 = CDbl(SANITATION(RRR, 3)) * (POP(RRR) * 10 / HHSIZE(RRR)) 'actual pop with basepop growth rate
                        sThousands = CDbl(SSANITATION(RRR, 3)) * Population.sPOPTotal(RRR) * 10 / sHHSIZEWS(RRR) 'not needed in the calc here
                        CalcInfraBudgetImpact(RRR, TEMP1, sThousands, SANITATIONCOST(RRR), 9, False)

                        TEMP2 = SANITATION(RRR, 3)
                        SANITATION(RRR, 3) = TEMP1 * HHSIZE(RRR) / POP(RRR) / 10
                        TEMP4 = TEMP2 - SANITATION(RRR, 3)
                        TEMP1 = CDbl(SANITATION(RRR, 2)) * (POP(RRR) * 10) 'actual pop with basepop growth rate
                        sThousands = CDbl(SSANITATION(RRR, 2)) * Population.sPOPTotal(RRR) * 10
                        CalcInfraBudgetImpact(RRR, TEMP1, sThousands, SANITATIONIMPCOST(RRR), 10, False)

                        TEMP3 = SANITATION(RRR, 2)
                        SANITATION(RRR, 2) = TEMP1 / POP(RRR) / 10
                        TEMP4 = TEMP4 + (TEMP3 - SANITATION(RRR, 2))
                        If TEMP4 > 0 Then
                            TEMP5 = SSANITATION(RRR, 1) + SSANITATION(RRR, 2)

                            If TEMP5 > 0 Then
                                TEMP6 = SANITATION(RRR, 2)
                                If SANITATION(RRR, 2) < SSANITATION(RRR, 2) Then SANITATION(RRR, 2) = Amin(SSANITATION(RRR, 2), SANITATION(RRR, 2) + TEMP4)
                                TEMP7 = SANITATION(RRR, 2) - TEMP6
                                TEMP8 = TEMP4 - AMAX(0, TEMP7)
                                SANITATION(RRR, 1) = SANITATION(RRR, 1) + TEMP8
                            Else
                                If TEMP4 < 0.75 Then
                                    SANITATION(RRR, 2) = SANITATION(RRR, 2) + TEMP4
                                Else
                                    SANITATION(RRR, 1) = SANITATION(RRR, 1) + TEMP4
                                End If
                            End If
                            ' Sanitation
                            If sanitationexovals(RRR, 1) > -100 Then SANITATION(RRR, 1) = sanitationexovals(RRR, 1)
                            If sanitationexovals(RRR, 2) > -100 Then SANITATION(RRR, 2) = sanitationexovals(RRR, 2)
                            If sanitationexovals(RRR, 3) > -100 Then SANITATION(RRR, 3) = sanitationexovals(RRR, 3)
                        End If
                        For WSTWSTGRPS = 1 To 3
                            SANITATION(RRR, WSTWSTGRPS) = AMAX(0.0F, Amin(100.0F, SANITATION(RRR, WSTWSTGRPS)))
                        Next
                    End If
                    Dim TEMP9 As Double
                    ' Wastewater treatment is counted in persons and is run whenever there is a
                    ' shortfall, even when watsafenewsw is 1 or more.
                    TEMP1 = WATWASTETREAT(RRR) * POP(RRR) * 10
                    TEMP9 = CDbl(SWATWASTETREAT(RRR)) * Population.sPOPTotal(RRR) * 10
                    CalcInfraBudgetImpact(RRR, TEMP1, TEMP9, WATWASTETREATCOST(RRR), 11, False)
                    WATWASTETREAT(RRR) = TEMP1 / POP(RRR) / 10
                    ' After the budget call, the treated share cannot exceed the share of
                    ' wastewater produced.
                    WATWASTETREAT(RRR) = Amin(WATWASTE(RRR), WATWASTETREAT(RRR))
                ElseIf sInfraBudImpact(RRR) > 1 Then
                    If watsafenewsw < 1 Then
                        Dim TEMP9, TEMP10 As Single
                        ' Sanitation
                        TEMP1 = CDbl(SANITATION(RRR, 3)) * (POP(RRR) * 10 / HHSIZE(RRR))
                        CalcInfraUseExtraBudget(TEMP1, SANITATIONCOST(RRR), ExtraFundAllocated(RRR, 9), INFRAINVESTNEWPUB(RRR, 9), INFRAINVESTNEW(RRR, 9), ExtraFundTotal(RRR), TotalDemandFromCandidates(RRR), ExtraFundUsed(RRR))
                        TEMP2 = SANITATION(RRR, 3)
                        ' The share funded from the extra budget is converted back and capped at
                        ' 100 percent.
                        SANITATION(RRR, 3) = Amin(100.0, TEMP1 / (POP(RRR) * 10 / HHSIZE(RRR)))
                        ' The tier-3 gain is taken half from tier 2 first, then from tier 1, then
                        ' any remainder from tier 2 again. Tier 1 is finally reset to 100 minus
                        ' tiers 3 and 2. Example: tier 3 goes from 50 to 60, tier 2 from 30 to 25,
                        ' tier 1 from 20 to 15, and TEMP10 is 0.
                        TEMP4 = AMAX(0, SANITATION(RRR, 3) - TEMP2)
                        TEMP5 = SANITATION(RRR, 2)
                        SANITATION(RRR, 2) = AMAX(0.0, SANITATION(RRR, 2) - 0.5 * TEMP4)
                        TEMP6 = AMAX(0, TEMP5 - SANITATION(RRR, 2))
                        TEMP7 = AMAX(0, TEMP4 - TEMP6)
                        TEMP8 = SANITATION(RRR, 1)
                        SANITATION(RRR, 1) = AMAX(0, SANITATION(RRR, 1) - TEMP7)
                        TEMP9 = AMAX(0, TEMP8 - SANITATION(RRR, 1))
                        TEMP10 = AMAX(0, TEMP7 - TEMP9)
                        SANITATION(RRR, 2) = AMAX(0, SANITATION(RRR, 2) - TEMP10)
                        ' Recomputing tier 1 as the remainder makes the three tiers sum to 100
                        ' whenever tiers 3 and 2 together do not exceed it.
                        SANITATION(RRR, 1) = AMAX(0, 100 - SANITATION(RRR, 3) - SANITATION(RRR, 2))

                        ' Drinking water
                        TEMP1 = CDbl(WATSAFE(RRR, 3)) * (POP(RRR) * 10 / HHSIZE(RRR))
                        CalcInfraUseExtraBudget(TEMP1, WATSAFECOST(RRR), ExtraFundAllocated(RRR, 7), INFRAINVESTNEWPUB(RRR, 7), INFRAINVESTNEW(RRR, 7), ExtraFundTotal(RRR), TotalDemandFromCandidates(RRR), ExtraFundUsed(RRR))
                        TEMP2 = WATSAFE(RRR, 3)
                        WATSAFE(RRR, 3) = Amin(100.0, TEMP1 / (POP(RRR) * 10 / HHSIZE(RRR)))
                        TEMP4 = AMAX(0, WATSAFE(RRR, 3) - TEMP2)
                        TEMP5 = WATSAFE(RRR, 2)
                        WATSAFE(RRR, 2) = AMAX(0.0, WATSAFE(RRR, 2) - 0.5 * TEMP4)
                        TEMP6 = AMAX(0, TEMP5 - WATSAFE(RRR, 2))
                        TEMP7 = AMAX(0, TEMP4 - TEMP6)
                        TEMP8 = WATSAFE(RRR, 1)
                        WATSAFE(RRR, 1) = AMAX(0, WATSAFE(RRR, 1) - TEMP7)
                        TEMP9 = AMAX(0, TEMP8 - WATSAFE(RRR, 1))
                        TEMP10 = AMAX(0, TEMP7 - TEMP9)
                        WATSAFE(RRR, 2) = AMAX(0, WATSAFE(RRR, 2) - TEMP10)
                        WATSAFE(RRR, 1) = AMAX(0, 100 - WATSAFE(RRR, 3) - WATSAFE(RRR, 2))
                    End If

                    ' Wastewater treatment
                    TEMP1 = WATWASTETREAT(RRR) * POP(RRR) * 10
                    CalcInfraUseExtraBudget(TEMP1, WATWASTETREATCOST(RRR), ExtraFundAllocated(RRR, 11), INFRAINVESTNEWPUB(RRR, 11), INFRAINVESTNEW(RRR, 11), ExtraFundTotal(RRR), TotalDemandFromCandidates(RRR), ExtraFundUsed(RRR))
                    ' AMAX keeps the divisor above zero when POP is 0. The result is capped at
                    ' 100.
                    WATWASTETREAT(RRR) = Amin(100.0#, TEMP1 / AMAX(0.000001, POP(RRR)) / 10)
                    ' Wastewater produced is raised, never lowered, so that it stays at least
                    ' equal to the treated share.
                    WATWASTE(RRR) = AMAX(WATWASTETREAT(RRR), WATWASTE(RRR))
                End If
            End If
            ' End of drinking water and sanitation infrastructure variables **************************

            ' Copy relevant values to lagged and holding variables ***********************************
            ' Drinking water and sanitation, treated wastewater percentage change variables
            If watsafhldsw = 0 Then
                ' The previous-year water tiers are refreshed only when watsafhldsw is 0.
                ' Otherwise the old values are held for the next call.
                For WSTWSTGRPS = 1 To 3
                    SWATSAFE(RRR, WSTWSTGRPS) = WATSAFE(RRR, WSTWSTGRPS)
                Next
            End If
            If sanithldsw = 0 Then
                For WSTWSTGRPS = 1 To 3
                    ' The outgoing SSANITATION value is saved into sssanitation before it is
                    ' overwritten, so two years of history are kept.
                    sssanitation(RRR, WSTWSTGRPS) = SSANITATION(RRR, WSTWSTGRPS)
                    SSANITATION(RRR, WSTWSTGRPS) = SANITATION(RRR, WSTWSTGRPS)
                Next
            End If
            ' These three holding values are copied on every call, with no switch.
            sHHSIZEWS(RRR) = HHSIZE(RRR)
            SWATWASTETREAT(RRR) = WATWASTETREAT(RRR)
            sWATWASTE(RRR) = WATWASTE(RRR)
            If watsafenewsw < 1 Then
                ' Column 16 is rebuilt as the sum of columns 1 to 15 for all four investment
                ' arrays. It is zeroed first so that last year's total is not added again.
                INFRAINVESTNEW(RRR, 16) = 0
                INFRAINVESTMAINT(RRR, 16) = 0
                INFRAINVESTNEWPUB(RRR, 16) = 0
                INFRAINVESTMAINTPUB(RRR, 16) = 0
                For KI = 1 To 15
                    INFRAINVESTNEW(RRR, 16) = INFRAINVESTNEW(RRR, 16) + INFRAINVESTNEW(RRR, KI)
                    INFRAINVESTMAINT(RRR, 16) = INFRAINVESTMAINT(RRR, 16) + INFRAINVESTMAINT(RRR, KI)
                    INFRAINVESTNEWPUB(RRR, 16) = INFRAINVESTNEWPUB(RRR, 16) + INFRAINVESTNEWPUB(RRR, KI)
                    INFRAINVESTMAINTPUB(RRR, 16) = INFRAINVESTMAINTPUB(RRR, 16) + INFRAINVESTMAINTPUB(RRR, KI)
                Next
            End If
            For WSTWSTGRPS = 1 To 3
                ' Every region's filtered-water share is multiplied by its waterfilteredm factor
                ' and clamped to 0..100, whatever infrafinon is.
                WATERFILTERED(RRR, WSTWSTGRPS) = AMAX(0.0F, Amin(100.0F, WATERFILTERED(RRR, WSTWSTGRPS) * waterfilteredm(RRR, WSTWSTGRPS)))
            Next
        Next RRR
    End Sub


End Module
