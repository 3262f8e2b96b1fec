' Adjusts the module's smoking-impact and diabetes relative-risk arrays each simulated year, then
' feeds smoking impact into respiratory-disease mortality terms. EstimateSmokingImpact reads
' regional smoking prevalence lagged 25 years and turns its change into a growth factor for four
' age groups by sex, compounding it onto the stored impact. ComputeSmokAvgAllAgesSex collapses
' those groups into population-weighted averages per sex and across sexes. ComputeAvgDiabRRAgeSex
' weights diabetes risks the same way. UpdateRespDisease reads the group impacts
' EstimateSmokingImpact leaves in HLSMOKINGIMP, so it sees this year's values only when run after
' it.
Imports IFs.Data

Partial Public Module HealthMod



    Private Sub EstimateSmokingImpact(ByVal iYr As Integer, context As IForecastContext)

		' Prevalence from 25 years before drives the current impact; for iYr 2030 the two queries
		' read years 2004 and 2005.
		Dim smokLag As Integer = 25

		Dim stat1 As String

		Dim SMkd, SMdd, SMkr, SMkrk As Single

		Dim ky, SMkdd As Single

		Dim smok_rate_est_src_1 As IQueryable(Of SmokingRateEstimatesReg)
		Dim smok_rate_est_src_2 As IQueryable(Of SmokingRateEstimatesReg)

		Using IFsSmokctx As New IFsSmokingContext

			smok_rate_est_src_1 = (From s In IFsSmokctx.SmokingRateEstimatesReg Where s.Year = iYr - smokLag - 1)
			smok_rate_est_src_2 = (From s In IFsSmokctx.SmokingRateEstimatesReg Where s.Year = iYr - smokLag)

			' SmokingCumEff carries a decaying effect from year to year, so it is recreated (all
			' zeros) only on the first simulated year.
			If iYr = BaseYear + 1 Then
				ReDim SmokingCumEff(NR, 2) 'reset for new run
			End If

			' The inner join pairs the same region and sex across both years; a pair missing from
			' either year is skipped, leaving its HLSMOKINGIMP unchanged this year.
			Dim smok_rate_est_join =
				From s1 In smok_rate_est_src_1
				Join s2 In smok_rate_est_src_2 On s1.RegionId Equals s2.RegionId And s1.Sex Equals s2.Sex
				Select SmokingRate1 = s1.SmokingRate, SmokingRate2 = s2.SmokingRate, s1.RegionId, s1.Sex

			For Each ent In smok_rate_est_join

				' Relative prevalence change: 0.20 then 0.22 gives 0.1. The 0.25 cap applies only
				' when the earlier rate is below 1. A zero earlier rate gives 0 if still zero,
				' else a fixed 0.5.
				If ent.SmokingRate1 > 0 Then
					SMkdd = (ent.SmokingRate2 - ent.SmokingRate1) / ent.SmokingRate1
					If ent.SmokingRate1 < 1 And SMkdd > 0.25 Then SMkdd = 0.25
				Else
					If ent.SmokingRate2 = 0 Then
						SMkdd = 0
					Else
						SMkdd = 0.5
					End If
				End If

				For h = 1 To 4
					' With the table switch on, each age group maps prevalence through a
					' sex-specific table: ky for the later year and SMkd for the earlier year,
					' both read from the same table.
					If hlsmokingstsw = 1 Then

						If ent.Sex = 1 Then

							Select Case h
								Case 1
									stat1 = "Male Smoking Prevalence (2005) Versus Male 30 to 44 Smoking Impact (2030) Linear"
								Case 2
									stat1 = "Male Smoking Prevalence (2005) Versus Male 45 to 59 Smoking Impact (2030) Linear"
								Case 3
									stat1 = "Male Smoking Prevalence (2005) Versus Male 60 to 69 Smoking Impact (2030) Linear"
								Case 4
									stat1 = "Male Smoking Prevalence (2005) Versus Male 70+ Smoking Impact (2030) Linear"
							End Select
							XYTABL(stat1, ent.SmokingRate2, ky, context)

						Else

							Select Case h
								Case 1
									stat1 = "Female Smoking Prev (2005) Versus Female 30 to 44 Smok Impact (2030) Linear"
								Case 2
									stat1 = "Female Smoking Prev (2005) Versus Female 45 to 59 Smok Impact (2030) Linear"
								Case 3
									stat1 = "Female Smoking Prev (2005) Versus Female 60 to 69 Smok Impact (2030) Linear"
								Case 4
									stat1 = "Female Smoking Prev (2005) Versus Female 70+ Smok Impact (2030) Linear"
							End Select

							XYTABL(stat1, ent.SmokingRate2, ky, context)
						End If

						XYTABL(stat1, ent.SmokingRate1, SMkd, context)

					End If
					' After 2030 with hlsmimpsw at 0 the impact is held at its stored value and
					' the bounds below are not reapplied.
					If iYr > 2030 And hlsmimpsw = 0 Then
						HLSMOKINGIMP(ent.RegionId, h, ent.Sex) = SHLSMOKINGIMP(ent.RegionId, h, ent.Sex) 'for hlsmokingimpsw changes over time during simulation
					Else

						' Mode 0 compounds the prevalence change for all four groups alike; mode 1
						' uses the relative change of the table outputs, e.g. SMkd 0.5 and ky 0.8
						' give 0.6. That ratio is kept within -0.5 to 1 only when SMkd is below 1
						' in size; SMkd of 0 gives 1 or -0.5 by the sign of ky.
						If hlsmokingstsw = 0 Then
							HLSMOKINGIMP(ent.RegionId, h, ent.Sex) = SHLSMOKINGIMP(ent.RegionId, h, ent.Sex) * (1 + SMkdd)
						Else
							If SMkd = 0 Then
								If ky > 0 Then
									SMkdd = 1
								Else
									SMkdd = -0.5
								End If
							Else
								SMkdd = (ky - SMkd) / Math.Abs(SMkd)

								If Math.Abs(SMkd) < 1 Then
									If SMkdd > 1 Then
										SMkdd = 1
									ElseIf SMkdd < -0.5 Then
										SMkdd = -0.5
									End If
								End If
							End If
							HLSMOKINGIMP(ent.RegionId, h, ent.Sex) = SHLSMOKINGIMP(ent.RegionId, h, ent.Sex) * (1 + SMkdd)
						End If

						' Bounds keep the impact positive and finite for the later division by the
						' reference value and the logarithms in UpdateRespDisease.
						HLSMOKINGIMP(ent.RegionId, h, ent.Sex) = AMAX(HLSMOKINGIMP(ent.RegionId, h, ent.Sex), 0.0001)
						HLSMOKINGIMP(ent.RegionId, h, ent.Sex) = Amin(HLSMOKINGIMP(ent.RegionId, h, ent.Sex), 100000)
					End If

					' The stored copy becomes the base that next year's growth factor compounds
					' onto.
					SHLSMOKINGIMP(ent.RegionId, h, ent.Sex) = HLSMOKINGIMP(ent.RegionId, h, ent.Sex) 'for hlsmokingimpsw changes over time during simulation

					' Product of the sex-specific and the region-wide (index 3) multiplier; a
					' product of 1 means no adjustment and 0 would divide by zero, so both are
					' skipped. SMkrk 1.25 with HLSMOKING 0.2 gives SMdd 0.2*0.25/1.25 = 0.04.
					SMkrk = hlsmokingm(ent.RegionId, ent.Sex) * hlsmokingm(ent.RegionId, 3)

					If SMkrk <> 0 And SMkrk <> 1 Then

						SMdd = HLSMOKING(ent.RegionId, ent.Sex) * (SMkrk - 1) / SMkrk

						' Only the hlsmkimeff share of the fresh deviation plus the carried total
						' acts now; the remaining share is carried forward.
						SMkr = (SMdd + SmokingCumEff(ent.RegionId, ent.Sex)) * hlsmkimeff

						' The carried total is updated once per region and sex, after groups 1 to
						' 3 have used the old value, so all four groups see the same carry.
						If h = 4 Then
							SmokingCumEff(ent.RegionId, ent.Sex) = (SmokingCumEff(ent.RegionId, ent.Sex) + SMdd) * (1 - hlsmkimeff)
						End If

						' Scaled by the elasticity hlsmkel, then bounded again as above.
						HLSMOKINGIMP(ent.RegionId, h, ent.Sex) = HLSMOKINGIMP(ent.RegionId, h, ent.Sex) * (1 + SMkr * hlsmkel)

						HLSMOKINGIMP(ent.RegionId, h, ent.Sex) = AMAX(HLSMOKINGIMP(ent.RegionId, h, ent.Sex), 0.0001)
						HLSMOKINGIMP(ent.RegionId, h, ent.Sex) = Amin(HLSMOKINGIMP(ent.RegionId, h, ent.Sex), 100000)

					End If

				Next h

			Next

		End Using

    End Sub

	''' <summary>
	''' Age groups use cohorts 7-9, 10-12, 13-14 and 15 onward from agedst. Index 5 holds each sex's
	''' population-weighted mean of the four groups; index 3 of the sex dimension then holds the
	''' cross-sex mean for all five indices. Impacts 2 and 4 with populations 10 and 30 give
	''' (20+120)/40 = 3.5. Zero population yields 0.
	''' </summary>
	Private Sub ComputeSmokAvgAllAgesSex()

		Dim r, a, s As Integer
		Dim popl, pt, aa As Single

		'Smoking:
		'computes the average value (across both sexes and all ages)
		'h = 1 to 4 are the four specific wightings and h = 5 is the weighted average
		'In the same manner, it also computes the averages by sex (s = 3 shows the average across both sexes)
		For r = 1 To NR

			For s = 1 To NGender - 1

				HLSMOKINGIMP(r, 5, s) = 0.0
				popl = 0.0

				For h = 1 To 4

					Select Case h
						Case 1
							pt = CSng(agedst(7, r, s) + agedst(8, r, s) + agedst(9, r, s))
						Case 2
							pt = CSng(agedst(10, r, s) + agedst(11, r, s) + agedst(12, r, s))
						Case 3
							pt = CSng(agedst(13, r, s) + agedst(14, r, s))
						Case 4
							pt = 0.0
							For a = 15 To NCohorts
								pt = pt + CSng(agedst(a, r, s))
							Next
					End Select

					HLSMOKINGIMP(r, 5, s) = HLSMOKINGIMP(r, 5, s) + HLSMOKINGIMP(r, h, s) * pt
					popl = popl + pt
				Next h

				If popl > 0.0 Then
					HLSMOKINGIMP(r, 5, s) = HLSMOKINGIMP(r, 5, s) / popl
				Else
					HLSMOKINGIMP(r, 5, s) = 0.0
				End If

			Next s

			' The weight for index 5 is the sum of the four group weights, so it matches the
			' per-sex average above.
			For h = 1 To 5

				aa = 0.0
				HLSMOKINGIMP(r, h, 3) = 0.0

				For s = 1 To NGender - 1

					Select Case h
						Case 1
							pt = CSng(agedst(7, r, s) + agedst(8, r, s) + agedst(9, r, s))
						Case 2
							pt = CSng(agedst(10, r, s) + agedst(11, r, s) + agedst(12, r, s))
						Case 3
							pt = CSng(agedst(13, r, s) + agedst(14, r, s))
						Case 4
							pt = 0.0
							For a = 15 To NCohorts
								pt = pt + CSng(agedst(a, r, s))
							Next
						Case 5
							pt = 0
							For a = 7 To NCohorts 'compute overall average of all ages
								pt = pt + CSng(agedst(a, r, s))
							Next
					End Select

					HLSMOKINGIMP(r, h, 3) = HLSMOKINGIMP(r, h, 3) + HLSMOKINGIMP(r, h, s) * pt
					aa = aa + pt
				Next s

				If aa > 0.0 Then
					HLSMOKINGIMP(r, h, 3) = HLSMOKINGIMP(r, h, 3) / aa
				Else
					HLSMOKINGIMP(r, h, 3) = 0.0
				End If

			Next h

		Next r

	End Sub
    ''' <summary>
    ''' Six age groups start at cohort 4; index 7 sums each group's risk times its population but
    ''' divides by the caller's popgdr rather than by those weights. The cross-sex average for index
    ''' 7 also weights by popgdr.
    ''' </summary>
    Private Sub ComputeAvgDiabRRAgeSex(popgdr As Double(,))

		Dim s, r, a As Integer
		Dim p1, pt As Single

		'In the same manner, it also computes the averages by sex (h = 7 - Effects of diabetes on other diseases) (s = 3 shows the average across both sexes)
		For r = 1 To NR

			For s = 1 To NGender - 1

				HLDIABETESRR(r, 7, s) = 0.0 '(h = 7 - Effects of diabetes on other diseases)

				For h = 1 To 6

					Select Case h

						Case 1
							pt = CSng(agedst(4, r, s) + agedst(5, r, s) + agedst(6, r, s))
						Case 2
							pt = CSng(agedst(7, r, s) + agedst(8, r, s) + agedst(9, r, s))
						Case 3
							pt = CSng(agedst(10, r, s) + agedst(11, r, s) + agedst(12, r, s))
						Case 4
							pt = CSng(agedst(13, r, s) + agedst(14, r, s))
						Case 5
							pt = CSng(agedst(15, r, s) + agedst(16, r, s))
						Case 6
							pt = 0.0
							For a = 17 To NCohorts
								pt = pt + CSng(agedst(a, r, s))
							Next
					End Select

					HLDIABETESRR(r, 7, s) = HLDIABETESRR(r, 7, s) + HLDIABETESRR(r, h, s) * pt
				Next h

				If popgdr(r, s) > 0.0 Then
					HLDIABETESRR(r, 7, s) = HLDIABETESRR(r, 7, s) / popgdr(r, s)
				Else
					HLDIABETESRR(r, 7, s) = 0.0
				End If
			Next s

			For h = 1 To 7

				p1 = 0.0
				HLDIABETESRR(r, h, 3) = 0.0

				For s = 1 To NGender - 1
					Select Case h
						Case 1
							pt = CSng(agedst(4, r, s) + agedst(5, r, s) + agedst(6, r, s))
						Case 2
							pt = CSng(agedst(7, r, s) + agedst(8, r, s) + agedst(9, r, s))
						Case 3
							pt = CSng(agedst(10, r, s) + agedst(11, r, s) + agedst(12, r, s))
						Case 4
							pt = CSng(agedst(13, r, s) + agedst(14, r, s))
						Case 5
							pt = CSng(agedst(15, r, s) + agedst(16, r, s))
						Case 6
							pt = 0.0
							For a = 17 To NCohorts
								pt = pt + CSng(agedst(a, r, s))
							Next
						Case 7 'Population by gender over 30
							pt = CSng(popgdr(r, s))
					End Select

					HLDIABETESRR(r, h, 3) = HLDIABETESRR(r, h, 3) + HLDIABETESRR(r, h, s) * pt
					p1 = p1 + pt
				Next s

				If p1 > 0.0 Then
					HLDIABETESRR(r, h, 3) = HLDIABETESRR(r, h, 3) / p1
				Else
					HLDIABETESRR(r, h, 3) = 0.0
				End If

			Next h

		Next r

	End Sub

	''' <summary>
	''' Each region gets a statistical group istr (default 2) that selects the reference impact in
	''' sird, and each cohort from 7 maps to the same four smoking age groups used above.
	''' </summary>
	Private Sub UpdateRespDisease(ByRef modmordstdet As Double(,,), ByRef sird As Single(,,), ByRef modmordstdet2 As Double(,,))
		Dim istr, a, g1 As Integer
		Dim modmord1, modmord2 As Double
		Dim Smokpar1, Smokpar2, sm_tc_s As Single
		For r = 1 To NR

			istr = 2 'statistical group
			If GRPS(1, r) = "China" Then
				istr = 1
			ElseIf GRPS(1, r) = "Bangladesh" Or GRPS(1, r) = "Bhutan" Or GRPS(1, r) = "India" Or GRPS(1, r) = "Korea North" _
			  Or GRPS(1, r) = "Maldives" Or GRPS(1, r) = "Myanmar" Or GRPS(1, r) = "Nepal" _
			  Or GRPS(1, r) = "Afghanistan" Or GRPS(1, r) = "Pakistan" Then
				istr = 3
			End If

			For a = 7 To NCohorts
				Select Case a
					Case 7, 8, 9
						g1 = 1
					Case 10, 11, 12
						g1 = 2
					Case 13, 14
						g1 = 3
					Case Else
						g1 = 4
				End Select
				' Index 9 is males and 10 females; each reads its source term at h + 2 and uses
				' sex- and age-specific constants Smokpar1 and Smokpar2.
				For h = 9 To 10
					If h = 9 Then 'For males
						Smokpar1 = 9.974
						If a = 13 Or a = 14 Then
							Smokpar2 = 1.84
						ElseIf a > 14 Then
							Smokpar2 = 1.55
						Else
							Smokpar2 = 2.428
						End If
					Else 'females
						Smokpar1 = 10.247
						If a = 13 Or a = 14 Then
							Smokpar2 = 2.12
						ElseIf a > 14 Then
							Smokpar2 = 1.55
						Else
							Smokpar2 = 2.176
						End If
					End If

					' Ratio of the region's impact to the reference; each factor blends a scaled
					' share with the unscaled remainder.
					If h = 10 Then
						sm_tc_s = HLSMOKINGIMP(r, g1, 2) / sird(istr, g1, 2)
					Else
						sm_tc_s = HLSMOKINGIMP(r, g1, 1) / sird(istr, g1, 1)
					End If
					' Math.Exp above 709 overflows a Double to infinity, so the exponent is capped
					' there.
					If modmordstdet(a, r, (h + 2)) > 709 Then
						modmord1 = ((sm_tc_s * Smokpar1) + (1 - sm_tc_s)) * ((Math.Exp(709)) ^ 0.75)
						modmord2 = ((sm_tc_s * Smokpar2) + (1 - sm_tc_s)) * ((Math.Exp(709)) ^ 0.75)
					Else
						modmord1 = ((sm_tc_s * Smokpar1) + (1 - sm_tc_s)) * ((Math.Exp(modmordstdet(a, r, (h + 2)))) ^ 0.75)
						modmord2 = ((sm_tc_s * Smokpar2) + (1 - sm_tc_s)) * ((Math.Exp(modmordstdet(a, r, (h + 2)))) ^ 0.75)
					End If

					' The result is ln(f1) + ln(f2) + 1.5x. For x = 2 and ratio 0.5 (male, cohort
					' 7) that is about 1.70 + 0.54 + 3 = 5.24, capped at 1000 only when the second
					' factor is positive.
					If modmord1 > 0 Then
						modmordstdet(a, r, h) = CSng(Math.Log(modmord1))
					Else
						modmordstdet(a, r, h) = 0
					End If

					If modmord2 > 0 Then
						modmordstdet(a, r, h) = CSng(modmordstdet(a, r, h) + Math.Log(modmord2))
						modmordstdet(a, r, h) = Amin(modmordstdet(a, r, h), 1000)
					End If

					' The second array receives the same update only for regions with GDPPCIP
					' below 3.
					If GDPPCIP(r) < 3 Then
						If modmordstdet2(a, r, (h + 2)) > 709 Then
							modmord1 = ((sm_tc_s * Smokpar1) + (1 - sm_tc_s)) * ((Math.Exp(709)) ^ 0.75)
							modmord2 = ((sm_tc_s * Smokpar2) + (1 - sm_tc_s)) * ((Math.Exp(709)) ^ 0.75)
						Else
							modmord1 = ((sm_tc_s * Smokpar1) + (1 - sm_tc_s)) * ((Math.Exp(modmordstdet2(a, r, (h + 2)))) ^ 0.75)
							modmord2 = ((sm_tc_s * Smokpar2) + (1 - sm_tc_s)) * ((Math.Exp(modmordstdet2(a, r, (h + 2)))) ^ 0.75)
						End If

						If modmord1 > 0 Then
							modmordstdet2(a, r, h) = CSng(Math.Log(modmord1))
						Else
							modmordstdet2(a, r, h) = 0
						End If
						If modmord2 > 0 Then
							modmordstdet2(a, r, h) = CSng(modmordstdet2(a, r, h) + Math.Log(modmord2))
							modmordstdet2(a, r, h) = Amin(modmordstdet2(a, r, h), 1000)
						End If
					End If
				Next h
			Next a
		Next r

	End Sub
End Module
