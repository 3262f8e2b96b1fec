' Holds the infrastructure model's shared state as module-level arrays indexed by country, and
' sets up household water and sanitation for the first forecast year. The first-year routine sizes
' the water and sanitation arrays by country, service level (1 to 5) and location. It loads
' scenario growth rates when not in historic mode and fills service lifetimes. For each country it
' predicts urban and rural service-level shares from income per capita, adult education and
' poverty with fractional logit functions, and keeps the gap to observed shares as a shift. It
' then seeds the tracking arrays with observed values, clears target state and calls the all-years
' routine, which starts from this state.
Option Strict Off
Imports IFs.Data

<IFsModel("Infrastructure")>
Partial Public Module Infrastructure
  Private TbName As String

  Private MOBILshift() As Single
  Private BROADshift() As Single
  Private ICTIndexShift() As Single

  Private SComputers(,) As Single
  Private SICTIntNetHH(,) As Single
  Private SPENDshift() As Single
  Private SICTBroadExp(,) As Single
  Private ICTBroadExpShift() As Single
  Private ICTSpendExpShift() As Single
  Private ICTBroadGRExp() As Single?
  Public ICTBroadExp() As Single
  Public SINFRAELEC() As Single
  Public SINFRAROAD() As Single
  Public SINFRANET() As Single
  Public SINFRATELEOLD() As Single
  Public SINFRAINDTRAD() As Single
  Public SINFRAINDICT() As Single
  Public SSINFRAINDICT() As Single
  Public SINFRAINDTRADDEM() As Single
  Public SINFRAINDICTDEM() As Single
  Public SSINFRAINDICTDEM() As Single
  Public SSANITATION(,) As Single
  Public SWATSAFE(,) As Single
  Public SANITATIONShift(,) As Single
  Public WATSAFEShift(,) As Single
  Public SANITATION2(,) As Single
  Public SANITATIONShift2(,) As Single
  Public WATSAFE2(,) As Single
  Public WATSAFEShift2(,) As Single
  Public sssanitation(,) As Single

  Public iWatSafeNone() As Single
  Public iSanitationHH() As Single
  Public DeppcntWS() As Double
  Public sHHSIZEWS() As Single
  Public WATWASTETREATGR() As Single
  Public SWATWASTETREAT() As Single
  Public sWATWASTE() As Single
  Public WatWasteTreatShift() As Single
  Public iWatWasteTreatCost() As Single

  Public WatSafeGR(,) As Single
  Public SanitationGR(,) As Single
  Public PreMultWATWASTE() As Single
  Public WatWasteColShift() As Single

  Public SANITATIONBF(,) As Single
  Public WatSafeBF(,) As Single
  Public sSanitationBF(,) As Single
  Public sWatSafeBF(,) As Single
  Public iSanitation(,) As Single
  Public WATWASTEBF() As Single
  Public PreMultWATWASTEBF() As Single
  Public WatWasteTreatBF() As Single

  Public sWATSAFEPreMult(,) As Single
  Public sSanitationPreMult(,) As Single
  Public sPreBudSanitation(,) As Single
  Public sPreBudWATSAFE(,) As Single

  Private sInfraBudImpact() As Double
  Private sInfraBudImpact_WatSanNew() As Double
  Private ExtraFundTotal() As Double
  Private TotalDemandFromCandidates() As Double
  Private ExtraFundUsed() As Double
  Private ExtraFundAllocated(,) As Double
  Private ENSOLFUELShift() As Single
  Public ENSOLFUELI() As Single
  Public INFRAINVESTNEWBF(,) As Single
  Public INFRAINVESTMAINTBF(,) As Single
  Public sENSOLFUEL() As Single
  Public WATERFILTEREDI(,) As Single
  Private LandIrAreaEquipResid() As Single
  Private PreMULTINFRAELECACC(,) As Single
  Private PreMultLANDIRAREAEQUIP() As Single
  Private PreMultINFRAROAD() As Single
  Private PreMultINFRAROADPAVEDPCNT() As Single
  Private PreMultINFRATELE() As Single
  Private PreMultEnElecShrEnDem() As Single
  Private PreMultINFRAELECTRANLOSS() As Single
  Private INFRAROADRUnConstrained() As Single?
  Private INFRAELECGENCAPRUnConstrained() As Single?
  Private EnDemDFRI() As Single
  Private sINFRAROADRAI() As Single
  Private sINFRAROADDEM() As Single
  Private sDesiredINFRAELECACCTotal() As Single
  Private sINFRAELECGENCAP() As Single
  Private sInfraElecGenCapTot() As Single
  Private sinfraroadpavedpcnt() As Single
  Private SICTMobil() As Single
  Private SICTBroad() As Single
  Private SICTBroadMobil() As Single
  Private SMobil(,) As Single
  Private SBroadMobil(,) As Single
  Public SBroad(,) As Single
  Private sPreBudINFRAROAD() As Single
  Private sPreBudINFRATELE() As Single
  Private sPreBudINFRAELECGENCAP() As Single
  Private slandirareaequip() As Single
  Private sHHSIZE() As Single
  Private trgtINFRAROADRAI() As Single
  Private iINFRAROADRAI() As Single
  Private iICTMOBIL() As Single
  Private iICTBroad() As Single
  Private iICTBROADMOBIL() As Single
  Private iINFRAElecACC(,) As Single
  Private iINFRATELE() As Single
  Private iLandIrCost() As Single
  Private iInfraelecadjfact() As Single?
  Private iINFRAELECCONSPRODRATIO() As Single
  Private iINFRAELECCON4RATIO() As Single
  Private iINFRAELECPROD4RATIO() As Single
  Private iFossilshare() As Single
  Private iNonFossilshare() As Single
  Private INFRAROADRAIShift() As Single
  Private INFRAELECGenCapShift() As Single
  Private INFRAELECTRANLOSSShift() As Single
  Private INFRARoadPavedPcntShift() As Single
  Private INFRAELECACCShift(,) As Single
  '------ICT MODEL VARIABLES---------ICT MODEL VARIABLES------
  ''' <summary>
  ''' ICT Computer shift which is equal to zero at the first year after adjusting for observations (or model)
  ''' </summary>
  Private ICTComputerShift() As Single
  ''' <summary>
  ''' ICT internet shift variable which is equal to zero at the first year after adjusting for observations (or model)
  ''' </summary>
  Private ICTIntNetHHShift() As Single
  ''' <summary>
  ''' BroadMobil Shift variable which is equal to zero at the first year after adjusting for observations (or model)
  ''' </summary>
  Private BroadMOBILshift() As Single
  '------Teledensity Model Variables----------------------------

  ''' <summary>
  ''' Teledensity (sum of fixed line and mobile teledensity) saturation level for a range of low and high income countries..
  ''' This is the maximum level of teledensity that the model's equaiton will allow the level of teledensity to reach.
  ''' </summary>
  Private TeleDensSaturation() As Single
  ''' <summary>
  ''' This variable represents the maximum teledensity growth rate for the teledensity equation (see TeleDens subroutine)
  ''' </summary>
  Private InfraTeleGRMax() As Single
  Public InfraTeleGR() As Single?
  '------Other Variables----------------------------

  ''' <summary>
  ''' Temporary variable used to calculate road density in a country (IF road network is na, value is set equal to ), based on GDP density and total road density equations
  ''' </summary>
  Private RoadDensShift() As Single
  Private RoadDensRI() As Single
  Private TeleDensRI() As Single
  Private InfraElecRI() As Single
  Private InfraNetRI() As Single
  Private Deppcnt() As Double
  Private InfraElecTranLossGR() As Single?
  ''' <summary>
  ''' Calculated growth rate for internet subscribers in the ICT model
  ''' </summary>
  Public ICTMobilGR() As Single?
  Public ICTBroadGR() As Single?
  Public ICTBroadMobilGR() As Single?
  Private sInfraRoadPavedPcntR() As Single?
  Private InfraRoadGR() As Single?
  Private InfraRoadPavedPcntGR() As Single?
  Private InfraElecGenCapGR() As Single?
  Private LandIrAreaEquipGR() As Single?
  Private SINFRATELE() As Double
  Private SSINFRATELE() As Double
  Private INFRATELEMin() As Single
  Private sgdpp() As Single
  Private sLANDAREA() As Single
  Private sGDPPCP() As Single
  '------Regional Disaggregation Variables----------------------------
  Private InfraElecGR() As Single
  Private EnElecShrEnDemGR() As Single?
  Private sENELECSHRENDEM() As Single
  Public SEnDem() As Single
  Private sGDSInfraInvest() As Single
  Private GDSInfraBox() As Double
  Private iextmaposnconvtimeenelecshr() As Single
  Private iextmafuncenelecshr() As Single
  '------Other Variables----------------------------


  Private InfraRoadBF() As Single
  Private InfraRoadPavedPcntBF() As Single
  Private INFRAROADRAIBF() As Single
  Private sINFRAROADBF() As Single
  Private sInfraRoadPavedPcntBF() As Single
  Private sInfraRoadRAIBF() As Single
  Private sInfraRoadPavedPcntRBF() As Single?
  Private InfraElecGenCapBF() As Single
  Private infraelecaccbf(,) As Single
  Private sInfraElecGenCapBF() As Single
  Private sINFRAELECACCBF(,) As Single
  Private InfraElecGenCapGRBF() As Single?
  Private sInfraElecGenCapTotBF() As Single
  Private ICTMobilBF() As Single
  Private ICTBroadBF() As Single
  Private ICTBroadMobilBF() As Single
  Private sICTMobilBF() As Single
  Private sICTBroadBF() As Single
  Private sICTBroadMobilBF() As Single
  Private ICTMobilGRBF() As Single?
  Private ICTBroadGRBF() As Single?
  Private ICTBroadMobilGRBF() As Single?
  Private sMobilBF(,) As Single
  Private sBroadBF(,) As Single
  Private SBroadMobilBF(,) As Single
  Private sDesiredINFRAELECACCTotalBF() As Single
  Private EnElecShrEnDemGRBF() As Single?
  Private EnElecShrEnDemBF() As Single
  Private sENDEMSH() As Single
  Private iInfraInvestNewPubShr(,) As Single
  Private InfraRoadGRShift() As Single


  Private sINCOMELT1CS_Pcnt As Single
  '------Other Variables----------------------------
  Private cVal As Single
  Private Prediction As Single
  Private Prediction1 As Single
  Private IncomeDensityLand As Single?
  Private TotalRoadsDensityPop As Single?

  Private infraroadraicalc As Single
  Private TeleDens As Single
  Private mobilVal As Single
  Private BroadVal As Single
  Private BroadMobilVal As Single
  Private ENVPREC() As Single
  Private GDPPCPGR() As Single
  ''' <summary>
  ''' Sanitation shift per country, service level and location: the observed first-year share minus
  ''' the share predicted by the fractional logit. Only locations 1 and 2 are filled, so location 3
  ''' keeps the zero left by ReDim.
  ''' </summary>
  Private SanitHHShift(,,) As Single
  ''' <summary>
  ''' Water shift, laid out and filled the same way as SanitHHShift: observed share minus predicted
  ''' share, for locations 1 and 2 only.
  ''' </summary>
  Private WATERHHShift(,,) As Single
  ''' <summary>
  ''' Copy of the observed first-year water shares for locations 1 and 2, taken while the shifts are
  ''' computed.
  ''' </summary>
  Private iWaterHH(,,) As Single
  Private iSANITHH(,,) As Single
  Public sWaterHH(,,) As Single
  Public sSanitHH(,,) As Single
  ''' <summary>
  ''' Service lifetimes indexed by service level 0 to 5. Only the levels assigned in the first-year
  ''' routine are nonzero, and every other slot stays 0.
  ''' </summary>
  Private waterhhlifelowcost() As Single
  Private waterhhlifehighcost() As Single

  Private sanithhlifelowcost() As Single
  Private sanithhlifehighcost() As Single
  Private Loc_Str As String
  Private Deppcnt2 As Single
  Private sWatSafeThousands As Single
  Private Poverty As Single
  Private WaterHH2(,,) As Single
  Private WaterHHShift2(,,) As Single
  Private SanitHH2(,,) As Single
  Private SanitHHShift2(,,) As Single
  Private WaterHHBF(,,) As Single
  Private SanitHHBF(,,) As Single
  Private WaterHHInvestCapBF(,,) As Single
  Private WaterHHInvestMaintBF(,,) As Single
  Private SanitHHInvestCapBF(,,) As Single
  Private SanitHHInvestMaintBF(,,) As Single
  Private SanitHH_Funding_Gap(,,) As Single
  Private WaterHH_Funding_Gap(,,) As Single
  Private sSANITHHModel(,,) As Single
  Private WaterHHGR(,,) As Single
  Private SanitHHGR(,,) As Single
  Private sSANITHHModelPlus(,,) As Single
  Private sWATERHHModelPlus(,,) As Single
  Private sWATERHHModel(,,) As Single
  Private sInfraBudImpactByType(,) As Single
  Private sWaterHHBF(,,) As Single
  Private sSanitHHBF(,,) As Single
  ''' <summary>
  ''' The nullable start values and the integer start years below are cleared together in the first
  ''' year. Nothing for a value and 0 for a year both mean that no target start has been recorded.
  ''' </summary>
  Private WaterHHSafeTrgtStartValue(,) As Single?
  Private SANITHHSafeTrgtStartValue(,) As Single?
  Private WaterHHSafeTrgtStartYr(,) As Integer
  Private SANITHHSafeTrgtStartYr(,) As Integer
  Private WaterHHBasicTrgtStartValue(,) As Single?
  Private SanitHHBasicTrgtStartValue(,) As Single?
  Private WaterHHBasicTrgtStartYr(,) As Integer
  Private SanitHHBasicTrgtStartYr(,) As Integer
  ''' <summary>
  ''' Sized when the module is initialized, using the value NR has at that moment, unlike the arrays
  ''' that are ReDim'd inside the first-year routine.
  ''' </summary>
  Private ssINFRAELECACC(NR, 3) As Single
  Public sINFRAELECACC(NR, 3) As Single
  ''' <summary>
  ''' Set to 75 here and set to the same value again at the start of each first-year call.
  ''' </summary>
  Private watsanconv As Single = 75.0F
  Public PrevsErrorSub As String = ""
  ''' <summary>
  ''' Odds for the five service levels, with index 0 unused. Indexes 1 to 4 come from exp of a
  ''' fitted log-odds, and index 5 is the reference level with odds fixed at 1.
  ''' </summary>
  Private OddRat(5) As Single?

  ''' <summary>
  ''' Reads observed shares from WATERHH and SANITHH for locations 1 to 3, so those must be loaded
  ''' first. NLocation must be at least 3, or the copy loops go out of range.
  ''' </summary>
  Public Sub IFsInfraWATSANNewFirstYear(ByVal context As IForecastContext)
    ' Prefix for sErrorSub, which is rebuilt for each country so that an error report can name the
    ' routine, the year and the country.
    Dim ErrorString As String = "IFsInfraWatSanNew1: "
    Dim K As Integer
    Dim Tempd As Single?
    Dim Temph As Integer
    Dim Oddr As Single
    Dim sGDPPC As Single
    Dim sEdyrsAg25 As Single
    Dim Temp2 As Integer
    Dim Temp1 As Single?

    ' Puts the conversion value back to 75 on every call, matching the field initializer.
    watsanconv = 75.0#

    ' ReDim drops any earlier contents, so a repeated first-year call starts every array from
    ' zeros. Service level 0 is never used.
    ReDim SanitHHShift(NR, 5, NLocation)
    ReDim WATERHHShift(NR, 5, NLocation)
    ReDim iWaterHH(NR, 5, NLocation)
    ReDim iSANITHH(NR, 5, NLocation)
    ReDim WaterHHSafeTrgtStartValue(NR, NLocation)
    ReDim SANITHHSafeTrgtStartValue(NR, NLocation)
    ReDim WaterHHSafeTrgtStartYr(NR, NLocation)
    ReDim SANITHHSafeTrgtStartYr(NR, NLocation)
    ReDim WaterHHBasicTrgtStartValue(NR, NLocation)
    ReDim SanitHHBasicTrgtStartValue(NR, NLocation)
    ReDim WaterHHBasicTrgtStartYr(NR, NLocation)
    ReDim SanitHHBasicTrgtStartYr(NR, NLocation)
    ReDim sWaterHH(NR, 5, NLocation)
    ReDim sSanitHH(NR, 5, NLocation)

    ' The lifetime tables span levels 0 to 5 and are not split by country.
    ReDim waterhhlifelowcost(5)
    ReDim waterhhlifehighcost(5)
    ReDim sanithhlifelowcost(5)
    ReDim sanithhlifehighcost(5)

    ReDim WaterHH2(NR, 5, NLocation)
    ReDim WaterHHShift2(NR, 5, NLocation)
    ReDim SanitHH2(NR, 5, NLocation)
    ReDim SanitHHShift2(NR, 5, NLocation)
    ReDim WaterHHBF(NR, 5, NLocation)
    ReDim SanitHHBF(NR, 5, NLocation)
    ReDim WaterHHInvestCapBF(NR, 5, NLocation)
    ReDim WaterHHInvestMaintBF(NR, 5, NLocation)
    ReDim SanitHHInvestCapBF(NR, 5, NLocation)
    ReDim SanitHHInvestMaintBF(NR, 5, NLocation)
    ReDim SanitHH_Funding_Gap(NR, 5, NLocation)
    ReDim WaterHH_Funding_Gap(NR, 5, NLocation)
    ReDim sSANITHHModelPlus(NR, 5, NLocation)
    ReDim sWATERHHModelPlus(NR, 5, NLocation)
    ReDim sWATERHHModel(NR, 5, NLocation)
    ReDim sWaterHHBF(NR, 5, NLocation)
    ReDim sSanitHHBF(NR, 5, NLocation)

    ReDim sSANITHHModel(NR, 5, NLocation)
    ReDim WaterHHGR(NR, 5, NLocation)
    ReDim SanitHHGR(NR, 5, NLocation)
    ' In historic mode no growth rates are loaded, and WaterHHGR and SanitHHGR keep the zeros from
    ' ReDim.
    If Not context.HistoricMode Then
      LoadGrowthRatesThreeDim("WATERHHGR", WaterHHGR, context)
      LoadGrowthRatesThreeDim("SANITHHGR", SanitHHGR, context)
    End If

    ' Level 1 has no lifetime for any table. Water low-cost level 2 and water high-cost levels 1
    ' to 3 also stay 0, as does sanitation high-cost levels 1 to 3.
    waterhhlifelowcost(5) = WATERHHLIFEPIPED 'piped in dwelling
    waterhhlifehighcost(5) = WATERHHLIFEPIPED 'piped in dwelling
    waterhhlifelowcost(4) = WATERHHLIFEDUGWELL 'dug well
    waterhhlifehighcost(4) = WATERHHLIFEBOREHOLETUBEWELL 'wells/tube wells
    waterhhlifelowcost(3) = WATERHHLIFEDUGWELL 'dug well
    sanithhlifelowcost(5) = SANITHHLIFESST 'sst
    sanithhlifehighcost(5) = SANITHHLIFESST 'sst
    sanithhlifelowcost(4) = SANITHHLIFEPITLATRINEBASIC 'pit latrine
    sanithhlifehighcost(4) = SANITHHLIFEPITLATRINEBASIC 'pit latrine
    sanithhlifelowcost(3) = SANITHHLIFEPITLATRINEBASIC
    sanithhlifelowcost(2) = SANITHHLIFEPITLATRINETRAD
    For K = 1 To NR
      ' Labels the current country and year, so a failure inside the logit calls can be traced.
      sErrorSub = ErrorString & ": Yr (" & IY & "): Country: " & GRPS(1, K)

      ' The poverty headcount used depends on the constant-dollar base year and is turned into a
      ' percent of population. For example, 5 in poverty over a population of 50 gives Poverty =
      ' 10.
      If ConstantDollarsYear = 2011 Then
        Poverty = INCOMELT190LN(K) / POP(K) * 100.0F   'I HAVE MODIFIED THIS IFS 6.76
      Else
        Poverty = INCOMELT215LN(K) / POP(K) * 100.0F   'I HAVE MODIFIED THIS IFS 6.76
      End If
      ' These three inputs, with Poverty, feed every logit call for this country, both urban and
      ' rural and both water and sanitation.
      sGDPPC = GDPPCP(K)
      sEdyrsAg25 = EDYRSAG25(K, 3)


      ' Only urban (1) and rural (2) are modelled. Location 3 is handled only by the copy loops
      ' below.
      For Temph = 1 To 2
        If Temph = 1 Then Loc_Str = "Urban"
        If Temph = 2 Then Loc_Str = "Rural"
        ' AnalFunc evaluates the named function and returns its value in the shared field cVal.
        ' Each call overwrites cVal, so the odds must be taken before the next call.
        AnalFunc("Water Services, Fractional Logit, Surface Water, " & Loc_Str, {sGDPPC, sEdyrsAg25, Poverty}, cVal,
                 {"GDPPCP", "Educ25", "Poverty"}, context)
        OddRat(1) = Math.Exp(cVal)
        AnalFunc("Water Services, Fractional Logit, Unimproved Source, " & Loc_Str, {sGDPPC, sEdyrsAg25, Poverty}, cVal,
                 {"GDPPCP", "Educ25", "Poverty"}, context)
        OddRat(2) = Math.Exp(cVal)
        AnalFunc("Water Services, Fractional Logit, Limited Service, " & Loc_Str, {sGDPPC, sEdyrsAg25, Poverty}, cVal,
                 {"GDPPCP", "Educ25", "Poverty"}, context)
        OddRat(3) = Math.Exp(cVal)
        AnalFunc("Water Services, Fractional Logit, Basic Service, " & Loc_Str, {sGDPPC, sEdyrsAg25, Poverty}, cVal,
                 {"GDPPCP", "Educ25", "Poverty"}, context)
        OddRat(4) = Math.Exp(cVal)
        ' The reference level has log-odds 0, so its odds are exactly 1.
        OddRat(5) = 1

        ' Starts at 1 to count the reference level's odds, then adds levels 1 to 4. The result is
        ' the softmax denominator.
        Temp1 = 1.0#
        For Temp2 = 1 To 4
          Temp1 += OddRat(Temp2)
        Next Temp2
        ' The floor of 0.001 keeps the divisor positive before the shares are divided by it.
        Temp1 = AMAX(0.001, Temp1)
        For Temp2 = 1 To 5
          ' Predicted share in percent, clamped to 0..100. For example, if all four cVal are 0,
          ' every odds is 1, the sum is 5 and each level gets 20. An observed share of 35 then
          ' gives a shift of 15.
          Tempd = AMAX(AMIN(100.0F, OddRat(Temp2) / Temp1 * 100.0F), 0)
          ' The shift is positive when observed coverage is above the model's prediction. This
          ' lets later predictions be adjusted by the first-year gap.
          WATERHHShift(K, Temp2, Temph) = WATERHH(K, Temp2, Temph) - Tempd
          'bfERROR BF
          iWaterHH(K, Temp2, Temph) = WATERHH(K, Temp2, Temph)
        Next Temp2
      Next Temph

      ' Copies the observed shares into the demand array for all three locations, including
      ' location 3, which has no logit prediction.
      For Temph = 1 To 3
        For Temp2 = 1 To 5
          WATERHHDEM(K, Temp2, Temph) = WATERHH(K, Temp2, Temph)
        Next Temp2
      Next Temph

      ' Copies the same observed values into the demand array again. It also seeds the
      ' base-forecast, model and model-plus tracking arrays, so all of them start equal to the
      ' observed data.
      For Temph = 1 To 3
        For Temp2 = 1 To 5
          WATERHHDEM(K, Temp2, Temph) = WATERHH(K, Temp2, Temph)
          WaterHHBF(K, Temp2, Temph) = WATERHH(K, Temp2, Temph)
          sWATERHHModel(K, Temp2, Temph) = WATERHH(K, Temp2, Temph)
          sWATERHHModelPlus(K, Temp2, Temph) = WATERHH(K, Temp2, Temph)
          sWaterHHBF(K, Temp2, Temph) = WATERHH(K, Temp2, Temph)
        Next Temp2
      Next Temph

      ' Sanitation follows the same steps as water, using its own function names for open
      ' defecation, unimproved, limited and basic services.
      For Temph = 1 To 2
        If Temph = 1 Then Loc_Str = "Urban"
        If Temph = 2 Then Loc_Str = "Rural"
        AnalFunc("Sanitation Services, Fractional Logit, Open Defecation, " & Loc_Str, {sGDPPC, sEdyrsAg25, Poverty}, cVal,
                 {"GDPPCP", "Educ25", "Poverty"}, context)
        OddRat(1) = Math.Exp(cVal)
        AnalFunc("Sanitation Services, Fractional Logit, Unimproved Services, " & Loc_Str, {sGDPPC, sEdyrsAg25, Poverty},
                 cVal, {"GDPPCP", "Educ25", "Poverty"}, context)
        OddRat(2) = Math.Exp(cVal)
        AnalFunc("Sanitation Services, Fractional Logit, Limited Service, " & Loc_Str, {sGDPPC, sEdyrsAg25, Poverty}, cVal,
                 {"GDPPCP", "Educ25", "Poverty"}, context)
        OddRat(3) = Math.Exp(cVal)
        AnalFunc("Sanitation Services, Fractional Logit, Basic Service, " & Loc_Str, {sGDPPC, sEdyrsAg25, Poverty}, cVal,
                 {"GDPPCP", "Educ25", "Poverty"}, context)
        OddRat(4) = Math.Exp(cVal)
        OddRat(5) = 1

        ' Uses the Single Oddr as the denominator here, where the water block used the nullable
        ' Temp1. It starts at 1 for the reference level in the same way.
        Oddr = 1.0F
        For Temp2 = 1 To 4
          Oddr += OddRat(Temp2)
        Next Temp2
        Oddr = AMAX(0.001, Oddr)
        For Temp2 = 1 To 5
          Tempd = AMAX(AMIN(100.0F, OddRat(Temp2) / Oddr * 100.0F), 0)
          ' The sanitation shift is the observed share minus the predicted percentage, kept per
          ' level for urban and rural.
          SanitHHShift(K, Temp2, Temph) = SANITHH(K, Temp2, Temph) - Tempd
          'bfERROR BF
          iSANITHH(K, Temp2, Temph) = SANITHH(K, Temp2, Temph)
        Next Temp2
      Next Temph

      ' Seeds the sanitation demand, base-forecast and model tracking arrays with the observed
      ' shares for locations 1 to 3.
      For Temph = 1 To 3
        For Temp2 = 1 To 5
          SANITHHDEM(K, Temp2, Temph) = SANITHH(K, Temp2, Temph)
          SanitHHBF(K, Temp2, Temph) = SANITHH(K, Temp2, Temph)
          sSANITHHModel(K, Temp2, Temph) = SANITHH(K, Temp2, Temph)
          sSANITHHModelPlus(K, Temp2, Temph) = SANITHH(K, Temp2, Temph)
          sSanitHHBF(K, Temp2, Temph) = SANITHH(K, Temp2, Temph)
        Next Temp2
      Next Temph

      ' Clears every safe and basic target start for both services in locations 1 to 3, so no
      ' target is treated as already begun.
      For Temph = 1 To 3
        WaterHHSafeTrgtStartValue(K, Temph) = Nothing
        SANITHHSafeTrgtStartValue(K, Temph) = Nothing
        WaterHHSafeTrgtStartYr(K, Temph) = 0
        SANITHHSafeTrgtStartYr(K, Temph) = 0
        WaterHHBasicTrgtStartValue(K, Temph) = Nothing
        SanitHHBasicTrgtStartValue(K, Temph) = Nothing
        WaterHHBasicTrgtStartYr(K, Temph) = 0
        SanitHHBasicTrgtStartYr(K, Temph) = 0
      Next Temph

    Next K
    ' Runs only after every country has its shifts, copies and cleared targets. The all-years
    ' routine therefore begins from the completed first-year state.
    IFsInfraWATSANNewAllYears(context)


  End Sub
End Module
