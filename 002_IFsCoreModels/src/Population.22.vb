' Turns a country-level unpaid labor series into regional values by taking one starting value per
' country and averaging those values within each region, weighted by CPOP. In historic mode the
' starting values come from the earliest data slice. Otherwise they come from the first year under
' the default policy, and a per-country estimate fills any gap in either case. The regional result
' is stored back into the context for the male and female series names and is also returned.
Imports DataValue = System.Nullable(Of Single)
Imports DataDict = System.Collections.Generic.Dictionary(Of Integer, System.Nullable(Of Single))
Imports StrIntTpl = System.Tuple(Of String, Integer)

Partial Public Module Population

    Partial Public Class UnpaidLaborAggregator
        Inherits Commons.PopWeightedAverageAggregator

        ''' <summary>
        ''' Countries absent from cntx.Regionalization or from CPOP drop out through the inner joins
        ''' and contribute nothing to any region.
        ''' </summary>
        Public Overrides Function Regionalize(seriesName As String, cntx As IFs.Data.IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Integer, DataValue))
            Dim femaleXmaleToTotal As IDictionary(Of String, DataValue) = New Dictionary(Of String, DataValue)
            Dim estimator As SeriesEstimator = cntx.GetEstimator(seriesName)

            ' CPOP supplies the weights for the regional average, and a country whose CPOP value
            ' is null is weighted 50.
            Dim proportion As IDictionary(Of String, DataValue) = CPOP
            If cntx.HistoricMode Then

                If seriesName = "UNPAIDLABOR_Male" Then
                    ' Each joined pair keeps the series' own value when it is present and
                    ' otherwise takes the paired slice's value. Add throws if the join yields the
                    ' same country key twice.
                    For Each kvp In From lbrCount As KeyValuePair(Of String, DataValue) In cntx.GetSlice(seriesName, "Earliest")
                                    Join rateSlice As KeyValuePair(Of String, DataValue) In cntx.GetSlice("UNPAIDLABOR_Male", "Earliest")
                                    On lbrCount.Key Equals rateSlice.Key
                                    Select lbrCount.Key, Value = If(lbrCount.Value, rateSlice.Value)
                        femaleXmaleToTotal.Add(kvp.Key, kvp.Value)
                        ' Gaps that remain after the join are filled from the series estimator for
                        ' that country, so later steps see an estimate instead of null wherever
                        ' the estimator provides one.
                        If (Not femaleXmaleToTotal(kvp.Key).HasValue) Then femaleXmaleToTotal(kvp.Key) = estimator(kvp.Key)
                    Next

                Else
                    For Each kvp In From lbrCount As KeyValuePair(Of String, DataValue) In cntx.GetSlice(seriesName, "Earliest")
                                    Join rateSlice As KeyValuePair(Of String, DataValue) In cntx.GetSlice("UNPAIDLABOR_Female", "Earliest")
                                    On lbrCount.Key Equals rateSlice.Key
                                    Select lbrCount.Key, Value = If(lbrCount.Value, rateSlice.Value)
                        femaleXmaleToTotal.Add(kvp.Key, kvp.Value)
                        If (Not femaleXmaleToTotal(kvp.Key).HasValue) Then femaleXmaleToTotal(kvp.Key) = estimator(kvp.Key)
                    Next
                End If
            Else

                If seriesName = "UNPAIDLABOR_Male" Then
                    ' Outside historic mode the values are taken at cntx.FirstYear under
                    ' Commons.DefaultPolicy instead of from the "Earliest" slice.
                    For Each kvp In From lbrCount As KeyValuePair(Of String, DataValue) In cntx.GetSlice(seriesName, cntx.FirstYear, Commons.DefaultPolicy)
                                    Join rateSlice As KeyValuePair(Of String, DataValue) In cntx.GetSlice("UNPAIDLABOR_Male", cntx.FirstYear, Commons.DefaultPolicy)
                                    On lbrCount.Key Equals rateSlice.Key
                                    Select lbrCount.Key, Value = If(lbrCount.Value, rateSlice.Value)
                        femaleXmaleToTotal.Add(kvp.Key, kvp.Value)
                        If (Not femaleXmaleToTotal(kvp.Key).HasValue) Then femaleXmaleToTotal(kvp.Key) = estimator(kvp.Key)
                    Next
                Else
                    For Each kvp In From lbrCount As KeyValuePair(Of String, DataValue) In cntx.GetSlice(seriesName, cntx.FirstYear, Commons.DefaultPolicy)
                                    Join rateSlice As KeyValuePair(Of String, DataValue) In cntx.GetSlice("UNPAIDLABOR_Female", cntx.FirstYear, Commons.DefaultPolicy)
                                    On lbrCount.Key Equals rateSlice.Key
                                    Select lbrCount.Key, Value = If(lbrCount.Value, rateSlice.Value)
                        femaleXmaleToTotal.Add(kvp.Key, kvp.Value)
                        If (Not femaleXmaleToTotal(kvp.Key).HasValue) Then femaleXmaleToTotal(kvp.Key) = estimator(kvp.Key)
                    Next
                End If
            End If

            ' Each region's value is sum(value × weight) / sum(weight), then bounded to 0–200 by
            ' Commons.ApplyLimits. For values 10 and 20 with weights 30 and 10, this gives (300 +
            ' 200) / 40 = 12.5. A null value adds nothing to the numerator, yet its weight still
            ' counts in the denominator and pulls the average down.
            Dim interrim = (From lbrCount As KeyValuePair(Of String, DataValue) In femaleXmaleToTotal
                            Join rgn As KeyValuePair(Of String, Integer) In cntx.Regionalization
                            On lbrCount.Key Equals rgn.Key
                            Join pctFemale As KeyValuePair(Of String, DataValue) In proportion
                            On lbrCount.Key Equals pctFemale.Key
                            Group Value = lbrCount.Value, Weight = If(pctFemale.Value, New DataValue(50)) By RegionId = rgn.Value
                            Into Data = Group,
                            TotalWeight = Sum(Weight)).ToDictionary(Function(grp) grp.RegionId, Function(grp) Commons.ApplyLimits(grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight, 0, 200))
            ' Only the two named series are written back, and any other series name is returned
            ' without being stored.
            Select Case seriesName
                Case "UNPAIDLABOR_Male"
                    cntx.Store("UNPAIDLABOR_Male", interrim)
                Case "UNPAIDLABOR_Female"
                    cntx.Store("UNPAIDLABOR_Female", interrim)
            End Select

            Return interrim
        End Function

    End Class
End Module
