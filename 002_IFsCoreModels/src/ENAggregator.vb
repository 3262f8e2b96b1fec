Imports IFs.Data
Imports IFs.Impl.Model.Col
Imports System.Linq.Expressions
Imports IFs.Graph
Imports IFs.DB

Partial Public Module Energy

    Partial Public Class ENAggregator
        Inherits Commons.DefaultSumAggregator
    End Class

End Module
