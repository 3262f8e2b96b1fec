' Builds regional averages of a country-level series, weighted by the CPOP population figures.
' Per-country values come from one of two sources: in historic mode, the nearest historical year;
' otherwise, a slice at the first year. In both cases estimates fill any gaps and each value is
' divided by CPOP. The per-country results are then joined to the regionalization map and to CPOP,
' grouped by region id, averaged by weight and passed to ApplyLimits with bounds 0.1 and 0.8. For
' example, values 0.5 and 0.7 with weights 100 and 300 give (50+210)/400 = 0.65.
Imports IFs.Data

Partial Public Module Population

    Partial Public Class LAPOPRaggregator
        Inherits PopWeightedAverageAggregator

        ''' <summary>
        ''' Declares CGDPPCP as an input, matching the Fetch below that feeds the regression
        ''' estimator.
        ''' </summary>
        <ImportsAsset("CGDPPCP")>
        Public Overrides Function Regionalize(seriesName As String, cntx As IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Integer, Single?))
            ' Assigned before either branch because both branches and the final join read it, so
            ' keys missing from CPOP drop out of the result.
            weightSeries = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP")
            Dim projector = cntx.GetEstimator(seriesName)

            Dim weights = cntx.Fetch(Of IDictionary(Of String, Single?))("CGDPPCP")

            'create a weighted sum this way, then divide the sum by the weights using a join
            Dim values As IDictionary(Of String, Single?)

            If cntx.HistoricMode Then
                values = New Dictionary(Of String, Single?)
                ' This regression estimator is driven by CGDPPCP and is used only for regions that
                ' lack a historical value.
                Dim GDPperCapitaProjector = cntx.GetRegression("GDP/Capita Versus Labor Participation Rate").ToEstimator(weights)
                Dim yrs() As Short = cntx.GetYears(seriesName).OrderBy(Function(y) y).ToArray()
                Dim dice = cntx.GetDice(seriesName, yrs)
                For Each region In cntx.Regionalization.Keys
                    ' When this returns Nothing, the regression estimate is used instead;
                    ' otherwise the value is divided by the region's CPOP weight.
                    Dim gdpRegionCapita? = getClosestYrVal(dice, yrs, region, cntx.FirstYear, HistDist, 0)
                    values.Add(region, gdpRegionCapita)


                    'calculate and replace the gdp/capita value with the labor participation rate
                    If values(region) Is Nothing Then
                        values(region) = GDPperCapitaProjector(region).Value
                    Else
                        values(region) = values(region) / weightSeries(region)
                    End If
                Next region
            Else

                'timeslice contains weight
                Dim timeslice As IDictionary(Of String, Single?) = cntx.GetSlice(seriesName, cntx.FirstYear, MyBase.Policy)
                'join with weight series
                values = timeslice.Join(weightSeries, Function(s) s.Key, Function(w) w.Key, Function(s, w) New With {.Key = s.Key, .Value = If(s.Value / w.Value, projector(s.Key))}).ToDictionary(Function(s) s.Key, Function(s) s.Value)

            End If

            ' join with regionalization
            Return values.Join(cntx.Regionalization,
                            Function(s) s.Key, Function(r) r.Key, Function(s, r) New With {s, r}) _
                        .Join(weightSeries,
                            Function(c) c.s.Key, Function(w) w.Key, Function(c, w) New With {c, w}) _
                        .GroupBy(Function(c) c.c.r.Value,
                                 Function(c) New With {.Value = c.c.s.Value, .Weight = c.w.Value},
                                 Function(RegionId, c) New With {RegionId, .Data = c, .TotalWeight = c.Sum(Function(k) k.Weight)}) _
                        .ToDictionary(Function(grp) grp.RegionId,
                                      Function(grp) ApplyLimits(grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight, 0.1F, 0.8F))
        End Function

    End Class


    Partial Public Class FEMSHRLABAggregator
        Inherits PopWeightedAverageAggregator

        ''' <summary>
        ''' Per-country weight dictionary for this aggregator, keyed by the same strings the
        ''' aggregators join on.
        ''' </summary>
        Private Property weightSeries As IDictionary(Of String, Single?)

    End Class

End Module
