' Sets up the infrastructure model's first year, then calls SubAllYearsForIFsInfra as its final
' step. It re-dimensions every per-region working array to NR, loads growth rates for the current
' mode, and builds a land-area-weighted precipitation value for each region. It copies base values
' such as INFRAROAD, INFRATELE and INFRAELECACC into several parallel arrays that later code
' advances separately. For each region it then sets shifts: the gap, as a difference or a ratio,
' between observed data and a fitted function of income, governance and population. The base
' arrays must already hold data when this runs, because the ReDim here clears only the working
' arrays.
Option Strict Off

Imports IFs.Data

Partial Public Module Infrastructure

    Public Sub IFsInfra1FirstYear(context As IForecastContext)

        ' ReDim without Preserve resets every listed array to default values, so each array below
        ' starts empty until this routine or a loader fills it.
        ReDim PreMULTINFRAELECACC(NR, 3)
        ReDim PreMultLANDIRAREAEQUIP(NR), PreMultINFRAROAD(NR), PreMultINFRAROADPAVEDPCNT(NR), PreMultINFRATELE(NR), PreMultEnElecShrEnDem(NR), PreMultINFRAELECTRANLOSS(NR)
        ReDim INFRAROADRUnConstrained(NR), INFRAELECGENCAPRUnConstrained(NR), EnDemDFRI(NR)
        ReDim sINFRAROADRAI(NR), sINFRAROADDEM(NR), sDesiredINFRAELECACCTotal(NR), sINFRAELECGENCAP(NR), sInfraElecGenCapTot(NR), sinfraroadpavedpcnt(NR), SICTMobil(NR), SICTBroad(NR), SICTBroadMobil(Nr)

        ReDim SMobil(NR, 3), SBroad(NR, 3), SBroadMobil(NR, 3)
        ReDim sPreBudINFRAROAD(NR), sPreBudINFRATELE(NR), sPreBudINFRAELECGENCAP(NR), slandirareaequip(NR)
        ReDim SINFRAELEC(NR), SINFRANET(NR), SINFRATELEOLD(NR), SINFRAROAD(NR), sENSOLFUEL(NR), SComputers(NR, 2)
        ReDim SocioPol.SGOVREGQUAL(NR), sHHSIZE(NR)

        ReDim trgtINFRAROADRAI(NR), iINFRAROADRAI(NR), iICTMOBIL(NR), iICTBroad(NR), iICTBROADMOBIL(NR)
        ReDim iINFRAElecACC(NR, NLocation), iINFRATELE(NR), iLandIrCost(NR), iInfraelecadjfact(NR), iINFRAELECCONSPRODRATIO(NR), iINFRAELECCON4RATIO(NR), iINFRAELECPROD4RATIO(NR), iFossilshare(NR), iNonFossilshare(NR)
        ReDim ENSOLFUELI(NR)

        ReDim INFRAROADRAIShift(NR), INFRAELECGenCapShift(NR), INFRAELECTRANLOSSShift(NR), INFRARoadPavedPcntShift(NR), INFRAELECACCShift(NR, NLocation), ICTComputerShift(NR), ICTIntNetHHShift(NR), SICTIntNetHH(NR, 2)
        ReDim MOBILshift(NR), BROADshift(NR), BroadMOBILshift(NR), ICTIndexShift(NR), SPENDshift(NR), ENSOLFUELShift(NR), TeleDensSaturation(NR)
        ReDim InfraTeleGR(NR), InfraTeleGRMax(NR), RoadDensShift(NR), RoadDensRI(NR), TeleDensRI(NR), InfraElecRI(NR), InfraNetRI(NR), InfraElecRI(NR), InfraElecTranLossGR(NR), ICTMobilGR(NR), ICTBroadGR(Nr), ICTBroadMobilGR(NR), sInfraRoadPavedPcntR(NR), InfraRoadGR(NR), InfraRoadPavedPcntGR(NR), InfraElecGenCapGR(NR), LandIrAreaEquipGR(NR)
        ReDim SINFRATELE(NR), SSINFRATELE(NR), INFRATELEMin(NR)
        ReDim sgdpp(NR), sLANDAREA(NR), sGDPPCP(NR), sInfraBudImpact(NR), sInfraBudImpact_WatSanNew(NR), ExtraFundTotal(NR), TotalDemandFromCandidates(NR), ExtraFundUsed(NR), ExtraFundAllocated(NR, NInfraType)
        ReDim InfraElecGR(NR), EnElecShrEnDemGR(NR), sENELECSHRENDEM(NR), sINFRAELECACC(NR, 3), ssINFRAELECACC(NR, 3), SEnDem(NR), sGDSInfraInvest(NR), GDSInfraBox(NR), iextmaposnconvtimeenelecshr(NR), iextmafuncenelecshr(NR)
        ReDim InfraRoadBF(NR), InfraRoadPavedPcntBF(NR), INFRAROADRAIBF(NR), sINFRAROADBF(NR), sInfraRoadPavedPcntBF(NR), sInfraRoadRAIBF(NR), sInfraRoadPavedPcntRBF(NR), InfraElecGenCapBF(NR)
        ReDim infraelecaccbf(NR, NLocation), sInfraElecGenCapBF(NR), sINFRAELECACCBF(NR, NLocation), InfraElecGenCapGRBF(NR), sInfraElecGenCapTotBF(NR), ICTMobilBF(NR), ICTBroadBF(NR), ICTBroadMobilBF(NR), sICTMobilBF(NR), sICTBroadBF(NR), sICTBroadMobilBF(NR), ICTMobilGRBF(NR), ICTBroadGRBF(NR), ICTBroadMobilGRBF(NR)
        ReDim sMobilBF(NR, 2), sBroadBF(NR, 2), SBroadMobilBF(NR, 2), sINFRAROADBF(NR), sInfraRoadPavedPcntBF(NR), sInfraRoadRAIBF(NR), sDesiredINFRAELECACCTotalBF(NR), EnElecShrEnDemGRBF(NR), EnElecShrEnDemBF(NR), sENDEMSH(NR), INFRAINVESTNEWBF(NR, NInfraType), INFRAINVESTMAINTBF(NR, NInfraType), iInfraInvestNewPubShr(NR, 3)
        ReDim InfraRoadGRShift(NR), LandIrAreaEquipResid(NR), ENVPREC(NR), sInfraBudImpactByType(NR, NInfraType)

        'INITIAL SECTION
        'Read Growth rates
        If context.HistoricMode Then
            Call LoadGrowthRatesOneDim("INFRAROADGR", InfraRoadGR, context)
            Call LoadGrowthRatesOneDim("INFRAROADPAVEDPCNTGR", InfraRoadPavedPcntGR, context)
        Else
            Call LoadGrowthRatesOneDim("ICTMOBILGR", ICTMobilGR, context)
            Call LoadGrowthRatesOneDim("ICTBroadGR", ICTBroadGR, context)
            Call LoadGrowthRatesOneDim("ICTBroadmobilGR", ICTBroadMobilGR, context)
            Call LoadGrowthRatesOneDim("INFRAROADGR", InfraRoadGR, context)
            Call LoadGrowthRatesOneDim("INFRAROADPAVEDPCNTGR", InfraRoadPavedPcntGR, context)
            Call LoadGrowthRatesOneDim("INFRAELECGENCAPGR", InfraElecGenCapGR, context)
            Call LoadGrowthRatesOneDim("INFRAELECGR", InfraElecGR, context)
            Call LoadGrowthRatesOneDim("INFRATELEGR", InfraTeleGR, context)
            Call LoadGrowthRatesOneDim("LANDIRAREAEQUIPGR", LandIrAreaEquipGR, context)
            Call LoadGrowthRatesOneDim("INFRAELECTRANLOSSGR", InfraElecTranLossGR, context)
            Call LoadGrowthRatesOneDim("ENELECSHRENDEMGR", EnElecShrEnDemGR, context)
        End If
        ' Country-level precipitation for one data year, keyed by country; Dictionary.Add throws
        ' if the slice repeats a key.
        Dim chars As Dictionary(Of String, Single?) = New Dictionary(Of String, Single?)
        For Each s In context.GetSlice("SeriesEnvPrecipitation", 1999S)
            chars.Add(s.Key, s.Value)
        Next

        Dim prItem As Dictionary(Of String, Single?) = New Dictionary(Of String, Single?)
        ' Land area weights each country's precipitation; a missing area counts as weight 1 so the
        ' country is not dropped.
        For Each s In context.GetSlice("LANDAREA", "MostRecent")
            prItem.Add(s.Key, If(s.Value, 1.0F))
        Next

        ' The inner joins keep only countries that have precipitation, a land area and a region;
        ' each region gets sum(precip × area) / sum(area). Example: areas 3 and 1 with
        ' precipitation 1000 and 500 give (3000 + 500) / 4 = 875.
        For Each u In (From s In chars
                       Join r In context.Regionalization On s.Key Equals r.Key
                       Join w In prItem On s.Key Equals w.Key
                       Group Value = s.Value, Weight = w.Value By RegionId = r.Value Into Data = Group, TotalWeight = Sum(Weight)).ToDictionary(Function(grp) grp.RegionId, Function(grp) grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight)
            ENVPREC(u.Key) = u.Value.Value
        Next

        ' Each one-dimensional copy of NR + 1 elements covers indices 0..NR, so the source must
        ' hold at least NR + 1 values.
        Array.Copy(ENSOLFUEL, ENSOLFUELI, NR + 1)
        Array.Copy(ENSOLFUEL, sENSOLFUEL, NR + 1)
        Array.Copy(INFRAROADRAI, iINFRAROADRAI, NR + 1)
        ' These copies must follow the growth-rate load above, or the copies would receive the
        ' empty re-dimensioned arrays.
        Array.Copy(ICTMobilGR, ICTMobilGRBF, NR + 1)
        Array.Copy(ICTBroadGR, ICTBroadGRBF, NR + 1)
        Array.Copy(ICTBroadMobilGR, ICTBroadMobilGRBF, NR + 1)

        Array.Copy(ICTBROADMOBIL, SICTBroadMobil, NR + 1)
        Array.Copy(ICTBROADMOBIL, DeclareVars.ICTBROADMOBILDEM, NR + 1)


        Array.Copy(INFRAROAD, SINFRAROAD, NR + 1)
        Array.Copy(INFRAROAD, sPreBudINFRAROAD, NR + 1)
        Array.Copy(INFRAROAD, PreMultINFRAROAD, NR + 1)
        Array.Copy(INFRAROADPAVEDPCNT, PreMultINFRAROADPAVEDPCNT, NR + 1)
        Array.Copy(INFRATELE, PreMultINFRATELE, NR + 1)
        Array.Copy(ENELECSHRENDEM, PreMultEnElecShrEnDem, NR + 1)
        Array.Copy(LANDIRAREAEQUIP, PreMultLANDIRAREAEQUIP, NR + 1)
        Array.Copy(INFRAELECTRANLOSS, PreMultINFRAELECTRANLOSS, NR + 1)
        Array.Copy(INFRANET, SINFRANET, NR + 1)
        Array.Copy(INFRATELEOLD, SINFRATELEOLD, NR + 1)
        Array.Copy(INFRATELE, SINFRATELE, NR + 1)
        ' Copies from SINFRATELE, so it must stay after the copy into SINFRATELE.
        Array.Copy(SINFRATELE, SSINFRATELE, NR + 1)
        Array.Copy(INFRATELE, sPreBudINFRATELE, NR + 1)
        Array.Copy(INFRATELE, iINFRATELE, NR + 1)
        Array.Copy(INFRATELEOLD, INFRATELEMin, NR + 1)
        Array.Copy(INFRAROADPAVEDPCNT, sinfraroadpavedpcnt, NR + 1)

        Array.Copy(InfraRoadPavedPcntGR, sInfraRoadPavedPcntR, NR + 1)
        ' Depends on sInfraRoadPavedPcntR, which was filled on the line above.
        Array.Copy(sInfraRoadPavedPcntR, sInfraRoadPavedPcntRBF, NR + 1)
        Array.Copy(INFRAELECGENCAP, sINFRAELECGENCAP, NR + 1)
        Array.Copy(INFRAELECGENCAP, sPreBudINFRAELECGENCAP, NR + 1)
        Array.Copy(GDPP, sgdpp, NR + 1)
        Array.Copy(LANDAREA, sLANDAREA, NR + 1)
        Array.Copy(GDPPCP, sGDPPCP, NR + 1)
        Array.Copy(ICTMOBIL, SICTMobil, NR + 1)
        Array.Copy(ICTBROAD, SICTBroad, NR + 1)
        Array.Copy(InfraRoadGR, INFRAROADRUnConstrained, NR + 1)

        ' The DEMANDS-style arrays in DeclareVars start equal to the base values, so any
        ' first-year demand matches the observed stock.
        Array.Copy(INFRAROAD, DeclareVars.INFRAROADDEM, NR + 1)
        Array.Copy(DeclareVars.INFRAROADDEM, sINFRAROADDEM, Nr + 1)
        Array.Copy(INFRAROADPAVEDPCNT, DeclareVars.INFRAROADPAVEDPCNTDEM, NR + 1)
        Array.Copy(INFRAELECGENCAP, DeclareVars.INFRAELECGENCAPDEM, NR + 1)
        ' Full-length copies move every element of a possibly multi-dimensional array, so the
        ' destination must be at least as large.
        Array.Copy(SANITATION, DeclareVars.SANITATIONDEM, SANITATION.Length)
        Array.Copy(WATSAFE, DeclareVars.WATSAFEDEM, WATSAFE.Length)
        Array.Copy(WATWASTETREAT, DeclareVars.WATWASTETREATDEM, NR + 1)
        Array.Copy(LANDIRAREAEQUIP, DeclareVars.LANDIRAREAEQUIPDEM, NR + 1)
        Array.Copy(INFRATELE, DeclareVars.INFRATELEDEM, NR + 1)
        Array.Copy(ICTMOBIL, DeclareVars.ICTMOBILDEM, NR + 1)
        Array.Copy(ICTBROAD, DeclareVars.ICTBROADDEM, NR + 1)
        Array.Copy(INFRAROADRAI, sINFRAROADRAI, NR + 1)
        Array.Copy(INFRAROADRAI, DeclareVars.INFRAROADRAIDEM, NR + 1)

        Array.Copy(ICTMOBIL, iICTMOBIL, NR + 1)
        Array.Copy(ICTBROAD, iICTBroad, NR + 1)
        Array.Copy(ICTBROADMOBIL, iICTBROADMOBIL, NR + 1)
        Array.Copy(INFRAROAD, InfraRoadBF, NR + 1)
        Array.Copy(INFRAROADPAVEDPCNT, InfraRoadPavedPcntBF, NR + 1)
        Array.Copy(INFRAROADRAI, INFRAROADRAIBF, NR + 1)
        Array.Copy(INFRAROAD, sINFRAROADBF, Nr + 1)
        Array.Copy(INFRAROADPAVEDPCNT, sInfraRoadPavedPcntBF, Nr + 1)
        Array.Copy(INFRAROADRAI, sInfraRoadRAIBF, Nr + 1)
        Array.Copy(INFRAELECGENCAP, InfraElecGenCapBF, NR + 1)
        Array.Copy(INFRAELECGENCAP, sInfraElecGenCapBF, NR + 1)
        Array.Copy(EnElecShrEnDemGR, EnElecShrEnDemGRBF, NR + 1)
        Array.Copy(ENELECSHRENDEM, EnElecShrEnDemBF, NR + 1)
        Array.Copy(ICTMOBIL, ICTMobilBF, NR + 1)
        Array.Copy(ICTBROAD, ICTBroadBF, NR + 1)
        Array.Copy(ICTBROADMOBIL, ICTBroadMobilBF, NR + 1)
        Array.Copy(ICTMobilBF, sICTMobilBF, NR + 1)
        Array.Copy(ICTBroadBF, sICTBroadBF, NR + 1)
        Array.Copy(ICTBroadMobilBF, sICTBroadMobilBF, NR + 1)
        Array.Copy(ENDEMSH, sENDEMSH, NR + 1)

        Dim y As Integer

        For y = 1 To NR
            Dim sRegion As String = GRPS(1, y)
            ' A zero govregqualm would cause division by zero, so the raw GOVREGQUAL is kept in
            ' that case.
            If govregqualm(y) = 0 Then
                SocioPol.SGOVREGQUAL(y) = GOVREGQUAL(y)
            Else
                SocioPol.SGOVREGQUAL(y) = GOVREGQUAL(y) / govregqualm(y)
            End If
            'ICT Spending
            Dim Temp As Single
            ' Historic mode uses a fixed table name; otherwise the name is built from BaseYear and
            ' resolved through getFunctionNameYrOrMstRct.
            If context.HistoricMode Then
                TbName = "GDP/Capita (PPP 2000) Versus ICT Expenditures % GDP (2005) Linear"
                Call Commons.XYTABL(TbName, GDPPCP(y), Temp, context)
            Else
                TbName = "GDP/Capita (PPP 2000) Versus ICT Expenditures % GDP (" & BaseYear & ") Linear"
                TbName = Commons.getFunctionNameYrOrMstRct(TbName, Commons.BaseYear, context)
                Call Commons.XYTABL(TbName, GDPPCP(y), Temp, context)
            End If
            ' The additive shift keeps the base-year gap between actual ICT spending and the table
            ' prediction.
            SPENDshift(y) = ICTSPEND(y) - Temp

            sINCOMELT1CS_Pcnt = EstIncomeLt1PcntPrevious(y, context)

            'This prediction is based on ALL countries where data is available in 2000 (if missing data earlier time periods used) and is logistickernel applied 2011
            'from six variable imputed data set
            Temp = AMAX(1, 100 / (1 + Math.Exp(-(1.14416457907482 - 0.0485840701059291 * sINCOMELT1CS_Pcnt + 0.837209311546776 * GOVEFFECT(y)))))
            INFRAELECACCShift(y, 1) = INFRAELECACC(y, 1) - Temp

            Temp = AMAX(1, 100 / (1 + Math.Exp(-(-0.499710126002115 - 0.0692532112045222 * sINCOMELT1CS_Pcnt + 0.958215164433785 * GOVEFFECT(y)))))
            INFRAELECACCShift(y, 2) = INFRAELECACC(y, 2) - Temp
            ' Column 3 is a population-weighted blend of columns 1 and 2 and needs POP(y) > 0.
            ' Example: POP 10, POPURBAN 4, access 90 and 40 gives (360 + 240) / 10 = 60.
            INFRAELECACC(y, 3) = (POPURBAN(y) * INFRAELECACC(y, 1) + (POP(y) - POPURBAN(y)) * INFRAELECACC(y, 2)) / POP(y)

            'This was regressed on access to electricity, as well as income presumably so that it was hold constant.
            Temp = Amin(90, AMAX(3, Math.Exp(3.1253418 - 0.124777 * GOVREGQUAL(y) - 0.025779 * GDPPCP(y))))
            INFRAELECTRANLOSSShift(y) = INFRAELECTRANLOSS(y) - Temp

            ' Uses INFRAELECACC(y, 3), so it must come after the blend above.
            Call Commons.AnalFunc("Percent of People using Primarily Solid Fuels (Full Model 2010)", {GDPPCP(y), INFRAELECACC(y, 3), 100 * POPURBAN(y) / POP(y)}, cVal, {"GDPPCP", "INFRAELECACC", "PopUrban%"}, context)
            'adjustments because of missing variables
            If cVal < -88 Then cVal = -88
            ' Ratio shift of actual to logistic prediction. Example: cVal 0 predicts 50 percent,
            ' so ENSOLFUEL 30 gives a shift of 0.6.
            ENSOLFUELShift(y) = ENSOLFUEL(y) / (100 / (CSng(Math.Exp(-1 * cVal)) + 1))

            ' Income input is capped at 40, and the 0.001 floor on the prediction prevents
            ' division by zero in the ratio.
            Call Commons.XYTABL("GDP/Capita (PPP) Versus Internet Percent Use (2000)", Amin(40, GDPPCP(y)), Prediction, context)
            InfraNetRI(y) = INFRANET(y) / AMAX(0.001, Prediction)
            Prediction = ComputeRoadDensity(GDPP(y), POP(y), LANDAREA(y))
            RoadDensShift(y) = INFRAROAD(y) - Prediction
            INFRARoadPavedPcntShift(y) = INFRAROADPAVEDPCNT(y) - ComputePavePcnt(GDPPCP(y), POP(y), LANDAREA(y), INFRAROAD(y), 0, 0, 0)
            ' Nullable locals feed Math.Log; the floors on LANDAREA and POP guard against division
            ' by zero.
            IncomeDensityLand = New Single?(GDPP(y) * 1000 / AMAX(LANDAREA(y), 0.0001F))
            TotalRoadsDensityPop = New Single?(INFRAROAD(y) * LANDAREA(y) * 1000 / AMAX(POP(y), 0.000001F))
            ' Log-log fit of the road index on income per land area and road length per person,
            ' scaled by 100.
            infraroadraicalc = 100 * Math.Exp(-3.55820835391394 + 0.132781679654008 * Math.Log(IncomeDensityLand) + 0.239067182377656 * Math.Log(TotalRoadsDensityPop))
            INFRAROADRAIShift(y) = INFRAROADRAI(y) - infraroadraicalc
            ' Target is at least the initial value and at most halfway from it to 100. Example:
            ' initial 60 with target value 90 gives min(90, 80) = 80; target value 40 gives 60.
            trgtINFRAROADRAI(y) = Amin(AMAX(infraroadraitrgtval(y), iINFRAROADRAI(y)), iINFRAROADRAI(y) + ((100 - iINFRAROADRAI(y)) / 2))

            Call Commons.XYTABL("GDP/Capita (PPP) Versus Telephones per 1000 (2000)", Amin(40, GDPPCP(y)), TeleDens, context)
            ' Ratio against the per-1000 table, with INFRATELEOLD multiplied by 10 and the
            ' prediction floored at 1.
            TeleDensRI(y) = INFRATELEOLD(y) * 10.0F / AMAX(1.0F, TeleDens)
            ' Leaves TeleDens holding the per-100 parabolic prediction; this routine does not read
            ' it again.
            Call Commons.XYTABL("GDP/Capita (PPP) Versus Telephones per 100 (MOSTRECENT) Parabolic", Amin(70, GDPPCP(y)), TeleDens, context)


            Call Commons.AnalFunc("ICT Mobile Access % of Population Rev 2010", {GDPPCP(y), GOVREGQUAL(y)}, mobilVal, {"GDP2005PCPPP(MOSTRECENT)/ 1000 (Log)", "GovernanceRegQual(MOSTRECENT)+ 2.5 (Linear)"}, context)

            ' Mobile, broadband and broadband-mobile use the same pattern: the shift is actual
            ' minus prediction, and the state columns are seeded with the actual value.
            MOBILshift(y) = ICTMOBIL(y) - mobilVal
            SMobil(y, 1) = ICTMOBIL(y)
            SMobil(y, 2) = ICTMOBIL(y)
            sMobilBF(y, 1) = ICTMOBIL(y)
            sMobilBF(y, 2) = ICTMOBIL(y)

            Call Commons.AnalFunc("ICT Broadband Access % of Population Rev 2010", {GDPPCP(y), GOVREGQUAL(y)}, BroadVal, {"GDP2005PCPPP(MOSTRECENT)/ 1000 (Log)", "GovernanceRegQual(MOSTRECENT)+ 2.5 (Linear)"}, context)
            BROADshift(y) = ICTBROAD(y) - BroadVal
            SBroad(y, 1) = ICTBROAD(y)
            SBroad(y, 2) = ICTBROAD(y)
            SBroad(y, 3) = ICTBROAD(y)
            sBroadBF(y, 1) = ICTBROAD(y)
            sBroadBF(y, 2) = ICTBROAD(y)
            Call Commons.AnalFunc("ICT Broadband Mobile Access % of Population Rev 2010", {GDPPCP(y), GOVREGQUAL(y)}, BroadMobilVal, {"GDP2005PCPPP(MOSTRECENT)/ 1000 (Log)", "GovernanceRegQual(MOSTRECENT)+ 2.5 (Linear)"}, context)
            BroadMOBILshift(y) = ICTBROADMOBIL(y) - BroadMobilVal
            SBroadMobil(y, 1) = ICTBROADMOBIL(y)
            SBroadMobil(y, 2) = ICTBROADMOBIL(y)
            SBroadMobilBF(y, 1) = ICTBROADMOBIL(y)
            SBroadMobilBF(y, 2) = ICTBROADMOBIL(y)

            Dim i As Integer
            'NOTE Y IS REGION, I IS SECTOR

            'Deprecation percents'
            Deppcnt(1) = Math.Exp(Math.Log(2) / (infraroadpavedlife)) - 1
            Deppcnt(2) = Math.Exp(Math.Log(2) / (infraroadunpavedlife)) - 1
            Deppcnt(6) = Math.Exp(Math.Log(2) / landirlife) - 1
            Deppcnt(12) = Math.Exp(Math.Log(2) / (infratelelife)) - 1
            Deppcnt(13) = Math.Exp(Math.Log(2) / (ictmobillife)) - 1
            Deppcnt(14) = Math.Exp(Math.Log(2) / (ictbroadlife)) - 1
            Deppcnt(15) = Math.Exp(Math.Log(2) / (ictbroadmobillife)) - 1
            Deppcnt(3) = Math.Exp(Math.Log(2) / (infraelecgenlife)) - 1
            Deppcnt(4) = Math.Exp(Math.Log(2) / (infraelecaccrurallife)) - 1
            Deppcnt(5) = Math.Exp(Math.Log(2) / (infraelecaccurbanlife)) - 1

            ' Total road length is land area × density × 1000.
            INFRAROADTOTAL(y) = LANDAREA(y) * INFRAROAD(y) * 1000
            ' Fills regions the loader left empty, and in historic mode every region, since the
            ' array was just re-dimensioned: half of igdpr, capped at 0.05.
            If Not InfraTeleGR(y).HasValue Then InfraTeleGR(y) = Amin(0.05F, 0.5F * igdpr(y))

            sInfraElecGenCapTot(y) = INFRAELECGENCAP(y) * POP(y)

            ' Only logs the inconsistency; the value is not clamped to the saturation level.
            If LANDIRAREAEQUIP(y) > landirareasat(y) Then
                Debug.WriteLine("Need to fix LANDIRAREAEQUIP > LANDIRAREASAT in Preprocessor for " & GRPS(1, y) & "Infrastructure Module")
            End If
            slandirareaequip(y) = LANDIRAREAEQUIP(y)
            iLandIrCost(y) = LANDIRCOST(y)
            TeleDensSaturation(y) = -1
            InfraTeleGRMax(y) = -100

            ' Slot 16 holds totals over types 1..NInfraType; it is zeroed first so the sums below
            ' start clean.
            INFRAINVESTNEW(y, 16) = 0
            INFRAINVESTMAINT(y, 16) = 0
            INFRAINVESTNEWPUB(y, 16) = 0
            INFRAINVESTMAINTPUB(y, 16) = 0
            For i = 1 To NInfraType
                INFRAINVESTNEW(y, 16) = INFRAINVESTNEW(y, 16) + INFRAINVESTNEW(y, i)
                INFRAINVESTMAINT(y, 16) = INFRAINVESTMAINT(y, 16) + INFRAINVESTMAINT(y, i)
                ' Public investment is the type's investment times the region's public share; the
                ' public totals in slot 16 are summed from these products.
                INFRAINVESTNEWPUB(y, i) = INFRAINVESTNEW(y, i) * infrainvnewpubshrm(y, i)
                INFRAINVESTMAINTPUB(y, i) = INFRAINVESTMAINT(y, i) * infrainvmaintpubshrm(y, i)
                INFRAINVESTNEWPUB(y, 16) = INFRAINVESTNEWPUB(y, 16) + INFRAINVESTNEWPUB(y, i)
                INFRAINVESTMAINTPUB(y, 16) = INFRAINVESTMAINTPUB(y, 16) + INFRAINVESTMAINTPUB(y, i)
            Next i
            sInfraBudImpact(y) = 1
            sInfraBudImpact_WatSanNew(y) = 1
            sHHSIZE(y) = HHSIZE(y)
            sDesiredINFRAELECACCTotal(y) = INFRAELECACC(y, 3)
            ' Share of GDS column 5 in GDP; needs GDP(y) nonzero.
            sGDSInfraInvest(y) = GDS(y, 5) / GDP(y)
            GDSInfraBox(y) = 0
            sDesiredINFRAELECACCTotalBF(y) = INFRAELECACC(y, 3)
            ExtraFundTotal(y) = 0
            TotalDemandFromCandidates(y) = 0
            ExtraFundUsed(y) = 0

            ' Potential equipped area is the table fraction times landirareasat; the residual is
            ' the ratio of actual to potential.
            Call Commons.XYTABL("LandIrEquipPortionPotential (Linear) versus EnvPrecipitation(MOSTRECENT) (Log)", ENVPREC(y), Prediction, context)
            Prediction = Prediction * landirareasat(y)
            LandIrAreaEquipResid(y) = slandirareaequip(y) / Prediction

            LANDIRAREAEQUIP(y) = slandirareaequip(y)
        Next y
        ' These copies run after the loop because the loop fills INFRAELECACC column 3 and resets
        ' the shift inputs for each region.
        Array.Copy(INFRAELECACC, INFRAELECACCDEM, INFRAELECACC.Length)
        Array.Copy(INFRAELECACC, iINFRAElecACC, INFRAELECACC.Length)
        Array.Copy(sInfraElecGenCapTot, sInfraElecGenCapTotBF, NR + 1)
        Array.Copy(INFRAELECACC, infraelecaccbf, INFRAELECACC.Length)
        Array.Copy(INFRAELECACC, sINFRAELECACCBF, INFRAELECACC.Length)
        ' The multi-year routine runs only after every array above has been seeded.
        Call SubAllYearsForIFsInfra(context)
    End Sub
End Module
