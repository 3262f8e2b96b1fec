Imports IFs.Data

Partial Public Module Agriculture
    Partial Public Class AGRIAggregator
        Inherits Commons.DefaultSumAggregator

    End Class


End Module
