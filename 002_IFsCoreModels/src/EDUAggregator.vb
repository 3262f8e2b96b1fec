' Builds the region-keyed starting values of the education model: mean years of schooling for the
' 15+, 25+, 20 to 29 and 15 to 24 age bands by male, female and total, a growth rate for 25+
' schooling, and cumulative attainment shares by level for ages 15+. One method does the work in a
' fixed sequence of blocks. Each block reads series from the context and, by the HistoricMode
' flag, either anchors on FirstYear data with a short fallback chain or on BaseYear data with a
' longer one. Later blocks depend on earlier results: 25+ values are bounded by 15+ values, 20 to
' 29 values by 25+ values, and each attainment level adds the share of the level above it, so the
' block order must be kept. Results, the TbName field and the attainment tables are class state
' filled here rather than returned.
Imports IFs.Core.Models.Commons
Imports IFs.Data

Partial Public Module Education
    Partial Public Class EDUAggregator
        Inherits Commons.DefaultSumAggregator
        ''' <summary>
        ''' Fills the CEDYRS..., CEDYRSAGE25TGR and CED...PERTOT... dictionaries in place and
        ''' returns nothing. The context is cast to IContext at each use to reach HistoricMode,
        ''' FirstYear, BaseYear and GetRegression, while GetYears, GetDice, GetSlice and
        ''' Regionalization come straight from IRebuildFacade. GDPPCPPPTblCur and yrsGDPPCP are only
        ''' forwarded to EstimateFromMostRecentRevBBH; although they are ByRef, this method never
        ''' assigns them, so any change to them can only come from that call.
        ''' </summary>
        Private Sub RecomputeEducateOutputAttainment(ByVal cntx As IRebuildFacade, ByRef GDPPCPPPTblCur As IDictionary(Of String, Single?()), ByRef yrsGDPPCP As Short())
            ' The same HistoricMode test opens every block below. In the 15+, 25+ and 20 to 29
            ' blocks the historic branch anchors on FirstYear and inserts with Add, while the
            ' other branch anchors on BaseYear and writes through the indexer, so only the second
            ' branch replaces a key that is already present.
            If (CType(cntx, IContext).HistoricMode) Then
                ' All years of the series are kept here in ascending order; the base-year branch
                ' keeps only the first 35, so the two modes hand different year ranges to their
                ' helpers.
                Dim hist_yrs = cntx.GetYears("SeriesEdYearsAge15Male").OrderBy(Function(yy) yy).ToArray()
                ' The same sorted year array goes to LReg alongside this table, so both are built
                ' from one list.
                Dim hist_TblCurr = cntx.GetDice("SeriesEdYearsAge15Male", hist_yrs)
                ' The historic regression name is a fixed literal and does not follow FirstYear,
                ' unlike the base-year branch, which builds the name from BaseYear and resolves it
                ' through getFunctionNameYrOrMstRct.
                Dim regEqn2 = CType(cntx, IContext).GetRegression("GDP/Capita (PPP) Versus Years of Educ at 15+ Male (1960)")
                ' ToEstimator binds the regression to CGDPPCP; the resulting regEst is then called
                ' with a region key as the last source of the chain below.
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                ' Only regions returned by the FirstYear slice are visited; a region absent from
                ' that slice gets no entry in CEDYRSAGE15M from this loop.
                For Each p In cntx.GetSlice("SeriesEdYearsAge15Male", CType(cntx, IContext).FirstYear).Select(Function(s) New With {Key s.Key, s.Value}) 'calculate first year region values based on linear regression for all regions where data (slice values) are available
                    Dim oVal = p.Value
                    ' Sources are tried in order, each only while the value is still Nothing: the
                    ' observed FirstYear value, then LReg over the full history of this series
                    ' together with SeriesGDP2000PCPPP for the region, then the regression
                    ' estimate. A region with an observed value never reaches LReg or regEst.
                    If (Not oVal.HasValue) Then
                        oVal = LReg(hist_TblCurr, hist_yrs, "SeriesGDP2000PCPPP", p.Key, "", CType(cntx, IContext).FirstYear, cntx, 30, 0, "Div", 1000, 7)
                    End If
                    ' regEst is reached only when both the observed value and LReg gave Nothing.
                    If Not oVal.HasValue Then
                        oVal = regEst(p.Key)
                    End If
                    ' The chosen value goes through ApplyLimits with 0.1 and 17 before it is
                    ' stored, and the CType turns the result back into Single? for the dictionary.
                    ' Add is used here, where the base-year branch uses the indexer.
                    CEDYRSAGE15M.Add(p.Key, CType(ApplyLimits(oVal, 0.1, 17), Single?))
                Next
            Else
                ' TbName is not declared in this method, so it is class state: each base-year
                ' block overwrites it, and after the method it holds the name from the last
                ' base-year block run. The name embeds BaseYear, so a base year Y yields a name
                ' ending in "(Y)".
                TbName = "GDP/Capita (PPP) Versus Years of Educ at 15+ Male (" & CType(cntx, IContext).BaseYear & ")"
                ' The literal name is handed with BaseYear to getFunctionNameYrOrMstRct and
                ' replaced by its result, so the regression fetched next, and the name later given
                ' to EstimateFromMostRecentRevBBH, is whatever that call returns rather than the
                ' literal.
                TbName = getFunctionNameYrOrMstRct(TbName, CType(cntx, IContext).BaseYear, cntx)
                Dim regEqn2 = CType(cntx, IContext).GetRegression(TbName)
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                ' Years are sorted ascending and Take(35) keeps the 35 earliest; a series with
                ' fewer years keeps them all. This early-year table, not the full history, is what
                ' getYearOrEstimation and EstimateFromMostRecentRevBBH receive.
                Dim yrsTo1971 = cntx.GetYears("SeriesEdYearsAge15Male").OrderBy(Function(y) y).Take(35).ToArray()
                Dim TblCurr = cntx.GetDice("SeriesEdYearsAge15Male", yrsTo1971)
                ' Declaring c before the loop gives it members named and typed like the query rows
                ' (Key, then Value, MR and Val2 as Single?), so the For Each can use it as its
                ' control variable.
                Dim c = New With {Key .Key = "", Key .Value = New Single?, Key .MR = New Single?, Key .Val2 = New Single?} ' row of the query below
                ' The query makes two inner joins on region key: base-year values, the MostRecent
                ' values of the same series, and base-year values of the forecast series. A region
                ' missing from any of the three slices produces no row, is skipped, and keeps
                ' whatever CEDYRSAGE15M already held for it.
                For Each c In From s In cntx.GetSlice("SeriesEdYearsAge15Male", CType(cntx, IContext).BaseYear)
                              Join m In cntx.GetSlice("SeriesEdYearsAge15Male", "MostRecent") On s.Key Equals m.Key
                              Join s2 In cntx.GetSlice("SeriesForecastMYSMaleAbove15YRsIIASASSP1", CType(cntx, IContext).BaseYear) On s.Key Equals s2.Key
                              Select s.Key, s.Value, MR = m.Value, Val2 = s2.Value
                    Dim oVal As Single?
                    ' Base-year fallback chain, each step only while the value is still Nothing:
                    ' observed base-year value, getYearOrEstimation on the early-year table with
                    ' the MostRecent value, the forecast series value,
                    ' EstimateFromMostRecentRevBBH, and finally the regression estimate.
                    If (c.Value.HasValue) Then
                        oVal = c.Value
                    Else
                        ' getYearOrEstimation gets the early-year table and years, the region, its
                        ' MostRecent value and BaseYear, with 5 and 15 as its last two arguments;
                        ' the 20 to 29 blocks pass 15 and 15 instead.
                        oVal = getYearOrEstimation(TblCurr, yrsTo1971, c.Key, c.MR, CType(cntx, IContext).BaseYear, 5, 15)
                    End If
                    ' The forecast value is taken as is and sits ahead of the GDP-based estimates,
                    ' so a region with forecast data never reaches them.
                    If (Not oVal.HasValue) Then oVal = c.Val2
                    ' EstimateFromMostRecentRevBBH receives the region's CGDPPCP value, the
                    ' early-year table and years of this series, the GDP table and years passed in
                    ' by the caller, and the regression name resolved above.
                    If (Not oVal.HasValue) Then oVal = EstimateFromMostRecentRevBBH(CGDPPCP(c.Key), CType(cntx, IContext).BaseYear, TblCurr, yrsTo1971, GDPPCPPPTblCur, yrsGDPPCP, c.Key, TbName, cntx, 100, 0, "Div", 1000, 30, True)
                    If (Not oVal.HasValue) Then oVal = regEst(c.Key)
                    ' Written through the indexer, so a value left from an earlier rebuild is
                    ' replaced; ApplyLimits gets the same 0.1 and 17 as in the historic branch.
                    CEDYRSAGE15M(c.Key) = CType(ApplyLimits(oVal, 0.1, 17), Single?)
                Next
            End If
            ' The female 15+ block repeats the male one with the female series, regression names
            ' and dictionary; it reads no male results, but it must precede the female 25+ block
            ' that is bounded by it.
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdYearsAge15Female").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdYearsAge15Female", hist_yrs)
                Dim regEqn2 = CType(cntx, IContext).GetRegression("GDP/Capita (PPP) Versus Years of Educ at 15+ Female (1960)")
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                For Each p In cntx.GetSlice("SeriesEdYearsAge15Female", CType(cntx, IContext).FirstYear).Select(Function(s) New With {Key s.Key, s.Value}) 'calculate first year region values based on linear regression for all regions where data (slice values) are available
                    Dim oVal = p.Value
                    If (Not oVal.HasValue) Then
                        oVal = LReg(hist_TblCurr, hist_yrs, "SeriesGDP2000PCPPP", p.Key, "", CType(cntx, IContext).FirstYear, cntx, 30, 0, "Div", 1000, 7)
                    End If
                    If Not oVal.HasValue Then
                        oVal = regEst(p.Key)
                    End If
                    CEDYRSAGE15F.Add(p.Key, CType(ApplyLimits(oVal, 0.1, 17), Single?))
                Next
            Else
                ' Same naming scheme as the male block; TbName is overwritten here, so the male
                ' name is gone after this line.
                TbName = "GDP/Capita (PPP) Versus Years of Educ at 15+ Female (" & CType(cntx, IContext).BaseYear & ")"
                TbName = getFunctionNameYrOrMstRct(TbName, CType(cntx, IContext).BaseYear, cntx)
                Dim regEqn2 = CType(cntx, IContext).GetRegression(TbName)
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                Dim yrsTo1971 = cntx.GetYears("SeriesEdYearsAge15Female").OrderBy(Function(y) y).Take(35).ToArray()
                Dim TblCurr = cntx.GetDice("SeriesEdYearsAge15Female", yrsTo1971)
                ' Same row shape as the male query; the three-way join again drops regions missing
                ' from any of its slices.
                Dim c = New With {Key .Key = "", Key .Value = New Single?, Key .MR = New Single?, Key .Val2 = New Single?} ' row of the query below
                For Each c In From s In cntx.GetSlice("SeriesEdYearsAge15Female", CType(cntx, IContext).BaseYear)
                              Join m In cntx.GetSlice("SeriesEdYearsAge15Female", "MostRecent") On s.Key Equals m.Key
                              Join s2 In cntx.GetSlice("SeriesForecastMYSFemaleAbove15YRsIIASASSP1", CType(cntx, IContext).BaseYear) On s.Key Equals s2.Key
                              Select s.Key, s.Value, MR = m.Value, Val2 = s2.Value
                    Dim oVal As Single?
                    If (c.Value.HasValue) Then
                        oVal = c.Value
                    Else
                        oVal = getYearOrEstimation(TblCurr, yrsTo1971, c.Key, c.MR, CType(cntx, IContext).BaseYear, 5, 15)
                    End If
                    If (Not oVal.HasValue) Then oVal = c.Val2
                    If (Not oVal.HasValue) Then oVal = EstimateFromMostRecentRevBBH(CGDPPCP(c.Key), CType(cntx, IContext).BaseYear, TblCurr, yrsTo1971, GDPPCPPPTblCur, yrsGDPPCP, c.Key, TbName, cntx, 100, 0, "Div", 1000, 30, True)
                    If (Not oVal.HasValue) Then oVal = regEst(c.Key)
                    CEDYRSAGE15F(c.Key) = CType(ApplyLimits(oVal, 0.1, 17), Single?)
                Next
            End If
            ' The total 15+ block follows the same pattern with the Total series; its result
            ' bounds CEDYRSAGE25T further down.
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdYearsAge15Total").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdYearsAge15Total", hist_yrs)
                Dim regEqn2 = CType(cntx, IContext).GetRegression("GDP/Capita (PPP) Versus Years of Educ at 15+ (1960)")
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                For Each p In cntx.GetSlice("SeriesEdYearsAge15Total", CType(cntx, IContext).FirstYear).Select(Function(s) New With {Key s.Key, s.Value}) 'calculate first year region values based on linear regression for all regions where data (slice values) are available
                    Dim oVal = p.Value
                    If (Not oVal.HasValue) Then
                        oVal = LReg(hist_TblCurr, hist_yrs, "SeriesGDP2000PCPPP", p.Key, "", CType(cntx, IContext).FirstYear, cntx, 30, 0, "Div", 1000, 7)
                    End If
                    If Not oVal.HasValue Then
                        oVal = regEst(p.Key)
                    End If
                    CEDYRSAGE15T.Add(p.Key, CType(ApplyLimits(oVal, 0.1, 17), Single?))
                Next
            Else
                ' The base-year total name differs from the male and female ones: it carries "(PPP
                ' 2005)" and a trailing "Log", so editing the sex-specific patterns does not
                ' change this one.
                TbName = "GDP/Capita (PPP 2005) Versus Years of Educ at 15+ (" & CType(cntx, IContext).BaseYear & ") Log"
                TbName = getFunctionNameYrOrMstRct(TbName, CType(cntx, IContext).BaseYear, cntx)
                Dim regEqn2 = CType(cntx, IContext).GetRegression(TbName)
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                Dim yrsTo1971 = cntx.GetYears("SeriesEdYearsAge15Total").OrderBy(Function(y) y).Take(35).ToArray()
                Dim TblCurr = cntx.GetDice("SeriesEdYearsAge15Total", yrsTo1971)
                Dim c = New With {Key .Key = "", Key .Value = New Single?, Key .MR = New Single?, Key .Val2 = New Single?} ' row of the query below
                For Each c In From s In cntx.GetSlice("SeriesEdYearsAge15Total", CType(cntx, IContext).BaseYear)
                              Join m In cntx.GetSlice("SeriesEdYearsAge15Total", "MostRecent") On s.Key Equals m.Key
                              Join s2 In cntx.GetSlice("SeriesForecastMYSBothSexesAbove15YRsIIASASSP1", CType(cntx, IContext).BaseYear) On s.Key Equals s2.Key
                              Select s.Key, s.Value, MR = m.Value, Val2 = s2.Value
                    Dim oVal As Single?
                    If (c.Value.HasValue) Then
                        oVal = c.Value
                    Else
                        oVal = getYearOrEstimation(TblCurr, yrsTo1971, c.Key, c.MR, CType(cntx, IContext).BaseYear, 5, 15)
                    End If
                    If (Not oVal.HasValue) Then oVal = c.Val2
                    If (Not oVal.HasValue) Then oVal = EstimateFromMostRecentRevBBH(CGDPPCP(c.Key), CType(cntx, IContext).BaseYear, TblCurr, yrsTo1971, GDPPCPPPTblCur, yrsGDPPCP, c.Key, TbName, cntx, 100, 0, "Div", 1000, 30, True)
                    If (Not oVal.HasValue) Then oVal = regEst(c.Key)
                    CEDYRSAGE15T(c.Key) = CType(ApplyLimits(oVal, 0.1, 17), Single?)
                Next
            End If
            ' The 25+ blocks read the matching 15+ dictionary for each region, so they have to run
            ' after the 15+ blocks of the same sex; moving them earlier would read missing or
            ' stale 15+ values.
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdYearsAge25Male").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdYearsAge25Male", hist_yrs)
                Dim regEqn2 = CType(cntx, IContext).GetRegression("GDP/Capita (PPP) Versus Years of Educ at 25+ Male (1960)")
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                For Each p In cntx.GetSlice("SeriesEdYearsAge25Male", CType(cntx, IContext).FirstYear).Select(Function(s) New With {Key s.Key, s.Value}) 'calculate first year region values based on linear regression for all regions where data (slice values) are available
                    Dim oVal = p.Value
                    If (Not oVal.HasValue) Then
                        oVal = LReg(hist_TblCurr, hist_yrs, "SeriesGDP2000PCPPP", p.Key, "", CType(cntx, IContext).FirstYear, cntx, 30, 0, "Div", 1000, 7)
                    End If
                    If Not oVal.HasValue Then
                        oVal = regEst(p.Key)
                    End If
                    ' Two limit passes: ApplyLimits first gets a window built from the region's
                    ' 15+ value, from one below to half a unit above, then the stored result is
                    ' passed again with 0.1 and 17. For a 15+ value of 8 the first call gets 7 and
                    ' 8.5 and the second 0.1 and 17. CSng turns the Single? sums into the Single
                    ' arguments.
                    CEDYRSAGE25M.Add(p.Key, CType(ApplyLimits(oVal, CSng(CEDYRSAGE15M(p.Key) - 1), CSng(CEDYRSAGE15M(p.Key) + 0.5)), Single?))
                    ' The second pass reads back the entry just added, so the absolute range is
                    ' applied after the relative one.
                    CEDYRSAGE25M(p.Key) = CType(ApplyLimits(CEDYRSAGE25M(p.Key), 0.1, 17), Single?)
                Next
            Else
                ' Base-year 25+ male follows the 15+ chain, with the 25+ forecast series in the
                ' join.
                TbName = "GDP/Capita (PPP) Versus Years of Educ at 25+ Male (" & CType(cntx, IContext).BaseYear & ")"
                TbName = getFunctionNameYrOrMstRct(TbName, CType(cntx, IContext).BaseYear, cntx)
                Dim regEqn2 = CType(cntx, IContext).GetRegression(TbName)
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                Dim yrsTo1971 = cntx.GetYears("SeriesEdYearsAge25Male").OrderBy(Function(y) y).Take(35).ToArray()
                Dim TblCurr = cntx.GetDice("SeriesEdYearsAge25Male", yrsTo1971)
                Dim c = New With {Key .Key = "", Key .Value = New Single?, Key .MR = New Single?, Key .Val2 = New Single?} ' row of the query below
                For Each c In From s In cntx.GetSlice("SeriesEdYearsAge25Male", CType(cntx, IContext).BaseYear)
                              Join m In cntx.GetSlice("SeriesEdYearsAge25Male", "MostRecent") On s.Key Equals m.Key
                              Join s2 In cntx.GetSlice("SeriesForecastMYSMaleAbove25YRsIIASASSP1", CType(cntx, IContext).BaseYear) On s.Key Equals s2.Key
                              Select s.Key, s.Value, MR = m.Value, Val2 = s2.Value
                    Dim oVal As Single?
                    If (c.Value.HasValue) Then
                        oVal = c.Value
                    Else
                        oVal = getYearOrEstimation(TblCurr, yrsTo1971, c.Key, c.MR, CType(cntx, IContext).BaseYear, 5, 15)
                    End If
                    If (Not oVal.HasValue) Then oVal = c.Val2
                    If (Not oVal.HasValue) Then oVal = EstimateFromMostRecentRevBBH(CGDPPCP(c.Key), CType(cntx, IContext).BaseYear, TblCurr, yrsTo1971, GDPPCPPPTblCur, yrsGDPPCP, c.Key, TbName, cntx, 100, 0, "Div", 1000, 30, True)
                    If (Not oVal.HasValue) Then oVal = regEst(c.Key)
                    ' CEDYRSAGE15M is looked up with the key from this block's join, which may
                    ' include regions that the 15+ join skipped; those read whatever the 15+
                    ' dictionary held before this rebuild.
                    CEDYRSAGE25M(c.Key) = CType(ApplyLimits(oVal, CSng(CEDYRSAGE15M(c.Key) - 1), CSng(CEDYRSAGE15M(c.Key) + 0.5)), Single?)
                    CEDYRSAGE25M(c.Key) = CType(ApplyLimits(CEDYRSAGE25M(c.Key), 0.1, 17), Single?)
                Next
            End If
            ' Female 25+ builds its window from CEDYRSAGE15F, so it depends on the female 15+
            ' block above.
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdYearsAge25Female").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdYearsAge25Female", hist_yrs)
                Dim regEqn2 = CType(cntx, IContext).GetRegression("GDP/Capita (PPP) Versus Years of Educ at 25+ Female (1960)")
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                For Each p In cntx.GetSlice("SeriesEdYearsAge25Female", CType(cntx, IContext).FirstYear).Select(Function(s) New With {Key s.Key, s.Value}) 'calculate first year region values based on linear regression for all regions where data (slice values) are available
                    Dim oVal = p.Value
                    If (Not oVal.HasValue) Then
                        oVal = LReg(hist_TblCurr, hist_yrs, "SeriesGDP2000PCPPP", p.Key, "", CType(cntx, IContext).FirstYear, cntx, 30, 0, "Div", 1000, 7)
                    End If
                    If Not oVal.HasValue Then
                        oVal = regEst(p.Key)
                    End If
                    ' With a female 15+ value of 5.2, the first ApplyLimits call gets 4.2 and 5.7,
                    ' and the line after applies 0.1 and 17.
                    CEDYRSAGE25F.Add(p.Key, CType(ApplyLimits(oVal, CSng(CEDYRSAGE15F(p.Key) - 1), CSng(CEDYRSAGE15F(p.Key) + 0.5)), Single?))
                    CEDYRSAGE25F(p.Key) = CType(ApplyLimits(CEDYRSAGE25F(p.Key), 0.1, 17), Single?)
                Next
            Else
                TbName = "GDP/Capita (PPP) Versus Years of Educ at 25+ Female (" & CType(cntx, IContext).BaseYear & ")"
                TbName = getFunctionNameYrOrMstRct(TbName, CType(cntx, IContext).BaseYear, cntx)
                Dim regEqn2 = CType(cntx, IContext).GetRegression(TbName)
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                Dim yrsTo1971 = cntx.GetYears("SeriesEdYearsAge25Female").OrderBy(Function(y) y).Take(35).ToArray()
                Dim TblCurr = cntx.GetDice("SeriesEdYearsAge25Female", yrsTo1971)
                Dim c = New With {Key .Key = "", Key .Value = New Single?, Key .MR = New Single?, Key .Val2 = New Single?} ' row of the query below
                For Each c In From s In cntx.GetSlice("SeriesEdYearsAge25Female", CType(cntx, IContext).BaseYear)
                              Join m In cntx.GetSlice("SeriesEdYearsAge25Female", "MostRecent") On s.Key Equals m.Key
                              Join s2 In cntx.GetSlice("SeriesForecastMYSFemaleAbove25YRsIIASASSP1", CType(cntx, IContext).BaseYear) On s.Key Equals s2.Key
                              Select s.Key, s.Value, MR = m.Value, Val2 = s2.Value
                    Dim oVal As Single?
                    If (c.Value.HasValue) Then
                        oVal = c.Value
                    Else
                        oVal = getYearOrEstimation(TblCurr, yrsTo1971, c.Key, c.MR, CType(cntx, IContext).BaseYear, 5, 15)
                    End If
                    If (Not oVal.HasValue) Then oVal = c.Val2
                    If (Not oVal.HasValue) Then oVal = EstimateFromMostRecentRevBBH(CGDPPCP(c.Key), CType(cntx, IContext).BaseYear, TblCurr, yrsTo1971, GDPPCPPPTblCur, yrsGDPPCP, c.Key, TbName, cntx, 100, 0, "Div", 1000, 30, True)
                    If (Not oVal.HasValue) Then oVal = regEst(c.Key)
                    CEDYRSAGE25F(c.Key) = CType(ApplyLimits(oVal, CSng(CEDYRSAGE15F(c.Key) - 1), CSng(CEDYRSAGE15F(c.Key) + 0.5)), Single?)
                    CEDYRSAGE25F(c.Key) = CType(ApplyLimits(CEDYRSAGE25F(c.Key), 0.1, 17), Single?)
                Next
            End If
            ' The total 25+ block bounds against CEDYRSAGE15T; its series, SeriesEdYearsAge25, is
            ' also the one read for the growth rate further down.
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdYearsAge25").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdYearsAge25", hist_yrs)
                Dim regEqn2 = CType(cntx, IContext).GetRegression("GDP/Capita (PPP) Versus Years of Educ at 25+ (1960)")
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                For Each p In cntx.GetSlice("SeriesEdYearsAge25", CType(cntx, IContext).FirstYear).Select(Function(s) New With {Key s.Key, s.Value}) 'calculate first year region values based on linear regression for all regions where data (slice values) are available
                    Dim oVal = p.Value
                    If (Not oVal.HasValue) Then
                        oVal = LReg(hist_TblCurr, hist_yrs, "SeriesGDP2000PCPPP", p.Key, "", CType(cntx, IContext).FirstYear, cntx, 30, 0, "Div", 1000, 7)
                    End If
                    If Not oVal.HasValue Then
                        oVal = regEst(p.Key)
                    End If
                    ' Same two-pass limiting as the sex-specific 25+ blocks, against the total 15+
                    ' value.
                    CEDYRSAGE25T.Add(p.Key, CType(ApplyLimits(oVal, CSng(CEDYRSAGE15T(p.Key) - 1), CSng(CEDYRSAGE15T(p.Key) + 0.5)), Single?))
                    CEDYRSAGE25T(p.Key) = CType(ApplyLimits(CEDYRSAGE25T(p.Key), 0.1, 17), Single?)
                Next
            Else
                TbName = "GDP/Capita (PPP) Versus Years of Educ at 25+ (" & CType(cntx, IContext).BaseYear & ")"
                TbName = getFunctionNameYrOrMstRct(TbName, CType(cntx, IContext).BaseYear, cntx)
                Dim regEqn2 = CType(cntx, IContext).GetRegression(TbName)
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                Dim yrsTo1971 = cntx.GetYears("SeriesEdYearsAge25").OrderBy(Function(y) y).Take(35).ToArray()
                Dim TblCurr = cntx.GetDice("SeriesEdYearsAge25", yrsTo1971)
                Dim c = New With {Key .Key = "", Key .Value = New Single?, Key .MR = New Single?, Key .Val2 = New Single?} ' row of the query below
                For Each c In From s In cntx.GetSlice("SeriesEdYearsAge25", CType(cntx, IContext).BaseYear)
                              Join m In cntx.GetSlice("SeriesEdYearsAge25", "MostRecent") On s.Key Equals m.Key
                              Join s2 In cntx.GetSlice("SeriesForecastMYSBothSexesAbove25YRsIIASASSP1", CType(cntx, IContext).BaseYear) On s.Key Equals s2.Key
                              Select s.Key, s.Value, MR = m.Value, Val2 = s2.Value
                    Dim oVal As Single?
                    If (c.Value.HasValue) Then
                        oVal = c.Value
                    Else
                        oVal = getYearOrEstimation(TblCurr, yrsTo1971, c.Key, c.MR, CType(cntx, IContext).BaseYear, 5, 15)
                    End If
                    If (Not oVal.HasValue) Then oVal = c.Val2
                    If (Not oVal.HasValue) Then oVal = EstimateFromMostRecentRevBBH(CGDPPCP(c.Key), CType(cntx, IContext).BaseYear, TblCurr, yrsTo1971, GDPPCPPPTblCur, yrsGDPPCP, c.Key, TbName, cntx, 100, 0, "Div", 1000, 30, True)
                    If (Not oVal.HasValue) Then oVal = regEst(c.Key)
                    CEDYRSAGE25T(c.Key) = CType(ApplyLimits(oVal, CSng(CEDYRSAGE15T(c.Key) - 1), CSng(CEDYRSAGE15T(c.Key) + 0.5)), Single?)
                    CEDYRSAGE25T(c.Key) = CType(ApplyLimits(CEDYRSAGE25T(c.Key), 0.1, 17), Single?)
                Next
            End If
            ' The 20 to 29 blocks are bounded by the 25+ results of the same sex, so they must
            ' follow the 25+ blocks.
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdYearsAge2029Male").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdYearsAge2029Male", hist_yrs)
                Dim regEqn2 = CType(cntx, IContext).GetRegression("GDP/Capita (PPP) Versus Years of Educ at 20 to 29 Male (1960)")
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                For Each p In cntx.GetSlice("SeriesEdYearsAge2029Male", CType(cntx, IContext).FirstYear).Select(Function(s) New With {Key s.Key, s.Value}) 'calculate first year region values based on linear regression for all regions where data (slice values) are available
                    Dim oVal = p.Value
                    If (Not oVal.HasValue) Then
                        oVal = LReg(hist_TblCurr, hist_yrs, "SeriesGDP2000PCPPP", p.Key, "", CType(cntx, IContext).FirstYear, cntx, 30, 0, "Div", 1000, 7)
                    End If
                    If Not oVal.HasValue Then
                        oVal = regEst(p.Key)
                    End If
                    ' Here the window's lower argument is the region's 25+ value plus 0.5 and the
                    ' upper is 17; for a 25+ value of 7 the first call gets 7.5 and 17, then the
                    ' second pass applies 0.1 and 17.
                    CEDYRSAGE20to29M.Add(p.Key, CType(ApplyLimits(oVal, CSng(CEDYRSAGE25M(p.Key) + 0.5), 17), Single?))
                    CEDYRSAGE20to29M(p.Key) = CType(ApplyLimits(CEDYRSAGE20to29M(p.Key), 0.1, 17), Single?)
                Next
            Else
                ' Same name-building and resolution as the other base-year blocks, with the 20 to
                ' 29 male pattern.
                TbName = "GDP/Capita (PPP) Versus Years of Educ at 20 to 29 Male (" & CType(cntx, IContext).BaseYear & ")"
                TbName = getFunctionNameYrOrMstRct(TbName, CType(cntx, IContext).BaseYear, cntx)
                Dim regEqn2 = CType(cntx, IContext).GetRegression(TbName)
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                Dim yrsTo1971 = cntx.GetYears("SeriesEdYearsAge2029Male").OrderBy(Function(y) y).Take(35).ToArray()
                Dim TblCurr = cntx.GetDice("SeriesEdYearsAge2029Male", yrsTo1971)
                ' Rows have no Val2: the 20 to 29 query joins only the base-year and MostRecent
                ' slices, with no forecast series, so a region needs only those two to be visited
                ' and the chain has one step fewer.
                Dim c = New With {Key .Key = "", Key .Value = New Single?, Key .MR = New Single?} ' row of the query below
                For Each c In From s In cntx.GetSlice("SeriesEdYearsAge2029Male", CType(cntx, IContext).BaseYear)
                              Join m In cntx.GetSlice("SeriesEdYearsAge2029Male", "MostRecent") On s.Key Equals m.Key
                              Select s.Key, s.Value, MR = m.Value
                    Dim oVal As Single?
                    If (c.Value.HasValue) Then
                        oVal = c.Value
                    Else
                        ' The 20 to 29 blocks pass 15 and 15 to getYearOrEstimation where the
                        ' other bands pass 5 and 15.
                        oVal = getYearOrEstimation(TblCurr, yrsTo1971, c.Key, c.MR, CType(cntx, IContext).BaseYear, 15, 15)
                    End If
                    ' With no forecast step, the GDP-based estimate follows directly after
                    ' getYearOrEstimation.
                    If (Not oVal.HasValue) Then oVal = EstimateFromMostRecentRevBBH(CGDPPCP(c.Key), CType(cntx, IContext).BaseYear, TblCurr, yrsTo1971, GDPPCPPPTblCur, yrsGDPPCP, c.Key, TbName, cntx, 100, 0, "Div", 1000, 30, True)
                    If (Not oVal.HasValue) Then oVal = regEst(c.Key)
                    ' Same 25+ based window as the historic branch, then 0.1 and 17 on the next
                    ' line.
                    CEDYRSAGE20to29M(c.Key) = CType(ApplyLimits(oVal, CSng(CEDYRSAGE25M(c.Key) + 0.5), 17), Single?)
                    CEDYRSAGE20to29M(c.Key) = CType(ApplyLimits(CEDYRSAGE20to29M(c.Key), 0.1, 17), Single?)
                Next
            End If
            ' Female 20 to 29 builds its window from CEDYRSAGE25F, so it depends on the female 25+
            ' block.
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdYearsAge2029Female").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdYearsAge2029Female", hist_yrs)
                Dim regEqn2 = CType(cntx, IContext).GetRegression("GDP/Capita (PPP) Versus Years of Educ at 20 to 29 Female (1960)")
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                For Each p In cntx.GetSlice("SeriesEdYearsAge2029Female", CType(cntx, IContext).FirstYear).Select(Function(s) New With {Key s.Key, s.Value}) 'calculate first year region values based on linear regression for all regions where data (slice values) are available
                    Dim oVal = p.Value
                    If (Not oVal.HasValue) Then
                        oVal = LReg(hist_TblCurr, hist_yrs, "SeriesGDP2000PCPPP", p.Key, "", CType(cntx, IContext).FirstYear, cntx, 30, 0, "Div", 1000, 7)
                    End If
                    If Not oVal.HasValue Then
                        oVal = regEst(p.Key)
                    End If
                    CEDYRSAGE20to29F.Add(p.Key, CType(ApplyLimits(oVal, CSng(CEDYRSAGE25F(p.Key) + 0.5), 17), Single?))
                    CEDYRSAGE20to29F(p.Key) = CType(ApplyLimits(CEDYRSAGE20to29F(p.Key), 0.1, 17), Single?)
                Next
            Else
                TbName = "GDP/Capita (PPP) Versus Years of Educ at 20 to 29 Female (" & CType(cntx, IContext).BaseYear & ")"
                TbName = getFunctionNameYrOrMstRct(TbName, CType(cntx, IContext).BaseYear, cntx)
                Dim regEqn2 = CType(cntx, IContext).GetRegression(TbName)
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                Dim yrsTo1971 = cntx.GetYears("SeriesEdYearsAge2029Female").OrderBy(Function(y) y).Take(35).ToArray()
                Dim TblCurr = cntx.GetDice("SeriesEdYearsAge2029Female", yrsTo1971)
                Dim c = New With {Key .Key = "", Key .Value = New Single?, Key .MR = New Single?} ' row of the query below
                For Each c In From s In cntx.GetSlice("SeriesEdYearsAge2029Female", CType(cntx, IContext).BaseYear)
                              Join m In cntx.GetSlice("SeriesEdYearsAge2029Female", "MostRecent") On s.Key Equals m.Key
                              Select s.Key, s.Value, MR = m.Value
                    Dim oVal As Single?
                    If (c.Value.HasValue) Then
                        oVal = c.Value
                    Else
                        oVal = getYearOrEstimation(TblCurr, yrsTo1971, c.Key, c.MR, CType(cntx, IContext).BaseYear, 15, 15)
                    End If
                    If (Not oVal.HasValue) Then oVal = EstimateFromMostRecentRevBBH(CGDPPCP(c.Key), CType(cntx, IContext).BaseYear, TblCurr, yrsTo1971, GDPPCPPPTblCur, yrsGDPPCP, c.Key, TbName, cntx, 100, 0, "Div", 1000, 30, True)
                    If (Not oVal.HasValue) Then oVal = regEst(c.Key)
                    CEDYRSAGE20to29F(c.Key) = CType(ApplyLimits(oVal, CSng(CEDYRSAGE25F(c.Key) + 0.5), 17), Single?)
                    CEDYRSAGE20to29F(c.Key) = CType(ApplyLimits(CEDYRSAGE20to29F(c.Key), 0.1, 17), Single?)
                Next
            End If
            ' Total 20 to 29 uses the Total series and CEDYRSAGE25T.
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdYearsAge2029Total").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdYearsAge2029Total", hist_yrs)
                Dim regEqn2 = CType(cntx, IContext).GetRegression("GDP/Capita (PPP) Versus Years of Educ at 20 to 29 (1960)")
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                For Each p In cntx.GetSlice("SeriesEdYearsAge2029Total", CType(cntx, IContext).FirstYear).Select(Function(s) New With {Key s.Key, s.Value}) 'calculate first year region values based on linear regression for all regions where data (slice values) are available
                    Dim oVal = p.Value
                    If (Not oVal.HasValue) Then
                        oVal = LReg(hist_TblCurr, hist_yrs, "SeriesGDP2000PCPPP", p.Key, "", CType(cntx, IContext).FirstYear, cntx, 30, 0, "Div", 1000, 7)
                    End If
                    If Not oVal.HasValue Then
                        oVal = regEst(p.Key)
                    End If
                    ' CEDYRSAGE25T has itself been bounded from CEDYRSAGE15T, so the total values
                    ' pass from 15+ to 25+ to 20 to 29 in this order.
                    CEDYRSAGE20to29T.Add(p.Key, CType(ApplyLimits(oVal, CSng(CEDYRSAGE25T(p.Key) + 0.5), 17), Single?))
                    CEDYRSAGE20to29T(p.Key) = CType(ApplyLimits(CEDYRSAGE20to29T(p.Key), 0.1, 17), Single?)
                Next
            Else
                TbName = "GDP/Capita (PPP) Versus Years of Educ at 20 to 29 (" & CType(cntx, IContext).BaseYear & ")"
                TbName = getFunctionNameYrOrMstRct(TbName, CType(cntx, IContext).BaseYear, cntx)
                Dim regEqn2 = CType(cntx, IContext).GetRegression(TbName)
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                Dim yrsTo1971 = cntx.GetYears("SeriesEdYearsAge2029Total").OrderBy(Function(y) y).Take(35).ToArray()
                Dim TblCurr = cntx.GetDice("SeriesEdYearsAge2029Total", yrsTo1971)
                Dim c = New With {Key .Key = "", Key .Value = New Single?, Key .MR = New Single?} ' row of the query below
                For Each c In From s In cntx.GetSlice("SeriesEdYearsAge2029Total", CType(cntx, IContext).BaseYear)
                              Join m In cntx.GetSlice("SeriesEdYearsAge2029Total", "MostRecent") On s.Key Equals m.Key
                              Select s.Key, s.Value, MR = m.Value
                    Dim oVal As Single?
                    If (c.Value.HasValue) Then
                        oVal = c.Value
                    Else
                        oVal = getYearOrEstimation(TblCurr, yrsTo1971, c.Key, c.MR, CType(cntx, IContext).BaseYear, 15, 15)
                    End If
                    If (Not oVal.HasValue) Then oVal = EstimateFromMostRecentRevBBH(CGDPPCP(c.Key), CType(cntx, IContext).BaseYear, TblCurr, yrsTo1971, GDPPCPPPTblCur, yrsGDPPCP, c.Key, TbName, cntx, 100, 0, "Div", 1000, 30, True)
                    If (Not oVal.HasValue) Then oVal = regEst(c.Key)
                    CEDYRSAGE20to29T(c.Key) = CType(ApplyLimits(oVal, CSng(CEDYRSAGE25T(c.Key) + 0.5), 17), Single?)
                    CEDYRSAGE20to29T(c.Key) = CType(ApplyLimits(CEDYRSAGE20to29T(c.Key), 0.1, 17), Single?)
                Next
            End If
            ' The 15 to 24 blocks read no other band, so their place in the sequence does not
            ' affect them; they use 0.1 and 14 as their ApplyLimits arguments.
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdYearsAge1524Male").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdYearsAge1524Male", hist_yrs)
                Dim regEqn2 = CType(cntx, IContext).GetRegression("GDP/Capita (PPP) Versus Years of Educ at 15 to 24 Male (1960)")
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                For Each p In cntx.GetSlice("SeriesEdYearsAge1524Male", CType(cntx, IContext).FirstYear).Select(Function(s) New With {Key s.Key, s.Value}) 'calculate first year region values based on linear regression for all regions where data (slice values) are available
                    Dim oVal = p.Value
                    If (Not oVal.HasValue) Then
                        oVal = LReg(hist_TblCurr, hist_yrs, "SeriesGDP2000PCPPP", p.Key, "", CType(cntx, IContext).FirstYear, cntx, 30, 0, "Div", 1000, 7)
                    End If
                    If Not oVal.HasValue Then
                        oVal = regEst(p.Key)
                    End If
                    ' This historic loop writes through the indexer rather than Add, unlike the
                    ' 15+, 25+ and 20 to 29 historic loops, so an existing key is replaced here.
                    CEDYRSAGE15to24M(p.Key) = CType(ApplyLimits(oVal, 0.1, 14), Single?)
                Next
            Else
                TbName = "GDP/Capita (PPP) Versus Years of Educ at 15 to 24 Male (" & CType(cntx, IContext).BaseYear & ")"
                TbName = getFunctionNameYrOrMstRct(TbName, CType(cntx, IContext).BaseYear, cntx)
                Dim regEqn2 = CType(cntx, IContext).GetRegression(TbName)
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                Dim yrsTo1971 = cntx.GetYears("SeriesEdYearsAge1524Male").OrderBy(Function(y) y).Take(35).ToArray()
                Dim TblCurr = cntx.GetDice("SeriesEdYearsAge1524Male", yrsTo1971)
                ' Two-slice join as in the 20 to 29 blocks: no forecast series is used for this
                ' band.
                Dim c = New With {Key .Key = "", Key .Value = New Single?, Key .MR = New Single?} ' row of the query below
                For Each c In From s In cntx.GetSlice("SeriesEdYearsAge1524Male", CType(cntx, IContext).BaseYear)
                              Join m In cntx.GetSlice("SeriesEdYearsAge1524Male", "MostRecent") On s.Key Equals m.Key
                              Select s.Key, s.Value, MR = m.Value
                    Dim oVal As Single?
                    If (c.Value.HasValue) Then
                        oVal = c.Value
                    Else
                        ' Unlike the 20 to 29 blocks, this band passes 5 and 15 to
                        ' getYearOrEstimation.
                        oVal = getYearOrEstimation(TblCurr, yrsTo1971, c.Key, c.MR, CType(cntx, IContext).BaseYear, 5, 15)
                    End If
                    If (Not oVal.HasValue) Then oVal = EstimateFromMostRecentRevBBH(CGDPPCP(c.Key), CType(cntx, IContext).BaseYear, TblCurr, yrsTo1971, GDPPCPPPTblCur, yrsGDPPCP, c.Key, TbName, cntx, 100, 0, "Div", 1000, 30, True)
                    If (Not oVal.HasValue) Then oVal = regEst(c.Key)
                    CEDYRSAGE15to24M(c.Key) = CType(ApplyLimits(oVal, 0.1, 14), Single?)
                Next
            End If
            ' Female 15 to 24 mirrors the male block with the female series and CEDYRSAGE15to24F.
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdYearsAge1524Female").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdYearsAge1524Female", hist_yrs)
                Dim regEqn2 = CType(cntx, IContext).GetRegression("GDP/Capita (PPP) Versus Years of Educ at 15 to 24 Female (1960)")
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                For Each p In cntx.GetSlice("SeriesEdYearsAge1524Female", CType(cntx, IContext).FirstYear).Select(Function(s) New With {Key s.Key, s.Value}) 'calculate first year region values based on linear regression for all regions where data (slice values) are available
                    Dim oVal = p.Value
                    If (Not oVal.HasValue) Then
                        oVal = LReg(hist_TblCurr, hist_yrs, "SeriesGDP2000PCPPP", p.Key, "", CType(cntx, IContext).FirstYear, cntx, 30, 0, "Div", 1000, 7)
                    End If
                    If Not oVal.HasValue Then
                        oVal = regEst(p.Key)
                    End If
                    CEDYRSAGE15to24F(p.Key) = CType(ApplyLimits(oVal, 0.1, 14), Single?)
                Next
            Else
                TbName = "GDP/Capita (PPP) Versus Years of Educ at 15 to 24 Female (" & CType(cntx, IContext).BaseYear & ")"
                TbName = getFunctionNameYrOrMstRct(TbName, CType(cntx, IContext).BaseYear, cntx)
                Dim regEqn2 = CType(cntx, IContext).GetRegression(TbName)
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                Dim yrsTo1971 = cntx.GetYears("SeriesEdYearsAge1524Female").OrderBy(Function(y) y).Take(35).ToArray()
                Dim TblCurr = cntx.GetDice("SeriesEdYearsAge1524Female", yrsTo1971)
                Dim c = New With {Key .Key = "", Key .Value = New Single?, Key .MR = New Single?} ' row of the query below
                For Each c In From s In cntx.GetSlice("SeriesEdYearsAge1524Female", CType(cntx, IContext).BaseYear)
                              Join m In cntx.GetSlice("SeriesEdYearsAge1524Female", "MostRecent") On s.Key Equals m.Key
                              Select s.Key, s.Value, MR = m.Value
                    Dim oVal As Single?
                    If (c.Value.HasValue) Then
                        oVal = c.Value
                    Else
                        oVal = getYearOrEstimation(TblCurr, yrsTo1971, c.Key, c.MR, CType(cntx, IContext).BaseYear, 5, 15)
                    End If
                    If (Not oVal.HasValue) Then oVal = EstimateFromMostRecentRevBBH(CGDPPCP(c.Key), CType(cntx, IContext).BaseYear, TblCurr, yrsTo1971, GDPPCPPPTblCur, yrsGDPPCP, c.Key, TbName, cntx, 100, 0, "Div", 1000, 30, True)
                    If (Not oVal.HasValue) Then oVal = regEst(c.Key)
                    CEDYRSAGE15to24F(c.Key) = CType(ApplyLimits(oVal, 0.1, 14), Single?)
                Next
            End If
            ' Total 15 to 24 mirrors the male block with the Total series and CEDYRSAGE15to24T.
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdYearsAge1524Total").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdYearsAge1524Total", hist_yrs)
                Dim regEqn2 = CType(cntx, IContext).GetRegression("GDP/Capita (PPP) Versus Years of Educ at 15 to 24 (1960)")
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                For Each p In cntx.GetSlice("SeriesEdYearsAge1524Total", CType(cntx, IContext).FirstYear).Select(Function(s) New With {Key s.Key, s.Value}) 'calculate first year region values based on linear regression for all regions where data (slice values) are available
                    Dim oVal = p.Value
                    If (Not oVal.HasValue) Then
                        oVal = LReg(hist_TblCurr, hist_yrs, "SeriesGDP2000PCPPP", p.Key, "", CType(cntx, IContext).FirstYear, cntx, 30, 0, "Div", 1000, 7)
                    End If
                    If Not oVal.HasValue Then
                        oVal = regEst(p.Key)
                    End If
                    CEDYRSAGE15to24T(p.Key) = CType(ApplyLimits(oVal, 0.1, 14), Single?)
                Next
            Else
                TbName = "GDP/Capita (PPP) Versus Years of Educ at 15 to 24 (" & CType(cntx, IContext).BaseYear & ")"
                TbName = getFunctionNameYrOrMstRct(TbName, CType(cntx, IContext).BaseYear, cntx)
                Dim regEqn2 = CType(cntx, IContext).GetRegression(TbName)
                Dim regEst = regEqn2.ToEstimator(CGDPPCP)
                Dim yrsTo1971 = cntx.GetYears("SeriesEdYearsAge1524Total").OrderBy(Function(y) y).Take(35).ToArray()
                Dim TblCurr = cntx.GetDice("SeriesEdYearsAge1524Total", yrsTo1971)
                Dim c = New With {Key .Key = "", Key .Value = New Single?, Key .MR = New Single?} ' row of the query below
                For Each c In From s In cntx.GetSlice("SeriesEdYearsAge1524Total", CType(cntx, IContext).BaseYear)
                              Join m In cntx.GetSlice("SeriesEdYearsAge1524Total", "MostRecent") On s.Key Equals m.Key
                              Select s.Key, s.Value, MR = m.Value
                    Dim oVal As Single?
                    If (c.Value.HasValue) Then
                        oVal = c.Value
                    Else
                        oVal = getYearOrEstimation(TblCurr, yrsTo1971, c.Key, c.MR, CType(cntx, IContext).BaseYear, 5, 15)
                    End If
                    If (Not oVal.HasValue) Then oVal = EstimateFromMostRecentRevBBH(CGDPPCP(c.Key), CType(cntx, IContext).BaseYear, TblCurr, yrsTo1971, GDPPCPPPTblCur, yrsGDPPCP, c.Key, TbName, cntx, 100, 0, "Div", 1000, 30, True)
                    If (Not oVal.HasValue) Then oVal = regEst(c.Key)
                    CEDYRSAGE15to24T(c.Key) = CType(ApplyLimits(oVal, 0.1, 14), Single?)
                Next
            End If
            ' Years of SeriesEdYearsAge25 are sorted descending here, the reverse of every other
            ' sort in this method, and all of them are kept; EBack and yyr share that order.
            Dim bywho = cntx.GetYears("SeriesEdYearsAge25").OrderByDescending(Function(y) y)
            Dim yyr As Short() = bywho.ToArray()
            Dim EBack = cntx.GetDice("SeriesEdYearsAge25", yyr)
            ' The loop runs over every region in Regionalization rather than over slice keys, so
            ' each region gets a growth rate, and it runs the same way in both modes.
            For Each rng In cntx.Regionalization.Keys
                ' getAnnualGrowthRate works on the descending table around BaseYear even in
                ' historic mode, where the schooling blocks use FirstYear.
                Dim p = getAnnualGrowthRate(EBack, yyr, rng, CType(cntx, IContext).BaseYear, 0.1, 0.0005, 2, 5, 10, 3, False)
                ' A Nothing rate becomes 0.001, so a region without usable history still gets a
                ' small positive rate instead of zero or Nothing.
                CEDYRSAGE25TGR(rng) = CType(If(p, 0.001), Single) 'because it's not possible that a region gain accademic title in 1 year
            Next
            ' Attainment shares for ages 15+ are built from the highest level down: post-secondary
            ' is stored raw, then upper secondary, lower secondary and primary each add the
            ' cumulative share of the level above. The male, female and total cascades each keep
            ' this order.
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdAttnShrMalePostSec15IIASASSP2").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdAttnShrMalePostSec15IIASASSP2", hist_yrs)
                ' The historic table is also kept in EdAttnAge15PostSecMaleTbl, a field, so it
                ' outlives this method; the lookup below reads the field.
                EdAttnAge15PostSecMaleTbl = hist_TblCurr
                For Each p In cntx.Regionalization.Keys
                    ' Every region in Regionalization gets an entry, possibly Nothing, from
                    ' getClosestYrVal near FirstYear with HistDist and 0, inserted with Add as in
                    ' the schooling blocks.
                    CEDTERPERTOTM.Add(p, getClosestYrVal(EdAttnAge15PostSecMaleTbl, hist_yrs, p, CType(cntx, IContext).FirstYear, HistDist, 0))
                Next
            Else
                ' Base-year branch: only regions returned by the slice, requested with
                ' CoalescePolicy.Omit, are written; other regions keep the value the dictionary
                ' already held.
                For Each r In cntx.GetSlice("SeriesEdAttnShrMalePostSec15IIASASSP2", CType(cntx, IContext).BaseYear, CoalescePolicy.Omit).Select(Function(s) New With {Key s.Key, s.Value})
                    CEDTERPERTOTM(r.Key) = r.Value
                Next
            End If
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdAttnShrMaleSecUppr15IIASASSP2").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdAttnShrMaleSecUppr15IIASASSP2", hist_yrs)
                EdAttnAge15SecUpprMaleTbl = hist_TblCurr
                For Each p In cntx.Regionalization.Keys
                    CEDSECUPPRPERTOTM.Add(p, getClosestYrVal(EdAttnAge15SecUpprMaleTbl, hist_yrs, p, CType(cntx, IContext).FirstYear, HistDist, 0))
                    ' Upper secondary becomes cumulative: raw upper secondary plus post-secondary.
                    ' With post-secondary 10 and upper secondary 20 the stored value is 30. If
                    ' either is Nothing the entry is set to Nothing, and the lower levels, which
                    ' need this value, become Nothing too.
                    If Not CEDSECUPPRPERTOTM(p) Is Nothing And Not CEDTERPERTOTM(p) Is Nothing Then
                        CEDSECUPPRPERTOTM(p) = CType(CEDSECUPPRPERTOTM(p) + CEDTERPERTOTM(p), Single?) 'cumulative
                    Else
                        ' Storing Nothing here means a raw, non-cumulative share is never left in
                        ' this dictionary for the lower levels to add.
                        CEDSECUPPRPERTOTM(p) = CType(Nothing, Single?)
                    End If
                Next
            Else
                For Each r In cntx.GetSlice("SeriesEdAttnShrMaleSecUppr15IIASASSP2", CType(cntx, IContext).BaseYear, CoalescePolicy.Omit).Select(Function(s) New With {Key s.Key, s.Value})
                    CEDSECUPPRPERTOTM(r.Key) = r.Value
                    ' CEDTERPERTOTM is read for this region, which is the post-secondary value
                    ' written above when the region was in that slice, or whatever the dictionary
                    ' held before otherwise.
                    If Not CEDSECUPPRPERTOTM(r.Key) Is Nothing And Not CEDTERPERTOTM(r.Key) Is Nothing Then
                        CEDSECUPPRPERTOTM(r.Key) = CType(CEDSECUPPRPERTOTM(r.Key) + CEDTERPERTOTM(r.Key), Single?) 'cumulative
                    Else
                        CEDSECUPPRPERTOTM(r.Key) = CType(Nothing, Single?)
                    End If
                Next
            End If
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdAttnShrMaleSecLowr15IIASASSP2").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdAttnShrMaleSecLowr15IIASASSP2", hist_yrs)
                EdAttnAge15SecLowrMaleTbl = hist_TblCurr
                For Each p In cntx.Regionalization.Keys
                    CEDSECLOWRPERTOTM.Add(p, getClosestYrVal(EdAttnAge15SecLowrMaleTbl, hist_yrs, p, CType(cntx, IContext).FirstYear, HistDist, 0))
                    ' Lower secondary adds the already cumulative upper-secondary share, not the
                    ' raw one: continuing the example, lower secondary 25 plus 30 gives 55.
                    ' Post-secondary is required too even though it is not added, so a missing
                    ' post-secondary share clears this level.
                    If Not CEDSECLOWRPERTOTM(p) Is Nothing AndAlso Not CEDTERPERTOTM(p) Is Nothing AndAlso Not CEDSECUPPRPERTOTM(p) Is Nothing Then 'because was already corrected
                        CEDSECLOWRPERTOTM(p) = CType(CEDSECLOWRPERTOTM(p) + CEDSECUPPRPERTOTM(p), Single?) 'cumulative
                    Else
                        CEDSECLOWRPERTOTM(p) = CType(Nothing, Single?)
                    End If
                Next
            Else
                For Each r In cntx.GetSlice("SeriesEdAttnShrMaleSecLowr15IIASASSP2", CType(cntx, IContext).BaseYear, CoalescePolicy.Omit).Select(Function(s) New With {Key s.Key, s.Value})
                    CEDSECLOWRPERTOTM(r.Key) = r.Value
                    ' Same cumulative step in the base-year branch; the block must run after upper
                    ' secondary has been made cumulative, or it would add the raw share.
                    If Not CEDSECLOWRPERTOTM(r.Key) Is Nothing AndAlso Not CEDTERPERTOTM(r.Key) Is Nothing AndAlso Not CEDSECUPPRPERTOTM(r.Key) Is Nothing Then
                        CEDSECLOWRPERTOTM(r.Key) = CType(CEDSECLOWRPERTOTM(r.Key) + CEDSECUPPRPERTOTM(r.Key), Single?) 'cumulative
                    Else
                        CEDSECLOWRPERTOTM(r.Key) = CType(Nothing, Single?)
                    End If
                Next
            End If
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdAttnShrMalePri15IIASASSP2").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdAttnShrMalePri15IIASASSP2", hist_yrs)
                EdAttnAge15PriMaleTbl = hist_TblCurr
                For Each p In cntx.Regionalization.Keys
                    CEDPRIPERTOTM.Add(p, getClosestYrVal(EdAttnAge15PriMaleTbl, hist_yrs, p, CType(cntx, IContext).FirstYear, HistDist, 0))
                    ' Primary adds cumulative lower secondary: primary 30 plus 55 gives 85. All
                    ' three higher levels must be present, so one missing level clears every level
                    ' below it.
                    If Not CEDPRIPERTOTM(p) Is Nothing AndAlso Not CEDTERPERTOTM(p) Is Nothing AndAlso Not CEDSECUPPRPERTOTM(p) Is Nothing AndAlso Not CEDSECLOWRPERTOTM(p) Is Nothing Then 'because was already corrected
                        CEDPRIPERTOTM(p) = CType(CEDPRIPERTOTM(p) + CEDSECLOWRPERTOTM(p), Single?) 'cumulative
                    Else
                        CEDPRIPERTOTM(p) = CType(Nothing, Single?)
                    End If
                Next
            Else
                For Each r In cntx.GetSlice("SeriesEdAttnShrMalePri15IIASASSP2", CType(cntx, IContext).BaseYear, CoalescePolicy.Omit).Select(Function(s) New With {Key s.Key, s.Value})
                    CEDPRIPERTOTM(r.Key) = r.Value
                    ' Base-year primary step, reading the cumulative lower-secondary value
                    ' produced just above.
                    If Not CEDPRIPERTOTM(r.Key) Is Nothing AndAlso Not CEDTERPERTOTM(r.Key) Is Nothing AndAlso Not CEDSECUPPRPERTOTM(r.Key) Is Nothing AndAlso Not CEDSECLOWRPERTOTM(r.Key) Is Nothing Then
                        CEDPRIPERTOTM(r.Key) = CType(CEDPRIPERTOTM(r.Key) + CEDSECLOWRPERTOTM(r.Key), Single?) 'cumulative
                    Else
                        CEDPRIPERTOTM(r.Key) = CType(Nothing, Single?)
                    End If
                Next
            End If
            ' The female cascade repeats the male one with the female series, fields and
            ' dictionaries; it reads no male values.
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdAttnShrFemalePostSec15IIASASSP2").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdAttnShrFemalePostSec15IIASASSP2", hist_yrs)
                EdAttnAge15PostSecFemTbl = hist_TblCurr
                For Each p In cntx.Regionalization.Keys
                    CEDTERPERTOTF.Add(p, getClosestYrVal(EdAttnAge15PostSecFemTbl, hist_yrs, p, CType(cntx, IContext).FirstYear, HistDist, 0))
                Next
            Else
                For Each r In cntx.GetSlice("SeriesEdAttnShrFemalePostSec15IIASASSP2", CType(cntx, IContext).BaseYear, CoalescePolicy.Omit).Select(Function(s) New With {Key s.Key, s.Value})
                    CEDTERPERTOTF(r.Key) = r.Value
                Next
            End If
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdAttnShrFemaleSecUppr15IIASASSP2").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdAttnShrFemaleSecUppr15IIASASSP2", hist_yrs)
                EdAttnAge15SecUpprFemTbl = hist_TblCurr
                For Each p In cntx.Regionalization.Keys
                    CEDSECUPPRPERTOTF.Add(p, getClosestYrVal(EdAttnAge15SecUpprFemTbl, hist_yrs, p, CType(cntx, IContext).FirstYear, HistDist, 0))
                    ' Female upper secondary adds female post-secondary, with the same Nothing
                    ' rule as the male cascade.
                    If Not CEDSECUPPRPERTOTF(p) Is Nothing And Not CEDTERPERTOTF(p) Is Nothing Then
                        CEDSECUPPRPERTOTF(p) = CType(CEDSECUPPRPERTOTF(p) + CEDTERPERTOTF(p), Single?) 'cumulative
                    Else
                        CEDSECUPPRPERTOTF(p) = CType(Nothing, Single?)
                    End If
                Next
            Else
                For Each r In cntx.GetSlice("SeriesEdAttnShrFemaleSecUppr15IIASASSP2", CType(cntx, IContext).BaseYear, CoalescePolicy.Omit).Select(Function(s) New With {Key s.Key, s.Value})
                    CEDSECUPPRPERTOTF(r.Key) = r.Value
                    If Not CEDSECUPPRPERTOTF(r.Key) Is Nothing And Not CEDTERPERTOTF(r.Key) Is Nothing Then
                        CEDSECUPPRPERTOTF(r.Key) = CType(CEDSECUPPRPERTOTF(r.Key) + CEDTERPERTOTF(r.Key), Single?) 'cumulative
                    Else
                        CEDSECUPPRPERTOTF(r.Key) = CType(Nothing, Single?)
                    End If
                Next
            End If
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdAttnShrFemaleSecLowr15IIASASSP2").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdAttnShrFemaleSecLowr15IIASASSP2", hist_yrs)
                EdAttnAge15SecLowrFemTbl = hist_TblCurr
                For Each p In cntx.Regionalization.Keys
                    CEDSECLOWRPERTOTF.Add(p, getClosestYrVal(EdAttnAge15SecLowrFemTbl, hist_yrs, p, CType(cntx, IContext).FirstYear, HistDist, 0))
                    ' Female lower secondary adds cumulative female upper secondary; all three
                    ' higher shares must be present.
                    If Not CEDSECLOWRPERTOTF(p) Is Nothing AndAlso Not CEDTERPERTOTF(p) Is Nothing AndAlso Not CEDSECUPPRPERTOTF(p) Is Nothing Then 'because was already corrected
                        CEDSECLOWRPERTOTF(p) = CType(CEDSECLOWRPERTOTF(p) + CEDSECUPPRPERTOTF(p), Single?) 'cumulative
                    Else
                        CEDSECLOWRPERTOTF(p) = CType(Nothing, Single?)
                    End If
                Next
            Else
                For Each r In cntx.GetSlice("SeriesEdAttnShrFemaleSecLowr15IIASASSP2", CType(cntx, IContext).BaseYear, CoalescePolicy.Omit).Select(Function(s) New With {Key s.Key, s.Value})
                    CEDSECLOWRPERTOTF(r.Key) = r.Value
                    If Not CEDSECLOWRPERTOTF(r.Key) Is Nothing AndAlso Not CEDTERPERTOTF(r.Key) Is Nothing AndAlso Not CEDSECUPPRPERTOTF(r.Key) Is Nothing Then
                        CEDSECLOWRPERTOTF(r.Key) = CType(CEDSECLOWRPERTOTF(r.Key) + CEDSECUPPRPERTOTF(r.Key), Single?) 'cumulative
                    Else
                        CEDSECLOWRPERTOTF(r.Key) = CType(Nothing, Single?)
                    End If
                Next
            End If
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdAttnShrFemalePri15IIASASSP2").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdAttnShrFemalePri15IIASASSP2", hist_yrs)
                EdAttnAge15PriFemTbl = hist_TblCurr
                For Each p In cntx.Regionalization.Keys
                    CEDPRIPERTOTF.Add(p, getClosestYrVal(EdAttnAge15PriFemTbl, hist_yrs, p, CType(cntx, IContext).FirstYear, HistDist, 0))
                    ' Female primary adds cumulative female lower secondary, completing the female
                    ' cascade.
                    If Not CEDPRIPERTOTF(p) Is Nothing AndAlso Not CEDTERPERTOTF(p) Is Nothing AndAlso Not CEDSECUPPRPERTOTF(p) Is Nothing AndAlso Not CEDSECLOWRPERTOTF(p) Is Nothing Then 'because was already corrected
                        CEDPRIPERTOTF(p) = CType(CEDPRIPERTOTF(p) + CEDSECLOWRPERTOTF(p), Single?) 'cumulative
                    Else
                        CEDPRIPERTOTF(p) = CType(Nothing, Single?)
                    End If
                Next
            Else
                For Each r In cntx.GetSlice("SeriesEdAttnShrFemalePri15IIASASSP2", CType(cntx, IContext).BaseYear, CoalescePolicy.Omit).Select(Function(s) New With {Key s.Key, s.Value})
                    CEDPRIPERTOTF(r.Key) = r.Value
                    If Not CEDPRIPERTOTF(r.Key) Is Nothing AndAlso Not CEDTERPERTOTF(r.Key) Is Nothing AndAlso Not CEDSECUPPRPERTOTF(r.Key) Is Nothing AndAlso Not CEDSECLOWRPERTOTF(r.Key) Is Nothing Then
                        CEDPRIPERTOTF(r.Key) = CType(CEDPRIPERTOTF(r.Key) + CEDSECLOWRPERTOTF(r.Key), Single?) 'cumulative
                    Else
                        CEDPRIPERTOTF(r.Key) = CType(Nothing, Single?)
                    End If
                Next
            End If
            ' The both-sexes cascade uses the BothSexes series and the ...TOTT dictionaries, again
            ' from post-secondary down.
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdAttnShrBothSexesPostSec15IIASASSP2").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdAttnShrBothSexesPostSec15IIASASSP2", hist_yrs)
                EdAttnAge15PostSecTotTbl = hist_TblCurr
                For Each p In cntx.Regionalization.Keys
                    CEDTERPERTOTT.Add(p, getClosestYrVal(EdAttnAge15PostSecTotTbl, hist_yrs, p, CType(cntx, IContext).FirstYear, HistDist, 0))
                Next
            Else
                For Each r In cntx.GetSlice("SeriesEdAttnShrBothSexesPostSec15IIASASSP2", CType(cntx, IContext).BaseYear, CoalescePolicy.Omit).Select(Function(s) New With {Key s.Key, s.Value})
                    CEDTERPERTOTT(r.Key) = r.Value
                Next
            End If
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdAttnShrBothSexesSecUppr15IIASASSP2").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdAttnShrBothSexesSecUppr15IIASASSP2", hist_yrs)
                EdAttnAge15SecUpprTotTbl = hist_TblCurr
                For Each p In cntx.Regionalization.Keys
                    CEDSECUPPRPERTOTT.Add(p, getClosestYrVal(EdAttnAge15SecUpprTotTbl, hist_yrs, p, CType(cntx, IContext).FirstYear, HistDist, 0))
                    ' The both-sexes upper-secondary test uses AndAlso where the male and female
                    ' ones use And; the outcome is the same since each operand is only a Nothing
                    ' check.
                    If Not CEDSECUPPRPERTOTT(p) Is Nothing AndAlso Not CEDTERPERTOTT(p) Is Nothing Then
                        CEDSECUPPRPERTOTT(p) = CType(CEDSECUPPRPERTOTT(p) + CEDTERPERTOTT(p), Single?) 'cumulative
                    Else
                        CEDSECUPPRPERTOTT(p) = CType(Nothing, Single?)
                    End If
                Next
            Else
                For Each r In cntx.GetSlice("SeriesEdAttnShrBothSexesSecUppr15IIASASSP2", CType(cntx, IContext).BaseYear, CoalescePolicy.Omit).Select(Function(s) New With {Key s.Key, s.Value})
                    CEDSECUPPRPERTOTT(r.Key) = r.Value
                    If Not CEDSECUPPRPERTOTT(r.Key) Is Nothing AndAlso Not CEDTERPERTOTT(r.Key) Is Nothing Then
                        CEDSECUPPRPERTOTT(r.Key) = CType(CEDSECUPPRPERTOTT(r.Key) + CEDTERPERTOTT(r.Key), Single?) 'cumulative
                    Else
                        CEDSECUPPRPERTOTT(r.Key) = CType(Nothing, Single?)
                    End If
                Next
            End If
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdAttnShrBothSexesSecLowr15IIASASSP2").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdAttnShrBothSexesSecLowr15IIASASSP2", hist_yrs)
                EdAttnAge15SecLowrTotTbl = hist_TblCurr
                For Each p In cntx.Regionalization.Keys
                    CEDSECLOWRPERTOTT.Add(p, getClosestYrVal(EdAttnAge15SecLowrTotTbl, hist_yrs, p, CType(cntx, IContext).FirstYear, HistDist, 0))
                    ' Both-sexes lower secondary adds the cumulative both-sexes upper-secondary
                    ' share, needing all three higher levels.
                    If Not CEDSECLOWRPERTOTT(p) Is Nothing AndAlso Not CEDTERPERTOTT(p) Is Nothing AndAlso Not CEDSECUPPRPERTOTT(p) Is Nothing Then 'because was already corrected
                        CEDSECLOWRPERTOTT(p) = CType(CEDSECLOWRPERTOTT(p) + CEDSECUPPRPERTOTT(p), Single?) 'cumulative
                    Else
                        CEDSECLOWRPERTOTT(p) = CType(Nothing, Single?)
                    End If
                Next
            Else
                For Each r In cntx.GetSlice("SeriesEdAttnShrBothSexesSecLowr15IIASASSP2", CType(cntx, IContext).BaseYear, CoalescePolicy.Omit).Select(Function(s) New With {Key s.Key, s.Value})
                    CEDSECLOWRPERTOTT(r.Key) = r.Value
                    If Not CEDSECLOWRPERTOTT(r.Key) Is Nothing AndAlso Not CEDTERPERTOTT(r.Key) Is Nothing AndAlso Not CEDSECUPPRPERTOTT(r.Key) Is Nothing Then
                        CEDSECLOWRPERTOTT(r.Key) = CType(CEDSECLOWRPERTOTT(r.Key) + CEDSECUPPRPERTOTT(r.Key), Single?) 'cumulative
                    Else
                        CEDSECLOWRPERTOTT(r.Key) = CType(Nothing, Single?)
                    End If
                Next
            End If
            If (CType(cntx, IContext).HistoricMode) Then
                Dim hist_yrs = cntx.GetYears("SeriesEdAttnShrBothSexesPri15IIASASSP2").OrderBy(Function(yy) yy).ToArray()
                Dim hist_TblCurr = cntx.GetDice("SeriesEdAttnShrBothSexesPri15IIASASSP2", hist_yrs)
                EdAttnAge15PriTotTbl = hist_TblCurr
                For Each p In cntx.Regionalization.Keys
                    CEDPRIPERTOTT.Add(p, getClosestYrVal(EdAttnAge15PriTotTbl, hist_yrs, p, CType(cntx, IContext).FirstYear, HistDist, 0))
                    ' Last level of the last cascade: primary plus cumulative lower secondary,
                    ' after which each ...PERTOT... dictionary holds cumulative shares or Nothing
                    ' for the regions visited.
                    If Not CEDPRIPERTOTT(p) Is Nothing AndAlso Not CEDTERPERTOTT(p) Is Nothing AndAlso Not CEDSECUPPRPERTOTT(p) Is Nothing AndAlso Not CEDSECLOWRPERTOTT(p) Is Nothing Then 'because was already corrected
                        CEDPRIPERTOTT(p) = CType(CEDPRIPERTOTT(p) + CEDSECLOWRPERTOTT(p), Single?) 'cumulative
                    Else
                        CEDPRIPERTOTT(p) = CType(Nothing, Single?)
                    End If
                Next
            Else
                For Each r In cntx.GetSlice("SeriesEdAttnShrBothSexesPri15IIASASSP2", CType(cntx, IContext).BaseYear, CoalescePolicy.Omit).Select(Function(s) New With {Key s.Key, s.Value})
                    CEDPRIPERTOTT(r.Key) = r.Value
                    If Not CEDPRIPERTOTT(r.Key) Is Nothing AndAlso Not CEDTERPERTOTT(r.Key) Is Nothing AndAlso Not CEDSECUPPRPERTOTT(r.Key) Is Nothing AndAlso Not CEDSECLOWRPERTOTT(r.Key) Is Nothing Then
                        CEDPRIPERTOTT(r.Key) = CType(CEDPRIPERTOTT(r.Key) + CEDSECLOWRPERTOTT(r.Key), Single?) 'cumulative
                    Else
                        CEDPRIPERTOTT(r.Key) = CType(Nothing, Single?)
                    End If
                Next
            End If
        End Sub
    End Class
End Module
