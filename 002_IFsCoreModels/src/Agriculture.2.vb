' Calibrates the agriculture sector for the first model year so that later yearly runs start from
' each region's historical data. One pass over the regions takes recorded production, land, trade,
' demand, capital and diet values and derives from them the losses, yields, herd, feed, fish,
' stocks, prices, diet ratios and first-year growth rates. The results go into many shared module
' arrays, and the "s" and "I" prefixed arrays keep base copies for later years to compare against.
' After the loop, world trade sums, land-weighted world averages and initial world prices are set.
' The routine ends with the yearly accounting call ifsAgAllYears(1, context), which reads
' everything set above, so that call must stay last.
Imports IFs.Data

Partial Public Module Agriculture

    '
    '*****************   Purpose: Controls solution of model variables for first data year, 1980  ***********************
    '
    Public Sub IfsAg1FirstYear(context As IForecastContext)
        sErrorSub = "IFsAg1"

        '* Initialize variables
        ReDim XKAVE(NR, 3), mkave(NR, 3), SFSTOCK(NR, 3), satk(NR), cD(NR)
        ReDim INDEMK(NR), CLdI(NR), scld(NR), landsat(NR), landsat2(NR), SYIELDINT(NR), xsf(NR, 3), msf(NR, 3), ZSF(NR), CSF(NR), FSF(NR), xsfi(NR, 3), msfi(NR, 3), ZSFI(NR), CSFI(NR), FSFI(NR), sZSFI(NR), SIALK(NR), SRETR(NR), SKAG(NR), STGRYL(NR), sld(NR, 5), LDI(NR, 5), slvhrd(NR), swapi(NR), ssld(NR, 5), byl(NR), SFPRI(NR, 3), SINAG(NR), SINAGR(NR), syl(NR), iyl(NR), iyieldint(NR), YLLim(NR), SYLLim(NR), AGTECr(NR), sclavf(NR), SCLAVL(NR)
        ReDim RETRI(NR), tgryli(NR), yladj(NR), sbalance(NR, 3), sbalancelv(NR), AGReturn(3), AGReturnI(NR, 3), MAFPRI(NR), sfprofitr(NR, 3), SGLDCAP(NR), SINAGRI(NR), SSFProfitR(NR, 3), AGLOSSTRANSI(NR, 3), XPriceTermLag(NR, 3), MPriceTermLag(NR, 3), lvhrg(NR), XKAVMAX(NR, 3), MKAVMax(NR, 3), WatUsePCI(NR), CropPCI(NR), MProdCostI(NR), cumstk(NR, 3), scumstk(NR, 3), sho(NR, 3), CumStkNegOK(NR, 3), SCumStkNegOK(NR, 3)
        ReDim YlShift(NR), SBalanceForYl(NR), YlGrowth(NR), MARKUP(NR), COSTI(NR)
        ReDim sagdem(NR, 3), labagi(NR), alpha(NR), SAGTEC(NR), calactpredrat(NR), meatactpredrat(NR), lvcfr(NR), fedreq(NR), fedreqm(NR), meatmaxr(NR), slvhrdxbase(NR), SAGP(NR, 3), SAGPTOT(NR), SFDEMTOT(NR), caldgr(NR), UrbLandI(NR), nlvherd(NR), mfprateagi(NR), INAGI(NR), mulst(NR, 3), SLDGR(NR), sagpcr(NR), fishdemipc(NR), GDPPCPI(NR), MaxLandExpansionI(NR), Economy.GDPI(NR), Economy.sGDPPCP(NR)
        ReDim SENVYLCHG(NR), HHShrGDPI(NR), MILKEGGSTOMEATI(NR), MeatToMeatFishRatI(NR), spopi(NR), Saquacul(NR), surpdef(NR, 3), scountryextrasurdef(NR, 3), swxc(3), swmd(3), ProtToCalRatI(NR, 3), GramsToCalRatI(NR, 3), CLPCShift(NR, 2), MeatAndFishActPredRat(NR), FeedToFoodRatI(NR, 3), IndToFoodRatI(NR, 3), FManToFoodRatI(NR, 3), AgLossTransToFoodRatI(NR, 3), AgFishCatchI(NR), AGPppl(NR, 3), AGPMILKEGGSppl(NR), AQUACULppl(NR), AGFISHCATCHppl(NR), aglossconsperci(NR, 3), WM(3), WX(3), SMalnPopP(NR), SMeatToMeatFishShift(NR), GlobalSurDefRate(3), WTFoodType(3), SAGX(NR, 3), SGlobalSurDefRate(3), CLPCCUM(NR), IrrigationYieldAdj(NR), IrrigatedCropland(NR), NonIrrigatedCropland(NR), IrrigatedYield(NR), NonIrrigatedYield(NR), IrrigatedPortionCropland(NR), Ildc(NR), SYlImpactWatPrice(NR), iMTARIFFTAXRAg(NR), smbaseAgg(NR, 3), xabsmodAgg(NR, 3), mbasediffAgg(NR, 3), iAGM(NR, 3), sReductionFactor(NR)

        ' also for regional totals
        Dim TKAG As Single = 0
        ' These totals only collect regions for which RegiontoSum is true. They feed the world
        ' averages computed after the region loop.
        Dim TAGPppl As Single = 0
        Dim TYL As Single = 0
        Dim TLD As Single = 0
        Dim TAGDEM As Single = 0
        Dim TYlPCap As Single = 0
        Dim MaxYl As Single = 0

        ' Copies NR + 1 elements, indices 0 through NR. TGRYL must therefore hold at least that
        ' many elements.
        Array.Copy(TGRYL, STGRYL, NR + 1)

        Dim AGMSum, AGXSum, WORCURate As Single
        Dim wylAvg, wylkagr, wagdemr As Single
        Dim indx As Integer
        Dim iagi As Integer     '- index for administrative boundaries
        Dim fa, fb As Single
        Dim fc As Double
        Dim iCal, sCal As Single
        Dim DFLOOR1, ld2mLim As Single
        Dim dklag As Single

        For INDx = 1 To NR
            sReductionFactor(INDx) = 1
            WATUSE(INDx) = WATUSEPC(INDx) * POP(INDx)

            WatUsePCI(INDx) = WATUSEPC(INDx)

            If ifsexomodelid > 0 Then
                ' When an exogenous model is active, AGP for the year FirstYear + IY - 1 can be
                ' overwritten here, before the loss adjustment below uses it.
                ReplaceVarWithExogenousForecastxReg("AGP", "", "", CStr(FirstYear + IY - 1), INDx, context, False, 0, -5)
            End If

            Dim aglosscropb As Single = 0
            Call XYTABL("GDP/Capita (PPP 2011) Versus Crop Production Losses (Linear fixed effect)", GDPPCP(INDx), aglosscropb, context)
            ' The table value is scaled by the region's crop multiplier and then clamped to 2..20
            ' percent. For example, a table value of 25 with multiplier 1 becomes 20.
            aglosscropb = Amin(AMAX(aglosscropb * aglossprodm(INDx, 1), 2), 20)
            ' Grosses up recorded crop output to its size before production losses. With AGP 100
            ' and a 20 percent loss, AGPppl is 125 and AGLOSSPROD is 25, so AGPppl minus the loss
            ' gives back AGP.
            AGPppl(INDx, 1) = AGP(INDx, 1) / (1 - aglosscropb / 100)
            AGLOSSPROD(INDx, 1) = AGPppl(INDx, 1) * (aglosscropb / 100)
            CropPCI(INDx) = AGPppl(INDx, 1) / POP(INDx)

            '****  AGlit:  Calculate initial cropland yield
            YL(INDx) = AGPppl(INDx, 1) / LD(INDx, 1)

            iyl(INDx) = YL(INDx)
            iyieldint(INDx) = Amin(0.99, YIELDINT(INDx))
            If iyieldint(INDx) > 0.01 Then
                ' The yield ceiling is the initial yield divided by the yield intensity, capped at
                ' 70. For example, iyl 4 with intensity 0.5 gives YLLim 8. When intensity is 0.01
                ' or below, the ceiling is three times the initial yield.
                YLLim(INDx) = Amin(70, iyl(INDx) / iyieldint(INDx))
            Else
                YLLim(INDx) = Amin(70, iyl(INDx) * 3)
            End If
            ' Need limit on iyieldint values effectively less than 1 due to math error when line = 0
            SYIELDINT(INDx) = YIELDINT(INDx)
            SYLLim(INDx) = YLLim(INDx)

            ' iyl has already kept the unclamped yield, and YL is now held between 0.01 and the
            ' ceiling.
            YL(INDx) = AMAX(0.01, Amin(YL(INDx), YLLim(INDx)))
            SYlImpactWatPrice(INDx) = 1
            If ifsexomodelid > 0 Then
                ReplaceVarWithExogenousForecastxReg("YL", "", "", CStr(FirstYear + IY - 1), INDx, context, False, 0, -5)
            End If
            ' syl and byl are taken after the clamp and any exogenous replacement, so they can
            ' differ from iyl.
            syl(INDx) = YL(INDx)
            byl(INDx) = YL(INDx)

            If YL(INDx) > MaxYl Then
                MaxYl = YL(INDx)
            End If
            YlShift(INDx) = 0

            IrrigatedCropland(INDx) = LANDIRAREAACTUAL(INDx)
            NonIrrigatedCropland(INDx) = LD(INDx, 1) * 1000 - IrrigatedCropland(INDx)
            ' Splits crop land into irrigated and rain-fed parts, with irrigated yield fixed at
            ' 3.25 times rain-fed yield and total output kept at LD*1000*syl. For example, with
            ' 1000 total, 200 irrigated and syl 2: rain-fed yield is 2000/1450 ≈ 1.379, irrigated
            ' yield ≈ 4.483, and 800*1.379 + 200*4.483 ≈ 2000.
            NonIrrigatedYield(INDx) = LD(INDx, 1) * 1000 * syl(INDx) / (NonIrrigatedCropland(INDx) + 3.25 * IrrigatedCropland(INDx))
            IrrigatedYield(INDx) = NonIrrigatedYield(INDx) * 3.25
            IrrigatedPortionCropland(INDx) = IrrigatedCropland(INDx) / (LD(INDx, 1) * 1000)
            Ildc(INDx) = LD(INDx, 1)


            '*  AGlit:  Calculate total livestock herd
            Dim aglosslvb As Single = Amin(AMAX(10 * aglossprodm(INDx, 2), 2), 20)
            AGPppl(INDx, 2) = AGP(INDx, 2) / (1.0F - aglosslvb / 100)
            AGLOSSPROD(INDx, 2) = AGPppl(INDx, 2) * (aglosslvb / 100)

            '  treat the milk and egg part of the bal differently for losses.
            AGPMILKEGGSppl(INDx) = AGPMILKEGGS(INDx) / (1 - aglosslvb / 100)
            ' The herd is the pre-loss meat output, meaning livestock output minus milk and eggs,
            ' divided by slr. It is floored at 10 percent of pre-loss livestock output. For
            ' example, with output 100 and milk/eggs 95, the herd is 10/slr instead of 5/slr.
            LVHERD(INDx) = AMAX(0.1 * AGPppl(INDx, 2) / slr, (AGPppl(INDx, 2) - AGPMILKEGGSppl(INDx)) / slr)

            If AGPMILKEGGSppl(INDx) > 0 Then
                ' Uses the same floored meat denominator as the herd. The ratio is set only when
                ' milk and eggs are positive; otherwise it keeps the zero from ReDim.
                MILKEGGSTOMEATI(INDx) = AGPMILKEGGSppl(INDx) / AMAX(0.1 * AGPppl(INDx, 2), AGPppl(INDx, 2) - AGPMILKEGGSppl(INDx))
            End If

            '****  Calculate feed requirements.
            slvhrd(INDx) = LVHERD(INDx)
            slvhrdxbase(INDx) = LVHERD(INDx)
            Call XYTABL("GDP/Capita (PPP) Versus Feed Requirements", GDPPCP(INDx), fedreq(INDx), context)
            ' Grazing intensity is the herd's feed requirement not covered by crop feed demand,
            ' spread over grazing land LD(,2).
            GLDCAP(INDx) = (LVHERD(INDx) * fedreq(INDx) - FEDDEM(INDx, 1)) / LD(INDx, 2)
            DFLOOR1 = 0.01
            If GLDCAP(INDx) <= DFLOOR1 Then
                ld2mLim = LD(INDx, 2) * DFLOOR1
                ' When grazing intensity would fall to 0.01 or below, a feed-requirement
                ' multiplier is chosen so that the uncovered requirement equals exactly 1 percent
                ' of grazing land. Recomputing GLDCAP below then yields 0.01, unless the 0.001
                ' floor on the denominator took effect.
                fedreqm(INDx) = (ld2mLim + FEDDEM(INDx, 1)) / AMAX(0.001, LVHERD(INDx) * fedreq(INDx))
                ' in below, reduction stintensity is based on GLDCAP, from which livestock herd was derived
                GLDCAP(INDx) = (LVHERD(INDx) * fedreq(INDx) * fedreqm(INDx) - FEDDEM(INDx, 1)) / LD(INDx, 2)
                GLDCAP(INDx) = AMAX(GLDCAP(INDx), DFLOOR1)
            Else
                fedreqm(INDx) = 1
            End If

            SGLDCAP(INDx) = GLDCAP(INDx)

            ' Values total feed, grazing plus crop feed, at the world crop price WAP(1).
            MProdCostI(INDx) = (LD(INDx, 2) * GLDCAP(INDx) + FEDDEM(INDx, 1)) * WAP(1)


            '****  - Calculate initial fish catch losses (aquacultural + capture fisheries).
            Dim aglosscatchb As Single = 0
            Dim aglosscatchb2 As Single = 0

            Call XYTABL("GDP/Capita (PPP 2011) Versus Fish Production Losses (Log)", GDPPCP(INDx), aglosscatchb, context)
            ' The same fish-loss table is read twice, once scaled for aquaculture (multiplier 3)
            ' and once for capture fisheries (multiplier 4). Here the floor of 2 applies before
            ' the multiplier, so the result can drop below 2 when the multiplier is under 1, but
            ' it never exceeds 20.
            aglosscatchb = Amin(AMAX(aglosscatchb, 2) * aglossprodm(INDx, 3), 20)
            Call XYTABL("GDP/Capita (PPP 2011) Versus Fish Production Losses (Log)", GDPPCP(INDx), aglosscatchb2, context)
            aglosscatchb2 = Amin(AMAX(aglosscatchb2, 2) * aglossprodm(INDx, 4), 20)

            AQUACULppl(INDx) = AQUACUL(INDx) / (1 - aglosscatchb / 100)
            AGFISHCATCHppl(INDx) = AGFISHCATCH(INDx) / (1 - aglosscatchb2 / 100)

            AGLOSSPROD(INDx, 3) = AQUACULppl(INDx) * (aglosscatchb / 100) + AGFISHCATCHppl(INDx) * (aglosscatchb2 / 100)

            AGPppl(INDx, 3) = AGFISHCATCHppl(INDx) + AQUACULppl(INDx)

            Saquacul(INDx) = AQUACULppl(INDx)
            AgFishCatchI(INDx) = AGFISHCATCHppl(INDx)

            FPRI(INDx, 1) = WAP(1)
            FPRI(INDx, 2) = WAP(2)
            FPRI(INDx, 3) = WAP(3)
            MAFPRI(INDx) = WAP(1)
            iwep = WEP
            ' The stock multiplier is 1.5 times dstl. It sizes initial food stocks below.
            agdstl = dstl * 1.5

            If ifsexomodelid > 0 Then
                ReplaceVarWithExogenousForecastxReg("FDEM", "", "", CStr(FirstYear + IY - 1), INDx, context, False, 0, -5)
            End If

            For kk As Integer = 1 To 3

                ' Apparent demand is production minus exports plus imports. Stocks are that demand
                ' plus production, times agdstl.
                AGDEM(INDx, kk) = AGP(INDx, kk) - AGX(INDx, kk) + AGM(INDx, kk)
                FSTOCK(INDx, kk) = (AGP(INDx, kk) + AGDEM(INDx, kk)) * agdstl
                sagdem(INDx, kk) = AGDEM(INDx, kk)
                iAGM(INDx, kk) = AGM(INDx, kk)
            Next kk

            ' Initialize food availability assuming all consumption and demand is met from home production in historical years
            ' We are to assume there is no wastage.  But to capture food security
            'which is the food "absorbed" by consumers, we need to at least make some assumptions about losses

            Dim aglossconsb As Single = 0
            For lv As Integer = 1 To 3

                ' Converts annual food demand to grams per person per day. POP times 365 gives
                ' person-days, and the 1,000,000 factor scales the result.
                GRAMSPC(INDx, lv) = FDEM(INDx, lv) / (POP(INDx) * 365) * 1000000

                'will get consumption from food dem and aloss perc = consump by food type
                Call XYTABL("GDP/Capita (PPP 2011) Versus Consumption Losses (Log)", GDPPCP(INDx), aglossconsb, context)
                Dim aglossconsp As Single
                ' Only the per-type multiplier varies inside this loop, because the table lookup
                ' does not depend on lv. The resulting consumption-loss percent is clamped to
                ' 5..18.
                aglossconsp = Amin(AMAX(aglossconsb * aglossconsm(INDx, lv), 5), 18)
                AGLOSSCONS(INDx, lv) = FDEM(INDx, lv) * (aglossconsp / 100)
                aglossconsperci(INDx, lv) = aglossconsp

            Next lv

            '** Calories/Capita
            iCal = 0
            If context.HistoricMode Then
                Call XYTABL("GDP/Capita (PPP) Versus Calorie Demand (1961)", GDPPCP(INDx), iCal, context) 'cDPC 100 fit
            Else
                ' These parameters are for 2000 prediction so we need to put the year here
                Call XYTABL("GDP/Capita (PPP 2011) Versus Calorie Demand (fixed-effect)", GDPPCP(INDx), iCal, context) 'cDPC 100 fit
            End If
            iCal = Amin(calmax, iCal)

            sCal = iCal * POP(INDx)

            ' The ratio of actual to predicted calories. It scales the projected next-year calorie
            ' total further down.
            calactpredrat(INDx) = CLAVAL(INDx) / sCal

            caldgr(INDx) = 0.0

            CLPCCUM(INDx) = 1.0
            SMalnPopP(INDx) = MALNPOPP(INDx)

            'Establish DCLPC by type of calories
            If clpcexovals(INDx, 1) > -100 Then
                CLPC(INDx, 1) = clpcexovals(INDx, 1)
            End If
            If clpcexovals(INDx, 2) > -100 Then
                CLPC(INDx, 2) = clpcexovals(INDx, 2)
            End If
            If clpcexovals(INDx, 3) > -100 Then
                CLPC(INDx, 3) = clpcexovals(INDx, 3)
            End If
            If clpcexovals(INDx, 4) > -100 Then
                CLPC(INDx, 4) = clpcexovals(INDx, 4)
            Else
                ' When the total is not supplied but any component is, the total is rebuilt as the
                ' sum of the three types so it stays consistent.
                If clpcexovals(INDx, 1) > -100 OrElse clpcexovals(INDx, 2) > -100 OrElse clpcexovals(INDx, 3) > -100 Then
                    CLPC(INDx, 4) = CLPC(INDx, 1) + CLPC(INDx, 2) + CLPC(INDx, 3)
                End If
            End If

            Dim iPC_mf As Single = 0
            Dim CMaxIE As Single


            Call XYTABL("GDP/Capita (PPP 2011) Versus CLPC from MeatandFish (2010) Log", GDPPCP(INDx), iPC_mf, context)
            ' The table returns a percent, which is turned into a share and held between 0.035 and
            ' 1.
            iPC_mf = Amin(AMAX(iPC_mf / 100, 0.035), 1.0)
            Dim iPC_ActMeat_mf As Single
            ' The actual share of meat and fish in total calories, clamped to 0..1. Dividing it by
            ' the predicted share gives a calibration ratio.
            iPC_ActMeat_mf = Amin(AMAX(0, (CLPC(INDx, 2) + CLPC(INDx, 3)) / CLPC(INDx, 4)), 1)

            MeatAndFishActPredRat(INDx) = iPC_ActMeat_mf / iPC_mf

            MeatToMeatFishRatI(INDx) = CLPC(INDx, 2) / (CLPC(INDx, 2) + CLPC(INDx, 3))

            SMeatToMeatFishShift(INDx) = CLPC(INDx, 3) * FishMeatCLPCGrDiff / 100

            For l1 As Integer = 1 To 3
                ProtToCalRatI(INDx, l1) = PROTEINPC(INDx, l1) / CLPC(INDx, l1)
                ' Fixed default ratios replace only an exact zero, which happens when protein or
                ' grams for a type is zero.
                If ProtToCalRatI(INDx, l1) = 0 Then
                    If l1 = 1 Then
                        ProtToCalRatI(INDx, l1) = 0.0189
                    End If
                    If l1 = 2 Then
                        ProtToCalRatI(INDx, l1) = 0.06195
                    End If
                    If l1 = 3 Then
                        ProtToCalRatI(INDx, l1) = 0.015195
                    End If
                End If
                GramsToCalRatI(INDx, l1) = GRAMSPC(INDx, l1) / CLPC(INDx, l1)
                If GramsToCalRatI(INDx, l1) = 0 Then
                    If l1 = 1 Then
                        GramsToCalRatI(INDx, l1) = 0.5787
                    End If
                    If l1 = 2 Then
                        GramsToCalRatI(INDx, l1) = 0.94615
                    End If
                    If l1 = 3 Then
                        GramsToCalRatI(INDx, l1) = 1.45365
                    End If
                End If
            Next l1
            CMaxIE = 0.0
            Call XYTABL("GDP/Capita (PPP) Versus Meat Demand (2010)", GDPPCP(INDx), CMaxIE, context)
            ' The meat-demand cap is the larger of this region's current per-capita meat demand
            ' and the global meatmax, so the cap is never below current consumption.
            meatmaxr(INDx) = AMAX(AGDEM(INDx, 2) / POP(INDx), meatmax)
            CMaxIE = Amin(meatmaxr(INDx), CMaxIE)
            Dim cMeat As Single
            cMeat = CMaxIE * POP(INDx)
            meatactpredrat(INDx) = AGDEM(INDx, 2) / cMeat
            lvcfr(INDx) = lvcf

            calmeatm = AMAX(0.01, calmeatm)
            If AGDEM(INDx, 2) * lvcfr(INDx) > calmeatm * (FDEM(INDx, 1) + AGDEM(INDx, 2) * lvcfr(INDx)) Then
                ' Cuts the meat calorie factor by 10 percent per pass until meat calories are no
                ' more than the calmeatm share of total calories. For example, with meat 50, crops
                ' 100 and calmeatm 0.25, the passes continue until meat calories are at most 33.3.
                While AGDEM(INDx, 2) * lvcfr(INDx) > calmeatm * (FDEM(INDx, 1) + AGDEM(INDx, 2) * lvcfr(INDx))
                    lvcfr(INDx) = lvcfr(INDx) * 0.9
                End While
            End If
            ' Calories per unit of food-equivalent demand, counting crops plus meat converted by
            ' lvcfr. It turns calories back into crop demand below.
            sclavf(INDx) = CLAVAL(INDx) / (FDEM(INDx, 1) + AGDEM(INDx, 2) * lvcfr(INDx))

            For lm As Integer = 1 To 3
                ' Base ratios of each demand component to food demand by type. A type with zero
                ' food demand gives a non-finite ratio.
                FeedToFoodRatI(INDx, lm) = FEDDEM(INDx, lm) / FDEM(INDx, lm)
                IndToFoodRatI(INDx, lm) = INDEM(INDx, lm) / FDEM(INDx, lm)
                FManToFoodRatI(INDx, lm) = FMDEM(INDx, lm) / FDEM(INDx, lm)
                AgLossTransToFoodRatI(INDx, lm) = AGLOSSTRANS(INDx, lm) / FDEM(INDx, lm)
            Next lm

            '***** Begin solution of industrial demand equations

            Dim IXVARS As String = ""
            Dim YPerc1980 As Single = 0.0
            Dim IGres As Single = 0.0

            ' added gdp variables to initialize per capita vals correctly

            If context.HistoricMode Then
                IXVARS = "GDP/Capita Versus GDP/Capita at Purchasing Power Parity (1980)"
                Call XYTABL(IXVARS, GDP(INDx) / POP(INDx), YPerc1980, context)
                ' Above this threshold the GDP-per-capita value is used directly instead of the
                ' table result. The threshold depends on the mode.
                If GDP(INDx) / POP(INDx) > 14.29 Then
                    YPerc1980 = GDP(INDx) / POP(INDx)
                End If
            Else
                IXVARS = "GDP/Capita Versus GDP/Capita at Purchasing Power Parity (2000) Power Function"

                Call XYTABL(IXVARS, GDP(INDx) / POP(INDx), YPerc1980, context)
                If GDP(INDx) / POP(INDx) > 30.617 Then
                    YPerc1980 = GDP(INDx) / POP(INDx)
                End If
            End If
            ' Population growth POPR is a percent, while igdpr is used as a fraction.
            Dim ipop1 As Single = POP(INDx) * (1 + POPR(INDx) / 100)
            Dim gdpc1 = GDP(INDx) * (1 + igdpr(INDx))
            Dim iGDPPC1 = gdpc1 / ipop1

            Call XYTABL(IXVARS, iGDPPC1, IGres, context)

            ' The threshold bypass is applied to next year as it is to the current year.
            If context.HistoricMode Then
                If iGDPPC1 > 14.29 Then
                    IGres = iGDPPC1
                End If
            Else
                If iGDPPC1 > 30.617 Then
                    IGres = iGDPPC1
                End If
            End If
            ' Projects next-year PPP GDP per capita by scaling current GDPPCP by the ratio of
            ' next-year to current table values. For example, GDPPCP 10, YPerc1980 5 and IGres 5.5
            ' give 11.
            Dim igdpdollar = GDPPCP(INDx) * IGres / YPerc1980

            '****  Meat availability
            '****  Max meat demand
            Dim lvtca As Single
            lvtca = 0
            Call XYTABL("GDP/Capita (PPP) Versus Meat Demand (2010)", igdpdollar, lvtca, context)
            lvtca = Amin(meatmaxr(INDx), lvtca)

            '****  Initial livestock herd growth
            Dim lvhrgcalc As Single = ipop1 * lvtca / (POP(INDx) * CMaxIE) - 1
            lvhrg(INDx) = lvhrgcalc
            lvhrg(INDx) = AMAX(0.001, Amin(lvhrg(INDx), 0.15))
            Dim fdgrass As Single = LD(INDx, 2) * GLDCAP(INDx) * (1 + tgrld(INDx))
            ' Next-year crop feed is the grown herd's requirement minus grazing supply grown at
            ' the land growth rate tgrld.
            Dim feeddemnext As Single = LVHERD(INDx) * (1 + lvhrg(INDx)) * fedreq(INDx) * fedreqm(INDx) - fdgrass

            '****  Industrial demand
            Dim indemcap As Single = 0
            Dim indemcapnext As Single = 0
            IXVARS = "GDP/Capita (PPP) Versus Industrial Ag Demand/Capita (2010)"
            Call XYTABL(IXVARS, GDPPCP(INDx), indemcap, context)
            ' Calibrates industrial demand as actual over predicted, with the denominator floored
            ' at 0.001. The ratio carries into the next-year projection.
            INDEMK(INDx) = INDEM(INDx, 1) / AMAX(0.001, POP(INDx) * indemcap)
            Call XYTABL(IXVARS, igdpdollar, indemcapnext, context)
            Dim indemnext As Single = ipop1 * indemcapnext * INDEMK(INDx)

            '****  Food demand for crops
            Dim calnext As Single = 0
            If context.HistoricMode Then
                Call XYTABL("GDP/Capita (PPP) Versus Calorie Demand (1961)", igdpdollar, calnext, context)
            Else
                Call XYTABL("GDP/Capita (PPP 2011) Versus Calorie Demand (fixed-effect)", igdpdollar, calnext, context)
            End If
            calnext = Amin(calmax, calnext)
            Dim caltotnext As Single = calnext * ipop1 * calactpredrat(INDx)
            Dim calmeatnext As Single = AGDEM(INDx, 2) * (1 + lvhrg(INDx)) * lvcfr(INDx) * sclavf(INDx)
            Dim calcropnext As Single = caltotnext - calmeatnext
            ' If projected meat calories exceed the calmeatm share, crops are given the remaining
            ' (1 - calmeatm) share of total calories instead of the simple difference.
            If calmeatnext > calmeatm * caltotnext Then
                calcropnext = (1 - calmeatm) * caltotnext
            End If
            Dim fdemcropnext As Single = calcropnext / sclavf(INDx)
            Dim agdemcropnext As Single = feeddemnext + indemnext + fdemcropnext

            '****  Initial yield growth
            tgryli(INDx) = agdemcropnext / AGDEM(INDx, 1) - 1 - tgrld(INDx)
            tgryli(INDx) = AMAX(0.001, Amin(tgryli(INDx), 0.15))

            dklag = 0
            Call XYTABL("Investment Ratio Versus Capital Growth Rate", I(INDx) / GDP(INDx), dklag, context)
            ' The table gives a percent. Halving it here produces the capital growth term used in
            ' the capital stock.
            dklag = dklag / 100 / 2

            Dim CDALGR As Single = 0

            INAG(INDx) = IDS(INDx, 1)
            INAGI(INDx) = INAG(INDx)
            SIALK(INDx) = IALK(INDx)
            SINAG(INDx) = INAG(INDx)
            SINAGR(INDx) = SINAG(INDx) / GDP(INDx)
            SINAGRI(INDx) = INAG(INDx) / GDP(INDx)
            ' Backs out capital from investment using investment = capital * (growth + 1/lks(1)).
            ' Both lks(1) and the whole denominator are floored at 0.001.
            KAG(INDx) = IDS(INDx, 1) * (1 - IALK(INDx)) / AMAX(dklag + 1.0 / AMAX(lks(1), 0.001), 0.001)
            alpha(INDx) = CDALF(INDx) * salphas(INDx, 1)
            alpha(INDx) = AMAX(0, Amin(alpha(INDx), 1))

            ' Calibrates the Cobb-Douglas scale so that cD * KAG^alpha * LABS^(1-alpha) reproduces
            ' the initial yield.
            cD(INDx) = YL(INDx) / (AMAX((KAG(INDx) ^ alpha(INDx)) * (LABS(INDx, 1) ^ (1 - alpha(INDx))), 0.001))

            labagi(INDx) = LABS(INDx, 1)

            Dim tgdpp As Single = GDPP(INDx) * (1 + igdpr(INDx)) / (POP(INDx) * (1 + POPR(INDx) / 100)) ' This should be dependent on pop in production function
            IXVARS = "GDP/Capita (PPP) Versus Cobb-Douglas Alpha (GTAP 5)"
            Dim tempalpha As Single = 0.0
            Call XYTABL(IXVARS, tgdpp, tempalpha, context)
            tempalpha = AMAX(0.2, Amin(tempalpha / 100, 1))
            Dim newalpha As Single = tempalpha * salphas(INDx, 1)
            newalpha = AMAX(0, Amin(newalpha, 1))
            Dim newyl As Single
            Dim KAGRes As Double, LABS1Res As Double
            newyl = YL(INDx) * (1 + tgryli(INDx))

            KAGRes = (KAG(INDx) * (1 + dklag)) ^ newalpha
            LABS1Res = labagi(INDx) ^ (1 - newalpha)
            mfprateagi(INDx) = MFPRATE(INDx, 1)

            For sgc As Integer = 1 To 3
                Dim sbtpw As Single = AGP(INDx, sgc) + AGDEM(INDx, sgc)

                ' Export and import shares are measured against production plus demand for each of
                ' the three types.
                XKAVE(INDx, sgc) = AGX(INDx, sgc) / sbtpw
                mkave(INDx, sgc) = AGM(INDx, sgc) / (AGDEM(INDx, sgc) + AGP(INDx, sgc))
                SAGX(INDx, sgc) = AGX(INDx, sgc)
                If sgc = 1 OrElse sgc = 2 Then
                    ' Share ceilings: crops and livestock get at least 0.7, fish gets 0.95 for
                    ' exports and 2.0 for imports. Otherwise the ceiling is 10 percent above the
                    ' export share or 50 percent above the import share.
                    XKAVMAX(INDx, sgc) = AMAX(0.7, XKAVE(INDx, sgc) * 1.1)
                    MKAVMax(INDx, sgc) = AMAX(0.7, mkave(INDx, sgc) * 1.5)
                Else
                    XKAVMAX(INDx, sgc) = AMAX(0.95, XKAVE(INDx, sgc) * 1.1)
                    MKAVMax(INDx, sgc) = AMAX(2.0, mkave(INDx, sgc) * 1.5)
                End If

                XPriceTermLag(INDx, sgc) = 0
                MPriceTermLag(INDx, sgc) = 0
                surpdef(INDx, sgc) = 0
            Next sgc

            iMTARIFFTAXRAg(INDx) = MTARIFFTAXR(INDx, 1)
            fa = YL(INDx) * LD(INDx, 1) * WAP(1)
            ' Base ratios of ZS(,1) and CS(,1) to the world-price value of crop output, total food
            ' demand and stocks. Only the stock value is floored.
            ZSFI(INDx) = ZS(INDx, 1) / fa
            sZSFI(INDx) = ZSFI(INDx)
            fb = FDEM(INDx, 1) * WAP(1) + FDEM(INDx, 2) * WAP(2) + FDEM(INDx, 3) * WAP(3)
            CSFI(INDx) = CS(INDx, 1) / fb
            fc = AMAX((FSTOCK(INDx, 1) * WAP(1)) + (FSTOCK(INDx, 2) * WAP(2)) + (FSTOCK(INDx, 3) * WAP(3)), 0.001)
            FSFI(INDx) = ZS(INDx, 1) * agdstl / fc
            ' Land capital per unit of crop land, in the same steady-state form as KAG, using land
            ' investment IDS*IALK, dkl and tgrld. It is floored at 0.01.
            CLD(INDx) = IDS(INDx, 1) * IALK(INDx) / AMAX(LD(INDx, 1) * (dkl + tgrld(INDx)), 0.001)
            CLD(INDx) = AMAX(0.01, CLD(INDx))
            scld(INDx) = CLD(INDx)
            CLdI(INDx) = Math.Round(CLD(INDx), 4) / Math.Round(LD(INDx, 1), 4)
            '**** AGlit:  Calculate fertility and yield change parameters

            satk(INDx) = AMAX(0.1, Amin((YLLim(INDx) - syl(INDx)) / (YLLim(INDx) - iyl(INDx)), 1)) ^ ylexp
            AGTEC(INDx) = 1.0
            SAGTEC(INDx) = 1.0

            If ifsexomodelid > 0 Then
                ' Crop land may be replaced only after yield, grazing, capital and land capital
                ' were derived from the recorded LD. The base copies below take the replaced
                ' value.
                ReplaceVarWithExogenousForecastxReg("LD", "Crop", "", CStr(FirstYear + IY - 1), INDx, context, False, 0, -5)
            End If

            UrbLandI(INDx) = LD(INDx, 5) / AMAX(0.001, POP(INDx))

            For LUI As Integer = 1 To 5
                sld(INDx, LUI) = LD(INDx, LUI)
                LDI(INDx, LUI) = LD(INDx, LUI)
                ssld(INDx, LUI) = LD(INDx, LUI)
            Next LUI

            spopi(INDx) = POP(INDx)

            For is2 As Integer = 1 To 3

                FPROFITR(INDx, is2) = 1.0
                sfprofitr(INDx, is2) = 1.0
                SSFProfitR(INDx, is2) = 1.0
                sbalance(INDx, is2) = 0
                SBalanceForYl(INDx) = 0
                ' Cumulative stock trackers start at the initial food stocks.
                cumstk(INDx, is2) = FSTOCK(INDx, is2)
                scumstk(INDx, is2) = cumstk(INDx, is2)
                CumStkNegOK(INDx, is2) = FSTOCK(INDx, is2)
                SCumStkNegOK(INDx, is2) = CumStkNegOK(INDx, is2)
                scountryextrasurdef(INDx, is2) = 0

            Next is2

            MARKUP(INDx) = 1.0
            ' Base cost is land capital plus agricultural capital per unit of crop output.
            COSTI(INDx) = ((LD(INDx, 1) * CLD(INDx)) + KAG(INDx)) / (YL(INDx) * LD(INDx, 1))

            'Aggregate regional totals
            If RegiontoSum(INDx) Then

                ' TKAG includes land capital, and TYlPCap adds GDP rather than a yield figure.
                TKAG = TKAG + LD(INDx, 1) * CLD(INDx) + KAG(INDx)
                TAGPppl += AGPppl(INDx, 1)
                TLD += LD(INDx, 1)
                TYL += LD(INDx, 1) * YL(INDx)
                TAGDEM += AGDEM(INDx, 1)
                TYlPCap += GDP(INDx)

            End If

            Economy.GDPI(INDx) = GDP(INDx)
            GDPPCPI(INDx) = GDPPCP(INDx)
        Next INDx

        '*** Import
        For is1 As Integer = 1 To 3
            WM(is1) = 0.0
            WX(is1) = 0.0
        Next is1
        AGMSum = 0.0
        AGXSum = 0.0
        For iagi = 1 To NR
            AGMSum = AGMVALUE(iagi, 1) + AGMVALUE(iagi, 2) + AGMVALUE(iagi, 3)
            AGXSum = AGXVALUE(iagi, 1) + AGXVALUE(iagi, 2) + AGXVALUE(iagi, 3)
            For is2 As Integer = 1 To 3
                ' World import and export values by type, summed over all regions whatever
                ' RegiontoSum says.
                WM(is2) = WM(is2) + AGMVALUE(iagi, is2)
                WX(is2) = WX(is2) + AGXVALUE(iagi, is2)
            Next is2
        Next iagi
        WORCURate = 0.0
        For is4 As Integer = 1 To 3

            WORCURate = (WX(is4) + WM(is4)) / 2.0
            For ks4 As Integer = 1 To NR
                ' Base ratios of trade value to trade volume at world price. A region with no
                ' imports or exports divides by the 0.001 floor.
                msfi(ks4, is4) = AGMVALUE(ks4, is4) / AMAX(AGM(ks4, is4) * WAP(is4), 0.001)
                xsfi(ks4, is4) = AGXVALUE(ks4, is4) / AMAX(AGX(ks4, is4) * WAP(is4), 0.001)

            Next ks4
        Next is4

        ' No reason to assume that the world is perfectly balanced when first initializing
        wbalance = 0.0
        swbalance = 0.0
        ' * Calc world average yield and capital ratios
        wylAvg = TYL / TLD
        wyli = wylAvg
        wylkagr = wylAvg / TKAG
        wkagagpri = TKAG / TAGPppl

        wagdemr = TAGDEM / TYlPCap

        swylkagr = wylAvg / TKAG
        swkagagpr = TKAG / TAGPppl

        swagdemr = TAGDEM / TYlPCap


        ' AG PRODUCTION AND CONSUMPTION
        For is5 As Integer = 1 To 3

            ' Initialize real price indicators
            ' * set initial prices
            swapi(is5) = WAP(is5)
            swxc(is5) = 1.0
            swmd(is5) = 1.0

            GlobalSurDefRate(is5) = 0
            SGlobalSurDefRate(is5) = 0
            WTFoodType(is5) = 0.0
            For iagi = 1 To NR
                ' WTFoodType accumulates world export volume by food type.
                WTFoodType(is5) = WTFoodType(is5) + AGX(iagi, is5)

            Next iagi

        Next is5

        ' Initialize Agricultural Carbon Emission and Sequestration Outputs
        ico2 = 1.0
        sco2 = 1.0

        ' PERFORM THE INITIAL-YEAR ACCOUNTING FOR THE AGRICULTURAL SECTOR.
        ifsAgAllYears(1, context)

    End Sub
    '


End Module
