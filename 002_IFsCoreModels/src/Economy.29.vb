' Prepares the economic aggregator's infrastructure and service cost inputs by pulling fifteen
' string-keyed tables of nullable singles from a rebuild context. It then gives the cost change
' ratios a fresh empty table and clears the processed flag, so a rebuild starts without earlier
' results.
Option Strict On
Imports IFs.Data

Partial Public Module Economy

    Partial Public Class EconomicAggregator
        Inherits Commons.GdpWeightedAverageAggregator

        ''' <summary>
        ''' Each field is fetched under its own name through NameOf, so renaming a field also
        ''' changes the key requested from the context.
        ''' </summary>
        Public Sub NewGovConAdjAggregator(cntx As IRebuildFacade)
            cINFRAROADPAVEDCOST = cntx.Fetch(Of IDictionary(Of String, Single?))(NameOf(cINFRAROADPAVEDCOST))
            cINFRAROADUNPAVEDCOST = cntx.Fetch(Of IDictionary(Of String, Single?))(NameOf(cINFRAROADUNPAVEDCOST))
            cINFRAELECGENCOST = cntx.Fetch(Of IDictionary(Of String, Single?))(NameOf(cINFRAELECGENCOST))
            cSANITATIONCOST = cntx.Fetch(Of IDictionary(Of String, Single?))(NameOf(cSANITATIONCOST))
            cWATSAFECOST = cntx.Fetch(Of IDictionary(Of String, Single?))(NameOf(cWATSAFECOST))
            cINFRATELECOST = cntx.Fetch(Of IDictionary(Of String, Single?))(NameOf(cINFRATELECOST))
            cICTMOBILCOST = cntx.Fetch(Of IDictionary(Of String, Single?))(NameOf(cICTMOBILCOST))
            cICTBROADCOST = cntx.Fetch(Of IDictionary(Of String, Single?))(NameOf(cICTBROADCOST))
            cICTBROADMOBILCOST = cntx.Fetch(Of IDictionary(Of String, Single?))(NameOf(cICTBROADMOBILCOST))
            cLANDIRCOST = cntx.Fetch(Of IDictionary(Of String, Single?))(NameOf(cLANDIRCOST))
            cWATWASTETREATCOST = cntx.Fetch(Of IDictionary(Of String, Single?))(NameOf(cWATWASTETREATCOST))
            cSANITATIONIMPCOST = cntx.Fetch(Of IDictionary(Of String, Single?))(NameOf(cSANITATIONIMPCOST))
            cWATSAFEIMPCOST = cntx.Fetch(Of IDictionary(Of String, Single?))(NameOf(cWATSAFEIMPCOST))
            cINFRAELECACCRURALCOST = cntx.Fetch(Of IDictionary(Of String, Single?))(NameOf(cINFRAELECACCRURALCOST))
            cINFRAELECACCURBANCOST = cntx.Fetch(Of IDictionary(Of String, Single?))(NameOf(cINFRAELECACCURBANCOST))

            ' A new instance replaces any earlier dictionary, so ratios stored before this call
            ' are dropped rather than mixed with new ones.
            CCostChangeRatio = New Dictionary(Of String, Single?)
            ' Reset together with the ratio dictionary, so that state reads as unprocessed after
            ' every call.
            processedGovConAdj = False
        End Sub

    End Class

End Module
