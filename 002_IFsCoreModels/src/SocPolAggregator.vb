' Rebuilds the socio-political input variables as a sequence of dataframes, one per variable,
' which a caller gets by enumerating RebuildSocioPol with an IRebuildContext. Attributes on the
' method list each variable it rebuilds, all tied to SocPolAggregator, along with the assets it
' imports. Most variables are passed on exactly as a query filtered with BaseYearOnly returns
' them. Five of them (ethnic1, ethnic2, SOCIETALVIOLENCEMEASURE, eumembsw and nmilf) are instead
' widened into new dataframes that span FirstYear to LastYear, with each region's first-year value
' repeated across all years. Because the function is an iterator, each query runs only when the
' caller advances to its dataframe, and results come out in the order of the Yield statements.
Imports IFs.Data

Partial Public Module SocioPol

    Partial Public Class SocPolAggregator
        Inherits Commons.DefaultSumAggregator

    End Class

    ''' <summary>
    ''' Each RebuildsVariable attribute matches one yielded variable, in the same order as the Yield
    ''' statements below, and every one of them names SocPolAggregator as its aggregator type. The
    ''' ImportsAsset attributes list assets that the body never queries itself.
    ''' </summary>
    <RebuildsVariable("FREEDOM", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("ECONFREE", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("GOVEFFECT", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("GOVCORRUPT", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("GOVBUSCOST", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("GOVBUSREGIND", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("GOVREGQUAL", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("GOVEMBED", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("DEMOCPOLITY", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("DEMOCPOLYARCHY", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("ethnic1", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("ethnic2", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("NUMNWP", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("NUMNWPGR", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("GEM", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("GII", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("DRUGUSEAMPHETAMINE", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("DRUGUSECOCAINE", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("DRUGUSEOPIATES", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("DRUGUSEPRESCRIPTOPIOID", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("SVDTHSSELFHARM", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("SVDTHSCONFLICT", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("SVDTHSPOLICS", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("SVDTHSWOMENCHILDREN", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("SVDTHSOTHERINTERPERSON", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("SOCIETALVIOLENCEDEATHS", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("SOCIETALVIOLENCEMEASURE", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("SVDTHSWOMEN", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("SVDTHSCHIL", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("eumembsw", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("cpowf", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("nmilf", AggregatorType:=GetType(SocPolAggregator))>
    <RebuildsVariable("NPOW", AggregatorType:=GetType(SocPolAggregator))>
    <ImportsAsset("CGDPPCP")>
    <ImportsAsset("CPOP")>
    <ImportsAsset("CPOPURBAN")>
    <ImportsAsset("CINCOMELTMID")>
    <ImportsAsset("CGDP")>
    <ImportsAsset("CGINIDOM")>
    <ImportsAsset("CGCon")>
    <ImportsAsset("GExpDef")>
    Public Iterator Function RebuildSocioPol(ByVal context As IRebuildContext) As IEnumerable(Of IDataframe)
        ' Pass-through variables hold only what the BaseYearOnly filter keeps, with no copying
        ' across the year range.
        Yield context.Query("FREEDOM").Filter(BaseYearOnly).Execute() ' busines freedom
        Yield context.Query("ECONFREE").Filter(BaseYearOnly).Execute() ' investment freedom
        Yield context.Query("GOVEFFECT").Filter(BaseYearOnly).Execute() ' Government effectiveness
        Yield context.Query("GOVCORRUPT").Filter(BaseYearOnly).Execute() ' corruption
        Yield context.Query("GOVBUSCOST").Filter(BaseYearOnly).Execute() ' business regulation COST
        Yield context.Query("GOVBUSREGIND").Filter(BaseYearOnly).Execute() ' Business regulation INDEX
        Yield context.Query("GOVREGQUAL").Filter(BaseYearOnly).Execute() ' regulator quality
        Yield context.Query("GOVEMBED").Filter(BaseYearOnly).Execute() ' embeddness
        Yield context.Query("DEMOCPOLITY").Filter(BaseYearOnly).Execute() ' polity V
        Yield context.Query("DEMOCPOLYARCHY").Filter(BaseYearOnly).Execute() ' polyarchy
        ' The filtered result goes into source rather than being yielded, because its values are
        ' copied into a full-range frame below.
        Dim source As IDataframe = context.Query("ethnic1").Filter(BaseYearOnly).Execute() ' Ethnic fractionalization 1
        ' res1 spans context.FirstYear through context.LastYear, so a slot exists for every year
        ' the loop writes.
        Dim res1 As Dataframe = Dataframe.Create("ethnic1", context,
                                                  context.FirstYear, context.LastYear, Nothing)
        Dim idx As Integer
        ' For each region r from 1 to NR, the value at that region's FirstYear position is written
        ' into every year's cell. With FirstYear Y, LastYear Y+2 and region 3, the source value at
        ' (Y, region 3) lands in the (Y, 3), (Y+1, 3) and (Y+2, 3) cells of res1.
        For r = 1 To CShort(NR)
            ' The read index passes FirstYear both as the year and as the start year, and it uses
            ' the same trailing arguments as the write index, so source and res1 are addressed
            ' with one layout.
            idx = getDataFrameIdxFromDims(FirstYear, FirstYear, CShort(r), CShort(NR), 0, 1, 0, 1)
            For y = FirstYear To LastYear
                ' Only the year argument changes inside this loop while idx stays fixed, so each
                ' region's value is constant over all years.
                res1(getDataFrameIdxFromDims(y, FirstYear, CShort(r), CShort(NR), 0, 1, 0, 1)) = source.Item(idx)
            Next
        Next
        Yield res1
        ' Reassigning source is harmless at this point, since res1 already holds the ethnic1
        ' values written above.
        source = context.Query("ethnic2").Filter(BaseYearOnly).Execute() ' Ethnic fractionalization 2
        Dim res2 As Dataframe = Dataframe.Create("ethnic2", context,
                                                  context.FirstYear, context.LastYear, Nothing)
        ' Same widening as for ethnic1: idx is recomputed for each region against the ethnic2
        ' source.
        For r = 1 To CShort(NR)
            idx = getDataFrameIdxFromDims(FirstYear, FirstYear, CShort(r), CShort(NR), 0, 1, 0, 1)
            For y = FirstYear To LastYear
                res2(getDataFrameIdxFromDims(y, FirstYear, CShort(r), CShort(NR), 0, 1, 0, 1)) = source.Item(idx)
            Next
        Next
        Yield res2
        Yield context.Query("NUMNWP").Filter(BaseYearOnly).Execute() ' Number of non-state wars ongoing
        Yield context.Query("NUMNWPGR").Filter(BaseYearOnly).Execute() ' Number of non-state wars with more than 1000 battle deaths
        Yield context.Query("GEM").Filter(BaseYearOnly).Execute() ' GEM index
        Yield context.Query("GII").Filter(BaseYearOnly).Execute() ' GII index
        Yield context.Query("DRUGUSEAMPHETAMINE").Filter(BaseYearOnly).Execute() ' Prevalence of illicit drug use for amphetamines
        Yield context.Query("DRUGUSECOCAINE").Filter(BaseYearOnly).Execute() ' Prevalence of illicit drug use for cocaine
        Yield context.Query("DRUGUSEOPIATES").Filter(BaseYearOnly).Execute() ' Prevalence of illicit drug use for opiates
        Yield context.Query("DRUGUSEPRESCRIPTOPIOID").Filter(BaseYearOnly).Execute() ' Nonmedical use of prescription opioids
        Yield context.Query("SVDTHSSELFHARM").Filter(BaseYearOnly).Execute() ' Self harm
        Yield context.Query("SVDTHSCONFLICT").Filter(BaseYearOnly).Execute() ' Deaths due to conflict
        Yield context.Query("SVDTHSPOLICS").Filter(BaseYearOnly).Execute() ' Death due to government actions
        Yield context.Query("SVDTHSWOMENCHILDREN").Filter(BaseYearOnly).Execute() ' Deaths of women and children
        Yield context.Query("SVDTHSOTHERINTERPERSON").Filter(BaseYearOnly).Execute() ' Deaths due to other interpersonal conflicts
        Yield context.Query("SOCIETALVIOLENCEDEATHS").Filter(BaseYearOnly).Execute() ' Total deaths due to interpersonal conflict
        ' Unlike the SVDTHS death variables around it, this measure is widened across all years
        ' rather than passed through.
        source = context.Query("SOCIETALVIOLENCEMEASURE").Filter(BaseYearOnly).Execute() ' Measure of societal deaths
        Dim resSvDthsMeasure As Dataframe = Dataframe.Create("SOCIETALVIOLENCEMEASURE", context,
                                                  context.FirstYear, context.LastYear, Nothing)
        ' Same per-region copy of the first-year value into every year from FirstYear to LastYear.
        For r = 1 To NR
            idx = getDataFrameIdxFromDims(FirstYear, FirstYear, CShort(r), CShort(NR), 0, 1, 0, 1)
            For y = FirstYear To LastYear
                resSvDthsMeasure(getDataFrameIdxFromDims(y, FirstYear, CShort(r), CShort(NR), 0, 1, 0, 1)) = source.Item(idx)
            Next
        Next
        Yield resSvDthsMeasure
        Yield context.Query("SVDTHSWOMEN").Filter(BaseYearOnly).Execute() ' Share of female deaths due to interpersonal conflict
        Yield context.Query("SVDTHSCHIL").Filter(BaseYearOnly).Execute() ' Share of deaths from children due to interpersonal conflict
        ' eumembsw is widened the same way, so each region keeps its first-year value in every
        ' year of the range.
        source = context.Query("eumembsw").Filter(BaseYearOnly).Execute() ' Membership at European union
        Dim resEumembsw As Dataframe = Dataframe.Create("eumembsw", context,
                                                  context.FirstYear, context.LastYear, Nothing)
        ' The loop reads at the FirstYear index for each region and writes one cell per year.
        For r = 1 To NR
            idx = getDataFrameIdxFromDims(FirstYear, FirstYear, CShort(r), CShort(NR), 0, 1, 0, 1)
            For y = FirstYear To LastYear
                resEumembsw(getDataFrameIdxFromDims(y, FirstYear, CShort(r), CShort(NR), 0, 1, 0, 1)) = source.Item(idx)
            Next
        Next
        Yield resEumembsw
        ' cpowf is passed through, while nmilf, which comes next, is widened.
        Yield context.Query("cpowf").Filter(BaseYearOnly).Execute() ' Capacity of own territory
        ' source is reused once more, after resEumembsw has already been filled and yielded.
        source = context.Query("nmilf").Filter(BaseYearOnly).Execute() ' Military resources
        Dim resNmilf As Dataframe = Dataframe.Create("nmilf", context,
                                                  context.FirstYear, context.LastYear, Nothing)
        ' The same copy loop as above, filling resNmilf from the first-year value of each region.
        For r = 1 To NR
            idx = getDataFrameIdxFromDims(FirstYear, FirstYear, CShort(r), CShort(NR), 0, 1, 0, 1)
            For y = FirstYear To LastYear
                resNmilf(getDataFrameIdxFromDims(y, FirstYear, CShort(r), CShort(NR), 0, 1, 0, 1)) = source.Item(idx)
            Next
        Next
        Yield resNmilf
        ' NPOW is the last variable yielded, matching the last RebuildsVariable attribute.
        Yield context.Query("NPOW").Filter(BaseYearOnly).Execute() ' Power index
    End Function
End Module
