' Builds the first-year population inputs: crude birth and death rates, urban population and its
' growth rate, labor participation and labor force, cohort and single-age distributions, and
' migration rates, stocks and flows, and stores each result in the rebuild facade. Each block
' follows one of two paths. In historic mode it takes the closest-year value from a year-indexed
' data dice and falls back to a series estimator. Otherwise it takes a first-year slice under a
' coalesce policy. Later blocks read earlier results, so CCBR and CCDR must exist before urban
' growth and cohort births, and the cohort tables before labor force. Migration shares are
' balanced across countries each year, grouped into population-weighted region rates, and written
' to a supplemental file for regions that have no migrater entry in the data file.
#Region "Imports"

Imports System.Collections.ObjectModel
Imports System.IO
Imports IFs.Data
Imports IFs.Data.indexedCollection(Of IFs.Data.Region)
Imports Microsoft.EntityFrameworkCore
Imports NLog

#End Region

Partial Public Module Population

    Partial Public Class POPURBANAggregator
        Inherits DefaultSumAggregator

        ''' <summary>
        ''' PreProcess Population with Dictionary Collections
        ''' </summary>
        <ExportsAsset("CPOPURBAN"), ExportsAsset("CPOPURBGR")>
        <ExportsAsset("CLAB")>
        <ExportsAsset("CCBR"), ExportsAsset("CCDR")>
        <ExportsAsset("cagedstM"), ExportsAsset("cagedstF")>
        <ExportsAsset("cfagedstM"), ExportsAsset("cfagedstF")>
        <ExportsAsset("CPOPFOREIGN"), ExportsAsset("CPOPFOREIGNIN"), ExportsAsset("CPOPFOREIGNOUT")>
        <ExportsAsset("CMIGRANTSIN"), ExportsAsset("CMIGRANTSOUT")>
        <ExportsAsset("MIGRATEIN"), ExportsAsset("MIGRATEOUT")>
        Private Sub PreProcess(cntx As IRebuildFacade)
            ' i is the region index of the writer loop near the end.
            Dim i As Integer
            ' The guard stops repeat calls from rebuilding. The flag turns True only at the very
            ' end, so a call that throws partway runs the whole build again next time.
            If processed Then Return
            ' CPOP is read from the facade, not built here, and later blocks index it by country
            ' key. It must be stored before this runs and must hold every country those blocks
            ' visit.
            CPOP = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP")
            ' Every result dictionary is created fresh on each run, so the Add calls below never
            ' meet keys left from an earlier run.
            CCBR = New Dictionary(Of String, Single?)
            CCDR = New Dictionary(Of String, Single?)

            CPOPURBAN = New Dictionary(Of String, Single?)
            CPOPURBGR = New Dictionary(Of String, Single?)
            cachedLABPARRMALE = New Dictionary(Of String, Single?)
            cachedLABPARRFEMALE = New Dictionary(Of String, Single?)
            cachedLABPARRTOT = New Dictionary(Of String, Single?)
            CLAB = New Dictionary(Of String, Single?)
            CPOPFOREIGNIN = New Dictionary(Of String, Single?)
            CPOPFOREIGNOUT = New Dictionary(Of String, Single?)
            CMIGRANTSIN = New Dictionary(Of String, Single?)
            CMIGRANTSOUT = New Dictionary(Of String, Single?)

            processed = False

            'Crude Rates
            Dim CBRAE As SeriesEstimator = cntx.GetEstimator("CBR")
            ' In historic mode the rate is the value nearest FirstYear within HistDist in the CBR
            ' dice. China is handled specially before 1962, and the estimator is the last
            ' fallback.
            If cntx.HistoricMode Then
                Dim SeriesDataIdx As Short
                ' Years are sorted so that position h in histY matches position h in each
                ' country's dice array.
                Dim histY() As Short = (From y In cntx.GetYears("CBR")
                                        Order By y).ToArray
                Dim DataDice As IDictionary(Of String, Single?()) = cntx.GetDice("CBR", histY)
                SeriesDataIdx = getYearIdx(histY, 1962)
                For Each r As String In cntx.Regionalization.Keys
                    CCBR.Add(r, getClosestYrVal(DataDice, histY, r, cntx.FirstYear, HistDist))
                    ' For China with a start year before 1962, the closest-year result is replaced
                    ' by the value at the dice position that getYearIdx gives for 1962. That value
                    ' may itself be Nothing, in which case the next line falls back to the
                    ' estimator.
                    If r = "China" And cntx.FirstYear < 1962 Then
                        CCBR.Item(r) = DataDice(r)(SeriesDataIdx)
                    End If
                    ' This check comes after the China override, so a missing 1962 value still
                    ' gets an estimate.
                    If CCBR(r) Is Nothing Then CCBR.Item(r) = CBRAE(r)
                Next
            Else
                ' Forecast mode copies the FirstYear slice unchanged. No estimator fallback runs,
                ' so a null rate stays null and carries into urban growth and cohort births.
                For Each kvp In cntx.GetSlice("CBR", cntx.FirstYear, Policy)
                    CCBR.Add(kvp.Key, kvp.Value)
                Next

            End If

            'Crude Death Rates
            Dim CDRAE As SeriesEstimator = cntx.GetEstimator("CDR")
            ' Same two paths as the birth rates above, using the CDR series and estimator.
            If cntx.HistoricMode Then
                Dim SeriesDataIdx As Short
                Dim histY() As Short = (From y In cntx.GetYears("CDR")
                                        Order By y).ToArray
                SeriesDataIdx = getYearIdx(histY, 1962)
                Dim DataDice As IDictionary(Of String, Single?()) = cntx.GetDice("CDR", histY)
                For Each r As String In cntx.Regionalization.Keys
                    CCDR.Add(r, getClosestYrVal(DataDice, histY, r, cntx.FirstYear, HistDist))
                    If r = "China" And cntx.FirstYear < 1962 Then
                        CCDR.Item(r) = DataDice(r)(SeriesDataIdx)
                    End If
                    If CCDR(r) Is Nothing Then CCDR.Item(r) = CDRAE(r)
                Next
            Else
                For Each kvp In cntx.GetSlice("CDR", cntx.FirstYear, Policy)
                    CCDR.Add(kvp.Key, kvp.Value)
                Next
            End If

            'Urban Population
            Dim URBANAE As SeriesEstimator = cntx.GetEstimator("POPURBAN")
            ' The historic urban path measures growth between 1960 and 1970. Only countries
            ' present in both slices are visited, so a country missing from either gets no urban
            ' entry.
            If cntx.HistoricMode Then
                Dim histY() As Short = (From yy In cntx.GetYears("POPURBAN")
                                        Order By yy).ToArray
                ' DataDice rows are per country, with columns aligned to histY, and feed the year
                ' scan further down.
                Dim DataDice As IDictionary(Of String, Single?()) = cntx.GetDice("POPURBAN", histY)
                For Each s In From s1 In cntx.GetSlice("POPURBAN", 1960, CoalescePolicy.Null)
                              Join s2 In cntx.GetSlice("POPURBAN", 1970, CoalescePolicy.Null) On s1.Key Equals s2.Key
                              Select s1.Key, CPOPURBAN1960 = s1.Value, CPOPURBAN1970 = s2.Value
                    ' Growth is a ten-year geometric rate in percent per year: 1960 at 100 and
                    ' 1970 at 200 give (2^0.1 - 1) * 100 = 7.18. If either end is missing it falls
                    ' back to natural increase: CBR 40 and CDR 15 per thousand give (40 - 15) / 10
                    ' + 1 = 3.5.
                    If (s.CPOPURBAN1960 Is Nothing) Or (s.CPOPURBAN1970 Is Nothing) Then
                        CPOPURBGR.Add(s.Key, (CCBR.Item(s.Key) - CCDR.Item(s.Key)) / 10 + 1)
                    Else
                        CPOPURBGR.Add(s.Key, CSng(((s.CPOPURBAN1970 / s.CPOPURBAN1960) ^ 0.1 - 1) * 100))
                    End If
                    ' The level starts from the 1960 value. When that is Nothing, the loop tries
                    ' FirstYear+1 through FirstYear+10 in order and keeps the first matching
                    ' column that holds a value.
                    CPOPURBAN.Add(s.Key, s.CPOPURBAN1960)
                    If CPOPURBAN.Item(s.Key) Is Nothing Then
                        For dy As Integer = 1 To 10
                            If CPOPURBAN.Item(s.Key) Is Nothing Then
                                For h As Integer = 0 To histY.Count - 1
                                    If histY(h) = cntx.FirstYear + dy Then
                                        CPOPURBAN.Item(s.Key) = DataDice(s.Key)(h)
                                        Exit For
                                    End If
                                Next
                            Else
                                Exit For
                            End If
                        Next
                    End If
                    ' The last fallback treats the estimator result as an urban share, passes it
                    ' through AMIN with 0.95, and multiplies by total population to get a level.
                    If CPOPURBAN.Item(s.Key) Is Nothing Then
                        CPOPURBAN.Item(s.Key) = URBANAE(s.Key)
                        CPOPURBAN.Item(s.Key) = AMIN(New Single?(0.95), CPOPURBAN.Item(s.Key)) * CPOP.Item(s.Key)
                    End If
                    ' AMAX with 1% of CPOP sets a floor on the level. A country more than 90%
                    ' urban then has its growth rate passed through AMIN with 2.
                    CPOPURBAN.Item(s.Key) = AMAX(CPOPURBAN.Item(s.Key), CSng(0.01 * CPOP.Item(s.Key)))
                    If CPOPURBAN.Item(s.Key) / CPOP.Item(s.Key) > 0.9 Then
                        CPOPURBGR.Item(s.Key) = AMIN(New Single?(2), CPOPURBGR.Item(s.Key))
                    End If
                    ' A raw 1960 value at or above 99.5% of total population is snapped to CPOP,
                    ' so a country counted as nearly all urban becomes exactly all urban.
                    If s.CPOPURBAN1960 IsNot Nothing And CPOP.Item(s.Key) IsNot Nothing Then
                        If s.CPOPURBAN1960 >= 0.995 * CPOP.Item(s.Key) Then
                            CPOPURBAN.Item(s.Key) = CPOP.Item(s.Key)
                        End If
                    End If
                    ' The final clamp, AMAX then AMIN, keeps the level between 1% of CPOP and
                    ' CPOP, whichever source supplied it.
                    CPOPURBAN.Item(s.Key) = AMIN(CPOP.Item(s.Key), AMAX(CPOPURBAN.Item(s.Key), CSng(0.01 * CPOP.Item(s.Key))))
                Next
            Else

                ' In the forecast path, s0 is the strict FirstYear value, s1 the value two years
                ' earlier, and s2 the FirstYear value under MostRecent coalescing. The joins keep
                ' only countries present in all three slices.
                For Each s In From s0 In cntx.GetSlice("POPURBAN", cntx.FirstYear, CoalescePolicy.Null)
                              Join s1 In cntx.GetSlice("POPURBAN", cntx.FirstYear - 2, CoalescePolicy.Null) On s0.Key Equals s1.Key
                              Join s2 In cntx.GetSlice("POPURBAN", cntx.FirstYear, CoalescePolicy.MostRecent) On s0.Key Equals s2.Key
                              Select s1.Key, CPOPURBANBYrM2 = s1.Value, CPOPURBANBYr = s0.Value, s2.Value
                    ' Two-year growth becomes an annual rate: 100 two years back and 110 now give
                    ' (1.1^0.5 - 1) * 100 = 4.88. Missing ends fall back to natural increase as in
                    ' the historic path, and the result is then passed through AMIN with 5.
                    If (s.CPOPURBANBYrM2 Is Nothing) Or (s.CPOPURBANBYr Is Nothing) Then
                        CPOPURBGR.Add(s.Key, (CCBR.Item(s.Key) - CCDR.Item(s.Key)) / 10 + 1)
                    Else
                        CPOPURBGR.Add(s.Key, CSng(((s.CPOPURBANBYr / s.CPOPURBANBYrM2) ^ 0.5 - 1) * 100))
                    End If
                    CPOPURBGR.Item(s.Key) = AMIN(New Single?(5), CPOPURBGR.Item(s.Key))
                    ' The level uses the coalesced value s2, while the 99.5% snap below tests only
                    ' the strict FirstYear value s0.
                    CPOPURBAN.Add(s.Key, s.Value)

                    If CPOPURBAN.Item(s.Key) Is Nothing Then
                        CPOPURBAN.Item(s.Key) = URBANAE(s.Key)
                        CPOPURBAN.Item(s.Key) = AMIN(New Single?(0.95), CPOPURBAN.Item(s.Key)) * CPOP.Item(s.Key)
                    End If
                    If CPOPURBAN.Item(s.Key) / CPOP.Item(s.Key) > 0.9 Then
                        CPOPURBGR.Item(s.Key) = AMIN(New Single?(2), CPOPURBGR.Item(s.Key))
                    End If
                    If s.CPOPURBANBYr IsNot Nothing And CPOP.Item(s.Key) IsNot Nothing Then
                        If s.CPOPURBANBYr >= 0.995 * CPOP.Item(s.Key) Then
                            CPOPURBAN.Item(s.Key) = CPOP.Item(s.Key)
                        End If
                    End If
                    CPOPURBAN.Item(s.Key) = AMIN(CPOP.Item(s.Key), AMAX(CPOPURBAN.Item(s.Key), CSng(0.01 * CPOP.Item(s.Key))))


                Next

            End If
            'Labor Participation Rate
            Dim LABAE As SeriesEstimator = cntx.GetEstimator("LABPARR_Male")

            ' Historic participation takes the closest-year value, else the estimator, and passes
            ' either through ApplyLimits with 5 and 95. The forecast branch stores the slice
            ' without that step.
            If cntx.HistoricMode Then
                Dim y_ As Single? = Nothing
                Dim histY() As Short = (From y In cntx.GetYears("LABPARR_Male")
                                        Order By y).ToArray
                Dim DataDice As IDictionary(Of String, Single?()) = cntx.GetDice("LABPARR_Male", histY)

                For Each r As String In cntx.Regionalization.Keys
                    y_ = getClosestYrVal(DataDice, histY, r, cntx.FirstYear, HistDist)
                    cachedLABPARRMALE.Add(r, ApplyLimits(If(y_, LABAE(r)), 5, 95))

                Next
            Else
                For Each kvp In cntx.GetSlice("LABPARR_Male", cntx.FirstYear, Policy)
                    cachedLABPARRMALE.Add(kvp.Key, kvp.Value)
                Next
            End If

            ' LABAE is reassigned to the female estimator, so the male estimator is no longer
            ' reachable after this line.
            LABAE = cntx.GetEstimator("LABPARR_Female")

            If cntx.HistoricMode Then
                Dim y_ As Single? = Nothing
                Dim histY() As Short = (From y In cntx.GetYears("LABPARR_Female")
                                        Order By y).ToArray
                Dim DataDice As IDictionary(Of String, Single?()) = cntx.GetDice("LABPARR_Female", histY)

                For Each r As String In cntx.Regionalization.Keys
                    y_ = getClosestYrVal(DataDice, histY, r, cntx.FirstYear, HistDist)
                    cachedLABPARRFEMALE.Add(r, ApplyLimits(If(y_, LABAE(r)), 5, 95))
                Next

            Else
                For Each kvp In cntx.GetSlice("LABPARR_Female", cntx.FirstYear, Policy)
                    cachedLABPARRFEMALE.Add(kvp.Key, kvp.Value)
                Next
            End If

            ' Cohort tables are keyed by country, then by names of the form Cohort<number>. The
            ' loop below parses that number with CInt, so a key in any other form throws.
            Dim cagedstM As New Dictionary(Of String, Dictionary(Of String, Single?))
            Dim cagedstF As New Dictionary(Of String, Dictionary(Of String, Single?))
            Dim cfagedstM As New Dictionary(Of String, Dictionary(Of String, Single?))
            Dim cfagedstF As New Dictionary(Of String, Dictionary(Of String, Single?))

            Dim globalParam As GlobalParameters
            Dim BirthMShr, BirthFShr As Single
            ' The database context lives only while the two distributions and BIRTHMSHR are read.
            Using ifsCntx As New IFsContext
                ReadPopCohortDistCtry(cagedstM, cagedstF, cntx, ifsCntx)
                ReadPopAgeSingleDistCtry(cfagedstM, cfagedstF, cntx, ifsCntx)

                ' Single throws unless exactly one BIRTHMSHR row exists. The female share is its
                ' complement, so 0.51 gives 0.49.
                globalParam = (From g In ifsCntx.GlobalParameters
                               Where g.ParameterName = "BIRTHMSHR").Single


                BirthMShr = globalParam.Value
                BirthFShr = 1 - BirthMShr
            End Using

            ' AdjustCohPop runs first and Cohort0 is overwritten after it, so the newborn cohort
            ' of r comes from the crude birth rate. For example, CBR 30 per thousand, CPOP 1000
            ' and male share 0.51 give 30 * 1000 * 0.51 / 1000 = 15.3 males.
            For Each r As String In cntx.Regionalization.Keys
                AdjustCohPop(cagedstM, cagedstF, CPOP, r, cntx)

                cagedstM(r)("Cohort0") = CCBR(r) * CPOP(r) * BirthMShr / 1000
                cagedstF(r)("Cohort0") = CCBR(r) * CPOP(r) * BirthFShr / 1000
            Next
            ' Spreading to single-age tables starts only after every country's cohort table has
            ' been adjusted, so it sees the birth-based Cohort0 values.
            For Each r As String In cntx.Regionalization.Keys
                IFsPOPSpreadAgeDstCountry(r, cfagedstM, cagedstM)
                IFsPOPSpreadAgeDstCountry(r, cfagedstF, cagedstF)
            Next

            Dim MaleP65, FemaleP65 As Single?
            ' Labor force sums only cohorts numbered above 3 for each sex. Because the sums are
            ' Single?, a single Nothing cohort value makes that sex's sum, and then CLAB, Nothing.
            For Each r As String In cntx.Regionalization.Keys
                MaleP65 = 0
                FemaleP65 = 0
                For Each kvp In cagedstM(r)
                    Dim cohortNo = CInt(kvp.Key.Replace("Cohort", ""))
                    If cohortNo > 3 Then
                        MaleP65 += kvp.Value
                    End If
                Next
                For Each kvp In cagedstF(r)
                    Dim cohortNo = CInt(kvp.Key.Replace("Cohort", ""))

                    If cohortNo > 3 Then
                        FemaleP65 += kvp.Value
                    End If
                Next
                ' Participation rates are percents. For example, 400 women at 50 and 500 men at 80
                ' give CLAB = 200 + 400 = 600 and a total rate of 100 * 600 / 900 = 66.7. AMAX
                ' with 0.001 guards the divisor when both sums are zero.
                CLAB.Add(r, FemaleP65 * cachedLABPARRFEMALE(r) / 100 + MaleP65 * cachedLABPARRMALE.Item(r) / 100)
                cachedLABPARRTOT.Add(r, 100 * CLAB(r) / AMAX(New Single?(0.001), FemaleP65 + MaleP65)) 'Calculate the male or female weighted labor participation rate
            Next

            ' These stores come before the migration block. If migration or the file steps throw,
            ' these keys are already set but processed stays False.
            cntx.Store("CPOPURBAN", CPOPURBAN)
            cntx.Store("CPOPURBGR", CPOPURBGR)
            cntx.Store("CLAB", CLAB)
            cntx.Store("CCBR", CCBR)
            cntx.Store("CCDR", CCDR)
            cntx.Store("cagedstM", cagedstM)
            cntx.Store("cagedstF", cagedstF)
            cntx.Store("cfagedstM", cfagedstM)
            cntx.Store("cfagedstF", cfagedstF)

            'Migration
            weightSeries = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP")
            cachedMIGRANTSTOCKS = New Dictionary(Of String, Single?)
            cachedMIGRATE = New Dictionary(Of Integer, Single?)

            ' Migration data arrays are indexed as year minus the table's first year, so these
            ' tables must cover consecutive years from their first entry.
            Dim MigrationRateYrs() As Short = (From y In cntx.GetYears(cntx.MigrationRateTbl)
                                               Order By y).ToArray
            Dim MigrationRateData As IDictionary(Of String, Single?()) = cntx.GetDice(cntx.MigrationRateTbl, MigrationRateYrs)
            Dim MigrantsYrs() As Short = (From y In cntx.GetYears(cntx.MigrantsTbl)
                                          Order By y).ToArray
            Dim MigrantsData As IDictionary(Of String, Single?()) = cntx.GetDice(cntx.MigrantsTbl, MigrantsYrs)
            Dim SeriesForecastMigrantRateIn() As Short = (From y In cntx.GetYears("SeriesForecastMigrantRateIn")
                                                          Order By y).ToArray
            Dim SeriesForecastMigrantRateInData As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesForecastMigrantRateIn", SeriesForecastMigrantRateIn)
            Dim SeriesForecastMigrantRateInDataIdx As Short
            Dim SeriesForecastMigrantRateOut() As Short = (From y In cntx.GetYears("SeriesForecastMigrantRateOut")
                                                           Order By y).ToArray
            Dim SeriesForecastMigrantRateOutData As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesForecastMigrantRateOut", SeriesForecastMigrantRateOut)
            Dim SeriesForecastMigrantRateOutDataIdx As Short

            ' Arrays run 0..regCount by 0..yrCount, and column c holds year FirstYear + c - 1.
            ' Column 1 is therefore FirstYear, and the year loop writes no row or column 0.
            Dim regCount As Integer = cntx.GetDimension(1).Buckets.Count
            Dim yrCount As Integer = cntx.LastYear - cntx.FirstYear + 1
            Dim MigrateRates(0, 0) As Single?
            ReDim MigrateRates(regCount, yrCount)
            Dim RateIn As IDictionary(Of String, Single?) = New Dictionary(Of String, Single?)
            Dim RateOut As IDictionary(Of String, Single?) = New Dictionary(Of String, Single?)
            Dim MigrateInRates(0, 0), MigrateOutRates(0, 0) As Single?
            ReDim MigrateInRates(regCount, yrCount)
            ReDim MigrateOutRates(regCount, yrCount)
            Dim RegMigrateIn As IDictionary(Of Integer, Single?) = New Dictionary(Of Integer, Single?)
            Dim RegMigrateOut As IDictionary(Of Integer, Single?) = New Dictionary(Of Integer, Single?)
            Dim MigrantShare As IDictionary(Of String, Single?) = New Dictionary(Of String, Single?)
            Dim RegMigrate As IDictionary(Of Integer, Single?) = New Dictionary(Of Integer, Single?)
            Dim prevVal As Single?
            Dim posSum, negSum, avgRate As Single

            ' Each pass handles one simulated year: it builds country shares and rates, balances
            ' them, and stores region rates in that year's column.
            For md As Integer = cntx.FirstYear To cntx.LastYear
                ' Once the year passes the last migration-rate year or LastYearMigration, the
                ' previous column is copied into all remaining columns and the loop stops. With
                ' FirstYear 2020 and a stop at 2026, column 6 (2025) fills columns 7 through the
                ' last.
                If md > MigrationRateYrs(MigrationRateYrs.Count - 1) Or md > cntx.LastYearMigration Then
                    For regIdx As Integer = 1 To regCount
                        For futYr As Integer = md To cntx.LastYear
                            MigrateRates(regIdx, futYr - cntx.FirstYear + 1) = MigrateRates(regIdx, md - cntx.FirstYear)
                            MigrateInRates(regIdx, futYr - cntx.FirstYear + 1) = MigrateInRates(regIdx, md - cntx.FirstYear)
                            MigrateOutRates(regIdx, futYr - cntx.FirstYear + 1) = MigrateOutRates(regIdx, md - cntx.FirstYear)
                        Next
                    Next
                    Exit For
                End If
                posSum = 0
                negSum = 0
                SeriesForecastMigrantRateInDataIdx = getYearIdx(SeriesForecastMigrantRateIn, CShort(md))
                SeriesForecastMigrantRateOutDataIdx = getYearIdx(SeriesForecastMigrantRateOut, CShort(md))
                ' In the first year each country's stock starts at 0. In later years the previous
                ' year's entries are removed first, because Dictionary.Add throws on an existing
                ' key.
                For Each r As String In cntx.Regionalization.Keys
                    If md = cntx.FirstYear Then
                        cachedMIGRANTSTOCKS.Add(r, 0)
                    Else
                        MigrantShare.Remove(r)
                        RateIn.Remove(r)
                        RateOut.Remove(r)
                    End If
                    ' A country counts only when both its rate and its migrant figure exist for
                    ' the year. Its migrant figure is added to posSum when the rate is positive
                    ' and subtracted into negSum otherwise; a country lacking either gets share 0.
                    If MigrationRateData(r)(md - MigrationRateYrs(0)) IsNot Nothing And MigrantsData(r)(md - MigrantsYrs(0)) IsNot Nothing Then
                        MigrantShare.Add(r, MigrationRateData(r)(md - MigrationRateYrs(0)))
                        If MigrantShare(r) > 0 Then
                            posSum += MigrantsData(r)(md - MigrantsYrs(0)).Value
                        Else
                            negSum -= MigrantsData(r)(md - MigrantsYrs(0)).Value
                        End If
                        ' Stocks are sums of flows. In historic mode they add the flows of
                        ' FirstYear through FirstYear+15. Otherwise, while md is at most
                        ' FirstYear+40, they add the flow from 40 years before md, covering
                        ' FirstYear-40 through FirstYear, so the migrants table must start at
                        ' least 40 years before FirstYear.
                        If cntx.HistoricMode Then
                            If Not md > cntx.FirstYear + 15 Then
                                prevVal = cachedMIGRANTSTOCKS(r)
                                cachedMIGRANTSTOCKS.Remove(r)
                                cachedMIGRANTSTOCKS.Add(r, prevVal + MigrantsData(r)(md - MigrantsYrs(0)).Value)
                            End If
                        Else
                            If Not md - 40 > cntx.FirstYear Then
                                If MigrantsData(r)(md - MigrantsYrs(0) - 40).HasValue Then
                                    prevVal = cachedMIGRANTSTOCKS(r)
                                    cachedMIGRANTSTOCKS.Remove(r)
                                    cachedMIGRANTSTOCKS.Add(r, prevVal + MigrantsData(r)(md - MigrantsYrs(0) - 40).Value)
                                End If
                            End If
                        End If
                    Else
                        MigrantShare.Add(r, 0)
                    End If
                    ' Inflow and outflow rates are 0 before a series' first year. From then on
                    ' they take the value at md when present, and otherwise the closest-year value
                    ' within HistDist.
                    If md < SeriesForecastMigrantRateIn(0) Then
                        RateIn.Add(r, 0)
                    Else
                        If SeriesForecastMigrantRateInData(r)(SeriesForecastMigrantRateInDataIdx).HasValue Then
                            RateIn.Add(r, SeriesForecastMigrantRateInData(r)(SeriesForecastMigrantRateInDataIdx))
                        Else
                            RateIn.Add(r, getClosestYrVal(SeriesForecastMigrantRateInData, SeriesForecastMigrantRateIn, r, md, HistDist))
                        End If
                    End If
                    If md < SeriesForecastMigrantRateOut(0) Then
                        RateOut.Add(r, 0)
                    Else
                        If SeriesForecastMigrantRateOutData(r)(SeriesForecastMigrantRateOutDataIdx).HasValue Then
                            RateOut.Add(r, SeriesForecastMigrantRateOutData(r)(SeriesForecastMigrantRateOutDataIdx))
                        Else
                            RateOut.Add(r, getClosestYrVal(SeriesForecastMigrantRateOutData, SeriesForecastMigrantRateOut, r, md, HistDist))
                        End If
                    End If
                Next
                ' Shares are rescaled so both sides balance to the mean of the two totals. With
                ' posSum 300 and negSum 100, avgRate is 200, so positive shares are multiplied by
                ' 200/300 and the rest by 200/100. A zero share stays zero, and AMAX with 0.001
                ' guards a side with no members.
                avgRate = (posSum + negSum) / 2
                For Each r As String In cntx.Regionalization.Keys
                    If MigrantShare(r) > 0 Then
                        prevVal = MigrantShare(r)
                        MigrantShare.Remove(r)
                        MigrantShare.Add(r, prevVal * avgRate / AMAX(0.001, posSum))
                    Else
                        prevVal = MigrantShare(r)
                        MigrantShare.Remove(r)
                        MigrantShare.Add(r, prevVal * avgRate / AMAX(0.001, negSum))
                    End If
                Next

                ' Each region id gets the average of share times population weight over its member
                ' countries, divided by the group's total weight. Shares 2 and 4 with weights 10
                ' and 30 give (20 + 120) / 2 / 40 = 1.75. The same grouping builds RegMigrateIn
                ' and RegMigrateOut.
                RegMigrate = (From s In MigrantShare
                              Join reg In cntx.Regionalization On s.Key Equals reg.Key
                              Join w In weightSeries On s.Key Equals w.Key
                              Group s.Value, Weight = w.Value By RegionId = reg.Value Into Data = Group, TotalWeight = Sum(Weight)
                             ).ToDictionary(Function(grp) grp.RegionId,
                                            Function(grp) grp.Data.Average(Function(v) v.Value * v.Weight) / grp.TotalWeight)
                RegMigrateIn = (From s In RateIn
                                Join reg In cntx.Regionalization On s.Key Equals reg.Key
                                Join w In weightSeries On s.Key Equals w.Key
                                Group s.Value, Weight = w.Value By RegionId = reg.Value Into Data = Group, TotalWeight = Sum(Weight)
                               ).ToDictionary(Function(grp) grp.RegionId,
                                              Function(grp) grp.Data.Average(Function(v) v.Value * v.Weight) / grp.TotalWeight)
                RegMigrateOut = (From s In RateOut
                                 Join reg In cntx.Regionalization On s.Key Equals reg.Key
                                 Join w In weightSeries On s.Key Equals w.Key
                                 Group s.Value, Weight = w.Value By RegionId = reg.Value Into Data = Group, TotalWeight = Sum(Weight)
                                ).ToDictionary(Function(grp) grp.RegionId,
                                               Function(grp) grp.Data.Average(Function(v) v.Value * v.Weight) / grp.TotalWeight)

                ' The lookups by 1..regCount need every bucket index to appear as a region id in
                ' Regionalization, or the dictionary lookup throws. GetValueOrDefault stores 0 for
                ' a null in or out value.
                For regIdx As Integer = 1 To regCount
                    MigrateRates(regIdx, md - cntx.FirstYear + 1) = RegMigrate(regIdx)
                    MigrateInRates(regIdx, md - cntx.FirstYear + 1) = RegMigrateIn(regIdx).GetValueOrDefault
                    MigrateOutRates(regIdx, md - cntx.FirstYear + 1) = RegMigrateOut(regIdx).GetValueOrDefault
                Next
            Next

            ' Stocks are balanced like the shares. Positive stocks totaling 600 and negative
            ' stocks totaling -200 give avgStock 400, so 300 becomes 300 / 600 * 400 = 200 and
            ' -100 becomes -100 / 200 * 400 = -200, and each side then sums to 400 in size. Zero
            ' stocks are untouched, and a side with no members is never divided by.
            Dim posStock, negStock, avgStock As Single
            posStock = 0
            negStock = 0
            For Each r As String In cntx.Regionalization.Keys
                If cachedMIGRANTSTOCKS(r) > 0 Then
                    posStock += cachedMIGRANTSTOCKS(r).Value
                End If
                If cachedMIGRANTSTOCKS(r) < 0 Then
                    negStock += cachedMIGRANTSTOCKS(r).Value
                End If
            Next
            avgStock = (posStock + Math.Abs(negStock)) / 2
            For Each r As String In cntx.Regionalization.Keys
                If cachedMIGRANTSTOCKS(r) > 0 Then
                    prevVal = cachedMIGRANTSTOCKS(r)
                    cachedMIGRANTSTOCKS.Remove(r)
                    cachedMIGRANTSTOCKS.Add(r, prevVal / posStock * avgStock)
                End If
                If cachedMIGRANTSTOCKS(r) < 0 Then
                    prevVal = cachedMIGRANTSTOCKS(r)
                    cachedMIGRANTSTOCKS.Remove(r)
                    cachedMIGRANTSTOCKS.Add(r, prevVal / Math.Abs(negStock) * avgStock)
                End If
            Next

            ' Foreign stocks and flows by direction: historic mode takes the value closest to
            ' FirstYear within HistDist, and forecast mode takes the BaseYear slice with
            ' MostRecent coalescing.
            If cntx.HistoricMode Then
                Dim SeriesForecastMigrantStockIn() As Short = (From y In cntx.GetYears("SeriesForecastMigrantStockIn")
                                                               Order By y).ToArray
                Dim SeriesForecastMigrantStockInData As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesForecastMigrantStockIn", SeriesForecastMigrantStockIn)

                Dim SeriesForecastMigrantStockOut() As Short = (From y In cntx.GetYears("SeriesForecastMigrantStockOut")
                                                                Order By y).ToArray
                Dim SeriesForecastMigrantStockOutData As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesForecastMigrantStockOut", SeriesForecastMigrantStockOut)

                Dim SeriesForecastMigrantFlowIn() As Short = (From y In cntx.GetYears("SeriesForecastMigrantFlowIn")
                                                              Order By y).ToArray
                Dim SeriesForecastMigrantFlowInData As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesForecastMigrantFlowIn", SeriesForecastMigrantFlowIn)

                Dim SeriesForecastMigrantFlowOut() As Short = (From y In cntx.GetYears("SeriesForecastMigrantFlowOut")
                                                               Order By y).ToArray
                Dim SeriesForecastMigrantFlowOutData As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesForecastMigrantFlowOut", SeriesForecastMigrantFlowOut)

                For Each r As String In cntx.Regionalization.Keys
                    CPOPFOREIGNIN.Add(r, getClosestYrVal(SeriesForecastMigrantStockInData, SeriesForecastMigrantStockIn, r, cntx.FirstYear, HistDist))
                    CPOPFOREIGNOUT.Add(r, getClosestYrVal(SeriesForecastMigrantStockOutData, SeriesForecastMigrantStockOut, r, cntx.FirstYear, HistDist))
                    CMIGRANTSIN.Add(r, getClosestYrVal(SeriesForecastMigrantFlowInData, SeriesForecastMigrantFlowIn, r, cntx.FirstYear, HistDist))
                    CMIGRANTSOUT.Add(r, getClosestYrVal(SeriesForecastMigrantFlowOutData, SeriesForecastMigrantFlowOut, r, cntx.FirstYear, HistDist))
                Next
            Else
                For Each kvp In cntx.GetSlice("SeriesForecastMigrantStockIn", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(s) New With {s.Key, s.Value})
                    CPOPFOREIGNIN.Add(kvp.Key, kvp.Value)
                Next
                For Each kvp In cntx.GetSlice("SeriesForecastMigrantStockOut", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(s) New With {s.Key, s.Value})
                    CPOPFOREIGNOUT.Add(kvp.Key, kvp.Value)
                Next
                For Each kvp In cntx.GetSlice("SeriesForecastMigrantFlowIn", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(s) New With {s.Key, s.Value})
                    CMIGRANTSIN.Add(kvp.Key, kvp.Value)
                Next
                For Each kvp In cntx.GetSlice("SeriesForecastMigrantFlowOut", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(s) New With {s.Key, s.Value})
                    CMIGRANTSOUT.Add(kvp.Key, kvp.Value)
                Next
            End If

            ' The data file scanned below is IFsHist.Dat in historic mode and IFs.Dat otherwise,
            ' both under PutDataFileDir.
            Dim sLine As String
            Dim B() As String
            Dim Cn As String = cntx.PutDataFileDir

            If cntx.HistoricMode Then
                Cn = Cn & "IFsHist.Dat"
            Else
                Cn = Cn & "IFs.Dat"
            End If


            Dim bh As String
            Dim bm As String
            Dim bfi As String
            Dim bfo As String
            Dim bmi As String
            Dim bmo As String
            Dim Idx As Integer
            Dim yr As Integer
            Dim bEmtrates As Boolean() = New Boolean(regCount) {}
            Dim bIsWorld As Boolean = False

            ' The scan marks in bEmtrates each region that already has a migrater line, so the
            ' writer below generates lines only for the rest.
            Using A As New StreamReader(Cn)
                sLine = A.ReadLine()

                Do While sLine IsNot Nothing

                    ' Substring(1, 9) skips the first character and needs every non-blank line to
                    ' hold at least ten characters, or it throws. The match ignores case.
                    If sLine.Length > 0 AndAlso sLine.Substring(1, 9).ToUpper = "MIGRATER," Then
                        ' A migrater line naming "WORLD" in quotes, in any case, sets the flag.
                        ' ReadToEnd then drains the reader, so the next ReadLine returns Nothing,
                        ' the loop ends, and no supplemental file is written.
                        If sLine.ToUpper.Contains("""WORLD""") Then
                            bIsWorld = True
                            A.ReadToEnd()
                        Else
                            B = sLine.Split(","c)

                            B(1) = B(1).Replace("""", "")
                            ' The second comma field, with quotes stripped, is matched against
                            ' dimension-1 bucket names. FirstOrDefault yields a pair with key 0
                            ' when nothing matches, and that case is treated as a group name.
                            Dim emis As KeyValuePair(Of Short, String) = (From r In cntx.GetDimension(1).Buckets
                                                                          Where r.Value = B(1)).FirstOrDefault

                            Idx = emis.Key
                            If Idx > 0 Then
                                bEmtrates(Idx) = True
                            Else

                                ' A group name must match exactly one GroupIDNewFull row or Single
                                ' throws. Its Regions collection is loaded explicitly, and each
                                ' member region id is marked.
                                Using ifCntx As New IFsContext
                                    Dim grpFull = (From g In ifCntx.GroupIDNewFull
                                                   Where g.GroupName = B(1)).Single
                                    ifCntx.Entry(grpFull).Collection(Function(g) g.Regions).Load()
                                    For Each reg In grpFull.Regions
                                        Idx = reg.RegionId
                                        bEmtrates(Idx) = True
                                    Next
                                End Using
                            End If
                        End If
                    End If
                    sLine = A.ReadLine
                Loop
            End Using

            Dim obj As Boolean = File.Exists(cntx.DataFileDir & "IFsForDyadic.db")

            ' Rates are written only when no world entry was found. The file depends on the mode
            ' and is opened with append False, so each run replaces its previous contents.
            If bIsWorld = False Then

                Dim wfp As StreamWriter

                If cntx.HistoricMode Then
                    wfp = New StreamWriter(cntx.PutDataFileDir & cntx.SupplementalHistoricDataFile, False)
                Else
                    wfp = New StreamWriter(cntx.PutDataFileDir & cntx.SupplementalDataFile, False)
                End If
                Try
                'open the dedicated file for writing

                ' Loop through the regions without a migration rate entry
                Dim yrs As Integer = cntx.LastYear - cntx.FirstYear + 1
                ' Each unmarked region gets three lines: migrater, MIGRATEIN and MIGRATEOUT. Each
                ' line is the quoted region name followed by one value per year from FirstYear to
                ' LastYear, rounded to four decimals, as in migrater,"Name",0.0123,0.0125.
                For i = 1 To regCount
                    If bEmtrates(i) = False Then

                        ' Start each line with its series name and region
                        bh = "migrater,""" & cntx.GetDimension(1).Buckets(CShort(i)) & ""","
                        bfi = "MIGRATEIN," & """" & cntx.GetDimension(1).Buckets(CShort(i)) & ""","
                        bfo = "MIGRATEOUT," & """" & cntx.GetDimension(1).Buckets(CShort(i)) & ""","
                        ' Record data for years for each line
                        For yr = 1 To yrs

                            ' Record 4 decimal places
                            If yr = 1 Then
                                ' The first value has no leading comma and later years prepend
                                ' one, so a line never ends with a comma.
                                bm = Math.Round(MigrateRates(i, 1).Value, 4).ToString.TrimStart
                                bmi = Math.Round(MigrateInRates(i, 1).Value, 4).ToString.TrimStart
                                bmo = Math.Round(MigrateOutRates(i, 1).Value, 4).ToString.TrimStart
                                bh &= bm
                                bfi &= bmi
                                bfo &= bmo
                            End If

                            ' Don't tack onto the first or last comma
                            If yr > 1 Then
                                bh &= "," & Math.Round(MigrateRates(i, yr).Value, 4).ToString.TrimStart
                                bfi &= "," & Math.Round(MigrateInRates(i, yr).Value, 4).ToString.TrimStart
                                bfo &= "," & Math.Round(MigrateOutRates(i, yr).Value, 4).ToString.TrimStart
                            End If
                        Next

                        ' Write line to file
                        wfp.WriteLine(bh)
                        wfp.WriteLine(bfi)
                        wfp.WriteLine(bfo)
                    End If

                Next
                ' In historic mode every line of IFsHist.Dat is copied after the generated lines,
                ' so the supplemental file holds the generated rates first and the full data file
                ' after them.
                If cntx.HistoricMode Then
                    Cn = cntx.PutDataFileDir & "IFsHist.Dat"

                    ' Open input file
                    Using r As StreamReader = New StreamReader(Cn)
                        bh = r.ReadLine()

                        ' Copy all lines
                        Do While bh IsNot Nothing
                            wfp.WriteLine(bh)
                            bh = r.ReadLine
                        Loop
                    End Using
                End If

                Finally
                    ' Closing in Finally releases the file even when a write or the copy throws.
                    wfp.Close()
                End Try
            End If

            ' The balanced stocks are stored under CPOPFOREIGN. The region in and out rates stored
            ' are those of the last year the loop processed, not the whole series.
            cntx.Store("CPOPFOREIGN", cachedMIGRANTSTOCKS)
            cntx.Store("CPOPFOREIGNIN", CPOPFOREIGNIN)
            cntx.Store("CPOPFOREIGNOUT", CPOPFOREIGNOUT)
            cntx.Store("CMIGRANTSIN", CMIGRANTSIN)
            cntx.Store("CMIGRANTSOUT", CMIGRANTSOUT)

            cntx.Store("MIGRATEIN", RegMigrateIn)
            cntx.Store("MIGRATEOUT", RegMigrateOut)

            ' Set last, so the guard at the top skips only after a run that reached this point.
            processed = True
        End Sub

    End Class

End Module
