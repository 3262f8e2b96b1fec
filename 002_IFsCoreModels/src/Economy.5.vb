Option Strict Off
Option Explicit On

Imports IFs.Data

Partial Public Module Economy

    '*************************************************************************************
    '*  First International (Trade) Block for all forecast years
    '*  Purpose: Calculates Active Current Account, Reserves, International Indebtness,
    '*   Real Per Capita Income Gaps and Terms of Trade
    '*************************************************************************************
    Public Sub IFsEcoIntl1AllYears(context As IForecastContext)

        Dim Sctr, Rgn1, Rgn2 As Integer
        Dim NRPPA As Single

        '***************************************************************
        '      Calculate Regional pps Exports and Imports
        '***************************************************************
        For R = 1 To NR
            XRPA(R) = 0.0#
            MRPA(R) = 0.0#
            For Sctr = 1 To NSec
                XRPA(R) = XRPA(R) + XS(R, Sctr) * WP(Sctr)
                MRPA(R) = MRPA(R) + MS(R, Sctr) * WP(Sctr)
            Next Sctr
        Next R

        '*********************************************************************

        '   Adjust Exports and Imports for Barter Trade,
        '   Choose higher of exports or imports as basis for Real Per Capita Baseline
        '   Also set Real Terms of Trade

        Dim TotX, TotM As Single


        TotX = 0.0#
        TotM = 0.0#
        ' The floor of 0.1 keeps the multiplications and divisions below finite, so the barter
        ' adjustment can never scale a flow by more than a factor of 10.
        termtrm = AMAX(0.1, termtrm)
        For R = 1 To NR
            ' Regions below NSDiv get exports raised and imports lowered by termtrm, and regions
            ' at or above it get the reverse.
            If GDPPCI(R) < NSDiv Then
                XRPA(R) = XRPA(R) * termtrm
                MRPA(R) = MRPA(R) / termtrm
            Else
                XRPA(R) = XRPA(R) / termtrm
                MRPA(R) = MRPA(R) * termtrm
            End If
            TotX = TotX + XRPA(R)
            TotM = TotM + MRPA(R)
        Next R

        TotX = AMAX(0.01, TotX)
        TotM = AMAX(0.01, TotM)
        ' World trade is taken as the mean of world exports and imports. With TotX = 90 and TotM =
        ' 110, NRPPA is 100.
        NRPPA = (TotM + TotX) / 2.0F
        WTRADE = NRPPA / WGDP * 100.0F

        '*********************************************************************

        Dim TotAid, TotAidLP As Single

        '    Adjust Exports and Imports for World Trade

        TotAid = 0
        TotAidLP = 0
        For R = 1 To NR
            ' This rescales every region so that world exports and world imports each sum to
            ' NRPPA. In the 90/110 example, exports are scaled by 100/90 and imports by 100/110.
            XRPA(R) = XRPA(R) / AMAX(0.01, TotX) * NRPPA
            MRPA(R) = MRPA(R) / AMAX(0.01, TotM) * NRPPA
            TRADEBAL(R) = X(R) - M(R)
            SExRate(R) = EXRATE(R)


            ' In the first year aidlp keeps its current value. Later years recompute it, clamped
            ' to the range 0 to 1.
            If IY > 1 Then
                aidlp(R) = AMAX(0.0F, Amin(1.0F, AIDLPI(R) * aidlpm))
            End If


            If AID(R) > 0.0 Then
                TotAid = TotAid + AID(R)
                TotAidLP = TotAidLP + AID(R) * aidlp(R)
            End If
        Next R
        ' This is the AID-weighted mean of aidlp over regions with positive AID. If no region has
        ' positive AID, the result is 0.
        WorldAidLP = TotAidLP / AMAX(0.001, TotAid)

        '*********************************************************************

        Dim TotGovDebt As Single
        Dim IntPayments As Single
        Dim TotPriv As Single
        Dim TotGov As Single


        '    Calculate After Tax Current Account Balance and Debt Service Payments

        For R = 1 To NR
            '    Calculate interest payments/receipts

            ' First take debt which has principal and service payments
            ' (Public LT and Private MLT debt)
            TotPriv = XIMFCREDIT(R) + XWBLOANS(R)
            TotGov = XFIRMDEBT(R)
            ' Now take govt debt which only has service payments
            TotGovDebt = XGOVTDEBT(R)
            ' All three debt stocks are charged the same rate, lintr.
            IntPayments = TotPriv * lintr + TotGov * lintr + TotGovDebt * lintr

            ' Compute "After Tax" active current account by adding aid, secondary impots, and workers remittance
            ' to the trade balance
            CURACT(R) = TRADEBAL(R) + AID(R) + XWORKREMIT(R)
            For Sctr = 1 To NSec
                CURACT(R) = CURACT(R) + SMTariffRev(R, Sctr)
            Next

            ' SSCurActRGDP must be read from SCurActRGDP before SCurActRGDP is overwritten below,
            ' so that it holds last year's ratio. In year 1 both hold the current ratio.
            If IY = 1 Then
                SSCurActRGDP(R) = CURACT(R) / GDPPOT(R)
            Else
                SSCurActRGDP(R) = SCurActRGDP(R)
            End If

            SCurActRGDP(R) = CURACT(R) / GDPPOT(R)

            ' Compute current account components
            CURACTNETPRI(R) = -IntPayments / GDPPOT(R) * 100.0F
            ' Net secondary includes aid (in), worker remittance (in), tariff revenue (out)
            CURACTNETSEC(R) = (AID(R) + XWORKREMIT(R)) / GDPPOT(R) * 100.0F
            For Sctr = 1 To NSec
                CURACTNETSEC(R) = CURACTNETSEC(R) + SMTariffRev(R, Sctr) / GDPPOT(R) * 100.0F
            Next
            ' Compute active current account
            ' This is alternative approach to CURACT
            ' The trade balance is not philosophically consistent with a national accounting approach
            ' It does not, however, eliminate intraregional trade so that it has the same basis as the FIC approach
            CURACTDATATOP(R) = TRADEBAL(R) / GDPPOT(R) * 100.0F + CURACTNETPRI(R) + CURACTNETSEC(R)

            ' Compute autonomous adjustment forced by reaching debt ratio limit using this approach
            If IY = 1 Then
                ' In the first year the stored stocks are seeded from XNFA and XNIIP. Later years
                ' build on them.
                SXNFA(R) = XNFA(R)
                SXNIIP(R) = XNIIP(R)
            Else
                ' XNFA accumulates CURACTDATATOP, which is in percent-of-GDPPOT units.
                XNFA(R) = SXNFA(R) + CURACTDATATOP(R)
                SXNFA(R) = XNFA(R)
                ' This must run before sxdebtrpa is replaced, so that it records the previous
                ' year's debt as a percent.
                ssxdebtrpapercent(R) = sxdebtrpa(R) / GDPPOT(R) * 100.0F
                ' A current account surplus reduces the debt stock, and a deficit adds to it.
                XDEBTRPA(R) = sxdebtrpa(R) - CURACT(R)

                sxdebtrpa(R) = XDEBTRPA(R)
                XNIIP(R) = SXNIIP(R) + (XPORTFOUT(R) - XPORTFIN(R) + XFDIFOUT(R) - XFDIFIN(R)) / GDPPOT(R) * 100.0F
                SXNIIP(R) = XNIIP(R)
            End If

            '***************************************************************
            '     Calculate Reserves and Exchange Rates
            '***************************************************************

            Dim CurRsrv As Single
            Dim AutoCurAdj As Single

            ' The reserve ratio, in percent of GDPPOT, is passed to ConvergeOverTime with a target
            ' of 15 and rate govfinconv.
            CurRsrv = ConvergeOverTime(SXReserves(R) / GDPPOT(R) * 100.0F, 15.0F, govfinconv)
            AutoCurAdj = CurRsrv / 100.0F * GDPPOT(R) - SXReserves(R)
            ' XRESERVES keeps its year-1 value, and only later years overwrite it.
            If IY >= 2 Then
                XRESERVES(R) = CurRsrv
            End If
            SXReserves(R) = CurRsrv / 100.0F * GDPPOT(R)
            LIQUIDITY(R) = CURACT(R) / AMAX(0.001, SXReserves(R)) * 100.0F
            ' The value -9999 marks regions whose reserves are below 0.001.
            If XRESERVES(R) < 0.001 Then LIQUIDITY(R) = -9999.0F

            ' Compute IMF and World Bank credit before forced current account adjustment
            Dim TotIMFCredit As Single

            TotIMFCredit = XIMFCRFIN(R) - XIMFCRFOUT(R) + XWBLNFIN(R) - XWBLNFOUT(R)
            ' This financing gap is the current account deficit less net IMF and World Bank credit
            ' inflows. It is added to the government debt stock in IFsEcoIntl2AllYears.
            XGOVTDEBTBF(R) = -CURACT(R) - TotIMFCredit

        Next R

        '***************************************************************
        '****       Calculate Real Per Capita GDP Gaps              ****
        '***************************************************************

        Dim OGDP, HGDP, OPop, HPop As Single
        Dim NCom, OGDPWt, NNonCom, SNonCom, NNonComV, SNonComV As Single

        ' CALCULATE THE POSITION OF NON-COMMODITY VS COMMODITY PRODUCTION
        ' IN THE GLOBAL ECONOMY, NEEDED FOR TOT CALC

        Dim BasePPC, BaseRatio As Single

        OGDP = 0.0#
        HGDP = 0.0#
        OPop = 0.0#
        HPop = 0.0#
        NCom = 0.0#
        OGDPWt = 0.0#
        NNonCom = 0.0#
        SNonCom = 0.0#
        NNonComV = 0.0#
        SNonComV = 0.0#
        For R = 1 To NR
            ' Export values are deflated or inflated by termtrm in the same direction as the
            ' barter adjustment above.
            BasePPC = EXRATE(R) / termtrm
            BaseRatio = EXRATE(R) * termtrm
            For Sctr = 1 To NSec
                NCom = NCom + ZS(R, Sctr)
                If GDPPCI(R) >= NSDiv Then
                    NNonCom = NNonCom + XS(R, Sctr)
                    NNonComV = NNonComV + XS(R, Sctr) * PRI(R, Sctr) * BasePPC
                Else
                    SNonCom = SNonCom + XS(R, Sctr)
                    SNonComV = SNonComV + XS(R, Sctr) * PRI(R, Sctr) * BaseRatio
                End If
            Next Sctr
        Next R


        ' CALCULATE NORTH HIGH AND LOW INCOME RATIOS


        '' GDPPC HOLD IS GDP PER CAPITA WITHOUT THE MILLIONS
        For R = 1 To NR
            ' The test here is strictly greater than NSDiv, so a region exactly at NSDiv is
            ' counted with HPop and HGDP.
            If (GDPPCI(R) > NSDiv) Then
                OPop = OPop + POP(R)
                OGDP = OGDP + GDP(R)
            Else
                HPop = HPop + POP(R)
                HGDP = HGDP + GDP(R)
            End If
            gdppchold(R) = GDPPOT(R) / AMAX(0.001, POP(R))
        Next R

        '  THIS SORTS THE REGIONS ACCORDING TO THEIR PER CAPITA GDP RANK
        Dim GDPMIN, GDPLOW As Single
        Dim GDPREG As Integer
        ' This is a selection sort. Each pass takes the lowest remaining value and then overwrites
        ' it with twice GDPMIN so it is never picked again. Afterwards gdppchold holds only those
        ' markers, and gdppcrank(1) is the poorest region. The sort requires every per capita
        ' value to be at most GDPMIN, and ties go to the highest region index.
        GDPMIN = 100000000.0#
        For Rgn1 = 1 To NR
            GDPLOW = GDPMIN
            For Rgn2 = 1 To NR
                If (gdppchold(Rgn2) <= GDPLOW) Then
                    GDPLOW = gdppchold(Rgn2)
                    GDPREG = Rgn2
                End If
            Next Rgn2
            gdppcrank(Rgn1) = GDPREG
            gdppchold(GDPREG) = Math.Abs(GDPMIN * 2.0F)
        Next Rgn1
        Dim RatioSum, GDPsum, PopSum, GDPRsum, Popfrac As Single

        RatioSum = 0.0#
        GDPsum = 0.0#
        PopSum = 0.0#
        GDPRsum = 0.0#
        Dim WPoP15 As Single
        ' The value is 10 percent of WPOP.
        WPoP15 = 0.1 * WPOP
        Dim Popc As Single
        Popc = 0
        For Rgn1 = 1 To NR
            ' Regions are taken from the poorest upward until the population slice reaches WPoP15.
            ' The last region counts only partly.
            If Popc + POP(gdppcrank(Rgn1)) < WPoP15 Then
                GDPsum = GDPsum + GDPPOT(gdppcrank(Rgn1))
                PopSum = PopSum + POP(gdppcrank(Rgn1))
                Popc = Popc + POP(gdppcrank(Rgn1))
            Else
                ' With WPoP15 = 700, Popc = 600 and POP = 400, only a quarter of that region is
                ' counted.
                Popfrac = (WPoP15 - Popc) / AMAX(0.001, POP(gdppcrank(Rgn1)))
                GDPsum = GDPsum + GDPPOT(gdppcrank(Rgn1)) * Popfrac
                PopSum = PopSum + POP(gdppcrank(Rgn1)) * Popfrac
                Exit For
            End If
        Next Rgn1
        Popc = 0
        For Rgn1 = NR To 0 Step -1
            If Popc + POP(gdppcrank(Rgn1)) < WPoP15 Then
                RatioSum = RatioSum + GDPPOT(gdppcrank(Rgn1))
                GDPRsum = GDPRsum + POP(gdppcrank(Rgn1))
                Popc = Popc + POP(gdppcrank(Rgn1))
            Else
                Popfrac = (WPoP15 - Popc) / AMAX(0.001, POP(gdppcrank(Rgn1)))
                RatioSum = RatioSum + GDPPOT(gdppcrank(Rgn1)) * Popfrac
                GDPRsum = GDPRsum + POP(gdppcrank(Rgn1)) * Popfrac
                Exit For
            End If
        Next Rgn1
        ' This is the per capita GDPPOT of the richest slice divided by that of the poorest slice.
        NSGAPRTB = RatioSum / AMAX(0.001, GDPRsum) / (AMAX(0.001, GDPsum) / AMAX(0.001, PopSum))


        OGDP = OGDP / AMAX(OPop, 0.01)
        HGDP = HGDP / AMAX(HPop, 0.01)
        NSGAPR = OGDP / AMAX(HGDP, 0.01)
        NSGAPA = OGDP - HGDP

        '*******************************************************************
        '*     Calculate Terms of Trade for High-Income and Low-Income Regions
        '*******************************************************************

        ' CALCULATE TY and PAG Terms of Trade
        TERMTR = SNonComV * NNonCom / AMAX(SNonCom * NNonComV, 0.01)


        '*******************************************************************

        '   Calculate World Averages for GDPPC

        WGDPPC = WGDP / WPOP

    End Sub

    '*************************************************************************************
    '*  Second International (Trade) Block for all forecast years
    '*************************************************************************************
    Public Sub IFsEcoIntl2AllYears(context As IForecastContext)
        Dim XRDist, MRDist, FDiStockDist, FDIOutDist, ESum, KSum As Single
        Dim Sctr As Integer

        XRDist = 0.0# ' World X
        MRDist = 0.0# ' World M
        FDiStockDist = 0.0# ' World Inward FDI Stock
        FDIOutDist = 0.0# ' World Outward FDI Stock

        For R = 1 To NR
            XRDist = XRDist + XRPA(R)
            MRDist = MRDist + MRPA(R)
            FDiStockDist = FDiStockDist + XFDISTOCK(R)
            FDIOutDist = FDIOutDist + XFDISTOUT(R)
        Next R

        ' The world trade-to-GDP ratio is the benchmark each region's openness is measured
        ' against.
        TradeBenchI = (XRDist + MRDist) / WGDP
        FDIBenchI = (FDIOutDist + FDiStockDist) / WGDP


        For R = 1 To NR
            ESum = (XRPA(R) + MRPA(R)) / GDPPOT(R) / TradeBenchI
            ' In historic mode only trade counts. Otherwise FDI is weighted twice as heavily as
            ' trade. With ESum = 1.2 and KSum = 0.9, the result is (1.2 + 1.8) / 3 * 100 = 100.
            If context.HistoricMode Then
                KSum = 0.0#
                ECONINTEG(R) = ESum * 100.0F
            Else
                KSum = (XFDISTOCK(R) + XFDISTOUT(R)) / GDPPOT(R) / AMAX(0.001, FDIBenchI)
                ECONINTEG(R) = (ESum + 2.0F * KSum) / 3.0F * 100.0F
            End If
        Next R

        '   Scale EconInteg
        If IY = 1 Then
            ' Base-year values are captured only in year 1, and ScaleMeOrig scales against them in
            ' every year. NR + 1 copies indices 0 through NR.
            Array.Copy(ECONINTEG, EconIntegI, NR + 1)
        End If
        ScaleMeOrig(ECONINTEG, EconIntegI)


        '*******************************************************************
        '*     Calculate New Terms of Trade for Over NSDiv Dependent Regions
        '*******************************************************************

        For R = 1 To NR                               'rgn loop
            If IY = 1 Then
                TradeTerm(R) = (X(R) + M(R)) / GDPPOT(R) * 100.0F
                TradeTermI(R) = TradeTerm(R)
                For Sctr = 1 To NSec
                    TradeTermSec(R, Sctr) = TradeTerm(R) * (XS(R, Sctr) + MS(R, Sctr)) / (X(R) + M(R))
                    TradeTermISec(R, Sctr) = TradeTermSec(R, Sctr)
                    STradeTermSec(R, Sctr) = TradeTermSec(R, Sctr)
                Next
            Else
                ' This is 80 percent of last year's value grown by igdprcor, plus 20 percent of
                ' the current pps trade share.
                TradeTerm(R) = SmTradeTerm(R) * (1.0F + igdprcor(R)) * 0.8 + (XRPA(R) + MRPA(R)) / GDPPOT(R) * 100.0F * 0.2
                For Sctr = 1 To NSec
                    ' Each sector gets its share of the region's total X plus M.
                    TradeTermSec(R, Sctr) = TradeTerm(R) * (XS(R, Sctr) + MS(R, Sctr)) / (X(R) + M(R))
                Next
            End If

            SmTradeTerm(R) = TradeTerm(R)
        Next R

        '********************************************************************

        'Sum infrastructure telecommunication
        Dim ITSum, WorkRemSum As Single


        WorkRemSum = 0.0F
        ITSum = 0.0F
        For R = 1 To NR
            WorkRemSum = WorkRemSum + System.Math.Abs(XWORKREMIT(R))
            ITSum = ITSum + INFRATELE(R) * POP(R)
        Next R
        For R = 1 To NR
            Dim WorkC As Single
            WorkC = System.Math.Abs(XWORKREMIT(R)) / GDPPOT(R) / WorkBenchI
            ' The cap of 2 limits remittances to at most 200 in PERSCON.
            WorkC = Amin(2.0F, WorkC)
            PERSCON(R) = (INFRATELE(R) / InfraTeleBenchI + WorkC * 100.0F) / 2.0F
        Next R

        If IY = 1 Then
            Array.Copy(PERSCON, PersConI, NR + 1)
        End If
        ScaleMeOrig(PERSCON, PersConI)

        Array.Copy(INFRANET, ScaleInfranet, NR + 1)


        '*********************************************************************
        For R = 1 To NR
            ' The absolute value means aid counts whichever its sign. The result is capped at 200.
            PolEngage(R) = System.Math.Abs(AID(R) / GDPPOT(R)) / AidBenchI * 100.0F
            PolEngage(R) = Amin(200.0F, PolEngage(R))
        Next R

        If IY = 1 Then
            Array.Copy(PolEngage, PolEngageI, NR + 1)
            Array.Copy(ScaleInfranet, ScaleInfranetI, NR + 1)
        End If

        ScaleMeOrig(PolEngage, PolEngageI)
        ScaleMeOrig(ScaleInfranet, ScaleInfranetI)

        ' GLOBALIZ NO SL_IMAGE - economic integration added for consistency with other globaliz calcs
        ITSum = 0.0F
        For R = 1 To NR
            GLOBALIZ(R) = (PolEngage(R) + ScaleInfranet(R) + ECONINTEG(R) + PERSCON(R)) / 4.0F
            ITSum = ITSum + GLOBALIZ(R) * POP(R)
        Next R

        '   Scale GLOBALIZ
        If IY = 1 Then
            Array.Copy(GLOBALIZ, GLOBALIZI, NR + 1)
        End If
        ScaleMeOrig(GLOBALIZ, GLOBALIZI)

        '   Store Values in Debt Control Variables

        Array.Copy(X, SX, NR + 1)
        Array.Copy(M, SM, NR + 1)

        Dim TempVar As Single

        ' Regions with positive AID use their own aidlp. All others use the world average,
        ' WorldAidLP.
        For R = 1 To NR
            If AID(R) > 0.0 Then
                TempVar = AID(R) * aidlp(R)
            Else
                TempVar = AID(R) * WorldAidLP
            End If
            ' Each level adds to the one before it: government debt adds IMF and World Bank loans,
            ' then total debt adds firm debt. The next year reads sxdebtrpa to update XDEBTRPA.
            sxgovtdebtb(R) = XGOVTDEBTB(R) + XGOVTDEBTBF(R) + TempVar
            sxgovtdebt(R) = sxgovtdebtb(R) + XIMFCREDIT(R) + XWBLOANS(R)
            sxdebtrpa(R) = sxgovtdebt(R) + XFIRMDEBT(R)
        Next R


        '  CALCULATE SAVINGS COMPARISONS
        For R = 1 To NR
            'CALCULATE FOREIGN SAVINGS
            FORSAVRPA(R) = MRPA(R) - XRPA(R) - AID(R) - XWORKREMIT(R)
            FORSAV(R) = M(R) - X(R) - AID(R) - XWORKREMIT(R)

            'Adjusting different Secondary Inputs improves consistency with National Accounts Data
            For Sctr = 1 To NSec
                FORSAV(R) = FORSAV(R) - SMTariffRev(R, Sctr)
                FORSAVRPA(R) = FORSAVRPA(R) - SMTariffRev(R, Sctr)
            Next Sctr

            ' The two household classes, firms, government and foreign savings together make total
            ' savings.
            SAVINGS(R) = HHSAV(R, 1) + HHSAV(R, 2) + FIRMSAV(R) + GOVBAL(R) + FORSAV(R)

            SAVINGSRPA(R) = HHSAV(R, 1) + HHSAV(R, 2) + FIRMSAV(R) + GOVBAL(R) + FORSAVRPA(R)
        Next R

    End Sub

    '******************************************************************************************************
    ' Line/-------- ECONOMY VARIABLES   -------------------------------------------------------------------
    '******************************************************************************************************

    '******************************************************************************************************
    '  -------- Economy Variables with SL_Image Modification -------------------------------------------------------------------
    '******************************************************************************************************

    'Economy Variables not stored as part of results
    '******************************************************************************************************
    'These variables do not currently have an SL equivalent name
End Module
