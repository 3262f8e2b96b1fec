Option Strict Off
Option Explicit On

Imports IFs.Data

Partial Public Module SocioPol

#Region "International politics: values kept between years"

    ' First-year (I) and smoothed (S) copies, sized NR or (NR, NR) in IFsIntlPol1FirstYear.
    Dim POWERI() As Single
    Dim gkmul() As Single
    Dim milspendrati() As Single
    Dim LenWar(,) As Single
    Dim nowarper(,) As Single
    Dim PowerTranTermI(,) As Single
    Dim AllyI(,) As Single
    Dim gpowertermI(,) As Single
    Dim TerDisputeI(,) As Single
    Dim ThreatIData(,) As Single
    Dim ThreatIPred(,) As Single
    Dim WarGDPOwn() As Single
    Dim WarGDPOpp() As Single
    Dim WarCPOWOwn() As Single
    Dim WarCPOWOpp() As Single
    Dim WarNPOWOwn() As Single
    Dim WarNPOWOpp() As Single
    Dim CPOWDM() As Single
    Dim NPOWDM() As Single
    Dim sumthreatI() As Single
    Dim GLOCOMI As Single
    Dim PConGreatI As Single
    Dim wtradei As Single
    Dim SConcenTerm As Single
    Dim STradeTerm As Single
    Dim LongTermGDPR As Single

    ' Government spending by category (NR, NGovExp): shares of GDP in percent (gk), their first-year
    ' values (igk), ratios to the table values (gkri), World Bank flows (gdswb) and targets.
    Dim gk(,) As Single
    Dim igk(,) As Single
    Dim gkri(,) As Single
    Dim gkcomp() As Single
    Dim gdswb(,) As Single
    Dim govconwb() As Single
    Dim GDSTrgt(,) As Single
    Dim gdssetaside() As Single
    Dim healthgdpri() As Single
    Dim educgdpri() As Single
    Dim RandDI() As Single
    Dim RandDExpSh() As Single
    Dim SMORTMG() As Single
    Dim EdCostGDSEdRI() As Single
    Dim EdCostGDSEdRIShift() As Single
    Dim SEdTotCost() As Single
    Dim HlGrTerm() As Single
    Dim InfraCostGDSInfraRIShift() As Single
    Dim sInfraTotCost() As Single
    Public InfraCostGDSInfraRI() As Single
    Public sHlthExpPcntGDP() As Single

    ' Diplomacy: first-year gaps between each world maximum and its trend (the per-country gaps
    ' are sized in the first year and not filled).
    Dim DIPLOEMBASSYShift() As Single
    Dim DIPLOIGOShift() As Single
    Dim DIPLOTREATYShift() As Single
    Dim DIPLOINGOPROGRAMShift() As Single
    Dim DIPLOINGOADVOCACYShift() As Single
    Dim DIPLOEMBASSYMAXShift As Single
    Dim DIPLOIGOMAXShift As Single
    Dim DIPLOTREATYMAXShift As Single
    Dim EmbassyMaxEstimate As Single
    Dim IGOMaxEstimate As Single
    Dim TreatyMaxEstimate As Single

    ' Human trafficking: first-year gaps between the indices and their functions.
    Dim HTCTPIShift() As Single
    Dim HTCGRIShift() As Single

    ' Drugs: estimates from the functions (Est), their first-year (i) and smoothed (s) copies,
    ' and the first-year use rates.
    Dim DrugAmphetamineEst() As Single
    Dim DrugCocaineEst() As Single
    Dim DrugOpiateEst() As Single
    Dim DrugPrescriptionOpioidEst() As Single
    Dim DrugEstTot() As Single
    Dim drugtotalest() As Single
    Dim sdrugtotalest() As Single
    Dim sDrugAmphetamineEst() As Single
    Dim sDrugCocaineEst() As Single
    Dim sDrugOpiateEst() As Single
    Dim sDrugPrescriptionOpioidEst() As Single
    Dim sDrugEstTot() As Single
    Dim iDrugAmphetamineEst() As Single
    Dim iDrugCocaineEst() As Single
    Dim iDrugOpiateEst() As Single
    Dim iDrugPrescriptionOpioidEst() As Single
    Dim iDrugEstTot() As Single
    Dim SDRUGUSEAMPHETAMINE() As Single
    Dim SDRUGUSECOCAINE() As Single
    Dim SDRUGUSEOPIATES() As Single
    Dim SDRUGUSEPRESCRIPTOPIOID() As Single
    Dim iDrugUseAmphetamine() As Single
    Dim iDrugUseCocaine() As Single
    Dim iDrugUseOpiates() As Single
    Dim iDrugUsePrescriptOpioid() As Single
    Dim iDrugUseTot() As Single
    Dim hhconpc() As Single
    Dim shhconpc() As Single

    ' Regulatory quality: the smoothed value read by the infrastructure model, and the value
    ' expected from education.
    Public SGOVREGQUAL() As Single
    Public GOVREGQUALExp() As Single
    Dim GOVREGQUALExpShift() As Single

#End Region

#Region "International politics: working values of one year"

    Dim WENX As Single
    Dim WENM As Single
    Dim EnTot As Single
    Dim WGDPR As Single
    Dim wgdpgrowthterm As Single
    Dim comterm As Single
    Dim ConcenChange As Single
    Dim concenterm As Single
    Dim TradeTerm As Single
    Dim GPowerNumb As Single
    Dim gpowerterm As Single
    Dim terdisputeterm As Single
    Dim MinDemoc As Single
    Dim MinDemocI As Single
    Dim DemocTermMin As Single
    Dim DemocDist As Single
    Dim DemocDistI As Single
    Dim democtermdist As Single
    Dim PowerRatio As Single
    Dim PowerTerm As Single
    Dim powertranterm As Single
    Dim allyterm As Single
    Dim ContiguityTerm As Single
    Dim DeltaPowerTerms As Single
    Dim DeltaNonPowerTerms As Single
    Dim THREATPred As Single
    Dim ThreatTerm As Single
    Dim sumthreat As Single
    Dim Cond2 As Boolean
    Dim XWBFLOWSIEd As Single
    Dim xwbflowsihl As Single
    Dim Reduc As Single
    Dim predrandd As Single
    Dim GKShift As Single
    Dim Dflt_GDS_Trgt_Yr As Integer
    Dim Trgt_Yr As Integer
    Dim GDSTrgtPcnt As Single
    Dim RandDComp As Single
    Dim RandDComp2 As Single
    Dim RandDMul As Single
    Dim RandDGDP As Single
    Dim cInfraCostGDSInfraRI As Single
    Dim InfraTotDemand As Single
    Dim DemandCalcInfra As Single
    Dim DemandCalcInfraOther As Single
    Dim cEdCostGDSEdRI As Single
    Dim EcGrTerm As Single
    Dim DemandCalc As Single
    Dim diff As Single
    Dim NoSurplus As Boolean
    Dim GTOT As Single
    Dim Tot_SetAside As Single
    Dim GOVCONRed As Single
    Dim Est As Single
    Dim Zamph As Single
    Dim zCoke As Single
    Dim Zopiate As Single
    Dim Zpresopioid As Single

#End Region

    ''' <summary>
    ''' Public infrastructure spending that country q needs this year: new construction and
    ''' maintenance of every infrastructure type, each weighted by its public share. The result is
    ''' in the units of INFRAINVESTNEW, the same as GDS.
    ''' </summary>
    Private Function CalcInfraBudgetDemand(ByVal q As Integer) As Single
        Dim demand As Single = 0
        For t As Integer = 1 To NInfraType
            demand += INFRAINVESTNEW(q, t) * infrainvnewpubshrm(q, t) + INFRAINVESTMAINT(q, t) * infrainvmaintpubshrm(q, t)
        Next
        Return AMAX(0, demand)
    End Function

    ''' <summary>
    ''' Share of health costs that households pay, taken from the health spending before this
    ''' year's update: private spending over public plus private spending.
    ''' </summary>
    Private Function PrivExpToCost(ByVal q As Integer) As Single
        Return AMAX(0, Amin(1, HLEXPENDPRIV(q) / AMAX(0.001, GDS(q, 2) + HLEXPENDPRIV(q))))
    End Function

    ''' <summary>
    ''' Drug use for all years but the first. Each prevalence follows its function, as in the first
    ''' year, plus the first-year gap between data and function, which fades over 100 years; the
    ''' multipliers then apply. The estimates and use rates are kept for the next year.
    ''' </summary>
    Private Sub ComputeDrugs(ByVal context As IForecastContext)
        For i As Integer = 1 To NR
            AnalFunc("Amphetmanine Drug prevalence versus youth bulge and GEM", {YTHBULGE(i), GEM(i)}, Zamph, {"Youthbulge", "GEM"}, context)
            DrugAmphetamineEst(i) = AMAX(0.002, Amin(100 * (Math.Exp(Zamph) / (1 + Math.Exp(Zamph))), 3.0))
            AnalFunc("Cocaine Drug prevalence versus consumption per person, GEM and GINI", {C(i) / POP(i), GEM(i), GINIDOM(i)}, zCoke, {"C/POP", "GEM", "GINIDOM"}, context)
            DrugCocaineEst(i) = AMAX(0.002, Amin(100 * (Math.Exp(zCoke) / (1 + Math.Exp(zCoke))), 2.5))
            If ConstantDollarsYear = 2011 Then
                AnalFunc("Opiate Drug prevalence", {100 * SINCOMELT320LN(i) / POP(i), 100 * POPGT65(i) / POP(i), 100 * SPOPURBAN(i) / POP(i)}, Zopiate, {"Poverty", "POP over the age of 65", "Urbanpopulation"}, context)
            Else
                AnalFunc("Opiate Drug prevalence", {100 * SINCOMELT365LN(i) / POP(i), 100 * POPGT65(i) / POP(i), 100 * SPOPURBAN(i) / POP(i)}, Zopiate, {"Poverty", "POP over the age of 65", "Urbanpopulation"}, context)
            End If
            DrugOpiateEst(i) = AMAX(0.002, Amin(100 * (Math.Exp(Zopiate) / (1 + Math.Exp(Zopiate))), 4.0))
            AnalFunc("Prescription Drug Use prevalence versus health expenditure", {100 * (GDS(i, 2) + HLEXPENDPRIV(i)) / GDP(i)}, Zpresopioid, {"Healthexpenditure"}, context)
            DrugPrescriptionOpioidEst(i) = AMAX(0.002, Amin(100 * (Math.Exp(Zpresopioid) / (1 + Math.Exp(Zpresopioid))), 5.5))
            DrugEstTot(i) = 100 * Math.Exp(-3.498 + 0.508 * Math.Log(C(i) / POP(i)) + 1.245 * Math.Log(YTHBULGE(i))) / (1 + Math.Exp(-3.498 + 0.508 * Math.Log(C(i) / POP(i)) + 1.245 * Math.Log(YTHBULGE(i))))

            DRUGUSEAMPHETAMINE(i) = AMAX(0, DrugAmphetamineEst(i) + ConvergeOverTime(iDrugUseAmphetamine(i) - iDrugAmphetamineEst(i), 0.0, 100)) * druguseamphetaminem(i)
            DRUGUSECOCAINE(i) = AMAX(0, DrugCocaineEst(i) + ConvergeOverTime(iDrugUseCocaine(i) - iDrugCocaineEst(i), 0.0, 100)) * drugusecocainem(i)
            DRUGUSEOPIATES(i) = AMAX(0, DrugOpiateEst(i) + ConvergeOverTime(iDrugUseOpiates(i) - iDrugOpiateEst(i), 0.0, 100)) * druguseopiatesm(i)
            DRUGUSEPRESCRIPTOPIOID(i) = AMAX(0, DrugPrescriptionOpioidEst(i) + ConvergeOverTime(iDrugUsePrescriptOpioid(i) - iDrugPrescriptionOpioidEst(i), 0.0, 100)) * druguseprescriptopioidm(i)

            sDrugAmphetamineEst(i) = AMAX(DrugAmphetamineEst(i), 0.002)
            sDrugCocaineEst(i) = AMAX(DrugCocaineEst(i), 0.002)
            sDrugOpiateEst(i) = AMAX(DrugOpiateEst(i), 0.002)
            sDrugPrescriptionOpioidEst(i) = AMAX(DrugPrescriptionOpioidEst(i), 0.002)
            sDrugEstTot(i) = AMAX(Amin(DrugEstTot(i), 5.0), 0.02)
            SDRUGUSEAMPHETAMINE(i) = DRUGUSEAMPHETAMINE(i)
            SDRUGUSECOCAINE(i) = DRUGUSECOCAINE(i)
            SDRUGUSEOPIATES(i) = DRUGUSEOPIATES(i)
            SDRUGUSEPRESCRIPTOPIOID(i) = DRUGUSEPRESCRIPTOPIOID(i)
            ' Consumption per person is capped at 30, as in the first year.
            hhconpc(i) = Amin(30, C(i) / POP(i))
            shhconpc(i) = hhconpc(i)
        Next i
    End Sub

    ''' <summary>
    ''' Step shared by every year of the international politics model. The first year stores the
    ''' diplomatic embassies, IGO and treaty memberships of the data set in their smoothed copies;
    ''' later years keep those values, as no rule moves them.
    ''' </summary>
    Private Sub IfsIntlPolAllSteps(ByVal context As IForecastContext)
        For i As Integer = 1 To NR
            If IY = 1 Then
                SDIPLOEMBASSY(i) = DIPLOEMBASSY(i)
                SDIPLOIGO(i) = DIPLOIGO(i)
                SDIPLOTREATY(i) = DIPLOTREATY(i)
            Else
                DIPLOEMBASSY(i) = SDIPLOEMBASSY(i)
                DIPLOIGO(i) = SDIPLOIGO(i)
                DIPLOTREATY(i) = SDIPLOTREATY(i)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Second international politics step of every year but the first, run after the domestic
    ''' models. It fills nothing that another step reads or that is saved.
    ''' </summary>
    Public Sub IfsIntlPol2AllButFirstYear(ByVal context As IForecastContext)
    End Sub

    ''' <summary>
    ''' Regulatory quality expected from education (years of education of adults 15 and over,
    ''' total). The first year keeps the gap between GOVREGQUAL and the function value; later years
    ''' add that gap to the function value. The result is held within 0 to 5.
    ''' </summary>
    Private Sub computeRegQualExp(ByVal edyrs() As Single, ByVal context As IForecastContext)
        Dim expected As Single
        If IY = 1 Then
            ReDim GOVREGQUALExp(NR)
            ReDim GOVREGQUALExpShift(NR)
        End If
        For i As Integer = 1 To NR
            expected = 0
            XYTABL("Years of Education Adults 15+ Versus Governance Regulatory Quality", edyrs(i), expected, context)
            If IY = 1 Then GOVREGQUALExpShift(i) = GOVREGQUAL(i) - expected
            GOVREGQUALExp(i) = AMAX(0, Amin(5, expected + GOVREGQUALExpShift(i)))
        Next i
    End Sub

    ''' <summary>
    ''' First-year form: the total column (3) of years of education by sex.
    ''' </summary>
    Private Sub computeRegQualExp(ByVal edyrs(,) As Single, ByVal context As IForecastContext)
        Dim total(NR) As Single
        For i As Integer = 1 To NR
            total(i) = edyrs(i, 3)
        Next i
        computeRegQualExp(total, context)
    End Sub

End Module
