' Rebuilds the energy module's starting data as a lazy sequence of dataframes. Before the first
' yield it fetches two GDP-per-capita dictionaries and registers estimators built from a
' logarithmic regression of energy demand per GDP dollar. Most variables are then yielded as plain
' base-year queries. For the resource and maximum-production variables, it builds a frame covering
' every year from first to last and copies each region's base-year value into all years.
Imports IFs.Data
Imports IFs.Data.IDataframeExtensions
Imports IFs.Data.EstimateExtensions

Partial Public Module Energy
    ''' <summary>
    ''' Each of the sixteen variables yielded below has a matching RebuildsVariable entry here, and
    ''' all of them use ENAggregator. Only the two GDP-per-capita assets are fetched from the
    ''' context in this function.
    ''' </summary>
    <ImportsAsset("CGDPPCP")>
    <ImportsAsset("CPOP")>
    <ImportsAsset("CGDP")>
    <ImportsAsset("CLandArea")>
    <ImportsAsset("CGDPPCPLT50")>
    <RebuildsVariable("GDPRPA", AggregatorType:=GetType(ENAggregator))>
    <RebuildsVariable("ENM", AggregatorType:=GetType(ENAggregator))>
    <RebuildsVariable("ENX", AggregatorType:=GetType(ENAggregator))>
    <RebuildsVariable("RESER", AggregatorType:=GetType(ENAggregator))>
    <RebuildsVariable("ENPRR", AggregatorType:=GetType(ENAggregator))>
    <RebuildsVariable("ENP", AggregatorType:=GetType(ENAggregator))>
    <RebuildsVariable("resor", AggregatorType:=GetType(ENAggregator))>
    <RebuildsVariable("resoruncon", AggregatorType:=GetType(ENAggregator))>
    <RebuildsVariable("enpoilmax", AggregatorType:=GetType(ENAggregator))>
    <RebuildsVariable("enpgasmax", AggregatorType:=GetType(ENAggregator))>
    <RebuildsVariable("enpcoalmax", AggregatorType:=GetType(ENAggregator))>
    <RebuildsVariable("enresunce", AggregatorType:=GetType(ENAggregator))>
    <RebuildsVariable("QE", AggregatorType:=GetType(ENAggregator))>
    <RebuildsVariable("QEUNCON", AggregatorType:=GetType(ENAggregator))>
    <RebuildsVariable("prodtf", AggregatorType:=GetType(ENAggregator))>
    <RebuildsVariable("rdm", AggregatorType:=GetType(ENAggregator))>
    Public Iterator Function RebuildEnergy(context As IRebuildContext) As IEnumerable(Of IDataframe)

        ' Both dictionaries come from the context and become the inputs of the regression
        ' estimators.
        Dim pop As IDictionary(Of String, Single?)
        Dim pop50 As IDictionary(Of String, Single?)
        Dim lgrdcc50 As String
        With context
            pop50 = .Fetch(Of IDictionary(Of String, Single?))("CGDPPCPLT50") 'CGDPPCPLT50
            pop = .Fetch(Of IDictionary(Of String, Single?))("CGDPPCP") 'CGDPPCP
            ' The regression name embeds the first year. The call that follows then replaces it,
            ' so the regression actually looked up is whatever name that call returns.
            lgrdcc50 = "GDP/Capita (PPP) Versus Energy Demand per GDP Dollar PPP (" & .FirstYear & ") Logarithmic"
            lgrdcc50 = getFunctionNameYrOrMstRct(lgrdcc50, .FirstYear, context)
            ' Both branches use the same regression. In historic mode ENM is driven by the
            ' CGDPPCPLT50 values, and a second estimator, ENM_2, is driven by CGDPPCP. Outside
            ' historic mode only ENM exists, and it uses CGDPPCP.
            If .HistoricMode Then
                .PutEstimator("ENM", .GetRegression(lgrdcc50).ToEstimator(pop50)) 'ENM = rdcc
                .PutEstimator("ENM_2", .GetRegression(lgrdcc50).ToEstimator(pop)) 'ENM_2 = rdcc
            Else
                .PutEstimator("ENM", .GetRegression(lgrdcc50).ToEstimator(pop)) 'ENM = rdcc
            End If
        End With


        '#Region "Part 1. Estimation of demand for energy."
        '#Region "Part 1.1 Matrix Demand for energy"
        Yield context.Query("GDPRPA").Filter(BaseYearOnly).Execute()

        ' The estimators are registered before this point, so they already exist when the
        ' enumeration first reaches these queries.
        Yield context.Query("ENM").Filter(BaseYearOnly).Execute()
        Yield context.Query("ENX").Filter(BaseYearOnly).Execute()

        '#End Region

        '#Region "Part 1.2 Calculation of energy resources"
        Yield context.Query("RESER").Filter(BaseYearOnly).Execute()

        '#End Region


        '#Region "Part 1.3 Energy prices"
        Yield context.Query("ENPRR").Filter(BaseYearOnly).Execute()
        '#End Region

        '#End Region

        Yield context.Query("ENP").Filter(BaseYearOnly).Execute()

        '#Region "Part 2. Estimation of supply for energy."

        '#Region "Part 2.2. Resource Allocation"
        Dim resrs = context.Query("resor").Filter(BaseYearOnly).Execute()
        ' The source holds only base-year values, so a new frame spanning first to last year is
        ' created with 0 as its initial value, then filled.
        Dim resor = Dataframe.Create("resor", context, context.FirstYear, context.LastYear, 0)
        For nt = Commons.FirstYear To Commons.LastYear
            For nr As Short = 1 To Commons.NR
                For ne As Short = 1 To 6
                    ' The index flattens year, region, six energy types and a final dimension of
                    ' size 1. The source index always uses the first year, so every year gets the
                    ' base-year figure. For example, region 3 and type 2 in the last year equal
                    ' region 3 and type 2 in the first year.
                    resor(getDataFrameIdxFromDims(nt, Commons.FirstYear, nr, Commons.NR, ne, 6, 0, 1)) = resrs(getDataFrameIdxFromDims(Commons.FirstYear, Commons.FirstYear, nr, Commons.NR, ne, 6, 0, 1))
                Next ne
            Next nr
        Next nt
        Yield resor

        Dim resrsun = context.Query("resoruncon").Filter(BaseYearOnly).Execute()
        ' This follows the same pattern as resor: the base-year value of each region and each of
        ' the six types is copied into every year.
        Dim resoruncon = Dataframe.Create("resoruncon", context, context.FirstYear, context.LastYear, 0)
        For nt = Commons.FirstYear To Commons.LastYear
            For nr As Short = 1 To Commons.NR
                For ne As Short = 1 To 6
                    resoruncon(getDataFrameIdxFromDims(nt, Commons.FirstYear, nr, Commons.NR, ne, 6, 0, 1)) = resrsun(getDataFrameIdxFromDims(Commons.FirstYear, Commons.FirstYear, nr, Commons.NR, ne, 6, 0, 1))
                Next ne
            Next nr
        Next nt
        Yield resoruncon

        Dim enpoilmx = context.Query("enpoilmax").Filter(BaseYearOnly).Execute()
        Dim enpoilmax = Dataframe.Create("enpoilmax", context, context.FirstYear, context.LastYear, 0)
        For nt = Commons.FirstYear To Commons.LastYear 'Because these are write variables.
            For nr As Short = 1 To Commons.NR
                ' The energy dimension is passed as 0 with size 1, so this variable has one value
                ' per region and year instead of six.
                enpoilmax(getDataFrameIdxFromDims(nt, Commons.FirstYear, nr, Commons.NR, 0, 1, 0, 1)) = enpoilmx(getDataFrameIdxFromDims(Commons.FirstYear, Commons.FirstYear, nr, Commons.NR, 0, 1, 0, 1))
            Next
        Next nt
        Yield enpoilmax

        ' This repeats the single-slot copy used for enpoilmax, here applied to the gas maximum.
        Dim enpgasmx = context.Query("enpgasmax").Filter(BaseYearOnly).Execute()
        Dim enpgasmax = Dataframe.Create("enpgasmax", context, context.FirstYear, context.LastYear, 0)
        For nt = Commons.FirstYear To Commons.LastYear
            For nr As Short = 1 To Commons.NR
                enpgasmax(getDataFrameIdxFromDims(nt, Commons.FirstYear, nr, Commons.NR, 0, 1, 0, 1)) = enpgasmx(getDataFrameIdxFromDims(Commons.FirstYear, Commons.FirstYear, nr, Commons.NR, 0, 1, 0, 1))
            Next
        Next nt
        Yield enpgasmax

        ' This repeats the single-slot copy used for enpoilmax, here applied to the coal maximum.
        Dim enpcoalmx = context.Query("enpcoalmax").Filter(BaseYearOnly).Execute()
        Dim enpcoalmax = Dataframe.Create("enpcoalmax", context, context.FirstYear, context.LastYear, 0)
        For nt = Commons.FirstYear To Commons.LastYear
            For nr As Short = 1 To Commons.NR
                enpcoalmax(getDataFrameIdxFromDims(nt, Commons.FirstYear, nr, Commons.NR, 0, 1, 0, 1)) = enpcoalmx(getDataFrameIdxFromDims(Commons.FirstYear, Commons.FirstYear, nr, Commons.NR, 0, 1, 0, 1))
            Next
        Next nt
        Yield enpcoalmax


        ' This is another single-slot, per-region copy of the base-year value across all years.
        Dim enpreunc = context.Query("enresunce").Filter(BaseYearOnly).Execute()
        Dim enresunce = Dataframe.Create("enresunce", context, context.FirstYear, context.LastYear, 0)
        For nt = Commons.FirstYear To Commons.LastYear
            For nr As Short = 1 To Commons.NR
                enresunce(getDataFrameIdxFromDims(nt, Commons.FirstYear, nr, Commons.NR, 0, 1, 0, 1)) = enpreunc(getDataFrameIdxFromDims(Commons.FirstYear, Commons.FirstYear, nr, Commons.NR, 0, 1, 0, 1))
            Next
        Next nt
        Yield enresunce

        '#End Region

        Yield context.Query("QE").Filter(BaseYearOnly).Execute()
        ' Like QE, this is yielded straight from the base-year query with no expansion over years.
        Yield context.Query("QEUNCON").Filter(BaseYearOnly).Execute()

        ' Here the name prodtf holds the query result, and prodtfar is the new frame yielded under
        ' the variable name "prodtf".
        Dim prodtf = context.Query("prodtf").Filter(BaseYearOnly).Execute()
        Dim prodtfar = Dataframe.Create("prodtf", context, context.FirstYear, context.LastYear, 0)
        For nt = Commons.FirstYear To Commons.LastYear
            For nr As Short = 1 To Commons.NR
                For ne As Short = 1 To 6
                    ' The six energy types are expanded over all years in the same way as for
                    ' resor.
                    prodtfar(getDataFrameIdxFromDims(nt, Commons.FirstYear, nr, Commons.NR, ne, 6, 0, 1)) = prodtf(getDataFrameIdxFromDims(Commons.FirstYear, Commons.FirstYear, nr, Commons.NR, ne, 6, 0, 1))
                Next
            Next
        Next nt
        Yield prodtfar

        ' rdmd is the base-year source, and rdm is the full-horizon frame filled from it by the
        ' same six-type copy.
        Dim rdmd = context.Query("rdm").Filter(BaseYearOnly).Execute()
        Dim rdm = Dataframe.Create("rdm", context, context.FirstYear, context.LastYear, 0)
        For nt = Commons.FirstYear To Commons.LastYear
            For nr As Short = 1 To Commons.NR
                For ne As Short = 1 To 6
                    rdm(getDataFrameIdxFromDims(nt, Commons.FirstYear, nr, Commons.NR, ne, 6, 0, 1)) = rdmd(getDataFrameIdxFromDims(Commons.FirstYear, Commons.FirstYear, nr, Commons.NR, ne, 6, 0, 1))
                Next
            Next
        Next nt
        ' rdm is the last frame the iterator yields.
        Yield rdm

        '#End Region


    End Function

End Module
