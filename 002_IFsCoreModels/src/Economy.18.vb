Imports IFs.Data
Imports NLog
Imports System.Runtime.CompilerServices
Imports IFs.CommonValues
Imports IFs.Data.Attributes
Imports IFs.Data.Facets
Imports IFs.Data.Meta
Imports IFs.Data.Experimental
Imports IFs.Data.Maps
Imports IFs.Data.Units

Partial Public Module Economy

    Partial Public Class GDPAggregator
        Inherits DefaultSumAggregator

        ''' <summary>
        ''' Each exported name matches a key passed to Store below.
        ''' </summary>
        <ExportsAsset("CGDP")>
        <ExportsAsset("CGDPPCP")>
        <ExportsAsset("CGDPPCPLT20")>
        <ExportsAsset("CGDPPCPLT30")>
        <ExportsAsset("CGDPPCPLT50")>
        <ExportsAsset("CGDPPC")>
        <ExportsAsset("CGDPAdj")>
        <ExportsAsset("CGDPPCP2005")>
        <ImportsAsset("CPOP")>
        Public Overrides Function Normalize(seriesName As String, cntx As IRebuildFacade) As IDictionary(Of String, Single?)
            Dim r As String


            ' CPOP must already be stored before this step runs.
            Dim CPOP As IDictionary(Of String, Single?) = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP")

            'first we need total GDP

            Dim CGDPR As IDictionary(Of String, Single?) = New Dictionary(Of String, Single?)
            Dim currgdp As Single? = Nothing

            'need to do regression stuff now.....because after propagation of CPOP, we need to fill in GDP data
            ' and these data are measured with different $ values, some constant, some not


            If cntx.HistoricMode = True Then
                ' Sorting ascending makes index 0 the first year. Take caps the array at the
                ' number of years in the range.
                Dim histyrs As Short() = (From y In cntx.GetYears("GDP" & ConstantDollarsYear.ToString) Where y >= cntx.FirstYear And y <= cntx.LastYear).OrderBy(Function(y) y).Take(cntx.LastYear - cntx.FirstYear + 1).ToArray
                Dim dte As IDictionary(Of String, Single?()) = cntx.GetDice("GDP" & ConstantDollarsYear.ToString, histyrs) 'no longer cntx.CurrentGDP which depends on FundamentalsInternal.GDP


                For Each r In cntx.Regionalization.Keys

                    ' This is reset per region so one region's value is never carried into the
                    ' next when no year has data.
                    currgdp = Nothing

                    ' This stops at the first year with data. If no year has data, the region
                    ' gets Nothing and is filled by the population rule below.
                    For yrs As Integer = 1 To histyrs.Length

                        ' Index yrs - 1 follows the year array, which holds only the years in
                        ' range that have a column, in ascending order.
                        Dim testval = dte(r)(yrs - 1)

                        If testval.HasValue Then

                            Dim d As Double? = testval
                            ' Back-fills the first year from the earliest year that has data,
                            ' shrinking it 3% per year of distance. For example, a value of
                            ' 1000 found two years after the first year gives 1000 × 0.97^2 =
                            ' 940.9.
                            Dim gr As Double = 0.97 ^ (histyrs(yrs - 1) - cntx.FirstYear)

                            d = d * gr

                            currgdp = CSng(d)

                            Exit For

                        End If

                    Next

                    CGDPR.Add(r, currgdp)

                Next


            Else 'all other years
                CGDPR = cntx.GetSlice("GDP" & ConstantDollarsYear.ToString, cntx.FirstYear, DefaultPolicy)
            End If

            'missing values of GDP are replaced by the larger of 1 and CPOP
            For Each reg In cntx.Regionalization.Keys

                currgdp = CGDPR(reg)

                If Not currgdp.HasValue Then
                    ' Remove followed by Add replaces the missing entry.
                    CGDPR.Remove(reg)
                    CGDPR.Add(reg, AMAX(1, CPOP(reg)))
                End If
            Next

            '#######################################################################################################

            'we now need to possibly repropogate data at year 1 with dates from later years only
            ' where we are in FUSION, but not if in HISTORIC mode..then we need data back to 1980 at year 1 at least

            Dim GDPPCP As IDictionary(Of String, Single?) = New Dictionary(Of String, Single?)
            ' The same reference region, the United States or else California, is used here
            ' and for the ratio below. One of the two keys must exist, or Item throws.
            Dim hasUSA As Boolean = cntx.Regionalization.Keys.Contains("United States of America")

            'first get US GDP per capita
            Dim prop_u As Single?

            'because of youth_exit functions
            If hasUSA Then
                prop_u = CGDPR.Item("United States of America") / CPOP.Item("United States of America")
            Else
                'we take CA
                prop_u = CGDPR.Item("California") / CPOP.Item("California")
            End If

            '1st get GDP/mer at current price levels
            Dim histgdpyrs As Short() = Nothing
            Dim dtegdp As IDictionary(Of String, Single?()) = Nothing

            ' Only outside historic mode is the full GDP table regionalized and written to
            ' SeriesRegGDP2011. Clear runs first so earlier rows do not remain.
            If cntx.HistoricMode = False Then

                histgdpyrs = (From y In cntx.GetYears("GDP" & ConstantDollarsYear.ToString) Select y).OrderBy(Function(y) y).ToArray
                dtegdp = cntx.GetDice("GDP" & ConstantDollarsYear.ToString, histgdpyrs)

                Using m As IFs2Context = New IFs2Context
                    m.Clear(GetType(SeriesRegGDP2011))
                    RegionalizeFullTableSUM(dtegdp, histgdpyrs, cntx, m.SeriesRegGDP2011)
                    m.Flush()
                End Using

            End If

            '###################################################################################################################


            ' now we have to possibly reformulate GDPPCP at year 1 to be sum of prior years of total GDP if those are distributed over
            ' multiple years...not if replacement data are involved (replacement data at yr <= 10 truncate the historic slice)
            ' i.e. need to apply a factor to GDPPCP to reflect prior years

            'start with data in 1980$, then move to year 1 $...worry about PPP later....so need GDPPCPADJ

            Dim GDPPCP2005PPP As IDictionary(Of String, Single?) = New Dictionary(Of String, Single?)

            If cntx.HistoricMode = True Then

                Dim histyrs0 As Short() = (From y In cntx.GetYears("GDPPCP" & ConstantDollarsYear.ToString) Select y).OrderBy(Function(y) y).ToArray
                Dim dte As IDictionary(Of String, Single?()) = cntx.GetDice("GDPPCP" & ConstantDollarsYear.ToString, histyrs0)

                Dim histyrs1 As Short() = (From y In cntx.GetYears("SeriesGDP2005PCPPP") Select y).OrderBy(Function(y) y).ToArray
                Dim dte0 As IDictionary(Of String, Single?()) = cntx.GetDice("SeriesGDP2005PCPPP", histyrs1)

                For Each r In cntx.Regionalization.Keys

                    currgdp = getClosestYrVal(dte, histyrs0, r, cntx.FirstYear, HistDist, 0) 'sum of all years unadjusted!!!
                    GDPPCP.Add(r, currgdp) 'this is GDPPCP without adjustment for PPP

                    currgdp = getClosestYrVal(dte0, histyrs1, r, cntx.FirstYear, HistDist, 0) 'these are already sums, not per yr values
                    GDPPCP2005PPP.Add(r, currgdp)

                Next

            Else
                GDPPCP = cntx.GetSlice("GDPPCP" & ConstantDollarsYear.ToString, cntx.FirstYear, DefaultPolicy)
                GDPPCP2005PPP = cntx.GetSlice("SeriesGDP2005PCPPP", cntx.FirstYear, DefaultPolicy)
            End If

            Dim GDPPCP2005 As IDictionary(Of String, Single?) = New Dictionary(Of String, Single?)



            ' GDPPCP2005 is still empty here. Each region's entry is added in the loop below
            ' before either estimator is invoked for that region.
            Dim gdppcp2005reg As SeriesEstimator = cntx.GetRegression("GDP/Capita Versus GDP/Capita at Purchasing Power Parity (1980)").ToEstimator({GDPPCP2005})

            Dim fnses As String = "GDP/Capita Versus GDP/Capita at Purchasing Power Parity (" + cntx.FirstYear.ToString + ") Power Function"
            fnses = getFunctionNameYrOrMstRct(fnses, cntx.FirstYear, cntx)
            Dim gdppcp2005reg_pwr_function As SeriesEstimator = Nothing

            gdppcp2005reg_pwr_function = cntx.GetRegression(fnses).ToEstimator({GDPPCP2005})

            'we need gdppcp2005 at year1, but also we need to detect whether or not BBB is so low that GDPPCP is too low now
            'See USA  which hits very low value - need to reconsider how to prevent convergences, etc.
            Dim tst As Single?

            For Each r In cntx.Regionalization.Keys

                ' A population of zero yields an infinite or NaN value rather than an
                ' exception. A missing value on either side gives Nothing.
                GDPPCP2005.Add(r, CGDPR.Item(r) / CPOP.Item(r))

                'CGDPPC does not incorporate initial ppp calibration
                ' We will initially just algebraically convert it to a value per 1000
                ' CGDPPCP is the total GDP PPP in 1980 (prior to PPP calibration), again just initially
                '    -- its initialization will incorporate prior to PPP Calibration

                If cntx.HistoricMode = True Then

                    '############ CGDPPCP ############
                    'Now do regression stuff: go through the data processing to get replacement data
                    currgdp = GDPPCP.Item(r)

                    'project the replacement data We can do this because cntx is a historic context
                    ' and any data values that change must finally be propagated in getFORECAST
                    If Not currgdp.HasValue OrElse currgdp < 0.001 Then
                        'gdppcp_2005_reg deals with replacement data....for historic data, it just returns the stored data point. 
                        GDPPCP(r) = gdppcp2005reg.Invoke(r)


                    Else
                        ' Values below 0.001 count as missing above. Kept values are expressed
                        ' per 1000.
                        GDPPCP(r) = currgdp / 1000
                    End If

                    '############ GDPPCP2005PPP ############
                    currgdp = GDPPCP2005PPP.Item(r)

                    If Not currgdp.HasValue OrElse currgdp < 0.001 Then
                        'gdppcp_2005_reg deals with replacement data....for historic data, it just returns the stored data point. 
                        GDPPCP2005PPP(r) = gdppcp2005reg.Invoke(r)
                    Else
                        GDPPCP2005PPP(r) = currgdp / 1000
                    End If
                Else 'not first year
                    'just divide by 1000, too...All we need is hist data corrected for replacement changes
                    'because GDPPCP and GDPPCP2005PPP are temporary variables here
                    'no propagation will take place historically given current propagation logicwe do the regression if we get a replacement change
                    'GDPPCP and GDPPCP2005PPP get their historic/replacement data replaced in this section as well

                    currgdp = GDPPCP.Item(r)
                    tst = GDPPCP2005PPP.Item(r)

                    ' Without a usable GDPPCP, the fallback order is the PPP value, then the
                    ' power-function regression.
                    If Not currgdp.HasValue OrElse currgdp < 0.001 Then 'year 2 might have a replacement date for GDPPCP2005PPP...
                        If Not tst.HasValue Then
                            GDPPCP(r) = gdppcp2005reg_pwr_function.Invoke(r)
                        Else
                            GDPPCP(r) = tst / 1000
                        End If
                    Else
                        GDPPCP(r) = currgdp / 1000
                    End If

                    'GDPPCP2005PPP will always have an entry at time=1 and perhaps at time = time
                    '  we must now check for replacement data in yr 2 just as we did in first year
                    'we updated it at year 1 at top of this function from already pop
                    ' This checks that out.

                    If Not tst.HasValue Then 'replacement data have replaced the original value, no need to use regression...

                        ' GDPPCP is already divided by 1000 here, so it is copied without a
                        ' second division.
                        GDPPCP2005PPP(r) = GDPPCP(r)

                    Else
                        GDPPCP2005PPP(r) = tst / 1000 'just go back to this value
                    End If


                    'gdppcp_2005_reg uses functional dependencies to make calculations that depend on GDPPCP for regions that could have replacement data for GDPPCP2005PPP
                End If
            Next

            Dim ratio As Single?

            '####################

            'get ratio of US GDPPCP measured in 1980 to FirstYear
            ' if replacement data at fyear exist, this will return 1.0, otherwise the data will be different.
            'Test scenario, regional gdp for year 3 = 10% of value year 2 , the following value could exceed 1.0
            If hasUSA Then
                ' This scales every region so the reference region's GDPPCP matches its
                ' per-capita value from total GDP. For example, prop_u 30 against GDPPCP 25
                ' gives 1.2. If either value is missing, ratio is Nothing and every GDPPCP
                ' below becomes Nothing.
                ratio = prop_u / GDPPCP.Item("United States of America")
            Else
                'we take CA
                ratio = prop_u / GDPPCP.Item("California")
            End If

            ' Ratios within 1% of one are snapped to exactly 1, so rounding noise does not
            ' rescale all regions.
            If ratio < 1.01 AndAlso ratio > 0.99 Then 'case where we have a replacement data for both us and ca
                '  preventing differences bec of possible mathematical precision issues during double manipulation
                '  however, do not want to force adjustments if data for us and ca are different
                'so we have to adjust the non-we regions that sum to ca values here, as well as us

                ratio = 1
            End If

            Dim GDPPCPADJ As IDictionary(Of String, Single?) = New Dictionary(Of String, Single?)

            For Each r In cntx.Regionalization.Keys
                GDPPCP.Item(r) = GDPPCP.Item(r) * ratio

                ' at this point we could have a very large Jump in GDPPCP2005 at year 1
                'This could result from a replacement data point for year 2.
                GDPPCPADJ.Add(r, 1.0) 'for years > 1, reset value of GDPPCPADJ

                ' If GDPPCP is more than ten times per-capita GDP, per-capita GDP is raised to
                ' a tenth of GDPPCP, and total GDP is rescaled to match. For example, GDPPCP
                ' 50, per-capita 2, CPOP 10 and CGDPR 20 give per-capita 5, GDPPCPADJ 5 × 10 /
                ' 20 = 2.5 and CGDPR 50.
                If GDPPCP.Item(r) > 10 * GDPPCP2005.Item(r) Then 'assume the replacement data was too small
                    GDPPCP2005.Item(r) = CSng(0.1 * GDPPCP.Item(r))

                    'might want to detect years w/ score > 18 and not overadjust GDP value based on losing a miltitary campaign....we do over-adjust
                    'Also if ADJGDPPC is too low wrt GDPPC2005PPP, a hyperinflationary cycle begins where GDP collapses as in Ivory Coast in 1998-9 (?).


                    GDPPCPADJ.Item(r) = GDPPCP2005.Item(r) * CPOP.Item(r) / CGDPR.Item(r)
                    ' This must stay after the GDPPCPADJ line, because that line divides by
                    ' the old CGDPR.
                    CGDPR.Item(r) = GDPPCP2005.Item(r) * CPOP.Item(r)

                End If

                ' This cannot fire for a region the branch above just adjusted, since
                ' per-capita is then 0.1 × GDPPCP. After both checks, GDPPCP is at most ten
                ' times GDPPCP2005, and GDPPCP2005 is at most twice GDPPCP.
                If GDPPCP2005.Item(r) > 2 * GDPPCP.Item(r) Then
                    'Alg: If adjusted value per capita > unadjusted 2x, the replacement data was too large

                    GDPPCP.Item(r) = CSng(0.5 * GDPPCP2005.Item(r))
                End If
            Next

            '########################################################################################################################
            'output for historical years and year 1 in start dbank store...we have defs for each year after year one.

            'common gdppcp, call this cgdppc since we want per capita...
            cntx.Store("CGDPPCP", GDPPCP)

            ' These are three bounded copies. ToDictionary builds new dictionaries, so GDPPCP
            ' itself stays unbounded.
            cntx.Store("CGDPPCPLT20", GDPPCP.ToDictionary(Function(s) s.Key, Function(s) ApplyUpperBound(s.Value, 20.0)))
            cntx.Store("CGDPPCPLT30", GDPPCP.ToDictionary(Function(s) s.Key, Function(s) ApplyUpperBound(s.Value, 30.0)))
            cntx.Store("CGDPPCPLT50", GDPPCP.ToDictionary(Function(s) s.Key, Function(s) ApplyUpperBound(s.Value, 50.0)))
            cntx.Store("CGDPPC", GDPPCP2005)
            cntx.Store("CGDPAdj", GDPPCPADJ)
            ' CGDP may differ from the input slice, because of the rescaling in the loop
            ' above.
            cntx.Store("CGDP", CGDPR)
            'store for extrapolation to later years
            cntx.Store("CGDPPCP2005", GDPPCP2005PPP)

            Return CGDPR
        End Function
    End Class

End Module
