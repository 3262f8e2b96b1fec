' Rolls country-keyed series values up to region ids for the failure module's sum aggregator.
' Regionalize picks the country dictionary that belongs to a series name. It joins that dictionary
' to the context's country-to-region map and groups the rows by region id. Each region's value is
' either the plain sum of its countries or their mean weighted by CPOP. For five series, that
' result is then clamped to a fixed range.
Imports IFs.Data
Imports System.Data.Common
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations
Imports IFs.Core.Commons

Partial Public Module StFailure

#Region "AGGREGATORS"
    Partial Public Class StFailAggregator
        Inherits DefaultSumAggregator
        ''' <summary>
        ''' Returns one entry per region that has at least one country present in both the series
        ''' dictionary and cntx.Regionalization. Because the joins are inner, countries absent from
        ''' either side are ignored.
        ''' </summary>
        Public Overrides Function Regionalize(ByVal seriesName As String, ByVal cntx As IRebuildFacade) As System.Collections.Generic.IEnumerable(Of System.Collections.Generic.KeyValuePair(Of Integer, Single?))
            Dim result As Dictionary(Of Integer, Single?)
            Dim lowerBound As Single
            Dim upperBound As Single
            ' Runs before any series dictionary or CPOP is read below, so anything it prepares on
            ' the context is in place for the lookups.
            Call PreProcess(cntx)
            Dim countryAggregateIndicator As IDictionary(Of String, Single?) = New Dictionary(Of String, Single?)
            Dim defaultDx = Me.CPOP
            ' Despite its name, True means plain summing. Only "diplodistancetoeu" sets it to
            ' False, which switches to the CPOP-weighted mean.
            Dim weighted = True
            Dim geo As Boolean = False
            ' Matching is on the exact string, so each series name must be spelled as in its Case.
            Select Case seriesName
                ' Series with geo set get clamped after summing. A region totalling 1.4 on a 0 to
                ' 1 range yields 1, and a total of -0.2 yields 0.
                Case "SFINSTABALL"
                    geo = True
                    lowerBound = 0
                    upperBound = 0 + 1
                    countryAggregateIndicator = CSFINSTABALL
                ' This series, like SFINTLWARMAG, is capped at 1000 rather than 1.
                Case "SFINSTABMAG"
                    geo = True
                    lowerBound = 0
                    upperBound = 0 + 1000
                    countryAggregateIndicator = CSFINSTABMAG
                Case "SFINTLWARALL"
                    geo = True
                    lowerBound = 0
                    upperBound = 0 + 1
                    countryAggregateIndicator = CSFINTLWARALL
                Case "SFCIVILWARUCDP"
                    geo = True
                    lowerBound = 0
                    upperBound = 0 + 1
                    countryAggregateIndicator = CSFCIVILWARUCDP
                Case "SFINTLWARMAG"
                    geo = True
                    lowerBound = 0
                    upperBound = 0 + 1000
                    countryAggregateIndicator = CSFINTLWARMAG

                Case "SFINSTABY1" : countryAggregateIndicator = CSFINSTABY1
                Case "SFINTLWARY1" : countryAggregateIndicator = CSFINTLWARY1
                Case "SFCONSOLIDATEDALL" : countryAggregateIndicator = CSFCONSOLIDATEDALL
                Case "SFCONSOLIDATEDMAG" : countryAggregateIndicator = CSFCONSOLIDATEDMAG
                Case "SFCONSOLIDATEDY1" : countryAggregateIndicator = CSFCONSOLIDATEDY1

                Case "SFINTHISLON" : countryAggregateIndicator = CSFINTHISLON
                Case "SFINTHISREC" : countryAggregateIndicator = CSFINTHISREC
                Case "SFINSHISLON" : countryAggregateIndicator = CSFINSHISLON
                Case "SFINSHISREC" : countryAggregateIndicator = CSFINSHISREC


                Case "DIPLOEMBASSY" : countryAggregateIndicator = CDIPLOEMBASSY
                Case "DIPLOIGO" : countryAggregateIndicator = CDIPLOIGO

                Case "DIPLOTREATY" : countryAggregateIndicator = CDIPLOTREATY
                Case "diplodistancetoeu"
                    weighted = False
                    countryAggregateIndicator = CDIPLODISTANCE
                Case "DIPLOINGOPROGRAM" : countryAggregateIndicator = CDIPLOINGOPROGRAM
                Case "DIPLOINGOADVOCACY" : countryAggregateIndicator = CDIPLOINGOADVOCACY

                Case "HTCGRI"
                    countryAggregateIndicator = CHTCGRI

                Case "HTCTPI"
                    countryAggregateIndicator = CHTCTPI

                ' For an unknown series, every regionalized country gets an empty value, so the
                ' joins still produce an entry for each region.
                Case Else
                    countryAggregateIndicator = New Dictionary(Of String, Single?)
                    For Each v In cntx.Regionalization.Keys
                        Call countryAggregateIndicator.Add(v, New Single?())
                    Next
            End Select
            If geo Then
                If weighted Then
                    ' A null total becomes 0 before clamping, so every clamped region holds a
                    ' number.
                    result = (From s In countryAggregateIndicator Join r In cntx.Regionalization
                                 On s.Key Equals r.Key
                              Group Value = s.Value By RegionId = r.Value Into Data = Group, TotalVal = Sum(Value)).ToDictionary(Function(grp) grp.RegionId, Function(grp) CType(Math.Min(upperBound, Math.Max(lowerBound, grp.TotalVal.GetValueOrDefault())), Single?))
                Else
                    ' For each region, the sum of value times weight is divided by the sum of
                    ' weights. With A = 2 at weight 10 and B = 4 at weight 30, that gives (20 +
                    ' 120) / 40 = 3.5, which is then clamped.
                    result = (From s In countryAggregateIndicator Join r In cntx.Regionalization
                               On s.Key Equals r.Key Join w In defaultDx On s.Key Equals w.Key
                              Group Value = s.Value, Weight = w.Value By RegionId = r.Value Into Data = Group, TotalWeight = Sum(Weight)).ToDictionary(Function(grp) grp.RegionId, Function(grp) CType(Math.Min(upperBound, Math.Max(lowerBound, (grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight).GetValueOrDefault())), Single?))
                End If
            Else
                If weighted Then
                    result = (From s In countryAggregateIndicator Join r In cntx.Regionalization
                     On s.Key Equals r.Key
                      Group Value = s.Value By RegionId = r.Value Into Data = Group, TotalVal = Sum(Value)).ToDictionary(Function(grp) grp.RegionId, Function(grp) grp.TotalVal)
                Else
                    ' This is the same weighted mean as the clamped branch, but unclamped. A
                    ' country whose value is null still adds its weight to TotalWeight, which
                    ' pulls the mean toward zero.
                    result = (From s In countryAggregateIndicator Join r In cntx.Regionalization
                      On s.Key Equals r.Key Join w In defaultDx On s.Key Equals w.Key
                      Group Value = s.Value, Weight = w.Value By RegionId = r.Value Into Data = Group, TotalWeight = Sum(Weight)).ToDictionary(Function(grp) grp.RegionId, Function(grp) grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight)
                End If
            End If
            ' The dictionary is keyed by region id, the Value of each Regionalization entry.
            Return result
        End Function
    End Class

#End Region

End Module
