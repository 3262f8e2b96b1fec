' Loads base-year international flows for each region and reconciles them into the aggregator's
' shared tables: worker remittances, aid given and received, aid share, exports, imports, current
' account and primary and secondary income. Each block branches on cntx.HistoricMode: historic
' runs take the value closest to FirstYear within HistDist through getClosestYrVal, while other
' runs use a BaseYear slice or an average over recent years. Percent-of-GDP inputs become values
' through CGDP, and regions with CGDPPC above 13 absorb the rescaling that makes world outflows
' match world inflows. CGDP, CGDPPC, CGDPPCP and the foreign population tables must already hold
' every region before this runs. At the end, exports and imports are pushed so that trade
' including aid and remittances moves toward a band of plus or minus 20 percent of GDP.
Imports IFs.Data

Partial Public Module Economy
    Partial Public Class EconomicAggregator
        Inherits Commons.GdpWeightedAverageAggregator

        ''' <summary>
        ''' Runs its blocks in a fixed order: remittances, aid, exports and imports, current
        ''' account, then the trade-gap adjustment, because that last step reads CAIDREC, CAIDDON,
        ''' CXWORKREMITIN and CXWORKREMITOUT as already rescaled values.
        ''' </summary>
        Private Sub ReadAndProcessIntlFlowData(cntx As IRebuildFacade)
            Dim cwr_in As Single? = 0
            Dim cwr_out As Single? = 0
            Dim cwr_out_rich As Single? = 0
            Dim startYear As Integer
            Dim tmp As Single?

            'Get baseyear remittances data (received and paid, as percent of GDP)
            Dim wremprPriFact As New Dictionary(Of String, Single?)
            ' Both dictionaries hold remittance values, not percents, once filled; a region whose
            ' percent is Nothing stays Nothing here because nullable multiplication propagates
            ' Nothing.
            Dim wremppriFact As New Dictionary(Of String, Single?)

            ' Historic mode picks the value closest to FirstYear within HistDist from all
            ' available years; the years are sorted so the arrays line up with the dice columns
            ' that getClosestYrVal indexes.
            If cntx.HistoricMode Then
                Dim const_REMITRECEIVEDGDP As String = "SeriesXWorkerRemitReceivedGDP"
                Dim const_REMITPAIDGDP As String = "SeriesXWorkerRemitPaidGDP"

                Dim remitYearsReceivedArr As Short() =
                        cntx.GetYears(const_REMITRECEIVEDGDP).OrderBy(Function(y) y).ToArray()
                Dim remitYearsPaidArr As Short() =
                        cntx.GetYears(const_REMITPAIDGDP).OrderBy(Function(y) y).ToArray()

                Dim wremprPriSliceB As IDictionary(Of String, Single?()) = cntx.GetDice(const_REMITRECEIVEDGDP, remitYearsReceivedArr)
                Dim wremppriSliceB As IDictionary(Of String, Single?()) = cntx.GetDice(const_REMITPAIDGDP, remitYearsPaidArr)

                ' Iterates the full region list, so every region gets an entry even when the
                ' series has no data for it.
                For Each ri As String In cntx.Regionalization.Keys
                    wremprPriFact.Add(ri, getClosestYrVal(wremprPriSliceB, remitYearsReceivedArr,
                                                          ri, cntx.FirstYear, HistDist, 0) * CGDP(ri) / 100.0F)
                    wremppriFact.Add(ri, getClosestYrVal(wremppriSliceB, remitYearsPaidArr,
                                                         ri, cntx.FirstYear, HistDist, 0) * CGDP(ri) / 100.0F)
                Next
            Else
                Dim wremprPriSlice As IDictionary(Of String, Single?) =
                        cntx.GetSlice("SeriesXWorkerRemitReceivedGDP", cntx.BaseYear, CoalescePolicy.MostRecent)
                Dim wremppriSlice As IDictionary(Of String, Single?) =
                        cntx.GetSlice("SeriesXWorkerRemitPaidGDP", cntx.BaseYear, CoalescePolicy.MostRecent)

                ' The join keeps only regions present in both slices; the later loop reads
                ' wremppriFact(ri) and wremprPriFact(ri) for every region, so both slices are
                ' expected to cover every region key.
                For Each pair In wremprPriSlice.Join(
                    wremppriSlice, Function(s) s.Key, Function(s2) s2.Key,
                        Function(s, s2) New With {s.Key, s.Value, .Value2 = s2.Value})
                    wremprPriFact.Add(pair.Key, pair.Value * CGDP(pair.Key) / 100.0F)
                    wremppriFact.Add(pair.Key, pair.Value2 * CGDP(pair.Key) / 100.0F)
                Next
            End If

            ' Missing remittances become zero and negatives are floored at zero before they enter
            ' CXWORKREMITIN and CXWORKREMITOUT.
            For Each ri As String In cntx.Regionalization.Keys
                If wremppriFact(ri) Is Nothing Then wremppriFact(ri) = 0.0F
                If wremprPriFact(ri) Is Nothing Then wremprPriFact(ri) = 0.0F
                CXWORKREMITIN.Add(ri, AMAX(wremprPriFact(ri), 0.0F))
                CXWORKREMITOUT.Add(ri, AMAX(wremppriFact(ri), 0.0F))
                cwr_in += CXWORKREMITIN(ri)
                cwr_out += CXWORKREMITOUT(ri)
                If CGDPPC(ri) > 13.0F Then
                    cwr_out_rich += CXWORKREMITOUT(ri)
                End If
            Next

            Dim remitOutForeign As Single?
            Dim remitInForeign As Single?

            ' The running totals are restarted because the remittance tables are about to change
            ' for regions estimated from foreign worker counts, and the totals must reflect those
            ' estimates.
            cwr_in = 0.0F
            cwr_out = 0.0F
            cwr_out_rich = 0.0F
            'Where no remittance data exist, estimate remittances from foreign workers with
            'regressions of remittances per worker on GDP per capita
            Dim pFrgRemitOut As SeriesEstimator =
                    cntx.GetRegression("GDP/Capita Versus Remittances Sent Out per Foreign Worker (2017)").ToEstimator(CGDPPC)
            ' Both estimators evaluate a regression at a region's CGDPPC, giving remittances per
            ' worker that are multiplied by a head count below.
            Dim pFrgRemitIn As SeriesEstimator =
                    cntx.GetRegression("GDP/Capita Versus Remittances Received per Worker Abroad (2017)").ToEstimator(CGDPPC)
            For Each ri As String In cntx.Regionalization.Keys
                ' Estimation runs only where there are foreign workers and the data value is
                ' effectively zero (below 0.000001), so reported remittances are never
                ' overwritten.
                If CPOPFOREIGNIN(ri) > 0.0F AndAlso CXWORKREMITOUT(ri) < 0.000001 Then
                    remitOutForeign = pFrgRemitOut.Invoke(ri)
                    CXWORKREMITOUT(ri) = CPOPFOREIGNIN(ri) * remitOutForeign
                End If
                If CPOPFOREIGNOUT(ri) > 0.0F AndAlso CXWORKREMITIN(ri) < 0.000001 Then
                    remitInForeign = pFrgRemitIn.Invoke(ri)
                    CXWORKREMITIN(ri) = CPOPFOREIGNOUT(ri) * remitInForeign
                End If
                cwr_in += CXWORKREMITIN(ri)
                cwr_out += CXWORKREMITOUT(ri)
            Next

            For Each ri As String In cntx.Regionalization.Keys
                If CGDPPC(ri) > 13.0F Then
                    cwr_out_rich += CXWORKREMITOUT(ri)
                End If
            Next

            'Rescale remittances sent out to other countries to distribute them among high
            'income countries
            tmp = cwr_in - cwr_out
            ' Scales the outflows of rich regions so that world outflow equals world inflow.
            ' Example: in = 100, out = 80, rich out = 50 gives (50 + 20) / 50 = 1.4; rich out
            ' becomes 70, so total out is 30 + 70 = 100.
            RemitNormPaid = (cwr_out_rich + tmp) / cwr_out_rich
            ' Received remittances are left at their data values; the multiplication by
            ' RemitNormReceived below therefore changes nothing.
            RemitNormReceived = 1.0F

            For Each ri As String In cntx.Regionalization.Keys
                CXWORKREMITIN(ri) = CXWORKREMITIN(ri) * RemitNormReceived
                'only rich regions pay out the rescaled remittances
                If CGDPPC(ri) > 13.0F Then
                    ' Only regions above the CGDPPC threshold are rescaled, which matches
                    ' cwr_out_rich, the denominator of RemitNormPaid.
                    CXWORKREMITOUT(ri) = CXWORKREMITOUT(ri) * RemitNormPaid
                End If
                ' CXWORKREMIT is the net flow, positive when a region receives more than it sends.
                CXWORKREMIT.Add(ri, CXWORKREMITIN(ri) - CXWORKREMITOUT(ri))
            Next

            Dim aidDonTotal As Single? = 0.0F
            Dim aidRecTotal As Single? = 0.0F
            Dim rich As Integer = 0
            Dim aid As Single? = 0.0F

            'Aid received, as percent of GNI, capped at 50 percent
            If cntx.HistoricMode Then
                Dim const_AidRecGNI As String = "SeriesAIDRecGNIOECD"
                Dim aidRecYearsArr As Short() =
                        cntx.GetYears(const_AidRecGNI).OrderBy(Function(y) y).ToArray()
                Dim aidRecDice As IDictionary(Of String, Single?()) = cntx.GetDice(const_AidRecGNI, aidRecYearsArr)
                For Each x As String In cntx.Regionalization.Keys
                    ' A region with no value near FirstYear gets zero aid received.
                    Dim aidRecValue As Single? = getClosestYrVal(aidRecDice, aidRecYearsArr, x, cntx.FirstYear, HistDist, 0)
                    If aidRecValue Is Nothing Then aidRecValue = 0.0F
                    CAIDREC.Add(x, Amin(aidRecValue, 50.0F))
                Next
            Else
                Dim aidRecYearsArr As Short() =
                        cntx.GetYears("SeriesAIDRecGNIOECD").OrderBy(Function(y) y).ToArray()
                Dim aidRecDice As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesAIDRecGNIOECD", aidRecYearsArr)
                ' The four-year window starts at the fourth-from-last available year, or at
                ' BaseYear if that is earlier. Example: years 2015 to 2020 and BaseYear 2022 give
                ' start 2017, averaging 2017 to 2020; BaseYear 2016 gives 2016 to 2019. The series
                ' needs at least four years for this index.
                If cntx.BaseYear > aidRecYearsArr(aidRecYearsArr.Count - 4) Then
                    startYear = aidRecYearsArr(aidRecYearsArr.Count - 4)
                Else
                    startYear = cntx.BaseYear
                End If
                For Each x As String In cntx.Regionalization.Keys
                    Dim aidCount As Integer = 0
                    Dim aidSum As Single? = 0.0F
                    ' average of the available values over the last 4 years
                    For year As Integer = 1 To 4
                        ' Years missing from the array give a negative index from getYearIdx and
                        ' are skipped, as are Nothing values, so the average covers only years
                        ' with data.
                        Dim yr1 As Short = CShort(startYear + year - 1)
                        Dim year_index As Short = getYearIdx(aidRecYearsArr, yr1)
                        If year_index >= 0 Then
                            Dim aid_temp As Single? = aidRecDice(x)(year_index)
                            If aid_temp IsNot Nothing Then
                                aidCount = aidCount + 1
                                aidSum = aidSum + aid_temp
                            End If
                        End If
                    Next year
                    ' With no data in the window the region gets zero rather than a regression
                    ' estimate.
                    If aidCount >= 1 Then
                        CAIDREC.Add(x, aidSum / aidCount)
                    Else
                        CAIDREC.Add(x, 0.0F)
                    End If
                    ' Caps aid received at 50 in both modes; negative values pass through the cap
                    ' and are handled below.
                    CAIDREC(x) = Amin(CAIDREC(x), 50.0F)
                Next
            End If

            aidDonTotal = 0.0F
            aidRecTotal = 0.0F

            If cntx.HistoricMode Then
                Dim Const_AidDon As String = "aiddon"
                Dim AidDonYearsArr As Short() =
                        cntx.GetYears(Const_AidDon).OrderBy(Function(y) y).ToArray()

                Dim aiddonYears As IDictionary(Of String, Single?()) = cntx.GetDice(Const_AidDon, AidDonYearsArr)
                For Each x As String In cntx.Regionalization.Keys
                    ' Aid donated may remain Nothing here; it is replaced with zero in the loop
                    ' that follows.
                    CAIDDON.Add(x, getClosestYrVal(aiddonYears, AidDonYearsArr, x, cntx.FirstYear, HistDist, 0))
                Next
            Else
                For Each pair In cntx.GetSlice("aiddon", cntx.BaseYear, CoalescePolicy.MostRecent).Select(
                    Function(s) New With {s.Key, s.Value})
                    CAIDDON.Add(pair.Key, pair.Value)
                Next
            End If

            For Each ri As String In cntx.Regionalization.Keys
                ' Aid donated is read as a percent of GDP and turned into a value in this loop,
                ' after the netting and flooring.
                If CAIDDON(ri) Is Nothing Then CAIDDON(ri) = 0.0F
                'negative aid received is moved over to aid given
                If CAIDREC(ri) < 0.0F Then
                    CAIDDON(ri) = CAIDDON(ri) - CAIDREC(ri)
                    CAIDREC(ri) = 0.0F
                End If
                CAIDDON(ri) = AMAX(CAIDDON(ri), 0.0F)
                'convert from percent of GDP to values
                CAIDDON(ri) = CAIDDON(ri) * CGDP(ri) / 100.0F
                CAIDREC(ri) = CAIDREC(ri) * CGDP(ri) / 100.0F
                aidDonTotal = aidDonTotal + CAIDDON(ri)
                aidRecTotal = aidRecTotal + CAIDREC(ri)
                ' aid sums donations only from regions above the CGDPPC threshold; it is the base
                ' that the aid rescaling below applies to.
                If CGDPPC(ri) > 13.0F Then
                    aid = aid + CAIDDON(ri)
                End If
            Next

            If cntx.HistoricMode Then
                Dim Const_AidRec As String = "SeriesAidRecGrantTotRev"
                Dim AidRecYearsArr As Short() =
                        cntx.GetYears(Const_AidRec).OrderBy(Function(y) y).ToArray()

                Dim aidrecYears As IDictionary(Of String, Single?()) = cntx.GetDice(Const_AidRec, AidRecYearsArr)
                For Each x As String In cntx.Regionalization.Keys
                    CAIDSHARE.Add(x, getClosestYrVal(aidrecYears, AidRecYearsArr, x, cntx.FirstYear, HistDist, 0))
                Next
            Else
                For Each pair In cntx.GetSlice("SeriesAidRecGrantTotRev", cntx.BaseYear, CoalescePolicy.MostRecent).Select(
                    Function(s) New With {s.Key, s.Value})
                    CAIDSHARE.Add(pair.Key, pair.Value)
                Next
            End If
            For Each ri As String In cntx.Regionalization.Keys
                ' A missing value is set to 100 so that the share computed next becomes zero.
                If CAIDSHARE(ri) Is Nothing Then CAIDSHARE(ri) = 100.0F
                ' Stores the complement as a fraction. Example: 30 becomes (100 - 30) / 100 = 0.7.
                CAIDSHARE(ri) = (100.0F - CAIDSHARE(ri)) / 100.0F
            Next

            'Rescale aid given by rich regions so that total aid given matches total aid received
            Dim aidGap As Single? = aidRecTotal - aidDonTotal
            ' Same balancing as the remittance rescaling, applied to rich donors. Example:
            ' received total 60, donated total 50, rich donations 40 give scale (40 + 10) / 40 =
            ' 1.25, so rich donors give 50 and world donations reach 60.
            Dim aidScale As Single? = (aid + aidGap) / aid
            ' With leave_rich at 1, aid received keeps its data value.
            Dim leave_rich As Single? = 1.0F

            For Each ri As String In cntx.Regionalization.Keys
                CAIDREC(ri) = CAIDREC(ri) * leave_rich
                If CGDPPC(ri) > 13.0F Then
                    CAIDDON(ri) = CAIDDON(ri) * aidScale
                End If
            Next

            Dim estexports As Single? = 0.0F
            Dim estcimports As Single? = 0.0F
            Dim added As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)
            Dim addedc As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)

            Dim exportsGDPPC_Rel As SeriesEstimator
            Dim cimportsGDPPC_Rel As SeriesEstimator

            If cntx.HistoricMode Then
                ' Historic runs estimate missing trade from regressions on CGDPPCP, the PPP
                ' per-capita measure, not CGDPPC.
                exportsGDPPC_Rel = cntx.GetRegression("GDP/Capita (PPP) Versus Exports (1960)").ToEstimator(CGDPPCP)
                cimportsGDPPC_Rel = cntx.GetRegression("GDP/Capita (PPP) Versus Imports (1960)").ToEstimator(CGDPPCP)

                ' Both slices take the earliest available value of each series, and the join keeps
                ' only regions present in both.
                Dim exportsSlice As IDictionary(Of String, Single?) = cntx.GetSlice("ExportGoodSer", "Earliest")
                Dim cimportsSlice As IDictionary(Of String, Single?) = cntx.GetSlice("ImportGoodSer", "Earliest")

                For Each pair In exportsSlice.Join(
                    cimportsSlice, Function(s) s.Key, Function(s2) s2.Key,
                    Function(s, s2) New With {s.Key, s.Value, .Value2 = s2.Value})
                    exports.Add(pair.Key, pair.Value)
                    cimports.Add(pair.Key, pair.Value2)

                    'don't replace data when it is found
                    If (exports(pair.Key) < 1.0F) OrElse (exports(pair.Key) Is Nothing) Then exports(pair.Key) = exportsGDPPC_Rel.Invoke(pair.Key)
                    ' A value below 1 is treated like missing and replaced by the regression
                    ' estimate; for a Nothing value the comparison yields Nothing, so the OrElse
                    ' test decides the case.
                    If (cimports(pair.Key) < 1.0F) OrElse (cimports(pair.Key) Is Nothing) Then cimports(pair.Key) =
                            cimportsGDPPC_Rel.Invoke(pair.Key)
                    ' Historic mode adds each region's CCURACTDATATOP entry here and sets it again
                    ' in the current account block below.
                    CCURACTDATATOP.Add(pair.Key, 0.0F)
                Next
            Else
                Dim exportYearsArr As Short() =
                        cntx.GetYears("ExportGoodSer").OrderBy(Function(y) y).ToArray()

                Dim ExportVarDice As IDictionary(Of String, Single?()) = cntx.GetDice("ExportGoodSer", exportYearsArr)

                Dim importYearsArr As Short() =
                        cntx.GetYears("ImportGoodSer").OrderBy(Function(y) y).ToArray()

                Dim ImportVarDice As IDictionary(Of String, Single?()) = cntx.GetDice("ImportGoodSer", importYearsArr)
                Dim eray As Integer
                ' Exports average over three years from the third-from-last available year,
                ' imports over four years from the fourth-from-last, each moved back to BaseYear
                ' if that is earlier.
                If cntx.BaseYear > exportYearsArr(exportYearsArr.Count - 3) Then
                    startYear = exportYearsArr(exportYearsArr.Count - 3)
                Else
                    startYear = cntx.BaseYear
                End If
                If cntx.BaseYear > importYearsArr(importYearsArr.Count - 4) Then
                    eray = importYearsArr(importYearsArr.Count - 4)
                Else
                    eray = cntx.BaseYear
                End If
                exportsGDPPC_Rel = cntx.GetRegression("GDP/Capita (PPP) Versus Exports (1995)").ToEstimator(CGDPPCP)
                cimportsGDPPC_Rel = cntx.GetRegression("GDP/Capita (PPP) Versus Imports (1995)").ToEstimator(CGDPPCP)

                For Each x As String In cntx.Regionalization.Keys
                    added.Add(x, 0)
                    Dim exportSum As Single? = 0.0F
                    ' Instead of the last year's value, use the average of the available values over the last years
                    For year As Integer = 1 To 3
                        ' added(x) and addedc(x) count the years with data; they stay in scope for
                        ' the trade-gap step, where zero marks a region whose trade came entirely
                        ' from regressions.
                        Dim yr1 As Short = CShort(startYear + year - 1)
                        Dim year_index As Integer = getYearIdx(exportYearsArr, yr1)
                        Dim exports_temp As Single? = If(year_index >= 0, ExportVarDice(x)(year_index), Nothing)
                        If exports_temp IsNot Nothing Then
                            added(x) = added(x) + 1
                            exportSum = exportSum + exports_temp
                        End If
                    Next year
                    addedc.Add(x, 0)
                    Dim importSum As Single? = 0.0F
                    For year As Integer = 1 To 4
                        Dim yr1 As Short = CShort(eray + year - 1)
                        Dim year_index As Integer = getYearIdx(importYearsArr, yr1)
                        Dim cimports_temp As Single? = If(year_index >= 0, ImportVarDice(x)(year_index), Nothing)
                        If cimports_temp IsNot Nothing Then
                            addedc(x) = addedc(x) + 1
                            importSum = importSum + cimports_temp
                        End If
                    Next year
                    ' Regions without any export year in the window fall back to the 1995
                    ' regression evaluated at their CGDPPCP; imports follow the same rule.
                    If added(x) >= 1 Then
                        exports.Add(x, exportSum / added(x))
                    Else
                        exports.Add(x, exportsGDPPC_Rel.Invoke(x))
                    End If
                    If addedc(x) >= 1 Then
                        cimports.Add(x, importSum / addedc(x))
                    Else
                        cimports.Add(x, cimportsGDPPC_Rel.Invoke(x))
                    End If
                Next
            End If

            If cntx.HistoricMode Then
                For Each di As String In cntx.Regionalization.Keys
                    CCurAct.Add(di, 0.0F)
                    ' Historic runs start with a zero current account balance for every region.
                    CCURACTDATATOP(di) = CCurAct(di)
                Next
            Else
                'Total Current Account Balance, as percent of GDP
                For Each bi In cntx.GetSlice("XCurActBalGDP", cntx.BaseYear, CoalescePolicy.MostRecent).Select(
                        Function(s) New With {s.Key, s.Value})
                    CCurAct.Add(bi.Key, bi.Value)
                    ' CCurAct keeps Nothing for regions without data, which disables the current
                    ' account adjustment for them; CCURACTDATATOP stores zero in that case.
                    CCURACTDATATOP.Add(bi.Key, CCurAct(bi.Key).GetValueOrDefault())
                Next
            End If

            Dim xic_sec_paymentsGDP As New Dictionary(Of String, Single?)
            Dim xic_sec_receiptsGDP As New Dictionary(Of String, Single?)
            Dim xic_pri_paymentsGDP As New Dictionary(Of String, Single?)
            Dim xic_pri_receiptsGDP As New Dictionary(Of String, Single?)

            If cntx.HistoricMode Then
                For Each ri As String In cntx.Regionalization.Keys
                    xic_pri_paymentsGDP.Add(ri, 0.0F)
                    xic_pri_receiptsGDP.Add(ri, 0.0F)
                    xic_sec_paymentsGDP.Add(ri, 0.0F)
                    xic_sec_receiptsGDP.Add(ri, 0.0F)
                Next
            Else
                'International primary and secondary income payments and receipts, as percent of GDP
                For Each point In cntx.GetSlice("SeriesXIncPaymentsGDP", cntx.BaseYear, CoalescePolicy.MostRecent).Join(
                        cntx.GetSlice("SeriesXIncReceiptsGDP", cntx.BaseYear, CoalescePolicy.MostRecent),
                        Function(s) s.Key, Function(s2) s2.Key,
                        Function(s, s2) New With {s, s2}).Join(
                        cntx.GetSlice("SeriesXIncSecPaymentsGDP", cntx.BaseYear, CoalescePolicy.MostRecent),
                        Function(c) c.s.Key, Function(s3) s3.Key,
                        Function(c, s3) New With {c, s3}).Join(
                        cntx.GetSlice("SeriesXIncSecReceiptsGDP", cntx.BaseYear, CoalescePolicy.MostRecent),
                        Function(c) c.c.s.Key, Function(s4) s4.Key,
                        Function(c, s4) New With {c.c.s.Key, c.c.s.Value, .Value2 = c.c.s2.Value,
                                                  .Value3 = c.s3.Value, .Value4 = s4.Value})
                    ' The chained joins keep only regions present in all four series; every region
                    ' is read in the next loop, so each must appear.
                    xic_pri_paymentsGDP.Add(point.Key, point.Value)
                    xic_pri_receiptsGDP.Add(point.Key, point.Value2)
                    xic_sec_paymentsGDP.Add(point.Key, point.Value3)
                    xic_sec_receiptsGDP.Add(point.Key, point.Value4)
                Next
            End If

            For Each ri As String In cntx.Regionalization.Keys
                ' Missing income flows count as zero, so the net primary and secondary income
                ' become receipts minus payments of the known values.
                If xic_pri_receiptsGDP(ri) Is Nothing Then xic_pri_receiptsGDP(ri) = 0.0F
                If xic_pri_paymentsGDP(ri) Is Nothing Then xic_pri_paymentsGDP(ri) = 0.0F
                If xic_sec_receiptsGDP(ri) Is Nothing Then xic_sec_receiptsGDP(ri) = 0.0F
                If xic_sec_paymentsGDP(ri) Is Nothing Then xic_sec_paymentsGDP(ri) = 0.0F

                'Net primary income
                CCURACTNETPRI.Add(ri, xic_pri_receiptsGDP(ri) - xic_pri_paymentsGDP(ri))
                'Net secondary income
                CCURACTNETSEC.Add(ri, xic_sec_receiptsGDP(ri) - xic_sec_paymentsGDP(ri))

                'Trade balance including aid and remittances, as percent of GDP
                Dim totalExports As Single? = exports(ri) + (CAIDREC(ri) + CXWORKREMITIN(ri) - CXWORKREMITOUT(ri)) / CGDP(ri) * 100.0F
                ' Aid received and net remittances count on the export side and aid donated on the
                ' import side, each divided by CGDP and multiplied by 100 to return to percent of
                ' GDP like exports and imports.
                Dim totalImports As Single? = cimports(ri) + CAIDDON(ri) / CGDP(ri) * 100.0F
                Dim tradeGap As Single? = totalExports - totalImports
                ' CCURACTDATABOTTOM records the gap before any adjustment below.
                CCURACTDATABOTTOM.Add(ri, tradeGap)

                If Not cntx.HistoricMode Then
                    'Without trade data, adjust exports and imports toward the current account balance
                    If CCurAct(ri).HasValue And added(ri) = 0 And addedc(ri) = 0 Then
                        ' For a region whose trade is all estimated, half the distance to the
                        ' current account goes to each side, with floors at 20 percent of the old
                        ' values. Example: CCurAct -5, gap 3, so the distance is -8; imports 30
                        ' become max(6, 34) = 34 and exports 25 become max(5, 21) = 21, giving a
                        ' gap of -5.
                        Dim curActGap As Single? = CCurAct(ri) - tradeGap
                        cimports(ri) = AMAX(CSng(0.2 * cimports(ri)), CSng(cimports(ri) - 0.5 * curActGap))
                        exports(ri) = AMAX(CSng(0.2 * exports(ri)), CSng(exports(ri) + 0.5 * curActGap))
                    End If
                End If

                ' The totals are recomputed after each adjustment because exports and imports may
                ' have changed.
                totalExports = exports(ri) + (CAIDREC(ri) + CXWORKREMITIN(ri) - CXWORKREMITOUT(ri)) / CGDP(ri) * 100.0F
                totalImports = cimports(ri) + CAIDDON(ri) / CGDP(ri) * 100.0F
                tradeGap = totalExports - totalImports

                ' Only regions with exports or imports above 100 percent of GDP and a gap beyond
                ' 20 are handled here, and only one side is changed.
                If (exports(ri) > 100.0F OrElse cimports(ri) > 100.0F) And Math.Abs(tradeGap.Value) > 20.0F Then
                    If tradeGap > 0.0F Then
                        ' A surplus is cut back to 20 by lowering exports, but exports never fall
                        ' below 20 percent of their value, so the gap can stay above 20.
                        exports(ri) = AMAX(CSng(exports(ri) * 0.2), exports(ri) - (tradeGap - 20.0F))
                    Else
                        ' tradeGap + 20 is negative here, so imports fall. Example: gap -35 and
                        ' imports 150 give imports 135 and a gap of -20.
                        cimports(ri) = cimports(ri) + (tradeGap + 20.0F)
                    End If
                End If

                totalExports = exports(ri) + (CAIDREC(ri) + CXWORKREMITIN(ri) - CXWORKREMITOUT(ri)) / CGDP(ri) * 100.0F
                totalImports = cimports(ri) + CAIDDON(ri) / CGDP(ri) * 100.0F
                tradeGap = totalExports - totalImports

                'Split any remaining imbalance beyond 20 percent of GDP between exports and imports
                If tradeGap > 20.0F Then
                    ' Any surplus left above 20 is split evenly: exports fall by half (floored at
                    ' 20 percent of their value) and imports rise by half. Example: gap 30 gives
                    ' excess 10, exports -5 and imports +5, so the gap reaches 20.
                    Dim excess As Single? = tradeGap - 20.0F
                    exports(ri) = AMAX(CSng(exports(ri) * 0.2), exports(ri) - excess / 2.0F)
                    cimports(ri) = cimports(ri) + excess / 2.0F
                End If
                If tradeGap < -20.0F Then
                    ' deficit is negative, so exports rise by half of it and imports fall by half,
                    ' floored at 20 percent of their value. Example: gap -30 gives deficit -10,
                    ' exports +5 and imports -5, so the gap reaches -20.
                    Dim deficit As Single? = tradeGap + 20.0F
                    exports(ri) = exports(ri) - deficit / 2.0F
                    cimports(ri) = AMAX(CSng(cimports(ri) * 0.2), cimports(ri) + deficit / 2.0F)
                End If
            Next
        End Sub
    End Class
End Module
