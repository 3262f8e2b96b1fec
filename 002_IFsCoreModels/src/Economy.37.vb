' Rebalances two bilateral flow tables, arms and aid, so that sender row totals and receiver
' column totals approach country-level targets. Each pass scales rows, then columns, and averages
' the scale factors used. Passes repeat recursively until both averages are near 1 or their gap
' stops shrinking.
Imports IFs.Data
Imports IFs.Data.EntityFramework.Extensions
Imports IFs.Core

Partial Public Module Economy

	Partial Public Class EconomicAggregator

		Inherits Commons.GdpWeightedAverageAggregator

#Region "PROPERTIES"

#End Region


#Region "AggregatorAdjustments"


		Private Sub AdjustXDyadicArms(cntx As IRebuildFacade, ByVal xmDiff As Single)
			Dim sum As Single? = 0.0F
			Dim x As Int32 = 0
			Dim rsum As New Dictionary(Of String, Single?)
			'do it for exporters
			For Each exp In CXDYADMIL.Keys
				rsum.Add(exp, 0.0F)
				For Each imp In CXDYADMIL(exp).Keys
					rsum(exp) += CXDYADMIL(exp)(imp)
				Next
			Next

			' Rows whose total is not positive are left unscaled and kept out of the average.
			' Example: CXARMS of 3 against a row sum of 1.5e9 gives factor 2, so each cell doubles
			' and the row totals 3e9.
			For Each exp In rsum.Keys
				If rsum(exp) > 0.0F Then
					sum += CXARMS(exp) * 1000000000.0F / rsum(exp)
					x += 1
				End If
				For Each imp In CXDYADMIL(exp).Keys.ToList
					If rsum(exp) > 0.0F Then
						CXDYADMIL(exp)(imp) = CXDYADMIL(exp)(imp) * CXARMS(exp) * 1000000000.0F / rsum(exp)
					End If

				Next
			Next

			sum /= x

			Dim rsumm As New Dictionary(Of String, Single?)
			Dim summ As Single? = 0.0F
			x = 0
			'do it for importer
			For Each exp In CXDYADMIL.Keys
				For Each imp In CXDYADMIL(exp).Keys
					If Not rsumm.ContainsKey(imp) Then rsumm.Add(imp, 0.0F)
					rsumm(imp) += CXDYADMIL(exp)(imp)
				Next
			Next

			For Each imp In rsumm.Keys
				If rsumm(imp) > 0.0F Then
					summ += CMARMS(imp) * 1000000000.0F / rsumm(imp)
					x += 1
				End If
				' Here imp is used as a row key, and each cell in that row is scaled by the factor
				' of its own column key.
				If CXDYADMIL.ContainsKey(imp) Then
					For Each exp In CXDYADMIL(imp).Keys.ToList
						If rsumm(exp) > 0.0F Then
							CXDYADMIL(imp)(exp) = CXDYADMIL(imp)(exp) * CMARMS(exp) * 1000000000.0F / rsumm(exp)
						End If
					Next
				End If
			Next

			summ /= x

			' AndAlso binds tighter than Or, so this stops when both averages lie within 1% of 1,
			' or when the gap is no smaller than xmDiff. Otherwise it recurses with the new gap.
			If (sum > 0.99 AndAlso sum < 1.01) AndAlso (summ > 0.99 AndAlso summ < 1.01) Or Math.Abs(CSng(sum - summ)) >= xmDiff Then Return
			AdjustXDyadicArms(cntx, Math.Abs(CSng(sum - summ)))
		End Sub

		Private Sub AdjustXDyadicAID(cntx As IRebuildFacade, ByVal xmDiff As Single)
			Dim sum As Single? = 0
			Dim x As Int32 = 0
			Dim rsum As New Dictionary(Of String, Single?)

			For Each exp In CXDYADAID.Keys
				rsum.Add(exp, 0.0F)
				For Each imp In CXDYADAID(exp).Keys
					rsum(exp) += CXDYADAID(exp)(imp)
				Next
			Next

			For Each don In rsum.Keys

				If rsum(don) > 0 Then
					' CAIDDON is read as a percent of CGDP, scaled by 1e9. Example: CAIDDON 2 and
					' CGDP 500 give 10e9, so a row sum of 5e9 yields factor 2.
					sum += CAIDDON(don) * CGDP(don) / 100 * 1000000000 / rsum(don)
					x += 1
				End If

				For Each rec In CXDYADAID(don).Keys.ToList
					If rsum(don) > 0 Then
						CXDYADAID(don)(rec) = CXDYADAID(don)(rec) * CAIDDON(don) * CGDP(don) / 100 * 1000000000 / rsum(don)
					End If
				Next
			Next
			sum /= x

			Dim rsumr As New Dictionary(Of String, Single?)
			Dim sumr As Single? = 0
			x = 0
			For Each rec In CXDYADAID.Keys
				For Each don In CXDYADAID(rec).Keys
					If Not rsumr.ContainsKey(don) Then rsumr.Add(don, 0.0F)
					rsumr(don) += CXDYADAID(rec)(don)
				Next
			Next

			For Each don In rsumr.Keys
				If rsumr(don) > 0 Then
					sumr += CAIDREC(don) * CGDP(don) / 100 * 1000000000 / rsumr(don)
					x += 1
				End If

				If CXDYADAID.ContainsKey(don) Then
					For Each rec In CXDYADAID(don).Keys.ToList
						If rsumr(rec) > 0 Then
							CXDYADAID(don)(rec) = CXDYADAID(don)(rec) * CAIDREC(rec) * CGDP(rec) / 100 * 1000000000 / rsumr(rec)
						End If

					Next
				End If
			Next

			sumr /= x

			' The stopping rule matches the arms pass, comparing the average donor and recipient
			' factors.
			If (sum > 0.99 AndAlso sum < 1.01) AndAlso (sumr > 0.99 AndAlso sumr < 1.01) Or Math.Abs(CSng(sum - sumr)) >= xmDiff Then Return
			AdjustXDyadicAID(cntx, Math.Abs(CSng(sum - sumr)))
		End Sub

#End Region

	End Class

End Module
