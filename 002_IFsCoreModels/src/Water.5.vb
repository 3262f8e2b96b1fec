' Turns water-sector country series into one value per region, using the rebuild context's map
' from country key to region id. WATAggregator.Regionalize calls PreProcess first. It then picks a
' country series, with a precision and a scale, by series name. Finally it groups countries by
' region and produces either a sum or a weighted average for each region. Named series go through
' the checked helpers, while any other name gives a series of nulls that takes the unchecked path.
Imports IFs.Data
Partial Public Module Water

#Region "cross overs"
    Partial Public Class WATAggregator
        Inherits Commons.DefaultSumAggregator
        ''' <summary>
        ''' The result is a dictionary keyed by region id, returned as key/value pairs. Each region
        ''' appears once because values are grouped by region before ToDictionary.
        ''' </summary>
        Public Overrides Function Regionalize(seriesName As String, cntx As IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Integer, Single?))
            ' PreProcess runs against the context before any series is read or joined.
            PreProcess(cntx)
            Dim result As IEnumerable(Of KeyValuePair(Of Integer, Single?))
            ' ts starts empty and is replaced, in each named case, by the matching country series
            ' dictionary. It is only read below, never modified.
            Dim ts As IDictionary(Of String, Single?) = New Dictionary(Of String, Single?)

            Dim check As Boolean = False
            Dim fill As Boolean = False
            Dim precision As Single
            Dim scale As Single
            ' Every named case sets check, so only names outside this list reach the unchecked
            ' branches. Resource series use precision 0.001, and demand, withdrawal, wastewater
            ' and the rest use 0.0001, all with scale 100000; both values are passed only to the
            ' checked helpers.
            Select Case seriesName
                Case "WATRESTOTALRENEW_Surface"
                    check = True : precision = 0.001F : scale = 100_000 : ts = CWatResTotalRenewSurface
                Case "WATRESTOTALRENEW_Ground"
                    check = True : precision = 0.001F : scale = 100_000 : ts = CWatResTotalRenewGround
                Case "WATRESEXPLOITRENEW_Surface"
                    check = True : precision = 0.001F : scale = 100_000 : ts = CWatResExploitRenewSurface
                Case "WATRESEXPLOITRENEW_Ground"
                    check = True : precision = 0.001F : scale = 100_000 : ts = CWatResExploitRenewGround
                Case "WATDEMAND_Municipal"
                    check = True : precision = 0.0001F : scale = 100_000 : ts = CWatWithdMun
                Case "WATDEMAND_Industrial"
                    check = True : precision = 0.0001F : scale = 100_000 : ts = CWatWithdInd
                Case "WATDEMAND_Agriculture"
                    check = True : precision = 0.0001F : scale = 100_000 : ts = CWatWithdAg
                Case "WATERWITHDRAWAL_Surface"
                    check = True : precision = 0.0001F : scale = 100_000 : ts = CWatWithDSurface
                Case "WATERWITHDRAWAL_Ground"
                    check = True : precision = 0.0001F : scale = 100_000 : ts = CWatWithDGround
                Case "WATERWITHDRAWAL_FossilGround"
                    check = True : precision = 0.0001F : scale = 100_000 : ts = CWatWithDFossilGround
                Case "WASTEWATERSUPPLY_Produced"
                    check = True : precision = 0.0001F : scale = 100_000 : ts = CWastewaterProduced
                Case "WASTEWATERSUPPLY_Treated"
                    check = True : precision = 0.0001F : scale = 100_000 : ts = CWastewaterTreated
                Case "WASTEWATERSUPPLY_TreatedandReused"
                    check = True : precision = 0.0001F : scale = 100_000 : ts = CWastewaterTreatedReused
                Case "WATERRESFOSSIL"
                    check = True : precision = 0.0001F : scale = 100_000 : ts = CWATERRESFOSSIL

                Case "WATERTOTALSUPPLY"
                    check = True : precision = 0.0001F : scale = 100_000 : ts = CWATERTOTALSUPPLY

                Case "WATERDESALINATED"
                    check = True : precision = 0.0001F : scale = 100_000 : ts = CWATERDESALINATED

                Case "LANDIRAREAACTUAL"
                    check = True : precision = 0.0001F : scale = 100_000 : ts = CLANDIRAREAACTUAL

                ' For an unknown name, every country in the regionalization gets a null value, so
                ' the result still has one entry for each region reachable through the joins.
                Case Else
                    ts = New Dictionary(Of String, Single?)
                    For Each k In cntx.Regionalization.Keys
                        ts.Add(k, Nothing)
                    Next k
            End Select

            ' fill chooses a plain sum per region; otherwise each region gets a value weighted by
            ' weightSeries.
            If check Then
                If fill Then
                    ' This is an inner join, so countries absent from the regionalization are
                    ' dropped, and Sum ignores null values when building TotalVal.
                    result = (From s In ts Join r In cntx.Regionalization On s.Key Equals r.Key
                              Group s.Value By RegionId = r.Value Into Data = Group, TotalVal = Sum(Value)).ToDictionary(
                                  Function(grp) grp.RegionId,
                                  Function(grp) CheckedTotal(grp, precision, scale))
                Else
                    ' The extra inner join with weightSeries also drops countries that have no
                    ' weight. Each region's group, together with precision and scale, goes to
                    ' CheckedWeightedAverage.
                    result = (From s In ts Join r In cntx.Regionalization On s.Key Equals r.Key
                              Join w In weightSeries On s.Key Equals w.Key
                              Group Value = s.Value, Weight = w.Value By RegionId = r.Value Into Data = Group, TotalWeight = Sum(Weight)).ToDictionary(
                                  Function(grp) grp.RegionId,
                                  Function(grp) CheckedWeightedAverage(grp, precision, scale))

                End If
            Else
                If fill Then
                    result = (From s In ts
                              Join r In cntx.Regionalization
                                  On s.Key Equals r.Key
                              Group s.Value
                              By RegionId = r.Value Into Data = Group, TotalVal = Sum(Value)).ToDictionary(
                                  Function(grp) grp.RegionId,
                                  Function(grp) grp.TotalVal)
                Else
                    ' Example: a region with values 2 and 4 weighted 1 and 3 gives (2*1 + 4*3) /
                    ' (1 + 3) = 3.5. A null value makes its product null, which Sum skips, while
                    ' its weight still counts in TotalWeight.
                    result = (From s In ts Join r In cntx.Regionalization On s.Key Equals r.Key
                              Join w In weightSeries On s.Key Equals w.Key
                              Group Value = s.Value, Weight = w.Value By RegionId = r.Value Into Data = Group, TotalWeight = Sum(Weight)).ToDictionary(
                                  Function(grp) grp.RegionId,
                                  Function(grp) grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight)
                End If
            End If
            Return result
        End Function
    End Class
#End Region
End Module
