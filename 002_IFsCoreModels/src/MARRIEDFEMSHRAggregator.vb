Imports IFs.Core.Models.Commons

Partial Public Module Population
	Partial Public Class MARRIEDFEMSHRAggregator
        Inherits PopWeightedAverageAggregator

	End Class
End Module
