' Sets up each country's starting values for the economic model: an initial GDP growth rate and
' interest rate, a domestic Gini coefficient, and population counts below a ladder of daily-income
' poverty lines, plus poverty gaps and a national poverty line. It works in ordered passes over
' the countries in cntx.Regionalization. Growth rates come first. CGINIDOM is filled next, because
' every later lognormal consistency step reads it. The lower-line poverty counts are then computed
' before the higher lines that are chained to them. Each pass prefers observed data through
' getYearOrMstRct, EstimateFromMostRecentRevBBH or the CalcCINCOMELTXXX helpers, and falls back to
' a GDP-per-capita regression built with ToEstimator(CGDPPCP). cntx.HistoricMode switches many
' passes to pure regression or earliest-year values.
Imports IFs.Data

Partial Public Module Economy

    Partial Public Class EconomicAggregator
        Inherits IFs.Core.Models.Commons.GdpWeightedAverageAggregator

        ''' <summary>
        ''' yrsGDP lists the years of the GDP table, and GDPTbl maps each country to GDP values
        ''' stored at the same positions as those years, so yrsGDP(k) is the year of
        ''' GDPTbl(country)(k). Results are written into class-level dictionaries such as CIGDPR,
        ''' CINTR, CGINIDOM, the CINCOMELT* counts, the CPOVGAP* series and Cpovnational, which must
        ''' exist before the call.
        ''' </summary>
        Private Sub FillInitialGDPGRNIDM(ByVal cntx As IRebuildFacade, yrsGDP As Short(),
                               ByVal GDPTbl As IDictionary(Of String, Single?()))

            'GDP Initialization
            Dim YearsEnd As Integer = 0
            Dim YearInitEnd As Integer = 0
            Dim FirstYearGDP As Integer = 0
            Dim YearStartGDPPC As Integer = 0
            Dim YearMidGDPPC As Integer = 0
            Dim YearEndGDPPC As Integer = 0
            Dim GDPEndYear As Integer = 0
            Dim YearEndHist As Integer = 0
            Dim yearIdx As Integer = 0
            Dim year As Integer = 0
            Dim i As Integer = 0
            Dim gdpStart As Single? = Nothing
            Dim gdpEnd As Single? = Nothing
            Dim estimate As Single? = Nothing
            Dim growthLong As Single? = Nothing 'Growth rate over the longer period
            Dim incShareLow20 As Single? = Nothing
            Dim primaryEstimator As SeriesEstimator = Nothing
            Dim secondaryEstimator As SeriesEstimator = Nothing
            Dim db As String = Nothing
            Dim sDB As String = Nothing
            ' Holds the regression name handed to EstimateFromMostRecentRevBBH for the current
            ' series; it is reassigned before every such call, so a stale name never carries over
            ' between series.
            Dim CINCOMSAV As String = ""

            'Water and sanitation values used for the domestic Gini estimate
            Dim waterOther As Single? = Nothing
            Dim waterSurface As Single? = Nothing
            Dim waterNone As Single? = Nothing
            Dim sanOpen As Single? = Nothing
            Dim sanOther As Single? = Nothing
            Dim sanitationNone As Single? = Nothing
            Dim ffUnivEstGINIDOM As SeriesEstimator = Nothing

            'Poverty line consistency
            Dim MRTYear1 As Integer = 0
            Dim MRTYear2 As Integer = 0
            Dim tmpreal1 As Single? = Nothing
            Dim tmpreal2 As Single? = Nothing
            Dim bblposgreater20 As Single? = Nothing
            Dim bblreal1posr As Single? = Nothing
            Dim medinc As Single? = Nothing
            ' Standard-normal quantile of the share of people below the national poverty line,
            ' used to place that line on the fitted lognormal income curve.
            Dim invNormNPL As Single = 0

            ' Loads each country's GDPGRBal weight from the database; a null column becomes 1.0,
            ' which gives equal weight to the short- and long-window growth rates in the blend
            ' further down.
            Using context As New IFsContext()
                For Each country As Economic In context.Economic.AsEnumerable()
                    GDPGRBal.Add(country.Country, If(country.GDPGRBal, 1.0F))
                Next
            End Using

            ' Takes the last element as the final GDP year and yrsGDP(0) as the first, so the code
            ' treats yrsGDP as sorted ascending.
            YearsEnd = yrsGDP(yrsGDP.Count - 1)
            YearInitEnd = YearsEnd
            ' Reset on every call; it becomes True only when the GDP data runs past the base year
            ' and the CGDPR/GDPRYEXT arrays below are created.
            bLoadGDPR = False

            ' Only GDP data beyond the base year gets per-year storage, and only then are CGDPR
            ' and YearsHistGDP set up.
            If YearInitEnd > cntx.BaseYear Then
                'Step 1 - grow GDP in GDPR to last year of projections
                For Each country As String In cntx.Regionalization.Keys
                    ' Each country's array has upper bound YearInitEnd - BaseYear, so index 0 is
                    ' the base year and index i is base year + i; with base year 2019 and data to
                    ' 2023 that is five slots, 0..4.
                    CGDPR.Add(country, New Single?(YearInitEnd - cntx.BaseYear) {})
                Next
                ' Economy.R is a shared loop field, not a local, so after this loop it holds its
                ' last value for any code that reads it later.
                For Economy.R = 1 To Commons.NR
                    GDPRYEXT.Add(Economy.R, New Single?(YearInitEnd - cntx.BaseYear) {})
                Next
                bLoadGDPR = True
            End If

            'Give up to 5 years past base year data to calculate initializations, otherwise you get very slow growth for prvious years with changes in the final vars.
            If YearsEnd > cntx.BaseYear + 5 Then YearsEnd = cntx.BaseYear + 5
            'There needs to be 14 years of data before YearsEnd, else print error and set YearsEnd to minimum value.
            FirstYearGDP = yrsGDP(0)
            ' Example: if yrsGDP starts in 2010 and YearsEnd is 2019, then 2019 - 13 = 2006 <
            ' 2010, so YearsEnd moves to 2023. That can push it past the five-year cap set just
            ' above.
            If YearsEnd - 13 < FirstYearGDP Then
                Debug.Print("The GDP growth calculation doesn't have enough previous years using a Base Year of " & cntx.BaseYear)
                YearsEnd = FirstYearGDP + 13
            End If
            'If Years is 2020 or 2021 then change it to 2019.
            If YearsEnd = 2020 Or YearsEnd = 2021 Then YearsEnd = 2019

            ' When the data ends at or before the base year, YearsHistGDP is not assigned here and
            ' keeps whatever value it already had.
            If YearInitEnd > cntx.BaseYear Then YearsHistGDP = YearInitEnd - cntx.BaseYear

            ' Historic runs measure growth from cntx.FirstYear to twenty years later, or to
            ' LastYear if that comes sooner; no mid-point or end-year index is set, so those stay
            ' at index 0.
            If cntx.HistoricMode Then
                YearEndHist = Amin(cntx.FirstYear + 20, CInt(cntx.LastYear))
                YearEndGDPPC = getYearIdx(yrsGDP, CShort(YearEndHist))
                YearStartGDPPC = getYearIdx(yrsGDP, cntx.FirstYear)
                primaryEstimator = cntx.GetRegression("GDP/Capita (PPP) Versus Economic Growth Rate (1995)").ToEstimator(CGDPPCP)
                secondaryEstimator = cntx.GetRegression("GDP/Capita (PPP) Versus Income Share of Lowest 20% (1995)").ToEstimator(CGDPPCP)
            Else
                'GDPPC condition for initialization
                YearStartGDPPC = getYearIdx(yrsGDP, CShort(YearsEnd - 20))
                ' Non-historic runs use two windows ending at YearsEnd. With YearsEnd 2023, the
                ' long window is 2003 to 2018 (indices YearStartGDPPC and YearEndGDPPC), and the
                ' short window is 2018 to 2023 (YearMidGDPPC to GDPEndYear).
                YearEndGDPPC = getYearIdx(yrsGDP, CShort(YearsEnd - 5))
                YearMidGDPPC = YearEndGDPPC
                GDPEndYear = getYearIdx(yrsGDP, CShort(YearsEnd))
                primaryEstimator = cntx.GetRegression("GDP/Capita (PPP) Versus Economic Growth Rate (1995)").ToEstimator(CGDPPCP)
                secondaryEstimator = cntx.GetRegression("GDP/Capita (PPP) Versus Income Share of Lowest 20% (1995)").ToEstimator(CGDPPCP)
            End If

            ' Any window edge that lands on 2020 or 2021 is moved to the index of 2019; this
            ' requires 2019 to be present in yrsGDP.
            If yrsGDP(YearStartGDPPC) = 2020 Or yrsGDP(YearStartGDPPC) = 2021 Then YearStartGDPPC = getYearIdx(yrsGDP, 2019)
            If yrsGDP(YearEndGDPPC) = 2020 Or yrsGDP(YearEndGDPPC) = 2021 Then YearEndGDPPC = getYearIdx(yrsGDP, 2019)
            If yrsGDP(YearMidGDPPC) = 2020 Or yrsGDP(YearMidGDPPC) = 2021 Then YearMidGDPPC = getYearIdx(yrsGDP, 2019)
            If yrsGDP(GDPEndYear) = 2020 Or yrsGDP(GDPEndYear) = 2021 Then GDPEndYear = getYearIdx(yrsGDP, 2019)

            ' Years are sorted so that the dice arrays line up with the year array passed to
            ' getYearOrMstRct.
            Dim YearsIncShareL20() As Short = cntx.GetYears("SeriesIncShareL20").OrderBy(Function(y) y).ToArray
            Dim DiceSeriesIncShareL20 As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesIncShareL20", YearsIncShareL20)

            ' First pass: one growth estimate per country, which becomes CIGDPR and, from it,
            ' CINTR.
            For Each country As String In cntx.Regionalization.Keys
                gdpStart = GDPTbl(country)(YearStartGDPPC)
                gdpEnd = GDPTbl(country)(YearEndGDPPC)
                If cntx.HistoricMode Then
                    ' If either window edge is missing, the GDP-per-capita-versus-growth
                    ' regression supplies the rate instead.
                    If Not gdpStart.HasValue Or Not gdpEnd.HasValue Then
                        estimate = primaryEstimator.Invoke(country)
                    Else
                        gdpStart = gdpStart * CGDPAdj(country)
                        gdpEnd = gdpEnd * CGDPAdj(country)
                        ' Compound annual growth between the two edge years. Example: 100 rising
                        ' to 150 over 15 years gives 1.5^(1/15) - 1 ≈ 0.0274. Both values are
                        ' scaled by the same CGDPAdj factor, so the ratio is unchanged whenever
                        ' that factor is non-zero.
                        estimate = CSng((gdpEnd / gdpStart) ^ (1 / (yrsGDP(YearEndGDPPC) - yrsGDP(YearStartGDPPC))) - 1)
                    End If
                    ' Takes the base-year value, or the most recent one, of the lowest-20% income
                    ' share, with the regression as fallback; the result goes only into the local
                    ' incShareLow20.
                    incShareLow20 = getYearOrMstRct(DiceSeriesIncShareL20, YearsIncShareL20, country, cntx.BaseYear)
                    If Not incShareLow20.HasValue Then incShareLow20 = secondaryEstimator.Invoke(country)
                    ' In historic mode every post-base-year growth slot is filled with -100, the
                    ' same marker used below for missing data.
                    For i = 1 To YearsHistGDP
                        CGDPR(country)(i) = -100
                    Next
                Else
                    If Not gdpStart.HasValue Or Not gdpEnd.HasValue Then
                        estimate = primaryEstimator.Invoke(country)
                    Else
                        gdpStart = gdpStart * CGDPAdj(country)
                        gdpEnd = gdpEnd * CGDPAdj(country)
                        estimate = CSng((gdpEnd / gdpStart) ^ (1 / (yrsGDP(YearEndGDPPC) - yrsGDP(YearStartGDPPC))) - 1)
                    End If
                    ' The long-window rate is held within 1% to 10% a year before blending.
                    growthLong = AMAX(0.01F, Amin(0.1F, estimate))

                    ' Second, shorter window, from YearMidGDPPC to GDPEndYear, computed the same
                    ' way and clamped to the same 1% to 10% range.
                    gdpStart = GDPTbl(country)(YearMidGDPPC)
                    gdpEnd = GDPTbl(country)(GDPEndYear)
                    If Not gdpStart.HasValue Or Not gdpEnd.HasValue Then
                        estimate = primaryEstimator.Invoke(country)
                    Else
                        gdpStart = gdpStart * CGDPAdj(country)
                        gdpEnd = gdpEnd * CGDPAdj(country)
                        estimate = CSng((gdpEnd / gdpStart) ^ (1 / (yrsGDP(GDPEndYear) - yrsGDP(YearMidGDPPC))) - 1)
                    End If
                    estimate = AMAX(0.01F, Amin(0.1F, estimate))
                    ' Weighted blend of the short-window rate (weight GDPGRBal) and the
                    ' long-window rate (weight 1), divided by at least 2. With bal 1, short 0.05
                    ' and long 0.03, the result is 0.08/2 = 0.04; with bal 3 it is 0.18/4 = 0.045;
                    ' with bal 0.5 it is 0.055/2 = 0.0275.
                    estimate = (estimate * GDPGRBal(country) + growthLong) / AMAX(2.0F, 1 + GDPGRBal(country))
                    ' The final initial growth rate is capped at 9.5% a year, below the 10% clamp
                    ' applied to each window.
                    estimate = Amin(0.095F, estimate)

                    If YearInitEnd > cntx.BaseYear Then
                        ' Builds a dense base-year-onward GDP array with the same index layout as
                        ' CGDPR(country); years missing from yrsGDP are left as Nothing.
                        Dim gdpHistory(YearInitEnd - cntx.BaseYear) As Single?
                        For year = cntx.BaseYear To YearInitEnd
                            If yrsGDP.Contains(CShort(year)) Then
                                yearIdx = getYearIdx(yrsGDP, CShort(year))
                                gdpHistory(year - cntx.BaseYear) = GDPTbl(country)(yearIdx)
                            Else
                                gdpHistory(year - cntx.BaseYear) = Nothing
                            End If
                        Next
                        For i = 1 To YearInitEnd - cntx.BaseYear
                            ' Growth for year i needs both year i and year i - 1; if either is
                            ' missing, the slot gets the -100 marker instead of a percentage.
                            If Not gdpHistory(i).HasValue Or Not gdpHistory(i - 1).HasValue Then
                                CGDPR(country)(i) = -100
                            Else
                                ' Year-on-year growth in percent: GDP going from 100 to 103 stores
                                ' 3.
                                CGDPR(country)(i) = (gdpHistory(i) / gdpHistory(i - 1) - 1) * 100
                            End If
                        Next
                    End If
                    incShareLow20 = getYearOrMstRct(DiceSeriesIncShareL20, YearsIncShareL20, country, cntx.BaseYear)
                    If Not incShareLow20.HasValue Then incShareLow20 = secondaryEstimator.Invoke(country)
                End If

                ' The estimate is a fraction (0.04 means 4%); two named countries get a tighter
                ' cap right after it is stored.
                CIGDPR.Add(country, estimate)
                If country = "Afghanistan" Then CIGDPR(country) = Amin(CIGDPR(country), 0.05F)
                If country = "Liberia" Then CIGDPR(country) = Amin(CIGDPR(country), 0.055F)
                ' Initial interest rate: the growth rate in percent held between 2 and 8, so
                ' growth 0.04 gives 4, 0.01 gives 2 and 0.12 gives 8.
                CINTR.Add(country, AMAX(2.0F, Amin(8.0F, CIGDPR(country) * 100)))
            Next

            '****************************SERIES GDP DOM INEQUALITY WHICH IS USED IN OTHER PLACES**************************************
            db = "GDP/Capita (PPP) Versus Gini Index (" & cntx.BaseYear & ")"
            ' The base-year regression name passes through getFunctionNameYrOrMstRct, and the name
            ' it returns is the one looked up.
            db = getFunctionNameYrOrMstRct(db, cntx.BaseYear, cntx)
            primaryEstimator = cntx.GetRegression(db).ToEstimator(CGDPPCP)

            Dim seriesGINIInitialization As New Dictionary(Of String, Single?)
            Dim seriesGINIDomInitialzation As New Dictionary(Of String, Single?)
            'Calculate the CGINIDOM index that will be used later to calculate income below $1.25 and 2, including the mrt year.
            If cntx.HistoricMode Then
                ' Historic runs take the earliest Gini observation per country from the slice
                ' itself, so the countries covered are those in the slice, not the Regionalization
                ' keys.
                For Each pc In cntx.GetSlice("SeriesGINIExtended", "Earliest").Select(Function(s) New With {s.Key, s.Value})
                    ' Uses the observed Gini if present, otherwise the GDP-per-capita regression
                    ' for that country.
                    estimate = If(pc.Value, primaryEstimator.Invoke(pc.Key))
                    ' CGINIDOM is stored as a 0..1 fraction with a floor of 0.25: a Gini of 40
                    ' gives 0.40, and 20 gives 0.25.
                    CGINIDOM.Add(pc.Key, CSng(AMAX(0.25, estimate / 100)))
                Next
            Else
                'First check to be sure that there is a base year value for Gini, else use the water and sanitation data.
                Dim giniSlices = From s In cntx.GetSlice("SeriesGINIExtended", cntx.BaseYear, CoalescePolicy.Null)
                                 Join s2 In cntx.GetSlice("SeriesWSSJMPWaterTotalOtherUnImproved", cntx.BaseYear, CoalescePolicy.Null) On s.Key Equals s2.Key
                                 Join s3 In cntx.GetSlice("SeriesWSSJMPWaterTotalSurface", cntx.BaseYear, CoalescePolicy.Null) On s.Key Equals s3.Key
                                 Join s4 In cntx.GetSlice("SeriesWSSJMPSanitationTotalOpenDefecation", cntx.BaseYear, CoalescePolicy.Null) On s.Key Equals s4.Key
                                 Join s5 In cntx.GetSlice("SeriesWSSJMPSanitationTotalOtherUnimproved", cntx.BaseYear, CoalescePolicy.Null) On s.Key Equals s5.Key
                                 Select s.Key, s.Value, Value2 = s2.Value, Value3 = s3.Value, Value4 = s4.Value, Value5 = s5.Value

                ' The query inner-joins five base-year slices on country key, so only keys present
                ' in all five slices are visited here.
                For Each rec In giniSlices
                    estimate = rec.Value
                    If Not estimate.HasValue Then
                        waterOther = rec.Value2
                        waterSurface = rec.Value3
                        ' Unimproved water is the sum of the two water shares when both exist,
                        ' otherwise whichever one exists; sanitation is combined the same way
                        ' below.
                        If waterOther.HasValue And waterSurface.HasValue Then
                            waterNone = waterOther + waterSurface
                        ElseIf waterOther.HasValue Then
                            waterNone = waterOther
                        ElseIf waterSurface.HasValue Then
                            waterNone = waterSurface
                        Else
                            waterNone = Nothing
                        End If
                        sanOpen = rec.Value4
                        sanOther = rec.Value5
                        If sanOpen.HasValue And sanOther.HasValue Then
                            sanitationNone = sanOpen + sanOther
                        ElseIf sanOpen.HasValue Then
                            sanitationNone = sanOpen
                        ElseIf sanOther.HasValue Then
                            sanitationNone = sanOther
                        Else
                            sanitationNone = Nothing
                        End If
                        If waterNone.HasValue And sanitationNone.HasValue Then
                            ' Both inputs are shifted up by 1 before being recorded as the
                            ' country's WaterNone and SanitationNone values for the domestic Gini
                            ' regression.
                            waterNone = waterNone + 1
                            sanitationNone = sanitationNone + 1
                            seriesGINIInitialization.Add(rec.Key, waterNone)
                            seriesGINIDomInitialzation.Add(rec.Key, sanitationNone)
                            ' The estimator is rebuilt for each country that needs it, from the
                            ' two dictionaries that grow inside this loop, with inputs normalized
                            ' over WaterNone, SanitationNone and GDPPCP; it is then asked only for
                            ' the current key.
                            ffUnivEstGINIDOM = cntx.GetRegression("Domestic Gini Index").Normalize(New String() {"WaterNone", "SanitationNone", "GDPPCP"}).ToEstimator(seriesGINIInitialization, seriesGINIDomInitialzation, CGDPPCP)
                            estimate = ffUnivEstGINIDOM.Invoke(rec.Key)
                        Else
                            estimate = primaryEstimator.Invoke(rec.Key)
                        End If
                    End If
                    ' Whichever path produced it, the Gini is scaled and floored exactly as in
                    ' historic mode, so CGINIDOM is always at least 0.25 on both paths.
                    CGINIDOM.Add(rec.Key, CSng(AMAX(0.25, estimate / 100)))
                Next
            End If

            '****************************SERIES INCOME BELOW $1.25/DAY AND $2.00/DAY**************************************
            db = "GDP/Capita (PPP 2005) Versus Income Below One Dollar and 25 Cents per Day (" & cntx.BaseYear & ") Log"
            ' Sets up the $1.25 and $2.00 per-day estimates: regression names resolved for the
            ' base year, plus observed series and matching PPP 2005 GDP per capita data, each with
            ' its own sorted year array.
            db = getFunctionNameYrOrMstRct(db, cntx.BaseYear, cntx)
            primaryEstimator = cntx.GetRegression(db).ToEstimator(CGDPPCP)
            Dim YearsIncBelow125() As Short = cntx.GetYears("SeriesIncBelow1D25cWDI2011").OrderBy(Function(y) y).ToArray
            Dim DiceSeriesIncBelow125 As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesIncBelow1D25cWDI2011", YearsIncBelow125)
            Dim YearsGDP2005() As Short = cntx.GetYears("SeriesGDP2005PCPPP").OrderBy(Function(y) y).ToArray
            Dim DiceSeriesGDP2005 As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesGDP2005PCPPP", YearsGDP2005)
            sDB = "GDP/Capita (PPP 2005) Versus Income Below Two Dollars per Day (" & cntx.BaseYear & ") Log"
            sDB = getFunctionNameYrOrMstRct(sDB, cntx.BaseYear, cntx)
            secondaryEstimator = cntx.GetRegression(sDB).ToEstimator(CGDPPCP)
            Dim YearsIncBelow2Dollars() As Short = cntx.GetYears("SeriesIncBelow2DollarPovCal2015").OrderBy(Function(y) y).ToArray
            Dim DiceSeriesIncBelow2Dollars As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesIncBelow2DollarPovCal2015", YearsIncBelow2Dollars)

            For Each country As String In cntx.Regionalization.Keys
                If cntx.HistoricMode Then
                    ' Historic runs use the regression alone, held to 0..70 percent for $1.25 (and
                    ' 0..90 percent for $2.00 below).
                    estimate = primaryEstimator.Invoke(country)
                    estimate = Amin(estimate, 70.0F)
                    estimate = AMAX(estimate, 0.0F)
                Else
                    CINCOMSAV = db
                    ' Non-historic runs pass the country's GDP per capita, the observed poverty
                    ' series, a GDP series and the regression name in CINCOMSAV to
                    ' EstimateFromMostRecentRevBBH; the result is read as a percentage of
                    ' population.
                    estimate = EstimateFromMostRecentRevBBH(CGDPPCP(country), cntx.FirstYear, DiceSeriesIncBelow125, YearsIncBelow125, DiceSeriesGDP2005, YearsGDP2005, country, CINCOMSAV, cntx, 100.0F, 0.0F, "Div", 1000.0, 100, True)
                End If
                ' Converts the percentage into people in CPOP's units: 25 percent of a population
                ' of 40 stores 10.
                CINCOMELT1.Add(country, estimate / 100 * CPOP(country))

                If cntx.HistoricMode Then
                    estimate = secondaryEstimator.Invoke(country)
                    estimate = Amin(estimate, 90.0F)
                    estimate = AMAX(estimate, 0.0F)
                Else
                    CINCOMSAV = sDB
                    estimate = EstimateFromMostRecentRevBBH(CGDPPCP(country), cntx.FirstYear, DiceSeriesIncBelow2Dollars, YearsIncBelow2Dollars, DiceSeriesGDP2005, YearsGDP2005, country, CINCOMSAV, cntx, 100.0F, 0.0F, "Div", 1000.0, 100, True)
                End If
                CINCOMELT2.Add(country, estimate / 100 * CPOP(country))

                ' The share below the higher $2.00 line can never be smaller than the share below
                ' $1.25, so this branch repairs that inversion.
                If CINCOMELT2(country) < CINCOMELT1(country) Then
                    MRTYear1 = getMstRctYr(DiceSeriesIncBelow125, YearsIncBelow125, country)
                    MRTYear2 = getMstRctYr(DiceSeriesIncBelow2Dollars, YearsIncBelow2Dollars, country)

                    ' The series with the more recent observation is trusted; the other count is
                    ' rederived from it on a lognormal curve whose spread comes from the domestic
                    ' Gini.
                    If MRTYear2 > MRTYear1 Then
                        ' Worked example: Gini 0.4 gives sigma = sqrt(2) × invnorm(0.7) ≈ 0.742.
                        ' With 30% below $2.00, z ≈ -0.524 and mu = ln(730) + 0.742 × 0.524 ≈
                        ' 6.982, so the lognormal CDF at 456.25 is about 0.123, or 12.3% below
                        ' $1.25. The annual figures 730 and 456.25 equal 2.00 × 365 and 1.25 ×
                        ' 365.
                        tmpreal1 = Amin(0.9F, CINCOMELT2(country) / AMAX(0.0001F, CPOP(country)))
                        'invert the cumulative normal distribution to get a cndinverse
                        bblposgreater20 = CalcNormalInverse(tmpreal1.Value, 0, 1)
                        'estimate the value of sigma in a normal lognormal distribution
                        bblreal1posr = CSng(Math.Sqrt(2) * CalcNormalInverse(((CGINIDOM(country) + 1) / 2).Value, 0, 1))
                        'estimate the value of the mean (mu)
                        tmpreal2 = CSng(Math.Log(730) - bblreal1posr * bblposgreater20)
                        'now estimate the share of people below the line using the CDF (mu, sigma)
                        tmpreal1 = CalcLogNormalCDF(456.25F, tmpreal2, bblreal1posr)
                        ' The rederived count is capped at 90% of the population, as are all the
                        ' lognormal rederivations in this method.
                        CINCOMELT1(country) = Amin(CSng(0.9 * CPOP(country)), tmpreal1 * CPOP(country))
                    Else
                        ' Reverse direction: the $1.25 count anchors the curve at 456.25 and the
                        ' $2.00 count is read off it at 730.
                        tmpreal1 = Amin(0.9F, CINCOMELT1(country) / AMAX(0.0001F, CPOP(country)))
                        bblposgreater20 = CalcNormalInverse(tmpreal1.Value, 0, 1)
                        bblreal1posr = CSng(Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(country) + 1) / 2, 0, 1))
                        tmpreal2 = CSng(Math.Log(456.25) - bblreal1posr * bblposgreater20)
                        tmpreal1 = CalcLogNormalCDF(730.0F, tmpreal2, bblreal1posr)
                        CINCOMELT2(country) = Amin(CSng(0.9 * CPOP(country)), tmpreal1 * CPOP(country))
                    End If

                    ' If the counts are still inverted, or the $2.00 share is above 5% but less
                    ' than 2 points above the $1.25 share, both are reset around their mean.
                    ' Example: 10 and 9 average 9.5 and become 8.55 and 10.45.
                    If CINCOMELT2(country) < CINCOMELT1(country) Or (CINCOMELT2(country) * 100 / CPOP(country) > 5 And CINCOMELT2(country) * 100 / CPOP(country) < CINCOMELT1(country) * 100 / CPOP(country) + 2) Then
                        If cntx.DevelopmentMode Then Debug.Print("Inconsistent Poverty Numbers Persist for " & country & vbCr & "Resetting Initialization Values using Average.")
                        medinc = (CINCOMELT1(country) + CINCOMELT2(country)) / 2
                        CINCOMELT1(country) = CSng(0.9 * medinc)
                        CINCOMELT2(country) = CSng(1.1 * medinc)
                    End If
                End If

                ' A zero $1.25 count beside a positive $2.00 count is replaced by a value derived
                ' from the $2.00 count, using the same lognormal step as the first branch.
                If CINCOMELT1(country) = 0 And CINCOMELT2(country) > 0 Then
                    tmpreal1 = Amin(0.9F, CINCOMELT2(country) / AMAX(0.0001F, CPOP(country)))
                    bblposgreater20 = CalcNormalInverse(tmpreal1, 0, 1)
                    bblreal1posr = CSng(Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(country) + 1) / 2, 0, 1))
                    tmpreal2 = CSng(Math.Log(730) - bblreal1posr * bblposgreater20)
                    tmpreal1 = CalcLogNormalCDF(456.25F, tmpreal2, bblreal1posr)
                    CINCOMELT1(country) = Amin(CSng(0.9 * CPOP(country)), tmpreal1 * CPOP(country))
                End If
            Next

            '****************************SERIES INCOME BELOW $1.90, $2.15, $3.20, $3.65, $5.50 AND $6.85 PER DAY**************************************
            db = "GDP/Capita (PPP 2011) Versus Income Below One Dollar and 90 Cents per Day (" & cntx.BaseYear & ") Log"
            ' Sets up the estimators and series for the next ladder of lines. The $1.90, $3.10,
            ' $3.20 and $5.50 lines are paired with the GDPPCP series of ConstantDollarsYear, and
            ' the $2.15, $3.65 and $6.85 lines with GDPPCP2017.
            db = getFunctionNameYrOrMstRct(db, cntx.BaseYear, cntx)
            primaryEstimator = cntx.GetRegression(db).ToEstimator(CGDPPCP)
            Dim YearsIncBelow190() As Short = cntx.GetYears("SeriesIncBelow1D90cPovcal").OrderBy(Function(y) y).ToArray
            Dim DiceSeriesIncBelow190 As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesIncBelow1D90cPovcal", YearsIncBelow190)
            Dim YearsIncBelow215() As Short = cntx.GetYears("SeriesIncBelow2D15cPIP").OrderBy(Function(y) y).ToArray
            Dim DiceSeriesIncBelow215 As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesIncBelow2D15cPIP", YearsIncBelow215)

            'Now Run for the Calculation of Income Below $2.15
            Dim db2 As String = "GDP/Capita (PPP 2017) Versus Income Below Two Dollars and 15 Cents per Day (" & cntx.BaseYear & ") Log"
            db2 = getFunctionNameYrOrMstRct(db2, cntx.BaseYear, cntx)
            Dim ffUnivEstFincdm215PCPLOG1 As SeriesEstimator = cntx.GetRegression(db2).ToEstimator(CGDPPCP)

            ' The GDP per capita series name is built from ConstantDollarsYear, so that setting
            ' decides which dice these lines are paired with.
            Dim YearsGDPPCP() As Short = cntx.GetYears("GDPPCP" & ConstantDollarsYear.ToString()).OrderBy(Function(y) y).ToArray
            Dim DiceSeriesGDPPCP As IDictionary(Of String, Single?()) = cntx.GetDice("GDPPCP" & ConstantDollarsYear.ToString(), YearsGDPPCP)
            Dim YearsGDPPCP2017() As Short = cntx.GetYears("GDPPCP2017").OrderBy(Function(y) y).ToArray
            Dim DiceSeriesGDPPCP2017 As IDictionary(Of String, Single?()) = cntx.GetDice("GDPPCP2017", YearsGDPPCP2017)

            sDB = "GDP/Capita (PPP 2011) Versus Income Below Three Dollars and 10 Cents per Day (" & cntx.BaseYear & ") Log"
            sDB = getFunctionNameYrOrMstRct(sDB, cntx.BaseYear, cntx)
            secondaryEstimator = cntx.GetRegression(sDB).ToEstimator(CGDPPCP)
            Dim YearsIncBelow310() As Short = cntx.GetYears("SeriesIncBelow3D10cWDI").OrderBy(Function(y) y).ToArray
            Dim DiceSeriesIncBelow310 As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesIncBelow3D10cWDI", YearsIncBelow310)

            Dim db320 As String = "GDP/Capita (PPP 2011) Versus Income Below Three Dollars and 20 Cents per Day (" & cntx.BaseYear & ") Log"
            db320 = getFunctionNameYrOrMstRct(db320, cntx.BaseYear, cntx)
            Dim ffUnivEstFincdm320 As SeriesEstimator = cntx.GetRegression(db320).ToEstimator(CGDPPCP)
            Dim YearsIncBelow320() As Short = cntx.GetYears("SeriesIncBelow3D20cPovcal").OrderBy(Function(y) y).ToArray
            Dim DiceSeriesIncBelow320 As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesIncBelow3D20cPovcal", YearsIncBelow320)

            Dim db550 As String = "GDP/Capita (PPP 2011) Versus Income Below Five Dollars and 50 Cents per Day (" & Commons.BaseYear & ") Log"
            db550 = getFunctionNameYrOrMstRct(db550, cntx.BaseYear, cntx)
            Dim ffUnivEstFincdm550 As SeriesEstimator = cntx.GetRegression(db550).ToEstimator(CGDPPCP)
            Dim YearsIncBelow5D50 As Short() = cntx.GetYears("SeriesIncBelow5D50cPovcal").OrderBy(Function(y) y).ToArray
            Dim DiceSeriesIncBelow5D50 As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesIncBelow5D50cPovcal", YearsIncBelow5D50)

            Dim YearsIncBelow3D65 As Short() = cntx.GetYears("SeriesIncBelow3D65cPIP").OrderBy(Function(y) y).ToArray
            Dim DiceSeriesIncBelow3D65 As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesIncBelow3D65cPIP", YearsIncBelow3D65)
            Dim YearsIncBelow6D85 As Short() = cntx.GetYears("SeriesIncBelow6D85cPIP").OrderBy(Function(y) y).ToArray
            Dim DiceSeriesIncBelow6D85 As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesIncBelow6D85cPIP", YearsIncBelow6D85)

            Dim db365 As String = "GDP/Capita (PPP 2017) Versus Income Below Three Dollars and 65 Cents per Day (" & cntx.BaseYear & ") Log"
            db365 = getFunctionNameYrOrMstRct(db365, cntx.BaseYear, cntx)
            Dim ffUnivEst365 As SeriesEstimator = cntx.GetRegression(db365).ToEstimator(CGDPPCP)

            'Now Run for the Calculation of Income Below $6.85 PER DAY
            Dim db685 As String = "GDP/Capita (PPP 2017) Versus Income Below Six Dollars and 85 Cents per Day (" & cntx.BaseYear & ") Log"
            db685 = getFunctionNameYrOrMstRct(db685, cntx.BaseYear, cntx)
            Dim ffUnivEst685 As SeriesEstimator = cntx.GetRegression(db685).ToEstimator(CGDPPCP)

            Dim YearsIncBelowNPLWDI As Short() = cntx.GetYears("SeriesIncBelowNPLWDI").OrderBy(Function(y) y).ToArray
            Dim DiceSeriesIncBelowNPLWDI As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesIncBelowNPLWDI", YearsIncBelowNPLWDI)

            Dim YearsPovNatWB() As Short
            Dim DiceSeriesPovNatWB As IDictionary(Of String, Single?())
            ' The observed national poverty line series is taken from the 2017 variant only when
            ' ConstantDollarsYear is 2017.
            If ConstantDollarsYear = 2017 Then
                YearsPovNatWB = cntx.GetYears("SeriesPovLineNationalWB2017").OrderBy(Function(y) y).ToArray
                DiceSeriesPovNatWB = cntx.GetDice("SeriesPovLineNationalWB2017", YearsPovNatWB)
            Else
                YearsPovNatWB = cntx.GetYears("SeriesPovLineNationalWB").OrderBy(Function(y) y).ToArray
                DiceSeriesPovNatWB = cntx.GetDice("SeriesPovLineNationalWB", YearsPovNatWB)
            End If

            For Each country As String In cntx.Regionalization.Keys

                ' The two lowest lines come from CalcCINCOMELTXXXLow, and each is paired with its
                ' own regression name, series, GDP series and estimator.
                CINCOMELT19.Add(country, CalcCINCOMELTXXXLow(db, country, DiceSeriesIncBelow190, YearsIncBelow190, DiceSeriesGDPPCP, YearsGDPPCP, primaryEstimator, cntx))
                CINCOMELT215.Add(country, CalcCINCOMELTXXXLow(db2, country, DiceSeriesIncBelow215, YearsIncBelow215, DiceSeriesGDPPCP2017, YearsGDPPCP2017, ffUnivEstFincdm215PCPLOG1, cntx))

                'Now get the estimate for the Income Below $3.10 Per Day Before Household
                If cntx.HistoricMode Then
                    estimate = secondaryEstimator.Invoke(country)
                    estimate = Amin(estimate, 90.0F)
                    estimate = AMAX(estimate, 0.0F)  'Sets the MINIMUM TO ZERO
                Else
                    CINCOMSAV = sDB
                    estimate = EstimateFromMostRecentRevBBH(CGDPPCP(country), cntx.FirstYear, DiceSeriesIncBelow310, YearsIncBelow310, DiceSeriesGDPPCP, YearsGDPPCP, country, CINCOMSAV, cntx, 100.0F, 0.0F, "Div", 1000.0, 100, True)
                End If
                CINCOMELT31.Add(country, estimate / 100 * CPOP(country))

                ' Each higher line is computed from the line below it, so the order matters:
                ' CINCOMELT32 must exist before CINCOMELT55 uses it, and CINCOMELT365 before
                ' CINCOMELT685. The two dollar values passed are the lower and upper lines.
                CINCOMELT32.Add(country, CalcCINCOMELTXXXMidHigh(db320, country, DiceSeriesIncBelow320, YearsIncBelow320, DiceSeriesGDPPCP, YearsGDPPCP, ffUnivEstFincdm320, CINCOMELT19(country), 1.9F, 3.2F, cntx))
                CINCOMELT365.Add(country, CalcCINCOMELTXXXMidHigh(db365, country, DiceSeriesIncBelow3D65, YearsIncBelow3D65, DiceSeriesGDPPCP2017, YearsGDPPCP2017, ffUnivEst365, CINCOMELT215(country), 2.15F, 3.65F, cntx))
                CINCOMELT55.Add(country, CalcCINCOMELTXXXMidHigh(db550, country, DiceSeriesIncBelow5D50, YearsIncBelow5D50, DiceSeriesGDPPCP, YearsGDPPCP, ffUnivEstFincdm550, CINCOMELT32(country), 3.2F, 5.5F, cntx))
                CINCOMELT685.Add(country, CalcCINCOMELTXXXMidHigh(db685, country, DiceSeriesIncBelow6D85, YearsIncBelow6D85, DiceSeriesGDPPCP2017, YearsGDPPCP2017, ffUnivEst685, CINCOMELT365(country), 3.65F, 6.85F, cntx))

                ' A zero $1.90 count with a positive $3.10 count is rederived from the $3.10
                ' count, with 1131.5 and 693.5 equal to 3.10 × 365 and 1.90 × 365.
                If CINCOMELT19(country) = 0 And CINCOMELT31(country) > 0 Then
                    tmpreal1 = Amin(0.9F, CINCOMELT31(country) / AMAX(0.0001F, CPOP(country)))
                    'invert the cumulative normal distribution to get a cndinverse
                    bblposgreater20 = CalcNormalInverse(tmpreal1, 0, 1)
                    'estimate the value of sigma in a normal lognormal distribution
                    bblreal1posr = CSng(Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(country) + 1) / 2, 0, 1))
                    'estimate the value of the mean (mu)
                    tmpreal2 = CSng(Math.Log(1131.5) - bblreal1posr * bblposgreater20)
                    'now estimate the share of people below the line using the CDF (mu, sigma)
                    tmpreal1 = CalcLogNormalCDF(693.5F, tmpreal2, bblreal1posr)
                    ' The CDF result is rounded to 7 decimals before it is scaled by population.
                    tmpreal1 = CSng(Math.Round(CDbl(tmpreal1.Value), 7))
                    CINCOMELT19(country) = Amin(CSng(0.9 * CPOP(country)), tmpreal1 * CPOP(country))
                End If

                ' The same repair applied to the $2.15/$3.65 pair, at 784.75 = 2.15 × 365 and
                ' 1332.25 = 3.65 × 365.
                If CINCOMELT215(country) = 0 And CINCOMELT365(country) > 0 Then
                    tmpreal1 = Amin(0.9F, CINCOMELT365(country) / AMAX(0.0001F, CPOP(country)))
                    bblposgreater20 = CalcNormalInverse(tmpreal1, 0, 1)
                    bblreal1posr = CSng(Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(country) + 1) / 2, 0, 1))
                    tmpreal2 = CSng(Math.Log(1332.25) - bblreal1posr * bblposgreater20)
                    tmpreal1 = CalcLogNormalCDF(784.75F, tmpreal2, bblreal1posr)
                    tmpreal1 = CSng(Math.Round(CDbl(tmpreal1.Value), 7))
                    CINCOMELT215(country) = Amin(CSng(0.9 * CPOP(country)), tmpreal1 * CPOP(country))
                End If

                ' Consistency repair for $3.10 against $1.90, with the same shape as the
                ' $2.00/$1.25 step above.
                If CINCOMELT31(country) < CINCOMELT19(country) Then
                    MRTYear1 = getMstRctYr(DiceSeriesIncBelow190, YearsIncBelow190, country)
                    MRTYear2 = getMstRctYr(DiceSeriesIncBelow310, YearsIncBelow310, country)

                    ' Unlike the earlier pair, the $1.90 series is trusted only when its most
                    ' recent year is positive; a zero year sends the code to the else branch,
                    ' which rederives $3.10 from $1.90.
                    If MRTYear2 > MRTYear1 And MRTYear1 > 0 Then
                        tmpreal1 = Amin(0.9F, CINCOMELT31(country) / AMAX(0.0001F, CPOP(country)))
                        bblposgreater20 = CalcNormalInverse(tmpreal1, 0, 1)
                        bblreal1posr = CSng(Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(country) + 1) / 2, 0, 1))
                        tmpreal2 = CSng(Math.Log(1131.5) - bblreal1posr * bblposgreater20)
                        tmpreal1 = CalcLogNormalCDF(693.5F, tmpreal2, bblreal1posr)
                        CINCOMELT19(country) = Amin(CSng(0.9 * CPOP(country)), tmpreal1 * CPOP(country))
                    Else
                        tmpreal1 = Amin(0.9F, CINCOMELT19(country) / AMAX(0.0001F, CPOP(country)))
                        bblposgreater20 = CalcNormalInverse(tmpreal1, 0, 1)
                        bblreal1posr = CSng(Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(country) + 1) / 2, 0, 1))
                        tmpreal2 = CSng(Math.Log(693.5) - bblreal1posr * bblposgreater20)
                        tmpreal1 = CalcLogNormalCDF(1131.5F, tmpreal2, bblreal1posr)
                        CINCOMELT31(country) = Amin(CSng(0.9 * CPOP(country)), tmpreal1 * CPOP(country))
                    End If

                    ' The same fallback as before: if the pair is still inverted or too close
                    ' together above 5%, both are set to 0.9 and 1.1 times their mean.
                    If CINCOMELT31(country) < CINCOMELT19(country) Or (CINCOMELT31(country) * 100 / CPOP(country) > 5 And CINCOMELT31(country) * 100 / CPOP(country) < CINCOMELT19(country) * 100 / CPOP(country) + 2) Then
                        If cntx.DevelopmentMode Then Debug.Print("Inconsistent Poverty Numbers ($2011) Persist for " & country & vbCr & "Resetting Initialization Values using Average.")
                        medinc = (CINCOMELT19(country) + CINCOMELT31(country)) / 2
                        CINCOMELT19(country) = CSng(0.9 * medinc)
                        CINCOMELT31(country) = CSng(1.1 * medinc)
                    End If
                End If

                ' The 2017-dollar pair ($2.15 and $3.65) gets the same most-recent-series repair
                ' and mean reset.
                If CINCOMELT365(country) < CINCOMELT215(country) Then
                    MRTYear1 = getMstRctYr(DiceSeriesIncBelow215, YearsIncBelow215, country)
                    MRTYear2 = getMstRctYr(DiceSeriesIncBelow3D65, YearsIncBelow3D65, country)

                    If MRTYear2 > MRTYear1 And MRTYear1 > 0 Then
                        tmpreal1 = Amin(0.9F, CINCOMELT365(country) / AMAX(0.0001F, CPOP(country)))
                        bblposgreater20 = CalcNormalInverse(tmpreal1, 0, 1)
                        bblreal1posr = CSng(Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(country) + 1) / 2, 0, 1))
                        tmpreal2 = CSng(Math.Log(1332.25) - bblreal1posr * bblposgreater20)
                        tmpreal1 = CalcLogNormalCDF(784.75F, tmpreal2, bblreal1posr)
                        CINCOMELT215(country) = Amin(CSng(0.9 * CPOP(country)), tmpreal1 * CPOP(country))
                    Else
                        tmpreal1 = Amin(0.9F, CINCOMELT215(country) / AMAX(0.0001F, CPOP(country)))
                        bblposgreater20 = CalcNormalInverse(tmpreal1, 0, 1)
                        bblreal1posr = CSng(Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(country) + 1) / 2, 0, 1))
                        tmpreal2 = CSng(Math.Log(784.75) - bblreal1posr * bblposgreater20)
                        tmpreal1 = CalcLogNormalCDF(1332.25F, tmpreal2, bblreal1posr)
                        CINCOMELT365(country) = Amin(CSng(0.9 * CPOP(country)), tmpreal1 * CPOP(country))
                    End If

                    If CINCOMELT365(country) < CINCOMELT215(country) Or (CINCOMELT365(country) * 100 / CPOP(country) > 5 And CINCOMELT365(country) * 100 / CPOP(country) < CINCOMELT215(country) * 100 / CPOP(country) + 2) Then
                        If cntx.DevelopmentMode Then Debug.Print("Inconsistent Poverty Numbers ($2017) Persist for " & country & vbCr & "Resetting Initialization Values using Average.")
                        medinc = (CINCOMELT215(country) + CINCOMELT365(country)) / 2
                        CINCOMELT215(country) = CSng(0.9 * medinc)
                        CINCOMELT365(country) = CSng(1.1 * medinc)
                    End If
                End If

                'Set limit on area near zero
                If CINCOMELT19(country) < 0.000002F Then CINCOMELT19(country) = 0
                ' Counts below 0.000002 are zeroed and the rest rounded to 6 decimals; the same
                ' trim is repeated for each line below.
                CINCOMELT19(country) = CType(Math.Round(CType(CINCOMELT19(country), Double), 6), Single?)

                ' If the $3.20 count falls below $1.90, it is rederived from the $1.90 count,
                ' moving from 693.5 to 1168 = 3.20 × 365.
                If CINCOMELT32(country) < CINCOMELT19(country) Then
                    tmpreal1 = CSng(Amin(0.9, CINCOMELT19(country) / AMAX(0.0001, CPOP(country))))
                    bblreal1posr = CSng(Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(country) + 1) / 2, 0, 1))
                    bblposgreater20 = CalcNormalInverse(tmpreal1, 0, 1)
                    tmpreal2 = CSng(Math.Log(693.5) - bblreal1posr * bblposgreater20)
                    tmpreal1 = CalcLogNormalCDF(1168.0F, tmpreal2, bblreal1posr)
                    CINCOMELT32(country) = CSng(Amin(0.9 * CPOP(country), tmpreal1 * CPOP(country)))
                End If

                ' If $3.20 is below $3.10, the $3.10 count is lowered by reading it off a curve
                ' anchored at the $3.20 value (1168 down to 1131.5), so the $3.10 count ends up
                ' lower.
                If CINCOMELT32(country) < CINCOMELT31(country) Then
                    tmpreal1 = CSng(Amin(0.9, CINCOMELT32(country) / AMAX(0.0001, CPOP(country))))
                    bblreal1posr = CSng(Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(country) + 1) / 2, 0, 1))
                    bblposgreater20 = CalcNormalInverse(tmpreal1, 0, 1)
                    tmpreal2 = CSng(Math.Log(1168) - bblreal1posr * bblposgreater20)
                    tmpreal1 = CalcLogNormalCDF(1131.5F, tmpreal2, bblreal1posr)
                    CINCOMELT31(country) = CSng(Amin(0.9 * CPOP(country), tmpreal1 * CPOP(country)))
                End If

                'Now check to see if the smaller value is greater than the big value
                If CINCOMELT55(country) < CINCOMELT32(country) Then
                    ' $5.50 is re-read from the $3.20 anchor at 2007.5 = 5.50 × 365; this uses the
                    ' $3.20 count before it is trimmed and rounded below.
                    tmpreal1 = CSng(Amin(0.9, CINCOMELT32(country) / AMAX(0.0001, CPOP(country))))
                    bblreal1posr = CSng(Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(country) + 1) / 2, 0, 1))
                    bblposgreater20 = CalcNormalInverse(tmpreal1, 0, 1)
                    tmpreal2 = CSng(Math.Log(1168) - bblreal1posr * bblposgreater20)
                    tmpreal1 = CalcLogNormalCDF(2007.5F, tmpreal2, bblreal1posr)
                    CINCOMELT55(country) = CSng(Amin(0.9 * CPOP(country), tmpreal1 * CPOP(country)))
                End If

                ' The $3.20 count is trimmed only after both of its comparisons above have used
                ' it.
                If CINCOMELT32(country) < 0.000002 Then CINCOMELT32(country) = 0
                CINCOMELT32(country) = CType(Math.Round(CType(CINCOMELT32(country), Double), 6), Single?)

                If CINCOMELT55(country) < 0.000002 Then CINCOMELT55(country) = 0
                CINCOMELT55(country) = CType(Math.Round(CType(CINCOMELT55(country), Double), 6), Single?)

                If CINCOMELT215(country) < 0.000002F Then CINCOMELT215(country) = 0
                CINCOMELT215(country) = CType(Math.Round(CType(CINCOMELT215(country), Double), 6), Single?)

                ' $6.85 is re-read from the $3.65 anchor at 2500.25 = 6.85 × 365 whenever it comes
                ' out lower.
                If CINCOMELT685(country) < CINCOMELT365(country) Then
                    tmpreal1 = CSng(Amin(0.9, CINCOMELT365(country) / AMAX(0.0001, CPOP(country))))
                    bblreal1posr = CSng(Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(country) + 1) / 2, 0, 1))
                    bblposgreater20 = CalcNormalInverse(tmpreal1, 0, 1)
                    tmpreal2 = CSng(Math.Log(1332.25) - bblreal1posr * bblposgreater20)
                    tmpreal1 = CalcLogNormalCDF(2500.25F, tmpreal2, bblreal1posr)
                    CINCOMELT685(country) = CSng(Amin(0.9 * CPOP(country), tmpreal1 * CPOP(country)))
                End If

                If CINCOMELT365(country) < 0.000002 Then CINCOMELT365(country) = 0
                CINCOMELT365(country) = CType(Math.Round(CType(CINCOMELT365(country), Double), 6), Single?)

                If CINCOMELT685(country) < 0.000002 Then CINCOMELT685(country) = 0
                CINCOMELT685(country) = CType(Math.Round(CType(CINCOMELT685(country), Double), 6), Single?)
            Next

            '****************************POVERTY GAP SERIES**************************************
            Dim dbGap320 As String
            Dim dbGap550 As String
            ' Poverty gap regressions: historic runs use fixed 1981 names without resolving them,
            ' while non-historic runs resolve base-year names. The lowest gap line is $1.90 in
            ' 2011 dollars and $2.15 otherwise.
            If cntx.HistoricMode Then
                If ConstantDollarsYear = 2011 Then
                    db = "GDP/Capita (PPP 2011) Versus Poverty Gap at 1 Dollar 90 cents per day (1981) Log"
                Else
                    db = "GDP/Capita (PPP 2017) Versus Poverty Gap at 2 Dollars 15 cents per day (1981) Log"
                End If
                dbGap320 = "GDP/Capita (PPP 2011) Versus Poverty Gap at 3 Dollar 20 cents per day (1981) Log"
                dbGap550 = "GDP/Capita (PPP 2011) Versus Poverty Gap at 5 Dollar 50 cents per day (1981) Log"
                db365 = "GDP/Capita (PPP 2017) Versus Poverty Gap at 3 Dollar 65 cents per day (1981) Log"
                db685 = "GDP/Capita (PPP 2017) Versus Poverty Gap at 6 Dollar 85 cents per day (1981) Log"
            Else
                If ConstantDollarsYear = 2011 Then
                    db = "GDP/Capita (PPP 2011) Versus Poverty Gap at 1 Dollar 90 cents per day (" & cntx.BaseYear & ") Log"
                Else
                    db = "GDP/Capita (PPP 2017) Versus Poverty Gap at 2 Dollars 15 cents per day (" & cntx.BaseYear & ") Log"
                End If
                db = getFunctionNameYrOrMstRct(db, cntx.BaseYear, cntx)
                dbGap320 = "GDP/Capita (PPP 2011) Versus Poverty Gap at 3 Dollar 20 cents per day (" & cntx.BaseYear & ") Log"
                dbGap320 = getFunctionNameYrOrMstRct(dbGap320, cntx.BaseYear, cntx)
                dbGap550 = "GDP/Capita (PPP 2011) Versus Poverty Gap at 5 Dollar 50 cents per day (" & cntx.BaseYear & ") Log"
                dbGap550 = getFunctionNameYrOrMstRct(dbGap550, cntx.BaseYear, cntx)
                db365 = "GDP/Capita (PPP 2017) Versus Poverty Gap at 3 Dollar 65 cents per day (" & cntx.BaseYear & ") Log"
                db365 = getFunctionNameYrOrMstRct(db365, cntx.BaseYear, cntx)
                db685 = "GDP/Capita (PPP 2017) Versus Poverty Gap at 6 Dollar 85 cents per day (" & cntx.BaseYear & ") Log"
                db685 = getFunctionNameYrOrMstRct(db685, cntx.BaseYear, cntx)
            End If
            ' primaryEstimator, ffUnivEst365 and ffUnivEst685 are reassigned here to the gap
            ' regressions, replacing the headcount estimators used in the loop above.
            primaryEstimator = cntx.GetRegression(db).ToEstimator(CGDPPCP)
            Dim ffUnivEstGap320 As SeriesEstimator = cntx.GetRegression(dbGap320).ToEstimator(CGDPPCP)
            Dim ffUnivEstGap550 As SeriesEstimator = cntx.GetRegression(dbGap550).ToEstimator(CGDPPCP)
            ffUnivEst365 = cntx.GetRegression(db365).ToEstimator(CGDPPCP)
            ffUnivEst685 = cntx.GetRegression(db685).ToEstimator(CGDPPCP)

            Dim YearsPovGapLow() As Short
            Dim DiceSeriesPovGapLow As IDictionary(Of String, Single?())
            ' The observed lowest-line gap series follows ConstantDollarsYear, in the same way as
            ' the regression name chosen above.
            If ConstantDollarsYear = 2011 Then
                YearsPovGapLow = cntx.GetYears("SeriesPovGap1D90cperDayPovcal").OrderBy(Function(y) y).ToArray
                DiceSeriesPovGapLow = cntx.GetDice("SeriesPovGap1D90cperDayPovcal", YearsPovGapLow)
            Else
                YearsPovGapLow = cntx.GetYears("SeriesPovGap2D15cperDay").OrderBy(Function(y) y).ToArray
                DiceSeriesPovGapLow = cntx.GetDice("SeriesPovGap2D15cperDay", YearsPovGapLow)
            End If
            Dim YearsPovGap365() As Short = cntx.GetYears("SeriesPovGap3D65cperDay").OrderBy(Function(y) y).ToArray
            Dim DiceSeriesPovGap365 As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesPovGap3D65cperDay", YearsPovGap365)
            Dim YearsPovGap685() As Short = cntx.GetYears("SeriesPovGap6D85cperDay").OrderBy(Function(y) y).ToArray
            Dim DiceSeriesPovGap685 As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesPovGap6D85cperDay", YearsPovGap685)

            Dim YearsPovGap320PovCal() As Short = cntx.GetYears("SeriesPovGap3D20perDayPovcal").OrderBy(Function(y) y).ToArray
            Dim DiceSeriesPovGap320PovCal As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesPovGap3D20perDayPovcal", YearsPovGap320PovCal)
            Dim YearsPovGap550PovCal() As Short = cntx.GetYears("SeriesPovGap5D50cperDayPovcal").OrderBy(Function(y) y).ToArray
            Dim DiceSeriesPovGap550PovCal As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesPovGap5D50cperDayPovcal", YearsPovGap550PovCal)

            'National Poverty line extension
            Dim dbNPL As String
            If ConstantDollarsYear = 2011 Then
                dbNPL = "GDP/Capita (PPP 2011) Versus People Living Below National Pov Line (" & Commons.BaseYear & ") Log"
            Else
                dbNPL = "GDP/Capita (PPP 2017) Versus People Living Below National Pov Line (" & Commons.BaseYear & ") Log"
            End If
            ' Builds the national poverty line headcount estimator, with its name chosen by
            ' ConstantDollarsYear and resolved against Commons.BaseYear.
            dbNPL = getFunctionNameYrOrMstRct(dbNPL, Commons.BaseYear, cntx)
            Dim FfUnivEstLnplNAT1PCPLOG1 As SeriesEstimator = cntx.GetRegression(dbNPL).ToEstimator(CGDPPCP)

            For Each country As String In cntx.Regionalization.Keys

                ' Final pass: five poverty gaps, the national poverty line headcount, and the
                ' national poverty line value itself.
                If cntx.HistoricMode Then
                    estimate = primaryEstimator.Invoke(country)
                Else
                    CINCOMSAV = db
                    If ConstantDollarsYear = 2011 Then
                        ' For the lowest gap the GDP series follows ConstantDollarsYear; the
                        ' regression name is passed straight from db, while CINCOMSAV is set but
                        ' not passed in this call.
                        estimate = EstimateFromMostRecentRevBBH(CGDPPCP(country), cntx.FirstYear, DiceSeriesPovGapLow, YearsPovGapLow, DiceSeriesGDPPCP, YearsGDPPCP, country, db, cntx, 100.0F, 0.0F, "Div", 1000.0, 100, True)
                    Else
                        estimate = EstimateFromMostRecentRevBBH(CGDPPCP(country), cntx.FirstYear, DiceSeriesPovGapLow, YearsPovGapLow, DiceSeriesGDPPCP2017, YearsGDPPCP2017, country, db, cntx, 100.0F, 0.0F, "Div", 1000.0, 100, True)
                    End If
                End If
                ' Every gap is held to 0..100 before it is stored.
                CPOVGAP.Add(country, AMAX(0.0F, Amin(100.0F, estimate)))

                If cntx.HistoricMode Then
                    estimate = ffUnivEstGap320.Invoke(country)
                Else
                    CINCOMSAV = dbGap320
                    estimate = EstimateFromMostRecentRevBBH(CGDPPCP(country), cntx.FirstYear, DiceSeriesPovGap320PovCal, YearsPovGap320PovCal, DiceSeriesGDPPCP, YearsGDPPCP, country, CINCOMSAV, cntx, 100.0F, 0.0F, "Div", 1000.0, 100, True)
                End If
                CPOVGAP32.Add(country, AMAX(0.0F, Amin(100.0F, estimate)))

                If cntx.HistoricMode Then
                    estimate = ffUnivEstGap550.Invoke(country)
                Else
                    CINCOMSAV = dbGap550
                    estimate = EstimateFromMostRecentRevBBH(CGDPPCP(country), cntx.FirstYear, DiceSeriesPovGap550PovCal, YearsPovGap550PovCal, DiceSeriesGDPPCP, YearsGDPPCP, country, CINCOMSAV, cntx, 100.0F, 0.0F, "Div", 1000.0, 100, True)
                End If
                CPOVGAP55.Add(country, AMAX(0.0F, Amin(100.0F, estimate)))

                If cntx.HistoricMode Then
                    estimate = ffUnivEst365.Invoke(country)
                Else
                    CINCOMSAV = db365
                    estimate = EstimateFromMostRecentRevBBH(CGDPPCP(country), cntx.FirstYear, DiceSeriesPovGap365, YearsPovGap365, DiceSeriesGDPPCP2017, YearsGDPPCP2017, country, CINCOMSAV, cntx, 100.0F, 0.0F, "Div", 1000.0, 100, True)
                End If
                CPOVGAP365.Add(country, AMAX(0.0F, Amin(100.0F, estimate)))

                If cntx.HistoricMode Then
                    estimate = ffUnivEst685.Invoke(country)
                Else
                    CINCOMSAV = db685
                    estimate = EstimateFromMostRecentRevBBH(CGDPPCP(country), cntx.FirstYear, DiceSeriesPovGap685, YearsPovGap685, DiceSeriesGDPPCP2017, YearsGDPPCP2017, country, CINCOMSAV, cntx, 100.0F, 0.0F, "Div", 1000.0, 100, True)
                End If
                CPOVGAP685.Add(country, AMAX(0.0F, Amin(100.0F, estimate)))

                ' A placeholder entry is added first, so the indexer assignment below replaces an
                ' existing key.
                Cpovnational.Add(country, Nothing)

                If cntx.HistoricMode Then
                    estimate = FfUnivEstLnplNAT1PCPLOG1.Invoke(country)
                    estimate = AMAX(0.0F, Amin(estimate, 90.0F))
                Else
                    CINCOMSAV = dbNPL
                    estimate = Nothing
                    If ConstantDollarsYear = 2011 Then
                        ' Same call pattern as the gap estimates, except the second-to-last
                        ' argument is 15 rather than 100.
                        estimate = EstimateFromMostRecentRevBBH(CGDPPCP(country), cntx.FirstYear, DiceSeriesIncBelowNPLWDI, YearsIncBelowNPLWDI, DiceSeriesGDPPCP, YearsGDPPCP, country, CINCOMSAV, cntx, 100.0F, 0.0F, "Div", 1000.0, 15, True)
                    Else
                        estimate = EstimateFromMostRecentRevBBH(CGDPPCP(country), cntx.FirstYear, DiceSeriesIncBelowNPLWDI, YearsIncBelowNPLWDI, DiceSeriesGDPPCP2017, YearsGDPPCP2017, country, CINCOMSAV, cntx, 100.0F, 0.0F, "Div", 1000.0, 15, True)
                    End If
                End If
                ' The headcount share is capped at 99 percent rather than 100, then converted to
                ' people with CPOP.
                estimate = AMAX(0.0F, Amin(99.0F, estimate))
                CINCOMELTNPL(country) = estimate / 100 * CPOP(country)

                If cntx.HistoricMode Then
                    ' Historic runs take the earliest observed national poverty line; other runs
                    ' take the value for Commons.BaseYear, or the most recent one.
                    estimate = getEarliest(DiceSeriesPovNatWB, YearsPovNatWB, country)
                Else
                    estimate = getYearOrMstRct(DiceSeriesPovNatWB, YearsPovNatWB, country, Commons.BaseYear)
                End If
                ' Observed lines are floored at 1.0; when this leaves Cpovnational without a
                ' value, the block below derives the line from the income distribution.
                Cpovnational(country) = AMAX(1.0F, estimate)

                If Not Cpovnational(country).HasValue Then
                    'estimate the value of sigma in a normal lognormal distribution
                    bblreal1posr = CSng(Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(country) + 1) / 2, 0, 1))
                    ' The curve is anchored on the lowest poverty line whose share exceeds 2%:
                    ' first $1.90 or $2.15, then $3.20 or $3.65, then $5.50 or $6.85, depending on
                    ' ConstantDollarsYear.
                    If ConstantDollarsYear = 2011 Then
                        tmpreal1 = CSng(Amin(0.999, CINCOMELT19(country) / AMAX(0.0001, CPOP(country))))
                    Else
                        tmpreal1 = CSng(Amin(0.999, CINCOMELT215(country) / AMAX(0.0001, CPOP(country))))
                    End If
                    ' Each anchor's z value has its own floor (-4, then -3.5, then -3), which
                    ' limits how far into the lower tail mu is pushed when the share is small.
                    If tmpreal1 > 0.02 Then
                        bblposgreater20 = CalcNormalInverse(tmpreal1, 0, 1)
                        bblposgreater20 = AMAX(-4.0F, bblposgreater20)
                        If ConstantDollarsYear = 2011 Then
                            tmpreal2 = CSng(Math.Log(693.5) - bblreal1posr * bblposgreater20)
                        Else
                            tmpreal2 = CSng(Math.Log(784.75) - bblreal1posr * bblposgreater20)
                        End If
                    Else
                        If ConstantDollarsYear = 2011 Then
                            tmpreal1 = CSng(Amin(0.999, CINCOMELT32(country) / AMAX(0.0001, CPOP(country))))
                        Else
                            tmpreal1 = CSng(Amin(0.999, CINCOMELT365(country) / AMAX(0.0001, CPOP(country))))
                        End If
                        If tmpreal1 > 0.02 Then
                            bblposgreater20 = CalcNormalInverse(tmpreal1, 0, 1)
                            bblposgreater20 = CSng(AMAX(-3.5, bblposgreater20))
                            If ConstantDollarsYear = 2011 Then
                                tmpreal2 = CSng(Math.Log(1168) - bblreal1posr * bblposgreater20)
                            Else
                                tmpreal2 = CSng(Math.Log(1332.25) - bblreal1posr * bblposgreater20)
                            End If
                        Else
                            If ConstantDollarsYear = 2011 Then
                                ' The last-resort anchor share is also floored at 0.00001, so the
                                ' inverse normal is never asked for a zero share.
                                tmpreal1 = CSng(AMAX(0.00001, Amin(0.999, CINCOMELT55(country) / AMAX(0.0001, CPOP(country)))))
                            Else
                                tmpreal1 = CSng(AMAX(0.00001, Amin(0.999, CINCOMELT685(country) / AMAX(0.0001, CPOP(country)))))
                            End If
                            bblposgreater20 = CalcNormalInverse(tmpreal1, 0, 1)
                            bblposgreater20 = AMAX(-3.0F, bblposgreater20)
                            If ConstantDollarsYear = 2011 Then
                                tmpreal2 = CSng(Math.Log(2007.5) - bblreal1posr * bblposgreater20)
                            Else
                                tmpreal2 = CSng(Math.Log(2500.25) - bblreal1posr * bblposgreater20)
                            End If
                        End If
                    End If

                    'Derive the national poverty line from the share of people below it
                    tmpreal1 = CSng(Amin(0.999, CINCOMELTNPL(country) / AMAX(0.0001, CPOP(country))))
                    ' The national line's headcount share, capped at 0.999, is mapped to a z value
                    ' floored at -3.
                    invNormNPL = CalcNormalInverse(tmpreal1, 0, 1)
                    invNormNPL = AMAX(-3.0F, invNormNPL)
                    ' The line is exp(z × sigma + mu) / 365, turning an annual amount into a daily
                    ' one. Example: sigma 0.742, a $2.15 anchor share of 0.3 (mu ≈ 7.054) and a
                    ' national share of 0.4 (z ≈ -0.253) give exp(6.866) ≈ 959, which divided by
                    ' 365 is about 2.63 a day.
                    Cpovnational(country) = CSng(Math.Exp((invNormNPL * bblreal1posr + tmpreal2).Value) / 365)
                End If

                ' The national headcount gets the same trim to zero below 0.000002 and rounding to
                ' 6 decimals as the other lines.
                If CINCOMELTNPL(country) < 0.000002 Then CINCOMELTNPL(country) = 0
                CINCOMELTNPL(country) = CType(Math.Round(CType(CINCOMELTNPL(country), Double), 6), Single?)

            Next

        End Sub

    End Class

End Module
