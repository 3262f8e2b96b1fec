' Builds population-weighted regional averages of life expectancy from country values. In historic
' mode each country's value comes from getClosestYrVal over the series' sorted years; otherwise it
' comes from one slice at the first year. Fixed country overrides are applied, then countries are
' joined to their region and CPOP weight and averaged per region. Male and female results are also
' stored under their own names.
Imports IFs.Data

Partial Public Module Population

    ''' <summary>
    ''' Variables:
    ''' - expected life at birth (years) *
    ''' </summary>
    Partial Public Class LIFEXPAggregator
        Inherits PopWeightedAverageAggregator

        <ExportsAsset("LIFEXP_Male")>
        <ExportsAsset("LIFEXP_Female")>
        Public Overrides Function Regionalize(seriesName As String, cntx As IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Integer, Single?))

            Dim LIFEXPS As IDictionary(Of String, Single?)
            Dim getVals As Single?

            If cntx.HistoricMode Then
                LIFEXPS = New Dictionary(Of String, Single?)

                Dim years = cntx.GetYears(seriesName).OrderBy(Function(y) y).ToArray()
                Dim dice = cntx.GetDice(seriesName, years)

                For Each cnt In cntx.Regionalization.Keys
                    ' Years are sorted ascending first, and each country gets whatever
                    ' getClosestYrVal returns for the first year.
                    getVals = getClosestYrVal(dice, years, cnt, cntx.FirstYear, HistDist, 0)
                    LIFEXPS.Add(cnt, getVals)
                Next

            Else

                LIFEXPS = cntx.GetSlice(seriesName, cntx.FirstYear, DefaultPolicy)
            End If

            Dim popWeights = CPOP
            Dim regionalized As Dictionary(Of Integer, Single?)
            Dim useHist As Boolean = False
            Dim doFac As Boolean = False
            If cntx.HistoricMode Then
                Select Case seriesName
                    Case "LIFEXP_Male"
                        ' Historic mode only. Assigning through the indexer adds China if it was
                        ' absent.
                        LIFEXPS("China") = 51.5
                    Case "LIFEXP_Female"
                        LIFEXPS("China") = 56.8
                End Select

            End If
            If seriesName <> "LIFEXP_Total" Then
                ' Taiwan copies Korea's value. If Korea has no entry, the indexer throws.
                LIFEXPS("Taiwan, China") = LIFEXPS("Korea, Republic of")
            End If

            Dim est = cntx.GetEstimator(seriesName)

            ' Inner joins drop any country that lacks a region or a population weight.
            Dim dt = From c In (From s In LIFEXPS
                                Join r In cntx.Regionalization
                                On s.Key Equals r.Key
                                Select s, r)
                     Join w In popWeights
                     On c.s.Key Equals w.Key
                     Select c, w

            ' Null values fall back to the series estimator. For example, values 70 and 80 with
            ' weights 1 and 3 average to (70+240)/4 = 77.5.
            Dim agg = From c In dt
                      Group Value = If(c.c.s.Value, est(c.c.s.Key)), Weight = c.w.Value By RegionId = c.c.r.Value
                      Into Data = Group, TotalWeight = Sum(Weight)

            regionalized = agg.ToDictionary(Function(grp) grp.RegionId, Function(grp) ApplyLimits(grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight, 30.0F, 200.0F))

            ' Other series names are returned without being stored.
            Select Case seriesName
                Case "LIFEXP_Male"
                    cntx.Store("LIFEXP_Male", regionalized)
                Case "LIFEXP_Female"
                    cntx.Store("LIFEXP_Female", regionalized)
            End Select

            Return regionalized
        End Function

    End Class

    Partial Public Class AGEOFMARRIAGEAggregator
        Inherits PopWeightedAverageAggregator

    End Class

End Module
