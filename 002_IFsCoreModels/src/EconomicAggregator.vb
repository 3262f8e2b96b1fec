' Builds each region's starting trade accounts by splitting total exports and imports into
' services, ICT, agriculture, energy, ores and metals, and a manufactures residual. Each category
' goes through the same cycle: missing values get small defaults, each region is clamped against
' what is still unallocated, and then all regions are rescaled so world exports and world imports
' both equal the mean of their two totals. Unallocated trade is carried in RemEx and RemIm and
' shrinks as each category is taken out, so the order of sections matters, with manufactures
' getting what is left. Results go into class-level collections keyed by region name, and the sub
' also reads and rewrites exports, cimports and CGDP-based values.
Imports IFs.Data

Partial Public Module Economy

    Partial Public Class EconomicAggregator
        Inherits Commons.GdpWeightedAverageAggregator

        ''' <summary>
        ''' Expects exports and cimports to arrive as percent of GDP per region, with CGDP, WorldEP
        ''' and the agricultural and energy trade collections already filled; after the first loop
        ''' exports and cimports hold dollar values for the rest of the sub.
        ''' </summary>
        Private Sub ReadAndNormalizeTradeData(ByVal cntx As IRebuildFacade)
            'Read and normalize trade data.

            'SERVICES
            Dim XX As Single? = CSng(0.0F)
            Dim MM As Single? = CSng(0.0F)
            ' k and m are the markups that total exports and imports must keep over combined
            ' agriculture plus energy trade.
            Dim k As Single?
            Dim m As Single?
            ' This first pass fixes each region's total exports and imports before anything is
            ' split out of them.
            For Each r As String In cntx.Regionalization.Keys
                Dim AGXCropTradeCache As Single? = AGXCropValueTrade(r)
                Dim AGXMeatTradeCache As Single? = AGXMeatValueTrade(r)
                Dim AGXFishTradeCache As Single? = AGXFishValueTrade(r)
                Dim AGMCropTradeCache As Single? = AGMCropValueTrade(r)
                Dim AGMMeatTradeCache As Single? = AGMMeatValueTrade(r)
                Dim AGMFishTradeCache As Single? = AGMFishValueTrade(r)

                ' A missing component would make the nullable sum empty, so each one counts as
                ' 0.001 here; the later agriculture section uses 0.01 instead.
                If AGXCropTradeCache.HasValue = False Then AGXCropTradeCache = CSng(0.001F)
                If AGXMeatTradeCache.HasValue = False Then AGXMeatTradeCache = CSng(0.001F)
                If AGXFishTradeCache.HasValue = False Then AGXFishTradeCache = CSng(0.001F)
                If AGMCropTradeCache.HasValue = False Then AGMCropTradeCache = CSng(0.001F)
                If AGMMeatTradeCache.HasValue = False Then AGMMeatTradeCache = CSng(0.001F)
                If AGMFishTradeCache.HasValue = False Then AGMFishTradeCache = CSng(0.001F)

                ' XAG and MAG get their first entries here, and the agriculture section later
                ' overwrites them by assignment.
                XAG.Add(r, AGXCropTradeCache + AGXMeatTradeCache + AGXFishTradeCache)
                MAG.Add(r, AGMCropTradeCache + AGMMeatTradeCache + AGMFishTradeCache)
                ' Multiplying a missing CENX or CENM by WorldEP yields no value, which the next
                ' two lines replace with 0.001 of WorldEP.
                XEN.Add(r, CENX(r) * WorldEP)
                MEN.Add(r, CENM(r) * WorldEP)

                If XEN(r).HasValue = False Then XEN(r) = CSng(0.001 * WorldEP)
                If MEN(r).HasValue = False Then MEN(r) = CSng(0.001 * WorldEP)

                ' The array has seven slots, indexes 0 to 6; slot 0 stays empty and slots 1 to 6
                ' take the six energy production series in a fixed order. A new array is made for
                ' each region, so regions never share one.
                Dim ResTemp(6) As Single?
                CENP.Add(r, ResTemp)
                CENP(r)(1) = ENPOIL(r)
                CENP(r)(2) = ENPGAS(r)
                CENP(r)(3) = ENPCOAL(r)
                CENP(r)(4) = ENPHyd(r)
                CENP(r)(5) = ENPNUC(r)
                CENP(r)(6) = ENPOthRen(r)

                ' Exports and cimports are still percent of GDP here, so the surplus is capped at
                ' 80 points: exports 120 and imports 30 give a surplus of 90, and exports becomes
                ' 110.
                Dim services As Single? = exports(r) - cimports(r)
                If services > 80 Then
                    exports(r) = 80 + cimports(r)
                End If

                ' Converts both values from percent of GDP to dollars; every later comparison
                ' against CGDP relies on this.
                exports(r) = exports(r) / 100 * CGDP(r)
                cimports(r) = cimports(r) / 100 * CGDP(r)

                '%GDP service trade should increase
                'at one quarter the growth rate in GDP from the start
                'as a constraint (small services trade economies which tend
                'to grow early are exceedded otherwise.  We choose to maximize
                'low income growth ahead of high service trade growth
                '
                Dim ValueTemp As Double? = 0.8
                Dim ValueTemp2 As Single? = XAG(r) + XEN(r)
                ' k runs from 0.2 when agriculture plus energy is a tiny share of exports down to
                ' 0.02 once that share reaches 0.8; a share of 0.4 gives 0.2 - 0.09 = 0.11.
                k = CSng(0.2 - (0.225 * Commons.Amin(ValueTemp, ValueTemp2 / exports(r))))
                '
                'We repeat the same constraint on imports
                '
                ValueTemp = 0.8
                ValueTemp2 = MAG(r) + MEN(r)
                m = CSng(0.2 - (0.225 * Commons.Amin(ValueTemp, ValueTemp2 / cimports(r))))
                '
                'Show minimum constraint so intra-continental trade
                'Does not increase above 125% of 1980 in
                'the long run.  This is more a constraint on the
                'extent of intra-continental trade which can grow
                'with regionalization than on the share of trade
                'in services.  it is a residual (dis-economy
                'constraint on intra-regionalization
                'Also constrain so that service trade cannot
                'exceed 50% of GDP in small economies
                '
                cimports(r) = Commons.AMAX(cimports(r), (1 + m) * (MAG(r) + MEN(r)))
                exports(r) = Commons.AMAX(exports(r), (1 + k) * (XAG(r) + XEN(r)))
                Dim MaxTradeTemp1 As Single? = exports(r) - cimports(r)
                ' When the surplus exceeds half of GDP, exports are capped and imports raised so
                ' the surplus ends at most at half of GDP: with GDP 100, exports 90 and imports
                ' 20, exports stays min(90, 90) = 90 and imports becomes 40.
                If MaxTradeTemp1 > 0.5 * CGDP(r) Then
                    exports(r) = Commons.Amin(exports(r).Value, CSng(0.7 * CGDP(r) + cimports(r)))
                    cimports(r) = Commons.AMAX(0.0F, CSng(exports(r) - 0.5 * CGDP(r)))
                End If
                XX = XX + exports(r)
                MM = MM + cimports(r)
            Next r
            ' The mean of the two world totals becomes the common target: with XX 100 and MM 80
            ' the target is 90, so every region's exports shrink by 0.9 and its imports grow by
            ' 1.125, and world exports then equal world imports.
            Dim ExportsPrice As Single? = (XX + MM) / 2.0F
            For Each r As String In cntx.Regionalization.Keys
                exports(r) = exports(r) * ExportsPrice / XX
                cimports(r) = cimports(r) * ExportsPrice / MM
            Next r
            XX = 0.0F
            MM = 0.0F

            'SERVICES
            Dim ImportServicesYears As Short() = cntx.GetYears("SeriesImportServicesGDP").OrderBy(Function(y) y).ToArray()
            Dim ImportServicesDice As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesImportServicesGDP", ImportServicesYears)
            Dim ExportServicesYears As Short() = cntx.GetYears("SeriesExportServicesGDP").OrderBy(Function(y) y).ToArray()
            Dim ExportServicesDice As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesExportServicesGDP", ExportServicesYears)
            '
            Dim ImportsMerchYears As Short() = cntx.GetYears("SeriesImportsMerchandiseGDP").OrderBy(Function(y) y).ToArray()
            Dim ImportsMerchDice As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesImportsMerchandiseGDP", ImportsMerchYears)
            Dim ExportsMerchYears As Short() = cntx.GetYears("SeriesExportsMerchandiseGDP").OrderBy(Function(y) y).ToArray()
            Dim ExportsMerchDice As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesExportsMerchandiseGDP", ExportsMerchYears)
            '
            Dim ConGDPYears As Short() =
                    cntx.GetYears("GDP" + Commons.ConstantDollarsYear.ToString()).OrderBy(Function(y) y).ToArray()
            Dim ConGDPDice As IDictionary(Of String, Single?()) = cntx.GetDice(
                        "GDP" + Commons.ConstantDollarsYear.ToString(), ConGDPYears)
            '
            'We need to explicitly set arms imports to generate
            'the initial unserviced demand
            '
            Dim ArmsYears As Short() = cntx.GetYears("SeriesArmsImpTotImp").OrderBy(Function(y) y).ToArray()
            Dim ArmsConDice As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesArmsImpTotImp", ArmsYears)

            'Initialize past trade
            For Each regionalKey As String In cntx.Regionalization.Keys
                MerchEx.Add(regionalKey, Nothing)
                XSR.Add(regionalKey, Nothing)
                MerchIm.Add(regionalKey, Nothing)
                MSR.Add(regionalKey, Nothing)
                ServiceEx.Add(regionalKey, Nothing)
                ServiceIm.Add(regionalKey, Nothing)
                ArmsIm.Add(regionalKey, Nothing)

                ' Historic mode scans 1970 through 1999 and uses the first year in which all four
                ' service and merchandise series exist. Only the split between merchandise and
                ' services comes from the data; the totals stay the ones computed above.
                If cntx.HistoricMode Then
                    For i As Integer = 1 To 30
                        Dim YearOfIteration As Short = CShort(1969 + i)
                        Dim YearIdx As Short = Commons.getYearIdx(ImportServicesYears, YearOfIteration)
                        Dim ConGDPYearIdx As Short = Commons.getYearIdx(ConGDPYears, YearOfIteration)

                        'Export and import of services
                        Dim ImportServicesGDP As Single? = ImportServicesDice(regionalKey)(YearIdx) *
                                                           ConGDPDice(regionalKey)(ConGDPYearIdx) / 100
                        YearIdx = Commons.getYearIdx(ExportServicesYears, YearOfIteration)
                        ' Every series is divided by the same constant-dollar GDP, so the split
                        ' depends only on the relative sizes of the four percentages.
                        Dim ExportServicesGDP As Single? = ExportServicesDice(regionalKey)(YearIdx) *
                                                           ConGDPDice(regionalKey)(ConGDPYearIdx) / 100
                        'Export and import of merchandise
                        YearIdx = Commons.getYearIdx(ImportsMerchYears, YearOfIteration)
                        Dim ImportsMerchandiseGDP As Single? = ImportsMerchDice(regionalKey)(YearIdx) *
                                                               ConGDPDice(regionalKey)(ConGDPYearIdx) / 100
                        YearIdx = Commons.getYearIdx(ExportsMerchYears, YearOfIteration)
                        Dim ExportsMerchandiseGDP As Single? = ExportsMerchDice(regionalKey)(YearIdx) *
                                                               ConGDPDice(regionalKey)(ConGDPYearIdx) / 100

                        Dim AllSeriesPresent As Boolean = ImportServicesGDP.HasValue And ExportServicesGDP.HasValue And
                                                          ImportsMerchandiseGDP.HasValue And ExportsMerchandiseGDP.HasValue
                        If AllSeriesPresent Then
                            'This is merchandise export and import
                            MerchEx(regionalKey) = ExportsMerchandiseGDP / (ExportServicesGDP + ExportsMerchandiseGDP) * exports(regionalKey)
                            XSR(regionalKey) = exports(regionalKey) - MerchEx(regionalKey)
                            MerchIm(regionalKey) = ImportsMerchandiseGDP / (ImportServicesGDP + ImportsMerchandiseGDP) * cimports(regionalKey)
                            MSR(regionalKey) = cimports(regionalKey) - MerchIm(regionalKey)
                            Exit For
                        End If

                        ' These defaults run for each year that lacks a full set, so if no year
                        ' qualifies the region keeps an 80/20 merchandise/services split and no
                        ' arms imports.
                        MerchEx(regionalKey) = CSng(0.8 * exports(regionalKey))
                        MerchIm(regionalKey) = CSng(0.8 * cimports(regionalKey))
                        ServiceEx(regionalKey) = CSng(0.2 * exports(regionalKey))
                        ServiceIm(regionalKey) = CSng(0.2 * cimports(regionalKey))
                        XSR(regionalKey) = exports(regionalKey) - MerchEx(regionalKey)
                        MSR(regionalKey) = cimports(regionalKey) - MerchIm(regionalKey)
                        ArmsIm(regionalKey) = 0.0F
                    Next
                Else
                    'Multiplied by CGDP(r)/100 to convert from % of GDP to $
                    MerchEx(regionalKey) = Commons.getYearOrMstRct(ExportsMerchDice, ExportsMerchYears, regionalKey,
                                                                   cntx.BaseYear) * CGDP(regionalKey) / 100
                    MerchIm(regionalKey) = Commons.getYearOrMstRct(ImportsMerchDice, ImportsMerchYears, regionalKey,
                                                                   cntx.BaseYear) * CGDP(regionalKey) / 100
                    ServiceEx(regionalKey) = Commons.getYearOrMstRct(ExportServicesDice, ExportServicesYears, regionalKey,
                                                                     cntx.BaseYear) * CGDP(regionalKey) / 100
                    ServiceIm(regionalKey) = Commons.getYearOrMstRct(ImportServicesDice, ImportServicesYears, regionalKey,
                                                                     cntx.BaseYear) * CGDP(regionalKey) / 100
                    ArmsIm(regionalKey) = Commons.getYearOrMstRct(ArmsConDice, ArmsYears, regionalKey, cntx.BaseYear)
                    'Ensuring that every value has been set
                    If MerchEx(regionalKey).HasValue = False Then MerchEx(regionalKey) = CSng(0.8 * exports(regionalKey))
                    If MerchIm(regionalKey).HasValue = False Then MerchIm(regionalKey) = CSng(0.8 * cimports(regionalKey))
                    If ServiceEx(regionalKey).HasValue = False Then _
                        ServiceEx(regionalKey) = CSng(0.2 * exports(regionalKey))
                    If ServiceIm(regionalKey).HasValue = False Then _
                        ServiceIm(regionalKey) = CSng(0.2 * cimports(regionalKey))
                    If ArmsIm(regionalKey).HasValue = False Then ArmsIm(regionalKey) = 0.0F
                    '
                    Dim TradeTotal As Single? = MerchEx(regionalKey) + ServiceEx(regionalKey)
                    MerchEx(regionalKey) = exports(regionalKey) * MerchEx(regionalKey) / TradeTotal
                    XSR(regionalKey) = exports(regionalKey) - MerchEx(regionalKey)
                    TradeTotal = MerchIm(regionalKey) + ServiceIm(regionalKey)
                    MerchIm(regionalKey) = cimports(regionalKey) * MerchIm(regionalKey) / TradeTotal
                    MSR(regionalKey) = cimports(regionalKey) - MerchIm(regionalKey)
                    ' The arms series is a percent of total imports, so it scales with cimports
                    ' rather than with GDP.
                    ArmsIm(regionalKey) = ArmsIm(regionalKey) / 100 * cimports(regionalKey)
                End If

                XX += XSR(regionalKey)
                MM += MSR(regionalKey)
            Next regionalKey

            ' Service trade is balanced first and merchandise is re-derived as the residual, which
            ' leaves each region's total trade unchanged.
            ExportsPrice = (XX + MM) / 2.0F
            For Each r As String In cntx.Regionalization.Keys
                XSR(r) = XSR(r) * ExportsPrice / XX
                MSR(r) = MSR(r) * ExportsPrice / MM
                MerchEx(r) = exports(r) - XSR(r)
                MerchIm(r) = cimports(r) - MSR(r)
            Next r

            XX = 0.0F
            MM = 0.0F

            ' Merchandise is held between 20% and 95% of total trade, so services stay between 5%
            ' and 80% before service trade is balanced again. After this balancing, merchandise is
            ' not re-derived until ICT is removed.
            For Each r As String In cntx.Regionalization.Keys
                If MerchEx(r) >= 0.95 * exports(r) Then
                    MerchEx(r) = CSng(0.95 * exports(r))
                End If
                If MerchIm(r) >= 0.95 * cimports(r) Then
                    MerchIm(r) = CSng(0.95 * cimports(r))
                End If
                If MerchEx(r) <= 0.2 * exports(r) Then
                    MerchEx(r) = CSng(0.2 * exports(r))
                End If
                If MerchIm(r) <= 0.2 * cimports(r) Then
                    MerchIm(r) = CSng(0.2 * cimports(r))
                End If
                XSR(r) = exports(r) - MerchEx(r)
                MSR(r) = cimports(r) - MerchIm(r)
                XX = XX + XSR(r)
                MM = MM + MSR(r)
            Next r

            ExportsPrice = (XX + MM) / 2.0F
            For Each r As String In cntx.Regionalization.Keys
                XSR(r) = XSR(r) * ExportsPrice / XX
                MSR(r) = MSR(r) * ExportsPrice / MM
            Next r

            XX = 0.0F
            MM = 0.0F

            'ICT trade in services
            If cntx.HistoricMode Then
                For Each r As String In cntx.Regionalization.Keys
                    XIC.Add(r, 0.001F)
                    MIC.Add(r, 0.001F)
                Next r
            Else
                Dim ictServiceView =
                        From s In cntx.GetSlice("SeriesICTSerExportExpSer", cntx.BaseYear, CoalescePolicy.MostRecent)
                        Join s2 In cntx.GetSlice("SeriesICTSerImportImpSer", cntx.BaseYear, CoalescePolicy.MostRecent) On s.Key Equals s2.Key
                        Select s.Key, s.Value, Value2 = s2.Value

                For Each regionTrade In ictServiceView
                    ' Values added here are percents, not amounts; they are converted into trade
                    ' values further down.
                    XIC.Add(regionTrade.Key, regionTrade.Value)
                    MIC.Add(regionTrade.Key, regionTrade.Value2)
                Next regionTrade
            End If

            'ICT trade in goods
            If cntx.HistoricMode Then
                For Each r As String In cntx.Regionalization.Keys
                    goodsXIC.Add(r, 0.001F)
                    goodsMIC.Add(r, 0.001F)
                Next r
            Else
                Dim ictGoodsView =
                        From s In cntx.GetSlice("SeriesICTGoodsExportExpGoods", cntx.BaseYear, CoalescePolicy.MostRecent)
                        Join s2 In cntx.GetSlice("SeriesICTGoodsImportImpGoods", cntx.BaseYear, CoalescePolicy.MostRecent) On s.Key Equals s2.Key
                        Select s.Key, s.Value, Value2 = s2.Value

                For Each regionTrade In ictGoodsView
                    goodsXIC.Add(regionTrade.Key, regionTrade.Value)
                    goodsMIC.Add(regionTrade.Key, regionTrade.Value2)
                Next regionTrade
            End If

            ' The regression estimates an ICT percent from CGDPPCP, and that estimate fills any
            ' region without data.
            Dim ICTEstimator As SeriesEstimator =
                    cntx.GetRegression("GDP/Capita (PPP 2000) Versus ICT Expend % of GDP (2001) Exp").ToEstimator(
                        New IDictionary(Of String, Single?)() {CGDPPCP})

            For Each r As String In cntx.Regionalization.Keys
                ICTShare.Add(r, ICTEstimator.Invoke(r))
                If XIC(r).HasValue = False Then XIC(r) = ICTShare(r)
                If MIC(r).HasValue = False Then MIC(r) = ICTShare(r)
                ' For this one region the data values are replaced by the regression estimate even
                ' when data exist.
                If r = "Ireland" Then XIC(r) = ICTShare(r)
                If r = "Ireland" Then MIC(r) = ICTShare(r)
                ' XIC and MIC are percents of service trade, while goodsXIC and goodsMIC are
                ' percents of merchandise. Both kinds add to the same XX and MM totals, so one
                ' factor per side rescales them together.
                XIC(r) = XIC(r) / 100 * XSR(r)
                MIC(r) = MIC(r) / 100 * MSR(r)
                XX = XX + XIC(r)
                MM = MM + MIC(r)

                If goodsXIC(r).HasValue = False Then goodsXIC(r) = ICTShare(r)
                If goodsMIC(r).HasValue = False Then goodsMIC(r) = ICTShare(r)
                goodsXIC(r) = goodsXIC(r) / 100 * MerchEx(r)
                goodsMIC(r) = goodsMIC(r) / 100 * MerchIm(r)
                XX = XX + goodsXIC(r)
                MM = MM + goodsMIC(r)
            Next r

            ExportsPrice = (XX + MM) / 2.0F
            For Each r As String In cntx.Regionalization.Keys
                ' The 0.001 floor keeps the divisor above zero when no region has ICT trade.
                XIC(r) = XIC(r) * ExportsPrice / Commons.AMAX(New Single?(0.001F), XX)
                MIC(r) = MIC(r) * ExportsPrice / Commons.AMAX(New Single?(0.001F), MM)
                goodsXIC(r) = goodsXIC(r) * ExportsPrice / Commons.AMAX(New Single?(0.001F), XX)
                goodsMIC(r) = goodsMIC(r) * ExportsPrice / Commons.AMAX(New Single?(0.001F), MM)
            Next r

            XX = 0.0F
            MM = 0.0F

            For Each r As String In cntx.Regionalization.Keys
                ' ICT services are taken out of service trade, but at least 5% of the service
                ' value is kept. After this loop XIC and MIC hold ICT services plus ICT goods
                ' combined.
                XSR(r) = Commons.AMAX(CSng(0.05 * XSR(r)), (XSR(r) - XIC(r)).Value)
                MSR(r) = Commons.AMAX(CSng(0.05 * MSR(r)), (MSR(r) - MIC(r)).Value)
                XX = XX + XSR(r)
                MM = MM + MSR(r)
                XIC(r) = XIC(r) + goodsXIC(r)
                MIC(r) = MIC(r) + goodsMIC(r)
            Next r

            ' Non-ICT services are balanced once more, and merchandise becomes total trade less
            ' those services and all ICT trade, which is the amount left for the goods categories.
            ExportsPrice = (XX + MM) / 2.0F
            For Each r As String In cntx.Regionalization.Keys
                XSR(r) = XSR(r) * ExportsPrice / XX
                MSR(r) = MSR(r) * ExportsPrice / MM
                MerchEx(r) = exports(r) - XSR(r) - XIC(r)
                MerchIm(r) = cimports(r) - MSR(r) - MIC(r)
                '
                If (MerchEx(r) < 0.0F) Or (MerchIm(r) < 0.0F) Then
                    Dim Trouble6 As String = "Fatal Error:  Service Trade Normalization for " & r
                    Trouble6 = Trouble6 & " has forced merchandise trade negative"
                    Debug.Print(Trouble6)
                    Debugger.Break()
                End If
                ' RemEx and RemIm hold the unallocated trade that agriculture, energy and
                ' materials draw from in turn.
                RemEx.Add(r, MerchEx(r))
                RemIm.Add(r, MerchIm(r))
            Next r

            XX = 0.0F
            MM = 0.0F
            'AGRICULTURAL EXPORT CONSTRAINT
            '
            'Here we normalize exports for agriculture trade
            '
            'The rationale is that agriculture exports cannot exceed 90% of
            'total exports net services.  Any value above this level
            'is assumed to leave within the agricultural sector to
            'the international transportation sector.  We
            'initialize this assuming it goes to the food manufacturing
            'sector, but the decision process may later reduce it in
            'individual schedulers.
            '
            'NOTE:  AG Includes food raw material, alchol and tobacco
            'and food manufacturing.

            For Each r As String In cntx.Regionalization.Keys
                Dim AGXCropTradeCache As Single? = AGXCropValueTrade(r)
                Dim AGXMeatTradeCache As Single? = AGXMeatValueTrade(r)
                Dim AGXFishTradeCache As Single? = AGXFishValueTrade(r)
                Dim AGMCropTradeCache As Single? = AGMCropValueTrade(r)
                Dim AGMMeatTradeCache As Single? = AGMMeatValueTrade(r)
                Dim AGMFishTradeCache As Single? = AGMFishValueTrade(r)

                ' Missing components default to 0.01 here, and XAG and MAG are rebuilt from the
                ' source values, replacing the first-pass sums.
                If AGXCropTradeCache.HasValue = False Then AGXCropTradeCache = CSng(0.01F)
                If AGXMeatTradeCache.HasValue = False Then AGXMeatTradeCache = CSng(0.01F)
                If AGXFishTradeCache.HasValue = False Then AGXFishTradeCache = CSng(0.01F)
                If AGMCropTradeCache.HasValue = False Then AGMCropTradeCache = CSng(0.01F)
                If AGMMeatTradeCache.HasValue = False Then AGMMeatTradeCache = CSng(0.01F)
                If AGMFishTradeCache.HasValue = False Then AGMFishTradeCache = CSng(0.01F)
                XAG(r) = AGXCropTradeCache + AGXMeatTradeCache + AGXFishTradeCache
                MAG(r) = AGMCropTradeCache + AGMMeatTradeCache + AGMFishTradeCache
                'determine maximum agricultural export
                '
                If XAG(r) >= 0.9 * RemEx(r) Then
                    XAG(r) = CSng(0.9 * RemEx(r))
                End If
                '
                If MAG(r) >= 0.9 * RemIm(r) Then
                    MAG(r) = CSng(0.9 * RemIm(r))
                End If
                '
                XX = XX + XAG(r)
                MM = MM + MAG(r)
            Next r

            ' Balancing can push a region back over its cap, so the cap-then-balance step runs
            ' twice; the final balancing is not re-capped, which is why negatives are checked
            ' below.
            ExportsPrice = (XX + MM) / 2.0F
            For Each r As String In cntx.Regionalization.Keys
                XAG(r) = XAG(r) * ExportsPrice / XX
                MAG(r) = MAG(r) * ExportsPrice / MM
            Next r

            XX = 0.0F
            MM = 0.0F

            For Each r As String In cntx.Regionalization.Keys
                If XAG(r) >= 0.9 * RemEx(r) Then
                    XAG(r) = CSng(0.9 * RemEx(r))
                End If
                '
                If MAG(r) >= 0.9 * RemIm(r) Then
                    MAG(r) = CSng(0.9 * RemIm(r))
                End If

                XX = XX + XAG(r)
                MM = MM + MAG(r)
            Next r

            ExportsPrice = (XX + MM) / 2.0F
            For Each r As String In cntx.Regionalization.Keys
                XAG(r) = XAG(r) * ExportsPrice / XX
                MAG(r) = MAG(r) * ExportsPrice / MM
                ' Agriculture is then taken out of the remainder passed on to energy.
                RemEx(r) = RemEx(r) - XAG(r)
                RemIm(r) = RemIm(r) - MAG(r)

                If (RemEx(r) < 0.0F) Or (RemIm(r) < 0.0F) Then
                    Dim Trouble7 As String
                    Trouble7 = "Fatal Error:  Agriculture Normalization for " & r
                    Trouble7 = Trouble7 & " has forced trade above merchandise limits"
                    Debug.Print(Trouble7)
                    Debugger.Break()
                End If
            Next r

            ' Runs only after XAG and MAG have their final balanced values.
            RecomputeAgriOutput(cntx)

            'ENERGY EXPORTS CONSTRAINT
            'Here we normalize exports for energy trade
            '
            'The rationale is that energy exports cannot exceed 90% of
            'total exports net services and agriculture.
            '
            XX = 0.0F
            MM = 0.0F
            For Each r As String In cntx.Regionalization.Keys
                ' Energy trade is rebuilt from CENX, CENM and WorldEP, so the earlier values of
                ' XEN and MEN are discarded.
                XEN(r) = CENX(r) * WorldEP
                MEN(r) = CENM(r) * WorldEP
                '
                If XEN(r).HasValue = False Then XEN(r) = CSng(0.001 * WorldEP)
                If MEN(r).HasValue = False Then MEN(r) = CSng(0.001 * WorldEP)
                '
                If XEN(r) >= 0.9 * RemEx(r) Then
                    XEN(r) = CSng(0.9 * RemEx(r))
                End If
                '
                If MEN(r) >= 0.9 * RemIm(r) Then
                    MEN(r) = CSng(0.9 * RemIm(r))
                End If
                XX = XX + XEN(r)
                MM = MM + MEN(r)
            Next r

            ExportsPrice = (XX + MM) / 2.0F
            ' The energy cap-and-balance cycle runs three times in all before the amounts are
            ' subtracted from the remainder.
            For Each r As String In cntx.Regionalization.Keys
                XEN(r) = XEN(r) * ExportsPrice / XX
                MEN(r) = MEN(r) * ExportsPrice / MM
            Next r

            XX = 0.0F
            MM = 0.0F
            For Each r As String In cntx.Regionalization.Keys
                If XEN(r) >= 0.9 * RemEx(r) Then
                    XEN(r) = CSng(0.9 * RemEx(r))
                End If
                If MEN(r) >= 0.9 * RemIm(r) Then
                    MEN(r) = CSng(0.9 * RemIm(r))
                End If
                XX = XX + XEN(r)
                MM = MM + MEN(r)
            Next r

            ExportsPrice = (XX + MM) / 2.0F
            For Each r As String In cntx.Regionalization.Keys
                XEN(r) = XEN(r) * ExportsPrice / XX
                MEN(r) = MEN(r) * ExportsPrice / MM
            Next r

            XX = 0.0F
            MM = 0.0F
            For Each r As String In cntx.Regionalization.Keys
                If XEN(r) >= 0.9 * RemEx(r) Then
                    XEN(r) = CSng(0.9 * RemEx(r))
                End If
                If MEN(r) >= 0.9 * RemIm(r) Then
                    MEN(r) = CSng(0.9 * RemIm(r))
                End If
                XX = XX + XEN(r)
                MM = MM + MEN(r)
            Next r

            ExportsPrice = (XX + MM) / 2.0F
            For Each r As String In cntx.Regionalization.Keys
                XEN(r) = XEN(r) * ExportsPrice / XX
                MEN(r) = MEN(r) * ExportsPrice / MM
                ' Energy is taken out of the remainder passed on to ores and metals.
                RemEx(r) = RemEx(r) - XEN(r)
                RemIm(r) = RemIm(r) - MEN(r)
                '
                If (RemEx(r) < 0.0F) Or (RemIm(r) < 0.0F) Then
                    Dim Trouble8 As String
                    Trouble8 = "Fatal Error:  Energy Normalization for " & r
                    Trouble8 = Trouble8 & " has forced trade above merchandise limits"
                    Debug.Print(Trouble8)
                    Debugger.Break()
                End If
            Next r

            'Ores, minerals and metals exports

            'The rationale follows that of agriculture and energy, exports statistics are scaled so that their sum
            'is equal to the SAGE global total of exports.  They are then allocated according to shares of exports
            'estimated by the SAGE provenance table which allocates exports according to the locally. In the historic
            'years they are defined explicitly as such, in the forecasted years they are determined exogenously.

            If cntx.HistoricMode Then
                Dim tradeView =
                        From s In cntx.GetSlice("SeriesOresMetsExMerchEx", "Earliest")
                        Join s2 In cntx.GetSlice("SeriesOresMetsImMerchIm", "Earliest") On s.Key Equals s2.Key
                        Select s.Key, s.Value, Value2 = s2.Value

                For Each regionTrade In tradeView
                    XMA.Add(regionTrade.Key, regionTrade.Value)
                    MMA.Add(regionTrade.Key, regionTrade.Value2)
                Next regionTrade
            Else
                Dim tradeView =
                        From s In cntx.GetSlice("SeriesOresMetsExMerchEx", cntx.BaseYear, CoalescePolicy.MostRecent)
                        Join s2 In cntx.GetSlice("SeriesOresMetsImMerchIm", cntx.BaseYear, CoalescePolicy.MostRecent) On s.Key Equals s2.Key
                        Select s.Key, s.Value, Value2 = s2.Value

                For Each regionTrade In tradeView
                    XMA.Add(regionTrade.Key, regionTrade.Value)
                    MMA.Add(regionTrade.Key, regionTrade.Value2)
                Next regionTrade
            End If

            XX = 0.0F
            MM = 0.0F

            For Each r As String In cntx.Regionalization.Keys
                ' Shares are percents of merchandise trade; a missing export share means none, and
                ' a missing import share means 0.5 percent. With MerchEx 200 and a share of 10 the
                ' value is 20, which is cut to 13.5 if RemEx is 15.
                If XMA(r).HasValue = False Then XMA(r) = CSng(0.0F)
                XMA(r) = MerchEx(r) * XMA(r) / 100
                If MMA(r).HasValue = False Then MMA(r) = CSng(0.5F)
                MMA(r) = MerchIm(r) * MMA(r) / 100

                If XMA(r) >= 0.9 * RemEx(r) Then
                    XMA(r) = CSng(0.9 * RemEx(r))
                End If

                If MMA(r) >= 0.9 * RemIm(r) Then
                    MMA(r) = CSng(0.9 * RemIm(r))
                End If

                ' Ores and metals imports are also held to at most 5% of GDP.
                Dim ShareWithGDP As Double? = MMA(r) / CGDP(r)
                If ShareWithGDP > 0.05 Then
                    MMA(r) = CSng(CGDP(r) * 0.05)
                End If

                ' The 1% floor gives each region a small nonzero amount, so no region drops out of
                ' the world totals.
                If XMA(r) <= 0.01 * RemEx(r) Then XMA(r) = CSng(0.01 * RemEx(r))
                If MMA(r) <= 0.01 * RemIm(r) Then MMA(r) = CSng(0.01 * RemIm(r))

                XX = XX + XMA(r)
                MM = MM + MMA(r)
            Next r

            ExportsPrice = (XX + MM) / 2.0F
            For Each r As String In cntx.Regionalization.Keys
                XMA(r) = XMA(r) * ExportsPrice / XX
                MMA(r) = MMA(r) * ExportsPrice / MM
            Next r

            XX = 0.0F
            MM = 0.0F

            ' The second pass repeats the caps and the floor, but not the GDP limit.
            For Each r As String In cntx.Regionalization.Keys
                If XMA(r) >= 0.9 * RemEx(r) Then
                    XMA(r) = CSng(0.9 * RemEx(r))
                End If
                If MMA(r) >= 0.9 * RemIm(r) Then
                    MMA(r) = CSng(0.9 * RemIm(r))
                End If

                If XMA(r) <= 0.01 * RemEx(r) Then XMA(r) = CSng(0.01 * RemEx(r))
                If MMA(r) <= 0.01 * RemIm(r) Then MMA(r) = CSng(0.01 * RemIm(r))

                XX = XX + XMA(r)
                MM = MM + MMA(r)
            Next r

            ExportsPrice = (XX + MM) / 2.0F
            For Each r As String In cntx.Regionalization.Keys
                XMA(r) = XMA(r) * ExportsPrice / XX
                MMA(r) = MMA(r) * ExportsPrice / MM

                ' Materials are taken out of the remainder; what is left after this step is
                ' manufactures trade.
                RemEx(r) -= XMA(r)
                RemIm(r) -= MMA(r)
                If (RemEx(r) < 0) Or (RemIm(r) < 0) Then
                    Dim DebugString As String =
                            "Fatal Error:  Materials Trade Normalization for " + r
                    DebugString += " has forced trade above remaining trade limits"
                    Debug.Print(DebugString)
                    Debugger.Break()
                End If
            Next r

            XX = 0.0F
            MM = 0.0F

            For Each r As String In cntx.Regionalization.Keys
                ' Manufactures get all remaining trade and are not balanced on their own; their
                ' totals only depend on the earlier balanced categories.
                XMN.Add(r, RemEx(r))
                MMN.Add(r, RemIm(r))
                XX = XX + XMN(r)
                MM = MM + MMN(r)
            Next r

            ' Finally do any consistency checking we need to do.  See if remaining
            ' manufactures trade (which only involves market consumers unlike
            ' agricultural, energy and services trade) sum to the same value
            ' globally
            If XX > MM * 1.02 Or XX < MM * 0.98 Then
                Dim Trouble As String =
                        "Fatal Error:  Residuals calculated for manufactures imports and exports do "
                Trouble += "not sum to the same value globally"
                Debug.Print(Trouble)
                Debugger.Break()
            End If
        End Sub
    End Class
End Module
