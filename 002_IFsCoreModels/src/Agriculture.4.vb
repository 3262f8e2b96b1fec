' Runs one step of the agriculture model for every step after the first, first region by region
' and then across the world. It turns per-head calorie intake for crops, meat and fish (indices 1
' to 3) into food, feed, industrial, fish-meal and waste demand, which are summed into AGDEM.
' Three trade passes per food type then pull each region toward the world surplus rate and rescale
' world trade. After that, stocks and shortages feed back into demand and calories, and prices,
' returns, investment and trade values follow in that order. Most state sits in DeclareVars arrays
' and in module fields such as scumstk, SINAG and sbalance that carry values into the next call,
' and several base values are captured only when IY equals 2.
Imports IFs.Data

Partial Public Module Agriculture
    ''' <summary>
    ''' Reads AGP, POP, GDP and the world prices WAP as inputs and never writes AGP; WAP(3) is the
    ''' only world price it changes. Each later section depends on arrays filled by the earlier
    ''' ones, so the sections must keep their order.
    ''' </summary>
    Sub IfsAg2AllbutFirstYear(ByVal context As IFs.Data.IForecastContext)
        Dim stockgap As Single = 0.0F
        Dim stockchg As Single = 0.0F
        Dim adjfac As Single = 0.0F
        Dim agsupdem As Single
        Dim gstock As Single
        Dim gsstock As Single
        Dim gdem As Single
        Dim agres As Single
        Dim agout As Single
        Dim stockmul As Single
        Dim resperout As Single
        Dim gdpsum As Single
        Dim agdemsum As Single
        Dim fishdem As Single
        Dim fishgap As Single
        Dim fishgapchg As Single
        Dim stockbal As Single
        Dim avgprofit As Single
        Dim landsum As Single
        Dim yieldsum As Single
        Dim avgyield As Single
        Dim yieldperres As Single
        Dim resratio As Single
        Dim demratio As Single
        Dim yieldratio As Single
        Dim profadj As Single
        Dim ir As Integer
        Dim hhShareRatio As Single
        Dim calth As Single
        Dim caldifup As Single
        Dim caltrnb As Single
        Dim calimax As Single
        Dim calcorrf As Single
        Dim calavail As Single
        Dim sw1 As Single
        Dim mfpredrat As Single
        Dim sws As Single
        Dim shiftrate As Single
        Dim tsfood As Single
        Dim sum As Single
        Dim suma As Single
        Dim clpcsum As Single
        Dim wastei As Single
        Dim wastenow As Single
        Dim calgdprpcft As Double
        Dim indpc As Single
        Dim indconv As Single
        Dim indcap As Integer
        Dim conscost As Single
        Dim eyldfactor0 As Double
        Dim yearsleft As Single
        Dim sycmicro As Single
        Dim wldem As Single
        Dim wdsum As Single
        Dim mhw As Integer
        Dim msm As Single
        Dim conslossp As Single
        Dim excessq As Double
        Dim sld As Double
        Dim sdem As Double
        Dim salph As Double
        Dim leftover As Double

        ' Demand section: builds CLPC and all demand components for each region before any trade
        ' is computed.
        For ir = 1 To Commons.NR
            ' Year 2 is the first year run here, so the base share is fixed then and hhShareRatio is 1 in
            ' that year.
            If Commons.IY = 2 Then
                HHShrGDPI(ir) = DeclareVars.HHINCDIS(ir, 1) / DeclareVars.GDP(ir)
            End If

            ' Current household share of GDP over its base share. For example, a share of 0.6
            ' against a base of 0.5 gives 1.2, so a GDPPCP of 10 is looked up as 12. A rising
            ' household share therefore raises calorie demand.
            hhShareRatio = DeclareVars.HHINCDIS(ir, 1) / DeclareVars.GDP(ir) / HHShrGDPI(ir)

            calth = 0
            caldifup = 0.0

            ' In historic mode the 1961 curve is moved toward the fixed-effect curve. Outside
            ' historic mode the fixed-effect curve is used directly.
            If context.HistoricMode Then
                Commons.XYTABL("GDP/Capita (PPP) Versus Calorie Demand (1961)", (DeclareVars.GDPPCP(ir) * hhShareRatio), calth, context)
                Commons.XYTABL("GDP/Capita (PPP 2011) Versus Calorie Demand (fixed-effect)", (DeclareVars.GDPPCP(ir) * hhShareRatio), caldifup, context)
                If context.LastYearHistory > context.FirstYearHistory Then
                    ' Moves the blend linearly by (IY-1)/(LastYearHistory-FirstYearHistory). With
                    ' a span of 50 and IY = 26, calth lands halfway between the two curves. The
                    ' guard on the line above avoids dividing by zero when the span is empty.
                    calth = calth + ((Commons.IY - 1) / (context.LastYearHistory - context.FirstYearHistory)) * (caldifup - calth)
                End If
            Else
                'FE calorie demand
                Commons.XYTABL("GDP/Capita (PPP 2011) Versus Calorie Demand (fixed-effect)", (DeclareVars.GDPPCP(ir) * hhShareRatio), calth, context)
            End If
            ' caltrnb comes from calactpredrat with target 1.0 and rate agconv. It scales the
            ' predicted calories so that the region's gap from the curve is carried forward.
            caltrnb = Commons.ConvergeOverTime(calactpredrat(ir), 1.0F, DeclareVars.agconv)
            calth = Commons.Amin(DeclareVars.calmax, calth)
            calimax = Commons.Amin(3000.0F, (DeclareVars.calmax - 300.0F))
            ' caldgr grows on every call. The increment is 0 while calth is at or below calimax
            ' and reaches 7.638 when calth hits calmax. For example, with calmax 3600, calimax is
            ' 3000, and calth 3300 adds 7.638*300/600 = 3.819.
            caldgr(ir) = caldgr(ir) + 7.638 * (DeclareVars.calmax - Commons.AMAX(calimax, Commons.Amin(DeclareVars.calmax, calth))) / (DeclareVars.calmax - calimax)
            ' The corrected calorie total may never exceed calmax, even after adding caldgr.
            calcorrf = Commons.Amin(DeclareVars.calmax, ((calth + caldgr(ir)) * caltrnb))
            calavail = calcorrf * DeclareVars.POP(ir)

            'meat and fish split
            sw1 = 0.0
            ' This lookup uses plain GDPPCP, not the household-adjusted value used for total
            ' calories.
            Commons.XYTABL("GDP/Capita (PPP 2011) Versus CLPC from MeatandFish (2010) Log", DeclareVars.GDPPCP(ir), sw1, context)

            mfpredrat = 0.0F
            ' Regions with CULTREG 6 keep their meat-and-fish ratio unchanged; all others have it
            ' moved toward 1.0 over agconv.
            If DeclareVars.CULTREG(ir) = 6 Then
                mfpredrat = MeatAndFishActPredRat(ir)
            Else
                mfpredrat = Commons.ConvergeOverTime(MeatAndFishActPredRat(ir), 1.0F, DeclareVars.agconv)
            End If

            sws = sw1 * mfpredrat
            ' The table value is in percent. It becomes a share clamped to 0.035..1: 20 gives 0.2,
            ' and 2 gives 0.02, which is raised to 0.035.
            sws = Commons.Amin(Commons.AMAX(CDbl(sws / 100), 0.035R), 1.0R)
            DeclareVars.CLPC(ir, 2) = calcorrf * sws * MeatToMeatFishRatI(ir)
            DeclareVars.CLPC(ir, 3) = calcorrf * sws * (1.0F - MeatToMeatFishRatI(ir))
            ' Crops take whatever the meat-and-fish share leaves, so the three components still
            ' sum to calcorrf at this point.
            DeclareVars.CLPC(ir, 1) = calcorrf - DeclareVars.CLPC(ir, 2) - DeclareVars.CLPC(ir, 3)
            ' SMeatToMeatFishShift is a running amount in calories, moved from meat to fish on
            ' every call. The total is unchanged.
            DeclareVars.CLPC(ir, 2) = DeclareVars.CLPC(ir, 2) - SMeatToMeatFishShift(ir)
            DeclareVars.CLPC(ir, 3) = DeclareVars.CLPC(ir, 3) + SMeatToMeatFishShift(ir)
            shiftrate = Commons.ConvergeOverTime(FishMeatCLPCGrDiff, 0.0F, 50)
            'shift expressed in kilocalories
            SMeatToMeatFishShift(ir) = SMeatToMeatFishShift(ir) + DeclareVars.CLPC(ir, 3) * shiftrate / 100

            ' Price response: the ratio of each world price to its base price is raised to the
            ' region's elasticity. With elasticity -0.2, a 10% price rise multiplies CLPC by
            ' 1.1^-0.2, about 0.981.
            DeclareVars.CLPC(ir, 1) = DeclareVars.CLPC(ir, 1) * (DeclareVars.WAP(1) / swapi(1)) ^ DeclareVars.elascd(ir)
            DeclareVars.CLPC(ir, 2) = DeclareVars.CLPC(ir, 2) * (DeclareVars.WAP(2) / swapi(2)) ^ DeclareVars.elasmd(ir)
            DeclareVars.CLPC(ir, 3) = DeclareVars.CLPC(ir, 3) * (DeclareVars.WAP(3) / swapi(3)) ^ DeclareVars.elasfd(ir)
            ' The total is re-summed so the rescaling below keeps the price effect on total
            ' calories while clpcm changes only the mix.
            calcorrf = DeclareVars.CLPC(ir, 1) + DeclareVars.CLPC(ir, 2) + DeclareVars.CLPC(ir, 3)

            ' Malnutrition elimination runs only when both years are set and the start year comes
            ' before the target year.
            If DeclareVars.malnelimstartyr(ir) <> 0 AndAlso DeclareVars.malnelimtargetyr(ir) <> 0 AndAlso DeclareVars.malnelimstartyr(ir) < DeclareVars.malnelimtargetyr(ir) Then
                Dim v0 As Single = 0.0F
                Dim v1 As Single = 0.0F
                'elimination of malnutrition between the start and target dates
                If (Commons.IY + Commons.BaseYear) - 1 >= DeclareVars.malnelimstartyr(ir) AndAlso (Commons.IY + Commons.BaseYear) - 1 <= DeclareVars.malnelimtargetyr(ir) Then
                    ' eyldfactor0 is the calorie level to reach, computed from household income
                    ' per labour supply.
                    eyldfactor0 = Math.Exp((Math.Log(5) - 46.95226 + 0.18422 * Math.Log(DeclareVars.HHINCDIS(ir, 1) / Economy.labsups(ir))) / -5.643)
                    yearsleft = DeclareVars.malnelimtargetyr(ir) + 1.0F - ((Commons.BaseYear + Commons.IY) - 1)
                    ' v1 is the per-call factor that, applied yearsleft times, moves
                    ' calcorrf*CLPCCUM to eyldfactor0. In the target year yearsleft is 1, so the
                    ' whole gap closes at once.
                    v1 = (eyldfactor0 / (calcorrf * CLPCCUM(ir))) ^ (1.0F / yearsleft)
                    ' Once calories already exceed the goal the multiplier resets to 1, so CLPCCUM
                    ' never pulls intake down.
                    If calcorrf > eyldfactor0 Then
                        CLPCCUM(ir) = 1.0F
                    Else
                        CLPCCUM(ir) = CLPCCUM(ir) * v1
                    End If
                Else
                    v0 = 1.0F
                End If

            End If
            tsfood = 0.0
            sum = 0.0
            suma = 0.0
            ' With the precise switch on, extra calories are added for the malnourished share.
            ' sycmicro is 0 at 5% or less, rises linearly, and caps at 422 from 55%. For example,
            ' 30% gives 211 and a per-head addition of 0.3*211 = 63.3, split by the current CLPC
            ' shares.
            If DeclareVars.malelimprecisesw(ir) = 1.0F Then
                sycmicro = Commons.AMAX(0.0F, (Commons.Amin(55.0F, SMalnPopP(ir)) - 5.0F)) / 50.0F * 422.0F
                wldem = SMalnPopP(ir) / 100.0F * DeclareVars.POP(ir)
                wdsum = wldem * sycmicro / DeclareVars.POP(ir)
                tsfood = wdsum * DeclareVars.CLPC(ir, 1) / calcorrf
                sum = wdsum * DeclareVars.CLPC(ir, 2) / calcorrf
                suma = wdsum * DeclareVars.CLPC(ir, 3) / calcorrf
            Else
                tsfood = 0.0
                sum = 0.0
                suma = 0.0
            End If
            ' The clpcm multipliers change the mix. Rescaling back to calcorrf below means
            ' clpcm(ir,1..3) cannot change total calories; only clpcm(ir,4) can.
            DeclareVars.CLPC(ir, 1) = DeclareVars.CLPC(ir, 1) * DeclareVars.clpcm(ir, 1)
            DeclareVars.CLPC(ir, 2) = DeclareVars.CLPC(ir, 2) * DeclareVars.clpcm(ir, 2)
            DeclareVars.CLPC(ir, 3) = DeclareVars.CLPC(ir, 3) * DeclareVars.clpcm(ir, 3)
            clpcsum = DeclareVars.CLPC(ir, 1) + DeclareVars.CLPC(ir, 2) + DeclareVars.CLPC(ir, 3)
            DeclareVars.CLPC(ir, 1) = DeclareVars.CLPC(ir, 1) * calcorrf / clpcsum
            DeclareVars.CLPC(ir, 2) = DeclareVars.CLPC(ir, 2) * calcorrf / clpcsum
            DeclareVars.CLPC(ir, 3) = DeclareVars.CLPC(ir, 3) * calcorrf / clpcsum
            If DeclareVars.clpcm(ir, 4) <> 1 Then
                DeclareVars.CLPC(ir, 1) = DeclareVars.CLPC(ir, 1) * DeclareVars.clpcm(ir, 4)
                DeclareVars.CLPC(ir, 2) = DeclareVars.CLPC(ir, 2) * DeclareVars.clpcm(ir, 4)
                DeclareVars.CLPC(ir, 3) = DeclareVars.CLPC(ir, 3) * DeclareVars.clpcm(ir, 4)
            End If
            ' CLPCCUM and the malnutrition top-ups apply after the multipliers, so these additions
            ' are not rescaled away.
            DeclareVars.CLPC(ir, 1) = DeclareVars.CLPC(ir, 1) * CLPCCUM(ir) + tsfood
            DeclareVars.CLPC(ir, 2) = DeclareVars.CLPC(ir, 2) * CLPCCUM(ir) + sum
            DeclareVars.CLPC(ir, 3) = DeclareVars.CLPC(ir, 3) * CLPCCUM(ir) + suma
            calcorrf = DeclareVars.CLPC(ir, 1) + DeclareVars.CLPC(ir, 2) + DeclareVars.CLPC(ir, 3)

            'set exogenous CLPC values
            If DeclareVars.clpcexovals(ir, 1) > -100.0F Then
                DeclareVars.CLPC(ir, 1) = DeclareVars.clpcexovals(ir, 1)
            End If
            If DeclareVars.clpcexovals(ir, 2) > -100.0F Then
                DeclareVars.CLPC(ir, 2) = DeclareVars.clpcexovals(ir, 2)
            End If
            If DeclareVars.clpcexovals(ir, 3) > -100.0F Then
                DeclareVars.CLPC(ir, 3) = DeclareVars.clpcexovals(ir, 3)
            End If
            If DeclareVars.clpcexovals(ir, 4) > -100.0F Then
                DeclareVars.CLPC(ir, 4) = DeclareVars.clpcexovals(ir, 4)
            Else
                ' The total is re-summed only when a component was overridden and no total was
                ' given. Otherwise CLPC(ir,4) is left as it was.
                If DeclareVars.clpcexovals(ir, 1) > -100.0F OrElse DeclareVars.clpcexovals(ir, 2) > -100.0F OrElse DeclareVars.clpcexovals(ir, 3) > -100.0F Then
                    DeclareVars.CLPC(ir, 4) = DeclareVars.CLPC(ir, 1) + DeclareVars.CLPC(ir, 2) + DeclareVars.CLPC(ir, 3)
                End If
            End If

            'FDEM - food demand
            mhw = 1
            ' For each food type, calories are turned into grams and then into annual FDEM.
            Do While mhw <= 3
                msm = 0
                Commons.XYTABL("GDP/Capita (PPP 2011) Versus Consumption Losses (Log)", DeclareVars.GDPPCP(ir), msm, context)
                ' The consumption loss percent is clamped to 5..18 after the regional multiplier.
                conslossp = Commons.Amin(Commons.AMAX((msm) * DeclareVars.aglossconsm(ir, mhw), 5.0F), 18.0F)
                'grams per capita consumption if there were no losses
                DeclareVars.GRAMSPC(ir, mhw) = GramsToCalRatI(ir, mhw) * DeclareVars.CLPC(ir, mhw) * (1 - aglossconsperci(ir, mhw) / 100.0F) / (1 - conslossp / 100.0F)
                ' Daily grams per head times POP times 365, divided by 1,000,000.
                DeclareVars.FDEM(ir, mhw) = DeclareVars.GRAMSPC(ir, mhw) * DeclareVars.POP(ir) * 365 / 1000000
                mhw = mhw + 1
            Loop

            ' An exogenous FDEM forecast can replace the computed values when a model id is set.
            If DeclareVars.ifsexomodelid > 0 Then
                Commons.ReplaceVarWithExogenousForecastxReg("FDEM", "", "", (Commons.FirstYear + Commons.IY) - 1, ir, context, False, 0.0F, -5)
            End If

            'AGLOSSTRANS - food waste
            wastei = 0
            wastenow = 0
            mhw = 1
            Do While mhw <= 3
                If mhw = 1 Then
                    'Crops and Vegetables
                    Commons.XYTABL("GDP/Capita (PPP 2011) Versus Waste to Food Ratio Crops (2011) Log", GDPPCPI(ir), wastei, context)
                    Commons.XYTABL("GDP/Capita (PPP 2011) Versus Waste to Food Ratio Crops (2011) Log", DeclareVars.GDPPCP(ir), wastenow, context)
                ElseIf mhw = 2 Then
                    'Meat and Fish
                    Commons.XYTABL("GDP/Capita (PPP 2011) Versus Waste to Food Ratio Meat (2011) Log", GDPPCPI(ir), wastei, context)
                    Commons.XYTABL("GDP/Capita (PPP 2011) Versus Waste to Food Ratio Meat (2011) Log", DeclareVars.GDPPCP(ir), wastenow, context)
                Else
                    wastei = 1.0F
                    wastenow = 1.0F
                End If
                DeclareVars.AGLOSSTRANS(ir, mhw) = AgLossTransToFoodRatI(ir, mhw) * DeclareVars.FDEM(ir, mhw) * (wastenow / wastei) * DeclareVars.aglosstransm(ir, mhw)
                mhw = mhw + 1
            Loop

            'FEDDEM - feed demand
            calgdprpcft = DeclareVars.LD(ir, 2) * DeclareVars.GLDCAP(ir) * (DeclareVars.WAP(1) / swapi(1)) ^ DeclareVars.elglinpr
            calgdprpcft = Commons.AMAX(calgdprpcft, DeclareVars.LD(ir, 2) * DeclareVars.GLDCAP(ir))
            Commons.XYTABL("GDP/Capita (PPP) Versus Feed Requirements", DeclareVars.GDPPCP(ir), fedreq(ir), context)
            ' Herd requirement decays by livhdpro percent per step but never below half. With
            ' livhdpro 1, the 0.5 floor is reached after about 69 steps.
            DeclareVars.FEDDEM(ir, 1) = (DeclareVars.LVHERD(ir) * fedreq(ir) * fedreqm(ir) * Commons.AMAX(0.5, (1.0F - DeclareVars.livhdpro / 100.0F) ^ (Commons.IY - 1)) - calgdprpcft) * DeclareVars.feddemm(ir)
            ' Grazing larger than the requirement would give negative crop feed, so the result is
            ' clipped to zero.
            If DeclareVars.FEDDEM(ir, 1) < 0.0F Then
                DeclareVars.FEDDEM(ir, 1) = 0.0F
            End If
            mhw = 2
            Do While mhw <= 3
                ' Feed, industrial and fish-meal demand for meat and fish are fixed base ratios of
                ' their FDEM.
                DeclareVars.FEDDEM(ir, mhw) = FeedToFoodRatI(ir, mhw) * DeclareVars.FDEM(ir, mhw)
                mhw = mhw + 1
            Loop

            'INDEM - industrial demand
            indpc = 0.0
            Commons.XYTABL("GDP/Capita (PPP) Versus Industrial Ag Demand/Capita (2010)", DeclareVars.GDPPCP(ir), indpc, context)
            DeclareVars.INDEM(ir, 1) = INDEMK(ir) * indpc * DeclareVars.POP(ir) * DeclareVars.indemm(ir)
            indconv = Commons.ConvergeOverTime(DeclareVars.elagind, 0.0F, 50)
            ' The energy price ratio WEP/iwep enters with the weight indconv, which comes from
            ' elagind with target 0 and rate 50.
            DeclareVars.INDEM(ir, 1) = DeclareVars.INDEM(ir, 1) * (1.0F + (DeclareVars.WEP / iwep - 1.0F) * indconv)
            DeclareVars.INDEM(ir, 1) = DeclareVars.INDEM(ir, 1) * (DeclareVars.WAP(1) / swapi(1)) ^ DeclareVars.elascd(ir)
            indcap = 2
            ' Industrial crop demand is capped at 2 per head of POP.
            If DeclareVars.INDEM(ir, 1) / DeclareVars.POP(ir) > indcap Then
                DeclareVars.INDEM(ir, 1) = indcap * DeclareVars.POP(ir)
            End If
            mhw = 2
            Do While mhw <= 3
                DeclareVars.INDEM(ir, mhw) = IndToFoodRatI(ir, mhw) * DeclareVars.FDEM(ir, mhw)
                mhw = mhw + 1
            Loop

            'FMDEM - fish meal demand
            mhw = 1
            Do While mhw <= 3
                ' Fish-meal demand applies to all three types, each a base ratio of FDEM.
                DeclareVars.FMDEM(ir, mhw) = FManToFoodRatI(ir, mhw) * DeclareVars.FDEM(ir, mhw)
                mhw = mhw + 1
            Loop

            'limit food spending to a share of consumption
            conscost = CSF(ir) * (DeclareVars.FDEM(ir, 1) * swapi(1) + DeclareVars.FDEM(ir, 2) * swapi(2) + DeclareVars.FDEM(ir, 3) * swapi(3))
            If conscost > 0.85 * DeclareVars.C(ir) Then
                excessq = conscost - 0.85 * DeclareVars.C(ir)
                ' Meat and fish are cut first, each by twice the excess fraction, capped at all of
                ' it. For example, a cost of 100 against a limit of 90 cuts 20% of FDEM 2 and 3.
                sld = Commons.Amin(1.0, excessq / conscost * 2.0) * DeclareVars.FDEM(ir, 2)
                sdem = Commons.Amin(1.0, excessq / conscost * 2.0) * DeclareVars.FDEM(ir, 3)
                salph = sld * CSF(ir) * swapi(2) + sdem * CSF(ir) * swapi(3)
                ' If those cuts save more than the excess, both are scaled down so the saving
                ' equals excessq exactly.
                If salph > excessq Then
                    sld = CSng(sld * excessq / salph)
                    sdem = CSng(sdem * excessq / salph)
                    salph = sld * CSF(ir) * swapi(2) + sdem * CSF(ir) * swapi(3)
                End If
                DeclareVars.FDEM(ir, 2) = DeclareVars.FDEM(ir, 2) - sld
                DeclareVars.FDEM(ir, 3) = DeclareVars.FDEM(ir, 3) - sdem
                leftover = Commons.AMAX(0.0, excessq - salph)
                ' Any excess left comes out of crop food, which never falls below 10% of its value
                ' before the cut. AMAX guards the division.
                DeclareVars.FDEM(ir, 1) = Commons.AMAX(0.1 * DeclareVars.FDEM(ir, 1), DeclareVars.FDEM(ir, 1) - leftover / Commons.AMAX(0.001, CSF(ir) * swapi(1)))
            End If

            'AGDEM - total ag demand
            mhw = 1
            Do While mhw <= 3
                DeclareVars.AGDEM(ir, mhw) = DeclareVars.FDEM(ir, mhw) + DeclareVars.FEDDEM(ir, mhw) + DeclareVars.INDEM(ir, mhw) + DeclareVars.FMDEM(ir, mhw) + DeclareVars.AGLOSSTRANS(ir, mhw)
                ' Each type's total demand is clamped to 1e-6..1e4. This keeps it positive for the
                ' divisions in trade and stocks.
                DeclareVars.AGDEM(ir, mhw) = Commons.AMAX(0.000001, Commons.Amin(DeclareVars.AGDEM(ir, mhw), 10000.0F))
                mhw = mhw + 1
            Loop
        Next

        'trade
        Dim yr As Integer
        Dim sumx As Single
        Dim summ As Single
        Dim sumxpre As Single
        Dim summpre As Single
        Dim sumsurp As Single
        Dim sumdem As Single
        Dim wtrade As Single
        Dim sw As Single
        Dim shift As Single
        Dim smallvar As Single
        Dim demprod As Single
        Dim trade As Single
        Dim surprat As Single
        Dim importShock As Single
        Dim exportShock As Single
        Dim totdem As Single
        Dim tspwt As Single
        Dim extrasurp As Single
        Dim surpstep As Single
        Dim xshare As Single
        Dim minadj As Single
        Dim kn As Integer
        Dim prodsum As Single
        Dim swm As Single
        Dim swx As Single
        Dim excessm As Double
        Dim supdem As Single
        Dim xweight As Single
        Dim totsup As Single
        Dim prodq As Single
        Dim nettrade As Single

        ' Trade section: yr indexes the same three food types as mhw. Each type runs three passes:
        ' initial flows, surplus adjustment, and then world scaling with share updates.
        For yr = 1 To 3
            sumx = 0
            summ = 0
            sumxpre = 0
            summpre = 0
            sumsurp = 0
            sumdem = 0
            For ir = 1 To Commons.NR
                ' Pass 1: export and import propensities XKAVE and mkave are applied to production
                ' plus demand and capped at their maxima. The 0.0001 floors prevent zero flows.
                sw = Commons.AMAX(0.0001, DeclareVars.AGP(ir, yr) + DeclareVars.AGDEM(ir, yr))
                shift = XKAVE(ir, yr) * sw
                adjfac = 1.0F
                DeclareVars.AGX(ir, yr) = Commons.AMAX(0.0001, Commons.Amin(shift * adjfac, XKAVMAX(ir, yr) * sw))
                smallvar = DeclareVars.WAP(yr) * DeclareVars.protecm(ir, 1)

                agsupdem = Commons.AMAX(0.0001, DeclareVars.AGDEM(ir, yr) + DeclareVars.AGP(ir, yr))
                DeclareVars.AGM(ir, yr) = Commons.AMAX(0.0001, Commons.Amin(mkave(ir, yr) * agsupdem * adjfac, MKAVMax(ir, yr) * agsupdem))

                ' Tariff effect: a rate below the base raises imports by the difference in points.
                ' For example, 5 against 10 multiplies by 1.05, and 15 against 10 divides by 1.05.
                If Economy.SMTariffTaxR(ir, 1) < iMTARIFFTAXRAg(ir) Then
                    DeclareVars.AGM(ir, yr) = DeclareVars.AGM(ir, yr) * (1.0 + (Economy.SMTariffTaxR(ir, 1) - iMTARIFFTAXRAg(ir)) / 100.0F * -1.0)
                Else
                    DeclareVars.AGM(ir, yr) = DeclareVars.AGM(ir, yr) * (1.0F + (Economy.SMTariffTaxR(ir, 1) - iMTARIFFTAXRAg(ir)) / 100.0F) ^ (-1.0)
                End If

                ' The growth shock applies only when gdprext is above -99. It scales flows by the
                ' gap between GDPR and its smoothed value, floored just above zero.
                If DeclareVars.gdprext(ir) > -99.0F Then
                    'real imports elasticity with growth shock
                    importShock = Commons.AMAX(1.0F + (DeclareVars.GDPR(ir) - Economy.SmoothGDPR(ir)) * DeclareVars.elasmincshock(ir, 1), 0.00001F)
                    'real exports elasticity with growth shock
                    exportShock = Commons.AMAX(1.0F + (DeclareVars.GDPR(ir) - Economy.SmoothGDPR(ir)) * DeclareVars.elasxincshock(ir, 1), 0.00001F)
                    DeclareVars.AGM(ir, yr) = DeclareVars.AGM(ir, yr) * importShock
                    DeclareVars.AGX(ir, yr) = DeclareVars.AGX(ir, yr) * exportShock
                End If
                demprod = DeclareVars.AGDEM(ir, yr) + DeclareVars.AGP(ir, yr)
                trade = DeclareVars.AGX(ir, yr) + DeclareVars.AGM(ir, yr)
                surprat = surpdef(ir, yr) / trade
                ' Only RegiontoSum regions enter world totals. The same filter is used for every
                ' world sum in this method.
                If Commons.RegiontoSum(ir) = True Then
                    sumxpre = sumxpre + DeclareVars.AGX(ir, yr)
                    summpre = summpre + DeclareVars.AGM(ir, yr)
                    sumsurp = sumsurp + surpdef(ir, yr)
                    sumdem = sumdem + demprod
                End If
            Next ir

            SGlobalSurDefRate(yr) = GlobalSurDefRate(yr)
            ' The world surplus rate is the summed surpdef from the previous call over summed
            ' production plus demand. Its old value is kept in SGlobalSurDefRate first.
            GlobalSurDefRate(yr) = sumsurp / sumdem

            For ir = 1 To Commons.NR
                totdem = DeclareVars.AGDEM(ir, yr) + DeclareVars.AGP(ir, yr)
                ' tspwt is the region's surplus beyond the world rate. Only this excess drives
                ' trade, and one fifth of it is acted on per call.
                tspwt = surpdef(ir, yr) - GlobalSurDefRate(yr) * totdem
                extrasurp = tspwt - scountryextrasurdef(ir, yr)
                surpstep = tspwt / 5.0F
                xshare = DeclareVars.AGX(ir, yr) / Commons.AMAX(0.0001, DeclareVars.AGX(ir, yr) + DeclareVars.AGM(ir, yr))
                minadj = 1.0F
                ' minadj speeds adjustment when the gap exceeds 3% of totdem. The cap is 3 or 6
                ' for large deficit traders and 2 otherwise. Below 3% the same formula gives less
                ' than 1, for example 0.8 at 1% and 0.7 at 0%.
                If Math.Abs(tspwt / totdem) > 0.03 Then
                    If surpstep < 0.0F AndAlso (DeclareVars.AGX(ir, yr) > 0.5 * DeclareVars.AGP(ir, yr) OrElse DeclareVars.AGM(ir, yr) > 0.5 * DeclareVars.AGDEM(ir, yr)) Then
                        kn = 3
                        If DeclareVars.AGX(ir, yr) > 1.0F * (DeclareVars.AGP(ir, yr) - DeclareVars.AGLOSSPROD(ir, yr)) OrElse DeclareVars.AGM(ir, yr) > 1.0F * DeclareVars.AGDEM(ir, yr) Then
                            kn = 6
                        End If
                        minadj = 1.0 + Commons.Amin(CDbl(kn), (Math.Abs(tspwt / totdem) - 0.03) * 10.0)
                    Else
                        minadj = 1.0 + Commons.Amin(2.0, (Math.Abs(tspwt / totdem) - 0.03) * 10.0)
                    End If
                Else
                    minadj = 1.0 + Commons.Amin(2.0, (Math.Abs(tspwt / totdem) - 0.03) * 10.0)
                End If
                prodsum = Commons.AMAX(0.0001, DeclareVars.AGP(ir, yr) + DeclareVars.AGDEM(ir, yr))
                agsupdem = Commons.AMAX(0.0001, DeclareVars.AGP(ir, yr) + DeclareVars.AGDEM(ir, yr))
                swm = 1.0F
                swx = 1.0F
                ' The boost doubles the response when the flow is zero and fades to 1 at 12% of
                ' production plus demand.
                If surpstep < 0.0F And DeclareVars.AGM(ir, yr) < 0.12 * agsupdem Then
                    'extra import response when imports are small
                    swm = 1.0 + (0.12 - DeclareVars.AGM(ir, yr) / agsupdem) / 0.12
                End If
                If surpstep > 0.0F And DeclareVars.AGX(ir, yr) < 0.12 * prodsum Then
                    'extra export response when exports are small
                    swx = 1.0 + (0.12 - DeclareVars.AGX(ir, yr) / prodsum) / 0.12
                End If

                If DeclareVars.agtrdadjsw(ir) > 0.5 Then
                    'freeze adjustments
                    DeclareVars.AGX(ir, yr) = DeclareVars.AGX(ir, yr)
                    DeclareVars.AGM(ir, yr) = DeclareVars.AGM(ir, yr)
                Else
                    If surpstep < 0.0F Then
                        ' Deficit: exports fall by their share of the step, to no less than 20%,
                        ' and imports rise by the rest, to no more than 5 times.
                        DeclareVars.AGX(ir, yr) = Commons.AMAX(0.2 * DeclareVars.AGX(ir, yr), DeclareVars.AGX(ir, yr) + surpstep * xshare * minadj)
                        DeclareVars.AGM(ir, yr) = Commons.Amin(5.0F * DeclareVars.AGM(ir, yr), DeclareVars.AGM(ir, yr) - surpstep * (1.0F - xshare) * minadj * swm)
                    Else
                        ' Surplus: the smaller exports are relative to tspwt, the larger the
                        ' growth cap (8, 5, 3 or 2 times). Imports fall to no less than half.
                        If DeclareVars.AGX(ir, yr) < 0.05 * tspwt Then
                            DeclareVars.AGX(ir, yr) = Commons.Amin(8.0F * DeclareVars.AGX(ir, yr), DeclareVars.AGX(ir, yr) + surpstep * xshare * minadj * swx)
                        ElseIf DeclareVars.AGX(ir, yr) < 0.1 * tspwt Then
                            DeclareVars.AGX(ir, yr) = Commons.Amin(5.0F * DeclareVars.AGX(ir, yr), DeclareVars.AGX(ir, yr) + surpstep * xshare * minadj * swx)
                        ElseIf DeclareVars.AGX(ir, yr) < 0.2 * tspwt Then
                            DeclareVars.AGX(ir, yr) = Commons.Amin(3.0F * DeclareVars.AGX(ir, yr), DeclareVars.AGX(ir, yr) + surpstep * xshare * minadj * swx)
                        Else
                            DeclareVars.AGX(ir, yr) = Commons.Amin(2.0F * DeclareVars.AGX(ir, yr), DeclareVars.AGX(ir, yr) + surpstep * xshare * minadj * swx)
                        End If
                        DeclareVars.AGM(ir, yr) = Commons.AMAX(0.5 * DeclareVars.AGM(ir, yr), DeclareVars.AGM(ir, yr) - surpstep * (1.0F - xshare) * minadj)
                    End If
                    ' Floors keep both flows positive for the share and scaling divisions that
                    ' follow.
                    DeclareVars.AGM(ir, yr) = Commons.AMAX(0.00001, DeclareVars.AGM(ir, yr))
                    DeclareVars.AGX(ir, yr) = Commons.AMAX(0.00001, DeclareVars.AGX(ir, yr))
                End If

                'cap crop imports at a share of GDP
                If yr = 1 And msfi(ir, yr) * iAGM(ir, yr) * swapi(yr) / Economy.GDPI(ir) < 0.3 And DeclareVars.AGM(ir, yr) * msf(ir, yr) * swapi(yr) > 0.3 * DeclareVars.GDP(ir) Then
                    excessm = Commons.AMAX(0.0, DeclareVars.AGM(ir, yr) - 0.3 * DeclareVars.GDP(ir) / (msf(ir, yr) * swapi(yr)))
                    DeclareVars.AGM(ir, yr) = 0.3 * DeclareVars.GDP(ir) / (msf(ir, yr) * swapi(yr)) + 0.5 * excessm
                End If
                ' Meat exporters above 5% of the previous world trade for that type may grow at
                ' most 1% over their last scaled exports.
                If DeclareVars.AGX(ir, yr) > 0.1 * WTFoodType(yr) And yr = 2 Then
                    DeclareVars.AGX(ir, yr) = Commons.Amin(CDbl(DeclareVars.AGX(ir, yr)), SAGX(ir, yr) * 1.01)
                ElseIf DeclareVars.AGX(ir, yr) > 0.05 * WTFoodType(yr) And yr = 2 Then
                    DeclareVars.AGX(ir, yr) = Commons.Amin(CDbl(DeclareVars.AGX(ir, yr)), SAGX(ir, yr) * 1.01)
                End If
                DeclareVars.AGM(ir, yr) = DeclareVars.AGM(ir, yr) * DeclareVars.agmm(ir, yr)
                DeclareVars.AGX(ir, yr) = DeclareVars.AGX(ir, yr) * DeclareVars.agxm(ir, yr)
                Savemdbasediff(DeclareVars.AGM(ir, yr), ir, yr)

                If Commons.RegiontoSum(ir) = True Then
                    sumx = sumx + DeclareVars.AGX(ir, yr)
                    summ = summ + DeclareVars.AGM(ir, yr)
                End If
                scountryextrasurdef(ir, yr) = tspwt
            Next ir

            ' Floors avoid dividing by zero when world flows are scaled below.
            sumx = Commons.AMAX(0.001, sumx)
            summ = Commons.AMAX(0.001, summ)
            swxc(yr) = sumx
            swmd(yr) = summ
            UpdateXSPhysicalwithDyad(sumx, DeclareVars.AGX, yr)
            wtrade = (sumx + summ) / 2.0F

            ' WTMul fixes, at IY 2, crop world trade as a ratio of world production plus demand.
            If Commons.IY = 2 And yr = 1 Then
                WTMul = wtrade / sumdem
            End If
            If yr = 1 Then
                ' Crop world trade is pulled 30% of the way back toward WTMul. For example, a
                ' ratio drifting from 0.10 to 0.12 with sumdem 1000 gives 120 - 20*0.3 = 114.
                wtrade = wtrade - ((wtrade / sumdem - WTMul) * sumdem * 0.3)
            End If
            WTFoodType(yr) = wtrade

            For ir = 1 To Commons.NR
                supdem = DeclareVars.AGP(ir, yr) + DeclareVars.AGDEM(ir, yr)
                xweight = 0.0F
                ' Pass 3: the export share is smoothed with weight xhw. Small exporters under 10%
                ' use a quarter of the weight, so their propensity follows current exports faster.
                If DeclareVars.AGX(ir, yr) < 0.1 * supdem Then
                    xweight = DeclareVars.xhw * 0.25F
                Else
                    xweight = DeclareVars.xhw
                End If
                XKAVE(ir, yr) = XKAVE(ir, yr) * xweight + (1.0F - xweight) * DeclareVars.AGX(ir, yr) / Commons.AMAX(0.00001, supdem)
                ' Large crop stocks nudge the crop export propensity up by 0.005 per call; low
                ' fish stocks nudge fish imports up by 0.0075.
                If yr = 1 And SFSTOCK(ir, yr) > 0.2 * supdem Then
                    XKAVE(ir, yr) = XKAVE(ir, yr) + 0.005
                End If
                XKAVE(ir, yr) = Commons.AMAX(0.00001, Commons.Amin(XKAVMAX(ir, yr), XKAVE(ir, yr)))
                If yr = 3 And SFSTOCK(ir, yr) < 0.1 * supdem Then
                    mkave(ir, yr) = mkave(ir, yr) + 0.0075
                End If
                mkave(ir, yr) = mkave(ir, yr) * DeclareVars.mhwag(ir) + (1.0F - DeclareVars.mhwag(ir)) * DeclareVars.AGM(ir, yr) / Commons.AMAX(0.001, DeclareVars.AGDEM(ir, yr) + DeclareVars.AGP(ir, yr))
                If yr = 1 Then
                    ' When base crop import value was under 30% of base GDP, the crop import
                    ' propensity is capped so imports at that share stay within 30% of GDPPOT.
                    If yr = 1 And msfi(ir, yr) * iAGM(ir, yr) * swapi(yr) / Economy.GDPI(ir) < 0.3 Then
                        mkave(ir, yr) = Commons.Amin(CDbl(mkave(ir, yr)), 0.3 * DeclareVars.GDPPOT(ir) / (Commons.AMAX(0.001, DeclareVars.AGDEM(ir, yr) + DeclareVars.AGP(ir, yr)) * Commons.AMAX(CDbl(msf(ir, 1)), 0.001) * swapi(yr)))
                    End If
                End If
                mkave(ir, yr) = Commons.AMAX(0.00001, Commons.Amin(MKAVMax(ir, yr), mkave(ir, yr)))
                'scale to the world trade level
                DeclareVars.AGX(ir, yr) = DeclareVars.AGX(ir, yr) * wtrade / sumx
                SAGX(ir, yr) = DeclareVars.AGX(ir, yr)
                DeclareVars.AGM(ir, yr) = DeclareVars.AGM(ir, yr) * wtrade / summ
                totsup = DeclareVars.AGDEM(ir, yr) + DeclareVars.AGP(ir, yr)
                prodq = DeclareVars.AGP(ir, yr)
                nettrade = DeclareVars.AGM(ir, yr) - DeclareVars.AGX(ir, yr)
                ' surpdef is stocks plus production plus net imports minus demand and target
                ' stock. It feeds pass 1 and the world rate in the next call.
                surpdef(ir, yr) = cumstk(ir, yr) + prodq + nettrade - DeclareVars.AGDEM(ir, yr) - agdstl * totsup
            Next ir
        Next

        'stocks
        Dim prod As Single
        Dim netimp As Single
        Dim webar As Single
        Dim demsup As Single
        Dim lossraw As Single
        Dim lossp As Single
        Dim redfac As Single

        gstock = 0
        gsstock = 0
        gdem = 0
        agres = 0
        agout = 0
        ' Stocks section: updates stocks per type, applies shortages back to demand, and
        ' recomputes calories from the reduced food demand.
        For ir = 1 To Commons.NR
            For mhw = 1 To 3
                prod = DeclareVars.AGP(ir, mhw)
                netimp = -DeclareVars.AGX(ir, mhw) + DeclareVars.AGM(ir, mhw)
                ' webar is the balance for this call: production minus demand plus net imports.
                webar = prod - DeclareVars.AGDEM(ir, mhw) + netimp

                ' CumStkNegOK is a running balance that may go negative. It is used by crop
                ' pricing to sense deficits beyond empty stocks.
                CumStkNegOK(ir, mhw) = SCumStkNegOK(ir, mhw) + webar
                SCumStkNegOK(ir, mhw) = CumStkNegOK(ir, mhw)

                ' A negative balance may drain stocks only down to zero.
                If webar <= 0 Then
                    webar = Commons.AMAX(webar, -1.0F * scumstk(ir, mhw))
                End If
                If mhw = 1 AndAlso Commons.RegiontoSum(ir) = True Then
                    gsstock = gsstock + scumstk(ir, mhw)
                End If
                ' With agstkadjsw above 0.5, cumulative stocks stay frozen at the previous value.
                If DeclareVars.agstkadjsw(ir) > 0.5 Then
                    cumstk(ir, mhw) = scumstk(ir, mhw)
                Else
                    cumstk(ir, mhw) = Commons.AMAX(scumstk(ir, mhw) + webar, 0.0F)
                End If
                demsup = DeclareVars.AGDEM(ir, mhw) + DeclareVars.AGP(ir, mhw)
                stockgap = cumstk(ir, mhw) - agdstl * demsup
                stockchg = cumstk(ir, mhw) - scumstk(ir, mhw)
                scumstk(ir, mhw) = cumstk(ir, mhw)
                If mhw = 1 Then
                    ' mulst is set from the gap to target stock and its change. It later scales
                    ' investment, and crops use larger parameters than meat and fish.
                    Commons.ADJSTR(agdstl * demsup, stockgap, stockchg, -0.1F, -0.3F, mulst(ir, mhw))
                Else
                    Commons.ADJSTR(agdstl * demsup, stockgap, stockchg, -0.05F, -0.1F, mulst(ir, mhw))
                End If
                'global cumulative stocks
                If mhw = 1 AndAlso Commons.RegiontoSum(ir) = True Then
                    gstock = gstock + cumstk(ir, mhw)
                    gdem = gdem + DeclareVars.AGDEM(ir, mhw) + DeclareVars.AGP(ir, mhw)
                    agres = agres + DeclareVars.LD(ir, 1) * DeclareVars.CLD(ir) + DeclareVars.KAG(ir)
                    agout = agout + byl(ir) * DeclareVars.LD(ir, 1)
                End If
                ' If stocks plus the balance fall below zero, stocks go to zero and the missing
                ' amount becomes shortage sho.
                If (SFSTOCK(ir, mhw) + webar) < 0 Then
                    DeclareVars.FSTOCK(ir, mhw) = 0.0F
                    sho(ir, mhw) = -(webar + SFSTOCK(ir, mhw))
                Else
                    DeclareVars.FSTOCK(ir, mhw) = SFSTOCK(ir, mhw) + webar
                    If mhw = 1 Then
                        ' Crop stocks may not exceed 6 times target.
                        DeclareVars.FSTOCK(ir, mhw) = Commons.Amin(DeclareVars.FSTOCK(ir, mhw), 6.0F * agdstl * demsup)
                    End If
                    sho(ir, mhw) = 0.0F
                End If
                ' Stocks above target release 10% of the excess per call.
                If DeclareVars.FSTOCK(ir, mhw) > demsup * agdstl Then
                    DeclareVars.FSTOCK(ir, mhw) = DeclareVars.FSTOCK(ir, mhw) - 0.1 * (DeclareVars.FSTOCK(ir, mhw) - demsup * agdstl)
                End If
                ' All cumulative stock measures are capped at FSTOCK, so they never run above
                ' actual stocks.
                If cumstk(ir, mhw) > DeclareVars.FSTOCK(ir, mhw) Then cumstk(ir, mhw) = DeclareVars.FSTOCK(ir, mhw)
                If scumstk(ir, mhw) > DeclareVars.FSTOCK(ir, mhw) Then scumstk(ir, mhw) = DeclareVars.FSTOCK(ir, mhw)
                If CumStkNegOK(ir, mhw) > DeclareVars.FSTOCK(ir, mhw) Then
                    CumStkNegOK(ir, mhw) = DeclareVars.FSTOCK(ir, mhw)
                End If
                If SCumStkNegOK(ir, mhw) > DeclareVars.FSTOCK(ir, mhw) Then
                    SCumStkNegOK(ir, mhw) = DeclareVars.FSTOCK(ir, mhw)
                End If

                'shortage reduces all demand components
                If sho(ir, mhw) > 0 Then
                    ' The reduction factor is smoothed: 90% of last call's factor plus 10% of the
                    ' share of demand still met. With last factor 1, AGDEM 100 and sho 20, this
                    ' gives 0.98.
                    redfac = 0.9 * sReductionFactor(ir) + 0.1 * Commons.AMAX((DeclareVars.AGDEM(ir, mhw) - sho(ir, mhw)) / DeclareVars.AGDEM(ir, mhw), 0.0F)
                    DeclareVars.FDEM(ir, mhw) = DeclareVars.FDEM(ir, mhw) * redfac
                    DeclareVars.FEDDEM(ir, mhw) = DeclareVars.FEDDEM(ir, mhw) * redfac
                    DeclareVars.FMDEM(ir, mhw) = DeclareVars.FMDEM(ir, mhw) * redfac
                    DeclareVars.INDEM(ir, mhw) = DeclareVars.INDEM(ir, mhw) * redfac
                    DeclareVars.AGLOSSTRANS(ir, mhw) = DeclareVars.AGLOSSTRANS(ir, mhw) * redfac
                    sReductionFactor(ir) = redfac
                Else
                    sReductionFactor(ir) = 1.0F
                End If
                lossraw = 0
                Commons.XYTABL("GDP/Capita (PPP 2011) Versus Consumption Losses (Log)", DeclareVars.GDPPCP(ir), lossraw, context)
                lossp = Commons.Amin(Commons.AMAX(lossraw * DeclareVars.aglossconsm(ir, mhw), 5.0F), 18.0F)
                ' Losses use the same clamped 5..18 percent as the demand step.
                DeclareVars.AGLOSSCONS(ir, mhw) = DeclareVars.FDEM(ir, mhw) * (lossp / 100.0F)

                DeclareVars.GRAMSPC(ir, mhw) = DeclareVars.FDEM(ir, mhw) * 1000000 / (365 * DeclareVars.POP(ir))
                ' Reverses the gross-up at 200, so CLPC reflects any shortage cut to FDEM.
                DeclareVars.CLPC(ir, mhw) = DeclareVars.GRAMSPC(ir, mhw) / GramsToCalRatI(ir, mhw) * (1 - lossp / 100.0F) / (1 - aglossconsperci(ir, mhw) / 100.0F)
                DeclareVars.PROTEINPC(ir, mhw) = ProtToCalRatI(ir, mhw) * DeclareVars.CLPC(ir, mhw)
            Next
            ' The total is rebuilt from the new components, and exogenous values are reapplied
            ' because the recomputation above overwrote them.
            DeclareVars.CLPC(ir, 4) = DeclareVars.CLPC(ir, 1) + DeclareVars.CLPC(ir, 2) + DeclareVars.CLPC(ir, 3)
            'set exo values
            If DeclareVars.clpcexovals(ir, 1) > -100.0F Then
                DeclareVars.CLPC(ir, 1) = DeclareVars.clpcexovals(ir, 1)
            End If
            If DeclareVars.clpcexovals(ir, 2) > -100.0F Then
                DeclareVars.CLPC(ir, 2) = DeclareVars.clpcexovals(ir, 2)
            End If
            If DeclareVars.clpcexovals(ir, 3) > -100.0F Then
                DeclareVars.CLPC(ir, 3) = DeclareVars.clpcexovals(ir, 3)
            End If
            If DeclareVars.clpcexovals(ir, 4) > -100.0F Then
                DeclareVars.CLPC(ir, 4) = DeclareVars.clpcexovals(ir, 4)
            Else
                If DeclareVars.clpcexovals(ir, 1) > -100.0F OrElse DeclareVars.clpcexovals(ir, 2) > -100.0F OrElse DeclareVars.clpcexovals(ir, 3) > -100.0F Then
                    DeclareVars.CLPC(ir, 4) = DeclareVars.CLPC(ir, 1) + DeclareVars.CLPC(ir, 2) + DeclareVars.CLPC(ir, 3)
                End If
            End If

            DeclareVars.PROTEINPC(ir, 4) = DeclareVars.PROTEINPC(ir, 1) + DeclareVars.PROTEINPC(ir, 2) + DeclareVars.PROTEINPC(ir, 3)
            ' CLAVAL is the clamped-to-zero total times POP.
            DeclareVars.CLAVAL(ir) = Commons.AMAX(0.0F, DeclareVars.CLPC(ir, 4)) * DeclareVars.POP(ir)
        Next ir
        ' The world crop stock multiplier uses stocks before (gsstock) and after (gstock) this
        ' call. It scales every region's investment.
        stockgap = gstock - agdstl * gdem
        stockchg = gstock - gsstock
        stockmul = 0.0F
        Commons.ADJSTR(agdstl * gdem, stockgap, stockchg, -0.1F, -0.3F, stockmul)
        ' Resources per unit of output use land times CLD plus KAG over byl times land for crops.
        resperout = agres / agout

        'prices
        Dim regres As Single
        Dim resperyld As Single
        gdpsum = 0
        agdemsum = 0
        fishdem = 0
        fishgap = 0
        fishgapchg = 0
        stockbal = 0
        ' Prices section: crop prices are regional, meat prices follow smoothed crop prices, and
        ' the fish price is one world price.
        For ir = 1 To Commons.NR
            For mhw = 1 To 3
                If mhw = 1 Then
                    regres = DeclareVars.LD(ir, 1) * DeclareVars.CLD(ir) + DeclareVars.KAG(ir)
                    resperyld = regres / (byl(ir) * DeclareVars.LD(ir, 1))
                    dmbase = DeclareVars.AGDEM(ir, 1) + DeclareVars.AGP(ir, 1)
                    ' The smaller of the actual stock and the negative-allowed running balance is
                    ' used. Deficits beyond empty stocks therefore still push the crop price up.
                    stockbal = Commons.Amin(SFSTOCK(ir, 1), CumStkNegOK(ir, 1)) - dmbase * agdstl
                    adjfac = 0.0F
                    Commons.ADJSTR(dmbase, stockbal, stockbal - sbalance(ir, 1), DeclareVars.fpricr1, DeclareVars.fpricr2, adjfac)
                    ' The crop price is the base price times resperout relative to wkagagpri,
                    ' times the stock multiplier, clamped to 0.01..3 times WAP(1).
                    DeclareVars.FPRI(ir, 1) = swapi(1) * resperout / wkagagpri * adjfac
                    DeclareVars.FPRI(ir, 1) = Commons.AMAX(0.01, Commons.Amin(DeclareVars.FPRI(ir, 1), 3.0F * DeclareVars.WAP(1)))
                    sbalance(ir, 1) = stockbal
                ElseIf mhw = 2 Then
                    ' MAFPRI follows WAP(1) with weight fprihw. Meat prices then move in
                    ' proportion to that smoothed crop price relative to its base.
                    MAFPRI(ir) = DeclareVars.fprihw * MAFPRI(ir) + (1.0F - DeclareVars.fprihw) * DeclareVars.WAP(1)
                    DeclareVars.FPRI(ir, 2) = swapi(2) * MAFPRI(ir) / swapi(1)
                    DeclareVars.FPRI(ir, 2) = Commons.AMAX(0.01, Commons.Amin(DeclareVars.FPRI(ir, 2), 3.0F * DeclareVars.WAP(2)))
                ElseIf mhw = 3 AndAlso Commons.RegiontoSum(ir) = True Then
                    dmbase = DeclareVars.AGDEM(ir, 3) + DeclareVars.AGP(ir, 3)
                    fishdem = fishdem + dmbase
                    stockbal = cumstk(ir, 3) - dmbase * agdstl
                    fishgap = fishgap + stockbal
                    fishgapchg = fishgapchg + stockbal - sbalance(ir, 3)
                    sbalance(ir, 3) = stockbal
                End If
            Next
        Next
        ' Fish uses the world totals with parameters 2.5 times fprimt1 and fprimt2. The resulting
        ' multiplier updates WAP(3) in place, so fish prices compound across calls.
        Commons.ADJSTR(fishdem, fishgap, fishgapchg, DeclareVars.fprimt1 * 2.5F, DeclareVars.fprimt2 * 2.5F, adjfac)
        DeclareVars.WAP(3) = DeclareVars.WAP(3) * adjfac
        For ir = 1 To Commons.NR
            DeclareVars.FPRI(ir, 3) = DeclareVars.WAP(3)
        Next

        'returns to agriculture
        Dim feedcost As Single
        Dim fishcost As Single
        agout = 0
        agres = 0
        avgprofit = 0
        landsum = 0
        yieldsum = 0
        ' Returns section: world sums restart here. agdemsum and gdpsum build the demand-to-GDP
        ' ratio used by investment.
        For ir = 1 To Commons.NR
            For mhw = 1 To 3
                If mhw = 1 Then
                    regres = DeclareVars.LD(ir, 1) * DeclareVars.CLD(ir) + DeclareVars.KAG(ir)
                    If Commons.RegiontoSum(ir) = True Then
                        agres = agres + regres
                        agout = agout + DeclareVars.AGP(ir, 1)
                        agdemsum = agdemsum + DeclareVars.AGDEM(ir, 1)
                        gdpsum = gdpsum + DeclareVars.GDP(ir)
                        landsum = landsum + DeclareVars.LD(ir, 1)
                        yieldsum = yieldsum + DeclareVars.LD(ir, 1) * byl(ir)
                    End If
                    ' Crop return is output value times AGLOSSPROD over AGP per unit of resources.
                    ' AGReturn is reused for each region, so it must be stored in FPROFITR before
                    ' the next region.
                    AGReturn(1) = byl(ir) * DeclareVars.LD(ir, 1) * DeclareVars.FPRI(ir, 1) * DeclareVars.AGLOSSPROD(ir, 1) / DeclareVars.AGP(ir, 1) / regres
                ElseIf mhw = 2 Then
                    ' Meat return is herd times price over feed cost, covering grazing plus crop
                    ' feed at MAFPRI.
                    feedcost = (DeclareVars.LD(ir, 2) * DeclareVars.GLDCAP(ir) + DeclareVars.FEDDEM(ir, 1)) * MAFPRI(ir)
                    AGReturn(2) = DeclareVars.LVHERD(ir) * DeclareVars.FPRI(ir, 2) / Commons.AMAX(0.0001, feedcost)
                Else
                    fishcost = DeclareVars.AGP(ir, 3) * MAFPRI(ir)
                    ' With fish output above the 0.0001 floor, the fish return reduces to
                    ' FPRI(ir,3)/MAFPRI.
                    AGReturn(3) = DeclareVars.AGP(ir, 3) * DeclareVars.FPRI(ir, 3) / Commons.AMAX(0.0001, fishcost)
                End If
                ' Base returns are stored at IY 2, so FPROFITR is 1 in that step and relative to
                ' it afterwards.
                If Commons.IY = 2 Then
                    AGReturnI(ir, mhw) = AGReturn(mhw)
                End If
            Next
            For mhw = 1 To 3
                DeclareVars.FPROFITR(ir, mhw) = AGReturn(mhw) / AGReturnI(ir, mhw)
            Next
            If Commons.RegiontoSum(ir) = True Then
                ' avgprofit is the crop-output-weighted mean of crop profit ratios over
                ' RegiontoSum regions.
                avgprofit = avgprofit + DeclareVars.AGP(ir, 1) * DeclareVars.FPROFITR(ir, 1)
            End If
        Next
        avgyield = yieldsum / landsum
        yieldperres = avgyield / agres
        resperout = agres / agout
        avgprofit = avgprofit / agout
        resratio = agres / agout / swkagagpr
        ' The ratios are taken against the previous values of swkagagpr, swagdemr and swylkagr
        ' before these are overwritten below. demratio is the growth of AGDEM over GDP since the
        ' last call; 0.020 to 0.021 gives 1.05.
        demratio = agdemsum / gdpsum / swagdemr
        yieldratio = yieldperres / swylkagr
        swylkagr = avgyield / agres
        swkagagpr = agres / agout
        swagdemr = agdemsum / gdpsum
        profadj = 0.0F

        'investment in agriculture
        Dim invtarget As Single
        Dim invshare As Single
        Dim invrate As Double
        Dim invfloor As Double
        For ir = 1 To Commons.NR
            ' The region's profit ratio against the world average, and its change since sfprofitr,
            ' set profadj.
            stockgap = DeclareVars.FPROFITR(ir, 1) - avgprofit
            stockchg = DeclareVars.FPROFITR(ir, 1) - sfprofitr(ir, 1)
            Commons.ADJSTR(1.0F, stockgap, stockchg, DeclareVars.elinag1, DeclareVars.elinag2, profadj)
            ' The target share is the previous share SINAGR times the world stock, demand,
            ' regional stock and profit multipliers.
            invtarget = DeclareVars.GDP(ir) * SINAGR(ir) * stockmul * demratio * mulst(ir, 1) * profadj
            invshare = invtarget / DeclareVars.GDP(ir)
            ' The rate blends 60% of the previous share with 40% of the target, so investment
            ' moves gradually.
            invrate = SINAGR(ir) * 0.6 + invshare * 0.4
            DeclareVars.INAG(ir) = invrate * DeclareVars.GDP(ir)
            ' Investment may change by at most -25%/+30% per call. It must also stay between 0.5%
            ' and 40% of KAG.
            DeclareVars.INAG(ir) = Commons.AMAX(Commons.Amin(1.3 * SINAG(ir), CDbl(DeclareVars.INAG(ir))), 0.75 * SINAG(ir))
            DeclareVars.INAG(ir) = Commons.AMAX(0.005 * DeclareVars.KAG(ir), Commons.Amin(0.4 * DeclareVars.KAG(ir), CDbl(DeclareVars.INAG(ir))))
            ' SINAG is stored before aginvm is applied, so the multiplier does not compound from
            ' call to call.
            SINAG(ir) = DeclareVars.INAG(ir)
            SINAGR(ir) = SINAG(ir) / DeclareVars.GDP(ir)
            DeclareVars.INAG(ir) = DeclareVars.INAG(ir) * DeclareVars.aginvm(ir)
            ' When GDP is at or above its base, investment never falls below INAGI times 0.95^IY;
            ' for example, about 0.6 of INAGI at IY 10.
            invfloor = INAGI(ir) * 0.95 ^ Commons.IY
            If DeclareVars.GDP(ir) >= Economy.GDPI(ir) Then
                DeclareVars.INAG(ir) = Commons.AMAX(invfloor, DeclareVars.INAG(ir))
            End If
        Next

        'trade values
        For mhw = 1 To 3
            WM(mhw) = 0.0F
            WX(mhw) = 0.0F
        Next
        For ir = 1 To Commons.NR
            DeclareVars.MS(ir, 1) = 0.0F
            DeclareVars.XS(ir, 1) = 0.0F
            For mhw = 1 To 3
                ' Values are quantity times base price times msf or xsf, then times the scenario
                ' multipliers.
                DeclareVars.AGMVALUE(ir, mhw) = msf(ir, mhw) * DeclareVars.AGM(ir, mhw) * swapi(mhw)
                DeclareVars.AGXVALUE(ir, mhw) = xsf(ir, mhw) * DeclareVars.AGX(ir, mhw) * swapi(mhw)
                DeclareVars.AGMVALUE(ir, mhw) = DeclareVars.AGMVALUE(ir, mhw) * DeclareVars.agmvaluem(ir, mhw)
                DeclareVars.AGXVALUE(ir, mhw) = DeclareVars.AGXVALUE(ir, mhw) * DeclareVars.agxvaluem(ir, mhw)
            Next
            ' CS(ir,1) uses the same valuation as conscost but after any shortage cuts to FDEM.
            DeclareVars.CS(ir, 1) = CSF(ir) * (DeclareVars.FDEM(ir, 1) * swapi(1) + DeclareVars.FDEM(ir, 2) * swapi(2) + DeclareVars.FDEM(ir, 3) * swapi(3))
            If Commons.RegiontoSum(ir) = True Then
                For mhw = 1 To 3
                    WM(mhw) = WM(mhw) + DeclareVars.AGMVALUE(ir, mhw)
                    WX(mhw) = WX(mhw) + DeclareVars.AGXVALUE(ir, mhw)
                Next
            End If
            ' ST(ir,1) is set from FSTOCK at base prices times FSF, and PRI(ir,1) is the crop
            ' price relative to its base.
            DeclareVars.ST(ir, 1) = FSF(ir) * (DeclareVars.FSTOCK(ir, 1) * swapi(1) + DeclareVars.FSTOCK(ir, 2) * swapi(2) + DeclareVars.FSTOCK(ir, 3) * swapi(3))
            DeclareVars.PRI(ir, 1) = DeclareVars.FPRI(ir, 1) / swapi(1)
            DeclareVars.IDS(ir, 1) = DeclareVars.INAG(ir)
        Next
        For mhw = 1 To 3
            ' Import and export values are scaled to their average so world values balance. For
            ' example, with WX 90 and WM 110, exports are multiplied by 100/90 and imports by
            ' 100/110. The scaled values are then summed into MS and XS.
            Dim avgtrade As Single = (WX(mhw) + WM(mhw)) / 2.0F
            For ir = 1 To Commons.NR
                DeclareVars.AGMVALUE(ir, mhw) = DeclareVars.AGMVALUE(ir, mhw) * avgtrade / Commons.AMAX(CDbl(WM(mhw)), 0.001)
                DeclareVars.AGXVALUE(ir, mhw) = DeclareVars.AGXVALUE(ir, mhw) * avgtrade / Commons.AMAX(CDbl(WX(mhw)), 0.001)
                DeclareVars.MS(ir, 1) = DeclareVars.MS(ir, 1) + DeclareVars.AGMVALUE(ir, mhw)
                DeclareVars.XS(ir, 1) = DeclareVars.XS(ir, 1) + DeclareVars.AGXVALUE(ir, mhw)
            Next
        Next
    End Sub
End Module
