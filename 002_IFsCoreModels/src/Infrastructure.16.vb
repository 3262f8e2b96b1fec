' Declares the private state of the INFRAAggregator partial class, nested in the Infrastructure
' module and inheriting Commons.DefaultSumAggregator. The state is a set of string-keyed
' dictionaries holding nullable single-precision values, either one value or an array of values
' per key, plus a processed flag. Being private, these members are reachable from code in any
' partial part of this class, but not from the base class or from outside.
Imports IFs.Data
Imports System.Collections.Generic
Imports IFs.Core.Utility

Partial Public Module Infrastructure
    Partial Public Class INFRAAggregator
        Inherits Commons.DefaultSumAggregator
        ''' <summary>
        ''' Auto-implemented properties start as Nothing, so each dictionary must be assigned before
        ''' it is read or filled. Using Single? lets an entry hold Nothing, which keeps a missing
        ''' value distinct from a real zero.
        ''' </summary>
        Private Property CBroadbandGR As IDictionary(Of String, Single?)
        Private Property CBroadMobil As IDictionary(Of String, Single?)
        Private Property CBroadMobilGR As IDictionary(Of String, Single?)
        Private Property CICTComputers As IDictionary(Of String, Single?)
        Private Property CICTINTNetHH As IDictionary(Of String, Single?)
        Private Property CICTIndex As IDictionary(Of String, Single?)
        Private Property cICTBROADCOST As IDictionary(Of String, Single?)
        Private Property cICTBROADMOBILCOST As IDictionary(Of String, Single?)
        Private Property cICTMOBILCOST As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Each key maps to an array of Single?, so both the array reference and each element
        ''' inside it can be Nothing independently.
        ''' </summary>
        Private Property CInfraIndTranComp As IDictionary(Of String, Single?())
        Private Property CInfraIndElecComp As IDictionary(Of String, Single?())
        Private Property CInfraIndWatSanComp As IDictionary(Of String, Single?())
        Private Property CLNCompPerPop As IDictionary(Of String, Single?())
        Private Property CInfraIndICTZComp As IDictionary(Of String, Single?())
        Private Property CInfraICTIndComp As IDictionary(Of String, Single?())
        ''' <summary>
        ''' The value type returns to a single Single? per key, as in the dictionaries declared
        ''' before the array-valued ones.
        ''' </summary>
        Private Property CINFRAINDICT As IDictionary(Of String, Single?)
        Private Property CINFRAINDICTZ As IDictionary(Of String, Single?)
        Private Property CINFRAINDTRAN As IDictionary(Of String, Single?)
        Private Property CINFRAINDELEC As IDictionary(Of String, Single?)
        Private Property CINFRAINDWATSAN As IDictionary(Of String, Single?)
        Private Property CINFRAINDTRAD As IDictionary(Of String, Single?)
        Private Property CGDPPCP As IDictionary(Of String, Single?)
        Private Property CGDPPC As IDictionary(Of String, Single?)
        Private Property CPOP As IDictionary(Of String, Single?)
        Private Property CHHSIZE As IDictionary(Of String, Single?)
        Private Property CLandArea As IDictionary(Of String, Single?)
        Private Property CPOPURBAN As IDictionary(Of String, Single?)
        Private Property CEDYRSAGE25T As IDictionary(Of String, Single?)
        Private Property ENPOIL As IDictionary(Of String, Single?)
        Private Property ENPGAS As IDictionary(Of String, Single?)
        Private Property ENPCOAL As IDictionary(Of String, Single?)
        Private Property ENPHyd As IDictionary(Of String, Single?)
        Private Property ENPOthRen As IDictionary(Of String, Single?)
        Private Property LDCrop As IDictionary(Of String, Single?)
        Private Property CLIT As IDictionary(Of String, Single?)
        Private Property CEDSECENRGT As IDictionary(Of String, Single?)
        Private Property CEDTERENRGT As IDictionary(Of String, Single?)
        Private Property CGDP As IDictionary(Of String, Single?)
        Private Property CEDYRSAGE25TGR As IDictionary(Of String, Single?)
        Private Property CPOPURBGR As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Starts as False, the default value of a Boolean field, until some code of this class
        ''' sets it.
        ''' </summary>
        Private Property processed As Boolean
    End Class
End Module
