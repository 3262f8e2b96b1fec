' Derives regional HIV prevalence and peak-prevalence series for population-weighted aggregation.
' Normalize computes both series once and caches them, then serves the requested one. The peak
' series is built after the rate series and is passed that result. In historic mode both series
' are zero for every key.
Imports System.Runtime.CompilerServices
Imports IFs.Data.Entity
Imports IFs.Data
Imports System.Math
Imports NLog

Partial Public Module Population

    Partial Class HIVRatesAggregator
        Inherits PopWeightedAverageAggregator

        Public Overrides Function Normalize(seriesName As String, cntx As IFs.Data.IRebuildFacade) As IDictionary(Of String, Nullable(Of Single))
            ' Static locals are set only on the first call on this instance, so the context from
            ' that first call decides the cached values for all later calls.
            Static CHIVRATE As IDictionary(Of String, Nullable(Of Single)) = NormalizeHIVRATE(cntx)
            Static CHIVPEAKR As IDictionary(Of String, Nullable(Of Single)) = NormalizeHIVPEAKR(cntx, CHIVRATE)

            Select Case seriesName
                Case "HIVRATE"
                    ' The join keeps only keys present in both series and caps the rate at the
                    ' peak. If either value is null, the comparison is not true and the rate is
                    ' kept.
                    Dim ar = From r In CHIVRATE Join pr In CHIVPEAKR On r.Key Equals pr.Key
                    Select New With {.Key = r.Key, .Value = If((r.Value > pr.Value), pr.Value, r.Value)}
                    Return ar.ToDictionary(Function(r) r.Key, Function(r) r.Value)
                Case "hivpeakr"
                    Return CHIVPEAKR
                Case Else
                    ' Only the exact names "HIVRATE" and "hivpeakr" are accepted.
                    Throw New ArgumentException(String.Format("Aggregator cannot be applied on series {0}.", seriesName))
            End Select

        End Function

#Region "HIV RATE and PEAKR"

        Private Function NormalizeHIVRATE(cntx As IFs.Data.IRebuildFacade) As IDictionary(Of String, Nullable(Of Single))

            If cntx.HistoricMode Then
                Return cntx.Regionalization.ToDictionary(Function(s) s.Key, Function(s) New Nullable(Of Single)(0.0F))
            End If

            Dim hivRate = cntx.GetSlice("HIVRATE", cntx.FirstYear, DefaultPolicy)
            Dim hivRateH = cntx.GetSlice("HIVRATEHigh", cntx.FirstYear, DefaultPolicy)

            Dim cr = From s In hivRate Join s1 In hivRateH On s.Key Equals s1.Key
            Select s, s1

            Dim arLow = cntx.GetSlice("HIVRATELow", cntx.FirstYear, DefaultPolicy)

            Dim ar = From c In cr Join s2 In arLow On c.s.Key Equals s2.Key
                     Select c, s2

            ' The rate falls back to the midpoint of high and low. If that is null, the value is
            ' CPOP × 0.0001, which after scaling always gives 0.01. For example, with high 30, low
            ' 10 and CPOP 1000, the result is 20 × 100 / 1000 = 2.
            Dim arCP = From c In ar Join CP In CPOP On c.c.s.Key Equals CP.Key
                       Select New With {.Key = c.c.s.Key,
                                        .Value = If(If(c.c.s.Value, (c.c.s1.Value + c.s2.Value) / 2.0F), CP.Value * 0.0001F) * 100.0F / CP.Value}
            'convert into populationSeries
            'convert to patients per 100

            Return arCP.ToDictionary(Function(k) k.Key, Function(k) k.Value)

        End Function

        Private Function NormalizeHIVPEAKR(cntx As IFs.Data.IRebuildFacade, CHIVRATE As IDictionary(Of String, Nullable(Of Single))) As IDictionary(Of String, Nullable(Of Single))

            If cntx.HistoricMode Then
                ' The keys come from the PeakPrevalence slice, not from the regionalization.
                Return cntx.GetSlice("hivpeakr", "PeakPrevalence").ToDictionary(Function(s) s.Key, Function(s) New Nullable(Of Single)(0.0F))
            End If

            Return cntx.GetSlice("hivpeakr", "PeakPrevalence").ToDictionary(Function(s) s.Key, AddressOf GenerateHIVPeakr)
        End Function

#End Region

    End Class
End Module
