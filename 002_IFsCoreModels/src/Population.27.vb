' Regionalizes HIV series by mapping each country key to a region through cntx.Regionalization and
' combining the country values per region. After PreProcess, the series name picks one cached
' country series, and the matching branch averages its values per region with weightSeries as the
' weights. The hivpeakyr case also sums a cached death series per region and stores it under
' AIDSDTHStmp. HIVRATE is stored in the context as well as returned; the other results are only
' returned.
Imports IFs.Data
Imports IFs.Data.Commons
Imports IFs.Data.Metadata

Partial Public Module Population

    Partial Public Class HIVRatesAggregator : Inherits PopWeightedAverageAggregator

        <ExportsAsset("HIVRATE")>
        <ExportsAsset("AIDSDTHStmp")>
        Public Overrides Function Regionalize(ByVal seriesName As String, ByVal cntx As IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Integer, Single?))
            ' PreProcess must run before any cached field or weightSeries is read below.
            Call Me.PreProcess(cntx)

            Dim seriesData As IDictionary(Of String, Single?)
            ' Unknown names throw, so only the five listed series reach the branches below.
            Select Case seriesName
                Case "hivincr"
                    seriesData = cachedHIVINCR
                Case "HIVRATE"
                    seriesData = cachedRate
                Case "hivpeakr"
                    seriesData = cachedPeakRate
                Case "hivpeakyr"
                    seriesData = cachedAIDSDTHS

                    'weight hivpeakyr and add another variable
                    Dim regionalData As New Dictionary(Of Integer, Single?)

                    ' Sums the death values per region rather than averaging them; for example,
                    ' countries with 300 and 450 in one region give 750, which then goes through
                    ' ApplyLimits with 0 and 1000.
                    regionalData = (From s In seriesData
                                    Join r In cntx.Regionalization On s.Key Equals r.Key
                                    Group s.Value By RegionId = r.Value Into Data = Group, TotalVal = Sum(Value)).ToDictionary(Function(grp) grp.RegionId, Function(grp) ApplyLimits(grp.TotalVal, 0, 1000))

                    Call cntx.Store("AIDSDTHStmp", regionalData)

                    ' The switch comes after the store, so the value returned for hivpeakyr is the
                    ' weighted peak year, not the deaths.
                    seriesData = cachedPeakYear
                Case "clnf"
                    seriesData = cachedCLNF
                Case Else
                    Throw New ArgumentException($"Aggregator cannot be applied on series {seriesName}.")
            End Select

            If seriesName = "HIVRATE" Then

                Dim hivrate As New Dictionary(Of Integer, Single?)

                ' The inner joins drop any country missing from the regionalization or the
                ' weights. For example, values 2 and 4 with weights 10 and 30 give (20+120)/40 =
                ' 3.5, which then goes through ApplyLimits with 0 and 100.
                hivrate = (From s In seriesData
                           Join r In cntx.Regionalization On s.Key Equals r.Key
                           Join w In weightSeries On s.Key Equals w.Key
                           Group Value = s.Value, Weight = w.Value By RegionId = r.Value Into Data = Group, TotalWeight = Sum(Weight)).ToDictionary(Function(grp) grp.RegionId, Function(grp) ApplyLimits(grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight, 0, 100))

                Call cntx.Store("HIVRATE", hivrate)

                Return hivrate

            ElseIf seriesName = "hivpeakr" Then
                ' Same weighted mean, with bounds 0 and 45.
                Dim hivpeakr = (From s In seriesData
                                Join r In cntx.Regionalization On s.Key Equals r.Key
                                Join w In weightSeries On s.Key Equals w.Key
                                Group Value = s.Value, Weight = w.Value By RegionId = r.Value Into Data = Group, TotalWeight = Sum(Weight)).ToDictionary(Function(grp) grp.RegionId, Function(grp) ApplyLimits(grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight, 0, 45))

                Return hivpeakr
            ElseIf seriesName = "hivpeakyr" Then
                ' Same weighted mean, with bounds 1990 and 3000.
                Dim hivpeakyr = (From s In seriesData
                                 Join r In cntx.Regionalization On s.Key Equals r.Key
                                 Join w In weightSeries On s.Key Equals w.Key
                                 Group Value = s.Value, Weight = w.Value By RegionId = r.Value Into Data = Group, TotalWeight = Sum(Weight)).ToDictionary(Function(grp) grp.RegionId, Function(grp) ApplyLimits(grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight, 1990, 3000))

                Return hivpeakyr
            Else
                ' Both hivincr and clnf reach this branch, and its weighted mean has no
                ' ApplyLimits step.
                Dim _clnf = (From s In seriesData
                             Join r In cntx.Regionalization On s.Key Equals r.Key
                             Join w In weightSeries On s.Key Equals w.Key
                             Group Value = s.Value, Weight = w.Value By RegionId = r.Value Into Data = Group, TotalWeight = Sum(Weight)).ToDictionary(Function(grp) grp.RegionId, Function(grp) grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight)

                Return _clnf
            End If
        End Function


    End Class
End Module
