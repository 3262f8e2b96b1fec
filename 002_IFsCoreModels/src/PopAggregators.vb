' Declares two partial aggregator classes built on a population-weighted average base; one adds
' private string-keyed stores.
Imports System.Collections.Generic

Partial Public Module Population

Partial Public Class LABWAGESEXRATAggregator
    Inherits PopWeightedAverageAggregator

End Class

Partial Public Class HHSIZEAggregator
    Inherits PopWeightedAverageAggregator

    ''' <summary>
    ''' Values are nullable, so a key can be present with no number.
    ''' </summary>
    Private Property CPOP As IDictionary(Of String, Single?)
    Private Property CHHSIZE As IDictionary(Of String, Single?)

End Class 'HHSIZEAggregator

End Module
