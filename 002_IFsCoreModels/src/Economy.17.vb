' Works out poverty rates against the national poverty line by region, age group and sex, then
' turns them into money shortfalls; it also models worker remittances, sector capacity
' utilization, and fits a lognormal consumption curve for poverty setup. Module-level arrays carry
' state between calls: RemittancesFirstYear fills RemitPerWorkerIn and RemitPerWorkerOut, and
' RemittancesAllbutFirstYear reads them later, so the first-year routine must run first. In the
' poverty routine, each region goes from the total rate, to per-age rates, to sex splits, then
' through normalization and broad-age grouping. PovertyShortfall runs only after every region has
' its counts.
Imports IFs.Data
Partial Public Module Economy
	'REEF
	'NationalPovertyLine
	'beginlist 20

	'set initial levels if not specified
	'beginlist 15	'xremit
	'beginlist 16	'xremit
	'tsinteger2

	Private Sub IFsEcoPovAgeSexNPLAllButFirst()
		' In the third index of POVRATENPL, 3 holds the total and 1 and 2 hold the two sexes;
		' every later step fills 1 and 2 from 3.
		For R = 1 To NR
			'set aggregate levels first
			If INCOMELTNPLLN(R) = 0 Then
				POVRATENPL(R, RefAGTot, 3) = 0
			Else
				' This is the percentage of the population below the line; 12 below out of 60
				' gives 20.
				POVRATENPL(R, RefAGTot, 3) = 100 * INCOMELTNPLLN(R)/POP(R)
			End If
			'note that these values will be NR=0 but both ages and sex created
			If povagesexagratnat <> 0 Then
				'From 2018 version converts national figures to IFs figures
				For a = 1 To 11
					' A nonzero povagesexagratnat scales the stored age ratios directly and skips
					' the income-based convergence below.
					PovRateRatioToRefAG_Cur = iPovRateRatioToRefAGNPL(R, a) * povagesexagratnat
					' Each age rate is the total rate times its ratio, kept between 0 and 100; a
					' total of 20 and ratio 1.3 gives 26, and a ratio of 6 gives 100.
					POVRATENPL(R, a, 3) = AMAX(0, Amin(100, POVRATENPL(R, RefAGTot, 3) * PovRateRatioToRefAG_Cur))
				Next
				GoTo PovGndDiff
			End If
			IncomeTrgt = 37.5 'Override to 37.5 in code below if commented out
			' A region whose iGDPPCP already reaches the threshold moves its ratios toward the
			' targets over 20 steps through ConvergeOverTime.
			If iGDPPCP(R) >= IncomeTrgt Then
				For a = 1 To 11
					PovRateRatioToRefAG_Cur = ConvergeOverTime(iPovRateRatioToRefAGNPL(R, a), PovRateRatioToRefAG_Trgt(a), 20)
					POVRATENPL(R, a, 3) = AMAX(0, Amin(100, POVRATENPL(R, RefAGTot, 3) * PovRateRatioToRefAG_Cur))
				Next
				GoTo PovGndDiff
			End If
			If sGDPPCP(R) >= IncomeTrgt Then
				IncTrgtCovd = 1
			Else
				' This is the share of the distance to the threshold covered so far; with iGDPPCP
				' 10 and sGDPPCP 20 it is 10/27.5 ≈ 0.36. It goes negative when income falls.
				IncTrgtCovd = (sGDPPCP(R) - iGDPPCP(R)) / (IncomeTrgt - iGDPPCP(R))
				If sGDPPCP(R) < iGDPPCP(R) Then
					' When income has fallen, the share is set to zero if any of groups 1 to 10
					' has a target below its initial ratio, so ratios stay at their initial
					' values; group 11 is not checked.
					For a = 1 To 10 'Floats if shifting towards lower gini user should be able to control by changing switch above (That snaps this off)
						If PovRateRatioToRefAG_Trgt(a) < iPovRateRatioToRefAGNPL(R, a) Then
							IncTrgtCovd = 0
						End If
					Next
				End If
			End If
			For a = 1 To 11 'User CAN fix floating variable by setting an exogenous number in ECFLEX 5 8 (from_pre_2018)
				' This is linear interpolation: a share of 1 reaches the target, and a negative
				' share moves away from it.
				PovRateRatioToRefAG_Cur = iPovRateRatioToRefAGNPL(R, a) + IncTrgtCovd * (PovRateRatioToRefAG_Trgt(a) - iPovRateRatioToRefAGNPL(R, a))
				POVRATENPL(R, a, 3) = AMAX(0, Amin(100, POVRATENPL(R, RefAGTot, 3) * PovRateRatioToRefAG_Cur))
			Next
PovGndDiff:
			'Note that these differences are now computed in smaller file ECGPLCCHNPoor
			'Note that PovGndDiffRefAG and PovGndDiffAG are really PCTP (percentage point) differences within an age group
			If povagesexnormstatic = 0 Then
				' The total handed to normalization is either the current count below the line or
				' a fixed count from iPovRatioNationalNPL times current population.
				Call PovertyNormalizeAgeGroup(R, POVRATENPL, POVCOUNTNPL, INCOMELTNPLLN(R))
			Else
				Call PovertyNormalizeAgeGroup(R, POVRATENPL, POVCOUNTNPL, iPovRatioNationalNPL(R) * POP(R))
			End If
			If INCOMELTNPLLN(R) = 0 Then
				PovGndDiffRefAG = 0
			Else
				' A regression in logs of GINIDOM, the percent share of POPle15, LABWAGESEXRAT and
				' the ratio of the two EDYRSAG15 columns. The AMAX floors keep the other logs
				' finite, but LABWAGESEXRAT must be positive.
				PovGndDiffRefAGComp = -2.3428181697428 + 2.7459268337295 * Math.Log(AMAX(0.001, GINIDOM(R))) + 2.14536874195909 * Math.Log(AMAX(0.001, 100 * POPle15(R) / POP(R))) _
						- 3.3225745577732 * Math.Log(LABWAGESEXRAT(R)) - 6.5717434673512 * Math.Log(AMAX(0.001, EDYRSAG15(R, 2) / AMAX(0.0001, EDYRSAG15(R, 1))))
				PovGndDiffRefAGComp = AMAX(0, PovGndDiffRefAGComp)
				If iPovGndDiffAGNPL(R, RefAGGnd) < 0 Then
					' For a negative initial gap, floor(gap*3) is negative, so the horizon
					' resolves to 10; a gap of -2 gives floor(-6), which is lifted to 10.
					PovGndDiffRefAG = ConvergeOverTime(iPovGndDiffAGNPL(R, RefAGGnd), 0, Amin(50, AMAX(10, Math.Floor(iPovGndDiffAGNPL(R, RefAGGnd) * 3))))
				Else
					' The computed gap gets a stored shift added, and that shift fades to zero
					' over 50 steps.
					PovGndDiffRefAG = PovGndDiffRefAGComp + ConvergeOverTime(PovGndDiffRefAGShiftNPL(R), 0, 50)
				End If
			End If
			If POVRATENPL(R, RefAGGnd, 3) = 0 Then
				POVRATENPL(R, RefAGGnd, 1) = 0
				POVRATENPL(R, RefAGGnd, 2) = 0
			Else
				If PovGndDiffRefAG >= 0 Then
					' The gap is held within ±1.5 times the total rate for that group.
					PovGndDiffRefAG = Amin(PovGndDiffRefAG, 1.5 * POVRATENPL(R, RefAGGnd, 3))
				Else
					PovGndDiffRefAG = AMAX(PovGndDiffRefAG, -1.5 * POVRATENPL(R, RefAGGnd, 3))
				End If
				' This solves total*P3 = r1*P1 + r2*P2 with r2 = r1 + d, assuming P3 = P1 + P2.
				' With total 20, P3 100, P2 50 and d 4, r1 = 18 and r2 = 22.
				POVRATENPL(R, RefAGGnd, 1) = AMAX(0, (POVRATENPL(R, RefAGGnd, 3) * POPPOVAG(R, RefAGGnd, 3) - PovGndDiffRefAG * POPPOVAG(R, RefAGGnd, 2)) / AMAX(0.000001, POPPOVAG(R, RefAGGnd, 3)))
				POVRATENPL(R, RefAGGnd, 2) = AMAX(0, PovGndDiffRefAG + POVRATENPL(R, RefAGGnd, 1))
				' Each sex rate is kept at least 20% of the other's, so the weighted average may
				' drift from the total until PovertyNormalizeGender runs.
				POVRATENPL(R, RefAGGnd, 1) = AMAX(POVRATENPL(R, RefAGGnd, 2) * 0.2, POVRATENPL(R, RefAGGnd, 1))
				POVRATENPL(R, RefAGGnd, 2) = AMAX(POVRATENPL(R, RefAGGnd, 1) * 0.2, POVRATENPL(R, RefAGGnd, 2))
			End If
			' The gap is recomputed after the clamps so other age groups follow the gap that was
			' actually applied.
			PovGndDiffRefAG = POVRATENPL(R, RefAGGnd, 2) - POVRATENPL(R, RefAGGnd, 1)
			' Initial gaps above 0.9 in size change proportionally, so going from 2 to 3 gives 0.5
			' and scales other groups' gaps by 1.5. Smaller gaps shift by percentage points
			' instead.
			If iPovGndDiffAGNPL(R, RefAGGnd) <> 0 And Math.Abs(iPovGndDiffAGNPL(R, RefAGGnd)) > 0.9 Then
				PcntChangeDiffRefAG = (PovGndDiffRefAG - iPovGndDiffAGNPL(R, RefAGGnd)) / iPovGndDiffAGNPL(R, RefAGGnd)
			Else
				' Only one of the two change variables is set here; the same test inside the loop
				' picks the matching one.
				PcntPointChangeDiffRefAG = PovGndDiffRefAG - iPovGndDiffAGNPL(R, RefAGGnd)
			End If
			For a = 1 To 11
				If a <> RefAGGnd Then
					If POVRATENPL(R, a, 3) = 0 Then
						POVRATENPL(R, a, 1) = 0
						POVRATENPL(R, a, 2) = 0
					Else
						If iPovGndDiffAGNPL(R, RefAGGnd) <> 0 And Math.Abs(iPovGndDiffAGNPL(R, RefAGGnd)) > 0.9 Then
							PovGndDiffAG = iPovGndDiffAGNPL(R, a) + PcntChangeDiffRefAG * iPovGndDiffAGNPL(R, a)
						Else
							PovGndDiffAG = iPovGndDiffAGNPL(R, a) + PcntPointChangeDiffRefAG
						End If
						If PovGndDiffAG >= 0 Then
							PovGndDiffAG = Amin(PovGndDiffAG, 1.5 * POVRATENPL(R, a, 3))
						Else
							PovGndDiffAG = AMAX(PovGndDiffAG, -1.5 * POVRATENPL(R, a, 3))
						End If
						POVRATENPL(R, a, 1) = AMAX(0, (POVRATENPL(R, a, 3) * POPPOVAG(R, a, 3) - PovGndDiffAG * POPPOVAG(R, a, 2)) / AMAX(0.000001, POPPOVAG(R, a, 3)))
						POVRATENPL(R, a, 2) = AMAX(0, PovGndDiffAG + POVRATENPL(R, a, 1))
						POVRATENPL(R, a, 1) = AMAX(POVRATENPL(R, a, 2) * 0.2, POVRATENPL(R, a, 1))
						POVRATENPL(R, a, 2) = AMAX(POVRATENPL(R, a, 1) * 0.2, POVRATENPL(R, a, 2))
					End If
				End If
			Next a
			' Gender normalization covers groups 1 to 11 before broad age groups are built from
			' POVCOUNTNPL.
			Call PovertyNormalizeGender(R, POVRATENPL, POVCOUNTNPL, POVGNDRATIONPL, 1, 11)
			Call IFsEcoPovBroadAG(R, POV15PCTNPL, POV25PCTNPL, POVCOUNTNPL, agEnd)
		Next R
		'Combines age groups 1&2 3&4 5-7 8-11
		'ECONOMY SHORT FALL National Poverty Line shortfall
		Call PovertyShortfall(POVCOUNTNPL, POVSHORTNPL, POVSHORTSEXDIFFNPL, INCOMELTNPLLN, 5.5, POVGAPNPL)
	End Sub

	Public Sub RemittancesFirstYear(ByVal NR As Integer, ByVal context As IFs.Data.IForecastContext)
		'Beginlist 15
		ReDim RemitPerWorkerIn(NR)
		ReDim RemitPerWorkerOut(NR)
		GloSumWorkIn = 0
		GloSumRemitIn = 0
		GloSumGDP = 0
		GloSumPop = 0
		Dim TablRemitOut As Single
		Dim TablRemitIn As Single
		For R = 1 To NR
			GloSumWorkIn = GloSumWorkIn + POPFOREIGNIN(R)
			GloSumRemitIn = GloSumRemitIn + XWORKREMITIN(R)
			GloSumGDP = GloSumGDP + GDP(R)
			GloSumPop = GloSumPop + POP(R)
		Next
		GloGDPPC = GloSumGDP / GloSumPop
		' This is global remittance inflow per foreign worker, expressed as a multiple of global
		' GDP per capita.
		GloAvgRemitPerWorker = GloSumRemitIn / GloSumWorkIn / GloGDPPC
		For R = 1 To NR
			If POPFOREIGNIN(R) > 0 Then
				' Outflow per foreign worker as a multiple of GDPPC; an outflow of 2 with 0.5
				' workers and GDPPC 10 gives 0.4.
				RemitPerWorkerOut(R) = XWORKREMITOUT(R) / POPFOREIGNIN(R) / GDPPC(R)
			Else
				' Regions with no workers take the ratio from a GDPPC table, so later years still
				' have a value if workers appear.
				Call XYTABL("GDP/Capita Versus Remittances Sent Out per Foreign Worker (2017)", GDPPC(R), TablRemitOut, context)
				RemitPerWorkerOut(R) = TablRemitOut
			End If
			If POPFOREIGNOUT(R) > 0 Then
				RemitPerWorkerIn(R) = XWORKREMITIN(R) / POPFOREIGNOUT(R) / GDPPC(R)
			Else
				Call XYTABL("GDP/Capita Versus Remittances Received per Worker Abroad (2017)", GDPPC(R), TablRemitIn, context)
				RemitPerWorkerIn(R) = TablRemitIn
			End If
		Next
		'beginlist 16
		For R = 1 To NR
			' Net remittance is inflow minus outflow.
			XWORKREMIT(R) = XWORKREMITIN(R) - XWORKREMITOUT(R)
		Next
	End Sub

	Public Sub RemittancesAllbutFirstYear(ByVal NR As Integer)
		'tsinteger2
		GloSumRemitIn = 0
		GloSumRemitOut = 0
		For R = 1 To NR
			' The region named "Timor-Leste" decays by 0.05 per year instead of 0.001. At IY 10
			' the factors are 0.5 and 0.99, and the first reaches its 0.05 floor at IY 19.
			If GRPS(1, R) = "Timor-Leste" Then
				'special TL timor workers to Australia
				XWORKREMITOUT(R) = POPFOREIGNIN(R) * RemitPerWorkerOut(R) * GDPPC(R) * xworkremitoutm(R) * AMAX(0.05, 1 - IY * 0.05)
			Else
				XWORKREMITOUT(R) = POPFOREIGNIN(R) * RemitPerWorkerOut(R) * GDPPC(R) * xworkremitoutm(R) * AMAX(0.05, 1 - IY * 0.001)
			End If
			' Outflow is capped at 20% of GDP.
			XWORKREMITOUT(R) = Amin(XWORKREMITOUT(R), 0.2 * GDP(R))
			XWORKREMITIN(R) = POPFOREIGNOUT(R) * RemitPerWorkerIn(R) * GDPPC(R) * xworkremitinm(R) * AMAX(0.05, 1 - IY * 0.001)
			GloSumRemitOut = GloSumRemitOut + XWORKREMITOUT(R)
			GloSumRemitIn = GloSumRemitIn + XWORKREMITIN(R)
		Next
		' Both sides are rescaled to the smaller world total so inflows equal outflows; outflows
		' of 100 against inflows of 80 scale every outflow by 0.8.
		GloSumRemit = Amin(GloSumRemitOut, GloSumRemitIn)
		For R = 1 To NR
			XWORKREMITOUT(R) = XWORKREMITOUT(R) * GloSumRemit / GloSumRemitOut
			XWORKREMITIN(R) = XWORKREMITIN(R) * GloSumRemit / GloSumRemitIn
		Next
		For R = 1 To NR
			XWORKREMIT(R) = XWORKREMITIN(R) - XWORKREMITOUT(R)
		Next
	End Sub

	Private Sub PovertyShortfall(ByVal PovCountVec(,,) As Single, ByVal PovShortVec(,,) As Single, ByVal PovShortSexDiffVec(,) As Single,
						 ByVal PovNationalHCVec() As Single, ByVal Povline As Single, ByVal PovGapVal() As Single)
		Dim A As Integer
		Dim R As Integer
		Dim ShortVal As Single
		For R = 1 To NR
			If PovNationalHCVec(R) > 0 Then
				' This is the annual shortfall per person below the line; a line of 5.5, gap 20,
				' population 100 and count 25 gives 365*5.5*0.2*4/1000 ≈ 1.61.
				ShortVal = 365 * Povline * (PovGapVal(R) / 100) * POP(R) / PovNationalHCVec(R) / 1000 'annual billion 2005$ short fall in consumption if everyone living on poverty threshold
			Else
				ShortVal = 0
			End If
			' Group 11 holds the running totals, so it is zeroed before accumulation.
			PovShortVec(R, 11, 1) = 0
			PovShortVec(R, 11, 2) = 0 'Where 3 is the short fall of National Povevery Line Relative to Poorest incomes Use 11 here
			PovShortVec(R, 11, 3) = 0
			PovShortSexDiffVec(R, 11) = 0
			For a = 1 To 10 'Stop at 10 only ignor 11 here
				PovShortVec(R, a, 1) = PovCountVec(R, a, 1) * ShortVal
				PovShortVec(R, a, 2) = PovCountVec(R, a, 2) * ShortVal
				PovShortVec(R, a, 3) = PovShortVec(R, a, 1) + PovShortVec(R, a, 2)
				' Only an excess of sex 2 over sex 1 is counted; a negative difference counts as
				' zero.
				PovShortSexDiffVec(R, a) = AMAX(0, PovShortVec(R, a, 2) - PovShortVec(R, a, 1))
				PovShortVec(R, 11, 1) = PovShortVec(R, 11, 1) + PovShortVec(R, a, 1)
				PovShortVec(R, 11, 2) = PovShortVec(R, 11, 2) + PovShortVec(R, a, 2) 'Where 3 is the short fall of National Povevery Line Relative to Poorest incomes Use 11 here
				PovShortSexDiffVec(R, 11) = PovShortSexDiffVec(R, 11) + PovShortSexDiffVec(R, a)
			Next a
			PovShortVec(R, 11, 3) = PovShortVec(R, 11, 1) + PovShortVec(R, 11, 2)
		Next R
	End Sub

	'beginlist 2
	'END Data Set
	Private Sub CapacityUtil(ByVal R As Integer)
		'1 =ag,2=en Operation here
		Dim S As Integer
		Dim capadj As Single
		Dim CAPUTA As Single
		' The arrays are allocated on the first call of year 1, which must be for region 1.
		If IY = 1 And R = 1 Then
			ReDim SCAPUT(NR, NSec)
			ReDim SCaputErr(NR, NSec)
		End If
		For S = 1 To NSec
			If IY = 1 Then
				SCAPUT(R, S) = caputtar
				SCaputErr(R, NSec) = 0
			Else
				' Sectors above 2 are always adjusted; sectors 1 and 2 are adjusted only when agon
				' or enon is below 0.9, and otherwise stay at caputtar.
				If S > 2 Or (S = 1 And agon < 0.9) Or (S = 2 And enon < 0.9) Then
					StBase(R, S) = zsp(R, S) + ims(R, S) * GDPPOT(R) / GDPI(R)
					' This is the relative gap between desired stock and SST; with StBase 100,
					' dstl 0.2, SST 15 and igdprcor 0 it is 0.05.
					capadj = (dstl * StBase(R, S) - SST(R, S) * (1 + igdprcor(R))) / StBase(R, S)
					' The current error and its change since the last step, kept in SCaputErr, go
					' to ADJSTR to get the multiplier CAPUTA.
					Call ADJSTR(1, capadj, capadj - SCaputErr(R, S), 0.1, 0.2, CAPUTA)
					CAPUT(R, S) = SCAPUT(R, S) * CAPUTA
					' The result is blended 10% toward caputtar, then clamped to 0.5 to 1.2.
					CAPUT(R, S) = CAPUT(R, S) * 0.9 + caputtar * 0.1
					CAPUT(R, S) = Amin(1.2, AMAX(0.5, CAPUT(R, S)))
					SCaputErr(R, S) = capadj
					SCAPUT(R, S) = CAPUT(R, S)
				Else 'not Active
					CAPUT(R, S) = caputtar
					SCAPUT(R, S) = CAPUT(R, S)
				End If
			End If
		Next
	End Sub
	''' <summary>
	''' Whatever the names say, ConsumeSTD holds the lognormal mu and ZcdfQ holds sigma, derived
	''' from the Gini as sqrt(2)·Φ⁻¹((G+1)/2). Mu is then placed so the headcount share falls below
	''' the annual threshold.
	''' </summary>
	Private Sub PovRatInit(ByVal PovHC As Single, ByVal PopHC As Single, ByVal GiniInd As Single, ByVal ConsumptionTot As Single, ByVal PPPConversion As Single,
				   ByVal PovThreshold As Single, ByVal PovGapVal As Single, ByRef PovGapShiftVal As Single, ByRef NSNARatThreshold As Single, ByVal ThreshName As String,
				   ByVal PovThresholdComp As Single, ByRef NSNARatComp As Single, ByVal CompName As String, ByVal NoPoorComp As Boolean, ByVal GRPSName As String, ByVal context As IFs.Data.IForecastContext, Optional ByVal ComputePovGap As Boolean = False)
		Dim MaxNSNARatThreshold As Single
		'PovHC and PopHC must be fractions
		Dim PovHCC As Single
		Dim ZcdfP As Single
		Dim ZcdfQ As Single
		Dim ConsumeSTD As Single
		Dim ConsumeMean As Single
		Dim ConsEmean As Single
		Dim PovGap As Single
		PovHCC = Amin(0.99, PovHC / AMAX(0.0001, PopHC))
		ZcdfP = CalcNormalInverse(PovHCC, 0.0, 1.0)
		' Z is floored at -3 so tiny headcounts do not push mu to extremes.
		ZcdfP = AMAX(-3, ZcdfP)
		ZcdfQ = Math.Sqrt(2.0) * CalcNormalInverse((GiniInd + 1.0) / 2.0, 0.0, 1.0)
		ConsumeSTD = Math.Log(365.0 * PovThreshold) - ZcdfQ * ZcdfP
		' An exponent above 709 is replaced by 709 before Exp is called.
		If ConsumeSTD + 0.5 * ZcdfQ ^ 2.0 > 709 Then
			ConsumeMean = Math.Exp(709)
		Else
			ConsumeMean = Math.Exp(ConsumeSTD + 0.5 * ZcdfQ ^ 2.0)
		End If
		Dim tmp As Single = CalcLogNormalCDF(365.0 * PovThreshold, ConsumeSTD + ZcdfQ ^ 2.0, ZcdfQ)
		' Lognormal poverty gap, in percent: headcount minus (mean/threshold) times the CDF at the
		' threshold with mu + sigma² and sigma.
		PovGap = AMAX(0, PovHCC - ConsumeMean / (365.0 * PovThreshold) * tmp) * 100.0
		' The supplied gap is replaced by a positive computed gap only when ComputePovGap is set;
		' otherwise the shift holds the gap between data and the computed value.
		If ComputePovGap AndAlso PovGap > 0 Then
			PovGapVal = PovGap
		End If
		' The shift records how far the supplied gap sits from the fitted gap.
		PovGapShiftVal = PovGapVal - PovGap
		ConsEmean = ConsumptionTot / AMAX(0.0001, PopHC)
		ConsEmean = ConsEmean * PPPConversion
		' This is the fitted mean over 1000, divided by per-capita consumption converted with
		' PPPConversion.
		NSNARatThreshold = ConsumeMean / 1000 / AMAX(0.0001, ConsEmean)
		If NoPoorComp And PovHCC > 0 Then
			' The comparison threshold uses the same sigma but assumes only 0.1% of people fall
			' below it.
			ZcdfP = CalcNormalInverse(0.001, 0.0, 1.0)
			ZcdfQ = Math.Sqrt(2.0) * CalcNormalInverse((GiniInd + 1.0) / 2.0, 0.0, 1.0)
			ConsumeSTD = Math.Log(365.0 * PovThresholdComp) - ZcdfQ * ZcdfP
			If ConsumeSTD + 0.5 * ZcdfQ ^ 2.0 > 709 Then
				ConsumeMean = Math.Exp(709)
			Else
				ConsumeMean = Math.Exp(ConsumeSTD + 0.5 * ZcdfQ ^ 2.0)
			End If
			ConsEmean = ConsumptionTot / AMAX(0.0001, PopHC)
			ConsEmean = ConsEmean * PPPConversion
			NSNARatComp = ConsumeMean / 1000 / AMAX(0.0001, ConsEmean)
		End If
		If Not context.HistoricMode Then
			'STATIC INTERACTS NEED TO BE DEFINED WITH DIFFERENT VARIABLE NAMES
			If ThreshName = "NSNARAT32" Then
				MaxNSNARatThreshold = 2.5
			End If
			If ThreshName = "NSNARAT365" Then
				MaxNSNARatThreshold = 2.5
			End If
			If ThreshName = "NSNARAT55" Then
				MaxNSNARatThreshold = 3.5
			End If
			If ThreshName = "NSNARAT55" Then
				MaxNSNARatThreshold = 3.5
			End If
			If ThreshName = "NSNARATNPL" Then
				' For the national line the ratio limit scales with the threshold; a threshold of
				' 5.7 gives 4.5, with a floor of 2.
				MaxNSNARatThreshold = AMAX(2, 1.5 * PovThreshold / 1.9)
			End If
			' The warning prints only in development mode and only when the headcount is positive.
			If NSNARatThreshold / NSNARatComp > MaxNSNARatThreshold And PovHCC > 0 And context.DevelopmentMode Then
				Debug.Print(GRPSName & ", " & ThreshName & "= " & NSNARatThreshold & ", " & CompName & "= " & NSNARatComp & "Warning: This can produce problems in poverty calculations.")
			End If
		End If
	End Sub
	Private Sub PovertyShortfallDistribution()
		Dim R As Integer
		Dim ShortReci As Single
		ShortReci = 0
		For R = 1 To NR
			' Only regions with positive globalfundsrecipients enter the total; shares of other
			' regions are left as they were.
			If globalfundsrecipients(R) > 0 Then
				ShortReci = ShortReci + POVSHORT(R, 11, 3)
			End If
		Next
		' If no recipient has a shortfall, every share is left unchanged.
		If ShortReci > 0 Then
			For R = 1 To NR
				If globalfundsrecipients(R) > 0 Then
					POVSHORTShare(R) = POVSHORT(R, 11, 3) / ShortReci
				End If
			Next
		End If
	End Sub
	Private Sub FinMinMaxInfluence(ByRef MinVal As Single, ByRef MaxVal As Single, ByRef cntx As IFs.Data.IForecastContext)
		'So that we have a min and max for normalization
		Dim T As Integer
		' Years are sorted so position T lines up with the values returned for each
		' "region;region" key.
		Dim YEARS = cntx.GetYearsDyad("SeriesInfluence").OrderBy(Function(r) r).ToArray()
		Dim jointindex = cntx.GetDiceDyad("SeriesInfluence", YEARS)
		' These starting values remain if no pair has a value in any year.
		MinVal = 9999
		MaxVal = -9999
		For Each RegionIdx In cntx.Regionalization.Keys
			For Each Region In cntx.Regionalization.Keys
				' Every ordered pair of distinct regions is scanned, so both directions count.
				If Not RegionIdx = Region Then
					For T = 0 To YEARS.Count - 1
						If jointindex(RegionIdx + ";" + Region)(T).HasValue Then
							If jointindex(RegionIdx + ";" + Region)(T) < MinVal Then
								MinVal = (jointindex(RegionIdx + ";" + Region)(T))
							End If
							If jointindex(RegionIdx + ";" + Region)(T) > MaxVal Then
								MaxVal = (jointindex(RegionIdx + ";" + Region)(T))
							End If
						End If
					Next T
				End If
			Next
		Next
	End Sub

	Partial Public Class GDPAggregator
		Inherits DefaultSumAggregator
	End Class

	<RebuildsVariable("GDP", AggregatorType:=GetType(GDPAggregator))>
	<ImportsAsset("CPOP")>
	Public Function RebuildGDP(context As IRebuildContext) As IDataframe
		' Rebuild returns only base-year GDP data, summed across regions by GDPAggregator through
		' its inherited default.
		Return context.Query("GDP").Filter(BaseYearOnly).Execute()
	End Function

	''' <summary>
	''' The body is empty, so nothing is set up at this stage.
	''' </summary>
	<IFsModelInit(ExecutionStage.EconomyRebuild)>
	Public Sub Configure(context As IFs.Data.IRebuildContext)

	End Sub

	<IFsModelInit(ExecutionStage.Economy)>
	Public Sub Configure(context As IFs.Data.IForecastContext)

	End Sub

End Module
