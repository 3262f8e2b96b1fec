' Advances the international-politics block for each year after the first. It sums world totals
' from the regional arrays, then builds dyadic threat as each pair's initial-year value plus
' changes measured against initial-year terms. It derives government spending by category from
' scatter-plot tables, demand models and an optional budget-normalization step. It then updates
' military power stocks, random conventional and nuclear war states, and trafficking indices.
' PowerCalculation, the concentration routine and Embeddedness run between the world summation and
' the threat calculation. Many values are blended with module-level "S" variables from the
' previous call, so the routine must run once per year, in order.
Imports IFs.Data
Imports NLog
Imports System.Math

Partial Public Module SocioPol


    Public Sub IFsIntlPol1AllButFirstYear(ByVal context As IForecastContext)
        Dim i As Int32

        'initialize sums
        WGOV = 0.0
        WGDSMIL = 0.0
        WGDSRandD = 0.0
        WGDPPPP = 0.0
        WTECHP = 0.0
        WTECH = 0.0
        WTECHmix = 0.0
        WGOVNUCWP = 0.0
        WENX = 0.0
        WENM = 0.0
        WENXM = 0.0
        WENProd = 0.0
        WTradeTotal = 0.0
        WXFDIFIN = 0.0
        WAID = 0.0
        WHumCapWkPopHDI = 0.0
        WGOVREV = 0.0
        WInnovationRD = 0.0
        WConnectivityICTProd = 0.0
        WDPIBN = 0.0
        WDPIMN = 0.0
        WDPIILN = 0.0
        WDPI = 0.0
        WEHC = 0.0
        'initialize numbers of embassies, treaties, and IGO exchanges openings and perhaps closings
        EmbassyMaxEstimate = 0.3358688 * (IY - 1 + FirstYear) - 481.8743414 'based on GDS ability to pay
        IGOMaxEstimate = 7.380403 * (IY - 1 + FirstYear) - 13800.158803
        TreatyMaxEstimate = 48.67768 * (IY - 1 + FirstYear) - 94913.4686

        'make estimate adjustments
        DIPLOEMBASSYMAX = EmbassyMaxEstimate + DIPLOEMBASSYMAXShift
        DIPLOIGOMAX = IGOMaxEstimate + DIPLOIGOMAXShift
        DIPLOTREATYMAX = TreatyMaxEstimate + DIPLOTREATYMAXShift

        'adjust based on multipliers
        DIPLOEMBASSYMAX *= diploembassymaxm
        DIPLOIGOMAX *= diploigomaxm
        DIPLOTREATYMAX *= diplotreatymaxm
        For i = 1 To NR
            'other powers
            WGOV += GOVCON(i)
            WGDSMIL += SGDSMil(i)
            WGDSRandD += SGDSRandD(i)
            WGDPPPP += GDPP(i)
            WTECHP += GDPP(i) * GDPPCP(i)
            WTECH += GDP(i) * GDPPC(i)
            WTECHmix += GDP(i) * GDPPCP(i)

            WDPIBN += SDIPLOEMBASSY(i)
            WDPIMN += SDIPLOIGO(i)
            WDPIILN += SDIPLOTREATY(i)
            ' Each region's index squares its embassy and IGO shares of the ceilings, raises its
            ' treaty share to 1.5, and scales the result by government revenue. A region at half
            ' of every ceiling adds (99.83*0.25 + 35.49*0.25 + 7.34*0.354) ≈ 36.4 times GOVREV.
            WDPI += (99.83 * Pow(SDIPLOEMBASSY(i) / DIPLOEMBASSYMAX, 2) + 35.49 * Pow(SDIPLOIGO(i) / DIPLOIGOMAX, 2) + 7.34 * Pow(SDIPLOTREATY(i) / DIPLOTREATYMAX, 1.5)) * GOVREV(i)

            ' The constant-dollar base year decides which poverty headcount is removed from
            ' population. The remaining working-age share is weighted by SHDINEW squared.
            If ConstantDollarsYear = 2011 Then
                WEHC += (POP(i) - SINCOMELT320LN(i)) * (POP15TO65(i) / POP(i)) * SHDINEW(i) * SHDINEW(i)
            Else
                WEHC += (POP(i) - SINCOMELT365LN(i)) * (POP15TO65(i) / POP(i)) * SHDINEW(i) * SHDINEW(i)
            End If

            ' Only positive stocks enter, so Log never sees zero or a negative value. The world
            ' figure is a sum of logs, not the log of a sum.
            If SGOVNUCWP(i) > 0 Then WGOVNUCWP += Log(SGOVNUCWP(i))

            WENX += SENX(i)
            WENM += SENM(i)
            ' Only net exporters add to WENXM, so it totals surplus exports rather than net trade.
            WENXM += AMAX(0, SENX(i) - SENM(i))
            WENProd += SEnTotal(i)
            WTradeTotal += X(i) + M(i)
            WXFDIFIN += XFDIFIN(i)
            ' Zero or negative AID values are skipped, so WAID sums only positive entries.
            If AID(i) > 0 Then WAID += AID(i)

            WHumCapWkPopHDI += POPWORKING(i) * SHDINEW(i)

            WGOVREV += GOVREV(i)

            WInnovationRD += SRANDDEXP(i) * GDP(i)
            WConnectivityICTProd += KS(i, 6)
        Next i

        'power and threat calculation by dyad
        PowerCalculation(context)

        'Concentration of Power per dyad
        If wppowhhsw = 0 Then PowerConcentration() Else PowerHHConcentration()

        'Embeddedness per dyad, and driven from arrays of RULER inputs.
        '   this was moved to Embeddedness sub, because its purpose is to ensure convergence
        Embeddedness(context)

        'Setting Relationships

        'terms: relative com, PConc concentration, trade (% of GDP), war history, ally, threat
        comterm = (glocom / GLOCOMI) ^ wpcommun - 1

        'PConc concentration
        'First calculating the delta
        ConcenChange = AMAX(wpconmin, Amin(wpconmax, PCONGREAT)) - AMAX(wpconmin, Amin(wpconmax, PConGreatI))

        'Calculating the linear and quadratic terms
        concenterm = wpcon * ConcenChange + wpconsq * ConcenChange ^ 2
        'Smoothing between periods
        concenterm = 0.8 * SConcenTerm + 0.2 * concenterm
        ' After the 80/20 blend with last year's stored term, the clamp limits the concentration
        ' term to ±0.075. SConcenTerm then keeps the clamped value for the next blend.
        concenterm = AMAX(-0.075, Amin(0.075, concenterm))
        'Setting pconterm for next period
        SConcenTerm = concenterm

        'Trade partnership or economic integration (Preciate imports from partner and solidarity) between countries ("interdependence")
        TradeTerm = wptrade * (WTRADE - wtradei)
        ' The trade term uses the same 80/20 blend with last year's value, is clamped to ±2, and
        ' is stored for next year.
        TradeTerm = 0.8 * STradeTerm + 0.2 * TradeTerm
        TradeTerm = AMAX(-2, Amin(2, TradeTerm))
        STradeTerm = TradeTerm

        ' calculate change in GDP for global system 
        WGDPR = (WGDP - SWGDP) / AMAX(0.001, SWGDP) * 100
        SWGDP = WGDP
        ' calculate long term GDP trend 
        If IY = 2 Then LongTermGDPR = WGDPR
        ' Only the deviation from the trend counts, divided by at least 10 so that a small region
        ' count does not magnify it. The trend is updated afterwards, so this term uses last
        ' year's trend.
        wgdpgrowthterm = (WGDPR - LongTermGDPR) * wpsysgr / AMAX(10, NR)
        LongTermGDPR = LongTermGDPR * 0.8 + WGDPR * 0.2
        'who is great power for whom - changed to 25 April 2005
        For q = 1 To NR
            For r = 1 To NR
                ' The threshold is capped at 25 and the full level is kept at least one above it.
                ' This keeps the interpolation divisor below at 1 or more.
                wpgreatthresh = Amin(wpgreatthresh, 25)
                wpgreatlev = AMAX(wpgreatlev, wpgreatthresh + 1)
                ' GPowerNumb scores the pair from 0 to 2. Each member adds 0 at or below the
                ' threshold, 1 at or above the full level, and a linear fraction in between. With
                ' threshold 10 and level 20, powers of 15 and 25 give 0.5 + 1 = 1.5.
                If wppowhhsw = 0 Then
                    If POWER(q) <= wpgreatthresh Then
                        GPowerNumb = 0.0
                    ElseIf POWER(q) >= wpgreatlev Then
                        GPowerNumb = 1.0
                    Else
                        GPowerNumb = (POWER(q) - wpgreatthresh) / AMAX(1, wpgreatlev - wpgreatthresh)
                    End If
                    If POWER(r) <= wpgreatthresh Then
                        GPowerNumb = GPowerNumb
                    ElseIf POWER(r) >= wpgreatlev Then
                        GPowerNumb += 1.0
                    Else
                        GPowerNumb += (POWER(r) - wpgreatthresh) / (wpgreatlev - wpgreatthresh)
                    End If
                Else
                    If POWERHH(q) <= wpgreatthresh Then
                        GPowerNumb = 0.0
                    ElseIf POWERHH(q) >= wpgreatlev Then
                        GPowerNumb = 1.0
                    Else
                        GPowerNumb = (POWERHH(q) - wpgreatthresh) / AMAX(1, wpgreatlev - wpgreatthresh)
                    End If
                    If POWERHH(r) <= wpgreatthresh Then
                        GPowerNumb = GPowerNumb
                    ElseIf POWERHH(r) >= wpgreatlev Then
                        GPowerNumb += 1.0
                    Else
                        GPowerNumb += (POWERHH(r) - wpgreatthresh) / (wpgreatlev - wpgreatthresh)
                    End If
                End If
                ' Up to one great power the score is scaled by wpgreat1, and any excess by
                ' wpgreat2, so 1.5 gives wpgreat1 + 0.5*wpgreat2. Subtracting the initial value
                ' leaves only the change.
                gpowerterm = If(GPowerNumb <= 1, GPowerNumb * wpgreat1, wpgreat1 + (GPowerNumb - 1) * wpgreat2)
                gpowerterm -= gpowertermI(r, q)
                terdisputeterm = terdispute(r, q) * wpterdisp - TerDisputeI(r, q) 'Territorial Dispute Ongoing (0-1)
                ' The democracy terms compare the pair's lower Polity score, and the gap between
                ' their scores, with the same measures from initial values.
                MinDemoc = Amin(DEMOCPOLITY(r), DEMOCPOLITY(q))
                MinDemocI = Amin(DEMOCPOLITYI(r), DEMOCPOLITYI(q))
                DemocTermMin = (MinDemoc - MinDemocI) * wpdemmin
                DemocDist = Abs(DEMOCPOLITY(r) - DEMOCPOLITY(q))
                DemocDistI = Abs(DEMOCPOLITYI(r) - DEMOCPOLITYI(q))
                democtermdist = (DemocDist - DemocDistI) * wpdemdist
                ' power transition 
                If wppowhhsw = 0 Then
                    ' The transition term applies only when both members are at full great-power
                    ' level. PowerRatio is the smaller power over the larger, from 0 to 1. Above
                    ' wppowtran1 the term rises by wppowtran2 for each 0.1 of ratio, so a ratio of
                    ' 0.9 against 0.8 gives wppowtran2.
                    If POWER(r) >= wpgreatlev And POWER(q) >= wpgreatlev Then
                        PowerRatio = Amin(POWER(r) / POWER(q), POWER(q) / POWER(r))
                        PowerTerm = If(PowerRatio >= wppowtran1, wppowtran2 * (PowerRatio - wppowtran1) / 0.1, 0.0)
                    Else
                        PowerTerm = 0.0
                    End If
                Else
                    If POWERHH(r) >= wpgreatlev And POWERHH(q) >= wpgreatlev Then
                        PowerRatio = Amin(POWERHH(r) / POWERHH(q), POWERHH(q) / POWERHH(r))
                        PowerTerm = If(PowerRatio >= wppowtran1, wppowtran2 * (PowerRatio - wppowtran1) / 0.1, 0.0)
                    Else
                        PowerTerm = 0.0
                    End If
                End If
                powertranterm = PowerTerm - PowerTranTermI(r, q)

                'ally if the same in opposite direction 
                If ally(r, q) <> ally(q, r) Then
                    ally(r, q) = AMAX(ally(r, q), ally(q, r))
                    ally(q, r) = ally(r, q)
                End If
                allyterm = ally(r, q) * wpally - AllyI(r, q)
                If contiguity(r, q) = 1 Then ContiguityTerm = wpcontiguity Else ContiguityTerm = 0.0
                If r <> q Then
                    ' Two paths are built, one from the initial data and one from the initial
                    ' prediction, each adding the same deltas and each clamped to 0–100.
                    ' ConvergeOverTime with wpthrconv then combines them. A region's threat to
                    ' itself is zero.
                    DeltaPowerTerms = gpowerterm + powertranterm + concenterm + terdisputeterm + comterm
                    DeltaNonPowerTerms = DemocTermMin + democtermdist + TradeTerm + allyterm + wgdpgrowthterm
                    THREAT(r, q) = ThreatIData(r, q) + DeltaPowerTerms + DeltaNonPowerTerms
                    THREAT(r, q) = AMAX(0, Amin(100, THREAT(r, q)))

                    THREATPred = ThreatIPred(r, q) + DeltaPowerTerms + DeltaNonPowerTerms
                    THREATPred = AMAX(0, Amin(100, THREATPred))

                    THREAT(r, q) = ConvergeOverTime(THREAT(r, q), THREATPred, wpthrconv)
                Else
                    THREAT(r, q) = 0.0
                End If
            Next r
        Next q
        'THREATSENT() and THREATREC()
        For q = 1 To NR
            THREATSENT(q) = 0.0
            For r = 1 To NR
                ' Threats combine like independent probabilities: each adds its percentage of the
                ' headroom left. Two threats of 50 give 50 + 0.5*50 = 75, so the total never
                ' exceeds 100.
                THREATSENT(q) = THREATSENT(q) + (THREAT(q, r) / 100) * (100 - THREATSENT(q))
            Next r
        Next q
        For r = 1 To NR
            THREATREC(r) = 0.0
            For q = 1 To NR
                ' Received threat combines each column of THREAT in the same way.
                THREATREC(r) = THREATREC(r) + (THREAT(q, r) / 100) * (100 - THREATREC(r))
            Next q
        Next r

        If actreaon > 0.5 Then
            ' threat modify of mil%GDP
            For q = 1 To NR
                ' The reaction-weighted threat a region receives is compared with its initial sum.
                ' Adding 10 to both damps the ratio when threats are small, and the result is
                ' bounded to 0.5–2. For example, 30 against 10 with wpmilthr 1 gives 40/20 = 2.
                ' Regions whose initial sum is at or below 0.01 keep a multiplier of 1.
                sumthreat = 0.0
                For r = 1 To NR
                    sumthreat = sumthreat + THREAT(r, q) * reac(r, q)
                Next r
                If sumthreatI(q) > 0.01 Then
                    gkmul(q) = AMAX(0.5, Amin(2, ((sumthreat + 10) / (sumthreatI(q) + 10)) ^ wpmilthr))
                Else
                    gkmul(q) = 1
                End If
            Next q
        Else
            For q = 1 To NR
                gkmul(q) = 1
            Next q
        End If

        For q = 1 To NR
            ' GDP per capita is capped at 40 before each lookup. Historic mode reads different
            ' base-year tables for every share except government R&D. The results land in the
            ' shared gkcomp slots and in predrandd.
            If context.HistoricMode Then
                XYTABL("GDP/Capita (PPP) Versus Govt Exp R&D as % of GNP (2000) - linear", Amin(40, GDPPCP(q)), gkcomp(4), context)
                XYTABL("GDP/Capita (PPP) Versus R&D Total  as % of GNI (1980) - linear", Amin(40, GDPPCP(q)), predrandd, context)
                XYTABL("GDP/Capita (PPP) Versus Govt Exp Mil as % of GDP (1965) - linear", Amin(40, GDPPCP(q)), gkcomp(1), context)
                XYTABL("GDP/Capita (PPP) Versus Govt Exp Hlth as % of GDP (1990) - log", Amin(40, GDPPCP(q)), gkcomp(2), context)
                XYTABL("GDP/Capita (PPP) Versus Govt Exp Educ as % of GDP (1960) - log", Amin(40, GDPPCP(q)), gkcomp(3), context)
            Else
                XYTABL("GDP/Capita (PPP) Versus Govt Exp R&D as % of GNP (2000) - linear", Amin(40, GDPPCP(q)), gkcomp(4), context)
                XYTABL("GDP/Capita (PPP 2005) Versus R&D Total  as % of GDP (2009) Linear", Amin(40, GDPPCP(q)), predrandd, context)
                XYTABL("GDP/Capita (PPP) Versus Govt Exp Mil as % of GDP (2000) - linear", Amin(40, GDPPCP(q)), gkcomp(1), context)
                XYTABL("GDP/Capita (PPP) Versus Govt Exp Hlth as % of GDP (2000) - log", Amin(40, GDPPCP(q)), gkcomp(2), context)
                XYTABL("GDP/Capita (PPP) Versus Govt Exp Educ as % of GDP (2002) - log", Amin(40, GDPPCP(q)), gkcomp(3), context)
            End If
            predrandd *= randdexpm(q)
            ' Category 7 has no table here and takes its initial share directly.
            gkcomp(7) = igk(q, 7)

            For r = 1 To NGovExp
                ' Each table value is multiplied by the region's initial ratio gkri. That ratio is
                ' moved toward 1 by ConvergeOverTime with a horizon of 75.
                GKShift = ConvergeOverTime(gkri(q, r), 1.0, 75)
                gk(q, r) = gkcomp(r) * GKShift 'gkcomp are value (scaled) from smoothed scatter plots
            Next r

            'GDS water and sanitation component
            govconwb(q) = XWBFLOWS(q, 1) + XWBFLOWS(q, 2)
            For r = 1 To NGovExp
                gdswb(q, r) = 0
            Next r
            gdswb(q, 3) = XWBFLOWS(q, 1) 'Education Expend for Access
            gdswb(q, 2) = XWBFLOWS(q, 2) 'Health Expend for Access

            ' Targets interpolate linearly from the initial share toward the target share until
            ' the target year, which defaults to 10, then hold at the target. The share is floored
            ' at 0.01. For example, initial 2, target 4, target year 10 and IY 5 give 2 + 4*2/9 ≈
            ' 2.89 percent of GDP.
            Dflt_GDS_Trgt_Yr = 10
            For r = 1 To NGovExp
                If gdstrgtval(q, r) > 0 Then
                    Trgt_Yr = CInt(gdstrgtyr(q, r))
                    If Trgt_Yr = 0 Then Trgt_Yr = Dflt_GDS_Trgt_Yr
                    If Trgt_Yr >= IY Then
                        GDSTrgtPcnt = AMAX(0.01, igk(q, r) + (IY - 1) * (gdstrgtval(q, r) - igk(q, r)) / (Trgt_Yr - 1))
                    Else
                        GDSTrgtPcnt = gdstrgtval(q, r)
                    End If
                    GDSTrgt(q, r) = GDP(q) * GDSTrgtPcnt / 100
                Else
                    GDSTrgt(q, r) = 0
                End If
            Next r

            ' Military is the only category scaled by the threat multiplier gkmul. With the
            ' constant switch on, it stays at its initial share of GDP.
            If gdscnstsw(q, 1) = 0 Then
                GDS(q, 1) = GDP(q) * gk(q, 1) / 100 * gdsm(q, 1) * gkmul(q)
            Else
                GDS(q, 1) = GDP(q) * igk(q, 1) / 100
            End If
            For r = 2 To NGovExp
                If gdscnstsw(q, r) = 0 Then
                    ' Categories 2, 3, 5 and 6 skip gdsm here; their multipliers are applied only
                    ' in the normalization branch. The health and education values set here become
                    ' the non-demand side of the gdsbudgetprotec blends below.
                    If r <> 3 And r <> 5 And r <> 6 And r <> 2 Then
                        ' no reaction to GNP or threat for all but military
                        GDS(q, r) = GDP(q) * gk(q, r) / 100 * gdsm(q, r) + gdswb(q, r)
                    Else
                        GDS(q, r) = GDP(q) * gk(q, r) / 100 + gdswb(q, r)
                    End If
                Else
                    ' Under the constant switch, health and education use the ratios healthgdpri
                    ' and educgdpri directly, with no division by 100.
                    If r = 2 Then
                        'Replacing health and education by technoburst
                        GDS(q, r) = GDP(q) * healthgdpri(q)
                    ElseIf r = 3 Then
                        GDS(q, r) = GDP(q) * educgdpri(q)
                    Else
                        GDS(q, r) = GDP(q) * igk(q, r) / 100
                    End If
                End If
            Next r
            ' The same table is read at current income and at GDPPCIP income. Their ratio scales
            ' the region's initial R&D share by how much the table value has moved. The 0.0001
            ' floor guards a zero reference value.
            XYTABL("GDP/Capita (PPP) Versus Govt Exp R&D as % of GNP (2000) - linear", Amin(40, GDPPCP(q)), RandDComp, context)
            XYTABL("GDP/Capita (PPP) Versus Govt Exp R&D as % of GNP (2000) - linear", Amin(40, GDPPCIP(q)), RandDComp2, context)

            RandDMul = RandDComp / AMAX(0.0001, RandDComp2)
            RandDGDP = RandDI(q) * RandDMul

            RandDGDP = ConvergeOverTime(RandDGDP, RandDComp, 1000)

            If gdscnstsw(q, 4) = 0 Then
                GDS(q, 4) = RandDGDP * GDP(q) / 100 * gdsm(q, 4)
            Else
                GDS(q, 4) = GDP(q) * igk(q, 4) / 100
            End If

            ' calculate R&D as % of resources. ( declareVars.RANDDEXP collected in satisfaction in GOVCT)
            If RandDExpSh(q) > 0 Then
                RANDDEXP(q) = predrandd + ConvergeOverTime(RandDExpSh(q), 0.0, 1200)
            Else
                RANDDEXP(q) = predrandd + ConvergeOverTime(RandDExpSh(q), 0.0, 400)
            End If

            ' Compute Infrastructure
            cInfraCostGDSInfraRI = 1.0 + ConvergeOverTime1(InfraCostGDSInfraRIShift(q), 0.0, 70)
            InfraCostGDSInfraRI(q) = cInfraCostGDSInfraRI
            InfraTotDemand = CalcInfraBudgetDemand(q)
            DemandCalcInfra = InfraTotDemand * InfraCostGDSInfraRI(q)
            If infrafinon = 1 Then
                If gdscnstsw(q, 5) = 0 Then
                    GDS(q, 5) = DemandCalcInfra
                Else
                    GDS(q, 5) = GDP(q) * igk(q, 5) / 100
                End If

                If gdscnstsw(q, 6) = 0 Then
                    ' The other infrastructure share, in percent of GDP, is a log function of GDP
                    ' per capita at PPP, so GDPPCP must be positive. It is scaled by the region's
                    ' converged initial ratio.
                    GDS(q, 6) = 1.8162 + 0.061 * Log(GDPPCP(q))

                    GKShift = ConvergeOverTime(gkri(q, 6), 1.0, 200)
                    GDS(q, 6) = GDS(q, 6) * GKShift
                    GDS(q, 6) = GDS(q, 6) / 100 * GDP(q)
                Else
                    GDS(q, 6) = GDP(q) * igk(q, 6) / 100
                End If
                DemandCalcInfraOther = GDS(q, 6)
            Else
                GDS(q, 5) = 0.0
                DemandCalcInfra = 0.0
                GDS(q, 6) = 0.0
            End If

            'ED - ED
            cEdCostGDSEdRI = 1.1 + ConvergeOverTime1(EdCostGDSEdRIShift(q), 0.0, 70)
            ' The education cost ratio can move at most 1 percent per year. For example, a
            ' previous value of 1.20 and a computed value of 1.30 give 1.212.
            EdCostGDSEdRI(q) = AMAX(EdCostGDSEdRI(q) * 0.99, Amin(EdCostGDSEdRI(q) * 1.01, cEdCostGDSEdRI))

            ' Education demand is last year's total cost, grown by initial GDP growth converged
            ' toward zero. Spending above demand has its surplus passed to ConvergeOverTime1
            ' toward zero. A shortfall closes only by the protected fraction: protection 0.6,
            ' demand 100 and current 80 give 92.
            EcGrTerm = ConvergeOverTime(igdpr(q), 0, 50)
            DemandCalc = SEdTotCost(q) * (1.0 + EcGrTerm) * EdCostGDSEdRI(q)
            If gdscnstsw(q, 3) = 0 Then
                If GDS(q, 3) > DemandCalc Then
                    diff = GDS(q, 3) - DemandCalc
                    diff = ConvergeOverTime1(diff, 0.0, 70)
                    GDS(q, 3) = DemandCalc + diff
                    NoSurplus = False
                Else
                    GDS(q, 3) = DemandCalc * gdsbudgetprotec(q, 3) + GDS(q, 3) * (1.0 - gdsbudgetprotec(q, 3))
                End If
            End If

            'HL - HL
            ' Improvement 2: GDS demand for Health is based on change in heath costs per capita and an updated estimate of private consumer health expenditure by country
            HLEXPENDPRIV(q) = SHLCOST(q) * PrivExpToCost(q)
            ' Public health demand is last year's cost, minus the private share, grown by a
            ' smoothed cost growth rate. That rate is seeded from initial GDP growth on the first
            ' call. It updates only when the cost two periods back is positive.
            If IY = 2 Then
                HlGrTerm(q) = igdpr(q)
            Else
                If SHLCOST2(q) > 0 Then HlGrTerm(q) = 0.8 * HlGrTerm(q) + 0.2 * (SHLCOST(q) - SHLCOST2(q)) / SHLCOST2(q)
            End If
            DemandCalc = SHLCOST(q) * (1.0 + HlGrTerm(q)) * (1.0 - PrivExpToCost(q))
            If gdscnstsw(q, 2) = 0 Then
                GDS(q, 2) = DemandCalc * gdsbudgetprotec(q, 2) + GDS(q, 2) * (1.0 - gdsbudgetprotec(q, 2))
            End If
            ' If GDSNormalize is 1 (yes), relax RandD so GDS does not exceed nominal percent of GDP
            ' Not sure why, but we do not adjust health or education in this way
            If gdsnormalize <> 1 Then
                ' Both branches remove the government R&D share, with gdsm divided out, before any
                ' rescaling. After normalization the actual share is added back, so RANDDEXP
                ' reflects the final government R&D amount.
                RANDDEXP(q) = RANDDEXP(q) - GDS(q, 4) / AMAX(0.001, GDP(q)) * 100 / gdsm(q, 4)  ' take out predrandd since Shifts cannot be accumulated indifinitely
            End If
            If gdsnormalize = 1 Then
                RANDDEXP(q) = RANDDEXP(q) - GDS(q, 4) / AMAX(0.001, GDP(q)) * 100 / gdsm(q, 4)
                ' The health, education and infrastructure multipliers apply only here, before the
                ' categories compete for the budget.
                GDS(q, 5) = GDS(q, 5) * gdsm(q, 5)
                GDS(q, 6) = GDS(q, 6) * gdsm(q, 6)
                GDS(q, 3) = GDS(q, 3) * gdsm(q, 3)
                GDS(q, 2) = GDS(q, 2) * gdsm(q, 2)

                ' First redistribute for maintained categories and calculate new GOVCONRED for reduced spread
                For r = 1 To NGovExp 'set limits on maintained categories
                    ' Targeted categories are pinned to their interpolated targets. Non-constant
                    ' categories are then clamped to the range 0 to GOVCON before the total is
                    ' taken.
                    If gdstrgtval(q, r) > 0 Then
                        GDS(q, r) = GDSTrgt(q, r)
                    End If
                Next r
                GTOT = 0
                For r = 1 To NGovExp
                    If gdscnstsw(q, r) = 0 Then
                        GDS(q, r) = AMAX(0, Amin(GOVCON(q), GDS(q, r)))
                    End If
                    GTOT += GDS(q, r)
                Next r
                ' If the total exceeds the budget, GOVCON moves toward it by the fraction
                ' govconswing. If the total still exceeds GOVCON, budget-protected fractions are
                ' also shielded from cuts.
                If GTOT > GOVCON(q) Then GOVCON(q) = GOVCON(q) * (1.0 - govconswing) + GTOT * govconswing
                If GTOT > GOVCON(q) Then ' LET Cat and Budget reduce more
                    For r = 1 To NGovExp ' Set Aside Gov Constant & Budget-Protected
                        gdssetaside(r) = 0.0
                        If gdstrgtval(q, r) > 0 Or gdscnstsw(q, r) > 0 Then
                            gdssetaside(r) = GDS(q, r)
                        Else
                            If gdsbudgetprotec(q, r) > 0 Then gdssetaside(r) = GDS(q, r) * Amin(1, gdsbudgetprotec(q, r))
                        End If
                    Next r
                Else
                    'RESET Cat only (Gov Budget not reduced since total GDS less than Total Gov Budget)
                    For r = 1 To NGovExp ' Set Aside Gov Constant & Budget-Protected
                        gdssetaside(r) = 0.0
                        If gdstrgtval(q, r) > 0 Or gdscnstsw(q, r) > 0 Then gdssetaside(r) = GDS(q, r)
                    Next r
                End If
                Tot_SetAside = 0.0
                For r = 1 To NGovExp 'Remove from Budget and total Set Aside
                    GDS(q, r) = GDS(q, r) - gdssetaside(r)
                    Tot_SetAside += gdssetaside(r)
                Next r
                ' The remaining categories are rescaled to fill what is left of GOVCON, at least 1
                ' percent of it, and then the set-asides are added back. For example, GOVCON 100,
                ' set-asides 30 and a remaining total of 50 scale each remaining category by 70/50
                ' = 1.4. Scaling works upward too when demand is below the budget.
                GOVCONRed = AMAX(0.01 * GOVCON(q), GOVCON(q) - Tot_SetAside)
                GTOT -= Tot_SetAside
                If GTOT >= 0 Then
                    For r = 1 To NGovExp
                        If GTOT > 0 Then GDS(q, r) = GDS(q, r) / AMAX(0.001, GTOT) * GOVCONRed
                        GDS(q, r) += gdssetaside(r) 'Add back the Cat & Budget Protected set-asides.
                    Next r
                Else
                    ' If the remaining total is negative, every category, set-asides included, is
                    ' scaled proportionally to GOVCON.
                    GTOT = 0.0
                    For r = 1 To NGovExp
                        GDS(q, r) += gdssetaside(r)
                        GTOT += GDS(q, r)
                    Next r
                    For r = 1 To NGovExp
                        GDS(q, r) = GDS(q, r) / AMAX(0.001, GTOT) * GOVCON(q)
                    Next r
                End If
                HLEXPEND(q) = GDS(q, 2) + HLEXPENDPRIV(q) ' HLEXPEND is dollar terms - can be used in GDS as reversal of health expenditure
            End If
            ' Reset RANDDEXP(q) to reflect actual expenditure      
            RANDDEXP(q) = RANDDEXP(q) + GDS(q, 4) / AMAX(0.001, GDP(q)) * 100
            SRANDDEXP(q) = RANDDEXP(q)

            ' The mortality multiplier falls as the public health share rises above its initial
            ' ratio. With elashc 2, a share up by 0.01 gives 0.98. The 0.5 floor is applied after
            ' SMORTMG is stored, so the smoothing memory itself is not floored.
            MORTMG(q) = 1 - (GDS(q, 2) / GDP(q) - healthgdpri(q)) * elashc
            If IY = 2 Then
                SMORTMG(q) = MORTMG(q)
            Else
                MORTMG(q) = MORTMG(q) * 0.2 + SMORTMG(q) * 0.8
                SMORTMG(q) = MORTMG(q)
            End If
            If MORTMG(q) < 0.5 Then MORTMG(q) = 0.5

            SGDSMil(q) = GDS(q, 1)
            SGDSRandD(q) = GDS(q, 4)
            ' With a health multiplier of at least 1, the stored health share can only ratchet
            ' upward.
            If gdsm(q, 2) >= 1 Then
                sHlthExpPcntGDP(q) = AMAX(GDS(q, 2) / GDP(q) * 100, sHlthExpPcntGDP(q))
            Else
                sHlthExpPcntGDP(q) = GDS(q, 2) / GDP(q) * 100
            End If

        Next q

        ComputeDrugs(context)
        For q = 1 To NR
            ' Nuclear and conventional power are depreciating stocks plus this year's military
            ' spending, split between them by nmilf. cpowf falls linearly from cpowldcf at zero
            ' GDP per capita to 1 at 10 and above: with cpowldcf 3, GDPPC 5 gives 2.
            NPOW(q) = SNPOW(q) * (1 - drnpow) + GDS(q, 1) * nmilf(q) * npowf 'econ 2 aug 2008
            cpowf(q) = cpowldcf - (cpowldcf - 1) * Amin(10, GDPPC(q)) / 10.0
            CPOW(q) = SCPOW(q) * (1 - drcpow) + GDS(q, 1) * (1 - nmilf(q)) * cpowf(q)


            NPOW(q) = AMAX(0, Amin(NPOW(q), 100000))
            CPOW(q) = AMAX(0, Amin(CPOW(q), 100000))

            ' Warhead additions accumulate without smoothing and are bounded to the range 0 to
            ' 900000.
            GOVNUCWP(q) += govnucwpadd(q)
            GOVNUCWP(q) = AMAX(0, Amin(GOVNUCWP(q), 900000))

            SGOVNUCWP(q) = GOVNUCWP(q) 'note not a smoothed update
        Next q
        WNPOW = 0
        WCPOW = 0
        For q = 1 To NR
            ' The stocks and world totals are stored as next year's starting values.
            SNPOW(q) = NPOW(q)
            SCPOW(q) = CPOW(q)
            WNPOW += NPOW(q)
            WCPOW += CPOW(q)
        Next q
        SWNPOW = WNPOW
        SWCPOW = WCPOW

        'conventional war
        For q = 1 To NR
            For r = 1 To NR
                ' War probability is the pair's base plus the larger of its two directed threats
                ' times wpthrwar, capped at 100 percent.
                ThreatTerm = AMAX(THREAT(q, r), THREAT(r, q)) * wpthrwar
                'note currently threat does not accumulate, it is set each period and only used as an incrementor 
                'need to set adjustment variable to accumulate threat
                CWARPB(q, r) = cwarbase(q, r) + ThreatTerm
                CWARPB(q, r) = Amin(100, CWARPB(q, r))
            Next r
        Next q
        'set up war matrices
        For q = 1 To NR : For r = 1 To NR
                ' War flags are cleared each year; ongoing wars are restored below from LenWar.
                CWAR(q, r) = 0
                NWAR(q, r) = 0
            Next r : Next q
        ' Compute conventional war
        For q = 1 To NR
            For r = 1 To NR
                ' In VB, And binds tighter than Or. So cwarf of 100 or more starts war on any
                ' off-diagonal pair, ignoring the no-war period. Otherwise the random draw must
                ' fall below CWARPB and the no-war timer must have expired. waron below 0.1 blocks
                ' new wars.
                Cond2 = (cwarf >= (100) Or CWARPB(q, r) > (Rnd * 100) And nowarper(q, r) < 1) And (q <> r)
                If waron < 0.1 Then Cond2 = False
                If LenWar(q, r) > 0 Then
                    CWAR(q, r) = 1 '""CONTINUINING ""WAR
                    CWAR(r, q) = 1 '""mirror war

                ElseIf Cond2 Then 'War becomes true
                    CWAR(q, r) = 1
                    CWAR(r, q) = 1

                    ' Rnd lies in [0,1) and Convert.ToInt32 rounds to the nearest integer. Wars
                    ' therefore last 1 to 7 years, and the no-war periods drawn below last 1 to
                    ' 13.
                    LenWar(q, r) = Convert.ToInt32(Rnd * 6) + 1
                    LenWar(r, q) = LenWar(q, r)
                End If

                ' Timers are decremented only when q ≤ r and then mirrored, so each pair counts
                ' down once per year. A no-war period is drawn in a war's last year.
                If LenWar(q, r) > 0 And q <= r Then 'War ongoing
                    If LenWar(q, r) = 1 Then 'last year of war
                        nowarper(q, r) = Convert.ToInt32(Rnd * 12) + 1
                        nowarper(r, q) = nowarper(q, r)
                    End If
                    LenWar(q, r) = LenWar(q, r) - 1 'Make war timer go down
                    LenWar(r, q) = LenWar(q, r)
                End If

                If nowarper(q, r) > 0 And q <= r Then
                    nowarper(q, r) = nowarper(q, r) - 1
                    nowarper(r, q) = nowarper(q, r)
                End If

                ' The nuclear probability is zero without conventional war, and zero when both
                ' sides have NPOW below 1. A nuclear war clears the conventional timer and sets a
                ' 10-year no-war period.
                NWARPB(q, r) = CWAR(q, r) * cwarsv * nwarf * 100
                If NPOW(q) < 1 And NPOW(r) < 1 Then NWARPB(q, r) = 0

                If nwarf >= (100) Or NWARPB(q, r) > (Rnd * 100) Then 'NUCLEAR WAR BEGINS
                    NWAR(q, r) = 1 '""NUCLEAR ""WAR""
                    NWAR(r, q) = 1 '""NUCLEAR ""WAR""
                    nowarper(q, r) = 10
                    nowarper(r, q) = 10
                    LenWar(q, r) = 0
                    LenWar(r, q) = 0
                End If
            Next r
        Next q
        'if one is at war all allies are
        For q = 1 To NR
            For r = 1 To NR
                ' Allies of q join against r, and allies of r join against q, taking the same
                ' remaining duration. CWAR changes while the loop runs, so cells set ahead of the
                ' loop can pull allies of allies in during the same pass.
                If CWAR(q, r) = 1 Then
                    For s = 1 To NR
                        If q <> s And ally(q, s) = 1 Then
                            CWAR(s, r) = 1
                            CWAR(r, s) = 1
                            LenWar(s, r) = LenWar(q, r)
                            LenWar(r, s) = LenWar(q, r)
                        End If
                    Next s
                    For s = 1 To NR
                        If r <> s And ally(s, r) = 1 Then
                            CWAR(s, q) = 1 '""WAR""
                            CWAR(q, s) = 1
                            LenWar(s, q) = LenWar(q, r)
                            LenWar(q, s) = LenWar(q, r)
                        End If
                    Next s
                End If
            Next r
        Next q 'end of DOMESTIC SOCIAL POLITICS FOR THE MAJOR POWERS


        'Human Traffic model
        For q = 1 To NR
            ' Human Traffic Prevalence Index ( counter-intuitive - larger number shows less trafficking)
            AnalFunc("Human Traffic Prevalence (2015)", {POP(q), GOVEFFECT(q)}, Est, {"POP", "GOVEFFECT"}, context)
            ' Each index is a regression estimate plus a shift converged toward zero, clamped to
            ' the range 0 to 100.
            HTCTPI(q) = Est + ConvergeOverTime(HTCTPIShift(q), 0.0, 100)
            HTCTPI(q) = Amin(AMAX(HTCTPI(q), 0.0), 100.0)

            ' Human Traffic Government Response Index ( counter-intuitiv - larger number shows less trafficking)
            AnalFunc("Government response to trafficking (2015)", {POP(q), DEMOCPOLITY(q), SEdSecEnrGFem(q)}, Est, {"POP", "POLITYCOMBINED", "EDSECENROLLGROSSFEMALE"}, context)
            HTCGRI(q) = Est + ConvergeOverTime(HTCGRIShift(q), 0.0, 100)
            HTCGRI(q) = Amin(AMAX(HTCGRI(q), 0.0), 100.0)
        Next q

        ' END OF SOCIOPOL FOR GOVERNMENT EXPENDITURES (RESULTING FROM RULES)

        IfsIntlPolAllSteps(context)
    End Sub

End Module
