' Advances one forecast year, for every year after the first, for each region k. It covers road
' density and paving, the road access index, irrigated area, telephones, urban and rural
' electricity access, electricity share, consumption, transmission losses and generating capacity,
' computers and internet households. Each indicator follows a common cycle: a driver-based
' prediction or extrapolated growth rate is applied to a pre-multiplier value, which is stored as
' next year's base before the user multiplier is applied. A parallel base-forecast (BF) track is
' kept where targets can be set, and CalcInfraInvest turns the change from last year's stock into
' new and maintenance investment per category index. Commons.sErrorSub is extended per region and
' section so failures report their location, and is restored at the end.
Option Strict Off
Imports IFs.Data
Partial Public Module Infrastructure

    Public Sub IFsInfra2AllbutFirstYear(context As IFs.Data.IForecastContext)
        Dim infraElecBFCalc As Single = 0
        ' Saves the caller's error label so each section can append region and topic to it, and so
        ' it can be put back after the loop.
        PrevsErrorSub = Commons.sErrorSub                                                       'Prior version of errorsub
        Dim newPavedArea As Single = 0, oldPavedArea As Single = 0, newUnpavedArea As Single = 0, oldUnpavedArea As Single = 0
        Dim NR As Integer = Commons.NR
        Dim k As Integer
        Dim sName As String
        Dim temp1 As Single
        Dim INFRAROADPAVEDPCNTTemp, AREAROADPAVEDTemp, sINFRAROADPAVEDPCNTTemp As Double
        Dim predictionBF As Single
        Dim sINFRAROADPAVEDPCNRNew, sINFRAROADPAVEDPCNRBF As Single
        Dim raiConverge, temp1Test As Single
        Dim teleGrowth, teleTarget, growthYears, teleWeight, growthRatio As Single
        Dim teleTargetGR, teleMomentum, teleGrowthWeight, teleCarryover, teleNew, teleOld, logitValue As Double
        Dim elecAccShift As Single
        Dim elecAccYear0 As Double
        Dim elecAccTargetShift As Single
        Dim ruralHHNew, ruralHHOld, urbanHHNew, urbanHHOld As Double
        Dim enDemFactor, infraElecCalc, genCapGap, genCapGR As Single
        Dim genCapTot As Single?
        Dim elecSharePrevBF As Double
        Dim infraElecBFBase, elecProdBF, consProdRatioBF As Single
        Dim genCapTotBF As Single?
        Dim genCapNew, genCapOld As Double
        Dim tableValue As Single
        For k = 1 To NR
            sName = context.GetDimension(1).Buckets(k)
            Commons.sErrorSub = PrevsErrorSub & " " & sName & " Road Density"
            Prediction = ComputeRoadDensity(GDPP(k), POP(k), LANDAREA(k))

            Dim ictGap, ictTechRate, CurrentromConstrained As Single
            ' A HasValue growth rate selects extrapolation from last year's pre-multiplier road
            ' density; otherwise the prediction plus a converging shift is used, with a horizon of
            ' mfpconv*6 for positive shifts and 40 for the rest.
            If InfraRoadGR(k).HasValue Then
                CurrentromConstrained = ComputeRoadDensity(sgdpp(k), sPOPTotal(k), sLANDAREA(k))
                InfraRoadGR(k) = CalcExtrapolativeGR(INFRAROADRUnConstrained(k), extmafuncroad, extmaposnroad, PreMultINFRAROAD(k), Prediction, CurrentromConstrained, extmaposnconvtimeroad, True, False, True)
                INFRAROAD(k) = (1 + InfraRoadGR(k).GetValueOrDefault()) * PreMultINFRAROAD(k)
            Else
                If RoadDensShift(k) > 0 Then
                    INFRAROAD(k) = Prediction + Commons.ConvergeOverTime(RoadDensShift(k), 0.0F, mfpconv(k) * 6)
                Else
                    INFRAROAD(k) = Prediction + Commons.ConvergeOverTime(RoadDensShift(k), 0.0F, 40)
                End If
            End If
            ' Caps the year's road density at 25% above last year's pre-multiplier value, then at
            ' 100 overall; e.g. a base of 2.0 allows at most 2.5.
            INFRAROAD(k) = Commons.Amin(PreMultINFRAROAD(k) * 1.25F, INFRAROAD(k))
            INFRAROAD(k) = Commons.Amin(100, INFRAROAD(k))
            sINFRAROADBF(k) = InfraRoadBF(k)
            InfraRoadBF(k) = INFRAROAD(k)
            ' Growth is recomputed from the capped value, so the stored unconstrained rate
            ' reflects the caps; e.g. 2.0 to 2.2 gives 0.1.
            InfraRoadGR(k) = (INFRAROAD(k) - PreMultINFRAROAD(k)) / PreMultINFRAROAD(k)
            INFRAROADRUnConstrained(k) = InfraRoadGR(k)
            ' Stored before the multiplier is applied, so infraroadm scales only this year's value
            ' and does not compound into next year's base.
            PreMultINFRAROAD(k) = INFRAROAD(k)
            INFRAROAD(k) = INFRAROAD(k) * infraroadm(k)
            ' Carries forward the amount by which last year's final road density exceeded last
            ' year's pre-budget value, so an earlier upward adjustment persists instead of being
            ' lost.
            temp1 = Commons.AMAX(0, SINFRAROAD(k) - sPreBudINFRAROAD(k))
            sPreBudINFRAROAD(k) = INFRAROAD(k)
            INFRAROAD(k) = INFRAROAD(k) + temp1
            ' With a multiplier of at least 1 and a non-negative raise target, road density is not
            ' allowed to fall below last year's value.
            If infraroadm(k) >= 1 And infraroadraisetar(k) >= 0 Then INFRAROAD(k) = Commons.AMAX(SINFRAROAD(k), INFRAROAD(k))

            '*************************************************************
            '*************************************************************
            'PAVED %, PAVED COSTS
            Commons.sErrorSub = PrevsErrorSub & " " & sName & " Road Percentage Paved"

            INFRAROADPAVEDPCNTTemp = 0.0
            AREAROADPAVEDTemp = 0.0
            sINFRAROADPAVEDPCNTTemp = 0.0

            ' Paving share is predicted twice, once at the adjusted road density and once at the
            ' base-forecast density, so the two tracks diverge only through road density.
            Prediction = ComputePavePcnt(GDPPCP(k), POP(k), LANDAREA(k), INFRAROAD(k), 0, 0, 0)
            predictionBF = ComputePavePcnt(GDPPCP(k), POP(k), LANDAREA(k), InfraRoadBF(k), 0, 0, 0)
            sInfraRoadPavedPcntBF(k) = InfraRoadPavedPcntBF(k)

            sINFRAROADPAVEDPCNRNew = 0
            sINFRAROADPAVEDPCNRBF = 0
            Dim currInfraenvrnconstraint, currInfraenvrnconstraintBF As Single
            If InfraRoadPavedPcntGR(k).HasValue Then
                currInfraenvrnconstraint = ComputePavePcnt(sGDPPCP(k), sPOPTotal(k), LANDAREA(k), SINFRAROAD(k), 0, 0, 0)
                currInfraenvrnconstraintBF = ComputePavePcnt(sGDPPCP(k), sPOPTotal(k), LANDAREA(k), sINFRAROADBF(k), 0, 0, 0)
                ' The extrapolative path advances both tracks with their own stored rates and
                ' their own previous levels; the constraint arguments use last year's GDP,
                ' population and road densities.
                sINFRAROADPAVEDPCNRNew = CalcExtrapolativeGR(sInfraRoadPavedPcntR(k), extmafuncroadpaved, extmaposnroadpaved, PreMultINFRAROADPAVEDPCNT(k), Prediction, currInfraenvrnconstraint, extmaposnconvtimeroadpaved, True, False, True)
                sINFRAROADPAVEDPCNRBF = CalcExtrapolativeGR(sInfraRoadPavedPcntRBF(k), extmafuncroadpaved, extmaposnroadpaved, sInfraRoadPavedPcntBF(k), predictionBF, currInfraenvrnconstraintBF, extmaposnconvtimeroadpaved, True, False, True)
                INFRAROADPAVEDPCNT(k) = (1 + sINFRAROADPAVEDPCNRNew) * PreMultINFRAROADPAVEDPCNT(k)
                InfraRoadPavedPcntBF(k) = (1 + sINFRAROADPAVEDPCNRBF) * InfraRoadPavedPcntBF(k)
            Else
                ' Without extrapolation the shift is phased out with a horizon of 500 when
                ' positive and 50 otherwise, on both tracks alike.
                If INFRARoadPavedPcntShift(k) > 0 Then
                    INFRAROADPAVEDPCNT(k) = Prediction + Commons.ConvergeOverTime(INFRARoadPavedPcntShift(k), 0.0F, 500)
                    InfraRoadPavedPcntBF(k) = predictionBF + Commons.ConvergeOverTime(INFRARoadPavedPcntShift(k), 0.0F, 500)
                Else
                    INFRAROADPAVEDPCNT(k) = Prediction + Commons.ConvergeOverTime(INFRARoadPavedPcntShift(k), 0.0F, 50)
                    InfraRoadPavedPcntBF(k) = predictionBF + Commons.ConvergeOverTime(INFRARoadPavedPcntShift(k), 0.0F, 50)
                End If
            End If
            INFRAROADPAVEDPCNT(k) = Commons.Amin(100, Commons.AMAX(1, INFRAROADPAVEDPCNT(k)))
            InfraRoadPavedPcntBF(k) = Commons.Amin(100, Commons.AMAX(1, InfraRoadPavedPcntBF(k)))

            sINFRAROADPAVEDPCNRNew = (INFRAROADPAVEDPCNT(k) - PreMultINFRAROADPAVEDPCNT(k)) / PreMultINFRAROADPAVEDPCNT(k)
            sINFRAROADPAVEDPCNRBF = (InfraRoadPavedPcntBF(k) - sInfraRoadPavedPcntBF(k)) / sInfraRoadPavedPcntBF(k)

            sInfraRoadPavedPcntR(k) = sINFRAROADPAVEDPCNRNew
            sInfraRoadPavedPcntRBF(k) = sINFRAROADPAVEDPCNRBF
            PreMultINFRAROADPAVEDPCNT(k) = INFRAROADPAVEDPCNT(k)
            INFRAROADPAVEDPCNT(k) = Commons.Amin(100, INFRAROADPAVEDPCNT(k) * infraroadpavedpcntm(k))
            ' Keeps paved area from shrinking: if a higher road density would cut paved length,
            ' the percentage is recomputed from last year's paved area. Example: land 100, road
            ' 0.5 at 40% gives area 20; road 0.6 at 30% gives 18, so 20 is kept and the share
            ' becomes 100*20/100/0.6 ≈ 33.33.
            If infraroadpavedpcntm(k) >= 1 Then
                'bring in newly paved if area has increased 3-12-21
                newPavedArea = LANDAREA(k) * INFRAROAD(k) * INFRAROADPAVEDPCNT(k) / 100
                oldPavedArea = LANDAREA(k) * SINFRAROAD(k) * sinfraroadpavedpcnt(k) / 100
                newPavedArea = Commons.AMAX(newPavedArea, oldPavedArea)
                ' The 0.00001 floor guards the division when road density is zero; rounding to 6
                ' digits keeps the result stable.
                INFRAROADPAVEDPCNT(k) = Commons.Amin(100.0, Math.Round(100 * newPavedArea / LANDAREA(k) / Commons.AMAX(0.00001, INFRAROAD(k)), 6))
            End If

            ' Income per unit land from last year's GDP and road length per population, both with
            ' small floors against zero, feed the log-linear road access index.
            IncomeDensityLand = sgdpp(k) * 1000 / Commons.AMAX(LANDAREA(k), 0.0001F)
            TotalRoadsDensityPop = INFRAROAD(k) * LANDAREA(k) * 1000 / Commons.AMAX(sPOPTotal(k), 0.000001F)
            ' The index is 100*exp(a + b*ln(income density) + c*ln(road per population)); its
            ' intercept plus ln 100 equals the 1.04696… used in the inversions below, so those
            ' solve this same equation for road per population.
            infraroadraicalc = 100 * Math.Exp(-3.55820835391394 + 0.132781679654008 * Math.Log(IncomeDensityLand.GetValueOrDefault()) + 0.239067182377656 * Math.Log(TotalRoadsDensityPop.GetValueOrDefault()))
            raiConverge = 0
            ' Positive shifts are phased out with horizon 500 and others with 100; raiConverge
            ' keeps the shift part so later target logic can separate it from the formula part.
            If INFRAROADRAIShift(k) > 0 Then
                raiConverge = Commons.ConvergeOverTime(INFRAROADRAIShift(k), 0.0F, 500)
                INFRAROADRAI(k) = infraroadraicalc + raiConverge
            Else
                raiConverge = Commons.ConvergeOverTime(INFRAROADRAIShift(k), 0.0F, 100)
                INFRAROADRAI(k) = infraroadraicalc + raiConverge
            End If
            ' The index is capped at 100 unless last year's value was already higher, in which
            ' case that higher value becomes the cap; it is floored at 0.001 so later logarithms
            ' stay defined.
            temp1Test = Commons.AMAX(100, sINFRAROADRAI(k))                     'Paved space doesn't go down 3/4/21
            INFRAROADRAI(k) = Commons.AMAX(0.001, Commons.Amin(temp1Test, INFRAROADRAI(k)))
            sInfraRoadRAIBF(k) = INFRAROADRAIBF(k)
            INFRAROADRAIBF(k) = INFRAROADRAI(k)
            INFRAROADRAIDEM(k) = INFRAROADRAI(k)
            Dim Year0 As Integer
            Dim TrendGR, sumtempconvergetotal, temp5, temp6, temp7 As Single
            ' A set target without a target year uses StdErrorAdditiveShift to move the formula
            ' part toward trgtINFRAROADRAI, capped at the larger of 120 and the initial index,
            ' with the total capped at 120.
            If infraroadraisetar(k) <> 0 And infraroadraitrgtyr(k) = 0 Then          'do set target
                Year0 = 17
                TrendGR = infraroadraicalc
                sumtempconvergetotal = Commons.StdErrorAdditiveShift(Year0, infraroadraicalc, raiConverge, INFRAROADRAIShift(k), infraroadraisetar(k), Commons.FirstYear + infraroadraiseyrtar(k), CShort(Commons.FirstYear + Commons.IY) - 1, Commons.FirstYear, trgtINFRAROADRAI(k))
                infraroadraicalc = INFRAROADRAI(k) - raiConverge
                temp5 = Commons.AMAX(120, iINFRAROADRAI(k))
                infraroadraicalc = Commons.AMAX(0.001, Commons.Amin(temp5 - raiConverge, Commons.Amin(temp5, infraroadraicalc + sumtempconvergetotal)))
                INFRAROADRAI(k) = Commons.AMAX(0.001, Commons.Amin(120, infraroadraicalc + raiConverge))
                If infraroadraisetar(k) > 0 Then
                    If TrendGR < infraroadraicalc Then
                        temp6 = Math.Exp((Math.Log(infraroadraicalc) - 1.04696183207415 - 0.132781679654008 * Math.Log(IncomeDensityLand.GetValueOrDefault())) / 0.239067182377656)
                        INFRAROAD(k) = temp6 * sPOPTotal(k) / Commons.AMAX(LANDAREA(k), 0.0001F) / 1000
                    End If
                ElseIf infraroadraisetar(k) < 0 Then
                    temp7 = Math.Exp((Math.Log(infraroadraicalc) - 1.04696183207415 - 0.132781679654008 * Math.Log(IncomeDensityLand.GetValueOrDefault())) / 0.239067182377656)
                    INFRAROAD(k) = temp7 * sPOPTotal(k) / Commons.AMAX(LANDAREA(k), 0.0001F) / 1000
                End If
                INFRAROAD(k) = Commons.AMAX(INFRAROAD(k), SINFRAROAD(k))
            End If
            Dim tempConverge5Infraroadrai As Single
            Dim Year0Infraroadrai As Integer
            Dim TrendGRFuture As Single
            ' A target year without a set target interpolates linearly from the initial index to
            ' the target, e.g. initial 60, target 80 over 10 years at IY 6 gives 60 + 5*20/10 =
            ' 70, and lifts the index to that path when it lags.
            If infraroadraitrgtyr(k) > 0 And infraroadraisetar(k) = 0 Then
                tempConverge5Infraroadrai = Commons.Amin(trgtINFRAROADRAI(k), iINFRAROADRAI(k) + Commons.Amin(infraroadraitrgtyr(k), Commons.IY - 1) * (trgtINFRAROADRAI(k) - iINFRAROADRAI(k)) / infraroadraitrgtyr(k))
                If INFRAROADRAI(k) < tempConverge5Infraroadrai Then
                    raiConverge = INFRAROADRAI(k) - infraroadraicalc
                    Year0Infraroadrai = 130
                    ' The shift part is held fixed while the formula part is raised so the sum
                    ' meets the path, capped at 130; road density is then recovered by inverting
                    ' the index equation.
                    infraroadraicalc = Commons.AMAX(0.001, Commons.Amin(Year0Infraroadrai, tempConverge5Infraroadrai - raiConverge))
                    INFRAROADRAI(k) = Commons.AMAX(0.001, Commons.Amin(Year0Infraroadrai, infraroadraicalc + raiConverge))
                    TrendGRFuture = Math.Exp((Math.Log(infraroadraicalc) - 1.04696183207415 - 0.132781679654008 * Math.Log(IncomeDensityLand.GetValueOrDefault())) / 0.239067182377656)
                    INFRAROAD(k) = TrendGRFuture * sPOPTotal(k) / Commons.AMAX(LANDAREA(k), 0.0001F) / 1000
                    INFRAROAD(k) = Commons.AMAX(INFRAROAD(k), sINFRAROADDEM(k))                                                                 'Change and sINFRAROADDEM(k) added 08/20.
                Else
                    INFRAROAD(k) = Commons.AMAX(INFRAROAD(k), sINFRAROADDEM(k))                                                                 'Change 08/20.
                End If
            End If
            INFRAROAD(k) = Commons.Amin(100, INFRAROAD(k))
            Dim Xelectot As Double
            Dim INFRAROADPAVEDPCNTNEW As Single
            ' When any road target is active, paving share is moved by the difference between pave
            ' predictions at the targeted and base-forecast densities, so targets carry through to
            ' paving.
            If infraroadraitrgtyr(k) > 0 Or infraroadraisetar(k) <> 0 Then
                Xelectot = InfraRoadBF(k) ^ 0.2669518
                predictionBF = ComputePavePcnt(GDPPCP(k), POP(k), LANDAREA(k), InfraRoadBF(k), 0, 0, 0)
                Xelectot = INFRAROAD(k) ^ 0.2669518
                INFRAROADPAVEDPCNTNEW = ComputePavePcnt(GDPPCP(k), POP(k), LANDAREA(k), INFRAROAD(k), 0, 0, 0)
                INFRAROADPAVEDPCNT(k) = Commons.Amin(100, Commons.AMAX(1, INFRAROADPAVEDPCNT(k) + INFRAROADPAVEDPCNTNEW - predictionBF))
            End If
            ' Unit costs come from CalcInfraUnitCost on last year's GDP per capita and are then
            ' scaled by the user multiplier; the *1000 factor is applied only to the road costs
            ' passed to CalcInfraInvest.
            CalcInfraUnitCost(k, 13, 3, infraroadpavedcostupper, infraroadpavedcostlower, sGDPPCP(k), INFRAROADPAVEDCOST(k), True)                        ' Call to compute infra costs
            INFRAROADPAVEDCOST(k) = INFRAROADPAVEDCOST(k) * infraroadpavedcostm(k)
            newPavedArea = LANDAREA(k) * INFRAROAD(k) * INFRAROADPAVEDPCNT(k) / 100
            oldPavedArea = LANDAREA(k) * SINFRAROAD(k) * sinfraroadpavedpcnt(k) / 100
            ' Investment slot 1 is paved roads and slot 2 unpaved; each receives this year's and
            ' last year's area, with unpaved area taken as the complement of the paved share.
            Call CalcInfraInvest(newPavedArea, oldPavedArea, Deppcnt(1), INFRAROADPAVEDCOST(k) * 1000, INFRAINVESTNEW(k, 1), INFRAINVESTMAINT(k, 1))
            CalcInfraUnitCost(k, 13, 3, infraroadunpavedcostupper, infraroadunpavedcostlower, sGDPPCP(k), INFRAROADUNPAVEDCOST(k), True)                        ' Call to compute infra costs

            INFRAROADUNPAVEDCOST(k) = INFRAROADUNPAVEDCOST(k) * infraroadunpavedcostm(k)
            newUnpavedArea = LANDAREA(k) * INFRAROAD(k) * (100 - INFRAROADPAVEDPCNT(k)) / 100
            oldUnpavedArea = LANDAREA(k) * SINFRAROAD(k) * (100 - sinfraroadpavedpcnt(k)) / 100
            Call CalcInfraInvest(newUnpavedArea, oldUnpavedArea, Deppcnt(2), INFRAROADUNPAVEDCOST(k) * 1000, INFRAINVESTNEW(k, 2), INFRAINVESTMAINT(k, 2))

            '*************************************

            INFRAINVESTNEWBF(k, 1) = INFRAINVESTNEW(k, 1)
            INFRAINVESTMAINTBF(k, 1) = INFRAINVESTMAINT(k, 1)

            INFRAINVESTNEWBF(k, 2) = INFRAINVESTNEW(k, 2)
            INFRAINVESTMAINTBF(k, 2) = INFRAINVESTMAINT(k, 2)
            ' With a target, base-forecast investment is computed from the untargeted road density
            ' and paving share, but against the same previous-year stock and unit costs.
            If (infraroadraitrgtyr(k) > 0 Or infraroadraisetar(k) > 0) Then
                'if there is a target for total road, investment goes in following target
                newPavedArea = LANDAREA(k) * InfraRoadBF(k) * InfraRoadPavedPcntBF(k) / 100
                oldPavedArea = LANDAREA(k) * SINFRAROAD(k) * sinfraroadpavedpcnt(k) / 100
                Call CalcInfraInvest(newPavedArea, oldPavedArea, Deppcnt(1), INFRAROADPAVEDCOST(k) * 1000, INFRAINVESTNEWBF(k, 1), INFRAINVESTMAINTBF(k, 1))
                newUnpavedArea = LANDAREA(k) * InfraRoadBF(k) * (100 - InfraRoadPavedPcntBF(k)) / 100
                oldUnpavedArea = LANDAREA(k) * SINFRAROAD(k) * (100 - sinfraroadpavedpcnt(k)) / 100
                Call CalcInfraInvest(newUnpavedArea, oldUnpavedArea, Deppcnt(2), INFRAROADUNPAVEDCOST(k) * 1000, INFRAINVESTNEWBF(k, 2), INFRAINVESTMAINTBF(k, 2))
            End If

            '*************************************************************
            '*************************************************************
            'LANDIRAREAEQUIP, LANDIRCOST
            If Commons.IY > 1 Then
                Commons.XYTABL("LandIrEquipPortionPotential (Linear) versus EnvPrecipitation(MOSTRECENT) (Log)", ENVPREC(k) + Environment.SENVPRCHG(k), Prediction, context)
                Prediction *= landirareasat(k)
                ' For IY below 21 with a growth rate present, the result blends trend growth and
                ' the table-based value with weights (21-IY)/20 and (IY-1)/20; e.g. IY 11 weights
                ' each half.
                If Commons.IY < 21 And LandIrAreaEquipGR(k).HasValue Then
                    LANDIRAREAEQUIP(k) = (((21 - Commons.IY) * (slandirareaequip(k) * (1 + LandIrAreaEquipGR(k))) + (Commons.IY - 1) * (Prediction * LandIrAreaEquipResid(k))) / 20).GetValueOrDefault()
                    ' Water and food prices are expressed against 100; e.g. water price 120 with
                    ' elasticity -0.5 gives a factor of 0.9, while food prices enter with a fixed
                    ' 0.1 elasticity.
                    LANDIRAREAEQUIP(k) = LANDIRAREAEQUIP(k) * (1 + (Water.swatprice(k) - 100) / 100 * landirareaequipelas(k)) * (1 + (FPRI(k, 1) - 100) / 100 * 0.1)
                Else
                    LANDIRAREAEQUIP(k) = Prediction * LandIrAreaEquipResid(k)
                    LANDIRAREAEQUIP(k) = LANDIRAREAEQUIP(k) * (1 + (Water.swatprice(k) - 100) / 100 * landirareaequipelas(k)) * (1 + (FPRI(k, 1) - 100) / 100 * 0.1)
                End If
            End If
            ' Equipped area may drop at most 10% a year, and below saturation it may close at most
            ' a tenth of the remaining gap; it is then capped by LD(k,1)*1000 and by saturation.
            LANDIRAREAEQUIP(k) = Commons.AMAX(LANDIRAREAEQUIP(k), 0.9 * slandirareaequip(k))
            LANDIRAREAEQUIP(k) = LANDIRAREAEQUIP(k) * landirareaequipm(k)
            If slandirareaequip(k) < landirareasat(k) Then LANDIRAREAEQUIP(k) = Commons.Amin(LANDIRAREAEQUIP(k), Commons.Amin(slandirareaequip(k) + (landirareasat(k) - slandirareaequip(k)) / 10, landirareasat(k)))
            If LANDIRAREAEQUIP(k) > LD(k, 1) * 1000 Then LANDIRAREAEQUIP(k) = LD(k, 1) * 1000
            LANDIRAREAEQUIP(k) = Commons.Amin(landirareasat(k), LANDIRAREAEQUIP(k))
            Commons.sErrorSub = PrevsErrorSub & " " & sName & " Irrigation Costs"
            CalcInfraUnitCost(k, 10, 5, landircostupper, landircostlower, sGDPPCP(k), LANDIRCOST(k), True)
            LANDIRCOST(k) = LANDIRCOST(k) * landircostm(k)
            ' Slot 6 is irrigation; its unit cost is passed without the *1000 scaling used for
            ' roads.
            Call CalcInfraInvest(LANDIRAREAEQUIP(k), slandirareaequip(k), Deppcnt(6), LANDIRCOST(k), INFRAINVESTNEW(k, 6), INFRAINVESTMAINT(k, 6))
            INFRAINVESTNEWBF(k, 6) = INFRAINVESTNEW(k, 6)
            INFRAINVESTMAINTBF(k, 6) = INFRAINVESTMAINT(k, 6)

            '*************************************************************
            '*************************************************************
            'INFRATELE
            Commons.XYTABL("GDP/Capita (PPP) Versus Telephones per 1000 (2000)", Commons.Amin(40, GDPPCP(k)), Prediction, context)
            ' INFRATELEOLD is derived from a table prediction and floored at INFRATELEMin; nothing
            ' later in this routine reads it.
            INFRATELEOLD(k) = Commons.ConvergeOverTime(Prediction * TeleDensRI(k), Prediction, mfpconv(k))
            INFRATELEOLD(k) = INFRATELEOLD(k) / 10
            INFRATELEOLD(k) = Commons.AMAX(INFRATELEMin(k), INFRATELEOLD(k))
            ' The table is evaluated at this year's and last year's GDP per capita, capped at 70,
            ' to get the driver's growth; floors of 1 prevent division by zero, and negative
            ' growth is treated as zero.
            Commons.XYTABL("GDP/Capita (PPP) Versus Telephones per 100 (MOSTRECENT) Parabolic", Commons.Amin(70, GDPPCP(k)), Prediction, context)
            Commons.XYTABL("GDP/Capita (PPP) Versus Telephones per 100 (MOSTRECENT) Parabolic", Commons.Amin(70, sGDPPCP(k)), Prediction1, context)
            Prediction = Commons.AMAX(1, Prediction)
            Prediction1 = Commons.AMAX(1, Prediction1)
            teleGrowth = (Prediction - Prediction1) / Prediction1
            teleGrowth = Commons.AMAX(0, teleGrowth)
            ' A negative saturation value means none is set. Once mobile use exceeds 30,
            ' saturation is written as 2.5, so later years take the else branch with the
            ' infrateledtfp horizon.
            If TeleDensSaturation(k) < 0 Then
                If SICTMobil(k) > 30 Then
                    TeleDensSaturation(k) = 2.5F
                    teleTarget = TeleDensSaturation(k)
                    growthYears = infrateledtfp
                    teleWeight = 0.12F
                Else
                    teleTarget = Commons.AMAX(0, Prediction)
                    growthYears = 20
                    teleWeight = 0.1F
                End If
            Else
                teleTarget = TeleDensSaturation(k)
                growthYears = infrateledtfp
                teleWeight = 0.12F
            End If
            ' The target rate spreads the gap to the target evenly over growthYears, e.g. target
            ' 2.5 from 1.25 over 20 years gives 2^(1/20)-1 ≈ 0.035; the 0.5 floor on the base
            ' keeps the divisor non-zero.
            growthRatio = teleTarget / PreMultINFRATELE(k)
            teleTargetGR = growthRatio ^ (1 / growthYears) - 1
            teleMomentum = 0.8
            teleGrowthWeight = 1 - teleMomentum - teleWeight
            ' Growth is 0.8 of last year's rate plus the remaining weights on driver and target
            ' growth; with weight 0.12, rates 0.05, 0.03 and 0.02 give 0.04+0.0024+0.0024 =
            ' 0.0448.
            InfraTeleGR(k) = teleMomentum * InfraTeleGR(k) + teleGrowthWeight * teleGrowth + teleWeight * teleTargetGR
            INFRATELE(k) = ((1 + InfraTeleGR(k)) * PreMultINFRATELE(k)).GetValueOrDefault()
            ' The base is bounded to 0.5–100 before the multiplier, then the same carryover used
            ' for roads is added, capped at 100.
            PreMultINFRATELE(k) = Commons.Amin(100, Commons.AMAX(0.5, INFRATELE(k)))
            INFRATELE(k) = Commons.Amin(100, Commons.AMAX(0.5, INFRATELE(k) * infratelem(k)))
            teleCarryover = Commons.AMAX(0.0, SINFRATELE(k) - sPreBudINFRATELE(k))
            sPreBudINFRATELE(k) = INFRATELE(k)
            INFRATELE(k) = Commons.Amin(100.0, INFRATELE(k) + teleCarryover)
            CalcInfraUnitCost(k, 10, 5, infratelecostupper, infratelecostlower, sGDPPCP(k), INFRATELECOST(k), False)
            INFRATELECOST(k) = INFRATELECOST(k) * infratelecostm(k)
            ' Lines are counted from density and population; the previous count uses last year's
            ' density and total population, and slot 12 holds the telecom investment.
            teleNew = CDbl(INFRATELE(k)) * POP(k) * 10
            teleOld = SINFRATELE(k) * sPOPTotal(k) * 10.0
            Call CalcInfraInvest(teleNew, teleOld, Deppcnt(12), INFRATELECOST(k), INFRAINVESTNEW(k, 12), INFRAINVESTMAINT(k, 12))
            INFRAINVESTNEWBF(k, 12) = INFRAINVESTNEW(k, 12)
            INFRAINVESTMAINTBF(k, 12) = INFRAINVESTMAINT(k, 12)
            INFRANET(k) = NUMNWP(k) / Commons.AMAX(0.001, POP(k)) * 100 * infranetm(k)

            '*************************************************************
            '*************************************************************
            'INFRAELECACC urban
            logitValue = Commons.AMAX(1.0, 100 / (1 + Math.Exp(-(1.14416457907482 - 4.85840701059291 * Economy.SINCOMELT1CS(k) / sPOPTotal(k) + 0.837209311546776 * GOVEFFECT(k)))))
            ' Shifts are phased out with a horizon of 500 when positive and 50 otherwise.
            If INFRAELECACCShift(k, 1) > 0 Then
                elecAccShift = Commons.ConvergeOverTime(INFRAELECACCShift(k, 1), 0.0F, 500)
            Else
                elecAccShift = Commons.ConvergeOverTime(INFRAELECACCShift(k, 1), 0.0F, 50)
            End If
            elecAccYear0 = 15.8
            If infraelecaccsetar(k) <> 0 And infraelecacctrgtyr(k) = 0 Then
                elecAccTargetShift = Commons.StdErrorAdditiveShift(elecAccYear0, logitValue, elecAccShift, INFRAELECACCShift(k, 1), infraelecaccsetar(k), Commons.FirstYear + infraelecaccseyrtar(k), CShort(Commons.FirstYear + Commons.IY) - 1, Commons.FirstYear, 100)
            Else
                elecAccTargetShift = 0
            End If
            INFRAELECACC(k, 1) = Commons.AMAX(0.0001F, logitValue + elecAccShift + elecAccTargetShift)
            sINFRAELECACCBF(k, 1) = infraelecaccbf(k, 1)
            infraelecaccbf(k, 1) = Commons.AMAX(1.0, Commons.Amin(100.0, logitValue + elecAccShift))
            ' Without a set target and once access exceeds 1%, the yearly change is limited to 3
            ' points, e.g. last year 50 allows 47–53.
            If PreMULTINFRAELECACC(k, 1) > 1 And infraelecaccsetar(k) = 0 Then INFRAELECACC(k, 1) = Commons.Amin(PreMULTINFRAELECACC(k, 1) + 3, Commons.AMAX(PreMULTINFRAELECACC(k, 1) - 3, INFRAELECACC(k, 1)))
            PreMULTINFRAELECACC(k, 1) = INFRAELECACC(k, 1)
            ' A target year lifts access to a linear path from the initial value to
            ' infraelecacctrgtval, never lowering it.
            If infraelecacctrgtyr(k) > 0 And infraelecaccsetar(k) = 0 Then
                Dim urbanAccTarget As Single = Commons.Amin(100, iINFRAElecACC(k, 1) + Commons.Amin(infraelecacctrgtyr(k), Commons.IY - 1) * (infraelecacctrgtval(k) - iINFRAElecACC(k, 1)) / infraelecacctrgtyr(k))
                INFRAELECACC(k, 1) = Commons.AMAX(INFRAELECACC(k, 1), urbanAccTarget)
            End If
            ' The total-access multiplier (index 3) overrides the urban one whenever it is not 1.
            INFRAELECACC(k, 1) = INFRAELECACC(k, 1) * If(infraelecaccm(k, 3) <> 1, infraelecaccm(k, 3), infraelecaccm(k, 1))
            INFRAELECACC(k, 1) = Commons.AMAX(1, Commons.Amin(100, INFRAELECACC(k, 1)))
            INFRAELECACCDEM(k, 1) = INFRAELECACC(k, 1)
            ' The demand value is saved before the no-decrease floor, which applies only when both
            ' multipliers are at least 1 and the set target is non-negative.
            If infraelecaccm(k, 3) >= 1 And infraelecaccm(k, 1) >= 1 And infraelecaccsetar(k) >= 0 Then INFRAELECACC(k, 1) = Commons.AMAX(sINFRAELECACC(k, 1), INFRAELECACC(k, 1))

            'INFRAELECACC rural
            logitValue = Commons.AMAX(1.0, 100 / (1 + Math.Exp(-(-0.499710126002115 - 6.92532112045222 * Economy.SINCOMELT1CS(k) / sPOPTotal(k) + 0.958215164433785 * GOVEFFECT(k)))))
            If INFRAELECACCShift(k, 2) > 0 Then
                elecAccShift = Commons.ConvergeOverTime(INFRAELECACCShift(k, 2), 0.0F, 500)
            Else
                elecAccShift = Commons.ConvergeOverTime(INFRAELECACCShift(k, 2), 0.0F, 50)
            End If
            elecAccYear0 = 17.8
            If infraelecaccsetar(k) <> 0 And infraelecacctrgtyr(k) = 0 Then
                elecAccTargetShift = Commons.StdErrorAdditiveShift(elecAccYear0, logitValue, elecAccShift, INFRAELECACCShift(k, 2), infraelecaccsetar(k), Commons.FirstYear + infraelecaccseyrtar(k), CShort(Commons.FirstYear + Commons.IY) - 1, Commons.FirstYear, 100)
            Else
                elecAccTargetShift = 0
            End If
            sINFRAELECACCBF(k, 2) = infraelecaccbf(k, 2)
            infraelecaccbf(k, 2) = Commons.AMAX(1.0, Commons.Amin(100.0, logitValue + elecAccShift))
            INFRAELECACC(k, 2) = Commons.AMAX(0.0001F, logitValue + elecAccShift + elecAccTargetShift)
            If PreMULTINFRAELECACC(k, 2) > 1 And infraelecaccsetar(k) = 0 Then INFRAELECACC(k, 2) = Commons.Amin(PreMULTINFRAELECACC(k, 2) + 3, Commons.AMAX(PreMULTINFRAELECACC(k, 2) - 3, INFRAELECACC(k, 2)))
            PreMULTINFRAELECACC(k, 2) = INFRAELECACC(k, 2)
            If infraelecacctrgtyr(k) > 0 And infraelecaccsetar(k) = 0 Then
                Dim ruralAccTarget As Single = Commons.Amin(100, iINFRAElecACC(k, 2) + Commons.Amin(infraelecacctrgtyr(k), Commons.IY - 1) * (infraelecacctrgtval(k) - iINFRAElecACC(k, 2)) / infraelecacctrgtyr(k))
                INFRAELECACC(k, 2) = Commons.AMAX(ruralAccTarget, INFRAELECACC(k, 2))
            End If
            INFRAELECACC(k, 2) = INFRAELECACC(k, 2) * If(infraelecaccm(k, 3) <> 1, infraelecaccm(k, 3), infraelecaccm(k, 2))
            INFRAELECACC(k, 2) = Commons.AMAX(1, Commons.Amin(100, INFRAELECACC(k, 2)))
            INFRAELECACCDEM(k, 2) = INFRAELECACC(k, 2)
            If infraelecaccm(k, 3) >= 1 And infraelecaccm(k, 2) >= 1 And infraelecaccsetar(k) >= 0 Then INFRAELECACC(k, 2) = Commons.AMAX(sINFRAELECACC(k, 2), INFRAELECACC(k, 2))

            'INFRAELECACC total
            INFRAELECACC(k, 3) = (SPOPURBAN(k) * INFRAELECACC(k, 1) + (sPOPTotal(k) - SPOPURBAN(k)) * INFRAELECACC(k, 2)) / sPOPTotal(k)
            INFRAELECACCDEM(k, 3) = (SPOPURBAN(k) * INFRAELECACCDEM(k, 1) + (sPOPTotal(k) - SPOPURBAN(k)) * INFRAELECACCDEM(k, 2)) / sPOPTotal(k)
            sINFRAELECACCBF(k, 3) = infraelecaccbf(k, 3)
            infraelecaccbf(k, 3) = (SPOPURBAN(k) * infraelecaccbf(k, 1) + (sPOPTotal(k) - SPOPURBAN(k)) * infraelecaccbf(k, 2)) / sPOPTotal(k)

            CalcInfraUnitCost(k, 10, 5, infraelecaccruralcostupper, infraelecaccruralcostlower, sGDPPCP(k), INFRAELECACCRURALCOST(k), True)
            INFRAELECACCRURALCOST(k) = INFRAELECACCRURALCOST(k) * infraelecaccruralcostm(k)
            ' Connected households are access times population over household size; the previous
            ' count uses last year's population split and household size, and slots 4 and 5 hold
            ' rural and urban access investment.
            ruralHHNew = CDbl(INFRAELECACC(k, 2)) * ((sPOPTotal(k) - SPOPURBAN(k)) * 10 / HHSIZE(k))
            ruralHHOld = CDbl(sINFRAELECACC(k, 2)) * (sPopTotal1(k) - sPopUrban1(k)) * 10 / sHHSIZE(k)
            Call CalcInfraInvest(ruralHHNew, ruralHHOld, Deppcnt(4), INFRAELECACCRURALCOST(k), INFRAINVESTNEW(k, 4), INFRAINVESTMAINT(k, 4))
            CalcInfraUnitCost(k, 10, 5, infraelecaccurbancostupper, infraelecaccurbancostlower, sGDPPCP(k), INFRAELECACCURBANCOST(k), True)
            INFRAELECACCURBANCOST(k) = INFRAELECACCURBANCOST(k) * infraelecaccurbancostm(k)
            urbanHHNew = CDbl(INFRAELECACC(k, 1)) * (SPOPURBAN(k) * 10 / HHSIZE(k))
            urbanHHOld = CDbl(sINFRAELECACC(k, 1)) * sPopUrban1(k) * 10 / sHHSIZE(k)
            Call CalcInfraInvest(urbanHHNew, urbanHHOld, Deppcnt(5), INFRAELECACCURBANCOST(k), INFRAINVESTNEW(k, 5), INFRAINVESTMAINT(k, 5))
            INFRAINVESTNEWBF(k, 5) = INFRAINVESTNEW(k, 5)
            INFRAINVESTMAINTBF(k, 5) = INFRAINVESTMAINT(k, 5)
            INFRAINVESTNEWBF(k, 4) = INFRAINVESTNEW(k, 4)
            INFRAINVESTMAINTBF(k, 4) = INFRAINVESTMAINT(k, 4)
            ' With an access target, base-forecast investment is recomputed from the untargeted
            ' base access against the same previous connections.
            If infraelecacctrgtyr(k) > 0 Or infraelecaccsetar(k) > 0 Then
                urbanHHNew = CDbl(infraelecaccbf(k, 1)) * (SPOPURBAN(k) * 10 / HHSIZE(k))
                urbanHHOld = CDbl(sINFRAELECACC(k, 1)) * sPopUrban1(k) * 10 / sHHSIZE(k)
                Call CalcInfraInvest(urbanHHNew, urbanHHOld, Deppcnt(5), INFRAELECACCURBANCOST(k), INFRAINVESTNEWBF(k, 5), INFRAINVESTMAINTBF(k, 5))
                ruralHHNew = CDbl(infraelecaccbf(k, 2)) * ((sPOPTotal(k) - SPOPURBAN(k)) * 10 / HHSIZE(k))
                ruralHHOld = CDbl(sINFRAELECACC(k, 2)) * (sPopTotal1(k) - sPopUrban1(k)) * 10 / sHHSIZE(k)
                Call CalcInfraInvest(ruralHHNew, ruralHHOld, Deppcnt(4), INFRAELECACCRURALCOST(k), INFRAINVESTNEWBF(k, 4), INFRAINVESTMAINTBF(k, 4))
            End If

            '*************************************************************
            '*************************************************************
            'ENELECSHRENDEM, INFRAELEC
            Prediction = Commons.AMAX(0.0001F, Math.Exp(-0.021399 + 0.2753483 * Math.Log(GDPPCP(k)) + 0.4923844 * Math.Log(INFRAELECACC(k, 3)) - 0.077159 * Math.Log(iFossilshare(k)) + 0.1227198 * Math.Log(iNonFossilshare(k))))
            Prediction1 = Commons.AMAX(0.0001F, Math.Exp(-0.021399 + 0.2753483 * Math.Log(sGDPPCP(k)) + 0.4923844 * Math.Log(sDesiredINFRAELECACCTotal(k)) - 0.077159 * Math.Log(iFossilshare(k)) + 0.1227198 * Math.Log(iNonFossilshare(k))))
            ' Updated only after Prediction1 has used the previous value, so the order of these
            ' lines matters.
            sDesiredINFRAELECACCTotal(k) = INFRAELECACC(k, 3)
            EnElecShrEnDemGR(k) = CalcExtrapolativeGR(EnElecShrEnDemGR(k), iextmafuncenelecshr(k), extmaposnenelecshr, PreMultEnElecShrEnDem(k), Prediction, Prediction1, iextmaposnconvtimeenelecshr(k), True, False, True)
            ENELECSHRENDEM(k) = (PreMultEnElecShrEnDem(k) * (1 + EnElecShrEnDemGR(k))).GetValueOrDefault()
            ' The base is bounded to 0.001–100 before the multiplier so the multiplier does not
            ' compound into next year.
            PreMultEnElecShrEnDem(k) = Commons.AMAX(0.001, Commons.Amin(100, ENELECSHRENDEM(k)))
            ENELECSHRENDEM(k) = ENELECSHRENDEM(k) * enelecshrendemm(k)
            ENELECSHRENDEM(k) = Commons.AMAX(0.001, Commons.Amin(100, ENELECSHRENDEM(k)))
            enDemFactor = Commons.ConvergeOverTime(EnDemDFRI(k), 1, enconv)
            ENDEMSH(k) = ENDEM(k) * enDemFactor
            ' Per-capita electricity use is the share times energy demand times the converging
            ' energy-demand factor, scaled by 17000 and divided by population, with a tiny floor
            ' against zero.
            infraElecCalc = ENELECSHRENDEM(k) * ENDEM(k) * enDemFactor * 17000 / Commons.AMAX(0.000001, POP(k))
            INFRAELEC(k) = Commons.ConvergeOverTime(infraElecCalc * InfraElecRI(k), infraElecCalc, 40)
            ' When an exogenous model id is set, INFRAELEC for the current year may be replaced
            ' with an exogenous forecast.
            If ifsexomodelid > 0 Then
                Commons.ReplaceVarWithExogenousForecastxReg("INFRAELEC", "", "", CStr(CShort(Commons.FirstYear + Commons.IY) - 1), k, context, False, 0, -5)
            End If

            '*************************************************************
            '*************************************************************
            'INFRAELECTRANLOSS
            If Not InfraElecTranLossGR(k).HasValue Then
                logitValue = CSng(Math.Exp(3.1253418 - 0.124777 * GOVREGQUAL(k) - 0.025779 * GDPPCP(k)))
                logitValue = Commons.Amin(90.0, Commons.AMAX(3.0, logitValue))
                If INFRAELECTRANLOSSShift(k) > 0 Then
                    INFRAELECTRANLOSS(k) = logitValue + Commons.ConvergeOverTime(INFRAELECTRANLOSSShift(k), 0.0F, 50)
                Else
                    INFRAELECTRANLOSS(k) = logitValue + Commons.ConvergeOverTime(INFRAELECTRANLOSSShift(k), 0.0F, 500)
                End If
                InfraElecTranLossGR(k) = INFRAELECTRANLOSS(k) / PreMultINFRAELECTRANLOSS(k) - 1
            Else
                ' The extrapolative branch compares the formula at current and last-year drivers.
                Prediction = Commons.Amin(90.0, Commons.AMAX(3.0, Math.Exp(3.1253418 - 0.124777 * GOVREGQUAL(k) - 0.025779 * GDPPCP(k))))
                Prediction1 = Commons.Amin(90.0, Commons.AMAX(3.0, Math.Exp(3.1253418 - 0.124777 * SocioPol.SGOVREGQUAL(k) - 0.025779 * sGDPPCP(k))))
                InfraElecTranLossGR(k) = CalcExtrapolativeGR(InfraElecTranLossGR(k), extmafuncelectran, extmaposnelectran, PreMultINFRAELECTRANLOSS(k), Prediction, Prediction1, extmaposnconvtimeelectran, True, True, False)
            End If
            ' Both branches end by applying the rate to last year's base, bounding it to 3–90 and
            ' storing it before the multiplier.
            INFRAELECTRANLOSS(k) = (PreMultINFRAELECTRANLOSS(k) * (1 + InfraElecTranLossGR(k))).GetValueOrDefault()
            PreMultINFRAELECTRANLOSS(k) = Commons.AMAX(3, Commons.Amin(90, INFRAELECTRANLOSS(k)))
            INFRAELECTRANLOSS(k) = INFRAELECTRANLOSS(k) * infraelectranlossm(k)
            INFRAELECTRANLOSS(k) = Commons.AMAX(3, Commons.Amin(90, INFRAELECTRANLOSS(k)))

            '*************************************************************
            '*************************************************************
            'INFRAELECPROD, INFRAELECGENCAP
            INFRAELECADJFACT(k) = Commons.ConvergeOverTime1(iInfraelecadjfact(k).GetValueOrDefault(), 0.55F, 50)
            ' Gross production is last year's per-capita capacity times last year's population,
            ' scaled by 8766 and an adjustment factor that ConvergeOverTime1 draws toward 0.55
            ' over 50.
            INFRAELECPROD(k) = sINFRAELECGENCAP(k) * sPOPTotal(k) * 8766 * INFRAELECADJFACT(k)
            INFRAELECCONSPRODRATIO(k) = INFRAELEC(k) * POP(k) / (Commons.AMAX(0.0001, INFRAELECPROD(k)) * Commons.AMAX(0.001, 1 - INFRAELECTRANLOSS(k) / 100))
            genCapGap = 0
            ' When consumption per net production exceeds its initial ratio, the capacity needed
            ' to restore the initial production-to-consumption proportion is computed, and the
            ' shortfall becomes genCapGap.
            If INFRAELECCONSPRODRATIO(k) > iINFRAELECCONSPRODRATIO(k) Then
                Dim elecCons As Single = INFRAELEC(k) * POP(k)
                Dim elecProdNeeded As Single = elecCons * iINFRAELECPROD4RATIO(k) / Commons.AMAX(0.000001, iINFRAELECCON4RATIO(k))
                Dim elecProdGross As Single = elecProdNeeded / Commons.AMAX(0.001, 1 - INFRAELECTRANLOSS(k) / 100)
                Dim genCapNeeded As Single = elecProdGross / 8766 / Commons.AMAX(0.00001, POP(k)) / Commons.AMAX(0.001, INFRAELECADJFACT(k))
                genCapGap = genCapNeeded - sINFRAELECGENCAP(k)
            Else
                genCapGap = 0
            End If
            genCapGR = 0
            Prediction = sINFRAELECGENCAP(k) + genCapGap
            If Prediction > sINFRAELECGENCAP(k) Then
                growthRatio = Prediction / sINFRAELECGENCAP(k)
                growthYears = 1
                ' With one growth year, the rate is simply the capacity ratio minus 1, capped at
                ' 10%; e.g. needing 1.3 times last year's capacity gives 0.3, which becomes 0.1.
                genCapGR = Commons.Amin(0.1, CSng(growthRatio ^ (1 / growthYears) - 1))
            Else
                genCapGR = 0
            End If
            ' The new rate is 0.8 of last year's pre-multiplier rate plus 0.2 of the needed rate,
            ' applied to last year's total capacity and then divided by population.
            InfraElecGenCapGR(k) = 0.8 * INFRAELECGENCAPRUnConstrained(k) + 0.2 * genCapGR
            genCapTot = sInfraElecGenCapTot(k) * (1 + InfraElecGenCapGR(k))
            INFRAELECGENCAP(k) = (genCapTot / POP(k)).GetValueOrDefault()
            INFRAELECGENCAP(k) = Commons.AMAX(0.0001, Commons.Amin(50, INFRAELECGENCAP(k)))
            ' The rate stored for momentum is recomputed after the 0.0001–50 bounds but before the
            ' multiplier.
            INFRAELECGENCAPRUnConstrained(k) = (INFRAELECGENCAP(k) * POP(k) - sInfraElecGenCapTot(k)) / sInfraElecGenCapTot(k)
            INFRAELECGENCAP(k) = INFRAELECGENCAP(k) * infraelecgencapm(k)
            ' A multiplier of at least 1 cannot reduce total capacity below last year's total.
            If infraelecgencapm(k) >= 1 Then
                genCapTot = Commons.AMAX(INFRAELECGENCAP(k) * POP(k), sInfraElecGenCapTot(k))
                INFRAELECGENCAP(k) = genCapTot / Commons.AMAX(0.00001, POP(k))
            End If

            'Base forecast of electricity share, consumption and generating capacity
            predictionBF = Math.Exp(-0.021399 + 0.2753483 * Math.Log(GDPPCP(k)) + 0.4923844 * Math.Log(infraelecaccbf(k, 3)) - 0.077159 * Math.Log(iFossilshare(k)) + 0.1227198 * Math.Log(iNonFossilshare(k)))
            elecSharePrevBF = Math.Exp(-0.021399 + 0.2753483 * Math.Log(sGDPPCP(k)) + 0.4923844 * Math.Log(sDesiredINFRAELECACCTotalBF(k)) - 0.077159 * Math.Log(iFossilshare(k)) + 0.1227198 * Math.Log(iNonFossilshare(k)))
            sDesiredINFRAELECACCTotalBF(k) = infraelecaccbf(k, 3)
            EnElecShrEnDemGRBF(k) = CalcExtrapolativeGR(EnElecShrEnDemGRBF(k), iextmafuncenelecshr(k), extmaposnenelecshr, EnElecShrEnDemBF(k), predictionBF, elecSharePrevBF, iextmaposnconvtimeenelecshr(k), True, False, True)
            EnElecShrEnDemBF(k) = Commons.AMAX(0.001, Commons.Amin(100, EnElecShrEnDemBF(k) * (1 + EnElecShrEnDemGRBF(k))))
            infraElecBFBase = EnElecShrEnDemBF(k) * ENDEM(k) * enDemFactor * 17000 / Commons.AMAX(0.000001, POP(k))
            infraElecBFCalc = Commons.ConvergeOverTime(infraElecBFBase * InfraElecRI(k), infraElecBFBase, 40)
            elecProdBF = sINFRAELECGENCAP(k) * sPOPTotal(k) * 8766 * INFRAELECADJFACT(k)
            consProdRatioBF = infraElecBFCalc * POP(k) / (Commons.AMAX(0.0001, elecProdBF) * Commons.AMAX(0.001, 1 - INFRAELECTRANLOSS(k) / 100))
            If consProdRatioBF > iINFRAELECCONSPRODRATIO(k) Then
                Dim elecCons As Single = infraElecBFCalc * POP(k)
                Dim elecProdNeeded As Single = elecCons * iINFRAELECPROD4RATIO(k) / Commons.AMAX(0.000001, iINFRAELECCON4RATIO(k))
                Dim elecProdGross As Single = elecProdNeeded / Commons.AMAX(0.001, 1 - INFRAELECTRANLOSS(k) / 100)
                Dim genCapNeeded As Single = elecProdGross / 8766 / Commons.AMAX(0.00001, POP(k)) / Commons.AMAX(0.001, INFRAELECADJFACT(k))
                genCapGap = genCapNeeded - sINFRAELECGENCAP(k)
            Else
                genCapGap = 0
            End If
            Prediction = sINFRAELECGENCAP(k) + genCapGap
            If Prediction > sINFRAELECGENCAP(k) Then
                growthRatio = Prediction / sINFRAELECGENCAP(k)
                growthYears = 1
                genCapGR = Commons.Amin(0.1, CSng(growthRatio ^ (1 / growthYears) - 1))
            Else
                genCapGR = 0
            End If
            ' The base-forecast momentum uses its own previous rate, and the total is stored for
            ' the next year.
            InfraElecGenCapGRBF(k) = 0.8 * InfraElecGenCapGRBF(k) + 0.2 * genCapGR
            genCapTotBF = sInfraElecGenCapTot(k) * (1 + InfraElecGenCapGRBF(k))
            sInfraElecGenCapBF(k) = InfraElecGenCapBF(k)
            InfraElecGenCapBF(k) = Commons.AMAX(0.0001F, Commons.Amin(50, genCapTotBF / POP(k))).GetValueOrDefault()
            InfraElecGenCapGRBF(k) = (InfraElecGenCapBF(k) * POP(k) - sInfraElecGenCapTot(k)) / sInfraElecGenCapTot(k)
            sInfraElecGenCapTotBF(k) = InfraElecGenCapBF(k) * POP(k)

            CalcInfraUnitCost(k, 13, 3, infraelecgencostupper, infraelecgencostlower, sGDPPCP(k), INFRAELECGENCOST(k), True)
            INFRAELECGENCOST(k) = INFRAELECGENCOST(k) * infraelecgencostm(k)
            genCapNew = CDbl(INFRAELECGENCAP(k)) * POP(k) * 1000
            genCapOld = CDbl(sINFRAELECGENCAP(k)) * sPOPTotal(k) * 1000
            ' Slot 3 is generating capacity; with an access target, base-forecast investment uses
            ' base-forecast capacity against the same previous stock.
            Call CalcInfraInvest(genCapNew, genCapOld, Deppcnt(3), INFRAELECGENCOST(k), INFRAINVESTNEW(k, 3), INFRAINVESTMAINT(k, 3))
            INFRAINVESTNEWBF(k, 3) = INFRAINVESTNEW(k, 3)
            INFRAINVESTMAINTBF(k, 3) = INFRAINVESTMAINT(k, 3)
            If infraelecacctrgtyr(k) > 0 Or infraelecaccsetar(k) > 0 Then
                genCapNew = CDbl(InfraElecGenCapBF(k)) * POP(k) * 1000
                genCapOld = CDbl(sINFRAELECGENCAP(k)) * sPOPTotal(k) * 1000
                Call CalcInfraInvest(genCapNew, genCapOld, Deppcnt(3), INFRAELECGENCOST(k), INFRAINVESTNEWBF(k, 3), INFRAINVESTMAINTBF(k, 3))
            End If

            '*************************************************************
            '*************************************************************
            'Computers
            Commons.sErrorSub = PrevsErrorSub & " " & sName & " Computers"
            ' Computer ownership is advanced from a GDP-per-capita table plus a shift phased out
            ' with horizon 50 when negative and 200 otherwise.
            TbName = "GDP/Capita (PPP 2011) Versus Computer Owning Households(MOSTRECENT) Log"
            Commons.XYTABL(TbName, GDPPCP(k), tableValue, context)
            logitValue = tableValue
            If ICTComputerShift(k) < 0 Then
                ICTCOMPUTERS(k) = logitValue + Commons.ConvergeOverTime(ICTComputerShift(k), 0.0F, 50)
            Else
                ICTCOMPUTERS(k) = logitValue + Commons.ConvergeOverTime(ICTComputerShift(k), 0.0F, 200)
            End If
            ' ictGap is how far the table-driven level moved since last year; SComputers(k,1)
            ' stores that level and SComputers(k,2) last year's final share.
            ictGap = ICTCOMPUTERS(k) - SComputers(k, 1)
            ' The diffusion rate rises linearly from the low rate at 0 to the high rate at the
            ' inflection, then falls back to the low rate at 100; e.g. low 1, high 3, inflection
            ' 40 gives 2 at both 20 and 70.
            If SComputers(k, 2) < ictcomputerstecinflection Then
                ictTechRate = (ictcomputerstechighrt - ictcomputersteclowrt) * SComputers(k, 2) / ictcomputerstecinflection + ictcomputersteclowrt
            Else
                ictTechRate = (ictcomputersteclowrt - ictcomputerstechighrt) * (SComputers(k, 2) - ictcomputerstecinflection) / (100 - ictcomputerstecinflection) + ictcomputerstechighrt
            End If
            SComputers(k, 1) = ICTCOMPUTERS(k)
            ' The yearly gain is capped at a quarter of the remaining headroom, e.g. from 60 at
            ' most 10; the share never falls below last year's before the multiplier, and is
            ' capped at 100.
            ICTCOMPUTERS(k) = SComputers(k, 2) + Commons.Amin(ictTechRate + ictGap, (100 - SComputers(k, 2)) / 4)
            ICTCOMPUTERS(k) = Commons.Amin(Commons.AMAX(ICTCOMPUTERS(k), SComputers(k, 2)) * ictcomputersm(k), 100)
            SComputers(k, 2) = ICTCOMPUTERS(k)

            '*************************************************************
            'Internet connected households
            Commons.sErrorSub = PrevsErrorSub & " " & sName & " Internet HH"
            TbName = "GDP/Capita (PPP 2011) Versus Internet Connected Households(MOSTRECENT) Log"
            Commons.XYTABL(TbName, GDPPCP(k), tableValue, context)
            logitValue = tableValue
            ' Internet households follow the computer method with the same diffusion parameters,
            ' using SICTIntNetHH slots 1 and 2 for the previous table level and the previous final
            ' share.
            If ICTIntNetHHShift(k) < 0 Then
                ICTINTNETHH(k) = logitValue + Commons.ConvergeOverTime(ICTIntNetHHShift(k), 0.0F, 50)
            Else
                ICTINTNETHH(k) = logitValue + Commons.ConvergeOverTime(ICTIntNetHHShift(k), 0.0F, 200)
            End If
            ictGap = ICTINTNETHH(k) - SICTIntNetHH(k, 1)
            If SICTIntNetHH(k, 2) < ictcomputerstecinflection Then
                ictTechRate = (ictcomputerstechighrt - ictcomputersteclowrt) * SICTIntNetHH(k, 2) / ictcomputerstecinflection + ictcomputersteclowrt
            Else
                ictTechRate = (ictcomputersteclowrt - ictcomputerstechighrt) * (SICTIntNetHH(k, 2) - ictcomputerstecinflection) / (100 - ictcomputerstecinflection) + ictcomputerstechighrt
            End If
            SICTIntNetHH(k, 1) = ICTINTNETHH(k)
            ICTINTNETHH(k) = SICTIntNetHH(k, 2) + Commons.Amin(ictTechRate + ictGap, (100 - SICTIntNetHH(k, 2)) / 4)
            ICTINTNETHH(k) = Commons.Amin(Commons.AMAX(ICTINTNETHH(k), SICTIntNetHH(k, 2)) * ictintnethhm(k), 100)
            SICTIntNetHH(k, 2) = ICTINTNETHH(k)
        Next k
        ' Restores the caller's error label, which the loop has overwritten with region and
        ' section text.
        Commons.sErrorSub = PrevsErrorSub                                   'Put sub err back
    End Sub

End Module
