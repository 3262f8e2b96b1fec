' Projects smoking prevalence for each region in two series, indexed 1 and 2. Each series moves
' through numbered stages: rise, approach to a ceiling, peak and decline. On the second forecast
' year the routine also builds a population-weighted regional mean of a TCS series, and each
' region's gap from that mean scales how strongly its increases and decreases are applied.
' Per-region state lives in shared arrays: SMOKINGGRP holds the stage and SMOKINGTIME the years
' spent in it. SHLSMOKING holds a history window (0 oldest to 10 latest) plus anchors in slots 11
' and 12, while SMOKINGEXPREG and SMOKINGTRANCOEFF hold curve parameters. The routine must run
' once per year in order, because each call shifts the window and advances the stage clocks.
Imports IFs.Data

Partial Public Module HealthMod

#Region "Obesity"
	''' <summary>
	''' A stage value outside 1 to 4 matches no case, so that series just carries its latest value
	''' forward.
	''' </summary>
	Private Sub Health_Forecast_Smoking_InStages(context As IForecastContext)
		Dim GROWTHRATE As Single
		Dim REL_GROWTH As Single

		Dim tra As Single
		Dim trb As Single
		Dim trc As Single
		Dim TCFAV As Single
		Dim count_var As Integer
		Dim delta_loc As Single

		If (IY = 2) Then

			Dim POP0 As New Dictionary(Of String, Single?)

			If context.HistoricMode Then
				' Missing populations become 1, so every country still carries weight in the
				' average.
				For Each k In context.GetSlice("POP", "Earliest").Select(Function(s) New With {.Key = s.Key, .Value = s.Value.GetValueOrDefault(1.0!)})
					POP0.Add(k.Key, k.Value)
				Next
			Else
				For Each k In context.GetSlice("POP", BaseYear, CoalescePolicy.MostRecent).Select(Function(s) New With {.Key = s.Key, .Value = s.Value.GetValueOrDefault(1.0!)})
					POP0.Add(k.Key, k.Value)
				Next
			End If

			' this will hold the slice for regionalization Next
			Dim TCS0 As New Dictionary(Of String, Single?)

			' ReDim clears RTCS, so a region with no matching countries keeps 0.
			ReDim RTCS(NR)

			If context.HistoricMode Then
				' Missing TCS values default to 0 rather than being dropped.
				For Each k In context.GetSlice("SeriesHealthSmokingTCS", "Earliest").Select(Function(s) New With {.Key = s.Key, .Value = s.Value.GetValueOrDefault()})
					TCS0.Add(k.Key, k.Value)
				Next
			Else
				For Each k In context.GetSlice("SeriesHealthSmokingTCS", BaseYear, CoalescePolicy.MostRecent).Select(Function(s) New With {.Key = s.Key, .Value = s.Value.GetValueOrDefault()})
					TCS0.Add(k.Key, k.Value)
				Next
			End If

			' Joins each country's TCS to its region and population, then takes the
			' population-weighted mean per region; TCS 20 and 40 with populations 100 and 300 give
			' (2000 + 12000) / 400 = 35.
			For Each row In TCS0.Join(context.Regionalization, Function(s) s.Key, Function(r) r.Key, Function(s, r) New With {s, r}).
				Join(POP0, Function(c) c.s.Key, Function(w) w.Key, Function(c, w) New With {c, w}).
				GroupBy(Function(c) c.c.r.Value, Function(c) New With {.Value = c.c.s.Value, .Weight = c.w.Value}, Function(RegionId, c) New With {RegionId, .Data = c, .TotalWeight = c.Sum(Function(h) h.Weight)}).
				ToDictionary(Function(grp) grp.RegionId, Function(grp) grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight)
				' Region ids index RTCS directly, so they must lie within 0 to NR.
				RTCS(row.Key) = row.Value.Value
			Next

		End If

		' Saves the global multipliers before the loop overwrites them per region, so a region
		' whose TCS matches its regional mean gets these values back.
		Dim incm0 As Single = hlsmokingincm
		Dim decm0 As Single = hlsmokingdecm

		For nc = 1 To NR

			If IY = 2 Then

				' Starts both stage clocks at 1 and seeds both anchors with the latest value;
				' SMOKINGTIME equals IY - 1 later only for regions still in the stage they held
				' here.
				SMOKINGTIME(nc, 1) = 1

				SMOKINGTIME(nc, 2) = 1
				SHLSMOKING(nc, 1, 11) = SHLSMOKING(nc, 1, 10)
				SHLSMOKING(nc, 2, 11) = SHLSMOKING(nc, 2, 10)
				SHLSMOKING(nc, 1, 12) = SHLSMOKING(nc, 1, 10)
				SHLSMOKING(nc, 2, 12) = SHLSMOKING(nc, 2, 10)

			End If

			' The scaled value is written back, so a multiplier other than 1 compounds each year
			' until clamped to the TCSMin to TCSMax range.
			If hlsmokingtcsm(nc) <> 1.0! Then hlsmokingtcs(nc) = AMAX(Amin(hlsmokingtcs(nc) * hlsmokingtcsm(nc), TCSMax), TCSMin)

			' The gap sets symmetric multipliers: RTCS 35, own TCS 25 and elasticity 0.5 give a
			' step of 0.05, so 1.05 for increases and 0.95 for decreases.
			If (Math.Abs(CSng(hlsmokingtcs(nc) - RTCS(nc))) > 0.0001) Then

				REL_GROWTH = (((RTCS(nc) - hlsmokingtcs(nc)) / 100!)) * hlsmokingtcsel
				hlsmokingincm = 1! + REL_GROWTH

				REL_GROWTH = (((RTCS(nc) - hlsmokingtcs(nc)) / 100!)) * hlsmokingtcsel
				hlsmokingdecm = 1! - REL_GROWTH

			Else

				hlsmokingincm = incm0
				hlsmokingdecm = decm0

			End If

			Select Case SMOKINGGRP(nc, 1)
				Case 1.0!
					' Initialize or reset phase 1 variables
					GROWTHRATE = ((SHLSMOKING(nc, 1, 10) / AMAX(SHLSMOKING(nc, 1, 0), 0.0001)) ^ (1.0 / 10.0)) - 1.0! 'prevalence data available since 1997

					' Growth above is the compound annual rate from slot 0 to slot 10, with slot 0
					' floored at 0.0001 to avoid dividing by zero; rates under 5% go to
					' ConvergeOverTime with target 0.05.
					If GROWTHRATE < 0.05 Then GROWTHRATE = ConvergeOverTime(GROWTHRATE, 0.05, 10)

					If SHLSMOKING(nc, 1, 10) > 12! Then

						' When prevalence first passes 12, or on the first forecast year, counts
						' the years needed to reach 15 at the mean of the rate and 1%; 13 at 5%
						' gives 13.65, then four 3% steps pass 15. The loop stops after at most 21
						' steps, and the start year and count are kept in SMOKINGEXPREG slots 3
						' and 4.
						If SHLSMOKING(nc, 1, 9) < 12! Or IY = 2 Then
							TCFAV = SHLSMOKING(nc, 1, 10) * (1! + GROWTHRATE)
							count_var = 0
							Do While TCFAV < 15
								TCFAV = TCFAV * (1 + (GROWTHRATE + 0.01) / 2)
								count_var = count_var + 1
								If count_var > 20 Then Exit Do
							Loop

							SMOKINGEXPREG(nc, 3, 1) = IY
							SMOKINGEXPREG(nc, 4, 1) = count_var
						End If

						' Tapers growth toward 1% over the counted years, starting from the stored
						' start year.
						GROWTHRATE = ConvergeOverTimeStartX(GROWTHRATE, 0.01, CInt(SMOKINGEXPREG(nc, 3, 1) + SMOKINGEXPREG(nc, 4, 1)), CInt(SMOKINGEXPREG(nc, 3, 1)))

					End If

					HLSMOKING(nc, 1) = SHLSMOKING(nc, 1, 10) * (1! + GROWTHRATE)

					' Passing 15 moves the series to stage 2 with its clock reset and this value
					' as the anchor in slot 11.
					If (HLSMOKING(nc, 1) > 15) Then
						SMOKINGGRP(nc, 1) = 2.0!
						SMOKINGTIME(nc, 1) = 0
						SHLSMOKING(nc, 1, 11) = HLSMOKING(nc, 1)
					End If

				Case 2.0!

					' On the stage clock's first year, saves the latest year-on-year ratio for use
					' as a growth factor.
					If SMOKINGTIME(nc, 1) = 1 Then

						SMOKINGEXPREG(nc, 0, 1) = SHLSMOKING(nc, 1, 10) / SHLSMOKING(nc, 1, 9)

					End If

					' Takes whichever is larger, ratio growth or 1% exponential growth from the
					' anchor; a region entering stage 2 after the first forecast year always has
					' SMOKINGTIME below IY - 1, so it always takes the exponential path.
					If SHLSMOKING(nc, 1, 11) * (SMOKINGEXPREG(nc, 0, 1) ^ SMOKINGTIME(nc, 1)) < SHLSMOKING(nc, 1, 11) * Math.Exp(0.01 * SMOKINGTIME(nc, 1)) Or SMOKINGTIME(nc, 1) < (IY - 1) Then

						HLSMOKING(nc, 1) = SHLSMOKING(nc, 1, 11) * Math.Exp(0.01 * SMOKINGTIME(nc, 1))

					Else

						delta_loc = SMOKINGEXPREG(nc, 0, 1)

						HLSMOKING(nc, 1) = SHLSMOKING(nc, 1, 11) * (delta_loc ^ SMOKINGTIME(nc, 1))
					End If

					' Scales only the rise above the anchor: anchor 16, projection 17 and
					' multiplier 1.05 give 17.05.
					If hlsmokingincm <> 1 Then
						delta_loc = (HLSMOKING(nc, 1) - SHLSMOKING(nc, 1, 11)) * hlsmokingincm
						HLSMOKING(nc, 1) = SHLSMOKING(nc, 1, 11) + delta_loc
					End If

					' And binds tighter than Or, so this holds within 3 of the ceiling, or when a
					' peak year from FirstYear on is fewer than five years ahead.
					If HLSMOKING(nc, 1) >= hlsmokingceiling(1) - 3.0! Or hlsmokingpeakyr - FirstYear - IY + 1! < 5.0! And hlsmokingpeakyr >= FirstYear Then

						' Fits the approach curve only once, on the first year past ceiling minus
						' 3 or exactly four years before the peak year; later years evaluate the
						' stored curve.
						If SHLSMOKING(nc, 1, 10) < hlsmokingceiling(1) - 3.0! Or hlsmokingpeakyr - FirstYear - IY + 1! = 4.0! And hlsmokingpeakyr >= FirstYear Then

							HLSMOKING(nc, 1) = Amin(HLSMOKING(nc, 1), AMAX(hlsmokingceiling(1), SHLSMOKING(nc, 1, 10)))
							TCFAV = HLSMOKING(nc, 1)
							count_var = 0
							' Projects a target by compounding the latest annual ratio until it
							' reaches the ceiling; with a peak year after FirstYear it also runs
							' at least five steps. A flat or falling latest value stops the loop.
							Do While TCFAV < hlsmokingceiling(1) Or hlsmokingpeakyr > FirstYear And count_var < 5
								TCFAV = TCFAV * HLSMOKING(nc, 1) / SHLSMOKING(nc, 1, 10)
								If Math.Abs(HLSMOKING(nc, 1) - SHLSMOKING(nc, 1, 10)) < 0.0001 Or HLSMOKING(nc, 1) < SHLSMOKING(nc, 1, 10) Then Exit Do
								count_var = count_var + 1
							Loop

							If Math.Abs(HLSMOKING(nc, 1) - SHLSMOKING(nc, 1, 10)) >= 0.0001 And Math.Abs(HLSMOKING(nc, 1) - TCFAV) > 0! Then

								' Quadratic in year t = FirstYear + IY - 1 that passes through the
								' current value with slope d (current minus previous) and peaks
								' exactly at TCFAV, 2(TCFAV - current)/d years ahead; current 20,
								' previous 19 and TCFAV 22 give a = -0.125 and a peak of 22 four
								' years on.
								tra = ((HLSMOKING(nc, 1) - SHLSMOKING(nc, 1, 10)) ^ 2) / (4! * (HLSMOKING(nc, 1) - TCFAV))
								trc = HLSMOKING(nc, 1) + tra * ((FirstYear + IY - 1) ^ 2) - (FirstYear + IY - 1) * (HLSMOKING(nc, 1) - SHLSMOKING(nc, 1, 10))
								trb = HLSMOKING(nc, 1) - SHLSMOKING(nc, 1, 10) - 2.0! * tra * (FirstYear + IY - 1)

								SMOKINGTRANCOEFF(nc, 1, 1) = tra
								SMOKINGTRANCOEFF(nc, 2, 1) = trb
								SMOKINGTRANCOEFF(nc, 3, 1) = trc
								SMOKINGTRANCOEFF(nc, 4, 1) = TCFAV
							Else
								' Nothing marks that no curve was fitted, so later years only cap
								' at the ceiling.
								SMOKINGTRANCOEFF(nc, 1, 1) = Nothing
								SMOKINGTRANCOEFF(nc, 2, 1) = Nothing
								SMOKINGTRANCOEFF(nc, 3, 1) = Nothing
								SMOKINGTRANCOEFF(nc, 4, 1) = Nothing
							End If
						Else
							If SMOKINGTRANCOEFF(nc, 1, 1) Is Nothing Then
								SMOKINGTRANCOEFF(nc, 4, 1) = Amin(HLSMOKING(nc, 1), hlsmokingceiling(1))
								HLSMOKING(nc, 1) = Amin(HLSMOKING(nc, 1), hlsmokingceiling(1))
							Else
								tra = SMOKINGTRANCOEFF(nc, 1, 1)
								trb = SMOKINGTRANCOEFF(nc, 2, 1)
								trc = SMOKINGTRANCOEFF(nc, 3, 1)
								HLSMOKING(nc, 1) = tra * ((FirstYear + IY - 1) ^ 2) + trb * (FirstYear + IY - 1) + trc
							End If
						End If

						' Enters stage 3 within 0.06 of the target, on any fall below last year,
						' or at the peak year; it records the peak and resets both anchors,
						' capping at the ceiling unless the old anchor was already above it.
						If Math.Abs(CSng(HLSMOKING(nc, 1) - SMOKINGTRANCOEFF(nc, 4, 1))) < 0.06 Or HLSMOKING(nc, 1) < SHLSMOKING(nc, 1, 10) Or hlsmokingpeakyr = FirstYear + IY - 1 Then

							SMOKINGGRP(nc, 1) = 3.0!
							SMOKINGTIME(nc, 1) = 0
							SMOKINGPEAKYR(nc, 1) = FirstYear + IY - 1

							If SHLSMOKING(nc, 1, 11) <= hlsmokingceiling(1) Then
								If HLSMOKING(nc, 1) > hlsmokingceiling(1) Then
									HLSMOKING(nc, 1) = hlsmokingceiling(1)
								End If
							End If

							SHLSMOKING(nc, 1, 11) = HLSMOKING(nc, 1)
							SHLSMOKING(nc, 1, 12) = HLSMOKING(nc, 1)

						End If
					End If

				Case 3.0!
					If SMOKINGPEAKYR(nc, 1) < BaseYear Then
						' For a peak before BaseYear, the first ten years add a*ln(b)*b^t from
						' SMOKINGEXPREG slots 1 and 2, which is the yearly slope of a*b^t at year
						' t = BaseYear + IY - 1, accumulated in slot 12.
						If BaseYear + IY - 1 - SMOKINGPEAKYR(nc, 1) <= 10! Then
							HLSMOKING(nc, 1) = SHLSMOKING(nc, 1, 12) + SMOKINGEXPREG(nc, 1, 1) * Math.Log(SMOKINGEXPREG(nc, 2, 1)) * (SMOKINGEXPREG(nc, 2, 1) ^ (BaseYear + IY - 1))
							SHLSMOKING(nc, 1, 12) = HLSMOKING(nc, 1)
							If hlsmokingdecm <> 1 Then
								delta_loc = (HLSMOKING(nc, 1) - SHLSMOKING(nc, 1, 11)) * hlsmokingdecm
								HLSMOKING(nc, 1) = SHLSMOKING(nc, 1, 11) + delta_loc
							End If
						Else
							' In year 11 after the peak the clock restarts at 1 and both anchors
							' take the latest value.
							If BaseYear + IY - 1 - SMOKINGPEAKYR(nc, 1) = 11! Then
								SMOKINGTIME(nc, 1) = 1
								SHLSMOKING(nc, 1, 11) = SHLSMOKING(nc, 1, 10)
								SHLSMOKING(nc, 1, 12) = SHLSMOKING(nc, 1, 10)
							End If
							' Blends the curve slope into the yearly step of a 1% decay from
							' anchor 11, between the IY values of years peak+11 and peak+15 (year
							' minus BaseYear plus 1).
							HLSMOKING(nc, 1) = SHLSMOKING(nc, 1, 12) + ConvergeOverTimeStartX(SMOKINGEXPREG(nc, 1, 1) * Math.Log(SMOKINGEXPREG(nc, 2, 1)) * (SMOKINGEXPREG(nc, 2, 1) ^ (BaseYear + IY - 1)), (SHLSMOKING(nc, 1, 11) * (Math.Exp(-0.01 * (SMOKINGTIME(nc, 1) + 1)) - Math.Exp(-0.01 * SMOKINGTIME(nc, 1)))), SMOKINGPEAKYR(nc, 1) + 15 - BaseYear + 1, SMOKINGPEAKYR(nc, 1) + 11 - BaseYear + 1)
							SHLSMOKING(nc, 1, 12) = HLSMOKING(nc, 1)
							If hlsmokingdecm <> 1 Then
								delta_loc = (HLSMOKING(nc, 1) - SHLSMOKING(nc, 1, 11)) * hlsmokingdecm
								HLSMOKING(nc, 1) = SHLSMOKING(nc, 1, 11) + delta_loc
							End If
							' At the floor the series holds its latest value, and the decrement
							' cancels the clock increment at the end.
							If HLSMOKING(nc, 1) <= hlsmokingfloor(1) And SHLSMOKING(nc, 1, 10) <= hlsmokingfloor(1) Then
								HLSMOKING(nc, 1) = SHLSMOKING(nc, 1, 10)
								SMOKINGTIME(nc, 1) -= 1
							End If
						End If
					Else

						' For a peak inside the forecast, the first ten years fall only 0.1% a
						' year from the anchor, and any decrease multiplier is phased in over
						' years peak+1 to peak+5.
						If SMOKINGTIME(nc, 1) <= 10 Then

							HLSMOKING(nc, 1) = SHLSMOKING(nc, 1, 11) * Math.Exp(-0.001 * SMOKINGTIME(nc, 1))
							SHLSMOKING(nc, 1, 12) = HLSMOKING(nc, 1)
							If hlsmokingdecm <> 1 Then
								delta_loc = (HLSMOKING(nc, 1) - SHLSMOKING(nc, 1, 11)) * hlsmokingdecm
								HLSMOKING(nc, 1) = ConvergeOverTimeStartX(HLSMOKING(nc, 1), SHLSMOKING(nc, 1, 11) + delta_loc, SMOKINGPEAKYR(nc, 1) + 5 - BaseYear + 1, SMOKINGPEAKYR(nc, 1) + 1 - BaseYear + 1)
							End If

						Else
							' After ten years the step blends from the 0.1% decay step to the 1%
							' decay step over years peak+11 to peak+15.
							HLSMOKING(nc, 1) = SHLSMOKING(nc, 1, 12) + ConvergeOverTimeStartX(SHLSMOKING(nc, 1, 11) * (Math.Exp(-0.001 * SMOKINGTIME(nc, 1)) - Math.Exp(-0.001 * (SMOKINGTIME(nc, 1) - 1))), SHLSMOKING(nc, 1, 11) * (Math.Exp(-0.01 * (SMOKINGTIME(nc, 1) - 10)) - Math.Exp(-0.01 * (SMOKINGTIME(nc, 1) - 11))), SMOKINGPEAKYR(nc, 1) + 15 - BaseYear + 1, SMOKINGPEAKYR(nc, 1) + 11 - BaseYear + 1)
							SHLSMOKING(nc, 1, 12) = HLSMOKING(nc, 1)
							If hlsmokingdecm <> 1 Then
								delta_loc = (HLSMOKING(nc, 1) - SHLSMOKING(nc, 1, 11)) * hlsmokingdecm
								HLSMOKING(nc, 1) = SHLSMOKING(nc, 1, 11) + delta_loc
							End If
						End If

						If HLSMOKING(nc, 1) <= hlsmokingfloor(1) And SHLSMOKING(nc, 1, 10) <= hlsmokingfloor(1) Then
							HLSMOKING(nc, 1) = SHLSMOKING(nc, 1, 10)
							SMOKINGTIME(nc, 1) -= 1
						End If

					End If

				' Anchors of 30 or more follow the slope of a*b^t; lower ones add SMOKINGEXPREG
				' slot 4, the slot stage 1 fills with its year count, divided by the year.
				Case 4.0!
					If SHLSMOKING(nc, 1, 11) >= 30 Then
						If SHLSMOKING(nc, 1, 10) > hlsmokingfloor(1) Then
							HLSMOKING(nc, 1) = SHLSMOKING(nc, 1, 12) + SMOKINGEXPREG(nc, 1, 1) * Math.Log(SMOKINGEXPREG(nc, 2, 1)) * (SMOKINGEXPREG(nc, 2, 1) ^ (BaseYear + IY - 1))
							SHLSMOKING(nc, 1, 12) = HLSMOKING(nc, 1)
							If hlsmokingdecm <> 1 Then
								delta_loc = (HLSMOKING(nc, 1) - SHLSMOKING(nc, 1, 11)) * hlsmokingdecm
								HLSMOKING(nc, 1) = SHLSMOKING(nc, 1, 11) + delta_loc
							End If
						Else
							HLSMOKING(nc, 1) = SHLSMOKING(nc, 1, 10)
						End If
					Else
						If SHLSMOKING(nc, 1, 10) > hlsmokingfloor(1) Then
							HLSMOKING(nc, 1) = SHLSMOKING(nc, 1, 10) + SMOKINGEXPREG(nc, 4, 1) / (BaseYear + IY - 1)
							SHLSMOKING(nc, 1, 12) = HLSMOKING(nc, 1)
							If hlsmokingdecm <> 1 Then
								delta_loc = (HLSMOKING(nc, 1) - SHLSMOKING(nc, 1, 11)) * hlsmokingdecm
								HLSMOKING(nc, 1) = SHLSMOKING(nc, 1, 11) + delta_loc
							End If
						Else
							HLSMOKING(nc, 1) = SHLSMOKING(nc, 1, 10)
						End If
					End If
			End Select

			' Series 2 runs the same stages with its own thresholds: it leaves stage 1 above 1 and
			' nears its ceiling within 5.
			Select Case SMOKINGGRP(nc, 2)

				Case 1.0!
					' Initialize or reset phase 1 variables
					GROWTHRATE = (SHLSMOKING(nc, 2, 10) / AMAX(SHLSMOKING(nc, 2, 9), 0.0001)) - 1.0! 'prevalence data available since 1997

					' Reapplies the one-year growth from slot 9 to slot 10, so the projection
					' equals the latest value squared over the previous one.
					HLSMOKING(nc, 2) = SHLSMOKING(nc, 2, 10) * (1! + GROWTHRATE)

					If HLSMOKING(nc, 2) > 1 Then
						SMOKINGGRP(nc, 2) = 2.0!
						SMOKINGTIME(nc, 2) = 0
						SHLSMOKING(nc, 2, 11) = HLSMOKING(nc, 2)
					End If

				Case 2.0!

					' Only a region in stage 2 since the first forecast year reaches SMOKINGTIME =
					' IY - 1 and adds the curve slope instead of growing 1% from the anchor.
					If SMOKINGTIME(nc, 2) < IY - 1 Then

						HLSMOKING(nc, 2) = SHLSMOKING(nc, 2, 11) * Math.Exp(0.01 * SMOKINGTIME(nc, 2))

					Else

						If SMOKINGTIME(nc, 2) = 1 Then

							SHLSMOKING(nc, 2, 12) = SHLSMOKING(nc, 2, 10)

						End If

						HLSMOKING(nc, 2) = SHLSMOKING(nc, 2, 12) + SMOKINGEXPREG(nc, 1, 2) * Math.Log(SMOKINGEXPREG(nc, 2, 2)) * (SMOKINGEXPREG(nc, 2, 2) ^ (BaseYear + IY - 1))

						SHLSMOKING(nc, 2, 12) = HLSMOKING(nc, 2)

					End If

					' Caps the yearly rise at 0.5 above the latest value before the increase
					' multiplier applies.
					HLSMOKING(nc, 2) = Amin(HLSMOKING(nc, 2), SHLSMOKING(nc, 2, 10) + 0.5)

					If hlsmokingincm <> 1 Then
						delta_loc = (HLSMOKING(nc, 2) - SHLSMOKING(nc, 2, 11)) * hlsmokingincm
						HLSMOKING(nc, 2) = SHLSMOKING(nc, 2, 11) + delta_loc
					End If

					If HLSMOKING(nc, 2) >= hlsmokingceiling(2) - 5.0! Or hlsmokingpeakyr - FirstYear - IY + 1! < 5.0! And hlsmokingpeakyr >= FirstYear Then

						If SHLSMOKING(nc, 2, 10) < hlsmokingceiling(2) - 5.0! Or hlsmokingpeakyr - FirstYear - IY + 1! = 4.0! And hlsmokingpeakyr >= FirstYear Then

							HLSMOKING(nc, 2) = Amin(HLSMOKING(nc, 2), AMAX(hlsmokingceiling(2), SHLSMOKING(nc, 2, 10)))
							TCFAV = HLSMOKING(nc, 2)
							count_var = 0
							Do While TCFAV < hlsmokingceiling(2) Or hlsmokingpeakyr > FirstYear And count_var < 5
								TCFAV = TCFAV * HLSMOKING(nc, 2) / SHLSMOKING(nc, 2, 10)
								count_var = count_var + 1
								If Math.Abs(HLSMOKING(nc, 2) - SHLSMOKING(nc, 2, 10)) < 0.0001 Or HLSMOKING(nc, 2) < SHLSMOKING(nc, 2, 10) Then Exit Do
							Loop

							If Math.Abs(HLSMOKING(nc, 2) - SHLSMOKING(nc, 2, 10)) >= 0.0001 And Math.Abs(HLSMOKING(nc, 2) - TCFAV) > 0! Then

								tra = ((HLSMOKING(nc, 2) - SHLSMOKING(nc, 2, 10)) ^ 2) / (4! * (HLSMOKING(nc, 2) - TCFAV))
								trc = HLSMOKING(nc, 2) + tra * ((FirstYear + IY - 1) ^ 2) - (FirstYear + IY - 1) * (HLSMOKING(nc, 2) - SHLSMOKING(nc, 2, 10))
								trb = HLSMOKING(nc, 2) - SHLSMOKING(nc, 2, 10) - 2.0! * tra * (FirstYear + IY - 1)

								SMOKINGTRANCOEFF(nc, 1, 2) = tra
								SMOKINGTRANCOEFF(nc, 2, 2) = trb
								SMOKINGTRANCOEFF(nc, 3, 2) = trc
								SMOKINGTRANCOEFF(nc, 4, 2) = TCFAV
							Else
								SMOKINGTRANCOEFF(nc, 1, 2) = Nothing
								SMOKINGTRANCOEFF(nc, 2, 2) = Nothing
								SMOKINGTRANCOEFF(nc, 3, 2) = Nothing
								SMOKINGTRANCOEFF(nc, 4, 2) = Nothing
							End If
						Else
							If SMOKINGTRANCOEFF(nc, 1, 2) Is Nothing Then
								SMOKINGTRANCOEFF(nc, 4, 2) = Amin(HLSMOKING(nc, 2), hlsmokingceiling(2))
								HLSMOKING(nc, 2) = Amin(HLSMOKING(nc, 2), hlsmokingceiling(2))
							Else
								tra = SMOKINGTRANCOEFF(nc, 1, 2)
								trb = SMOKINGTRANCOEFF(nc, 2, 2)
								trc = SMOKINGTRANCOEFF(nc, 3, 2)
								HLSMOKING(nc, 2) = tra * ((FirstYear + IY - 1) ^ 2) + trb * (FirstYear + IY - 1) + trc
							End If
						End If

						If Math.Abs(CSng(HLSMOKING(nc, 2) - SMOKINGTRANCOEFF(nc, 4, 2))) < 0.06 Or HLSMOKING(nc, 2) < SHLSMOKING(nc, 2, 10) Or hlsmokingpeakyr = FirstYear + IY - 1 Then

							' The stage clock is not reset here; the decline counts years since
							' the recorded peak instead.
							SMOKINGGRP(nc, 2) = 3.0!
							SMOKINGPEAKYR(nc, 2) = FirstYear + IY - 1

							If SHLSMOKING(nc, 2, 11) <= hlsmokingceiling(2) Then
								If HLSMOKING(nc, 2) > hlsmokingceiling(2) Then
									HLSMOKING(nc, 2) = hlsmokingceiling(2)
								End If
							End If

							SHLSMOKING(nc, 2, 11) = HLSMOKING(nc, 2)
							SHLSMOKING(nc, 2, 12) = HLSMOKING(nc, 2)

						End If

					End If


				Case 3.0!

					' Subtracts 0.05 times the log of years since the peak from the latest value,
					' so the first year after the peak holds level (log 1 = 0) and the second
					' falls about 0.035.
					HLSMOKING(nc, 2) = SHLSMOKING(nc, 2, 10) - 0.05 * Math.Log(FirstYear + IY - 1 - SMOKINGPEAKYR(nc, 2))
					SHLSMOKING(nc, 2, 12) = HLSMOKING(nc, 2)
					If hlsmokingdecm <> 1 Then
						delta_loc = (HLSMOKING(nc, 2) - SHLSMOKING(nc, 2, 11)) * hlsmokingdecm
						HLSMOKING(nc, 2) = SHLSMOKING(nc, 2, 11) + delta_loc
					End If
					If HLSMOKING(nc, 2) <= hlsmokingfloor(2) And SHLSMOKING(nc, 2, 10) <= hlsmokingfloor(2) Then HLSMOKING(nc, 2) = SHLSMOKING(nc, 2, 10)

				Case 4.0!

					HLSMOKING(nc, 2) = SHLSMOKING(nc, 2, 10) + SMOKINGEXPREG(nc, 4, 2) / (BaseYear + IY - 1)
					SHLSMOKING(nc, 2, 12) = HLSMOKING(nc, 2)
					If hlsmokingdecm <> 1 Then
						delta_loc = (HLSMOKING(nc, 2) - SHLSMOKING(nc, 2, 11)) * hlsmokingdecm
						HLSMOKING(nc, 2) = SHLSMOKING(nc, 2, 11) + delta_loc
					End If
					If HLSMOKING(nc, 2) <= hlsmokingfloor(2) And SHLSMOKING(nc, 2, 10) <= hlsmokingfloor(2) Then HLSMOKING(nc, 2) = SHLSMOKING(nc, 2, 10)

			End Select

			' Shifts the window down one place, dropping slot 0, before this year's value goes
			' into slot 10; anchors 11 and 12 stay.
			For ir = 1 To 10

				SHLSMOKING(nc, 1, ir - 1) = SHLSMOKING(nc, 1, ir)
				SHLSMOKING(nc, 2, ir - 1) = SHLSMOKING(nc, 2, ir)

			Next ir

			SHLSMOKING(nc, 1, 10) = HLSMOKING(nc, 1)
			SHLSMOKING(nc, 2, 10) = HLSMOKING(nc, 2)

			SMOKINGTIME(nc, 1) = SMOKINGTIME(nc, 1) + 1
			SMOKINGTIME(nc, 2) = SMOKINGTIME(nc, 2) + 1

		Next nc

	End Sub
#End Region

End Module
