' Derives migration flows between pairs of regions from dyadic series read through the rebuild
' facade and stores them in class-level dictionaries of the EconomicAggregator partial class. It
' reads the total flow series, then the forced outflow and forced return series, and raises each
' pair's base-year and yearly flows to at least its forced amounts. Each region's summed arrivals
' and departures are matched against the migrants table and shifted to the model base year. The
' pair flows are then redistributed by their original shares, the forced floors are applied again,
' and the balance routines are called. Finally the flow left after forced flows is split out, and
' for each pair up to three years are picked to average forced and voluntary flow as fractions of
' the origin's population. The yearly flow arrays share one slot layout tied to the flow series,
' and the forced series, the migrants table and POP are aligned to it by year offsets.
Imports IFs.Data

Partial Public Module Economy
	Partial Public Class EconomicAggregator
		Inherits GdpWeightedAverageAggregator

		''' <summary>
		''' Builds every bilateral migration table in one pass, and needs cntx to hold the dyadic
		''' series read below plus the migrants table and POP. Each result dictionary it assigns is
		''' replaced by a new instance on entry, so a second call does not add to the first. Yearly
		''' arrays use one slot layout: slot iYr+1 stands for index iYr of the ordered flow-series
		''' years, slot 0 is never written, and the year loops run j from 1 to x-1. An empty year
		''' list makes years(iBase) throw, so each series needs at least one year.
		''' </summary>
		Private Sub MigrantFlowInitialization(ByVal cntx As IRebuildFacade)
			'Save Migrant Out original values
			Dim years = cntx.GetYearsDyad("SeriesMigrationFlowOut").OrderBy(Function(y) y).ToArray()
			Dim d = cntx.GetDiceDyad("SeriesMigrationFlowOut", years)
			' smf collects, per region, the base-year flow arriving from all origins, and mk the
			' flow leaving to all destinations; both are reconciled against the migrants table and
			' then handed to BalanceMigrationFlowsInAndOut.
			Dim smf As Dictionary(Of String, Single?) = New Dictionary(Of String, Single?)
			Dim mk As Dictionary(Of String, Single?) = New Dictionary(Of String, Single?)

			' iBase walks back from the index getYearIdx returns for the last year until it
			' reaches a year not after cntx.BaseYear, or index 0 if every year is later. x drops
			' by one on each step and later sizes every per-year array. Example: if the walk
			' starts at the last index of 1990 to 2020 in steps of five and BaseYear is 2017, it
			' stops at 2015 with iBase 5 and x 6.
			Dim iBase As Short = getYearIdx(years, years(years.Count - 1))
			Dim baseYearFirst As Short
			Dim ix As Integer
			Dim x = years.Count
			' Do Until tests before each step, so nothing moves when the starting year is already
			' at or before BaseYear, and iBase never goes below 0.
			Do Until years(iBase) <= cntx.BaseYear
				iBase -= 1
				x -= 1
				If iBase = 0 Then Exit Do
			Loop
			' baseYearFirst is reused by the forced-series blocks, so the flow series' value is
			' kept in baseYearFlow for the migrants-table lookup later.
			baseYearFirst = years(iBase)
			' yrFirst is the first flow year; the forced series and POP are aligned to the flow
			' slots by subtracting it from their own first year.
			Dim yrFirst As Short = years(0)
			Dim baseYearFlow As Short = baseYearFirst

			' CXDYADMIGRANT holds the base-year value per origin and destination, CXDYADMIGRANTYRS
			' the earlier years in slot layout, and CMDYADMIGRANT a copy written near the end with
			' the destination as outer key.
			CXDYADMIGRANTYRS = New Dictionary(Of String, Dictionary(Of String, Single?()))
			CDYADMIGVOLYRS = New Dictionary(Of String, Dictionary(Of String, Single?()))
			CXDYADMIGRANT = New Dictionary(Of String, Dictionary(Of String, Single?))
			CMDYADMIGRANT = New Dictionary(Of String, Dictionary(Of String, Single?))
			Dim iYr As Integer
			' Per-year sums in slot layout: orgnOUTFF(r)(j) adds up the flow arriving in r from
			' all origins, orgnOUTMF(r)(j) the flow leaving r. They hold plain Single, so every
			' slot starts at 0 and the sums need no null checks.
			Dim orgnOUTFF As New Dictionary(Of String, Single())
			Dim orgnOUTMF As New Dictionary(Of String, Single())
			' mkplusff and mkplusmf keep each origin's flows by destination plus a "Total" entry
			' per origin, and a top-level "Total" origin whose entries sum each destination's
			' inflow; these shares drive the rescaling later. Region keys must differ from
			' "Total", or the Add calls below throw on a duplicate key.
			Dim mkplusff As New Dictionary(Of String, Dictionary(Of String, Single?()))
			Dim mkplusmf As New Dictionary(Of String, Dictionary(Of String, Single?))

			Dim orgn As String
			Dim migr As String

			' Each entry of d describes one origin and destination pair. Origin rows are created
			' on first sight, so only regions that appear as an origin in the series get rows
			' here.
			For Each p As KeyValuePair(Of String, Single?()) In d
				' The key is split on ';' into origin and destination; a key without ';' would
				' make index 1 throw.
				orgn = p.Key.Split(";"c)(0)
				If Not CXDYADMIGRANT.ContainsKey(orgn) Then _
					CXDYADMIGRANT.Add(orgn, New Dictionary(Of String, Single?))
				If Not CXDYADMIGRANTYRS.ContainsKey(orgn) Then _
					CXDYADMIGRANTYRS.Add(orgn, New Dictionary(Of String, Single?()))

				If Not CMDYADMIGRANT.ContainsKey(orgn) Then _
					CMDYADMIGRANT.Add(orgn, New Dictionary(Of String, Single?))

				migr = p.Key.Split(";"c)(1)

				' The base-year value is divided by 5 as it is stored; a missing value stays
				' Nothing because nullable arithmetic propagates it. Add throws if the same origin
				' and destination appear twice.
				CXDYADMIGRANT(orgn).Add(migr, d(p.Key)(iBase) / 5)
				CMDYADMIGRANT(orgn).Add(migr, 0)

				' Each pair gets x+1 slots, 0 to x, so the shift by one still fits the latest
				' copied year.
				Dim sngFF(x) As Single?
				If Not CXDYADMIGRANTYRS(orgn).ContainsKey(migr) Then CXDYADMIGRANTYRS(orgn).Add(migr, sngFF)

				' Earlier years are copied newest first into slot iYr+1. The base-year index
				' itself is not copied, since its value is held in CXDYADMIGRANT.
				For iYr = iBase - 1 To 0 Step -1
					' When a year is missing and not a multiple of 5, the value at index iYr+5-ix
					' is used instead, also divided by 5. Example with yearly data: 2013 gives ix
					' 3, so index iYr+2 is read, which is 2015. A missing value in a multiple-of-5
					' year is copied as Nothing.
					ix = years(iYr) Mod 5
					If Not d(p.Key)(iYr).HasValue And ix <> 0 Then
						CXDYADMIGRANTYRS(orgn)(migr)(iYr + 1) = d(p.Key)(iYr + 5 - ix) / 5
					Else
						CXDYADMIGRANTYRS(orgn)(migr)(iYr + 1) = d(p.Key)(iYr) / 5
					End If
				Next
			Next


			' MigrantFlowFill0s receives the flow series' years, d and iBase, so it has to be
			' called before years and d are reassigned to the forced series below.
			MigrantFlowFill0s(cntx, iBase, years, d)

			' Same base-year walk for the forced outflow series, but starting from its last index;
			' xFF ends as iBase+1, the number of forced years up to the base year.
			years = cntx.GetYearsDyad("SeriesMigrationForcedOut").OrderBy(Function(y) y).ToArray()
			d = cntx.GetDiceDyad("SeriesMigrationForcedOut", years)

			iBase = years.Count - 1
			Dim xFF As Integer = years.Count
			Do Until years(iBase) <= cntx.BaseYear
				iBase -= 1
				xFF -= 1
				If iBase = 0 Then Exit Do
			Loop
			baseYearFirst = years(iBase)
			' Offset between the first forced year and the first flow year. Example: flow from
			' 1990 and forced from 2000 give 10, so forced index 0 lands in the slot for flow
			' index 10, which is 2000 when both series are yearly.
			Dim offsetBetweenBYFFF = CShort(years(0) - yrFirst)

			CDYADMIGRANTFORCED = New Dictionary(Of String, Dictionary(Of String, Single?))
			CDYADMIGRANTFORCEDYRS = New Dictionary(Of String, Dictionary(Of String, Single?()))

			For Each p As KeyValuePair(Of String, Single?()) In d
				orgn = p.Key.Split(";"c)(0)
				If Not CDYADMIGRANTFORCED.ContainsKey(orgn) Then _
					CDYADMIGRANTFORCED.Add(orgn, New Dictionary(Of String, Single?))
				If Not CDYADMIGRANTFORCEDYRS.ContainsKey(orgn) Then _
					CDYADMIGRANTFORCEDYRS.Add(orgn, New Dictionary(Of String, Single?()))

				migr = p.Key.Split(";"c)(1)
				' The forced base-year value is stored as read, with no division by 5.
				CDYADMIGRANTFORCED(orgn).Add(migr, d(p.Key)(iBase))

				' Sized by x, the flow series' count, so the forced arrays share the flow slot
				' layout.
				Dim sngFF(x) As Single?
				If Not CDYADMIGRANTFORCEDYRS(orgn).ContainsKey(migr) Then CDYADMIGRANTFORCEDYRS(orgn).Add(migr, sngFF)

				' Slot iYr+1 takes forced index iYr minus the offset. Slots whose index falls
				' before the forced series starts, or past its base year, stay Nothing.
				For iYr = x - 1 To 0 Step -1
					If iYr - offsetBetweenBYFFF >= 0 And iYr - offsetBetweenBYFFF < xFF Then
						CDYADMIGRANTFORCEDYRS(orgn)(migr)(iYr + 1) = d(p.Key)(iYr - offsetBetweenBYFFF)
					End If
				Next
			Next

			' Forced return flows are read and aligned exactly as the forced outflows above, using
			' their own base-year index and first-year offset.
			years = cntx.GetYearsDyad("SeriesMigrationForcedReturn").OrderBy(Function(y) y).ToArray()
			d = cntx.GetDiceDyad("SeriesMigrationForcedReturn", years)

			iBase = years.Count - 1
			Dim xFR As Integer = years.Count
			Do Until years(iBase) <= cntx.BaseYear
				iBase -= 1
				xFR -= 1
				If iBase = 0 Then Exit Do
			Loop
			baseYearFirst = years(iBase)
			offsetBetweenBYFFF = CShort(years(0) - yrFirst)

			CDYADMIGRANTFORCEDRETURN = New Dictionary(Of String, Dictionary(Of String, Single?))
			CDYADMIGRANTFORCEDRETURNYRS = New Dictionary(Of String, Dictionary(Of String, Single?()))

			For Each p As KeyValuePair(Of String, Single?()) In d
				orgn = p.Key.Split(";"c)(0)
				If Not CDYADMIGRANTFORCEDRETURN.ContainsKey(orgn) Then _
					CDYADMIGRANTFORCEDRETURN.Add(orgn, New Dictionary(Of String, Single?))
				If Not CDYADMIGRANTFORCEDRETURNYRS.ContainsKey(orgn) Then _
					CDYADMIGRANTFORCEDRETURNYRS.Add(orgn, New Dictionary(Of String, Single?()))

				migr = p.Key.Split(";"c)(1)
				CDYADMIGRANTFORCEDRETURN(orgn).Add(migr, d(p.Key)(iBase))

				Dim sngFF(x) As Single?
				If Not CDYADMIGRANTFORCEDRETURNYRS(orgn).ContainsKey(migr) Then CDYADMIGRANTFORCEDRETURNYRS(orgn).Add(
					migr, sngFF)

				For iYr = x - 1 To 0 Step -1
					If iYr - offsetBetweenBYFFF >= 0 And iYr - offsetBetweenBYFFF < xFR Then
						CDYADMIGRANTFORCEDRETURNYRS(orgn)(migr)(iYr + 1) = d(p.Key)(iYr - offsetBetweenBYFFF)
					End If
				Next
			Next

			' For every ordered region pair, the base-year flow is raised to at least forced
			' outflow plus forced return when both exist with values, or to whichever one exists.
			' A missing entry is created as 0 first so it can be raised. The flow is never lowered
			' in this block.
			For Each k1 In cntx.Regionalization.Keys
				For Each k2 As String In cntx.Regionalization.Keys
					If CDYADMIGRANTFORCED.ContainsKey(k1) And CDYADMIGRANTFORCEDRETURN.ContainsKey(k1) Then
						'non base years defined net for k1 to k2
						If CDYADMIGRANTFORCED(k1).ContainsKey(k2) And CDYADMIGRANTFORCEDRETURN(k1).ContainsKey(k2) Then
							If CDYADMIGRANTFORCED(k1)(k2).HasValue And CDYADMIGRANTFORCEDRETURN(k1)(k2).HasValue Then
								If Not CXDYADMIGRANT.ContainsKey(k1) Then _
									CXDYADMIGRANT.Add(k1, New Dictionary(Of String, Single?))
								If Not CXDYADMIGRANT(k1).ContainsKey(k2) Then CXDYADMIGRANT(k1).Add(k2, 0)

								' Example: flow 40, forced 30 and return 20 give 50; a flow of 60
								' is kept.
								If CXDYADMIGRANT(k1)(k2) < CDYADMIGRANTFORCED(k1)(k2) +
								   CDYADMIGRANTFORCEDRETURN(k1)(k2) Then _
									CXDYADMIGRANT(k1)(k2) = CDYADMIGRANTFORCED(k1)(k2) +
															CDYADMIGRANTFORCEDRETURN(k1)(k2)
							End If
						ElseIf CDYADMIGRANTFORCED(k1).ContainsKey(k2) Then 'non base years defined for k1 to k2
							If CDYADMIGRANTFORCED(k1)(k2).HasValue Then
								If Not CXDYADMIGRANT.ContainsKey(k1) _
									Then CXDYADMIGRANT.Add(k1, New Dictionary(Of String, Single?))
								If Not CXDYADMIGRANT(k1).ContainsKey(k2) Then CXDYADMIGRANT(k1).Add(k2, 0)

								If CXDYADMIGRANT(k1)(k2) < CDYADMIGRANTFORCED(k1)(k2) _
									Then _
									CXDYADMIGRANT(k1)(k2) = CDYADMIGRANTFORCED(k1)(k2)
							End If
						ElseIf CDYADMIGRANTFORCEDRETURN(k1).ContainsKey(k2) Then 'non base years defined for k1 to k2
							If CDYADMIGRANTFORCEDRETURN(k1)(k2).HasValue Then
								If Not CXDYADMIGRANT.ContainsKey(k1) _
									Then CXDYADMIGRANT.Add(k1, New Dictionary(Of String, Single?))
								If Not CXDYADMIGRANT(k1).ContainsKey(k2) Then CXDYADMIGRANT(k1).Add(k2, 0)

								If CXDYADMIGRANT(k1)(k2) < CDYADMIGRANTFORCEDRETURN(k1)(k2) _
									Then _
									CXDYADMIGRANT(k1)(k2) = CDYADMIGRANTFORCEDRETURN(k1)(k2)
							End If
						End If
					ElseIf CDYADMIGRANTFORCED.ContainsKey(k1) Then
						If CDYADMIGRANTFORCED(k1).ContainsKey(k2) Then
							If CDYADMIGRANTFORCED(k1)(k2).HasValue Then
								If Not CXDYADMIGRANT.ContainsKey(k1) _
									Then CXDYADMIGRANT.Add(k1, New Dictionary(Of String, Single?))
								If Not CXDYADMIGRANT(k1).ContainsKey(k2) Then CXDYADMIGRANT(k1).Add(k2, 0)

								If CXDYADMIGRANT(k1)(k2) < CDYADMIGRANTFORCED(k1)(k2) _
									Then _
									CXDYADMIGRANT(k1)(k2) = CDYADMIGRANTFORCED(k1)(k2)
							End If
						End If
					ElseIf CDYADMIGRANTFORCEDRETURN.ContainsKey(k1) Then
						If CDYADMIGRANTFORCEDRETURN(k1).ContainsKey(k2) Then
							If CDYADMIGRANTFORCEDRETURN(k1)(k2).HasValue Then
								If Not CXDYADMIGRANT.ContainsKey(k1) _
									Then CXDYADMIGRANT.Add(k1, New Dictionary(Of String, Single?))
								If Not CXDYADMIGRANT(k1).ContainsKey(k2) Then CXDYADMIGRANT(k1).Add(k2, 0)

								If CXDYADMIGRANT(k1)(k2) < CDYADMIGRANTFORCEDRETURN(k1)(k2) _
									Then _
									CXDYADMIGRANT(k1)(k2) = CDYADMIGRANTFORCEDRETURN(k1)(k2)
							End If
						End If
					End If

					' The same floor is applied slot by slot to the yearly flows, and an empty
					' slot array is created for pairs that had none.
					For j = 1 To x - 1
						If CDYADMIGRANTFORCEDYRS.ContainsKey(k1) And CDYADMIGRANTFORCEDRETURNYRS.ContainsKey(k1) Then
							'non base years defined for k1 to k2
							If CDYADMIGRANTFORCEDYRS(k1).ContainsKey(k2) And CDYADMIGRANTFORCEDRETURNYRS(k1).ContainsKey(k2) _
								Then
								If CDYADMIGRANTFORCEDYRS(k1)(k2)(j).HasValue And
								   CDYADMIGRANTFORCEDRETURNYRS(k1)(k2)(j).HasValue Then
									If Not CXDYADMIGRANTYRS.ContainsKey(k1) _
										Then CXDYADMIGRANTYRS.Add(k1, New Dictionary(Of String, Single?()))
									If Not CXDYADMIGRANTYRS(k1).ContainsKey(k2) Then _
										CXDYADMIGRANTYRS(k1).Add(k2, New Single?(x) {})

									If CXDYADMIGRANTYRS(k1)(k2)(j) < CDYADMIGRANTFORCEDYRS(k1)(k2)(j) +
									   CDYADMIGRANTFORCEDRETURNYRS(k1)(k2)(j) Then _
										CXDYADMIGRANTYRS(k1)(k2)(j) = CDYADMIGRANTFORCEDYRS(k1)(k2)(j) +
																	  CDYADMIGRANTFORCEDRETURNYRS(k1)(k2)(j)
								End If
							ElseIf CDYADMIGRANTFORCEDYRS(k1).ContainsKey(k2) Then 'non base years defined for k1 to k2
								If CDYADMIGRANTFORCEDYRS(k1)(k2)(j).HasValue Then
									If Not CXDYADMIGRANTYRS.ContainsKey(k1) _
										Then CXDYADMIGRANTYRS.Add(k1, New Dictionary(Of String, Single?()))
									If Not CXDYADMIGRANTYRS(k1).ContainsKey(k2) Then _
										CXDYADMIGRANTYRS(k1).Add(k2, New Single?(x) {})

									If CXDYADMIGRANTYRS(k1)(k2)(j) < CDYADMIGRANTFORCEDYRS(k1)(k2)(j) _
										Then _
										CXDYADMIGRANTYRS(k1)(k2)(j) = CDYADMIGRANTFORCEDYRS(k1)(k2)(j)
								End If
							ElseIf CDYADMIGRANTFORCEDRETURNYRS(k1).ContainsKey(k2) _
								Then 'non base years defined for k1 to k2
								If CDYADMIGRANTFORCEDRETURNYRS(k1)(k2)(j).HasValue Then
									If Not CXDYADMIGRANTYRS.ContainsKey(k1) _
										Then CXDYADMIGRANTYRS.Add(k1, New Dictionary(Of String, Single?()))
									If Not CXDYADMIGRANTYRS(k1).ContainsKey(k2) Then _
										CXDYADMIGRANTYRS(k1).Add(k2, New Single?(x) {})

									If CXDYADMIGRANTYRS(k1)(k2)(j) < CDYADMIGRANTFORCEDRETURNYRS(k1)(k2)(j) _
										Then _
										CXDYADMIGRANTYRS(k1)(k2)(j) = CDYADMIGRANTFORCEDRETURNYRS(k1)(k2)(j)
								End If
							End If
						ElseIf CDYADMIGRANTFORCEDYRS.ContainsKey(k1) Then
							If CDYADMIGRANTFORCEDYRS(k1).ContainsKey(k2) Then
								If CDYADMIGRANTFORCEDYRS(k1)(k2)(j).HasValue Then
									If Not CXDYADMIGRANTYRS.ContainsKey(k1) _
										Then CXDYADMIGRANTYRS.Add(k1, New Dictionary(Of String, Single?()))
									If Not CXDYADMIGRANTYRS(k1).ContainsKey(k2) Then _
										CXDYADMIGRANTYRS(k1).Add(k2, New Single?(x) {})

									If CXDYADMIGRANTYRS(k1)(k2)(j) < CDYADMIGRANTFORCEDYRS(k1)(k2)(j) _
										Then _
										CXDYADMIGRANTYRS(k1)(k2)(j) = CDYADMIGRANTFORCEDYRS(k1)(k2)(j)
								End If
							End If
						ElseIf CDYADMIGRANTFORCEDRETURNYRS.ContainsKey(k1) Then
							If CDYADMIGRANTFORCEDRETURNYRS(k1).ContainsKey(k2) Then
								If CDYADMIGRANTFORCEDRETURNYRS(k1)(k2)(j).HasValue Then
									If Not CXDYADMIGRANTYRS.ContainsKey(k1) _
										Then CXDYADMIGRANTYRS.Add(k1, New Dictionary(Of String, Single?()))
									If Not CXDYADMIGRANTYRS(k1).ContainsKey(k2) Then _
										CXDYADMIGRANTYRS(k1).Add(k2, New Single?(x) {})

									If CXDYADMIGRANTYRS(k1)(k2)(j) < CDYADMIGRANTFORCEDRETURNYRS(k1)(k2)(j) _
										Then _
										CXDYADMIGRANTYRS(k1)(k2)(j) = CDYADMIGRANTFORCEDRETURNYRS(k1)(k2)(j)
								End If
							End If
						End If
					Next
				Next

				' Still inside the origin loop but after all destinations, so each region gets its
				' zeroed totals and "Total" entries exactly once.
				smf.Add(k1, 0)
				mk.Add(k1, 0)
				mkplusmf.Add(k1, New Dictionary(Of String, Single?))
				mkplusmf(k1).Add("Total", 0)
				Dim sngFFYRS(x) As Single
				orgnOUTFF.Add(k1, sngFFYRS)
				Dim SngMFYRS(x) As Single
				orgnOUTMF.Add(k1, SngMFYRS)
				mkplusff.Add(k1, New Dictionary(Of String, Single?()))
				Dim sngFFYRm(x) As Single?
				mkplusff(k1).Add("Total", sngFFYRm)
			Next

			mkplusmf.Add("Total", New Dictionary(Of String, Single?))
			mkplusff.Add("Total", New Dictionary(Of String, Single?()))
			' Sums the floored flows. smf(k2) gains what k1 sends to k2 and mk(k1) what k1 sends
			' out, while mkplusmf records each pair together with its row and column totals.
			For Each k1 In cntx.Regionalization.Keys
				For Each k2 As String In cntx.Regionalization.Keys
					If CXDYADMIGRANT.ContainsKey(k1) Then
						If CXDYADMIGRANT(k1).ContainsKey(k2) Then
							If CXDYADMIGRANT(k1)(k2).HasValue Then
								' smf is keyed by destination and mk by origin. After this loop,
								' smf(r) equals mkplusmf("Total")(r) and mk(r) equals
								' mkplusmf(r)("Total").
								smf(k2) += CXDYADMIGRANT(k1)(k2)
								mk(k1) += CXDYADMIGRANT(k1)(k2)
								mkplusmf(k1).Add(k2, CXDYADMIGRANT(k1)(k2))
								Dim sngFFYRK(x) As Single?
								mkplusff(k1).Add(k2, sngFFYRK)
								If Not mkplusmf("Total").ContainsKey(k2) Then mkplusmf("Total").Add(k2, 0)
								If Not mkplusff("Total").ContainsKey(k2) Then
									Dim sngFWYRK(x) As Single?
									mkplusff("Total").Add(k2, sngFWYRK)
								End If

								mkplusmf("Total")(k2) += CXDYADMIGRANT(k1)(k2)
								mkplusmf(k1)("Total") += CXDYADMIGRANT(k1)(k2)
							End If
						End If
					End If

					If CXDYADMIGRANTYRS.ContainsKey(k1) Then
						If CXDYADMIGRANTYRS(k1).ContainsKey(k2) Then
							For j = 1 To x - 1
								If CXDYADMIGRANTYRS(k1)(k2)(j).HasValue Then
									' The per-year sums mirror the base-year ones;
									' GetValueOrDefault lets the nullable "Total" slots start from
									' 0.
									orgnOUTFF(k2)(j) += CXDYADMIGRANTYRS(k1)(k2)(j).Value
									orgnOUTMF(k1)(j) += CXDYADMIGRANTYRS(k1)(k2)(j).Value
									mkplusff(k1)(k2)(j) = CXDYADMIGRANTYRS(k1)(k2)(j)

									mkplusff("Total")(k2)(j) = mkplusff("Total")(k2)(j).GetValueOrDefault() + CXDYADMIGRANTYRS(k1)(k2)(j)
									mkplusff(k1)("Total")(j) = mkplusff(k1)("Total")(j).GetValueOrDefault() + CXDYADMIGRANTYRS(k1)(k2)(j)
								End If
							Next
						End If
					End If
				Next
			Next


			' mfNdiff is the base-year net flow per region, arrivals minus departures, and
			' mkplusffNdiff the same per slot.
			Dim mfNdiff As New Dictionary(Of String, Single?)
			Dim mkplusffNdiff As New Dictionary(Of String, Single?())

			For Each k In cntx.Regionalization.Keys
				' Positive means more arrives than leaves. Example: smf 300 and mk 100 give 200.
				mfNdiff.Add(k, smf(k) - mk(k))
				mkplusffNdiff.Add(k, New Single?(x) {})

				For j = 1 To x - 1
					mkplusffNdiff(k)(j) = orgnOUTFF(k)(j) - orgnOUTMF(k)(j)
				Next
			Next

			' The migrants table gives one value per region and year. Below, it is multiplied by
			' 1000000 and the net flow is moved to match that figure.
			years = cntx.GetYears(cntx.MigrantsTbl).OrderBy(Function(y) y).ToArray()
			Dim dice = cntx.GetDice(cntx.MigrantsTbl, years)
			' baseYearFirst is set back to the base year of the flow series, so iBase points at
			' that year in the migrants table.
			baseYearFirst = baseYearFlow
			iBase = getYearIdx(years, baseYearFirst)

			Dim pop1 As Single?

			' When the net differs from the target, the gap is split between arrivals and
			' departures in proportion to their shares of pop1, their sum, so the new net equals
			' the target exactly. mfNdiff is read from before any change. Example: smf 300, mk 100
			' and target 300 give a gap of 100; smf grows by 75 to 375, mk drops by 25 to 75, and
			' the net is 300.
			For Each k In cntx.Regionalization.Keys
				If dice(k)(iBase).HasValue Then
					pop1 = smf(k) + mk(k)
					If mfNdiff(k) < dice(k)(iBase) * 1000000 Then
						' If pop1 is not positive, no shares can be formed, so the whole gap goes
						' to arrivals here and to departures in the branch below.
						If pop1 > 0 Then
							smf(k) += (dice(k)(iBase) * 1000000 - mfNdiff(k)) * smf(k) / pop1
							mk(k) -= (dice(k)(iBase) * 1000000 - mfNdiff(k)) * mk(k) / pop1
						Else
							'pop1 = 0 - no migrants of the origin country
							smf(k) += dice(k)(iBase) * 1000000 - mfNdiff(k)
						End If
					ElseIf mfNdiff(k) > dice(k)(iBase) * 1000000 Then
						' Net above target: departures rise and arrivals fall by their shares of
						' the excess. Example: smf 300, mk 100 and target 100 give mk 125 and smf
						' 225, net 100.
						If pop1 > 0 Then
							mk(k) += (mfNdiff(k) - dice(k)(iBase) * 1000000) * mk(k) / pop1
							smf(k) -= (mfNdiff(k) - dice(k)(iBase) * 1000000) * smf(k) / pop1
						Else
							mk(k) = mk(k) + mfNdiff(k) - dice(k)(iBase) * 1000000
						End If
					End If
				End If


				' Same reconciliation per slot. Slot j is matched to migrants index iBase-x+j, so
				' slot x-1 meets the index just before the base year, and the table needs at least
				' x-1 years before it. .Value never meets Nothing here, because the sums are plain
				' Single and the target was checked with HasValue.
				For j = 1 To x - 1
					If dice(k)(iBase - x + j).HasValue Then
						pop1 = orgnOUTFF(k)(j) + orgnOUTMF(k)(j)

						If mkplusffNdiff(k)(j) < dice(k)(iBase - x + j) * 1000000 Then
							If pop1 > 0 Then
								orgnOUTFF(k)(j) += ((dice(k)(iBase - x + j) * 1000000 - mkplusffNdiff(k)(j)) *
													orgnOUTFF(k)(j) / pop1).Value
								orgnOUTMF(k)(j) -= ((dice(k)(iBase - x + j) * 1000000 - mkplusffNdiff(k)(j)) *
													orgnOUTMF(k)(j) / pop1).Value
							Else
								orgnOUTFF(k)(j) += (dice(k)(iBase - x + j) * 1000000 - mkplusffNdiff(k)(j)).Value
							End If
						ElseIf mkplusffNdiff(k)(j) > dice(k)(iBase - x + j) * 1000000 Then
							If pop1 > 0 Then
								orgnOUTMF(k)(j) += ((mkplusffNdiff(k)(j) - dice(k)(iBase - x + j) * 1000000) *
													orgnOUTMF(k)(j) / pop1).Value
								orgnOUTFF(k)(j) -= ((mkplusffNdiff(k)(j) - dice(k)(iBase - x + j) * 1000000) *
													orgnOUTFF(k)(j) / pop1).Value
							Else
								orgnOUTMF(k)(j) += (mkplusffNdiff(k)(j) - dice(k)(iBase - x + j) * 1000000).Value
							End If
						End If
					End If
				Next
			Next

			For Each k In cntx.Regionalization.Keys
				mfNdiff(k) = smf(k) - mk(k)

				For j = 1 To x - 1
					mkplusffNdiff(k)(j) = orgnOUTFF(k)(j) - orgnOUTMF(k)(j)
				Next
			Next


			Dim pushbase As Boolean?
			Dim swapBase As Boolean?


			For Each k In cntx.Regionalization.Keys
				' Runs only when the model base year is later than the flow series' base year,
				' whose column is found by adding the year difference to iBase. A rise in the
				' migrants value, times 1000000, is added to the net by moving one side:
				' departures are cut when they exceed both arrivals and the rise, otherwise
				' arrivals grow. Example: rise 500, smf 1000 and mk 2000 give mk 1500, so the net
				' moves from -1000 to -500.
				If cntx.BaseYear > baseYearFirst Then
					If dice(k)(iBase + cntx.BaseYear - baseYearFirst).HasValue And dice(k)(iBase).HasValue Then
						If dice(k)(iBase + cntx.BaseYear - baseYearFirst) > dice(k)(iBase) Then
							Dim factor As Single? = dice(k)(iBase + cntx.BaseYear - baseYearFirst) - dice(k)(iBase)
							factor *= 1000000
							swapBase = mk(k) > smf(k)
							Dim swapAwayFromBase As Boolean? = mk(k) > factor
							pushbase = swapBase And swapAwayFromBase
							If pushbase Then
								mk(k) -= factor
							Else
								smf(k) += factor
							End If
						Else
							' A fall works the other way: arrivals are cut when they exceed both
							' departures and the fall, otherwise departures grow, so the net drops
							' by the fall. Equal values give a factor of 0 and change nothing.
							Dim factor As Single? = dice(k)(iBase) - dice(k)(iBase + cntx.BaseYear - baseYearFirst)
							factor *= 1000000
							swapBase = smf(k) > mk(k)
							Dim swapAwayFromBase As Boolean? = smf(k) > factor
							pushbase = swapBase And swapAwayFromBase
							If pushbase Then
								smf(k) -= factor
							Else
								mk(k) += factor
							End If
						End If
					End If
				End If
			Next

			' Rescales each pair so that the flows into a destination add up to its reconciled
			' smf, keeping each origin's original share of that destination's inflow. Example:
			' arrivals from A 60 and B 40 with a reconciled smf of 150 give A 90 and B 60. A
			' destination whose inflow total is not positive keeps its pair values.
			For Each k In cntx.Regionalization.Keys
				For Each ben In cntx.Regionalization.Keys
					If mkplusmf("Total").ContainsKey(ben) Then
						If mkplusmf("Total")(ben) > 0 Then
							If mkplusmf(k).ContainsKey(ben) Then
								If Not CXDYADMIGRANT.ContainsKey(k) Then CXDYADMIGRANT.Add(k, New Dictionary(Of String, Single?))
								If Not CXDYADMIGRANT(k).ContainsKey(ben) Then CXDYADMIGRANT(k).Add(ben, 0)

								'sum of migrant inflow from all origins = migrant outflow to all beneficiaries
								CXDYADMIGRANT(k)(ben) = smf(ben) * mkplusmf(k)(ben) / mkplusmf("Total")(ben)
							End If
						End If
					ElseIf mkplusmf(k).ContainsKey(ben) Then
						If mkplusmf(k)("Total") > 0 Then
							CXDYADMIGRANT(k)(ben) = mk(k) * mkplusmf(k)(ben) / mkplusmf(k)("Total")
						Else
							CXDYADMIGRANT(k)(ben) = mkplusmf(k)(ben)
						End If
					End If

					' CMDYADMIGRANT receives the same value keyed destination first, origin
					' second.
					If CXDYADMIGRANT.ContainsKey(k) Then
						If CXDYADMIGRANT(k).ContainsKey(ben) Then
							If Not CMDYADMIGRANT.ContainsKey(ben) Then CMDYADMIGRANT.Add(ben, New Dictionary(Of String, Single?))
							If Not CMDYADMIGRANT(ben).ContainsKey(k) Then CMDYADMIGRANT(ben).Add(k, 0)
							CMDYADMIGRANT(ben)(k) = CXDYADMIGRANT(k)(ben)
						End If
					End If

					' The yearly flows are rescaled the same way, slot by slot, against the
					' reconciled orgnOUTFF, using the shares kept in mkplusff; only slots with a
					' positive destination total change.
					For j = 1 To x - 1
						If mkplusmf("Total").ContainsKey(ben) Then
							If mkplusff("Total")(ben)(j) > 0 Then
								CXDYADMIGRANTYRS(k)(ben)(j) = orgnOUTFF(ben)(j) * mkplusff(k)(ben)(j) /
															  mkplusff("Total")(ben)(j)
							End If
						ElseIf mkplusff(k).ContainsKey(ben) Then
							If mkplusff(k)("Total")(j) > 0 Then
								CXDYADMIGRANTYRS(k)(ben)(j) = orgnOUTMF(k)(j) * mkplusff(k)(ben)(j) /
															  mkplusff(k)("Total")(j)
							Else
								CXDYADMIGRANTYRS(k)(ben)(j) = mkplusff(k)(ben)(j)
							End If
						End If
					Next
				Next
			Next


			' The forced stock is read at its last year, with no walk back to the base year.
			years = cntx.GetYearsDyad("SeriesMigrationForcedStock").OrderBy(Function(y) y).ToArray()
			d = cntx.GetDiceDyad("SeriesMigrationForcedStock", years)

			iBase = years.Count - 1
			baseYearFirst = years(iBase)
			CDYADPOPFOREIGNFORCED = New Dictionary(Of String, Dictionary(Of String, Single?))

			For Each p In d
				orgn = p.Key.Split(";"c)(0)
				If Not CDYADPOPFOREIGNFORCED.ContainsKey(orgn) Then
					CDYADPOPFOREIGNFORCED.Add(orgn, New Dictionary(Of String, Single?))
				End If

				migr = p.Key.Split(";"c)(1)
				CDYADPOPFOREIGNFORCED(orgn).Add(migr, d(p.Key)(iBase))
			Next


			' Reapplies the forced floor to the base-year and yearly flows, because the rescaling
			' above can bring a pair below its forced amounts.
			For Each k1 In cntx.Regionalization.Keys
				For Each k2 As String In cntx.Regionalization.Keys
					If CDYADMIGRANTFORCED.ContainsKey(k1) And CDYADMIGRANTFORCEDRETURN.ContainsKey(k1) Then
						'non base years defined net for k1 to k2
						If CDYADMIGRANTFORCED(k1).ContainsKey(k2) And CDYADMIGRANTFORCEDRETURN(k1).ContainsKey(k2) Then
							If CDYADMIGRANTFORCED(k1)(k2).HasValue And CDYADMIGRANTFORCEDRETURN(k1)(k2).HasValue Then
								If Not CXDYADMIGRANT.ContainsKey(k1) Then _
									CXDYADMIGRANT.Add(k1, New Dictionary(Of String, Single?))
								If Not CXDYADMIGRANT(k1).ContainsKey(k2) Then CXDYADMIGRANT(k1).Add(k2, 0)

								If CXDYADMIGRANT(k1)(k2) < CDYADMIGRANTFORCED(k1)(k2) + CDYADMIGRANTFORCEDRETURN(k1)(k2) _
									Then _
									CXDYADMIGRANT(k1)(k2) = CDYADMIGRANTFORCED(k1)(k2) +
															CDYADMIGRANTFORCEDRETURN(k1)(k2)
							End If
						ElseIf CDYADMIGRANTFORCED(k1).ContainsKey(k2) Then 'non base years defined for k1 to k2
							If Not CXDYADMIGRANT.ContainsKey(k1) Then _
								CXDYADMIGRANT.Add(k1, New Dictionary(Of String, Single?))
							If Not CXDYADMIGRANT(k1).ContainsKey(k2) Then CXDYADMIGRANT(k1).Add(k2, 0)

							If CXDYADMIGRANT(k1)(k2) < CDYADMIGRANTFORCED(k1)(k2) _
								Then CXDYADMIGRANT(k1)(k2) = CDYADMIGRANTFORCED(k1)(k2)
						ElseIf CDYADMIGRANTFORCEDRETURN(k1).ContainsKey(k2) _
							Then 'non base years defined for k1 to k2
							If Not CXDYADMIGRANT.ContainsKey(k1) _
								Then CXDYADMIGRANT.Add(k1, New Dictionary(Of String, Single?))
							If Not CXDYADMIGRANT(k1).ContainsKey(k2) Then CXDYADMIGRANT(k1).Add(k2, 0)

							If CXDYADMIGRANT(k1)(k2) < CDYADMIGRANTFORCEDRETURN(k1)(k2) _
								Then _
								CXDYADMIGRANT(k1)(k2) = CDYADMIGRANTFORCEDRETURN(k1)(k2)
						End If
					ElseIf CDYADMIGRANTFORCED.ContainsKey(k1) Then
						If CDYADMIGRANTFORCED(k1).ContainsKey(k2) Then
							If Not CXDYADMIGRANT.ContainsKey(k1) Then _
								CXDYADMIGRANT.Add(k1, New Dictionary(Of String, Single?))
							If Not CXDYADMIGRANT(k1).ContainsKey(k2) Then CXDYADMIGRANT(k1).Add(k2, 0)

							If CXDYADMIGRANT(k1)(k2) < CDYADMIGRANTFORCED(k1)(k2) _
								Then CXDYADMIGRANT(k1)(k2) = CDYADMIGRANTFORCED(k1)(k2)
						End If
					ElseIf CDYADMIGRANTFORCEDRETURN.ContainsKey(k1) Then
						If CDYADMIGRANTFORCEDRETURN(k1).ContainsKey(k2) Then
							If Not CXDYADMIGRANT.ContainsKey(k1) _
								Then CXDYADMIGRANT.Add(k1, New Dictionary(Of String, Single?))
							If Not CXDYADMIGRANT(k1).ContainsKey(k2) Then CXDYADMIGRANT(k1).Add(k2, 0)

							If CXDYADMIGRANT(k1)(k2) < CDYADMIGRANTFORCEDRETURN(k1)(k2) _
								Then _
								CXDYADMIGRANT(k1)(k2) = CDYADMIGRANTFORCEDRETURN(k1)(k2)
						End If
					End If

					For j = 1 To x - 1
						If CDYADMIGRANTFORCEDYRS.ContainsKey(k1) And CDYADMIGRANTFORCEDRETURNYRS.ContainsKey(k1) Then
							'non base years defined for k1 to k2
							If CDYADMIGRANTFORCEDYRS(k1).ContainsKey(k2) And CDYADMIGRANTFORCEDRETURNYRS(k1).ContainsKey(k2) _
								Then
								If CDYADMIGRANTFORCEDYRS(k1)(k2)(j).HasValue And
								   CDYADMIGRANTFORCEDRETURNYRS(k1)(k2)(j).HasValue Then
									If Not CXDYADMIGRANTYRS.ContainsKey(k1) _
										Then CXDYADMIGRANTYRS.Add(k1, New Dictionary(Of String, Single?()))
									If Not CXDYADMIGRANTYRS(k1).ContainsKey(k2) Then _
										CXDYADMIGRANTYRS(k1).Add(k2, New Single?(x) {})

									If CXDYADMIGRANTYRS(k1)(k2)(j) < CDYADMIGRANTFORCEDYRS(k1)(k2)(j) +
									   CDYADMIGRANTFORCEDRETURNYRS(k1)(k2)(j) Then _
										CXDYADMIGRANTYRS(k1)(k2)(j) = CDYADMIGRANTFORCEDYRS(k1)(k2)(j) +
																	  CDYADMIGRANTFORCEDRETURNYRS(k1)(k2)(j)
								End If
							ElseIf CDYADMIGRANTFORCEDYRS(k1).ContainsKey(k2) Then 'non base years defined for k1 to k2
								If CDYADMIGRANTFORCEDYRS(k1)(k2)(j).HasValue Then
									If Not CXDYADMIGRANTYRS.ContainsKey(k1) _
										Then CXDYADMIGRANTYRS.Add(k1, New Dictionary(Of String, Single?()))
									If Not CXDYADMIGRANTYRS(k1).ContainsKey(k2) Then _
										CXDYADMIGRANTYRS(k1).Add(k2, New Single?(x) {})

									If CXDYADMIGRANTYRS(k1)(k2)(j) < CDYADMIGRANTFORCEDYRS(k1)(k2)(j) _
										Then _
										CXDYADMIGRANTYRS(k1)(k2)(j) = CDYADMIGRANTFORCEDYRS(k1)(k2)(j)
								End If
							ElseIf CDYADMIGRANTFORCEDRETURNYRS(k1).ContainsKey(k2) _
								Then 'non base years defined for k1 to k2
								If CDYADMIGRANTFORCEDRETURNYRS(k1)(k2)(j).HasValue Then
									If Not CXDYADMIGRANTYRS.ContainsKey(k1) _
										Then CXDYADMIGRANTYRS.Add(k1, New Dictionary(Of String, Single?()))
									If Not CXDYADMIGRANTYRS(k1).ContainsKey(k2) Then _
										CXDYADMIGRANTYRS(k1).Add(k2, New Single?(x) {})

									If CXDYADMIGRANTYRS(k1)(k2)(j) < CDYADMIGRANTFORCEDRETURNYRS(k1)(k2)(j) _
										Then _
										CXDYADMIGRANTYRS(k1)(k2)(j) = CDYADMIGRANTFORCEDRETURNYRS(k1)(k2)(j)
								End If
							End If
						ElseIf CDYADMIGRANTFORCEDYRS.ContainsKey(k1) Then
							If CDYADMIGRANTFORCEDYRS(k1).ContainsKey(k2) Then
								If CDYADMIGRANTFORCEDYRS(k1)(k2)(j).HasValue Then
									If Not CXDYADMIGRANTYRS.ContainsKey(k1) _
										Then CXDYADMIGRANTYRS.Add(k1, New Dictionary(Of String, Single?()))
									If Not CXDYADMIGRANTYRS(k1).ContainsKey(k2) Then _
										CXDYADMIGRANTYRS(k1).Add(k2, New Single?(x) {})

									If CXDYADMIGRANTYRS(k1)(k2)(j) < CDYADMIGRANTFORCEDYRS(k1)(k2)(j) _
										Then _
										CXDYADMIGRANTYRS(k1)(k2)(j) = CDYADMIGRANTFORCEDYRS(k1)(k2)(j)
								End If
							End If
						ElseIf CDYADMIGRANTFORCEDRETURNYRS.ContainsKey(k1) Then
							If CDYADMIGRANTFORCEDRETURNYRS(k1).ContainsKey(k2) Then
								If CDYADMIGRANTFORCEDRETURNYRS(k1)(k2)(j).HasValue Then
									If Not CXDYADMIGRANTYRS.ContainsKey(k1) _
										Then CXDYADMIGRANTYRS.Add(k1, New Dictionary(Of String, Single?()))
									If Not CXDYADMIGRANTYRS(k1).ContainsKey(k2) Then _
										CXDYADMIGRANTYRS(k1).Add(k2, New Single?(x) {})

									If CXDYADMIGRANTYRS(k1)(k2)(j) < CDYADMIGRANTFORCEDRETURNYRS(k1)(k2)(j) _
										Then _
										CXDYADMIGRANTYRS(k1)(k2)(j) = CDYADMIGRANTFORCEDRETURNYRS(k1)(k2)(j)
								End If
							End If
						End If
					Next
				Next
			Next

			'ending of processing migrant in
			BalanceMigrationFlowsInAndOut(cntx, smf, mk, 1000000)

			' The per-year balance is called once per slot with the reconciled yearly arrivals and
			' departures and the same 1000000 factor, after the base-year call and after the
			' floors have been reapplied.
			For j = 1 To x - 1
				BalanceMigrationFlowsInAndOutYrs(cntx, orgnOUTFF, orgnOUTMF, j, 1000000)
			Next

			' The yearly flow left after forced outflow and forced return are taken off is clamped
			' at 0. Example: total 120, forced 30 and return 10 give 80; a total of 20 with forced
			' 30 gives 0. At this point only origins present in CXDYADMIGRANTYRS get entries, and
			' slots 0 and x stay Nothing.
			For Each k In cntx.Regionalization.Keys
				If CXDYADMIGRANTYRS.ContainsKey(k) Then
					CDYADMIGVOLYRS.Add(k, New Dictionary(Of String, Single?()))
					For Each k2 As String In CXDYADMIGRANTYRS(k).Keys
						Dim GMLeaving As Single?() = New Single?(x) {}
						CDYADMIGVOLYRS(k).Add(k2, GMLeaving)

						For j = 1 To x - 1
							CDYADMIGVOLYRS(k)(k2)(j) = CXDYADMIGRANTYRS(k)(k2)(j).GetValueOrDefault()

							If CDYADMIGRANTFORCEDYRS.ContainsKey(k) Then
								If CDYADMIGRANTFORCEDYRS(k).ContainsKey(k2) Then
									If CDYADMIGRANTFORCEDYRS(k)(k2)(j).HasValue Then _
										CDYADMIGVOLYRS(k)(k2)(j) -= CDYADMIGRANTFORCEDYRS(k)(k2)(j)
								End If
							End If

							If CDYADMIGRANTFORCEDRETURNYRS.ContainsKey(k) Then
								If CDYADMIGRANTFORCEDRETURNYRS(k).ContainsKey(k2) Then
									If CDYADMIGRANTFORCEDRETURNYRS(k)(k2)(j).HasValue Then
										CDYADMIGVOLYRS(k)(k2)(j) -= CDYADMIGRANTFORCEDRETURNYRS(k)(k2)(j)
									End If
								End If
							End If

							If CDYADMIGVOLYRS(k)(k2)(j) < 0 Then CDYADMIGVOLYRS(k)(k2)(j) = 0
						Next
					Next
				End If
			Next


			' POP is aligned by kv, the difference between its first year and yrFirst. Slot j
			' stands for flow index j-1, so POP index j-kv-1 is the same year when both series are
			' yearly. Example: flow from 1990 and POP from 1960 give kv -30, and slot 5, standing
			' for 1994, reads POP index 34, also 1994.
			years = cntx.GetYears("POP").OrderBy(Function(y) y).ToArray()
			Dim POPData As IDictionary(Of String, Single?()) = cntx.GetDice("POP", years)

			Dim kv As Short = CShort(years(0) - yrFirst)
			Dim CDyadPreLowForced As New Dictionary(Of String, Dictionary(Of String, Single?()))
			Dim CDyadPreHighVol As New Dictionary(Of String, Dictionary(Of String, Single?()))

			' The two class-level percentage tables and the two local flow tables hold up to three
			' chosen years per pair in slots 1 to 3; slot 0 is not used.
			CDyadPreForcedMigPct = New Dictionary(Of String, Dictionary(Of String, Single?()))
			CDyadPreVolMigPct = New Dictionary(Of String, Dictionary(Of String, Single?()))


			' Every origin and destination pair gets entries in all four tables, including a
			' region paired with itself.
			For Each OrgnIn In cntx.Regionalization.Keys
				CDyadPreForcedMigPct.Add(OrgnIn, New Dictionary(Of String, Single?()))
				CDyadPreVolMigPct.Add(OrgnIn, New Dictionary(Of String, Single?()))

				CDyadPreLowForced.Add(OrgnIn, New Dictionary(Of String, Single?()))
				CDyadPreHighVol.Add(OrgnIn, New Dictionary(Of String, Single?()))

				If Not CDYADMIGRANTFORCEDYRS.ContainsKey(OrgnIn) Then _
					CDYADMIGRANTFORCEDYRS.Add(OrgnIn, New Dictionary(Of String, Single?()))
				If Not CDYADMIGVOLYRS.ContainsKey(OrgnIn) Then _
					CDYADMIGVOLYRS.Add(OrgnIn, New Dictionary(Of String, Single?()))

				For Each DstIn In cntx.Regionalization.Keys
					Dim sngaFF As Single?() = New Single?(3) {}
					CDyadPreForcedMigPct(OrgnIn).Add(DstIn, sngaFF)

					Dim sngaMF As Single?() = New Single?(3) {}
					CDyadPreVolMigPct(OrgnIn).Add(DstIn, sngaMF)

					Dim sngaFFm As Single?() = New Single?(3) {}
					CDyadPreLowForced(OrgnIn).Add(DstIn, sngaFFm)

					Dim sngaMFm As Single?() = New Single?(3) {}
					CDyadPreHighVol(OrgnIn).Add(DstIn, sngaMFm)

					' Pairs with no data get empty arrays, so the scans below can index every
					' pair. Forced and voluntary arrays are both sized by x.
					If Not CDYADMIGRANTFORCEDYRS(OrgnIn).ContainsKey(DstIn) Then
						Dim sngaFFlowraw As Single?()
						sngaFFlowraw = New Single?(x) {}
						CDYADMIGRANTFORCEDYRS(OrgnIn).Add(DstIn, sngaFFlowraw)
					End If

					If Not CDYADMIGVOLYRS(OrgnIn).ContainsKey(DstIn) Then
						Dim sngaMFHighRaw As Single?()
						sngaMFHighRaw = New Single?(x) {}
						CDYADMIGVOLYRS(OrgnIn).Add(DstIn, sngaMFHighRaw)
					End If

					'migrant flow from an origin country back to the same country
					'  is NOT adjusted to POP in the following code
					If OrgnIn <> DstIn Then
						'check the POP Values migrant number
						Dim j2 = 0
						' The first choice scans slots newest first and keeps up to three years in
						' which voluntary flow exceeds forced flow and forced flow is below a
						' tenth of the total flow. Example: forced 5, voluntary 95 and total 100
						' qualify, since 95 > 5 and 5 < 10. Each pick also stores both flows as
						' fractions of the origin's population in that year.
						For j = x - 1 To 1 Step -1
							If CDYADMIGVOLYRS(OrgnIn)(DstIn)(j).GetValueOrDefault() > CDYADMIGRANTFORCEDYRS(OrgnIn)(DstIn)(j).GetValueOrDefault() Then
								If CDYADMIGRANTFORCEDYRS(OrgnIn)(DstIn)(j).GetValueOrDefault() < 0.1 * CXDYADMIGRANTYRS(OrgnIn)(DstIn)(j) Then
									j2 = j2 + 1

									CDyadPreLowForced(OrgnIn)(DstIn)(j2) = CDYADMIGRANTFORCEDYRS(OrgnIn)(DstIn)(j).GetValueOrDefault()
									CDyadPreHighVol(OrgnIn)(DstIn)(j2) = CDYADMIGVOLYRS(OrgnIn)(DstIn)(j).GetValueOrDefault()

									'get population percentage for each year
									If j - kv - 1 > 0 Then
										' The percentages are computed only when the origin's POP
										' for that year is positive; otherwise the slot keeps its
										' earlier value.
										If POPData(OrgnIn)(j - kv - 1) > 0 Then
											CDyadPreForcedMigPct(OrgnIn)(DstIn)(j2) = CDyadPreLowForced(OrgnIn)(DstIn)(j2) /
																					  POPData(OrgnIn)(j - kv - 1)
											CDyadPreVolMigPct(OrgnIn)(DstIn)(j2) = CDyadPreHighVol(OrgnIn)(DstIn)(j2) /
																				   POPData(OrgnIn)(j - kv - 1)
										End If
									End If

									' Three picks fill slots 1 to 3, so the scan stops.
									If j2 = 3 Then Exit For
								End If
							End If
						Next
						'only use non-origin to origin obs in average calculation
						If (j2 > 0 And j2 < 3) Then
							'fill the value for missing year
							For j = j2 + 1 To 3
								' Slots with no chosen year are set to -1 in the two flow arrays
								' and in the forced percentage array.
								CDyadPreLowForced(OrgnIn)(DstIn)(j) = -1
								CDyadPreHighVol(OrgnIn)(DstIn)(j) = -1
								CDyadPreForcedMigPct(OrgnIn)(DstIn)(j) = -1
							Next
						ElseIf j2 = 0 Then 'search all non-origin to origin for non-null value
							For j = x - 1 To 1 Step -1
								' The first qualifying year goes straight to slot 1.
								If j2 = 0 Then
									If CDYADMIGRANTFORCEDYRS(OrgnIn)(DstIn)(j).HasValue And
									   CDYADMIGVOLYRS(OrgnIn)(DstIn)(j).HasValue Then
										j2 = j2 + 1
										'shift the agg values
										CDyadPreLowForced(OrgnIn)(DstIn)(j2) = CDYADMIGRANTFORCEDYRS(OrgnIn)(DstIn)(j)
										CDyadPreHighVol(OrgnIn)(DstIn)(j2) = CDYADMIGVOLYRS(OrgnIn)(DstIn)(j)
										'get population percentage for each year
										If j - kv - 1 > 0 Then
											If POPData(OrgnIn)(j - kv - 1) > 0 Then
												CDyadPreForcedMigPct(OrgnIn)(DstIn)(j2) =
													CDyadPreLowForced(OrgnIn)(DstIn)(j2) /
													POPData(OrgnIn)(j - kv - 1)
												CDyadPreVolMigPct(OrgnIn)(DstIn)(j2) = CDyadPreHighVol(OrgnIn)(DstIn)(j2) /
																					   POPData(OrgnIn)(j - kv - 1)
											End If
										End If
									End If
								ElseIf j2 < 3 Then 'there are already other non-origin to origin values
									If CDYADMIGRANTFORCEDYRS(OrgnIn)(DstIn)(j).HasValue And
									   CDYADMIGVOLYRS(OrgnIn)(DstIn)(j).HasValue Then
										j2 = j2 + 1

										' The second and third qualifying years are
										' insertion-sorted: when the new year is lower than the
										' current last entry, that entry moves up one slot and the
										' new one goes below it, possibly below slot 1 as well.
										' Example: slots holding forced 8 and 12 and a new 5 end
										' as 5, 8, 12.
										If CDYADMIGRANTFORCEDYRS(OrgnIn)(DstIn)(j) < CDyadPreLowForced(OrgnIn)(DstIn)(j2 - 1) Then
											'shift the agg values
											CDyadPreLowForced(OrgnIn)(DstIn)(j2) = CDyadPreLowForced(OrgnIn)(DstIn)(j2 - 1)
											CDyadPreHighVol(OrgnIn)(DstIn)(j2) = CDyadPreHighVol(OrgnIn)(DstIn)(j2 - 1)
											CDyadPreForcedMigPct(OrgnIn)(DstIn)(j2) = CDyadPreForcedMigPct(OrgnIn)(DstIn)(j2 - 1)
											CDyadPreVolMigPct(OrgnIn)(DstIn)(j2) = CDyadPreVolMigPct(OrgnIn)(DstIn)(j2 - 1)
											' With j2 = 2 the new year is the lower of two and
											' takes slot 1.
											If j2 = 2 Then
												'push everything down
												CDyadPreLowForced(OrgnIn)(DstIn)(j2 - 1) = CDYADMIGRANTFORCEDYRS(OrgnIn)(DstIn)(j)
												CDyadPreHighVol(OrgnIn)(DstIn)(j2 - 1) = CDYADMIGVOLYRS(OrgnIn)(DstIn)(j)
												'get percentage for each year
												If j - kv - 1 > 0 Then
													If POPData(OrgnIn)(j - kv - 1) > 0 Then
														CDyadPreForcedMigPct(OrgnIn)(DstIn)(j2 - 1) =
															CDyadPreLowForced(OrgnIn)(DstIn)(j2 - 1) /
															POPData(OrgnIn)(j - kv - 1)
														CDyadPreVolMigPct(OrgnIn)(DstIn)(j2 - 1) =
															CDyadPreHighVol(OrgnIn)(DstIn)(j2 - 1) / POPData(OrgnIn)(j - kv - 1)
													End If
												End If
											Else
												If CDYADMIGRANTFORCEDYRS(OrgnIn)(DstIn)(j) <
												   CDyadPreLowForced(OrgnIn)(DstIn)(j2 - 2) Then
													'push thing down one more
													CDyadPreLowForced(OrgnIn)(DstIn)(j2 - 1) =
														CDyadPreLowForced(OrgnIn)(DstIn)(j2 - 2)
													CDyadPreHighVol(OrgnIn)(DstIn)(j2 - 1) = CDyadPreHighVol(OrgnIn)(DstIn)(j2 - 2)
													CDyadPreForcedMigPct(OrgnIn)(DstIn)(j2 - 1) =
														CDyadPreForcedMigPct(OrgnIn)(DstIn)(j2 - 2)
													CDyadPreVolMigPct(OrgnIn)(DstIn)(j2 - 1) = CDyadPreVolMigPct(OrgnIn)(DstIn)(j2 - 2)
													'get percentage for each year
													CDyadPreLowForced(OrgnIn)(DstIn)(j2 - 2) = CDYADMIGRANTFORCEDYRS(OrgnIn)(DstIn)(j)
													CDyadPreHighVol(OrgnIn)(DstIn)(j2 - 2) = CDYADMIGVOLYRS(OrgnIn)(DstIn)(j)
													If j - kv - 1 > 0 Then
														If POPData(OrgnIn)(j - kv - 1) > 0 Then
															CDyadPreForcedMigPct(OrgnIn)(DstIn)(j2 - 2) =
																CDyadPreLowForced(OrgnIn)(DstIn)(j2 - 2) /
																POPData(OrgnIn)(j - kv - 1)
															CDyadPreVolMigPct(OrgnIn)(DstIn)(j2 - 2) =
																CDyadPreHighVol(OrgnIn)(DstIn)(j2 - 2) / POPData(OrgnIn)(j - kv - 1)
														End If
													End If
												Else
													CDyadPreLowForced(OrgnIn)(DstIn)(j2 - 1) = CDYADMIGRANTFORCEDYRS(OrgnIn)(
														DstIn)(j)

													CDyadPreHighVol(OrgnIn)(DstIn)(j2 - 1) = CDYADMIGVOLYRS(OrgnIn)(DstIn)(j)

													'get percentage for each year
													If j - kv - 1 > 0 Then
														If POPData(OrgnIn)(j - kv - 1) > 0 Then
															CDyadPreForcedMigPct(OrgnIn)(DstIn)(j2 - 1) =
																CDyadPreLowForced(OrgnIn)(DstIn)(j2 - 1) /
																POPData(OrgnIn)(j - kv - 1)
															CDyadPreVolMigPct(OrgnIn)(DstIn)(j2 - 1) =
																CDyadPreHighVol(OrgnIn)(DstIn)(j2 - 1) / POPData(OrgnIn)(j - kv - 1)
														End If
													End If
												End If
											End If
										Else
											'shift the agg values
											CDyadPreLowForced(OrgnIn)(DstIn)(j2) = CDYADMIGRANTFORCEDYRS(OrgnIn)(DstIn)(j)
											CDyadPreHighVol(OrgnIn)(DstIn)(j2) = CDYADMIGVOLYRS(OrgnIn)(DstIn)(j)
											'get population percentage for each year
											If j - kv - 1 > 0 Then
												If POPData(OrgnIn)(j - kv - 1) > 0 Then
													CDyadPreForcedMigPct(OrgnIn)(DstIn)(j2) =
														CDyadPreLowForced(OrgnIn)(DstIn)(j2) /
														POPData(OrgnIn)(j - kv - 1)
													CDyadPreVolMigPct(OrgnIn)(DstIn)(j2) = CDyadPreHighVol(OrgnIn)(DstIn)(j2) /
																						   POPData(OrgnIn)(j - kv - 1)
												End If
											End If
										End If
									End If
								Else
									'there are 3 values of non-origin to origin already
									If CDYADMIGRANTFORCEDYRS(OrgnIn)(DstIn)(j) <
									   CDyadPreLowForced(OrgnIn)(DstIn)(3) _
									   And CDYADMIGVOLYRS(OrgnIn)(DstIn)(j).HasValue Then
										' With three slots full, a year replaces an entry only if
										' its forced flow is below slot 3. It then goes to slot 3
										' when above slot 2, to slot 1 with the others shifted up
										' when below slot 1, and otherwise to slot 2 with slot 2
										' moving to 3. Example: slots 4, 8, 12 and a new 6 give 4,
										' 6, 8.
										If CDYADMIGRANTFORCEDYRS(OrgnIn)(DstIn)(j) _
											> CDyadPreLowForced(OrgnIn)(DstIn)(2) Then
											'third element
											CDyadPreLowForced(OrgnIn)(DstIn)(3) = CDYADMIGRANTFORCEDYRS(OrgnIn)(DstIn)(j)
											CDyadPreHighVol(OrgnIn)(DstIn)(3) = CDYADMIGVOLYRS(OrgnIn)(DstIn)(j)
											'get percentage for each year
											If j - kv - 1 > 0 Then
												If POPData(OrgnIn)(j - kv - 1) > 0 Then
													CDyadPreForcedMigPct(OrgnIn)(DstIn)(3) = CDyadPreLowForced(OrgnIn)(DstIn)(3) /
																							 POPData(OrgnIn)(j - kv - 1)
													CDyadPreVolMigPct(OrgnIn)(DstIn)(3) = CDyadPreHighVol(OrgnIn)(DstIn)(3) /
																						  POPData(OrgnIn)(j - kv - 1)
												End If
											End If
										ElseIf CDYADMIGRANTFORCEDYRS(OrgnIn)(DstIn)(j) <
											   CDyadPreLowForced(OrgnIn)(DstIn)(1) Then
											' A new lowest forced flow shifts all three entries up
											' one slot, dropping the old slot 3.
											CDyadPreLowForced(OrgnIn)(DstIn)(3) = CDyadPreLowForced(OrgnIn)(DstIn)(2)
											CDyadPreLowForced(OrgnIn)(DstIn)(2) = CDyadPreLowForced(OrgnIn)(DstIn)(1)
											CDyadPreLowForced(OrgnIn)(DstIn)(1) = CDYADMIGRANTFORCEDYRS(OrgnIn)(DstIn)(j)

											CDyadPreHighVol(OrgnIn)(DstIn)(3) = CDyadPreHighVol(OrgnIn)(DstIn)(2)
											CDyadPreHighVol(OrgnIn)(DstIn)(2) = CDyadPreHighVol(OrgnIn)(DstIn)(1)
											CDyadPreHighVol(OrgnIn)(DstIn)(1) = CDYADMIGVOLYRS(OrgnIn)(DstIn)(j)

											CDyadPreForcedMigPct(OrgnIn)(DstIn)(3) = CDyadPreForcedMigPct(OrgnIn)(DstIn)(2)
											CDyadPreForcedMigPct(OrgnIn)(DstIn)(2) = CDyadPreForcedMigPct(OrgnIn)(DstIn)(1)

											CDyadPreVolMigPct(OrgnIn)(DstIn)(3) = CDyadPreVolMigPct(OrgnIn)(DstIn)(2)
											CDyadPreVolMigPct(OrgnIn)(DstIn)(2) = CDyadPreVolMigPct(OrgnIn)(DstIn)(1)
											'get percentage for each year

											If j - kv - 1 > 0 Then
												If POPData(OrgnIn)(j - kv - 1) > 0 Then
													CDyadPreForcedMigPct(OrgnIn)(DstIn)(1) =
														CDyadPreLowForced(OrgnIn)(DstIn)(1) /
														POPData(OrgnIn)(j - kv - 1)
													CDyadPreVolMigPct(OrgnIn)(DstIn)(1) = CDyadPreHighVol(OrgnIn)(DstIn)(1) /
																						  POPData(OrgnIn)(j - kv - 1)
												End If
											End If
										Else
											CDyadPreLowForced(OrgnIn)(DstIn)(3) = CDyadPreLowForced(OrgnIn)(DstIn)(2)
											CDyadPreLowForced(OrgnIn)(DstIn)(2) = CDYADMIGRANTFORCEDYRS(OrgnIn)(DstIn)(j)
											CDyadPreHighVol(OrgnIn)(DstIn)(3) = CDyadPreHighVol(OrgnIn)(DstIn)(2)
											CDyadPreHighVol(OrgnIn)(DstIn)(2) = CDYADMIGVOLYRS(OrgnIn)(DstIn)(j)
											CDyadPreForcedMigPct(OrgnIn)(DstIn)(3) = CDyadPreForcedMigPct(OrgnIn)(DstIn)(2)
											CDyadPreVolMigPct(OrgnIn)(DstIn)(3) = CDyadPreVolMigPct(OrgnIn)(DstIn)(2)
											'get percentage for each year
											If j - kv - 1 > 0 Then
												If POPData(OrgnIn)(j - kv - 1) > 0 Then
													CDyadPreForcedMigPct(OrgnIn)(DstIn)(2) =
														CDyadPreLowForced(OrgnIn)(DstIn)(2) /
														POPData(OrgnIn)(j - kv - 1)
													CDyadPreVolMigPct(OrgnIn)(DstIn)(2) = CDyadPreHighVol(OrgnIn)(DstIn)(2) /
																						  POPData(OrgnIn)(j - kv - 1)
												End If
											End If
										End If
									End If
								End If 'if j2=0
							Next
						End If 'end of j2=0
					End If
				Next
			Next

			' The average for each pair of different regions sums the percentage slots from 1
			' until a -1 or slot 3, divides by the count and then by 10000. Example: 0.002, 0.004
			' and -1 give (0.006 / 2) / 10000 = 3E-7. A region paired with itself keeps 0.
			CDyadPreForcedMigPctAvg = New Dictionary(Of String, Dictionary(Of String, Single?))
			CDyadPreVolMigPctAvg = New Dictionary(Of String, Dictionary(Of String, Single?))

			For Each OrgnIn In cntx.Regionalization.Keys
				CDyadPreForcedMigPctAvg.Add(OrgnIn, New Dictionary(Of String, Single?))
				CDyadPreVolMigPctAvg.Add(OrgnIn, New Dictionary(Of String, Single?))
				For Each DstIn In cntx.Regionalization.Keys
					CDyadPreForcedMigPctAvg(OrgnIn).Add(DstIn, 0)
					CDyadPreVolMigPctAvg(OrgnIn).Add(DstIn, 0)
					If OrgnIn <> DstIn Then
						Dim j2 = 0
						'sum of percentage forced
						Dim tt As Single? = 0
						'sum of percentage voluntary
						Dim tr As Single? = 0
						For hj = 1 To 3
							If CDyadPreForcedMigPct(OrgnIn)(DstIn)(hj) = -1 Then
								Exit For
							End If

							tt += CDyadPreForcedMigPct(OrgnIn)(DstIn)(hj)
							tr += CDyadPreVolMigPct(OrgnIn)(DstIn)(hj)
							j2 += 1
						Next

						If j2 > 0 Then
							'CDyadPreForcedMigPct and CDyadPreVolMigPct are all fractions
							CDyadPreForcedMigPctAvg(OrgnIn)(DstIn) = tt / j2 / 10000
							CDyadPreVolMigPctAvg(OrgnIn)(DstIn) = tr / j2 / 10000
						End If
					End If
				Next
			Next
		End Sub
	End Class
End Module
