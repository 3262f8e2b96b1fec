Imports IFs.Core.Models.Commons
Imports IFs.Data


Partial Public Module Economy

    'for those time series that needs an aggregation of other base values
    'i.e. not exogenous and has no lagValue - those can set values in the population module
    ''' <summary>
    ''' Used to evaluate missing values for our sets, with a common rule: GDP weigthed average (weight multiplies value, sum then divided by sum of weights).
    ''' </summary>
    ''' <remarks>Inherits <see cref="IFs.Core.Models.Commons.GdpWeightedAverageAggregator"/></remarks>
    Partial Public Class EconomicAggregator
        Inherits GdpWeightedAverageAggregator

#Region "GExp"



        '***************************************************
        'Economy Module inherit from Population Module

        ''' <summary>
        ''' Infrastructure funding on  from other sources
        ''' </summary>
        ''' <remarks>Index: InfraInvestType, country iso-3</remarks>
        Dim infrafinon As Single

        ''' <summary>
        ''' Infrastructure funding on Floor states of deficit
        ''' </summary>
        ''' <remarks>Index: InfraInvestType, country iso-3</remarks>
        Dim infrapubspndflr As Single

        ''' <summary>
        ''' switch potion of funding from super inverstment floor
        ''' </summary>
        ''' <remarks></remarks>
        Dim infrapubspndflrsw As Single

        ''' <summary>
        ''' switch for distibution of investmetn across sectors based on size
        ''' </summary>
        ''' <remarks>Index: country iso-3</remarks>
        Dim gdsnormalize As Single

        ''' <summary>
        ''' Fraction of infrastructure maintenance required spent,
        ''' </summary>
        ''' <remarks>Index: com</remarks>
        Dim infrainvmaintpubshrm(,) As Single

        ''' <summary>
        ''' Fraction of infrastructure maintenance required spent,
        ''' </summary>
        ''' <remarks>Index:country iso-3</remarks>
        Dim infrainvnewpubshrm(,) As Single

        '/g/ variables total exogenous demand sector go use directly in the Econ module (imports and exports are determined elsewhere)
        '/c/ variables final demand sectors (including imports and exports)

        ''' <summary>
        ''' This is a single value rather than a per-key dictionary, and it is Nothing until
        ''' something assigns it. Any arithmetic that uses it before then gives Nothing, not zero,
        ''' because Visual Basic nullable operators propagate Nothing.
        ''' </summary>
        Dim WorldEP As Single?
        ''' <summary>
        ''' Same rule as WorldEP: unset means Nothing. A comparison against Nothing inside an If
        ''' gives Nothing, which the If treats as False, so an unset value silently takes the Else
        ''' branch.
        ''' </summary>
        Dim sxwblnintr As Single?
        Dim sxwblnrepr As Single?
        Dim sxwbloanr As Single?
        Dim sxwblneqr As Single?
        ''' <summary>
        ''' These four scalars hold one value each and are Nothing until assigned. A sum that mixes
        ''' them with the sxwbl values becomes Nothing if any one of the terms is still unset.
        ''' </summary>
        Dim sximfcrintr As Single?
        Dim sximfcrrepr As Single?
        Dim sximfcreditr As Single?
        Dim sximfcreqr As Single?
        'Variables require for the world balance
        Dim worldap1 As Single?
        ''' <summary>
        ''' Like worldap1, this is nullable. A balance computed from the pair is Nothing whenever
        ''' either one is unset, so check both before using the result.
        ''' </summary>
        Dim worldap2 As Single?
        'used in unit code
        Dim RemitNormPaid As Single?
        ''' <summary>
        ''' Nullable like RemitNormPaid. Any ratio or difference of the two gives Nothing if either
        ''' is unset, and it never falls back to zero.
        ''' </summary>
        Dim RemitNormReceived As Single?

#End Region

#Region "Exports and Imports"


#Region "ICT Tech Adoption"

#End Region

        ''' <summary>
        ''' List of countries with government revenue and expenditure aggregates
        ''' </summary>
        ''' <remarks>Index: country iso-3</remarks>
        Dim GCountryNo As List(Of String)

        ''' <summary>
        ''' The sum of all tariffs by sector (per % of world economy per sector)
        ''' </summary>
        ''' <remarks></remarks>
        Dim SecTarRateSum As Single?()

        ''' <summary>
        ''' number of tariff observations by sector (per % of world economy per sector)
        ''' </summary>
        ''' <remarks></remarks>
        Dim SecTarRateCount As Single?()

#End Region

#Region "Other econ variables"

#End Region

#Region "HH Levels"

#End Region

#Region "Per capita"

        ''' <summary>
        ''' per capita GDP based growth rate loaded in only one time (-10)
        ''' </summary>
        ''' <remarks></remarks>
        Dim bLoadGDPR As Boolean

#End Region

        '/c/ temporary GDP value


        '********


        'make a copy of the Input/output multipliers on the fly for each country 
        Dim iotab(,,) As Single

        ''' <summary>
        ''' Declared with Dim, so like every other Dim field in this class it is Private and visible
        ''' only inside EconomicAggregator. The field is Nothing until a dictionary is assigned to
        ''' it.
        ''' </summary>
        Dim EnMul As Dictionary(Of String, Single?)
        ''' <summary>
        ''' The explicit Private keyword gives the same access as Dim at class level. The value is
        ''' an array per key, so both the key lookup and the array index have to be in range.
        ''' </summary>
        Private IOMatMul As Dictionary(Of String, Single?())

        ''' <summary>
        ''' This is an array per key, as in IOMatMul. The field itself is Nothing until it is
        ''' assigned, so reading it first throws NullReferenceException.
        ''' </summary>
        Dim pcons As Dictionary(Of String, Single?())


        ''' <summary>
        ''' An Integer field starts at 0 until it is assigned. Any loop or division that uses it
        ''' before then either runs zero times or divides by zero.
        ''' </summary>
        Private YearsHistGDP As Integer

#Region "Infrastructure"


        ''' <summary>
        ''' computed variable to input into POVRATE
        ''' </summary>
        ''' <remarks>Index: Year, country iso-3</remarks>
        Dim CPOVRATEMALE As Dictionary(Of String, Dictionary(Of Integer, Single?))

        ''' <summary>
        ''' computed variable to input into POVRATE
        ''' </summary>
        ''' <remarks>Index: Year, country iso-3</remarks>
        Dim CPOVRATEFEMALE As Dictionary(Of String, Dictionary(Of Integer, Single?))

        ''' <summary>
        ''' computed variable to input into POVRATE
        ''' </summary>
        ''' <remarks>Index: Year, country iso-3</remarks>
        Dim CPOVRATEBOTHSEXES As Dictionary(Of String, Dictionary(Of Integer, Single?))

        ''' <summary>
        ''' computed variable to input into POVRATE
        ''' </summary>
        ''' <remarks>Index: Year, country iso-3</remarks>
        Dim CPOVGNDRATIO As Dictionary(Of String, Dictionary(Of Integer, Single?))

        ''' <summary>
        ''' Percent of Male population below the national poverty line
        ''' </summary>
        ''' <remarks>Index: by-age</remarks>
        Dim POVRATEMALE(,) As Single
        ''' <summary>
        ''' Percent of Female population below the national poverty line
        ''' </summary>
        ''' <remarks>Index: by-age</remarks>
        Dim POVRATEFEMALE(,) As Single
        ''' <summary>
        ''' Percent of total population below the national poverty line
        ''' </summary>
        ''' <remarks>Index: by-age</remarks>
        Dim POVRATEBOTHSEXES(,) As Single

#End Region

        ''' <summary>
        ''' country uses for poverty data - 4/15/14
        ''' </summary>
        ''' <remarks>Index: <see cref="Economy.PopPovAGFemale"/> country iso-3</remarks>
        Dim CPopPovAGFemale As Dictionary(Of String, Dictionary(Of Integer, Single?))

        ''' <summary>
        ''' country uses for poverty data - 4/15/14; set the fractions of those in poverty in a particular age group
        ''' </summary>
        ''' <remarks>Index: <see cref="Economy.PopPovAGFemale"/></remarks>
        Dim CPopPovAGMale As Dictionary(Of String, Dictionary(Of Integer, Single?))

        ''' <summary>
        ''' country uses for poverty data - 4/15/14
        ''' </summary>
        ''' <remarks>Index: <see cref="Economy.PopPovAGFemale"/></remarks>
        Dim CPopPovAGBothSexes As Dictionary(Of String, Dictionary(Of Integer, Single?))

        ''' <summary>
        ''' country uses for poverty data - 4/15/14; set the fractions of those in poverty in a particular age group
        ''' </summary>
        ''' <remarks>Index: <see cref="Economy.PopPovAGFemale"/></remarks>
        Dim PopPovAGFemale(,) As Single

        ''' <summary>
        ''' country uses for poverty data - 4/15/14; set the fractions of those in poverty in a particular age group
        ''' </summary>
        ''' <remarks>Index: <see cref="Economy.PopPovAGFemale"/></remarks>
        Dim PopPovAGMale(,) As Single


        ''' <summary>
        ''' Poverty gap, in terms of % of poverty line,  using currency that is set to PPP basis(defined as 3.20) poverty condition
        ''' </summary>
        ''' <remarks>Index: country iso-3</remarks>
        Dim CINCOMELT32 As IDictionary(Of String, Single?)


        ''' <summary>
        ''' computed variable to input into POVRATE
        ''' </summary>
        ''' <remarks>Index: country iso-3</remarks>
        Dim CPOVRATEMALE32 As Dictionary(Of String, Dictionary(Of Integer, Single?))

        ''' <summary>
        ''' computed variable to input into POVRATE
        ''' </summary>
        ''' <remarks>Index: country iso-3</remarks>
        Dim CPOVRATEFEMALE32 As Dictionary(Of String, Dictionary(Of Integer, Single?))

        ''' <summary>
        ''' computed variable to input into POVRATE
        ''' </summary>
        ''' <remarks>Index: country iso-3</remarks>
        Dim CPOVRATEBOTHSEXES32 As Dictionary(Of String, Dictionary(Of Integer, Single?))

        ''' <summary>
        ''' computed variable to input into POVRATE
        ''' </summary>
        ''' <remarks>Index: country iso-3</remarks>
        Dim CPOVGNDRATIO32 As Dictionary(Of String, Dictionary(Of Integer, Single?))

        ''' <summary>
        ''' Percent of Male population below the national poverty line
        ''' </summary>
        ''' <remarks>Index: by-age</remarks>
        Dim POVRATEMALE32(,) As Single

        ''' <summary>
        ''' Percent of Female population below the national poverty line
        ''' </summary>
        ''' <remarks>Index: by-age</remarks>
        Dim POVRATEFEMALE32(,) As Single

        ''' <summary>
        ''' Percent of total population below the national poverty line
        ''' </summary>
        ''' <remarks>Index: by-age</remarks>
        Dim POVRATEBOTHSEXES32(,) As Single

        ''' <summary>
        ''' Poverty gap, in terms of % of poverty line,  using $5.50 currency that is set to 1990$, converted to the reporting year basis (defined $ of 1990)
        ''' </summary>
        ''' <remarks>Index: country iso-3</remarks>
        Dim CINCOMELT55 As IDictionary(Of String, Single?)


        ''' <summary>
        ''' computed variable to input into POVRATE
        ''' </summary>
        ''' <remarks>Index: country iso-3</remarks>
        Dim CPOVRATEMALE55 As Dictionary(Of String, Dictionary(Of Integer, Single?))

        ''' <summary>
        ''' computed variable to input into POVRATE
        ''' </summary>
        ''' <remarks>Index: country iso-3</remarks>
        Dim CPOVRATEFEMALE55 As Dictionary(Of String, Dictionary(Of Integer, Single?))

        ''' <summary>
        ''' computed variable to input into POVRATE
        ''' </summary>
        ''' <remarks>Index: country iso-3</remarks>
        Dim CPOVRATEBOTHSEXES55 As Dictionary(Of String, Dictionary(Of Integer, Single?))

        ''' <summary>
        ''' computed variable to input into POVRATE
        ''' </summary>
        ''' <remarks>Index: country iso-3</remarks>
        Dim CPOVGNDRATIO55 As Dictionary(Of String, Dictionary(Of Integer, Single?))
        ''' <summary>
        ''' Percent of Male population below the national poverty line
        ''' </summary>
        ''' <remarks>Index: by-age</remarks>
        Dim POVRATEMALE55(,) As Single
        ''' <summary>
        ''' Percent of Female population below the national poverty line
        ''' </summary>
        ''' <remarks>Index: by-age</remarks>
        Dim POVRATEFEMALE55(,) As Single
        ''' <summary>
        ''' Percent of total population below the national poverty line
        ''' </summary>
        ''' <remarks>Index: by-age</remarks>
        Dim POVRATEBOTHSEXES55(,) As Single

        ''' <summary>
        ''' nation level poverty gap, used for POVGAPNPL variable
        ''' </summary>
        ''' <remarks></remarks>
        Dim CPOVGAPNPL As IDictionary(Of String, Single?)

        ''' <summary>
        ''' per capital income for the purposes of calculating the Povert gap (National poverty line data)
        ''' </summary>
        ''' <remarks></remarks>
        Dim CINCOMELTNPL As IDictionary(Of String, Single?)

        ''' <summary>
        ''' exogenous NPL poverty rate for male
        ''' </summary>
        ''' <remarks>Index: country iso-3</remarks>
        Dim CPOVRATEMALENPL As Dictionary(Of String, Dictionary(Of Integer, Single?))

        ''' <summary>
        '''exogenous NPL poverty rate for female
        ''' </summary>
        ''' <remarks>Index: country iso-3</remarks>
        Dim CPOVRATEFEMALENPL As Dictionary(Of String, Dictionary(Of Integer, Single?))

        ''' <summary>
        ''' exogenous NPL poverty rate for total sexes
        ''' </summary>
        ''' <remarks>Index: country iso-3</remarks>
        Dim CPOVRATEBOTHSEXESNPL As Dictionary(Of String, Dictionary(Of Integer, Single?))

        ''' <summary>
        ''' exogenous NPL poverty rate gender ratio
        ''' </summary>
        ''' <remarks>Index: country iso-3</remarks>
        Dim CPOVGNDRATIONPL As Dictionary(Of String, Dictionary(Of Integer, Single?))

        ''' <summary>
        ''' Temporary variable, used later to load in data for Poverty rates later CPOVRATEMALENPL, CPOVRATEFEMALENPL, CPOVRATEBOTHSEXESNPL; doesn't need housing; January 4th, 2019
        ''' </summary>
        ''' <remarks>Index: <see cref="AgeDistributions.RowNameLongs"/>, country iso-3</remarks>
        Dim Cpovnational As IDictionary(Of String, Single?)

        ''' <summary>
        ''' Exogenous National Poverty rate for Male
        ''' </summary>
        ''' <remarks>Index: by-age</remarks>
        Dim POVRATEMALENPL(,) As Single

        ''' <summary>
        ''' Exogenous National Poverty rate for Female
        ''' </summary>
        ''' <remarks>Index: by-age</remarks>
        Dim POVRATEFEMALENPL(,) As Single

        ''' <summary>
        ''' Exogenous National Poverty rate for BothSexes
        ''' </summary>
        ''' <remarks>Index: by-age</remarks>
        Dim POVRATEBOTHSEXESNPL(,) As Single

        ''' <summary>
        ''' A nullable value per key; Nothing marks a missing entry.
        ''' </summary>
        Dim CPOPFOREIGNIN As IDictionary(Of String, Single?)
        Dim CPOPFOREIGNOUT As IDictionary(Of String, Single?)
        ''' <summary>
        ''' A nullable value per key; Nothing marks a missing entry.
        ''' </summary>
        Dim CMIGRANTSIN As IDictionary(Of String, Single?)
        Dim CMIGRANTSOUT As IDictionary(Of String, Single?)

        'just recordkeeping for some migration variables
        Dim MIGRATEIN2, MIGRATEOUT2 As IDictionary(Of Integer, Single?)
        'end-of-section migration variables - 20150205

        'add in some migration initialization variables - 20150203
        Dim CXDYAD, CMDYAD As Dictionary(Of String, Dictionary(Of String, Single?))
        'NEW Migration calibration variables
        Dim CXDYADAGR, CMDYADAGR, CXDYADENE, CMDYADENE, CXDYADICT, CMDYADICT As Dictionary(Of String, Dictionary(Of String, Single?))
        ''' <summary>
        ''' Each field is keyed by two strings, an outer key and then an inner key. The Dictionary
        ''' indexer throws KeyNotFoundException for a missing key at either level. Use TryGetValue
        ''' or ContainsKey at both levels when a pair may be absent.
        ''' </summary>
        Dim CXDYADMAN, CMDYADMAN, CXDYADMAT, CMDYADMAT, CXDYADSER, CMDYADSER As Dictionary(Of String, Dictionary(Of String, Single?))
        ''' <summary>
        ''' Keyed by two strings, like the fields above. Nothing is stored for the (a, b) pair does
        ''' not imply anything about (b, a), because each order is a separate entry and is only
        ''' present if it was added.
        ''' </summary>
        Dim CDistance As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CX, CM As Dictionary(Of String, Single?)

        ''' <summary>
        ''' Keyed by two strings with one nullable value per pair. A missing inner key throws on
        ''' indexer access, while a present key whose value is Nothing returns Nothing.
        ''' </summary>
        Dim CXDYADMIL, CMDYADMIL As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CXDYADFDI, CMDYADFDI As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CXDYADAID, CMDYADAID As Dictionary(Of String, Dictionary(Of String, Single?))
        ''' <summary>
        ''' Keyed by two strings, like the other dyadic dictionaries, with the same lookup rules at
        ''' both levels.
        ''' </summary>
        Dim CDYADPOPFOREIGN As Dictionary(Of String, Dictionary(Of String, Single?))


        ''' <summary>
        ''' Keyed by two strings. Each outer key owns its own inner dictionary, so adding a pair
        ''' under one outer key does not create the matching inner dictionary under any other key.
        ''' </summary>
        Dim CXDYADLOR, CMDYADLOR As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDYADIGO As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDYADTREATY As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDYADALLIANCE As Dictionary(Of String, Dictionary(Of String, Single?))
        ''' <summary>
        ''' Same two-level key shape and lookup rules as the dyadic fields above.
        ''' </summary>
        Dim CBANDWIDTH As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDEPENDENCE As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CINFLUENCE As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDYADMILMSTOCK As Dictionary(Of String, Dictionary(Of String, Single?))

        '4 dimensional problem; take one dimension out by making it into a dictionary where the 4th dimension is simply an array
        Dim CMIDBIN As Dictionary(Of String, Dictionary(Of String, Single?))
        ''' <summary>
        ''' Unlike CMIDBIN, the inner value here is an array for each pair. Each array can have its
        ''' own length, and its elements can be Nothing independently of one another.
        ''' </summary>
        Dim CMIDBINYrs As Dictionary(Of String, Dictionary(Of String, Single?()))
        ''' <summary>
        ''' The tariff and trade-complement fields below all share this two-level key shape with one
        ''' nullable value per pair. Missing keys throw on indexer access at either level.
        ''' </summary>
        Dim CDYADTARIFFRATEAGR As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDYADTARIFFRATEENE As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDYADTARIFFRATEICT As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDYADTARIFFRATEMAT As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDYADTARIFFRATEMAN As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDYADTARIFFRATESER As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDYADTRADECOMPLEMENTAGR As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDYADTRADECOMPLEMENTENE As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDYADTRADECOMPLEMENTICT As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDYADTRADECOMPLEMENTMAT As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDYADTRADECOMPLEMENTMAN As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDYADTRADECOMPLEMENTSER As Dictionary(Of String, Dictionary(Of String, Single?))
        ''' <summary>
        ''' Same two-level shape as the per-sector fields above it, with one nullable value per
        ''' pair.
        ''' </summary>
        Dim CDYADTRADECOMPLEMENTTOT As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDYADTARIFFRATETOT As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDYADTRADEAGREEMENTINDEX As Dictionary(Of String, Dictionary(Of String, Single?))

        ''' <summary>
        ''' Each pair maps to an array. The type fixes neither the array's length nor any link
        ''' between that length and the array stored for another pair.
        ''' </summary>
        Dim CXDYADMIGRANTYRS As Dictionary(Of String, Dictionary(Of String, Single?()))
        Dim CDYADMIGVOLYRS As Dictionary(Of String, Dictionary(Of String, Single?()))
        ''' <summary>
        ''' One nullable value per pair. CMDYADMIGRANT below has the same shape, but nothing in the
        ''' declarations keeps the keys of the two fields aligned.
        ''' </summary>
        Dim CXDYADMIGRANT As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CMDYADMIGRANT As Dictionary(Of String, Dictionary(Of String, Single?))
        ''' <summary>
        ''' One nullable value per pair, with the same two-level lookup rules as the other dyadic
        ''' fields.
        ''' </summary>
        Dim CDYADMIGRANTFORCED As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDYADMIGRANTFORCEDRETURN As Dictionary(Of String, Dictionary(Of String, Single?))

        ''' <summary>
        ''' An array per pair, like CXDYADMIGRANTYRS. Each pair's array is allocated separately.
        ''' </summary>
        Dim CDYADMIGRANTFORCEDYRS As Dictionary(Of String, Dictionary(Of String, Single?()))
        Dim CDYADMIGRANTFORCEDRETURNYRS As Dictionary(Of String, Dictionary(Of String, Single?()))
        ''' <summary>
        ''' One nullable value per pair; Nothing marks a missing entry.
        ''' </summary>
        Dim CDYADPOPFOREIGNFORCED As Dictionary(Of String, Dictionary(Of String, Single?))

        ''' <summary>
        ''' An array per pair. Bounds come from whichever code builds each array, not from the
        ''' dictionary.
        ''' </summary>
        Dim CDyadPreForcedMigPct As Dictionary(Of String, Dictionary(Of String, Single?()))
        Dim CDyadPreVolMigPct As Dictionary(Of String, Dictionary(Of String, Single?()))

        ''' <summary>
        ''' One nullable value per pair, whereas the two fields above hold an array per pair.
        ''' </summary>
        Dim CDyadPreForcedMigPctAvg As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim CDyadPreVolMigPctAvg As Dictionary(Of String, Dictionary(Of String, Single?))

        ''' <summary>
        ''' Keyed by two strings with one nullable value per pair. cagedstF below has the same
        ''' shape, and each field is allocated separately.
        ''' </summary>
        Dim cagedstM As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim cagedstF As Dictionary(Of String, Dictionary(Of String, Single?))

    End Class

End Module
