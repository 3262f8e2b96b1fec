' Alternately fits agricultural trade values to per-region totals and to a world balance of
' exports and imports, repeating until both agree. RecomputeAgriOutput keeps calling
' RecomputeOutputAgriNormalization, which signals when to stop through its ByRef flag. Each pass
' first scales a region's crop, meat and fish export values to sum to XAG(r) and its imports to
' sum to MAG(r). It then rescales every region so that world exports and imports of each good both
' equal their mean. The two steps pull against each other, so several passes may run.
Option Explicit On

Imports IFs.Core.Models.Commons
Imports IFs.Data


Partial Public Module Economy
	''' <summary>
	''' The current economic aggregator
	''' </summary>
	Partial Public Class EconomicAggregator
		Inherits GdpWeightedAverageAggregator

		''' <summary>
		''' The loop ends only when a pass finds world exports and imports of all three goods within
		''' 0.001 of each other, and that pass still applies its rescale before returning.
		''' </summary>
		Private Sub RecomputeAgriOutput(cntx As IRebuildFacade)

			Dim bContinue As Boolean = True
			Do While bContinue = True
				RecomputeOutputAgriNormalization(bContinue, cntx)
			Loop

		End Sub


		''' <summary>
		''' Sets bContinue to False on convergence and otherwise leaves it as it was, so the caller
		''' must start it as True.
		''' </summary>
		Private Sub RecomputeOutputAgriNormalization(ByRef bContinue As Boolean, cntx As IRebuildFacade)
			Dim r As String

			Dim ValueExportCrop As Single?
			Dim ValueImportCrop As Single?

			Dim ValueExportMeat As Single?
			Dim ValueImportMeat As Single?

			Dim ValueExportFish As Single?
			Dim ValueImportFish As Single?

			Dim valueExportCropAgg As Single = 0
			Dim valueImportCropAgg As Single = 0
			Dim valueExportMeatAgg As Single = 0
			Dim valueImportMeatAgg As Single = 0
			Dim valueExportFishAgg As Single = 0
			Dim valueImportFishAgg As Single = 0


			Dim ValueExportCropAvg As Single
			Dim ValueImportMeatAvg As Single
			Dim ValueExportFishAvg As Single

			Dim ValueExportCropAvgTest As Single
			Dim ValueImportMeatAvgTest As Single

			For Each r In cntx.Regionalization.Keys

				'''' compute current export share
				ValueExportCrop = AGXCropValueTrade(r).GetValueOrDefault()
				ValueImportCrop = AGMCropValueTrade(r).GetValueOrDefault()

				ValueExportMeat = AGXMeatValueTrade(r).GetValueOrDefault()
				ValueImportMeat = AGMMeatValueTrade(r).GetValueOrDefault()

				ValueExportFish = AGXFishValueTrade(r).GetValueOrDefault()
				ValueImportFish = AGMFishValueTrade(r).GetValueOrDefault()

				' Missing values count as zero in these sums. Example: exports of 2, 1 and 1 with
				' XAG 8 give a sum of 4, so each value is doubled to 4, 2 and 2. A region whose
				' sum is zero or negative is left untouched.
				ValueExportCropAvgTest = ValueExportCrop + ValueExportMeat + ValueExportFish
				ValueImportMeatAvgTest = ValueImportCrop + ValueImportMeat + ValueImportFish

				''''  update current
				'' update export

				If ValueExportCropAvgTest > 0 Then
					' renormalize prices
					AGXCropValueTrade(r) = (AGXCropValueTrade(r) * XAG(r)) / ValueExportCropAvgTest
					AGXMeatValueTrade(r) = (AGXMeatValueTrade(r) * XAG(r)) / ValueExportCropAvgTest
					AGXFishValueTrade(r) = (AGXFishValueTrade(r) * XAG(r)) / ValueExportCropAvgTest
				End If

				'' update import
				If ValueImportMeatAvgTest > 0 Then
					' renormalize prices
					AGMCropValueTrade(r) = (AGMCropValueTrade(r) * MAG(r)) / ValueImportMeatAvgTest
					AGMMeatValueTrade(r) = (AGMMeatValueTrade(r) * MAG(r)) / ValueImportMeatAvgTest
					AGMFishValueTrade(r) = (AGMFishValueTrade(r) * MAG(r)) / ValueImportMeatAvgTest
				End If

				' World totals are taken after the per-region fit, so they reflect XAG and MAG.
				valueExportCropAgg += AGXCropValueTrade(r).GetValueOrDefault()
				valueImportCropAgg += AGMCropValueTrade(r).GetValueOrDefault()

				valueExportMeatAgg += AGXMeatValueTrade(r).GetValueOrDefault()
				valueImportMeatAgg += AGMMeatValueTrade(r).GetValueOrDefault()

				valueExportFishAgg += AGXFishValueTrade(r).GetValueOrDefault()
				valueImportFishAgg += AGMFishValueTrade(r).GetValueOrDefault()
			Next

			' Example: crop exports totalling 10 and imports totalling 6 give a target of 8, so
			' each export is later multiplied by 8/10 and each import by 8/6.
			ValueExportCropAvg = (valueExportCropAgg + valueImportCropAgg) / 2
			ValueImportMeatAvg = (valueExportMeatAgg + valueImportMeatAgg) / 2
			ValueExportFishAvg = (valueExportFishAgg + valueImportFishAgg) / 2

			' Checked before the rescale below, which would otherwise make the totals match by
			' construction.
			If Math.Abs(valueExportCropAgg - valueImportCropAgg) < 0.001 And Math.Abs(valueExportMeatAgg - valueImportMeatAgg) < 0.001 And Math.Abs(valueExportFishAgg - valueImportFishAgg) < 0.001 Then
				bContinue = False
			End If

			' A zero total skips that scaling and so avoids dividing by zero.
			For Each r In cntx.Regionalization.Keys
				If valueExportCropAgg <> 0 Then AGXCropValueTrade(r) = (AGXCropValueTrade(r) * ValueExportCropAvg) / valueExportCropAgg
				If valueImportCropAgg <> 0 Then AGMCropValueTrade(r) = (AGMCropValueTrade(r) * ValueExportCropAvg) / valueImportCropAgg

				If valueExportMeatAgg <> 0 Then AGXMeatValueTrade(r) = (AGXMeatValueTrade(r) * ValueImportMeatAvg) / valueExportMeatAgg
				If valueImportMeatAgg <> 0 Then AGMMeatValueTrade(r) = (AGMMeatValueTrade(r) * ValueImportMeatAvg) / valueImportMeatAgg

				If valueExportFishAgg <> 0 Then AGXFishValueTrade(r) = (AGXFishValueTrade(r) * ValueExportFishAvg) / valueExportFishAgg
				If valueImportFishAgg <> 0 Then AGMFishValueTrade(r) = (AGMFishValueTrade(r) * ValueExportFishAvg) / valueImportFishAgg

			Next

		End Sub

	End Class


End Module
