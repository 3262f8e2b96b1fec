' Sets up the international-politics state for the first forecast year, country by country and for
' every country pair. It sizes the arrays, then derives each country's government spending shares
' net of capped external flows, and compares them with table predictions. It sums world totals,
' builds pairwise threat and war terms, and estimates drug prevalence. Drug prevalence and
' trafficking indicators come from fitted functions. PowerCalculation and the concentration
' routine must run after CPOW is computed, and IfsIntlPolAllSteps runs last, once every first-year
' value exists.
Imports IFs.Data
Partial Public Module SocioPol
	Public Sub IFsIntlPol1FirstYear(context As IFs.Data.IForecastContext)
        Dim i As Integer

        'Because colony and major/minor ally data only goes to 2000 it need to be reconstructed for Future Mode
        'operation where time now extends to 2040.  Fall back to 2000 values for subsequent years.

        ReDim InfraCostGDSInfraRI(NR)
        ' ReDim without Preserve reallocates each array filled with zeros, discarding earlier
        ' values. Sizing by NR lets the loops below index countries 1 To NR.
        ReDim sHlthExpPcntGDP(NR)
        ReDim POWERI(NR)
		ReDim FREEDOMI(NR)
		ReDim gkmul(NR)
		ReDim milspendrati(NR)
		' Two-dimensional NR by NR arrays hold country-pair values; below they are written as (j,
		' Rta) and often mirrored to (Rta, j).
		ReDim LenWar(NR, NR)
		ReDim DEMOCPOLITYI(NR)
		ReDim PowerTranTermI(NR, NR)
		ReDim AllyI(NR, NR)
		ReDim nowarper(NR, NR)
		ReDim gpowertermI(NR, NR)
		ReDim TerDisputeI(NR, NR)
		ReDim ThreatIData(NR, NR)
		ReDim ThreatIPred(NR, NR)
		ReDim WarGDPOwn(NR)
		ReDim WarGDPOpp(NR)
		ReDim WarCPOWOwn(NR)
		ReDim WarCPOWOpp(NR)
		ReDim WarNPOWOwn(NR)
		ReDim WarNPOWOpp(NR)
		ReDim CPOWDM(NR)
		ReDim NPOWDM(NR)
		' gk, gkri and igk hold one value per country and spending category; gkcomp holds one
		' predicted value per category and is overwritten for each country.
		ReDim gk(NR, NGovExp)
		ReDim gkri(NR, NGovExp)
		ReDim gkcomp(NGovExp)
		ReDim healthgdpri(NR)
		ReDim RandDI(NR)
		ReDim SCPOW(NR)
		ReDim SNPOW(NR)
		ReDim sumthreatI(NR)

		ReDim SGDSMil(NR)
		ReDim educgdpri(NR)
		ReDim SGDSRandD(NR)
		ReDim govconwb(NR)
		ReDim gdswb(NR, ngovexp)
		ReDim RandDExpSh(NR)
		ReDim SMORTMG(NR)
		' Educ Spending
		ReDim EdCostGDSEdRI(NR)
		ReDim SEdTotCost(NR)
		ReDim EdCostGDSEdRIShift(NR)
		'Infrastructure spending
		ReDim InfraCostGDSInfraRI(NR)
		ReDim sInfraTotCost(NR)
		ReDim InfraCostGDSInfraRIShift(NR)
		' Health spending
		ReDim sHlthExpPcntGDP(NR)
		'R&D spending
		ReDim SRANDDEXP(NR)
		ReDim SGOVNUCWP(NR)
		ReDim DIPLOEMBASSYShift(NR), DIPLOIGOShift(NR), DIPLOTREATYShift(NR)
		ReDim HTCTPIShift(NR), HTCGRIShift(NR)
		ReDim SDIPLOEMBASSY(NR)
		ReDim SDIPLOIGO(NR)
		ReDim SDIPLOTREATY(NR)
		ReDim SDIPLOEMBASSY2(NR)
		ReDim HlGrTerm(NR)
		ReDim DIPLOINGOPROGRAMShift(NR)
		ReDim DIPLOINGOADVOCACYShift(NR)
		ReDim UKcol(NR)
		ReDim FRAcol(NR)
		ReDim GERcol(NR)
		ReDim PORcol(NR)
		ReDim SPAcol(NR)
		ReDim NETcol(NR)
		ReDim RUScol(NR)
		ReDim igk(NR, NGovExp)
		ReDim GDSTrgt(NR, NGovExp)
		ReDim gdssetaside(NGovExp)
		ReDim drugtotalest(NR)
		ReDim sdrugtotalest(NR)
		ReDim DrugAmphetamineEst(NR)
		ReDim DrugCocaineEst(NR)
		ReDim DrugOpiateEst(NR)
		ReDim DrugPrescriptionOpioidEst(NR)
		ReDim DrugEstTot(NR)
		ReDim sDrugAmphetamineEst(NR)
		ReDim sDrugCocaineEst(NR)
		ReDim sDrugOpiateEst(NR)
		ReDim sDrugPrescriptionOpioidEst(NR)
		ReDim sDrugEstTot(NR)
		ReDim iDrugAmphetamineEst(NR)
		ReDim iDrugCocaineEst(NR)
		ReDim iDrugOpiateEst(NR)
		ReDim iDrugPrescriptionOpioidEst(NR)
		ReDim iDrugEstTot(NR)

		ReDim SDRUGUSEAMPHETAMINE(NR)
		ReDim SDRUGUSECOCAINE(NR)
		ReDim SDRUGUSEOPIATES(NR)
		ReDim SDRUGUSEPRESCRIPTOPIOID(NR)
		ReDim iDrugUseAmphetamine(NR)
		ReDim iDrugUseCocaine(NR)
		ReDim iDrugUseOpiates(NR)
		ReDim iDrugUsePrescriptOpioid(NR)
		ReDim iDrugUseTot(NR)
		ReDim hhconpc(NR)
		ReDim shhconpc(NR)
		' Fills the seven col arrays sized just above, so it must follow their ReDim.
		LoadColonyData(UKcol, FRAcol, GERcol, PORcol, SPAcol, NETcol, RUScol)
		GLOCOMI = glocom
		For i = 1 To NR
			FREEDOMI(i) = FREEDOM(i)
			DEMOCPOLITYI(i) = DEMOCPOLITY(i)
			' Floors the divisor at 0.001 to avoid dividing by zero or a negative sum. Example:
			' GDS=10, nmilf=0.2, cpowf=1, igdpr+drcpow=0.05 gives 10*0.8/0.05=160.
			CPOW(i) = GDS(i, 1) * (1 - nmilf(i)) * cpowf(i) / AMAX(0.001, igdpr(i) + drcpow)
			' Caps the external flow at 90% of education spending (GDS column 3), which amounts to
			' taking the smaller of the two. Example: flow 50, GDS 40 gives cap 36, Reduc 14,
			' result 36.
			XWBFLOWSIEd = XWBFLOWS(i, 1)
			If XWBFLOWS(i, 1) > 0.9 * GDS(i, 3) Then
				Reduc = XWBFLOWS(i, 1) - 0.9 * GDS(i, 3)
				XWBFLOWSIEd = XWBFLOWS(i, 1) - Reduc
			End If
			' Same 90% cap for the flow in column 2 against health spending.
			xwbflowsihl = XWBFLOWS(i, 2)
			If XWBFLOWS(i, 2) > 0.9 * GDS(i, 2) Then
				Reduc = XWBFLOWS(i, 2) - 0.9 * GDS(i, 2)
				xwbflowsihl = XWBFLOWS(i, 2) - Reduc
			End If
			' Clears the row first, so only columns 2 and 3 carry external flows when gk is
			' computed.
			For j = 1 To NGovExp
				gdswb(i, j) = 0
			Next j
			govconwb(i) = XWBFLOWSIEd + xwbflowsihl
			gdswb(i, 3) = XWBFLOWSIEd
			gdswb(i, 2) = xwbflowsihl

			' Spending as a percent of GDP after removing external flows. Example: GDS=5, gdswb=1,
			' GDP=200 gives 2.
			For j = 1 To NGovExp
				gk(i, j) = (GDS(i, j) - gdswb(i, j)) / AMAX(0.001, GDP(i)) * 100
			Next j
			' Each table is looked up with GDP per capita capped at 40. The results land in
			' gkcomp(1) to gkcomp(4) and predrandd, which are read below; historic mode uses
			' tables with different base years.
			If context.HistoricMode Then
				XYTABL("GDP/Capita (PPP) Versus Govt Exp R&D as % of GNP (2000) - linear", Amin(40.0!, GDPPCP(i)), gkcomp(4), context)
				XYTABL("GDP/Capita (PPP) Versus R&D Total  as % of GNI (1980) - linear", Amin(40.0!, GDPPCP(i)), predrandd, context)
				XYTABL("GDP/Capita (PPP) Versus Govt Exp Mil as % of GDP (1965) - linear", Amin(40.0!, GDPPCP(i)), gkcomp(1), context)
				XYTABL("GDP/Capita (PPP) Versus Govt Exp Hlth as % of GDP (1990) - log", Amin(40.0!, GDPPCP(i)), gkcomp(2), context)
				XYTABL("GDP/Capita (PPP) Versus Govt Exp Educ as % of GDP (1960) - log", Amin(40.0!, GDPPCP(i)), gkcomp(3), context)
			Else
				XYTABL("GDP/Capita (PPP) Versus Govt Exp R&D as % of GNP (2000) - linear", Amin(40.0!, GDPPCP(i)), gkcomp(4), context)
				XYTABL("GDP/Capita (PPP 2005) Versus R&D Total  as % of GDP (2009) Linear", Amin(40.0!, GDPPCP(i)), predrandd, context)
				XYTABL("GDP/Capita (PPP) Versus Govt Exp Mil as % of GDP (2000) - linear", Amin(40.0!, GDPPCP(i)), gkcomp(1), context)
				XYTABL("GDP/Capita (PPP) Versus Govt Exp Hlth as % of GDP (2000) - log", Amin(40.0!, GDPPCP(i)), gkcomp(2), context)
				XYTABL("GDP/Capita (PPP) Versus Govt Exp Educ as % of GDP (2002) - log", Amin(40.0!, GDPPCP(i)), gkcomp(3), context)
			End If
			' Setting gkcomp(7) to the actual value makes gkri(i,7) come out as 1 whenever gk is
			' at least 0.001. gkcomp(6) rises with log income: GDPPCP=10 gives
			' 1.8162+0.061*2.3026=1.957.
			gkcomp(7) = gk(i, 7)
			gkcomp(6) = 1.8162 + 0.061 * Math.Log(GDPPCP(i))
			RandDExpSh(i) = (RANDDEXP(i) - predrandd)
			For j = 1 To NGovExp
				' Ratio of actual to predicted share, with the prediction floored at 0.001.
				gkri(i, j) = gk(i, j) / AMAX(0.001, gkcomp(j))
				igk(i, j) = gk(i, j)
			Next j
			SGDSMil(i) = GDS(i, 1)
			SGDSRandD(i) = GDS(i, 4)
			' healthgdpri and educgdpri are fractions of GDP, while RandDI and sHlthExpPcntGDP are
			' percents.
			healthgdpri(i) = GDS(i, 2) / GDP(i)
			RandDI(i) = (GDS(i, 4) / GDP(i)) * 100
			' Ratio of education spending to total education cost. The shift is measured from 1.1,
			' so a ratio of 1.3 gives 0.2.
			EdCostGDSEdRI(i) = GDS(i, 3) / AMAX(0.001, EDTOTCOST(i))
			educgdpri(i) = GDS(i, 3) / GDP(i)
			EdCostGDSEdRIShift(i) = EdCostGDSEdRI(i) - 1.1
			SEdTotCost(i) = EDTOTCOST(i)
			' Infrastructure starts at a neutral ratio of 1 with no shift.
			InfraCostGDSInfraRI(i) = 1.0
			InfraCostGDSInfraRIShift(i) = 0.0
			sHlthExpPcntGDP(i) = GDS(i, 2) / GDP(i) * 100
			SGOVNUCWP(i) = GOVNUCWP(i)
			SHDINEW(i) = HDINEW(i)
			' these variables added to simulate HISTORY mode SOCIOPOL variables
			SRANDDEXP(i) = RANDDEXP(i)
		Next i
		' World accumulators are reset before the summing loop below.
		WGOV = 0.0
		WGDSMIL = 0.0
		WGDSRandD = 0.0
		WNPOW = 0.0
		WCPOW = 0.0
		WGDPPPP = 0.0
		WTECHP = 0.0
		WTECH = 0.0
		WTECHmix = 0.0
		WGOVNUCWP = 0.0
		WENX = 0.0
		WENProd = 0.0
		WENM = 0.0
		WTradeTotal = 0.0
		WXFDIFIN = 0.0
		WENXM = 0.0
		WAID = 0.0
		WHumCapWkPopHDI = 0.0
		WGOVREV = 0.0
		WInnovationRD = 0.0
		WConnectivityICTProd = 0.0
		WDPIBN = 0.0
		WDPIMN = 0.0
		WDPIILN = 0.0
		WDPI = 0.0
		WEHC = 0.0
		' Each maximum is estimated as a straight line in the current year, IY-1+FirstYear. The
		' shifts store the gap between the input maximum and that line, and are taken before the
		' multipliers below are applied, so they exclude them.
		EmbassyMaxEstimate = (0.3358688 * (IY - 1 + FirstYear) - 481.8743414)
		IGOMaxEstimate = (7.380403 * (IY - 1 + FirstYear) - 13800.158803)
		TreatyMaxEstimate = (48.67768 * (IY - 1 + FirstYear) - 94913.4686)
		DIPLOEMBASSYMAXShift = DIPLOEMBASSYMAX - EmbassyMaxEstimate
		DIPLOIGOMAXShift = DIPLOIGOMAX - IGOMaxEstimate
		DIPLOTREATYMAXShift = DIPLOTREATYMAX - TreatyMaxEstimate
		DIPLOEMBASSYMAX *= (diploembassymaxm)
		DIPLOIGOMAX *= (diploigomaxm)
		DIPLOTREATYMAX *= (diplotreatymaxm)
		' Copies power into the S arrays and adds every country's contribution to the world
		' totals.
		For i = 1 To NR
			SNPOW(i) = NPOW(i)
			SCPOW(i) = CPOW(i)
			WNPOW = WNPOW + NPOW(i)
			WCPOW = WCPOW + CPOW(i)
			WGOV = WGOV + GOVCON(i)
			WGDSMIL = WGDSMIL + SGDSMil(i)
			WGDSRandD = WGDSRandD + SGDSRandD(i)
			WGDPPPP = WGDPPPP + GDPP(i)
			WTECHP = WTECHP + GDPP(i) * GDPPCP(i)
			WTECH = WTECH + GDP(i) * GDPPC(i)
			WTECHmix = WTECHmix + GDP(i) * GDPPCP(i)
			WDPIBN = WDPIBN + DIPLOEMBASSY(i)
			WDPIMN = WDPIMN + DIPLOIGO(i)
			WDPIILN = WDPIILN + DIPLOTREATY(i)
			' Each diplomacy count is divided by its maximum, after the multipliers. Embassy and
			' IGO ratios are squared and the treaty ratio is raised to 1.5, then the weighted sum
			' is scaled by GOVREV.
			WDPI = WDPI + ((99.83 * (DIPLOEMBASSY(i) / DIPLOEMBASSYMAX) ^ 2) + (35.49 * (DIPLOIGO(i) / DIPLOIGOMAX) ^ 2) + (7.34 * (DIPLOTREATY(i) / DIPLOTREATYMAX) ^ 1.5)) * GOVREV(i)
			' The constant-dollar base year picks which poverty series is subtracted from
			' population.
			If ConstantDollarsYear = 2011 Then
				WEHC = WEHC + (POP(i) - SINCOMELT320LN(i)) * (POP15TO65(i) / POP(i)) * SHDINEW(i) * SHDINEW(i)
			Else
				WEHC = WEHC + (POP(i) - SINCOMELT365LN(i)) * (POP15TO65(i) / POP(i)) * SHDINEW(i) * SHDINEW(i)
			End If
			' Only positive values are logged, since the log of zero is undefined.
			If SGOVNUCWP(i) > 0 Then
				WGOVNUCWP = WGOVNUCWP + Math.Log(SGOVNUCWP(i))
			End If
			WENX = WENX + (XS(i, 2) / WEPBYEAR)
			WENM = WENM + (MS(i, 2) / WEPBYEAR)
			' Only net energy exporters add to WENXM; importers contribute zero.
			WENXM = WENXM + AMAX(0, XS(i, 2) / WEPBYEAR - MS(i, 2) / WEPBYEAR)
			EnTot = 0
			' Only energy types 1 to 4 are summed into production.
			For E = 1 To 6
				If E <= 4 Then
					EnTot = EnTot + ENP(i, E)
				End If
			Next E
			WENProd = WENProd + EnTot
			WTradeTotal = WTradeTotal + X(i) + M(i)
			WXFDIFIN = WXFDIFIN + XFDIFIN(i)
			' Negative AID values are summed as positive amounts into WAID; positive values are
			' skipped.
			If AID(i) < 0 Then
				WAID = WAID - AID(i)
			End If
			WHumCapWkPopHDI = WHumCapWkPopHDI + POPWORKING(i) * SHDINEW(i)
			WGOVREV = WGOVREV + GOVREV(i)
			WInnovationRD = WInnovationRD + SRANDDEXP(i) * GDP(i)
			WConnectivityICTProd = WConnectivityICTProd + KS(i, 6)
		Next i
		SWNPOW = WNPOW
		SWCPOW = WCPOW
		' wppowhhsw selects the concentration routine here, and the same switch selects POWER or
		' POWERHH in every branch below.
		PowerCalculation(context)
		If wppowhhsw = 0 Then
			PowerConcentration()
		Else
			PowerHHConcentration()
		End If
		PConGreatI = PCONGREAT
		wtradei = WTRADE
		Embeddedness(context)
		For i = 1 To NR
			If wppowhhsw = 0 Then
				' Power is floored at 0.01.
				POWERI(i) = AMAX(0.01, POWER(i))
			Else
				POWERI(i) = AMAX(0.01, POWERHH(i))
			End If
			milspendrati(i) = GDS(i, 1) / AMAX(0.01, GDP(i))
			For j = 1 To NR
				' War probabilities restart from their base values before threat terms are added
				' below.
				CWARPB(j, i) = cwarbase(j, i)
				nowarper(j, i) = 0
			Next j
		Next i
		For Rta = 1 To NR
			sumthreatI(Rta) = 0
			For j = 1 To NR
				' The clamps keep the threshold at or below 25 and the upper level at least one
				' above it, so the interpolation denominator is never below 1.
				wpgreatthresh = Amin(wpgreatthresh, 25)
				wpgreatlev = AMAX(wpgreatlev, wpgreatthresh + 1)
				' GPowerNumb counts how many of the pair are great powers, fractionally between
				' the threshold and the upper level. Example: threshold 10, level 20, powers 15
				' and 25 give 0.5+1=1.5, so gpowerterm = wpgreat1+0.5*wpgreat2.
				If wppowhhsw = 0 Then
					If POWER(Rta) <= wpgreatthresh Then
						GPowerNumb = 0
					ElseIf POWER(Rta) >= wpgreatlev Then
						GPowerNumb = 1
					Else
						GPowerNumb = (POWER(Rta) - wpgreatthresh) / AMAX(1, wpgreatlev - wpgreatthresh)
					End If
					If POWER(j) <= wpgreatthresh Then
						GPowerNumb = GPowerNumb
					ElseIf POWER(j) >= wpgreatlev Then
						GPowerNumb += 1
					Else
						GPowerNumb += (POWER(j) - wpgreatthresh) / (wpgreatlev - wpgreatthresh)
					End If
				Else
					If POWERHH(Rta) <= wpgreatthresh Then
						GPowerNumb = 0
					ElseIf POWERHH(Rta) >= wpgreatlev Then
						GPowerNumb = 1
					Else
						GPowerNumb = (POWERHH(Rta) - wpgreatthresh) / AMAX(1, wpgreatlev - wpgreatthresh)
					End If
					If POWERHH(j) <= wpgreatthresh Then
						GPowerNumb = GPowerNumb
					ElseIf POWERHH(j) >= wpgreatlev Then
						GPowerNumb += 1
					Else
						GPowerNumb += (POWERHH(j) - wpgreatthresh) / (wpgreatlev - wpgreatthresh)
					End If
				End If
				If GPowerNumb <= 1 Then
					gpowerterm = GPowerNumb * wpgreat1
				Else
					gpowerterm = wpgreat1 + (GPowerNumb - 1) * wpgreat2
				End If
				gpowertermI(j, Rta) = gpowerterm
				gpowertermI(Rta, j) = gpowerterm
				If contiguity(j, Rta) = 1 Then
					ContiguityTerm = wpcontiguity
				Else
					ContiguityTerm = 0
				End If
				terdisputeterm = terdispute(j, Rta) * wpterdisp
				TerDisputeI(j, Rta) = terdisputeterm
				If wppowhhsw = 0 Then
					If POWER(j) >= wpgreatlev And POWER(Rta) >= wpgreatlev Then
						' The smaller-over-larger ratio lies in (0,1]. Above wppowtran1 the term
						' grows by wppowtran2 per 0.1; with wppowtran1=0.8 and a ratio of 0.9 it
						' equals wppowtran2.
						PowerRatio = Amin(POWER(j) / POWER(Rta), POWER(Rta) / POWER(j))
						If PowerRatio >= wppowtran1 Then
							PowerTerm = wppowtran2 * (PowerRatio - wppowtran1) / 0.1
						Else
							PowerTerm = 0
						End If
					Else
						PowerTerm = 0
					End If
				Else
					If POWERHH(j) >= wpgreatlev And POWERHH(Rta) >= wpgreatlev Then
						PowerRatio = Amin(POWERHH(j) / POWERHH(Rta), POWERHH(Rta) / POWERHH(j))
						If PowerRatio >= wppowtran1 Then
							PowerTerm = wppowtran2 * (PowerRatio - wppowtran1) / 0.1
						Else
							PowerTerm = 0
						End If
					Else
						PowerTerm = 0
					End If
				End If
				PowerTranTermI(j, Rta) = PowerTerm
				PowerTranTermI(Rta, j) = PowerTerm
				MinDemoc = Amin(DEMOCPOLITY(j), DEMOCPOLITY(Rta))
				DemocTermMin = MinDemoc * wpdemmin
				DemocDist = Math.Abs(DEMOCPOLITY(j) - DEMOCPOLITY(Rta))
				democtermdist = DemocDist * wpdemdist
				allyterm = AMAX(ally(j, Rta), ally(Rta, j)) * wpally
				AllyI(j, Rta) = allyterm
				AllyI(Rta, j) = allyterm
				ThreatIData(j, Rta) = THREAT(j, Rta)
				' The base threat is great power plus contiguity plus territorial dispute. Power
				' transition, alliance and democracy terms are added only when that base is
				' positive, so pairs with no base threat stay at zero.
				ThreatIPred(j, Rta) = gpowertermI(j, Rta) + ContiguityTerm + terdisputeterm
				If ThreatIPred(j, Rta) > 0 Then
					ThreatIPred(j, Rta) += PowerTranTermI(j, Rta) + AllyI(Rta, j) + DemocTermMin + democtermdist
				End If
				' A country never threatens itself.
				If Rta = j Then
					ThreatIPred(j, Rta) = 0
				End If
				' With wpthrconv=1, the predicted threat replaces the data, and the lines below
				' use it.
				If wpthrconv = 1 Then
					THREAT(j, Rta) = ThreatIPred(j, Rta)
				End If
				' Threat weighted by REAC is summed per target and floored at 0.01 after the inner
				' loop.
				sumthreatI(Rta) += THREAT(j, Rta) * REAC(j, Rta)
				' Uses the larger threat in either direction; the war probability is capped at
				' 100.
				ThreatTerm = AMAX(THREAT(j, Rta), THREAT(Rta, j)) * wpthrwar
				CWARPB(j, Rta) = cwarbase(j, Rta) + ThreatTerm
				CWARPB(j, Rta) = Amin(100, CWARPB(j, Rta))
			Next j
			sumthreatI(Rta) = AMAX(0.01, sumthreatI(Rta))
		Next Rta
		' Threats combine like independent chances, each closing its share of the gap to 100. Two
		' threats of 50 give 50, then 50+0.5*50=75, whatever the order.
		For i = 1 To NR
			THREATSENT(i) = 0
			For j = 1 To NR
				THREATSENT(i) = THREATSENT(i) + (THREAT(i, j) / 100) * (100 - THREATSENT(i))
			Next j
		Next i
		' Same combination over the column, giving threat received.
		For i = 1 To NR
			THREATREC(i) = 0
			For j = 1 To NR
				THREATREC(i) = THREATREC(i) + (THREAT(j, i) / 100) * (100 - THREATREC(i))
			Next j
		Next i
		SConcenTerm = 0
		STradeTerm = 0
		SWGDP = WGDP
		For i = 1 To NR
			' Total health spending, public plus private.
			HLEXPEND(i) = GDS(i, 2) + HLEXPENDPRIV(i)
		Next i
        For i = 1 To NR
			' Each Z value is turned into a percent by the logistic 100*e^z/(1+e^z), then clamped
			' between 0.002 and a cap for each drug. Example: z=-3 gives 4.74, cut to 3.0 for
			' amphetamines.
			AnalFunc("Amphetmanine Drug prevalence versus youth bulge and GEM", {YTHBULGE(i), GEM(i)}, Zamph, {"Youthbulge", "GEM"}, context) 'used 2000 data
            DrugAmphetamineEst(i) = AMAX(0.002, Amin(100 * (Math.Exp(Zamph) / (1 + Math.Exp(Zamph))), 3.0))
			AnalFunc("Cocaine Drug prevalence versus consumption per person, GEM and GINI", {C(i) / POP(i), GEM(i), GINIDOM(i)}, zCoke, {"C/POP", "GEM", "GINIDOM"}, context)
			DrugCocaineEst(i) = AMAX(0.002, Amin(100 * (Math.Exp(zCoke) / (1 + Math.Exp(zCoke))), 2.5))
			If ConstantDollarsYear = 2011 Then
				AnalFunc("Opiate Drug prevalence", {100 * SINCOMELT320LN(i) / POP(i), 100 * POPGT65(i) / POP(i), 100 * SPOPURBAN(i) / POP(i)}, Zopiate, {"Poverty", "POP over the age of 65", "Urbanpopulation"}, context)
			Else
				AnalFunc("Opiate Drug prevalence", {100 * SINCOMELT365LN(i) / POP(i), 100 * POPGT65(i) / POP(i), 100 * SPOPURBAN(i) / POP(i)}, Zopiate, {"Poverty", "POP over the age of 65", "Urbanpopulation"}, context)
			End If
			DrugOpiateEst(i) = AMAX(0.002, Amin(100 * (Math.Exp(Zopiate) / (1 + Math.Exp(Zopiate))), 4.0))
			AnalFunc("Prescription Drug Use prevalence versus health expenditure", {100 * (GDS(i, 2) + HLEXPENDPRIV(i)) / GDP(i)}, Zpresopioid, {"Healthexpenditure"}, context)
            DrugPrescriptionOpioidEst(i) = AMAX(0.002, Amin(100 * (Math.Exp(Zpresopioid) / (1 + Math.Exp(Zpresopioid))), 5.5))
            ' Closed-form logistic on log consumption per person and youth bulge; both must be
            ' positive for the logs.
            DrugEstTot(i) = 100 * Math.Exp(-3.498 + 0.508 * Math.Log(C(i) / POP(i)) + 1.245 * Math.Log(YTHBULGE(i))) / (1 + Math.Exp(-3.498 + 0.508 * Math.Log(C(i) / POP(i)) + 1.245 * Math.Log(YTHBULGE(i))))
			SDRUGUSEAMPHETAMINE(i) = DRUGUSEAMPHETAMINE(i)
			SDRUGUSECOCAINE(i) = DRUGUSECOCAINE(i)
			SDRUGUSEOPIATES(i) = DRUGUSEOPIATES(i)
			SDRUGUSEPRESCRIPTOPIOID(i) = DRUGUSEPRESCRIPTOPIOID(i)
			iDrugUseAmphetamine(i) = DRUGUSEAMPHETAMINE(i)
			iDrugUseCocaine(i) = DRUGUSECOCAINE(i)
			iDrugUseOpiates(i) = DRUGUSEOPIATES(i)
			iDrugUsePrescriptOpioid(i) = DRUGUSEPRESCRIPTOPIOID(i)
			iDrugUseTot(i) = (iDrugUseAmphetamine(i) + iDrugUseCocaine(i) + iDrugUseOpiates(i) + iDrugUsePrescriptOpioid(i)) / 1.12
			' The s and i copies receive the same clamped estimates; the totals are held between
			' 0.02 and 5.
			sDrugAmphetamineEst(i) = AMAX(DrugAmphetamineEst(i), 0.002)
			sDrugCocaineEst(i) = AMAX(DrugCocaineEst(i), 0.002)
			sDrugOpiateEst(i) = AMAX(DrugOpiateEst(i), 0.002)
			sDrugPrescriptionOpioidEst(i) = AMAX(DrugPrescriptionOpioidEst(i), 0.002)
			sDrugEstTot(i) = AMAX(Amin(DrugEstTot(i), 5.0), 0.02)
			iDrugAmphetamineEst(i) = AMAX(DrugAmphetamineEst(i), 0.002)
			iDrugCocaineEst(i) = AMAX(DrugCocaineEst(i), 0.002)
			iDrugOpiateEst(i) = AMAX(DrugOpiateEst(i), 0.002)
			iDrugPrescriptionOpioidEst(i) = AMAX(DrugPrescriptionOpioidEst(i), 0.002)
			iDrugEstTot(i) = AMAX(Amin(DrugEstTot(i), 5.0), 0.02)
			' Consumption per person is capped at 30.
			If C(i) / POP(i) >= 30 Then
				hhconpc(i) = 30
			Else
				hhconpc(i) = C(i) / POP(i)
			End If
			shhconpc(i) = hhconpc(i)
		Next i
        For i = 1 To NR
            Dim prevalence As Single

            AnalFunc("Human Traffic Prevalence (2015)", {POP(i), GOVEFFECT(i)}, prevalence, {"POP", "GOVEFFECT"}, context)
            ' A value of -1 marks missing data. Missing values take the estimate with zero shift;
            ' otherwise the shift is data minus estimate, so 12 against 10 gives 2.
            If HTCTPI(i) <> -1 Then
                HTCTPIShift(i) = HTCTPI(i) - prevalence
            Else
                HTCTPI(i) = prevalence
                HTCTPIShift(i) = 0.0
            End If

            ' prevalence is reused for the response estimate, handling -1 the same way.
            AnalFunc("Government response to trafficking (2015)", {POP(i), DEMOCPOLITY(i), EDSECENRG(i, 2)}, prevalence, {"POP", "POLITYCOMBINED", "EDSECENROLLGROSSFEMALE"}, context)
            If HTCGRI(i) <> -1 Then
                HTCGRIShift(i) = HTCGRI(i) - prevalence
            Else
                HTCGRI(i) = prevalence
                HTCGRIShift(i) = 0.0
            End If
        Next

        ' Call compleiton function to set various *Shift values and
        ' reset other state variables
        IfsIntlPolAllSteps(context)
	End Sub

End Module
