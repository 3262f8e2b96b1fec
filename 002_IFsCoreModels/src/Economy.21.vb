' Declares part of the state of EconomicAggregator, a class that extends
' GdpWeightedAverageAggregator, as private auto-implemented properties rather than methods. Most
' of the properties map a string key to one nullable Single. A few map a string key to an array of
' nullable Singles, one maps an integer key to such an array, one maps strings to strings, and two
' are Boolean flags. Because both the class and its enclosing module are declared Partial, every
' other part of EconomicAggregator can read and replace these properties directly.
Imports System.Collections.Generic
Imports IFs.Core.Models.Commons
Imports IFs.Data

Partial Public Module Economy

    Partial Public Class EconomicAggregator : Inherits GdpWeightedAverageAggregator
        ''' <summary>
        ''' Each dictionary property starts as Nothing because it has no initializer, so indexing it
        ''' before a dictionary is assigned throws NullReferenceException; typing it as IDictionary
        ''' lets any implementation be assigned.
        ''' </summary>
        Private Property CXWBLOANS As IDictionary(Of String, Single?)
        Private Property CGDPAdj As IDictionary(Of String, Single?) 'CGDP adjusted for growth restriction
        Private Property CXIMFCREDIT As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Values are Single?, so a key can hold Nothing, which is distinct both from a missing key
        ''' and from zero; Visual Basic's lifted arithmetic carries Nothing through, so 2.5 +
        ''' Nothing gives Nothing rather than 2.5.
        ''' </summary>
        Private Property CXWBSUBF As IDictionary(Of String, Single?)
        Private Property CXIMFSUBF As IDictionary(Of String, Single?)
        Private Property CXFIRMDEBT As IDictionary(Of String, Single?)
        Private Property CXDEBTACC As IDictionary(Of String, Single?)
        Private Property CXDEBTRPA As IDictionary(Of String, Single?)
        Private Property CXGOVTDEBT As IDictionary(Of String, Single?)
        Private Property CXGOVTDEBTB As IDictionary(Of String, Single?)
        Private Property CXNFA As IDictionary(Of String, Single?)
        Private Property CXNIIP As IDictionary(Of String, Single?)
        'Autonomous Aid
        Private Property CAIDDON As IDictionary(Of String, Single?)
        Private Property CAIDSHARE As IDictionary(Of String, Single?)
        Private Property CGovDebt As IDictionary(Of String, Single?)
        Private Property CGOVTDEBTD As IDictionary(Of String, Single?)
        Private Property CXRESERVES As IDictionary(Of String, Single?)
        Private Property CXFDISTOCK As IDictionary(Of String, Single?)
        Private Property CXFDISTOUT As IDictionary(Of String, Single?)
        Private Property CXPORTFOLIO As IDictionary(Of String, Single?)
        Private Property CXPORTSTOUT As IDictionary(Of String, Single?)
        Private Property CXFDIFIN As IDictionary(Of String, Single?)
        Private Property CXFDIFOUT As IDictionary(Of String, Single?)
        Private Property CXPORTFIN As IDictionary(Of String, Single?)
        Private Property CXPORTFOUT As IDictionary(Of String, Single?)
        Private Property CXWBLNFIN As IDictionary(Of String, Single?)
        Private Property CXWBLNFOUT As IDictionary(Of String, Single?)
        Private Property CXIMFCRFIN As IDictionary(Of String, Single?)
        Private Property CXIMFCRFOUT As IDictionary(Of String, Single?)
        Private Property CXWORKREMIT As IDictionary(Of String, Single?)
        Private Property CCURACTDATATOP As IDictionary(Of String, Single?)
        Private Property CCURACTDATABOTTOM As IDictionary(Of String, Single?)
        Private Property CCURACTNETPRI As IDictionary(Of String, Single?)
        Private Property CCURACTNETSEC As IDictionary(Of String, Single?)
        Private Property CXWORKREMITIN As IDictionary(Of String, Single?)
        Private Property CXWORKREMITOUT As IDictionary(Of String, Single?)
        Private Property CPOPFOREIGN As IDictionary(Of String, Single?)
        Private Property CGDPPC As IDictionary(Of String, Single?)
        Private Property CXFinUnexp As IDictionary(Of String, Single?)
        Private Property CHHTaxRUnskilled As IDictionary(Of String, Single?)
        Private Property CHHTaxRSkilled As IDictionary(Of String, Single?)
        Private Property GDPGRBal As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Unlike the scalar tables above, each key here maps to an array whose elements are each
        ''' nullable, so an entry can be a Nothing array or an array with individual Nothing slots.
        ''' </summary>
        Private Property CGDPR As IDictionary(Of String, Single?())
        ''' <summary>
        ''' This is the only table keyed by Integer rather than String, so its keys cannot be used
        ''' directly against the string-keyed tables without converting them.
        ''' </summary>
        Private Property GDPRYEXT As IDictionary(Of Integer, Single?())
        Private Property CIGDPR As IDictionary(Of String, Single?)
        Private Property CCBR As IDictionary(Of String, Single?)
        Private Property CCDR As IDictionary(Of String, Single?)
        Private Property CINTR As IDictionary(Of String, Single?)
        Private Property CGINIDOM As IDictionary(Of String, Single?)
        Private Property CINCOMELT1 As IDictionary(Of String, Single?)
        Private Property CINCOMELT2 As IDictionary(Of String, Single?)
        Private Property CINCOMELT19 As IDictionary(Of String, Single?)
        Private Property CINCOMELT31 As IDictionary(Of String, Single?)
        Private Property CPOVGAP As IDictionary(Of String, Single?)
        Private Property CPOVGAP32 As IDictionary(Of String, Single?)
        Private Property CPOVGAP55 As IDictionary(Of String, Single?)
        'Income Inequality Indicators
        Private Property CINCOMELT215 As IDictionary(Of String, Single?)
        Private Property CINCOMELT365 As IDictionary(Of String, Single?)
        Private Property CINCOMELT685 As IDictionary(Of String, Single?)
        Private Property CPOVGAP365 As IDictionary(Of String, Single?)
        Private Property CPOVGAP685 As IDictionary(Of String, Single?)

        ''' <summary>
        ''' These eight tables share the array-per-key shape of CGDPR; with a standard Dictionary,
        ''' reading a key that was never added throws KeyNotFoundException, so TryGetValue or
        ''' ContainsKey is the way to check whether a key is absent.
        ''' </summary>
        Private Property CCS As IDictionary(Of String, Single?())
        Private Property CGS As IDictionary(Of String, Single?())
        Private Property CINVS As IDictionary(Of String, Single?())
        Private Property CMS As IDictionary(Of String, Single?())
        Private Property CXS As IDictionary(Of String, Single?())
        Private Property CPFD As IDictionary(Of String, Single?())
        Private Property CZS As IDictionary(Of String, Single?())
        Private Property CVADD As IDictionary(Of String, Single?())

        Private Property CCGDP As IDictionary(Of String, Single?)
        ''' <summary>
        ''' This is the only table whose values are text rather than numbers, so a lookup returns a
        ''' String, or Nothing where an entry stores Nothing.
        ''' </summary>
        Private Property FIPSCodes As IDictionary(Of String, String)

        'Infrastructure Capital Costs
        Private Property cINFRAROADPAVEDCOST As IDictionary(Of String, Single?)
        Private Property cINFRAROADUNPAVEDCOST As IDictionary(Of String, Single?)
        Private Property cINFRAELECGENCOST As IDictionary(Of String, Single?)
        Private Property cSANITATIONCOST As IDictionary(Of String, Single?)
        Private Property cWATSAFECOST As IDictionary(Of String, Single?)
        Private Property cINFRATELECOST As IDictionary(Of String, Single?)
        Private Property cICTMOBILCOST As IDictionary(Of String, Single?)
        Private Property cICTBROADCOST As IDictionary(Of String, Single?)
        Private Property cICTBROADMOBILCOST As IDictionary(Of String, Single?)
        Private Property cLANDIRCOST As IDictionary(Of String, Single?)
        Private Property cWATWASTETREATCOST As IDictionary(Of String, Single?)
        Private Property cSANITATIONIMPCOST As IDictionary(Of String, Single?)
        Private Property cWATSAFEIMPCOST As IDictionary(Of String, Single?)
        Private Property cINFRAELECACCRURALCOST As IDictionary(Of String, Single?)
        Private Property cINFRAELECACCURBANCOST As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Shares the one-Single?-per-key shape of the cost tables above it, so the same null
        ''' handling applies to its values.
        ''' </summary>
        Private Property CCostChangeRatio As IDictionary(Of String, Single?)

        Private Property CLABINFORMSHREXT As IDictionary(Of String, Single?)

        ''' <summary>
        ''' Both Boolean auto-properties start as False, so until some code sets them each flag
        ''' reads as off.
        ''' </summary>
        Private Property bDyadic As Boolean
        Private Property processed As Boolean
    End Class
End Module
