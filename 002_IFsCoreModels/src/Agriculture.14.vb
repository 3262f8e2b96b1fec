Imports IFs.Data
Imports System.Runtime.CompilerServices
Imports Microsoft.EntityFrameworkCore
Imports NLog
Partial Public Module Agriculture
    Partial Public Class AGRIAggregator
        Inherits Commons.DefaultSumAggregator
    End Class
End Module
