' Declares private state for the part of the ENAggregator class shown here, a partial class that
' extends DefaultSumAggregator, as dictionaries of nullable Single values keyed by String or
' Integer plus one Boolean flag.
Imports System.Math
Imports IFs.Data
Imports IFs.Core.Commons

Partial Public Module Energy

    Partial Public Class ENAggregator
        Inherits DefaultSumAggregator

        ''' <summary>
        ''' Each value type is Single?, so a key can be present while its value is Nothing, which
        ''' differs from the key being absent.
        ''' </summary>
        Private Property cachedENPRRRen As IDictionary(Of String, Single?)
        Private Property cachedENPRROil As IDictionary(Of String, Single?)
        Private Property cachedENPRRGas As IDictionary(Of String, Single?)
        Private Property cachedENPRRHyd As IDictionary(Of String, Single?)
        Private Property cachedENPRRCoal As IDictionary(Of String, Single?)
        Private Property cachedENPRRNuc As IDictionary(Of String, Single?)
        Private Property cachedRESOROIL As IDictionary(Of String, Single?)
        Private Property cachedRESOROILUN As IDictionary(Of String, Single?)
        Private Property cachedRESORGAS As IDictionary(Of String, Single?)
        Private Property cachedRESORGASUN As IDictionary(Of String, Single?)
        Private Property cachedRESORCOAL As IDictionary(Of String, Single?)

        ''' <summary>
        ''' These use the same String-keyed, nullable-Single shape as the dictionaries above.
        ''' </summary>
        Private Property ResorRenew As IDictionary(Of String, Single?)
        Private Property CENPOILMAX As IDictionary(Of String, Single?)
        Private Property CENPGASMAX As IDictionary(Of String, Single?)
        Private Property CENPCOALMAX As IDictionary(Of String, Single?)
        Private Property CENRESUNCE As IDictionary(Of String, Single?)

        ''' <summary>
        ''' These are keyed by Integer instead of String.
        ''' </summary>
        Private Property QEHold As IDictionary(Of Integer, Single?)
        Private Property rdm_Oil As IDictionary(Of Integer, Single?)
        Private Property rdm_Gas As IDictionary(Of Integer, Single?)
        Private Property rdm_Coal As IDictionary(Of Integer, Single?)
        Private Property rdm_Hyd As IDictionary(Of Integer, Single?)

        ''' <summary>
        ''' As a Boolean it starts as False until code assigns it.
        ''' </summary>
        Private Property processed As Boolean

    End Class

End Module
