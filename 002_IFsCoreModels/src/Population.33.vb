' Turns country literacy figures into population-weighted regional values. Regionalize reads CPOP
' weights from the shared exchange, builds a per-country CLIT dictionary, stores it back under
' "CLIT", then averages countries within each region.
Imports IFs.Data

Partial Public Module Population
    Partial Public Class LITAggregator
        Inherits Commons.PopWeightedAverageAggregator

        <ExportsAsset("CLIT")> Public Overrides Function Regionalize(seriesName As String, cntx As IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Integer, Single?))
            weightSeries = DirectCast(cntx, IExchange).Fetch(Of IDictionary(Of String, Single?))("CPOP")
            CLIT = New Dictionary(Of String, Single?)
            Dim estimator As SeriesEstimator = cntx.GetEstimator(seriesName)

            ' In historic mode each value is 100 minus the two-year ILIT estimate, with the
            ' estimator filling gaps, then passed to AMAX with 5. Otherwise the first-year LIT
            ' slice is used with the same fallback.
            Dim median = If(cntx.HistoricMode,
                            EstimateWith2Years("ILIT", cntx).Select(Function(s) New With {s.Key, .Value = Commons.AMAX(100 - If(s.Value, estimator(s.Key)), 5.0F)}).ToDictionary(Function(s) s.Key, Function(s) s.Value),
                            cntx.GetSlice("LIT", cntx.FirstYear, MyBase.Policy).Select(Function(s) New With {s.Key, .Value = If(s.Value, estimator(s.Key))}).ToDictionary(Function(s) s.Key, Function(s) s.Value))

            For Each key In cntx.Regionalization.Keys
                ' Indexing median throws if a regionalization key has no country value.
                CLIT.Add(key, median(key))
            Next

            DirectCast(cntx, IExchange).Store("CLIT", CLIT)

            ' Inner joins drop any country lacking a region or a CPOP weight.
            Dim joined = median.Join(cntx.Regionalization, Function(s) s.Key, Function(r) r.Key, Function(s, r) New With {s, r}) _
                .Join(weightSeries, Function(c) c.s.Key, Function(w) w.Key, Function(c, w) New With {c, w})
            ' Example: values 80 and 40 with weights 10 and 30 give (800+1200)/40 = 50, then
            ' ApplyLimits with 0 and 100.
            Dim rgs = joined _
                .GroupBy(Function(c) c.c.r.Value, Function(c) New With {c.c.s.Value, .Weight = c.w.Value}, Function(RegionId, c) New With {RegionId, .Data = c, .TotalWeight = c.Sum(Function(k) k.Weight)}) _
                .ToDictionary(Function(grp) grp.RegionId, Function(grp) Commons.ApplyLimits(grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight, 0, 100))
            Return rgs
        End Function
    End Class
    Partial Public Class LAPOPRaggregator
        Inherits Commons.PopWeightedAverageAggregator

        Private Property weightSeries As IDictionary(Of String, Single?)
    End Class

End Module
