Imports IFs.Data

Partial Public Module Agriculture
#Region "agriculture population variables"
#End Region
#Region "variables for Ifsag"
#End Region

#Region "variables for ifsag1"
#End Region

    Public Sub IfsAg1AllButFirstYear(context As IFs.Data.IForecastContext)

        wdmbase = 0.0
        wbalance = 0.0
        Array.Copy(xsfi, 0, xsf, 0, xsfi.Length)
        Array.Copy(msfi, 0, msf, 0, msfi.Length)
        Array.Copy(ZSFI, 0, ZSF, 0, NR + 1)
        Array.Copy(CSFI, 0, CSF, 0, NR + 1)
        Array.Copy(FSFI, 0, FSF, 0, NR + 1)
        For ir = 1 To NR
            If RegiontoSum(ir) Then
                ' World demand base and stock balance sum only the regions flagged in RegiontoSum.
                wdmbase += sagdem(ir, 1) + SAGP(ir, 1)
                dmbase = sagdem(ir, 1) + SAGP(ir, 1)
                wbalance += scumstk(ir, 1) - dmbase * agdstl
            End If
        Next

        Dim dum As Single = 0
        ' ADJSTR sets dum from the world balance and its change since last year; dum later scales
        ' every region's technology growth.
        ADJSTR(wdmbase, wbalance, wbalance - swbalance, elfdpr1, elfdpr2, dum)
        ' Keep this year's balance so next year can take the change.
        swbalance = wbalance

        Dim w As Single
        Dim a As Single
        Dim alam As Single
        Dim r As Single
        w = 0.0
        a = 0.0
        ' Load the stored prior-year values into the working arrays before the region loop reads
        ' them.
        Array.Copy(SKAG, 0, KAG, 0, NR + 1)
        Array.Copy(slvhrd, 0, LVHERD, 0, NR + 1)
        Array.Copy(SGLDCAP, 0, GLDCAP, 0, NR + 1)
        Array.Copy(SFPRI, 0, FPRI, 0, SFPRI.Length)
        Array.Copy(sfprofitr, 0, FPROFITR, 0, sfprofitr.Length)
        Array.Copy(sld, 0, LD, 0, sld.Length)
        Array.Copy(STGRYL, 0, TGRYL, 0, NR + 1)

        For ir = 1 To NR
            'REGIONAL DISAGGREGATION PROCESSES

            'Project land demand per capita
            If ifsexomodelid > 0 Then ReplaceVarWithExogenousForecastxReg("LD", "Crop", "", IY + FirstYear - 1, ir, context)
            CLD(ir) = AMAX(0.01, scld(ir)) 'First year land demand per capita

            TbName = "GDP/Capita (PPP) Versus Cobb-Douglas Alpha (GTAP 5)"
            Call XYTABL(TbName, sGDPPCP(ir) * (1 + igdpr(ir)), CDALF(ir), context)
            ' The table gives a percent, so divide by 100 and clamp to 0.2..1. For example, 45
            ' becomes 0.45.
            CDALF(ir) = AMAX(0.2, Amin(CDALF(ir) / 100, 1))
            alpha(ir) = CDALF(ir) * salphas(ir, 1)
            alpha(ir) = AMAX(0, Amin(alpha(ir), 1))

            'Model recursive year variables
            If IY = 2 Then
                ' Only in the first forecast year, byl and yladj are calibrated from the initial
                ' yield.
                r = (TGRYL(ir) + MFPRATE(ir, 1) - mfprateagi(ir)) * satk(ir)
                If r > 0 Then alam = 1 + r Else alam = 1
                a = KAG(ir) ^ alpha(ir)
                w = labagi(ir) ^ (1 - alpha(ir))
                byl(ir) = alam * cD(ir) * a * w
                If byl(ir) > iyl(ir) Then
                    ' Above iyl, only the satk share of the excess counts. With iyl 3, byl 5 and
                    ' satk 0.5, the result is 4.
                    byl(ir) = iyl(ir) + (byl(ir) - iyl(ir)) * satk(ir)
                Else
                    byl(ir) = AMAX(syl(ir), iyl(ir)) 'Set byl(ir) so that YL converges upon land GDP
                End If
                'yladj(ir) is the difference between actual yield and expected yield (based on growth rate of yield and TGRYL)
                Dim rr As Single = byl(ir) / iyl(ir) - 1
                If rr > TGRYL(ir) And TGRYL(ir) > 0 Then
                    yladj(ir) = rr - TGRYL(ir)
                Else
                    yladj(ir) = 0.0
                End If
            End If

            'Intertemporal solution
            Dim tgak As Single = ConvergeOverTime(TGRYL(ir), 0.5 * TGRYL(ir), 100) * dum
            ' dal is never negative, so AGTEC only falls below SAGTEC through the 0.01 floor.
            Dim dal As Single = AMAX(0.0F, (tgak - yladj(ir) + MFPRATE(ir, 1) - mfprateagi(ir)) * satk(ir))
            AGTEC(ir) = SAGTEC(ir) * (1 + dal)
            AGTEC(ir) = AMAX(0.01, Amin(AGTEC(ir), 100))

            ' Take the ratio before SAGTEC is overwritten below. Only 10% of the gain above 1 is
            ' kept, so 1.2 becomes 1.02.
            AGTECr(ir) = AMAX(1, AGTEC(ir) / SAGTEC(ir)) 'pq18
            AGTECr(ir) = 1 + 0.1 * (AGTECr(ir) - 1)
            SAGTEC(ir) = AGTEC(ir)

            a = KAG(ir) ^ alpha(ir)
            w = labagi(ir) ^ (1 - alpha(ir))
            byl(ir) = AGTEC(ir) * cD(ir) * a * w
            If byl(ir) > iyl(ir) Then
                byl(ir) = iyl(ir) + (byl(ir) - iyl(ir)) * satk(ir)
            Else
                byl(ir) = byl(ir)
            End If

            'yield
            Dim yfadj As Single = 0.0
            Dim maxyl As Single  'pq22 this used to be 12, but then the floor is also very low: the notion that lands capable of producing 12 or more tonnes/ha is incorrect, and that this max only come into effect when syl's drop beneath 10. Seems to be rationale that higher yields lands are hit harder. This may make sense but none of the functional forms is good at replicating that.
            ' The yield ceiling sits at least 2 above the larger of iyl and wyli. Raising it by
            ' aginvm is capped at 10.
            maxyl = AMAX(iyl(ir) + 2, wyli + 2)
            If aginvm(ir) > 1 Then maxyl = Amin(10, maxyl * (aginvm(ir) ^ alpha(ir)))

            If syl(ir) > maxyl Then
                ' The growth cap fades linearly from ylmaxgr to a 0.01 floor as syl runs from
                ' maxyl to maxyl + 3. With maxyl 8, syl 9.5 and ylmaxgr 0.04, it gives 0.02.
                yfadj = AMAX(0.01, ylmaxgr * AMAX(0, maxyl + 3 - syl(ir)) / 3)
            Else
                yfadj = (ylmaxgr)
            End If

            yfadj = AMAX(yfadj, tgryli(ir))

            ' This overrides both settings above.
            If iyieldint(ir) <= 0.65 Then yfadj = 1 - SYIELDINT(ir)

            ' Yield is the lower of the production-function yield less the shift and last year's
            ' yield grown by the cap.
            YL(ir) = Amin(byl(ir) - YlShift(ir), syl(ir) * (1 + yfadj))
            dmbase = sagdem(ir, 1) + SAGP(ir, 1)
            Dim bfyl As Single = Amin(SFSTOCK(ir, 1), CumStkNegOK(ir, 1)) - dmbase * agdstl
            Dim g As Single = 0.0
            Dim gwb As Single = 0.0
            ADJSTR(dmbase, bfyl, bfyl - SBalanceForYl(ir), -0.2, -0.4, g)
            ADJSTR(wdmbase / 186, GlobalSurDefRate(1), GlobalSurDefRate(1) - SGlobalSurDefRate(1), -0.2, -0.4, gwb)

            ' Regions with GDPPC below 1 never get a world-balance factor under 1.
            If GDPPC(ir) < 1 Then gwb = AMAX(1, gwb)
            If GRPS(1, ir) = "Brazil" Or GRPS(1, ir) = "China" Then gwb = gwb + 3 * (gwb - 1) 'Hack to simulate the underestimate of yields with CRU climate data for LDCs.

            SBalanceForYl(ir) = bfyl
            ' Both balance factors are clamped to 0.95..1.1.
            YL(ir) = YL(ir) * ylm(ir) * Amin(AMAX(g, 0.95), 1.1) * Amin(AMAX(gwb, 0.95), 1.1) 'May need Tech change impact here
            'YIELDS IMPACTED BY WATER AVAILABILITY CHANGES BUT NOT THE PRICE OF WATER
            IrrigatedCropland(ir) = IrrigatedPortionCropland(ir) * (Ildc(ir) * 1000)
            NonIrrigatedCropland(ir) = Ildc(ir) * 1000 - IrrigatedCropland(ir)
            ' Irrigated land yields 3.25 times non-irrigated, and the split keeps the area average
            ' equal to YL. With Ildc 1, a 0.2 irrigated share and YL 3: 800 * 2.069 + 200 * 6.72 =
            ' 3000.
            NonIrrigatedYield(ir) = Ildc(ir) * 1000 * YL(ir) / (NonIrrigatedCropland(ir) + 3.25 * IrrigatedCropland(ir))
            IrrigatedYield(ir) = NonIrrigatedYield(ir) * 3.25
            ' Keep the pre-climate yield for IrrigGlobWarmFactor below.
            Dim NonIrrigatedYieldOld As Single = NonIrrigatedYield(ir)
            NonIrrigatedYield(ir) = NonIrrigatedYield(ir) * (1 + SENVYLCHG(ir) / 100) 'modifier 6 model output for global warming impact on yields

            'CHANGE OF WATER PRICE IMPACTS PRODUCTION OF IRRIGATED LAND ONLY
            If watertoyieldswitch(ir) > 0.5 Then IrrigatedYield(ir) = IrrigatedYield(ir) * SYlImpactWatPrice(ir)
            YL(ir) = (slandirareaactual(ir) * IrrigatedYield(ir) + NonIrrigatedCropland(ir) * NonIrrigatedYield(ir)) / (Ildc(ir) * 1000)

            ' This ratio must be taken before the clamps below change YL.
            Dim IrrigGlobWarmFactor As Single = ((slandirareaactual(ir) * IrrigatedYield(ir)) + (NonIrrigatedCropland(ir) * NonIrrigatedYieldOld)) / (Ildc(ir) * 1000) / YL(ir) 'pq22 this factor is used for yieldshift so both irrigated and non-irrigated yields are impacted by climate
            ' Yield stays between 20% of byl and 70.
            YL(ir) = AMAX(0.2 * byl(ir), Amin(YL(ir), 70)) 'cut off crazy drops in yield due to unrealistic high YLMAXGR in Africa
            YL(ir) = Amin(YL(ir), YLLim(ir)) 'pq22 limit on highest possible value for yield: should be incorporated into the functions of yield as a function of GDP.
            ' Where ylm >= 1, yield cannot drop more than 2% below syl.
            If ylm(ir) >= 1 Then YL(ir) = AMAX(YL(ir), syl(ir) * 0.98) 'Solves anomaly in AG productivity growth in USA and other wealthy ctrs

            If IY = 2 Then
                YlGrowth(ir) = (YL(ir) / ylm(ir) / syl(ir)) - 1
            Else
                ' After the first year, yield growth (without ylm) changes by at most one point a
                ' year. Previous growth 0.02 and new growth 0.05 gives 0.03.
                Dim ylgr As Single = (YL(ir) / ylm(ir) / syl(ir)) - 1
                Dim ad As Single = ylgr - YlGrowth(ir)
                If ad < -0.01 Then YL(ir) = syl(ir) * (1 + YlGrowth(ir) - 0.01) * ylm(ir)
                If ad > 0.01 Then YL(ir) = syl(ir) * (1 + YlGrowth(ir) + 0.01) * ylm(ir)
                YlGrowth(ir) = (YL(ir) / ylm(ir) / syl(ir)) - 1
            End If
            ' The shift moves 20% of the way toward the new gap each year.
            YlShift(ir) = 0.8 * YlShift(ir) + 0.2 * (byl(ir) - YL(ir) * IrrigGlobWarmFactor / ylm(ir)) 'GISS B
            If ifsexomodelid > 0 Then ReplaceVarWithExogenousForecastxReg("YL", "", "", IY + FirstYear - 1, ir, context)
            ' syl is stored without ylm so the multiplier does not compound year on year.
            syl(ir) = YL(ir) / ylm(ir)

            'PRODUCTION BY CATEGORY IN MILLION TONNES
            'Million tons of Crop gross Production

            ''As pq8 recognized -- double-counting!  Sorghum, Sugar, and Potatoes doubly count the dry bulk
            ''by calling both livestock operations, because these crops serve as feed. (Sorghum probably exclusively
            ''fed to dry bulk livestock)...thus although he temporarily replaced with 8.1 approximation, the right approach
            ''is to no longer separately include the sorghum production, etc.  Thus it seems it was assumed that 
            ''ALL potatoes and sugar serve as husbandry feed, which is unrealistic, but it adjusts for double counting about
            ''right in the aggregate --! Well, anyway, potential double count is not treated symmetrically in the model.
            ''For sugar cane the consumption is separately counted as part of reduction in consumption due to sugar prices, etc.
            'Millions tonnes crops = (Million Ha * yield tonnes /Ha/ yr) - crop cons othe land/1000

            AGPppl(ir, 1) = YL(ir) * LD(ir, 1) * (1 - ldcropunusedshare(ir)) 'agriculture production before losses. ** Doesn't depend on aginv fraction

            're-estimated Losses/Waste of agricultural production** By management index
            Dim ay As Single = 0.0
            Call XYTABL("GDP/Capita (PPP 2011) Versus Crop Production Losses (Linear fixed effect)", GDPPCP(ir), ay, context)
            ' The loss percent is clamped to 2..20.
            Dim alp1 As Single = Amin(AMAX(ay * aglossprodm(ir, 1), 2), 20)
            AGLOSSPROD(ir, 1) = AGPppl(ir, 1) * (alp1 / 100)
            AGP(ir, 1) = AGPppl(ir, 1) - AGLOSSPROD(ir, 1)

            'Mln tons of milk and eggs (includes Milk, Mammal meat, Raw KM5, Prepared, Prep Pouter*1000) - replacement models --> NO management link***
            Dim slv As Single = AMAX(0.000001, LVHERD(ir) * slr)
            AGPMILKEGGSppl(ir) = MILKEGGSTOMEATI(ir) * slv
            AGPppl(ir, 2) = slv + AGPMILKEGGSppl(ir)

            'Re-estimated losses and waste of livestock production
            Dim alp2 As Single = Amin(AMAX(10 * aglossprodm(ir, 2), 2), 20)
            AGLOSSPROD(ir, 2) = AGPppl(ir, 2) * (alp2 / 100)
            AGP(ir, 2) = AGPppl(ir, 2) - AGLOSSPROD(ir, 2)
            ' Milk and eggs lose the same percent as all livestock.
            AGPMILKEGGS(ir) = AGPMILKEGGSppl(ir) * (1 - alp2 / 100)

            'AQUACULTURE PRODUCTION (MLN TONNES)
            Dim aquprod As Single = ConvergeOverTime(aquaculgr(ir) / 100, 0.0, aquaculconv)
            AQUACULppl(ir) = Saquacul(ir) * (1 + aquprod) * aquaculm(ir)

            'Re-estimated losses/waste of aquaculture production
            Dim aglp As Single = 0.0
            Call XYTABL("GDP/Capita (PPP 2011) Versus Fish Production Losses (Log)", GDPPCP(ir), aglp, context)
            Dim alp3 As Single = Amin(AMAX(aglp, 2) * aglossprodm(ir, 3), 20)
            ' alp3 sets the loss rate for aquaculture and alp4 for fish catch.
            Dim alp4 As Single = Amin(AMAX(aglp * aglossprodm(ir, 4), 2), 20)
            Dim aquaculloss As Single = AQUACULppl(ir) * (alp3 / 100)
            AQUACUL(ir) = AQUACULppl(ir) - aquaculloss

            'FISH CATCH
            AGFISHCATCHppl(ir) = AgFishCatchI(ir) * fishcatchm(ir)
            Dim fishcatchloss As Single = AGFISHCATCHppl(ir) * (alp4 / 100)
            AGFISHCATCH(ir) = AGFISHCATCHppl(ir) - fishcatchloss

            AGPppl(ir, 3) = AGFISHCATCHppl(ir) + AQUACULppl(ir)
            AGP(ir, 3) = AGFISHCATCH(ir) + AQUACUL(ir)
            ' Exogenous AGP replaces values after losses. The fish loss below still comes from the
            ' modelled amounts.
            If ifsexomodelid > 0 Then ReplaceVarWithExogenousForecastxReg("AGP", "", "", IY + FirstYear - 1, ir, context) 'sets exogenous values after possible calibration scaling

            'Losses/waste of 3 agricultural products
            AGLOSSPROD(ir, 3) = aquaculloss + fishcatchloss

            ' Stored without aquaculm so the multiplier does not compound. The 0.01 floor guards
            ' the divisor.
            Saquacul(ir) = AQUACULppl(ir) / AMAX(0.01, aquaculm(ir))
            'Stock of Crops
            ZS(ir, 1) = ZSF(ir) * (YL(ir) * LDI(ir, 1)) * swapi(1)
            Dim wuc0 As Single = AGP(ir, 1) / POP(ir)
            Dim wuc As Single = 0.0
            Dim wuc1 As Single = 0.0

            Call XYTABL("Crop Production/Capita Versus Water Use/Capita", wuc0, wuc, context)
            Call XYTABL("Crop Production/Capita Versus Water Use/Capita", CropPCI(ir), wuc1, context)
            ' Scale initial water use per capita by the table ratio at current versus initial crop
            ' output per capita. Equal inputs return WatUsePCI.
            WATUSEPC(ir) = WatUsePCI(ir) * wuc / wuc1
            WATUSE(ir) = WATUSEPC(ir) * POP(ir)

        Next ir

        'Calculations for economic/regional subdivision rollups
        For ir = 1 To 3
            ' Here ir indexes the three product categories, not regions.
            Dim TempPop As Single = 0.0
            Dim TempWAP As Single = 0.0
            For isr = 1 To NR
                If RegiontoSum(isr) = True Then
                    TempPop = TempPop + AGP(isr, ir)
                    TempWAP = TempWAP + FPRI(isr, ir) * AGP(isr, ir)
                End If
            Next isr
            ' World price is the production-weighted average over summed regions. Prices 100 and
            ' 200 with output 3 and 1 give 125.
            WAP(ir) = TempWAP / TempPop
        Next ir

    End Sub

End Module
