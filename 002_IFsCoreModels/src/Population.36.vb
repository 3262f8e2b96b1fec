' Builds a household size for each country at the first year, then rolls those sizes up into a
' population-weighted average for each region. In historic mode the size is population divided by
' households. If a country has no data for the first year, the code searches the next ten years.
' Any country still missing gets a size from an age-ratio regression or from the SHHSIZE
' estimator. Outside historic mode, missing countries use the HHSIZE_INTENSITY estimator instead.
' The per-country table is stored under "CHHSIZE" before the regional aggregation reads it.
Option Strict Off
Imports IFs.Data

Partial Public Module Population

    Partial Public Class HHSIZEAggregator : Inherits PopWeightedAverageAggregator

        ''' <summary>
        ''' Returns one value per region id, and also leaves CPOP and CHHSIZE filled on the
        ''' instance.
        ''' </summary>
        <ExportsAsset("CHHSIZE")>
        Public Overrides Function Regionalize(seriesName As String, cntx As IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Integer, Single?))
            Dim i As Integer
            ' CPOP gives both the population divisor and the aggregation weights. CHHSIZE is
            ' rebuilt on every call.
            CPOP = (cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP"))
            CHHSIZE = New Dictionary(Of String, Single?)
            Dim SHHSIZE = cntx.GetEstimator(seriesName)
            Dim CHHSIZE_INTENSITY As SeriesEstimator
            Dim tpop, thh As Single?
            If cntx.HistoricMode Then
                Dim hh_iyrs = cntx.GetYears("SeriesHouseholds").OrderBy(Function(yy) yy).ToArray()
                Dim hh_data = cntx.GetDice("SeriesHouseholds", hh_iyrs)
                Dim pop_iyrs = cntx.GetYears("POP").OrderBy(Function(yy) yy).ToArray()
                Dim pop_data = cntx.GetDice("POP", pop_iyrs)
                Dim THHSIZE_D As New Dictionary(Of String, Single?)
                Dim CPOP_1975 As New Dictionary(Of String, Single?)
                ' CPOP_1975 holds the SeriesHouseholds values at the first year. A missing value
                ' is kept as Nothing.
                For Each item In From s In cntx.GetSlice("SeriesHouseholds", cntx.FirstYear, Data.CoalescePolicy.Null)
                                 Select s.Key, s.Value
                    CPOP_1975.Add(item.Key, item.Value)
                Next
                Dim a_iyrs = cntx.GetYears("AgeRatio").OrderBy(Function(y) y).ToArray()
                Dim a_data = cntx.GetDice("AgeRatio", a_iyrs)
                For Each region In cntx.Regionalization.Keys
                    Dim arr0 = getClosestYrVal(a_data, a_iyrs, region, cntx.FirstYear, HistDist, 0)
                    tpop = CPOP_1975(region)
                    thh = CPOP(region)
                    ' Tries years FirstYear+1 to FirstYear+10 in order and stops at the first year
                    ' where both values exist. A year found in only one series still replaces that
                    ' variable.
                    If (Not (tpop.HasValue) Or Not (thh.HasValue)) Then
                        For i = 1 To 10
                            If (Not (tpop.HasValue) Or Not (thh.HasValue)) Then
                                For j = 0 To hh_iyrs.Count - 1
                                    If hh_iyrs(j) = cntx.FirstYear + i Then
                                        tpop = hh_data(region)(j)
                                        Exit For
                                    End If
                                Next
                                For j = 0 To pop_iyrs.Count - 1
                                    If pop_iyrs(j) = cntx.FirstYear + i Then
                                        thh = pop_data(region)(j)
                                        Exit For
                                    End If
                                Next
                            Else
                                Exit For
                            End If
                        Next
                    End If
                    If (Not (tpop.HasValue) Or Not (thh.HasValue)) Then
                        THHSIZE_D.Add(region, arr0)
                    Else
                        ' For example, a population of 50 with 12.5 households gives a size of 4.
                        CHHSIZE.Add(region, thh / AMAX(0.000001, tpop))
                    End If
                Next
                ' The regression only sees the age ratios of countries that had no usable data.
                CHHSIZE_INTENSITY = cntx.GetRegression("Population Age Ratio Versus Households Intensity (1960)").ToEstimator(CType(THHSIZE_D, IDictionary(Of String, Single?)))

                Dim intensity As Single?
                For Each region In cntx.Regionalization.Keys
                    If CHHSIZE.ContainsKey(region) Then
                    Else
                        ' A country with no age ratio falls back to SHHSIZE. Intensity is
                        ' households per person, so an intensity of 0.25 gives a size of 4.
                        If THHSIZE_D(region).HasValue Then intensity = CHHSIZE_INTENSITY.Invoke(region) Else intensity = SHHSIZE.Invoke(region)
                        CHHSIZE.Add(region, 1 / AMAX(0.000001, intensity))
                    End If
                    ' Every country is passed through ApplyLimits with bounds 1 and 10, including
                    ' those computed directly.
                    CHHSIZE(region) = ApplyLimits(CHHSIZE(region), 1, 10)
                Next

            Else
                CHHSIZE_INTENSITY = cntx.GetEstimator("HHSIZE_INTENSITY")
                Dim intensity As Single?
                ' The join keeps only countries present in both the slice and CPOP, so other
                ' countries get no entry.
                For Each kvp In From s In cntx.GetSlice("SeriesHouseholds", cntx.FirstYear, Data.CoalescePolicy.Null) Join w In CPOP On s.Key Equals w.Key
                                Select s.Key, s.Value, Pop = w.Value
                    If kvp.Value Is Nothing Or kvp.Pop Is Nothing Then
                        intensity = CHHSIZE_INTENSITY.Invoke(kvp.Key)
                        ' A missing regression value falls back to SHHSIZE. An intensity of 0.05
                        ' gives 20, which the limits cut to 10.
                        If intensity Is Nothing Then intensity = SHHSIZE.Invoke(kvp.Key)
                        CHHSIZE.Add(kvp.Key, ApplyLimits(1 / AMAX(intensity, 0.000001), 1, 10))
                    Else
                        CHHSIZE.Add(kvp.Key, ApplyLimits(kvp.Pop / AMAX(kvp.Value, 0.000001), 1, 10))
                    End If
                Next

            End If

            ' Storing here makes the per-country sizes available to other steps, separate from the
            ' regional result.
            cntx.Store("CHHSIZE", CHHSIZE)
            ' Each region's size is Sum(size × population) / Sum(population). For example, sizes 4
            ' and 2 with populations 30 and 10 give 140/40 = 3.5, which is then limited to between
            ' 1 and 10.
            Dim items = CHHSIZE

            'Geographic aggregation
            Dim tempresult1 As IEnumerable(Of KeyValuePair(Of Integer, Single?)) =
                (From s In items
                 Join r In cntx.Regionalization On s.Key Equals r.Key
                 Join w In CPOP On s.Key Equals w.Key
                 Group Value = s.Value, Weight = w.Value By RegionId = r.Value
                 Into Data = Group, TotalWeight = Sum(Weight)) _
                .ToDictionary(Function(grp) grp.RegionId,
                              Function(grp) ApplyLimits(grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight, 1, 10))
            Return tempresult1

        End Function

    End Class


End Module
