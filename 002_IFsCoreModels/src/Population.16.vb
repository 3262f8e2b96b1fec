' Computes population-weighted TFR values for aggregation and caches per-region TFR, TFR growth
' rate and maternal mortality ratio around the first year. Normalize rescales the estimator of the
' requested series by the ratio of a two-year TFRMedUNPD estimate to a first-year slice:
' TFRMedUNPD in historic mode and TFR in the forecast. PreProcess fills the three caches once,
' guarded by the processed flag. It must build cachedTFR before the maternal mortality regression,
' because that regression reads it. Historic mode prefers observed values near the first year,
' while the forecast prefers estimates and the most recent data.
Imports System.Runtime.CompilerServices
Imports IFs.Data
Imports System.Math
Imports IFs.Core.Models.Commons

Partial Public Module Population
    Partial Public Class TFRAggregator
        Inherits PopWeightedAverageAggregator
        'we need to fill the average TFR weighted by pop. We do it for the historic period 
        'because the pop history has been trimmed only for countries with data. 
        'In the forecast, TFR data are still defined for the special regions
        'we give TFR for  special regions in the forecast
        Public Overrides Function Normalize(seriesName As String, cntx As IRebuildFacade) As IDictionary(Of String, Single?)
            Dim est = cntx.GetEstimator(seriesName)
            If cntx.HistoricMode Then
                ' Only keys found in both the two-year estimate and the first-year slice appear in
                ' the result, and est is indexed by each such key.
                Return (From s In EstimateWith2Years("TFRMedUNPD", cntx)
                        Join i In cntx.GetSlice("TFRMedUNPD", cntx.FirstYear, DefaultPolicy) On s.Key Equals i.Key
                        Select s.Key, Value = est(s.Key) * s.Value / i.Value).ToDictionary(Function(s) s.Key, Function(t) t.Value)
            Else
                Return (From s In EstimateWith2Years("TFRMedUNPD", cntx)
                        Join i In cntx.GetSlice("TFR", cntx.FirstYear, DefaultPolicy) On s.Key Equals i.Key
                        Select s.Key, Value = est(s.Key) * s.Value / i.Value).ToDictionary(Function(s) s.Key, Function(t) t.Value)
            End If
        End Function
        Private Sub PreProcess(cntx As IRebuildFacade)
            ' Returns at once after the first complete run, so the caches are rebuilt from scratch
            ' only while processed is false.
            If processed Then Exit Sub
            Dim GDPPCP = CType(cntx, IExchange).Fetch(Of IDictionary(Of String, Single?))("CGDPPCP")

            cachedTFR = New Dictionary(Of String, Single?)
            cachedTFRGR = New Dictionary(Of String, Single?)
            cachedMATMORTRATIO = New Dictionary(Of String, Single?)
            Dim TFR = cntx.GetEstimator("TFR")

            If cntx.HistoricMode Then
                Dim ysTFR = cntx.GetYears("TFR")
                Dim allYrs = (From y In ysTFR Order By y).ToArray

                Dim cd = cntx.GetDice("TFR", allYrs)

                For Each rg In cntx.Regionalization.Keys
                    Dim frsTFR As Single?
                    Dim lastTFR As Single?
                    Dim lastYr, LastYrIdx, FrstTFRIdx As Short

                    Dim nearestYr As Integer = 0
                    Dim cmTFR = getClosestYrVal(cd, allYrs, rg, cntx.FirstYear, HistDist, nearestYr)
                    If Not cmTFR.HasValue Then
                        ' When no observed TFR lies near FirstYear, the value is interpolated
                        ' between the surrounding five-year points. For FirstYear 2017 these are
                        ' 2020 and 2015. With TFR 2.5 and 3.0 the slope is -0.1, and 2.5 minus two
                        ' slopes gives 2.7.
                        lastYr = CShort(cntx.FirstYear - (cntx.FirstYear Mod 5)) + 5
                        LastYrIdx = getYearIdx(allYrs, lastYr)

                        ' for a five year interval we want to use the first to fifth year evaluate the midpoint value. This is done to eliminate the spike
                        lastYr = CShort(cntx.FirstYear - (cntx.FirstYear Mod 5))
                        FrstTFRIdx = getYearIdx(allYrs, lastYr)

                        lastTFR = If(LastYrIdx >= 0, cd(rg)(LastYrIdx), Nothing)
                        frsTFR = If(FrstTFRIdx >= 0, cd(rg)(FrstTFRIdx), Nothing)

                        ' If either point is missing, cmTFR stays empty, so the TFR estimator is
                        ' cached instead.
                        If lastTFR.HasValue And frsTFR.HasValue Then
                            Dim iTFR = lastTFR - frsTFR
                            Dim tfrSlpe = iTFR / 5 'we are taking average annual change
                            Dim TFRMidPoint = tfrSlpe * 2
                            cmTFR = lastTFR - TFRMidPoint
                        End If
                    End If
                    cachedTFR.Add(rg, If(cmTFR, TFR(rg)))
                Next
            Else
                ' The forecast takes the two-year TFR estimate and falls back to the UNPD value at
                ' FirstYear. Regions missing from either side are not cached.
                For Each kv In (From s In EstimateWith2Years("TFR", cntx)
                                Join i In cntx.GetSlice("TFRMedUNPD", cntx.FirstYear, MyBase.Policy) On s.Key Equals i.Key
                                Select s.Key, Value = If(s.Value, i.Value))
                    cachedTFR.Add(kv.Key, kv.Value)
                Next
            End If

            Dim yl = cntx.GetYears("TFR")
            Dim srtdyrs = (From y In yl Order By y Descending).ToArray
            Dim cdata = cntx.GetDice("TFR", srtdyrs)
            For Each rg In cntx.Regionalization.Keys
                ' Growth rates use the TFR years sorted newest first and are measured from
                ' BaseYear.
                cachedTFRGR.Add(rg, getAnnualGrowthRate(cdata, srtdyrs, rg, cntx.BaseYear, 10.0F, -10.0F, 4, 5, 10, 10, False))
            Next

            ' The regression is fed GDPPCP and cachedTFR, which is why the TFR cache is filled
            ' first.
            Dim MaternalMortalityRatioFromTFR = cntx.GetRegression("MaternalMortalityRatio versus TFR(Log) & GDPPCP(Log)").Normalize(
                    {"GDP per capita in 1000 USD (Log)", "TFRMedUNPD(MOSTRECENT) (Log)"}).ToEstimator({GDPPCP, cachedTFR})

            If cntx.HistoricMode Then

                Dim ysTFR = cntx.GetYears("MATMORTRATIO")
                Dim allYrs = (From y In ysTFR Order By y).ToArray

                Dim cd = cntx.GetDice("MATMORTRATIO", allYrs)

                For Each rg In cntx.Regionalization.Keys
                    Dim nearestYr As Integer = 0
                    Dim newMatMortRatio = getClosestYrVal(cd, allYrs, rg, cntx.FirstYear, HistDist, nearestYr)
                    If Not newMatMortRatio.HasValue Then
                        ' Without an observed ratio near FirstYear, the regression estimate is
                        ' used, passed through AMAX with 3.0.
                        newMatMortRatio = AMAX(MaternalMortalityRatioFromTFR(rg), 3.0F)
                    End If

                    cachedMATMORTRATIO.Add(rg, newMatMortRatio)
                Next

            Else
                Dim mostrec = cntx.GetSlice("MATMORTRATIO", "MostRecent")

                For Each rec In (From s In mostrec Select s.Key, s.Value)
                    ' The forecast keeps the most recent observed ratio and uses the regression
                    ' only where that ratio is missing.
                    cachedMATMORTRATIO.Add(rec.Key, If(rec.Value, AMAX(MaternalMortalityRatioFromTFR(rec.Key), 3.0F)))
                Next
            End If

            ' This flag is set only after all three caches are complete, so a run that fails
            ' partway is repeated in full.
            processed = True
        End Sub
    End Class
End Module
