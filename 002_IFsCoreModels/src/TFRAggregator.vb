' Turns a country-level series into region values by population-weighted averaging. The weights
' come from the CPOP dictionary fetched from the context, and the context's Regionalization pairs
' each country key with a region id. For "TFR", it first averages the cached growth series, fills
' in regions 1 to NR that have no data, and stores the result as TFRGR. It then averages the
' cached TFR. "MATMORTRATIO" averages its cached series directly. Each region's final average is
' clamped to a range set per series.
Imports IFs.Data

Partial Public Module Population

  Partial Public Class TFRAggregator
    Inherits PopWeightedAverageAggregator

    Public Overrides Function Regionalize(seriesName As String,
                                           cntx As IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Integer, Single?))

      Dim lowerBound As Integer
      Dim upperBound As Integer

      Me.PreProcess(cntx)

      Dim tfrDic As IDictionary(Of String, Single?)
      Dim cpop As IDictionary(Of String, Single?) = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP")
      Select Case seriesName
        Case "TFR"
          tfrDic = cachedTFRGR

          ' Countries with no growth value are dropped before grouping, so they add no weight.
          Dim growthGroups = From s In tfrDic
                             Join r In cntx.Regionalization On s.Key Equals r.Key
                             Join w In cpop On s.Key Equals w.Key
                             Where s.Value.HasValue
                             Group Value = s.Value, Weight = w.Value By RegionId = r.Value Into Data = Group, TotalWeight = Sum(Weight), SumProd = Sum(Value * Weight)

          Dim tfrGrowth As IDictionary(Of Integer, Single?) = growthGroups.ToDictionary(Function(grp) grp.RegionId,
                                                                                         Function(grp) grp.SumProd / grp.TotalWeight)
          ' Makes sure every region 1 to NR has an entry, with Nothing where no country supplied
          ' data.
          For t = 1 To NR
            If Not tfrGrowth.ContainsKey(t) Then
              tfrGrowth.Add(t, Nothing)
            End If
          Next
          BasePutAnnualGrowthOneDim("TFRGR", tfrGrowth, cntx)

          tfrDic = cachedTFR
          lowerBound = 1
          ' For example, a region average of 13.2 is returned as 12, and 0.4 as 1.
          upperBound = 12

        Case "MATMORTRATIO"
          tfrDic = cachedMATMORTRATIO
          lowerBound = 1
          upperBound = 1360

        Case Else
          ' Any other series name is rejected.
          Throw New ArgumentException(String.Format("Aggregator cannot be applied on series {0}.", seriesName))
      End Select

      ' Aggregate TFR into target level
      Dim regionGroups = From s In tfrDic
                         Join r In cntx.Regionalization On s.Key Equals r.Key
                         Join w In cpop On s.Key Equals w.Key
                         Group Value = s.Value, Weight = w.Value By RegionId = r.Value Into Data = Group, TotalWeight = Sum(Weight)

      Return regionGroups.ToDictionary(Function(grp) grp.RegionId,
                                       Function(grp)
                                         ' The weight counts only countries that have a value, and
                                         ' Sum skips the null products. With values 2 and Nothing
                                         ' and weights 10 and 30, the result is 20/10 = 2, not
                                         ' 0.5.
                                         Dim weight As Single? = grp.Data.Where(Function(p) p.Value.HasValue).Sum(Function(p) p.Weight)
                                         ' A zero or missing weight yields Nothing instead of
                                         ' dividing.
                                         Dim avg As Single? = If(weight.GetValueOrDefault() > 0, grp.Data.Sum(Function(p) p.Value * p.Weight) / weight, Nothing)
                                         If Not avg.HasValue Then Return CType(Nothing, Single?)
                                         Return CType(Math.Min(Math.Max(avg.Value, CSng(lowerBound)), CSng(upperBound)), Single?)
                                       End Function)
    End Function

  End Class

End Module
