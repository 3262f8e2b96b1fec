' Computes primary and secondary education quality scores per region for every simulated year
' after the first, then carries them through age cohorts to get the EDQUALAG15 aggregates. For
' each region, a lookup on years of schooling gives a base score. That score is shifted by a
' smoothed spending-gap term, a security impact, subject shifts, gender ratios and multipliers,
' with indices 1 and 2 kept consistent with the combined index 3. The spending term is carried
' between years in sSpendingContribPri and sSpendingContribSec. OverAgeCalcNew ages out-of-school
' counts and moves part of them into grade-one over-age counts.
Option Strict Off
Imports System.Math
Imports ifs.data

Partial Public Module Education

Public Sub IFsEducQual1AllButFirstYear(context As IFs.Data.IForecastContext)
	' sErrorSub labels the current step for error reporting and is set back to PrevsErrorSub when
	' the routine ends.
	sErrorSub = "IFs_Educ_Qual All years but First: "

	Dim UNESCOCOLL As Single = 0
	Dim ALLAGE1Q3 As Single = 0

	Dim outofschoolimpact As Single = 0

	Dim PriSchoolingNatAg05D As Single = 0
	Dim G As Integer = 1
	Dim PrimaryAttendEffect As Single = 0
	Dim SecondaryAttendEffect As Single = 0
	' Both table names are resolved once, outside the region loop, because they depend only on
	' BaseYear and the context.
	TbName = "Educational Years (25+) Versus Education Quality Scores, Primary, All (" & BaseYear & ") Lin"
	TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, context)
	Dim TbName2 = "Educational Years (25+) Versus Education Quality Scores, Secondary, All (" & BaseYear & ") Lin"
	TbName2 = getFunctionNameYrOrMstRct(TbName2, BaseYear, context)

	For R = 1 To NR
		sErrorSub = "IFs_Educ_Qual All years but First: " & context.GetDimension(1).Buckets(R)

		UNESCOCOLL = 0
		' XYTABL leaves its lookup result in UNESCOCOLL, which is zeroed first. This value is the
		' base quality score before any adjustments.
		XYTABL(TbName, SEDYRSAG25(R, 3), UNESCOCOLL, context)

		ALLAGE1Q3 = 0

		' Historic runs read the 1970 expenditure table and forecast runs read the most recent
		' one.
		If context.HistoricMode Then
			XYTABL("GDP/Capita (PPP) Versus Primary Expenditures Per Student as % of GDPPC (1970)", sGDPPCP(R), ALLAGE1Q3, context)
		Else
			XYTABL("GDP/Capita (PPP) Versus Primary Expenditures Per Student as % of GDPPC (MostRecent)", sGDPPCP(R), ALLAGE1Q3, context)
		End If

		ALLAGE1Q3 = AMAX(1, ALLAGE1Q3)

		' ConvergeOverTime gets a span of 40 for a positive expenditure shift and 50 otherwise.
		If edexpperPriShift(R) > 0 Then
			ALLAGE1Q3 = ALLAGE1Q3 + ConvergeOverTime(edexpperPriShift(R), 0, 40)
		Else
			ALLAGE1Q3 = ALLAGE1Q3 + ConvergeOverTime(edexpperPriShift(R), 0, 50)
		End If

		' This is the gap between actual spending per student and the expected level, clamped to
		' ±20. For example, actual 30 against expected 15 gives 15, and actual 50 against expected
		' 15 gives 20.
		outofschoolimpact = AMAX(-20, Amin(20, sEDEXPERPRI(R) - ALLAGE1Q3))
		PriSchoolingNatAg05D = 0

		If edqualprispndimpthreshold > 0 Then
			' Clamping the argument to 3..20 keeps the inner log above 1, so the outer log is
			' defined and the factor stays between about 0.094 and 1.097 times the threshold. For
			' example, a remaining gap of 10 gives Log(Log(10)) ≈ 0.834.
			PriSchoolingNatAg05D = edqualprispndimpthreshold * Log(Log(Amin(20, AMAX(3, edqualprispndimpthresholdval - sEDEXPERPRI(R)))))
		Else
			PriSchoolingNatAg05D = 1
		End If

		Dim PriSchoolingGov1Q1B As Single = 0

		If edqualprispndimpgov > 0 Then
			' Flooring the corruption value at 1.01 keeps the base-10 log positive. A value of 10
			' gives a factor equal to edqualprispndimpgov.
			PriSchoolingGov1Q1B = edqualprispndimpgov * Log(AMAX(1.01, sgovcorrupt(R))) / Log(10.0)
		Else
			PriSchoolingGov1Q1B = 1
		End If

		Dim totspenddiff As Single = 0

		' The governance factor scales only positive gaps; a spending shortfall is scaled by the
		' threshold factor alone.
		If outofschoolimpact > 0 Then
			totspenddiff = PriSchoolingGov1Q1B * PriSchoolingNatAg05D * outofschoolimpact * edqualprispndimp
		Else
			totspenddiff = PriSchoolingNatAg05D * outofschoolimpact * edqualprispndimp
		End If

		' At IY = 2 the carried contribution is zeroed, so no leftover value feeds the smoothing
		' below.
		If IY = 2 Then
			sSpendingContribPri(R) = 0
		End If

		' Each year keeps 90% of last year's contribution and blends in 10% of the new one. For
		' example, 5 carried with 10 new gives 5.5.
		totspenddiff = 0.9 * sSpendingContribPri(R) + 0.1 * totspenddiff

		totspenddiff = Amin(10, AMAX(-10, totspenddiff))

		' A shift of zero or less gets a span of 50 and a positive shift a span of 85. The score
		' is clamped to 0..100 before the spending term is added.
		If EdQualPriAllShift(R, 3) <= 0 Then
			EDQUALPRIALL(R, 3) = AMAX(0, Amin(100, UNESCOCOLL + ConvergeOverTime(EdQualPriAllShift(R, 3), 0, 50)))
		Else
			EDQUALPRIALL(R, 3) = AMAX(0, Amin(100, UNESCOCOLL + ConvergeOverTime(EdQualPriAllShift(R, 3), 0, 85)))
		End If

		EDQUALPRIALL(R, 3) = AMAX(1, Amin(100, EDQUALPRIALL(R, 3) + totspenddiff))
		' The clamped, smoothed value is stored so next year's smoothing starts from it.
		sSpendingContribPri(R) = totspenddiff
		' The security impact is added after the 1..100 clamp. Index 3 is recomputed and clamped
		' again in the loop further below.
		EDQUALPRIALL(R, 3) = EDQUALPRIALL(R, 3) + AMAX(-5, Amin(5, EdQualSecurImpact(R, 1)))
		' Subject totals start from the overall total plus per-subject shifts; they are split by
		' gender ratio next.
		EDQUALPRIREAD(R, 3) = EDQUALPRIALL(R, 3) + EdQualPriReadShift2Tot(R, 3)
		EDQUALPRISCI(R, 3) = EDQUALPRIALL(R, 3) + EdQualPriSciShift2Tot(R, 3)
		EDQUALPRIMATH(R, 3) = EDQUALPRIALL(R, 3) + EdQualPriMathShift2Tot(R, 3)

		Dim GenderRatio As Single = 0
		Dim ALLAGE1Q1 As Single = 0

		'GDP/Capita (PPP 2011) versus Gender Ratio in Primary Reading Scores, 2015/16

		XYTABL("GDP/Capita (PPP 2011) Versus Gender Ratio in Primary Reading Scores (Log)", GDPPCP(R), GenderRatio, context)

		' The ratio is clamped to 0.5..1.5 and splits the total so that the mean of indices 1 and
		' 2 equals index 3. For example, total 60 with ratio 1.2 gives 54.55 and 65.45.
		If EdQualPriReadGRShift(R) <= 0 Then
			ALLAGE1Q1 = AMAX(0.5, Amin(1.5, GenderRatio + ConvergeOverTime(EdQualPriReadGRShift(R), 0, 50)))
		Else
			ALLAGE1Q1 = AMAX(0.5, Amin(1.5, GenderRatio + ConvergeOverTime(EdQualPriReadGRShift(R), 0, 300)))
		End If

		EDQUALPRIREAD(R, 1) = 2 * EDQUALPRIREAD(R, 3) / (1 + ALLAGE1Q1)
		EDQUALPRIREAD(R, 2) = EDQUALPRIREAD(R, 1) * ALLAGE1Q1

		XYTABL("GDP/Capita (PPP 2011) Versus Gender Ratio in Primary Science Scores (Log)", GDPPCP(R), GenderRatio, context)

		If EdQualPriSciGRShift(R) <= 0 Then
			ALLAGE1Q1 = AMAX(0.5, Amin(1.5, GenderRatio + ConvergeOverTime(EdQualPriSciGRShift(R), 0, 50)))
		Else
			ALLAGE1Q1 = AMAX(0.5, Amin(1.5, GenderRatio + ConvergeOverTime(EdQualPriSciGRShift(R), 0, 300)))
		End If

		EDQUALPRISCI(R, 1) = 2 * EDQUALPRISCI(R, 3) / (1 + ALLAGE1Q1)
		EDQUALPRISCI(R, 2) = EDQUALPRISCI(R, 1) * ALLAGE1Q1

		XYTABL("GDP/Capita (PPP 2011) Versus Gender Ratio in Primary Math Scores (Log)", GDPPCP(R), GenderRatio, context)

		If EdQualPriMathGRShift(R) <= 0 Then
			ALLAGE1Q1 = AMAX(0.5, Amin(1.5, GenderRatio + ConvergeOverTime(EdQualPriMathGRShift(R), 0, 50)))
		Else
			ALLAGE1Q1 = AMAX(0.5, Amin(1.5, GenderRatio + ConvergeOverTime(EdQualPriMathGRShift(R), 0, 300)))
		End If

		EDQUALPRIMATH(R, 1) = 2 * EDQUALPRIMATH(R, 3) / (1 + ALLAGE1Q1)
		EDQUALPRIMATH(R, 2) = EDQUALPRIMATH(R, 1) * ALLAGE1Q1

		' A multiplier of exactly 1 means no override. A non-1 combined value replaces the index 1
		' and 2 values.
		If edqualpriallm(R, 3) <> 1 Then

			edqualpriallm(R, 1) = edqualpriallm(R, 3)
			edqualpriallm(R, 2) = edqualpriallm(R, 3)
		End If

		' A non-1 overall multiplier for an index overrides that index's subject multipliers.
		For G = 1 To NGender

			If edqualpriallm(R, G) <> 1 Then

				edqualprimathm(R, G) = edqualpriallm(R, G)
				edqualprireadm(R, G) = edqualpriallm(R, G)
				edqualpriscim(R, G) = edqualpriallm(R, G)
			End If
		Next

		' These checks run after the overall override, so a non-1 subject combined multiplier wins
		' for indices 1 and 2.
		If edqualprimathm(R, 3) <> 1 Then

			edqualprimathm(R, 1) = edqualprimathm(R, 3)
			edqualprimathm(R, 2) = edqualprimathm(R, 3)
		End If

		If edqualprireadm(R, 3) <> 1 Then

			edqualprireadm(R, 1) = edqualprireadm(R, 3)
			edqualprireadm(R, 2) = edqualprireadm(R, 3)
		End If

		If edqualpriscim(R, 3) <> 1 Then

			edqualpriscim(R, 1) = edqualpriscim(R, 3)
			edqualpriscim(R, 2) = edqualpriscim(R, 3)
		End If

		' Multipliers are applied and clamped, then the overall score for every index, including
		' 3, is rebuilt as the mean of the three subjects.
		For G = 1 To 3

			EDQUALPRIMATH(R, G) = AMAX(1, Amin(100, EDQUALPRIMATH(R, G) * edqualprimathm(R, G)))
			EDQUALPRISCI(R, G) = AMAX(1, Amin(100, EDQUALPRISCI(R, G) * edqualpriscim(R, G)))
			EDQUALPRIREAD(R, G) = AMAX(1, Amin(100, EDQUALPRIREAD(R, G) * edqualprireadm(R, G)))
			EDQUALPRIALL(R, G) = AMAX(1, Amin(100, (EDQUALPRIMATH(R, G) + EDQUALPRISCI(R, G) + EDQUALPRIREAD(R, G)) / 3))
		Next

		' The secondary block repeats the primary steps with secondary tables, parameters,
		' security index 2 and its own carried contribution.
		XYTABL(TbName2, SEDYRSAG25(R, 3), UNESCOCOLL, context)

		If context.HistoricMode Then
			XYTABL("GDP/Capita (PPP) Versus Secondary Expenditures Per Student as % of GDPPC (1970)", sGDPPCP(R), ALLAGE1Q3, context)
		Else
			XYTABL("GDP/Capita (PPP) Versus Secondary Expenditures Per Student as % of GDPPC (MostRecent)", sGDPPCP(R), ALLAGE1Q3, context)
		End If

		ALLAGE1Q3 = AMAX(1, ALLAGE1Q3)

		If EdexpperSecShift(R) > 0 Then
			ALLAGE1Q3 = ALLAGE1Q3 + ConvergeOverTime(EdexpperSecShift(R), 0, 40)
		Else
			ALLAGE1Q3 = ALLAGE1Q3 + ConvergeOverTime(EdexpperSecShift(R), 0, 50)
		End If

		outofschoolimpact = AMAX(-20, Amin(20, sEDEXPERSEC(R) - ALLAGE1Q3))

		' PriSchoolingNatAg05D and PriSchoolingGov1Q1B are reused here to hold the secondary
		' factors.
		If edqualsecspndimpthreshold > 0 Then
			PriSchoolingNatAg05D = edqualsecspndimpthreshold * Log(Log(Amin(20, AMAX(3, edqualsecspndimpthresholdval - sEDEXPERSEC(R)))))
		Else
			PriSchoolingNatAg05D = 1
		End If

		If edqualsecspndimpgov > 0 Then
			PriSchoolingGov1Q1B = edqualsecspndimpgov * Log(AMAX(1.01, sgovcorrupt(R))) / Log(10.0)
		Else
			PriSchoolingGov1Q1B = 1
		End If

		If outofschoolimpact > 0 Then
			totspenddiff = PriSchoolingGov1Q1B * PriSchoolingNatAg05D * outofschoolimpact * edqualsecspndimp
		Else
			totspenddiff = PriSchoolingNatAg05D * outofschoolimpact * edqualsecspndimp
		End If

		If IY = 2 Then
			sSpendingContribSec(R) = 0
		End If

		totspenddiff = 0.9 * sSpendingContribSec(R) + 0.1 * totspenddiff

		totspenddiff = Amin(10, AMAX(-10, totspenddiff))

		' The same asymmetric spans apply as for primary: 50 for a non-positive shift and 85 for a
		' positive one.
		If EdQualSecAllShift(R, 3) <= 0 Then
			EDQUALSECALL(R, 3) = AMAX(0, Amin(100, UNESCOCOLL + ConvergeOverTime(EdQualSecAllShift(R, 3), 0, 50)))
		Else
			EDQUALSECALL(R, 3) = AMAX(0, Amin(100, UNESCOCOLL + ConvergeOverTime(EdQualSecAllShift(R, 3), 0, 85)))
		End If

		EDQUALSECALL(R, 3) = AMAX(1, Amin(100, EDQUALSECALL(R, 3) + totspenddiff))

		sSpendingContribSec(R) = totspenddiff

		EDQUALSECALL(R, 3) = EDQUALSECALL(R, 3) + AMAX(-5, Amin(5, EdQualSecurImpact(R, 2)))
		EDQUALSECREAD(R, 3) = EDQUALSECALL(R, 3) + EdQualSecReadShift2Tot(R, 3)
		EDQUALSECSCI(R, 3) = EDQUALSECALL(R, 3) + EdQualSecSciShift2Tot(R, 3)
		EDQUALSECMATH(R, 3) = EDQUALSECALL(R, 3) + EdQualSecMathShift2Tot(R, 3)

		'GDP/Capita (PPP 2011) versus Gender Ratio in Secondary Reading Scores, 2015/16

		XYTABL("GDP/Capita (PPP 2011) Versus Gender Ratio in Secondary Reading Scores (Log)", GDPPCP(R), GenderRatio, context)

		' The same split rule as primary applies: index 1 = 2·total/(1+ratio) and index 2 = index
		' 1·ratio.
		If EdQualSecReadGRShift(R) <= 0 Then
			ALLAGE1Q1 = AMAX(0.5, Amin(1.5, GenderRatio + ConvergeOverTime(EdQualSecReadGRShift(R), 0, 50)))
		Else
			ALLAGE1Q1 = AMAX(0.5, Amin(1.5, GenderRatio + ConvergeOverTime(EdQualSecReadGRShift(R), 0, 300)))
		End If

		EDQUALSECREAD(R, 1) = 2 * EDQUALSECREAD(R, 3) / (1 + ALLAGE1Q1)
		EDQUALSECREAD(R, 2) = EDQUALSECREAD(R, 1) * ALLAGE1Q1

		XYTABL("GDP/Capita (PPP 2011) Versus Gender Ratio in Secondary Science Scores (Log)", GDPPCP(R), GenderRatio, context)

		If EdQualSecSciGRShift(R) <= 0 Then
			ALLAGE1Q1 = AMAX(0.5, Amin(1.5, GenderRatio + ConvergeOverTime(EdQualSecSciGRShift(R), 0, 50)))
		Else
			ALLAGE1Q1 = AMAX(0.5, Amin(1.5, GenderRatio + ConvergeOverTime(EdQualSecSciGRShift(R), 0, 300)))
		End If

		EDQUALSECSCI(R, 1) = 2 * EDQUALSECSCI(R, 3) / (1 + ALLAGE1Q1)
		EDQUALSECSCI(R, 2) = EDQUALSECSCI(R, 1) * ALLAGE1Q1

		XYTABL("GDP/Capita (PPP 2011) Versus Gender Ratio in Secondary Math Scores (Log)", GDPPCP(R), GenderRatio, context)

		If EdQualSecMathGRShift(R) <= 0 Then
			ALLAGE1Q1 = AMAX(0.5, Amin(1.5, GenderRatio + ConvergeOverTime(EdQualSecMathGRShift(R), 0, 50)))
		Else
			ALLAGE1Q1 = AMAX(0.5, Amin(1.5, GenderRatio + ConvergeOverTime(EdQualSecMathGRShift(R), 0, 300)))
		End If

		EDQUALSECMATH(R, 1) = 2 * EDQUALSECMATH(R, 3) / (1 + ALLAGE1Q1)
		EDQUALSECMATH(R, 2) = EDQUALSECMATH(R, 1) * ALLAGE1Q1

		If edqualsecallm(R, 3) <> 1 Then

			edqualsecallm(R, 1) = edqualsecallm(R, 3)
			edqualsecallm(R, 2) = edqualsecallm(R, 3)
		End If

		For G = 1 To NGender

			If edqualsecallm(R, G) <> 1 Then

				edqualsecmathm(R, G) = edqualsecallm(R, G)
				edqualsecreadm(R, G) = edqualsecallm(R, G)
				edqualsecscim(R, G) = edqualsecallm(R, G)
			End If
		Next

		If edqualsecmathm(R, 3) <> 1 Then

			edqualsecmathm(R, 1) = edqualsecmathm(R, 3)
			edqualsecmathm(R, 2) = edqualsecmathm(R, 3)
		End If

		If edqualsecreadm(R, 3) <> 1 Then

			edqualsecreadm(R, 1) = edqualsecreadm(R, 3)
			edqualsecreadm(R, 2) = edqualsecreadm(R, 3)
		End If

		If edqualsecscim(R, 3) <> 1 Then

			edqualsecscim(R, 1) = edqualsecscim(R, 3)
			edqualsecscim(R, 2) = edqualsecscim(R, 3)
		End If

		For G = 1 To 3

			EDQUALSECMATH(R, G) = AMAX(1, Amin(100, EDQUALSECMATH(R, G) * edqualsecmathm(R, G)))
			EDQUALSECSCI(R, G) = AMAX(1, Amin(100, EDQUALSECSCI(R, G) * edqualsecscim(R, G)))
			EDQUALSECREAD(R, G) = AMAX(1, Amin(100, EDQUALSECREAD(R, G) * edqualsecreadm(R, G)))
			EDQUALSECALL(R, G) = AMAX(1, Amin(100, (EDQUALSECMATH(R, G) + EDQUALSECSCI(R, G) + EDQUALSECREAD(R, G)) / 3))
		Next

		' A non-1 combined EDQUALAG15 multiplier replaces the per-index values used below.
		If edqualag15m(R, 3) <> 1 Then

			For G = 1 To 2

				edqualag15m(R, G) = edqualag15m(R, 3)
			Next
		End If

		Dim SecondaryAttendEffectM As Single
		Dim FS As Single
		Dim M As Single

		For G = 1 To 2

			' The first tracked cohort (4) absorbs 20% of this year's score.
			EdQualPriAgeDst(4, R, G) = EdQualPriAgeDst(4, R, G) * 0.8 + EDQUALPRIALL(R, G) * 0.2
			EdQualSecAgeDst(4, R, G) = EdQualSecAgeDst(4, R, G) * 0.8 + EDQUALSECALL(R, G) * 0.2

			' Running from the oldest cohort down lets cohorts 6 and up blend with the younger
			' cohort's prior value, while cohort 5 blends with cohort 4 as already updated above.
			For A = NCohorts To 5 Step -1

				EdQualPriAgeDst(A, R, G) = EdQualPriAgeDst(A, R, G) * 0.8 + EdQualPriAgeDst(A - 1, R, G) * 0.2
				EdQualSecAgeDst(A, R, G) = EdQualSecAgeDst(A, R, G) * 0.8 + EdQualSecAgeDst(A - 1, R, G) * 0.2
			Next

			PrimaryAttendEffect = 0

			SecondaryAttendEffect = 0

			SecondaryAttendEffectM = 0

			' This is a mean over cohorts 4..NCohorts weighted by agedst; SecondaryAttendEffectM
			' accumulates the total weight used as the divisor.
			For AE = 4 To NCohorts

				SecondaryAttendEffectM += agedst(AE, R, G)
				PrimaryAttendEffect += EdQualPriAgeDst(AE, R, G) * agedst(AE, R, G)
				SecondaryAttendEffect += EdQualSecAgeDst(AE, R, G) * agedst(AE, R, G)
			Next

			EDQUALAG15PRI(R, G) = PrimaryAttendEffect / SecondaryAttendEffectM

			EDQUALAG15SEC(R, G) = SecondaryAttendEffect / SecondaryAttendEffectM

			EDQUALAG15(R, G) = AMAX(1, Amin(100, (EDQUALAG15PRI(R, G) + EDQUALAG15SEC(R, G)) / 2 * edqualag15m(R, G)))

			' The cohort weight of each index is kept so the two can be combined below.
			If G = 1 Then
				M = SecondaryAttendEffectM
			Else
				FS = SecondaryAttendEffectM
			End If
		Next

		' Index 3 is the weight-averaged mix of indices 1 and 2. For example, weights 100 and 50
		' with scores 60 and 72 give 64.
		EDQUALAG15PRI(R, 3) = (EDQUALAG15PRI(R, 1) * M + EDQUALAG15PRI(R, 2) * FS) / (M + FS)

		EDQUALAG15SEC(R, 3) = (EDQUALAG15SEC(R, 1) * M + EDQUALAG15SEC(R, 2) * FS) / (M + FS)

		' After the For G = 1 To 2 loop ends, G is 3, so this reads the combined multiplier.
		EDQUALAG15(R, 3) = AMAX(1, Amin(100, (EDQUALAG15PRI(R, 3) + EDQUALAG15SEC(R, 3)) / 2 * edqualag15m(R, G)))
	Next
	sErrorSub = PrevsErrorSub
End Sub
Public Sub IFsEducQual1AllYears(context As IFs.Data.IForecastContext)
	sErrorSub = "IFs_Educ_Qual All years: "

	For R = 1 To NR
		' Each region's bucket name is appended to the error label.
		sErrorSub += context.GetDimension(1).Buckets(R)
	Next
End Sub
''' <summary>
''' For one region and index, this shifts out-of-school counts up one age, adds the new
''' non-entrants, spreads dropouts over ages, and moves a share of the counts into grade-one
''' over-age counts.
''' </summary>
Private Sub OverAgeCalcNew(R As Integer, gndr As Integer)

	Dim DROPOUTN As Single

	Dim TotalOverAgeEnrolProx As Single

	Const MaxAge As Integer = 10
	Dim TempA(MaxAge) As Single
	Dim TempB(MaxAge) As Single

	For A = 1 To MaxAge

		TempA(A) = outofschoolbyage(A, R, gndr)
	Next

	' Shifting downward from MaxAge reads each slot before it is overwritten; the oldest value is
	' dropped.
	For A = MaxAge To 2 Step -1

		outofschoolbyage(A, R, gndr) = outofschoolbyage(A - 1, R, gndr)
	Next

	' New non-entrants are the entry-age cohort times the share not taking up intake. For example,
	' 1000 children at 90% intake give 100.
	outofschoolbyage(1, R, gndr) = sfagedst(edpristart(R) + 1, R, gndr) * AMAX(0, 100 - sedpriintn(R, gndr)) / 100

	' drpoutgr is read below as a per-grade weight after DropoutSpread receives the cycle length
	' and survival.
	DropoutSpread(edprilen(R), sEDPRISUR(R, gndr), drpoutgr)

	DROPOUTN = 0

	If edprilen(R) - 1 >= 0 Then

		' DROPOUTN is the fall between the last two grades, floored at 0. It is used to
		' extrapolate enrolment past the cycle length.
		DROPOUTN = AMAX(0, pristudents(edprilen(R) - 1, R, gndr) - pristudents(CInt(edprilen(R)), R, gndr))
	End If

	Dim DROPOUTNNMSNG As Single

	Dim DROPOUTNNMNG As Single

	DROPOUTNNMSNG = 0

	DROPOUTNNMNG = 0

	' Each grade's dropouts are spread over ages A..MaxAge in proportion to enrolment there. Ages
	' beyond the cycle use the last grade minus DROPOUTN per extra year; for example, a cycle of 6
	' with last grade 100 and DROPOUTN 10 gives 100 at age 7 and 90 at age 8.
	For A = 1 To CInt(edprilen(R))

		DROPOUTNNMSNG = pristudents(A, R, gndr) * drpoutgr(A) * sfagedst(edpristart(R) + A - 1, R, gndr) / 100
		DROPOUTNNMNG = 0

		' This denominator uses the same weights as the next loop, so the spread shares add up to
		' DROPOUTNNMSNG.
		For Anow = A To MaxAge

			If Anow <= edprilen(R) Then

				DROPOUTNNMNG += pristudents(Anow, R, gndr)
			Else

				DROPOUTNNMNG += AMAX(0, pristudents(CInt(edprilen(R)), R, gndr) - DROPOUTN * (Anow - (edprilen(R) + 1)))
			End If
		Next

		For Anow = A To MaxAge '--recalculate out of school by age within age cohort up to and including completion age

			If Anow <= CInt(edprilen(R)) Then

				outofschoolbyage(Anow, R, gndr) += DROPOUTNNMSNG * pristudents(Anow, R, gndr) / DROPOUTNNMNG
			Else

				outofschoolbyage(Anow, R, gndr) += DROPOUTNNMSNG * AMAX(0, pristudents(CInt(edprilen(R)), R, gndr) - DROPOUTN * (Anow - (edprilen(R) + 1))) / DROPOUTNNMNG
			End If
		Next
	Next

	For A = 1 To MaxAge

		TempB(A) = outofschoolbyage(A, R, gndr)
	Next

	TotalOverAgeEnrolProx = 0

	For A As Integer = 1 To MaxAge: TotalOverAgeEnrolProx = TotalOverAgeEnrolProx + outofschoolbyage(A, R, gndr): Next

	' RetGr1Pcnt moves toward 0.3 but changes by at most 3% per call. For example, 0.5 stays
	' within 0.485..0.515.
	RetGr1Pcnt(R, gndr) = Amin(RetGr1Pcnt(R, gndr) * 1.03, AMAX(RetGr1Pcnt(R, gndr) * 0.97, ConvergeOverTimeRate(RetGr1Pcnt(R, gndr), 0.3, 20)))
	OverageInGr1Count(R, gndr) = 0
	Dim Over1Thistime As Single = 0
	For A = 1 To MaxAge

		Dim AFact As Single = 1
		' An intake multiplier below 1 (the combined index is checked first) scales the share
		' directly. One above 1 applies only from age slot 3, as its inverse floored at 0.5; for
		' example, 1.25 gives 0.8 and 3 gives 0.5.
		If edpriintnm(R, NGender) < 1 Or edpriintnm(R, gndr) < 1 Then
			AFact = If(edpriintnm(R, NGender) < 1, edpriintnm(R, NGender), edpriintnm(R, gndr))
		ElseIf edpriintnm(R, NGender) > 1 Or edpriintnm(R, gndr) > 1 Then
			If A >= 3 Then
				AFact = AMAX(0.5, 1 / If(edpriintnm(R, NGender) > 1, edpriintnm(R, NGender), edpriintnm(R, gndr)))
			End If
		End If

		' The share is capped at 0.95 and counts are floored at 0. The moved amount leaves
		' out-of-school and is added to the over-age count.
		Over1Thistime = AMAX(0, Amin(0.95, RetGr1Pcnt(R, gndr) * AFact)) * AMAX(0.0, outofschoolbyage(A, R, gndr))
		OverageInGr1Count(R, gndr) = OverageInGr1Count(R, gndr) + Over1Thistime
		outofschoolbyage(A, R, gndr) = outofschoolbyage(A, R, gndr) - Over1Thistime
	Next

	' The over-age count is expressed as a percentage of the entry-age cohort.
	OverageInGr1Pcnt(R, gndr) = 100 * OverageInGr1Count(R, gndr) / fagedst(edpristart(R), R, gndr)
	' sfagedst is refreshed only after it has been read above, so each call uses the previous
	' call's distribution.
	For A = 1 To NAges

		sfagedst(A, R, gndr) = fagedst(A, R, gndr)
	Next
End Sub

End Module
