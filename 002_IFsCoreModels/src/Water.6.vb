' Rebuilds the water variables as a lazy sequence of dataframes, one per variable listed in the
' RebuildsVariable attributes, each summed by WATAggregator. Most variables are yielded straight
' from a base-year-only query. The two renewable-resource variables are instead spread across the
' whole year range by repeating each base-year cell in every year. Because the function is an
' iterator, each query runs only when the consumer advances to that dataframe.
Imports IFs.Data.Commons.DataEnumsExtensions
Imports IFs.Data
Imports IFs.Data.Commons

Imports System.Runtime.CompilerServices
Imports Commons = IFs.Data.Commons


Partial Public Module Water

#Region "Aggregator"
    Partial Public Class WATAggregator
        Inherits Commons.DefaultSumAggregator

    End Class
#End Region

    ''' <summary>
    ''' Rebuilds the water variables in IFs Data.
    ''' </summary>
    ''' <param name="context">Context object for data rebuild procedures.</param>
    <RebuildsVariable("WATDEMAND", AggregatorType:=GetType(Models.WATAggregator))>
    <RebuildsVariable("WATRESTOTALRENEW", AggregatorType:=GetType(Models.WATAggregator))>
    <RebuildsVariable("WATRESEXPLOITRENEW", AggregatorType:=GetType(Models.WATAggregator))>
    <RebuildsVariable("WATERWITHDRAWAL", AggregatorType:=GetType(Models.WATAggregator))>
    <RebuildsVariable("WASTEWATERSUPPLY", AggregatorType:=GetType(Models.WATAggregator))>
    <RebuildsVariable("WATERDESALINATED", AggregatorType:=GetType(Models.WATAggregator))>
    <RebuildsVariable("LANDIRAREAACTUAL", AggregatorType:=GetType(Models.WATAggregator))>
    <RebuildsVariable("WATERRESFOSSIL", AggregatorType:=GetType(Models.WATAggregator))>
    <RebuildsVariable("WATERTOTALSUPPLY", AggregatorType:=GetType(Models.WATAggregator))>
    <ImportsAsset("CGDPPCP")>
    <ImportsAsset("CPOP")>
    <ImportsAsset("CPOPURBAN")>
    <ImportsAsset("CLandIrAreaEquip")>
    <ImportsAsset("ValAddManu")>
    <ImportsAsset("CLandArea")>
    <ImportsAsset("CWATSAFE3")>
    Public Iterator Function RebuildWater(context As Data.IRebuildContext) As IEnumerable(Of IDataframe)
        Dim baseData As IDataframe
        Dim r As Short
        Dim c As Short

        ' Nothing above this line runs until the first element is requested, so this query
        ' executes on the consumer's first step.
        Yield context.Query("WATDEMAND").Filter(Commons.BaseYearOnly).Execute()

        ' baseData is reused for both expanded variables, so each expansion must finish reading it
        ' before it is reassigned.
        baseData = context.Query("WATRESTOTALRENEW").Filter(Commons.BaseYearOnly).Execute()
        Dim renewable = Dataframe.Create("WATRESTOTALRENEW", context, context.FirstYear, context.LastYear, 0)
        For y As Short = Commons.FirstYear To Commons.LastYear
            For r = 1 To CShort(Commons.NR)
                For c = 1 To 2
                    ' The target index varies with y while the source index is pinned to
                    ' Commons.FirstYear. For example, at region 3, c = 1, every year receives the
                    ' base-year value of region 3, c = 1, which makes the series flat over time.
                    renewable(Commons.getDataFrameIdxFromDims(y, Commons.FirstYear, r, CShort(Commons.NR), c, 2, 0, 1)) = baseData(Commons.getDataFrameIdxFromDims(Commons.FirstYear, Commons.FirstYear, r, CShort(Commons.NR), c, 2, 0, 1))
                Next
            Next
        Next
        Yield renewable

        ' Same expansion as above, applied to the exploitable renewable resource.
        baseData = context.Query("WATRESEXPLOITRENEW").Filter(Commons.BaseYearOnly).Execute()
        Dim exploitable = Dataframe.Create("WATRESEXPLOITRENEW", context, context.FirstYear, context.LastYear, 0)
        For y As Short = Commons.FirstYear To Commons.LastYear
            For r = 1 To CShort(Commons.NR)
                For c = 1 To 2
                    exploitable(Commons.getDataFrameIdxFromDims(y, Commons.FirstYear, r, CShort(Commons.NR), c, 2, 0, 1)) = baseData(Commons.getDataFrameIdxFromDims(Commons.FirstYear, Commons.FirstYear, r, CShort(Commons.NR), c, 2, 0, 1))
                Next
            Next
        Next
        Yield exploitable

        ' These remaining variables are passed through with base-year data only, with no expansion
        ' over years.
        Yield context.Query("WATERWITHDRAWAL").Filter(Commons.BaseYearOnly).Execute()
        Yield context.Query("WASTEWATERSUPPLY").Filter(Commons.BaseYearOnly).Execute()
        Yield context.Query("WATERDESALINATED").Filter(Commons.BaseYearOnly).Execute()
        Yield context.Query("LANDIRAREAACTUAL").Filter(Commons.BaseYearOnly).Execute()
        Yield context.Query("WATERRESFOSSIL").Filter(Commons.BaseYearOnly).Execute()
        Yield context.Query("WATERTOTALSUPPLY").Filter(Commons.BaseYearOnly).Execute()
    End Function
End Module
