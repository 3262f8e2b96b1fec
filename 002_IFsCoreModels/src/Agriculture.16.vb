Imports IFs.Data

''' <content>
''' Other rebuilds for the Agriculture model.
''' </content>
Partial Public Module Agriculture

    ''' <summary>
    ''' Rebuilds agriculture data.
    ''' </summary>
    <ImportsAsset("CGDPPCP")>
    <ImportsAsset("CGDPPC")>
    <ImportsAsset("CPOP")>
    <ImportsAsset("CGDP")>
    <RebuildsVariable("LANDAREA", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("LD", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("landarablepot", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("landarablepotmed", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("landarablepotlow", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("CLPC", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("PROTEINPC", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("CLAVAL", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("MALNCHP", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("MALNPOPP", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("FDEM", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("FMDEM", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("FEDDEM", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("INDEM", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("AGLOSSTRANS", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("AGP", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("AGM", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("AGX", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("IALK", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("tgrld", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("TGRYL", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("LVHERD", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("AGPMILKEGGS", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("AGFISHCATCH", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("AQUACUL", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("watres", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("WATUSEPC", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("CLPCCV", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("CLPCMDER", AggregatorType:=GetType(AGRIAggregator))>
    <RebuildsVariable("YIELDINT", AggregatorType:=GetType(AGRIAggregator))>
    Public Iterator Function RebuildAgri(context As IRebuildContext) As IEnumerable(Of IDataframe)

        ' The values are nullable Singles keyed by string. They feed only the LD_Urban estimator
        ' below.
        Dim gdpPcAndPopSlow = context.Fetch(Of IDictionary(Of String, Single?))("CGDPPCP")

        ' This body is an iterator, so the estimator is registered only when enumeration starts,
        ' and before the first frame is handed out. A caller that never enumerates gets no
        ' LD_Urban estimator.
        context.PutEstimator(
            "LD_Urban",
            context.GetRegression("GDP/Capita (PPP 2011) Versus Built Land/Capita (2010) Linear").ToEstimator(gdpPcAndPopSlow)
        )
        ' Commodity land is low quality (?? remember name) land (for semi extensive grazing)
        ' it has a fixed area over time
        ' it is assumed to be available by country (LANDAREA) and this simply propagates to all regions
        Dim AgLand = context.Query("LANDAREA").Filter(BaseYearOnly).Execute()
        ' Frames are yielded in a fixed order and consumed one at a time, so each query runs only
        ' when its frame is requested.
        Yield AgLand

        Dim AgLandQual = context.Query("LD").Filter(BaseYearOnly).Execute()
        Yield AgLandQual

        ' levels data land arable potential is fixed over time
        Dim lap = context.Query("landarablepot").Filter(BaseYearOnly).Execute()
        ' GAMS covers a broader timeframe, but we executed and filtered to the minimum needed
        Dim landarablepot = Dataframe.Create(
            "landarablepot", context,
            context.FirstYear, context.LastYear,
            0.0)
        ' Each (year, region) cell of the zero-filled frame is overwritten. A region missing from
        ' the source leaves whatever its base-year slot holds copied to all years.
        For v As Short = 1 To CShort(NR)
            ' The base-year index for region v is computed once, outside the time loop. Every year
            ' of the region gets that one value, so the series stays flat over time. For example,
            ' with 3 years and 2 regions, the 6 cells hold just 2 distinct values.
            Dim idx = getDataFrameIdxFromDims(FirstYear, FirstYear, v, CShort(NR), 0, 1, 0, 1)
            For iTime = FirstYear To LastYear
                landarablepot(getDataFrameIdxFromDims(iTime, FirstYear, v, CShort(NR), 0, 1, 0, 1)) = lap(idx)
            Next
        Next
        ' Yield only after the loop, so the consumer receives a fully filled frame rather than the
        ' 0.0 defaults.
        Yield landarablepot

        Dim lapmed = context.Query("landarablepotmed").Filter(BaseYearOnly).Execute()
        Dim landarablepotmed = Dataframe.Create(
            "landarablepotmed", context,
            context.FirstYear, context.LastYear,
            0.0)
        For v As Short = 1 To CShort(NR)
            ' Same pattern as landarablepot: the base-year value of each region is copied across
            ' all years.
            Dim idx = getDataFrameIdxFromDims(FirstYear, FirstYear, v, CShort(NR), 0, 1, 0, 1)
            For iTime = FirstYear To LastYear
                landarablepotmed(getDataFrameIdxFromDims(iTime, FirstYear, v, CShort(NR), 0, 1, 0, 1)) = lapmed(idx)
            Next
        Next
        Yield landarablepotmed

        Dim laplow = context.Query("landarablepotlow").Filter(BaseYearOnly).Execute()
        Dim landarablepotlow = Dataframe.Create(
            "landarablepotlow", context,
            context.FirstYear, context.LastYear,
            0.0)
        For v As Short = 1 To CShort(NR)
            ' Same pattern as landarablepot: the base-year value of each region is copied across
            ' all years.
            Dim idx = getDataFrameIdxFromDims(FirstYear, FirstYear, v, CShort(NR), 0, 1, 0, 1)
            For iTime = FirstYear To LastYear
                landarablepotlow(getDataFrameIdxFromDims(iTime, FirstYear, v, CShort(NR), 0, 1, 0, 1)) = laplow(idx)
            Next
        Next
        Yield landarablepotlow

        ' crop land levels
        ' crop land consumption
        Yield context.Query("CLPC").Filter(BaseYearOnly).Execute()
        ' protein consumption
        Yield context.Query("PROTEINPC").Filter(BaseYearOnly).Execute()
        'crop land available for export (may be negative if region imports food)
        Yield context.Query("CLAVAL").Filter(BaseYearOnly).Execute()

        'MALNCHP is for the US data and then will be used in Agriculture() to calculate supplemental non core primary grain imports, FGRNUSSNTN()
        Yield context.Query("MALNCHP").Filter(BaseYearOnly).Execute()
        ' Like MALNCHP, this is passed through with only the base-year rows kept.
        Yield context.Query("MALNPOPP").Filter(BaseYearOnly).Execute()
        ' FDEM, FMDEM, FEDDEM are demand for Fuel, Fuelmtd, FuelEtd
        Yield context.Query("FDEM").Filter(BaseYearOnly).Execute()
        Yield context.Query("FMDEM").Filter(BaseYearOnly).Execute()
        Yield context.Query("FEDDEM").Filter(BaseYearOnly).Execute()
        Yield context.Query("INDEM").Filter(BaseYearOnly).Execute()
        Yield context.Query("AGLOSSTRANS").Filter(BaseYearOnly).Execute()

        ' ag sector prices, market and exports
        Yield context.Query("AGP").Filter(BaseYearOnly).Execute()
        Yield context.Query("AGM").Filter(BaseYearOnly).Execute()
        Yield context.Query("AGX").Filter(BaseYearOnly).Execute()

        Yield context.Query("IALK").Filter(BaseYearOnly).Execute()

        ' TGRLD is a level, there is no available price for base year so I created base year price in the excel worksheet and calculated a multiplier in rebuild under AGMAX
        Dim tBaseLD = context.Query("tgrld").Filter(BaseYearOnly).Execute()
        Dim tgrld = Dataframe.Create(
            "tgrld", context,
            context.FirstYear, context.LastYear,
            0.0)
        ' The loop order (time outside, region inside) does not matter, since every cell reads
        ' only its own region's base-year slot.
        For iTime = FirstYear To LastYear
            For v As Short = 1 To CShort(NR)
                ' The source index always uses FirstYear as the year, because the query kept the
                ' base year only.
                tgrld(getDataFrameIdxFromDims(iTime, FirstYear, v, CShort(NR), 0, 1, 0, 1)) = tBaseLD(getDataFrameIdxFromDims(FirstYear, FirstYear, v, CShort(NR), 0, 1, 0, 1))
            Next
        Next
        ' Yield after filling, as for the arable-potential frames.
        Yield tgrld

        ' TGRYL is passed as base-year data only and is not spread over years like tgrld.
        Yield context.Query("TGRYL").Filter(BaseYearOnly).Execute()
        'LVHERD is herd size for each livestock category
        Yield context.Query("LVHERD").Filter(BaseYearOnly).Execute()
        ' AGPMILKEGGS is amount of milk and eggs produced, in trillion kcal/yr in base year (80% of the total amount gets into market initially ))
        Yield context.Query("AGPMILKEGGS").Filter(BaseYearOnly).Execute()
        ' AGFISHCATCH is fish catch (by country) sustainable (US ) yld (etc) in trillion kcal/yr
        Yield context.Query("AGFISHCATCH").Filter(BaseYearOnly).Execute()
        ' AQUACUL is other aquaculture yield (etc) in trillion kcal/sq km
        Yield context.Query("AQUACUL").Filter(BaseYearOnly).Execute()
        'WATRES is internal renewable water resources, per capita per year, in million m3/year/person
        Dim tBaseWatRes = context.Query("watres").Filter(BaseYearOnly).Execute()
        Dim watres = Dataframe.Create(
            "watres", context,
            context.FirstYear, context.LastYear,
            0.0)
        ' Same flat spread as tgrld: each region's base-year water resource repeats for every
        ' year.
        For iTime = FirstYear To LastYear
            For v As Short = 1 To CShort(NR)
                watres(getDataFrameIdxFromDims(iTime, FirstYear, v, CShort(NR), 0, 1, 0, 1)) = tBaseWatRes(getDataFrameIdxFromDims(FirstYear, FirstYear, v, CShort(NR), 0, 1, 0, 1))
            Next
        Next
        ' Yield after filling, so no year is left at 0.0 when the consumer reads it.
        Yield watres
        'WATUSEPC is per capita fresh water consumption, million m3/yr, internal renewable water supplies generally minus environmental flow requirements (EFR)
        Yield context.Query("WATUSEPC").Filter(BaseYearOnly).Execute()

        'CONSUMPTION VARIABILITY
        ' variability in crop land consumption (only cereals tho, what about all crops?) (calc by region, year)
        Yield context.Query("CLPCCV").Filter(BaseYearOnly).Execute()
        ' magnitude of CLPCCV cycle (calc by region, year)
        Yield context.Query("CLPCMDER").Filter(BaseYearOnly).Execute()

        ' yield response to technology investment-related intercept  Rt in Yield Sensitivity to Inputs must be calculated for base year, it will remain constant
        Yield context.Query("YIELDINT").Filter(BaseYearOnly).Execute()

    End Function
End Module
