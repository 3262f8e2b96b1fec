' Builds the base-year water picture for every region once, in the WATAggregator's PreProcess,
' before aggregation uses it. It fetches inputs from the exchange and reads base-year series into
' dictionaries held by the class, then builds regression estimators over some of those
' dictionaries. For each region it fills gaps in a fixed order: sector withdrawals, renewable
' resources, exploitable resources, withdrawals by source, fossil resources, wastewater,
' desalination, and finally the balance of supply against demand. The order matters because later
' steps read values settled by earlier ones, such as WatTotalDemand, the exploitable caps and
' treated wastewater.
Imports Commons
Imports ifs.data

Partial Public Module Water

#Region "Water Aggregator"

    Partial Public Class WATAggregator
        Inherits DefaultSumAggregator

        ''' <summary>
        ''' Fills the class-level dictionaries that the rest of WATAggregator reads. Every
        ''' dictionary is keyed by the region keys of cntx.Regionalization, and each step below
        ''' assumes the steps above it have already run for the same region.
        ''' </summary>
        Private Sub PreProcess(cntx As IRebuildFacade)

            ' The processed flag is set only at the very end, so the work runs once per
            ' aggregator. If an earlier call stopped part way through, the next call repeats the
            ' whole pass.
            If processed Then Return

            ' weightSeries holds the CPOP series and is used as the divisor when the urban share
            ' is derived for regions without municipal withdrawal. These fetched dictionaries are
            ' read here, and no entries are added to them.
            weightSeries = cntx.Exchange.Fetch(Of IDictionary(Of String, Single?))("CPOP")
            GDPPCP = cntx.Exchange.Fetch(Of IDictionary(Of String, Single?))("CGDPPCP")
            POPURBAN = cntx.Exchange.Fetch(Of IDictionary(Of String, Single?))("CPOPURBAN")
            LandIrAreaEquip = cntx.Exchange.Fetch(Of IDictionary(Of String, Single?))("CLandIrAreaEquip")
            ValAddManu = cntx.Exchange.Fetch(Of IDictionary(Of String, Single?))("ValAddManu")
            LANDAREA = cntx.Exchange.Fetch(Of IDictionary(Of String, Single?))("CLandArea")
            CWATSAFE = cntx.Exchange.Fetch(Of IDictionary(Of String, Single?))("CWATSAFE3")

            ' The dictionaries are recreated before they are filled, so a repeated pass starts
            ' empty and the Add calls below never meet keys left over from an earlier attempt.
            CWatWithdTotalSector = New Dictionary(Of String, Single?)
            CWatWithdMun = New Dictionary(Of String, Single?)
            CWatWithdInd = New Dictionary(Of String, Single?)
            CWatWithdAg = New Dictionary(Of String, Single?)
            CLANDIRAREAACTUAL = New Dictionary(Of String, Single?)
            CWaterWithdrawalSurfaceGR = New Dictionary(Of String, Single?)
            CWaterWithdrawalGroundGR = New Dictionary(Of String, Single?)
            CWaterWithdrawalFossilGroundGR = New Dictionary(Of String, Single?)
            CWatResTotalRenewSurface = New Dictionary(Of String, Single?)
            CWatResTotalRenewGround = New Dictionary(Of String, Single?)
            CWatResExploitRenewSurface = New Dictionary(Of String, Single?)
            CWatResExploitRenewGround = New Dictionary(Of String, Single?)
            CWatWithDSurface = New Dictionary(Of String, Single?)
            CWatWithDGround = New Dictionary(Of String, Single?)
            CWatWithDTotalSources = New Dictionary(Of String, Single?)
            CWatWithDFossilGround = New Dictionary(Of String, Single?)
            CWATERRESFOSSIL = New Dictionary(Of String, Single?)
            CWaterResGroundAfrica = New Dictionary(Of String, Single?)
            CWastewaterProduced = New Dictionary(Of String, Single?)
            CWastewaterTreated = New Dictionary(Of String, Single?)
            CWastewaterTreatedReused = New Dictionary(Of String, Single?)
            CWaterResTotalExploit = New Dictionary(Of String, Single?)
            CWaterResTotalRenew = New Dictionary(Of String, Single?)
            Overlap = New Dictionary(Of String, Single?)
            CWATERDESALINATED = New Dictionary(Of String, Single?)
            CGDPPCP1k = New Dictionary(Of String, Single?)
            CWaterResTotalSurfaceGround = New Dictionary(Of String, Single?)
            URBANPERCENT = New Dictionary(Of String, Single?)
            CTreatedPortionProduced = New Dictionary(Of String, Single?)
            TotalDemand = New Dictionary(Of String, Single?)
            CWATERTOTALSUPPLY = New Dictionary(Of String, Single?)

            ' Each series is read at cntx.BaseYear with CoalescePolicy.MostRecent. Each key of the
            ' slice becomes one entry, including entries with no value. Add would throw if a slice
            ' returned a key twice.
            For Each kvp In cntx.GetSlice("SeriesWaterTotalWithdSector", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWatWithdTotalSector.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesWaterwithdMunicipal", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWatWithdMun.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesWaterwithdIndustrial", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWatWithdInd.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesWaterwithdAgriculture", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWatWithdAg.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesLandIrActualEquip", cntx.BaseYear, CoalescePolicy.MostRecent)
                CLANDIRAREAACTUAL.Add(kvp.Key, kvp.Value)
                ' Only present values pass through Amin with the bound 100. Missing values stay
                ' missing and get a default of 90 inside the region loop.
                If CLANDIRAREAACTUAL(kvp.Key).HasValue Then _
                    CLANDIRAREAACTUAL(kvp.Key) = Amin(CLANDIRAREAACTUAL(kvp.Key), 100)
            Next
            For Each kvp In cntx.GetSlice("SeriesWaterResTotalRenewSurface", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWatResTotalRenewSurface.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesWaterResTotalRenewGround", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWatResTotalRenewGround.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesWaterResExploitSurface", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWatResExploitRenewSurface.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesWaterResExploitGround", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWatResExploitRenewGround.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesWaterSurfaceWithD", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWatWithDSurface.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesWaterGroundWithD", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWatWithDGround.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesWaterTotalWithdSources", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWatWithDTotalSources.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesWaterFossilWithdrawal", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWatWithDFossilGround.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesWaterResFossil", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWATERRESFOSSIL.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesWaterResGroundAfrica", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWaterResGroundAfrica.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesWastewaterProduced", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWastewaterProduced.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesWasterwaterTreated", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWastewaterTreated.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesWastewaterTreatedReused", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWastewaterTreatedReused.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesWaterResTotalExploit", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWaterResTotalExploit.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesWaterResTotalRenew", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWaterResTotalRenew.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesWaterResOverlap", cntx.BaseYear, CoalescePolicy.MostRecent)
                Overlap.Add(kvp.Key, kvp.Value)
            Next
            For Each kvp In cntx.GetSlice("SeriesWaterDesalinated", cntx.BaseYear, CoalescePolicy.MostRecent)
                CWATERDESALINATED.Add(kvp.Key, kvp.Value)
            Next
            ' The three input dictionaries are passed in the same order as the three variable
            ' names given to Normalize. URBANPERCENT is still empty at this point; the loop writes
            ' a region's entry just before invoking this estimator for that region.
            Dim btwClMuicwithCv =
                    cntx.GetRegression("MunDemandPC (Linear) versus GDP2011PCPPP(MOSTRECENT) (Log) AND Connections").
                    Normalize("GDP2011PCPPP(MOSTRECENT) (Log)", "PopulationUrban%(MOSTRECENT) (Log)", "WSSJMPWaterTotal%Piped(MOSTRECENT) (Log)").
                    ToEstimator(GDPPCP, URBANPERCENT, CWATSAFE)
            Dim wdindustrywithIV =
                    cntx.GetRegression("WaterWithdIndustrial(MOSTRECENT minus elec) (Linear) versus Man (Linear)").
                    ToEstimator(ValAddManu)
            ' The estimator is built over CWatWithdMun, whose entries the loop completes and
            ' rescales before invoking this estimator at the wastewater step.
            Dim WWT_WWP =
                    cntx.GetRegression("WastewaterProduced v MunicipalDemand").
                    ToEstimator(CWatWithdMun)
            ' Scales GDPPCP by 1000 into a separate dictionary, so that GDPPCP itself stays
            ' unchanged for the municipal estimator. A missing value stays missing because
            ' nullable multiplication propagates Nothing.
            For Each kvp In GDPPCP
                CGDPPCP1k.Add(kvp.Key, kvp.Value * 1000)
            Next

            Dim WWT_ =
                    cntx.GetRegression("WastewaterTreated pct of produced (Linear) versus GDP2011PCPPP(MOSTRECENT) (Log)").
                    ToEstimator(CGDPPCP1k)

            ' Years are sorted newest first before the dice is taken. The same ordered array is
            ' passed to getAnnualGrowthRate together with its slice.
            Dim s_years = cntx.GetYears("SeriesWaterSurfaceWithD").OrderByDescending(Function(y) y).ToArray
            Dim s_slice = cntx.GetDice("SeriesWaterSurfaceWithD", s_years)
            Dim g_years = cntx.GetYears("SeriesWaterGroundWithD").OrderByDescending(Function(y) y).ToArray
            Dim g_slice = cntx.GetDice("SeriesWaterGroundWithD", g_years)
            Dim f_years = cntx.GetYears("SeriesWaterFossilWithdrawal").OrderByDescending(Function(y) y).ToArray
            Dim f_slice = cntx.GetDice("SeriesWaterFossilWithdrawal", f_years)

            ' Used only when a region has no total, surface or ground renewable figure at all.
            Dim totres =
                    cntx.GetRegression("WaterResTotalRenew(MOSTRECENT) (Linear) versus LandTotal(MOSTRECENT) (Linear)").
                    ToEstimator(LANDAREA)

            ' Every region key must exist in each slice and in each fetched dictionary, because
            ' reads by key below throw for an absent key. Assignments add entries to the
            ' dictionaries that were created empty.
            For Each item In cntx.Regionalization.Keys

                'total demand made up of mun plus water
                If CWatWithdTotalSector(item).HasValue And CWatWithdMun(item).HasValue And CWatWithdInd(item).HasValue And Not CWatWithdAg(item).HasValue Then

                    ' Sector identity Total = Mun + Ind + Ag. When exactly one of the four is
                    ' missing, it is solved from the other three; for example a total of 100 with
                    ' Mun 10 and Ind 20 gives Ag 70. The checks use And, so every HasValue test is
                    ' evaluated.
                    CWatWithdAg(item) = CWatWithdTotalSector(item) - CWatWithdMun(item) - CWatWithdInd(item)
                End If
                If CWatWithdTotalSector(item).HasValue And Not CWatWithdMun(item).HasValue And CWatWithdInd(item).HasValue And CWatWithdAg(item).HasValue Then

                    CWatWithdMun(item) = CWatWithdTotalSector(item) - CWatWithdInd(item) - CWatWithdAg(item)
                End If
                If CWatWithdTotalSector(item).HasValue And CWatWithdMun(item).HasValue And Not CWatWithdInd(item).HasValue And CWatWithdAg(item).HasValue Then

                    CWatWithdInd(item) = CWatWithdTotalSector(item) - CWatWithdMun(item) - CWatWithdAg(item)
                End If
                If Not CWatWithdTotalSector(item).HasValue And CWatWithdMun(item).HasValue And CWatWithdInd(item).HasValue And CWatWithdAg(item).HasValue Then

                    ' Runs after the three single-sector solves, so it fires only when all three
                    ' sectors were reported and the total was not.
                    CWatWithdTotalSector(item) = CWatWithdInd(item) + CWatWithdMun(item) + CWatWithdAg(item)
                End If
                ' Municipal withdrawal is predicted per urban inhabitant and multiplied by urban
                ' population. The urban share is written first so that the estimator's
                ' URBANPERCENT input has this region's entry. The .Value call requires the
                ' estimator to return a value for the region.
                If Not CWatWithdMun(item).HasValue Then

                    URBANPERCENT(item) = POPURBAN(item) / weightSeries(item)
                    Prediction = btwClMuicwithCv.Invoke(item).Value
                    CWatWithdMun(item) = Prediction * POPURBAN(item)
                End If
                If Not CWatWithdInd(item).HasValue Then

                    ' Industrial withdrawal comes directly from the manufacturing value-added
                    ' regression. As above, .Value requires a result.
                    Prediction = wdindustrywithIV.Invoke(item).Value
                    CWatWithdInd(item) = Prediction
                End If

                If Not CLANDIRAREAACTUAL(item).HasValue Then CLANDIRAREAACTUAL(item) = 90!
                ' CLANDIRAREAACTUAL is a percentage and becomes an area here. With the default of
                ' 90 and LandIrAreaEquip of 200, the result is 90 × 2 = 180.
                CLANDIRAREAACTUAL(item) = CLANDIRAREAACTUAL(item) * CSng(LandIrAreaEquip(item) / 100)
                If Not CLANDIRAREAACTUAL(item).HasValue Then CLANDIRAREAACTUAL(item) = 0.001F
                ' Agriculture falls back to 0 so that the sum below always has a value.
                ' WatTotalDemand keeps this pre-rescale sum and is read again in the
                ' exploitable-resource step.
                If Not CWatWithdAg(item).HasValue Then CWatWithdAg(item) = 0
                'Total demand for water is sum of all sectors 
                WatTotalDemand = CWatWithdMun(item).Value + CWatWithdInd(item).Value + CWatWithdAg(item).Value
                ' When a reported total exists and differs from the sector sum, each sector is
                ' scaled by total/sum. For example Mun 10, Ind 20, Ag 70 (sum 100) with a reported
                ' total of 120 become 12, 24 and 84. The comparison yields Nothing when the total
                ' is missing, so no scaling happens.
                If CWatWithdTotalSector(item) <> WatTotalDemand AndAlso CWatWithdTotalSector(item).HasValue Then
                    'Adjusting Municipal, Ind, and Ag proportionally 

                    CWatWithdMun(item) = CWatWithdMun(item) / WatTotalDemand * CWatWithdTotalSector(item)
                    CWatWithdInd(item) = CWatWithdInd(item) / WatTotalDemand * CWatWithdTotalSector(item)
                    CWatWithdAg(item) = CWatWithdAg(item) / WatTotalDemand * CWatWithdTotalSector(item)

                End If

                ' The same fixed arguments are used for the surface, ground and fossil withdrawal
                ' series. Each call reads that series' own dice and its newest-first years.
                CWaterWithdrawalSurfaceGR(item) = getAnnualGrowthRate(s_slice, s_years, item, cntx.BaseYear, 0.1F, 0.0005F, 2, 5, 10, 3, False)
                CWaterWithdrawalGroundGR(item) = getAnnualGrowthRate(g_slice, g_years, item, cntx.BaseYear, 0.1F, 0.0005F, 2, 5, 10, 3, False)
                CWaterWithdrawalFossilGroundGR(item) = getAnnualGrowthRate(f_slice, f_years, item, cntx.BaseYear, 0.1F, 0.0005F, 2, 5, 10, 3, False)

                ' A missing growth rate is stored as 0, so every region ends with a rate.
                If Not CWaterWithdrawalSurfaceGR(item).HasValue Then CWaterWithdrawalSurfaceGR(item) = 0
                If Not CWaterWithdrawalGroundGR(item).HasValue Then CWaterWithdrawalGroundGR(item) = 0
                If Not CWaterWithdrawalFossilGroundGR(item).HasValue Then CWaterWithdrawalFossilGroundGR(item) = 0

                ' These defaults keep the later sums, subtractions and wastewater comparisons from
                ' turning into Nothing, because any nullable arithmetic with a missing operand
                ' yields Nothing.
                If Not CWatWithDFossilGround(item).HasValue Then CWatWithDFossilGround(item) = 0
                If Not CWastewaterProduced(item).HasValue Then CWastewaterProduced(item) = 0

                If Not CWastewaterTreated(item).HasValue Then CWastewaterTreated(item) = 0
                If Not CWastewaterTreatedReused(item).HasValue Then CWastewaterTreatedReused(item) = 0
                If Not Overlap(item).HasValue Then Overlap(item) = 0

                ' total rewnewable water supplies =surface +ground water
                If CWatResTotalRenewSurface(item).HasValue And Not CWatResTotalRenewGround(item).HasValue And CWaterResTotalRenew(item).HasValue Then          ' if total ren water is available 
                    ' Renewable identity Total = Surface + Ground. When two parts are known, the
                    ' third is solved; if all three are known, none of these blocks changes them.
                    CWatResTotalRenewGround(item) = CWaterResTotalRenew(item) - CWatResTotalRenewSurface(item)
                End If

                If CWatResTotalRenewGround(item).HasValue And Not CWatResTotalRenewSurface(item).HasValue And CWaterResTotalRenew(item).HasValue Then
                    CWatResTotalRenewSurface(item) = CWaterResTotalRenew(item) - CWatResTotalRenewGround(item)
                End If

                If CWatResTotalRenewGround(item).HasValue And CWatResTotalRenewSurface(item).HasValue And Not CWaterResTotalRenew(item).HasValue Then
                    CWaterResTotalRenew(item) = CWatResTotalRenewGround(item) + CWatResTotalRenewSurface(item)
                End If

                If Not CWaterResTotalRenew(item).HasValue And Not CWatResTotalRenewGround(item).HasValue And Not CWatResTotalRenewSurface(item).HasValue Then
                    ' With no renewable figure at all, the total comes from the land-area
                    ' regression and is split 29% ground and 71% surface. For example 200 gives 58
                    ' ground and 142 surface. A regression result without a value leaves all three
                    ' missing.
                    CWaterResTotalRenew(item) = totres.Invoke(item)
                    CWatResTotalRenewGround(item) = CSng(0.29 * CWaterResTotalRenew(item))
                    CWatResTotalRenewSurface(item) = CSng(0.71 * CWaterResTotalRenew(item))
                End If

                If CWaterResTotalRenew(item).HasValue And Not CWatResTotalRenewGround(item).HasValue And Not CWatResTotalRenewSurface(item).HasValue Then
                    CWatResTotalRenewGround(item) = CSng(0.29 * CWaterResTotalRenew(item))
                    CWatResTotalRenewSurface(item) = CSng(0.71 * CWaterResTotalRenew(item))
                End If

                If Not CWaterResTotalRenew(item).HasValue And Not CWatResTotalRenewGround(item).HasValue And CWatResTotalRenewSurface(item).HasValue Then
                    ' With only surface known, the total is surface/0.71 and ground is 29% of
                    ' that; for example surface 71 gives a total of 100 and ground 29. The next
                    ' block does the mirror case from ground alone.
                    CWaterResTotalRenew(item) = CSng(CWatResTotalRenewSurface(item) / 0.71)
                    CWatResTotalRenewGround(item) = CSng(CWaterResTotalRenew(item) * 0.29)
                End If

                If Not CWaterResTotalRenew(item).HasValue And CWatResTotalRenewGround(item).HasValue And Not CWatResTotalRenewSurface(item).HasValue Then
                    CWaterResTotalRenew(item) = CSng(CWatResTotalRenewGround(item) / 0.29)
                    CWatResTotalRenewSurface(item) = CSng(CWaterResTotalRenew(item) * 0.71)
                End If

                ' The combined figure is then used to remove Overlap: each part is scaled by (sum
                ' − Overlap)/sum. For example surface 60, ground 40 and overlap 10 give a factor
                ' of 0.9, leaving 54 and 36. The sum > 0 test keeps the division from running on
                ' zero.
                CWaterResTotalSurfaceGround(item) = CWatResTotalRenewSurface(item) + CWatResTotalRenewGround(item)

                ' avoiding double counting in summation of ground and surface such that there is no greater sum exploitable than TotalRenewable water
                If CWatResTotalRenewSurface(item).HasValue And CWatResTotalRenewGround(item).HasValue AndAlso CWaterResTotalSurfaceGround(item) > 0 Then

                    'surface adjustment
                    CWatResTotalRenewSurface(item) = (CWatResTotalRenewSurface(item) / CWaterResTotalSurfaceGround(item)) * (CWaterResTotalSurfaceGround(item) - Overlap(item))

                    'ground adjustment
                    CWatResTotalRenewGround(item) = (CWatResTotalRenewGround(item) / CWaterResTotalSurfaceGround(item)) * (CWaterResTotalSurfaceGround(item) - Overlap(item))

                End If

                ' The renewable total is replaced by the overlap-adjusted sum, so a reported total
                ' does not survive this point.
                CWaterResTotalRenew(item) = CWatResTotalRenewGround(item) + CWatResTotalRenewSurface(item)

                'Exploitable Portions
                If CWaterResTotalExploit(item).HasValue And CWatResExploitRenewSurface(item).HasValue And Not CWatResExploitRenewGround(item).HasValue Then
                    ' Exploitable identity Total = Surface + Ground, solved the same way when two
                    ' of the three are known.
                    CWatResExploitRenewGround(item) = CWaterResTotalExploit(item) - CWatResExploitRenewSurface(item)
                End If
                If CWaterResTotalExploit(item).HasValue And Not CWatResExploitRenewSurface(item).HasValue And CWatResExploitRenewGround(item).HasValue Then
                    CWatResExploitRenewSurface(item) = CWaterResTotalExploit(item) - CWatResExploitRenewGround(item)
                End If

                If Not CWaterResTotalExploit(item).HasValue And CWatResExploitRenewSurface(item).HasValue And CWatResExploitRenewGround(item).HasValue Then
                    CWaterResTotalExploit(item) = CWatResExploitRenewSurface(item) + CWatResExploitRenewGround(item)
                End If

                If Not CWaterResTotalExploit(item).HasValue And Not CWatResExploitRenewSurface(item).HasValue And Not CWatResExploitRenewGround(item).HasValue Then
                    ' With nothing known, the defaults are 36% of renewable surface and 89% of
                    ' renewable ground. For example renewable surface 100 and ground 50 give 36
                    ' and 44.5, a total of 80.5.
                    CWatResExploitRenewSurface(item) = CSng(0.36 * CWatResTotalRenewSurface(item))
                    CWatResExploitRenewGround(item) = CSng(0.89 * CWatResTotalRenewGround(item))
                    CWaterResTotalExploit(item) = CWatResExploitRenewSurface(item) + CWatResExploitRenewGround(item)

                    ' When the default total falls below WatTotalDemand, which is the sector sum
                    ' before the proportional rescale, the total is raised to that demand and
                    ' split evenly. For example a demand of 120 gives 60 surface and 60 ground.
                    If CWaterResTotalExploit(item) < WatTotalDemand Then
                        CWaterResTotalExploit(item) = WatTotalDemand
                        CWatResExploitRenewSurface(item) = CWaterResTotalExploit(item) / 2
                        CWatResExploitRenewGround(item) = CWaterResTotalExploit(item) / 2
                    End If

                    ' Each exploitable part is then capped at its renewable amount. In the example
                    ' above, ground drops from 60 to 50 and surface stays at 60, so the total
                    ' recomputed below becomes 110.
                    If CWatResExploitRenewSurface(item) > CWatResTotalRenewSurface(item) Then CWatResExploitRenewSurface(item) = CWatResTotalRenewSurface(item)
                    If CWatResExploitRenewGround(item) > CWatResTotalRenewGround(item) Then CWatResExploitRenewGround(item) = CWatResTotalRenewGround(item)

                End If

                If CWaterResTotalExploit(item).HasValue And Not CWatResExploitRenewSurface(item).HasValue And Not CWatResExploitRenewGround(item).HasValue Then


                    ' A known total is split in the proportions of the 36%/89% defaults. With 36
                    ' and 44.5 (sum 80.5) and a total of 161, the result is 72 surface and 89
                    ' ground.
                    CWatResExploitRenewSurface(item) = CSng(0.36 * CWatResTotalRenewSurface(item))

                    CWatResExploitRenewGround(item) = CSng(0.89 * CWatResTotalRenewGround(item))
                    SurfacePlusGround = CWatResExploitRenewSurface(item).Value + CWatResExploitRenewGround(item).Value
                    CWatResExploitRenewSurface(item) = (CWatResExploitRenewSurface(item) / SurfacePlusGround) * CWaterResTotalExploit(item)
                    CWatResExploitRenewGround(item) = (CWatResExploitRenewGround(item) / SurfacePlusGround) * CWaterResTotalExploit(item)

                End If

                If Not CWaterResTotalExploit(item).HasValue And CWatResExploitRenewSurface(item).HasValue And Not CWatResExploitRenewGround(item).HasValue Then

                    ' When only one side is known, the other side takes its default fraction and
                    ' the total is their sum. The following block is the mirror case.
                    CWatResExploitRenewGround(item) = CSng(0.89 * CWatResTotalRenewGround(item))
                    CWaterResTotalExploit(item) = CWatResExploitRenewSurface(item) + CWatResExploitRenewGround(item)

                End If

                If Not CWaterResTotalExploit(item).HasValue And Not CWatResExploitRenewSurface(item).HasValue And CWatResExploitRenewGround(item).HasValue Then
                    CWatResExploitRenewSurface(item) = CSng(0.36 * CWatResTotalRenewSurface(item))

                    CWaterResTotalExploit(item) = CWatResExploitRenewSurface(item) + CWatResExploitRenewGround(item)
                End If

                ' The exploitable total is always reset to the sum of its parts, which overrides a
                ' reported total whenever both parts exist.
                CWaterResTotalExploit(item) = CWatResExploitRenewSurface(item) + CWatResExploitRenewGround(item)

                'get Withdrawal from sources 
                If CWatWithDTotalSources(item).HasValue And CWatWithDGround(item).HasValue And Not CWatWithDSurface(item).HasValue Then
                    ' Withdrawal-by-source identity Total = Surface + Ground. The gap is solved
                    ' when two of the three are known.
                    CWatWithDSurface(item) = CWatWithDTotalSources(item) - CWatWithDGround(item)
                End If

                If CWatWithDTotalSources(item).HasValue And CWatWithDSurface(item).HasValue And Not CWatWithDGround(item).HasValue Then
                    CWatWithDGround(item) = CWatWithDTotalSources(item) - CWatWithDSurface(item)
                End If

                If Not CWatWithDTotalSources(item).HasValue And CWatWithDSurface(item).HasValue And CWatWithDGround(item).HasValue Then
                    CWatWithDTotalSources(item) = CWatWithDSurface(item) + CWatWithDGround(item)
                End If

                If CWatWithDTotalSources(item).HasValue And Not CWatWithDSurface(item).HasValue And Not CWatWithDGround(item).HasValue Then
                    ' With only the total known, it is split 67% surface and 33% ground.
                    CWatWithDSurface(item) = CSng(0.67 * CWatWithDTotalSources(item))
                    CWatWithDGround(item) = CSng(0.33 * CWatWithDTotalSources(item))
                End If

                If Not CWatWithDTotalSources(item).HasValue And CWatWithDSurface(item).HasValue And Not CWatWithDGround(item).HasValue Then
                    ' From surface alone, the total is surface/0.67 and ground is 33% of it. For
                    ' example surface 67 gives a total of 100 and ground 33.
                    CWatWithDTotalSources(item) = CSng(CWatWithDSurface(item) / 0.67)
                    CWatWithDGround(item) = CSng(CWatWithDTotalSources(item) * 0.33)
                End If

                If Not CWatWithDTotalSources(item).HasValue And Not CWatWithDSurface(item).HasValue And CWatWithDGround(item).HasValue Then
                    CWatWithDTotalSources(item) = CSng(CWatWithDGround(item) / 0.33)
                    CWatWithDSurface(item) = CSng(CWatWithDTotalSources(item) * 0.67)
                End If

                If Not CWatWithDTotalSources(item).HasValue And Not CWatWithDSurface(item).HasValue And Not CWatWithDGround(item).HasValue Then


                    ' With no source data, withdrawals start from the sector demand split 67/33.
                    ' Each side is then capped by its exploitable amount, and the total is rebuilt
                    ' from the capped parts.
                    TotalDemand(item) = CWatWithdAg(item) + CWatWithdInd(item) + CWatWithdMun(item)
                    CWatWithDSurface(item) = CSng(TotalDemand(item) * 0.67)
                    CWatWithDGround(item) = CSng(TotalDemand(item) * 0.33)

                    If CWatWithDSurface(item) > CWatResExploitRenewSurface(item) Then _
                        CWatWithDSurface(item) = CWatResExploitRenewSurface(item)
                    If CWatWithDGround(item) > CWatResExploitRenewGround(item) Then _
                        CWatWithDGround(item) = CWatResExploitRenewGround(item)

                    CWatWithDTotalSources(item) = CWatWithDSurface(item) + CWatWithDGround(item)
                End If


                ' Fossil withdrawal, defaulted to 0 earlier, is taken out of ground withdrawal, so
                ' ground now holds only the non-fossil part.
                CWatWithDGround(item) = CWatWithDGround(item) - CWatWithDFossilGround(item)

                If CWaterResGroundAfrica(item).HasValue Then

                    ' When CWaterResGroundAfrica is present, the fossil resource is that figure
                    ' minus renewable ground, and any sliced fossil value is replaced.
                    CWATERRESFOSSIL(item) = CWaterResGroundAfrica(item) - CWatResTotalRenewGround(item)
                End If
                If CWATERRESFOSSIL(item).HasValue Then
                Else
                    ' A nonzero fossil withdrawal counts as True. A region without a fossil
                    ' resource figure then gets 25 times its withdrawal, for example 2 becomes 50;
                    ' otherwise it gets 0.
                    If CWatWithDFossilGround(item) Then
                        Dim myaggregate = CWatWithDFossilGround(item)

                        CWATERRESFOSSIL(item) = 25 * myaggregate
                    Else
                        CWATERRESFOSSIL(item) = 0
                    End If
                End If


                ' Both values must be nonzero for this check. Treated wastewater above produced is
                ' cut to 95% of produced, so produced 100 with treated 120 gives 95. The next
                ' block applies the same rule to reuse against treatment.
                If CWastewaterTreated(item) AndAlso CWastewaterProduced(item) Then
                    If CWastewaterTreated(item) / CWastewaterProduced(item) > 1 Then
                        CWastewaterTreated(item) = CSng(0.95 * CWastewaterProduced(item))
                    End If
                End If
                If CWastewaterTreated(item) AndAlso CWastewaterTreatedReused(item) Then
                    If CWastewaterTreatedReused(item) / CWastewaterTreated(item) > 1 Then
                        CWastewaterTreatedReused(item) = CSng(0.95 * CWastewaterTreated(item))
                    End If
                End If

                ' A zero produced amount, including one defaulted from missing data, is estimated
                ' from municipal withdrawal as settled in this pass.
                If CWastewaterProduced(item) = 0 Then CWastewaterProduced(item) = WWT_WWP.Invoke(item)

                ' When treated still exceeds produced, for example an estimate of 40 against a
                ' treated amount of 50, produced is raised to 1.2 × treated, which here gives 60.
                If CWastewaterTreated(item) > CWastewaterProduced(item) Then _
                    CWastewaterProduced(item) = CSng(CWastewaterTreated(item) * 1.2)

                If CWastewaterTreated(item) = 0 Then
                    ' The GDP regression gives the treated share of produced wastewater, and
                    ' multiplying by produced gives the treated amount.
                    CTreatedPortionProduced(item) = WWT_.Invoke(item)
                    CWastewaterTreated(item) = CTreatedPortionProduced(item) * CWastewaterProduced(item)
                End If

                If CWastewaterTreatedReused(item) = 0 AndAlso CWastewaterTreated(item).HasValue Then
                    ' Zero reuse defaults to 66% of treated. The next check sets a floor at 10% of
                    ' treated, so reuse never ends below that share.
                    CWastewaterTreatedReused(item) = CSng(0.66 * CWastewaterTreated(item))
                End If

                If CWastewaterTreatedReused(item) < CSng(0.1 * CWastewaterTreated(item)) Then

                    CWastewaterTreatedReused(item) = CSng(0.1 * CWastewaterTreated(item))
                End If

                ' Treated wastewater that is not reused is added to exploitable surface water.
                CWatResExploitRenewSurface(item) = CWatResExploitRenewSurface(item) + CWastewaterTreated(item) - CWastewaterTreatedReused(item)

                If Not CWATERDESALINATED(item).HasValue Then
                    ' When no desalination figure exists, it defaults to 0.1% of fossil, surface
                    ' and ground withdrawals plus reuse. For example a sum of 1000 gives 1.
                    CWATERDESALINATED(item) = CSng((CWatWithDFossilGround(item) + CWatWithDSurface(item) + CWatWithDGround(item) + CWastewaterTreatedReused(item)) * 0.001)

                End If

                ' The fossil term needs no .Value because it was defaulted to 0. The .Value calls
                ' require surface, ground, reuse and desalination to have values for the region.
                totalsupply = CSng(CWatWithDFossilGround(item) + CWatWithDSurface(item).Value + CWatWithDGround(item).Value + CWastewaterTreatedReused(item).Value + CWATERDESALINATED(item).Value)

                TotalDemand(item) = CWatWithdMun(item) + CWatWithdInd(item) + CWatWithdAg(item)

                ' adjustmentfactor is the gap between demand and supply.
                adjustmentfactor = TotalDemand(item).Value - totalsupply

                ' When the gap is more than 20% of demand and supply is positive, every supply
                ' component is scaled so that together they reach 80% of demand. For example
                ' demand 100 and supply 50 give a gap of 50 > 20, so each part is multiplied by
                ' 80/50 = 1.6 and the parts sum to 80.
                If adjustmentfactor > 0 And (adjustmentfactor > CSng(0.2 * TotalDemand(item))) And totalsupply > 0 Then

                    CWatWithDFossilGround(item) = CWatWithDFossilGround(item) / totalsupply * CSng(TotalDemand(item) * 0.8)
                    CWatWithDSurface(item) = CWatWithDSurface(item) / totalsupply * CSng(TotalDemand(item) * 0.8)
                    CWatWithDGround(item) = CWatWithDGround(item) / totalsupply * CSng(TotalDemand(item) * 0.8)
                    CWastewaterTreatedReused(item) = CWastewaterTreatedReused(item) / totalsupply * CSng(TotalDemand(item) * 0.8)
                    CWATERDESALINATED(item) = CWATERDESALINATED(item) / totalsupply * CSng(TotalDemand(item) * 0.8)

                End If


                ' Each region's CWATERTOTALSUPPLY entry is stored as 0 here. The computed
                ' totalsupply is not written into this dictionary.
                CWATERTOTALSUPPLY(item) = 0

            Next
            ' Marks the pass as complete. This is reached only after every region has been
            ' processed without an exception.
            processed = True
        End Sub

    End Class

#End Region

End Module
