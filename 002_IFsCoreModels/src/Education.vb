Option Explicit On
Option Strict On
Option Infer On

Imports IFs.Data

<IFsModel("Education")>
Partial Public Module Education
    ''' <summary>
    ''' A Module's fields are shared and last for the whole process. Initializers such as this "= 0"
    ''' run only once, the first time the module is touched. A second model run in the same process
    ''' therefore starts from whatever the previous run left here, unless the code sets each field
    ''' again.
    ''' </summary>
    Private Dropoutrate As Single = 0 'In current units but changed to IFs units later
    Private BudgetImpactParam As Single = 0

    ''' <summary>
    ''' VB gives the upper bound here, not the count, so RptGr and NByGGrd each hold 11 elements,
    ''' indexed 0 through 10. A loop that runs to 11 throws IndexOutOfRangeException.
    ''' </summary>
    Private RptGr(10) As Single
    Private NByGGrd(10) As Single
    ''' <summary>
    ''' Arrays declared without bounds are Nothing until ReDim gives them a size. Any read or write
    ''' before that throws NullReferenceException rather than returning 0.
    ''' </summary>
    Private iEDEXPERPRI() As Single
    Private iEDEXPERSECLOWR() As Single
    Private iEDEXPERSECUPPR() As Single
    Private iEDEXPERTER() As Single

    ''' <summary>
    ''' A plain ReDim on these multi-dimensional arrays sets every element back to 0. ReDim Preserve
    ''' can resize only the last dimension. Keeping (region, time) style layouts with time last is
    ''' what lets a time axis be extended without losing data.
    ''' </summary>
    Private EDSECLOWRVOCI(,) As Single
    Private EDSECUPPRVOCI(,) As Single
    Private SEPPRI(,) As Single
    Private PEPPRI(,) As Single
    Private TEPPRI(,) As Single
    Private EPPShft(,) As Single
    Private ESPShft(,) As Single
    Private EDTERPERShift(,) As Single
    Private EDTerGRSciEnShift() As Single
    ''' <summary>
    ''' This field is Public, so anything in the project can read or replace it. Changing its rank,
    ''' element type or indexing affects every such caller, not just this module.
    ''' </summary>
    Public EDBUDDEM() As Single
    Private drpoutgr() As Single
    Private edPrienrgshift(,) As Single '(Region, Time)  'enrollment share of students
    Private edpriintnshift(,) As Single  '(Region, Time)
    Private edprienrnshift(,) As Single  '(Region, Time)
    Private EDPRICRShift(,) As Single  '(Region, Time)  'number of students that completed primary
    Private edprisurshift(,) As Single  '(Region, Time)
    Private edPrienrggr1shift(,) As Single  '(Region, Time)
    Private edPriRptrGr(,,) As Single 'repeaters as share of all primary students (grade, region, time)
    Private EdPriIntnRat(,) As Single ' Intake rate for primary
    Private i1EdPriSur(,) As Single ' Intake survival rates
    Private i1EdPriIntN(,) As Single ' Intake level number of primary students--no adjustment for shoolable youth in the previous period.
    Private edPrienrggrshift(,,) As Single  '(grade, region, time)
    Private edSecLowrenrggr1shift(,) As Single  '(region, time)
    Private LateEntrants_pcnt(,) As Single '(grade, region) Share of entering the grad in that grade with different numbers of years in primary schools.
    Private PriNetGrossRatAllBut1st(,) As Single ' All rates except those to the last grade (5 in this case)
    Private PrimAgeG1Shift(,) As Single 'Share of graders by age
    Private sOutofSchoolTot(,) As Single
    Private EdPriDropoutByGrade(,,) As Single
    Private EdPriDropoutByGradeNet(,,) As Single 'Grade, Grade, Region
    Private EDSECLOWRSUR(,) As Single
    Private sEdSecLowrSur(,) As Single
    Private ilEdSecLowrSur(,) As Single
    Private i1EdSecLowrDropoutByGrade(,,) As Single
    Private EdSecLowrRptrGr(,,) As Single ' (GR, GR, RGN)
    Private EdSecLowrDropoutByGrade(,,) As Single
    Private i1EdPriDropoutByGrade(,,) As Single
    Private sOvrAgeIntk_Pri(,) As Single
    Private cOvrAgeIntk_Pri(,) As Single
    Private PcntBack(,) As Single 'Student Flow Module
    Private PoolPrimary(,) As Single ' Student Flow Module
    Private RtrnRt(,) As Single ' Student Flow Module
    Private PoolInflow(,,) As Single ' Student Flow Module
    Private DropOut1st_No(,) As Single ' Student Flow Module
    Private sEDPRIINT(,) As Single ' share used internally in the model
    Private sEDPRIINT_Max(,) As Single ' share used internally in the model
    Private sEDPRISUR(,) As Single ' share used internally in the model
    Private sEdPriPTR() As Single ' share used internally in the model
    Private sedpriintn(,) As Single
    Private spridropoutnet(,) As Single
    Private PristudentsNet(,,) As Single
    Private sEdPriEnrn(,) As Single 'Share of primary in the age related enrollment
    Private pristudentsbyage(,,) As Single
    Private prigradsbyage(,,) As Single
    Private outofschoolbyage(,,) As Single
    Private OverageInGr1Count(,) As Single
    Private OverageInGr1Pcnt(,) As Single
    Private RetGr1Pcnt(,) As Single
    ''' <summary>
    ''' This is the only Double array among the cohort and share fields. With Option Strict On,
    ''' storing its values into any of the Single arrays needs an explicit CSng. That conversion
    ''' drops precision beyond about 7 significant digits.
    ''' </summary>
    Private sfagedst(,,) As Double
    Private gEDPRIINTN(,) As Single
    Private gEDPRISUR(,) As Single
    Private iEDPRIINTN(,) As Single
    Private sedseclowrenrg(,) As Single 'the proportions of students currently enrolled in general secondary lower education
    Private sEdSecUpprEnrG(,) As Single
    Private EdSLTranShift(,) As Single 'EDUCATION model. Share of students passing on to analyze subsequent levels.
    Private edseclowrenrgshift(,) As Single
    Private EdSecLowrSurShift(,) As Single  '(Region, Time)
    Private EdSUTranShift(,) As Single 'EDUCATION model. Share of students passing on to analyze subsequent levels.
    Private edsecUpprenrgshift(,) As Single
    Private EdSecUpprSurShift(,) As Single ' Note that these are "derived" shifts.
    Private EdSecLowrGRateShift(,) As Single
    Private EdSecUpprGRateShift(,) As Single
    Private sEDSECLOWRGRate(,) As Single
    Private sEDSECUPPRGRate(,) As Single
    Private iEDSECLOWRGRate(,) As Single
    Private iEDSECUPPRGRate(,) As Single
    Private gEDSECLOWRGRate(,) As Single
    Private gEDSECUPPRGRate(,) As Single
    Private iiEdPrIInt(,) As Single
    Private seclowrstudents(,,) As Single
    Private secupprstudents(,,) As Single

    ''' <summary>
    ''' The element count is the product of all four dimension lengths, so memory grows quickly with
    ''' each added dimension. ReDim Preserve can still change only the last of the four.
    ''' </summary>
    Private SaveSecLowUpStudentCohorts(,,,) As Single
    Private sEdSecLowrTran(,) As Single
    Private sEdSecLowrEnrgGen(,) As Single
    Private sEdSecLowrShareVoc(,) As Single
    Private sEdSecUpprTran(,) As Single
    Private sEdSecUpprEnrgGen(,) As Single
    Private sEdSecUpprShareVoc(,) As Single
    Private sEdSLTrnMx(,) As Single
    Private sEdSLSurMx(,) As Single
    Private sEdSUTrnMx(,) As Single
    Private sEdSUSurMx(,) As Single
    Private EdSecEnrNShift(,) As Single
    Private sEdSecEnrN(,) As Single

    Private sEdTerEnrG(,) As Single
    Private edterenrgshift(,) As Single
    Private EdTerGRateShift(,) As Single
    Private EdTerIntRateShift(,) As Single
    Private sEDTERINT(,) As Single
    Private sEDTERGRATE(,) As Single
    ''' <summary>
    ''' Student counts are Single, which keeps about 7 significant digits. For example, 123456789 is
    ''' stored as 123456792. Summing many large cohorts can lose the small additions, so very small
    ''' differences between totals are not meaningful.
    ''' </summary>
    Private pristudents(,,) As Single
    Private secstudents(,,) As Single
    Private terstudents(,,) As Single
    Private SaveStudentCohorts(,,,) As Single
    Private AdultPop(,) As Single
    Private EdPriPopPer(,,) As Single  'Only out of school students.
    Private sEdPriPopPer(,,) As Single 'Only of out of school students.

    Private EdQualAgeDst(,,) As Single
    Private EdQualPriAgeDst(,,) As Single
    Private EdQualSecAgeDst(,,) As Single

    Private AdultPop15to24(,) As Single 'Share of population aged 20-29, 15-29, 25-60 by age group.
    Private sEDSECPER15to24(,) As Single
    Public sEDSECPER(,) As Single
    Private EPPShft15to24(,) As Single
    Private ESPShft15to24(,) As Single
    Private EdUpprSecPopPer(,,) As Single
    Private sEdUpprSecPopPer(,,) As Single
    Private EdLowrSecPopPer(,,) As Single
    Private sEdLowrSecPopPer(,,) As Single
    Private EdPriPopPerTotWIC(,,) As Single
    Private sEdPriPopPerTotWIC(,,) As Single
    Private EdLowrSecPopPerTotWIC(,,) As Single
    Private sEdLowrSecPopPerTotWIC(,,) As Single
    Private EdUpprSecPopPerTotWIC(,,) As Single
    Private sEdUpprSecPopPerTotWIC(,,) As Single
    Private EdTerPopPerTotWIC(,,) As Single
    Private sEdTerPopPerTotWIC(,,) As Single
    Private EdPartialPopPerTotWIC(,,) As Single
    Private sEdPartialPopPerTotWIC(,,) As Single
    Private EdTerPopPer(,,) As Single : Private sEdTerPopPer(,,) As Single
    Private EdPartialPopPer(,,) As Single : Private sEdPartialPopPer(,,) As Single
    Private EdPartialPopPer25(,,) As Single : Private sEdPartialPopPer25(,,) As Single
    Private EdPartialPopPer15(,,) As Single : Private sEdPartialPopPer15(,,) As Single
    Private EdYears25(,,) As Single
    Private edexpperPriShift() As Single '(Time)  'average years of education in primary schools
    Private edexpperSecLowrShift() As Single '(Time)  'average years of education in secondary schools
    Private edexpperSecUpprShift() As Single '(Time)  'average years of education in secondary schools
    Private edexpperTerShift() As Single '(Time)  'average years of education in tertiary schools
    Private sedexpperSecUpprShift() As Single
    Private sedexpperTerShift() As Single
    Private spendcostRI() As Single 'PPP dollar cost per student in primary school
    Private spendcostRIShift() As Single
    Private convtoexchange() As Single 'conversion factor to turn PPP into market (normalized to 2005), starting 2000
    Private intakefactor() As Single 'how far education intake is above the regular sustainment level (includes effect of shift variable)

    Private edyrsag25difi(,) As Single '(Region, Time)
    Private edyrsag15difi(,) As Single '(Region, Time)
    Private edyrsag15to24difi(,) As Single
    Private EdPartialPopPer15to24(,,) As Single : Private sEdPartialPopPer15to24(,,) As Single
    Private AdultPop20to24(,) As Single
    Private AdultPop20to29(,) As Single
    Private sEDSECPER20to24(,) As Single
    Private ESPShft20to24(,) As Single
    Private edyrsag20to29difi(,) As Single
    Private EdPartialPopPer20to29(,,) As Single : Private sEdPartialPopPer20to29(,,) As Single

    Private iEdYrsAg15Tot() As Single
    Private iEdYrsAg25Tot() As Single
    Private iEdYrsAg15to24Tot() As Single
    Private iEdYrsAg20to29Tot() As Single
    Private edterenrategI(,) As Single
    Private sEDPRISUR_SS(,) As Single
    Private EDEXPERPRII() As Single
    Private sEDEXPERPRI() As Single
    Private sEdExPerSecLowr() As Single
    Private sEDEXPERSECUPPR() As Single
    Private sEdExPerTer() As Single
    Private sEDEXPERSEC() As Single

    Private YrsAhead_USec() As Single
    Private YrsAhead_Ter() As Single

    Private sIntakeImpact(,,) As Single 'impact of changing intake and survival rates, from previous to current time period
    Private sSurvImpact(,,) As Single
    Private iEdIntk(,,) As Single 'initial additional intake levels due to higher expenditures (shuttle) before endogenous feedbacks.
    Private iEdSurv(,,) As Single 'INITIAL INCREASE IN INTAKE RATES DUE TO HIGHER EXPENDITURES (Shuttle) before endogenous feedbacks
    Private fEdIntk(,,) As Single 'FINAL ADDITIONAL INTAKE LEVELS DUE TO INCREASED EXPENDITURES (Shuttle)
    Private fEdSurv(,,) As Single 'FINAL INCREASE IN INTAKE RATES DUE TO INCREASED EXPENDITURES (Shuttle)
    Private sCostPerDelta(,) As Single 'ADDITIONAL $ EXPENDITURE NECESSARY TO PRODUCE INCREASE IN INTAKE/SURVIVAL (Shuttle)
    Private ud_EdEnrGCt(,,) As Single
    Private gEdSecLowrTran(,) As Single
    Private gEdSecUpprTran(,) As Single
    Private gEdTerInt(,) As Single
    Private gEdTerGrate(,) As Single
    Private pripop(,) As Single
    Private seclowrpop(,) As Single
    Private secupprpop(,) As Single
    Private terpop(,) As Single
    Private edPrienrgshiftCur(,) As Single '(Region, Time) 'enrollment share of students
    Private edseclowrenrgshiftCur(,) As Single
    Private edsecUpprenrgshiftCur(,) As Single
    Private edterenrgshiftCTime(,) As Single
    Private iEdSecLowrTran(,) As Single
    Private iEdSecUpprTran(,) As Single
    Private iEDPRISUR(,) As Single ' share used internally in the model
    Private mEdPriSur(,) As Single
    Private sEDPRICR(,) As Single

    Private iEdTerInt(,) As Single
    Private iEdTerGrate(,) As Single
    Private EdYears(,,) As Single

    Private EdTerPopPerShift(,) As Single

    Private secStart() As Single
    Private usec() As Single
    Private terendcohort() As Single
    Private terstart() As Single
    Private terlen() As Single
    Private calexpperstudpri() As Single
    Private calexpperstudseclowr() As Single '(Time) 'calculated from the schooling in IFs
    Private calexpperstudsecuppr() As Single '(Time) 'calculated from the schooling in IFs
    Private calexpperstudsec() As Single '(Time) 'calculated from the schooling in IFs
    Private calexpperstudter() As Single '(Time) 'calculated from the schooling in IFs

    Private sEdTerPer(,) As Single

    Private sEdPriIntN_pre_qtql(,) As Single
    Private sEdPriSur_pre_qtql(,) As Single
    Private sEdSecLowrTran_pre_qtql(,) As Single
    Private sEdSecLowrGRate_pre_qtql(,) As Single
    Private sEdSecUpprTran_pre_qtql(,) As Single
    Private sEdSecUpprGRate_pre_qtql(,) As Single
    Private sEdTerInt_pre_qtql(,) As Single
    Private sEdTerGrate_pre_qtql(,) As Single
    Private mEDSECLOWRGRate(,) As Single
    Private mEDSECUPPRGRate(,) As Single

    Private iAS_EDEXPERPRI() As Single
    Private iAS_EDEXPERSECLOWR() As Single
    Private iAS_EDEXPERSECUPPR() As Single
    Private iAS_EDEXPERTER() As Single

    Public SEdSecEnrGFem() As Single

    Private GovIndSecurShift() As Single
    Private EdEnrSecurImpact(,) As Single
    Private EdQualSecurImpact(,) As Single

    ''' <summary>
    ''' A String field starts as Nothing. With VB's = operator, Nothing compares equal to "", but
    ''' calling a method on it such as .Length throws.
    ''' </summary>
    Private PrevsErrorSub As String

    ''' <summary>
    ''' These Integer limits start at 0 until assigned. Code that uses them as bounds gets an empty
    ''' range, not an error, if they are never set.
    ''' </summary>
    Private MxIntDown As Integer
    Private MxIntUp As Integer
    Private MxSurDown As Integer
    Private MxSurUp As Integer

    Private TbName As String

    ''' <summary>
    ''' These are single scalars, not arrays by region or time. Each assignment replaces the value
    ''' left by the previous region or year, so they can carry only a value that is used before the
    ''' next one is computed.
    ''' </summary>
    Private secpop As Single
    Private CalEdSecEnrG As Single
    Private CalEDSECENRN As Single
    Private CalEdTerEnrG As Single = 0

    Private seclowrStart() As Single
    Private secupprStart() As Single
    Private edseclen() As Single

    ''' <summary>
    ''' Nothing until a Dictionary is assigned. Its default String comparer is ordinal and
    ''' case-sensitive, so keys that differ only in case are separate entries. A lookup through the
    ''' indexer with a missing key throws KeyNotFoundException, while TryGetValue does not.
    ''' </summary>
    Private CalcPopFrom1YearDics As Dictionary(Of String, Single(,))

    Private EdAttnNoEduc(,,) As Single
    Private EdAttnPriInc(,,) As Single
    Private EdAttnPriCom(,,) As Single
    Private EdAttnSecLowr(,,) As Single
    Private EdAttnSecUppr(,,) As Single
    Private EdAttnTer(,,) As Single

    Public sEdTerEnrollGrossRAT() As Single 'COULD REMOVE THIS ONE and just use enrollment shares.

    'Test-scores
    Private EdQualPriSciShift2Tot(,) As Single
    Private EdQualPriReadShift2Tot(,) As Single
    Private EdQualPriMathShift2Tot(,) As Single

    Private EdQualSecSciShift2Tot(,) As Single
    Private EdQualSecReadShift2Tot(,) As Single
    Private EdQualSecMathShift2Tot(,) As Single

    Private EdQualPriAllShift(,) As Single
    Private EdQualSecAllShift(,) As Single

    Private EdQualPriSciGRShift() As Single 'Growth Rate Shift (Interim period)
    Private EdQualPriReadGRShift() As Single
    Private EdQualPriMathGRShift() As Single

    Private EdQualSecSciGRShift() As Single
    Private EdQualSecReadGRShift() As Single
    Private EdQualSecMathGRShift() As Single

    Private EdexpperSecShift() As Single

    Private sSpendingContribSec() As Single
    Private sSpendingContribPri() As Single
End Module
