' Declares the Agriculture model as a partial module with two Configure overloads, each bound by
' attribute to an agriculture stage, plus a large set of module-level arrays and scalars. Module
' fields are shared for the program's lifetime and are visible to every declaration of the same
' partial module. Fields marked Public can also be read from other modules. Arrays declared
' without bounds stay Nothing until code allocates them.
Imports IFs.Data

<IFsModel("Agriculture")>
Partial Public Module Agriculture

#Region " Configure Rebuild "

  ''' <summary>
  ''' The attribute binds this overload to the rebuild agriculture stage. The IRebuildContext
  ''' parameter type separates it from the forecast overload. Its body runs no statements.
  ''' </summary>
  <IFsModelInit(ExecutionStage.RebuildAgriculture)>
  Public Sub Configure(context As IRebuildContext)

  End Sub

#End Region

#Region " Configure Forecast "

  ''' <summary>
  ''' The attribute binds this overload to the forecast stage, chosen by the IForecastContext
  ''' parameter type. It runs no statements either.
  ''' </summary>
  <IFsModelInit(ExecutionStage.ForecastAgriculture)>
  Public Sub Configure(context As IForecastContext)

  End Sub

#End Region


#Region " Module Variables "

  ''' <summary>
  ''' This array is Public, so code outside the module can read or reassign it.
  ''' </summary>
  Public SENVYLCHG() As Single
  Dim MeatAndFishActPredRat() As Single
  ''' <summary>
  ''' When one As clause follows several names in a Dim, every name takes that type, so all four are
  ''' two-dimensional Single arrays.
  ''' </summary>
  Dim FeedToFoodRatI(,), IndToFoodRatI(,), FManToFoodRatI(,), AgLossTransToFoodRatI(,) As Single
  Dim MILKEGGSTOMEATI(), MeatToMeatFishRatI() As Single
  Dim ProtToCalRatI(,), GramsToCalRatI(,), AGPppl(,) As Single
  Dim AGPMILKEGGSppl(), AQUACULppl(), AGFISHCATCHppl() As Single
  Dim aglossconsperci(,) As Single
  Dim AgFishCatchI(), WM(), WX() As Single
  Dim CLPCShift(,) As Single
  Dim SMalnPopP(), SMeatToMeatFishShift(), iyieldint(), YLLim(), AGTECr(), SYLLim(), HHShrGDPI() As Single
  Dim IrrigationYieldAdj(), IrrigatedCropland(), NonIrrigatedCropland(), IrrigatedYield(), NonIrrigatedYield(), IrrigatedPortionCropland() As Single
  Dim Ildc(), iMTARIFFTAXRAg() As Single
  Dim SFSTOCK(,), XKAVE(,), mkave(,) As Single
  Dim satk(), cD(), INDEMK(), CLdI(), scld() As Single
  Dim xsf(,), msf(,) As Single
  Dim ZSF(), CSF(), FSF() As Single
  Dim xsfi(,), msfi(,) As Single
  Dim ZSFI(), CSFI(), FSFI(), SIALK(), SRETR(), SKAG() As Single
  ''' <summary>
  ''' Both arrays are Public and fixed at rank two, so any ReDim must give two bounds.
  ''' </summary>
  Public sld(,), ssld(,) As Single
  Dim LDI(,) As Single
  Dim slvhrd(), swapi(), byl() As Single
  Dim SFPRI(,) As Single
  Dim SINAG(), SINAGR(), iyl() As Single
  Public syl() As Single
  Dim sZSFI(), GlobalSurDefRate(), WTFoodType() As Single
  Dim SAGX(,), CumStkNegOK(,), SCumStkNegOK(,) As Single
  Dim SGlobalSurDefRate(), YlShift(), SBalanceForYl(), YlGrowth(), STGRYL(), sclavf(), SCLAVL(), RETRI(), tgryli(), yladj() As Single
  Dim sbalance(,) As Single
  Dim sbalancelv(), AGReturn() As Single
  Dim AGReturnI(,) As Single
  Dim MAFPRI() As Single
  Dim sfprofitr(,) As Single
  Dim SGLDCAP(), SINAGRI() As Single
  Dim SSFProfitR(,), AGLOSSTRANSI(,) As Single
  Dim landsat(), landsat2(), SYIELDINT() As Single
  Dim XPriceTermLag(,), MPriceTermLag(,) As Single
  Dim lvhrg(), WatUsePCI(), CropPCI(), MProdCostI() As Single
  Dim cumstk(,), scumstk(,), sho(,), sagdem(,) As Single
  Dim labagi(), alpha(), SAGTEC(), calactpredrat(), meatactpredrat(), lvcfr(), fedreq(), fedreqm(), meatmaxr(), slvhrdxbase() As Single
  Public SAGP(,) As Single
  Public SAGPTOT(), SFDEMTOT() As Single
  Dim caldgr(), UrbLandI(), nlvherd(), mfprateagi(), INAGI() As Single
  Dim mulst(,) As Single
  Dim SLDGR(), sagpcr(), fishdemipc(), GDPPCPI(), MaxLandExpansionI(), spopi(), Saquacul() As Single
  Dim surpdef(,), scountryextrasurdef(,) As Single
  Dim swxc(), swmd(), CLPCCUM(), MARKUP(), COSTI() As Single
  Dim XKAVMAX(,), MKAVMax(,) As Single
  Dim SYlImpactWatPrice() As Single
  ''' <summary>
  ''' These are scalars rather than arrays, and each starts at 0.
  ''' </summary>
  Dim ico2, sco2, wbalance, swbalance, wdmbase, agdstl, dmbase As Single
  ''' <summary>
  ''' This is the only String field, and it defaults to Nothing.
  ''' </summary>
  Dim TbName As String
  Dim wyli, iwep, wkagagpri, swylkagr, swkagagpr, swagdemr As Single
  Dim smbaseAgg(,), xabsmodAgg(,), mbasediffAgg(,), iAGM(,) As Single
  Dim sReductionFactor() As Single
  Dim WTMul, swfstockmeat, swagdemmeat As Single
  Dim SHypothYL(), SCompYL() As Single
  ''' <summary>
  ''' This is the only field given an initializer. Every other numeric field starts at 0.
  ''' </summary>
  Dim FishMeatCLPCGrDiff As Single = 0.306F

#End Region

End Module
