' Builds region-level values for mortality series from country-level data. Regionalize calls
' PreProcess with the context, then picks the country dictionary for the series. It joins that
' dictionary to the country-to-region map and to population weights in CPOP, and averages each
' region by population weight. INFMOR and NEONATMOR results are clamped to [1, 400], and the
' INFMOR result is also stored in the context.
Imports IFs
Imports IFs.Data

Partial Public Module Population

  Partial Public Class MORTAggregator
    Inherits Commons.PopWeightedAverageAggregator

    ''' <summary>
    ''' Returns one entry per region id that has at least one country present in the series, the
    ''' regionalization map and the weights.
    ''' </summary>
    <ExportsAsset("INFMOR")>
    Overrides Function Regionalize(seriesName As String, cntx As Data.IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Integer, Single?))

      Dim lowerBound As Single
      Dim upperBound As Single

      ' Runs before CPOP, CINFMOR or CNEONATMOR are read.
      PreProcess(cntx)
      '### create expected data for a regionalized variable at the national level from infmorval
      Dim infmor As IEnumerable(Of KeyValuePair(Of Integer, Single?))

      ' Every Select branch replaces this empty dictionary.
      Dim cdt As IDictionary(Of String, Single?) = New Dictionary(Of String, Single?)

      Dim popWeights As IDictionary(Of String, Single?) = Me.CPOP

      Dim process As Boolean = False
      Dim infant As Boolean = False

      ' Only the two named series set process and clamp. Any other name gets a Nothing value for
      ' every mapped country.
      Select Case seriesName
        Case "INFMOR"
          process = True
          lowerBound = 1.0F
          upperBound = 400.0F
          cdt = Me.CINFMOR
        Case "NEONATMOR"
          process = True
          lowerBound = 1.0F
          upperBound = 400.0F
          cdt = Me.CNEONATMOR

        Case Else
          cdt = New Dictionary(Of String, Single?)
          For Each rgn In cntx.Regionalization.Keys
            cdt.Add(rgn, Nothing)
          Next
      End Select


      If process Then
        If infant Then 'infant mortality
          ' Sums the countries' raw values per region and clamps the sum, not an average.
          infmor = (From s In cdt
                    Join r In cntx.Regionalization On s.Key Equals r.Key
                    Group s.Value By RegionId = r.Value Into Data = Group, TotalVal = Sum(Value)
                   ).ToDictionary(Function(grp) grp.RegionId,
                                  Function(grp)
                                    Dim total As Single? = grp.TotalVal
                                    If total.HasValue Then total = Math.Min(upperBound, Math.Max(lowerBound, total.Value))
                                    Return total
                                  End Function)

        Else
          Dim nationalv As New Dictionary(Of Integer, Single?)

          ' A country must be in all three of cdt, the map and popWeights to count. For values 10
          ' and 40 with weights 2 and 1, the average is (20+40)/3 = 20.
          nationalv = (From s In cdt
                       Join r In cntx.Regionalization On s.Key Equals r.Key
                       Join w In popWeights On s.Key Equals w.Key
                       Group Value = s.Value, Weight = w.Value By RegionId = r.Value Into Data = Group, TotalWeight = Sum(Weight)
                      ).ToDictionary(Function(grp) grp.RegionId,
                                     Function(grp)
                                       Dim avg As Single? = grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight
                                       ' Clamp to [lowerBound, upperBound], here [1, 400], so 0.5 becomes 1
                                       ' and 450 becomes 400.
                                       If avg.HasValue Then avg = Math.Min(upperBound, Math.Max(lowerBound, avg.Value))
                                       Return avg
                                     End Function)

          ' NEONATMOR results are returned but not stored.
          If seriesName = "INFMOR" Then
            '#### Store the output in global variables
            Call cntx.Store("INFMOR", nationalv)
          End If
          infmor = nationalv

        End If
      Else
        If infant Then
          ' Same per-region sum as the clamped branch, without bounds.
          infmor = (From s In cdt
                    Join r In cntx.Regionalization On s.Key Equals r.Key
                    Group s.Value By RegionId = r.Value Into Data = Group, TotalVal = Sum(Value)
                   ).ToDictionary(Function(grp) grp.RegionId, Function(grp) grp.TotalVal)

        Else
          ' Same weighted average as above, without clamping.
          infmor = (From s In cdt
                    Join r In cntx.Regionalization On s.Key Equals r.Key
                    Join w In popWeights On s.Key Equals w.Key
                    Group Value = s.Value, Weight = w.Value By RegionId = r.Value Into Data = Group, TotalWeight = Sum(Weight)
                   ).ToDictionary(Function(grp) grp.RegionId,
                                  Function(grp) grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight)
        End If

      End If
      Return infmor
    End Function
  End Class

End Module
