' Projects infrastructure access and the spending tied to it, for each region: water and
' sanitation access shares and funding gaps, expected broadband access, and mobile and fixed
' broadband access with their unit costs and investment needs. The forecasts keep state arrays
' across years, where column 1 holds last year's function-plus-shift value and column 2 last
' year's final value, so each year's growth depends on the year before. computeICTBroadExp sizes
' its arrays and fixes its calibration shifts only when IY = 1, so it must run in the first year
' before any later year. Both ICT forecasts pass access times population to CalcInfraInvest,
' filling INFRAINVESTNEW and INFRAINVESTMAINT in column 13 for mobile and column 14 for broadband.
' They also run a benchmark copy (the BF arrays) that leaves out the standard-error term; when no
' such target is set, the benchmark simply copies the main investment.
Partial Public Module Infrastructure

    ''' <summary>
    ''' Moves newly funded people into category AddCateg by taking them from categories
    ''' 1..SubCategTop in proportion to each one's population. Pop_Added, Pop_Final and AccessRate
    ''' are changed in place, and the caller sees the changes. Example: Pop_Loc_Tot = 1000 with
    ''' rates 10% and 30% gives 400 people who can move. If Pop_Added = 200, category 1 loses 50 and
    ''' category 2 loses 150, leaving 5% and 15%. AccessRate for AddCateg is rewritten here only
    ''' when Pop_Added has to be capped.
    ''' </summary>
    Private Sub CalcInfraUseExtraBudgetWatSanNewTakeFromLower(ByVal R As Integer,
                                                              ByVal AddCateg As Integer, ByVal SubCategTop As Integer,
                                                              ByRef AccessRate(,,) As Single,
                                                              ByVal Pop_Connected() As Single,
                                                              ByVal Pop_Added() As Single,
                                                              ByVal Pop_Final() As Single,
                                                              ByVal Pop_Loc_Tot() As Single)

        Dim C As Integer                        'Index for urban/rural
        Dim tAffordSource As Single             'Number of ppl in AFFORDABLE access categories
        Dim tAffordSourceShr As Single          'Number of ppl in the current AFFORDABLE category

        For C = 1 To 2

            ' The pool is rebuilt for each of urban (1) and rural (2), because the shares are
            ' percentages of that area's own population.
            tAffordSource = 0
            For k = 1 To SubCategTop
                tAffordSource += AccessRate(R, k, C) / 100 * Pop_Loc_Tot(C)
            Next k

            ' No more people can be added than the lower categories hold. With 400 available and
            ' 500 requested, Pop_Added becomes 400 and the AddCateg rate is recomputed from
            ' connected plus 400.
            If Pop_Added(C) > tAffordSource Then
                Pop_Added(C) = tAffordSource
                Pop_Final(C) = Pop_Connected(C) + Pop_Added(C)
                ' Skips the update when the area has no population, to avoid dividing by zero. The
                ' Amin keeps the rate at or below 100%.
                If Pop_Loc_Tot(C) > 0 Then
                    AccessRate(R, AddCateg, C) = Commons.Amin(100, 100 * Pop_Final(C) / Pop_Loc_Tot(C))
                End If
            End If

            'Increase funded access, drop lower categories
            If tAffordSource > 0 And Pop_Loc_Tot(C) > 0 Then
                ' Each lower category gives up the share of Pop_Added that matches its share of
                ' the pool, so the removals add up exactly to Pop_Added. The guard above prevents
                ' dividing by a zero pool.
                For k = 1 To SubCategTop
                    tAffordSourceShr = AccessRate(R, k, C) / 100 * Pop_Loc_Tot(C)
                    Dim tPopTakenFromSource As Single = Pop_Added(C) * tAffordSourceShr / tAffordSource
                    ' The result is clamped to 0..100 so that rounding cannot push a category
                    ' negative or above full coverage.
                    AccessRate(R, k, C) = Commons.AMAX(0, Commons.Amin(100, 100 * (tAffordSourceShr - tPopTakenFromSource) / (Pop_Loc_Tot(C))))

                Next k
            End If

        Next C
    End Sub


    ''' <summary>
    ''' Costs the upgrade of last year's access into categories 4 and 5, per person and then per
    ''' area, summing urban and rural. For k = 4, the base is the sum of Prev_AccessRate in
    ''' categories 1..3; for k = 5, the base is category 4. The unit cost blends the lower and
    ''' higher costs as percentages of GDPPC. Example: lower 2, higher 5, shrlow 0.4, GDPPC 10 gives
    ''' 0.08 + 0.3 = 0.38 per person. At 60% access that is 0.228, which is then multiplied by the
    ''' area population. Funding_Gap is filled in place.
    ''' </summary>
    Private Sub CalcInfraFundingGapWatsanNew(ByVal R As Integer, ByVal Fund_Cat_Basic As Integer, ByVal Fund_Cat_SafelyManaged As Integer,
                                             ByVal Funding_Gap(,,) As Single, ByVal Prev_AccessRate(,,) As Single,
                                             ByVal UnitCost_Lower(,,) As Single, ByVal UnitCost_Higher(,,) As Single,
                                             ByVal shrlowrcost As Single(,,))
        Dim C As Integer
        Dim k As Integer
        Dim AccessRate As Single
        Dim shrlow As Single

        ' These sums run across both areas, so they are set to zero once, outside the area loop.
        Dim fundextra As Single = 0
        Dim fundextraback As Single = 0

        'Loop over urban/rural
        For C = 1 To 2
            'Loop over access categories
            'Need to do basic/basic safely managed first so shares in higher categories don't get double counted
            For k = 4 To 5
                ' Set to NaN as a marker. Because k is only ever 4 or 5, one of the branches below
                ' always overwrites it.
                AccessRate = System.Single.NaN

                If k = 4 Then
                    'Find share of pop with SM access
                    AccessRate = 0.0
                    ' Adds up the shares of categories 1..3 from last year, which is the
                    ' population that can still move up into category 4.
                    For k1 = 1 To k - 1
                        AccessRate += Prev_AccessRate(R, k1, C)
                    Next k1
                ElseIf k = 5 Then
                    AccessRate = Prev_AccessRate(R, k - 1, C)
                End If
                shrlow = shrlowrcost(R, k, C)
                ' When the higher cost is zero, all of the cost is taken at the lower rate. The
                ' next check runs after this one and wins when the lower cost is zero, sending all
                ' of the cost to the higher rate.
                If UnitCost_Higher(R, k, C) = 0 Then shrlow = 1
                If UnitCost_Lower(R, k, C) = 0 Then shrlow = 0
                Funding_Gap(R, k, C) = UnitCost_Lower(R, k, C) * DeclareVars.GDPPC(R) / 100 * shrlow
                Funding_Gap(R, k, C) += UnitCost_Higher(R, k, C) * DeclareVars.GDPPC(R) / 100 * (1 - shrlow)
                Funding_Gap(R, k, C) = Funding_Gap(R, k, C) * AccessRate / 100
                ' Rural population is total minus urban, so urban plus rural always equals
                ' sPOPTotal.
                If C = 2 Then
                    'rural
                    Funding_Gap(R, k, C) *= (Population.sPOPTotal(R) - Population.SPOPURBAN(R))
                End If
                If C = 1 Then
                    'Urban
                    Funding_Gap(R, k, C) *= Population.SPOPURBAN(R)
                End If
                ' Category 4 costs are stored under Fund_Cat_Basic and category 5 costs under
                ' Fund_Cat_SafelyManaged.
                If k = 4 Then
                    fundextra += Funding_Gap(R, k, C)
                End If
                If k = 5 Then
                    fundextraback += Funding_Gap(R, k, C)
                End If

            Next k
        Next C
        ExtraFundAllocated(R, Fund_Cat_Basic) = fundextra
        ExtraFundAllocated(R, Fund_Cat_SafelyManaged) = fundextraback

    End Sub

    ''' <summary>
    ''' Computes expected broadband access for each region from a function of GDP per capita,
    ''' regulatory quality and ICT spending. In the first year it calibrates shifts to the observed
    ''' data. In later years it grows the value from last year's state with the same S-curve rate,
    ''' growth-ratio smoothing and caps used in the main forecasts. SICTBroadExp keeps last year's
    ''' function value in column 1 and last year's final value in column 2.
    ''' </summary>
    Private Sub computeICTBroadExp(ByVal context As IFs.Data.IForecastContext)

        Dim ICTBroadDiff As Single
        Dim ICTBroadDevRate As Single
        Dim ictbroadtgtval As Single
        Dim tICTBroadExp As Double
        Dim ictddefval As Single
        Dim r As Integer

        ' Sizing happens only in the first year. Any later year relies on these arrays and their
        ' shifts already existing.
        If IY = 1 Then
            ReDim SICTBroadExp(NR, 2)
            ReDim ICTBroadExpShift(NR)
            ReDim ICTSpendExpShift(NR)
            ReDim ICTBroadExp(NR)
            ReDim ICTBroadGRExp(NR)
        End If

        For r = 1 To NR
            TbName = "GDP/Capita (PPP 2000) Versus ICT Expenditures % GDP (2005) Linear"
            ' XYTABL fills ictddefval with the table's ICT spending for this GDP per capita. That
            ' value is used only to build tICTSpend before AnalFunc overwrites the variable below.
            Commons.XYTABL(TbName, DeclareVars.GDPPCP(r), ictddefval, context)

            'Try incorporating ICT spending in this too
            Dim tICTSpend As Single
            ' In the first year, the gap between observed spending and the table is stored. Later
            ' years add that gap to the table value, keeping spending inside 0..100.
            If IY = 1 Then
                ICTSpendExpShift(r) = DeclareVars.ICTSPEND(r) - ictddefval
                tICTSpend = DeclareVars.ICTSPEND(r)
                ICTBroadGRExp(r) = ICTBroadGR(r)
            Else
                tICTSpend = ictddefval + ICTSpendExpShift(r)
                tICTSpend = Commons.AMAX(Commons.Amin(tICTSpend, 100), 0)
            End If

            Commons.AnalFunc("ICT Broadband Access % of Population", {DeclareVars.GDPPCP(r), SocioPol.GOVREGQUALExp(r), tICTSpend}, ictddefval, {"GDPPCP", "GOVREGQUAL", "ICTSPEND"}, context)
            ' This is the raw function value. In the first year it is replaced by the data, and in
            ' later years by the grown value below.
            ICTBroadExp(r) = ictddefval

            If IY > 1 Then
                ' The calibration shift is passed through ConvergeOverTime toward 0 with parameter
                ' 100. The gap from last year's function value then becomes the extra push on
                ' growth.
                tICTBroadExp = ictddefval + Commons.ConvergeOverTime(ICTBroadExpShift(r), 0, 100)
                ICTBroadDiff = tICTBroadExp - SICTBroadExp(r, 1)

                ' Halves both the low and the high development rates used by the piecewise curve
                ' below.
                Dim frac As Single = 1 / 2

                ' The rate rises linearly from low*frac at 0 to high*frac at the inflection point,
                ' then falls back to low*frac at 100. Example: low 1, high 5, inflection 25, state
                ' 10 gives (2.5 - 0.5) * 10 / 25 + 0.5 = 1.3.
                If SICTBroadExp(r, 2) < ictbroadtecinflection Then
                    'Followed with approximate s-curve
                    ICTBroadDevRate = (ictbroadtechighrt(r) * frac - ictbroadteclowrt * frac) * SICTBroadExp(r, 2) / ictbroadtecinflection + ictbroadteclowrt * frac
                Else
                    'In 50-100% of capacity
                    ICTBroadDevRate = (ictbroadteclowrt * frac - ictbroadtechighrt(r) * frac) * (SICTBroadExp(r, 2) - ictbroadtecinflection) / ((100 - ictbroadtecinflection)) + ictbroadtechighrt(r) * frac
                End If

                Dim ICTBroadGrowth As Single

                ' With no stored growth ratio, growth is the development rate plus the gap.
                ' Because the update below skips Nothing, a region that starts with Nothing keeps
                ' using this path every year.
                If ICTBroadGRExp(r) Is Nothing Then
                    ICTBroadGrowth = ICTBroadDevRate + ICTBroadDiff
                Else
                    ictbroadtgtval = SICTBroadExp(r, 2)
                    ICTBroadGrowth = Commons.ConvergeOverTime((ictbroadtgtval * (1 - 1 / (1 + ICTBroadGRExp(r)))).Value, ICTBroadDevRate + ICTBroadDiff, 10)
                    ' Turns this year's growth into a ratio of current access, with a floor of
                    ' 0.01 to avoid dividing by zero. It then moves it from last year's ratio with
                    ' ConvergeOverTime (parameter 25) and multiplies it back by current access.
                    Dim ICTBroadGRRatio As Single = (ICTBroadDevRate + ICTBroadDiff) / Commons.AMAX(0.01, SICTBroadExp(r, 2))
                    Dim ICTBroadGrowthRatio As Single = Commons.ConvergeOverTime(ICTBroadGRExp(r).Value, ICTBroadGRRatio, 25)
                    ICTBroadGrowth = ICTBroadGrowthRatio * SICTBroadExp(r, 2)
                End If

                ' Growth may cover at most a quarter of the distance left to 100. For example, at
                ' 60% growth is capped at 10 points.
                ICTBroadExp(r) = SICTBroadExp(r, 2) + Commons.Amin(ICTBroadGrowth, (100 - SICTBroadExp(r, 2)) / 4)

                ' Access never falls below last year's final value and never goes above 100.
                ICTBroadExp(r) = Commons.Amin(Commons.AMAX(ICTBroadExp(r), SICTBroadExp(r, 2)), 100)

                If ICTBroadGRExp(r) Is Nothing Then
                ElseIf SICTBroadExp(r, 2) <> 0 Then
                    ' The stored ratio is capped at 1.5. It is not updated when last year's access
                    ' was zero, which avoids dividing by zero.
                    ICTBroadGRExp(r) = Commons.Amin(1.5F, (ICTBroadExp(r) / SICTBroadExp(r, 2) - 1))
                End If

            Else
                ' First-year calibration: the shift is observed broadband minus the function
                ' value, and the output is set to the observed value.
                ICTBroadExpShift(r) = DeclareVars.ICTBROAD(r) - ICTBroadExp(r)
                tICTBroadExp = DeclareVars.ICTBROAD(r)
                ICTBroadExp(r) = tICTBroadExp
            End If

            ' Both state columns must be written after the forecast, since next year reads them as
            ' last year's values.
            SICTBroadExp(r, 1) = tICTBroadExp
            SICTBroadExp(r, 2) = ICTBroadExp(r)

        Next r
    End Sub

    ''' <summary>
    ''' Forecasts mobile access for each region and its investment needs. The value comes from a
    ''' function of GDP per capita and regulatory quality, plus a shift and an optional
    ''' standard-error term. It is then grown from last year's state by an S-curve development rate,
    ''' capped, and pulled back toward ictmobilsaturation. The benchmark arrays repeat the same
    ''' steps without the standard-error term.
    ''' </summary>
    Private Sub ICTMobilForecast(ByVal SGOVREGQUAL() As Single,
                                 ByVal sGDPPCP() As Single,
                                 ByVal sPOPTotal() As Single,
                                 ByRef SMobil(,) As Single,
                                 ByRef ICTMobilGR() As Single?,
                                 ByRef ICTMobilBF() As Single,
                                 ByRef sICTMobilBF() As Single,
                                 ByRef sMobilBF(,) As Single,
                                 ByRef ICTMobilGRBF() As Single?,
                                 ByRef INFRAINVESTNEWBF(,) As Single,
                                 ByRef INFRAINVESTMAINTBF(,) As Single,
                                 ByVal DeppcntMobile As Double,
                                 ByVal SICTMobil() As Single,
                                 ByVal context As IFs.Data.IForecastContext)

        Dim iICTMobile As Single                    'Value from TABL functions, combined for multiple ICT categories e.g. a relationship graphed and a time-series
        Dim ICTMobileDiff As Single                 'Difference between value of function and what actually happened last year
        Dim ICTMobileDevRate As Single              'Growth rate of ICT access to achieve the value of the function
        Dim ICTMobileGrowth As Single
        Dim ICTMobileGRRatio As Single              'State-dependent growth rate
        Dim ICTMobileGrowthRatio As Single          'State-dependent convergence of growth rate
        Dim seICTMobile As Single
        Dim tICTMobilDevRate As Single

        ' In historic runs starting before 1990, every mobile output and investment, including the
        ' benchmark ones, is set to zero. Setting the growth ratios to 0 rather than Nothing means
        ' later years take the ratio path.
        If context.HistoricMode AndAlso context.FirstYearHistory < 1990 Then
            For R = 1 To NR
                ICTMOBIL(R) = 0
                ICTMobilGR(R) = 0
                ICTMOBILCOST(R) = 0
                INFRAINVESTNEW(R, 13) = 0
                INFRAINVESTMAINT(R, 13) = 0
                ICTMobilBF(R) = 0
                ICTMobilGRBF(R) = 0
                INFRAINVESTNEWBF(R, 13) = 0
                INFRAINVESTMAINTBF(R, 13) = 0
            Next R

        Else

            ' These working values are set to zero once and reused for each region.
            iICTMobile = 0
            ICTMobileDiff = 0
            ICTMobileDevRate = 0
            ICTMobileGrowth = 0
            ICTMobileGRRatio = 0
            ICTMobileGrowthRatio = 0
            seICTMobile = 0
            tICTMobilDevRate = 0

            For R = 1 To NR

                Commons.AnalFuncSE("ICT Mobile Access % of Population Rev 2010", {DeclareVars.GDPPCP(R), SGOVREGQUAL(R)}, iICTMobile, seICTMobile, {"GDP2005PCPPP(MOSTRECENT)/ 1000 (Log)", "GovernanceRegQual(MOSTRECENT)+ 2.5 (Linear)"},
            context)
                Dim MOBILShiftValue As Single = 0
                ' A positive shift is applied in full. A zero or negative shift is passed through
                ' ConvergeOverTime toward 0 with parameter 100.
                If MOBILshift(R) > 0 Then
                    MOBILShiftValue = MOBILshift(R)
                Else
                    MOBILShiftValue = ConvergeOverTime(MOBILshift(R), 0, 100)
                End If

                ' A zero ictmobilsetar turns off the standard-error adjustment. Otherwise
                ' StdErrorAdditiveShift works it out from the standard error, the target and the
                ' target year.
                If (DeclareVars.ictmobilsetar = 0) Then
                    tICTMobilDevRate = 0
                Else
                    tICTMobilDevRate = Commons.StdErrorAdditiveShift(seICTMobile, iICTMobile,
                                   MOBILShiftValue, MOBILshift(R), DeclareVars.ictmobilsetar, CInt(Commons.FirstYear + DeclareVars.ictmobilseyrtar), CShort(Commons.FirstYear + Commons.IY) - 1, Commons.FirstYear, -9999.0F)
                End If

                ICTMOBIL(R) = iICTMobile + MOBILShiftValue + tICTMobilDevRate

                'Calculates difference between last year's value and function value (after converge if any)
                If iICTMobile > SMobil(R, 2) Then
                    ' When the function is above last year's final access, the gap is scaled by
                    ' final access divided by the function value. For example, a function of 80
                    ' and final access of 40 halves the gap.
                    ICTMobileDiff = (ICTMOBIL(R) - SMobil(R, 1)) * SMobil(R, 2) / Math.Abs(iICTMobile)
                Else
                    ICTMobileDiff = ICTMOBIL(R) - SMobil(R, 1)
                End If

                'Calculate the capacity (technical) rate
                If SMobil(R, 2) < DeclareVars.ictmobiltecinflection Then
                    'Followed with approximate s-curve
                    ICTMobileDevRate = (ictmobiltechighrt(R) - ictmobilteclowrt) * SMobil(R, 2) / ictmobiltecinflection + ictmobilteclowrt
                Else
                    'In 50-100% of capacity
                    ICTMobileDevRate = (ictmobilteclowrt - ictmobiltechighrt(R)) * (SMobil(R, 2) - ictmobiltecinflection) / ((ictmobilsaturation + 10 - ictmobiltecinflection)) + ictmobiltechighrt(R)
                End If

                ' The function-plus-shift value is saved now, before growth replaces ICTMOBIL, so
                ' that next year's gap is measured against it.
                SMobil(R, 1) = ICTMOBIL(R)

                'Calculate growth rate
                If ICTMobilGR(R) Is Nothing Then
                    ICTMobileGrowth = ICTMobileDevRate + ICTMobileDiff 'Growth is what happened the past year plus the development rate
                Else
                    ' The ratio uses a floor of 0.01 on current access so that zero access cannot
                    ' cause division by zero.
                    ICTMobileGRRatio = (ICTMobileDevRate + ICTMobileDiff) / Commons.AMAX(0.01, SMobil(R, 2)) 'change as % of current state
                    ICTMobileGrowthRatio = ConvergeOverTime(ICTMobilGR(R).Value, ICTMobileGRRatio, 25) 'gradually converge to growth rate underlying ICT modeling
                    ICTMobileGrowth = ICTMobileGrowthRatio * SMobil(R, 2) 'new growth as function 
                End If

                ' Growth may cover at most a fifth of the distance left to saturation + 10.
                ICTMOBIL(R) = SMobil(R, 2) + Commons.Amin(ICTMobileGrowth, (ictmobilsaturation + 10 - SMobil(R, 2)) / 5)

                ' Only after year 5 is a value above saturation pulled back. The ConvergeOverTime
                ' parameter drops from 200 to 150 to 96 as IY passes 10 and 15.
                If ICTMOBIL(R) > ictmobilsaturation And IY > 5 Then
                    If IY > 15 Then
                        ICTMOBIL(R) = ConvergeOverTime(ICTMOBIL(R), ictmobilsaturation, 96)
                    ElseIf IY > 10 Then
                        ICTMOBIL(R) = ConvergeOverTime(ICTMOBIL(R), ictmobilsaturation, 150)
                    Else
                        ICTMOBIL(R) = ConvergeOverTime(ICTMOBIL(R), ictmobilsaturation, 200)
                    End If
                End If

                If SMobil(R, 2) <> 0 Then ICTMobilGR(R) = Commons.Amin(1.5, (ICTMOBIL(R) / SMobil(R, 2) - 1))

                ' Final state is stored before the historical floor is applied, so the floor
                ' affects the reported value but not next year's growth base.
                SMobil(R, 2) = ICTMOBIL(R)
                'send to historical value if that is higher
                ICTMOBIL(R) = Commons.AMAX(ICTMOBIL(R), SICTMobil(R))

                'Access cost
                CalcInfraUnitCost(R, 10, 5, DeclareVars.ictmobilcostupper, ictmobilcostlower, sGDPPCP(R), DeclareVars.ICTMOBILCOST(R), False)

                'Multiplier on ICT mobile costs
                DeclareVars.ICTMOBILCOST(R) = DeclareVars.ICTMOBILCOST(R) * DeclareVars.ictmobilcostm(R)

                'Calc infrastructure investment needs
                CalcInfraInvest(CDbl(ICTMOBIL(R)) * DeclareVars.POP(R) * 10, CDbl(SICTMobil(R)) * sPOPTotal(R) * 10,
                DeppcntMobile, DeclareVars.ICTMOBILCOST(R), DeclareVars.INFRAINVESTNEW(R, 13), DeclareVars.INFRAINVESTMAINT(R, 13))

                'Infra need for benchmarking
                If DeclareVars.ictmobilsetar > 0 Then

                    ' The benchmark path uses its own state arrays (sMobilBF, ICTMobilGRBF) but
                    ' shares the function value, the shift and this year's unit cost from the main
                    ' path.
                    sICTMobilBF(R) = ICTMobilBF(R)
                    ICTMobilBF(R) = iICTMobile + MOBILShiftValue

                    If iICTMobile > sMobilBF(R, 2) Then
                        ICTMobileDiff = (ICTMobilBF(R) - sMobilBF(R, 1)) * sMobilBF(R, 2) / Math.Abs(iICTMobile)
                    Else
                        ICTMobileDiff = ICTMobilBF(R) - sMobilBF(R, 1)
                    End If

                    'Calculate the capacity (technical) rate
                    If sMobilBF(R, 2) < DeclareVars.ictmobiltecinflection Then
                        'Followed with approximate s-curve
                        ICTMobileDevRate = (ictmobiltechighrt(R) - ictmobilteclowrt) * sMobilBF(R, 2) / ictmobiltecinflection + ictmobilteclowrt
                    Else
                        'In 50-100% of capacity
                        ICTMobileDevRate = (ictmobilteclowrt - ictmobiltechighrt(R)) * (sMobilBF(R, 2) - ictmobiltecinflection) / ((ictmobilsaturation + 10 - ictmobiltecinflection)) + ictmobiltechighrt(R)
                    End If

                    sMobilBF(R, 1) = ICTMobilBF(R)

                    If ICTMobilGRBF(R) Is Nothing Then
                        ICTMobileGrowth = ICTMobileDevRate + ICTMobileDiff
                    Else
                        ICTMobileGRRatio = (ICTMobileDevRate + ICTMobileDiff) / Commons.AMAX(0.01, sMobilBF(R, 2)) 'change as % of current state
                        ICTMobileGrowthRatio = ConvergeOverTime(ICTMobilGRBF(R).Value, ICTMobileGRRatio, 25) 'gradually converge to growth rate underlying ICT modeling
                        ICTMobileGrowth = ICTMobileGrowthRatio * sMobilBF(R, 2) 'new growth as function 
                    End If

                    ICTMobilBF(R) = sMobilBF(R, 2) + Commons.Amin(ICTMobileGrowth, (ictmobilsaturation + 10 - sMobilBF(R, 2)) / 5)

                    If ICTMobilBF(R) > ictmobilsaturation And IY > 5 Then
                        If IY > 15 Then
                            ICTMobilBF(R) = ConvergeOverTime(ICTMobilBF(R), ictmobilsaturation, 96)
                        ElseIf IY > 10 Then
                            ICTMobilBF(R) = ConvergeOverTime(ICTMobilBF(R), ictmobilsaturation, 150)
                        Else
                            ICTMobilBF(R) = ConvergeOverTime(ICTMobilBF(R), ictmobilsaturation, 200)
                        End If
                    End If

                    If sMobilBF(R, 2) <> 0 Then ICTMobilGRBF(R) = Commons.Amin(1.5, (ICTMobilBF(R) / sMobilBF(R, 2) - 1))

                    sMobilBF(R, 2) = ICTMobilBF(R)

                    ' The benchmark investment uses the same previous-year access (SICTMobil) and
                    ' depreciation as the main path, so only the current access differs.
                    CalcInfraInvest(CDbl(ICTMobilBF(R)) * DeclareVars.POP(R) * 10, CDbl(SICTMobil(R)) * sPOPTotal(R) * 10,
                        DeppcntMobile, DeclareVars.ICTMOBILCOST(R), INFRAINVESTNEWBF(R, 13), INFRAINVESTMAINTBF(R, 13))
                Else
                    ' With no standard-error target, the benchmark investment equals the main
                    ' investment.
                    INFRAINVESTNEWBF(R, 13) = DeclareVars.INFRAINVESTNEW(R, 13)
                    INFRAINVESTMAINTBF(R, 13) = DeclareVars.INFRAINVESTMAINT(R, 13)
                End If
            Next R
        End If
    End Sub

    ''' <summary>
    ''' Forecasts fixed broadband access for each region, capped at 50, and the investment it needs.
    ''' The growth gap is scaled by how urban the region is. The result can be raised by a telecom
    ''' term, by a linear target path and by carry-up from the previous value, and is scaled by
    ''' ictbroadm. The benchmark arrays rerun the same steps without the standard-error term
    ''' whenever a target year or a standard-error target is set.
    ''' </summary>
    Private Sub ICTFixedBBForecast(ByRef SGOVREGQUAL() As Single, ByRef sGDPPCP() As Single, ByRef sPOPTotal() As Single, ByRef SBroad(,) As Single,
                                ByRef ICTBroadGR() As Single?, ByRef ICTBroadBF() As Single, ByRef sICTBroadBF() As Single, ByRef sBroadBF(,) As Single, ByRef ICTBroadGRBF() As Single?,
                                ByRef INFRAINVESTNEWBF(,) As Single, ByRef INFRAINVESTMAINTBF(,) As Single, ByVal DeppcntBroad As Double, ByRef SICTBroad() As Single,
                                ByRef SSINFRATELE() As Double, ByRef SINFRATELE() As Double, ByRef iICTBroad() As Single,
                                ByRef ictbroadtrgtyr() As Single, ByRef ictbroadtrgtval() As Single, ByVal context As IFs.Data.IForecastContext)

        'ICT Projection Variables
        Dim iICTBroadValue As Single               'Value from TABL functions, combined for multiple ICT categories e.g. a relationship graphed and a time-series
        Dim ICTBroadDiff As Single                 'Difference between value of function and what actually happened last year
        Dim ICTBroadDevRate As Single              'Growth rate of ICT access to achieve the value of the function
        Dim ICTBroadRateInflection As Single
        Dim ICTBroadGrowth As Single
        Dim ICTBroadRatio As Single                'Future state-dependent value of access
        Dim ICTBroadGRRatio As Single              'State-dependent growth rate
        Dim AddBroadInfraError As Single
        Dim frac As Single
        Dim tICTBroadDevRate As Single
        Dim icticttgtval As Single

        ' In historic runs starting before 1990, all broadband outputs, growth ratios and
        ' investment in column 14 are set to zero.
        If context.HistoricMode AndAlso context.FirstYearHistory < 1990 Then
            For R = 1 To NR
                ICTBROAD(R) = 0
                ICTBroadGR(R) = 0
                ICTBROADCOST(R) = 0
                INFRAINVESTNEW(R, 14) = 0
                INFRAINVESTMAINT(R, 14) = 0
                ICTBroadBF(R) = 0
                ICTBroadGRBF(R) = 0
                INFRAINVESTNEWBF(R, 14) = 0
                INFRAINVESTMAINTBF(R, 14) = 0
            Next R
        Else

            iICTBroadValue = 0
            ICTBroadDiff = 0
            ICTBroadDevRate = 0
            ICTBroadRateInflection = 0
            ICTBroadGrowth = 0
            ICTBroadRatio = 0
            ICTBroadGRRatio = 0
            AddBroadInfraError = 0
            frac = 0
            tICTBroadDevRate = 0
            icticttgtval = 0
            For R = 1 To NR

                ' Records the step and region name in sErrorSub before the function calls,
                ' labeling any failure with this region.
                Dim tRegName = context.GetDimension(1).Buckets(R)
                sErrorSub = "ICTFixedBBForecast1-" + tRegName

                Commons.AnalFuncSE("ICT Broadband Access % of Population Rev 2010", {DeclareVars.GDPPCP(R), SGOVREGQUAL(R)}, iICTBroadValue, AddBroadInfraError, {"GDP2005PCPPP(MOSTRECENT)/ 1000 (Log)", "GovernanceRegQual(MOSTRECENT)+ 2.5 (Linear)"},
                                  context)

                ' Unlike the mobile path, the shift is always passed through ConvergeOverTime
                ' toward 0, whatever its sign.
                Dim BROADshiftTemp As Single = ConvergeOverTime(BROADshift(R), 0, 100)

                If (DeclareVars.ictbroadsetar(R) = 0) Then
                    tICTBroadDevRate = 0
                Else
                    tICTBroadDevRate = Commons.StdErrorAdditiveShift(AddBroadInfraError, iICTBroadValue,
                 BROADshiftTemp, BROADshift(R), DeclareVars.ictbroadsetar(R), CInt(Commons.FirstYear + DeclareVars.ictbroadseyrtar(R)), CShort(Commons.FirstYear + Commons.IY) - 1, Commons.FirstYear, -9999.0F)

                End If

                ICTBROAD(R) = iICTBroadValue + BROADshiftTemp + tICTBroadDevRate

                ICTBroadDiff = ICTBROAD(R) - SBroad(R, 1)

                ' Scales the gap between ictbroadurimpmin (no urban population) and
                ' ictbroadurimpmax (all urban). Example: min 0.5, max 1.5, urban share 0.6 gives
                ' 1.1. A max below min leaves the factor at min.
                Dim urbmp = ictbroadurimpmin + Commons.AMAX(0, ictbroadurimpmax - ictbroadurimpmin) * Population.SPOPURBAN(R) / sPOPTotal(R)
                ICTBroadDiff = ICTBroadDiff * urbmp

                ' Sets the access ceiling to 50 and the inflection to 25. ictbroadtecinflection is
                ' module-level, so this also changes the value computeICTBroadExp reads.
                ICTBroadRateInflection = 50
                ictbroadtecinflection = ICTBroadRateInflection / 2

                frac = 1 / 2

                ' The rate rises from low*frac at 0 to high*frac at 25, then falls back to
                ' low*frac at 50.
                If SBroad(R, 2) < ictbroadtecinflection Then
                    'Followed with approximate s-curve
                    ICTBroadDevRate = (ictbroadtechighrt(R) * frac - ictbroadteclowrt * frac) * SBroad(R, 2) / ictbroadtecinflection + ictbroadteclowrt * frac
                Else
                    'In 50-100% of capacity
                    ICTBroadDevRate = (ictbroadteclowrt * frac - ictbroadtechighrt(R) * frac) * (SBroad(R, 2) - ictbroadtecinflection) / ((ICTBroadRateInflection - ictbroadtecinflection)) + ictbroadtechighrt(R) * frac
                End If

                SBroad(R, 1) = ICTBROAD(R)

                If ICTBroadGR(R) Is Nothing Then
                    ICTBroadGrowth = ICTBroadDevRate + ICTBroadDiff
                Else
                    ' Unlike mobile, the converged value is used directly as the growth in points,
                    ' not as a ratio times current access.
                    ICTBroadRatio = ICTBroadDevRate + ICTBroadDiff    'Add capacity development rate to recent diff with target
                    ICTBroadGRRatio = ConvergeOverTime(ICTBroadGR(R).Value, ICTBroadRatio, 15) 'gradually converge to growth rate underlying ICT modeling
                    ICTBroadGrowth = ICTBroadGRRatio
                End If

                ' Growth is capped at a quarter of the distance left to 50. Access cannot fall
                ' below last year's final value and cannot exceed 50.
                ICTBROAD(R) = SBroad(R, 2) + Commons.Amin(ICTBroadGrowth, (ICTBroadRateInflection - SBroad(R, 2)) / 4)
                ICTBROAD(R) = Commons.Amin(Commons.AMAX(ICTBROAD(R), SBroad(R, 2)), ICTBroadRateInflection)

                ' The state is saved before the telecom, target, multiplier and carry-up steps, so
                ' those do not build up in the growth base.
                SBroad(R, 2) = ICTBROAD(R)

                ' Adds ictbroadfromtelem times any positive SSINFRATELE minus SINFRATELE. The
                ' result is kept between 0.0001 and 50.
                ICTBROAD(R) = Commons.Amin(ICTBroadRateInflection, Commons.AMAX(0.0001, ICTBROAD(R) + ictbroadfromtelem * Commons.AMAX(0, SSINFRATELE(R) - SINFRATELE(R))))

                If ictbroadtrgtyr(R) > 0 Then
                    ' Target floor follows a straight line from iICTBroad to ictbroadtrgtval over
                    ' ictbroadtrgtyr years. Example: from 10 to 40 over 20 years at IY = 11 gives
                    ' 10 + 10 * 30 / 20 = 25. Elapsed years are capped at the target span, and the
                    ' value is capped at 50.
                    icticttgtval = Commons.Amin(ICTBroadRateInflection, iICTBroad(R) + Commons.Amin(ictbroadtrgtyr(R), IY - 1) * (ictbroadtrgtval(R) - iICTBroad(R)) / ictbroadtrgtyr(R))
                    ICTBROAD(R) = Commons.AMAX(ICTBROAD(R), icticttgtval)
                End If

                'Apply multiplier
                ICTBROAD(R) *= DeclareVars.ictbroadm(R)

                ' SBroad(R, 3) still holds last year's post-multiplier value at this point. Any
                ' amount by which SICTBroad exceeds it is carried into this year's value.
                Dim AddUp = Commons.AMAX(0, SICTBroad(R) - SBroad(R, 3))

                SBroad(R, 3) = ICTBROAD(R)

                ICTBROAD(R) = Commons.Amin(ICTBroadRateInflection, ICTBROAD(R) + AddUp)

                ' The previous value is used as a floor only when the multiplier is not below 1,
                ' so a multiplier below 1 can lower access.
                If ictbroadm(R) >= 1 Then
                    ICTBROAD(R) = Commons.AMAX(ICTBROAD(R), SICTBroad(R))
                End If

                'Access cost
                CalcInfraUnitCost(R, 10, 5, DeclareVars.ictbroadcostupper, DeclareVars.ictbroadcostlower, sGDPPCP(R), DeclareVars.ICTBROADCOST(R), True)

                'Multiplier on ICT broadband costs
                DeclareVars.ICTBROADCOST(R) *= DeclareVars.ictbroadcostm(R)

                ' Investment uses this year's access and last year's (SICTBroad) times population,
                ' with the broadband unit cost just computed.
                CalcInfraInvest(CDbl(ICTBROAD(R)) * DeclareVars.POP(R) * 10, CDbl(SICTBroad(R)) * sPOPTotal(R) * 10,
                        DeppcntBroad, DeclareVars.ICTBROADCOST(R), DeclareVars.INFRAINVESTNEW(R, 14), DeclareVars.INFRAINVESTMAINT(R, 14))

                If ictbroadtrgtyr(R) > 0 OrElse DeclareVars.ictbroadsetar(R) > 0 Then

                    'Infra need for benchmarking
                    sICTBroadBF(R) = ICTBroadBF(R)
                    ' Benchmark access reuses this region's function value, converged shift and
                    ' urban factor, but not the standard-error term or the target, multiplier and
                    ' carry-up steps.
                    ICTBroadBF(R) = iICTBroadValue + BROADshiftTemp

                    ICTBroadDiff = ICTBroadBF(R) - sBroadBF(R, 1)
                    ICTBroadDiff *= urbmp

                    frac = 1 / 2

                    If sBroadBF(R, 2) < ictbroadtecinflection Then
                        'Followed with approximate s-curve
                        ICTBroadDevRate = (ictbroadtechighrt(R) * frac - ictbroadteclowrt * frac) * sBroadBF(R, 2) / ictbroadtecinflection + ictbroadteclowrt * frac
                    Else
                        'In 50-100% of capacity
                        ICTBroadDevRate = (ictbroadteclowrt * frac - ictbroadtechighrt(R) * frac) * (sBroadBF(R, 2) - ictbroadtecinflection) / ((ICTBroadRateInflection - ictbroadtecinflection)) + ictbroadtechighrt(R) * frac
                    End If

                    sBroadBF(R, 1) = ICTBroadBF(R)

                    If ICTBroadGRBF(R) Is Nothing Then
                        ICTBroadGrowth = ICTBroadDevRate + ICTBroadDiff
                    Else
                        ICTBroadRatio = ICTBroadDevRate + ICTBroadDiff    'Add capacity development rate to recent diff with target
                        ICTBroadGRRatio = ConvergeOverTime(ICTBroadGRBF(R).Value, ICTBroadRatio, 15) 'gradually converge to growth rate underlying ICT modeling
                        ICTBroadGrowth = ICTBroadGRRatio
                    End If

                    ICTBroadBF(R) = sBroadBF(R, 2) + Commons.Amin(ICTBroadGrowth, (ICTBroadRateInflection - sBroadBF(R, 2)) / 4)
                    ICTBroadBF(R) = Commons.Amin(Commons.AMAX(ICTBroadBF(R), sBroadBF(R, 2)), ICTBroadRateInflection)

                    sBroadBF(R, 2) = ICTBroadBF(R)

                    ICTBroadBF(R) = Commons.Amin(ICTBroadRateInflection, Commons.AMAX(0.0001, ICTBroadBF(R) + ictbroadfromtelem * Commons.AMAX(0, SSINFRATELE(R) - SINFRATELE(R))))
                    ' The benchmark uses the main path's cost and previous access, so its
                    ' investment differs only through benchmark access.
                    CalcInfraInvest(CDbl(ICTBroadBF(R)) * DeclareVars.POP(R) * 10, CDbl(SICTBroad(R)) * sPOPTotal(R) * 10,
                            DeppcntBroad, DeclareVars.ICTBROADCOST(R), INFRAINVESTNEWBF(R, 14), INFRAINVESTMAINTBF(R, 14))
                Else
                    ' With no target year and no standard-error target, the benchmark investment
                    ' is copied from the main investment.
                    INFRAINVESTNEWBF(R, 14) = DeclareVars.INFRAINVESTNEW(R, 14)
                    INFRAINVESTMAINTBF(R, 14) = DeclareVars.INFRAINVESTMAINT(R, 14)
                End If
            Next R
        End If
    End Sub

End Module
