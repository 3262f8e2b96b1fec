' Builds the base-year primary education inputs for each region in EDUAggregator: duration and
' entrance age, pupil–teacher ratio, gross and net intake, gross and net enrollment, survival,
' completion, and adult graduate shares for 15+ and for 15 to 24. Each indicator follows the same
' pattern. In historic mode the series value nearest FirstYear is looked up; otherwise the
' base-year slice is joined with the MostRecent slice and gaps are searched in nearby years;
' whatever is still missing comes from a GDP per capita (PPP) regression evaluated on CGDPPCP. The
' caller's FromData dictionaries record for each region whether the value came from a series, and
' two reconciliation passes use those flags to align net enrollment with gross enrollment and with
' net intake. Sections must run in this order because later passes read dictionaries filled
' earlier and reuse the FuncPPP variable.
Imports IFs.Core
Imports IFs.Core.Models.Commons
Imports IFs.Data
Partial Public Module Education

    Partial Public Class EDUAggregator

        Inherits Commons.DefaultSumAggregator

        ''' <summary>
        ''' Every dictionary parameter, and every C-prefixed field filled here, must arrive without
        ''' these region keys, because entries are added with Dictionary.Add, which throws on a
        ''' duplicate key; the method can therefore run once per fresh set of containers. The
        ''' FromData flags are written and then rewritten by the reconciliation loops, so the caller
        ''' receives the final flags, not the raw lookups.
        ''' </summary>
        Private Sub RecomputePrimaryTot(ByRef cntx As IRebuildFacade, ByRef EnrollTotfromdata As Dictionary(Of String, Boolean), ByRef PRIENRNTfromData As Dictionary(Of String, Boolean), ByRef IntakeGTfromData As Dictionary(Of String, Boolean), ByRef IntakeNTfromData As Dictionary(Of String, Boolean), ByRef SurvTotFromData As Dictionary(Of String, Boolean), ByRef PriCRTFromData As Dictionary(Of String, Boolean), ByRef GDPPCPPPTblCur As IDictionary(Of String, Single?()), ByRef yrsGDPPCP As Short())

            ' Reassigned at the start of each section; the net intake consistency loop below still
            ' calls it, so at that point it must hold the net intake regression and nothing may
            ' reassign it in between.
            Dim FuncPPP As SeriesEstimator

            ' Inner join on region key: a region present in only one of the two base-year slices
            ' gets no duration or entrance age. A missing value inside a matched pair defaults to
            ' 5 for duration and 6 for entrance age.
            For Each item In cntx.GetSlice("SeriesEdPriDuration", cntx.BaseYear) _
                .Join(cntx.GetSlice("SeriesEdPriEntranceAge", cntx.BaseYear),
                Function(s) s.Key, Function(s) s.Key, Function(s, s2) New With {s.Key, .Value = s.Value.GetValueOrDefault(5), .Value2 = s2.Value.GetValueOrDefault(6)})
                CEdprilen.Add(item.Key, item.Value)
                CEdpristart.Add(item.Key, item.Value2)
            Next

            If cntx.HistoricMode Then
                ' All years that have data, oldest first, paired with their values through
                ' GetDice; getClosestYrVal then looks for the value nearest FirstYear within
                ' HistDist.
                Dim x1 = cntx.GetYears("SeriesEdPriPTR").OrderBy(Function(y) y).ToArray()

                Dim gdpvalues = cntx.GetDice("SeriesEdPriPTR", x1)
                FuncPPP = cntx.GetRegression("GDP/Capita (PPP) Versus Primary Pupil Teacher Ratio (1970)").ToEstimator(CGDPPCP)
                For Each reg In cntx.Regionalization.Keys
                    Dim result = Commons.getClosestYrVal(gdpvalues, x1, reg, cntx.FirstYear, HistDist, 0)
                    ' When no year is close enough, the 1970 regression on CGDPPCP supplies the
                    ' ratio; either way the result goes through ApplyLimits with 10 and 90.
                    If Not result.HasValue Then
                        result = FuncPPP(reg)
                    End If
                    CEdPriPTR.Add(reg, ApplyLimits(result, 10, 90))
                Next
            Else
                FuncPPP = cntx.GetRegression("GDP/Capita (PPP) Versus Primary Pupil Teacher Ratio (2000)").ToEstimator(CGDPPCP)
                ' Outside historic mode only the base-year slice under Policy is read, with no
                ' search of nearby years; a missing value is replaced by the regression estimate
                ' for that region.
                For Each item In cntx.GetSlice("SeriesEdPriPTR", cntx.BaseYear, Policy).Select(Function(s) New With {s.Key, .Value = If(s.Value.HasValue, s.Value, FuncPPP(s.Key))})
                    CEdPriPTR.Add(item.Key, ApplyLimits(item.Value, 10, 90))
                Next
            End If

            'Primary Gross Intake Rate
            Dim BaseYearOFPrimaryDuration As Short = cntx.FirstYear
            ' BaseYearOFPrimaryDuration holds FirstYear and serves as the exclusive upper bound of
            ' the year windows in every non-historic section below.
            If cntx.HistoricMode Then
                Dim x1 = cntx.GetYears("SeriesEdPriAIRTotal").OrderBy(Function(y) y).ToArray()

                Dim gdpvalues = cntx.GetDice("SeriesEdPriAIRTotal", x1)
                FuncPPP = cntx.GetRegression("GDP/Capita (PPP) Versus Primary Apparent (Gross) Intake Rate (1970)").ToEstimator(CGDPPCP)
                For Each reg In cntx.Regionalization.Keys
                    Dim result As Single? = Commons.getClosestYrVal(gdpvalues, x1, reg, cntx.FirstYear, HistDist, 0)
                    ' Recorded from the raw lookup before the regression fallback, so a region
                    ' filled by the regression is flagged False.
                    IntakeGTfromData.Add(reg, result.HasValue)
                    CEDPRIINTT.Add(reg, ApplyLimits(If(result.HasValue, result, FuncPPP(reg)), 5, 170))
                Next reg

            Else
                Dim TbName = "GDP/Capita (PPP 2011) Versus Primary Apparent (Gross) Intake Rate Total (" & CStr(BaseYear) & ") Log"

                ' The returned name replaces the one built above before GetRegression is called,
                ' so the regression fetched need not carry the literal base-year name.
                TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, cntx)
                FuncPPP = cntx.GetRegression(TbName).ToEstimator(CGDPPCP)

                ' Keeps at most the ten newest years strictly before FirstYear, newest first; with
                ' fifteen such years only the latest ten reach GetDice and the growth-rate call,
                ' and older history is ignored.
                Dim x1 = cntx.GetYears("SeriesEdPriAIRTotal").Where(Function(y) y < BaseYearOFPrimaryDuration).ToArray().OrderByDescending(Function(y) y).Take(10).ToArray()
                Dim gdpvalues = cntx.GetDice("SeriesEdPriAIRTotal", x1)

                ' Each item carries the base-year value and the MostRecent value for one region; a
                ' region missing from either slice gets no entry in any dictionary of this
                ' section.
                For Each item In cntx.GetSlice("SeriesEdPriAIRTotal", cntx.BaseYear, 0) _
                    .Join(cntx.GetSlice("SeriesEdPriAIRTotal", "MostRecent"), Function(s) s.Key, Function(m) m.Key,
                              Function(s, m) New With {s.Key, s.Value, .MR = m.Value})

                    Dim m = item.Value
                    Dim result As Single?
                    ' A base-year value is used as is; otherwise getYearAroundOrRecent works on
                    ' the windowed years around BaseYear, with the MostRecent value as a further
                    ' input, and may still return nothing.
                    If m.HasValue Then
                        result = item.Value
                    Else
                        result = getYearAroundOrRecent(gdpvalues, x1, item.Key, item.MR, cntx.BaseYear, False, 5, 0)
                    End If
                    IntakeGTfromData.Add(item.Key, result.HasValue)
                    CEDPRIINTT.Add(item.Key, ApplyLimits(If(result.HasValue, result, FuncPPP(item.Key)), 5, 170))

                    ' The three entries are created with Nothing so that the indexer reads in the
                    ' growth-rate call below find their keys; if that call takes them ByRef, VB
                    ' copies its results back into the dictionaries after it returns.
                    CEDPRIINTIYR.Add(item.Key, Nothing)
                    CEDPRIINTFYR.Add(item.Key, Nothing)
                    CEDPRIINTIVAL.Add(item.Key, Nothing)
                    '5 to 20 period average with at least 3 valid
                    CEDPRIINTGR.Add(item.Key, getAnnualGrowthRatePeriodAvgExtended(gdpvalues, x1, item.Key, cntx.BaseYear, CEDPRIINTIYR(item.Key), CEDPRIINTFYR(item.Key), CEDPRIINTIVAL(item.Key), 0.1F, 0.0005F, 5, 20, 16, 3, True, True, 2000, 4, 2, 2, 2))

                Next item


            End If

            'Primary Gross Enrollment Rate
            If cntx.HistoricMode Then
                Dim x1 = cntx.GetYears("SeriesEdPriEnrollGrossTotalPcnt").OrderBy(Function(y) y).ToArray()

                Dim gdpvalues = cntx.GetDice("SeriesEdPriEnrollGrossTotalPcnt", x1)
                FuncPPP = cntx.GetRegression("GDP/Capita (PPP) Versus Primary Gross Enrollment Total (1970)").ToEstimator(CGDPPCP)
                For Each reg In cntx.Regionalization.Keys
                    Dim result = Commons.getClosestYrVal(gdpvalues, x1, reg, cntx.FirstYear, HistDist, 0)
                    EnrollTotfromdata.Add(reg, result.HasValue)
                    CEDPRIENRGT.Add(reg, ApplyLimits(If(result.HasValue, result, FuncPPP(reg)), 5, 145))
                Next reg

            Else
                Dim TbPrimary = "GDP/Capita (PPP) Versus Primary Gross Enrollment Total (" & CStr(cntx.BaseYear) & ")"

                TbPrimary = getFunctionNameYrOrMstRct(TbPrimary, cntx.BaseYear, cntx)
                FuncPPP = cntx.GetRegression(TbPrimary).ToEstimator(CGDPPCP)

                Dim x1 = cntx.GetYears("SeriesEdPriEnrollGrossTotalPcnt").Where(Function(y) y < BaseYearOFPrimaryDuration).ToArray().OrderByDescending(Function(y) y).Take(10).ToArray()
                Dim gdpvalues = cntx.GetDice("SeriesEdPriEnrollGrossTotalPcnt", x1)


                ' Same steps as the gross intake block, with the gross enrollment series and
                ' regression; ApplyLimits here uses 5 and 145.
                For Each item In cntx.GetSlice("SeriesEdPriEnrollGrossTotalPcnt", cntx.BaseYear, 0) _
                    .Join(cntx.GetSlice("SeriesEdPriEnrollGrossTotalPcnt", "MostRecent"), Function(s) s.Key, Function(m) m.Key,
                              Function(s, m) New With {s.Key, s.Value, .MR = m.Value})

                    Dim m = item.Value
                    Dim result As Single?
                    If m.HasValue Then
                        result = item.Value
                    Else
                        result = getYearAroundOrRecent(gdpvalues, x1, item.Key, item.MR, cntx.BaseYear, False, 5, 0)
                    End If
                    EnrollTotfromdata.Add(item.Key, result.HasValue)
                    CEDPRIENRGT.Add(item.Key, ApplyLimits(If(result.HasValue, result, FuncPPP(item.Key)), 5, 145))

                    CEDPRIENRGIYR.Add(item.Key, Nothing)
                    CEDPRIENRGFYR.Add(item.Key, Nothing)
                    CEDPRIENRGIVal.Add(item.Key, Nothing)
                    '5 to 20 period average with at least 3 valid
                    CEDPRIENRGGR.Add(item.Key, getAnnualGrowthRatePeriodAvgExtended(gdpvalues, x1, item.Key, cntx.BaseYear, CEDPRIENRGIYR(item.Key), CEDPRIENRGFYR(item.Key), CEDPRIENRGIVal(item.Key), 0.1F, 0.0005F, 5, 20, 16, 3, True, True, 2000, 4, 2, 2, 2))
                Next item


            End If

            'Primary Net Enrollment rate
            If cntx.HistoricMode Then 'PRIenrNT

                Dim x1 = cntx.GetYears("SeriesEdPriEnrollNetTotalPcnt").OrderBy(Function(y) y).ToArray()
                Dim gdpvalues = cntx.GetDice("SeriesEdPriEnrollNetTotalPcnt", x1)
                FuncPPP = cntx.GetRegression("GDP/Capita (PPP) Versus Primary Net Enrollment Total (1970)").ToEstimator(CGDPPCP)
                For Each reg In cntx.Regionalization.Keys
                    Dim result = Commons.getClosestYrVal(gdpvalues, x1, reg, cntx.FirstYear, Commons.HistDist, 0)
                    PRIENRNTfromData.Add(reg, result.HasValue)
                    ' Net enrollment is not limited here; the loop after this section applies 5
                    ' and 100 once gross and net have been compared.
                    CEDPRIENRNT.Add(reg, If(result.HasValue, result, FuncPPP(reg)))
                Next reg

            Else

                Dim TbnamePRIENRN = "GDP/Capita (PPP) Versus Primary Net Enrollment Total (" + CStr(cntx.BaseYear) + ")"
                TbnamePRIENRN = getFunctionNameYrOrMstRct(TbnamePRIENRN, cntx.BaseYear, cntx)

                FuncPPP = cntx.GetRegression(TbnamePRIENRN).ToEstimator(CGDPPCP)

                Dim x1 = cntx.GetYears("SeriesEdPriEnrollNetTotalPcnt").Where(Function(y) y < BaseYearOFPrimaryDuration).ToArray().OrderByDescending(Function(y) y).Take(10).ToArray()
                Dim gdpvalues = cntx.GetDice("SeriesEdPriEnrollNetTotalPcnt", x1)


                For Each item In cntx.GetSlice("SeriesEdPriEnrollNetTotalPcnt", cntx.BaseYear, 0) _
                    .Join(cntx.GetSlice("SeriesEdPriEnrollNetTotalPcnt", "MostRecent"), Function(s) s.Key, Function(m) m.Key,
                              Function(s, m) New With {s.Key, s.Value, .MR = m.Value})

                    Dim m = item.Value
                    Dim result As Single?
                    If m.HasValue Then
                        result = item.Value
                    Else
                        result = getYearAroundOrRecent(gdpvalues, x1, item.Key, item.MR, cntx.BaseYear, False, 5, 0)
                    End If
                    PRIENRNTfromData.Add(item.Key, result.HasValue)
                    CEDPRIENRNT.Add(item.Key, If(result.HasValue, result, FuncPPP(item.Key)))
                    CEDPRIENRNIYR.Add(item.Key, Nothing)
                    CEDPRIENRNFYR.Add(item.Key, Nothing)
                    CEDPRIENRNIVal.Add(item.Key, Nothing)
                    '5 to 20 period average with at least 3 valid
                    CEDPRIENRNGR.Add(item.Key, getAnnualGrowthRatePeriodAvgExtended(gdpvalues, x1, item.Key, cntx.BaseYear, CEDPRIENRNIYR(item.Key), CEDPRIENRNFYR(item.Key), CEDPRIENRNIVal(item.Key), 0.1F, 0.0005F, 5, 20, 16, 3, True, True, 2000, 4, 2, 2, 2))
                Next item
            End If

            ' Indexes by every region key, so each region needs entries from both enrollment
            ' sections. When net exceeds gross, the side backed by data wins. With net 95 and
            ' gross 90, and gross from data, net becomes 90 and the net flag False. With only net
            ' from data, gross becomes 95. With neither, net drops to 90. In both of the last two
            ' cases the gross flag ends True.
            For Each key As String In cntx.Regionalization.Keys
                If CEDPRIENRNT(key) > CEDPRIENRGT(key) Then
                    If EnrollTotfromdata(key) Then
                        CEDPRIENRNT(key) = CEDPRIENRGT(key)
                        PRIENRNTfromData(key) = False
                    Else
                        If PRIENRNTfromData(key) Then
                            CEDPRIENRGT(key) = CEDPRIENRNT(key)
                        Else
                            CEDPRIENRNT(key) = CEDPRIENRGT(key)
                            PRIENRNTfromData(key) = False
                        End If
                        EnrollTotfromdata(key) = True
                    End If
                End If
                ' Applied after the comparison, so a gross value above 100 can pass into net and
                ' then be cut: gross 120 from data and net 125 give net 120, then 100.
                CEDPRIENRNT(key) = ApplyLimits(CEDPRIENRNT(key), 5, 100)
            Next

            'Primary Net Intake Rate
            If cntx.HistoricMode Then
                Dim x1 = cntx.GetYears("SeriesEdPriNIRTotal").OrderBy(Function(y) y).ToArray()
                Dim gdpvalues = cntx.GetDice("SeriesEdPriNIRTotal", x1)
                FuncPPP = cntx.GetRegression("GDP/Capita (PPP) Versus Primary Net Intake Rate Total(1995)").ToEstimator(CGDPPCP)
                For Each reg In cntx.Regionalization.Keys
                    Dim result As Single? = Commons.getClosestYrVal(gdpvalues, x1, reg, cntx.FirstYear, HistDist, 0)
                    IntakeNTfromData.Add(reg, result.HasValue)
                    ' Net intake is not limited until the consistency loop that follows this
                    ' section.
                    CEDPRIINTNT.Add(reg, If(result.HasValue, result, FuncPPP(reg)))
                Next reg
            Else

                Dim TbnamePRIINTN = "GDP/Capita (PPP 2011) Versus Primary Net Intake Rate Total (" & CStr(cntx.BaseYear) & ") Log"

                TbnamePRIINTN = getFunctionNameYrOrMstRct(TbnamePRIINTN, cntx.BaseYear, cntx)
                FuncPPP = cntx.GetRegression(TbnamePRIINTN).ToEstimator(CGDPPCP)

                Dim x1 = cntx.GetYears("SeriesEdPriNIRTotal").Where(Function(y) y < BaseYearOFPrimaryDuration).ToArray().OrderByDescending(Function(y) y).Take(10).ToArray()
                Dim gdpvalues = cntx.GetDice("SeriesEdPriNIRTotal", x1)


                For Each item In cntx.GetSlice("SeriesEdPriNIRTotal", cntx.BaseYear, 0) _
                    .Join(cntx.GetSlice("SeriesEdPriNIRTotal", "MostRecent"), Function(s) s.Key, Function(m) m.Key,
                              Function(s, m) New With {s.Key, s.Value, .MR = m.Value})

                    Dim m = item.Value
                    Dim result As Single?
                    If m.HasValue Then
                        result = item.Value
                    Else
                        result = getYearAroundOrRecent(gdpvalues, x1, item.Key, item.MR, cntx.BaseYear, False, 5, 0)
                    End If
                    IntakeNTfromData.Add(item.Key, result.HasValue)
                    CEDPRIINTNT.Add(item.Key, If(result.HasValue, result, FuncPPP(item.Key)))
                    CEDPRIINTNIYR.Add(item.Key, Nothing)
                    CEDPRIINTNFYR.Add(item.Key, Nothing)
                    CEDPRIINTNIVAL.Add(item.Key, Nothing)
                    '5 to 20 period average with at least 3 valid
                    CEDPRIINTNGR.Add(item.Key, getAnnualGrowthRatePeriodAvgExtended(gdpvalues, x1, item.Key, cntx.BaseYear, CEDPRIINTNIYR(item.Key), CEDPRIINTNFYR(item.Key), CEDPRIINTNIVAL(item.Key), 0.1F, 0.0005F, 5, 20, 16, 3, True, True, 2000, 4, 2, 2, 2))
                Next item

            End If

            ' Resolves net enrollment above net intake. With a gap under 5, for example enrollment
            ' 60 and intake 57, intake becomes 64 when only enrollment came from data; otherwise
            ' both take the mean 58.5 and both flags turn False.
            For Each reg In cntx.Regionalization.Keys
                If CEDPRIENRNT(reg) > CEDPRIINTNT(reg) Then
                    If ((CEDPRIENRNT(reg) - CEDPRIINTNT(reg)) < 5) Then
                        If PRIENRNTfromData(reg) And Not IntakeNTfromData(reg) Then
                            CEDPRIINTNT(reg) = CEDPRIENRNT(reg) + 4
                        Else
                            Dim temp As Single? = (CEDPRIENRNT(reg) + CEDPRIINTNT(reg)) / 2
                            CEDPRIENRNT(reg) = temp
                            CEDPRIINTNT(reg) = temp
                            IntakeNTfromData(reg) = False
                            PRIENRNTfromData(reg) = False
                        End If
                    Else
                        ' A gap of 5 or more replaces intake with the net intake regression still
                        ' held in FuncPPP. If that estimate is 77 against enrollment 80, both
                        ' become 78.5; if it is 60, intake becomes 81, one above enrollment.
                        CEDPRIINTNT(reg) = FuncPPP(reg)
                        IntakeNTfromData(reg) = False

                        If (CEDPRIENRNT(reg) > CEDPRIINTNT(reg)) Then
                            If ((CEDPRIENRNT(reg) - CEDPRIINTNT(reg)) < 5) Then
                                Dim temp As Single? = (CEDPRIENRNT(reg) + CEDPRIINTNT(reg)) / 2
                                CEDPRIENRNT(reg) = temp
                                PRIENRNTfromData(reg) = False
                                CEDPRIINTNT(reg) = temp
                            Else
                                CEDPRIINTNT(reg) = CEDPRIENRNT(reg) + 1
                            End If
                        End If
                    End If
                End If
                ' Net intake always ends between 5 and 100, but net enrollment is not clipped
                ' again here: enrollment 100 from data with intake 97 from the regression gives
                ' intake 104, cut to 100.
                CEDPRIINTNT(reg) = AMAX(5, Amin(100, CEDPRIINTNT(reg)))
            Next reg

            'Primary Survival Rate
            If cntx.HistoricMode Then
                Dim x1 = cntx.GetYears("SeriesEdPriSurvivalTotal").OrderBy(Function(y) y).ToArray()
                Dim gdpvalues = cntx.GetDice("SeriesEdPriSurvivalTotal", x1)
                FuncPPP = cntx.GetRegression("GDP/Capita (PPP) Versus Primary Survival Rate Total(1970)").ToEstimator(CGDPPCP)
                For Each reg In cntx.Regionalization.Keys
                    Dim result As Single? = Commons.getClosestYrVal(gdpvalues, x1, reg, cntx.FirstYear, HistDist, 0)
                    ' Same historic pattern as the other indicators, with ApplyLimits using 5 and
                    ' 100.
                    SurvTotFromData.Add(reg, result.HasValue)
                    CEDPRISURT.Add(reg, ApplyLimits(If(result.HasValue, result, FuncPPP(reg)), 5, 100))
                Next reg
            Else

                Dim TbnamePRIISUR = "GDP/Capita (PPP 2011) Versus Primary Survival Rate Total (" + CStr(cntx.BaseYear) + ") Log"
                TbnamePRIISUR = getFunctionNameYrOrMstRct(TbnamePRIISUR, cntx.BaseYear, cntx)
                FuncPPP = cntx.GetRegression(TbnamePRIISUR).ToEstimator(CGDPPCP)

                Dim x1 = cntx.GetYears("SeriesEdPriSurvivalTotal").Where(Function(y) y < BaseYearOFPrimaryDuration).ToArray().OrderByDescending(Function(y) y).Take(10).ToArray()
                Dim gdpvalues = cntx.GetDice("SeriesEdPriSurvivalTotal", x1)

                ' Unlike x1, x2 covers every year of the survival series in ascending order. It
                ' feeds only EstimateFromMostRecentRevBBH, while x1 still feeds the base-year
                ' search and the growth rate.
                Dim x2 = cntx.GetYears("SeriesEdPriSurvivalTotal").OrderBy(Function(y) y).ToArray()
                Dim gdpvalues2 = cntx.GetDice("SeriesEdPriSurvivalTotal", x2)


                For Each item In cntx.GetSlice("SeriesEdPriSurvivalTotal", cntx.BaseYear, 0) _
                    .Join(cntx.GetSlice("SeriesEdPriSurvivalTotal", "MostRecent"), Function(s) s.Key, Function(m) m.Key,
                              Function(s, m) New With {s.Key, s.Value, .MR = m.Value})

                    Dim m = item.Value
                    Dim result As Single?
                    If m.HasValue Then
                        result = item.Value
                    Else
                        result = getYearAroundOrRecent(gdpvalues, x1, item.Key, item.MR, cntx.BaseYear, False, 5, 0)
                    End If
                    ' Starts True and is switched to False only when neither the base-year value
                    ' nor the windowed search produced a number.
                    SurvTotFromData.Add(item.Key, True)


                    ' Computed for each region from CGDPPCP, the caller's GDP per capita table and
                    ' years, and the adjusted table name. It is replaced by the plain regression
                    ' only when it has no value, and it is used only when result is empty.
                    Dim est As Single? = EstimateFromMostRecentRevBBH(CGDPPCP(item.Key), cntx.BaseYear, gdpvalues2, x2, GDPPCPPPTblCur, yrsGDPPCP, item.Key, TbnamePRIISUR, cntx, 100, 0, "Div", 1000, 10, True)

                    If Not est.HasValue Then est = FuncPPP(item.Key)

                    If Not result.HasValue Then
                        result = est
                        SurvTotFromData(item.Key) = False
                    End If

                    CEDPRISURT.Add(item.Key, ApplyLimits(result, 5, 100))
                    CEDPRISURIYR.Add(item.Key, Nothing)
                    CEDPRISURFYR.Add(item.Key, Nothing)
                    CEDPRISURIVal.Add(item.Key, Nothing)
                    '5 to 20 period average with at least 3 valid
                    CEDPRISURGR.Add(item.Key, getAnnualGrowthRatePeriodAvgExtended(gdpvalues, x1, item.Key, cntx.BaseYear, CEDPRISURIYR(item.Key), CEDPRISURFYR(item.Key), CEDPRISURIVal(item.Key), 0.1F, 0.0005F, 5, 20, 16, 3, True, True, 2000, 4, 2, 2, 2))
                Next item
            End If

            'Primary Completion Rate
            If cntx.HistoricMode Then
                ' Historic completion reads no series data: each region gets the regression
                ' estimate with ApplyLimits 5 and 120, flagged False.
                FuncPPP = cntx.GetRegression("GDP/Capita (PPP) Versus Primary Completion Total (2000)").ToEstimator(CGDPPCP)
                For Each reg In cntx.Regionalization.Keys
                    Dim result = FuncPPP(reg)

                    CEdPriCRT.Add(reg, ApplyLimits(result, 5, 120))
                    PriCRTFromData.Add(reg, False)
                Next

            Else
                Dim TbName = "GDP/Capita (PPP) Versus Primary Completion Total (" + CStr(cntx.BaseYear) + ")"
                TbName = getFunctionNameYrOrMstRct(TbName, cntx.BaseYear, cntx)
                FuncPPP = cntx.GetRegression(TbName).ToEstimator(CGDPPCP)

                Dim x2 = cntx.GetYears("SeriesEdPriCompletionTotal").Where(Function(y) y < BaseYearOFPrimaryDuration).ToArray().OrderByDescending(Function(y) y).Take(10).ToArray()
                Dim gdpvalues2 = cntx.GetDice("SeriesEdPriCompletionTotal", x2)

                For Each item In cntx.GetSlice("SeriesEdPriCompletionTotal", cntx.BaseYear, 0) _
                    .Join(cntx.GetSlice("SeriesEdPriCompletionTotal", "MostRecent"), Function(s) s.Key, Function(m) m.Key,
                              Function(s, m) New With {s.Key, s.Value, .MR = m.Value})
                    ' The base-year value from the join is not read; the windowed search alone
                    ' decides whether data exist, and the completion regression is evaluated for
                    ' each region even when its estimate goes unused.
                    Dim result As Single? = Commons.getYearAroundOrRecent(gdpvalues2, x2, item.Key, item.MR, cntx.BaseYear, False, 5, 0)
                    Dim est As Single? = FuncPPP(item.Key)
                    PriCRTFromData.Add(item.Key, True)
                    If Not result.HasValue Then
                        PriCRTFromData(item.Key) = False
                        result = est
                    End If

                    CEdPriCRT.Add(item.Key, ApplyLimits(result, 5, 120))

                    CEDPRICRIYR.Add(item.Key, Nothing)
                    CEDPRICRFYR.Add(item.Key, Nothing)
                    CEDPRICRIVal.Add(item.Key, Nothing)
                    '5 to 20 period average with at least 3 valid
                    CEDPRICRGR.Add(item.Key, getAnnualGrowthRatePeriodAvgExtended(gdpvalues2, x2, item.Key, cntx.BaseYear, CEDPRICRIYR(item.Key), CEDPRICRFYR(item.Key), CEDPRICRIVal(item.Key), 0.1F, 0.0005F, 5, 20, 16, 3, True, True, 2000, 4, 2, 2, 2))
                Next
            End If

            'Primary Education Rate
            If cntx.HistoricMode Then
                Dim x3 = cntx.GetYears("SeriesEdPriAdultGrads15Total").OrderBy(Function(y) y).ToArray()
                Dim gdpvalues3 = cntx.GetDice("SeriesEdPriAdultGrads15Total", x3)
                FuncPPP = cntx.GetRegression("GDP/Capita (PPP) Versus Primary Graduates Total (1960)").ToEstimator(CGDPPCP)
                ' Lower bound for the 15+ share is 0.2 in historic mode and 3 outside it.
                Dim minInf As Single = 0.2

                For Each reg In cntx.Regionalization.Keys
                    Dim result As Single? = Commons.getClosestYrVal(gdpvalues3, x3, reg, cntx.FirstYear, HistDist, 0)
                    If Not result.HasValue Then
                        ' Second fallback: LReg over the graduate series against
                        ' SeriesGDP2000PCPPP, tried before the plain regression.
                        result = LReg(gdpvalues3, x3, "SeriesGDP2000PCPPP", reg, "", cntx.FirstYear, cntx, 100, 0, "Div", 1000, 7)
                    End If
                    If Not result.HasValue Then
                        result = FuncPPP(reg)
                    End If
                    CEDPRIPERT.Add(reg, Commons.ApplyLimits(result, minInf, 100))
                Next reg
            Else

                Dim minInf As Single = 3

                Dim x3 = cntx.GetYears("SeriesEdPriAdultGrads15Total").OrderBy(Function(y) y).ToArray()
                Dim gdpvalues3 = cntx.GetDice("SeriesEdPriAdultGrads15Total", x3)

                Dim TbnamePRIGRADT = "GDP/Capita (PPP 2000) Versus Primary Graduates 15+ Total (Log) " + "(MostRecent)"

                ' The name is fixed to MostRecent and, unlike the other non-historic sections, is
                ' not passed through getFunctionNameYrOrMstRct.
                FuncPPP = cntx.GetRegression(TbnamePRIGRADT).ToEstimator(CGDPPCP)

                ' Only regions in the MostRecent slice get a value. getYearOrEstimation receives
                ' that MostRecent value, BaseYear and the numbers 5 and 15, and the regression
                ' covers whatever it leaves empty.
                For Each item In cntx.GetSlice("SeriesEdPriAdultGrads15Total", "MostRecent").Select(Function(s) New With {s.Key, s.Value})
                    Dim result As Single? = Commons.getYearOrEstimation(gdpvalues3, x3, item.Key, item.Value, cntx.BaseYear, 5, 15)
                    If Not result.HasValue Then
                        result = FuncPPP(item.Key)
                    End If
                    CEDPRIPERT.Add(item.Key, Commons.ApplyLimits(result, minInf, 100))
                Next
            End If

            'Primary Education Rate 15 to 24
            If cntx.HistoricMode Then
                Dim minInf As Single = 0.2
                Dim x4 = cntx.GetYears("SeriesEdPriAdultGrads15to24Total").OrderBy(Function(y) y).ToArray()
                Dim gdpvalues4 = cntx.GetDice("SeriesEdPriAdultGrads15to24Total", x4)

                FuncPPP = cntx.GetRegression("GDP/Capita (PPP 2011) Versus Primary Graduates 15 to 24 Total (1960) Log").ToEstimator(CGDPPCP)
                For Each reg In cntx.Regionalization.Keys
                    Dim result As Single? = Commons.getClosestYrVal(gdpvalues4, x4, reg, cntx.FirstYear, HistDist, 0)

                    If Not result.HasValue Then
                        ' The series name for LReg is built from ConstantDollarsYear, where the
                        ' 15+ section uses a fixed name.
                        result = LReg(gdpvalues4, x4, "GDPPCP" & (ConstantDollarsYear).ToString(), reg, "", cntx.FirstYear, cntx, 100, 0, "Div", 1000, 7)
                    End If
                    If Not result.HasValue Then
                        result = FuncPPP(reg)
                    End If

                    CEDPRIPER15TO24T.Add(reg, Commons.ApplyLimits(result, minInf, 100))

                    ' Needs the 15+ share for the same region from the previous section and raises
                    ' the 15 to 24 share to at least that share plus 2, so 40 and 35 give 42. This
                    ' runs after ApplyLimits, so a 15+ share of 100 yields 102.
                    CEDPRIPER15TO24T(reg) = AMAX(CEDPRIPERT(reg) + 2, CEDPRIPER15TO24T(reg))
                Next

            Else

                Dim minInf As Single = 3

                Dim x1 = cntx.GetYears("SeriesEdPriAdultGrads15to24Total").OrderBy(Function(y) y).ToArray()
                Dim gdpvalues1 = cntx.GetDice("SeriesEdPriAdultGrads15to24Total", x1)

                Dim TbnamePRIGRADT15to24 = "GDP/Capita (PPP 2000) Versus Primary Graduates 15+ Total (Log) " + "(" & CStr(cntx.BaseYear) & ")"
                TbnamePRIGRADT15to24 = getFunctionNameYrOrMstRct(TbnamePRIGRADT15to24, cntx.BaseYear, cntx)

                FuncPPP = cntx.GetRegression(TbnamePRIGRADT15to24).ToEstimator(CGDPPCP)

                For Each item In cntx.GetSlice("SeriesEdPriAdultGrads15to24Total", "MostRecent").Select(Function(s) New With {s.Key, s.Value})
                    Dim result As Single? = Commons.getYearOrEstimation(gdpvalues1, x1, item.Key, item.Value, cntx.BaseYear, 5, 15)
                    If Not result.HasValue Then
                        result = FuncPPP(item.Key)
                    End If
                    CEDPRIPER15TO24T.Add(item.Key, Commons.ApplyLimits(result, minInf, 100))
                    ' Same floor as in historic mode; each region of this slice must already have
                    ' an entry in CEDPRIPERT, or the indexer throws.
                    CEDPRIPER15TO24T(item.Key) = AMAX(CEDPRIPERT(item.Key) + 2, CEDPRIPER15TO24T(item.Key))
                Next

            End If

        End Sub


    End Class
End Module
