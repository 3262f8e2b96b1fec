Imports IFs.Core.DataCache
Imports IFs.Core.DataCache.IFsData
Imports IFs.Core.DataCache.Sims
Imports IFs.Data
Imports Microsoft.EntityFrameworkCore

Partial Public Module Energy
    Public Sub IFsEn1AllbutFirstYear(context As IForecastContext)
        Dim C As Single = 0
        Dim D As Single = 0
        Dim nuccapi As Single = 0
        Dim F, G, SUM1, SUM2, XCAP, TENPSUM, SURPSUM, ENPR, ENKR, T1, SupDem, TENPENU, SENSTPENC, TADJ, T4, T5 As Single
        Dim ENTRADE, SUM3, WorldTotalPendem, WorldHighPendem, OSUM, SURPGLOB, GetGlobalen, WENPCAP, QNPRSUM, QNPCSUM, WENPR, DVWST, WENSTDVR, OSUMDVR, SGLOB2 As Single
        Dim AVGENPRI As Double
        Dim PR, RATER, SCWENTEN, TT, TT1, PROFADJ As Single

        For yr As Integer = 1 To NR
            For en As Integer = 1 To 4
                RESER(yr, en) = sreser(yr, en)
            Next
            For en As Integer = 1 To NET
                If en = 6 Then '; Limit nuc
                    nuccapi = Amax(-0.1, Amin(0.1, (SBroad(yr, 2) - ICTBroadExp(yr)) * elenrenict))
                    nuccapi = 0
                    BQE(yr, en) = BQE(yr, en) * (1 - etechadv(yr, en) - nuccapi)
                Else
                    BQE(yr, en) = BQE(yr, en) * (1 - etechadv(yr, en))
                End If
                ' FYI, No normalization needed here at this stage
                QE(yr, en) = Amax(0.01, Amin(sqe(yr, en) * qem(yr, en), 1000))
            Next
            For grp As Integer = 1 To NET
                BQEUC(yr, grp) = BQEUC(yr, grp) * (1 - etechadvuncon(grp))
                QEUNCON(yr, grp) = Amax(0.01, Amin(SQEUC(yr, grp) * qeunconm(yr, grp), 1000))
            Next

            Dim gdpppp As Single = sgdpp(yr) * (1 + igdprppp(yr))
            Dim xi As Single = gdpppp / POP(yr)
            Dim HT As String = "GDP/Capita (PPP) Versus Energy Demand per GDP Dollar (2000 PPP) Logarithmic"
            Dim XII As Single
            XII = 0
            XYTABL(HT, xi, XII, context)
            ' The offset keeps cRate above zero even when the table returns zero.
            XII += 0.0005

            ' the convergence rate heuristic says that the countries in the other regions that are 20% above the current convergence rate should converge in 20 years, and those that are at the level should
            ' converge in 5 years. Here we find the average time to converge given that heuristic.
            Dim cVelDem As Single = 0.0
            If (GDPPCI(yr) > 20 AndAlso actendemperuniti(yr) < compendemperuniti(yr)) Then
                cVelDem = enconv * 4 'convergence for countries that have high energy intensity and oncoming period for 20% gap
            Else
                cVelDem = enconv 'original convergence constant, now shared by all regions
            End If
            ' cVelDemU grows with elapsed years IY up to cVelDem. With cVelDem 20 and IY 5,
            ' cMDem is 15/20 of the actual intensity plus 5/20 of the comparator intensity.
            ' Once IY reaches cVelDem, cMDem equals the comparator.
            Dim cVelDemU As Single = Amin(CSng(IY), cVelDem) 'velocity of convergence of all countries to a common level of energy use depends on intial level of difference in energy use
            Dim cRate As Single = XII / Amax(0.00001, compendemperuniti(yr)) 'max needed in case this variable is 0
            ' calculate the weighted time to converge considering the heuristic above (methodology developed 12/16/08)
            Dim cMDem As Single = ((actendemperuniti(yr) * (cVelDem - cVelDemU)) + (compendemperuniti(yr) * cVelDemU)) / cVelDem
            'theoretical convergence includes convergence on ongoing improvements in efficiency
            endemba(yr) = gdpppp * cMDem * cRate

            ' determine the real world price of oil based on two models to incorporate impacts of carbon cap
            renpri(yr) = renpri(yr) * ehw + (swep + cartaxenpriadd(yr) * iwep / iwepbyear) * (1 - ehw)
            Dim yl As Single
            yl = elasde(yr) * ENPRII(yr) / Amax(0.001, renpri(yr))
            ' The 0.2 floor keeps a price rise from cutting demand below 20% of base. For
            ' example, ENPRII 50, renpri 75 and elasde -0.5 give yl -0.333 and ken 0.833.
            ' ENPRII must be nonzero.
            Dim ken As Single = Amax(0.2, 1 + (renpri(yr) - ENPRII(yr)) / ENPRII(yr) * yl)
            ENDEM(yr) = endemba(yr) * endemm(yr) * ken

            ' Compute ENERGY DECLINE BASE FOR USE IN PROTECTION FROM ENERGY DECLINE SHOCK
            C += ENDEM(yr) : D += sgdpp(yr)
        Next

        ' ADJUST ENERGY DEMAND USED FOR ECONOMY TO INCLUDE FEEDBACK FROM THE ECONOMY
        ' FIRST GET FACTOR HOLDING GLOBAL ENERGY DEC TO GDP RATIO CONSTANT TO HISTORICAL LEVEL
        F = C / D
        For xr As Integer = 1 To NR
            Dim adjen As Single = Amin(1.0F, ENDEM(xr) / sgdpp(xr) / F - 1)
            If Exporter(xr) > 0.5 Then adjen = 0
            ' adjen is positive when the region's energy per GDP is above the world ratio F.
            ' It is capped at 1, so it removes at most one point of growth. For example,
            ' enrgdpgr 1.5 at 1.6 times F gives ip 0.9.
            Dim ip As Single = enrgdpgr(xr) + -1 * Amax(0.0F, adjen)
            ' Growth is compounded over IY years: 0.9% over 10 years multiplies by about
            ' 1.094.
            Dim den As Double = ENDEM(xr) * ((1 + ip / 100.0F) ^ IY)
            ENDEM(xr) = Amax(0.1 * endemba(xr), den) ' make sure declining energy use never reduces energy use below 10% of the base year level
            ENDEM(xr) = Amax(0.0001, ENDEM(xr)) ' disaggregation to sectors can round down to zero for some sectors

            ' The exogenous value replaces ENDEM after the floors, so it is not bound by them.
            ' ENRGDP below uses the replaced value.
            If ifsexomodelid > 0 Then ReplaceVarWithExogenousForecastxReg("ENDEM", "", "", FirstYear + IY - 1, xr, context, False, 0, -5)

            Dim wepadj As Single = swep + cartaxenpriadd(xr) * iwep / iwepbyear
            Dim yl As Single = elasde(xr) * ENPRII(xr) / Amax(0.001, wepadj)
            Dim ken As Single = 1 + (wepadj - ENPRII(xr)) / ENPRII(xr) * yl
            den = endemba(xr) * endemm(xr) * ken * ((1 + enrgdpgr(xr) / 100.0F) ^ IY)
            pendem(xr) = Amax(0.1 * endemba(xr), den)
            pendem(xr) = Amax(0.0001, pendem(xr))
            smoothpendem(xr) = 0.8 * smoothpendem(xr) + 0.2 * pendem(xr)
            ENRGDP(xr) = ENDEM(xr) / Amax(0.0001, SGDP(xr) * (1 + igdpr(xr))) * 1000
        Next

        G = 0

        For xr As Integer = 1 To NR
            ' ENERGY PRODUCTION COSTS

            For en As Integer = 1 To 6
                ENP(xr, en) = sken(xr, en) / QE(xr, en) * enpm(xr, en) 'new aeeicient surplus scheme
                ENP(xr, en) = ENP(xr, en) + enpadd(xr, en)
                If en = 2 And enpgasmax(xr) > 0.001 Then
                    ENP(xr, en) = ENP(xr, en) * 0.2 + SmoothENP(xr, en) * 0.8
                    SmoothENP(xr, en) = ENP(xr, en)
                End If

                'save these values before they are altered
                enppot(xr, en) = sken(xr, en) / QE(xr, en) 'updates old potential variable, helps define min spending level irrespective of resource problems
            Next

            ' group limits do not apply to renewables, performed during subsequent section on resources
            ' Also need to account for limitations in current resource bases.
            Dim sSresp As Single = 0
            For en As Integer = 1 To 4
                sSresp = RESER(xr, en) / Amax(prodtf(xr, en), 0.001) ' estimates the number of years of current resources available
                ' The first run, at IY = 2, seeds the bound.
                If (IY = 2) Then SENP_UpBnd(xr, en) = sSresp ' first of period update starting point
                If SResProdR(xr, en) < 30 And SResProdR(xr, en) > prodtf(xr, en) Then
                    Dim HRATIO As Double = RESER(xr, en) / Amax(SResProdR(xr, en) - 1, 0.001)
                    sSresp = Amin(sSresp, HRATIO)
                End If
                ' SSResp is sensitive to a small difference between ProdTF and current production in Res.
                ' suggest increase firm production or timing of discovery if res shortage occurs
                If (enpoilmax(xr) > 0.001 And en = 1) Then sSresp = Amin(sSresp, enpoilmax(xr))
                If (enpgasmax(xr) > 0.001 And en = 2) Then sSresp = Amin(sSresp, enpgasmax(xr))
                If (enpcoalmax(xr) > 0.001 And en = 3) Then sSresp = Amin(sSresp, enpcoalmax(xr))

                If (en <= 4 Or sSresp > 0) Then ENP(xr, en) = Amin(ENP(xr, en), SENP_UpBnd(xr, en)) 'Hydro not limited unless max added

                If en <= 4 Then
                    If (SResProdR(xr, en) <= 60) Then
                        ' rdamt is 0 at 60 or more years of reserves and 0.7 at 30 years or
                        ' fewer. For example, 45 years gives (1 - 15/30) * 0.7 = 0.35, so ENP
                        ' is 65% new value and 35% last year's value.
                        Dim rdamt = Amax(0.0F, Amin(1.0F, 1 - ((SResProdR(xr, en) - 30) / 30))) * 0.7
                        ENP(xr, en) = ENP(xr, en) * (1 - rdamt) + SmoothENP(xr, en) * rdamt
                    End If

                    SmoothENP(xr, en) = ENP(xr, en)
                End If

                ' The bound moves 10% of the way toward this year's reserve-years each year.
                SENP_UpBnd(xr, en) = SENP_UpBnd(xr, en) * 0.9 + sSresp * 0.1 'create a smoothing mechanism for the resource constrait
                Dim curResProdR As Single = RESER(xr, en) / Amax(ENP(xr, en), 0.001)

                SResProdR(xr, en) = SResProdR(xr, en) * 0.9 + curResProdR * 0.1 'smooths out the impact of small variations
            Next
        Next

        ' ENERGY TRADE
        SUM1 = 0
        SUM2 = 0
        XCAP = 0
        TENPSUM = 0
        SURPSUM = 0
        ENPR = 0
        ENKR = 0
        T1 = 0
        SupDem = 0
        TENPENU = 0
        For xr As Integer = 1 To NR 'total energy exported and imported (but not energy based taxes on foreign companies yet)
            ENPR = 0 : ENKR = 0
            TENPENU = 0
            For en As Integer = 1 To 6
                If (en > 3) Then
                    ' en 4 to 6 count at half weight.
                    TENPENU += ENP(xr, en) * 0.5 'renewabes don't drive upgrades to the energy save part of EnTotal
                Else
                    TENPENU += ENP(xr, en)
                End If
            Next
            For en As Integer = 1 To 4
                ' sum of all production, adjusted for any solar, wind ramping
                ENPR += ENP(xr, en)
                ' total energy production at actual efficiency levels
                ENKR += ENP(xr, en) * sENPCAPUT(xr) ' adjust to real efficiency level
            Next

            SmoothXEnBase(xr) = 0.9 * SmoothXEnBase(xr) + 0.1 * TENPENU
            smoothentot(xr) = 0.9 * smoothentot(xr) + 0.1 * ENPR
            T1 = smoothentot(xr)
            T1 = SmoothXEnBase(xr)

            ' THE MODEL USES THE COSTS PER EN UNIT OF OUTPUT TO DETERMINE BALANCES IN IMPORTS AND EXPORTS
            ' THESE ARE DETERMINED BY AVERAGE BASE YEAR COSTS FOR EXPORTS
            ENX(xr) = Amax(0.0001, Amin(XKAVE(xr) * T1, XKAVMAX(xr) * T1))

            ' unclear in this case whether to use the price of energy in the region that buys the energy, or to use the global price
            ' if the exporting unit does not buy in the global market for the price of energy and it differs significantly from
            '  the global market due to trade and transportation costs and regional imbalances, then the global price may be
            '  used to identify the cost of imports. Alternatively, the markets involved in buying and selling before exporting may
            '  apply incluidng the local costs embedded in the global market.
            ENM(xr) = Amax(0.0001, Amin(mkave(xr) * smoothpendem(xr), MKAVMax(xr) * smoothpendem(xr)))

            SupDem = smoothentot(xr) + smoothpendem(xr)
            MTARIFFTAXR(xr, 2) = iMTARIFFTAXREn(xr) * mtarifftaxrm(xr, 2)
            ' Tariffs below the initial level raise imports linearly, so 5 points below gives
            ' ×1.05. Tariffs above divide imports, so 5 points above gives /1.05.
            If SMTariffTaxR(xr, 2) < iMTARIFFTAXREn(xr) Then
                ENM(xr) = ENM(xr) * (1 + (SMTariffTaxR(xr, 2) - iMTARIFFTAXREn(xr)) / 100 * -1.0)
            Else
                ENM(xr) = ENM(xr) * ((1 + (SMTariffTaxR(xr, 2) - iMTARIFFTAXREn(xr)) / 100) ^ -1)
            End If
            ' smoothtradebase is never below ENDEM, which is at least 0.0001, so the divisions
            ' by it below stay finite.
            smoothtradebase(xr) = Amax(ENDEM(xr), 0.9 * smoothtradebase(xr) + 0.1 * (ENX(xr) + ENM(xr)) * 2)
            TENPSUM += SupDem
            SURPSUM = SURPSUM + senst(xr) - sensho(xr)
        Next
        SENSTPENC = SURPSUM / TENPSUM

        TADJ = 0 : T4 = 0 : T5 = 0
        For xr As Integer = 1 To NR ' ADJUST ENERGY TRADE FOR SECURITY CONCERNS
            SupDem = smoothentot(xr) + smoothpendem(xr)
            ' A positive value means the region holds less stock per unit of supply plus
            ' demand than the world average. For example, world 0.1, region 0.05 and SupDem
            ' 200 give 10.
            endefsurp(xr) = (SENSTPENC - (senst(xr) - sensho(xr)) / SupDem) * SupDem
            T1 = smoothentot(xr)
            T1 = SmoothXEnBase(xr)
            Dim SURPFACTOR As Single = Amin(1, dstlen * SupDem / Amax(0.0001, ENX(xr) + ENM(xr))) * endefsurp(xr)
            ' the line above can generate a very large negative number if ENX+ENM is near zero
            ' the calc of SUPFACTOR includes both endefsurp and ENX+ENM, with the latter in denomoinator and therefore minimized by conditional
            If endefsurp(xr) > 0 Then
                ' A stock deficit halves exports at most. Imports rise by at most one fifth of
                ' the gap to pendem * MKAVMax.
                ENX(xr) = Amax(0.5 * ENX(xr), ENX(xr) - ENX(xr) / smoothtradebase(xr) * endefsurp(xr))
                Dim x1 As Single = ENM(xr) + (pendem(xr) * MKAVMax(xr) - ENM(xr)) / 5
                ENM(xr) = Amin(x1, ENM(xr) + ENM(xr) / smoothtradebase(xr) * endefsurp(xr))
            Else ' CHANGES IN EXPORT PRODUCTION COSTS
                ' With a surplus, exports may rise by at most one fifth of the gap to T1 *
                ' XKAVMAX.
                Dim x2 As Single = ENX(xr) + (T1 * XKAVMAX(xr) - ENX(xr)) / 5
                T4 = EXRATE(xr) - 1
                T5 = EXRATE(xr) - SExRate(xr)
                ADJSTR(1, T4, T5, -0.2, -0.4, TADJ)
                ENX(xr) *= Amin(1.05, Amax(0.95, TADJ)) ' a modest say at least 1% change in price impacts exports
                ENX(xr) = Amin(x2, ENX(xr) - ENX(xr) / smoothtradebase(xr) * endefsurp(xr))

                ' THIS SAME  SECURITY DEPENDENCE SHOULD SIMILARLY BE APPLIED TO DIMP
                ENM(xr) = Amax(0.5 * ENM(xr), ENM(xr) + ENM(xr) / smoothtradebase(xr) * endefsurp(xr))
            End If

            ' This is stored for next year's exchange-rate change term.
            SExRate(xr) = EXRATE(xr)
            ' test of capacity constraints (system can expand based on the energy forecast provided but will limit expansion of exports)
            If enxl(xr) > 0.001 Then
                XCAP += Amax(0, ENX(xr) - enxl(xr))
                ENX(xr) = Amin(ENX(xr), enxl(xr))
            End If

            ' like wise for imports, although perhaps values of imports can rise as producers reinvest in energy sector and build production internationallly
            If enml(xr) > 0.001 Then
                XCAP += Amax(0, ENM(xr) - enml(xr))
                ENM(xr) = Amin(ENM(xr), enml(xr))
            End If

            ' GDPR ENERGY CONSUMPTION SHOCK
            If gdprext(xr) > -99 Then
                ' -99 or less disables the shock. The 0.00001 floor keeps the multipliers
                ' positive. For example, gdprext -5, SmoothGDPR 0.02 and elasticity 2 give
                ' 0.86.
                Dim MSHOCK As Single = Amax(1 + (gdprext(xr) / 100 - SmoothGDPR(xr)) * elasmincshock(xr, 2), 0.00001F)
                Dim XSHOCK As Single = Amax(1 + (gdprext(xr) / 100 - SmoothGDPR(xr)) * elasxincshock(xr, 2), 0.00001F)
                ENM(xr) *= MSHOCK
                ENX(xr) *= XSHOCK
            End If

            ' The multipliers act after the enxl and enml limits, so they can push trade past
            ' those limits.
            ENM(xr) = ENM(xr) * enmm(xr)
            ENX(xr) = ENX(xr) * enxm(xr)

            Savemdbasediff(ENM(xr), xr) ' save difference between current and base year energy diff
            SUM1 += ENX(xr)
            SUM2 += ENM(xr)
        Next

        ' This call receives the export total before the rescaling below.
        UpdateXSPhysicalwithDyad(SUM1, ENX)
        ENTRADE = (SUM1 + SUM2) / 2
        ' PRESERVE BASE DATA FOR THE NEXT ITERATION
        SUM3 = 0
        For xr As Integer = 1 To NR
            ' Exports and imports are rescaled so both world totals equal ENTRADE. For
            ' example, SUM1 90 and SUM2 110 give 100, so exports scale by 1.111 and imports by
            ' 0.909.
            ENX(xr) = ENX(xr) * ENTRADE / SUM1
            ENM(xr) = ENM(xr) * ENTRADE / SUM2
            ENPR = 0 : For en As Integer = 1 To NEP : ENPR += ENP(xr, en) : Next
            T1 = smoothentot(xr)
            T1 = SmoothXEnBase(xr)
            EnTotal(xr) = smoothentot(xr)
            SEnTotal(xr) = EnTotal(xr)
            XKAVE(xr) = XKAVE(xr) * xhw + (1 - xhw) * ENX(xr) / T1
            mkave(xr) = mkave(xr) * mhw + (1 - mhw) * ENM(xr) / smoothpendem(xr)
            Dim rixx As Single = ConvergeOverTime(mkavei(xr), 0.0F, 150)
            T4 = mkave(xr) - rixx
            T5 = T4 - SImportDev(xr)
            ' Cannot limit imports to zero, though this could have
            ' devastating impact
            ADJSTR(1, T4, T5, -0.1, -0.2, SUM3)
            SUM3 = Amin(1, SUM3)
            mkave(xr) = mkave(xr) * SUM3
            XKAVE(xr) = Amax(0.001, Amin(XKAVE(xr), XKAVMAX(xr)))
            mkave(xr) = Amax(0.001, Amin(mkave(xr), MKAVMax(xr)))
            SENX(xr) = ENX(xr)
            SENM(xr) = ENM(xr)
        Next

        ' CONSIDER INCLUDING WORLD PRODUCTION AT A GIVEN LK DISCOUNT RATE
        WorldKen = 0 : WorldEnp = 0 : WorldTotalPendem = 0 : WorldHighPendem = 0 : OSUM = 0 : SURPGLOB = 0 : GetGlobalen = 0 : WENPCAP = 0

        For en As Integer = 1 To 6
            WENP(en) = 0
        Next

        For xr As Integer = 1 To NR
            WorldTotalPendem += smoothpendem(xr)
            If XKAVE(xr) < 0.2 Then WorldHighPendem += smoothpendem(xr)
            If enpm(xr, 1) < 1 Then GetGlobalen = 1
            WorldEnp += smoothentot(xr)
            ENST(xr) = senst(xr)
            For en As Integer = 1 To 6
                ' From here on ENP holds production at actual capacity use. Earlier sums in
                ' this method (trade bases, smoothentot) used ENP before this scaling.
                ENP(xr, en) = ENP(xr, en) * sENPCAPUT(xr)
                ENST(xr) = ENST(xr) + ENP(xr, en)
            Next

            ' The stock is last year's stock plus production minus demand minus exports plus
            ' imports.
            ENST(xr) = ENST(xr) - ENDEM(xr) - ENX(xr) + ENM(xr)
            ' convert surplus to efficiency units
            SupDem = smoothentot(xr) + smoothpendem(xr)
            T4 = ENST(xr) - dstlen * SupDem
            OSUM += SupDem

            ' REMOVE OIL AND GAS PRODUCTION BASED ON STOCKPILES and energy security surplus, reduce non-renewables first
            If enxl(xr) > 0.001 AndAlso T4 > 0 Then
                Dim O1 As Single = Amax(0.001, ENP(xr, 1) + ENP(xr, 2))
                ' Oil and gas are cut in proportion to their shares, and the combined total
                ' stays at 0.001 or more. For example, oil 30, gas 10 and T4 8 remove 6 and 2.
                Dim O2 As Double = Amin(O1 - 0.001, T4) 'prevent negative total
                ReducedOilProd(xr) = O2 * ENP(xr, 1) / O1
                ReducedGasProd(xr) = O2 * ENP(xr, 2) / O1
                ENP(xr, 1) = ENP(xr, 1) - ReducedOilProd(xr)
                ENP(xr, 2) = ENP(xr, 2) - ReducedGasProd(xr)
                ENST(xr) = ENST(xr) - ReducedOilProd(xr) - ReducedGasProd(xr)
            Else
                ReducedOilProd(xr) = 0
                ReducedGasProd(xr) = 0
            End If
            If ifsexomodelid > 0 Then ReplaceVarWithExogenousForecastxReg("ENP", "Total", "", FirstYear + IY - 1, xr, context, False, 0, -5)
            If ifsexomodelid > 0 Then ReplaceVarWithExogenousForecastxReg("ENP", "OthRenew", "", FirstYear + IY - 1, xr, context, False, 0, -5)

            SURPGLOB = SURPGLOB + ENST(xr) - sensho(xr)
            SENPTOT(xr) = 0 'WENP reporting field
            ' ADD PRODUCTION TO WENP FOR GLOBAL COST OF ENERGY PURPOSES
            ' ALSO COMPUTE GLOBAL ENERGY PRODUCED AT PRODUCTION DIRECTLY FOR REPORTING PURPOSES
            For en As Integer = 1 To 6
                WENP(en) += ENP(xr, en)
                WorldKen += sken(xr, en) * sENPCAPUT(xr) / Amax(5.0F, lke(en))
                SENPTOT(xr) += ENP(xr, en)
            Next
            SENPRENEW(xr) = ENP(xr, 6)
            ' Only the value after the last region is used below.
            WENPCAP = WorldKen / WorldEnp
        Next

        QNPRSUM = 0
        QNPCSUM = 0
        If GetGlobalen > 0.5 Then
            For en As Integer = 1 To 6
                ' This sums world production shortfalls beyond 5% below last year, by fuel. It
                ' is computed only in global mode.
                QNPRSUM += Amax(0, SWENP(en) - WENP(en) * 1.05)
                QNPCSUM += WENP(en)
            Next
        End If
        WGDP = 0
        If IY = 2 Then
            Swenstks = SURPGLOB
            cumwmul = 1
        End If

        ' The ratio of total to oil production is capped at 10.
        WENPR = QNPRSUM * Amin(10, QNPCSUM / Amax(0.1, WENP(1))) 'LIMIT ON # times price increases can be applied, could be more than just oil since no reference to base year.

        DVWST = SURPGLOB - dstlen * OSUM - WENPR 'contraction occurs as oil and gas reserves fall
        WENSTDVR = SURPGLOB - Swenstks - WENPR 'contraction as oil and gas stocks grow
        OSUMDVR = 0
        If GetGlobalen > 0.5 Then
            ' Global mode responds three times more strongly than the default coefficients.
            ADJSTR(OSUM, DVWST, WENSTDVR, -0.6, -1.2, OSUMDVR)
        Else
            ADJSTR(OSUM, DVWST, WENSTDVR, -0.2, -0.4, OSUMDVR)
        End If
        ' This equals cumwmul * (1 - eprohw + OSUMDVR * eprohw). For example, eprohw 0.5 and
        ' OSUMDVR 1.1 give ×1.05.
        cumwmul = cumwmul * (1 - eprohw) + cumwmul * OSUMDVR * eprohw

        ' NOTE THAT WEP IS NO LONGER AN INPUT, BUT SET HERE IN THE LOOP TO CHANGE WITH UTILITY OF ENERGY
        For xr As Integer = 1 To NR
            SupDem = smoothentot(xr) + smoothpendem(xr)
            T4 = ENST(xr) - sensho(xr) - dstlen * SupDem
            T5 = ENST(xr) - sensho(xr) - senst(xr)

            ' An exogenous price above 0.1 skips MarkUpEn and the price adjustment entirely.
            If enprix(xr) > 0.1 Then
                ENPRI(xr) = enprix(xr)
            Else
                ' impost markup of the original system on the energy system
                ADJSTR(SupDem, T4, T5, epra, eprafs, TADJ)
                MarkUpEn(xr) *= TADJ

                ' ENERGY PRICES (NOTE THAT LK HERE IS USED TO FORECAST INVESTMENT PAYMENT SHARE - ENERGY UNIT COSTS)
                If enprixi < 1 Then
                    ENPRI(xr) = iwep * WENPCAP / wkenenpri * TADJ * cumwmul + encartpp
                Else
                    ENPRI(xr) = enprixi * WENPCAP / wkenenpri * TADJ * cumwmul + encartpp
                End If

                ' SEnCartPP is carbon tax
                If GetGlobalen > 0.5 Then
                    ' A price can fall at most 10 per year. It can rise at most by the carbon
                    ' tax change plus 100, or plus 20 outside global mode.
                    ENPRI(xr) = Amax(SENPRI(xr) - 10, Amin(ENPRI(xr), SENPRI(xr) + encartpp - SEnCartPP + 100))
                Else
                    ENPRI(xr) = Amax(SENPRI(xr) - 10, Amin(ENPRI(xr), SENPRI(xr) + encartpp - SEnCartPP + 20))
                End If
            End If

            SENPRI(xr) = ENPRI(xr)

            ' ENERGY BALANCES
            ENSHO(xr) = 0
            sensho(xr) = 0
            ' A negative stock becomes a shortage and the stock resets to zero. sensho carries
            ' the shortage into next year's surplus sums.
            If ENST(xr) < 0 Then
                ENSHO(xr) = -ENST(xr)
                sensho(xr) = ENSHO(xr)
                ENST(xr) = 0
            End If

            ' The global shortfall is shared among high-import regions by their share of
            ' demand.
            If XKAVE(xr) < 0.2 Then ENSHO(xr) = ENSHO(xr) + smoothpendem(xr) / WorldHighPendem * QNPRSUM

            SReducedOilProd(xr) = ReducedOilProd(xr)
            SReducedGasProd(xr) = ReducedGasProd(xr)
            WGDP += SGDP(xr)
            ADJSTR(SupDem, T4, T5, elenpst, elenpst2, TADJ)
            ENPCAPUT(xr) = 0.5 * sENPCAPUT(xr) + 0.5 * TADJ * sENPCAPUT(xr)
            ENPCAPUT(xr) = ConvergeOverTime(ENPCAPUT(xr), 1.0F, 100)
            ' Capacity use stays between 0.2 and 2.
            ENPCAPUT(xr) = Amax(0.2, Amin(ENPCAPUT(xr), 2))
            sENPCAPUT(xr) = ENPCAPUT(xr)
        Next

        SEnCartPP = encartpp
        ' REVISIT LK USE ON SYSTEM USEAGE RE: POVCT
        ' ENERGY COSTS- ENPRI IN $ / Emil
        TENP = 0 : TENPRI = 0 : SGLOB2 = 0
        For xr As Integer = 1 To NR
            For en As Integer = 1 To 6
                TENP += ENP(xr, en)
                If enprix(xr) > 0.1 Then
                    ' TENPRI adds the carbon price for regions without an exogenous price,
                    ' while SGLOB2 never adds it. So WEP includes carbon cost and AVGENPRI
                    ' does not.
                    TENPRI += SENPRI(xr) * ENP(xr, en) 'track energy costs before ramp up - they do adjust in final year energy costs, but not average energy costs
                    SGLOB2 += SENPRI(xr) * ENP(xr, en)
                Else
                    TENPRI += (SENPRI(xr) + cartaxenpriadd(xr) * iwep / iwepbyear) * ENP(xr, en)
                    SGLOB2 += SENPRI(xr) * ENP(xr, en)
                End If
            Next
        Next
        WEP = TENPRI / Amax(TENP, 0.001)
        AVGENPRI = SGLOB2 / Amax(TENP, 0.001)
        ' used to calculate GDPR in global module
        swep = WEP
        WEPBYEAR = iwepbyear * WEP / iwep
        For xr As Integer = 1 To NR
            Dim SUMOIL As Single = 0
            Dim BT09 As Single = 0
            For en As Integer = 1 To 6 ' INITIAL PROFIT RATES BEFORE ANY REINVESTMENT OR CHANGES IN GOVT TAXES
                SUMOIL += sken(xr, en) / Amax(5.0F, lke(en))
                BT09 += ENP(xr, en) * AVGENPRI
            Next
            ' This divides revenue by capital service cost. SUMOIL is zero only if all sken
            ' are zero.
            BT09 /= SUMOIL
            ' Year IY = 2 sets the base, so EPROFITR near 1 means base-year profitability.
            If IY = 2 Then EnReturnI(xr) = BT09
            EPROFITR(xr) = SEProfitR(xr) * eprohw + BT09 / EnReturnI(xr) * (1 - eprohw)
        Next

        ' ADDITIONAL PRICING VARIABLES NEEDED FOR EDIN
        T4 = SURPGLOB - dstlen * OSUM
        T5 = SURPGLOB - Swenstks 'ADJUST STOCK CHANGE TO GIVE STOCK LEVELS TO USE IN ADJUSTMENT
        Swenstks = SURPGLOB 'Update stocks for next year
        PR = 0
        ADJSTR(OSUM, T4, T5, elenpr, elenpr2, PR) 'generates capital constraint on investment cycle in recessions in the energy industry.
        RATER = WorldTotalPendem / WGDP / SWENDEMR ' change in global energy intensity
        SWENDEMR = WorldTotalPendem / WGDP
        SCWENTEN = WENPCAP / Swkenenpr ' change in ken(e) (physical units per time) per physical unit of production
        Swkenenpr = WENPCAP
        TT = dstlen * OSUM ' need to smooth out global tt values so that individual oscillations do not produce huge spikes
        TT1 = TT / Amax(0.5 * TT, Amin(4 * TT, SURPGLOB))
        PROFADJ = 0
        For xr As Integer = 1 To NR ' cap effect on energy investments
            T4 = EPROFITR(xr) - 1
            T5 = EPROFITR(xr) - SEProfitR(xr)
            ADJSTR(1, T4, T5, eleniprof, eleniprof2, PROFADJ)
            ' Adjust for changing global import levels as an indication of global investment constraint
            Dim invcalc As Single = ConvergeOverTime(mkavei(xr), 0.0F, 150)
            T4 = mkave(xr) - invcalc
            T5 = T4 - SImportDev(xr)
            ADJSTR(1, T4, T5, 0.2, 0.4, SUM3) ' the area that is residual is different from this difference, not the surplus which makes us negative
            SUM3 = Amax(1, SUM3)
            SImportDev(xr) = T4

            Dim ineedswitch As Single = 1
            If ENP(xr, 6) > 0.7 * ENDEM(xr) Then
                ' When en 6 exceeds 70% of demand, investment need falls. At 100% the factor
                ' is 0.7, and it reaches its 0.5 floor at 120%.
                ineedswitch = Amax(0.5, 1 - (ENP(xr, 6) / ENDEM(xr) - 0.7) * 1)
            End If
            tineed(xr) = ENDEM(xr) * (WENPCAP / wkenenpri) * sendeminvr(xr) * PR * PROFADJ
            tineed(xr) = tineed(xr) * RATER * SCWENTEN * (TT1 ^ 0.5) * ineedswitch

            'Changes to investment to adjust for strong feedback and as renewable start to dominating
            Dim tinvadj As Double = Amin(invreduc(xr) * 0.7, 0.6 * tineed(xr))
            tineed(xr) = tineed(xr) - tinvadj 'reduce impact
            ' This is updated before eninvm and eninvadd are applied, so those multipliers do
            ' not feed into next year's ratio.
            sendeminvr(xr) = 0.95 * sendeminvr(xr) + 0.05 * (tineed(xr) / (ENDEM(xr) * WENPCAP / wkenenpri))

            tineed(xr) = tineed(xr) * eninvm(xr) 'generally not used
            tineed(xr) = tineed(xr) + eninvadd(xr)
            SEProfitR(xr) = EPROFITR(xr)
            emtax(xr) = 2 * IY 'years ramp up to fuel tax change
            Dim fr As Single = (carfuel1 + carfuel2 + carfuel3) / 3 'aggregate rate of change in carbon content of all fuels
            Dim RR As Single = 0
            Dim PROFPER As Single = 0
            Dim tbb8 As Single = 0
            For en As Integer = 1 To 6
                ' Fossil cost is capital service plus carbon tax plus a ramped term for carbon
                ' content relative to the average. That term is floored so a cleaner fuel
                ' gains at most half its capital service.
                If (en = 1) Then
                    ' adjustment for carbon tax in the case of set and changing global fuel taxes
                    tbb8 = sken(xr, en) / lke(en) + ENP(xr, en) * carfuel1 * carbtax(xr) + Amax(-sken(xr, en) / lke(en) / 2, ENP(xr, en) * (carfuel1 - fr) * emtax(xr))
                ElseIf (en = 2) Then
                    tbb8 = sken(xr, en) / lke(en) + ENP(xr, en) * carfuel2 * carbtax(xr) + Amax(-sken(xr, en) / lke(en) / 2, ENP(xr, en) * (carfuel2 - fr) * emtax(xr))
                ElseIf (en = 3) Then
                    tbb8 = sken(xr, en) / lke(en) + ENP(xr, en) * carfuel3 * carbtax(xr) + Amax(-sken(xr, en) / lke(en) / 2, ENP(xr, en) * (carfuel3 - fr) * emtax(xr))
                Else
                    tbb8 = sken(xr, en) / lke(en)
                End If
                Dim PROFRATE As Single = ENP(xr, en) / tbb8
                RR += PROFRATE * ENP(xr, en) ' investment weighted average profit for energy investments
                PROFPER += ENP(xr, en)
                If (IY = 2) Then enreturnsi(xr, en) = ENP(xr, en) / (sken(xr, en) / lke(en)) ' temporary variables to check profit levels
                eprofitrs(xr, en) = PROFRATE / Amax(enreturnsi(xr, en), 0.001)
            Next
            RR /= smoothentot(xr)
            For en As Integer = 1 To 6 ' TOTAL ENERGY INVESTMENT IS ADJUSTED BY PROFITS THEN ALLOCATED BY NEEDS
                ineed(xr, en) = eninvri(xr, en) * sken(xr, en)
                ineed(xr, en) *= eprofitrs(xr, en) ^ elass(xr, en)
                ' Need stays within 80% to 140% of last year's value. The eprodr and
                ' ennoprodsw overrides below bypass this band.
                ineed(xr, en) = Amax(0.8 * sineed(xr, en), Amin(1.4 * sineed(xr, en), ineed(xr, en)))
                If eprodr(xr, en) > 0 Then
                    ineed(xr, en) = sken(xr, en) * (eprodr(xr, en) + 1 / lke(en))
                End If

                If (ennoprodsw(xr) = 1 And en = 6 And Not CType(context, IContext).HistoricMode) Then
                    ineed(xr, en) = ENP(xr, 6) * QE(xr, 6)
                End If
            Next

            invreduc(xr) = 0
            Dim invreednorenew As Single = 0
            Dim invredprodrenew As Single = 0
            For en As Integer = 1 To 4 'restrict production to max resource levels
                ' The ceiling is reserve-years less potential production plus depreciation
                ' replacement, scaled by QE.
                invreednorenew = (RESER(xr, en) / Amax(prodtf(xr, en), 0.001) - enppot(xr, en) + ENP(xr, en) / lke(en)) * QE(xr, en)
                invredprodrenew = ENP(xr, en) * 0.3 * 1 / lke(en) * QE(xr, en)
                If (enpoilmax(xr) > 0.001 AndAlso en = 1) Then
                    If (ENP(xr, en) >= enpoilmax(xr)) Then
                        invreednorenew = invredprodrenew
                    End If
                End If
                If (enpgasmax(xr) > 0.001 AndAlso en = 2) Then
                    If (ENP(xr, en) >= enpgasmax(xr)) Then
                        invreednorenew = invredprodrenew
                    End If
                End If

                If (enpcoalmax(xr) > 0.001 AndAlso en = 3) Then
                    If (ENP(xr, en) >= enpcoalmax(xr)) Then
                        invreednorenew = invredprodrenew
                    End If
                End If

                ' Assure that policy does not radically skew energy production away from historic values until resources start to run down and new efficiency levels are reached
                If en = 3 AndAlso CType(context, IContext).HistoricMode Then
                    Dim coalrresterm As Single = ENDEM(xr) * EnpCoalDemRI(xr) 'driver in real terms for coal
                    Dim invreeducoal As Single = (coalrresterm - enppot(xr, en) + ENP(xr, en) / lke(en)) * QE(xr, en)
                    invreednorenew = Amin(invreednorenew, invreeducoal)
                End If

                If en = 4 Then '; Assure that policy does not radically skew energy production away from historic values until resources start to run down and new efficiency levels are reached
                    ' Unlike the coal limit, the hydro limit applies outside historic mode
                    ' too.
                    Dim hydroterm As Single = ENDEM(xr) * EnpHydroDemRI(xr) * 2 'driver in real terms for hydro
                    Dim invreeduhydro As Single = (hydroterm - enppot(xr, en) + ENP(xr, en) / lke(en)) * QE(xr, en)
                    invreednorenew = Amin(invreednorenew, invreeduhydro)
                End If

                ' reflects cost of lost production after reached max production
                invreednorenew = Amax(invreednorenew, invredprodrenew)
                invreduc(xr) += Amax(0, ineed(xr, en) - invreednorenew)
                ineed(xr, en) = Amax(invredprodrenew, Amin(invreednorenew, ineed(xr, en)))
            Next

            'restrict renweables to potential
            ' assumption here is that during the historic period renewables are almost always lower than potential.
            invreednorenew = (enppot(xr, 5) * 0.01 + ENP(xr, 5) / lke(5)) * QE(xr, 5)
            ' The en 5 ceiling allows 1% of potential plus depreciation, and the floor is 50%
            ' of depreciation.
            invredprodrenew = ENP(xr, 5) * 0.5 * 1 / lke(5) * QE(xr, 5)
            invreduc(xr) += Amax(0, ineed(xr, 5) - invreednorenew)
            ineed(xr, 5) = Amax(invredprodrenew, Amin(invreednorenew, ineed(xr, 5)))

            Dim SINEEDSUM As Single = 0
            For en As Integer = 1 To NEP
                ' sineed holds this year's values for next year's 80% to 140% band.
                sineed(xr, en) = ineed(xr, en)
                SINEEDSUM += ineed(xr, en)
            Next
            If SINEEDSUM < tineed(xr) Then ' prevents rapid decline, but allow for decline based on efficiency
                ' The total moves halfway toward the component sum and is never raised here.
                tineed(xr) = (tineed(xr) + SINEEDSUM) / 2
            End If
        Next ' end of all region loops

        SubAllYears()
    End Sub

End Module
