Option Strict Off
Option Explicit On


Imports IFs.Data.Base

Imports System.Math
Imports ifs.core.Commons
Imports ifs.core.DeclareVars
Imports ifs.core.DataApi
Imports ifs.core.Population

Imports IFs.Data

<IFsModel("HealthMod")>
Partial Public Module HealthMod

    'Parameterized max number of mortality types (official names are kept in MorName and KCODE contains codes if needed for validation)
    Private Ntypes As Int32

    'Morbidity detail (no correspondence with mortality except AIDS case) - not included in validation
    '0: Malaria (in tropical areas/adjusted rates)
    '1: respiretory infections
    '2: cholera

    Private AvgAgePerCohort() As Single
    Private StdLifeExp(,) As Single
    'Mortality rates
    Private modmordstdet2(,,) As Double
    Private Factors2(,,) As Double
    Private NormFactors2(,,) As Double
    Private TransitionLevel As Single

    'Infants and Children only
    Private mortShiftFactorsDiarr2(,,) As Single
    Private TransitionInc(,,) As Single

    Private SHLSMOKINGIMP(,,) As Single

    Private GDSHI() As Single 'Generational Decline Ratio 
    Private mortFactorsInf(,,) As Single 'Infant mortality shift by cohort (for thoose women that gave birth in year 0
    Private mortFactorsRespInf(,,) As Single 'Infant mortality shift by cohort (for thoose women that gave birth in year 0
    Private SHLSTUNT() As Single
    Public HLSTUNTExp() As Single
    Private HLSTUNTExpShift() As Single

    Private Factors(,,) As Double
    Private mortFactors(,,,) As Double
    Private modmordstdet(,,) As Double
    'Mortality shift Shift factors
    Private MNfactors() As Double
    Private SAMfactors() As Double
    Private BMIfactorsM() As Double 'BMI factors for Men or both sexes
    Private BMIfactorsF() As Double 'BMI factors for Women
    Private BMIfullfactorsM() As Double 'full BMI factors for Men or both sexes
    Private BMIfullfactorsF() As Double 'full BMI factors for Women
    Private NormFactors(,,) As Double 'Ratio of unit adjustment
    Private smodmordstdet(,,) As Double
    'Fcorrected(Age,Mort Type,Sex) * NormFactor(Year, Age, Mort Type, Sex) = Smodmortdet(Year, Age, Mort Type, Sex)
    Private HlChildstuntingshift() As Double 'Shift factor for childstunting adults
    Private SHLSTUNTHeight() As Double 'Child stunting
    Private MortShiftI() As Double
    Private COOKSTRDDiff(,,) As Single
    Private COOKSTLCDiff(,,) As Single
    Private COOKSTIHDDiff(,,,) As Single
    Private COOKSTSTDiff(,,,) As Single
    Private BaseCostMorb() As Single
    Private BaseCostMort() As Single
    Private CostAdjFactorMorb(,) As Single
    Private CostAdjFactorMort(,) As Single
    Private BaseCostMorb2() As Single
    Private BaseCostMort2() As Single
    Private CostAdjFactorMorb2(,) As Single
    Private CostAdjFactorMort2(,) As Single
    Private bType2Countrys() As Boolean

    ''' <summary>
    ''' Upper bound 5 gives six entries. The malnutrition arrays below hold five, and the stunting
    ''' arrays three.
    ''' </summary>
    Private rrCV(5) As Single

    'These are relative risks for malnutrition and common diseases (MALNC by mort codes )
    Private rrOCD(4) As Single
    Private rrD(4) As Single
    Private rrM(4) As Single
    Private rrRI(4) As Single

    Private rrD_Stunt(2) As Single
    Private rrOCD_Stunt(2) As Single
    Private rrRI_Stunt(2) As Single

    Private rrSFRI(1) As Single
    Private rrSFRD(2) As Single
    Private rrPM2RI(1) As Single
    Private rrWATDia(3) As Single

    Private rrSANDia(1) As Single
    Private IHLCOSTOTHER() As Single

    Private modmorbdstdet(,,) As Double
    Private TMMFratios(,) As Double
    Private z As Single
    Private BMI As Single
    Private BMIOb As Single

    Private BMISTDPrp As Single

    'relative risks for different cooking stoves**************
    Private rrCOOKSTRI As Generic.Dictionary(Of String, Single)
    Private rrCOOKSTRD As Generic.Dictionary(Of String, Single)
    Private rrCOOKSTLC As Generic.Dictionary(Of String, Single)
    Private rrCOOKSTIHD As Generic.Dictionary(Of String, Single)
    Private rrCOOKSTST As Generic.Dictionary(Of String, Single)
    'Drivers RRs for cooking stoves
    Private rrCOOKSTRIDD As Generic.Dictionary(Of String, Single)
    Private rrCOOKSTRDDD As Generic.Dictionary(Of String, Single)
    Private rrCOOKSTLCDD As Generic.Dictionary(Of String, Single)
    Private rrCOOKSTIHDDD As Generic.Dictionary(Of String, Single)
    Private rrCOOKSTSTDD As Generic.Dictionary(Of String, Single)
    '****************************

    'Lung Cancer *****
    Private LungCancerDist(,,) As Single
    Private IHDDist(,,) As Single
    Private StrokeDist(,,) As Single
    Private COPDDist(,,) As Single
    Private IHDmults(,) As Single
    Private StrokeMults(,) As Single

    Private mortShiftFactorsDiarr(,,) As Single

    Private SmokingFactors(,) As Single
    Private ObesityFactors(,) As Single

    Private VentFctI() As Single 'Froslid
    Private VentFctChI() As Single 'Frosochl
    Private HLSTUNTCHLShift() As Single 'Childstunting (children only) SHLSTUNTCHL
    Private SHLSTUNTCHLDDF() As Single 'FORSCHLDD

    Private popgdr(,) As Double
    Private SmokingImpactFactors(,,) As Single
    Private HLSMOKINGIMPFEMALEI(,) As Single 'Smoking impact factor female
    Private HLSMOKINGIMPMALEI(,) As Single 'Smoking impact factor male
    Private NeoNatMorshift() As Single
    Private MatMortshift() As Single
    Private MatMortTimeTr() As Single

    Private HIVIncShift() As Single
    Private HIVMortShift() As Single
    Private MalIncShift() As Single
    Private MalMortShift() As Single
    Private SHlHIVPrev() As Single
    Private SHlBedNets() As Single
    Private SHlHIVInc() As Single
    Private SHlHIVMort() As Single
    Private SHlMalShift() As Single
    Private CondomUseShift() As Single
    Private ARTShift() As Single
    Private SHLMalIncR() As Single
    Private SHlMalPrevR() As Single
    Private SHlMalMortR() As Single

    Private WHOLOWGDPMODEL As Int32()
    Private WHOLOWGDPMODEL4 As Int32()
    Private LowMortLimit(,,) As Double

    Private SMOKINGGRP(,) As Single 'HLGRP
    Private SMOKINGPEAKYR(,) As Single
    Private SMOKINGEXPREG(,,) As Single
    Private SMOKINGTIME(,) As Integer
    ''' <summary>
    ''' Nullable, so an absent coefficient can be told apart from a zero one.
    ''' </summary>
    Private SMOKINGTRANCOEFF(,,) As System.Nullable(Of Single)
    Private SmokingCumEff(,) As Single 'FORSMKCMRR
    Private SHLSMOKINGTCS() As Single
    Private RTCS() As System.Nullable(Of Single)
    Private modmordstdetT(,,) As Single 'Morality before Intervention coefficient
    Private modmordstdetTI(,,) As Single 'Intervention morality
    Private ageSt() As Int32
    Private TCSMax As Single
    Private TCSMin As Single
    Private SmokingMax As Single
    Private SmokingMin As Single
    Private ObesityMax As Single
    Private ObesityMin As Single

    'HL Dynamic Relative Risk
    Private HLDRRShift(,,) As Single '  FRRRT
    Private ipopgdr(,) As Single
    Private iagedst(,,) As Single
    Private StuntingByAgeShift(,) As Single

    Private IntInjTimeFactors(,) As Double
    Private mordstDet(,,) As Double
    Private sird(,,) As Single
    Private BetasT(,,) As Single
    Private alphasT(,,) As Single
    Private alphaFxs(,) As String
    Private alphaShifts(,) As Single

    Private StdAgeDst() As Single

    Private smodmorbdstdet(,,) As Single
    Private YLDtoYLLratio(,,) As Single
    Private imodmorbdstdet(,,) As Single
    Private YLDtoPOPratio(,) As Single

    'Health Cost

    Private USidx As Int32
    Private HLCOSTMORTShift(,) As Single
    Private HLCOSTMORBShift(,) As Single
    Private iStuntVal() As Single
    Public SHLCOST() As Single
    Public SHLCOST2() As Single
    Public SHealthExpToCostGap() As Single
    Private hlCostageSt As Int32 'added for early return
    Private hlcostleyrperFirstYear As Int32 'added for early return

    Private dtmp(,) As Double
    Private lifexpiTMP() As Double
    Private slifexpTMP(,) As Single
    Private LIFEXPshiftTMP(,) As Single
    Private mfactorTMP As Double
    Private mortdstmgtmp As Double
    Private mortinfants As Double
    Private CalNeoNatMor As Single
    Private ConvTime As Int32
    Private NEONATMORBase As Double
    Private adjfactor As Double
    Private deathstmp As Double
    Private CumMortTMP As Double
    Private lagcoef As Double
    Private MatmortTemp As Single
    Private MatMortTimePar As Single
    Private MatMortTimeParAdj As Single
    Private yearsM As Single
    Private yearsF As Single
    Private Years As Single
    Private modmorbdstdetRt As Single

    Public sMATMORTRATIO() As Single
    Private IY2030 As Integer


    ''' <summary>
    ''' Calculate the Health Module values for the first year 
    ''' </summary>
    Public Sub ifsHealth1FirstYear(context As IForecastContext)
        sErrorSub = "IFsHealth"

        ' All the (cohort, region, type) tables below are sized from this. ReDim bounds are upper
        ' bounds, so each table holds types 0 to 30.
        Ntypes = 30
        TransitionLevel = 15
        'Init forecast/historic variables ans model variables **********************
        ReDim mordstDet(NCohorts, NR, Ntypes)

        ' ReDim without Preserve allocates zero-filled arrays, so each first-year call discards
        ' values from a previous run.
        ReDim modmordstdet(NCohorts, NR, Ntypes)
        ReDim modmorbdstdet(NCohorts, NR, Ntypes)
        ReDim Factors(NCohorts, NR, Ntypes)
        ReDim NormFactors(NCohorts, NR, Ntypes)

        ReDim mortFactors(NCohorts, 18, 6, 2)

        ReDim mortFactorsInf(NCohorts, 2, 2)
        ReDim mortFactorsRespInf(NCohorts, 2, 2)

        ReDim TMMFratios(NCohorts, NR)
        ReDim AvgAgePerCohort(NCohorts)
        ReDim StdLifeExp(NCohorts, 2)

        ReDim LungCancerDist(NR, 17, 2)
        ReDim IHDDist(NR, 17, 2)
        ReDim StrokeDist(NR, 17, 2)
        ReDim COPDDist(NR, 17, 2)
        ReDim IHDmults(12, 2)
        ReDim StrokeMults(12, 2)

        ReDim GDSHI(NR)

        ReDim mortShiftFactorsDiarr(NCohorts, NR, 2)
        ReDim sird(3, 4, 2)

        ' Ntypes / 2 is floating division, turned into an integer bound because Option Strict is
        ' Off. 30 gives 15, but an odd count such as 31 gives 15.5, which rounds to even, 16.
        ReDim YLDtoYLLratio(NR, (Ntypes / 2), 2)
        ReDim YLDtoPOPratio(NR, 2)

        ReDim smodmordstdet(NCohorts, NR, Ntypes)
        ReDim smodmorbdstdet(NCohorts, NR, Ntypes)
        ReDim imodmorbdstdet(NCohorts, NR, Ntypes)

        ReDim modmordstdet2(NCohorts, NR, Ntypes)
        ReDim Factors2(NCohorts, NR, Ntypes)
        ReDim NormFactors2(NCohorts, NR, Ntypes)
        ReDim mortShiftFactorsDiarr2(NCohorts, NR, 2)
        ReDim TransitionInc(NCohorts, NR, Ntypes)

        ReDim HLSTUNTExp(NR)
        ReDim HLSTUNTExpShift(NR)

        ReDim SHLSTUNTHeight(NR)
        ReDim MortShiftI(NR)

        ReDim COOKSTRDDiff(NR, 2, 5)
        ReDim COOKSTLCDiff(NR, 2, 5)
        ReDim COOKSTIHDDiff(NR, 2, 12, 3)
        ReDim COOKSTSTDiff(NR, 2, 12, 3)

        Call LoadStAgeDst(StdAgeDst)

        ReDim MNfactors(NR)
        ReDim SAMfactors(NR)
        ReDim BMIfactorsM(NR)
        ReDim BMIfactorsF(NR)

        BMIOb = 30
        BMISTDPrp = 0.2

        ReDim BMIfullfactorsM(NR)
        ReDim BMIfullfactorsF(NR)

        ReDim SmokingFactors(NR, 2)
        ReDim ObesityFactors(NR, 2)

        ReDim popgdr(NR, 2)
        ReDim ipopgdr(NR, 2)
        ReDim iagedst(NCohorts, NR, 2)

        ReDim SmokingImpactFactors(NCohorts, NR, 2)
        ' Region comes before cohort here, the reverse of SmokingImpactFactors above. Keep the
        ' index order straight when moving values between them.
        ReDim HLSMOKINGIMPMALEI(NR, NCohorts) 'smoking impact factor male
        ReDim HLSMOKINGIMPFEMALEI(NR, NCohorts) 'smoking impact factor female
        ReDim SHLSMOKINGIMP(NR, 4, 2)
        ReDim SHLSTUNT(NR)
        ReDim ENSOLFUELShift(NR)
        ReDim HLSTUNTCHLShift(NR)
        ReDim SHLSTUNTCHLDDF(NR)
        ReDim VentFctI(NR)
        ReDim VentFctChI(NR)

        ReDim SDEATHMntlHealth(NR)
        ReDim SDEATHIntIj(NR)

        ReDim NeoNatMorshift(NR)
        ReDim MatMortshift(NR)
        ReDim MatMortTimeTr(NR)

        ReDim HIVIncShift(NR)
        ReDim HIVMortShift(NR)
        ReDim MalIncShift(NR)
        ReDim MalMortShift(NR)
        ReDim SHlHIVPrev(NR)
        ReDim SHlBedNets(NR)
        ReDim SHlHIVInc(NR)
        ReDim SHlHIVMort(NR)
        ReDim SHlMalShift(NR)
        ReDim CondomUseShift(NR)
        ReDim ARTShift(NR)
        ReDim SHLMalIncR(NR)
        ReDim SHlMalPrevR(NR)
        ReDim SHlMalMortR(NR)

        Dim r As Int32

        'The following values are the basis for a special decline for neonatal rates versus all other childhood/child death rates
        'when vaccination and other treatments work, the neonatal rate actually may not decline much faster (and in some cases)
        'actually decline more slowly than infant mortality rates overall. Thus we trundle the actual decline forward year by year

        'Added to Mort > model version 2.6
        ReDim HlChildstuntingshift(NR)
        'Child stunting ***********************

        '****************************************************

        Dim BASTCS As Single
        Dim SMOKTCSDD As Single = 0.04
        BASTCS = 0.1658
        Dim SMOKTCSFOR As Single = 0.03
        ReDim sMATMORTRATIO(NR)

        Dim rrDir As String = getRRTableName()

        ' Both branches fill the same four arrays, so later code sees one set of relative risks
        ' whichever table samrrsw selects.
        If samrrsw = 0 Then
            Call LoadRRs("MALNCHP", "OthCommumDis", rrOCD, rrDir)
            Call LoadRRs("MALNCHP", "Diarrhea", rrD, rrDir)
            Call LoadRRs("MALNCHP", "Malaria", rrM, rrDir)
            Call LoadRRs("MALNCHP", "RespInfec", rrRI, rrDir)
        Else
            Call LoadRRs("MALNCHPSAM", "OthCommumDis", rrOCD, rrDir)
            Call LoadRRs("MALNCHPSAM", "Diarrhea", rrD, rrDir)
            Call LoadRRs("MALNCHPSAM", "Malaria", rrM, rrDir)
            Call LoadRRs("MALNCHPSAM", "RespInfec", rrRI, rrDir)
        End If


        ' The stunting relative risks have no malaria set, unlike the malnutrition arrays above.
        Call LoadRRs("HLCHILDSTUNT", "OthCommumDis", rrOCD_Stunt, rrDir)
        Call LoadRRs("HLCHILDSTUNT", "Diarrhea", rrD_Stunt, rrDir)
        Call LoadRRs("HLCHILDSTUNT", "RespInfec", rrRI_Stunt, rrDir)
        Call LoadRRs("HLBMI", "CardioVasc", rrCV, rrDir)

        '******************************************************
        '***********Added for household environment********

        Call LoadRRs("SAN", "Diarrhea", rrSANDia, rrDir)
        Call LoadRRs("WATER", "Diarrhea", rrWATDia, rrDir)
        Call LoadRRs("ENSOLFUEL", "RespInfec", rrSFRI, rrDir)
        Call LoadRRs("ENSOLFUEL", "Respiratory", rrSFRD, rrDir)
        Call LoadRRs("ENVPM2PT5", "RespInfec", rrPM2RI, rrDir)

        '************Added for cooking stoves**********************
        '*******Multi-dimensional RRs calculator****************

        rrCOOKSTRI = New Generic.Dictionary(Of String, Single)
        rrCOOKSTRD = New Generic.Dictionary(Of String, Single)
        rrCOOKSTLC = New Generic.Dictionary(Of String, Single)
        rrCOOKSTIHD = New Generic.Dictionary(Of String, Single)
        rrCOOKSTST = New Generic.Dictionary(Of String, Single)
        Call LoadMultiDimRRs("COOKSTOVES", "RespInfec", rrCOOKSTRI, rrDir)
        Call LoadMultiDimRRs("COOKSTOVES", "Respiratory", rrCOOKSTRD, rrDir)
        Call LoadMultiDimRRs("COOKSTOVES", "Lung Cancer", rrCOOKSTLC, rrDir)
        Call LoadMultiDimRRs("COOKSTOVES", "IHD", rrCOOKSTIHD, rrDir)
        Call LoadMultiDimRRs("COOKSTOVES", "Stroke", rrCOOKSTST, rrDir)

        '****************Drivers*********************************
        rrCOOKSTRIDD = New Generic.Dictionary(Of String, Single)
        rrCOOKSTRDDD = New Generic.Dictionary(Of String, Single)
        rrCOOKSTLCDD = New Generic.Dictionary(Of String, Single)
        rrCOOKSTIHDDD = New Generic.Dictionary(Of String, Single)
        rrCOOKSTSTDD = New Generic.Dictionary(Of String, Single)
        ' The driver RRs always come from the fixed HealthProxDrivRRs table, not from rrDir, so
        ' the table chosen by getRRTableName does not apply to them.
        Call LoadMultiDimRRs("COOKSTOVES", "RespInfec", rrCOOKSTRIDD, "HealthProxDrivRRs")
        Call LoadMultiDimRRs("COOKSTOVES", "Respiratory", rrCOOKSTRDDD, "HealthProxDrivRRs")
        Call LoadMultiDimRRs("COOKSTOVES", "Lung Cancer", rrCOOKSTLCDD, "HealthProxDrivRRs")
        Call LoadMultiDimRRs("COOKSTOVES", "IHD", rrCOOKSTIHDDD, "HealthProxDrivRRs")
        Call LoadMultiDimRRs("COOKSTOVES", "Stroke", rrCOOKSTSTDD, "HealthProxDrivRRs")

        '**************************************
        Call LoadWHOLIMcodes()

        'Initialize the historical data matrix
        Call InitHistData(Ntypes)

        'Generate the single year of age base distribution @llDeaths(age,type,cohort,scen,sex)
        Call LoadInitData(modmordstdet)

        'AIDS HIV+, sick and deaths data
        Call HL_LoadAIDSData(context)

        Call LoadMorbidityDetail(modmorbdstdet)

        'Loads YLDs for each year and each region ********************
        Call LoadYLDtoYLLratio(YLDtoYLLratio)

        Call LoadYLDtoPOPratio(YLDtoPOPratio)
        'Loads Mortality factors for Low and Medium Income Countries with a hyperbolic age trend. For use in prediciton of health improvements
        Call LoadMortFactors(mortFactors)

        ' Loads historical mortality rates for a select number of diseases.  For use in prediciton of health improvements.
        Call LoadOthrMortFactors(sird)

        '***********************************************

        Call Load5yrDistributions(LowMortLimit, context)

        'Removes the J-curveshape from MOrTDET for some causes of death (It also places it in LOWMORT)
        Call AdjustJcurveShape(modmordstdet, LowMortLimit, Ntypes, 1, agedst)
        Call AdjustJcurveShape(modmordstdet, LowMortLimit, Ntypes, 2, agedst)

        ' Copied after the J-curve adjustment, so mordstDet starts as the adjusted table. Both
        ' arrays have identical bounds, so the flat copy of Length elements puts each value at the
        ' same indices. Because the values are Double, later edits to modmordstdet do not reach
        ' mordstDet.
        Array.Copy(modmordstdet, mordstDet, modmordstdet.Length)

        '****************************************************

        Call LoadSmkingShiftFctrs(SmokingFactors, context)

        ' The bounds are upper bounds, so the last dimension has 13 entries. Any earlier contents
        ' are discarded.
        SHLSMOKING = New Single(NR, 2, 12) {}

        'Smoking Forecast by group *****

        Call LoadSmokingHist(context)
        ' These are re-created after LoadSmokingHist, so anything that call wrote into them would
        ' be cleared. They start at zero for FindSmokingGroup.
        ReDim SMOKINGGRP(NR, 2)
        ReDim SMOKINGPEAKYR(NR, 2)
        ReDim SMOKINGEXPREG(NR, 4, 2) ' SMOKINGTRANCOEFF(r, 0 For datagrp, H4 & Target Value)
        ReDim SMOKINGTIME(NR, 2)
        ReDim SMOKINGTRANCOEFF(NR, 4, 2)
        Call FindSmokingGroup(10, context)


        '****************************
        Call LoadBMIShiftFctrs(BMIfullfactorsM, BMIfullfactorsF, context)
        Call LoadObShiftFctrs(ObesityFactors, context)

        ' Bounds are read once here for the whole run, and the variable is looked up twice per
        ' name.
        TCSMax = context.GetVariable("hlsmokingtcs").Max
        TCSMin = context.GetVariable("hlsmokingtcs").Min
        SmokingMax = context.GetVariable("HLSMOKING").Max
        SmokingMin = context.GetVariable("HLSMOKING").Min
        ObesityMax = context.GetVariable("HLOBESITY").Max
        ObesityMin = context.GetVariable("HLOBESITY").Min
        '******************************************************************

        Call SmokingImpactInit()
        Call MaternalMortalityshift(context)
        Call HIVPrevIncShift(context)
        Call HIVMortRPrevShift(context)
        Call HIVCondomUseShift(context)
        Call HIVARTShift(context)
        ' These snapshots are taken after the HIV shift routines above, so they hold whatever
        ' those calls leave. A count of NR + 1 copies indices 0 through NR, and a shorter source
        ' array raises an error.
        Array.Copy(HLHIVPREV, SHlHIVPrev, NR + 1)
        Array.Copy(HLHIVINC, SHlHIVInc, NR + 1)
        Array.Copy(HLHIVMORT, SHlHIVMort, NR + 1)

        Array.Copy(HLBEDNETS, SHlBedNets, NR + 1)

        ' Region 0 is never filled by this loop.
        For r = 1 To NR
            'DC 2001-parasit > HLMALARIAINC *******************************************
            'malaria incidence per population
            SHLMalIncR(r) = AMAX(0.000001, HLMALARIAINC(r) / POP(r))
            SHlMalPrevR(r) = HLMALARIAPREV(r) / POP(r)

            SHlMalMortR(r) = HLMALARIAMORT(r) / POP(r)

        Next r

        Call LoadAvgAgeAndStdLifeExp()

        Call LoadMortSubTypeDistributions(context)

        Dim INFMORTALITY As Single

        For r = 1 To NR

            ' Historic runs use the 1960 relation, other runs the most recent one.
            If context.HistoricMode Then
                Call XYTABL("Infant Mortality Rate Versus Neonatal Mortality Rate (1960) Linear", INFMOR(r), INFMORTALITY, context)
            Else
                Call XYTABL("Infant Mortality Rate Versus Neonatal Mortality Rate (MOSTRECENT) Linear", INFMOR(r), INFMORTALITY, context)
            End If

            ' This is the gap between the observed neonatal rate and the rate the table expects
            ' for this infant rate. For example, 30 observed against 25 from the table gives a
            ' shift of 5, and the shift can be negative.
            NeoNatMorshift(r) = NEONATMOR(r) - INFMORTALITY

        Next r

        ' Called last, so the yearly run starts only after every table above is sized and loaded.
        Call ifsHealthAllYears(context)

    End Sub

End Module
