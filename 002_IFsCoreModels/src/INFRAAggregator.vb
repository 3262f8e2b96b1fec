' Declares the private working state of INFRAAggregator, a partial class nested in the
' Infrastructure module and derived from DefaultSumAggregator. All of it is auto-implemented
' properties that hold string-keyed tables of nullable single-precision values, grouped into
' region blocks, with no logic of their own. Four shapes appear: a plain dictionary, a
' one-dimensional array of dictionaries, a two-dimensional array of dictionaries, and a dictionary
' whose values are arrays of Single?. No property has an initializer, so each starts as Nothing
' and must be assigned before any of its members is read.
Imports System.Drawing
Imports System.Linq.Expressions
Imports IFs.Core.Models.Commons
Imports IFs.Data

Partial Public Module Infrastructure
	Partial Public Class INFRAAggregator
		Inherits DefaultSumAggregator
#Region "Variables"

		#Region "Services"

			#Region "Water and Sanitation"
		''' <summary>
		''' Each plain dictionary maps a string key to a Single?, so a key stored with Nothing
		''' differs both from an absent key and from a stored zero. Nullable arithmetic in Visual
		''' Basic carries Nothing through instead of treating it as zero, so a missing value
		''' silently turns a whole sum into Nothing unless it is checked first.
		''' </summary>
		Private Property CGDPPCPGR As IDictionary(Of String, Single?)
		Private Property CGDPPCPBase As IDictionary(Of String, Single?)

		''' <summary>
		''' Visual Basic identifiers are case-insensitive, so the lowercase c prefix here and
		''' elsewhere is only spelling. A new property whose name matches an existing one apart from
		''' case would clash with it.
		''' </summary>
		Private Property cPOPGR As IDictionary(Of String, Single?)
		Private Property CPOPBase As IDictionary(Of String, Single?)

		Private Property CHHSizeGR As IDictionary(Of String, Single?)
		Private Property CINCOMELT1 As IDictionary(Of String, Single?)
		Private Property CGovEffect As IDictionary(Of String, Single?)
		Private Property CGovRegQual As IDictionary(Of String, Single?)

		Private Property CSANITATION1 As IDictionary(Of String, Single?)
		Private Property CSANITATION2 As IDictionary(Of String, Single?)
		Private Property CSANITATION3 As IDictionary(Of String, Single?)

		''' <summary>
		''' This is a two-dimensional array of dictionaries. Assigning the property gives the array
		''' its bounds but leaves every cell Nothing, so each cell that is read must get its own
		''' dictionary first or the lookup throws.
		''' </summary>
		Private Property CSANITHH As IDictionary(Of String, Single?)(,)
		Private Property CWATERHH As IDictionary(Of String, Single?)(,)

		Private Property CPOPRURAL As IDictionary(Of String, Single?)
		Private Property QPoverty As IDictionary(Of String, Single?)
		Private Property CWATERHHCOSTLOWER As IDictionary(Of String, Single?)(,)
		Private Property CWATERHHCOSTHIGHER As IDictionary(Of String, Single?)(,)
		Private Property CSANITHHCOSTLOWER As IDictionary(Of String, Single?)(,)
		Private Property CSANITHHCOSTHIGHER As IDictionary(Of String, Single?)(,)

		Private Property CWaterHHAnnGr As IDictionary(Of String, Single?)(,)
		Private Property CWaterHHAnnChg As IDictionary(Of String, Single?)(,)
		Private Property CSanitHHAnnGr As IDictionary(Of String, Single?)(,)
		Private Property CSanitHHAnnChg As IDictionary(Of String, Single?)(,)
		Private Property cWATERHHINVESTCAP As IDictionary(Of String, Single?)(,)
		Private Property cWATERHHINVESTMAINT As IDictionary(Of String, Single?)(,)
		Private Property cSANITHHINVESTCAP As IDictionary(Of String, Single?)(,)
		Private Property cSANITHHINVESTMAINT As IDictionary(Of String, Single?)(,)
		Private Property CWaterHHAnnGrUse As IDictionary(Of String, Single?)(,)
		Private Property CSanitHHAnnGrUse As IDictionary(Of String, Single?)(,)

		''' <summary>
		''' These are one-dimensional arrays of dictionaries. CWaterHHAnnGrALB shares its stem with
		''' the two-dimensional CWaterHHAnnGr but differs in rank, so their indices do not line up
		''' one to one.
		''' </summary>
		Private Property CWaterHHAnnGrALB As IDictionary(Of String, Single?)()
		Private Property CSanitHHAnnGrALB As IDictionary(Of String, Single?)()
		Private Property CWaterHHAnnGrPiped As IDictionary(Of String, Single?)()
		Private Property WaterHHGR As IDictionary(Of String, Single?)(,)
		Private Property SanitHHGR As IDictionary(Of String, Single?)(,)
		Private Property CSanitSafeHH As IDictionary(Of String, Single?)(,)
		Private Property CWaterSafeHH As IDictionary(Of String, Single?)(,)
		Private Property CWaterPipedHH As IDictionary(Of String, Single?)()
		Private Property CWaterAtLeastBasicHH As IDictionary(Of String, Single?)()
		Private Property CSanitAtLeastBasicHH As IDictionary(Of String, Single?)()

		Private Property CSanitationGR1 As IDictionary(Of String, Single?)
		Private Property CSanitationGR2 As IDictionary(Of String, Single?)
		Private Property CSanitationGR3 As IDictionary(Of String, Single?)
		Private Property cSANITATIONCOST As IDictionary(Of String, Single?)
		Private Property cSANITATIONIMPCOST As IDictionary(Of String, Single?)

		''' <summary>
		''' The nesting is inverted here: a single dictionary whose values are Single? arrays. One
		''' lookup returns a whole row, and that row's length is whatever array was stored under the
		''' key rather than a fixed size.
		''' </summary>
		Private Property cINFRAINVESTNEW As IDictionary(Of String, Single?())
		Private Property cINFRAINVESTMAINT As IDictionary(Of String, Single?())

		Private Property CWATWASTE As IDictionary(Of String, Single?)
		Private Property CWATWASTETREAT As IDictionary(Of String, Single?)

		Private Property CWATWASTEGR As IDictionary(Of String, Single?)
		Private Property CWATWASTETREATGR As IDictionary(Of String, Single?)
		Private Property cWATWASTETREATCOST As IDictionary(Of String, Single?)

		Private Property CWATSAFE1 As IDictionary(Of String, Single?)
		Private Property CWATSAFE2 As IDictionary(Of String, Single?)
		Private Property CWATSAFE3 As IDictionary(Of String, Single?)
		Private Property CWatSafeGR1 As IDictionary(Of String, Single?)
		Private Property CWatSafeGR2 As IDictionary(Of String, Single?)
		Private Property CWatSafeGR3 As IDictionary(Of String, Single?)
		Private Property cWATSAFECOST As IDictionary(Of String, Single?)
		Private Property cWATSAFEIMPCOST As IDictionary(Of String, Single?)

		Private Property CWATERFILTERED1 As IDictionary(Of String, Single?)
		Private Property CWATERFILTERED2 As IDictionary(Of String, Single?)
		Private Property CWATERFILTERED3 As IDictionary(Of String, Single?)
#End Region

#Region "Electricity"
		''' <summary>
		''' Single keeps about seven significant digits, so small increments added to large totals
		''' can vanish. For example, 16,777,216 plus 1 stays 16,777,216 in Single, which matters
		''' wherever these values are accumulated.
		''' </summary>
		Private Property CInfraElecGenCapGR As IDictionary(Of String, Single?)
		Private Property CInfraElecGenCap As IDictionary(Of String, Single?)
		Private Property CInfraElecGenCapGRAbs As IDictionary(Of String, Single?)
		Private Property cINFRAELECGENCOST As IDictionary(Of String, Single?)

		Private Property CInfraElecAccTotal As IDictionary(Of String, Single?)
		Private Property CInfraElecAccTotalGR As IDictionary(Of String, Single?)
		Private Property CInfraElecAccTotalGRAbs As IDictionary(Of String, Single?)
		Private Property CInfraElecAccUrban As IDictionary(Of String, Single?)
		Private Property CInfraElecAccRural As IDictionary(Of String, Single?)
		Private Property cINFRAELECACCRURALCOST As IDictionary(Of String, Single?)
		Private Property cINFRAELECACCURBANCOST As IDictionary(Of String, Single?)

		Private Property CInfraElec As IDictionary(Of String, Single?)
		Private Property CEnDemSH As IDictionary(Of String, Single?)
		Private Property CEnElecShrEnDem As IDictionary(Of String, Single?)
		Private Property CEnElecShrEnDemGR As IDictionary(Of String, Single?)
		Private Property CINFRAELECTRANLOSS As IDictionary(Of String, Single?)
		Private Property cInfraElecTranLossGR As IDictionary(Of String, Single?)
		Private Property CInfraElecProd As IDictionary(Of String, Single?)
		Private Property CENSOLFUEL As IDictionary(Of String, Single?)
#End Region

#Region "Roads"
		''' <summary>
		''' These two road tables follow the same pattern as the rest: plain dictionaries with no
		''' initializer, distinct from each other only by name.
		''' </summary>
		Private Property CRoadDensGR As IDictionary(Of String, Single?)
		Private Property CRoadDens As IDictionary(Of String, Single?)

		Private Property cRoadPavedPcntGR As IDictionary(Of String, Single?)
		Private Property cInfraRoadPavedPcnt As IDictionary(Of String, Single?)
		Private Property cINFRAROADPAVEDCOST As IDictionary(Of String, Single?)
		Private Property cINFRAROADUNPAVEDCOST As IDictionary(Of String, Single?)

		Private Property CRoadRAI As IDictionary(Of String, Single?)
#End Region

#Region "Land Improvement"
		''' <summary>
		''' The land improvement group has four plain dictionaries and no array-shaped tables,
		''' unlike the water and sanitation group.
		''' </summary>
		Private Property CLandIRAreaSat As IDictionary(Of String, Single?)
		Private Property CLandIrAreaEquip As IDictionary(Of String, Single?)
		Private Property CLandIrAreaEquipGR As IDictionary(Of String, Single?)
		Private Property cLANDIRCOST As IDictionary(Of String, Single?)
#End Region

#Region "Telecom"
		Private Property CTeleDens As IDictionary(Of String, Single?)
		Private Property CTeleDensGR As IDictionary(Of String, Single?)
		Private Property cINFRATELECOST As IDictionary(Of String, Single?)
#End Region
#End Region

#Region "Complex Infrastructure"
		''' <summary>
		''' CSpend sits in its own block outside the service groups, but it has the same plain
		''' string-keyed shape.
		''' </summary>
		Private Property CSpend As IDictionary(Of String, Single?)

		Private Property CMobil As IDictionary(Of String, Single?)
		Private Property CMobilGR As IDictionary(Of String, Single?)

		''' <summary>
		''' CBroadband has no partner property with the same stem, unlike CMobil and CMobilGR just
		''' above it.
		''' </summary>
		Private Property CBroadband As IDictionary(Of String, Single?)
#End Region
#End Region
	End Class
End Module
