' Sets up the economic model's first forecast year, region by region. It stores tax-rate shifts as
' each region's observed rate minus a table value read at capped GDP per capita. It aligns import
' and export tariff revenue with tariff rates, and records life-expectancy gaps. It seeds the
' international finance state (FDI, portfolio, IMF credit, World Bank loans, debt, reserves, aid)
' with saved copies that later years compare against. ifsECOSAM2FirstYear reads xwbflowsI, which
' IFsEcoIntl1FirstYear fills, so it sees this year's split only if it runs after that routine.
' IFsEcoIntl1FirstYear ends by running the Intl1 and Intl2 all-years routines on the freshly
' seeded arrays.
Imports System.Math
Imports IFs.Data
Partial Public Module Economy

    ''' <summary>
    ''' Each shift is the observed rate minus the table value, so later years can add it back to
    ''' keep the region's offset; e.g. FIRMTAXR 20 and a table value of 15 give a shift of 5. ReDim
    ''' zeroes the four arrays on every call.
    ''' </summary>
    Sub IFsEcoSAMRev1FirstYear(context As IForecastContext)
        ReDim FirmTaxRateShift(NR)
        ReDim IndirTaxRateShift(NR)
        ReDim HHTaxRateShift(NR)
        ReDim SSTaxRateShift(NR)

        Dim temp1 As Single
        ' The caller's error label is saved here and restored at the end, so the per-region labels
        ' set inside the loop do not leak out.
        PrevsErrorSub = sErrorSub
        sErrorSub = "IFsEcoSAMRev First Year: Taxes: "
        For r As Integer = 1 To NR
            sErrorSub = "IFsEcoSAMRev First Year: Taxes: " & GRPS(1, r)
            TbName = "GDP/Capita (PPP 2011) Versus Firm Tax Rate as a Percentage of Firm Income (2014) Log"
            ' Amin caps GDP per capita at 60, so every richer region reads the table at 60. The
            ' table result comes back in temp1, which is reused for all four rates.
            XYTABL(TbName, Amin(GDPPCP(r), 60.0!), temp1, context)
            FirmTaxRateShift(r) = FIRMTAXR(r) - temp1
            TbName = "GDP/Capita (PPP 2011) Versus Indirect Tax Rate as a Percentage of Income (2014) Log"
            XYTABL(TbName, Amin(GDPPCP(r), 60.0!), temp1, context)
            IndirTaxRateShift(r) = INDIRECTTAXR(r) - temp1
            TbName = "GDP/Capita (PPP 2011) Versus Household Tax Rate as a Pcnt of HH Income (2014) Log"
            XYTABL(TbName, Amin(GDPPCP(r), 60.0!), temp1, context)
            ' Only the second column of HHTAXR is matched against the table.
            HHTaxRateShift(r) = HHTAXR(r, 2) - temp1
            TbName = "GDP/Capita (PPP 2011) Versus Soc Sec and Wel Tax Rate as a Percentage of Income (2014) Log"
            XYTABL(TbName, Amin(GDPPCP(r), 60.0!), temp1, context)
            SSTaxRateShift(r) = SSWELTAXR(r) - temp1
        Next r
        sErrorSub = PrevsErrorSub
    End Sub
    Sub ifsECOSAM2FirstYear(context As IForecastContext)
        ' The poverty first-year routines run before any tariff or flow values are touched.
        IFsEcoPovAgeSexFirstYear()
        IFsEcoPovAgeSex32FirstYear()
        IFsEcoPovAgeSex55FirstYear()
        IFsEcoPovAgeSex365FirstYear()
        IFsEcoPovAgeSex685FirstYear()
        IFsEcoPovAgeSexNPLFirstYear()

        For R = 1 To NR
            If bilateralsw > 0 Then
                For s = 1 To NSec
                    ' The shift is the gap between current and saved revenue, and subtracting it
                    ' sets MTARIFFREV equal to SMTariffRev; e.g. 12 against 10 gives a shift of 2
                    ' and revenue 10. AMAX keeps the import divisor at least 0.001.
                    MTariffRevShift(R, s) = MTARIFFREV(R, s) - SMTariffRev(R, s)
                    MTARIFFREV(R, s) = MTARIFFREV(R, s) - MTariffRevShift(R, s)
                    MTARIFFTAXR(R, s) = MTARIFFREV(R, s) / AMAX(0.001, MS(R, s)) * 100
                    iMTariffTaxR(R, s) = MTARIFFTAXR(R, s)
                Next s
            Else
                For s = 1 To NSec
                    ' With bilateral trade off, export tariff revenue is zeroed, so the export
                    ' rates computed below come out as 0.
                    MTariffRevShift(R, s) = 0
                    XTARIFFREV(R, s) = 0
                Next s
            End If
            For s = 1 To NSec
                ' This runs in both branches. The rate is stored in three arrays so the current,
                ' initial and saved values start equal.
                XTARIFFTAXR(R, s) = XTARIFFREV(R, s) / AMAX(0.001, XS(R, s)) * 100
                iXTariffTaxR(R, s) = XTARIFFTAXR(R, s)
                SXTariffTaxR(R, s) = XTARIFFTAXR(R, s)
            Next s
            ' World Bank flow targets 1 and 2 together feed government consumption, and targets 3
            ' and 4 feed the two welfare transfer columns.
            govconwbi(R) = xwbflowsI(R, 1) + xwbflowsI(R, 2)
            GOVHHTRNWELI(R, 1) = xwbflowsI(R, 3)
            GOVHHTRNWELI(R, 2) = xwbflowsI(R, 4)

            Dim Temp As Single = 0.0#
            XYTABL("GDP/Capita (PPP) Versus Life Expectancy (2000)", GDPPCP(R), Temp, context)
            ' The gap is LIFEXP column 3 minus the table's value at uncapped GDP per capita.
            lifexpgapi(R) = LIFEXP(R, 3) - Temp

            SLIFEXP(R) = LIFEXP(R, 3)
        Next R
    End Sub
    Sub IFsEcoIntl1FirstYear(context As IForecastContext)

        sErrorSub = "IFsEcoIntl1"

        ' ReDim resets every listed array to zero each time this runs. This includes the
        ' XGINIDOMLOAD flags, so the load check further down passes for every region.
        ReDim SExRate(NR)
        ReDim lifexpgapinti(NR)
        ReDim sxdebtrpa(NR)
        ReDim ssxdebtrpapercent(NR)
        ReDim XDEBTIRat(NR)
        ReDim sxfdistock(NR)
        ReDim sxfdistout(NR)
        ReDim SXFDISTOUTR(NR)
        ReDim sxfdistockr(NR)
        ReDim SXFDIGDPOUT(NR)
        ReDim SXFDIGDPIn(NR)
        ReDim SXPortfolio(NR)
        ReDim SXPortfolioR(NR)
        ReDim SXPORTSTOUT(NR)
        ReDim SXPORTSTOUTR(NR)
        ReDim SXPortGDPOUT(NR)
        ReDim SXPortGDPIn(NR)
        ReDim XPortfolioI(NR)
        ReDim SXIMFCREDIT(NR)
        ReDim SXWBLOANS(NR)
        ReDim XIMFCREDITSUBI(NR)
        ReDim XWBLOANSUBI(NR)
        ReDim wbloanspi(NR)
        ReDim wbloansrgdpi(NR)
        ReDim IMFCREDITPI(NR)
        ReDim sxwbflowsr(NR, 5)
        ReDim SXWBSUBF(NR)
        ReDim SXIMFSUBF(NR)
        ReDim SXIMFCRFIN(NR)
        ReDim XIMFCRFINI(NR)
        ReDim XIMFCRFOUTI(NR)
        ReDim XWBLNFINI(NR)
        ReDim XWBLNFOUTI(NR)
        ReDim XWBLOANSI(NR)
        ReDim XIMFCREDITI(NR)
        ReDim SXFIRMDEBT(NR)
        ReDim sxgovtdebt(NR)
        ReDim sxgovtdebtb(NR)
        ReDim SXReserves(NR)
        ReDim ChangeInDebt(NR)
        ReDim SChangeInDebt(NR)
        ReDim SXDEBTRPAImbalance(NR)
        ReDim XGovtDebtRatI(NR)
        ReDim SX(NR)
        ReDim SM(NR)
        ReDim SmTradeTerm(NR)
        ReDim TradeTermMa(NR)
        ReDim aidpergdp(NR)
        ReDim PolEngage(NR)
        ReDim EconIntegI(NR)
        ReDim PersConI(NR)
        ReDim sGINIDOM(NR)
        ReDim WorkRemitRateI(NR)
        ReDim ScaleInfranet(NR)
        ReDim XGINIDOM(NR)
        ReDim XGINIDOMLOAD(NR)
        ReDim GLOBALIZI(NR)
        ReDim PolEngageI(NR)
        ReDim ScaleInfranetI(NR)
        ReDim gdppcrank(NR)
        ReDim gdppchold(NR)
        ReDim AIDLPI(NR)
        ReDim SLifExpGapInt(NR)
        ReDim TradeTermI(NR)
        ReDim TradeTerm(NR)
        ReDim TradeTermISec(NR, NSec)
        ReDim STradeTermSec(NR, NSec)
        ReDim TradeTermSec(NR, NSec)
        ReDim SXNFA(NR)
        ReDim SXNIIP(NR)

        ' World totals restart from zero before the regional sums.
        WFDIStock = 0.0!
        WFDIFLOWS = 0.0#
        WPortfolio = 0.0#
        Dim WPortfolioFLOWSIN As Single = 0.0#
        WGDPI = 0.0#
        XIMFCREDITTOT = 0.0
        Dim XIMFCREDITTOTSubFIN As Single = 0.0#
        Dim XIMFCREDITTOTSubFOUT As Single = 0.0
        XWBLOANSTOT = 0.0
        Dim XWBLOANSTOTSubFIN As Single = 0.0#
        Dim XWBLOANSTOTSubFOUT As Single = 0.0#

        For R As Integer = 1 To NR
            SExRate(R) = 1.0!
            EXRATE(R) = 1.0!
            AIDLPI(R) = aidlp(R)
            sxfdistock(R) = XFDISTOCK(R)
            If XFDISTOCK(R) > 0.001 Then
                ' Interim is the inflow minus the stock divided by lks(4), expressed as a percent
                ' of stock; e.g. stock 100, lks(4) 20 and inflow 8 give 3. Stocks of 0.001 or less
                ' get a rate of 0.
                Dim Interim As Single = XFDIFIN(R) - XFDISTOCK(R) / lks(4)
                sxfdistockr(R) = Interim / XFDISTOCK(R) * 100
            Else
                sxfdistockr(R) = 0.0!
            End If
            sxfdistout(R) = XFDISTOUT(R)
            If XFDISTOUT(R) > 0.001 Then
                Dim Interim As Single = XFDIFOUT(R) - XFDISTOUT(R) / lks(4)
                SXFDISTOUTR(R) = Interim / XFDISTOUT(R) * 100
            Else
                SXFDISTOUTR(R) = 0.0!
            End If
            ' These ratios divide by GDP with no floor, unlike the AMAX-guarded divisions
            ' elsewhere.
            SXFDIGDPOUT(R) = XFDISTOUT(R) / GDP(R)
            SXFDIGDPIn(R) = XFDISTOCK(R) / GDP(R)
            WFDIStock = WFDIStock + XFDISTOCK(R)
            WFDIFLOWS = WFDIFLOWS + XFDIFIN(R)
            WGDPI = WGDPI + GDP(R)
            WPortfolio = WPortfolio + XPORTFOLIO(R)
            WPortfolioFLOWSIN = WPortfolioFLOWSIN + XPORTFIN(R)
        Next
        ' In historic mode the growth rate is fixed at 0.02. Otherwise it is world inflows over
        ' stock minus 0.03, floored at 0.005; e.g. 60 over 1000 gives 0.03.
        If context.HistoricMode Then
            PortGRI = 0.02
        Else
            PortGRI = AMAX(0.005, WPortfolioFLOWSIN / WPortfolio - 0.03)
        End If
        For R As Integer = 1 To NR
            SXPortfolio(R) = XPORTFOLIO(R)
            XPortfolioI(R) = XPORTFOLIO(R)
            If XPORTFOLIO(R) > 0.001 Then
                SXPortfolioR(R) = XPORTFIN(R) / XPORTFOLIO(R) * 100
            Else
                SXPortfolioR(R) = 0.0!
            End If
            SXPORTSTOUT(R) = XPORTSTOUT(R)
            If XPORTSTOUT(R) > 0.001 Then
                SXPORTSTOUTR(R) = XPORTFOUT(R) / XPORTSTOUT(R) * 100
            Else
                SXPORTSTOUTR(R) = 0.0!
            End If
            SXPortGDPOUT(R) = XPORTSTOUT(R) / GDP(R)
            SXPortGDPIn(R) = XPORTFOLIO(R) / GDP(R)
            SXFIRMDEBT(R) = XFIRMDEBT(R)
            SXIMFCREDIT(R) = XIMFCREDIT(R)
            ' Only positive credit enters the IMF totals; negative balances are handled as
            ' subsidies in the next loop.
            If XIMFCREDIT(R) > 0 Then
                XIMFCREDITTOTSubFIN = XIMFCREDITTOTSubFIN + XIMFCRFIN(R)
                XIMFCREDITTOTSubFOUT = XIMFCREDITTOTSubFOUT + XIMFCRFOUT(R)
                XIMFCREDITTOT = XIMFCREDITTOT + XIMFCREDIT(R)
            End If
        Next
        XIMFFLOWSINTOTI = XIMFCREDITTOTSubFIN
        ' The saved total is the positive total, floored at 0.0001, grown by ximfcreditr percent;
        ' e.g. 50 at 4 gives 52.
        SXIMFCREDITTOT = AMAX(0.0001, XIMFCREDITTOT) * (1.0! + ximfcreditr / 100)
        XIMFCREDITTOTI = XIMFCREDITTOT

        For R As Integer = 1 To NR
            If XIMFCREDIT(R) < 0 Then
                XIMFCREDITSUBI(R) = -XIMFCREDIT(R)
                SXIMFSUBF(R) = XIMFSUBF(R)
            End If
            XIMFCRFINI(R) = XIMFCRFIN(R)
            SXIMFCRFIN(R) = XIMFCRFIN(R)
            XIMFCRFOUTI(R) = XIMFCRFOUT(R)
            XIMFCREDITI(R) = XIMFCREDIT(R)
            Dim temp As Single
            temp = XIMFCRFINI(R) / GDPPOT(R) * 100
            ' Inflow as a percent of potential GDP, clamped to 0–100.
            IMFCREDITPI(R) = AMAX(0.0, Amin(100.0!, temp))
        Next R
        '
        ' World Bank loans
        '
        For R As Integer = 1 To NR
            SXWBLOANS(R) = XWBLOANS(R)
            ' World Bank loans follow the same split: positive balances are summed, negative ones
            ' become subsidies below.
            If XWBLOANS(R) > 0 Then
                XWBLOANSTOTSubFIN = XWBLOANSTOTSubFIN + XWBLNFIN(R)
                XWBLOANSTOTSubFOUT = XWBLOANSTOTSubFOUT + XWBLNFOUT(R)
                XWBLOANSTOT = XWBLOANSTOT + XWBLOANS(R)
            End If
        Next R
        XWBFLOWSINTOTI = XWBLOANSTOTSubFIN
        sxwbloanstot = AMAX(0.0001, XWBLOANSTOT) * (1.0! + xwbloanr / 100)
        XWBLOANSTOTI = XWBLOANSTOT
        For R As Integer = 1 To NR
            If XWBLOANS(R) < 0 Then
                XWBLOANSUBI(R) = -XWBLOANS(R)
                SXWBSUBF(R) = XWBSUBF(R)
            End If
            XWBLNFINI(R) = XWBLNFIN(R)
            XWBLNFOUTI(R) = XWBLNFOUT(R)
            XWBLOANSI(R) = XWBLOANS(R)
        Next R
        For R As Integer = 1 To NR
            Dim temp As Single = 0.0!
            For s = 1 To NWBTar
                ' Inflow is split across targets by the percent shares in xwbsectar. When the
                ' split sums above 0.01 it is rescaled to equal the inflow; e.g. inflow 10 with
                ' shares summing to 80% gives 8, then each share is scaled by 10/8.
                XWBFLOWS(R, s) = XWBLNFIN(R) * xwbsectar(s) / 100.0!
                temp = temp + XWBFLOWS(R, s)
            Next s
            If temp > 0.01 Then
                For s = 1 To NWBTar
                    XWBFLOWS(R, s) = XWBFLOWS(R, s) * XWBLNFIN(R) / temp
                Next s
            End If
            For s = 1 To NWBTar
                xwbflowsI(R, s) = XWBFLOWS(R, s)
            Next s
            Dim transit As Single
            ' Targets 1–4 are capped at 90% of the matching GDS or welfare-transfer value, and any
            ' excess moves to target 5; e.g. flow 10 against 8 keeps 7.2 and moves 2.8.
            If XWBFLOWS(R, 1) > 0.9 * GDS(R, 3) Then
                transit = XWBFLOWS(R, 1) - 0.9 * GDS(R, 3)
                xwbflowsI(R, 1) = XWBFLOWS(R, 1) - transit
                xwbflowsI(R, 5) = xwbflowsI(R, 5) + transit
            End If
            If XWBFLOWS(R, 2) > 0.9 * GDS(R, 2) Then
                transit = XWBFLOWS(R, 2) - 0.9 * GDS(R, 2)
                xwbflowsI(R, 2) = XWBFLOWS(R, 2) - transit
                xwbflowsI(R, 5) = xwbflowsI(R, 5) + transit
            End If
            If XWBFLOWS(R, 3) > 0.9 * GOVHHTRNWEL(R, 1) Then
                transit = XWBFLOWS(R, 3) - 0.9 * GOVHHTRNWEL(R, 1)
                xwbflowsI(R, 3) = XWBFLOWS(R, 3) - transit
                xwbflowsI(R, 5) = xwbflowsI(R, 5) + transit
            End If
            If XWBFLOWS(R, 4) > 0.9 * GOVHHTRNWEL(R, 2) Then
                transit = XWBFLOWS(R, 4) - 0.9 * GOVHHTRNWEL(R, 2)
                xwbflowsI(R, 4) = XWBFLOWS(R, 4) - transit
                xwbflowsI(R, 5) = xwbflowsI(R, 5) + transit
            End If
            For s = 1 To NWBTar
                If XWBFLOWS(R, s) > 0.001 Then
                    ' The ratio of the kept flow to the original flow is stored. Flows of 0.001 or
                    ' less get a ratio of 1.
                    sxwbflowsr(R, s) = xwbflowsI(R, s) / XWBFLOWS(R, s)
                Else
                    sxwbflowsr(R, s) = 1.0!
                End If
            Next s
            aidpergdp(R) = AMAX(0.0!, AID(R) / GDPPOT(R) * 100.0!)
            Dim temp2(2) As Single
            temp2(0) = GDPPCP(R)
            temp2(1) = GINIDOM(R)
            temp2(2) = aidpergdp(R)

            Dim temp3 As Single
            ' Three inputs go to the function in the order of the names array. Its result is
            ' clamped to 0–10 percent.
            AnalFunc("World Bank Loans as % of Recipient GDP", temp2, temp3, {"GDPPCP", "GINIDOM", "AIDPERGDP"}, context)
            wbloanspi(R) = AMAX(0.0, Amin(10.0!, temp3))
            wbloansrgdpi(R) = XWBLNFIN(R) / GDPPOT(R) * 100.0!
            sGINIDOM(R) = GINIDOM(R)
            ' XGINIDOM takes GINIDOM only when the switch is positive and the region's load flag
            ' is still False.
            If envtemptoginidomsw > 0.0 And XGINIDOMLOAD(R) = False Then
                XGINIDOM(R) = GINIDOM(R)
                XGINIDOMLOAD(R) = True
            End If
            sxgovtdebt(R) = XGOVTDEBT(R)
            sxgovtdebtb(R) = XGOVTDEBTB(R)
            ' XRESERVES is a percent of GDP and is turned into an amount here.
            SXReserves(R) = XRESERVES(R) / 100.0! * GDP(R)
        Next R
        ' AMAX keeps the world GDP divisor at least 0.0001.
        SWFDIRGDP = WFDIStock / AMAX(0.0001, WGDPI)
        SWPortfolioRGDP = WPortfolio / AMAX(0.0001, WGDPI)
        For R As Integer = 1 To NR
            sxdebtrpa(R) = XDEBTRPA(R)
            ssxdebtrpapercent(R) = XDEBTRPA(R) / GDPPOT(R) * 100.0!
        Next R
        Dim totaid As Single = 0.0!
        For R As Integer = 1 To NR
            ' Absolute values are summed, so negative and positive aid entries both add to the
            ' total. The benchmark divides by WGDP rather than the WGDPI summed above.
            totaid = totaid + Abs(AID(R))
        Next R
        AidBenchI = totaid / WGDP

        ' The all-years routines run only after every saved and initial array above is set.
        IFsEcoIntl1AllYears(context)

        IFsEcoIntl2AllYears(context)
    End Sub
End Module
