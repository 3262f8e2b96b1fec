' Adds five private dictionaries, each mapping a String key to a nullable Single, to the partial
' SocPolAggregator class, which derives from DefaultSumAggregator.
Imports IFs.Data
Imports IFs.Core.Commons

Partial Public Module SocioPol
    Partial Public Class SocPolAggregator
        Inherits DefaultSumAggregator

        ''' <summary>
        ''' Because values are Single?, a key can be present while holding no number.
        ''' </summary>
        Private Property CGDPPCP As IDictionary(Of String, Single?)
        Private Property CGINIDOM As IDictionary(Of String, Single?)
        Private Property CPOP As IDictionary(Of String, Single?)
        Private Property CPOPURBAN As IDictionary(Of String, Single?)
        Private Property CGDP As IDictionary(Of String, Single?)

    End Class

End Module
