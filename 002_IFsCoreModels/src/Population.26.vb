' Builds per-region starting values for an HIV calculation just once, then marks itself processed.
' PreProcess reads population weights from CPOP and several first-year slices. It fills six shared
' dictionaries: current prevalence rate, peak rate, peak year, AIDS deaths, CLNF and an annual
' incidence growth rate. In historic mode most of these values are zero, and peak years are 1960.
' Otherwise rates come from central, high and low series, and the growth rate comes from the
' HIVRATE history, then is corrected using the peak data.
Imports IFs.Data

Partial Public Module Population

    Partial Public Class HIVRatesAggregator
        Inherits PopWeightedAverageAggregator
        Private Sub PreProcess(cntx As IRebuildFacade)
            ' The cached dictionaries are rebuilt only on the first call; later calls reuse them
            ' until processed is cleared.
            If processed Then Exit Sub
            weightSeries = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP")
            cachedRate = New Dictionary(Of String, Single?)
            cachedHIVINCR = New Dictionary(Of String, Single?)
            cachedPeakRate = New Dictionary(Of String, Single?)
            cachedPeakYear = New Dictionary(Of String, Single?)
            cachedAIDSDTHS = New Dictionary(Of String, Single?)
            cachedCLNF = New Dictionary(Of String, Single?)

            If cntx.HistoricMode() Then
                For Each Grp In cntx.Regionalization.Keys
                    cachedRate.Add(Grp, 0.0)
                Next
            Else
                Dim hyd = cntx.GetSlice("HIVRATE", cntx.FirstYear(), Policy)
                Dim idx = cntx.GetSlice("HIVRATEHigh", cntx.FirstYear(), Policy)
                Dim HighHIVRateBycCountry = (From s In hyd Join s1 In idx On s.Key Equals s1.Key)
                Dim lyd = cntx.GetSlice("HIVRATELow", cntx.FirstYear(), Policy)
                Dim MedHIVRateBycCountry = (From c In HighHIVRateBycCountry Join s2 In lyd On c.s.Key Equals s2.Key)
                ' The joins keep only regions present in all four series. The rate is HIVRATE,
                ' else the mean of high and low, else CPOP*0.0001, then scaled by 100/CPOP. For
                ' example, HIVRATE 3 with CPOP 50 gives 6.
                Dim Prvl = (From c In MedHIVRateBycCountry Join w In weightSeries On c.c.s.Key Equals w.Key
                    Select c.c.s.Key, Value = If(If(c.c.s.Value, (c.c.s1.Value + c.s2.Value) / 2), w.Value * 0.0001F) * 100 / w.Value)
                For Each v In Prvl
                    cachedRate.Add(v.Key, v.Value)
                Next
            End If

            Dim x = New With {Key .Key = "", Key .Value = New Single?} ' row of the queries below
            ' A missing peak prevalence falls back to the current rate. The current rate is then
            ' capped at the peak, so it never exceeds it.
            For Each x In (From s In cntx.GetSlice("hivpeakr", "PeakPrevalence") Select s.Key, Value = If(s.Value, cachedRate.Item(s.Key)))
                If cntx.HistoricMode() Then
                    cachedPeakRate.Add(x.Key, 0)
                Else
                    cachedPeakRate.Add(x.Key, x.Value)
                End If
                If cachedRate.Item(x.Key) > x.Value Then
                    cachedRate.Item(x.Key) = x.Value
                End If
            Next

            For Each x In (From s In cntx.GetSlice("hivpeakyr", "PeakYear") Select s.Key, s.Value)
                If cntx.HistoricMode() Then
                    cachedPeakYear.Add(x.Key, 1960)
                Else
                    ' A missing peak year becomes 2100, which keeps the pre-peak correction below
                    ' from running. It is later replaced by 2010.
                    cachedPeakYear.Add(x.Key, If(x.Value, 2100))
                End If
            Next

            If cntx.HistoricMode() Then
                For Each Grp In cntx.Regionalization.Keys
                    cachedAIDSDTHS.Add(Grp, 0.0)
                Next
            Else
                Dim hyd = cntx.GetSlice("AIDSDTHS", cntx.FirstYear(), Policy)
                Dim idx = cntx.GetSlice("AIDSDthsHigh", cntx.FirstYear(), Policy)
                Dim HighHIVRateBycCountry = (From s In hyd Join s1 In idx On s.Key Equals s1.Key)
                Dim lyd = cntx.GetSlice("AIDSDthsLow", cntx.FirstYear(), Policy)
                Dim Prvl = (From c In HighHIVRateBycCountry Join s2 In lyd On c.s.Key Equals s2.Key
                    Select c.s.Key, Value = If(If(If(c.s.Value, (c.s1.Value + s2.Value) / 2), c.s1.Value), s2.Value))
                For Each v In Prvl
                    ' If every series is null, deaths are estimated as 0.001 times rate times
                    ' CPOP. Any null left after that is stored as 0.
                    cachedAIDSDTHS.Add(v.Key, If(v.Value, 0.001F * cachedRate.Item(v.Key) * weightSeries.Item(v.Key)).GetValueOrDefault())
                Next
            End If

            For Each Grp In cntx.Regionalization.Keys
                cachedCLNF.Add(Grp, 1)
            Next

            If cntx.HistoricMode() Then
                For Each Grp In cntx.Regionalization.Keys
                    cachedHIVINCR.Add(Grp, 0.0)
                Next
            Else
                '---ESTIMATE CACHED_HIVINCR based on diff in HIVRATE wrt PEAKYR
                Dim XYears = cntx.GetYears("HIVRATE")
                ' Years are ordered newest first before the HIVRATE values for them are fetched.
                Dim Times = XYears.OrderByDescending(Function(y) y).ToArray
                Dim XSlice = cntx.GetDice("HIVRATE", Times)
                For Each Grp In cntx.Regionalization.Keys
                    cachedHIVINCR.Add(Grp, getAnnualGrowthRate(
                                          XSlice, Times,
                                          Grp, cntx.FirstYear(),
                                          0.1, 0.0005,
                                          2, 5, 10,
                                          3, False))
                Next

                '---CORRECT cachedHIVINCR for those already after Peak
                For Each y In cntx.Regionalization.Keys
                    ' Null comparisons count as false here. The ratio AMIN(peak, rate)/peak is at
                    ' most 1, so this post-peak growth is never positive.
                    If cachedPeakYear.Item(y) < cntx.FirstYear AndAlso cachedHIVINCR.Item(y) >= 0 Then
                        cachedHIVINCR.Remove(y)
                        ' For regions past their peak, this is the geometric yearly change from
                        ' peak to current rate. For example, peak 10, rate 5 and a peak ten years
                        ' earlier give 0.5^0.1-1 ≈ -0.067.
                        cachedHIVINCR.Add(y, CSng((AMIN(cachedPeakRate.Item(y), cachedRate.Item(y)) / cachedPeakRate.Item(y)) ^ (1 / (cntx.FirstYear - cachedPeakYear.Item(y))) - 1))
                    End If
                    If cachedHIVINCR.Item(y) >= 0 Then
                        If cachedPeakYear.Item(y) > cntx.FirstYear AndAlso cachedPeakYear.Item(y) < 2100 Then
                            cachedHIVINCR.Remove(y)
                            ' Before the peak, the rate is twice the geometric yearly growth
                            ' needed to reach it. For example, rate 2, peak 4 and a peak five
                            ' years ahead give 2*(2^0.2-1) ≈ 0.297.
                            cachedHIVINCR.Add(y, CSng(2 * ((cachedPeakRate.Item(y) / AMIN(cachedPeakRate.Item(y), cachedRate.Item(y))) ^ (1 / (cachedPeakYear.Item(y) - cntx.FirstYear)) - 1)))
                        End If
                    End If

                    Dim inc = cachedHIVINCR.Item(y)
                    ' A null growth rate is treated as -0.1. The value then goes to ApplyLimits
                    ' with bounds -0.1 and 0.2, and the result is multiplied by 100.
                    If inc Is Nothing Then inc = -0.1
                    cachedHIVINCR.Remove(y)
                    cachedHIVINCR.Add(y, 100 * ApplyLimits(inc, -0.1, 0.2))

                    If cachedPeakYear.Item(y) = 2100 Then
                        ' The 2100 sentinel has now served its purpose, so the stored peak year
                        ' becomes 2010.
                        cachedPeakYear.Item(y) = 2010
                    End If

                Next
            End If


            processed = True
        End Sub
    End Class

End Module
