' Declares, through attributes, forecast functions for variables A, B and C, where B consumes A
' and C consumes A and B. B and C each have two producers, one country-scoped and one
' region-scoped.
Imports IFs.Data

Partial Public Module Economy

    ''' <summary>
    ''' A declares no scope and consumes nothing.
    ''' </summary>
    <ForecastsVariable("A")>
    Public Iterator Function ForecastA(year As Short, context As IForecastContext) As IEnumerable(Of IDataframe)
    End Function

    <ForecastsVariable("B", Scope:=ProducerScope.Country)>
    <ConsumesVariable("A")>
    Public Iterator Function ForecastB1(year As Short, context As IForecastContext) As IEnumerable(Of IDataframe)
    End Function

    <ForecastsVariable("B", Scope:=ProducerScope.Region)>
    <ConsumesVariable("A")>
    Public Iterator Function ForecastB2(year As Short, context As IForecastContext) As IEnumerable(Of IDataframe)
    End Function

    ''' <summary>
    ''' C names A directly as well as B, although B also consumes A.
    ''' </summary>
    <ForecastsVariable("C", Scope:=ProducerScope.Country)>
    <ConsumesVariable("A")>
    <ConsumesVariable("B")>
    Public Iterator Function ForecastC1(year As Short, context As IForecastContext) As IEnumerable(Of IDataframe)
    End Function

    <ForecastsVariable("C", Scope:=ProducerScope.Region)>
    <ConsumesVariable("A")>
    <ConsumesVariable("B")>
    Public Iterator Function ForecastC2(year As Short, context As IForecastContext) As IEnumerable(Of IDataframe)
    End Function

End Module
