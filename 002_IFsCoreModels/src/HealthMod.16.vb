' Extends the partial HealthAggregator, a DefaultSumAggregator subclass, with private string-keyed
' maps of nullable Single values and two Boolean flags.
Imports Microsoft.EntityFrameworkCore
Imports NLog
Imports IFs.Data

Partial Public Module HealthMod
#Region "Health"
    Partial Public Class HealthAggregator
        Inherits Commons.DefaultSumAggregator

        ''' <summary>
        ''' Nullable entries can hold Nothing, which stays distinct from zero.
        ''' </summary>
        Private Property CHLHIVART As IDictionary(Of String, Single?)
        Private Property CHLCONDOMUSE As IDictionary(Of String, Single?)
        Private Property CHLSTUNTCHL As IDictionary(Of String, Single?)


        ''' <summary>
        ''' Both flags start False.
        ''' </summary>
        Private Property processed As Boolean
        Private Property dataloaded As Boolean


    End Class

#End Region
End Module
