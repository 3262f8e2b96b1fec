' Turns per-country values of a series into population-weighted regional values. Regionalize first
' fetches country weights stored under "CPOP" in the shared exchange. It then builds a country map
' either from the nearest historic year or from the first-year slice under the current policy,
' using the series estimator wherever a value is null. For "CONTRUSE" the result is clamped to
' 0..100. Any other series name takes the unemployment path, where country values are clamped to
' 1..90 and stored under "CLABUNEMPR" before averaging.
Imports System.Runtime.CompilerServices
Imports IFs.Data

Partial Public Module Population

#Region "CONTRUSE"

  Partial Public Class CONTRUSEAggregator
    Inherits Commons.PopWeightedAverageAggregator

    Public Overrides Function Regionalize(ByVal seriesName As String, ByVal cntx As IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Integer, Single?))

      ' The weights are kept on the instance, so each call replaces those of the previous one.
      Me.weightSeries = DirectCast(cntx, IExchange).Fetch(Of IDictionary(Of String, Single?))("CPOP")

      Dim estimator = cntx.GetEstimator(seriesName)

      Dim ndic As IDictionary(Of String, Single?)

      If cntx.HistoricMode Then

        ndic = New Dictionary(Of String, Single?)

        ' Years are sorted ascending before the closest-year lookup, and a null lookup result
        ' falls back to the estimator.
        Dim conYrs = (From y In cntx.GetYears(seriesName) Order By y Ascending Select y).ToArray()
        Dim cData = cntx.GetDice(seriesName, conYrs)
        For Each key In cntx.Regionalization.Keys

          Dim val = Commons.getClosestYrVal(cData, conYrs, key, cntx.FirstYear, Commons.HistDist, 0)
          ndic.Add(key, Commons.ApplyLimits(If(val, estimator(key)), 0, 100))
        Next

      Else

        ' using slice for the CONTRUSE is reliable only in the basline <> custom the remains

        ' ----- using slice CONTRUSE value
        ndic = cntx.GetSlice(seriesName, cntx.FirstYear, Me.Policy).
          Select(Function(s) New With {.Key = s.Key, .Value = If(s.Value, estimator(s.Key))}).
          ToDictionary(Function(s) s.Key, Function(s) s.Value)

      End If

      Dim pdic As Dictionary(Of Integer, Single?)

      If seriesName = "CONTRUSE" Then

        ' Countries that lack a region or a weight drop out of the joins. For example, values 10
        ' and 20 with weights 1 and 3 give (10+60)/4 = 17.5.
        pdic = (From s In ndic
                Join r In cntx.Regionalization On s.Key Equals r.Key
                Join w In Me.weightSeries On s.Key Equals w.Key
                Group Value = s.Value, Weight = w.Value By RegionId = r.Value
                Into Data = Group, TotalWeight = Sum(Weight)).
                ToDictionary(Function(grp) grp.RegionId, Function(grp) Commons.ApplyLimits(grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight, 0, 100))

      Else

        If cntx.HistoricMode Then

          ' Historic values here come from LABUNEMPR whatever series name was passed, and they
          ' replace those read above.
          Dim unYrs = (From y In cntx.GetYears("LABUNEMPR") Order By y Ascending Select y).ToArray()
          Dim uData = cntx.GetDice("LABUNEMPR", unYrs)
          For Each key In cntx.Regionalization.Keys

            Dim val = Commons.getClosestYrVal(uData, unYrs, key, cntx.FirstYear, Commons.HistDist, 0)
            ndic(key) = If(val, estimator(key))
          Next

        End If

        For Each key In cntx.Regionalization.Keys
          ' Because clamping happens before the Store, the stored country map and the regional
          ' average share the 1..90 range.
          ndic(key) = Commons.ApplyLimits(ndic(key), 1, 90)
        Next

        DirectCast(cntx, IExchange).Store("CLABUNEMPR", ndic)

        pdic = (From s In ndic
                Join r In cntx.Regionalization On s.Key Equals r.Key
                Join w In Me.weightSeries On s.Key Equals w.Key
                Group Value = s.Value, Weight = w.Value By RegionId = r.Value
                Into Data = Group, TotalWeight = Sum(Weight)).
                ToDictionary(Function(grp) grp.RegionId, Function(grp) Commons.ApplyLimits(grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight, 1, 90))

      End If

      Return pdic

    End Function

  End Class

#End Region

End Module
