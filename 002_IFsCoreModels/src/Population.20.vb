Imports IFs.Data
Imports IFs.Core.Models.Population.Commons

Partial Public Module Population

    Partial Public Class MARRIEDFEMSHRAggregator : Inherits PopWeightedAverageAggregator

        'group 1
        Private series1519 As IDictionary(Of String, Single?)


    End Class

End Module
