Imports IFs.Data
Imports NLog

Partial Public Module Population

    Partial Public Class UnpaidLaborAggregator
        Inherits PopWeightedAverageAggregator

    End Class

    Public Class WomenInLeadershipAggregator
        Inherits PopWeightedAverageAggregator

        Public Overrides Function Regionalize(seriesName As String, cntx As IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Integer, Single?))

            'join by regions...
            Dim d As IDictionary(Of String, Single?) = New Dictionary(Of String, Single?)
            Dim estimator = cntx.GetEstimator(seriesName)
            Dim countryPop = CPOP

            'get this years data and shove in a dictionary
            If cntx.HistoricMode Then

                Dim slice = cntx.GetSlice(seriesName, "Earliest")
                For Each nn In slice.Select(Function(s) New With {s.Key, .Value = s.Value.GetValueOrDefault()})
                    d.Add(nn.Key, nn.Value)
                Next

            Else

                Dim thisAggregatorSlice = cntx.GetSlice(seriesName, cntx.FirstYear, DefaultPolicy)
                For Each nn In thisAggregatorSlice.Select(Function(s) New With {s.Key, .Value = s.Value.GetValueOrDefault()})
                    d.Add(nn.Key, nn.Value)
                Next

            End If


            'join with regions
            Dim join = From s In d
                       Join r In cntx.Regionalization On s.Key Equals r.Key
            'group by region 
            Dim agg = From c In join
                      Join w In countryPop On c.s.Key Equals w.Key
                      Group k = New With {.Value = If(c.s.Value, estimator(c.s.Key)), .Weight = w.Value} By RegionId = c.r.Value
                      Into Data = Group, TotalWeight = Sum(k.Weight)

            'apply formula and convert to dict
            Dim dict = agg.ToDictionary(Of Integer, Single?)(Function(grp) grp.RegionId, Function(grp) As Single?
                                                                                           Return ApplyLimits(grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight, 0, 200)
                                                                                       End Function)
            Return dict

        End Function

    End Class

    Partial Public Class FoodInsecurityAggregator
        Inherits PopWeightedAverageAggregator

    End Class

End Module
