' Moves household water and sanitation service shares forward one year for every region, for urban
' (slot 1), rural (slot 2) and population-weighted total (slot 3), each over five service
' categories. IFsInfraWATSANNew2AllbutFirstYear copies demand shares into the service arrays. When
' the switches are on, it also runs the budget-driven investment or extra-budget calls, rescales
' shares to 100 and rolls category investments into the INFRAINVEST columns. It then hands off to
' IFsInfraWATSANNewAllYears, which turns shares into population counts and totals and records time
' paths. That routine can also run a second fractional-logit model whose first-year gap to
' observed shares is carried forward, and it writes the grouped results to the database.
Imports System.Math
Imports System.Threading.Tasks.Dataflow
Imports IFs

Partial Public Module Infrastructure

    ''' <summary>
    ''' Loops over regions 1 to NR. The investment, rescaling and column steps run only when
    ''' watsafenewsw and infrafinon both equal 1; otherwise the shares are just the demand values
    ''' and the INFRAINVEST columns keep what they held.
    ''' </summary>
    Public Sub IFsInfraWATSANNew2AllbutFirstYear(context As IFs.Data.IForecastContext)
        Dim i As Integer
        Dim k, l As Integer
        For i = 1 To NR
            ' update distribution of water of new categories from Demand solutions
            ' HOUSEHOLDS AND URBAN-RURAL BALANCE FIXED AT FIRST YEAR VALUES
            For j = 1 To 2
                For k = 1 To 5
                    ' Urban and rural shares come straight from the demand solution; the total
                    ' slot is rebuilt from them later in IFsInfraWATSANNewAllYears.
                    WATERHH(i, k, j) = WATERHHDEM(i, k, j)
                    SANITHH(i, k, j) = SANITHHDEM(i, k, j)
                Next
            Next
            ' if simulating Water Sanitation New scenario
            If watsafenewsw = 1 And infrafinon = 1 Then
                ' A budget impact below 1 recomputes investment from zero, above 1 spends extra
                ' funds, and exactly 1 leaves the arrays as just set.
                If sInfraBudImpact_WatSanNew(i) < 1 Then
                    ' Only the urban and rural slots are cleared; slot 3 is summed again in
                    ' IFsInfraWATSANNewAllYears.
                    For j = 1 To 2
                        For k_bis = 1 To 5
                            WATERHHINVESTCAP(i, k_bis, j) = 0 ' reset back to not propagate through time
                            WATERHHINVESTMAINT(i, k_bis, j) = 0
                            SANITHHINVESTCAP(i, k_bis, j) = 0 ' reset back to not propagate through time
                            SANITHHINVESTMAINT(i, k_bis, j) = 0
                        Next
                    Next

                    ' Water uses budget-impact columns 7 and 8, and sanitation uses 9 and 10, the
                    ' same columns their investments are later summed into.
                    CalcInfraInvestWatSanNew(i, WATERHHCOSTLOWER, WATERHHCOSTHIGHER, WATERHHDEM, WaterHHBF, sWaterHH, WATERHH, waterhhlifelowcost, waterhhlifehighcost, waterhhcostlowershr, WATERHHINVESTCAP, WATERHHINVESTMAINT, sInfraBudImpactByType(i, 7), sInfraBudImpactByType(i, 8), True)
                    CalcInfraInvestWatSanNew(i, SANITHHCOSTLOWER, SANITHHCOSTHIGHER, SANITHHDEM, SanitHHBF, sSanitHH, SANITHH, sanithhlifelowcost, sanithhlifehighcost, sanithhcostlowershr, SANITHHINVESTCAP, SANITHHINVESTMAINT, sInfraBudImpactByType(i, 9), sInfraBudImpactByType(i, 10), True)
                ElseIf (sInfraBudImpact_WatSanNew(i) > 1) Then
                    ' Water
                    CalcInfraUseExtraBudgetWatSanNew(i, 5, WATERHH, WaterHH_Funding_Gap, WATERHHCOSTLOWER, WATERHHCOSTHIGHER, waterhhcostlowershr, WATERHHINVESTCAP, ExtraFundAllocated(i, 7), INFRAINVESTNEWPUB(i, 7), INFRAINVESTNEW(i, 7), ExtraFundTotal(i), TotalDemandFromCandidates(i), ExtraFundUsed(i))
                    ' Each service gets two calls, one passing 5 with column 7 or 9 and one
                    ' passing 4 with column 8 or 10. All four calls receive the same
                    ' ExtraFundTotal, TotalDemandFromCandidates and ExtraFundUsed entries for the
                    ' region.
                    CalcInfraUseExtraBudgetWatSanNew(i, 4, WATERHH, WaterHH_Funding_Gap, WATERHHCOSTLOWER, WATERHHCOSTHIGHER, waterhhcostlowershr, WATERHHINVESTCAP, ExtraFundAllocated(i, 8), INFRAINVESTNEWPUB(i, 8), INFRAINVESTNEW(i, 8), ExtraFundTotal(i), TotalDemandFromCandidates(i), ExtraFundUsed(i))
                    ' SANITATION
                    CalcInfraUseExtraBudgetWatSanNew(i, 5, SANITHH, SanitHH_Funding_Gap, SANITHHCOSTLOWER, SANITHHCOSTHIGHER, sanithhcostlowershr, SANITHHINVESTCAP, ExtraFundAllocated(i, 9), INFRAINVESTNEWPUB(i, 9), INFRAINVESTNEW(i, 9), ExtraFundTotal(i), TotalDemandFromCandidates(i), ExtraFundUsed(i))
                    CalcInfraUseExtraBudgetWatSanNew(i, 4, SANITHH, SanitHH_Funding_Gap, SANITHHCOSTLOWER, SANITHHCOSTHIGHER, sanithhcostlowershr, SANITHHINVESTCAP, ExtraFundAllocated(i, 10), INFRAINVESTNEWPUB(i, 10), INFRAINVESTNEW(i, 10), ExtraFundTotal(i), TotalDemandFromCandidates(i), ExtraFundUsed(i))
                End If
                ' verify and correct balance so that HH are adding up to 100.0
                For j = 1 To 2
                    ' Scales each location's five shares to total 100, e.g. shares summing to 80
                    ' turn a 20 into 25. The 0.0001 floor keeps an all-zero set at zero instead of
                    ' dividing by zero.
                    Dim sumsanit = 0.0F
                    Dim sumwater = 0.0F
                    For k = 1 To 5
                        sumsanit += SANITHH(i, k, j)
                        sumwater += WATERHH(i, k, j)
                    Next
                    For k = 1 To 5
                        SANITHH(i, k, j) = SANITHH(i, k, j) / AMAX(0.0001, sumsanit) * 100.0F
                        WATERHH(i, k, j) = WATERHH(i, k, j) / AMAX(0.0001, sumwater) * 100.0F
                    Next
                Next

                ' Folds categories into budget columns: category 5 alone fills columns 7 (water)
                ' and 9 (sanitation), while categories 1 to 4 sum into 8 and 10, each adding urban
                ' and rural.
                For l = 1 To 5
                    If l = 5 Then
                        INFRAINVESTNEW(i, 7) = WATERHHINVESTCAP(i, l, 2) + WATERHHINVESTCAP(i, l, 1)
                        INFRAINVESTMAINT(i, 7) = WATERHHINVESTMAINT(i, l, 2) + WATERHHINVESTMAINT(i, l, 1)
                        INFRAINVESTNEW(i, 9) = SANITHHINVESTCAP(i, l, 2) + SANITHHINVESTCAP(i, l, 1)
                        INFRAINVESTMAINT(i, 9) = SANITHHINVESTMAINT(i, l, 2) + SANITHHINVESTMAINT(i, l, 1)
                    ElseIf l = 1 Then
                        ' At l = 1 the columns are assigned rather than added to, which drops last
                        ' year's totals before l = 2 to 4 accumulate onto them, so the loop must
                        ' start at 1.
                        INFRAINVESTNEW(i, 8) = WATERHHINVESTCAP(i, l, 2) + WATERHHINVESTCAP(i, l, 1)
                        INFRAINVESTMAINT(i, 8) = WATERHHINVESTMAINT(i, l, 2) + WATERHHINVESTMAINT(i, l, 1)
                        INFRAINVESTNEW(i, 10) = SANITHHINVESTCAP(i, l, 2) + SANITHHINVESTCAP(i, l, 1)
                        INFRAINVESTMAINT(i, 10) = SANITHHINVESTMAINT(i, l, 2) + SANITHHINVESTMAINT(i, l, 1)
                    Else
                        INFRAINVESTNEW(i, 8) = INFRAINVESTNEW(i, 8) + WATERHHINVESTCAP(i, l, 2) + WATERHHINVESTCAP(i, l, 1)
                        INFRAINVESTMAINT(i, 8) = INFRAINVESTMAINT(i, 8) + WATERHHINVESTMAINT(i, l, 2) + WATERHHINVESTMAINT(i, l, 1)
                        INFRAINVESTNEW(i, 10) = INFRAINVESTNEW(i, 10) + SANITHHINVESTCAP(i, l, 2) + SANITHHINVESTCAP(i, l, 1)
                        INFRAINVESTMAINT(i, 10) = INFRAINVESTMAINT(i, 10) + SANITHHINVESTMAINT(i, l, 2) + SANITHHINVESTMAINT(i, l, 1)
                    End If
                Next

                ' Column 16 is the total of columns 1 to 15 for new, maintenance and their public
                ' parts, so it is rebuilt after columns 7 to 10 change.
                INFRAINVESTNEW(i, 16) = 0.0
                INFRAINVESTMAINT(i, 16) = 0.0
                INFRAINVESTNEWPUB(i, 16) = 0.0
                INFRAINVESTMAINTPUB(i, 16) = 0.0
                For k = 1 To 15
                    INFRAINVESTNEW(i, 16) = INFRAINVESTNEW(i, 16) + INFRAINVESTNEW(i, k)
                    INFRAINVESTMAINT(i, 16) = INFRAINVESTMAINT(i, 16) + INFRAINVESTMAINT(i, k)
                    INFRAINVESTNEWPUB(i, 16) = INFRAINVESTNEWPUB(i, 16) + INFRAINVESTNEWPUB(i, k)
                    INFRAINVESTMAINTPUB(i, 16) = INFRAINVESTMAINTPUB(i, 16) + INFRAINVESTMAINTPUB(i, k)
                Next
            End If
        Next

        ' Runs once after all regions, whether or not the switches above were set.
        IFsInfraWATSANNewAllYears(context)

    End Sub

    ''' <summary>
    ''' Uses base-year population and drivers when IY = 1 and simulated ones in later years. Its
    ''' results feed the s-arrays, the grouped WATSAFE2 and SANITATION2 levels and the database.
    ''' </summary>
    Private Sub IFsInfraWATSANNewAllYears(context As IFs.Data.IForecastContext)
        Dim i As Integer
        Dim dPOPTotal, dPOPUrban, dPOPRural, u As Single

        Dim waterhhpopest, sanithhpopest As Single

        For i = 1 To NR

            For j As Integer = 1 To 5
                ' In the first year the total slot is left as it is; later years rebuild it as the
                ' population-weighted mean of rural and urban.
                If IY = 1 Then
                    dPOPTotal = POP(i)
                    dPOPUrban = POPURBAN(i)
                    dPOPRural = dPOPTotal - dPOPUrban
                Else
                    dPOPTotal = sPOPTotal(i)
                    dPOPUrban = SPOPURBAN(i)
                    dPOPRural = dPOPTotal - dPOPUrban
                    ' Example: urban share 90 over 6 people and rural 50 over 4 gives (50*4 +
                    ' 90*6)/10 = 74.
                    WATERHHDEM(i, j, 3) = (WATERHHDEM(i, j, 2) * dPOPRural + WATERHHDEM(i, j, 1) * dPOPUrban) / AMAX(0.0001, dPOPTotal)
                    SANITHHDEM(i, j, 3) = (SANITHHDEM(i, j, 2) * dPOPRural + SANITHHDEM(i, j, 1) * dPOPUrban) / AMAX(0.0001, dPOPTotal)
                    WATERHH(i, j, 3) = (WATERHH(i, j, 2) * dPOPRural + WATERHH(i, j, 1) * dPOPUrban) / AMAX(0.0001, dPOPTotal)
                    SANITHH(i, j, 3) = (SANITHH(i, j, 2) * dPOPRural + SANITHH(i, j, 1) * dPOPUrban) / AMAX(0.0001, dPOPTotal)
                End If
                ' Rural population is total minus urban, so it absorbs any mismatch. For example,
                ' a total share of 60 over 10 people gives 6 and urban 80 over 5 gives 4, leaving
                ' 2 rural.
                WATERHHPOP(i, j, 3) = WATERHH(i, j, 3) * dPOPTotal / 100.0F
                WATERHHPOP(i, j, 1) = WATERHH(i, j, 1) * dPOPUrban / 100.0F
                WATERHHPOP(i, j, 2) = WATERHHPOP(i, j, 3) - WATERHHPOP(i, j, 1)
                SANITHHPOP(i, j, 3) = SANITHH(i, j, 3) * dPOPTotal / 100.0F
                SANITHHPOP(i, j, 1) = SANITHH(i, j, 1) * dPOPUrban / 100.0F
                SANITHHPOP(i, j, 2) = SANITHHPOP(i, j, 3) - SANITHHPOP(i, j, 1)
                ' Aggregate Investment by country and type
                WATERHHINVESTCAP(i, j, 3) = WATERHHINVESTCAP(i, j, 2) + WATERHHINVESTCAP(i, j, 1)
                WATERHHINVESTMAINT(i, j, 3) = WATERHHINVESTMAINT(i, j, 2) + WATERHHINVESTMAINT(i, j, 1)
                SANITHHINVESTCAP(i, j, 3) = SANITHHINVESTCAP(i, j, 2) + SANITHHINVESTCAP(i, j, 1)
                SANITHHINVESTMAINT(i, j, 3) = SANITHHINVESTMAINT(i, j, 2) + SANITHHINVESTMAINT(i, j, 1)
                ' Total Investment by country by budgetary impact (originaly, the model would assume that disposable income/capita is influenced by like-funded infrastructure
                WaterHHInvestCapBF(i, j, 3) = WaterHHInvestCapBF(i, j, 2) + WaterHHInvestCapBF(i, j, 1)
                WaterHHInvestMaintBF(i, j, 3) = WaterHHInvestMaintBF(i, j, 2) + WaterHHInvestMaintBF(i, j, 1)
                SanitHHInvestCapBF(i, j, 3) = SanitHHInvestCapBF(i, j, 2) + SanitHHInvestCapBF(i, j, 1)
                SanitHHInvestMaintBF(i, j, 3) = SanitHHInvestMaintBF(i, j, 2) + SanitHHInvestMaintBF(i, j, 1)
            Next

            ' update time-paths for the variables being estimated here
            For j As Integer = 1 To 3
                For k As Integer = 1 To 5
                    ' Copies all three slots after the totals above are set, so the stored path
                    ' matches this year's final shares.
                    sWaterHH(i, k, j) = WATERHH(i, k, j)
                    sSanitHH(i, k, j) = SANITHH(i, k, j)
                Next
            Next

            ' if simulating WaterSanitationMIT scenario
            If watsafenewsw = 1 And watsafefwdsw = 1 And hlwatsansw > 0 Then

                ' Despite their names, the two drivers are GDP per capita and EDYRSAG25 column 3.
                ' The first year uses base values, later years the s-prefixed simulated ones.
                If IY = 1 Then
                    waterhhpopest = GDPPCP(i)
                    sanithhpopest = EDYRSAG25(i, 3)
                Else
                    waterhhpopest = sGDPPCP(i)
                    sanithhpopest = SEDYRSAG25(i, 3)
                End If

                ' fractional logit specifications for household water use
                For j As Integer = 1 To 2  ' urban-rural division
                    ' Loc_Str, cVal and OddRat are shared module state, so each AnalFunc result is
                    ' moved into OddRat before the next call overwrites cVal.
                    If j = 1 Then Loc_Str = "Urban"
                    If j = 2 Then Loc_Str = "Rural"
                    ' AnalFunc evaluates the named function for this location from the two drivers
                    ' and leaves its result in cVal, which Exp turns into odds against category 5.
                    AnalFunc("Water Services Model 2, Fractional Logit, Surface Water, " & Loc_Str, New Single() {waterhhpopest, sanithhpopest}, cVal, {"GDPPCP", "Educ25"}, context)
                    OddRat(1) = Exp(cVal)
                    AnalFunc("Water Services Model 2, Fractional Logit, Unimproved Services, " & Loc_Str, New Single() {waterhhpopest, sanithhpopest}, cVal, {"GDPPCP", "Educ25"}, context)
                    OddRat(2) = Exp(cVal)
                    AnalFunc("Water Services Model 2, Fractional Logit, Limited Service, " & Loc_Str, New Single() {waterhhpopest, sanithhpopest}, cVal, {"GDPPCP", "Educ25"}, context)
                    OddRat(3) = Exp(cVal)
                    AnalFunc("Water Services Model 2, Fractional Logit, Basic Service, " & Loc_Str, New Single() {waterhhpopest, sanithhpopest}, cVal, {"GDPPCP", "Educ25"}, context)
                    OddRat(4) = Exp(cVal)
                    ' Category 5 is the reference with odds 1, so u ends up as the sum of all five
                    ' odds and each share is its odds over u. If all four cVal are 0, each odds is
                    ' 1, u = 5 and each share is 20.
                    OddRat(5) = 1.0
                    u = 1.0
                    For k As Integer = 1 To 4
                        u += OddRat(k)
                    Next
                    ' Exp gives positive odds, so u starts at 1 and only grows; the floor just
                    ' guards the divisor.
                    u = AMAX(0.001, u)
                    Dim sumts = 0.0F
                    For k As Integer = 1 To 5
                        Dim cal = AMAX(Amin(100.0F, OddRat(k) / u * 100), 0.0F)
                        If IY = 1 Then  ' should never have difference across iterations in first year of simulation because the drivers come from static SSP data
                            WaterHH2(i, k, j) = WATERHH(i, k, j)
                            ' The first year stores the gap between observed and modelled shares,
                            ' e.g. observed 30 against modelled 25 stores 5.
                            WaterHHShift2(i, k, j) = WaterHH2(i, k, j) - cal
                        Else
                            ' Later years add the result of ConvergeOverTime on the stored
                            ' first-year gap, with target 0 and watsanconv, then clamp to 0–100.
                            ' This relies on the first-year branch having filled WaterHHShift2.
                            WaterHH2(i, k, j) = AMAX(0.0F, Amin(100.0F, cal + ConvergeOverTime(WaterHHShift2(i, k, j), 0.0F, watsanconv)))
                        End If

                        sumts += WaterHH2(i, k, j)
                    Next
                    ' Clamping and the gap can break the total, so the five shares are rescaled to
                    ' 100 again.
                    For k As Integer = 1 To 5
                        WaterHH2(i, k, j) = WaterHH2(i, k, j) / AMAX(0.0001, sumts) * 100
                    Next

                    'fractional logit specifications
                    AnalFunc("Sanitation Services Model 2, Fractional Logit, Open Defecation, " & Loc_Str, New Single() {waterhhpopest, sanithhpopest}, cVal, {"GDPPCP", "Educ25"}, context)
                    ' Sanitation repeats the water steps with its own named functions, reusing
                    ' OddRat, u and cVal.
                    OddRat(1) = Exp(cVal)
                    AnalFunc("Sanitation Services Model 2, Fractional Logit, Unimproved Services, " & Loc_Str, New Single() {waterhhpopest, sanithhpopest}, cVal, {"GDPPCP", "Educ25"}, context)
                    OddRat(2) = Exp(cVal)
                    AnalFunc("Sanitation Services Model 2, Fractional Logit, Limited Service, " & Loc_Str, New Single() {waterhhpopest, sanithhpopest}, cVal, {"GDPPCP", "Educ25"}, context)
                    OddRat(3) = Exp(cVal)
                    AnalFunc("Sanitation Services Model 2, Fractional Logit, Basic Service, " & Loc_Str, New Single() {waterhhpopest, sanithhpopest}, cVal, {"GDPPCP", "Educ25"}, context)
                    OddRat(4) = Exp(cVal)
                    OddRat(5) = 1.0
                    u = 1.0
                    For k As Integer = 1 To 4
                        u += OddRat(k)
                    Next
                    u = AMAX(0.001, u)
                    Dim sumts2 = 0.0F
                    For k As Integer = 1 To 5
                        Dim cal = AMAX(Amin(100.0F, OddRat(k) / u * 100), 0.0F)
                        If IY = 1 Then  ' should never have difference across iterations in first year of simulation because the drivers come from static SSP data
                            SanitHH2(i, k, j) = SANITHH(i, k, j)
                            SanitHHShift2(i, k, j) = SanitHH2(i, k, j) - cal
                        Else
                            ' Same gap carry-forward as water, using SanitHHShift2 filled in the
                            ' first year.
                            SanitHH2(i, k, j) = AMAX(0.0F, Amin(100.0F, cal + ConvergeOverTime(SanitHHShift2(i, k, j), 0.0F, watsanconv)))
                        End If
                        sumts2 += SanitHH2(i, k, j)
                    Next
                    For k As Integer = 1 To 5
                        SanitHH2(i, k, j) = SanitHH2(i, k, j) / AMAX(0.0001, sumts2) * 100
                    Next

                Next

                ' Update total population-weighted
                For k As Integer = 1 To 5
                    ' Weights come from the population split set in the first loop, which is the
                    ' same for every category.
                    WaterHH2(i, k, 3) = (WaterHH2(i, k, 2) * dPOPRural + WaterHH2(i, k, 1) * dPOPUrban) / AMAX(0.0001, dPOPTotal)
                Next

                ' Groups the five categories into three levels: 1 and 2 together, 3 and 4
                ' together, and 5 alone; sanitation is grouped the same way below.
                WATSAFE2(i, 1) = WaterHH2(i, 1, 3) + WaterHH2(i, 2, 3)
                WATSAFE2(i, 2) = WaterHH2(i, 3, 3) + WaterHH2(i, 4, 3)
                WATSAFE2(i, 3) = WaterHH2(i, 5, 3)
                ' Update total population-weighted
                For k As Integer = 1 To 5
                    SanitHH2(i, k, 3) = (SanitHH2(i, k, 2) * dPOPRural + SanitHH2(i, k, 1) * dPOPUrban) / AMAX(0.0001, dPOPTotal)
                Next

                SANITATION2(i, 1) = SanitHH2(i, 1, 3) + SanitHH2(i, 2, 3)
                SANITATION2(i, 2) = SanitHH2(i, 3, 3) + SanitHH2(i, 4, 3)
                SANITATION2(i, 3) = SanitHH2(i, 5, 3)

            End If
        Next

        ' Bulk inserts to database
        If watsafenewsw > 0 Then
            ' The posted lambda runs later, so it gets the year and copies of the module arrays as
            ' they are when posted. The year stored is IY + FirstYear - 1, so IY = 1 writes FirstYear.
            If MultiThreading Then
            Dim sanCopy = DirectCast(SANITATION2.Clone(), Single(,)), watCopy = DirectCast(WATSAFE2.Clone(), Single(,)), proxYear = IY + FirstYear - 1
            ifs_buffer.Post(Sub() ifsPopWorkDB.BulkInsertHLProxDrivers(sanCopy, NR, proxYear, "SANITATION", 3))
            ifs_buffer.Post(Sub() ifsPopWorkDB.BulkInsertHLProxDrivers(watCopy, NR, proxYear, "WATSAFE", 3))
            Else
                ' Without multithreading the live arrays are written at once, so no copies are
                ' needed. In both branches the arrays are written whenever watsafenewsw is
                ' positive, even when the second-model block above was skipped and left them
                ' unchanged.
                ifsPopWorkDB.BulkInsertHLProxDrivers(SANITATION2, NR, IY + FirstYear - 1, "SANITATION", 3)
                ifsPopWorkDB.BulkInsertHLProxDrivers(WATSAFE2, NR, IY + FirstYear - 1, "WATSAFE", 3)
            End If
        End If

        ' Index calculation runs only after the first year.
        If IY > 1 Then CalcInfraindices(context)

    End Sub

End Module
