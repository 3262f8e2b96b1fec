' Computes regional food insecurity values for one sex-specific series as population-weighted
' averages of country values. Regionalize first collects a country slice of the requested series,
' joined by country key with the FOODINSECURITY_Female slice, which supplies the value wherever
' the requested series has none. Each country value is then scaled by the series estimator,
' grouped by region and weighted by CPOP. The result is stored back through the rebuild facade for
' the two food insecurity series and also returned.
Imports Microsoft.EntityFrameworkCore.Internal
Imports System.Runtime.Intrinsics
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports IFs.Data
Imports Microsoft.Data.Sqlite
Imports Microsoft.EntityFrameworkCore
Imports Microsoft.EntityFrameworkCore.Metadata
Imports NLog

Partial Public Module Population

    Partial Public Class FoodInsecurityAggregator
        Inherits Commons.PopWeightedAverageAggregator

        Public Overrides Function Regionalize(seriesName As String, cntx As IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Integer, Single?))
            Dim wX As IDictionary(Of String, Single?) = New Dictionary(Of String, Single?)
            Dim onr = cntx.GetEstimator(seriesName)
            Dim y As IDictionary(Of String, Single?) = CPOP
            ' Historic mode reads the "Earliest" slice; otherwise the slice for the facade's first
            ' year under the default policy is used.
            If cntx.HistoricMode Then
                If seriesName = "FOODINSECURITY_Male" Then
                    ' The inner join drops countries absent from the Female slice, and a country
                    ' key appearing twice would make Add throw.
                    For Each pair In From s In cntx.GetSlice(seriesName, "Earliest") Join s2 In cntx.GetSlice("FOODINSECURITY_Female", "Earliest") On s.Key Equals s2.Key Select New With {s.Key, .Value = If(s.Value, s2.Value)}
                        wX.Add(pair.Key, pair.Value)
                        ' Countries with no value in either series count as zero rather than being
                        ' skipped, so they still pull the regional average down.
                        If Not wX(pair.Key).HasValue Then wX(pair.Key) = 0
                    Next
                Else
                    For Each pair In From s In cntx.GetSlice(seriesName, "Earliest") Join s2 In cntx.GetSlice("FOODINSECURITY_Female", "Earliest") On s.Key Equals s2.Key Select New With {s.Key, .Value = If(s.Value, s2.Value)}
                        wX.Add(pair.Key, pair.Value)
                        If Not wX(pair.Key).HasValue Then wX(pair.Key) = 0
                    Next
                End If
            Else
                If seriesName = "FOODINSECURITY_Male" Then
                    For Each pair In From s In cntx.GetSlice(seriesName, cntx.FirstYear, Commons.DefaultPolicy) Join s2 In cntx.GetSlice("FOODINSECURITY_Female", cntx.FirstYear, Commons.DefaultPolicy) On s.Key Equals s2.Key Select New With {s.Key, .Value = If(s.Value, s2.Value)}
                        wX.Add(pair.Key, pair.Value)
                        If Not wX(pair.Key).HasValue Then wX(pair.Key) = 0
                    Next
                Else
                    For Each pair In From s In cntx.GetSlice(seriesName, cntx.FirstYear, Commons.DefaultPolicy) Join s2 In cntx.GetSlice("FOODINSECURITY_Female", cntx.FirstYear, Commons.DefaultPolicy) On s.Key Equals s2.Key Select New With {s.Key, .Value = If(s.Value, s2.Value)}
                        wX.Add(pair.Key, pair.Value)
                        If Not wX(pair.Key).HasValue Then wX(pair.Key) = 0
                    Next
                End If
            End If
            Dim nullable = False
            Dim flag = False
            ' Countries missing from the regionalization map or from CPOP fall out of these joins
            ' and add neither value nor weight.
            Dim enumerable = From s In wX
                             Join r In cntx.Regionalization On s.Key Equals r.Key
                             Join w In y On s.Key Equals w.Key
                             Group Value = s.Value * onr(s.Key), Weight = w.Value By RegionId = r.Value Into Data = Group, TotalWeight = Sum(Weight)
            ' For scaled values 10 and 20 with weights 1 and 3, a region gets (10 + 60) / 4 = 17.5
            ' before ApplyLimits with bounds 0 and 200.
            Dim dictionary As Dictionary(Of Integer, Single?) = enumerable.ToDictionary(Function(grp) grp.RegionId, Function(grp) Commons.ApplyLimits(grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight, 0, 200))
            ' Only the two food insecurity series are stored; any other name is returned without a
            ' Store call.
            Select Case seriesName
                Case "FOODINSECURITY_Male"
                    cntx.Store("FOODINSECURITY_Male", dictionary)
                Case "FOODINSECURITY_Female"
                    cntx.Store("FOODINSECURITY_Female", dictionary)
            End Select
            Return dictionary
        End Function

    End Class

End Module
