Imports IFs.Data

Partial Public Module Agriculture

    Partial Public Class AGRIAggregator
        Inherits Commons.DefaultSumAggregator

        ''' <summary>Fish categories of the FAO series, in the key order the fish helpers use.</summary>
        Private Shared ReadOnly FishCategories As String() = {"Cephalopods", "Crustaceans", "Demersal", "Freshwater", "Marine", "Molluscs", "Pelagic", "AqAnimals", "AqPlants", "BodyOil", "LiverOil", "Meal"}

        ''' <summary>Keys 1 to 8 of FishCategories are the aquatic animals.</summary>
        Private Const FishAnimalCategories As Integer = 8

        ''' <summary>
        ''' Reads, once per instance, every country table Regionalize uses, at the first year (the
        ''' closest year within HistDist), and stores the country tables other rebuilds fetch:
        ''' land area, crop land, irrigated area equipped, calories per head, child malnutrition
        ''' and the value of food trade. Series are read in the units the model keeps; where no
        ''' series exists the table is derived from the others or left without a value (see each
        ''' step).
        ''' </summary>
        <ExportsAsset("CLandArea")>
        <ExportsAsset("LDCrop")>
        <ExportsAsset("CLandIrAreaEquip")>
        <ExportsAsset("CCLPC_Tot")>
        <ExportsAsset("CMALNCHP")>
        <ExportsAsset("AGMCropValueTrade")>
        <ExportsAsset("AGXCropValueTrade")>
        <ExportsAsset("AGMMeatValueTrade")>
        <ExportsAsset("AGXMeatValueTrade")>
        <ExportsAsset("AGMFishValueTrade")>
        <ExportsAsset("AGXFishValueTrade")>
        Private Sub PreProcess(cntx As IRebuildFacade)
            If processed Then Return

            CPOP = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP")
            CGDPPCP = cntx.Fetch(Of IDictionary(Of String, Single?))("CGDPPCP")
            CGDPPC = cntx.Fetch(Of IDictionary(Of String, Single?))("CGDPPC")
            CGDP = cntx.Fetch(Of IDictionary(Of String, Single?))("CGDP")

            Dim yr As Short = cntx.FirstYear
            Dim countries = cntx.Regionalization.Keys.ToList

            '--- Land
            CLandArea = SeriesAtFirstYear(cntx, "LANDAREA", "LandTotal")
            LDCrop = SeriesAtFirstYear(cntx, "LD_Crop")
            LDGraz = SeriesAtFirstYear(cntx, "LD_Grazing")
            LDFor = SeriesAtFirstYear(cntx, "LD_Forest")
            LDUrb = SeriesAtFirstYear(cntx, "LD_Urban", "SeriesLandUrbanBuilt", "SeriesLandBuiltGFNGAEZ", "SeriesLandBuiltGFNglc", "SeriesLandBuiltGFNSage")
            ' Built land without data: the "LD_Urban" estimator of RebuildAgri gives built land
            ' per head from GDP per head, times population.
            Dim urbanEstimate As SeriesEstimator = cntx.GetEstimator("LD_Urban")
            For Each c As String In countries
                If Not LDUrb(c).HasValue AndAlso urbanEstimate IsNot Nothing Then LDUrb(c) = urbanEstimate(c) * TableValue(CPOP, c)
            Next
            ' Other land without data is what the four uses leave of the land area, at least 0.
            LDOth = SeriesAtFirstYear(cntx, "LD_Other")
            For Each c As String In countries
                If Not LDOth(c).HasValue AndAlso CLandArea(c).HasValue Then
                    LDOth(c) = Math.Max(0, CLandArea(c).Value - If(LDCrop(c), 0) - If(LDGraz(c), 0) - If(LDFor(c), 0) - If(LDUrb(c), 0))
                End If
            Next
            CLdArabPot = SeriesAtFirstYear(cntx, "SeriesPotArableLandEitelbergHigh", "SeriesLandPotentialArable")
            CLdArabPotMed = SeriesAtFirstYear(cntx, "SeriesPotArableLandEitelbergMed")
            CLdArabPotLow = SeriesAtFirstYear(cntx, "SeriesPotArableLandEitelbergLow")
            CYIELDINT = SeriesAtFirstYear(cntx, "SeriesYieldIntWtMueller")
            Dim irrigated = SeriesAtFirstYear(cntx, "SeriesLandIrAreaEquip")

            '--- Production, herd and fish
            Dim hCropProd = FirstSeriesHistory(cntx, "SeriesAGCropProductionFAO")
            If countries.All(Function(c) hCropProd(c).Count = 0) Then
                ' Without the FAO total, crops are the sum of the commodity groups.
                hCropProd = SumHistories(FirstSeriesHistory(cntx, "SeriesAgProdCereals"), FirstSeriesHistory(cntx, "SeriesAgProdRootsTub"),
                                         FirstSeriesHistory(cntx, "SeriesAgProdPulses"), FirstSeriesHistory(cntx, "SeriesAgProdVegMel"),
                                         FirstSeriesHistory(cntx, "SeriesAgProdFruitsExclMelons"))
            End If
            AGPTot = HistoryAtYear(hCropProd, countries, yr, False)
            MeatProd = SeriesAtFirstYear(cntx, "SeriesAGMeatProductionFAO", "SeriesAGProdMeat")
            BovineMeatProd = SeriesAtFirstYear(cntx, "SeriesAGBovineMeatProductionFAO")
            MuttonAndGoatMeatProd = SeriesAtFirstYear(cntx, "SeriesAGMuttonandGoatMeatProductionFAO")
            PigMeatProd = SeriesAtFirstYear(cntx, "SeriesAGPigmeatProductionFAO")
            PoultryMeatProd = SeriesAtFirstYear(cntx, "SeriesAGPoultryMeatProductionFAO")
            MeatOtherProd = SeriesAtFirstYear(cntx, "SeriesAGMeatOtherProductionFAO")
            TotalAnimalProd = countries.ToDictionary(Function(c) c, Function(c) If(MeatProd(c),
                CType(If(BovineMeatProd(c), 0) + If(MuttonAndGoatMeatProd(c), 0) + If(PigMeatProd(c), 0) + If(PoultryMeatProd(c), 0) + If(MeatOtherProd(c), 0), Single?)))
            ' The data set holds no milk and egg series, so all meat output comes from the herd.
            CAGPMILKEGGS = countries.ToDictionary(Function(c) c, Function(c) CType(0, Single?))
            ' Herd as the forecast sizes it (Agriculture.2.vb): meat output net of milk and eggs,
            ' at least a tenth of meat output, over the slaughter rate slr (GlobalParameters
            ' "slr"). Without slr the herd has no value.
            Using db As New IFsContext
                Dim g = db.GlobalParameters.Where(Function(p) p.ParameterName.ToLower = "slr").FirstOrDefault()
                slr = If(g Is Nothing OrElse Not g.Value.HasValue, CType(Nothing, Single?), CSng(g.Value.Value))
            End Using
            LiveHerd = countries.ToDictionary(Function(c) c, Function(c) If(slr.HasValue AndAlso slr.Value > 0 AndAlso TotalAnimalProd(c).HasValue,
                CType(Math.Max(0.1F * TotalAnimalProd(c).Value, TotalAnimalProd(c).Value - CAGPMILKEGGS(c).Value) / slr.Value, Single?), Nothing))

            ' Fish by category (keys as FishCategories), from the FAO commodity balances and the
            ' FishStatJ capture and aquaculture series.
            AgFishProd = FishTable(cntx, countries, yr, "SeriesAgFishProd", "FAO")
            AgFishImports = FishTable(cntx, countries, yr, "SeriesAgFishImports", "FAO")
            AgFishExports = FishTable(cntx, countries, yr, "SeriesAgFishExports", "FAO")
            AgFishtoFoodFAO = FishTable(cntx, countries, yr, "SeriesAgFishtoFood", "FAO")
            AgFishtoFeedFAO = FishTable(cntx, countries, yr, "SeriesAgFishtoFeed", "FAO")
            AgFishtoOtherUtilFAO = FishTable(cntx, countries, yr, "SeriesAgFishtoOtherUtil", "FAO")
            AgFishCatchProdFSJ = FishTable(cntx, countries, yr, "SeriesAgFishCatchProd", "FSJ")
            AgFishAquaProdFSJ = FishTable(cntx, countries, yr, "SeriesAgFishAquaProd", "FSJ")
            CAGFISHCATCH = New Dictionary(Of String, Single?)
            CAQUACUL = New Dictionary(Of String, Single?)
            For Each c As String In countries
                Dim catchAnimals = FishSum(AgFishCatchProdFSJ, c, FishAnimalCategories)
                Dim aquaAnimals = FishSum(AgFishAquaProdFSJ, c, FishAnimalCategories)
                If catchAnimals.HasValue OrElse aquaAnimals.HasValue Then
                    CAGFISHCATCH.Add(c, If(catchAnimals, 0))
                    CAQUACUL.Add(c, If(aquaAnimals, 0))
                Else
                    ' Without the FishStatJ split, all FAO production counts as capture.
                    CAGFISHCATCH.Add(c, FishSum(AgFishProd, c, FishAnimalCategories))
                    CAQUACUL.Add(c, 0)
                End If
            Next

            '--- Trade
            AGMCrop = SeriesAtFirstYear(cntx, "SeriesAGCropImportsFAO")
            AGXCrop = SeriesAtFirstYear(cntx, "SeriesAGCropExportsFAO")
            AGMMeat = SeriesAtFirstYear(cntx, "SeriesAGMeatImportsFAO", "SeriesAGMeatIm")
            AGXMeat = SeriesAtFirstYear(cntx, "SeriesAGMeatExportsFAO")
            AGMFish = countries.ToDictionary(Function(c) c, Function(c) FishSum(AgFishImports, c, FishAnimalCategories))
            AGXFish = countries.ToDictionary(Function(c) c, Function(c) FishSum(AgFishExports, c, FishAnimalCategories))
            ' Trade values are given in percent of GDP; the tables hold them in GDP units.
            Dim ofGdp = Function(name As String) As IDictionary(Of String, Single?)
                            Dim pct = SeriesAtFirstYear(cntx, name)
                            Return countries.ToDictionary(Function(c) c, Function(c) pct(c) * TableValue(CGDP, c) / 100)
                        End Function
            AGMCropValueTrade = ofGdp("SeriesAgCropImportValueGDPFAOTrade")
            AGXCropValueTrade = ofGdp("SeriesAgCropExportValueGDPFAOTrade")
            AGMMeatValueTrade = ofGdp("SeriesAgMeatImportValueGDPFAOTrade")
            AGXMeatValueTrade = ofGdp("SeriesAgMeatExportValueGDPFAOTrade")
            AGMFishValueTrade = ofGdp("SeriesAgFishImportValueGDPFAOTrade")
            AGXFishValueTrade = ofGdp("SeriesAgFishExportValueGDPFAOTrade")

            '--- Uses of supply: food, food manufacturing, feed, other (industrial) uses, losses
            CFDEM_Crop = SeriesAtFirstYear(cntx, "SeriesAGCroptoFoodFAO")
            CFDEM_Meat = SeriesAtFirstYear(cntx, "SeriesAGMeattoFoodFAO")
            CFDEM_Fish = countries.ToDictionary(Function(c) c, Function(c) FishSum(AgFishtoFoodFAO, c, FishAnimalCategories))
            CFMDEM_Crop = SeriesAtFirstYear(cntx, "SeriesAGCroptoFoodManuFAO")
            CFMDEM_Meat = SeriesAtFirstYear(cntx, "SeriesAGMeattoFoodManuFAO")
            ' FAO reports no fish to food manufacturing or fish losses.
            CFMDEM_Fish = countries.ToDictionary(Function(c) c, Function(c) CType(0, Single?))
            CFEDDEM_Crop = SeriesAtFirstYear(cntx, "SeriesAGCroptoFeedFAO")
            CFEDDEM_Meat = SeriesAtFirstYear(cntx, "SeriesAGMeattoFeedFAO")
            ' Feed and other uses of fish include meal, oils and plants.
            CFEDDEM_Fish = countries.ToDictionary(Function(c) c, Function(c) FishSum(AgFishtoFeedFAO, c, FishCategories.Length))
            CINDEM_Crop = SeriesAtFirstYear(cntx, "SeriesAGCroptoOtherUtilFAO")
            CINDEM_Meat = SeriesAtFirstYear(cntx, "SeriesAGMeattoOtherUtilFAO")
            CINDEM_Fish = countries.ToDictionary(Function(c) c, Function(c) FishSum(AgFishtoOtherUtilFAO, c, FishCategories.Length))
            CAGLOSSTRANS_Crop = SeriesAtFirstYear(cntx, "SeriesAGCroptoWasteFAO")
            CAGLOSSTRANS_Meat = SeriesAtFirstYear(cntx, "SeriesAGMeattoWasteFAO")
            CAGLOSSTRANS_Fish = countries.ToDictionary(Function(c) c, Function(c) CType(0, Single?))

            '--- Growth rates: crop land (tgrld) and crop yield (TGRYL); Regionalize bounds both
            ' to -0.1 .. 0.2.
            Dim hLand = FirstSeriesHistory(cntx, "LD_Crop")
            CTGRLD = HistoryGrowthAtYear(hLand, countries, yr)
            Dim hYield As New Dictionary(Of String, SortedList(Of Short, Single))
            For Each c As String In countries
                Dim h As New SortedList(Of Short, Single)
                For Each yv In hCropProd(c)
                    Dim land As Single
                    If hLand(c).TryGetValue(yv.Key, land) AndAlso land > 0 Then h.Add(yv.Key, yv.Value / land)
                Next
                hYield.Add(c, h)
            Next
            CTGRYL = HistoryGrowthAtYear(hYield, countries, yr)
            ' No series gives the land share of agricultural investment; IALK stays without a
            ' value (the regional mean then counts it as 0).
            CIALK = countries.ToDictionary(Function(c) c, Function(c) CType(Nothing, Single?))

            '--- Water: renewable resources and withdrawals per head
            CWATRES = SeriesAtFirstYear(cntx, "SeriesWaterAnRenResources", "SeriesWaterResTotalRenew", "SeriesWaterAnRenResourcesOld")
            Dim withdrawals = SeriesAtFirstYear(cntx, "SeriesWaterAnWithdrawals", "SeriesWaterTotalWithdSector")
            CWATUSEPC = countries.ToDictionary(Function(c) c, Function(c) If(TableValue(CPOP, c) > 0, withdrawals(c) / TableValue(CPOP, c), Nothing))

            '--- Nutrition: calories, protein and grams per head per day, undernourishment
            CCLPC_Crop = SeriesAtFirstYear(cntx, "SeriesAGCropCalPerCapPerDayFAO")
            CCLPC_Meat = SeriesAtFirstYear(cntx, "SeriesAGMeatCalPerCapPerDayFAO")
            CPROTEINPC_Crop = SeriesAtFirstYear(cntx, "PROTEINPC_Crop")
            CPROTEINPC_Meat = SeriesAtFirstYear(cntx, "PROTEINPC_Meat")
            ' The fish helpers add one entry per region to these, so they start empty.
            AgFishCalPerCapPerDayFAO = New Dictionary(Of String, Dictionary(Of Integer, Single?))
            AgFishProteinPerCapPerDayFAO = New Dictionary(Of String, Dictionary(Of Integer, Single?))
            AgFishGramsPerCapPerDayFAO = New Dictionary(Of String, Dictionary(Of Integer, Single?))
            CCLPCFISH = New Dictionary(Of String, Single?)
            CCLPCAQPLANTS = New Dictionary(Of String, Single?)
            CCLPCFISHOILS = New Dictionary(Of String, Single?)
            CPROTEINPCFISH = New Dictionary(Of String, Single?)
            CPROTEINPCAQPLANTS = New Dictionary(Of String, Single?)
            CPROTEINPCFISHOILS = New Dictionary(Of String, Single?)
            CGRAMSPCFISH = New Dictionary(Of String, Single?)
            CGRAMSPCAQPLANTS = New Dictionary(Of String, Single?)
            CGRAMSPCFISHOILS = New Dictionary(Of String, Single?)
            CCLPC_Fish = New Dictionary(Of String, Single?)
            CPROTEINPC_Fish = New Dictionary(Of String, Single?)
            CGRAMSPC_Fish = New Dictionary(Of String, Single?)
            GetFishCalorieData(cntx)
            GetFishProteinData(cntx)
            GetFishGramsData(cntx)
            FillFishNutritionHolesIfCan(cntx)

            CCLPC_Tot = SeriesAtFirstYear(cntx, "SeriesMalnDietEnSup")
            CMALNCHP = SeriesAtFirstYear(cntx, "MALNCHP")
            CMALNPOPP = SeriesAtFirstYear(cntx, "MALNPOPP", "SeriesMalnPopUN", "SeriesMalnPopWB")
            CCLPCCV = SeriesAtFirstYear(cntx, "SeriesMalnCaloricDistribution")
            CCLPCMDER = SeriesAtFirstYear(cntx, "SeriesMalnMinNutrRequired")
            ' The data set carries no "below 2.5 percent" flags, so no derived share is capped.
            CMALNPOPP2_5LIM = countries.ToDictionary(Function(c) c, Function(c) False)
            ' Completes each country's calorie split and the calorie distribution from the
            ' figures it has (one missing item of each identity).
            For Each c As String In countries
                LoadCLPCandMALNPOPPdataFromSameYear(c)
            Next
            CPROTEINPC_Tot = countries.ToDictionary(Function(c) c, Function(c) CPROTEINPC_Crop(c) + CPROTEINPC_Meat(c) + CPROTEINPC_Fish(c))

            cntx.Store("CLandArea", CLandArea)
            cntx.Store("LDCrop", LDCrop)
            cntx.Store("CLandIrAreaEquip", irrigated)
            cntx.Store("CCLPC_Tot", CCLPC_Tot)
            cntx.Store("CMALNCHP", CMALNCHP)
            cntx.Store("AGMCropValueTrade", AGMCropValueTrade)
            cntx.Store("AGXCropValueTrade", AGXCropValueTrade)
            cntx.Store("AGMMeatValueTrade", AGMMeatValueTrade)
            cntx.Store("AGXMeatValueTrade", AGXMeatValueTrade)
            cntx.Store("AGMFishValueTrade", AGMFishValueTrade)
            cntx.Store("AGXFishValueTrade", AGXFishValueTrade)

            processed = True
        End Sub

        ''' <summary>
        ''' One table per country of the series prefix &amp; category &amp; suffix for each of
        ''' FishCategories, keyed 1 .. 12 in that order; a category without a series or value is
        ''' Nothing.
        ''' </summary>
        Private Shared Function FishTable(cntx As IRebuildFacade, countries As IEnumerable(Of String), yr As Short, prefix As String, suffix As String) As IDictionary(Of String, Dictionary(Of Integer, Single?))
            Dim result = countries.ToDictionary(Function(c) c, Function(c) New Dictionary(Of Integer, Single?))
            For k As Integer = 1 To FishCategories.Length
                Dim values = HistoryAtYear(FirstSeriesHistory(cntx, prefix & FishCategories(k - 1) & suffix), countries, yr, False)
                For Each c As String In countries
                    result(c).Add(k, values(c))
                Next
            Next
            Return result
        End Function

        ''' <summary>
        ''' Sum of categories 1 .. lastCategory of a country's fish table; Nothing when none has a
        ''' value.
        ''' </summary>
        Private Shared Function FishSum(table As IDictionary(Of String, Dictionary(Of Integer, Single?)), country As String, lastCategory As Integer) As Single?
            Dim sum As Single? = Nothing
            If Not table.ContainsKey(country) Then Return Nothing
            For k As Integer = 1 To lastCategory
                Dim v As Single? = Nothing
                If table(country).TryGetValue(k, v) AndAlso v.HasValue Then sum = If(sum, 0) + v.Value
            Next
            Return sum
        End Function

    End Class

End Module
