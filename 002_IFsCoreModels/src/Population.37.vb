' Declares two aggregator classes inside the Population module. HHSIZEAggregator adds nothing to
' the population-weighted average aggregator it inherits. POPURBANAggregator extends the default
' sum aggregator with private per-instance storage: string-keyed dictionaries of nullable Single
' values, one integer-keyed dictionary, a Boolean flag and four dictionary fields.
Partial Public Module Population

  Partial Public Class HHSIZEAggregator : Inherits Commons.PopWeightedAverageAggregator

  End Class

  Partial Public Class POPURBANAggregator : Inherits Commons.DefaultSumAggregator

#Region "CPOP"
    ''' <summary>
    ''' Values are Single?, so a key can hold no number, which differs from the key being absent.
    ''' </summary>
    Private Property CPOP As IDictionary(Of String, Single?)
#End Region

#Region "CCBR"
    Private Property CCBR As IDictionary(Of String, Single?)
#End Region

#Region "CCDR"
    Private Property CCDR As IDictionary(Of String, Single?)
#End Region

#Region "CPOPURBAN"
    Private Property CPOPURBAN As IDictionary(Of String, Single?)
#End Region

#Region "CPOPURBGR"
    Private Property CPOPURBGR As IDictionary(Of String, Single?)
#End Region

#Region "CLAB"
    Private Property cachedLABPARRMALE As IDictionary(Of String, Single?)

    Private Property cachedLABPARRFEMALE As IDictionary(Of String, Single?)

    Private Property cachedLABPARRTOT As IDictionary(Of String, Single?)

    Private Property CLAB As IDictionary(Of String, Single?)
#End Region

#Region "WEIGHTSERIES"
    Private Property weightSeries As IDictionary(Of String, Single?)
#End Region

#Region "MIGRANTSTOCKS"
    Private Property cachedMIGRANTSTOCKS As IDictionary(Of String, Single?)
#End Region

#Region "MIGRATE"
    ''' <summary>
    ''' Keyed by Integer, unlike the String keys of the other dictionaries.
    ''' </summary>
    Private Property cachedMIGRATE As IDictionary(Of Integer, Single?)

    ''' <summary>
    ''' Starts as False until set.
    ''' </summary>
    Private Property processed As Boolean

    ''' <summary>
    ''' A plain field rather than a property, like the three below it; each is Nothing until
    ''' assigned.
    ''' </summary>
    Private CPOPFOREIGNIN As IDictionary(Of String, Single?)

    Private CPOPFOREIGNOUT As IDictionary(Of String, Single?)

    Private CMIGRANTSIN As IDictionary(Of String, Single?)

    Private CMIGRANTSOUT As IDictionary(Of String, Single?)
#End Region

  End Class

End Module
