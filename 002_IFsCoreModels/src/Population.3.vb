' Splits five-year age cohorts into single years of age and derives each region's yearly
' population totals from them. Pop_AgeYear weights one cohort and its neighbours to estimate a
' single age. IFsPOPSpreadAgeDst calls it for every age of a region, then rescales each group of
' five so it adds back to its cohort, which fills fagedst. ifsPOPAllYears works region by region.
' It rebuilds totals from agedst and computes growth, median age (using fagedst), HIV and AIDS
' rates with a rolling ten-year history, labour need, age-group counts, an adapting retirement age
' and household size. The first year (IY = 1) sets base values that later years read, such as
' HIVAIDSRI, AIDSDthRateI, WorkAgeRetireI and CalIAdj.
#Region "Imports"

Option Explicit On


Imports System.Math
Imports IFs.Data

#End Region

Partial Public Module Population
#Region "Declarations"
	''' End agedst declarations in Common

	''' <summary>
	''' Begin Begin 1 year agedst declaration in Common
	''' </summary>

	'start POP declarations in Common

	Private sHHSIZE As Single?()
	''' <summary>
	''' Read through .Value in household sizing, so each region's entry must be set before a year
	''' after the first runs.
	''' </summary>
	Private HHSizeShift As Single?()
	''' <summary>
	''' Household size growth rate, carried from year to year and smoothed there, so each year's
	''' change is limited to plus or minus 5 percent.
	''' </summary>
	Private HHSizeGR As Single?()

#End Region

#Region "Population_AgeYear"
	''' <summary>
	''' Estimates one single-year age from agedst(cohort, Rno, Sex), where cohort c covers ages 5c-5
	''' to 5c-1. In each branch the weights on the age's own cohort add up to 1 over its five ages,
	''' and those on the neighbours add up to 0. The five single years therefore sum to the cohort,
	''' and the neighbours only shape the slope. Any age outside the handled ranges returns 0.
	''' </summary>
	Function Pop_AgeYear(ageyear As Integer, Rno As Integer, Sex As Integer) As Single
		Dim agedata As Single = 0
		Dim ac, ab, b, a, d As Double
		Dim Cn As Integer
		Dim per, peg As Double

		' The first two and last two age groups have no cohort on one side, so they use lopsided
		' weight sets drawn only from the cohorts that exist.
		Select Case ageyear
			Case 0 To 4
				b = agedst(1, Rno, Sex)
				a = agedst(2, Rno, Sex)
				ac = agedst(3, Rno, Sex)
				d = agedst(4, Rno, Sex)

				Select Case ageyear
					Case 0
						agedata = CType((0.3616 * b - 0.2768 * a + 0.1488 * ac - 0.0336 * d), Single)
					Case 1
						agedata = CType((0.264 * b - 0.096 * a + 0.04 * ac - 0.008 * d), Single)
					Case 2
						agedata = CType((0.184 * b + 0.04 * a - 0.032 * ac + 0.008 * d), Single)
					Case 3
						agedata = CType((0.12 * b + 0.136 * a - 0.072 * ac + 0.016 * d), Single)
					Case 4
						agedata = CType((0.0704 * b + 0.1968 * a - 0.0848 * ac + 0.0176 * d), Single)
				End Select
			Case 5 To 9
				ab = agedst(1, Rno, Sex)
				b = agedst(2, Rno, Sex)
				a = agedst(3, Rno, Sex)
				ac = agedst(4, Rno, Sex)

				Select Case ageyear
					Case 5
						agedata = CType((0.0336 * ab + 0.2272 * b - 0.0752 * a + 0.0144 * ac), Single)
					Case 6
						agedata = CType((0.008 * ab + 0.232 * b - 0.048 * a + 0.008 * ac), Single)
					Case 7
						agedata = CType((-0.008 * ab + 0.216 * b - 0.008 * a), Single)
					Case 8
						agedata = CType((-0.016 * ab + 0.184 * b + 0.04 * a - 0.008 * ac), Single)
					Case 9
						agedata = CType((-0.0176 * ab + 0.1408 * b + 0.0912 * a - 0.0144 * ac), Single)
				End Select
			Case 10 To 89
				'in splitting into years, ab, a, b, c, and d cohort members
				Cn = 1 + ageyear \ 5
				per = agedst(Cn - 2, Rno, Sex)
				ab = agedst(Cn - 1, Rno, Sex)
				b = agedst(Cn, Rno, Sex)
				a = agedst(Cn + 1, Rno, Sex)
				ac = agedst(Cn + 2, Rno, Sex)
				Select Case ageyear Mod 5
					Case 0
						agedata = CType((-0.0128 * per + 0.0848 * ab + 0.1504 * b - 0.024 * a + 0.0016 * ac), Single)
					Case 1
						agedata = CType((-0.0016 * per + 0.0144 * ab + 0.2224 * b - 0.0416 * a + 0.0064 * ac), Single)
					Case 2
						agedata = CType((0.0064 * per - 0.0336 * ab + 0.2544 * b - 0.0336 * a + 0.0064 * ac), Single)
					Case 3
						agedata = CType((0.0064 * per - 0.0416 * ab + 0.2224 * b + 0.0144 * a - 0.0016 * ac), Single)
					Case 4
						agedata = CType((0.0016 * per - 0.024 * ab + 0.1504 * b + 0.0848 * a - 0.0128 * ac), Single)
				End Select
			Case 90 To 94
				'remaining sinfle year of age ahead of age onset interval from 90 to 94
				Cn = 1 + ageyear \ 5
				per = agedst(Cn - 2, Rno, Sex)
				ab = agedst(Cn - 1, Rno, Sex)
				b = agedst(Cn, Rno, Sex)
				a = agedst(Cn + 1, Rno, Sex)
				Select Case ageyear
					Case 90
						agedata = CType((-0.0144 * per + 0.0912 * ab + 0.1408 * b - 0.0176 * a), Single)
					Case 91
						agedata = CType((-0.008 * per + 0.04 * ab + 0.184 * b - 0.016 * a), Single)
					Case 92
						agedata = CType((-0.008 * ab + 0.216 * b - 0.008 * a), Single)
					Case 93
						agedata = CType((0.008 * per - 0.048 * ab + 0.232 * b + 0.008 * a), Single)
					Case 94
						agedata = CType((0.0144 * per - 0.0752 * ab + 0.2272 * b + 0.0336 * a), Single)
				End Select
			Case 95 To 99
				' Ages 95 to 99 give Cn = 20, the own cohort, with three cohorts below it.
				Cn = 1 + ageyear \ 5
				peg = agedst(Cn - 3, Rno, Sex)
				per = agedst(Cn - 2, Rno, Sex)
				ab = agedst(Cn - 1, Rno, Sex)
				b = agedst(Cn, Rno, Sex)
				Select Case ageyear
					Case 95
						agedata = CType((0.0176 * peg - 0.0848 * per + 0.1968 * ab + 0.0704 * b), Single)

					Case 96
						agedata = CType((0.016 * peg - 0.072 * per + 0.136 * ab + 0.12 * b), Single)
					Case 97
						agedata = CType((0.008 * peg - 0.032 * per + 0.04 * ab + 0.184 * b), Single)
					Case 98
						agedata = CType((-0.008 * peg + 0.04 * per - 0.096 * ab + 0.264 * b), Single)
					Case 99
						agedata = CType((-0.0336 * peg + 0.1488 * per - 0.2768 * ab + 0.3616 * b), Single)
				End Select
			Case 100 To NAges - 1
				' Each age from 100 on gets one fifth of its cohort, with no shaping; for ages 100
				' to 104 that cohort is Cn = 21.
				Cn = 1 + ageyear \ 5
				agedata = CType((agedst(Cn, Rno, Sex) * 0.2), Single)

		End Select

		Return agedata
	End Function

#End Region

#Region "Population_Cases"
	''' <summary>
	''' Runs once per forecast year. It reads agedst and fagedst and writes the region-level
	''' population, HIV, labour, retirement and household variables. Loops over regions run in
	''' sequence because later loops read values the earlier ones set, such as POP and HIVRATE.
	''' </summary>
	Public Sub ifsPOPAllYears(context As IForecastContext)
		Dim i As Integer
		Dim M As Integer
		' This module models population in Impact for all years.
		Dim alpvar As Single

		Dim aist As Single

		Dim ageavg As Single
		Dim arci As Single

		Dim lacp3, lacp2 As Double
		Dim lace0, lace1, lace2 As Single

		Dim arc As Single
		Dim mpcold As Single

		WPOP = 0.0 ' base year population model

		For i = 1 To NR
			' In the first year POP keeps its loaded value. After that it is rebuilt as the sum of
			' both sexes over all cohorts and floored at 0.001.
			If IY > 1 Then
				POP(i) = 0.0

				For j = 1 To NCOHORTS
					POP(i) = POP(i) + agedst(j, i, 1) + agedst(j, i, 2)
				Next

				POP(i) = AMAX(0.001, POP(i))
				If ifsexomodelid > 0 Then Call ReplaceVarWithExogenousForecastxReg("POP", "", "", CStr(FirstYear + IY - 1), i, context, False, 0, -5)
			End If
		Next i

           Call MigrationGross(context)
		For i = 1 To NR

			' Birth and death rates are per thousand, so dividing by 1000 and multiplying by 100
			' gives percent, to which migration is added. The result is clamped to the range -2 to
			' 7.
			POPR(i) = (SCBR(i) - SCDR(i)) / 1000 * 100 + MIGRATE(i)

			POPR(i) = Amin(7.0F, AMAX(-2, POPR(i)))

			WPOP += POP(i)

			' POPMEDAGE first holds the running count of people in lower cohorts. Once the cohort
			' that crosses half the population is found, it is replaced by an age.
			POPMEDAGE(i) = 0.0
			For ad = 1 To NCOHORTS

				If POPMEDAGE(i) + agedst(ad, i, 1) + agedst(ad, i, 2) < POP(i) / 2 Then
					POPMEDAGE(i) = POPMEDAGE(i) + agedst(ad, i, 1) + agedst(ad, i, 2)
				Else
					' Single-year interpolation runs only for cohorts 3 to NCOHORTS - 1. It steps
					' through ages ad*5-5 up to ad*5-1. At the crossing age it adds the fraction
					' of that age's population still needed to reach half. Example: at age 30, if
					' 40 more are needed from 80 people, the median is 30.5.
					If ad > 2 AndAlso ad < NCOHORTS Then
						For M = 5 To 1 Step -1
							If POPMEDAGE(i) + fagedst(ad * 5 - M, i, 1) + fagedst(ad * 5 - M, i, 2) < POP(i) / 2 Then
								POPMEDAGE(i) = POPMEDAGE(i) + fagedst(ad * 5 - M, i, 1) + fagedst(ad * 5 - M, i, 2)
							Else
								POPMEDAGE(i) = ad * 5 - M + (POP(i) / 2 - POPMEDAGE(i)) / (fagedst(ad * 5 - M, i, 1) + fagedst(ad * 5 - M, i, 2))
								Exit For
							End If
						Next
					End If
					Exit For
				End If
			Next
		Next i

		Call SavingsDemogAdj()
'start hivproc proc
		If IY > 1 Then
			For i = 1 To NR
				'calc new hivrate
				If IY <= 4 AndAlso BaseYear + IY <= hivpeakyr(i) Then
					If SHIVRate(i) < hivpeakr(i) AndAlso hivincr(i) < 1 Then
						arci = 1
					Else
						arci = hivincr(i)
					End If

					HIVRATE(i) = SHIVRate(i) * (1 + arci / 100)
					HIVRATE(i) = Amin(HIVRATE(i), AMAX(0, hivpeakr(i)))
				ElseIf IY > 4 AndAlso BaseYear + IY <= hivpeakyr(i) Then
					arc = CType(hivpeakyr(i) - (BaseYear + IY), Single) / CType(hivpeakyr(i) - BaseYear, Single)
					If SHIVRate(i) < hivpeakr(i) AndAlso hivincr(i) < 1 Then
						arci = 1

					Else
						arci = hivincr(i)
					End If

					HIVRATE(i) = SHIVRate(i) * (1 + arci * arc / 100 * hivm(i))
					HIVRATE(i) = Amin(HIVRATE(i), AMAX(0, hivpeakr(i)))

				Else
					' After the peak the previous year's rate is cut by hivtadvr percent for each
					' year since the peak. Example: with hivtadvr = 10, the factors are 0.9, 0.8
					' and 0.7 in the first three years, and they compound because SHIVRate carries
					' forward.
					If BaseYear + IY > hivpeakyr(i) Then
						alpvar = hivtadvr / 100 * (BaseYear + IY - hivpeakyr(i))

					Else
						alpvar = hivtadvr / 100 * IY
					End If

					HIVRATE(i) = SHIVRate(i) * AMAX(0.0F, 1.0F - alpvar)
				End If

				SHIVRate(i) = HIVRATE(i)

				' HIVRateL is a ten-year window with the newest rate in slot 10, so slot 1 drops
				' out each year.
				For l = 1 To 9
					HIVRateL(i, l) = HIVRateL(i, l + 1)
				Next
				HIVRateL(i, 10) = HIVRATE(i)
			Next
		End If

		For i = 1 To NR
			HIVCASES(i) = POP(i) * HIVRATE(i) / 100

			' The first year fills the ten-year history backwards from the current rate. If
			' hivincr is zero or negative, slots 9 and 8 each step by 1 - hivincr/100 and earlier
			' slots each rise by 10 percent. Otherwise each earlier slot is 90 percent of the one
			' after it.
			If 1 = IY Then
				AIDSDthRateI(i) = AIDSDTHS(i) / POP(i)

				AIDSDRATE(i) = AIDSDthRateI(i) * 100
				SAIDSDRATE(i) = AIDSDRATE(i)
				incaidsdths(i) = 0

				HIVRateL(i, 10) = HIVRATE(i)
				If hivincr(i) <= 0 Then
					HIVRateL(i, 9) = HIVRateL(i, 10) * (1 - hivincr(i) / 100)
					HIVRateL(i, 8) = HIVRateL(i, 9) * (1 - hivincr(i) / 100)
					For l = 7 To 1 Step -1
						HIVRateL(i, l) = CType(HIVRateL(i, l + 1) * 1.1, Single)
					Next
				Else
					For l = 9 To 1 Step -1
						HIVRateL(i, l) = CType(HIVRateL(i, l + 1) * 0.9, Single)
					Next
				End If

				HIVRateMAvg(i) = 0.0
				For l = 1 To 10
					HIVRateMAvg(i) = HIVRateMAvg(i) + HIVRateL(i, l)
				Next

				HIVRateMAvg(i) /= 10
				' The ratio of HIV rate to AIDS death rate is fixed in the first year, clamped
				' between 3 and 1000, and divides the HIV rate in every later year.
				HIVAIDSRI(i) = AMAX(3.0F, Amin(1000.0F, HIVRATE(i) / AMAX(0.001, AIDSDRATE(i))))
			Else

				HIVRateMAvg(i) = 0.0
				For l = 1 To 10
					HIVRateMAvg(i) += HIVRateL(i, l)
				Next

				HIVRateMAvg(i) /= 10
				' The later-year death rate is the HIV rate divided by the base ratio, times
				' aidsdratem, reduced by aidsdrtadvr percent compounded over IY years.
				AIDSDRATE(i) = CType(HIVRATE(i) / HIVAIDSRI(i) * aidsdratem(i) * Pow(1 - aidsdrtadvr / 100, IY), Single)

				SAIDSDRATE(i) = AIDSDRATE(i)
				AIDSDTHS(i) = POP(i) * AIDSDRATE(i) / 100
				' Extra deaths relative to the base-year death rate applied to the current
				' population. Negative values are moved toward 0 using mortconv / 2.
				incaidsdths(i) = AIDSDTHS(i) - AIDSDthRateI(i) * POP(i)

			End If

			SAIDSDTHSCM(i) += AIDSDTHS(i)
			AIDSDTHSCM(i) = SAIDSDTHSCM(i)

			If incaidsdths(i) < 0 Then
			    incaidsdths(i) = ConvergeOverTime(incaidsdths(i), 0, mortconv / 2)
			End If
			'start clneed proc
		Next

		For i = 1 To NR
			CLNEED(i) = 0
			If IY > 1 Then POP(i) = 0

			For tc = 1 To NCOHORTS

				' POP is summed again here without the 0.001 floor, and the exogenous replacement
				' is applied again afterwards.
				If IY > 1 Then POP(i) = POP(i) + agedst(tc, i, 1) + agedst(tc, i, 2)
				' Labour need weights each cohort's total by clage and the regional clnf, and is
				' then multiplied by 1000. In the first year, CalIAdj records how much the need
				' exceeds CLAVAL, or 1 if it does not.
				CLNEED(i) += CType(((agedst(tc, i, 1) + agedst(tc, i, 2)) * clage(tc) * clnf(i)), Single)

			Next

			If ifsexomodelid > 0 AndAlso IY > 1 Then Call ReplaceVarWithExogenousForecastxReg("POP", "", "", CStr(FirstYear + IY - 1), i, context, False, 0, -5)

			CLNEED(i) = CLNEED(i) * 1000
			If 1 = IY Then
				If CLAVAL(i) < CLNEED(i) Then
					CalIAdj(i) = CLNEED(i) / CLAVAL(i)
				Else
					CalIAdj(i) = 1.0
				End If
			End If
			'start russagedst proc

			POPLE15(i) = 0.0
			POPGT65(i) = 0.0
			YTHBULGE(i) = 0.0
			POTSUPRAT(i) = 0.0
			lacp2 = 0.0D
			lacp3 = 0.0D
			' Cohorts 1 to 3 are ages 0 to 14, and cohorts 14 onward are ages 65 and over.
			For r = 1 To 3
				POPLE15(i) = POPLE15(i) + agedst(r, i, 1) + agedst(r, i, 2)
			Next

			For gy = 14 To NCOHORTS
				POPGT65(i) = POPGT65(i) + agedst(gy, i, 1) + agedst(gy, i, 2)
			Next

			POP15TO65(i) = POP(i) - POPLE15(i) - POPGT65(i)
			SPOPLE15(i) = POPLE15(i)
			sPOP15TO65(i) = POP15TO65(i)
			' After the first year, the pre-work group is cohort 1 plus single ages 5 to
			' workageentry - 1. The retired group starts at workageretire, which CType to Integer
			' rounds to the nearest whole age rather than truncating.
			If IY > 1 Then
				If workageretirendpctuse(i) > 0 Then workageretire(i) = CType(sworkageretire(i), Single)

				XYTABL("Age Versus Differential Marginal Propensity to Consume Old", (workageentry(i) + workageretire(i)) / 2, mpcold, context)
				POPPREWORK(i) = (agedst(1, i, 1) + agedst(1, i, 2))
				POPRETIRED(i) = 0.0

				For yc = 5 To CType(workageentry(i), Integer) - 1
					POPPREWORK(i) = POPPREWORK(i) + fagedst(yc, i, 1) + fagedst(yc, i, 2)
				Next

				' The endogenous retirement age uses life expectancy, but never less than 85, with
				' the consumption gap 100 - mpcold looked up at the midpoint of working life.
				WORKAGERETIREND(i) = CType(RetirementAgeToPreserveSavingsRate(AMAX(SLIFEXP(i, 3), 85), 100 - mpcold, workageentry(i), savingsdiscountrt(i)), Single)

				' The retirement age moves half the gap between its target shift and its current
				' shift from WorkAgeRetireI, and downward moves are cut to a tenth. Example:
				' target 70, base 65, use 50 percent gives lace0 = 2.5. A current age of 66 then
				' moves to 66.75, while a current age of 68 moves by only -0.025.
				If workageretirendpctuse(i) > 0 Then
					lace0 = (WORKAGERETIREND(i) - WorkAgeRetireI(i)) * workageretirendpctuse(i) / 100
					lace1 = workageretire(i) - WorkAgeRetireI(i)
					lace2 = (lace0 - lace1) / 2
					If lace2 < 0 Then lace2 /= 10
					workageretire(i) += lace2

					sworkageretire(i) = workageretire(i)
				End If

				For ax = CType(workageretire(i), Integer) To NAges
					POPRETIRED(i) = POPRETIRED(i) + fagedst(ax, i, 1) + fagedst(ax, i, 2)
				Next

			Else
				' The first year uses the fixed cohort bounds of 0 to 14 and 65 and over, and
				' records the starting retirement age as WorkAgeRetireI.
				POPPREWORK(i) = 0.0
				POPRETIRED(i) = 0.0
				For a = 1 To 3
					POPPREWORK(i) = POPPREWORK(i) + agedst(a, i, 1) + agedst(a, i, 2)
				Next

				For b = 14 To NCOHORTS
					POPRETIRED(i) = POPRETIRED(i) + agedst(b, i, 1) + agedst(b, i, 2)
				Next
				XYTABL("Age Versus Differential Marginal Propensity to Consume Old", (workageentry(i) + workageretire(i)) / 2, mpcold, context)
				WORKAGERETIREND(i) = CType(RetirementAgeToPreserveSavingsRate(AMAX(LIFEXP(i, 3), 85), 100 - mpcold, workageentry(i), savingsdiscountrt(i)), Single)

				sworkageretire(i) = workageretire(i)
				WorkAgeRetireI(i) = workageretire(i)
			End If

			POPPREWORK(i) = CType(Math.Round(POPPREWORK(i), 6), Single)
			POPRETIRED(i) = CType(Math.Round(POPRETIRED(i), 6), Single)
			' Working-age population is what remains after the pre-work and retired groups are
			' taken out, with all three rounded to six decimals.
			POPWORKING(i) = CType(Math.Round(POP(i) - POPPREWORK(i) - POPRETIRED(i), 6), Single)

			For yah = 4 To 6
				lacp2 = lacp2 + agedst(yah, i, 1) + agedst(yah, i, 2)
			Next

			For im = 4 To NCOHORTS
				lacp3 = lacp3 + agedst(im, i, 1) + agedst(im, i, 2)
			Next

			' Youth bulge is cohorts 4 to 6 (ages 15 to 29) divided by everyone aged 15 and over.
			' The potential support ratio is workers per retiree, with a floor of 0.001 on the
			' divisor.
			YTHBULGE(i) = CType(lacp2 / AMAX(lacp3, 0.001), Single)
			POTSUPRAT(i) = CType(POPWORKING(i) / AMAX(POPRETIRED(i), 0.001), Single)

			'start hholdrc proc
			If IY > 1 Then
				If context.HistoricMode Then
					' The table converts the percentage of pre-work population into household
					' intensity, whose inverse gives a target household size. HHSizeShift is
					' passed through ConvergeOverTime toward 0 and added to that size.
					XYTABL("Population Age Ratio Versus Households Intensity (1960)", 100 * POPPREWORK(i) / AMAX(0.000001, POP(i)), aist, context)
				Else
					XYTABL("Population Age Ratio Versus Households Intensity (MOSTRECENT)", 100 * POPPREWORK(i) / AMAX(0.000001, POP(i)), aist, context)
				End If

				ageavg = 1 / AMAX(0.000001, aist)

				HHSIZE(i) = Amin(CSng(10.0), AMAX(1.0F, ageavg + ConvergeOverTime(HHSizeShift(i).Value, 0, 100)))

				' This mechanism is slightly different from the one in IFs.
				HHSizeGR(i) = AMAX(CSng(-0.05), Amin(CSng(0.05), CSng(0.2) * (HHSIZE(i) / sHHSIZE(i) - 1) + CSng(0.8) * HHSizeGR(i)))
				' The actual size grows from last year's stored size by the smoothed rate. It is
				' stored in sHHSIZE before the hhsizem multiplier, so the multiplier does not
				' compound from year to year.
				HHSIZE(i) = Amin(CSng(10.0), AMAX(1.0F, sHHSIZE(i) * (1 + HHSizeGR(i))))
				sHHSIZE(i) = HHSIZE(i)

				'hhsize is the hhsizem driven change
				HHSIZE(i) = Amin(CSng(10.0), AMAX(1.0F, HHSIZE(i) * hhsizem(i)))

				HHTOTAL(i) = POP(i) / HHSIZE(i)

			End If

		Next
		'start spreadagedst proc

	End Sub

	''' <summary>
	''' Fills fagedst for region R from agedst. Each cohort below the last is spread over its five
	''' ages for both sexes, and the whole last cohort goes into age NAges.
	''' </summary>
	Public Sub IFsPOPSpreadAgeDst(R As Integer)
		Dim sy, c, e As Double

		For td = 1 To NCOHORTS
			' This module disaggregates cohort level population (1 to NCohort) into 1-year age population(1 to MAX AGE)
			If td < NCOHORTS Then
				For g = 1 To 2
					' For years 0 to 4, the age group is populated from cohort 1.
					'Call Pop_AgeYear with the year to be calculated and disaggregated age group

					fagedst(td * 5 - 5, R, g) = AMAX(0.0F, Pop_AgeYear(td * 5 - 5, R, g))
					fagedst(td * 5 - 4, R, g) = AMAX(0.0F, Pop_AgeYear(td * 5 - 4, R, g))
					fagedst(td * 5 - 3, R, g) = AMAX(0.0F, Pop_AgeYear(td * 5 - 3, R, g))
					fagedst(td * 5 - 2, R, g) = AMAX(0.0F, Pop_AgeYear(td * 5 - 2, R, g))
					fagedst(td * 5 - 1, R, g) = AMAX(0.0F, Pop_AgeYear(td * 5 - 1, R, g))

					sy = fagedst(td * 5 - 5, R, g) + fagedst(td * 5 - 4, R, g) + fagedst(td * 5 - 3, R, g) + fagedst(td * 5 - 2, R, g) + fagedst(td * 5 - 1, R, g)

					If Math.Abs(sy - agedst(td, R, g)) > 0.0001 Then
						If agedst(td, R, g) > 0 AndAlso sy > 0 Then
							'                adjust disaggregated year cases based on the cohort value

							c = agedst(td, R, g) / sy

							fagedst(td * 5 - 5, R, g) = fagedst(td * 5 - 5, R, g) * c
							fagedst(td * 5 - 4, R, g) = fagedst(td * 5 - 4, R, g) * c
							fagedst(td * 5 - 3, R, g) = fagedst(td * 5 - 3, R, g) * c
							fagedst(td * 5 - 2, R, g) = fagedst(td * 5 - 2, R, g) * c
							fagedst(td * 5 - 1, R, g) = fagedst(td * 5 - 1, R, g) * c

							e = fagedst(td * 5 - 5, R, g) + fagedst(td * 5 - 4, R, g) + fagedst(td * 5 - 3, R, g) + fagedst(td * 5 - 2, R, g) + fagedst(td * 5 - 1, R, g)
							If Math.Abs(e - agedst(td, R, g)) > 0.0001 AndAlso bShowMsg Then
								Dim str As String = "There is an error in spreading populuation to 1-year cohorts"
								Debug.Print(str)
							End If
						End If

					End If

				Next

			Else
				'last cohort. Update the disaggregated year group with the cohort population count
				For jt = 1 To 2
					' The last cohort is placed in the single index NAges and is not spread.
					fagedst(NAges, R, jt) = agedst(td, R, jt)
				Next

			End If

		Next
	End Sub


#End Region


End Module
