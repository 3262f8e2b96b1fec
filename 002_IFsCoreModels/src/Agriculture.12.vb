' Reads eleven per-capita daily fish food supply series for each region and condenses them into
' three totals. In historic mode every year of each series is loaded and getClosestYrVal picks a
' value per region; otherwise one slice per series at FirstYear is joined by region key. Either
' way each region gets a dictionary keyed 1 to 11 in the series order shown, stored in
' AgFishGramsPerCapPerDayFAO. The final loop reads those numbered entries to fill CGRAMSPCFISH,
' CGRAMSPCAQPLANTS and CGRAMSPCFISHOILS, so the numbering must stay aligned with the series list.
Option Strict On

Imports System.Collections.Generic
Imports System.Linq
Imports IFs.Data
Imports IFs.Core
Imports IFs.Core.Commons

Partial Public Module Agriculture
#Region "Aggregators"

       Partial Public Class AGRIAggregator
           Inherits Commons.DefaultSumAggregator

		Private Sub GetFishGramsData(cntx As IRebuildFacade)
			' Historic mode loads every year of each series and lets getClosestYrVal choose a
			' value from them using FirstYear and HistDist.
			If cntx.HistoricMode
				Dim lstData As New List(Of String)
				Dim lstH As New List(Of IDictionary(Of String, Single?()))
				Dim lstY As New List(Of Short())
				' The position of each name fixes its key, because index i is stored as key i + 1:
				' Cephalopods is 1 and LiverOil is 11, so reordering changes which total a series
				' feeds.
				lstData.Add("SeriesAgFishFoodSupplyPerCapPerDayCephalopodsFAO")
                   lstData.Add("SeriesAgFishFoodSupplyPerCapPerDayCrustaceansFAO")
                   lstData.Add("SeriesAgFishFoodSupplyPerCapPerDayDemersalFAO")
                   lstData.Add("SeriesAgFishFoodSupplyPerCapPerDayFreshwaterFAO")
                   lstData.Add("SeriesAgFishFoodSupplyPerCapPerDayMarineFAO")
                   lstData.Add("SeriesAgFishFoodSupplyPerCapPerDayMolluscsFAO")
                   lstData.Add("SeriesAgFishFoodSupplyPerCapPerDayPelagicFAO")
                   lstData.Add("SeriesAgFishFoodSupplyPerCapPerDayAqAnimalsFAO")
                   lstData.Add("SeriesAgFishFoodSupplyPerCapPerDayAqPlantsFAO")
                   lstData.Add("SeriesAgFishFoodSupplyPerCapPerDayBodyOilFAO")
                   lstData.Add("SeriesAgFishFoodSupplyPerCapPerDayLiverOilFAO")

				For i As Integer = 0 To lstData.Count - 1
					' Years are sorted ascending and kept in lstY at the same index as their
					' series, so each dice stays paired with its year array.
					lstY.Add(cntx.GetYears(lstData(i)).OrderBy(Function(y) y).ToArray())
                       lstH.Add(cntx.GetDice(lstData(i), lstY(i)))
				Next i

				'collect the data
				For Each gk As String In cntx.Regionalization.Keys
					Dim iDict As New Dictionary(Of Integer, Single?)
					For i As Integer = 0 To lstData.Count - 1

						' When getClosestYrVal returns Nothing, If turns it into 0 before AMAX, so
						' no component in this branch is ever null.
						Dim res As Single? = getClosestYrVal(lstH(i), lstY(i), gk, cntx.FirstYear, HistDist, 0)
						iDict.Add(i + 1, AMAX(If(res, 0), CSng(0d)))
					Next

					AgFishGramsPerCapPerDayFAO.Add(gk, iDict)
				Next
			Else
				' Each Join is an inner join on the region key, so a region appears only if it is
				' present in all eleven slices; a null value within a slice becomes 0 through
				' GetValueOrDefault.
				Dim fishData = From s In cntx.GetSlice("SeriesAgFishFoodSupplyPerCapPerDayCephalopodsFAO",
                                                       cntx.FirstYear, Policy)
                                  Join s2 In cntx.GetSlice("SeriesAgFishFoodSupplyPerCapPerDayCrustaceansFAO",
                                                           cntx.FirstYear, Policy) On s.Key Equals s2.Key
                                  Join s3 In cntx.GetSlice("SeriesAgFishFoodSupplyPerCapPerDayDemersalFAO",
                                                           cntx.FirstYear, Policy) On s.Key Equals s3.Key
                                  Join s4 In cntx.GetSlice("SeriesAgFishFoodSupplyPerCapPerDayFreshwaterFAO",
                                                           cntx.FirstYear, Policy) On s.Key Equals s4.Key
                                  Join s5 In cntx.GetSlice("SeriesAgFishFoodSupplyPerCapPerDayMarineFAO",
                                                           cntx.FirstYear, Policy) On s.Key Equals s5.Key
                                  Join s6 In cntx.GetSlice("SeriesAgFishFoodSupplyPerCapPerDayMolluscsFAO",
                                                           cntx.FirstYear, Policy) On s.Key Equals s6.Key
                                  Join s7 In cntx.GetSlice("SeriesAgFishFoodSupplyPerCapPerDayPelagicFAO",
                                                           cntx.FirstYear, Policy) On s.Key Equals s7.Key
                                  Join s8 In cntx.GetSlice("SeriesAgFishFoodSupplyPerCapPerDayAqAnimalsFAO",
                                                           cntx.FirstYear, Policy) On s.Key Equals s8.Key
                                  Join s9 In cntx.GetSlice("SeriesAgFishFoodSupplyPerCapPerDayAqPlantsFAO",
                                                           cntx.FirstYear, Policy) On s.Key Equals s9.Key
                                  Join s10 In cntx.GetSlice("SeriesAgFishFoodSupplyPerCapPerDayBodyOilFAO",
                                                            cntx.FirstYear, Policy) On s.Key Equals s10.Key
                                  Join s11 In cntx.GetSlice("SeriesAgFishFoodSupplyPerCapPerDayLiverOilFAO",
                                                            cntx.FirstYear, Policy) On s.Key Equals s11.Key
                                  Select [Key] = s.Key,
                                         Value = AMAX(s.Value.GetValueOrDefault(), 0.0F),
                                         Val2 = AMAX(s2.Value.GetValueOrDefault(), 0.0F),
                                         Val3 = AMAX(s3.Value.GetValueOrDefault(), 0.0F),
                                         Val4 = AMAX(s4.Value.GetValueOrDefault(), 0.0F),
                                         Val5 = AMAX(s5.Value.GetValueOrDefault(), 0.0F),
                                         Val6 = AMAX(s6.Value.GetValueOrDefault(), 0.0F),
                                         Val7 = AMAX(s7.Value.GetValueOrDefault(), 0.0F),
                                         Val8 = AMAX(s8.Value.GetValueOrDefault(), 0.0F),
                                         Val9 = AMAX(s9.Value.GetValueOrDefault(), 0.0F),
                                         Val10 = AMAX(s10.Value.GetValueOrDefault(), 0.0F),
                                         Val11 = AMAX(s11.Value.GetValueOrDefault(), 0.0F)

                   ' Keys 1 to 11 mirror the Select fields, in the same series order as the
                   ' historic branch.
                   For Each it In fishData
                       Dim iDict As New Dictionary(Of Integer, Single?)
                       iDict.Add(1, it.Value)
                       iDict.Add(2, it.Val2)
                       iDict.Add(3, it.Val3)
                       iDict.Add(4, it.Val4)
                       iDict.Add(5, it.Val5)
                       iDict.Add(6, it.Val6)
                       iDict.Add(7, it.Val7)
                       iDict.Add(8, it.Val8)
                       iDict.Add(9, it.Val9)
                       iDict.Add(10, it.Val10)
                       iDict.Add(11, it.Val11)

                       AgFishGramsPerCapPerDayFAO.Add(it.Key, iDict)
                   Next
               End If

               ' The indexer lookups here need an entry in AgFishGramsPerCapPerDayFAO for every
               ' Regionalization key, and each Add requires that the region is not yet in its
               ' target dictionary.
               For Each gk As String In cntx.Regionalization.Keys
                   Dim perSum As Single? = 0

                   ' Keys 1 to 8 are the fish and aquatic animal series; aquatic plants (9) and
                   ' the two oils (10 and 11) are kept out of this total.
                   For i As Integer = 1 To 8
                       perSum += AgFishGramsPerCapPerDayFAO(gk)(i)
                   Next
                   ' A zero total is stored as Nothing, so no reported fish supply counts as
                   ' missing rather than zero: eight zeros give Nothing, while 3 plus 1.5 plus six
                   ' zeros give 4.5.
                   If perSum = 0 Then perSum = Nothing
                   CGRAMSPCFISH.Add(gk, perSum)

                   CGRAMSPCAQPLANTS.Add(gk, AgFishGramsPerCapPerDayFAO(gk)(9))
                   ' Body oil and liver oil are summed, so 0.2 and 0.1 give 0.3 grams.
                   CGRAMSPCFISHOILS.Add(gk, AgFishGramsPerCapPerDayFAO(gk)(10) + AgFishGramsPerCapPerDayFAO(gk)(11))
               Next
           End Sub

       End Class

#End Region
End Module
