Imports ifs.Data
Imports ifs.Core.Utilities

Partial Public Module Infrastructure

    Private Sub CalcInfraUseExtraBudget(ByRef PhysStckDmndThou As Double,
                                        ByVal UnitCostInThousand As Single,
                        ByVal INFRAINVESTExtraPUBSector As Double,
                        ByRef INFRAINVESTNEWPUBSector As Single,
                        ByRef INFRAINVESTNEWTOTSector As Single,
                        ByVal ExtraFundTotalAvailable As Double,
                        ByVal TotalDemandFromCandidateSectors As Double,
                        ByRef ExtraFundUsedUpSoFar As Double)
        'Carries out the division of Total Extra Fund among the candidate sectors.
        'Then translates the amount each Candidate sector will receive, into a physical indicator (stock or flow)
        Dim PrivInvstSectorOnly As Single ' The Same as ByRef INFRAINVESTNEWPUBSector. But that is retrieved before public Investment is added to it.
        Dim ExtraFundReceived, ExtraTotbyUnitCostThou As Double
        ' Taken before the public figure grows, so the total rebuilt below is new public plus
        ' the unchanged private part. Moving this after the increment would count the extra
        ' fund twice.
        PrivInvstSectorOnly = INFRAINVESTNEWTOTSector - INFRAINVESTNEWPUBSector
        'In case there is no Extra budget, we go one sector at a time.

        ExtraFundReceived = 1000000.0 * ExtraFundTotalAvailable * INFRAINVESTExtraPUBSector / TotalDemandFromCandidateSectors   'Extra Fund (in $ Thou) Allocated to each candidate sector
        'Public Extra Investments in the sector only, due to change in allocation to sectors as a result of more funds available:
        INFRAINVESTNEWPUBSector = INFRAINVESTNEWPUBSector + ExtraFundReceived / (1000000)

        ' With a zero unit cost the stock is unchanged, but the money is still added to public
        ' investment and to ExtraFundUsedUpSoFar.
        If UnitCostInThousand = 0 Then
            ExtraTotbyUnitCostThou = 0.0 ' In case Unit cost is zero, then it should not be read as a cap (so we will say: there is ALL-NEED-Sat, so No Funding Gap)
        Else
            ' Example: available 10, sector demand 2, total demand 8 gives ExtraFundReceived =
            ' 1e6*10*2/8 = 2.5e6. The public figure then rises by 2.5, and with a unit cost of
            ' 500 the stock rises by 0.001*2.5e6/500 = 5.
            ExtraTotbyUnitCostThou = 0.001 * ExtraFundReceived / UnitCostInThousand
        End If
        PhysStckDmndThou = ExtraTotbyUnitCostThou + PhysStckDmndThou

        'Sector Total (Public + Private) INVESTMENT in New Physical Infra is now increased:
        INFRAINVESTNEWTOTSector = INFRAINVESTNEWPUBSector + PrivInvstSectorOnly
        ' Same units as ExtraFundTotalAvailable, because the 1e6 scaling is undone here as it
        ' is for the public figure.
        ExtraFundUsedUpSoFar = ExtraFundUsedUpSoFar + ExtraFundReceived / (1000000)

    End Sub

    Private Sub CalcInfraUseExtraBudgetWatSanNew(ByVal R As Integer,
                                                       ByVal Add_Categ As Integer,
                                                       ByRef AccessRate As Single(,,),
                                                       ByVal Funding_Gap As Single(,,),
                                                       ByVal UnitCost_Lower As Single(,,),
                                                       ByVal UnitCost_Higher As Single(,,),
                                                       ByVal shrlowrcost As Single(,,),
                                                       ByVal InvestByLocationCap As Single(,,),
                                                        ByVal INFRAINVESTExtraPUBSector As Double, 'Investmnet (extra) received for this sector
                        ByRef INFRAINVESTNEWPUBSector As Single,
                        ByRef INFRAINVESTNEWTOTSector As Single,
                        ByVal ExtraFundTotalAvailable As Double,
                        ByVal TotalDemandFromCandidateSectors As Double,
                        ByRef ExtraFundUsedUpSoFar As Double)
        'Carries out the division of Total Extra Fund among the Urban and Rural sectors.
        'Then translates the amount each Candidate sector-location will receive, into a physical indicator (stock or flow)
        'We have 3 categories in allocation of extra funds: additional new category, take from lower category no. 1, take from lower category no. 2.
        'Modified from  CalcInfraUseExtraBudget for Water and Sanitation for now only. February 2023

        Dim PopulationLoc(2) As Single, AccessHH(2) As Single, PublicInvestRecvb(2) As Single, UnitCostDoll(2) As Single
        Dim AccessHHIncrease(2) As Single
        Dim AccessHHNew(2) As Single
        Dim PrivInvstSectorOnly As Single ' The Same as ByRef INFRAINVESTNEWPUBSector. But that is retrieved before public Investment is added to it.
        Dim ExtraFundReceived As Double
        Dim locat As Integer
        Dim shareLowerinAvail As Single
        PrivInvstSectorOnly = INFRAINVESTNEWTOTSector - INFRAINVESTNEWPUBSector

        ExtraFundReceived = ExtraFundTotalAvailable * INFRAINVESTExtraPUBSector / TotalDemandFromCandidateSectors   'Extra Fund (in $ Thou) Allocated to each candidate sector
        ' This guard also keeps the split below from dividing by a zero gap total.
        If ExtraFundReceived = 0 Or (Funding_Gap(R, Add_Categ, 2) + Funding_Gap(R, Add_Categ, 1) = 0) Then
            Exit Sub 'In case there is no Extra budget, nothing to do here
        End If

        'Calculate share of new funds to use: Neet to Budget situation currently in Sector-Location, Divided by Total need to spend in that category by Location
        PublicInvestRecvb(2) = ExtraFundReceived * Funding_Gap(R, Add_Categ, 2) / (Funding_Gap(R, Add_Categ, 2) + Funding_Gap(R, Add_Categ, 1))
        ' Urban (1) gets the remainder of the rural (2) share. Example: 100 received with
        ' rural gap 30 and urban gap 10 gives 75 rural and 25 urban.
        PublicInvestRecvb(1) = ExtraFundReceived - PublicInvestRecvb(2)
        'Calculate new AccessRates able to be achieved by available funds
        PopulationLoc(2) = Population.sPOPTotal(R) - Population.SPOPURBAN(R)
        PopulationLoc(1) = Population.SPOPURBAN(R)
        For locat = 1 To 2
            'Depending on Urban/Rural, average investment cost (cost Parameters read in SI input are per one person, in 1000s of 2021 Dollars)
            Dim currshrlowr As Single
            currshrlowr = shrlowrcost(R, Add_Categ, locat)
            ' Order matters: the lower-cost check runs last, so if both costs are zero the
            ' share is 0 and the blended unit cost is 0.
            If UnitCost_Higher(R, Add_Categ, locat) = 0 Then currshrlowr = 1
            If UnitCost_Lower(R, Add_Categ, locat) = 0 Then currshrlowr = 0
            ' Example: lower 2, higher 4, share 0.25, GDPPC 10 gives 2*10/100*0.25 +
            ' 4*10/100*0.75 = 0.05 + 0.3 = 0.35 per household.
            UnitCostDoll(locat) = UnitCost_Lower(R, Add_Categ, locat) * DeclareVars.GDPPC(R) / 100 * currshrlowr  'Unit cost for pre existing NEEED in that category
            UnitCostDoll(locat) = UnitCostDoll(locat) + (UnitCost_Higher(R, Add_Categ, locat) * DeclareVars.GDPPC(R) / 100 * (1 - currshrlowr))  'Unit cost for additional need in that category
        Next
        'Consider available income (PublicInvestRecvb(locat) can address which share of the initial remaining need to budget
        For locat = 1 To 2
            AccessHH(locat) = AccessRate(R, Add_Categ, locat) / 100 * PopulationLoc(locat) 'Using Current Access Rate we calculate current number of househols with access
            AccessHHIncrease(locat) = 0.0
            'Use the public investment received to calculate the new HH reahing access
            If UnitCostDoll(locat) <> 0 Then
                ' A zero unit cost leaves the increase at 0, so no access is bought and
                ' nothing is charged.
                AccessHHIncrease(locat) = PublicInvestRecvb(locat) / UnitCostDoll(locat)
            End If
            'Limit increments by receiving sector to all rem need toward the ALL-NND-SAT
            'In case that has a negative gap, this will change accroding to calc when all-need-sat is added through additional lines before budget calc
            AccessHHNew(locat) = Commons.Amin(PopulationLoc(locat), AccessHH(locat) + AccessHHIncrease(locat))
            AccessHHIncrease(locat) = AccessHHNew(locat) - AccessHH(locat)
            'revise the new access rate for all-need-sat for next round
            If PopulationLoc(locat) > 0 Then
                AccessRate(R, Add_Categ, locat) = Commons.Amin(100, 100 * AccessHHNew(locat) / PopulationLoc(locat))
            Else
                ' With no population the access rate is left unchanged and nothing is charged
                ' for this location.
                AccessHHIncrease(locat) = 0
            End If
        Next

        'Scenario part added so that if sector-loc gets achieved, we have enough funds to move on immediately instead of waiting iterations that flag-cat-achv loc releases money 
        If Add_Categ = 4 Then
            ' Runs after the Add_Categ rates are updated and before the investment tally
            ' below, which reads AccessHHIncrease.
            CalcInfraUseExtraBudgetWatSanNewTakeFromLower(R, 4, 3, AccessRate, AccessHH, AccessHHIncrease, AccessHHNew, PopulationLoc)
        ElseIf Add_Categ = 5 Then
            'Added for scenario: check if the remaining Fund is insufficient to bury the GAP (which sets the rate to 1);
            'if insufficient, take away from lower cats;
            'Also: If a locaction was perfect for category E, and thus exhausted its fund, we do not want it to go to basic cats, and thus stop;
            '...instead we should allow that to uses available lower cats fund and try to assign fund surplus to next cat (f). This is why there is a need to round.
            'Here we do not have sector-loc we do not want fund from. /Rather a cat that will produce budget shortage and spread it over lower cats
            Dim Add_Categ2 As Integer
            Dim bool_carryon As Boolean
            bool_carryon = False
            For locat = 1 To 2
                Add_Categ2 = Add_Categ - 1
                'Identify very low share rural or urban for the sector
                shareLowerinAvail = AccessRate(R, Add_Categ2, locat) / 100 * PopulationLoc(locat)
                ' Steps down from Add_Categ-1 to the first lower category that has households.
                ' From category 5 it can reach category 1, so the AccessRate category index
                ' must allow it.
                If shareLowerinAvail = 0 Then
                    Add_Categ2 = Add_Categ2 - 1
                    shareLowerinAvail = AccessRate(R, Add_Categ2, locat) / 100 * PopulationLoc(locat)
                End If
                If shareLowerinAvail = 0 Then
                    Add_Categ2 = Add_Categ2 - 1
                    shareLowerinAvail = AccessRate(R, Add_Categ2, locat) / 100 * PopulationLoc(locat)
                End If
                If shareLowerinAvail = 0 Then
                    Add_Categ2 = Add_Categ2 - 1
                    shareLowerinAvail = AccessRate(R, Add_Categ2, locat) / 100 * PopulationLoc(locat)
                End If
                'Calculate how much share of fund available still not achieved by under budgeted group
                If AccessHHIncrease(locat) <= shareLowerinAvail Then  'There is remaining fund. To move on, the budget shortage cat gets it as much as it can,  new remaining fund is left at scenario
                    ' The lower category can cover the whole increase. Those households move
                    ' out of it, and the increase is zeroed, so this location adds nothing to
                    ' InvestByLocationCap or the used total.
                    Dim AccessHH_All_Sat As Single
                    AccessHH_All_Sat = AccessRate(R, Add_Categ2, locat) / 100 * PopulationLoc(locat)
                    Dim AccessHH_rem As Single
                    AccessHH_rem = AccessHHIncrease(locat)
                    If PopulationLoc(locat) > 0 Then
                        ' Clamped to 0..100, so the drop never leaves a negative or over-full
                        ' rate.
                        AccessRate(R, Add_Categ2, locat) = Commons.AMAX(0, Commons.Amin(100, 100 * (AccessHH_All_Sat - AccessHH_rem) / PopulationLoc(locat)))
                        AccessHHIncrease(locat) = 0.0
                    End If
                ElseIf shareLowerinAvail > 0 Then  'The under budgeted cat could not get all the budget. One by one, all lower categories will be asked to send their funds down
                    ' The lower category is too small. All of its households move up, its rate
                    ' goes to 0 and the rest of the increase is left for the helper.
                    AccessHH(locat) = AccessHH(locat) + shareLowerinAvail
                    AccessHHIncrease(locat) = AccessHHIncrease(locat) - shareLowerinAvail
                    AccessRate(R, Add_Categ2, locat) = 0.0
                    ' The 1e-6 threshold keeps float leftovers from triggering another pass.
                    If AccessHHIncrease(locat) > 0.000001 Then bool_carryon = True
                End If
            Next
            ' Called at most once, after both locations have been checked.
            If bool_carryon Then CalcInfraUseExtraBudgetWatSanNewTakeFromLower(R, 5, 3, AccessRate, AccessHH, AccessHHIncrease, AccessHHNew, PopulationLoc)
        End If
        Dim TotalCatLocSecExtraInvest As Single
        TotalCatLocSecExtraInvest = 0.0
        For locat = 1 To 2
            'InvestbyLocation is the extra investment Caused by this sector-loccation to add to other investment in that loacation (by demand taragets)'''
            InvestByLocationCap(R, Add_Categ, locat) = InvestByLocationCap(R, Add_Categ, locat) + (AccessHHIncrease(locat) * UnitCostDoll(locat))
            TotalCatLocSecExtraInvest = TotalCatLocSecExtraInvest + (AccessHHIncrease(locat) * UnitCostDoll(locat))

        Next
        ' INFRAINVESTNEWPUBSector is ByRef here, so this sum goes back to the caller and also
        ' feeds the total below, together with INFRAINVESTNEWTOTSector and
        ' ExtraFundUsedUpSoFar.
        INFRAINVESTNEWPUBSector = INFRAINVESTNEWPUBSector + TotalCatLocSecExtraInvest
        'Sector Total (Public + Private) INVESTMENT in New Physical Infra is now increased:
        INFRAINVESTNEWTOTSector = INFRAINVESTNEWPUBSector + PrivInvstSectorOnly
        ' Only the money turned into access (increase times unit cost) counts as used. When
        ' the population cap or a zero unit cost trims the increase, this can be less than
        ' ExtraFundReceived.
        ExtraFundUsedUpSoFar = ExtraFundUsedUpSoFar + TotalCatLocSecExtraInvest
    End Sub

  
    Private Sub HandleExtraFundNonWatSan(ByVal R As Integer,
                                         ByVal iINFRAINVESTNEWPUBShareRoadPaved As Single,
                                         ByVal iINFRAINVESTNEWPUBShareRoadUnPaved As Single,
                                         ByVal iINFRAINVESTNEWPUBShareElectricityGen As Single)
        Dim Max_ElecdemandHH As New Single?(10)
        Dim elec_need_HH_Accessdol As New Double?
        Dim additionalextrafundONSECHAND As Double
        Dim min_bound As New Double?
        Dim AveHHprovince As Single
        Dim AccessHHIncrease As Double
        Dim NewPhysStockDemThous As Double

        'First calculate the extra Fund available for infra by adding the proportional amount of change in Gov Budget =GDP*(Impact on GovBudget-1)
        'second multiply the remainig available fund by proportional rate of 5 to share it among the receiving sectors
        ExtraFundTotal(R) = (INFRABUDDEMNEW(R, 16) + INFRABUDDEMMNT(R, 16)) * (sInfraBudImpact(R) - 1.0)
        ExtraFundUsed(R) = 0
        TotalDemandFromCandidates(R) = 0
        ' Road and generation demand are fixed shares of the fund. The other slots are capped
        ' physical needs costed at unit cost.
        ExtraFundAllocated(R, 1) = ExtraFundTotal(R) * iINFRAINVESTNEWPUBShareRoadPaved
        TotalDemandFromCandidates(R) = TotalDemandFromCandidates(R) + ExtraFundAllocated(R, 1)
        'Then distribute the remainign origianl (about $5 billion among Infrastructure sectors by their % share if GDP.
        '5 is period of time in this model: the number of years the exta should be distribued.
        ExtraFundAllocated(R, 2) = ExtraFundTotal(R) * iINFRAINVESTNEWPUBShareRoadUnPaved
        TotalDemandFromCandidates(R) = TotalDemandFromCandidates(R) + ExtraFundAllocated(R, 2)
        ExtraFundAllocated(R, 3) = ExtraFundTotal(R) * iINFRAINVESTNEWPUBShareElectricityGen
        TotalDemandFromCandidates(R) = TotalDemandFromCandidates(R) + ExtraFundAllocated(R, 3)
        'Target rate of increase per year acceptable, set to 5 years before 100% sufficiency in rural elect
        'Considering the list of desired increases vs INFRAELECACC (below), pick the smaller as limit of INF-NEW for Rural Access
        Max_ElecdemandHH = Commons.Amin(5, (100 - INFRAELECACC(R, 2)) / 10)
        min_bound = Commons.AMAX(0, Commons.Amin(Max_ElecdemandHH, 100 - INFRAELECACC(R, 2)))
        'Target Annual Increase in Rural House Hold Access * Maximum Annual Increase possible (MAx_elecdemand) * All Rural  Households
        'Note that (10/HHSIZE(R))*(POP(R)-SPOPURBAN(R)) is all rural population (we say Total Pop - urban pop which is physical total population no indicators)

        elec_need_HH_Accessdol = min_bound * ((Population.sPOPTotal(R) - Population.SPOPURBAN(R)) * 10 / HHSIZE(R))
        ' Points times rural households times cost, divided by 1000 to get thousand dollars.
        ExtraFundAllocated(R, 4) = CSng(elec_need_HH_Accessdol * INFRAELECACCRURALCOST(R) / 1000.0) 'Convert from Dol to ThouDol
        TotalDemandFromCandidates(R) = TotalDemandFromCandidates(R) + ExtraFundAllocated(R, 4)

        'we need to check if this amount, wiht the unit cost and HH could access more than all-HH-Need being served
        Max_ElecdemandHH = Commons.Amin(5, (100 - INFRAELECACC(R, 1)) / 10)
        min_bound = Commons.AMAX(0, Commons.Amin(Max_ElecdemandHH, 100 - INFRAELECACC(R, 1)))
        elec_need_HH_Accessdol = min_bound * (Population.SPOPURBAN(R) * 10 / HHSIZE(R))
        ExtraFundAllocated(R, 5) = CSng(elec_need_HH_Accessdol * INFRAELECACCURBANCOST(R) / 1000.0) 'Convert from Dol to ThouDol
        TotalDemandFromCandidates(R) = TotalDemandFromCandidates(R) + ExtraFundAllocated(R, 5)


        'CALC_EXTRA_NEED_Agri_Irrig:
        Max_ElecdemandHH = Commons.Amin(5, 10 * Commons.AMAX(0, 1 - LANDIRAREAEQUIP(R) / landirareasat(R)))
        ' Example: equipped 80, saturation 100 gives a step of min(5, 10*0.2) = 2. Then
        ' min(2*80/100, 20) = 1.6 area units, never more than the gap to saturation.
        min_bound = Commons.AMAX(0, Commons.Amin(Max_ElecdemandHH * LANDIRAREAEQUIP(R) / 100, landirareasat(R) - LANDIRAREAEQUIP(R)))
        'LandIrr:
        ExtraFundAllocated(R, 6) = CSng(min_bound * LANDIRCOST(R) / 1000.0) 'Convert from Dol to ThouDol
        TotalDemandFromCandidates(R) = TotalDemandFromCandidates(R) + ExtraFundAllocated(R, 6)

        ' Below 1 the single national rate path is used. Otherwise the funding-gap path splits
        ' the need into two slots.
        If watsafenewsw < 1 Then
            Max_ElecdemandHH = Commons.Amin(5, (100 - SANITATION(R, 3)) / 10)
            min_bound = Commons.AMAX(0, Commons.Amin(Max_ElecdemandHH, 100 - SANITATION(R, 3)))
            elec_need_HH_Accessdol = min_bound * (POP(R) * 10 / HHSIZE(R))
            ExtraFundAllocated(R, 9) = CSng(elec_need_HH_Accessdol * SANITATIONCOST(R) / 1000.0) 'Convert from Dol to ThouDol
            TotalDemandFromCandidates(R) = TotalDemandFromCandidates(R) + ExtraFundAllocated(R, 9)
        Else
            CalcInfraFundingGapWatsanNew(R, 10, 9, SanitHH_Funding_Gap, sSanitHH, SANITHHCOSTLOWER, SANITHHCOSTHIGHER, sanithhcostlowershr)
            ' Slots 9 and 10 are read right after the call, so they must hold this step's
            ' values by then.
            TotalDemandFromCandidates(R) = TotalDemandFromCandidates(R) + ExtraFundAllocated(R, 9) + ExtraFundAllocated(R, 10)
        End If

        If watsafenewsw < 1 Then
            Max_ElecdemandHH = Commons.Amin(5, (100 - WATSAFE(R, 3)) / 10)
            min_bound = Commons.AMAX(0, Commons.Amin(Max_ElecdemandHH, 100 - WATSAFE(R, 3)))
            elec_need_HH_Accessdol = min_bound * (POP(R) * 10 / HHSIZE(R))
            ExtraFundAllocated(R, 7) = CSng(elec_need_HH_Accessdol * WATSAFECOST(R) / 1000.0) 'Convert from Dol to ThouDol
            TotalDemandFromCandidates(R) = TotalDemandFromCandidates(R) + ExtraFundAllocated(R, 7)
        Else
            CalcInfraFundingGapWatsanNew(R, 8, 7, WaterHH_Funding_Gap, sWaterHH, WATERHHCOSTLOWER, WATERHHCOSTHIGHER, waterhhcostlowershr)
            TotalDemandFromCandidates(R) = TotalDemandFromCandidates(R) + ExtraFundAllocated(R, 7) + ExtraFundAllocated(R, 8)
        End If

        Max_ElecdemandHH = Commons.Amin(5, (100 - WATWASTETREAT(R)) / 10)
        ' Unlike the access sectors, this scales by POP*10 with no household-size division.
        elec_need_HH_Accessdol = Commons.AMAX(0, Commons.Amin(Max_ElecdemandHH, 100 - WATWASTETREAT(R))) * POP(R) * 10
        ExtraFundAllocated(R, 11) = CSng(elec_need_HH_Accessdol * WATWASTETREATCOST(R) / 1000.0) 'Convert from Dol to ThouDol
        TotalDemandFromCandidates(R) = TotalDemandFromCandidates(R) + ExtraFundAllocated(R, 11)

        'Short plateau for Mobile:
        Max_ElecdemandHH = Commons.Amin(10, (ictmobilsaturation - ICTMOBIL(R)) / 5)
        ' Example: saturation 120, mobile 80 gives min(10, 40/5) = 8 points. A level above
        ' saturation gives 0.
        elec_need_HH_Accessdol = Commons.AMAX(0, Commons.Amin(Max_ElecdemandHH, ictmobilsaturation - ICTMOBIL(R))) * POP(R) * 10
        ExtraFundAllocated(R, 13) = CSng(elec_need_HH_Accessdol * ICTMOBILCOST(R) / 1000.0) 'Convert from Dol to ThouDol
        TotalDemandFromCandidates(R) = TotalDemandFromCandidates(R) + ExtraFundAllocated(R, 13)

        'Broad internet Access
        AveHHprovince = 50.0
        ' Broadband aims at a fixed level of 50 instead of a saturation value.
        Max_ElecdemandHH = Commons.Amin(10, (AveHHprovince - ICTBROAD(R)) / 5)
        elec_need_HH_Accessdol = Commons.AMAX(0, Commons.Amin(Max_ElecdemandHH, AveHHprovince - ICTBROAD(R))) * POP(R) * 10
        ExtraFundAllocated(R, 14) = CSng(elec_need_HH_Accessdol * ICTBROADCOST(R) / 1000.0) 'Convert from Dol to ThouDol
        TotalDemandFromCandidates(R) = TotalDemandFromCandidates(R) + ExtraFundAllocated(R, 14)

        'Short plateau for Mobile broad:
        Max_ElecdemandHH = Commons.Amin(10, (ictmobilsaturation - ICTBROADMOBIL(R)) / 5)
        elec_need_HH_Accessdol = Commons.AMAX(0, Commons.Amin(Max_ElecdemandHH, ictmobilsaturation - ICTBROADMOBIL(R))) * POP(R) * 10
        ExtraFundAllocated(R, 15) = CSng(elec_need_HH_Accessdol * ICTBROADMOBILCOST(R) / 1000.0) 'Convert from Dol to ThouDol
        TotalDemandFromCandidates(R) = TotalDemandFromCandidates(R) + ExtraFundAllocated(R, 15)

        'PhysStckDmndThou is the real hard infra that is what we are after(in thousand $)
        'More is the fund allocated, more is that.
        '$Thou per Unit (ThouDol)= New Physical Stock Demand (Thou) * $Thou per UNit ($Thou)
        'New Physical Stock Demand (Thou) (PhysStckDmndThou)= $Thou per Unit ($Thou)/$Thou per Unit ($Thou)

        'Calculating Infra New Construction for Roads (New) based on the published data:
        Dim roadkm As Double
        ' All demand slots must already be in TotalDemandFromCandidates, because each call
        ' below divides its slot by that total. Any slot added later would make the shares sum
        ' past 1.
        roadkm = LANDAREA(R) * INFRAROAD(R) * INFRAROADPAVEDPCNT(R) / 100
        'calculate in $1000 (NewPhysical stock demand*Unit cost in Thousand= Investment in $1000
        CalcInfraUseExtraBudget(roadkm, INFRAROADPAVEDCOST(R) * 1000, ExtraFundAllocated(R, 1), INFRAINVESTNEWPUB(R, 1), INFRAINVESTNEW(R, 1), ExtraFundTotal(R), TotalDemandFromCandidates(R), ExtraFundUsed(R))
        ' Computed from the density and paved share before they are updated below. Both
        ' lengths must be known before the update.
        Dim roadkmun As Double
        roadkmun = LANDAREA(R) * INFRAROAD(R) * (100 - INFRAROADPAVEDPCNT(R)) / 100
        CalcInfraUseExtraBudget(roadkmun, INFRAROADUNPAVEDCOST(R) * 1000, ExtraFundAllocated(R, 2), INFRAINVESTNEWPUB(R, 2), INFRAINVESTNEW(R, 2), ExtraFundTotal(R), TotalDemandFromCandidates(R), ExtraFundUsed(R))
        'Update Road Density and Road Paved Shares:
        INFRAROAD(R) = (roadkm + roadkmun) / LANDAREA(R)
        INFRAROADPAVEDPCNT(R) = 100.0 * roadkm / (roadkm + roadkmun)

        ' Round trip: the capacity is scaled up here and divided back with the same factor.
        ' The 1e-6 floor on POP keeps that division finite.
        NewPhysStockDemThous = INFRAELECGENCAP(R) * POP(R) * 1000.0 'In thousand people
        CalcInfraUseExtraBudget(NewPhysStockDemThous, INFRAELECGENCOST(R), ExtraFundAllocated(R, 3), INFRAINVESTNEWPUB(R, 3), INFRAINVESTNEW(R, 3), ExtraFundTotal(R), TotalDemandFromCandidates(R), ExtraFundUsed(R))
        'Due to possibility that Private investor put more that Pub is distributing, Reserve Cap can get negative:
        INFRAELECGENCAP(R) = NewPhysStockDemThous / (AMAX(1.0E-06, POP(R)) * 1000.0)

        'Calculating Infra New Constrn only for 2 Electricity Access Types(urban and rural) and Based Investment per household accessing and rate of HHs part of toatl population at constructn link to be specified in advance.
        If sPOPTotal(R) > SPOPURBAN(R) Then
            ' Skipped when there is no rural population, which keeps the division back into a
            ' rate away from zero.
            additionalextrafundONSECHAND = INFRAELECACC(R, 2) * ((sPOPTotal(R) - SPOPURBAN(R)) * 10 / HHSIZE(R))
            CalcInfraUseExtraBudget(additionalextrafundONSECHAND, INFRAELECACCRURALCOST(R), ExtraFundAllocated(R, 4), INFRAINVESTNEWPUB(R, 4), INFRAINVESTNEW(R, 4), ExtraFundTotal(R), TotalDemandFromCandidates(R), ExtraFundUsed(R))
            INFRAELECACC(R, 2) = additionalextrafundONSECHAND / ((sPOPTotal(R) - SPOPURBAN(R)) * 10 / HHSIZE(R))
        End If

        'Calculating Infra New Constrn only for 2 Electricity Access Types(urban and rural) and Based Investment per household accessing and rate of HHs part of toatl population at constructn link to be specified in advance.
        'For urban only for now.
        additionalextrafundONSECHAND = INFRAELECACC(R, 1) * (SPOPURBAN(R) * 10 / HHSIZE(R))
        CalcInfraUseExtraBudget(additionalextrafundONSECHAND, INFRAELECACCURBANCOST(R), ExtraFundAllocated(R, 5), INFRAINVESTNEWPUB(R, 5), INFRAINVESTNEW(R, 5), ExtraFundTotal(R), TotalDemandFromCandidates(R), ExtraFundUsed(R))
        INFRAELECACC(R, 1) = additionalextrafundONSECHAND / (SPOPURBAN(R) * 10 / HHSIZE(R))
        ' Population-weighted average. Example: urban 60 at 90 and rural 40 at 50 gives (54 +
        ' 20)/100 = 74.
        INFRAELECACC(R, 3) = (SPOPURBAN(R) * INFRAELECACC(R, 1) + (sPOPTotal(R) - SPOPURBAN(R)) * INFRAELECACC(R, 2)) / sPOPTotal(R)


        'Recalculate demand by using all need has been assigned to additional extra funding
        AccessHHIncrease = LANDIRAREAEQUIP(R)
        CalcInfraUseExtraBudget(AccessHHIncrease, LANDIRCOST(R), ExtraFundAllocated(R, 6), INFRAINVESTNEWPUB(R, 6), INFRAINVESTNEW(R, 6), ExtraFundTotal(R), TotalDemandFromCandidates(R), ExtraFundUsed(R))
        LANDIRAREAEQUIP(R) = AccessHHIncrease

        'Mobile
        AccessHHIncrease = ICTMOBIL(R) * POP(R) * 10
        CalcInfraUseExtraBudget(AccessHHIncrease, ICTMOBILCOST(R), ExtraFundAllocated(R, 13), INFRAINVESTNEWPUB(R, 13), INFRAINVESTNEW(R, 13), ExtraFundTotal(R), TotalDemandFromCandidates(R), ExtraFundUsed(R))
        ICTMOBIL(R) = AccessHHIncrease / AMAX(1.0E-06, POP(R)) / 10.0
        'Broadband
        AccessHHIncrease = ICTBROAD(R) * POP(R) * 10
        CalcInfraUseExtraBudget(AccessHHIncrease, ICTBROADCOST(R), ExtraFundAllocated(R, 14), INFRAINVESTNEWPUB(R, 14), INFRAINVESTNEW(R, 14), ExtraFundTotal(R), TotalDemandFromCandidates(R), ExtraFundUsed(R))
        ICTBROAD(R) = AccessHHIncrease / AMAX(1.0E-06, POP(R)) / 10.0

        'Mobile broadband
        AccessHHIncrease = ICTBROADMOBIL(R) * POP(R) * 10
        CalcInfraUseExtraBudget(AccessHHIncrease, ICTBROADMOBILCOST(R), ExtraFundAllocated(R, 15), INFRAINVESTNEWPUB(R, 15), INFRAINVESTNEW(R, 15), ExtraFundTotal(R), TotalDemandFromCandidates(R), ExtraFundUsed(R))
        ICTBROADMOBIL(R) = AccessHHIncrease / AMAX(1.0E-06, POP(R)) / 10.0

        'Total public investment in new infrastructure over all types
        INFRAINVESTNEWPUB(R, 16) = 0
        ' Slot 16 is zeroed first so the sum reflects only this step's per-type figures.
        For ii = 1 To NInfraType
            INFRAINVESTNEWPUB(R, 16) = INFRAINVESTNEWPUB(R, 16) + INFRAINVESTNEWPUB(R, ii)
        Next
    End Sub


End Module
