' Holds the private working state of a water aggregator built on the default sum aggregator. The
' state is a processed flag, many string-keyed series of nullable single-precision values, and a
' few plain single-precision scalars. These are private members, so only code inside this class
' can read or change them.
Imports System.Data.Common
Imports System.Reflection
Imports IFs.Core.Components
Imports Microsoft.EntityFrameworkCore

Partial Public Module Water

    Partial Public Class WATAggregator
        Inherits Commons.DefaultSumAggregator
        ''' <summary>
        ''' A Boolean auto-property starts as False until code assigns it.
        ''' </summary>
        Private Property processed As Boolean
        ''' <summary>
        ''' Each series maps a string key to a Single?. A key can therefore be present with Nothing
        ''' as its value, which is not the same as the key being absent, and lookups must handle
        ''' both cases. The dictionary itself is Nothing until assigned, so reading it first throws
        ''' a NullReferenceException.
        ''' </summary>
        Private Property GDPPCP As IDictionary(Of String, Single?)
        Private Property weightSeries As IDictionary(Of String, Single?)
        Private Property POPURBAN As IDictionary(Of String, Single?)
        Private Property LandIrAreaEquip As IDictionary(Of String, Single?)
        Private Property ValAddManu As IDictionary(Of String, Single?)
        Private Property LANDAREA As IDictionary(Of String, Single?)
        Private Property CWatWithdTotalSector As IDictionary(Of String, Single?)
        Private Property CWatWithdMun As IDictionary(Of String, Single?)
        Private Property CWatWithdInd As IDictionary(Of String, Single?)
        Private Property CWatWithdAg As IDictionary(Of String, Single?)
        Private Property CLANDIRAREAACTUAL As IDictionary(Of String, Single?)
        Private Property CWaterWithdrawalSurfaceGR As IDictionary(Of String, Single?)
        Private Property CWaterWithdrawalGroundGR As IDictionary(Of String, Single?)
        Private Property CWaterWithdrawalFossilGroundGR As IDictionary(Of String, Single?)
        Private Property CWatResTotalRenewSurface As IDictionary(Of String, Single?)
        Private Property CWatResTotalRenewGround As IDictionary(Of String, Single?)
        Private Property CWatResExploitRenewSurface As IDictionary(Of String, Single?)
        Private Property CWatResExploitRenewGround As IDictionary(Of String, Single?)
        Private Property CWatWithDSurface As IDictionary(Of String, Single?)
        Private Property CWatWithDGround As IDictionary(Of String, Single?)
        Private Property CWatWithDTotalSources As IDictionary(Of String, Single?)
        Private Property CWatWithDFossilGround As IDictionary(Of String, Single?)
        Private Property CWATERRESFOSSIL As IDictionary(Of String, Single?)
        Private Property CWaterResGroundAfrica As IDictionary(Of String, Single?)
        Private Property CWastewaterProduced As IDictionary(Of String, Single?)
        Private Property CWastewaterTreated As IDictionary(Of String, Single?)
        Private Property CWastewaterTreatedReused As IDictionary(Of String, Single?)
        Private Property CWaterResTotalExploit As IDictionary(Of String, Single?)
        Private Property CWaterResTotalRenew As IDictionary(Of String, Single?)
        Private Property Overlap As IDictionary(Of String, Single?)
        Private Property CWATERDESALINATED As IDictionary(Of String, Single?)
        Private Property CWATSAFE As IDictionary(Of String, Single?)
        Private Property CWaterResTotalSurfaceGround As IDictionary(Of String, Single?)
        Private Property CTreatedPortionProduced As IDictionary(Of String, Single?)
        Private Property CWATERTOTALSUPPLY As IDictionary(Of String, Single?)
        Private Property URBANPERCENT As IDictionary(Of String, Single?)
        ''' <summary>
        ''' This plain Single defaults to 0 rather than Nothing, so an unset total cannot be told
        ''' apart from a real zero.
        ''' </summary>
        Private Property WatTotalDemand As Single
        Private Property CGDPPCP1k As IDictionary(Of String, Single?)
        Private Property Prediction As Single
        Private Property SurfacePlusGround As Single
        ''' <summary>
        ''' This is a per-key series and is separate from the scalar WatTotalDemand above, even
        ''' though their names are close.
        ''' </summary>
        Private Property TotalDemand As IDictionary(Of String, Single?)
        ''' <summary>
        ''' This scalar is separate from the keyed CWATERTOTALSUPPLY series and, like the other
        ''' plain Singles here, starts at 0.
        ''' </summary>
        Private Property totalsupply As Single
        Private Property adjustmentfactor As Single
    End Class
End Module
