' Declares the state of an aggregator class that inherits Commons.DefaultSumAggregator, as private
' auto-implemented properties that are all string-keyed dictionaries. Most map each key to a
' nullable Single, so an absent figure stays distinct from a real zero. Some nest a second
' dictionary keyed by Integer, and one holds a plain Boolean per key. Because the class is Partial
' and the properties are Private, every part of the AGRIAggregator declaration can read and assign
' them, but nothing outside the class can.
Imports System.Collections.Generic
Imports IFs.Data
Imports IFs.Data.IFsModelAttribute

Partial Public Module Agriculture

    Partial Public Class AGRIAggregator
        Inherits Commons.DefaultSumAggregator

        ''' <summary>
        ''' Each auto-implemented property of reference type starts as Nothing until something
        ''' assigns it. Reading an unassigned property and then indexing or enumerating it throws
        ''' NullReferenceException. A key that is missing from an assigned IDictionary makes the
        ''' indexer throw KeyNotFoundException, so TryGetValue or ContainsKey is the guarded way to
        ''' read.
        ''' </summary>
        Private Property CLandArea As IDictionary(Of String, Single?)
        Private Property LDCrop As IDictionary(Of String, Single?)
        Private Property LDGraz As IDictionary(Of String, Single?)
        Private Property LDFor As IDictionary(Of String, Single?)
        Private Property LDOth As IDictionary(Of String, Single?)
        Private Property LDUrb As IDictionary(Of String, Single?)
        Private Property CLdArabPot As IDictionary(Of String, Single?)
        Private Property CLdArabPotMed As IDictionary(Of String, Single?)
        Private Property CLdArabPotLow As IDictionary(Of String, Single?)
        Private Property CYIELDINT As IDictionary(Of String, Single?)
        ''' <summary>
        ''' The outer map is typed as the IDictionary interface and the inner map as a concrete
        ''' Dictionary(Of Integer, Single?). A lookup needs both a string key and an integer key,
        ''' and either level can be missing. For example, a present string key with an absent
        ''' integer key still throws on a direct index.
        ''' </summary>
        Private Property AgFishCalPerCapPerDayFAO As IDictionary(Of String, Dictionary(Of Integer, Single?))
        Private Property CCLPCFISH As IDictionary(Of String, Single?)
        Private Property CCLPCAQPLANTS As IDictionary(Of String, Single?)
        Private Property CCLPCFISHOILS As IDictionary(Of String, Single?)
        Private Property AgFishProteinPerCapPerDayFAO As IDictionary(Of String, Dictionary(Of Integer, Single?))
        Private Property CPROTEINPCFISH As IDictionary(Of String, Single?)
        Private Property CPROTEINPCAQPLANTS As IDictionary(Of String, Single?)
        Private Property CPROTEINPCFISHOILS As IDictionary(Of String, Single?)
        Private Property AgFishGramsPerCapPerDayFAO As IDictionary(Of String, Dictionary(Of Integer, Single?))
        Private Property CGRAMSPCFISH As IDictionary(Of String, Single?)
        Private Property CGRAMSPCAQPLANTS As IDictionary(Of String, Single?)
        Private Property CGRAMSPCFISHOILS As IDictionary(Of String, Single?)
        ''' <summary>
        ''' With a Single? value, Visual Basic's lifted arithmetic returns Nothing if either operand
        ''' is Nothing. So adding a Nothing entry to a running total makes the whole total Nothing
        ''' rather than leaving it unchanged, unless the value is tested with HasValue or read
        ''' through GetValueOrDefault first.
        ''' </summary>
        Private Property CPOP As IDictionary(Of String, Single?)
        Private Property CGDPPCP As IDictionary(Of String, Single?)
        Private Property CGDPPC As IDictionary(Of String, Single?)
        Private Property CGDP As IDictionary(Of String, Single?)
        ''' <summary>
        ''' The _Crop, _Meat, _Fish and _Tot suffixes name parallel dictionaries of the same type.
        ''' Nothing in these declarations ties the _Tot entries to the others, so they hold whatever
        ''' values they are given, whether or not those equal the sum of the matching _Crop, _Meat
        ''' and _Fish entries.
        ''' </summary>
        Private Property CCLPC_Crop As IDictionary(Of String, Single?)
        Private Property CCLPC_Meat As IDictionary(Of String, Single?)
        Private Property CCLPC_Fish As IDictionary(Of String, Single?)
        Private Property CCLPC_Tot As IDictionary(Of String, Single?)
        Private Property CPROTEINPC_Crop As IDictionary(Of String, Single?)
        Private Property CPROTEINPC_Meat As IDictionary(Of String, Single?)
        Private Property CPROTEINPC_Fish As IDictionary(Of String, Single?)
        Private Property CPROTEINPC_Tot As IDictionary(Of String, Single?)
        Private Property CGRAMSPC_Crop As IDictionary(Of String, Single?)
        Private Property CGRAMSPC_Meat As IDictionary(Of String, Single?)
        Private Property CGRAMSPC_Fish As IDictionary(Of String, Single?)
        Private Property CGRAMSPC_Tot As IDictionary(Of String, Single?)
        Private Property CMALNCHP As IDictionary(Of String, Single?)
        Private Property CMALNPOPP As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Unlike its neighbours, this dictionary stores a non-nullable Boolean. A key is therefore
        ''' either absent, True or False, with no separate "unknown" value once the key is present.
        ''' </summary>
        Private Property CMALNPOPP2_5LIM As IDictionary(Of String, Boolean)
        Private Property CCLPCCV As IDictionary(Of String, Single?)
        Private Property CCLPCMDER As IDictionary(Of String, Single?)
        ''' <summary>
        ''' These four properties share the nested string-to-integer-to-Single? shape of the other
        ''' FAO-suffixed properties. Code that walks them together can reuse one loop over outer and
        ''' inner keys, but each inner dictionary may hold a different set of integer keys.
        ''' </summary>
        Private Property AgFishtoFoodFAO As IDictionary(Of String, Dictionary(Of Integer, Single?))
        Private Property AgFishtoFeedFAO As IDictionary(Of String, Dictionary(Of Integer, Single?))
        Private Property AgFishtoSeedFAO As IDictionary(Of String, Dictionary(Of Integer, Single?))
        Private Property AgFishtoOtherUtilFAO As IDictionary(Of String, Dictionary(Of Integer, Single?))
        Private Property CFDEM_Crop As IDictionary(Of String, Single?)
        Private Property CFDEM_Meat As IDictionary(Of String, Single?)
        Private Property CFDEM_Fish As IDictionary(Of String, Single?)
        Private Property CFMDEM_Crop As IDictionary(Of String, Single?)
        Private Property CFMDEM_Meat As IDictionary(Of String, Single?)
        Private Property CFMDEM_Fish As IDictionary(Of String, Single?)
        Private Property CFEDDEM_Crop As IDictionary(Of String, Single?)
        Private Property CFEDDEM_Meat As IDictionary(Of String, Single?)
        Private Property CFEDDEM_Fish As IDictionary(Of String, Single?)
        Private Property CINDEM_Crop As IDictionary(Of String, Single?)
        Private Property CINDEM_Meat As IDictionary(Of String, Single?)
        Private Property CINDEM_Fish As IDictionary(Of String, Single?)
        Private Property CAGLOSSTRANS_Crop As IDictionary(Of String, Single?)
        Private Property CAGLOSSTRANS_Meat As IDictionary(Of String, Single?)
        Private Property CAGLOSSTRANS_Fish As IDictionary(Of String, Single?)
        Private Property CSEEDDEM_Crop As IDictionary(Of String, Single?)
        Private Property CSEEDDEM_Meat As IDictionary(Of String, Single?)
        Private Property CSEEDDEM_Fish As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Single keeps only about seven significant decimal digits. Adding many large entries can
        ''' therefore lose low-order digits, and the result can depend on the order in which the
        ''' entries are summed.
        ''' </summary>
        Private Property AgFishProd As IDictionary(Of String, Dictionary(Of Integer, Single?))
        Private Property AgFishImports As IDictionary(Of String, Dictionary(Of Integer, Single?))
        Private Property AgFishExports As IDictionary(Of String, Dictionary(Of Integer, Single?))
        Private Property AgFishDomesticSupply As IDictionary(Of String, Dictionary(Of Integer, Single?))
        Private Property AgFishAquaProdFSJ As IDictionary(Of String, Dictionary(Of Integer, Single?))
        Private Property AgFishCatchProdFSJ As IDictionary(Of String, Dictionary(Of Integer, Single?))
        Private Property AgFishAquaProd As IDictionary(Of String, Dictionary(Of Integer, Single?))
        Private Property AgFishCatchProd As IDictionary(Of String, Dictionary(Of Integer, Single?))
        Private Property CAGFISHCATCH As IDictionary(Of String, Single?)
        Private Property CAQUACUL As IDictionary(Of String, Single?)
        Private Property AGMFish As IDictionary(Of String, Single?)
        Private Property AGXFish As IDictionary(Of String, Single?)
        Private Property CAGDOMSUPP_Fish As IDictionary(Of String, Single?)
        Private Property AGPTot As IDictionary(Of String, Single?)
        Private Property MeatProd As IDictionary(Of String, Single?)
        Private Property BovineMeatProd As IDictionary(Of String, Single?)
        Private Property MuttonAndGoatMeatProd As IDictionary(Of String, Single?)
        Private Property PigMeatProd As IDictionary(Of String, Single?)
        Private Property PoultryMeatProd As IDictionary(Of String, Single?)
        Private Property MeatOtherProd As IDictionary(Of String, Single?)
        Private Property TotalAnimalProd As IDictionary(Of String, Single?)
        Private Property LiveHerd As IDictionary(Of String, Single?)
        Private Property CAGPMILKEGGS As IDictionary(Of String, Single?)
        Private Property AGMCrop As IDictionary(Of String, Single?)
        Private Property AGXCrop As IDictionary(Of String, Single?)
        Private Property AGMMeat As IDictionary(Of String, Single?)
        Private Property AGXMeat As IDictionary(Of String, Single?)
        Private Property CAGDOMSUPP_Crop As IDictionary(Of String, Single?)
        Private Property CAGDOMSUPP_Meat As IDictionary(Of String, Single?)
        ''' <summary>
        ''' The two QuantTrade and two ValueTrade properties share the string-to-Single? shape of
        ''' the surrounding dictionaries. They are declared as separate properties, so filling or
        ''' reading one does not affect the others.
        ''' </summary>
        Private Property AGMCropQuantTrade As IDictionary(Of String, Single?)
        Private Property AGXCropQuantTrade As IDictionary(Of String, Single?)
        Private Property AGMCropValueTrade As IDictionary(Of String, Single?)
        Private Property AGXCropValueTrade As IDictionary(Of String, Single?)

    End Class

End Module
