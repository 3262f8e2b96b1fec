Imports ifs.core
Imports IFs.Data

Partial Public Module Population

    Partial Public Class TFRAggregator
        Inherits PopWeightedAverageAggregator

    End Class

    Partial Public Class LIFEXPAggregator
        Inherits PopWeightedAverageAggregator

    End Class

End Module
