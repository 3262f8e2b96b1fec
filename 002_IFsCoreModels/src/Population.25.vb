' Declares two population aggregators that inherit population-weighted averaging; the second also
' holds a private string-keyed weight table.
Imports IFs.Data

Partial Public Module Population
    Partial Public Class FoodInsecurityAggregator
        Inherits Commons.PopWeightedAverageAggregator
    End Class

    Partial Public Class CONTRUSEAggregator
        Inherits Commons.PopWeightedAverageAggregator

        ''' <summary>
        ''' Values are nullable, so a key can be present with no weight.
        ''' </summary>
        Private Property weightSeries As IDictionary(Of String, Single?)
    End Class
End Module
