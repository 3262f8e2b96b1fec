' Builds per-capita daily fish protein inputs for the agriculture aggregator from eleven FAO
' fish-protein series. GetFishProteinData reads one value per key from each series, the earliest
' value in historic mode or the value at the context's first year under Policy otherwise, joins
' them by key, and stores the eleven numbers per key in AgFishProteinPerCapPerDayFAO under indices
' 1 to 11. A second loop then walks the regions in cntx.Regionalization.Keys and folds those
' indices into three totals: fish (1 to 8), aquatic plants (9) and fish oils (10 plus 11).
' AgFishProteinPerCapPerDayFAO must be filled before that loop reads it.
Imports ifs.Data
Imports ifs.Core.Utilities

Partial Public Module Agriculture

    Partial Public Class AGRIAggregator
        Inherits Commons.DefaultSumAggregator

#Region "Additional code for higher aggregation levels"

        ''' <summary>
        ''' Fills AgFishProteinPerCapPerDayFAO first and then CPROTEINPCFISH, CPROTEINPCAQPLANTS and
        ''' CPROTEINPCFISHOILS from it. Both branches below build the same shape and differ only in
        ''' which point of each series they read.
        ''' </summary>
        Private Sub GetFishProteinData(cntx As IRebuildFacade)
            'FISH
            If cntx.HistoricMode Then
                ' The Joins are inner joins on the key, so a key missing from any of the eleven
                ' slices yields no row at all. Each value has null turned into 0 by
                ' GetValueOrDefault and is then passed through Commons.AMAX against 0 before it is
                ' stored.
                For Each kvp In (From fishCEPFAO As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayCephalopodsFAO", "Earliest")
                                 Join fishCRSFAO As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayCrustaceansFAO", "Earliest") On fishCEPFAO.Key Equals fishCRSFAO.Key
                                 Join fishDEMRFAO As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayDemersalFAO", "Earliest") On fishCEPFAO.Key Equals fishDEMRFAO.Key
                                 Join fishFRSHFAO As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayFreshwaterFAO", "Earliest") On fishCEPFAO.Key Equals fishFRSHFAO.Key
                                 Join fishMARNFAO As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayMarineFAO", "Earliest") On fishCEPFAO.Key Equals fishMARNFAO.Key
                                 Join fishMOLSFAO As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayMolluscsFAO", "Earliest") On fishCEPFAO.Key Equals fishMOLSFAO.Key
                                 Join fishPELFAO As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayPelagicFAO", "Earliest") On fishCEPFAO.Key Equals fishPELFAO.Key
                                 Join fishAQ_ANI As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayAqAnimalsFAO", "Earliest") On fishCEPFAO.Key Equals fishAQ_ANI.Key
                                 Join fishAQ_PLT As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayAqPlantsFAO", "Earliest") On fishCEPFAO.Key Equals fishAQ_PLT.Key
                                 Join fishBODY_OIL As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayBodyOilFAO", "Earliest") On fishCEPFAO.Key Equals fishBODY_OIL.Key
                                 Join fishLVR_OIL As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayLiverOilFAO", "Earliest") On fishCEPFAO.Key Equals fishLVR_OIL.Key
                                 Select fishCEPFAO.Key,
                                        Value = Commons.AMAX(fishCEPFAO.Value.GetValueOrDefault(), 0),
                                        Val2 = Commons.AMAX(fishCRSFAO.Value.GetValueOrDefault(), 0),
                                        Val3 = Commons.AMAX(fishDEMRFAO.Value.GetValueOrDefault(), 0),
                                        Val4 = Commons.AMAX(fishFRSHFAO.Value.GetValueOrDefault(), 0),
                                        Val5 = Commons.AMAX(fishMARNFAO.Value.GetValueOrDefault(), 0),
                                        Val6 = Commons.AMAX(fishMOLSFAO.Value.GetValueOrDefault(), 0),
                                        Val7 = Commons.AMAX(fishPELFAO.Value.GetValueOrDefault(), 0),
                                        Val8 = Commons.AMAX(fishAQ_ANI.Value.GetValueOrDefault(), 0),
                                        Val9 = Commons.AMAX(fishAQ_PLT.Value.GetValueOrDefault(), 0),
                                        Val10 = Commons.AMAX(fishBODY_OIL.Value.GetValueOrDefault(), 0),
                                        Val11 = Commons.AMAX(fishLVR_OIL.Value.GetValueOrDefault(), 0))
                    ' A fresh dictionary per key holds the eleven series values by position. The
                    ' position order matches the Join order above, and the summing loop below
                    ' depends on it: 1 cephalopods, 2 crustaceans, 3 demersal, 4 freshwater, 5
                    ' marine, 6 molluscs, 7 pelagic, 8 aquatic animals, 9 aquatic plants, 10 body
                    ' oil, 11 liver oil.
                    Dim byProvDictionary As Dictionary(Of Integer, Single?) = New Dictionary(Of Integer, Single?)()
                    byProvDictionary.Add(1, kvp.Value)
                    byProvDictionary.Add(2, kvp.Val2)
                    byProvDictionary.Add(3, kvp.Val3)
                    byProvDictionary.Add(4, kvp.Val4)
                    byProvDictionary.Add(5, kvp.Val5)
                    byProvDictionary.Add(6, kvp.Val6)
                    byProvDictionary.Add(7, kvp.Val7)
                    byProvDictionary.Add(8, kvp.Val8)
                    byProvDictionary.Add(9, kvp.Val9)
                    byProvDictionary.Add(10, kvp.Val10)
                    byProvDictionary.Add(11, kvp.Val11)
                    ' Each joined key gets exactly one entry here. Regions read in the second loop
                    ' are looked up directly by key, so every region needs a row produced by the
                    ' join.
                    AgFishProteinPerCapPerDayFAO.Add(kvp.Key, byProvDictionary)
                Next
            Else
                ' Outside historic mode each series is sliced at cntx.FirstYear using Policy
                ' instead of taking its earliest value. The joins and the clamping are otherwise
                ' identical to the historic branch.
                For Each kvp In (From fishCEPFAO As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayCephalopodsFAO", cntx.FirstYear, Policy)
                                 Join fishCRSFAO As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayCrustaceansFAO", cntx.FirstYear, Policy) On fishCEPFAO.Key Equals fishCRSFAO.Key
                                 Join fishDEMRFAO As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayDemersalFAO", cntx.FirstYear, Policy) On fishCEPFAO.Key Equals fishDEMRFAO.Key
                                 Join fishFRSHFAO As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayFreshwaterFAO", cntx.FirstYear, Policy) On fishCEPFAO.Key Equals fishFRSHFAO.Key
                                 Join fishMARNFAO As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayMarineFAO", cntx.FirstYear, Policy) On fishCEPFAO.Key Equals fishMARNFAO.Key
                                 Join fishMOLSFAO As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayMolluscsFAO", cntx.FirstYear, Policy) On fishCEPFAO.Key Equals fishMOLSFAO.Key
                                 Join fishPELFAO As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayPelagicFAO", cntx.FirstYear, Policy) On fishCEPFAO.Key Equals fishPELFAO.Key
                                 Join fishAQ_ANI As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayAqAnimalsFAO", cntx.FirstYear, Policy) On fishCEPFAO.Key Equals fishAQ_ANI.Key
                                 Join fishAQ_PLT As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayAqPlantsFAO", cntx.FirstYear, Policy) On fishCEPFAO.Key Equals fishAQ_PLT.Key
                                 Join fishBODY_OIL As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayBodyOilFAO", cntx.FirstYear, Policy) On fishCEPFAO.Key Equals fishBODY_OIL.Key
                                 Join fishLVR_OIL As KeyValuePair(Of String, Single?) In cntx.GetSlice(Of Single?)("SeriesAgFishProteinPerCapPerDayLiverOilFAO", cntx.FirstYear, Policy) On fishCEPFAO.Key Equals fishLVR_OIL.Key
                                 Select fishCEPFAO.Key,
                                        Value = Commons.AMAX(fishCEPFAO.Value.GetValueOrDefault(), 0),
                                        Val2 = Commons.AMAX(fishCRSFAO.Value.GetValueOrDefault(), 0),
                                        Val3 = Commons.AMAX(fishDEMRFAO.Value.GetValueOrDefault(), 0),
                                        Val4 = Commons.AMAX(fishFRSHFAO.Value.GetValueOrDefault(), 0),
                                        Val5 = Commons.AMAX(fishMARNFAO.Value.GetValueOrDefault(), 0),
                                        Val6 = Commons.AMAX(fishMOLSFAO.Value.GetValueOrDefault(), 0),
                                        Val7 = Commons.AMAX(fishPELFAO.Value.GetValueOrDefault(), 0),
                                        Val8 = Commons.AMAX(fishAQ_ANI.Value.GetValueOrDefault(), 0),
                                        Val9 = Commons.AMAX(fishAQ_PLT.Value.GetValueOrDefault(), 0),
                                        Val10 = Commons.AMAX(fishBODY_OIL.Value.GetValueOrDefault(), 0),
                                        Val11 = Commons.AMAX(fishLVR_OIL.Value.GetValueOrDefault(), 0))
                    ' Uses the same 1 to 11 layout as the historic branch, so the aggregation loop
                    ' below works the same way whichever branch ran.
                    Dim byProvDictionary As Dictionary(Of Integer, Single?) = New Dictionary(Of Integer, Single?)()
                    byProvDictionary.Add(1, kvp.Value)
                    byProvDictionary.Add(2, kvp.Val2)
                    byProvDictionary.Add(3, kvp.Val3)
                    byProvDictionary.Add(4, kvp.Val4)
                    byProvDictionary.Add(5, kvp.Val5)
                    byProvDictionary.Add(6, kvp.Val6)
                    byProvDictionary.Add(7, kvp.Val7)
                    byProvDictionary.Add(8, kvp.Val8)
                    byProvDictionary.Add(9, kvp.Val9)
                    byProvDictionary.Add(10, kvp.Val10)
                    byProvDictionary.Add(11, kvp.Val11)
                    AgFishProteinPerCapPerDayFAO.Add(kvp.Key, byProvDictionary)
                Next
            End If
            ' Declared nullable so that a zero fish total can be stored as Nothing rather than as
            ' 0.
            Dim sum As Single?
            For Each item In cntx.Regionalization.Keys
                ' Reset for each region, because sum is declared outside the loop.
                sum = 0
                ' Only positions 1 to 8, the fish and aquatic animal groups, go into the fish
                ' total. Plants and oils are handled separately below. For example, entries 0.4,
                ' 0.1, 0.3, 0, 0.2, 0, 0.5 and 0 give a sum of 1.5.
                For ing As Integer = 1 To 8
                    sum += AgFishProteinPerCapPerDayFAO(item)(ing)
                Next
                ' A fish total of exactly zero is recorded as Nothing, so a region with no fish
                ' protein in any of the eight groups reads as missing rather than as zero. The
                ' aquatic plant and oil totals below get no such conversion.
                If sum = 0 Then
                    sum = Nothing
                End If
                ' Each region is added once to each of the three output tables.
                CPROTEINPCFISH.Add(item, sum)
                ' Position 9 is copied through unchanged as the aquatic plant value.
                CPROTEINPCAQPLANTS.Add(item, AgFishProteinPerCapPerDayFAO(item)(9))
                ' Fish oils are body oil plus liver oil. For example, 0.05 at position 10 and 0.02
                ' at position 11 give 0.07, and when both are 0 the stored value is 0, not
                ' Nothing.
                CPROTEINPCFISHOILS.Add(item, AgFishProteinPerCapPerDayFAO(item)(10) + AgFishProteinPerCapPerDayFAO(item)(11))
            Next
        End Sub
#End Region

    End Class
End Module
