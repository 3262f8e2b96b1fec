Imports IFs.Core.Commons
Imports IFs.Data

Partial Public Module Economy

	Private Sub IFsEcoMFP_AllButFist(ByVal context As IForecastContext)

		'' These values are used when compiling data for MFP calculations
		'' The Disability Information that goes into Labor Productivity calculations is reported at an aggregated level and reported in the proportion of Disabled over Total Work Pop at each NR-demo level
		'' For example, At a 5% rate of Disability amongst the Advanced group, you receive some part of 5% loss in labor productivity due to disability
		'' This calculation first calculates the averages per group (Best, Advanced developed, Basic, Least Developed)
		'' as zSUMHLYLDWORK was all we saved (population * disability proportion) then we need to calculate the averages, instead of just adding up the total population
		'' this matters about the Best, Advanced Developed, and Basic countries  because they each have a bunch of countries, each of which have different working age populations
		'''if you add up the Total work populations of each aggregate country in the group and add together their individual Total Disabled people thne their average is much more 'true'
		'''as it acts like a population weight

		Dim ID, LY, GID As Integer
		Dim zDisabled As Single
		Dim zWorkPop As Single
		Dim zGDP, uzEDUGOVEXP, uzHEALTHGOVEXP, uzRDTOT, uzYrsE15, uLifeExpEco, uStunting As Single
		Dim eehe, sely, eeed, eehb, eel, eestu, eedis, eemdis, eevoc As Single
		Dim uFreedom, uEconFreedom, uDemocracy, uGoveffect, uGovCorrupt As Single
		Dim eeEconFree, eefree, eedem, eegoveff, eegovcor, eeconflict As Single
		Dim testInfraADDVAL0, testInfraADDVAL2, eeinfrindtrad, eeinfrindict, eeinfrindtraddem, eeinfrindictdem As Single
		Dim eeios, eeioi, eeioin, eerd, zInternet, zTTermW, seersh, MFPWeight, TradeTermShiftConv As Single
		Dim temp, ex, tfconv, uInformpriv, othshadow, Informpriv, lifc, sinfco, heo, swla, eevbas, eestc, eeinf, eeclim As Single

		' ReDim zeroes the group sums each year; groups use indices 1 to 4.
		ReDim GroupDisability(4)
		ReDim GroupWorkPop(4) '' the group total Population
		ReDim GroupDisAvg(4) '' the group average working population that is Disabled

		If NotBaseRun > 0.5 Then
			For ID = 1 To NR
				' With too few base rows, zWorkPop keeps the value it already held.
				If dfBasePOPWORK.RowCount > (IY - 1) * NR Then zWorkPop = dfBasePOPWORK(getDataFrameIdxFromDims(FirstYear + IY - 1, FirstYear, ID, NR, 0, 1, 0, 1)).Value

				'dirty fix to account for NC growth calc
				If dfBaseHLYLDWORK.RowCount > (IY - 1) * NR * Ntypes / 2 * 3 Then
					' here we are adding all the Worker Populations, and disability multipled by Worers and disabled together, as they should be (Base up to the point of IY
					zDisabled = 0.0
					For LY = 1 To Ntypes / 2 '' Ntypes is the number of Demo types (Disab, NoDisab, LBrs types) Ntypes/2 then removes the disability component
						zDisabled = Math.Round(zDisabled + dfBaseHLYLDWORK(getDataFrameIdxFromDims(FirstYear + IY - 2, FirstYear, ID, NR, LY, Ntypes / 2, 3, 3)).Value, 5)
					Next LY
				End If

				GID = GroupIDs(ID)
				GroupWorkPop(GID) = GroupWorkPop(GID) + Math.Round(zWorkPop, 5)
				GroupDisability(GID) = GroupDisability(GID) + Math.Round(zDisabled, 5)

			Next

		Else
			For ID = 1 To NR
				GID = GroupIDs(ID)
				GroupWorkPop(GID) = GroupWorkPop(GID) + Math.Round(POPWORKING(ID), 5)
				GroupDisability(GID) = GroupDisability(GID) + Math.Round(SSumHLYLDWork(ID), 5)
			Next

		End If

		' First Loop through all of the groups and calculate the average weight
		For GID = 1 To 4
			' Percent with two decimals, the same unit as eedis. Example: 500 disabled of 10000
			' workers gives 5.00. The 0.001 floor covers a group with no workers.
			GroupDisAvg(GID) = Math.Round(GroupDisability(GID) / AMAX(0.001, GroupWorkPop(GID)) * 100, 2)
		Next

		MFPGloCor = MFPGloCorI

		'' Now the Disab Value has been corrected for , lets proceed with the MFPDISAB Calc

		For ID = 1 To NR
			Dim sMFPHLYLDConv, zDisRatio, eeinternet, sVaddVal As Single

			''MFPPREMIUM[ID]=PREMIUMTECH[ID] AT THE START OF THE YEAR
			MFPPREMIUM(ID) = PremTechComp(ID)

			For Z = 1 To NSec
				MFPRate(ID, Z) = mfpleadr(Z)
				' Sector 5 is set earlier in this ascending loop, so sector 6 converges toward
				' this year's sector-5 rate.
				If Z = 6 Then ''lets make Service (Technology dependent and adoptable rapidly) (6) 
					MFPRATE(ID, Z) = ConvergeOverTime(MFPRATE(ID, Z), MFPRATE(ID, 5), mfpconv2)
				End If
			Next Z

			For Z = 1 To NSec
				' The premium is a percent, so it is divided by 100 to match the other rates.
				MFPRate(ID, Z) = MFPRate(ID, Z) + MFPPREMIUM(ID) / 100 + mfpadd(ID) + mfpbasgr + mfpbasinc * IY + MFPGLOCOR

				If GRPS(1, ID) = "Central African Republic" _
						And context.HistoricMode = False Then
					MFPRate(ID, Z) = MFPRate(ID, Z) + 0.01 ' fudge to account for lack of newly discovered timber resources included in recent 2012 GTAP data.
				End If

			Next Z

			zGDP = SGDP(ID) * (1 + igdprcor(ID))

			If context.HistoricMode Then
				XYTABL("GDP/Capita (PPP) Versus Govt Exp Educ as % of GDP (1960) - log", AMIN(40, GDPPCP(ID)), uzEDUGOVEXP, context)
				XYTABL("GDP/Capita (PPP) Versus Govt Exp Hlth as % of GDP (1990) - log", AMIN(40, GDPPCP(ID)), uzHEALTHGOVEXP, context)
				XYTABL("GDP/Capita (PPP) Versus R&D Total  as % of GNI (1980) - linear", AMIN(40, GDPPCP(ID)), uzRDTOT, context)
				XYTABL("GDP/Capita (PPP) Versus Years of Educ at 15+ (1960)", GDPPCP(ID), uzYrsE15, context)
				XYTABL("GDP/Capita (PPP) Versus Life Expectancy (1970)", GDPPCP(ID), uLifeExpEco, context)
				XYTABL("GDP/Capita (PPP 2005) Versus Stunting (2005) Log", GDPPCP(ID), uStunting, context)
			Else
				XYTABL("GDP/Capita (PPP) Versus Govt Exp Educ as % of GDP (2002) - log", AMIN(40, GDPPCP(ID)), uzEDUGOVEXP, context)
				XYTABL("GDP/Capita (PPP) Versus Govt Exp Hlth as % of GDP (2000) - log", AMIN(40, GDPPCP(ID)), uzHEALTHGOVEXP, context)
				XYTABL("GDP/Capita (PPP 2005) Versus R&D Total  as % of GDP (2009) Linear", AMIN(40, GDPPCP(ID)), uzRDTOT, context)
				XYTABL("GDP/Capita (PPP 2005) Versus Years of Educ at 15+ (2010) Log", GDPPCP(ID), uzYrsE15, context)
				XYTABL("GDP/Capita (PPP) Versus Life Expectancy (2000)", GDPPCP(ID), uLifeExpEco, context)
				XYTABL("GDP/Capita (PPP 2005) Versus Stunting (2006) Log", GDPPCP(ID), uStunting, context)
			End If


			eehe = (sgds(ID, 3) * (1 + igdprcor(ID)) / zGDP * 100 - uzEDUGOVEXP) * mfpedspn


			sely = AMIN(SLIFEXP(ID), SLIFEXPSlow(ID) + 2)
			eeed = (sedyrsag15(ID) - uzYrsE15) * mfpedyrs
			eehb = (sgds(ID, 2) * (1 + igdprcor(ID)) / zGDP * 100 - uzHEALTHGOVEXP) * mfphlspn
			eel = (SLIFEXP(ID) - uLifeExpEco) * mfplife
			eestu = (SHLSTUNT(ID) - uStunting) * mfpStunt

			eedis = SSumHLYLDWork(ID) / AMAX(0.001, POPWORKING(ID)) * 100

			GID = GroupIDs(ID)

			sMFPHLYLDConv = mfphlyld
			zDisRatio = SSumHLYLDWork(ID) / AMAX(0.001, POPWORKING(ID))
			' Below a 10% disabled ratio the weight fades linearly. At 0.06 it is half of
			' mfphlyld, and at 0.02 or less it is zero.
			If zDisRatio < 0.1 Then
				sMFPHLYLDConv = mfphlyld * (1.0 - Amin(1.0, (0.1 - zDisRatio) / 0.08))
			End If

			' The disability contribution is floored at -2.
			eemdis = AMAX(-2, (eedis - GroupDisAvg(GID)) * sMFPHLYLDConv)

			eevoc = VocContrib(ID, eEDSECLOWRVOCTot(ID), eEDSECUPPRVOCTot(ID), sEDSECLOWRVOCTot(ID), sEDSECUPPRVOCTot(ID), sedVocContrib(ID))

			MFPHC(ID) = eehe + eeed + eestu + eemdis + eel + eevoc + EdQualContrib(ID, sEdQualAg15(ID), context)

			If context.HistoricMode Then
				XYTABL("GDP/Capita (PPP) Versus Freedom -Logged and Inverted (Earliest)", GDPPCP(ID), uFreedom, context)
			Else
				AnalFunc("Freedom (Inverted) with GDPPCP and EdYears 15 (2012)", New Single() {GDPPCP(ID), sedyrsag15(ID)}, uFreedom,
					New String() {"GDP2005PCPPP(MOSTRECENT)/ 1000 (Log)", "EdYearsAge15Total(MOSTRECENT) (Linear)"}, context)
			End If

			' Smoothed across years: 80% last value, 20% current energy exports per GDP.
			energydepend(ID) = energydepend(ID) * 0.8 + secoenx(ID) * secoenpri(ID) / zGDP * 0.2
			AnalFunc("Economic Freedom (2010)", New Single() {GDPPCP(ID), secodemocpolity(ID), energydepend(ID)}, uEconFreedom,
				New String() {"GDPPCP (Log)", "DEMOCPOLITY (Linear)", "ENX*ENPRI/GDP(Linear)"}, context)

			uEconFreedom = AMAX(1, Amin(uEconFreedom, 10))
			uFreedom = AMAX(1, Amin(uFreedom, 14))

			AnalFunc("Polity Democracy versus GEM, YTHBULGE, En Export Dependence (2010)",
				New Single() {secogem(ID), secoythbulge(ID), energydepend(ID)},
				uDemocracy, New String() {"GEM[0](0) (Linear)", "YTHBULGE[0](0) (Linear)", "EnExValPerGDP(0) (Linear)"}, context)

			uDemocracy = AMAX(1, AMIN(20, uDemocracy))
			AnalFunc("Governance Effectiveness (2005)", New Single() {GDPPCP(ID), secodemocpolity(ID), energydepend(ID)}, uGoveffect,
				New String() {"GDPPCP", "DEMOCPOLITY", "EnExDep"}, context)
			uGoveffect = AMAX(0, AMIN(5, uGoveffect))
			AnalFunc("GOVCORRUPTversus GDPPCP, DEMOCPOLITY, GEM, Ex Export Depend (2010)",
				New Single() {GDPPCP(ID), secodemocpolity(ID), secogem(ID), energydepend(ID)},
				uGovCorrupt, New String() {"GDPPCP[0](0) (Linear)", "DEMOCPOLITY[0](0) (Linear)", "GEM[0](0) (Linear)", "EnExValPerGDP(0) (Linear)"}, context)
			' Holds the clamped expected corruption until the gap is taken below.
			eegovcor = AMAX(1, AMIN(10, uGovCorrupt))
			eeEconFree = (SEconFree(ID) - uEconFreedom) * mfpefree
			eefree = (SFreedom(ID) - uFreedom) * mfpfree
			eedem = (secodemocpolity(ID) - uDemocracy) * mfpdemoc
			eegoveff = (SGoveffect(ID) - uGoveffect) * mfpGoveff
			eegovcor = (sgovcorrupt(ID) - eegovcor) * mfpGovcor

			If confforsw = 1 Or confforsw = 2 Then
				eeconflict = (GOVINDSECURMa(ID) - SGOVINDSECUR(ID)) * mfpconflict
			Else
				eeconflict = 0
			End If

			MFPSC(ID) = eeEconFree + eegoveff + eegovcor + eedem + eefree + eeconflict

			XYTABL("GDP/Capita (PPP) Versus Infrastructure Index Traditional (2010) Log", GDPPCP(ID), testInfraADDVAL0, context)
			XYTABL("GDP/Capita (PPP) Versus Infrastructure Index Traditional (2100) Log", GDPPCP(ID), testInfraADDVAL2, context)
			' Below GDPPCP 5 the 2010 table is used and above 40 the 2100 table. In between they
			' are blended linearly; at 22.5 each gets weight 0.5.
			If GDPPCP(ID) <= 5 Then
				INFRAINDTRADEXP(ID) = testInfraADDVAL0
			ElseIf GDPPCP(ID) >= 40 Then
				INFRAINDTRADEXP(ID) = testInfraADDVAL2
			Else
				INFRAINDTRADEXP(ID) = (40 - GDPPCP(ID)) / 35 * testInfraADDVAL0 + (GDPPCP(ID) - 5) / 35 * testInfraADDVAL2
			End If
			eeinfrindtrad = (SINFRAINDTRAD(ID) - INFRAINDTRADEXP(ID)) * mfpinfrindtrad

			' sictindexm still holds last year's multiplier here and must be overwritten only
			' after this difference.
			eeinfrindict = SINFRAINDICT(ID) * ictindexm(ID) - SSINFRAINDICT(ID) * sictindexm(ID)
			sictindexm(ID) = ictindexm(ID)
			' Smoothed 80/20 with last year's contribution; sIndICTcontrib keeps the result for
			' the next year.
			eeinfrindict = 0.8 * sIndICTcontrib(ID) + 0.2 * eeinfrindict
			sIndICTcontrib(ID) = eeinfrindict
			eeinfrindict = eeinfrindict * mfpinfrindict

			eeinfrindtraddem = (SINFRAINDTRADDEM(ID) - INFRAINDTRADEXP(ID)) * mfpinfrindtrad
			eeinfrindictdem = SINFRAINDICTDEM(ID) - SSINFRAINDICTDEM(ID)
			eeinfrindictdem = eeinfrindictdem * mfpinfrindict

			eeios = AMIN(4.0, 1.8162 + 0.061 * System.Math.Log(GDPPCP(ID)))
			eeioi = AMIN(4, sgds(ID, 6) * (1 + igdprcor(ID)) / zGDP * 100)

			eeioin = (eeioi - eeios) * mfpiospn

			' Outside historic mode the energy price term counts half.
			If context.HistoricMode Then
				MFPPC(ID) = eeinfrindtrad + eeinfrindict + eeioin + senpriceterm * 100
				MFPPCDEM(ID) = eeinfrindtraddem + eeinfrindictdem + eeioin + senpriceterm * 100
			Else
				MFPPC(ID) = eeinfrindtrad + eeinfrindict + eeioin + senpriceterm * 100 / 2
				MFPPCDEM(ID) = eeinfrindtraddem + eeinfrindictdem + eeioin + senpriceterm * 100 / 2
			End If

			eerd = (SRANDDEXP(ID) - uzRDTOT) * mfprandd
			eeinternet = 0
			Call XYTABL("GDP/Capita (PPP) Versus Internet Percent Use (2000)", AMIN(40, zInternet), eeinternet, context)

			' TradeTermI 50 gives weight 1, 0 gives 2 and 100 gives 0. The weight below then stays
			' between 0.1 and 2 times mfpeconints.
			zTTermW = 1 + (50 - TradeTermI(ID)) / 50

			seersh = 0
			For Z = 1 To NSec
				MFPWeight = AMAX(0.1 * mfpeconints(ID, Z), AMIN(2 * mfpeconints(ID, Z), mfpeconints(ID, Z) * zTTermW))
				' In the base year the reference terms of trade are stored and the shift is
				' zeroed. In the next year the first jump is kept as TradeTermShift and moved
				' toward zero, and subtracting it stops that one-time jump from counting as
				' growth.
				If IY = 2 Then
					STradeTermSec(ID, Z) = TradeTermSec(ID, Z) 'Need ICC in R Set in Base Year Only
					TradeTermShift(ID, Z) = 0.0
				ElseIf IY = 3 Then
					TradeTermShift(ID, Z) = TradeTermSec(ID, Z) - STradeTermSec(ID, Z)
				End If
				TradeTermShiftConv = ConvergeOverTime(TradeTermShift(ID, Z), 0.0, 100)

				seersh = seersh + (TradeTermSec(ID, Z) - STradeTermSec(ID, Z) - TradeTermShiftConv) / 10 * MFPWeight
				' Saved after use, so next year's difference is a one-year change.
				STradeTermSec(ID, Z) = TradeTermSec(ID, Z) 'Remember Sector Normalized TTerm value for next year run    
			Next Z

			MFPKN(ID) = eerd + seersh + EdTerSciContrib(ID, sEdTerGrSciEn(ID), context)

			' The mean is computed once, before any of the four components is rewritten. Each
			' component's distance from the mean goes through MFPContribAdj and the mean is added
			' back.
			temp = (MFPHC(ID) + MFPSC(ID) + MFPPC(ID) + MFPKN(ID)) / 4 / 100
			ex = MFPHC(ID) / 100 - temp
			MFPHC(ID) = (MFPContribAdj(ex) + temp) * 100

			ex = MFPSC(ID) / 100 - temp
			MFPSC(ID) = (MFPContribAdj(ex) + temp) * 100

			ex = MFPPC(ID) / 100 - temp
			MFPPC(ID) = (MFPContribAdj(ex) + temp) * 100

			ex = MFPKN(ID) / 100 - temp
			MFPKN(ID) = (MFPContribAdj(ex) + temp) * 100

			temp = (MFPHC(ID) + MFPSC(ID) + MFPPCDEM(ID) + MFPKN(ID)) / 4 / 100
			ex = MFPPCDEM(ID) / 100 - temp
			MFPPCDEM(ID) = (MFPContribAdj(ex) + temp) * 100


			GDPPC(ID) = SGDP(ID) * (1 + igdprcor(ID)) / POP(ID)

			sVaddVal = 0

			For Z = 1 To NSec
				sVaddVal = sVaddVal + SmVadd(ID, Z)
			Next Z

			MFPCOR(ID) = 0.0
			MFPBAS(ID) = 0.0
			tfconv = mfpconv(ID)

			If gdpshadowon = 0 Then
				TbName = "GDP/Capita (PPP 2011) Versus Informal Share of GDP (" & CInt(BaseYear) & ") Log"
				TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, context)
				XYTABL(TbName, GDPPCP(ID), uInformpriv, context)
				uInformpriv = AMAX(1, uInformpriv)
			Else
				TbName = "GDP/Capita (PPP 2011) Versus Shadow Economy Share of Total(" & CInt(BaseYear) & ") Log"
				TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, context)
				XYTABL(TbName, GDPPCP(ID), othshadow, context)
				othshadow = AMAX(1, othshadow)
			End If

			If gdpshadowon = 0 Then
				Informpriv = (GDPINFORMSHR(ID) - uInformpriv) / 100
			Else
				Informpriv = (GDPSHADOWSHR(ID) - othshadow) / 100
			End If

			If gdpshadowon = 0 Then
				lifc = LABINFORMSHR(ID) / 10
				' Smoothed toward the new value, 5% a year in this mode.
				SInfCost(ID) = SInfCost(ID) * 0.95 + 0.05 * lifc
			Else
				lifc = LABINFORMSHR(ID) / AMAX(1, GDPSHADOWSHR(ID))
				' Ratios under 1.1 adjust at 25% a year, others at 10%.
				If lifc < 1.1 Then
					SInfCost(ID) = SInfCost(ID) * 0.75 + 0.25 * lifc
				Else
					SInfCost(ID) = SInfCost(ID) * 0.9 + 0.1 * lifc
				End If
			End If
			' The cost multiple stays within 1 to 3.
			SInfCost(ID) = Amin(3, AMAX(1, SInfCost(ID)))
			' sinfco is this year's informal-economy factor divided by last year's, minus one, so
			' only the change reaches tef. Example: Informpriv 0.1 and SInfCost 2 give 1/1.1 =
			' 0.909; if last year's stefinfadjust was also 0.909, sinfco is 0. stefinfadjust must
			' be nonzero before the first call.
			sinfco = 1 / (AMAX(0.001, (1 - Informpriv) + Informpriv * SInfCost(ID))) / stefinfadjust(ID)
			' Stored only after sinfco has used the previous value.
			stefinfadjust(ID) = 1 / (AMAX(0.001, (1 - Informpriv) + Informpriv * SInfCost(ID)))
			sinfco = sinfco - 1

			' SYLM still holds last year's ylm here; it is refreshed at the end of the country
			' loop.
			heo = SectorGrAgAdj(ID) * (VaddShrAgGDPI(ID) - sVADD(ID, 1) / AMAX(0.001, SYLM(ID)) / AMAX(0.01, SGDP(ID))) / AMAX(0.001, VaddShrAgGDPI(ID))

			swla = 0.0
			' Needs two years of szs history, so it only applies from the third year.
			If IY >= 3 Then
				swla = sVADD(ID, 2) / AMAX(0.01, SGDP(ID)) * (igdprcor(ID) - (szs(ID, 2) - sszs(ID, 2)) / AMAX(0.0001, sszs(ID, 2)))
			End If

			For Z = 1 To NSec
				eevbas = (MFPHC(ID) + MFPSC(ID) + MFPPC(ID)) / 100

				' Beginning with General Tech and Systemic Institutional Adjustment
				If Z = 1 Then
					eestc = MFPCorSI(ID, Z)
				Else
					eestc = MFPCorSI(ID, Z) - heo  ''take out the agricultural share adjustment
				End If

				''Special case ensures recovery wo overshooting
				If SectorGrAgAdj(ID) < 0.0 And MFPCorSI(ID, Z) > 0.0 Then eestc = MFPCorSI(ID, Z)
				If SectorGrAgAdj(ID) > 0.0 And MFPCorSI(ID, Z) < 0.0 Then eestc = MFPCorSI(ID, Z)
				' Subtracting heo may shrink the correction toward zero but never flips its sign.
				If eestc < 0.0 And MFPCorSI(ID, Z) > 0.0 Then eestc = 0.0
				If eestc > 0.0 And MFPCorSI(ID, Z) < 0.0 Then eestc = 0.0

				'now reduce effect instability in MFPCor Values that originate from Prodn elasticity instability

				If MFPCorSI(ID, Z) < 0.0 Then
					' Larger corrections divide the convergence parameter by the square root of
					' their size in percent. Example: eestc -0.04 gives sqrt(4) = 2, so mfpconv is
					' halved.
					If eestc < -0.01 Then
						eestc = ConvergeOverTime(eestc, 0.0, mfpconv(ID) / CSng((-eestc * 100) ^ 0.5))
					Else
						eestc = ConvergeOverTime(eestc, 0.0, mfpconv(ID))
					End If
				Else   ''  MFPCorSI(ID,Z) >= 0.0
					If eestc > 0.01 Then
						eestc = ConvergeOverTime(eestc, 0.0, mfpconv(ID) / CSng((eestc * 100) ^ 0.5))
					Else
						eestc = ConvergeOverTime(eestc, 0.0, mfpconv(ID))
					End If
				End If


				' ' convert eestc into the RT page graph values
				MFPCORS(ID, Z) = eestc * 100
				MFPCORS(ID, Z) = MFPCORS(ID, Z) + swla * 100

				MFPGROWTH(ID, Z) = MFPRate(ID, Z) + MFPKN(ID) / 100 + eevbas + eestc + swla

				' Cap the growth rate at +/-30 percent
				MFPGROWTH(ID, Z) = AMAX(-0.3, AMIN(0.3, MFPGROWTH(ID, Z)))
				tef(ID, Z) = tef(ID, Z) * (1 + MFPGROWTH(ID, Z))

				' infrastructure impact on technical efficiency
				eeinf = sinfco * tefinfadjm(ID)
				tef(ID, Z) = tef(ID, Z) * (1 + eeinf)
				If IY = 2 Then SInfImpTEF(ID, Z) = 0
				ECGRINFTEF(ID, Z) = eeinf * 100
				SInfImpTEF(ID, Z) = eeinf

				' climate impact on technical efficiency
				eeclim = SClimEconImp(ID) / 100 * climeconimpstk
				' tef already carries earlier climate losses, so only the change since last year
				' is applied. Example: last year 0.02, now 0.03, so tef is multiplied by 0.99.
				tef(ID, Z) = tef(ID, Z) * (1 - (eeclim - SClimImpTEF(ID, Z)))
				ECGRCLIMTEF(ID, Z) = -eeclim * 100
				' Must be written after the multiply above, which needs last year's value.
				SClimImpTEF(ID, Z) = eeclim

				' tef stays between 0.01 and 100000.
				tef(ID, Z) = AMAX(0.01, AMIN(tef(ID, Z), 100000))
				TEFF(ID, Z) = tef(ID, Z)
				' MFPCOR and MFPBAS are value-added-weighted averages over sectors, divided by
				' sVaddVal after the loop.
				MFPCOR(ID) = MFPCOR(ID) + eestc * 100 * SmVadd(ID, Z)
				MFPBAS(ID) = MFPBAS(ID) + MFPRATE(ID, Z) * 100 * SmVadd(ID, Z)

			Next Z

			' The 0.001 floor covers a country with no value added.
			MFPBAS(ID) = MFPBAS(ID) / AMAX(0.001, sVaddVal)
			MFPCOR(ID) = MFPCOR(ID) / AMAX(0.001, sVaddVal)
			MFPTOT(ID) = MFPBAS(ID) + MFPHC(ID) + MFPSC(ID) + MFPPC(ID) + MFPKN(ID) + MFPCOR(ID)

			' Kept for next year's agricultural share adjustment.
			SYLM(ID) = ylm(ID)

		Next ID
	End Sub

	Public Sub ifsECOSAM1AllbutFirstYear(ByVal context As IForecastContext)
		' Copies indices 0 through NR, so both arrays need at least NR+1 elements.
		System.Array.Copy(sGINIDOM, GINIDOM, NR + 1)
	End Sub


	''' <summary>
	'''		Savings and investment aims of every year but the first (the SVUAim step named in
	'''		ifsECOSAM4AllbutFirstYear): the final demand that the social accounting matrix steps
	'''		of the year take further (ifsECOSAM4AllbutFirstYear splits it by sector,
	'''		ifsECO4AllbutFirstYear invests IGCF).
	''' </summary>
	Public Sub ifsECOSAM2AllbutFirstYear(ByVal context As IForecastContext)
		Dim xGovCon, xGrowth As Single
		For R = 1 To NR
			' Last year's values grow with GDP: SGDP still holds last year's GDP here.
			xGrowth = GDP(R) / AMAX(0.001, SGDP(R))
			' Government consumption is last year's spending over all categories.
			xGovCon = 0
			For j = 1 To NGovExp
				xGovCon = xGovCon + sgds(R, j)
			Next j
			GOVCON(R) = AMAX(0.001, xGovCon * xGrowth)
			' Household consumption follows last year's, raised by mulcon when household and firm
			' savings ran above their aim and lowered when below; it stays at least half of the
			' first-year share of consumption in potential GDP.
			C(R) = sc(R) * xGrowth * mulcon(R)
			C(R) = AMAX(C(R), 0.5 * TotalConR(R) * GDPPOT(R))
			' Investment is what GDP leaves after consumption and last year's trade balance.
			IGCF(R) = GDP(R) - C(R) - GOVCON(R) - SX(R) + SM(R)
		Next R
	End Sub

End Module
