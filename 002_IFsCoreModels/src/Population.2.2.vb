Imports IFs.Data

Partial Public Module Population

    Partial Public Class AGEOFMARRIAGEAggregator : Inherits Commons.PopWeightedAverageAggregator

    End Class

End Module
