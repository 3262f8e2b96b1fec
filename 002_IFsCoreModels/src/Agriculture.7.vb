' Holds private per-key state for a partial aggregator class built on a default sum aggregator.
' The state includes paired AGM/AGX maps for meat and fish trade quantities and values, water
' maps, and four C-prefixed maps. It also has a Boolean processed flag and one nullable Single
' that sits outside the maps.
Imports System.Collections.Concurrent

Imports IFs.Core.Data
Imports IFs.Core.Models.Energy
Imports IFs.Core.Models.Utilities

Partial Public Module Agriculture
    Partial Class AGRIAggregator
        Inherits Commons.DefaultSumAggregator

        ''' <summary>
        ''' Each map goes from a string key to a nullable Single, so a key can hold Nothing rather
        ''' than zero. The fish maps below repeat this four-way pattern.
        ''' </summary>
        Private Property AGMMeatQuantTrade As IDictionary(Of String, Single?)
        Private Property AGXMeatQuantTrade As IDictionary(Of String, Single?)
        Private Property AGMMeatValueTrade As IDictionary(Of String, Single?)
        Private Property AGXMeatValueTrade As IDictionary(Of String, Single?)

        Private Property AGMFishQuantTrade As IDictionary(Of String, Single?)
        Private Property AGXFishQuantTrade As IDictionary(Of String, Single?)
        Private Property AGMFishValueTrade As IDictionary(Of String, Single?)
        Private Property AGXFishValueTrade As IDictionary(Of String, Single?)

        Private Property CWATRES As IDictionary(Of String, Single?)
        Private Property CWATUSEPC As IDictionary(Of String, Single?)

        Private Property CAGPGR As IDictionary(Of String, Single?)
        Private Property CIALK As IDictionary(Of String, Single?)
        Private Property CTGRLD As IDictionary(Of String, Single?)
        Private Property CTGRYL As IDictionary(Of String, Single?)

        Private Property processed As Boolean
        Private Property slr As Single? 'This is a shared variable in aggregation. It does not need to be processed multiple times.
    End Class
End Module
