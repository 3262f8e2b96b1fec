' Sets up the energy model's starting state for the first forecast year. It sizes every per-region
' array, then derives each region's base values from current production by category (ENP): trade,
' stocks, demand, demand intensity, trade shares, quality-weighted capital and investment needs.
' World totals are gathered in module-level fields and turned into the world energy price and
' world ratios. Reserves are then floored against production. The many "S"-prefixed and smoothed
' arrays keep copies of these base values, and SubAllYears is called last so it starts from them.
Option Strict Off
Imports IFs.Data

<IFsModel("Energy")>
Partial Public Module Energy

#Region "variables"

    Private CompEnDem As Single

    ''' <summary>
    ''' iMTARIFFTAXREn keeps each region's first-year energy tariff rate, taken from MTARIFFTAXR(i,
    ''' 2).
    ''' </summary>
    Private SICTBroadExp(), ICTBroadExpShift(), ICTSpendExpShift(), GovRegQualShift(), iMTARIFFTAXREn() As Single

    Private SENP_UpBnd(,) As Single
    ''' <summary>
    ''' SENPTOT is the sum of production categories 1 to 6, and SENPRENEW is category 6 alone; SENX
    ''' and SENM copy the starting exports and imports.
    ''' </summary>
    Public SENPTOT(), SENPRENEW(), SENX(), SENM() As Single
    Public EnTotal(), SEnTotal() As Single
    ''' <summary>
    ''' WorldKen sums ken divided by AMAX(5, lke) over all regions, and WorldEnp sums all
    ''' production; wkenenpri is their ratio.
    ''' </summary>
    Dim WorldKen As Single = 0, WorldEnp As Single = 0, wkenenpri As Single = 0
    ''' <summary>
    ''' sqe and BQE start as copies of QE, and SQEUC and BQEUC as copies of QEUNCON; IQESynConRat is
    ''' the type-1 ratio of the unconventional value to the conventional one.
    ''' </summary>
    Private sqe(,), BQE(,), IQESynConRat(), SmoothENP(,), smoothentot(), smoothpendem(), smoothtradebase(), SmoothXEnBase() As Single
    Private senst(), XKAVE(), mkave(), mkavei(), SImportDev(), SENPRI(), ENPRII(), sken(,), tineed(), SCSF(), SSTF() As Single
    Private CUMPR(,), sreser(,), SResProdR(,), eninvri(,), wunro() As Single
    Private sidsf(), SIDSFI(), renpri(), sENPCAPUT(), SEnCartPP, SIENP(,), ineed(,), SPRIF(), sineed(,), sgdpp(), SGDP(), sendeminvr() As Single
    Private EnReturnI() As Single, enreturnsi(,), SEProfitR() As Single, eprofitrs(,) As Single
    Private XKAVMAX(), MKAVMax() As Single
    Private MarkUpEn(), stbasef(), XPriceTermLag() As Single, MPriceTermLag(), cartaxenpriadd(), SINSTPEn() As Single
    ''' <summary>
    ''' TENP is world production and TENPRI is price times production times exchange rate, so TENPRI
    ''' / TENP gives WEP.
    ''' </summary>
    Private TENP As Single = 0, TENPRI As Single = 0, SWENDEMR As Single = 0, Swkenenpr As Single = 0
    Private emtax(), ReducedOilProd(), SReducedOilProd(), ReducedGasProd(), SReducedGasProd() As Single
    Private sensho() As Single, pendem() As Single, SExRate() As Single, zsri(), compendemperuniti(), actendemperuniti(), endefsurp() As Single
    Private SWENP() As Single, invreduc() As Single, enppot(,), igdprppp(), EnpCoalDemRI(), EnpHydroDemRI(), endemba(), Exporter() As Single
    Private SQEUC(,), BQEUC(,) As Single
    Private ResorTot(,) As Single
    Private iwep As Single, iwepbyear As Single, swep As Single, cumwmul As Single
    Private Swenstks As Single

#End Region

#Region "first year"
    ''' <summary>
    ''' Must run before any later-year step, because it is the only shown place that allocates the
    ''' module arrays; it ends by handing off to SubAllYears.
    ''' </summary>
    Sub IFsEn1FirstYear(ByVal context As IForecastContext)
        Dim etot As Single, eprofit As Single, eprofitrat As Double, stockadd As Double, wx As Single, gdpr As Single, ts As String
        Dim compendemunit As Single, gdpmax As Single, gdpmin As Single, mkavi As Single, wsumi As Single, wyrr As Double, tenpreg As Single
        sErrorSub = "IFsEn1"

        ' ReDim zero-fills the arrays, which the accumulators below (tineed, SmoothXEnBase, sums
        ' into ENST and ENDEM) rely on as their start.
        ReDim sqe(NR, NET), BQE(NR, NET), IQESynConRat(NR), SmoothENP(NR, NEP), smoothentot(NR), smoothpendem(NR), smoothtradebase(NR), SmoothXEnBase(NR)
        ReDim senst(NR), XKAVE(NR), mkave(NR), mkavei(NR), SImportDev(NR), SENPRI(NR), ENPRII(NR), sken(NR, NEP), tineed(NR), SCSF(NR), SSTF(NR)
        ReDim CUMPR(NR, NET), sreser(NR, NER), SResProdR(NR, NER), eninvri(NR, NEP), wunro(NER)
        ReDim sidsf(NR), SIDSFI(NR), renpri(NR), sENPCAPUT(NR), SIENP(NR, NEP), ineed(NR, NEP), SPRIF(NR), sineed(NR, NEP), sgdpp(NR), SGDP(NR), GDPPCI(NR), sendeminvr(NR)
        ReDim EnReturnI(NR), enreturnsi(NR, NEP), SEProfitR(NR), eprofitrs(NR, NET)
        ReDim XKAVMAX(NR), MKAVMax(NR), MarkUpEn(NR), stbasef(NR), XPriceTermLag(NR), MPriceTermLag(NR), cartaxenpriadd(NR), SINSTPEn(NR)

        ReDim emtax(NR), ReducedOilProd(NR), SReducedOilProd(NR), ReducedGasProd(NR), SReducedGasProd(NR)
        ReDim sensho(NR), pendem(NR), SExRate(NR), zsri(NR), compendemperuniti(NR), actendemperuniti(NR), endefsurp(NR)
        ReDim SWENP(NET), invreduc(NR), enppot(NR, NEP), igdprppp(NR), EnpCoalDemRI(NR), EnpHydroDemRI(NR), endemba(NR), Exporter(NR)
        ReDim SQEUC(NR, NET), BQEUC(NR, NET), ResorTot(NR, NET)
        ReDim SENX(NR), SENM(NR), EnTotal(NR), SEnTotal(NR)
        ReDim iMTARIFFTAXREn(NR)
        ReDim SENP_UpBnd(NR, NET), SENPTOT(NR), SENPRENEW(NR)

        'IFsEn1
        Dim HisWEP As Single = 0, RefGDPPP As Single = 0
        Dim i As Integer

        ' WENP is summed over regions below, so it is cleared before the region loop.
        For j = 1 To NEP
            WENP(j) = 0
        Next
        TENP = 0
        TENPRI = 0
        WorldKen = 0
        WorldEnp = 0

        ReDim ENST(NR), ENSHO(NR), ENDEM(NR)
        ' Initalize variables and the first year of the forecast

        For i = 1 To NR
            ENPCAPUT(i) = 1
            sENPCAPUT(i) = ENPCAPUT(i)

            etot = 0
            eprofit = 0
            ' Imports and exports come from column 2 of MS and XS, scaled by WEPBYEAR.
            ENM(i) = MS(i, 2) / WEPBYEAR
            ENX(i) = XS(i, 2) / WEPBYEAR
            ' Exporter is set only when exports exceed imports; otherwise it stays 0 from the
            ' ReDim.
            If ENX(i) > ENM(i) Then Exporter(i) = 1

            'Check for exogenous forecast
            If ifsexomodelid > 0 Then
                ' Exogenous production is applied before the category sums below, so those totals
                ' include the override.
                ReplaceVarWithExogenousForecastxReg("ENP", "Total", "", FirstYear + IY - 1, i, context, False, 0, -5)
                ReplaceVarWithExogenousForecastxReg("ENP", "OthRenew", "", FirstYear + IY - 1, i, context, False, 0, -5)
            End If

            SENX(i) = ENX(i)
            SENM(i) = ENM(i)
            SENPTOT(i) = 0

            For kk = 1 To 6
                ENST(i) = ENST(i) + ENP(i, kk) * dstlen
                ENDEM(i) = ENDEM(i) + ENP(i, kk)
                etot = etot + ENP(i, kk)
                eprofit = eprofit + ENP(i, kk) * ENPRR(i, kk)
                SmoothENP(i, kk) = ENP(i, kk)
                SENPTOT(i) = SENPTOT(i) + ENP(i, kk)
            Next

            SENPRENEW(i) = ENP(i, 6)

            ' Production-weighted mean of ENPRR; AMAX avoids dividing by zero when a region
            ' produces nothing. Example: etot 100 and eprofit 20 give 0.2.
            eprofitrat = eprofit / AMAX(etot, 0.001)
            ' Apparent consumption is production minus exports plus imports. Example: etot 100,
            ' ENX 30, ENM 10 give 80; with dstlen 0.1 and eprofitrat 0.2, stockadd = 80 -
            ' 0.1*80*0.2 = 78.4.
            stockadd = etot - ENX(i) + ENM(i) - dstlen * (etot - ENX(i) + ENM(i)) * eprofitrat
            ENST(i) = ENST(i) + stockadd * dstlen
            senst(i) = ENST(i)
            ENDEM(i) = etot - ENX(i) + ENM(i) - ENST(i) * eprofitrat
            ' The floor keeps later divisions by ENDEM (mkave, sendeminvr, SCSF, stbasef) from
            ' dividing by zero.
            ENDEM(i) = AMAX(0.0001, ENDEM(i))


            If ifsexomodelid > 0 Then ReplaceVarWithExogenousForecastxReg("ENDEM", "", "", FirstYear + IY - 1, i, context, False, 0, -5)

            smoothpendem(i) = ENDEM(i)
            ' The trade base is at least twice the total trade volume.
            smoothtradebase(i) = AMAX(ENDEM(i), (ENX(i) + ENM(i)) * 2)
            'compendemperuniti

            gdpr = GDPP(i) / POP(i)

            ts = "GDP/Capita (PPP) Versus Energy Demand per GDP Dollar (2000 PPP) Logarithmic"
            compendemunit = 0
            ' XYTABL reads the named table at gdpr and writes the result into compendemunit; the
            ' 0.0005 added after it keeps the value above zero.
            XYTABL(ts, gdpr, compendemunit, context)
            compendemunit = compendemunit + 0.0005
            compendemperuniti(i) = compendemunit
            actendemperuniti(i) = ENDEM(i) / AMAX(0.0001, GDPP(i))
            'ennoprodsw
            If ennoprodsw(i) = 0 Then
                ' Only in regions with ennoprodsw 0, demand intensity is raised to at least 20% of
                ' the table value. Example: table 0.5 and actual 0.05 < 0.1 make ENDEM = 0.1 *
                ' GDPP.
                If actendemperuniti(i) < 0.2 * compendemperuniti(i) Then
                    ENDEM(i) = 0.2 * compendemperuniti(i) * GDPP(i)
                    actendemperuniti(i) = ENDEM(i) / AMAX(0.0001, GDPP(i))
                End If
            End If

            gdpmax = 0
            gdpmin = 0
            ' Historic mode uses a different table and threshold; above 14.29 (or 30.617) GDPPC is
            ' used directly instead of the table.
            If context.HistoricMode Then
                ts = "GDP/Capita Versus GDP/Capita at Purchasing Power Parity (1980)"
                gdprext(i) = -100
                XYTABL(ts, GDPPC(i), gdpmax, context)
                If GDPPC(i) > 14.29 Then gdpmax = GDPPC(i)
                XYTABL(ts, GDPPC(i) * (1 + igdpr(i) - POPR(i) / 100), gdpmin, context)
                If GDPPC(i) > 14.29 Then gdpmin = GDPPC(i) * (1 + igdpr(i) - POPR(i) / 100)
            Else
                ts = "GDP/Capita Versus GDP/Capita at Purchasing Power Parity (2000) Power Function"
                XYTABL(ts, GDPPC(i), gdpmax, context)
                If GDPPC(i) > 30.617 Then gdpmax = GDPPC(i)
                XYTABL(ts, GDPPC(i) * (1 + igdpr(i) - POPR(i) / 100), gdpmin, context)
                If GDPPC(i) > 30.617 Then gdpmin = GDPPC(i) * (1 + igdpr(i) - POPR(i) / 100)

            End If


            ' Relative change between the PPP value for this year and for next year's projected
            ' GDPPC, plus population growth. Example: gdpmax 10, gdpmin 10.3, POPR 1 give 0.03 +
            ' 0.01 = 0.04, and sgdpp = GDPP / 1.04.
            igdprppp(i) = (gdpmin - gdpmax) / gdpmax + POPR(i) / 100
            sgdpp(i) = GDPP(i) / (1 + igdprppp(i))
            GDPPCI(i) = GDPPC(i)

            wx = 0
            For kk = 1 To 6
                If kk <= 4 Then wx = wx + ENP(i, kk)
                ' smoothentot counts categories 1 to 4, while SmoothXEnBase counts 1 to 3 in full
                ' and 4 to 6 at half weight. Example: each category 10 gives 40 and 45.
                If kk <= 3 Then SmoothXEnBase(i) = SmoothXEnBase(i) + ENP(i, kk) Else SmoothXEnBase(i) = SmoothXEnBase(i) + ENP(i, kk) * 0.5
            Next
            smoothentot(i) = wx
            EnTotal(i) = smoothentot(i)
            SEnTotal(i) = EnTotal(i)
            XKAVE(i) = ENX(i) / SmoothXEnBase(i)
            ' XKAVMAX is never below trademax, and MKAVMax below allows an import share 50% above
            ' the current one.
            XKAVMAX(i) = AMAX(trademax, XKAVE(i))
            mkave(i) = ENM(i) / ENDEM(i)
            mkavi = mkave(i)
            mkavei(i) = mkavi
            SImportDev(i) = 0
            MKAVMax(i) = AMAX(trademax, mkave(i) * 1.5)
            iMTARIFFTAXREn(i) = MTARIFFTAXR(i, 2)

            For kkk = 1 To NET
                BQE(i, kkk) = QE(i, kkk)
                sqe(i, kkk) = QE(i, kkk)
                CUMPR(i, kkk) = 0
            Next
            For kkk = 1 To NET
                BQEUC(i, kkk) = QEUNCON(i, kkk)
                SQEUC(i, kkk) = QEUNCON(i, kkk)
            Next
            IQESynConRat(i) = SQEUC(i, 1) / sqe(i, 1)

            wsumi = 0
            wx = 0
            For j = 1 To NEP
                enppot(i, j) = ENP(i, j)
                ' needed quality weighted service flow
                ken(i, j) = ENP(i, j) * QE(i, j)
                sken(i, j) = ken(i, j)
                wsumi = wsumi + ken(i, j) / AMAX(5, lke(j))
                wyrr = ENPRR(i, j) * (igdpr(i) + enrgdpgr(i)) / eprofitrat * (1 - ENX(i) / etot) + ENPRR(i, j) * ENX(i) / etot
                wyrr = ENPRR(i, j)
                ' Need is capital times a return rate plus 1 / lke; the rate is ENPRR unless
                ' eprodr is positive. Example: ken 50, rate 0.1, lke 20 give 50*0.15 = 7.5, and
                ' eninvri = 0.15.
                ineed(i, j) = ken(i, j) * (wyrr + 1 / lke(j))
                If eprodr(i, j) > 0 Then ineed(i, j) = ken(i, j) * (eprodr(i, j) + 1 / lke(j))
                tineed(i) = tineed(i) + ineed(i, j)
                sineed(i, j) = ineed(i, j)
                eninvri(i, j) = ineed(i, j) / ken(i, j)
                wx = wx + ENP(i, j)
                WENP(j) = WENP(j) + ENP(i, j)
            Next
            WorldKen = WorldKen + wsumi
            WorldEnp = WorldEnp + wx

            HisWEP = HisWEP + ENDEM(i)
            RefGDPPP = RefGDPPP + GDP(i)

            ' Investment need per unit of demand, used as a starting ratio.
            sendeminvr(i) = tineed(i) / ENDEM(i)
            'define sufficency of capital for coal production
            SCSF(i) = CS(i, 2) / (ENDEM(i) * 0.6)
            EnpCoalDemRI(i) = ENP(i, 3) / ENDEM(i)
            EnpHydroDemRI(i) = ENP(i, 4) / ENDEM(i)

            tenpreg = 0
            ' The price floor of 0.01 keeps TENPRI weighting and later ratios positive.
            ENPRI(i) = AMAX(0.01, ENPRI(i))
            SENPRI(i) = ENPRI(i)
            ENPRII(i) = ENPRI(i)
            renpri(i) = ENPRII(i)
            For j = 1 To NEP
                TENP = TENP + ENP(i, j)
                tenpreg = tenpreg + ENP(i, j)
                ' Weighting by production and exchange rate makes WEP a production-weighted world
                ' price.
                TENPRI = TENPRI + ENPRI(i) * ENP(i, j) * EXRATE(i)
                SIENP(i, j) = ENP(i, j)
            Next

            EPROFITR(i) = 1
            SEProfitR(i) = 1
            MarkUpEn(i) = 1
            cartaxenpriadd(i) = 0
            ' stbasef is production over demand, but never below 1.
            stbasef(i) = AMAX(1, tenpreg / ENDEM(i))
            SExRate(i) = 1
        Next

        'Refine starting values
        WEP = TENPRI / TENP
        iwep = WEP
        iwepbyear = WEPBYEAR

        swep = WEP
        SEnCartPP = encartpp
        wkenenpri = WorldKen / WorldEnp
        Swkenenpr = WorldKen / WorldEnp
        ' World demand per unit of world GDP at the start.
        SWENDEMR = HisWEP / RefGDPPP

        For j = 1 To NET
            For i = 1 To NR
                ' Total resource combines conventional and unconventional amounts, each scaled by
                ' its own multiplier.
                ResorTot(i, j) = resorm(i, j) * resor(i, j) + resorunconm(i, j) * resoruncon(i, j)
            Next
        Next
        For j = 1 To 4
            wunro(j) = 0


            For i = 1 To NR
                ' reserves and production world totals 
                If j < 4 Then
                    ' Reserves are floored at 10 times production for categories 1 to 3 and at 2
                    ' times for 4. Example: ENP 5 and RESER 30 give 50.
                    RESER(i, j) = AMAX(RESER(i, j), 10 * ENP(i, j))
                ElseIf j = 4 Then
                    RESER(i, j) = AMAX(RESER(i, j), 2 * ENP(i, j))
                End If

                ' Resource not yet in reserves is summed per category, and regions with a negative
                ' remainder add nothing.
                wunro(j) = wunro(j) + AMAX(ResorTot(i, j) - RESER(i, j), 0)
                ' The reserve-to-production ratio is rounded to 5 decimals.
                SResProdR(i, j) = Math.Round(RESER(i, j) / ENP(i, j), 5)
            Next

        Next

        For j = 1 To 6
            SWENP(j) = WENP(j)
        Next

        ' Runs after all first-year values are set, so its steps start from them.
        SubAllYears()
    End Sub
#End Region


End Module
