Option Strict Off
Option Explicit On

Imports IFs.Data

Partial Public Module Economy


#Disable Warning BC42105, BC42106
    Private Sub ComputePovGap(ByRef PovHC As Single, ByRef PopHC As Single, ByRef GiniInd As Single, ByRef PovThreshold As Single, ByRef PovGapShiftFac As Single, ByRef PovGapVar As Single)

        ' Headcount is turned into a share of population, capped at 0.99 and with the
        ' population floored at 0.0001, so the inverse normal below always gets a value under
        ' 1.
        Dim PropPoor As Single = Amin(0.99, PovHC / AMAX(0.0001, PopHC))
        Dim Z As Single = CalcNormalInverse(PropPoor)
        ' The floor at -3 stops a tiny poor share from producing an extreme log mean.
        ' ComputePovGapOld has no such floor, so the two can differ for very small headcounts.
        Z = AMAX(-3.0, Z)
        ' This inverts the lognormal Gini relation G = 2*Phi(sigma/sqrt(2)) - 1. GiniInd must
        ' be a fraction; a Gini of 40 instead of 0.40 puts the argument above 1.
        Dim SigmaYear As Single = Math.Sqrt(2) * CalcNormalInverse((GiniInd + 1.0) / 2.0)
        ' The log mean is chosen so that exactly PropPoor falls below the yearly line. For
        ' example, a line of 1.9 a day gives 365 * 1.9 = 693.5 a year.
        Dim LogMeanYear As Single = Math.Log(365.0 * PovThreshold) - SigmaYear * Z
        Dim MeanYear, PropBelow, MeanBelow, InitialEstimateGap As Single
        ' Shifting the log mean by sigma squared gives the share of total income held by
        ' people below the line, not the share of people.
        PropBelow = CalcLogNormalCDF(365.0 * PovThreshold, LogMeanYear + Math.Pow(SigmaYear, 2.0), SigmaYear).Value
        MeanYear = Math.Exp(LogMeanYear + 0.5 * Math.Pow(SigmaYear, 2))
        ' Gap = H - (mean / line) * income share below the line, as a percent of the line. It
        ' is floored at 0.
        InitialEstimateGap = 100.0 * AMAX(0, PropPoor - MeanYear / (365.0 * PovThreshold) * PropBelow)
        Dim IncreaseGap, PeriodYears As Single
        If PovGapShiftFac > 0 Then
            PeriodYears = 50
        Else
            PeriodYears = 200
        End If
        ' A positive shift is passed a 50-year period and a zero or negative shift a 200-year
        ' period.
        IncreaseGap = ConvergeOverTime(PovGapShiftFac, 0.0, PeriodYears)
        ' A negative adjustment may remove at most half of the initial estimate, so the result
        ' stays at or above half of it.
        If IncreaseGap < 0.0 And Math.Abs(IncreaseGap) > 0.5 * InitialEstimateGap Then
            IncreaseGap = -Amin(InitialEstimateGap * 0.5, Math.Abs(IncreaseGap))
        End If
        ' PovGapVar is the only output; the other ByRef arguments are only read.
        PovGapVar = InitialEstimateGap + IncreaseGap
    End Sub


#Enable Warning BC42105, BC42106

    Private Sub ComputePovGapOld(ByVal R As Integer)
        Dim PropPoor As Single = Amin(0.99, INCOMELT190LN(R) / AMAX(0.0001, POP(R)))
        Dim Z As Single = CalcNormalInverse(PropPoor)
        Dim SigmaYear As Single = Math.Sqrt(2) * CalcNormalInverse((GINIDOM(R) + 1.0) / 2.0)
        Dim LogMeanYear As Single = Math.Log(365.0 * 1.9) - SigmaYear * Z
        Dim MeanYear, PropBelow, MeanBelow, InitialEstimateGap As Single
        PropBelow = CalcLogNormalCDF(365.0 * 1.9, LogMeanYear + Math.Pow(SigmaYear, 2.0), SigmaYear).Value
        MeanYear = Math.Exp(LogMeanYear + 0.5 * Math.Pow(SigmaYear, 2))
        InitialEstimateGap = AMAX(0, PropPoor - MeanYear / (365.0 * 1.9) * PropBelow) * 100
        Dim IncreaseGap, PeriodYears As Single
        If PovGapShift(R) > 0 Then
            PeriodYears = 50
        Else
            PeriodYears = 200
        End If
        IncreaseGap = ConvergeOverTime(PovGapShift(R), 0.0, PeriodYears)
        If IncreaseGap < 0.0 And Math.Abs(IncreaseGap) > 0.5 * InitialEstimateGap Then
            IncreaseGap = -Amin(InitialEstimateGap * 0.5, Math.Abs(IncreaseGap))
        End If
        POVGAP(R) = InitialEstimateGap + IncreaseGap

    End Sub

    ' The reason that the Economy analysis is in two pieces is that for the first year or so, all the flows for each variable need to be computed. The actual results. Then each year, each variable is adjusted, based on the last year's values. Essentially, after the first year, each of the variables computed in the previous sections is 1) converged to the new results from results computed in the first-order global analysis, and then the difference between this year's intended and last year's intended is computed. That difference is then added to last year's actual result to get the current actual result. In the case of key macroeconomic results (not shown here), regressions are done to get the result for each country.

    Public Sub IFsEcoIntl1AllbutFirstYear(context As IForecastContext)
        ' This is the second piece, where each of the flows are converged from the first year results to the newest level of results, adjusted for the other variables. The variables within the next lines do not need to be further adjusted in this section.
        Array.Copy(SExRate, EXRATE, NR + 1)
        ' Each array is copied from index 0 to NR, and the adjustments below start from these
        ' stored values.
        Array.Copy(sxdebtrpa, XDEBTRPA, NR + 1)
        Array.Copy(sxgovtdebt, XGOVTDEBT, NR + 1)
        Array.Copy(sxgovtdebtb, XGOVTDEBTB, NR + 1)
        Dim gapini, wibb As Single
        Static gap2ini As Single
        Dim lifexpgap, lifexpgapint As Single
        gapini = 0.005
        ' this next line seems like it explains too much variance in GDP difference out to 2020. Might want to come back to this later and try converging it over 20 years instead of 'about 69 years'.
        If IY = 2 Then
            ' wibb is world GDP growth relative to WGDPI, so WFDIGRI is FDI stock growth in
            ' excess of GDP growth.
            wibb = (WGDP - WGDPI) / WGDPI
            If CType(context, IContext).HistoricMode Then
                WFDIGRI = gapini - wibb
            Else
                ' The net stock growth is the inflow raised by gapini, minus the stock divided
                ' by slks(4), taken over the stock.
                WFDIGRI = (WFDIFLOWS * (1.0 + gapini) - WFDIStock / slks(4)) / AMAX(0.001, WFDIStock) - wibb
            End If

            Dim ID As String = "GDP/Capita (PPP) Versus Life Expectancy (2005)"
            Dim EX As Single
            XYTABL(ID, WGDP / AMAX(0.001, WPOP), EX, context)
            Dim WLifExp As Single = 0
            For R = 1 To NR
                WLifExp += SLIFEXP(R) * POP(R)
            Next R
            WLifExp = WLifExp / AMAX(0.001, WPOP)
            WLifExpGapI = WLifExp - EX
            gap2ini = WLifExpGapI
        End If
        If IY > 2 Then
            Dim ID As String = "GDP/Capita (PPP) Versus Life Expectancy (2005)"
            Dim EX As Single
            XYTABL(ID, WGDP / AMAX(0.001, WPOP), EX, context)
            Dim WLifExp As Single = 0
            For R = 1 To NR
                WLifExp += SLIFEXP(R) * POP(R)
            Next R
            WLifExp = WLifExp / AMAX(0.001, WPOP)
            Dim WLifExpGap =
                    Amin(WLifExp - EX, gap2ini + 2.0)
            gap2ini = WLifExpGap
            lifexpgap = WLifExpGap - WLifExpGapI
        Else
            lifexpgap = 0.0
        End If
        Dim eppi = ConvergeOverTime(WFDIGRI, gapini, 20)
        Dim WFDI As Single
        ' When xfdiwgrm differs from 1 by more than 0.001, it scales the converged growth
        ' rate. Otherwise the additive percent xfdiwgradd is used instead.
        If xfdiwgrm < 0.999 OrElse xfdiwgrm > 1.001 Then
            WFDI = Amin(2.0 * WGDP, SWFDIRGDP * WGDP * (1.0 + eppi * xfdiwgrm))
        Else
            WFDI = Amin(2.0 * WGDP, SWFDIRGDP * WGDP * (1.0 + xfdiwgradd / 100))
        End If
        ' The ratio is stored before the life-expectancy boost, so that boost never compounds
        ' into next year's base.
        SWFDIRGDP = WFDI / WGDP
        WFDI += lifexpgap * elfdilifexp * WFDI
        Dim WIFFIN As Single = 0.0
        Dim WIFFOUT As Single = 0.0
        'setting stocks of FDI (inflow and outflow.
        'math based on two ideas. 1. growth of GDPPOT
        For R = 1 To NR
            Dim ID As String = "GDP/Capita (PPP) Versus FDI Stock Inflows Over GDP (2000)"
            Dim devideFDI, wibb2 As Single
            XYTABL(ID, GDPPCP(R), devideFDI, context)
            devideFDI = ConvergeOverTime(SXFDIGDPIn(R), devideFDI, 100)
            wibb2 = GDPPOT(R) * devideFDI
            Dim wibb3 = ConvergeOverTime(sxfdistockr(R), xfdistockr(R), 10)
            Dim Eppi2 = sxfdistock(R) * (1.0 + wibb3 / 100.0) * xfdistockm(R)
            ' One third comes from the table path and two thirds from last year's grown stock.
            ' For example, a table value of 30 and a grown stock of 60 give (30 + 120) / 3 =
            ' 50.
            XFDISTOCK(R) = (wibb2 + 2.0 * Eppi2) / 3.0
            XFDISTOCK(R) = Amin(XFDISTOCK(R), 3.0 * GDPPOT(R))
            WIFFIN += XFDISTOCK(R)
            ID = "GDP/Capita (PPP) Versus FDI Stock Outflows Over GDP (2000)"
            XYTABL(ID, GDPPCP(R), devideFDI, context)
            devideFDI = ConvergeOverTime(SXFDIGDPOUT(R), devideFDI, 100)
            XFDISTOUT(R) = GDPPOT(R) * devideFDI
            wibb3 = ConvergeOverTime(SXFDISTOUTR(R), xfdistockr(R), 10)
            XFDISTOUT(R) = XFDISTOUT(R) * (1.0 + wibb3 / 100.0) * xfdistoutm(R)
            XFDISTOUT(R) = Amin(XFDISTOUT(R), 3.0 * GDPPOT(R))
            WIFFOUT += XFDISTOUT(R)
            ' Next 3 equations normalize FDI (contribute to fixing GVAR model)
        Next R
        For R = 1 To NR
            ' Both inward and outward stocks are scaled to sum to WFDI, so world in and out
            ' match. WIFFIN and WIFFOUT must be nonzero.
            XFDISTOUT(R) = XFDISTOUT(R) / WIFFOUT * WFDI
            XFDISTOCK(R) = XFDISTOCK(R) / WIFFIN * WFDI
        Next R
        For R = 1 To NR
            Dim XFDIFINOld = sxfdistock(R) - sxfdistock(R) / slks(4)
            Dim XFDIFOutOld = sxfdistout(R) - sxfdistout(R) / slks(4)
            ' New flow = target stock minus last year's stock after the slks(4) share is
            ' removed. It is floored at 1% of last year's stock, so a positive stock never
            ' gets a negative flow.
            XFDIFIN(R) = AMAX(sxfdistock(R) * 0.01, XFDISTOCK(R) - XFDIFINOld)
            XFDIFOUT(R) = AMAX(sxfdistout(R) * 0.01, XFDISTOUT(R) - XFDIFOutOld)
        Next R
        Dim ST2FDIIN As Single = 0.0
        Dim ST2FDIINOLD As Single = 0.0
        Dim ST2FDIOUT As Single = 0.0
        For R = 1 To NR
            Dim EX As Single
            XYTABL("GDP/Capita (PPP) Versus Life Expectancy (2005)", GDP(R) / AMAX(0.001, POP(R)), EX, context)
            If IY = 2 Then
                lifexpgapinti(R) = SLIFEXP(R) - EX
                lifexpgapint = 0.0
                SLifExpGapInt(R) = lifexpgapinti(R)
            Else
                Dim wibb4 = Amin(SLIFEXP(R) - EX, SLifExpGapInt(R) + 2.0)
                SLifExpGapInt(R) = wibb4
                lifexpgapint = wibb4 - lifexpgapinti(R)
            End If
            ST2FDIINOLD += XFDIFIN(R)
            'This code accelerates change of fdi inflow if life exp gap is larger
            Dim tempa = CSng(Amin(0.5, AMAX(-0.5, lifexpgapint * 0.05)))
            XFDIFIN(R) = (XFDIFIN(R) + tempa * XFDIFIN(R)) * xfdifinm(R)
            XFDIFOUT(R) = XFDIFOUT(R) * xfdifoutm(R)
            ST2FDIIN += XFDIFIN(R)
            ST2FDIOUT += XFDIFOUT(R)
        Next R

        For R = 1 To NR
            ' Both inflows and outflows are rescaled to the inflow total taken before the
            ' multipliers, so the multipliers shift shares but not the world total.
            XFDIFOUT(R) = XFDIFOUT(R) * ST2FDIINOLD / ST2FDIOUT
            XFDIFIN(R) = XFDIFIN(R) * ST2FDIINOLD / ST2FDIIN
        Next R

        Dim SXFD11 As Single = 0.0
        Dim SXFD3 As Single = 0.0
        For R = 1 To NR
            ' The stock identity is previous stock plus flow minus the slks(4) share.
            XFDISTOCK(R) = sxfdistock(R) + XFDIFIN(R) - sxfdistock(R) / slks(4)
            XFDISTOUT(R) = sxfdistout(R) + XFDIFOUT(R) - sxfdistout(R) / slks(4)
            ST2FDIINOLD += XFDIFIN(R)
            SXFD11 += XFDISTOCK(R)
            SXFD3 += XFDISTOUT(R)
        Next R
        'Environmental Interaction Section.  The sums should be equal. 
        'The declaration of these variables comes from the environmental section that involves capital.
        ' Perfect equal sums is easy to create, simply use a common factor.
        ' Nothing is lost by doing this, since FIn and FOut are more "think about as a percent of capital" variables. 
        ' Thus the change when they are normed does not affect other variables.
        For R = 1 To NR
            XFDISTOCK(R) = XFDISTOCK(R) / SXFD11 * WFDI
            XFDISTOUT(R) = XFDISTOUT(R) / SXFD3 * WFDI
            ST2FDIINOLD += XFDIFIN(R)
            ' The normalized stocks become next year's starting values.
            sxfdistock(R) = XFDISTOCK(R)
            sxfdistout(R) = XFDISTOUT(R)
        Next R
        Dim epp = ConvergeOverTime(PortGRI, 0.005, 10)
        ' Until IY 10 the converging PortGRI rate is used. From then on growth is a fixed
        ' 0.005 scaled by xportwgrm. The world portfolio is capped at half of world GDP.
        If IY < 10 Then
            WPortfolio = Amin(0.5 * WGDP, SWPortfolioRGDP * WGDP * (1.0 + epp * xportwgrm))
            SWPortfolioRGDP = WPortfolio / WGDP
        Else
            WPortfolio = Amin(0.5 * WGDP, SWPortfolioRGDP * WGDP * (1.0 + 0.005 * xportwgrm))
            SWPortfolioRGDP = WPortfolio / WGDP
        End If
        Dim WPoRTFOLIOIN As Single = 0.0
        Dim WPoRTFOLIOOUT As Single = 0.0
        'XportfolioI  is used to identify those countries with a net foreign portfolio inflow.
        'If there is no foreign capital inflow, then of course, you don’t get any benefit from foreign portfolios
        For R = 1 To NR
            Dim ID As String
            Dim portrat, portr As Single
            If XPortfolioI(R) > 0 Then
                ID = "GDP/Capita (PPP) Versus Portfolio Stock Inflows Over GDP (2000)"
                XYTABL(ID, GDPPCP(R), portrat, context)
                portrat = ConvergeOverTime(SXPortGDPIn(R), portrat, 100)
                XPORTFOLIO(R) = GDPPOT(R) * portrat
                ' portr below has % change of normal growth of GDPPOT
                portr = ConvergeOverTime(SXPortfolioR(R), xportr(R), 10)
                XPORTFOLIO(R) = XPORTFOLIO(R) * (1.0 + portr / 100.0) * xportfoliom(R)
                XPORTFOLIO(R) = Amin(XPORTFOLIO(R), 0.5 * GDPPOT(R))
            Else
                XPORTFOLIO(R) = 0.0
            End If
            WPoRTFOLIOIN += XPORTFOLIO(R)
            ID = "GDP/Capita (PPP) Versus Portfolio Stock Outflows Over GDP (2000)"
            XYTABL(ID, GDPPCP(R), portrat, context)
            portrat = ConvergeOverTime(SXPortGDPOUT(R), portrat, 100)
            XPORTSTOUT(R) = GDPPOT(R) * portrat
            portr = ConvergeOverTime(SXPORTSTOUTR(R), xportr(R), 10)
            XPORTSTOUT(R) = XPORTSTOUT(R) * (1.0 + portr / 100.0) * xportstoutm(R)
            XPORTSTOUT(R) = Amin(XPORTSTOUT(R), 0.5 * GDPPOT(R))
            WPoRTFOLIOOUT += XPORTSTOUT(R)
        Next R

        ' when has a country received a portfolio inflow before, it has become attractive towards portfolio inflows. the results of this is
        ' when one had a negative inflow in the past, you do not benefit from foreign portfolios.when there is no inflow of capital why bother with foreign influence. 

        For R = 1 To NR
            'not zero. prevent instance where one had one and all left.
            XPORTFOLIO(R) = XPORTFOLIO(R) / AMAX(0.001, WPoRTFOLIOIN) * WPortfolio
            ' Outflows are scaled to the same WPortfolio as inflows. The 0.001 floor keeps the
            ' division finite when no country has an inflow, and then every share is zero.
            XPORTSTOUT(R) = XPORTSTOUT(R) / AMAX(0.001, WPoRTFOLIOOUT) * WPortfolio
            ' The flow is the change in stock and can be negative.
            XPORTFIN(R) = XPORTFOLIO(R) - SXPortfolio(R)
            XPORTFOUT(R) = XPORTSTOUT(R) - SXPORTSTOUT(R)
            SXPortfolio(R) = XPORTFOLIO(R)
            SXPORTSTOUT(R) = XPORTSTOUT(R)
        Next R
        ''Adding institutional assets to IMFCREDIT
        XIMFCREDITTOT = SXIMFCREDITTOT 'IMF New Credit + Special Partnership Account Credit (currently set to current commitment values for NAB)
        Dim eec As Single = 0.0
        Dim roa As Single = 0.0
        Dim sgsw As Single = 0.0
        Dim ncf As Single = 0.0
        Dim sst As Single = 0.0
        For R = 1 To NR
            ' Countries with a nonnegative initial credit (with a tolerance of 0.0001) repay
            ' interest plus principal spread over ximfcrrepr years, with a floor of 1. For
            ' example, credit 100, 5% interest and 10 years give 5 + 10 = 15. The others pay
            ' subscriptions that grow at ximfcreditr, capped at 0.1% of GDPPOT.
            If XIMFCREDITI(R) > -0.0001 Then
                XIMFCRFOUT(R) = SXIMFCREDIT(R) * ximfcrintr / 100.0 + SXIMFCREDIT(R) / AMAX(1, ximfcrrepr)
                roa += XIMFCRFOUT(R)
            Else
                Dim dc As Single = 0.001 * GDPPOT(R)
                XIMFSUBF(R) = Amin(dc, SXIMFSUBF(R) * (1.0 + ximfcreditr / 100.0))
                SXIMFSUBF(R) = XIMFSUBF(R)
                sst += XIMFSUBF(R)
            End If
        Next R
        For R = 1 To NR
            ' Total new lending is the initial inflows scaled by the pool's ratio to its
            ' initial size. XIMFCREDITTOTI must be nonzero.
            XIMFCRFIN(R) = XIMFFLOWSINTOTI * XIMFCREDITTOT / XIMFCREDITTOTI * (XIMFCRFINI(R) / AMAX(0.001, XIMFFLOWSINTOTI))
            ncf += XIMFCRFIN(R)
        Next R
        ' Next year's pool gets repayments back, loses new lending and gains subscriptions
        ' weighted by ximfcreqr.
        SXIMFCREDITTOT = XIMFCREDITTOT + roa - ncf + sst * ximfcreqr
        Dim ccy As Single = 0.0
        For R = 1 To NR
            'here we can cut off the new imf flows if we can get all the credit below some investment.
            XIMFCRFIN(R) = IMFCREDITPI(R) / 100.0 * GDPPOT(R) * ximfcrfinm(R)
            ccy += XIMFCRFIN(R)
        Next R
        For R = 1 To NR
            ' The per-country values act only as shares; they are rescaled so their total
            ' equals ncf.
            XIMFCRFIN(R) = XIMFCRFIN(R) * ncf / AMAX(0.001, ccy)
            SXIMFCRFIN(R) = XIMFCRFIN(R)
            XIMFCREDIT(R) = SXIMFCREDIT(R) + XIMFCRFIN(R) - XIMFCRFOUT(R) - XIMFSUBF(R)
            SXIMFCREDIT(R) = XIMFCREDIT(R)
        Next R
        ''Adding institutional assets to world bank loan
        Dim nlw As Single = 0.0
        Dim nld As Single = 0.0
        Dim uty As Single = 0.0
        Dim swi As Single = 0.0
        XWBLOANSTOT = sxwbloanstot
        For R = 1 To NR
            If XWBLOANSI(R) > -0.0001 Then
                XWBLNFOUT(R) = SXWBLOANS(R) * xwblnintr / 100.0 + SXWBLOANS(R) / AMAX(1, xwblnrepr)
                nlw += XWBLNFOUT(R)
            Else
                Dim dc As Single = 0.001 * GDPPOT(R)
                XWBSUBF(R) = Amin(dc, SXWBSUBF(R) * (1.0 + xwbloanr / 100.0))
                SXWBSUBF(R) = XWBSUBF(R)
                swi += XWBSUBF(R)
                ' Countries with a negative initial loan stock keep their initial outflow each
                ' year.
                XWBLNFOUT(R) = XWBLNFOUTI(R)
            End If
        Next R
        For R = 1 To NR
            XWBLNFIN(R) = wbloansrgdpi(R) / 100.0 * GDPPOT(R)
        Next R
        uty = XWBFLOWSINTOTI * XWBLOANSTOT / XWBLOANSTOTI
        sxwbloanstot = XWBLOANSTOT + nlw - uty + swi * xwblneqr
        Dim naf As Single = 0.0
        Dim nak As Single = 0.0
        For R = 1 To NR
            ' AID is divided by GDPPOT with no floor, so GDPPOT must be nonzero.
            aidpergdp(R) = AMAX(0, AID(R) / GDPPOT(R) * 100)
            AnalFunc("World Bank Loans as % of Recipient GDP", New Single() {GDPPCP(R), GINIDOM(R),
                                                                             aidpergdp(R)}, nak,
                     New String() {"GDPPCP", "GINIDOM", "AIDPERGDP"}, context)
            nak = AMAX(0, Amin(10, nak))
            ' The table result is clamped to 0..10 and applied only where the initial percent
            ' is positive. Otherwise the base share is kept.
            If wbloanspi(R) > 0 Then XWBLNFIN(R) = XWBLNFIN(R) * nak / wbloanspi(R) * xwblnfinm(R)
            naf += XWBLNFIN(R)
        Next R
        For R = 1 To NR
            ' The loans are rescaled so the total equals uty, the lending the pool supports
            ' this year.
            XWBLNFIN(R) = XWBLNFIN(R) / AMAX(0.001, naf) * uty
            XWBLOANS(R) = SXWBLOANS(R) + XWBLNFIN(R) - XWBLNFOUT(R) - XWBSUBF(R)
            SXWBLOANS(R) = XWBLOANS(R)
        Next R
        For R = 1 To NR
            Dim eaa, ddp As Single
            eaa = 0.0
            For T = 1 To NWBTar
                XWBFLOWS(R, T) = XWBLNFIN(R) * xwbsectar(T) / 100.0 * sxwbflowsr(R, T)
                eaa += XWBFLOWS(R, T)
            Next T
            ' Sector flows are renormalized to the country inflow only when their sum exceeds
            ' 0.01. Smaller sums keep the raw shares.
            If eaa > 0.01 Then
                For T = 1 To NWBTar
                    XWBFLOWS(R, T) = XWBFLOWS(R, T) * XWBLNFIN(R) / eaa
                Next T
            End If
        Next R

        RemittancesAllbutFirstYear(NR)


        ' TimeA needs to start by being converged from TimeB, since that remains in DebtRpayAD.
        For R = 1 To NR
            ' Firm debt grows by a fixed 3% a year.
            XFIRMDEBT(R) = SXFIRMDEBT(R) * 1.03
            SXFIRMDEBT(R) = XFIRMDEBT(R)
            ' What it cost you to get there
            Dim Z1 As Single
            ' Z1 is the debt ratio when it is above 1, capped at 3, and otherwise 1. It scales
            ' both elasticities.
            If XDEBTRPA(R) / GDPPOT(R) > 1.0 Then
                Z1 = Amin(3.0, XDEBTRPA(R) / GDPPOT(R))
            Else
                Z1 = 1.0
            End If
            Dim REstCha = elerca1 * Z1

            Dim REstSpe = elerca2 * Z1 * 2

            If IY = 2 Then
                XDEBTIRat(R) = XDEBTRPA(R) / GDPPOT(R)
            ElseIf IY > 2 And gdprext(R) > -90 And Math.Abs(XDEBTRPA(R) / GDPPOT(R)) < Math.Abs(XDEBTIRat(R)) Then
                XDEBTIRat(R) = XDEBTRPA(R) / GDPPOT(R)
            End If

            Dim ID As String = "GDP/Capita (PPP) Versus International Debt Ratio GDP (2000)"
            Dim gaptemp As Single
            XYTABL(ID, GDPPCP(R), gaptemp, context)

            Dim debtrepayN = XDEBTIRat(R) * repayrm(R)
            'you really can't stay in arrears or deliquent on your debt for the ent9ire time.
            ' there are other sticks with debt that lead you to pay it off as soon as possible. it ranges from harming ones credibility for future loans on good terms, sanctions, to invasion
            ' and just general reluctance to allow arrears to persist endlessly. this is an attempt to represent motivators and disinncetives.
            Dim debtrepayT = ConvergeOverTime(XDEBTIRat(R), 0.0, 200)
            ' you want it to stay around debt ratio of 1. if you have moved too fast and made gdp jump too much with improvemnets it is a short term gain and you gotta pay it down.

            Dim debtrepayper = (XDEBTRPA(R) / GDPPOT(R) - debtrepayT) * 100
            Dim gdprhome = XDEBTRPA(R) / GDPPOT(R) * 100 - ssxdebtrpapercent(R)
            ' Positions below -1 times GDPPOT are damped by their own size. For example, a
            ' ratio of -2 halves both terms.
            If XDEBTRPA(R) / GDPPOT(R) < -1 Then
                debtrepayper /= Math.Abs(XDEBTRPA(R) / GDPPOT(R))
                gdprhome /= Math.Abs(XDEBTRPA(R) / GDPPOT(R))
            End If
            ADJSTR(200, debtrepayper, gdprhome, REstCha, REstSpe, Z1)
            ' EXRATE is multiplied by Z1 as it stands after ADJSTR.
            EXRATE(R) = EXRATE(R) * Z1
            'US dollars to 1's currency / Exchange Rate of 1's cuurency to purchasing power parity US dolllars <- way to make it more stable)
            ' these are the ranges of specific formulars
            EXRATE(R) = CSng(AMAX(0.7 * SExRate(R), Amin(1.3 * SExRate(R), EXRATE(R))))
            EXRATE(R) = AMAX(0.001, Amin(100.0, EXRATE(R))) 'Can be used sooner, but prevents a first year drastic. perhaps allow more freedom
        Next R

    End Sub

End Module
