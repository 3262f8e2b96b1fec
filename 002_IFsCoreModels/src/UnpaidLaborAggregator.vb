Imports IFs.Core.Models.Commons

Partial Public Module Population
	Partial Public Class UnpaidLaborAggregator
        Inherits PopWeightedAverageAggregator

	End Class
End Module
