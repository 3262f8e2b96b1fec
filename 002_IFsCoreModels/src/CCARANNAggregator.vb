' Estimates each country's annual carbon emissions once and caches them, then averages them into
' regions weighted by population. PreProcess fills the per-country dictionary and sets a flag, so
' later calls to Regionalize reuse the data from the first context they were given. Missing
' estimates fall back to fossil fuel production times three global carbon factors. Series other
' than CARANN produce only empty values.
Imports IFs.Data.GlobalParameters
Imports IFs.Data
Imports System.Console

''' <summary>
''' Builds per-country carbon estimates once and averages them per region, weighting each country by
''' its population. For example, countries at 2 and 6 with populations 30 and 10 give
''' (2*30 + 6*10) / 40 = 3.
''' </summary>
Friend Class CCARANNAggregator
    Inherits Commons.DefaultSumAggregator
    ''' <summary>
    ''' Set only after every step of PreProcess succeeds, so if a step throws, the next call
    ''' rebuilds everything.
    ''' </summary>
    Private Property processed As Boolean
    Private Property carfuel1 As Single?
    Private Property carfuel2 As Single?
    Private Property carfuel3 As Single?
    ''' <summary>
    ''' Population per country, used as the weight in Regionalize; a country missing here drops out
    ''' of the join.
    ''' </summary>
    Private Property weightSeries As IDictionary(Of String, Single?)
    Private Property gdppcp As IDictionary(Of String, Single?)
    Private Property ENPOIL As IDictionary(Of String, Single?)
    Private Property ENPGAS As IDictionary(Of String, Single?)
    Private Property ENPCOAL As IDictionary(Of String, Single?)
    Private Property CCARANN As IDictionary(Of String, Single?)

    Private Sub PreProcess(cntx As IRebuildFacade)
        If processed Then Return

        'First, obtain the Population and GDPpCP data
        weightSeries = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP")
        gdppcp = cntx.Fetch(Of IDictionary(Of String, Single?))("CGDPPCP")
        ENPOIL = cntx.Fetch(Of IDictionary(Of String, Single?))("ENPOIL")
        ENPGAS = cntx.Fetch(Of IDictionary(Of String, Single?))("ENPGAS")
        ENPCOAL = cntx.Fetch(Of IDictionary(Of String, Single?))("ENPCOAL")

        CCARANN = New Dictionary(Of String, Single?)

        ' Years are sorted ascending and passed with their dice, so each position in a value array
        ' matches the same position in the year array.
        Dim ydE = cntx.GetYears("SeriesEmissionsCarbonCDIAC").OrderBy(Function(y) y).ToArray
        Dim carbon As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesEmissionsCarbonCDIAC", ydE)
        Dim ydE2 = cntx.GetYears("GDP" & Commons.ConstantDollarsYear.ToString).OrderBy(Function(y) y).ToArray
        Dim gdpc As IDictionary(Of String, Single?()) = cntx.GetDice("GDP" & Commons.ConstantDollarsYear.ToString, ydE2)

        Using ctx As New IFsContext()
            ' Single throws unless exactly one parameter row has this name, and the inner Value
            ' throws if that row holds no value.
            carfuel1 = CSng(ctx.GlobalParameters.[Single](Function(g) g.ParameterName = "CARFUEL1").Value.Value)
            carfuel2 = CSng(ctx.GlobalParameters.[Single](Function(g) g.ParameterName = "CARFUEL2").Value.Value)
            carfuel3 = CSng(ctx.GlobalParameters.[Single](Function(g) g.ParameterName = "CARFUEL3").Value.Value)
        End Using

        If Not cntx.HistoricMode Then
            For Each s In cntx.GetSlice("SeriesEmissionsCarbonCDIAC", cntx.BaseYear, Data.CoalescePolicy.Null).Select(
                         Function(p) New With {.Key = p.Key, .Value = p.Value})
                CCARANN.Add(s.Key, Nothing)
                ' Outside historic mode, the estimate comes from the carbon series and GDP through
                ' an elasticity; when that gives nothing, the base-year carbon value is kept.
                CCARANN(s.Key) = Commons.EstimateUsingElasticity(Commons.BaseYear, carbon, ydE, gdpc, ydE2, s.Key, 6, 5)
                Dim d = CCARANN(s.Key)
                If Not d.HasValue Then CCARANN(s.Key) = s.Value
            Next
        Else
            For Each k In cntx.Regionalization.Keys
                Dim dist As Integer = 0
                ' In historic mode, the carbon value nearest FirstYear within HistDist years is
                ' used, or Nothing if there is none.
                Dim es As Single? = Commons.getClosestYrVal(carbon, ydE, k, cntx.FirstYear, Commons.HistDist, dist)
                CCARANN.Add(k, es)
            Next
        End If
        ' Fuel fallback: oil 10, gas 4 and coal 2 with factors 0.8, 0.6 and 1.0 give 8 + 2.4 + 2 =
        ' 12.4; Nothing for any fuel makes the sum Nothing.
        For Each k In cntx.Regionalization.Keys
            Dim d = CCARANN(k)
            If Not d.HasValue Then
                CCARANN(k) = ENPOIL(k) * carfuel1 + ENPGAS(k) * carfuel2 + ENPCOAL(k) * carfuel3
            End If
        Next
        processed = True
    End Sub


    Public Overrides Function Regionalize(seriesName As String, cntx As IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Int32, Single?))
        PreProcess(cntx)
        Dim result As IEnumerable(Of KeyValuePair(Of Int32, Single?))
        Dim estimator As SeriesEstimator = cntx.GetEstimator(seriesName)

        Dim es As IDictionary(Of String, Single?)

        ' Only CARANN reads the cached estimates, and every other series name gets a value of
        ' Nothing for each country.
        Select Case seriesName
            Case "CARANN"
                es = CCARANN
                GoTo done
            Case Else

        End Select
        es = New Dictionary(Of String, Single?)
        For Each k In cntx.Regionalization.Keys
            es.Add(k, Nothing)
        Next
done:
        ' Each country is matched to its region and population, grouped by region, and reduced to
        ' the sum of value times weight divided by the group's total weight.
        Dim estimates = es

        'and then use Enumerable.Sum() and GroupBy method
        result = (From s In estimates Join r In cntx.Regionalization On s.Key Equals r.Key
                  Join w In weightSeries On s.Key Equals w.Key
                  Group Value = s.Value, Weight = w.Value By RegionId = r.Value Into Data = Group, TotalWeight = Sum(Weight)
        ).ToDictionary(Function(grp) grp.RegionId, Function(grp) (grp.Data.Sum(Function(v) v.Value * v.Weight)) / grp.TotalWeight)
        Return result
    End Function

End Class
