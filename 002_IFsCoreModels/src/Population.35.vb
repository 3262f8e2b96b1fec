Imports System.Runtime.CompilerServices
Imports IFs.Data
Imports NLog
Imports IFs.Core.Models.Commons

Partial Public Module Population

    ''' <summary>
    ''' Compute starting femshare in labor force which is preset and regionalized to TFR estimates
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class FEMSHRLABAggregator
        Inherits Commons.PopWeightedAverageAggregator

        ''' <summary>
        ''' Countries are averaged into regions weighted by CPOP, then limited to 5..80. For
        ''' example, values 40 and 60 with weights 100 and 300 give (4000 + 18000) / 400 = 55. A
        ''' country missing from Regionalization or CPOP is left out by the joins.
        ''' </summary>
        Public Overrides Function Regionalize(ByVal seriesName As String, ByVal cntx As IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Integer, Single?))

            'Fetch the CPOP series for use in WA both in historic and baseline modes
            weightSeries = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP")

            Dim estimator = cntx.GetEstimator(seriesName)
            Dim regionalized As Dictionary(Of String, Single?)

            ' In historic mode values come from the data years nearest the first year; otherwise
            ' only the first-year slice is used.
            If cntx.HistoricMode Then

                regionalized = New Dictionary(Of String, Single?)
                Dim years = cntx.GetYears(seriesName)

                'just get the most recent year of data - the average approach is tough to implement here
                'use future values if first year isn't present
                Dim refyr() As Short = years.OrderBy(Function(y) y).ToArray
                'Replaces the binary search
                Dim data = cntx.GetDice(seriesName, refyr)

                ' Every regionalization key gets an entry, even with no data, so each country
                ' reaches the weighted average.
                For Each region In cntx.Regionalization.Keys


                    ' A missing value comes back as Nothing rather than failing, so the estimator
                    ' fallback below fills it in.
                    Dim rawval As Single? = getClosestYrVal(data, refyr, region, cntx.FirstYear, Commons.HistDist, 0)

                    ' pull out the closest value to that year, as float.
                    regionalized.Add(region, rawval)
                    If Not regionalized(region).HasValue Then
                        regionalized(region) = estimator(region)
                    End If

                Next

            Else

                'Just copy the first year values into the regionalized estimate
                regionalized = cntx.GetSlice(seriesName, cntx.FirstYear, DefaultPolicy) _
                                     .ToDictionary(Function(s) s.Key, Function(s) If(s.Value, estimator(s.Key)))

            End If

            'Now we will regionalize weighted on pop - this has to be a parameter, because this same method could be
            ' used for many series at many different ages.
            Return (From s In regionalized
                    Join r In cntx.Regionalization On s.Key Equals r.Key
                    Join w In weightSeries _
                                On s.Key Equals w.Key
                    Group Value = s.Value, Weight = w.Value By RegionId = r.Value _
                            Into Data = Group, TotalWeight = Sum(Weight)).ToDictionary(Function(grp) grp.RegionId,
                                                                                       Function(grp) ApplyLimits(grp.Data.Sum(Function(v) v.Value * v.Weight) / _
                                                                                                                 grp.TotalWeight, 5, 80))


        End Function

    End Class

    ''' <summary>
    ''' Compute the sex ratio in jobs in the informal sector
    ''' </summary>
    ''' <remarks>In the absence of anything better, it just use the quotient of the infshr in the labor force</remarks>
    Partial Public Class LABWAGESEXRATAggregator : Inherits Commons.PopWeightedAverageAggregator

        Private Property weightSeries As IDictionary(Of String, Single?)

        <ExportsAsset("LABINFORMSHR")>
        <ExportsAsset("CLABINFORMSHRFromData")>
        Public Overrides Function Normalize(ByVal seriesName As String, ByVal cntx As IRebuildFacade) As IDictionary(Of String, Single?)

            Dim estimator = cntx.GetEstimator(seriesName)

            'For some reason, the regionalized LABINFORMSHR is NOT available
            'in ANY of the WAGESEXRAT helper series. This should cure that!
            RegionalizeLABINFORMSHR("LABINFORMSHR", cntx)

            Dim regionalized As IDictionary(Of String, Single?)
            If cntx.HistoricMode Then

                regionalized = New Dictionary(Of String, Single?)
                Dim years = cntx.GetYears(seriesName)

                'just get the most recent year of data - the average approach is tough to implement here
                'use future values if first year isn't present
                Dim refyr() As Short = years.OrderBy(Function(y) y).ToArray
                'Replaces the binary search
                Dim data = cntx.GetDice(seriesName, refyr)

                For Each region In cntx.Regionalization.Keys


                    Dim rawval As Single? = getClosestYrVal(data, refyr, region, cntx.FirstYear, Commons.HistDist, 0)

                    ' pull out the closest value to that year, as float.
                    regionalized.Add(region, ApplyLimits(rawval, 0.1, 1.5))
                    If Not regionalized(region).HasValue Then
                        regionalized(region) = estimator(region)
                    End If

                Next

            Else
                'Just copy the first year values into the regionalized estimate
                regionalized = cntx.GetSlice(seriesName, cntx.FirstYear, DefaultPolicy) _
                                     .ToDictionary(Function(s) s.Key, Function(s) If(s.Value, estimator(s.Key)))

            End If


            ' Unlike FEMSHRLAB, values stay per country and are not population-weighted here.
            Return regionalized

        End Function

    End Class

End Module
