Option Strict Off
Imports ifs.Commons.ScaleConstants
Imports System.Linq
Imports ifs.Commons
Imports IFs.Data
Imports IFs.Data.Service

Partial Public Module Economy
    Partial Public Class EconomicAggregator
        Inherits Commons.GdpWeightedAverageAggregator

        '--------------------------------------------poverty----------------------------------------
        Private Sub RecomputePovertyOutput(cntx As IRebuildFacade)
            Dim UseCountryKey As Boolean = False
            Dim divideChangeKey As Boolean = False
            ' Both tables are keyed by country, then by "Cohort" plus the cohort number.
            cagedstM = cntx.Fetch(Of Dictionary(Of String, Dictionary(Of String, Single?)))("cagedstM")
            ' Both cohort tables must be in place before the population sums below, which index
            ' them for every country and every cohort number.
            cagedstF = cntx.Fetch(Of Dictionary(Of String, Dictionary(Of String, Single?)))("cagedstF")
            ' The counters i and c are shared by every loop below. Each For resets them, and no
            ' step reads them after a loop ends, so the blocks can be reordered without changing
            ' what the counters mean.
            Dim i, c As Integer
            ' All of these arrays are indexed 1 to 11 by age group; index 0 is unused.
            Dim pL(11), qL(11), pLINCOMELT215(11), qLINCOMELT215(11), pLINCOMELT19(11), qLINCOMELT19(11), pLNPL(11), qLNPL(11) As Single?
            'set up age group limits
            agStart(1) = 1
            ' agStart and agEnd are inclusive cohort bounds. They drive the population sums in the
            ' country loop below and are passed unchanged to every ReadPovertyAgeGroup and
            ' ReadPovertyAgeSex call, so changing a bound changes both the weights and the rates
            ' read for that group. Groups 1 to 3 each hold a single cohort.
            agEnd(1) = 1
            AGName(1) = "0-4"
            agStart(2) = 2
            agEnd(2) = 2
            AGName(2) = "5-9"
            agStart(3) = 3
            agEnd(3) = 3
            AGName(3) = "10-14"
            agStart(4) = 4
            ' Group 4 joins cohorts 4 and 5. Cohort 1 is ages 0-4, so each cohort is a 5-year
            ' band.
            agEnd(4) = 5
            AGName(4) = "15-24"
            agStart(5) = 6
            ' Group 5 joins cohorts 6 and 7. With 5-year cohorts starting at age 0, cohort 6
            ' covers 25-29 and cohort 7 covers 30-34.
            agEnd(5) = 7
            AGName(5) = "25-34"
            agStart(6) = 8
            agEnd(6) = 8
            AGName(6) = "35-39"
            agStart(7) = 9
            ' Group 7 joins cohort 9 (40-44) and cohort 10 (45-49), which matches its 40-49 label.
            agEnd(7) = 10
            AGName(7) = "40-49"
            agStart(8) = 11
            agEnd(8) = 11
            AGName(8) = "50-54"
            agStart(9) = 12
            agEnd(9) = 12
            AGName(9) = "55-59"
            ' Cohort k covers ages 5(k − 1) to 5k − 1, so cohort 13 covers 60-64 and is the first
            ' cohort of the open-ended group.
            agStart(10) = 13
            ' The open-ended group runs to the last cohort, so its span follows NCohorts.
            agEnd(10) = cntx.NCohorts
            AGName(10) = "60 and over"
            ' Group 11 overlaps groups 1 to 10, so with at least 13 cohorts its population equals
            ' the sum of the ten other groups. Its both-sexes base rate is read from the AllAges
            ' columns rather than summed from the other groups.
            agStart(11) = 1
            ' All ages spans every cohort, so the group 11 population is the total of all cohorts.
            agEnd(11) = cntx.NCohorts
            AGName(11) = "All ages"
            'read in and aggregate data
            Using povdata As New IFsContext
                Dim rec0 As GlobalParameters
                Dim rec1 As PovAgeSexGeneric
                Dim povcode As String
                Dim ftr As Single
                Dim ftrPPP As Single
                ' icount is reset to 1 before each of the three line blocks and is read only by
                ' their branch tests.
                Dim icount As Integer
                ' Single() throws if the parameter row is missing or duplicated. The same holds
                ' for each named PovAgeSexGeneric row below.
                rec0 = povdata.GlobalParameters.Where(Function(g) g.ParameterName = "POVAGESEXGENERIC").Single()
                ' A value of 1 forces generic multiples for every both-sexes value and the generic
                ' sex ratio in the final ratio step.
                DeclareVars.povagesexgeneric = rec0.Value
                ' Each named row supplies one value per age group in the same column order, a0_4
                ' through AllAges, and these map to indices 1 to 11. The values from this row are
                ' the multiples used by the generic both-sexes fill below.
                rec1 = povdata.PovAgeSexGeneric.Where(Function(g) g.Name = "Multiple of All Ages").Single()
                pL(1) = rec1.a0_4
                pL(2) = rec1.a5_9
                pL(3) = rec1.a10_14
                pL(4) = rec1.a15_24
                pL(5) = rec1.a25_34
                pL(6) = rec1.a35_39
                pL(7) = rec1.a40_49
                pL(8) = rec1.a50_54
                pL(9) = rec1.a55_59
                pL(10) = rec1.a60andOver
                pL(11) = rec1.AllAges
                ' Unlike the multiple rows, this generic sex ratio is read only in the final ratio
                ' step. There it replaces the survey ratio for any group that lacks either sex
                ' rate.
                rec1 = povdata.PovAgeSexGeneric.Where(Function(g) g.Name = "Sex Ratio (Female/Male)").Single()
                qL(1) = rec1.a0_4
                qL(2) = rec1.a5_9
                qL(3) = rec1.a10_14
                qL(4) = rec1.a15_24
                qL(5) = rec1.a25_34
                qL(6) = rec1.a35_39
                qL(7) = rec1.a40_49
                qL(8) = rec1.a50_54
                qL(9) = rec1.a55_59
                qL(10) = rec1.a60andOver
                qL(11) = rec1.AllAges
                ' The "32" rows feed the 3.20/3.65 line under either dollar year.
                rec1 = povdata.PovAgeSexGeneric.Where(Function(g) g.Name = "Multiple of All Ages 32").Single()
                pLINCOMELT215(1) = rec1.a0_4
                pLINCOMELT215(2) = rec1.a5_9
                pLINCOMELT215(3) = rec1.a10_14
                pLINCOMELT215(4) = rec1.a15_24
                pLINCOMELT215(5) = rec1.a25_34
                pLINCOMELT215(6) = rec1.a35_39
                pLINCOMELT215(7) = rec1.a40_49
                pLINCOMELT215(8) = rec1.a50_54
                pLINCOMELT215(9) = rec1.a55_59
                pLINCOMELT215(10) = rec1.a60andOver
                pLINCOMELT215(11) = rec1.AllAges
                rec1 = povdata.PovAgeSexGeneric.Where(Function(g) g.Name = "Sex Ratio (Female/Male) 32").Single()
                qLINCOMELT215(1) = rec1.a0_4
                qLINCOMELT215(2) = rec1.a5_9
                qLINCOMELT215(3) = rec1.a10_14
                qLINCOMELT215(4) = rec1.a15_24
                qLINCOMELT215(5) = rec1.a25_34
                qLINCOMELT215(6) = rec1.a35_39
                qLINCOMELT215(7) = rec1.a40_49
                qLINCOMELT215(8) = rec1.a50_54
                qLINCOMELT215(9) = rec1.a55_59
                qLINCOMELT215(10) = rec1.a60andOver
                qLINCOMELT215(11) = rec1.AllAges
                ' The "55" rows feed the 5.50/6.85 line.
                rec1 = povdata.PovAgeSexGeneric.Where(Function(g) g.Name = "Multiple of All Ages 55").Single()
                pLINCOMELT19(1) = rec1.a0_4
                pLINCOMELT19(2) = rec1.a5_9
                pLINCOMELT19(3) = rec1.a10_14
                pLINCOMELT19(4) = rec1.a15_24
                pLINCOMELT19(5) = rec1.a25_34
                pLINCOMELT19(6) = rec1.a35_39
                pLINCOMELT19(7) = rec1.a40_49
                pLINCOMELT19(8) = rec1.a50_54
                pLINCOMELT19(9) = rec1.a55_59
                pLINCOMELT19(10) = rec1.a60andOver
                pLINCOMELT19(11) = rec1.AllAges
                rec1 = povdata.PovAgeSexGeneric.Where(Function(g) g.Name = "Sex Ratio (Female/Male) 55").Single()
                qLINCOMELT19(1) = rec1.a0_4
                qLINCOMELT19(2) = rec1.a5_9
                qLINCOMELT19(3) = rec1.a10_14
                qLINCOMELT19(4) = rec1.a15_24
                qLINCOMELT19(5) = rec1.a25_34
                qLINCOMELT19(6) = rec1.a35_39
                qLINCOMELT19(7) = rec1.a40_49
                qLINCOMELT19(8) = rec1.a50_54
                qLINCOMELT19(9) = rec1.a55_59
                qLINCOMELT19(10) = rec1.a60andOver
                qLINCOMELT19(11) = rec1.AllAges
                ' The NPL rows feed the national poverty line.
                rec1 = povdata.PovAgeSexGeneric.Where(Function(g) g.Name = "Multiple of All Ages NPL").Single()
                pLNPL(1) = rec1.a0_4
                pLNPL(2) = rec1.a5_9
                pLNPL(3) = rec1.a10_14
                pLNPL(4) = rec1.a15_24
                pLNPL(5) = rec1.a25_34
                pLNPL(6) = rec1.a35_39
                pLNPL(7) = rec1.a40_49
                pLNPL(8) = rec1.a50_54
                pLNPL(9) = rec1.a55_59
                pLNPL(10) = rec1.a60andOver
                pLNPL(11) = rec1.AllAges
                rec1 = povdata.PovAgeSexGeneric.Where(Function(g) g.Name = "Sex Ratio (Female/Male) NPL").Single()
                qLNPL(1) = rec1.a0_4
                qLNPL(2) = rec1.a5_9
                qLNPL(3) = rec1.a10_14
                qLNPL(4) = rec1.a15_24
                qLNPL(5) = rec1.a25_34
                qLNPL(6) = rec1.a35_39
                qLNPL(7) = rec1.a40_49
                qLNPL(8) = rec1.a50_54
                qLNPL(9) = rec1.a55_59
                qLNPL(10) = rec1.a60andOver
                qLNPL(11) = rec1.AllAges
                'get age data that remains constant (not pol adjusted)
                For Each cen As String In cntx.Regionalization.Keys
                    ' Dictionary.Add throws on an existing key, so these per-country collections
                    ' must be empty when this runs.
                    CPopPovAGFemale.Add(cen, New Dictionary(Of Integer, Single?))
                    CPopPovAGMale.Add(cen, New Dictionary(Of Integer, Single?))
                    CPopPovAGBothSexes.Add(cen, New Dictionary(Of Integer, Single?))
                    CPOVRATEMALE.Add(cen, New Dictionary(Of Integer, Single?))
                    CPOVRATEFEMALE.Add(cen, New Dictionary(Of Integer, Single?))
                    CPOVRATEBOTHSEXES.Add(cen, New Dictionary(Of Integer, Single?))
                    ' Every group slot is added up front so that later code can use the indexer
                    ' and +=. Population slots start at 0 so that the cohort sums accumulate. Rate
                    ' slots start at Nothing, which the fill loops below read as "not yet filled".
                    For i = 1 To 11
                        CPopPovAGFemale(cen).Add(i, 0)
                        CPopPovAGMale(cen).Add(i, 0)
                        CPopPovAGBothSexes(cen).Add(i, 0)
                        ' This sums 5-year cohorts into each group. Every "Cohort" key from 1 to
                        ' NCohorts must exist in both cohort tables for each country.
                        For c = agStart(i) To agEnd(i)
                            ' The additions use Single? arithmetic. A Nothing cohort value turns
                            ' that group's population into Nothing instead of raising an error,
                            ' and the combined population below then becomes Nothing too.
                            CPopPovAGFemale(cen)(i) += cagedstF(cen)("Cohort" & c.ToString)
                            CPopPovAGMale(cen)(i) += cagedstM(cen)("Cohort" & c.ToString)
                        Next
                        CPopPovAGBothSexes(cen)(i) = CPopPovAGFemale(cen)(i) + CPopPovAGMale(cen)(i)
                        ' The base rate slots are created here for each country. The 3.20, 5.50
                        ' and national-line tables get their own Nothing-filled slots later in the
                        ' method.
                        CPOVRATEMALE(cen). _
                            Add(i, Nothing)
                        CPOVRATEFEMALE(cen). _
                            Add(i, Nothing)
                        CPOVRATEBOTHSEXES(cen). _
                            Add(i, Nothing)
                    Next
                Next
                'get data
                If cntx.HistoricMode = False Then
                    ' Rows are scanned in the order the table returns them, and that order decides
                    ' which duplicate row supplies a country's values.
                    For Each datev2 As PovRateAgeBothSexes In povdata.PovRateAgeBothSexes.AsEnumerable()
                        ' Only a Nothing slot is filled, so the first row for a country wins and
                        ' later duplicates are ignored. A country missing from the Regionalization
                        ' keys throws KeyNotFoundException.
                        If CPOVRATEBOTHSEXES(datev2.Country)(1) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev2.Country)(1) = datev2.a0_4
                        If CPOVRATEBOTHSEXES(datev2.Country)(2) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev2.Country)(2) = datev2.a5_9
                        If CPOVRATEBOTHSEXES(datev2.Country)(3) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev2.Country)(3) = datev2.a10_14
                        If CPOVRATEBOTHSEXES(datev2.Country)(4) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev2.Country)(4) = datev2.a15_24
                        If CPOVRATEBOTHSEXES(datev2.Country)(5) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev2.Country)(5) = datev2.a25_34
                        If CPOVRATEBOTHSEXES(datev2.Country)(6) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev2.Country)(6) = datev2.a35_39
                        If CPOVRATEBOTHSEXES(datev2.Country)(7) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev2.Country)(7) = datev2.a40_49
                        If CPOVRATEBOTHSEXES(datev2.Country)(8) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev2.Country)(8) = datev2.a50_54
                        If CPOVRATEBOTHSEXES(datev2.Country)(9) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev2.Country)(9) = datev2.a55_59
                        If CPOVRATEBOTHSEXES(datev2.Country)(10) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev2.Country)(10) = datev2.a60andOver
                        If CPOVRATEBOTHSEXES(datev2.Country)(11) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev2.Country)(11) = datev2.AllAges
                        ' The fallback runs inside the row loop, so only countries with at least
                        ' one row get it. A country absent from the table keeps Nothing in all
                        ' eleven slots here. A Nothing column in a row reaches this loop as a
                        ' Nothing slot and is replaced.
                        For i = 1 To 11
                            If CPOVRATEBOTHSEXES(datev2.Country)(i) Is Nothing _
                                    Or DeclareVars.povagesexgeneric = 1 Then
                                ' The base line follows the constant-dollar year: 1.90 for 2011
                                ' dollars and 2.15 otherwise, matching ftrPPP below.
                                If ConstantDollarsYear = 2011 Then
                                    ' Example: pL 1.2 with CINCOMELT19 30 and CPOP 100 gives 1.2 ×
                                    ' 100 × 30 / 100 = 36, a 36% rate for that group. The ratio
                                    ' CINCOMELT19/CPOP becomes a percentage and is scaled by the
                                    ' group's multiple.
                                    CPOVRATEBOTHSEXES(datev2.Country)(i) = _
                                        pL(i) * 100 * CINCOMELT19(datev2.Country) / CPOP(datev2.Country)
                                Else
                                    CPOVRATEBOTHSEXES(datev2.Country)(i) = _
                                        pL(i) * 100 * CINCOMELT215(datev2.Country) / CPOP(datev2.Country)
                                End If
                            End If
                        Next
                    Next
                Else
                    ' This is the same fill as above, taken from the historic table.
                    For Each datev1 As PovRateAgeBothSexesHist In povdata.PovRateAgeBothSexesHist.AsEnumerable()
                        ' The historic table is read with the same first-row-wins rule. Switching
                        ' HistoricMode therefore changes only the source of the rows, not how gaps
                        ' are filled.
                        If CPOVRATEBOTHSEXES(datev1.Country)(1) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev1.Country)(1) = datev1.a0_4
                        If CPOVRATEBOTHSEXES(datev1.Country)(2) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev1.Country)(2) = datev1.a5_9
                        If CPOVRATEBOTHSEXES(datev1.Country)(3) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev1.Country)(3) = datev1.a10_14
                        If CPOVRATEBOTHSEXES(datev1.Country)(4) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev1.Country)(4) = datev1.a15_24
                        If CPOVRATEBOTHSEXES(datev1.Country)(5) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev1.Country)(5) = datev1.a25_34
                        If CPOVRATEBOTHSEXES(datev1.Country)(6) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev1.Country)(6) = datev1.a35_39
                        If CPOVRATEBOTHSEXES(datev1.Country)(7) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev1.Country)(7) = datev1.a40_49
                        If CPOVRATEBOTHSEXES(datev1.Country)(8) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev1.Country)(8) = datev1.a50_54
                        If CPOVRATEBOTHSEXES(datev1.Country)(9) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev1.Country)(9) = datev1.a55_59
                        If CPOVRATEBOTHSEXES(datev1.Country)(10) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev1.Country)(10) = datev1.a60andOver
                        If CPOVRATEBOTHSEXES(datev1.Country)(11) Is Nothing Then _
                                CPOVRATEBOTHSEXES(datev1.Country)(11) = datev1.AllAges
                        For i = 1 To 11
                            If CPOVRATEBOTHSEXES(datev1.Country)(i) Is Nothing _
                                    Or DeclareVars.povagesexgeneric = 1 Then
                                If ConstantDollarsYear = 2011 Then
                                    CPOVRATEBOTHSEXES(datev1.Country)(i) = _
                                        pL(i) * 100 * CINCOMELT19(datev1.Country) / CPOP(datev1.Country)
                                Else
                                    CPOVRATEBOTHSEXES(datev1.Country)(i) = _
                                        pL(i) * 100 * CINCOMELT215(datev1.Country) / CPOP(datev1.Country)
                                End If
                            End If
                        Next
                    Next
                End If
                If ConstantDollarsYear = 2011 Then
                    ' Normalization runs once per country, after every row has been read, so it
                    ' sees the final survey or fallback values. It is called for all
                    ' Regionalization keys, including countries whose slots are still Nothing.
                    For Each cen As String In cntx.Regionalization.Keys
                        ' Normalization uses the same income-below-line total that the generic
                        ' fill used for this dollar year.
                        PovertyNormalizeAgeGroupFromPopNRate(cen, CPOVRATEBOTHSEXES, CPopPovAGBothSexes, _
                                                             CINCOMELT19(cen), 90)
                    Next
                Else
                    For Each cen As String In cntx.Regionalization.Keys
                        PovertyNormalizeAgeGroupFromPopNRate(cen, CPOVRATEBOTHSEXES, CPopPovAGBothSexes, _
                                                         CINCOMELT215(cen), 90)
                    Next
                End If
                If cntx.HistoricMode = False Then
                    ' Male and female survey rates get no generic fallback here. Missing groups
                    ' stay Nothing until the ratio step after the Using block.
                    For Each datem1 As PovRateAgeMale In povdata.PovRateAgeMale.AsEnumerable()
                        ' The male table uses the same first-row-wins rule as the both-sexes fill,
                        ' and a country missing from the Regionalization keys throws here as well.
                        If CPOVRATEMALE(datem1.Country)(1) Is Nothing Then _
                                CPOVRATEMALE(datem1.Country)(1) = datem1.a0_4
                        If CPOVRATEMALE(datem1.Country)(2) Is Nothing Then _
                                CPOVRATEMALE(datem1.Country)(2) = datem1.a5_9
                        If CPOVRATEMALE(datem1.Country)(3) Is Nothing Then _
                                CPOVRATEMALE(datem1.Country)(3) = datem1.a10_14
                        If CPOVRATEMALE(datem1.Country)(4) Is Nothing Then _
                                CPOVRATEMALE(datem1.Country)(4) = datem1.a15_24
                        If CPOVRATEMALE(datem1.Country)(5) Is Nothing Then _
                                CPOVRATEMALE(datem1.Country)(5) = datem1.a25_34
                        If CPOVRATEMALE(datem1.Country)(6) Is Nothing Then _
                                CPOVRATEMALE(datem1.Country)(6) = datem1.a35_39
                        If CPOVRATEMALE(datem1.Country)(7) Is Nothing Then _
                                CPOVRATEMALE(datem1.Country)(7) = datem1.a40_49
                        If CPOVRATEMALE(datem1.Country)(8) Is Nothing Then _
                                CPOVRATEMALE(datem1.Country)(8) = datem1.a50_54
                        If CPOVRATEMALE(datem1.Country)(9) Is Nothing Then _
                                CPOVRATEMALE(datem1.Country)(9) = datem1.a55_59
                        If CPOVRATEMALE(datem1.Country)(10) Is Nothing Then _
                                CPOVRATEMALE(datem1.Country)(10) = datem1.a60andOver
                        If CPOVRATEMALE(datem1.Country)(11) Is Nothing Then _
                                CPOVRATEMALE(datem1.Country)(11) = datem1.AllAges
                    Next
                Else
                    ' Historic male rows fill the same CPOVRATEMALE table, so the blocks below see
                    ' one set of male base rates whichever mode is active.
                    For Each datem1Hist As PovRateAgeMaleHist In povdata.PovRateAgeMaleHist.AsEnumerable()
                        If CPOVRATEMALE(datem1Hist.Country)(1) Is Nothing Then _
                                CPOVRATEMALE(datem1Hist.Country)(1) = datem1Hist.a0_4
                        If CPOVRATEMALE(datem1Hist.Country)(2) Is Nothing Then _
                                CPOVRATEMALE(datem1Hist.Country)(2) = datem1Hist.a5_9
                        If CPOVRATEMALE(datem1Hist.Country)(3) Is Nothing Then _
                                CPOVRATEMALE(datem1Hist.Country)(3) = datem1Hist.a10_14
                        If CPOVRATEMALE(datem1Hist.Country)(4) Is Nothing Then _
                                CPOVRATEMALE(datem1Hist.Country)(4) = datem1Hist.a15_24
                        If CPOVRATEMALE(datem1Hist.Country)(5) Is Nothing Then _
                                CPOVRATEMALE(datem1Hist.Country)(5) = datem1Hist.a25_34
                        If CPOVRATEMALE(datem1Hist.Country)(6) Is Nothing Then _
                                CPOVRATEMALE(datem1Hist.Country)(6) = datem1Hist.a35_39
                        If CPOVRATEMALE(datem1Hist.Country)(7) Is Nothing Then _
                                CPOVRATEMALE(datem1Hist.Country)(7) = datem1Hist.a40_49
                        If CPOVRATEMALE(datem1Hist.Country)(8) Is Nothing Then _
                                CPOVRATEMALE(datem1Hist.Country)(8) = datem1Hist.a50_54
                        If CPOVRATEMALE(datem1Hist.Country)(9) Is Nothing Then _
                                CPOVRATEMALE(datem1Hist.Country)(9) = datem1Hist.a55_59
                        If CPOVRATEMALE(datem1Hist.Country)(10) Is Nothing Then _
                                CPOVRATEMALE(datem1Hist.Country)(10) = datem1Hist.a60andOver
                        If CPOVRATEMALE(datem1Hist.Country)(11) Is Nothing Then _
                                CPOVRATEMALE(datem1Hist.Country)(11) = datem1Hist.AllAges
                    Next
                End If
                ' The male and female base rates must be read before the 3.20 block. Its lognormal
                ' fit takes CPOVRATEFEMALE and CPOVRATEMALE as the base shares for countries
                ' without survey male rates at that line.
                If cntx.HistoricMode = False Then
                    For Each dataf1 As PovRateAgeFemale In povdata.PovRateAgeFemale.AsEnumerable()
                        If CPOVRATEFEMALE(dataf1.Country)(1) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1.Country)(1) = dataf1.a0_4
                        If CPOVRATEFEMALE(dataf1.Country)(2) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1.Country)(2) = dataf1.a5_9
                        If CPOVRATEFEMALE(dataf1.Country)(3) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1.Country)(3) = dataf1.a10_14
                        If CPOVRATEFEMALE(dataf1.Country)(4) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1.Country)(4) = dataf1.a15_24
                        If CPOVRATEFEMALE(dataf1.Country)(5) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1.Country)(5) = dataf1.a25_34
                        If CPOVRATEFEMALE(dataf1.Country)(6) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1.Country)(6) = dataf1.a35_39
                        If CPOVRATEFEMALE(dataf1.Country)(7) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1.Country)(7) = dataf1.a40_49
                        If CPOVRATEFEMALE(dataf1.Country)(8) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1.Country)(8) = dataf1.a50_54
                        If CPOVRATEFEMALE(dataf1.Country)(9) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1.Country)(9) = dataf1.a55_59
                        If CPOVRATEFEMALE(dataf1.Country)(10) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1.Country)(10) = dataf1.a60andOver
                        If CPOVRATEFEMALE(dataf1.Country)(11) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1.Country)(11) = dataf1.AllAges
                    Next
                Else
                    For Each dataf1Hist As PovRateAgeFemaleHist In povdata.PovRateAgeFemaleHist.AsEnumerable()
                        If CPOVRATEFEMALE(dataf1Hist.Country)(1) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1Hist.Country)(1) = dataf1Hist.a0_4
                        If CPOVRATEFEMALE(dataf1Hist.Country)(2) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1Hist.Country)(2) = dataf1Hist.a5_9
                        If CPOVRATEFEMALE(dataf1Hist.Country)(3) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1Hist.Country)(3) = dataf1Hist.a10_14
                        If CPOVRATEFEMALE(dataf1Hist.Country)(4) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1Hist.Country)(4) = dataf1Hist.a15_24
                        If CPOVRATEFEMALE(dataf1Hist.Country)(5) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1Hist.Country)(5) = dataf1Hist.a25_34
                        If CPOVRATEFEMALE(dataf1Hist.Country)(6) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1Hist.Country)(6) = dataf1Hist.a35_39
                        If CPOVRATEFEMALE(dataf1Hist.Country)(7) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1Hist.Country)(7) = dataf1Hist.a40_49
                        If CPOVRATEFEMALE(dataf1Hist.Country)(8) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1Hist.Country)(8) = dataf1Hist.a50_54
                        If CPOVRATEFEMALE(dataf1Hist.Country)(9) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1Hist.Country)(9) = dataf1Hist.a55_59
                        If CPOVRATEFEMALE(dataf1Hist.Country)(10) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1Hist.Country)(10) = dataf1Hist.a60andOver
                        If CPOVRATEFEMALE(dataf1Hist.Country)(11) Is Nothing Then _
                                CPOVRATEFEMALE(dataf1Hist.Country)(11) = dataf1Hist.AllAges
                    Next
                End If
                ' Slots start at Nothing so that the later test on the male group 1 value can tell
                ' whether ReadPovertyAgeSex found survey data for the country. As with the base
                ' tables, Add throws if a country is already present.
                For Each cen As String In cntx.Regionalization.Keys
                    CPOVRATEBOTHSEXES32.Add(cen, New Dictionary(Of Integer, Single?))
                    CPOVRATEMALE32.Add(cen, New Dictionary(Of Integer, Single?))
                    CPOVRATEFEMALE32.Add(cen, New Dictionary(Of Integer, Single?))
                    CPOVGNDRATIO32.Add(cen, New Dictionary(Of Integer, Single?))
                    For i = 1 To 11
                        CPOVRATEBOTHSEXES32(cen).Add(i, Nothing)
                        CPOVRATEMALE32(cen).Add(i, Nothing)
                        CPOVRATEFEMALE32(cen).Add(i, Nothing)
                        CPOVGNDRATIO32(cen).Add(i, Nothing)
                    Next
                Next
                ' ftr is the target line and ftrPPP the base line, both in dollars a day. The
                ' lognormal fit multiplies each by 365.
                If ConstantDollarsYear = 2011 Then
                    ' povcode is passed to the read methods alongside the table names and is kept
                    ' in step with ftr: 32 with 3.20 for 2011 dollars, and 365 with 3.65
                    ' otherwise.
                    povcode = "32"
                    ftr = 3.2
                    ftrPPP = 1.9
                Else
                    povcode = "365"
                    ftr = 3.65
                    ftrPPP = 2.15
                End If
                ' Historic mode passes empty table names.
                If cntx.HistoricMode Then
                    ' Each read receives three table names, the target rate table, that sex's
                    ' population weights, the group bounds, the line's multiples and povcode. All
                    ' three reads finish before the country loop below, which reconciles the sex
                    ' rates with the both-sexes result.
                    ReadPovertyAgeGroup(povdata, "", "", "", CPOVRATEBOTHSEXES32, CPopPovAGBothSexes, agStart, agEnd, pLINCOMELT215, povcode, cntx)
                Else
                    ReadPovertyAgeGroup(povdata, "PovRateAgeBothSexes32IncLIS", "PovRateAgeBothSexes32LIS", "", CPOVRATEBOTHSEXES32, CPopPovAGBothSexes, agStart, agEnd, pLINCOMELT215, povcode, cntx)
                End If
                If cntx.HistoricMode Then
                    ' The male and female calls differ in the target table, the population table
                    ' and the trailing 1 or 2 argument. The call passing 1 fills the male table
                    ' and the call passing 2 fills the female table.
                    ReadPovertyAgeSex(povdata, "", "", "", CPOVRATEMALE32, CPopPovAGMale, agStart, agEnd, pLINCOMELT215, povcode, 1, cntx)
                Else
                    ReadPovertyAgeSex(povdata, "PovRateAgeMale32IncLIS", "PovRateAgeMale32LIS", "", CPOVRATEMALE32, CPopPovAGMale, agStart, agEnd, pLINCOMELT215, povcode, 1, cntx)
                End If
                If cntx.HistoricMode Then
                    ReadPovertyAgeSex(povdata, "", "", "", CPOVRATEFEMALE32, CPopPovAGFemale, agStart, agEnd, pLINCOMELT215, povcode, 2, cntx)
                Else
                    ReadPovertyAgeSex(povdata, "PovRateAgeFemale32IncLIS", "PovRateAgeFemale32LIS", "", CPOVRATEFEMALE32, CPopPovAGFemale, agStart, agEnd, pLINCOMELT215, povcode, 2, cntx)
                End If
                ' icount is set here and not changed inside the country loop. Each country without
                ' a survey male rate at this line therefore takes the lognormal-fit branch.
                icount = 1
                ' poorf holds the female-minus-male gap for each group, in percentage points. It
                ' is shared across countries, so each slot is reset to 0 before it is computed;
                ' only indices 1 to 11 are used.
                Dim poorf(20) As Single?
                For Each cen As String In cntx.Regionalization.Keys
                    ' prevpoor is declared as Single, so the standard-normal value is narrowed
                    ' before it enters the Double log-mean, while sigma and mm stay Double.
                    Dim prevpoor As Single
                    Dim sigma, mm, povpct As Double
                    ' The branch is chosen by whether ReadPovertyAgeSex filled the male rate for
                    ' group 1. If it did, every group of the country is handled as survey data.
                    If CPOVRATEMALE32(cen)(1) Is Nothing Then
                        If icount = 1 Then
                            For i = 1 To 11
                                poorf(i) = 0
                                ' The input is the female rate at the base line, in percent. The
                                ' base share is capped at 0.9 so the inverse normal is never taken
                                ' at or near 1.
                                portionpoor = Amin(0.9, CPOVRATEFEMALE(cen)(i) / 100)
                                ' CalcNormalInverse with mean 0 and standard deviation 1 gives the
                                ' z-score of the base share; at the 0.9 cap, z ≈ 1.2816. The −3
                                ' floor applied next only bites for base shares under about
                                ' 0.135%, since Φ(−3) ≈ 0.00135.
                                prevpoor = CalcNormalInverse(portionpoor, 0, 1)
                                ' Flooring z at −3 keeps a base rate near zero from driving the
                                ' fitted mean arbitrarily high.
                                prevpoor = AMAX(-3, prevpoor)
                                ' This solves the lognormal relation Gini = 2·Φ(σ/√2) − 1 for σ.
                                ' CGINIDOM must be a fraction, so that (G+1)/2 lies strictly
                                ' between 0.5 and 1. For example, Gini 0.4 gives Φ⁻¹(0.7) ≈ 0.524
                                ' and σ ≈ 0.742.
                                sigma = Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(cen) + 1) / 2, 0, 1)
                                ' The log-mean is chosen so that the fitted CDF at the yearly base
                                ' line (365 × ftrPPP) equals the observed base share, i.e. (ln x −
                                ' mm)/σ = z.
                                mm = Math.Log(365 * ftrPPP) - sigma * prevpoor
                                ' The same distribution is then read at the higher line. Example:
                                ' a base share of 0.5 gives z = 0, so with σ ≈ 0.742 and lines of
                                ' 3.20 over 1.90, ln(3.2/1.9)/0.742 ≈ 0.703 and the share is
                                ' Φ(0.703) ≈ 0.76, i.e. 76%.
                                portionpoor = CalcLogNormalCDF(365 * ftr, mm, sigma)
                                povpct = AMAX(0.0, Amin(100.0, 100 * Math.Round(portionpoor, 7)))
                                ' This female value and the male value below serve only to form
                                ' the gap. Both are overwritten by the split after this loop, so
                                ' the unclamped 100 × share stored here never reaches the outputs.
                                CPOVRATEFEMALE32(cen)(i) = 100 * portionpoor
                                ' The male fit repeats the female steps using the male base rate.
                                ' sigma depends only on the country's Gini, so it comes out the
                                ' same for both sexes and for every group.
                                portionpoor = Amin(0.9, CPOVRATEMALE(cen)(i) / 100)
                                prevpoor = CalcNormalInverse(portionpoor, 0, 1)
                                prevpoor = AMAX(-3, prevpoor)
                                sigma = Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(cen) + 1) / 2, 0, 1)
                                mm = Math.Log(365 * ftrPPP) - sigma * prevpoor
                                portionpoor = CalcLogNormalCDF(365 * ftr, mm, sigma)
                                povpct = AMAX(0.0, Amin(100.0, 100 * Math.Round(portionpoor, 7)))
                                CPOVRATEMALE32(cen)(i) = 100 * portionpoor
                                ' This is the gap in percentage points between female and male
                                ' rates at the target line. The split below preserves it.
                                poorf(i) = CPOVRATEFEMALE32(cen)(i) - CPOVRATEMALE32(cen)(i)
                            Next
                        Else
                            ' This branch shifts the base-line gap by the change in the both-sexes
                            ' rate from the base line to this line. The shift is scaled by 0.0254
                            ' when female ≥ male and by −0.0129 otherwise. Example: a gap of 3
                            ' with both-sexes rates 20 and 30 gives 3 + 0.0254 × 10 = 3.254.
                            For i = 1 To 11
                                poorf(i) = 0
                                Dim scra2 As Single? = CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)
                                Dim Change As Single? = CPOVRATEFEMALE(cen)(i) - CPOVRATEMALE(cen)(i)
                                ' If either base rate is Nothing, Change is Nothing and this
                                ' comparison is Nothing. If treats that as False, so the
                                ' negative-gap scaling is taken.
                                If Change >= 0 Then
                                    Dim scrap As Double? = 0.0254 * CPOVRATEBOTHSEXES(cen)(i)
                                    Dim scrachng As Double? = 0.0254 * CPOVRATEBOTHSEXES32(cen)(i)
                                    poorf(i) = CSng(Change + (scrachng - scrap))
                                Else
                                    Dim scrap As Double? = -0.0129 * CPOVRATEBOTHSEXES(cen)(i)
                                    Dim scrachng As Double? = -0.0129 * CPOVRATEBOTHSEXES32(cen)(i)
                                    poorf(i) = CSng(Change + (scrachng - scrap))
                                End If
                            Next
                        End If
                        For i = 1 To 11
                            Dim pop1 As Single? = CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)
                            ' This splits the both-sexes rate using the gap. Since both·pop =
                            ' male·pop + gap·popF, male = (both·pop − gap·popF)/pop. With both 20,
                            ' popM = popF = 50 and gap 4, male is 18 and female 22, and the
                            ' weighted mean is 20. The 1e-6 floor stops division by zero for an
                            ' empty group.
                            CPOVRATEMALE32(cen)(i) = CSng(AMAX(0.0, (CPOVRATEBOTHSEXES32(cen)(i) * pop1 - _
                                poorf(i) * CPopPovAGFemale(cen)(i)) / AMAX(0.000001, pop1)))
                            ' If the gap is negative and larger than the male rate, the female
                            ' rate clamps to 0 and the weighted mean no longer matches the
                            ' both-sexes rate. The same happens above when the male rate clamps at
                            ' 0.
                            CPOVRATEFEMALE32(cen)(i) = AMAX(0, CPOVRATEMALE32(cen)(i) + poorf(i))
                            ' A ratio is taken only when both split rates are non-zero. And
                            ' evaluates both sides, and a Nothing rate makes the test Nothing,
                            ' which sends the group to the parity branch.
                            If CPOVRATEMALE32(cen)(i) <> 0 And CPOVRATEFEMALE32(cen)(i) <> 0 Then
                                CPOVGNDRATIO32(cen)(i) = CPOVRATEFEMALE32(cen)(i) / CPOVRATEMALE32(cen)(i)
                                ' Example: both 30 with popM 40 and popF 60 gives both·pop = 3000,
                                ' which is below 90 × 60 = 5400. No upper bound applies, and the
                                ' lower bound (3000/90 − 40)/60 ≈ −0.11 leaves any positive ratio
                                ' unchanged.
                                If CPOVRATEBOTHSEXES32(cen)(i) <> 0 Then
                                    ' This is the lower bound on the ratio. With male =
                                    ' both·pop/(popM + r·popF), keeping the male rate at or below
                                    ' 90 needs r ≥ (both·pop/90 − popM)/popF.
                                    CPOVGNDRATIO32(cen)(i) = AMAX(CPOVGNDRATIO32(cen)(i), _
                                        (CPOVRATEBOTHSEXES32(cen)(i) * (CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)) / 90 - _
                                         CPopPovAGMale(cen)(i)) / CPopPovAGFemale(cen)(i))
                                    ' The upper bound is only needed when both·pop > 90·popF.
                                    ' Keeping female = r·male at or below 90 then needs r ≤
                                    ' 90·popM/(both·pop − 90·popF). Otherwise no ratio can push
                                    ' the female rate past 90.
                                    If CPOVRATEBOTHSEXES32(cen)(i) * (CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)) > _
                                        90 * CPopPovAGFemale(cen)(i) Then
                                        ' Example: both 60 with popM = popF = 50 gives both·pop =
                                        ' 6000, which exceeds 4500. A raw ratio of 4 is then
                                        ' capped at 4500/1500 = 3, which rebuilds as male 6000/200
                                        ' = 30 and female 90.
                                        CPOVGNDRATIO32(cen)(i) = _
                                            Amin(CPOVGNDRATIO32(cen)(i), _
                                            90 * CPopPovAGMale(cen)(i) / _
                                            (CPOVRATEBOTHSEXES32(cen)(i) * (CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)) - _
                                             90 * CPopPovAGFemale(cen)(i)))
                                    End If
                                End If
                            Else
                                ' A zero rate for either sex gives no usable ratio, so parity is
                                ' used.
                                CPOVGNDRATIO32(cen)(i) = 1
                            End If
                        Next
                    Else
                        For i = 1 To 11
                            ' A Nothing or non-positive both-sexes rate fails this test, so the
                            ' survey sex rates for that group are kept as read.
                            If CPOVRATEBOTHSEXES32(cen)(i) > 0 Then
                                ' Survey sex rates exist for this country. Both sexes' poor counts
                                ' are scaled by one factor to match the both-sexes count, and
                                ' females get the remainder so the total is exact. Example: both
                                ' 20, popM = popF = 50, male 16 and female 20 give counts of 8 and
                                ' 10 and a factor of 20/18. Male becomes ≈ 8.89 (17.78%) and
                                ' female ≈ 11.11 (22.22%).
                                Dim malepoor As Single? = CPOVRATEMALE32(cen)(i) * CPopPovAGMale(cen)(i) / 100
                                Dim femalepoor As Single? = CPOVRATEFEMALE32(cen)(i) * CPopPovAGFemale(cen)(i) / 100
                                Dim povratesum As Single? = malepoor + femalepoor
                                Dim povsum1 As Single? = CPOVRATEBOTHSEXES32(cen)(i) *
                                          (CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)) / 100
                                ' povfactor is one scale applied to both sexes. When the survey
                                ' counts already sum to the both-sexes count it equals 1 and the
                                ' rates are unchanged.
                                Dim povfactor As Single? = povsum1 / povratesum
                                malepoor = malepoor * povfactor
                                femalepoor = povsum1 - malepoor
                                ' The 0.00001 floor keeps an empty sex population from causing a
                                ' division by zero, and the result is cast back to Single.
                                CPOVRATEMALE32(cen)(i) = CSng(100 * malepoor / AMAX(0.00001, CPopPovAGMale(cen)(i)))
                                CPOVRATEFEMALE32(cen)(i) = CSng(100 * femalepoor / AMAX(0.00001, CPopPovAGFemale(cen)(i)))
                            End If
                        Next
                        ' Only groups 1 to 10 get a ratio in this branch. The all-ages ratio
                        ' (group 11) keeps its initial Nothing.
                        For i = 1 To 10
                            ' The ratio needs a non-zero both-sexes rate and positive rates for
                            ' both sexes after rescaling. A Nothing value in any of the three
                            ' makes the test fail and gives parity.
                            If CPOVRATEBOTHSEXES32(cen)(i) <> 0 And CPOVRATEFEMALE32(cen)(i) > 0 _
                                And CPOVRATEMALE32(cen)(i) > 0 Then
                                CPOVGNDRATIO32(cen)(i) = CPOVRATEFEMALE32(cen)(i) / _
                                                         CPOVRATEMALE32(cen)(i) 'best estimate
                            Else
                                CPOVGNDRATIO32(cen)(i) = 1
                                ' A zero both-sexes rate forces both sex rates to zero, overriding
                                ' any survey values.
                                If CPOVRATEBOTHSEXES32(cen)(i) = 0 Then
                                    CPOVRATEFEMALE32(cen)(i) = 0
                                    CPOVRATEMALE32(cen)(i) = 0
                                End If
                            End If
                        Next
                    End If
                Next
                ' The 5.50 tables are laid out like the 3.20 ones and must exist before the reads
                ' below fill them. Add again requires the country to be absent.
                For Each cen As String In cntx.Regionalization.Keys
                    CPOVRATEBOTHSEXES55.Add(cen, New Dictionary(Of Integer, Single?))
                    CPOVRATEMALE55.Add(cen, New Dictionary(Of Integer, Single?))
                    CPOVRATEFEMALE55.Add(cen, New Dictionary(Of Integer, Single?))
                    CPOVGNDRATIO55.Add(cen, New Dictionary(Of Integer, Single?))
                    For i = 1 To 11
                        CPOVRATEBOTHSEXES55(cen).Add(i, Nothing)
                        CPOVRATEMALE55(cen).Add(i, Nothing)
                        CPOVRATEFEMALE55(cen).Add(i, Nothing)
                        CPOVGNDRATIO55(cen).Add(i, Nothing)
                    Next
                Next
                If ConstantDollarsYear = 2011 Then
                    ' ftrPPP is not reset here, so the 5.50/6.85 fit still anchors on the
                    ' 1.90/2.15 base line set for the 3.20 block. Those assignments must stay
                    ' before this one.
                    povcode = "55"
                    ' povcode and ftr change together, so the read methods and the lognormal fit
                    ' refer to the same line.
                    ftr = 5.5
                Else
                    povcode = "685"
                    ftr = 6.85
                End If
                If cntx.HistoricMode Then
                    ReadPovertyAgeGroup(povdata, "", "", "", CPOVRATEBOTHSEXES55, CPopPovAGBothSexes, agStart, agEnd, pLINCOMELT19, povcode, cntx)
                Else
                    ReadPovertyAgeGroup(povdata, "PovRateAgeBothSexes55IncLIS", "PovRateAgeBothSexes55LIS", "", CPOVRATEBOTHSEXES55, CPopPovAGBothSexes, agStart, agEnd, pLINCOMELT19, povcode, cntx)
                End If
                If cntx.HistoricMode Then
                    ReadPovertyAgeSex(povdata, "", "", "", CPOVRATEMALE55, CPopPovAGMale, agStart, agEnd, pLINCOMELT19, povcode, 1, cntx)
                Else
                    ReadPovertyAgeSex(povdata, "PovRateAgeMale55IncLIS", "PovRateAgeMale55LIS", "", CPOVRATEMALE55, CPopPovAGMale, agStart, agEnd, pLINCOMELT19, povcode, 1, cntx)
                End If
                If cntx.HistoricMode Then
                    ReadPovertyAgeSex(povdata, "", "", "", CPOVRATEFEMALE55, CPopPovAGFemale, agStart, agEnd, pLINCOMELT19, povcode, 2, cntx)
                Else
                    ReadPovertyAgeSex(povdata, "PovRateAgeFemale55IncLIS", "PovRateAgeFemale55LIS", "", CPOVRATEFEMALE55, CPopPovAGFemale, agStart, agEnd, pLINCOMELT19, povcode, 2, cntx)
                End If
                ' icount is reset and a separate gap array is used for this block, so no per-group
                ' values from the 3.20 block carry into the 5.50 results.
                icount = 1
                Dim poorf55(20) As Single?
                For Each cen As String In cntx.Regionalization.Keys
                    Dim prevpoor As Single
                    Dim sigma, mm, povpct As Double
                    ' This is the same fit as in the 3.20 block, now evaluated at the 5.50/6.85
                    ' line.
                    If CPOVRATEMALE55(cen)(1) Is Nothing Then
                        If icount = 1 Then
                            For i = 1 To 11
                                poorf55(i) = 0
                                ' The fit again starts from the base-line female rate, not from
                                ' the 3.20 result, so the 5.50 rates do not depend on the 3.20
                                ' block's output.
                                portionpoor = Amin(0.9, CPOVRATEFEMALE(cen)(i) / 100)
                                prevpoor = CalcNormalInverse(portionpoor, 0, 1)
                                prevpoor = AMAX(-3, prevpoor)
                                sigma = Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(cen) + 1) / 2, 0, 1)
                                mm = Math.Log(365 * ftrPPP) - sigma * prevpoor
                                ' Example for 2011 dollars: a base share of 0.5 gives z = 0. With
                                ' σ ≈ 0.742, ln(5.5/1.9)/0.742 ≈ 1.432, so the share is Φ(1.432) ≈
                                ' 0.924, about 92%.
                                portionpoor = CalcLogNormalCDF( _
                                    365 * ftr, mm, sigma)
                                povpct = AMAX(0.0, Amin(100.0, 100 * Math.Round(portionpoor, 7)))
                                CPOVRATEFEMALE55(cen)(i) = 100 * portionpoor
                                portionpoor = Amin(0.9, CPOVRATEMALE(cen)(i) / 100)
                                prevpoor = CalcNormalInverse(portionpoor, 0, 1)
                                prevpoor = AMAX(-3, prevpoor)
                                sigma = Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(cen) + 1) / 2, 0, 1)
                                mm = Math.Log(365 * ftrPPP) - sigma * prevpoor
                                portionpoor = CalcLogNormalCDF(365 * ftr, mm, sigma)
                                povpct = AMAX(0.0, Amin(100.0, 100 * Math.Round(portionpoor, 7)))
                                CPOVRATEMALE55(cen)(i) = 100 * portionpoor
                                ' As in the 3.20 block, only this gap survives. The two fitted
                                ' rates above are overwritten by the split that follows.
                                poorf55(i) = CPOVRATEFEMALE55(cen)(i) - CPOVRATEMALE55(cen)(i)
                            Next
                        Else
                            ' The adjustment compares the base-line both-sexes rate with the 5.50
                            ' both-sexes rate read above. Example: a gap of −2 with rates 20 and
                            ' 50 becomes −2 + (−0.0129) × 30 = −2.387.
                            For i = 1 To 11
                                poorf55(i) = 0
                                Dim scra2 As Single? = CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)
                                Dim Change As Single? = CPOVRATEFEMALE(cen)(i) - CPOVRATEMALE(cen)(i)
                                If Change >= 0 Then
                                    Dim scrap As Double? = 0.0254 * CPOVRATEBOTHSEXES(cen)(i)
                                    Dim scrachng As Double? = 0.0254 * CPOVRATEBOTHSEXES55(cen)(i)
                                    poorf55(i) = CSng(Change + (scrachng - scrap))
                                Else
                                    Dim scrap As Double? = -0.0129 * CPOVRATEBOTHSEXES(cen)(i)
                                    Dim scrachng As Double? = -0.0129 * CPOVRATEBOTHSEXES55(cen)(i)
                                    poorf55(i) = CSng(Change + (scrachng - scrap))
                                End If
                            Next
                        End If
                        ' This is the same split and the same ratio bounds as in the 3.20 block.
                        For i = 1 To 11
                            Dim pop1 As Single? = CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)
                            ' Example of the clamp: both 10 with popM = popF = 50 and a gap of 25
                            ' gives male (1000 − 1250)/100, which is below 0 and clamps to 0.
                            ' Female is then 25, so the weighted mean is 12.5 rather than 10.
                            CPOVRATEMALE55(cen)(i) = CSng(AMAX(0.0, (CPOVRATEBOTHSEXES55(cen)(i) * pop1 - _
                                poorf55(i) * CPopPovAGFemale(cen)(i)) / AMAX(0.000001, pop1)))
                            CPOVRATEFEMALE55(cen)(i) = AMAX(0, CPOVRATEMALE55(cen)(i) + poorf55(i))
                            If CPOVRATEMALE55(cen)(i) <> 0 And CPOVRATEFEMALE55(cen)(i) <> 0 Then
                                CPOVGNDRATIO55(cen)(i) = CPOVRATEFEMALE55(cen)(i) / CPOVRATEMALE55(cen)(i)
                                If CPOVRATEBOTHSEXES55(cen)(i) <> 0 Then
                                    CPOVGNDRATIO55(cen)(i) = AMAX(CPOVGNDRATIO55(cen)(i), _
                                        (CPOVRATEBOTHSEXES55(cen)(i) * (CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)) / 90 - _
                                         CPopPovAGMale(cen)(i)) / CPopPovAGFemale(cen)(i))
                                    If CPOVRATEBOTHSEXES55(cen)(i) * (CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)) > _
                                        90 * CPopPovAGFemale(cen)(i) Then
                                        CPOVGNDRATIO55(cen)(i) = _
                                            Amin(CPOVGNDRATIO55(cen)(i), _
                                            90 * CPopPovAGMale(cen)(i) / _
                                            (CPOVRATEBOTHSEXES55(cen)(i) * (CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)) - _
                                             90 * CPopPovAGFemale(cen)(i)))
                                    End If
                                End If
                            Else
                                CPOVGNDRATIO55(cen)(i) = 1
                            End If
                        Next
                    Else
                        ' This is the same rescaling to the both-sexes poor count as in the 3.20
                        ' block.
                        For i = 1 To 11
                            ' Example: both 50, popM 40, popF 60, male 40 and female 50 give
                            ' counts of 16 and 30, a total of 46 against a target of 50, and a
                            ' factor of ≈ 1.087. Male becomes ≈ 17.39 (43.5%) and female ≈ 32.61
                            ' (54.3%).
                            If CPOVRATEBOTHSEXES55(cen)(i) > 0 Then
                                Dim malepoor As Single? = CPOVRATEMALE55(cen)(i) * CPopPovAGMale(cen)(i) / 100
                                Dim femalepoor As Single? = CPOVRATEFEMALE55(cen)(i) * CPopPovAGFemale(cen)(i) / 100
                                Dim povratesum As Single? = malepoor + femalepoor
                                Dim povsum1 As Single? = CPOVRATEBOTHSEXES55(cen)(i) *
                                          (CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)) / 100
                                Dim povfactor As Single? = povsum1 / povratesum
                                malepoor = malepoor * povfactor
                                femalepoor = povsum1 - malepoor
                                CPOVRATEMALE55(cen)(i) = CSng(100 * malepoor / AMAX(0.00001, CPopPovAGMale(cen)(i)))
                                CPOVRATEFEMALE55(cen)(i) = CSng(100 * femalepoor / AMAX(0.00001, CPopPovAGFemale(cen)(i)))
                            End If
                        Next
                        For i = 1 To 10
                            If CPOVRATEBOTHSEXES55(cen)(i) <> 0 And CPOVRATEFEMALE55(cen)(i) > 0 _
                                And CPOVRATEMALE55(cen)(i) > 0 Then
                                CPOVGNDRATIO55(cen)(i) = CPOVRATEFEMALE55(cen)(i) / _
                                                         CPOVRATEMALE55(cen)(i) 'best estimate
                            Else
                                CPOVGNDRATIO55(cen)(i) = 1
                                If CPOVRATEBOTHSEXES55(cen)(i) = 0 Then
                                    CPOVRATEFEMALE55(cen)(i) = 0
                                    CPOVRATEMALE55(cen)(i) = 0
                                End If
                            End If
                        Next
                    End If
                Next
                ' The national-line tables follow the same layout as the two fixed lines and are
                ' filled by the reads below.
                For Each cen As String In cntx.Regionalization.Keys
                    CPOVRATEBOTHSEXESNPL.Add(cen, New Dictionary(Of Integer, Single?))
                    CPOVRATEMALENPL.Add(cen, New Dictionary(Of Integer, Single?))
                    CPOVRATEFEMALENPL.Add(cen, New Dictionary(Of Integer, Single?))
                    CPOVGNDRATIONPL.Add(cen, New Dictionary(Of Integer, Single?))
                    For i = 1 To 11
                        CPOVRATEBOTHSEXESNPL(cen).Add(i, Nothing)
                        CPOVRATEMALENPL(cen).Add(i, Nothing)
                        CPOVRATEFEMALENPL(cen).Add(i, Nothing)
                        CPOVGNDRATIONPL(cen).Add(i, Nothing)
                    Next
                Next
                If cntx.HistoricMode Then
                    ' The national-line reads pass the literal NPL where the fixed lines pass a
                    ' numeric povcode, and they use the NPL multiples.
                    ReadPovertyAgeGroup(povdata, "", "", "", CPOVRATEBOTHSEXESNPL, CPopPovAGBothSexes, agStart, agEnd, pLNPL, "NPL", cntx)
                Else
                    ' The national-line reads also take a third table; historic mode passes none.
                    ReadPovertyAgeGroup(povdata, "PovRateAgeBothSexesNPLIncLIS", "PovRateAgeBothSexesNPLLIS", "PovRateAgeBothSexes50MedEU", CPOVRATEBOTHSEXESNPL, CPopPovAGBothSexes, agStart, agEnd, pLNPL, "NPL", cntx)
                End If
                If cntx.HistoricMode Then
                    ReadPovertyAgeSex(povdata, "", "", "", CPOVRATEMALENPL, CPopPovAGMale, agStart, agEnd, pLNPL, "NPL", 1, cntx)
                Else
                    ReadPovertyAgeSex(povdata, "PovRateAgeMaleNPLIncLIS", "PovRateAgeMaleNPLLIS", "PovRateAgeMale50MedEU", CPOVRATEMALENPL, CPopPovAGMale, agStart, agEnd, pLNPL, "NPL", 1, cntx)
                End If
                If cntx.HistoricMode Then
                    ReadPovertyAgeSex(povdata, "", "", "", CPOVRATEFEMALENPL, CPopPovAGFemale, agStart, agEnd, pLNPL, "NPL", 2, cntx)
                Else
                    ReadPovertyAgeSex(povdata, "PovRateAgeFemaleNPLIncLIS", "PovRateAgeFemaleNPLLIS", "PovRateAgeFemale50MedEU", CPOVRATEFEMALENPL, CPopPovAGFemale, agStart, agEnd, pLNPL, "NPL", 2, cntx)
                End If
                ' Unlike the two fixed lines, this block's fit reads a per-country target line, so
                ' no ftr is set for it.
                icount = 1
                Dim poorfNPL(20) As Single?
                For Each cen As String In cntx.Regionalization.Keys
                    Dim prevpoor As Single
                    Dim sigma, mm, povpct As Double
                    ' The branch choice again rests on whether the male read filled group 1 for
                    ' the country at this line.
                    If CPOVRATEMALENPL(cen)(1) Is Nothing Then
                        If icount = 1 Then
                            For i = 1 To 11
                                poorfNPL(i) = 0
                                portionpoor = Amin(0.9, CPOVRATEFEMALE(cen)(i) / 100)
                                prevpoor = CalcNormalInverse(portionpoor, 0, 1)
                                prevpoor = AMAX(-3, prevpoor)
                                sigma = Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(cen) + 1) / 2, 0, 1)
                                mm = Math.Log(365 * ftrPPP) - sigma * prevpoor
                                ' The target line here is the country's national line in dollars a
                                ' day, still anchored on the base-line ftrPPP.
                                portionpoor = CalcLogNormalCDF( _
                                    365 * Cpovnational(cen), mm, sigma)
                                povpct = AMAX(0.0, Amin(100.0, 100 * Math.Round(portionpoor, 7)))
                                CPOVRATEFEMALENPL(cen)(i) = 100 * portionpoor
                                portionpoor = Amin(0.9, CPOVRATEMALE(cen)(i) / 100)
                                prevpoor = CalcNormalInverse(portionpoor, 0, 1)
                                prevpoor = AMAX(-3, prevpoor)
                                sigma = Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(cen) + 1) / 2, 0, 1)
                                mm = Math.Log(365 * ftrPPP) - sigma * prevpoor
                                ' When Cpovnational equals ftrPPP, the two lines coincide and the
                                ' fit returns Φ(z), which is the capped and floored base share
                                ' itself. A national line below ftrPPP gives a share below the
                                ' base share.
                                portionpoor = CalcLogNormalCDF(365 * Cpovnational(cen), mm, sigma)
                                povpct = AMAX(0.0, Amin(100.0, 100 * Math.Round(portionpoor, 7)))
                                CPOVRATEMALENPL(cen)(i) = 100 * portionpoor
                                poorfNPL(i) = CPOVRATEFEMALENPL(cen)(i) - CPOVRATEMALENPL(cen)(i)
                            Next
                        Else
                            For i = 1 To 11
                                ' Here the gap adjustment compares the national-line both-sexes
                                ' rate with the base-line rate, using the same two scales as the
                                ' fixed lines.
                                poorfNPL(i) = 0
                                Dim scra2 As Single? = CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)
                                Dim Change As Single? = CPOVRATEFEMALE(cen)(i) - CPOVRATEMALE(cen)(i)
                                If Change >= 0 Then
                                    Dim scrap As Double? = 0.0254 * CPOVRATEBOTHSEXES(cen)(i)
                                    Dim scrachng As Double? = 0.0254 * CPOVRATEBOTHSEXESNPL(cen)(i)
                                    poorfNPL(i) = CSng(Change + (scrachng - scrap))
                                Else
                                    Dim scrap As Double? = -0.0129 * CPOVRATEBOTHSEXES(cen)(i)
                                    Dim scrachng As Double? = -0.0129 * CPOVRATEBOTHSEXESNPL(cen)(i)
                                    poorfNPL(i) = CSng(Change + (scrachng - scrap))
                                End If
                            Next
                        End If
                        For i = 1 To 11
                            Dim pop1 As Single? = CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)
                            CPOVRATEMALENPL(cen)(i) = CSng(AMAX(0.0, (CPOVRATEBOTHSEXESNPL(cen)(i) * pop1 - _
                                poorfNPL(i) * CPopPovAGFemale(cen)(i)) / AMAX(0.000001, pop1)))
                            ' Female is male plus the gap, floored at 0. The ratio bounds below
                            ' use the national-line both-sexes rate, not the base-line one.
                            CPOVRATEFEMALENPL(cen)(i) = AMAX(0, CPOVRATEMALENPL(cen)(i) + poorfNPL(i))
                            If CPOVRATEMALENPL(cen)(i) <> 0 And CPOVRATEFEMALENPL(cen)(i) <> 0 Then
                                CPOVGNDRATIONPL(cen)(i) = CPOVRATEFEMALENPL(cen)(i) / CPOVRATEMALENPL(cen)(i)
                                If CPOVRATEBOTHSEXESNPL(cen)(i) <> 0 Then
                                    CPOVGNDRATIONPL(cen)(i) = AMAX(CPOVGNDRATIONPL(cen)(i), _
                                        (CPOVRATEBOTHSEXESNPL(cen)(i) * (CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)) / 90 - _
                                         CPopPovAGMale(cen)(i)) / CPopPovAGFemale(cen)(i))
                                    If CPOVRATEBOTHSEXESNPL(cen)(i) * (CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)) > _
                                        90 * CPopPovAGFemale(cen)(i) Then
                                        CPOVGNDRATIONPL(cen)(i) = _
                                            Amin(CPOVGNDRATIONPL(cen)(i), _
                                            90 * CPopPovAGMale(cen)(i) / _
                                            (CPOVRATEBOTHSEXESNPL(cen)(i) * (CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)) - _
                                             90 * CPopPovAGFemale(cen)(i)))
                                    End If
                                End If
                            Else
                                CPOVGNDRATIONPL(cen)(i) = 1
                            End If
                        Next
                    Else
                        ' This is the same rescaling as above; the results are cast to Single at
                        ' each step.
                        For i = 1 To 11
                            If CPOVRATEBOTHSEXESNPL(cen)(i) > 0 Then
                                Dim malepoor As Single? = CPOVRATEMALENPL(cen)(i) * CPopPovAGMale(cen)(i) / 100
                                Dim femalepoor As Single? = CPOVRATEFEMALENPL(cen)(i) * CPopPovAGFemale(cen)(i) / 100
                                Dim povratesum As Single? = malepoor + femalepoor
                                Dim povsum1 As Single? = CPOVRATEBOTHSEXESNPL(cen)(i) *
                                          (CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)) / 100
                                Dim povfactor As Single? = povsum1 / povratesum
                                malepoor = CSng(malepoor * povfactor)
                                femalepoor = CSng(povsum1 - malepoor)
                                CPOVRATEMALENPL(cen)(i) = CSng(100 * malepoor / AMAX(0.00001, CPopPovAGMale(cen)(i)))
                                CPOVRATEFEMALENPL(cen)(i) = CSng(100 * femalepoor / AMAX(0.00001, CPopPovAGFemale(cen)(i)))
                            End If
                        Next
                        For i = 1 To 10
                            If CPOVRATEBOTHSEXESNPL(cen)(i) <> 0 And CPOVRATEFEMALENPL(cen)(i) > 0 _
                                And CPOVRATEMALENPL(cen)(i) > 0 Then
                                CPOVGNDRATIONPL(cen)(i) = CPOVRATEFEMALENPL(cen)(i) / _
                                                          CPOVRATEMALENPL(cen)(i) 'best estimate
                            Else
                                CPOVGNDRATIONPL(cen)(i) = 1
                                If CPOVRATEBOTHSEXESNPL(cen)(i) = 0 Then
                                    CPOVRATEFEMALENPL(cen)(i) = 0
                                    CPOVRATEMALENPL(cen)(i) = 0
                                End If
                            End If
                        Next
                    End If
                Next
            End Using
            ' This step runs after the data context is disposed and uses only the in-memory
            ' tables. It must come after the three line blocks, because it changes the base sex
            ' rates those blocks used as fit inputs.
            For Each cen As String In cntx.Regionalization.Keys
                CPOVGNDRATIO.Add(cen, New Dictionary(Of Integer, Single?))
                For i = 1 To 11
                    ' The initial 0 is replaced on every path below: by a survey ratio, by the
                    ' generic ratio, or by 1.
                    CPOVGNDRATIO(cen).Add(i, 0)
                    ' The survey ratio is used only when both sex rates are present and generic
                    ' mode is off. Otherwise the generic sex ratio for the group applies.
                    If CPOVRATEFEMALE(cen)(i) IsNot Nothing And CPOVRATEMALE(cen)(i) IsNot Nothing And _
                        DeclareVars.povagesexgeneric = 0 Then
                        ' With both sex rates zero the ratio is 1. A zero male rate skips the 90
                        ' bounds that the non-zero case below applies.
                        If CPOVRATEMALE(cen)(i) = 0 Then
                            If CPOVRATEFEMALE(cen)(i) = 0 Then
                                CPOVGNDRATIO(cen)(i) = 1
                            Else
                                ' A zero male rate beside a positive female rate is replaced by
                                ' half the female rate, which fixes the ratio at 2.
                                CPOVRATEMALE(cen)(i) = CPOVRATEFEMALE(cen)(i) / 2
                                CPOVGNDRATIO(cen)(i) = CPOVRATEFEMALE(cen)(i) / _
                                                       CPOVRATEMALE(cen)(i)
                            End If
                        Else
                            CPOVGNDRATIO(cen)(i) = CPOVRATEFEMALE(cen)(i) / _
                                                   CPOVRATEMALE(cen)(i)
                            ' The bounds match those in the three line blocks, applied here to the
                            ' base-line both-sexes rate. A zero both-sexes rate leaves the raw
                            ' ratio unbounded, but that group is reset to parity and zero rates
                            ' further down.
                            If CPOVRATEBOTHSEXES(cen)(i) <> 0 Then
                                CPOVGNDRATIO(cen)(i) = AMAX(CPOVGNDRATIO(cen)(i), _
                                    (CPOVRATEBOTHSEXES(cen)(i) * (CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)) / 90 - _
                                     CPopPovAGMale(cen)(i)) / CPopPovAGFemale(cen)(i))
                                If CPOVRATEBOTHSEXES(cen)(i) * (CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)) > _
                                    90 * CPopPovAGFemale(cen)(i) Then
                                    ' Example: both 60 with popM = popF = 50 and a raw ratio of 4
                                    ' passes the lower bound (6000/90 − 50)/50 ≈ 0.33. Because
                                    ' 6000 > 4500, the ratio is then capped at 4500/1500 = 3, and
                                    ' the rebuild gives male 30 and female 90.
                                    CPOVGNDRATIO(cen)(i) = _
                                        Amin(CPOVGNDRATIO(cen)(i), _
                                        90 * CPopPovAGMale(cen)(i) / _
                                        (CPOVRATEBOTHSEXES(cen)(i) * (CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)) - _
                                         90 * CPopPovAGFemale(cen)(i)))
                                End If
                            End If
                        End If
                    Else
                        ' qL(i) comes from the generic sex-ratio row. It is used here for any
                        ' group missing a survey male or female rate, and for every group when
                        ' povagesexgeneric is not 0.
                        CPOVGNDRATIO(cen)(i) = qL(i)
                    End If
                    ' A Nothing both-sexes rate makes this condition Nothing, which If treats as
                    ' False. Such groups therefore end with zero rates and a ratio of 1.
                    If CPOVRATEBOTHSEXES(cen)(i) <> 0 Then
                        ' Sex rates are rebuilt from the both-sexes rate and the ratio r, so that
                        ' the population-weighted mean equals the both-sexes rate: male =
                        ' both·pop/(popM + r·popF), female = r·male. Example: both 20, popM = popF
                        ' = 50 and r 1.2 give male ≈ 18.18 and female ≈ 21.82. This overwrites the
                        ' survey sex rates, which the 3.20, 5.50 and national-line blocks have
                        ' already read above.
                        CPOVRATEMALE(cen)(i) = CPOVRATEBOTHSEXES(cen)(i) * _
                            (CPopPovAGMale(cen)(i) + CPopPovAGFemale(cen)(i)) / _
                            (CPopPovAGMale(cen)(i) + CPOVGNDRATIO(cen)(i) * CPopPovAGFemale(cen)(i))
                        CPOVRATEFEMALE(cen)(i) = CPOVGNDRATIO(cen)(i) * CPOVRATEMALE(cen)(i)
                    Else
                        ' Zero both-sexes rates end here with parity and zero sex rates, replacing
                        ' any survey values read earlier for that group.
                        CPOVGNDRATIO(cen)(i) = 1
                        CPOVRATEMALE(cen)(i) = 0
                        CPOVRATEFEMALE(cen)(i) = 0
                    End If
                Next
            Next
            ' Sex-specific rates are weighted by that sex's group population. Both-sexes rates and
            ' all ratios are weighted by the combined population.
            RegAvgCohortWeight(CPOVRATEBOTHSEXES, POVRATEBOTHSEXES, CPopPovAGBothSexes, "POVERTYRATEAGEGROUPBOTHSEXES", False, cntx, 1, 11)
            RegAvgCohortWeight(CPOVRATEFEMALE, POVRATEFEMALE, CPopPovAGFemale, "POVERTYRATEAGEGROUPFEMALE", False, cntx, 1, 11)
            RegAvgCohortWeight(CPOVRATEMALE, POVRATEMALE, CPopPovAGMale, "POVERTYRATEAGEGROUPMALE", False, cntx, 1, 11)
            ' The 3.20 tables are averaged from their final split or rescaled values, so the
            ' regional rates reflect the clamps at 0 applied above.
            RegAvgCohortWeight(CPOVRATEBOTHSEXES32, POVRATEBOTHSEXES32, CPopPovAGBothSexes, "POVERTYRATEAGEGROUPBOTHSEXES32", False, cntx, 1, 11)
            RegAvgCohortWeight(CPOVRATEFEMALE32, POVRATEFEMALE32, CPopPovAGFemale, "POVERTYRATEAGEGROUPFEMALE32", False, cntx, 1, 11)
            RegAvgCohortWeight(CPOVRATEMALE32, POVRATEMALE32, CPopPovAGMale, "POVERTYRATEAGEGROUPMALE32", False, cntx, 1, 11)
            RegAvgCohortWeight(CPOVGNDRATIO32, POVGNDRATIO32, CPopPovAGBothSexes, "POVERTYAGEGROUPGENDERRATIO32", False, cntx, 1, 11)
            RegAvgCohortWeight(CPOVRATEBOTHSEXES55, POVRATEBOTHSEXES55, CPopPovAGBothSexes, "POVERTYRATEAGEGROUPBOTHSEXES55", False, cntx, 1, 11)
            RegAvgCohortWeight(CPOVRATEFEMALE55, POVRATEFEMALE55, CPopPovAGFemale, "POVERTYRATEAGEGROUPFEMALE55", False, cntx, 1, 11)
            RegAvgCohortWeight(CPOVRATEMALE55, POVRATEMALE55, CPopPovAGMale, "POVERTYRATEAGEGROUPMALE55", False, cntx, 1, 11)
            RegAvgCohortWeight(CPOVRATEBOTHSEXESNPL, POVRATEBOTHSEXESNPL, CPopPovAGBothSexes, "POVERTYRATEAGEGROUPBOTHSEXESNPL", False, cntx, 1, 11)
            RegAvgCohortWeight(CPOVRATEFEMALENPL, POVRATEFEMALENPL, CPopPovAGFemale, "POVERTYRATEAGEGROUPFEMALENPL", False, cntx, 1, 11)
            RegAvgCohortWeight(CPOVRATEMALENPL, POVRATEMALENPL, CPopPovAGMale, "POVERTYRATEAGEGROUPMALENPL", False, cntx, 1, 11)
            RegAvgCohortWeight(CPOVGNDRATIO55, POVGNDRATIO55, CPopPovAGBothSexes, "POVERTYAGEGROUPGENDERRATIO55", False, cntx, 1, 11)
            RegAvgCohortWeight(CPOVGNDRATIONPL, POVGNDRATIONPL, CPopPovAGBothSexes, "POVERTYAGEGROUPGENDERRATIONPL", False, cntx, 1, 11)
            ' The base-line ratio is averaged last, after the final step has set it for all eleven
            ' groups of every country.
            RegAvgCohortWeight(CPOVGNDRATIO, POVGNDRATIO, CPopPovAGBothSexes, "POVERTYAGEGROUPGENDERRATIOB", False, cntx, 1, 11)
            ' Regional populations are summed one group index per call, for groups 1 to 11, from
            ' the same country tables that weighted the averages above.
            For i = 1 To 11
                ' The regional population per group is a sum rather than an average.
                RegSumTwoDimInMem(CPopPovAGMale, PopPovAGMale, i, "PopMaleByPovertyAgeGroup", cntx)
                RegSumTwoDimInMem(CPopPovAGFemale, PopPovAGFemale, i, "PopFemaleByPovertyAgeGroup", cntx)
            Next
        End Sub

    End Class
End Module
