Imports System.Runtime.CompilerServices
Imports IFs.Data

Partial Public Module Population

  Partial Public Class CONTRUSEAggregator : Inherits PopWeightedAverageAggregator

    ''' <summary>
    ''' This is an application of the PopWeightedAverage functionality. We effectively replicate the passed
    ''' in series to the aggregated regions, and apply the population weighting to all levels.
    ''' </summary>
    Public Overrides Function Normalize(seriesName As String, cntx As IRebuildFacade) As IDictionary(Of String, Single?)

      ' Here, the region uses the estimator of the region, as we typically do. This uses a weighted average across all regions.
      Dim f = cntx.GetEstimator(seriesName)

      ' NOTE: This shortcircuits the cache
      Dim s = cntx.GetSlice(seriesName, cntx.FirstYear, DefaultPolicy)

      ' We simply return the slice, ensuring that the value exists for all regions.
      Return s.ToDictionary(Function(c) c.Key, Function(c) (ApplyBounds(If(c.Value, f(c.Key)), 0, 100)))

    End Function

  End Class

  Partial Public Class HIVRatesAggregator : Inherits PopWeightedAverageAggregator

    ''' <summary>
    ''' We'll calcualte this once for the context and just store the answers away.
    ''' </summary>
    Private Property weightSeries As IDictionary(Of String, Single?)

    ''' <summary>
    ''' Like the other caches, values are Single?, so an entry may hold Nothing instead of a number,
    ''' and readers must allow for that.
    ''' </summary>
    Private Property cachedRate As IDictionary(Of String, Single?)

    ''' <summary>
    ''' Store away the cacheHIVINCR;
    ''' </summary>
    Private Property cachedHIVINCR As IDictionary(Of String, Single?)

    ''' <summary>
    ''' Each cache property is Nothing until it is assigned, so reading one before it is filled
    ''' gives no dictionary at all.
    ''' </summary>
    Private Property cachedPeakRate As IDictionary(Of String, Single?)

    Private Property cachedPeakYear As IDictionary(Of String, Single?)

    Private Property cachedAIDSDTHS As IDictionary(Of String, Single?)

    Private Property cachedCLNF As IDictionary(Of String, Single?)

    ''' <summary>
    ''' Starts as False on each new instance.
    ''' </summary>
    Private Property processed As Boolean

  End Class

End Module
