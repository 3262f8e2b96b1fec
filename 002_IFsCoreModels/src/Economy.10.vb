' Advances the economy model by one year for every year after the first. ifsECO2AllbutFirstYear
' builds sectoral value added for each region from a Cobb-Douglas production function,
' input-output matrices, capacity utilization and an adjustment toward the external GDP growth
' rate, then derives GDP, final demand and PPP values. ifsECO3AllbutFirstYear turns the new GDP
' and labor into smoothed growth rates. ifsECO4AllbutFirstYear allocates investment across
' sectors, sets the energy export squeeze fractions and world sector prices, then calls
' ifsECO5AllbutFirstYear. Module arrays link them: ECO4 writes SWP and shom, which ECO2 reads, and
' ECO2 writes zsp and GDPPOT, which ECO4 uses for its investment base.
Imports System.Math
Imports NLog
Imports IFs.Data
Partial Public Module Economy


    Public Sub ifsECO2AllbutFirstYear(ByVal context As IForecastContext)

        Dim GDPADJIterDummy As Single
        Dim capgdp As Single
        Dim shock1 As Single


        'tell GDP hamster to start over
        WGDP = 0
        ' The flag is 1 only when the prior model year is the shock year and the US external
        ' growth rate is negative; it later chooses how the growth adjustment is split between tef
        ' and CAPUT.
        If IY = 2 Then GDPADJIterDummy = 0
        If IY - 1 + FirstYear = 2020 And gdprext(USAidx) < 0 Then GDPADJIterDummy = 1

        ' KS is overwritten from SKS so the production function below uses the stored stock, not a
        ' value left over from an earlier pass.
        Array.Copy(SKS, KS, SKS.Length)

        For R = 1 To NR
            'generate a simplified version of GDP
            'calculate Value Added in all regions and sectors
            GDP(R) = 0
            GDPRPA(R) = 0
            GDPPOTRPA(R) = 0
            GDPPOT(R) = 0
            'Return to natural resource sector
            SSPREN(R) = spri(R, 2)

            'calculate value added in all sectors
            egdppcp = SGDPPOTPCDALF(R) * (1 + igdprcor(R)) / POP(R)
            TbName = "GDP/Capita (PPP) Versus Cobb-Douglas Alpha (GTAP 5)"
            XYTABL(TbName, egdppcp, CDALF(R), context)
            ' The table value is a percentage; /100 turns it into a fraction, kept within [0.2,
            ' 1].
            CDALF(R) = AMAX(0.2, Amin(CDALF(R) / 100, 1))
            ' Climate loss as a fraction of output, capped at 50%; e.g. SClimEconImp 3 and
            ' ClimEconImpI 1 give 0.02.
            capgdp = Amin(0.5, (SClimEconImp(R) - ClimEconImpI(R)) / 100)
            If IY = 2 Then SClimImp(R) = 0
            For column = 1 To NSec
                alphas(R, column) = CDALF(R) * salphas(R, column)
                alphas(R, column) = AMAX(0, Amin(alphas(R, column), 1))
                ' AndAlso binds tighter than OrElse, so this selects sectors 3 and up, plus
                ' agriculture or energy only when agon or enon is below 0.9; the same test recurs
                ' below to mark production-function sectors.
                If column > 2 OrElse column = 1 AndAlso agon < 0.9 OrElse column = 2 AndAlso enon < 0.9 Then
                    Dim LABFX, CAPFX As Single
                    LABFX = KS(R, column) ^ alphas(R, column)
                    CAPFX = LABS(R, column) ^ (1 - alphas(R, column))
                    ' Value added is cda * tef * KS^alpha * LABS^(1-alpha).
                    VADD(R, column) = cda(R, column) * tef(R, column) * LABFX * CAPFX
                    If climeconimpsw > 0.5 Then
                        ' With capgdp 0.02 value added is scaled by 0.98 and ECGRCLIMGDP becomes
                        ' -2.
                        VADD(R, column) = VADD(R, column) * (1 - capgdp)
                        ECGRCLIMGDP(R, column) = -capgdp * 100
                    Else
                        ECGRCLIMGDP(R, column) = 0.0
                    End If
                    VADD(R, column) = AMAX(0.0001, Amin(VADD(R, column), 100000.0F))
                ElseIf column = 1 And envylchgm(R) < 0.01 And climeconimpsw > 0.5 Then
                    ' When agriculture is not on the production function, the climate loss goes
                    ' straight to its gross output ZS instead.
                    ZS(R, 1) = ZS(R, 1) * (1 - capgdp)
                End If
            Next
            SClimImp(R) = capgdp

            'calculate input output matrices
            Dim AMATSum As Single
            For column = 1 To NSec
                ints(R, column) = 0
                AMATSum = 0
                For row = 1 To NSec
                    If row = 2 Then
                        ' Only the energy row is scaled by the energy-to-GDP ratio against its
                        ' stored value, kept within [0.01, 5]; every row is then scaled by its own
                        ' input multiplier.
                        shock1 = ENRGDP(R) / senrgdp(R)
                        shock1 = AMAX(0.01, Amin(5, shock1))
                    Else
                        shock1 = 1
                    End If
                    Select Case row
                        Case 1
                            shock1 *= inputagrim(R, column)
                        Case 2
                            shock1 *= inputenerm(R, column)
                        Case 3
                            shock1 *= inputmatem(R, column)
                        Case 4
                            shock1 *= inputmanum(R, column)
                        Case 5
                            shock1 *= inputservm(R, column)
                        Case 6
                            shock1 *= inputictm(R, column)
                    End Select

                    AMat(R, row, column) = EIOMat(R, row, column, context) * shock1
                    AMATSum = AMATSum + AMat(R, row, column)
                Next
                ' The column sum is capped at 0.95 so 1 - AMATSum stays at least 0.05 and gross
                ' output stays finite.
                AMATSum = Amin(0.95, AMATSum)
                If column > 2 Or (column = 1 And agon < 0.9) Or (column = 2 And enon < 0.9) Then
                    'ZS is a fraction greater than VADD, when inventories are counted (fractions in A, s Matrix)
                    ZS(R, column) = VADD(R, column) / (1 - AMATSum)
                Else
                    ' For sectors not on the production function, gross output ZS is given and
                    ' value added is backed out; e.g. ZS 100 with AMATSum 0.4 gives VADD 60.
                    VADD(R, column) = ZS(R, column) * (1 - AMATSum)
                End If
                For row = 1 To NSec
                    ' ints is indexed by (row, column), not by region; it holds the current
                    ' region's intermediate flows.
                    ints(row, column) = ZS(R, column) * AMat(R, row, column)
                Next
            Next
            Dim aginputs As Single
            aginputs = 0
            For column = 1 To NSec
                aginputs = aginputs + ints(1, column)
            Next
            For column = 1 To NSec
                ' Rescales the agriculture input row so its total matches iINTSAg * AgINTSFlows /
                ' iAgINTSFlows while keeping each column's share, then rebuilds that row of AMat
                ' from the new flows.
                ints(1, column) = iINTSAg(R) * AgINTSFlows(R) / iAgINTSFlows(R) * ints(1, column) / aginputs
                AMat(R, 1, column) = ints(1, column) / ZS(R, column)
            Next

            'aob  ocean producers matrix
            For column = 1 To NSec
                ' Second pass over the columns with the revised agriculture row: ZS or VADD is
                ' recomputed, gross output is saved in zsp, and potential GDP is summed both
                ' plainly and at world prices SWP.
                ints(R, column) = 0
                AMATSum = 0
                For row = 1 To NSec
                    AMATSum = AMATSum + AMat(R, row, column)
                Next
                AMATSum = Amin(0.95, AMATSum)
                If column > 2 Or (column = 1 And agon < 0.9) Or (column = 2 And enon < 0.9) Then
                    'ZS is a fraction greater than VADD, when inventories are counted (fractions in A, s Matrix)
                    ZS(R, column) = VADD(R, column) / (1 - AMATSum)
                Else
                    VADD(R, column) = ZS(R, column) * (1 - AMATSum)
                End If
                For row = 1 To NSec
                    ints(row, column) = ZS(R, column) * AMat(R, row, column)
                Next
                zsp(R, column) = ZS(R, column)
                GDPPOT(R) = GDPPOT(R) + VADD(R, column)
                GDPPOTRPA(R) = GDPPOTRPA(R) + VADD(R, column) * SWP(column)
            Next
            GDPPOT(R) = AMAX(0.001, GDPPOT(R))

            'Calc of PPPCONV and GDPPCP

            Dim GDPPPPIter As Integer = -5
            If bGDPPCPExogenous Then
                'ratio of ppp for region and market economy of US
                ifsEcoPPP(R, FunctionRatioPPP, context)
                ' GDPPPPIter starts at -5; unless this call raises it to 1 or more, PPPCONV is
                ' later computed by ifsEcoPPP rather than backed out from GDPPCP.
                ReplaceVarWithExogenousForecastxReg("GDPPCP", "", "",
                                              CStr(CShort(FirstYear + IY) - 1), R, context,
                                              bGDPPCPExogenous, SGDP(R), GDPPPPIter)
            End If

            CapacityUtil(R)

            'calc of output table
            Dim VADDSectorSum, VADDTempSum As Single

            For sector = 1 To NSec
                ' Value added before the capacity reshuffle is kept so the per-sector change it
                ' causes can be measured.
                VaddPreCaput(R, sector) = VADD(R, sector)
            Next


            VADDSectorSum = 0
            VADDTempSum = 0

            For sector = 3 To NSec
                VADDSectorSum = VADDSectorSum + VADD(R, sector)
            Next
            For sector = 3 To NSec
                VADDTempSum = VADDTempSum + VADD(R, sector) * CAPUT(R, sector) / caputtar
            Next
            For sector = 3 To NSec
                ' Shifts value added among sectors 3 and up in proportion to CAPUT/caputtar while
                ' keeping their total; e.g. two sectors of 100 with ratios 1.1 and 0.9 become 110
                ' and 90.
                VADD(R, sector) = VADD(R, sector) / VADDTempSum * VADDSectorSum * (CAPUT(R, sector) / caputtar) ' share of "caputtar" capital has been merged with vadd
                Dim tempcaputrat As Single
                tempcaputrat = (VADD(R, sector) / VaddPreCaput(R, sector) - 1)
                If IY = 2 Then SCaputImp(R, sector) = 0
                ' Reports this year's capacity effect minus last year's, as a percentage;
                ' SCaputImp holds the previous ratio and is reset in the second model year.
                ECGRCAPUTGDP(R, sector) = (tempcaputrat - SCaputImp(R, sector)) * 100
                SCaputImp(R, sector) = tempcaputrat
            Next
            For sector = 1 To 2
                ECGRCAPUTGDP(R, sector) = 0
            Next

            'add export squeeze mechanism
            squeez = 0

            Dim rectrdshk As Single
            ' With squeez set to zero the factor below is 1, so this loop only applies the 0.0001
            ' floor.
            rectrdshk = shom(R) * squeez
            For sector = 1 To NSec
                Dim rectrdshkf As Single
                rectrdshkf = 1 - rectrdshk
                VADD(R, sector) = AMAX(0.0001, VADD(R, sector) * rectrdshkf)
            Next

            'add additional shock to sectors which experience unexpected growth
            GDPADJ(R) = 0.0
            ' Regions with an external growth rate below -65 skip the adjustment, keeping GDPADJ
            ' at 0 and leaving sVADD and SmVadd unchanged.
            If gdprext(R) < -65 Then
                GoTo NoGDPADJ
            End If

            Dim svre As Single
            Dim fsectvadd As Single = 0
            Dim fsectvadd2 As Single = 0
            Dim fsectvadd1 As Single = 0
            Dim fsectvadd12 As Single = 0
            For sector = 1 To NSec
                If sector > 2 OrElse sector = 1 AndAlso agon < 0.9 OrElse sector = 2 AndAlso enon < 0.9 Then
                    fsectvadd1 = fsectvadd1 + sVADD(R, sector)
                    fsectvadd12 = fsectvadd12 + VADD(R, sector)
                Else
                    fsectvadd = fsectvadd + sVADD(R, sector)
                    fsectvadd2 = fsectvadd2 + VADD(R, sector)
                End If
            Next
            Dim vpre, vafter, gap, vadditional, gdpadjr As Single

            ' vpre is this year's total value added and vafter last year's stored sVADD total,
            ' each split into production-function sectors and the rest.
            vpre = fsectvadd12 + fsectvadd2
            vafter = fsectvadd1 + fsectvadd

            gap = vpre - vafter
            vadditional = vafter * (gdprext(R) / 100)
            svre = vadditional - gap
            ' Extra value needed to hit the external growth rate, as a fraction of current
            ' production-function value added. E.g. last total 1000, current 1010, gdprext 3:
            ' target gain 30, gap 10, so 20 more; over 800 that is 0.025, and scaling those
            ' sectors by 1.025 gives 1030.
            gdpadjr = AMAX(-0.9, svre / fsectvadd12)
            GDPADJ(R) = gdpadjr

            If gdpadjsw = 1 Then
                ' ReDim clears every earlier entry; a nonzero base value from dfBaseGDPADJ then
                ' replaces the computed rate, though GDPADJ(R) keeps the computed one.
                ReDim GDPADJBASE(IY)
                If dfBaseGDPADJ.RowCount > (IY - 1) * NR Then GDPADJBASE(IY) = dfBaseGDPADJ(getDataFrameIdxFromDims(CShort(CShort(FirstYear + IY) - 1), FirstYear, CShort(R), CShort(NR), 0, 1, 0, 1)).Value
                If GDPADJBASE(IY) <> 0 Then
                    gdpadjr = GDPADJBASE(IY)
                End If
            End If

            For sector = 1 To NSec
                If sector > 2 Or sector = 1 And agon < 0.9 Or sector = 2 And enon < 0.9 Then
                    ' Outside the two-year shock window the whole adjustment goes to tef; after it
                    ' CAPUT also returns to caputtar.
                    If IY - 1 + FirstYear < 2020 Or IY - 1 + FirstYear > 2021 Then
                        If IY - 1 + FirstYear > 2021 Then
                            tef(R, sector) = tef(R, sector) * (1 + gdpadjr)
                            CAPUT(R, sector) = caputtar
                            SCAPUT(R, sector) = CAPUT(R, sector)
                        Else
                            tef(R, sector) = tef(R, sector) * (1 + gdpadjr)
                        End If
                    Else
                        If GDPADJIterDummy < 1 Then
                            tef(R, sector) = tef(R, sector) * (1 + gdpadjr)
                            CAPUT(R, sector) = caputtar
                            SCAPUT(R, sector) = CAPUT(R, sector)
                        Else
                            ' In the shock window with the flag set, the adjustment is split:
                            ' tfpshockadjshr goes to tef and the rest to capacity use. E.g.
                            ' gdpadjr -0.1 and share 0.3 give tef * 0.97 and CAPUT * 0.93.
                            tef(R, sector) = tef(R, sector) * (1 + gdpadjr * tfpshockadjshr(R))
                            CAPUT(R, sector) = CAPUT(R, sector) * (1 + gdpadjr * (1 - tfpshockadjshr(R)))
                            If IY - 1 + FirstYear = 2020 Then
                                SCAPUT(R, sector) = caputtar
                            Else
                                SCAPUT(R, sector) = CAPUT(R, sector)
                            End If
                        End If
                    End If

                    ' tef is kept within [0.01, 100000] before being copied to TEFF.
                    tef(R, sector) = AMAX(0.01, Amin(tef(R, sector), 100000.0F))
                    TEFF(R, sector) = tef(R, sector)
                    VADD(R, sector) = VADD(R, sector) * (1 + gdpadjr)
                End If
            Next

            For sector = 1 To NSec
                sVADD(R, sector) = VADD(R, sector)
                ' SmVadd is an exponential average giving this year's value added a weight of 0.2.
                SmVadd(R, sector) = SmVadd(R, sector) * 0.8 + VADD(R, sector) * 0.2
            Next

NoGDPADJ:

            'create gSAM matrix for GSIM export
            For column = 1 To NSec
                ints(R, column) = 0
                Dim gsamsum As Single = 0.0
                For row = 1 To NSec
                    gsamsum += AMat(R, row, column)
                Next
                ' Gross output is rebuilt from the final value added so the exported gSAM and
                ' final demand match it.
                ZS(R, column) = VADD(R, column) / (1 - Amin(0.95, gsamsum))
                For row = 1 To NSec
                    ints(row, column) = ZS(R, column) * AMat(R, row, column)
                    gSAM(IY, R, row, column) = ints(row, column)
                Next
            Next

            'calculate final consumption demand
            For row = 1 To NSec
                Dim sumasaD As Single = 0.0
                For column = 1 To NSec
                    sumasaD += ints(row, column)
                Next
                ' Final demand for each sector's output is its gross output minus the intermediate
                ' use of that output by all sectors.
                PFD(R, row) = ZS(R, row) - sumasaD
            Next

            'calculate factor incomes  Moved to labour module

            'calculate GDP
            For sector = 1 To NSec
                GDP(R) = GDP(R) + VADD(R, sector)
                VADDRPA(R, sector) = VADD(R, sector) * SWP(sector)
                GDPRPA(R) = GDPRPA(R) + VADDRPA(R, sector)
            Next

            GDP(R) = AMAX(0.001, GDP(R))
            GDPRPA(R) = AMAX(0.001, GDPRPA(R))

            GDPPC(R) = GDP(R) / POP(R)
            'for exogenous variable GDPPCP
            If bGDPPCPExogenous = False OrElse gdprext(R) < -65 OrElse GDPPPPIter < 1 Then
                'calc PPPCONV if GDPPCP is not exogenous
                'ratio of ppp for region and market economy of US
                ifsEcoPPP(R, FunctionRatioPPP, context)
                GDPPCP(R) = GDPPC(R) * PPPCONV(R)
            Else
                ' With an exogenous GDPPCP in force, the conversion factor is backed out from it
                ' instead of being computed.
                PPPCONV(R) = GDPPCP(R) / GDPPC(R)
            End If

            GDPPCP2005(R) = GDPPCP(R) / RatioGDP2011to2005GDP(R)
            GDPP(R) = AMAX(0.001, GDP(R) * PPPCONV(R))
            ' ECGRCLIMGDP(R, 4) is -capgdp*100 or 0, so this adds the sector 4 climate loss back
            ' onto potential GDP before smoothing.
            GDPPotTerm = GDPPOT(R) * (1 - ECGRCLIMGDP(R, 4) / 100)
            'GDP/POP ON NEW METHOD
            SGDPPOTPCDALF(R) = GDPPotTerm * PPPCONV(R) * 0.2 + 0.8 * SGDPPOTPCDALF(R)
            ' WGDP was reset at the start, so after the loop it is the sum of all regions' GDP.
            WGDP = WGDP + GDP(R)
        Next
        SWGDP = WGDP

        For R = 1 To NR
            For reg = 1 To NSec
                ' The inner loop runs over sectors even though its variable is named reg.
                SSVADD(R, reg) = VADD(R, reg)
            Next
        Next

        ForAid(NR)

    End Sub

    '----

    Public Sub ifsECO3AllbutFirstYear(ByVal context As IForecastContext)

        Dim grgdp, aglabr As Single

        ' Growth rates are measured against SGDP, SLab and sgdprpa; the GDP rates are 0 when the
        ' base is 0.001 or less.
        For R = 1 To NR
            'generate a simplified version of GDP
            'smooth GDP, labor for later regression of capital parameter
            GDPR(R) = 0
            If SGDP(R) > 0.001 Then
                GDPR(R) = (GDP(R) - SGDP(R)) / SGDP(R)
            End If
            ' GDP growth is smoothed with weight 0.05 on the new rate; labor growth below uses
            ' 0.1.
            SmoothGDPR(R) = SmoothGDPR(R) * 0.95F + GDPR(R) * 0.05F
            'aeh labor smooth
            aglabr = (LAB(R) - SLab(R)) / SLab(R)
            SmoothLabR(R) = SmoothLabR(R) * 0.9F + aglabr * 0.1F
            ' The labor base is updated here so the next year's labor growth uses this year's
            ' labor.
            SLab(R) = LAB(R)
            ssGDP(R) = SGDP(R)
            grgdp = 0
            If sgdprpa(R) > 0.001 Then
                grgdp = (GDPRPA(R) - sgdprpa(R)) / sgdprpa(R)
            End If
            SmoothGDPRPAR(R) = SmoothGDPRPAR(R) * 0.95F + grgdp * 0.05F
            ' sgdprpa takes this year's value after its growth is measured, so the base rolls
            ' forward.
            sgdprpa(R) = GDPRPA(R)
        Next

    End Sub

    Public Sub ifsECO4AllbutFirstYear(ByVal context As IForecastContext)

        Dim Znon As Single
        Dim dkn, dkp, fff As Single


        For R = 1 To NR
            'generate capital investment data
            Znon = 0
            For sector = 1 To NSec
                ' The investment base is gross output plus the sector's ims share of GDPI,
                ' rescaled by potential GDP.
                StBase(R, sector) = zsp(R, sector) + ims(R, sector) * GDPPOT(R) / GDPI(R)
                '---------------capital
                'REMOVE SECTORAL  ADJUSTMENTS TO TEFF THAT DO NOT PERSIST
                If sector > 2 OrElse sector = 1 AndAlso agon < 0.9 OrElse sector = 2 AndAlso enon < 0.9 Then
                    ' Gaps between stored capital and the target and trend levels go to ADJSTR,
                    ' which sets the factor fff that scales the sector's investment.
                    dkn = SST(R, sector) - dstl * StBase(R, sector)
                    dkp = SST(R, sector) - SSTS(R, sector) * (1 + igdprcor(R))
                    ADJSTR(StBase(R, sector), dkn, dkp, elinst1, elinst2, fff)
                    IDS(R, sector) = IGCF(R) * IDK(R, sector) * idsm(R, sector) * fff
                End If
                Dim idlimit As Single
                idlimit = IDK(R, sector) * IGCF(R) * 0.5F
                ' Every sector's investment is held between half its prior share of IGCF and all
                ' of IGCF; sectors not on the production function keep their earlier IDS before
                ' this clamp.
                IDS(R, sector) = AMAX(idlimit, Amin(IDS(R, sector), IGCF(R)))

                'force some important food and energy sectors to do some national investment
                'maximize national capital investment to 150% of average national investment level for food
                'times (now: energy for ids) sector specific scalar
                If sector = 1 Then
                    ' Agriculture investment is capped at 30% of IGCF and at 2.5 times its sidk
                    ' share.
                    IDS(R, sector) = Amin(IGCF(R) * 0.3, Amin(IGCF(R) * sidk(R, sector) * 2.5, IDS(R, sector)))
                End If
                If sector = 2 Then
                    ' Energy is capped at 50% of IGCF and 3 times its sidk share only when
                    ' ennoprodsw is 0 or in historic mode.
                    If ennoprodsw(R) = 0 Or context.HistoricMode Then IDS(R, sector) = Amin(IGCF(R) * 0.5, Amin(IGCF(R) * sidk(R, sector) * 3, IDS(R, sector)))
                End If
                Znon = Znon + IDS(R, sector)
            Next
            For sector = 1 To NSec
                ' Rescales so sector investment sums to IGCF, and IDK becomes each sector's share;
                ' e.g. IGCF 100 and a sum of 125 scale every sector by 0.8.
                IDS(R, sector) = IDS(R, sector) * IGCF(R) / Znon
                IDK(R, sector) = IDS(R, sector) / IGCF(R)
            Next
            shom(R) = 0
        Next

        'Round Table for Exports
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'total energy shortfall not covered by imports
        SumEnShort = 0
        WImpEn = 0

        For R = 1 To NR
            If enpm(R, 1) < 1 Then
                ' Adds each region's unmet share of energy production, (1 - enpm) * ENP, to the
                ' total shortfall.
                SumEnShort += (1 - enpm(R, 1)) * ENP(R, 1)
            End If
            WImpEn = WImpEn + ENM(R)
        Next
        WImpEn = AMAX(0.001, WImpEn)

        'export squeeze fraction
        If enon > 0.5 Then
            For R = 1 To NR
                ' A region's squeeze is its own shortage fraction plus its share of world energy
                ' imports times the total shortfall, capped at 0.15.
                shom(R) = ENSHO(R) / (ENDEM(R) + ENX(R)) + ENM(R) / WImpEn * SumEnShort
                shom(R) = Amin(0.15, shom(R))
            Next
        End If

        'calculate world prices for continuing round of exports
        If IY = 2 Then
            ' In the second model year the world agriculture and energy prices are stored as bases
            ' for the price indexes below.
            wapi = WAP(1)
            WEPI = WEP
        End If
        TWorldVadd = 0
        TWorldVaddWP = 0
        For sector = 1 To NSec
            TZS = 0
            SZSPRI = 0
            If sector > 2 OrElse sector = 1 AndAlso agon < 0.9 OrElse sector = 2 AndAlso enon < 0.9 Then
                For R = 1 To NR
                    TZS = TZS + zsp(R, sector)
                    If sector <> 2 Then
                        ' World price for production-function sectors is the output-weighted
                        ' average of regional prices; energy (sector 2) prices are not converted
                        ' by EXRATE.
                        SZSPRI = SZSPRI + spri(R, sector) * zsp(R, sector) * EXRATE(R)
                    Else
                        SZSPRI = SZSPRI + spri(R, sector) * zsp(R, sector)
                    End If
                Next
                WP(sector) = SZSPRI / TZS
                WorldVadd(sector) = 0
                WorldVaddWP(sector) = 0
                For R = 1 To NR
                    WorldVadd(sector) = WorldVadd(sector) + VADD(R, sector)
                    WorldVaddWP(sector) = WorldVaddWP(sector) + VADD(R, sector) * WP(sector)
                Next
            Else
                ' Sectors not on the production function use their world price relative to the
                ' stored base.
                If sector = 1 Then WP(sector) = WAP(1) / wapi
                If sector = 2 Then WP(sector) = WEP / WEPI
            End If
            If WP(sector) < 0.001 Then WP(sector) = 0.001
            For R = 1 To NR
                TWorldVadd = TWorldVadd + VADD(R, sector)
                TWorldVaddWP = TWorldVaddWP + VADD(R, sector) * WP(sector)
            Next
        Next
        For sector = 1 To NSec
            If sector > 2 OrElse sector = 1 AndAlso agon < 0.9 OrElse sector = 2 AndAlso enon < 0.9 Then
                ' Production-function prices are scaled by total world value added over its
                ' price-weighted total; e.g. 1000 and 1100 give a factor of about 0.909.
                WP(sector) = WP(sector) * TWorldVadd / TWorldVaddWP
            End If
            SWP(sector) = WP(sector)
        Next

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ifsECO5AllbutFirstYear(context, 4)

    End Sub

End Module
