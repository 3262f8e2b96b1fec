' Advances infrastructure for a forecast year after the first by copying the unconstrained values
' into the *DEM arrays, then working through each region in turn. For each region it sums public
' new and maintenance investment, compares the government budget with the required infrastructure
' spending, and either scales stocks back to what the budget affords or passes a surplus on. It
' then derives the road quality index and solid-fuel use, and rolls current values into the
' s-prefixed previous-year arrays that the next year's call reads. All state lives in shared
' module-level arrays, and SubAllYearsForIFsInfra runs only after every region is done.
Option Strict Off
Option Explicit On

Imports IFs.Data

Partial Public Module Infrastructure

    Public Sub IFsInfra3AllbutFirstYear(context As IForecastContext)
        Dim i As Integer
        Dim RegionName As String
        Dim InfraRoadRaiNew As Single
        Dim MinInfraRoadRai As Single

        ' Taken before the region loop, so the *DEM arrays keep the values before any budget
        ' constraint below rewrites them; 1-D arrays copy NR + 1 entries (index 0 to NR), while
        ' the two-dimensional arrays copy their full Length.
        Array.Copy(INFRAROAD, INFRAROADDEM, NR + 1)
        Array.Copy(INFRAROADDEM, sINFRAROADDEM, NR + 1)
        Array.Copy(INFRAROADPAVEDPCNT, INFRAROADPAVEDPCNTDEM, NR + 1)
        Array.Copy(INFRAROADRAI, INFRAROADRAIDEM, NR + 1)
        Array.Copy(INFRAELECACC, INFRAELECACCDEM, INFRAELECACC.Length)
        Array.Copy(INFRAELECGENCAP, INFRAELECGENCAPDEM, NR + 1)
        Array.Copy(SANITATION, SANITATIONDEM, SANITATION.Length)
        Array.Copy(WATSAFE, WATSAFEDEM, WATSAFE.Length)
        Array.Copy(WATWASTETREAT, WATWASTETREATDEM, NR + 1)
        Array.Copy(LANDIRAREAEQUIP, LANDIRAREAEQUIPDEM, NR + 1)
        Array.Copy(INFRATELE, INFRATELEDEM, NR + 1)
        Array.Copy(ICTMOBIL, ICTMOBILDEM, NR + 1)
        Array.Copy(ICTBROAD, ICTBROADDEM, NR + 1)
        Array.Copy(ICTBROADMOBIL, ICTBROADMOBILDEM, NR + 1)
        For r = 1 To NR
            RegionName = GRPS(1, r)
            sErrorSub = PrevsErrorSub & " " & RegionName & " Finance Post Govt Budget"
            ' Column 16 holds the total over all infrastructure types, so it is zeroed here and
            ' then accumulated inside the loop.
            INFRAINVESTNEWPUB(r, 16) = 0.0R
            INFRAINVESTMAINTPUB(r, 16) = 0.0R
            For k = 1 To NInfraType
                INFRAINVESTNEWPUB(r, k) = INFRAINVESTNEW(r, k) * infrainvnewpubshrm(r, k)
                INFRAINVESTMAINTPUB(r, k) = INFRAINVESTMAINT(r, k) * infrainvmaintpubshrm(r, k)
                INFRAINVESTNEWPUB(r, 16) = INFRAINVESTNEWPUB(r, 16) + INFRAINVESTNEWPUB(r, k)
                INFRAINVESTMAINTPUB(r, 16) = INFRAINVESTMAINTPUB(r, 16) + INFRAINVESTMAINTPUB(r, k)
            Next k
            Dim BudImpact As Single?
            If infrafinon = 1 Then
                ' Total required public spending for the region, taken from the column-16 totals
                ' of new and maintenance budget demand.
                Dim TotInfraBudgetReq = (INFRABUDDEMNEW(r, 16) + INFRABUDDEMMNT(r, 16))
                'SocioPol.InfraCostGDSInfraRI uses the same index as INFRAINVEST
                TotInfraBudgetReq = TotInfraBudgetReq * InfraCostGDSInfraRI(r) ' Only includes New Pub and Maint Pub
                If (gdsnormalize <> 0) Then
                    Dim GDSInfraFracChange, GDSGrantsAndDonations, GDSInfraTrgInvestFracOfGDP, GDSNewDonation As Single
                    Dim GDSInterestRateOnBox, GDSNewGrants, GDSInfraFinance, GDSInvestInfra As Double
                    'IMF GFS Manual 5.95:
                    '"Grants are reported on a cash basis only when the funds are actually paid by the parent government. Grants revenues, from other levels of government or foreign governments, are reported on an accrual basis."
                    'In the GDS dataset, we only have accrual data for several countires, so cash data are used, which cause overestimation of grant revenues.
                    'For countries without accrual data, we should consider adding adjustment factors to GDS grant variables to make them on an accrual basis. Theoretically speaking, these adjustment factors (ratio of accrual revenue to cash revenue) are especially high in years with major investment projects 
                    If gdsm(r, 5) <= 1 Then GDSInfraFracChange = 0.005 Else GDSInfraFracChange = 1#
                    GDSInterestRateOnBox = 0.2
                    GDSGrantsAndDonations = GDS(r, 5) / GDP(r)
                    ' Example: smoothed share 0.01, step 0.005 and grants 0.03 of GDP give a
                    ' target of min(0.015, 0.03) = 0.015, which the next line caps again at 1.05
                    ' times the requirement over GDP.
                    GDSInfraTrgInvestFracOfGDP = Amin(sGDSInfraInvest(r) + GDSInfraFracChange, GDSGrantsAndDonations)
                    'setting the minimum to be the same as infraBudgetImpact * 1.05 is large enough to catch up with the Government Gross Fixed Capital Formation gradually.
                    GDSInfraTrgInvestFracOfGDP = Amin(1.05 * TotInfraBudgetReq / GDP(r), GDSInfraTrgInvestFracOfGDP)
                    ' Extra funds not used last time are banked in GDSInfraBox, and 20% of the box
                    ' is drawn out as financing this year.
                    GDSNewGrants = Amax(0.0R, ExtraFundTotal(r) - ExtraFundUsed(r))
                    GDSInfraBox(r) = GDSInfraBox(r) + GDSNewGrants
                    GDSInfraFinance = Amax(0.0R, GDSInfraBox(r) * GDSInterestRateOnBox)

                    ' Money spent is the target share of GDP plus the drawdown; any grants above
                    ' the target are put in the box on the next steps.
                    GDSInvestInfra = GDSInfraTrgInvestFracOfGDP * GDP(r) + GDSInfraFinance
                    GDSNewDonation = Amax(0.0F, GDSGrantsAndDonations - GDSInfraTrgInvestFracOfGDP) * GDP(r)
                    ' The extra-fund counters are cleared so they collect only the next year's
                    ' amounts.
                    ExtraFundTotal(r) = 0.0R
                    TotalDemandFromCandidates(r) = 0.0R
                    ExtraFundUsed(r) = 0.0R

                    ' The box loses what was drawn and gains the unspent grants, and is floored at
                    ' zero.
                    GDSInfraBox(r) = CSng(Amax(0.0R, GDSInfraBox(r) + GDSNewDonation - GDSInfraFinance))

                    ' Smooths the invested share of GDP over time, 80% last value and 20% new;
                    ' this is the base the next year's step limit works from.
                    sGDSInfraInvest(r) = 0.8 * sGDSInfraInvest(r) + 0.2 * (GDSInvestInfra / GDP(r))
                    ' Ratio of available to required spending, with the requirement floored at
                    ' 0.0001 to avoid dividing by zero; for example, 90 available against 100
                    ' required gives 0.9.
                    BudImpact = GDSInvestInfra / Amax(0.0001F, TotInfraBudgetReq)
                    sInfraBudImpact_WatSanNew(r) = BudImpact.Value
                    For i = 1 To NInfraType
                        sInfraBudImpactByType(r, i) = BudImpact.Value
                    Next
                    ' The threshold just under 1 stops rounding noise from triggering the shortage
                    ' allocation.
                    If BudImpact < 0.99999999 Then Call InfraBudgetAllocationWithShortage(r, GDSInvestInfra, sInfraBudImpactByType, BudImpact)
                Else
                    ' Without normalization the ratio uses GDS(r, 5) directly, with no box,
                    ' smoothing or target caps.
                    BudImpact = GDS(r, 5) / Amax(0.0001, TotInfraBudgetReq)
                    For i = 1 To NInfraType
                        sInfraBudImpactByType(r, i) = BudImpact.Value
                    Next
                End If
                sInfraBudImpact(r) = BudImpact.GetValueOrDefault()

                ' On a shortage each infrastructure type is passed to CalcInfraBudgetImpact as a
                ' current amount and the previous year's amount, and whatever remains in
                ' BudgetAvailable after the call is written back as the constrained stock.
                If sInfraBudImpact(r) < 0.99999999 Then
                    Dim BudgetAvailable, RoadMaint, RoadDemand, IRI As Double

                    ' Paved road length: land area times road density times the paved percent;
                    ' RoadDemand is the same quantity from the previous year's values.
                    BudgetAvailable = (LandArea(r) * INFRAROAD(r) * INFRAROADPAVEDPCNT(r) / 100) 'Line 6
                    RoadDemand = LandArea(r) * sINFRAROAD(r) * sinfraroadpavedpcnt(r) / 100
                    'Infrastructure maintenance roads
                    Dim PavedRoadMaint As Double
                    ' Keeps the paved length before the constraint, so the amount cut can be
                    ' measured after the call.
                    PavedRoadMaint = BudgetAvailable
                    CalcInfraBudgetImpact(r, BudgetAvailable, RoadDemand, INFRAROADPAVEDCOST(r) * 1000, 1, False) 'Line 3 and 4
                    RoadMaint = BudgetAvailable

                    BudgetAvailable = (LandArea(r) * INFRAROAD(r) * (100 - INFRAROADPAVEDPCNT(r)) / 100) 'Line 7
                    RoadDemand = LandArea(r) * sINFRAROAD(r) * (100 - sinfraroadpavedpcnt(r)) / 100

                    Dim UnPavedRoadCost As Double = 0
                    Dim PavedTransferToUnPavedBudget As Double = 0
                    ' Only when a road quality target or setting is active is the paved cut moved
                    ' to unpaved roads, up to the unpaved shortfall; for example, 5 cut from paved
                    ' roads and an unpaved gap of 3 moves 3.
                    If (INFRAROADRAITRGTYr(r) > 0 Or INFRAROADRAISETar(r) > 0) Then
                        UnPavedRoadCost = Amax(0, RoadDemand - BudgetAvailable)
                        PavedTransferToUnPavedBudget = Amax(0, PavedRoadMaint - RoadMaint)
                        PavedTransferToUnPavedBudget = Amin(UnPavedRoadCost, PavedTransferToUnPavedBudget)
                    End If
                    BudgetAvailable = BudgetAvailable
                    ' The moved amount is removed from the unpaved demand before the call and
                    ' added back to the unpaved result afterwards.
                    RoadDemand = RoadDemand - PavedTransferToUnPavedBudget
                    CalcInfraBudgetImpact(r, BudgetAvailable, RoadDemand, INFRAROADUNPAVEDCOST(r) * 1000, 2, False)
                    IRI = BudgetAvailable + PavedTransferToUnPavedBudget
                    ' IRI is the total road length, paved plus unpaved, from which density and
                    ' paved share are recomputed; for example, 40 paved and 60 unpaved give a
                    ' density of 100 over land area and 40 percent paved.
                    IRI = RoadMaint + IRI
                    ' 
                    INFRAROAD(r) = IRI / LandArea(r)                               'Line 6
                    INFRAROADPAVEDPCNT(r) = 100 * RoadMaint / IRI                  'Line 7

                    ' Total generating capacity now against last year, with population scaled by
                    ' 1000; the result is turned back into per-capita capacity with a floor of
                    ' 0.0001.
                    BudgetAvailable = INFRAELECGENCAP(r) * POP(r) * 1000 'Line 13
                    RoadDemand = sINFRAELECGENCAP(r) * sPOPTotal(r) * 1000
                    Dim roadIRE As Double = BudgetAvailable - RoadDemand
                    CalcInfraBudgetImpact(r, BudgetAvailable, RoadDemand, INFRAELECGENCOST(r), 3, False)
                    INFRAELECGENCAP(r) = Amax(0.0001, BudgetAvailable / POP(r) / 1000)              'Line 15

                    ' Can seldom dwindle Rural need too much if (POP(r) - POPURBAN(r)) == 0 will cause error then
                    If sPOPTotal(r) - SPOPURBAN(r) <> 0 Then
                        ' Rural access is scaled by rural population times 10 over household size,
                        ' and the same scaling is undone after the call.
                        BudgetAvailable = INFRAELECACC(r, 2) * ((sPOPTotal(r) - SPOPURBAN(r)) * 10 / HHSIZE(r)) '      'Line 46
                        RoadDemand = sINFRAELECACC(r, 2) * (sPopTotal1(r) - sPopUrban1(r)) * 10 / sHHSIZE(r)
                        CalcInfraBudgetImpact(r, BudgetAvailable, RoadDemand, INFRAELECACCRURALCOST(r), 4, False)
                        INFRAELECACC(r, 2) = Amax(0.0001, BudgetAvailable * HHSIZE(r) / (sPOPTotal(r) - SPOPURBAN(r)) / 10)  'Line 46
                    End If

                    BudgetAvailable = INFRAELECACC(r, 1) * (SPOPURBAN(r) * 10 / HHSIZE(r)) '      'Line 45
                    RoadDemand = sINFRAELECACC(r, 1) * sPopUrban1(r) * 10 / sHHSIZE(r)
                    CalcInfraBudgetImpact(r, BudgetAvailable, RoadDemand, INFRAELECACCURBANCOST(r), 5, False)
                    INFRAELECACC(r, 1) = Amax(0.0001, BudgetAvailable * HHSIZE(r) / SPOPURBAN(r) / 10)       'Line 45

                    ' Total access is the population-weighted average of urban and rural access;
                    ' for example, 60 urban at 90 and 40 rural at 50 give (5400 + 2000) / 100 =
                    ' 74.
                    INFRAELECACC(r, 3) = (SPOPURBAN(r) * INFRAELECACC(r, 1) + (sPOPTotal(r) - SPOPURBAN(r)) * INFRAELECACC(r, 2)) / sPOPTotal(r)
                    'Line 16
                    BudgetAvailable = INFRATELE(r) * POP(r) * 10            'Line 33
                    RoadDemand = SINFRATELE(r) * sPOPTotal(r) * 10
                    CalcInfraBudgetImpact(r, BudgetAvailable, RoadDemand, INFRATELECOST(r), 12, False)
                    INFRATELE(r) = BudgetAvailable / POP(r) / 10
                    'Line 34
                    BudgetAvailable = ICTMOBIL(r) * POP(r) * 10             'Line 36
                    Dim sICTMobilTot As Double = SICTMobil(r) * sPOPTotal(r) * 10
                    ' The telephone, mobile and broadband types pass True as the last argument,
                    ' while roads, electricity and irrigation pass False.
                    CalcInfraBudgetImpact(r, BudgetAvailable, sICTMobilTot, ICTMOBILCOST(r), 13, True)
                    ICTMOBIL(r) = BudgetAvailable / POP(r) / 10
                    'Line 37
                    BudgetAvailable = ICTBROAD(r) * POP(r) * 10              'Line 38
                    Dim sICTBROADTot As Single = SICTBroad(r) * sPOPTotal(r) * 10
                    CalcInfraBudgetImpact(r, BudgetAvailable, sICTBROADTot, ICTBROADCOST(r), 14, True)
                    ICTBROAD(r) = BudgetAvailable / POP(r) / 10
                    'Line 39
                    BudgetAvailable = ICTBROADMOBIL(r) * POP(r) * 10         'Line 40
                    Dim sICTBROADMOBILTot As Double = SICTBroadMobil(r) * sPOPTotal(r) * 10
                    CalcInfraBudgetImpact(r, BudgetAvailable, sICTBROADMOBILTot, ICTBROADMOBILCOST(r), 15, True)
                    ICTBROADMOBIL(r) = BudgetAvailable / POP(r) / 10
                    'Line 41
                    BudgetAvailable = LANDIRAREAEQUIP(r)                        'Line 42
                    ' Irrigated area is already a total amount, so it goes in and comes out with
                    ' no scaling.
                    CalcInfraBudgetImpact(r, BudgetAvailable, slandirareaequip(r), LANDIRCOST(r), 6, False)
                    LANDIRAREAEQUIP(r) = BudgetAvailable

                ElseIf sInfraBudImpact(r) > 1.0R Then
                    ' With a surplus the extra money goes to HandleExtraFundNonWatSan, along with
                    ' the public investment shares of types 1 to 3.
                    HandleExtraFundNonWatSan(r, iInfraInvestNewPubShr(r, 1), iInfraInvestNewPubShr(r, 2), iInfraInvestNewPubShr(r, 3))
                End If      'sInfraBudImpact(r) < 0.99999999
            End If      '  infrafinon == 1
            ' The road quality index is a log-linear function of income per unit of land and road
            ' length per person; the floors keep both logarithms defined when area, roads or
            ' population are zero.
            IncomeDensityLand = sgdpp(r) * 1000 / Amax(LandArea(r), 0.0001F)
            TotalRoadsDensityPop = Amax(0.000001F, INFRAROAD(r)) * LandArea(r) * 1000 / Amax(sPOPTotal(r), 0.000001F)
            infraroadraicalc = 100 * Math.Exp(-3.55820835391394 + 0.132781679654008 * Math.Log(IncomeDensityLand.Value) + 0.239067182377656 * Math.Log(TotalRoadsDensityPop.Value))
            ' A positive shift fades out over 500 and a negative one over 100, judging by the
            ' arguments passed to ConvergeOverTime.
            If INFRAROADRAIShift(r) > 0 Then
                InfraRoadRaiNew = ConvergeOverTime(INFRAROADRAIShift(r), 0, 500)
            Else
                InfraRoadRaiNew = ConvergeOverTime(INFRAROADRAIShift(r), 0, 100)
            End If
            INFRAROADRAI(r) = infraroadraicalc + InfraRoadRaiNew
            ' The index is capped at 100 or at last year's value if that is higher, so it rises
            ' above 100 only by holding earlier levels, and it is floored at 0.001.
            MinInfraRoadRai = Amax(100.0F, sINFRAROADRAI(r))
            INFRAROADRAI(r) = Amax(0.001, Amin(MinInfraRoadRai, INFRAROADRAI(r)))
            INFRAROADTOTAL(r) = LANDAREA(r) * INFRAROAD(r) * 1000         'Line 8

            Dim SolFuelGDPPCP As Single
            If ensolflhldsw = 0 Then
                SolFuelGDPPCP = Amin(GDPPCP(r), 500)
                ' Income is capped at 500 before the fitted function is applied, and the result is
                ' then turned into a percent with a logistic function.
                AnalFunc("Percent of People using Primarily Solid Fuels (Full Model 2010)", {SolFuelGDPPCP, INFRAELECACC(r, 3), 100 * SPOPURBAN(r) / POP(r)}, cVal, {"GDPPCP", "INFRAELECACC", "PopUrban%"}, context)
                cVal = cVal * -1
                ' A Double overflows in Math.Exp above about 709, where the share would be about
                ' zero anyway, so the prediction is set to 0 directly.
                If cVal > 709 Then
                    Prediction = 0
                Else
                    Prediction = 100 / (Math.Exp(cVal) + 1)
                End If

                Dim EnSolfualCrwth As Single
                Dim EnSolFuelStdErr As Single
                EnSolfualCrwth = 14.5
                ' A multiplicative standard-error shift applies only when a set-target value is
                ' given without a target year; otherwise the factor is 1.
                If (ensolfuelsetar(r) <> 0) And (ensolfueltrgtyr(r) = 0) Then
                    EnSolFuelStdErr = StdErrorMultShift(EnSolfualCrwth, Prediction,
                                                           ENSOLFUELShift(r), ENSOLFUELShift(r),
                                                           ensolfuelsetar(r), FirstYear + ensolfuelseyrtar(r),
                                                           FirstYear + IY - 1, ENSOLFUELI(r), FirstYear)
                Else
                    EnSolFuelStdErr = 1
                End If

                ENSOLFUEL(r) = Prediction * ENSOLFUELShift(r) * EnSolFuelStdErr

                ' With a target year, the value is held at or below a straight line from the
                ' initial value to the target; for example, initial 40, target 10 over 20 years at
                ' year 5 gives 40 - 5 * 30 / 20 = 32.5, staying at 10 after year 20, and a target
                ' above the initial value gives a flat line.
                If (ensolfueltrgtyr(r) > 0) And (ensolfuelsetar(r) = 0) Then
                    Dim ensolfuelMin As Single
                    Dim Ensolfuelmins As Single

                    ensolfuelMin = Amin(ensolfueltrgtval(r), ENSOLFUELI(r))
                    Ensolfuelmins = ENSOLFUELI(r) - Amin(ensolfueltrgtyr(r), IY - 1) * (ENSOLFUELI(r) - ensolfuelMin) / ensolfueltrgtyr(r)
                    ENSOLFUEL(r) = Amin(Ensolfuelmins, ENSOLFUEL(r))
                End If

                ENSOLFUEL(r) = ENSOLFUEL(r) * ensolfuelm(r)
                ' After the multiplier the share is clamped to 0 to 100 percent.
                ENSOLFUEL(r) = Amin(Amax(ENSOLFUEL(r), 0.0F), 100.0F)
            Else
                ' When the switch is non-zero, solid-fuel use stays at its initial value.
                ENSOLFUEL(r) = ENSOLFUELI(r)
            End If

            sENSOLFUEL(r) = ENSOLFUEL(r)

            sINFRAELEC(r) = INFRAELEC(r)
            sINFRAROAD(r) = INFRAROAD(r)
            sinfraroadpavedpcnt(r) = INFRAROADPAVEDPCNT(r)
            sINFRANET(r) = INFRANET(r)

            ' Each two-years-back value is saved before its previous-year value is overwritten;
            ' swapping the two lines would make both hold this year's value.
            SSINFRATELE(r) = SINFRATELE(r)
            SINFRATELE(r) = INFRATELE(r)
            SINFRATELEOLD(r) = INFRATELEOLD(r)
            ' Keeps INFRATELEMin from ever falling, as it rises to INFRATELEOLD whenever that is
            ' larger.
            INFRATELEMin(r) = Amax(INFRATELEMin(r), INFRATELEOLD(r))

            sINFRAELECGENCAP(r) = INFRAELECGENCAP(r)
            ' Stores total capacity as well as per-capita capacity, taken after the budget
            ' constraint.
            sInfraElecGenCapTot(r) = INFRAELECGENCAP(r) * POP(r)
            SICTMobil(r) = ICTMOBIL(r)
            SICTBroad(r) = ICTBROAD(r)
            SICTBroadMobil(r) = ICTBROADMOBIL(r)
            slandirareaequip(r) = LANDIRAREAEQUIP(r)
            sHHSIZE(r) = HHSIZE(r)
            SEnDem(r) = ENDEM(r)
            sENDEMSH(r) = ENDEMSH(r)

            For geo = 1 To NLocation
                ' Same order as for telephones: the older copy is taken before sINFRAELECACC gets
                ' this year's access for each location.
                ssINFRAELECACC(r, geo) = sINFRAELECACC(r, geo)

                sINFRAELECACC(r, geo) = INFRAELECACC(r, geo)
            Next

            sENELECSHRENDEM(r) = ENELECSHRENDEM(r)
            sINFRAROADRAI(r) = INFRAROADRAI(r)
            sGDPPCP(r) = GDPPCP(r)
            sgdpp(r) = GDPP(r)
            sLANDAREA(r) = LANDAREA(r)

        Next r
        ' Runs once after all regions are done, so it sees every region's updated and
        ' previous-year values.
        Call SubAllYearsForIFsInfra(context)
    End Sub

End Module
