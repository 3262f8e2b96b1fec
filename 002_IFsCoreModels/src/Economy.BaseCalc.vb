' Prepares an EconomicAggregator for a run by loading its working state from a rebuild context.
' InitVars first checks whether a dyadic data file is present. It then pulls named input series
' from the context and creates empty containers for the series the aggregator fills in. Next it
' derives the net foreign population for each region, and finally it clears the processed flag.
' The migration inputs are fetched only when the dyadic file is absent, so when it exists those
' fields keep whatever they held before this call.
Imports System.Diagnostics.CodeAnalysis
Imports BootDb_Context
Imports IFs
Imports IFs.Data
Imports Microsoft.EntityFrameworkCore
Imports Microsoft.VisualBasic.CompilerServices

Partial Public Module Economy

	Partial Public Class EconomicAggregator
		Inherits Commons.GdpWeightedAverageAggregator

	#Region "Constructor"

		''' <summary>
		''' The generic argument given to each Fetch sets the shape of the field it fills: most are
		''' Single? values keyed by a string, a few hold a Single? array per key, and the migration
		''' rates are keyed by Integer.
		''' </summary>
		Private Sub InitVars(ByVal cntx As IRebuildFacade)

			' The file name is appended straight onto DataFileDir with no separator added, so the
			' directory string must already end with one. The flag set here chooses whether the
			' migration block below runs.
			bDyadic = System.IO.File.Exists(cntx.DataFileDir + "IFsForDyadic.db")

			CGDPPCP = cntx.Fetch(Of IDictionary(Of String, Single?))("CGDPPCP")
			CPOP = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP")
			CGDPPCP2005 = cntx.Fetch(Of IDictionary(Of String, Single?))("CGDPPCP2005")
			CPOPURBAN = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOPURBAN")
			' The field name and the fetched name differ here: the data is stored under
			' "LABINFORMSHR", so a search for "CLABINFORMSHREXT" will not find where it comes
			' from.
			CLABINFORMSHREXT = cntx.Fetch(Of IDictionary(Of String, Single?))("LABINFORMSHR")

			' The crop, meat and fish trade values are loaded in import and export pairs, always
			' under names identical to their fields.
			AGMCropValueTrade = cntx.Fetch(Of IDictionary(Of String, Single?))("AGMCropValueTrade")
			AGXCropValueTrade = cntx.Fetch(Of IDictionary(Of String, Single?))("AGXCropValueTrade")

			AGMMeatValueTrade = cntx.Fetch(Of IDictionary(Of String, Single?))("AGMMeatValueTrade")
			AGXMeatValueTrade = cntx.Fetch(Of IDictionary(Of String, Single?))("AGXMeatValueTrade")
			AGMFishValueTrade = cntx.Fetch(Of IDictionary(Of String, Single?))("AGMFishValueTrade")
			AGXFishValueTrade = cntx.Fetch(Of IDictionary(Of String, Single?))("AGXFishValueTrade")
			AppConEn = cntx.Fetch(Of IDictionary(Of String, Single?))("AppConEn")
			CENX = cntx.Fetch(Of IDictionary(Of String, Single?))("CENX")
			CENM = cntx.Fetch(Of IDictionary(Of String, Single?))("CENM")

			' Per-carrier energy series, each loaded under the same name as its field.
			ENPOIL = cntx.Fetch(Of IDictionary(Of String, Single?))("ENPOIL")
			ENPGAS = cntx.Fetch(Of IDictionary(Of String, Single?))("ENPGAS")
			ENPCOAL = cntx.Fetch(Of IDictionary(Of String, Single?))("ENPCOAL")
			ENPHyd = cntx.Fetch(Of IDictionary(Of String, Single?))("ENPHyd")
			ENPNUC = cntx.Fetch(Of IDictionary(Of String, Single?))("ENPNUC")
			ENPOthRen = cntx.Fetch(Of IDictionary(Of String, Single?))("ENPOthRen")

			CLAB = cntx.Fetch(Of IDictionary(Of String, Single?))("CLAB")
			CLABUNEMPR = cntx.Fetch(Of IDictionary(Of String, Single?))("CLABUNEMPR")
			CEDYRSAGE25T = cntx.Fetch(Of IDictionary(Of String, Single?))("CEDYRSAGE25T")

			' These two infrastructure series differ from the inputs around them because each key
			' maps to an array of Single? values rather than a single value.
			cINFRAINVESTNEW = cntx.Fetch(Of IDictionary(Of String, Single?()))("cINFRAINVESTNEW")
			cINFRAINVESTMAINT = cntx.Fetch(Of IDictionary(Of String, Single?()))("cINFRAINVESTMAINT")
			CGDPAdj = cntx.Fetch(Of IDictionary(Of String, Single?))("CGDPAdj")
			CGDPPC = cntx.Fetch(Of IDictionary(Of String, Single?))("CGDPPC")
			CCBR = cntx.Fetch(Of IDictionary(Of String, Single?))("CCBR")
			CCDR = cntx.Fetch(Of IDictionary(Of String, Single?))("CCDR")
			' These two inputs must be loaded before the loop at the end of InitVars, which
			' subtracts one from the other for every region.
			CPOPFOREIGNIN = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOPFOREIGNIN")
			CPOPFOREIGNOUT = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOPFOREIGNOUT")

			'Removing this sets off a perfect storm
			If (Not bDyadic) Then
				CMIGRANTSIN = cntx.Fetch(Of IDictionary(Of String, Single?))("CMIGRANTSIN")
				CMIGRANTSOUT = cntx.Fetch(Of IDictionary(Of String, Single?))("CMIGRANTSOUT")
				' MIGRATEIN2 and MIGRATEOUT2 are keyed by Integer rather than by string, and they
				' are fetched under names without the trailing 2.
				MIGRATEIN2 = cntx.Fetch(Of IDictionary(Of Integer, Single?))("MIGRATEIN")
				MIGRATEOUT2 = cntx.Fetch(Of IDictionary(Of Integer, Single?))("MIGRATEOUT")
			End If

			' From here on every field gets a new, empty container. Replacing the instances drops
			' whatever an earlier call left in them, so a repeated InitVars starts with empty
			' outputs.
			exports = New Dictionary(Of String, Single?)
			cimports = New Dictionary(Of String, Single?)
			CCurAct = New Dictionary(Of String, Single?)
			CAIDREC = New Dictionary(Of String, Single?)

			XAG = New Dictionary(Of String, Single?)
			MAG = New Dictionary(Of String, Single?)
			XEN = New Dictionary(Of String, Single?)
			MEN = New Dictionary(Of String, Single?)
			CENP = New Dictionary(Of String, Single?())
			MerchEx = New Dictionary(Of String, Single?)
			ServiceEx = New Dictionary(Of String, Single?)
			XSR = New Dictionary(Of String, Single?)
			MerchIm = New Dictionary(Of String, Single?)
			ServiceIm = New Dictionary(Of String, Single?)
			MSR = New Dictionary(Of String, Single?)
			ArmsIm = New Dictionary(Of String, Single?)
			XIC = New Dictionary(Of String, Single?)
			MIC = New Dictionary(Of String, Single?)
			goodsXIC = New Dictionary(Of String, Single?)
			goodsMIC = New Dictionary(Of String, Single?)
			ICTShare = New Dictionary(Of String, Single?)
			RemEx = New Dictionary(Of String, Single?)
			RemIm = New Dictionary(Of String, Single?)
			XMA = New Dictionary(Of String, Single?)
			MMA = New Dictionary(Of String, Single?)
			XMN = New Dictionary(Of String, Single?)
			MMN = New Dictionary(Of String, Single?)
			ValAdd = New Dictionary(Of String, Single?())
			CPCON = New Dictionary(Of String, Single?)
			CGCon = New Dictionary(Of String, Single?)
			CINVEST = New Dictionary(Of String, Single?)
			CGovCon = New Dictionary(Of String, Single?)
			CGovConLocal = New Dictionary(Of String, Single?)
			CGDPSHADOWSHR = New Dictionary(Of String, Single?)
			CGDPINFORMSHR = New Dictionary(Of String, Single?)
			CLABINFORMSECINFTOTAL = New Dictionary(Of String, Single?)
			CLABINFORMSECINFFEMALE = New Dictionary(Of String, Single?)
			CLABINFORMSECINFMALE = New Dictionary(Of String, Single?)
			CLABINFORMSECOTHTHANINFTOTAL = New Dictionary(Of String, Single?)
			CLABINFORMSECOTHTHANINFMALE = New Dictionary(Of String, Single?)
			CLABINFORMSECOTHTHANINFFEMALE = New Dictionary(Of String, Single?)
			' These two hold a two-dimensional Single? array per key, unlike the flat arrays used
			' elsewhere.
			CLABEMPS = New Dictionary(Of String, Single?(,))
			CLABWAGESSHRSKL = New Dictionary(Of String, Single?(,))
			CLABSUP = New Dictionary(Of String, Single?())
			' A list of strings, not a dictionary, and it also starts empty.
			GCountryNo = New List(Of String)
			CGovRevLocal = New Dictionary(Of String, Single?)
			GovRevPerSave = New Dictionary(Of String, Single?)
			CGovExpLocal = New Dictionary(Of String, Single?)
			CGovExp = New Dictionary(Of String, Single?)
			CFirmTaxR = New Dictionary(Of String, Single?)
			CSSWelTaxR = New Dictionary(Of String, Single?)
			CIndirectTaxR = New Dictionary(Of String, Single?)
			CTariffTaxR = New Dictionary(Of String, Single?)
			CTariffTaxRSec = New Dictionary(Of String, Single?())
			' New Single?(6) gives seven elements, indices 0 through 6, one per slot of the
			' sectoral tariff sum and count. Being nullable, every element starts as Nothing
			' rather than 0.
			SecTarRateSum = New Single?(6) {}
			SecTarRateCount = New Single?(6) {}
			CHHTaxR = New Dictionary(Of String, Single?)
			CGovSSWel = New Dictionary(Of String, Single?)
			CGovHHPenT = New Dictionary(Of String, Single?)
			GMN = New Dictionary(Of String, Single?)
			GSR = New Dictionary(Of String, Single?)
			IMN = New Dictionary(Of String, Single?)
			ISR = New Dictionary(Of String, Single?)
			CXWBLOANS = New Dictionary(Of String, Single?)
			CXIMFCREDIT = New Dictionary(Of String, Single?)
			CXWBSUBF = New Dictionary(Of String, Single?)
			CXIMFSUBF = New Dictionary(Of String, Single?)
			CXFIRMDEBT = New Dictionary(Of String, Single?)
			CXDEBTACC = New Dictionary(Of String, Single?)
			CXDEBTRPA = New Dictionary(Of String, Single?)
			CXGOVTDEBT = New Dictionary(Of String, Single?)
			CXGOVTDEBTB = New Dictionary(Of String, Single?)
			CXNFA = New Dictionary(Of String, Single?)
			CXNIIP = New Dictionary(Of String, Single?)
			CAIDDON = New Dictionary(Of String, Single?)
			CAIDSHARE = New Dictionary(Of String, Single?)
			CGovDebt = New Dictionary(Of String, Single?)
			CGOVTDEBTD = New Dictionary(Of String, Single?)
			CXRESERVES = New Dictionary(Of String, Single?)
			CXFDISTOCK = New Dictionary(Of String, Single?)
			CXFDISTOUT = New Dictionary(Of String, Single?)
			CXPORTFOLIO = New Dictionary(Of String, Single?)
			CXPORTSTOUT = New Dictionary(Of String, Single?)
			CXFDIFIN = New Dictionary(Of String, Single?)
			CXFDIFOUT = New Dictionary(Of String, Single?)
			CXPORTFIN = New Dictionary(Of String, Single?)
			CXPORTFOUT = New Dictionary(Of String, Single?)
			CXWBLNFIN = New Dictionary(Of String, Single?)
			CXWBLNFOUT = New Dictionary(Of String, Single?)
			CXIMFCRFIN = New Dictionary(Of String, Single?)
			CXIMFCRFOUT = New Dictionary(Of String, Single?)
			CXWORKREMIT = New Dictionary(Of String, Single?)
			CCURACTDATATOP = New Dictionary(Of String, Single?)
			CCURACTDATABOTTOM = New Dictionary(Of String, Single?)
			CCURACTNETPRI = New Dictionary(Of String, Single?)
			CCURACTNETSEC = New Dictionary(Of String, Single?)
			CXWORKREMITIN = New Dictionary(Of String, Single?)
			CXWORKREMITOUT = New Dictionary(Of String, Single?)
			CXFinUnexp = New Dictionary(Of String, Single?)
			CHHTaxRUnskilled = New Dictionary(Of String, Single?)
			CHHTaxRSkilled = New Dictionary(Of String, Single?)
			GDPGRBal = New Dictionary(Of String, Single?)
			CGDPR = New Dictionary(Of String, Single?())
			' GDPRYEXT is keyed by Integer, while the GDP rate dictionaries around it are keyed by
			' string.
			GDPRYEXT = New Dictionary(Of Integer, Single?())
			CIGDPR = New Dictionary(Of String, Single?)
			CINTR = New Dictionary(Of String, Single?)
			CGINIDOM = New Dictionary(Of String, Single?)
			CINCOMELT1 = New Dictionary(Of String, Single?)
			CINCOMELT2 = New Dictionary(Of String, Single?)
			CINCOMELT19 = New Dictionary(Of String, Single?)
			CINCOMELT31 = New Dictionary(Of String, Single?)
			CPOVGAP = New Dictionary(Of String, Single?)
			CPOVGAP32 = New Dictionary(Of String, Single?)
			CPOVGAP55 = New Dictionary(Of String, Single?)

			CINCOMELT215 = New Dictionary(Of String, Single?)
			CINCOMELT365 = New Dictionary(Of String, Single?)
			CINCOMELT685 = New Dictionary(Of String, Single?)
			CPOVGAP365 = New Dictionary(Of String, Single?)
			CPOVGAP685 = New Dictionary(Of String, Single?)
			CCS = New Dictionary(Of String, Single?())
			CGS = New Dictionary(Of String, Single?())
			CINVS = New Dictionary(Of String, Single?())
			CMS = New Dictionary(Of String, Single?())
			CXS = New Dictionary(Of String, Single?())
			CPFD = New Dictionary(Of String, Single?())
			CZS = New Dictionary(Of String, Single?())
			CVADD = New Dictionary(Of String, Single?())
			EnMul = New Dictionary(Of String, Single?)
			IOMatMul = New Dictionary(Of String, Single?())
			FIPSCodes = New Dictionary(Of String, String)
			CCGDP = New Dictionary(Of String, Single?) 'for exog GDP growth

			'need the following for CPovRateColors- calculated value
			CPOVRATEMALE = New Dictionary(Of String, Dictionary(Of Integer, Single?))
			CPOVRATEFEMALE = New Dictionary(Of String, Dictionary(Of Integer, Single?))
			CPOVRATEBOTHSEXES = New Dictionary(Of String, Dictionary(Of Integer, Single?))
			CPOVGNDRATIO = New Dictionary(Of String, Dictionary(Of Integer, Single?))
			' New Single(Commons.NR, 11) uses inclusive upper bounds, so it has NR + 1 rows and 12
			' columns. With NR = 3 that is rows 0 to 3 and columns 0 to 11, 48 cells. These arrays
			' are non-nullable, so every cell starts at 0.
			POVRATEMALE = New Single(Commons.NR, 11) {}
			POVRATEFEMALE = New Single(Commons.NR, 11) {}
			POVRATEBOTHSEXES = New Single(Commons.NR, 11) {}
			' The gender-ratio arrays are assigned through DeclareVars rather than by bare name.
			' The 32, 55 and national-line ratio arrays are created here, not in the sections
			' below that handle those levels.
			DeclareVars.POVGNDRATIO = New Single(Commons.NR, 11) {}
			DeclareVars.POVGNDRATIO32 = New Single(Commons.NR, 11) {}
			DeclareVars.POVGNDRATIO55 = New Single(Commons.NR, 11) {}
			DeclareVars.POVGNDRATIONPL = New Single(Commons.NR, 11) {}
			' The poverty population dictionaries map each string key to a nested dictionary keyed
			' by Integer. The matching flat arrays use the same NR + 1 by 12 shape as above.
			CPopPovAGFemale = New Dictionary(Of String, Dictionary(Of Integer, Single?))
			CPopPovAGMale = New Dictionary(Of String, Dictionary(Of Integer, Single?))
			CPopPovAGBothSexes = New Dictionary(Of String, Dictionary(Of Integer, Single?))
			PopPovAGFemale = New Single(Commons.NR, 11) {}
			PopPovAGMale = New Single(Commons.NR, 11) {}

			'3 levels of poverty 32
			CINCOMELT32 = New Dictionary(Of String, Single?)
			' This group repeats the rate and ratio dictionaries and arrays for the 32 level,
			' matching the layout of the base group.
			CPOVRATEMALE32 = New Dictionary(Of String, Dictionary(Of Integer, Single?))
			CPOVRATEFEMALE32 = New Dictionary(Of String, Dictionary(Of Integer, Single?))
			CPOVRATEBOTHSEXES32 = New Dictionary(Of String, Dictionary(Of Integer, Single?))
			CPOVGNDRATIO32 = New Dictionary(Of String, Dictionary(Of Integer, Single?))
			POVRATEMALE32 = New Single(Commons.NR, 11) {}
			POVRATEFEMALE32 = New Single(Commons.NR, 11) {}
			POVRATEBOTHSEXES32 = New Single(Commons.NR, 11) {}

			'55 levels of poverty
			CINCOMELT55 = New Dictionary(Of String, Single?)
			' The same set again for the 55 level. Its POVGNDRATIO55 array was already created
			' through DeclareVars above.
			CPOVRATEMALE55 = New Dictionary(Of String, Dictionary(Of Integer, Single?))
			CPOVRATEFEMALE55 = New Dictionary(Of String, Dictionary(Of Integer, Single?))
			CPOVRATEBOTHSEXES55 = New Dictionary(Of String, Dictionary(Of Integer, Single?))
			CPOVGNDRATIO55 = New Dictionary(Of String, Dictionary(Of Integer, Single?))
			POVRATEMALE55 = New Single(Commons.NR, 11) {}
			POVRATEFEMALE55 = New Single(Commons.NR, 11) {}
			POVRATEBOTHSEXES55 = New Single(Commons.NR, 11) {}

			'National Poverty Line
			CPOVGAPNPL = New Dictionary(Of String, Single?)
			CINCOMELTNPL = New Dictionary(Of String, Single?)
			' The national poverty line group follows the same pattern, with Cpovnational added as
			' a plain Single? dictionary.
			CPOVRATEMALENPL = New Dictionary(Of String, Dictionary(Of Integer, Single?))
			CPOVRATEFEMALENPL = New Dictionary(Of String, Dictionary(Of Integer, Single?))
			CPOVRATEBOTHSEXESNPL = New Dictionary(Of String, Dictionary(Of Integer, Single?))
			CPOVGNDRATIONPL = New Dictionary(Of String, Dictionary(Of Integer, Single?))
			Cpovnational = New Dictionary(Of String, Single?)
			POVRATEMALENPL = New Single(Commons.NR, 11) {}
			POVRATEFEMALENPL = New Single(Commons.NR, 11) {}
			POVRATEBOTHSEXESNPL = New Single(Commons.NR, 11) {}
			CPOPFOREIGN = New Dictionary(Of String, Single?)
			' Net foreign population is inflow minus outflow for each region key. For example, 5.0
			' in and 2.0 out gives 3.0, and 1.0 in and 4.0 out gives -3.0. Subtraction on Single?
			' yields Nothing if either side is Nothing. The dictionary indexer throws
			' KeyNotFoundException if a region key is missing from either fetched dictionary.
			For Each key As String In cntx.Regionalization.Keys
				CPOPFOREIGN(key) = CPOPFOREIGNIN(key) - CPOPFOREIGNOUT(key)
			Next

			' Reset last, after every field is in place, so the aggregator reads as not yet
			' processed.
			processed = False
		End Sub

	#End Region

	End Class

End Module
