Imports ifs.data
Partial Public Module Water


    ''' <summary>
    ''' Advances every region 1 to NR by one year. The s-prefixed arrays carry last year's values
    ''' in, and each region's values are written back to them at the end of its pass, so they must
    ''' be read before they are overwritten within the same region.
    ''' </summary>
    Sub IfsWater1AllbutFirstYear(ByVal context As IForecastContext)

        ' Arrays are copied with NR + 1 elements so index 0 is carried along, even though the loop
        ' only visits regions 1 to NR.
        Array.Copy(swatprice, DeclareVars.WATPRICE, NR + 1) 'read initial values
        Array.Copy(sdemandsupplyratiowater, DemandSupplyRatioWater, NR + 1) 'read initial values
        Array.Copy(swatertotalsupply, DeclareVars.WATERTOTALSUPPLY, NR + 1) 'read initial values
        Dim pcref As Single

        For n = 1 To NR
            ' Price deviation from the base of 100 as a fraction. A price of 120 gives 0.2 and a
            ' price of 50 gives -0.5. Every price elasticity below scales by this value, which
            ' comes from last year's price.
            pcref = (swatprice(n) - 100) / 100

            'water balance from last loop...
            DeclareVars.WATERWITHDRAWAL(n, 3) = swatwithdfossilground(n)
            ' Last year's balance is restored so the comparisons below start from previous values.
            DeclareVars.WATDEMAND(n, 1) = swatdemandmun(n)
            DeclareVars.WATDEMAND(n, 2) = swatdemandind(n)
            DeclareVars.WATDEMAND(n, 3) = swatdemandag(n)
            DeclareVars.WASTEWATERSUPPLY(n, 3) = swastewatertreatedreused(n)
            DeclareVars.WASTEWATERSUPPLY(n, 2) = swastewatertreated(n)
            DeclareVars.WATERWITHDRAWAL(n, 1) = swatwithdsurface(n)
            DeclareVars.WATERWITHDRAWAL(n, 2) = swatwithdground(n)
            DeclareVars.WATRESEXPLOITRENEW(n, 1) = swatresexploitrenewsurface(n)
            DeclareVars.WATRESEXPLOITRENEW(n, 2) = swatresexploitrenewground(n)

            XYTABL("Water Withdrawal Municipal vs Population Urban (most recent) (linear)", Population.SPOPURBAN(n), ExpectedMunWatDemand(n), context)

            If DeclareVars.WATERWITHDRAWAL(n, 3) <= 0 Then DeclareVars.WATERWITHDRAWAL(n, 3) = 0.01
            ' The smoothed urban share is replaced outright unless the current share is more than
            ' 1% above it. In that case it grows about 1% a year, damped by the factor below.
            Dim popurbanshare As Single = DeclareVars.POPURBAN(n) / DeclareVars.POP(n) / Urbanpercentsmooth(n)
            If popurbanshare > 1.01 Then
                UrbanPercent(n) = DeclareVars.POPURBAN(n) / DeclareVars.POP(n)
                Dim PopUrbShareAdjustEffect As Double = (92 - UrbanPercent(n)) / 92
                PopUrbShareAdjustEffect ^= (2 / 3)
                Urbanpercentsmooth(n) = Urbanpercentsmooth(n) * 1.01 * PopUrbShareAdjustEffect
            Else
                Urbanpercentsmooth(n) = DeclareVars.POPURBAN(n) / DeclareVars.POP(n)
            End If

            'get base municipal water use to use with current year's urbanization and gdp/cap
            Dim munwatdemand As Single = 0
            AnalFunc("MunDemandPC (Linear) versus GDP2011PCPPP(MOSTRECENT) (Log) AND Connections", {DeclareVars.GDPPCP(n), Urbanpercentsmooth(n), DeclareVars.WATSAFE(n, 3)}, munwatdemand, {"GDP2011PCPPP(MOSTRECENT) (Log)", "PopulationUrban%(MOSTRECENT) (Log)", "WSSJMPWaterTotal%Piped(MOSTRECENT) (Log)"}, context)
            'new municipal water demand is based initially on log-log regression of urbanization and gdp/cap
            municipalwatdemandpc(n) = munwatdemand - ResidMunPC(n)
            If municipalwatdemandpc(n) < 0.01 Then municipalwatdemandpc(n) = 0.01 '~43.8m3 = 120 L residual daily in steady state municipal + hotels and restaurants that use municipal water
            WATDEMANDTWO(n) = municipalwatdemandpc(n) * Population.SPOPURBAN(n) 'Residmunpc is total demand per capita, not nec. residential
            DeclareVars.WATDEMAND(n, 1) = WATDEMANDTWO(n) * DeclareVars.waterdemandm(n, 1)
            If DeclareVars.WATDEMAND(n, 1) < 0 Then DeclareVars.WATDEMAND(n, 1) = 0

            '* elec/man/ag demand
            WaterTotalSupplyPC(n) = DeclareVars.WATERTOTALSUPPLY(n) / DeclareVars.POP(n)
            'line below is curve fit from historic data ( y = 0.0204x-0.2718 ), which is m3 per GJ, so convert to kWh: x = 0.00462y+ 0.4
            DesiredWaterUsePerkWh(n) = WaterTotalSupplyPC(n) * 0.00462 + 0.4
            AbilityToAffordElecEfficiency(n) = DeclareVars.GDPPCP(n) * 0.0079
            GDPPCPAdjustedShiftFactor(n) = AbilityToAffordElecEfficiency(n) * (2.0 - DesiredWaterUsePerkWh(n)) 'shift increase and decrease in ability to afford efficiency away from 2 m3 per kwh.
            ' When desired use equals 2 m3 per kWh, actual use is 2 whatever the GDP. With GDPPCP
            ' 20 and desired 1.786, actual is 2 - 0.158 * 0.214, about 1.966.
            ActualWaterUsePerkWh(n) = 2 - GDPPCPAdjustedShiftFactor(n)
            '* renewable energy adjustment for cooling power plants
            ENPRenew(n) = DeclareVars.ENP(n, 6) + DeclareVars.ENP(n, 4) '** changed to ocean power plus solar.
            elecrenew(n) = ENPRenew(n) * 1699.41 * 1000
            ElecWithoutRenew(n) = DeclareVars.INFRAELECPROD(n) - elecrenew(n)
            ' Non-renewable generation never counts below 10% of total production when computing
            ' cooling water.
            If ElecWithoutRenew(n) < 0.1 * DeclareVars.INFRAELECPROD(n) Then ElecWithoutRenew(n) = 0.1 * DeclareVars.INFRAELECPROD(n)
            swaterdemandindelec(n) = ElecWithoutRenew(n) * ActualWaterUsePerkWh(n) / 1000 / 1000 '* elec demand is tcm, ele is in GWh
            ' Demand can fall at most 2% a year, so a multiplier below 0.98 has no further effect.
            swaterdemandindelec(n) = Commons.AMAX(swaterdemandindelec(n) * 0.98, swaterdemandindelec(n) * DeclareVars.waterdemandm(n, 2))
            watdemandindelec(n) = swaterdemandindelec(n)

            '* man demand adjust previous year demand by RATIO of CURRENT year's manufacturing value-added (unless this ratio equals 1).
            XYTABL("WaterWithdIndustrial(MOSTRECENT minus elec) (Linear) versus Man (Linear)", DeclareVars.VADD(n, 4), expectedindwatdemandman(n), context)
            WatDemandIndMan(n) = Commons.AMAX(swaterdemandindman(n) * 0.98, (expectedindwatdemandman(n) - residindman(n)) * DeclareVars.waterdemandm(n, 2))
            ' Manufacturing demand scales with the change in manufacturing value added raised to
            ' 0.45. A 10% rise gives 1.1^0.45, about a 4.4% increase. The stored value added must
            ' be nonzero.
            WatDemandIndMan(n) = swaterdemandindman(n) * (DeclareVars.VADD(n, 4) / sVaddMan(n)) ^ 0.45
            swaterdemandindman(n) = WatDemandIndMan(n)
            ' The current value added is stored only after the ratio is taken, so next year's
            ' ratio compares against this year.
            sVaddMan(n) = DeclareVars.VADD(n, 4)
            DeclareVars.WATDEMAND(n, 2) = watdemandindelec(n) + WatDemandIndMan(n)
            If DeclareVars.WATDEMAND(n, 2) < 0 Then DeclareVars.WATDEMAND(n, 2) = 0
            sWaterDemandInd(n) = DeclareVars.WATDEMAND(n, 2)

            '* landirareaequip is total demand for all agricultural irrigation.
            '* waterwithdsurface is municipal withdrawals.
            '* waterwithdground is industrial withdrawals.
            If DeclareVars.LANDIRAREAEQUIP(n) <= 0 Then DeclareVars.LANDIRAREAEQUIP(n) = 0.001
            DeclareVars.LANDIRAREAACTUAL(n) = slandirareaactualpercent(n) * DeclareVars.LANDIRAREAEQUIP(n) * DeclareVars.landirareaactualm(n) 'm2 may be used to add sensitivity around dynamic 2050 actualpercent
            If DeclareVars.LANDIRAREAACTUAL(n) > DeclareVars.LANDIRAREAEQUIP(n) Then DeclareVars.LANDIRAREAACTUAL(n) = DeclareVars.LANDIRAREAEQUIP(n)

            If DeclareVars.WATDEMAND(n, 3) < 0 Then DeclareVars.WATDEMAND(n, 3) = 0
            ' The percent is recomputed after the cap so the stored value never exceeds what
            ' equipped area allows.
            slandirareaactualpercent(n) = DeclareVars.LANDIRAREAACTUAL(n) / DeclareVars.LANDIRAREAEQUIP(n) / DeclareVars.landirareaactualm(n)    'm2 set to 1, but user may test sensitivity to dynamic assumptions such that this is applied
            WATERTOTALDEMAND(n) = DeclareVars.WATDEMAND(n, 1) + DeclareVars.WATDEMAND(n, 2) + DeclareVars.WATDEMAND(n, 3)
            'pollution static residual demand was put as a m2.
            'waterwithdsurface and waterwithddground are municipal and industrial withdrawlas
            '* parameter wastewaterportiontreated is wastewater treated as proportion of total produced.
            '* parameter ENP(-, hydros...)
            '* lines below calc waste water produced and increase it in line with residential demand.
            '* lines below, if 0, do as previously. Otherwise,
            '* change waste water treated by current year's % change in portion of treated to produced.
            XYTABL("WastewaterProduced v MunicipalDemand", DeclareVars.WATDEMAND(n, 1), ExpectedWastewaterProduced(n), context)
            DeclareVars.WASTEWATERSUPPLY(n, 1) = ExpectedWastewaterProduced(n) - ResidWastewaterProduced(n)
            XYTABL("WastewaterTreated pct of produced (Linear) versus GDP2011PCPPP(MOSTRECENT) (Log)", DeclareVars.GDPPCP(n) * 1000, TreatedPortionProduced(n), context)
            ExpectedTreated(n) = TreatedPortionProduced(n) * DeclareVars.WASTEWATERSUPPLY(n, 1)
            ' A nonzero exogenous treated portion overrides the GDP-based regression.
            If DeclareVars.wastewaterportiontreated(n) <> 0 Then
                DeclareVars.WASTEWATERSUPPLY(n, 2) = DeclareVars.wastewaterportiontreated(n) * DeclareVars.WASTEWATERSUPPLY(n, 1)
            Else
                DeclareVars.WASTEWATERSUPPLY(n, 2) = (ExpectedTreated(n) - ResidTreated(n)) * DeclareVars.wastewatertreatedm(n)
            End If
            ' Treated wastewater is bounded between zero and the amount produced.
            DeclareVars.WASTEWATERSUPPLY(n, 2) = Commons.AMAX(0, Commons.Amin(DeclareVars.WASTEWATERSUPPLY(n, 1), DeclareVars.WASTEWATERSUPPLY(n, 2)))
            DeclareVars.WASTEWATERSUPPLY(n, 3) = DeclareVars.WASTEWATERSUPPLY(n, 2) * ReusedPortionTreated(n) * DeclareVars.wastewatportreatreusedm(n) 'm1 multiplier
            ' Reused wastewater is bounded between zero and the amount treated.
            DeclareVars.WASTEWATERSUPPLY(n, 3) = Commons.AMAX(0, Commons.Amin(DeclareVars.WASTEWATERSUPPLY(n, 2), DeclareVars.WASTEWATERSUPPLY(n, 3)))
            'waterwithdsurface and waterwithddground are municipal and industrial withdrawlas
            '* if total withdrawals below ENP remewable, as and increases approach ren, increases slow
            '* if no ENP renewable, withdrawals can increase to 50% of actual values (or .3 * previous year growth.
            '* ensure that withdrawals (including that transferred to desal) do not exceed renewable
            '* increases should gradually move to previous periods demand.
            Dim adjwithdrawalby7 As Single
            'water withdrawal surface increases slow
            If DeclareVars.WATERWITHDRAWAL(n, 1) <= DeclareVars.WATRESEXPLOITRENEW(n, 1) Then
                ' While withdrawal stays within the renewable limit, growth is the smaller of 20%
                ' of GDP growth and one seventh of the remaining gap. With prior 70, limit 100 and
                ' igdpr 0.05: min(70.7, 74.29) = 70.7.
                DeclareVars.WATERWITHDRAWAL(n, 1) = Commons.Amin(swatwithdsurface(n) * (1 + 0.2 * DeclareVars.igdpr(n)), (DeclareVars.WATRESEXPLOITRENEW(n, 1) - swatwithdsurface(n)) / 7 + swatwithdsurface(n))
            Else
                adjwithdrawalby7 = DeclareVars.WATERWITHDRAWAL(n, 1) - DeclareVars.WATRESEXPLOITRENEW(n, 1)
                ' Withdrawal above the limit is pulled back by the excess divided by the
                ' convergence parameter, which must not be zero.
                DeclareVars.WATERWITHDRAWAL(n, 1) = swatwithdsurface(n) - adjwithdrawalby7 / DeclareVars.waterrenewconverge(n, 1)
            End If
            'water withdrawal ground increases slow
            If DeclareVars.WATERWITHDRAWAL(n, 2) <= DeclareVars.WATRESEXPLOITRENEW(n, 2) Then
                DeclareVars.WATERWITHDRAWAL(n, 2) = Commons.Amin(swatwithdground(n) * (1 + 0.2 * DeclareVars.igdpr(n)), (DeclareVars.WATRESEXPLOITRENEW(n, 2) - swatwithdground(n)) / 7 + swatwithdground(n))
            Else
                adjwithdrawalby7 = DeclareVars.WATERWITHDRAWAL(n, 2) - DeclareVars.WATRESEXPLOITRENEW(n, 2)
                DeclareVars.WATERWITHDRAWAL(n, 2) = swatwithdground(n) - adjwithdrawalby7 / DeclareVars.waterrenewconverge(n, 2)
            End If
            If swatwithdfossilground(n) = 0 Then
                DeclareVars.WATERWITHDRAWAL(n, 3) = 0
            Else
                FossilGrowthRateAdjust(n) = ((iFossilWithdrawal(n) / swatwithdfossilground(n)) ^ 0.1) * 1.01
                DeclareVars.WATERWITHDRAWAL(n, 3) = swatwithdfossilground(n) 'this allows existing withdrawal so that this +adjdemand will be used to accomodate demand
            End If

            'fossil groundwater also limited to maximum...could have shock if very small
            'change from priority setting to just setting
            DeclareVars.WATERWITHDRAWAL(n, 3) = Commons.Amin(swatwithdfossilground(n), swaterresfossil(n) / 25)
            ' The floor keeps a depleted reserve visibly drawing a small amount rather than zero.
            If DeclareVars.WATERWITHDRAWAL(n, 3) <= 0 Then DeclareVars.WATERWITHDRAWAL(n, 3) = 0.001 'make sure that if some are removed from usable stock this will be notable.
            swatwithdfossilground(n) = DeclareVars.WATERWITHDRAWAL(n, 3)
            ' The multiplier is applied after the unscaled base is stored, so it does not compound
            ' from year to year. The reserve is reduced by the scaled amount.
            DeclareVars.WATERWITHDRAWAL(n, 3) = swatwithdfossilground(n) * DeclareVars.waterwithdrawalm(n, 3)
            swaterresfossil(n) = swaterresfossil(n) - DeclareVars.WATERWITHDRAWAL(n, 3)
            DeclareVars.WATERRESFOSSIL(n) = swaterresfossil(n)
            sTotalWaterSupplyNoDesal(n) = DeclareVars.WATERTOTALSUPPLY(n) - swaterdesalinated(n)
            ShareDemandDesal(n) = swaterdesalinated(n) / WATERTOTALDEMAND(n)
            If DeclareVars.WATERTOTALSUPPLY(n) / WATERTOTALDEMAND(n) > 1 Then 'surplus of desal or due to increase in renewable, should saved water and desal relationship be reconsidered?
                remainingdesalpot(n) = iDesal(n) * 0.2
            Else
                remainingdesalpot(n) = WATERTOTALDEMAND(n) - DeclareVars.WATERTOTALSUPPLY(n) '???wrong watertotal supply not including desal???
            End If 'changed enddes constant in waterdemand2 to be variable on availability of water.

            'alternatively, perhaps renewable becomes limit once surpassed, using some gr from past renewable to new endse, reflecting gradual taking of the easiest
            'waterdemand is diminished if necessary to take form renew for ag IRR % instead of untill unimulated ag desal simply covers whatever desired
            DeclareVars.WATERDESALINATED(n) = swaterdesalinated(n) * DeclareVars.waterdesalinatedm(n)
            MaxExploitableSurface(n) = iwatresexploitrenewsurface(n) * 1.2 'some may be exploited earlier
            RemainingExploitableSurface(n) = MaxExploitableSurface(n) - swatresexploitrenewsurface(n)
            ' Surface exploitable grows by at most 0.5% a year and at most 1/40 of the gap to 120%
            ' of the initial value. With initial and current both 100, the ceiling is 120 and the
            ' gap is 20, so both limits give 100.5.
            swatresexploitrenewsurface(n) = Commons.Amin(swatresexploitrenewsurface(n) * 1.005, (RemainingExploitableSurface(n) / 40 + swatresexploitrenewsurface(n)))
            'one more input could be: Un-exploited Renewable / Actual Exploited In base data Natural has included Treated wastewater.
            secondarywater(n) = swastewatertreated(n) - swastewatertreatedreused(n) 'IS NOT DUMMIED
            ' This year's surface limit is the initial resource times its multiplier plus treated
            ' wastewater that is not reused. It does not use the grown stored value.
            DeclareVars.WATRESEXPLOITRENEW(n, 1) = iwatresexploitrenewsurface(n) * DeclareVars.watresexploitrenewm(n, 1) + secondarywater(n)

            MaxExploitableGround(n) = iwatresexploitrenewground(n) * 1.2
            RemainingExploitableGround(n) = MaxExploitableGround(n) - swatresexploitrenewground(n)
            DeclareVars.WATRESEXPLOITRENEW(n, 2) = Commons.Amin(swatresexploitrenewground(n) * 1.005, (RemainingExploitableGround(n) / 40 + swatresexploitrenewground(n)))
            ' The grown value must be stored here because the next line resets the shared array to
            ' initial times multiplier.
            swatresexploitrenewground(n) = DeclareVars.WATRESEXPLOITRENEW(n, 2)
            'fossil depletion adjusted, t and dammed, is transferred to undammed ground resource as agriculture relies more on non-renewable.
            'possibility of pipeline from Fossil Satellite to main reservoir
            DeclareVars.WATRESEXPLOITRENEW(n, 2) = iwatresexploitrenewground(n) * DeclareVars.watresexploitrenewm(n, 2)


            DeclareVars.WATERTOTALSUPPLY(n) = DeclareVars.WATERWITHDRAWAL(n, 1) + DeclareVars.WATERWITHDRAWAL(n, 2) + DeclareVars.WASTEWATERSUPPLY(n, 3) + DeclareVars.WATERDESALINATED(n) + DeclareVars.WATERWITHDRAWAL(n, 3) + demandsupplyadjfactor(n) 'real desirable supply can't be known, some could come from ocean to reduce ag irr. demand
            sTotalWaterSupplyNoDesal(n) = DeclareVars.WATERWITHDRAWAL(n, 1) + DeclareVars.WATERWITHDRAWAL(n, 2) + DeclareVars.WASTEWATERSUPPLY(n, 3) + DeclareVars.WATERWITHDRAWAL(n, 3)


            'previous water balance end here.

            '*    ADJUST WATER DEMAND FOR ELASTICITY AND ADJ FACTOR FOR NON-REPLENISHABLE SOURCE EXHAUSTION
            '        WATDEMAND(-,1|3)
            '*    IF SUPPLY CONSTRAINED, DEMAND AND PRICE WILL BEGIN TO INCREASE UNTIL PRICE RESPONSE REDUCES DEMAND TO
            '    SUPPLY LEVEL AND/OR EXCESS SUCH THAT THERE IS AN EFFORT TO CREATE ENOUGH DESALINATION
            '    TO BRING SUPPLY AND DEMAND INTO ALIGNMENT
            '*    IF DESALINATION CAPACITY REACHES LIMIT AND WATER BECOMES SCARCE BECAUSE NO MORE CAN BE EXTRACTED
            '    FROM RENEWABLE SOURCES AND FOSSIL (NON-RENEWABLE) RESERVES ARE DEPLETED, AG IRRIGATED AREA WILL BEGIN TO
            '    SHRINK...THIS WILL BE IMPLEMENTED BY REDUCING REAL AG DEMAND ( TO WARD 70% OF TOTAL AGRICULTURAL DEMAND IS 70% IRRIGATION)
            '    WITH THE REMAINDER BEING HELD CONSTANT...AN ALTERNATIVE STRATEGY COULD BE TO REDUCE REAL AG DEMAND
            '    PRIOR TO FIXING FOSSIL RESERVE CONSUMPTION AT THE
            DeclareVars.WATDEMAND(n, 1) = DeclareVars.WATDEMAND(n, 1) * (1 + pcref * DeclareVars.watdemandelas(n, 1)) 'add back in right after watdemand 1
            DeclareVars.WATDEMAND(n, 2) = DeclareVars.WATDEMAND(n, 2) * (1 + pcref * DeclareVars.watdemandelas(n, 2)) 'add back in right after watdemand 2
            swatdemandmun(n) = DeclareVars.WATDEMAND(n, 1)
            swatdemandind(n) = DeclareVars.WATDEMAND(n, 2)

            'V    ADJUST EXHAUSTIBLE FRACTION FOSSIL
            Dim IrrigAreaDemandTCM, watdemandagmc As Single 'm3 and millionm3
            IrrigAreaDemandTCM = WatDemAgRatIrAreaDrift(n) / 1000000 * DeclareVars.LANDIRAREAACTUAL(n)

            'V * potential m of agricultural demand default 0.25...why was it introduced...ie is irrigation demand too high?
            'v excess water demand is held constant due to irrigation perhaps more in europe cooperativeness and international venture
            '??? this assummption that other is held constant due to fossil is dubious
            DeclareVars.WATDEMAND(n, 3) = WatDemAgRatIrAreaDrift(n) / 1000000 * DeclareVars.LANDIRAREAACTUAL(n) * DeclareVars.waterdemandm(n, 3) * (1 + pcref * DeclareVars.watdemandelas(n, 3)) 'add loss of elasticity for wastewater?

            'this works but demand is target not achieved, good
            'this blends with aspect2 (IRR/area) in calculation, which supplies velocity
            watdemandagmc = 0.9 * IrrigAreaDemandTCM + 0.1 * DeclareVars.WATDEMAND(n, 3)
            ' This divides by actual irrigated area. It stays positive only while the stored
            ' actual percent and the area multiplier are above zero.
            If DeclareVars.LANDIRAREAACTUAL(n) <> 0 Then
                WatDemAgRatIrAreaDrift(n) = watdemandagmc * 1000000 / DeclareVars.LANDIRAREAACTUAL(n)
                DeclareVars.WATDEMPERHA(n) = DeclareVars.WATDEMAND(n, 3) / DeclareVars.LANDIRAREAACTUAL(n) * 1000000
            End If
            swatdemandag(n) = DeclareVars.WATDEMAND(n, 3)
            'v split the difference between previous was demand and irrigarea*bu
            DeclareVars.YLIMPACTWATPRICE(n) = Amin(1.5, AMAX(0.5, 1 + pcref * DeclareVars.watpricetoylelas(n)))
            '^ has a rule if consumption amount is less than generated amount, than need is lower.

            '^ ag and ind demand are not affected by price but by ylimpactwatprice
            DeclareVars.WATERWITHDRAWAL(n, 1) = DeclareVars.WATERWITHDRAWAL(n, 1) * DeclareVars.waterwithdrawalm(n, 1) 'shouldn't the multiplier affect regraded amount?
            If DeclareVars.WATERWITHDRAWAL(n, 1) <= DeclareVars.WATRESEXPLOITRENEW(n, 1) Then
                ' When the price is below 100, pcref is negative and this pulls withdrawal down by
                ' half the price deviation.
                DeclareVars.WATERWITHDRAWAL(n, 1) = Commons.Amin(DeclareVars.WATERWITHDRAWAL(n, 1) * (1 + pcref * 0.5), (DeclareVars.WATRESEXPLOITRENEW(n, 1) - DeclareVars.WATERWITHDRAWAL(n, 1)) / 7 + DeclareVars.WATERWITHDRAWAL(n, 1))
            End If
            ' Withdrawal is floored at a small positive value so supply sums and ratios do not go
            ' negative.
            If DeclareVars.WATERWITHDRAWAL(n, 1) < 0 Then DeclareVars.WATERWITHDRAWAL(n, 1) = 0.0001
            DeclareVars.WATERWITHDRAWAL(n, 2) = DeclareVars.WATERWITHDRAWAL(n, 2) * DeclareVars.waterwithdrawalm(n, 2)
            If DeclareVars.WATERWITHDRAWAL(n, 2) <= DeclareVars.WATRESEXPLOITRENEW(n, 2) Then
                DeclareVars.WATERWITHDRAWAL(n, 2) = Commons.Amin(DeclareVars.WATERWITHDRAWAL(n, 2) * (1 + pcref * 0.5), (DeclareVars.WATRESEXPLOITRENEW(n, 2) - DeclareVars.WATERWITHDRAWAL(n, 2)) / 7 + DeclareVars.WATERWITHDRAWAL(n, 2))
            End If
            If DeclareVars.WATERWITHDRAWAL(n, 2) < 0 Then DeclareVars.WATERWITHDRAWAL(n, 2) = 0.0001

            ' Treated wastewater responds to price at half strength and never exceeds the amount
            ' produced.
            DeclareVars.WASTEWATERSUPPLY(n, 2) = Commons.Amin(DeclareVars.WASTEWATERSUPPLY(n, 1), DeclareVars.WASTEWATERSUPPLY(n, 2) * (1 + pcref * 0.5))
            swastewatertreatedreused(n) = DeclareVars.WASTEWATERSUPPLY(n, 3)
            swastewatertreated(n) = DeclareVars.WASTEWATERSUPPLY(n, 2)

            swastewatertreatedreused(n) = DeclareVars.WASTEWATERSUPPLY(n, 2) * ReusedPortionTreated(n)
            swatwithdsurface(n) = DeclareVars.WATERWITHDRAWAL(n, 1)
            swatwithdground(n) = DeclareVars.WATERWITHDRAWAL(n, 2)
            WATERTOTALDEMAND(n) = DeclareVars.WATDEMAND(n, 1) + DeclareVars.WATDEMAND(n, 2) + DeclareVars.WATDEMAND(n, 3)
            'test out adj factors which now draw from water efficiency factors.
            DeclareVars.WATERTOTALSUPPLY(n) = DeclareVars.WATERWITHDRAWAL(n, 1) + DeclareVars.WATERWITHDRAWAL(n, 2) + DeclareVars.WASTEWATERSUPPLY(n, 3) + DeclareVars.WATERDESALINATED(n) + DeclareVars.WATERWITHDRAWAL(n, 3) + demandsupplyadjfactor(n)

            '* finally, change price by relationship of previous years supply/demand adjusted for elasticity compared to three year average of
            '* this year's ratio of S/D.
            '* THESE VALUES COULD BE EXPLICITLY STOCKED OR READ AS AUXILIARY
            '* DESALSTR is ratio of S/D used to alter DESAL share (desshare) towards end share. Given previous three years have different s/d
            '* ratios, this is a problem.
            '* longer term s/d aspect relates the percentage of s/d ratio to the percentage of the highest or lowest possible s/d ratio
            '* and multiplies this by the % change of actual s/d ratio from that three years ago.
            '* need ratio of desired to actuals to not greatly overshoot with one year extremes.
            DemandSupplyRatioWater(n) = WATERTOTALDEMAND(n) / DeclareVars.WATERTOTALSUPPLY(n)

            '* start of code to replace longer term supply/demand adjustments
            If DemandSupplyRatioWater(n) < 0 Then DemandSupplyRatioWater(n) = 0.01 '^ added to prevent dividing by zero
            Dim demandsens2 As Single = 0
            Dim desalistadj1 As Single = 0 'adjustment to addon price desal as watprice increases.
            ' The multiplier left in demandsens2 first steers desalination and, once bounded,
            ' becomes the price change.
            Commons.ADJSTR(1.0, DemandSupplyRatioWater(n) - 1, DemandSupplyRatioWater(n) - sdemandsupplyratiowater(n), DeclareVars.watprii, DeclareVars.watprid, demandsens2)
            Commons.ADJSTR(100.0, swatprice(n) * demandsens2 - 100, swatprice(n) * demandsens2 - swatprice(n), DeclareVars.desali, DeclareVars.desald, desalistadj1)
            ' Desalination grows by at most waterdesalinatedgr percent a year. With a rate of 5
            ' and an adjustment of 1.08, growth is 5%.
            DeclareVars.WATERDESALINATED(n) = Commons.Amin(swaterdesalinated(n) * desalistadj1, swaterdesalinated(n) * (1 + DeclareVars.waterdesalinatedgr(n) / 100)) 'm percent limits desal growth judgmental because of controlling parameters
            ' Supply is recomputed so the stored total includes the adjusted desalination.
            DeclareVars.WATERTOTALSUPPLY(n) = DeclareVars.WATERWITHDRAWAL(n, 1) + DeclareVars.WATERWITHDRAWAL(n, 2) + DeclareVars.WASTEWATERSUPPLY(n, 3) + DeclareVars.WATERDESALINATED(n) + DeclareVars.WATERWITHDRAWAL(n, 3) + demandsupplyadjfactor(n) 'real desirable supply can't be known, some could come from ocean to reduce ag irr. demand

            '*    FINALLY, CHANGE PRICE BY RELATIONSHIP OF PREVIOUS YEARS SUPPLY/DEMAND ADJUSTED FOR ELASTICITY COMPARED TO THREE YEAR AVERAGE OF
            '    THIS YEARS RATIO OF S/D.
            '    NOTE: OLD METHOD, 3YR AVG COMPARISON maybe replaced by current s/d ratio
            '    start HERE
            demandsens2 = Commons.Amin(1.02, Commons.AMAX(0.99, demandsens2))
            DeclareVars.WATPRICE(n) = swatprice(n) * demandsens2
            ' The price always stays between 50 and 250.
            DeclareVars.WATPRICE(n) = Commons.Amin(250, Commons.AMAX(50, DeclareVars.WATPRICE(n))) 'prevent dropoff due to infrastructure limit on supply (pipes?)
            swatprice(n) = DeclareVars.WATPRICE(n)
            sdemandsupplyratiowater(n) = DemandSupplyRatioWater(n)
            'v end HERE
            swatresexploitrenewsurface(n) = DeclareVars.WATRESEXPLOITRENEW(n, 1) - (DeclareVars.WASTEWATERSUPPLY(n, 2) - DeclareVars.WASTEWATERSUPPLY(n, 3))
            swatresexploitrenewground(n) = DeclareVars.WATRESEXPLOITRENEW(n, 2)
            slandirareaactual(n) = DeclareVars.LANDIRAREAACTUAL(n)
            swaterdesalinated(n) = DeclareVars.WATERDESALINATED(n)
            swatertotalsupply(n) = DeclareVars.WATERTOTALSUPPLY(n)

        Next
    End Sub

    <IFsModelInit(ExecutionStage.Rebuild)>
    Public Sub Configure(ByVal context As IRebuildContext)
    End Sub

    <IFsModelInit(ExecutionStage.Forecast)>
    Public Sub Configure(ByVal context As IForecastContext)
    End Sub
End Module
