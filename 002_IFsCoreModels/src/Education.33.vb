Imports IFs.Data

Partial Public Module Education

    Partial Public Class EDUAggregator
        Inherits Commons.DefaultSumAggregator

    End Class

End Module
