' Adds private state to the ValDatAggregator partial class, a DefaultSumAggregator: string-keyed
' tables of nullable Single values and a Boolean flag.
Imports System.Data.Common
Imports System.ComponentModel.DataAnnotations.Schema
Imports Microsoft.EntityFrameworkCore
Imports NLog

Imports IFs.Data

Imports commons = IFs.Core.Models.Commons

Partial Public Module ValuesData

    Partial Public Class ValDatAggregator : Inherits commons.DefaultSumAggregator

        ''' <summary>
        ''' In each table, a key can map to Nothing, which is not the same as the key being absent.
        ''' </summary>
        Private Property CCulPredictedTS As IDictionary(Of String, Single?)

        Private Property ComSurvSELd As IDictionary(Of String, Single?)
        Private Property ComCulSurvSELd As IDictionary(Of String, Single?)

        Private Property ComTradSRatLd As IDictionary(Of String, Single?)
        Private Property ComCulTradSRatLd As IDictionary(Of String, Single?)

        ''' <summary>
        ''' Starts as False, the Boolean default.
        ''' </summary>
        Private Property processed As Boolean

    End Class

End Module
