' Runs one yearly step of the education model for every region and gender, with tertiary flows and
' education spending handled here and primary and secondary delegated to IFsEducPri_new_init and
' IFsEducSec_new_init. In the first year (IY <= 1) it allocates the module's arrays, loads
' attainment data and stores each observed tertiary rate's gap from its GDP-based estimate as a
' shift. In later years those shifts fade toward zero, goals, gender parity and multipliers are
' applied, the budget is allocated, and the budget result feeds back into tertiary intake and
' graduation. Both paths then compute years of education, save values for next year, run the
' quality step and write results out.
Imports IFs.Data
Imports System.Math

Partial Public Module Education

    Public Sub IFsEduc_new_init(ByVal IFUN As Integer, ByVal context As IForecastContext)
        ' The error tag names the stage, and later loops add the region name, so a failure report
        ' shows where the run stopped.
        Commons.sErrorSub = "IFsEduc " & IFUN
        Dim Intersection As Single
        ' First-year branch: ReDim both sizes and clears each array, so this block must run only
        ' once per run, before anything writes to these arrays.
        If IY <= 1 Then
            ReDim iEDEXPERPRI(NR)
            ReDim iEDEXPERSECLOWR(NR)
            ReDim iEDEXPERSECUPPR(NR)
            ReDim iEDEXPERTER(NR)
            ReDim EDSECLOWRVOCI(NR, NGender)
            ReDim EDSECUPPRVOCI(NR, NGender)
            ReDim SEPPRI(NR, NGender)
            ReDim PEPPRI(NR, NGender)
            ReDim TEPPRI(NR, NGender)
            ReDim EPPShft(NR, NGender)
            ReDim ESPShft(NR, NGender)
            ReDim EDTERPERShift(NR, NGender)
            ReDim EDTerGRSciEnShift(NR)
            ReDim EDBUDDEM(NR)
            ' Per-grade buffer handed to GradeWiseEnrollmentInit for the first-year tertiary
            ' cohort build.
            ReDim drpoutgr(10)
            ReDim edPrienrgshift(NR, NGender)
            ReDim edpriintnshift(NR, NGender)
            ReDim edprienrnshift(NR, NGender)
            ReDim edPrienrggr1shift(NR, NGender)
            ReDim EdPriIntnRat(NR, NGender)
            ReDim edPrienrggrshift(NPriGr, NR, NGender)
            ReDim edPriRptrGr(NPriGr, NR, NGender)
            ReDim EDPRICRShift(NR, NGender)
            ReDim edprisurshift(NR, NGender)
            ' Arrays sized NGender - 1 hold only the per-gender slots; arrays sized NGender also
            ' have the slot that gender loops skip and that the code uses as the combined value.
            ReDim sOvrAgeIntk_Pri(NR, NGender - 1)
            ReDim cOvrAgeIntk_Pri(NR, NGender - 1)
            ReDim PcntBack(NR, NGender)
            ReDim PoolPrimary(NR, NGender)
            ReDim RtrnRt(NR, NGender)
            ReDim PoolInflow(15, NR, NGender)
            ReDim DropOut1st_No(NR, NGender)
            ReDim sEDPRIINT(NR, NGender)
            ReDim sEDPRIINT_Max(NR, NGender)
            ReDim sEDPRISUR(NR, NGender)
            ReDim sEdPriPTR(NR)
            ReDim sedpriintn(NR, NGender)
            ReDim spridropoutnet(NR, NGender)
            ReDim PristudentsNet(10, NR, NGender)
            ReDim EdPriDropoutByGrade(10, NR, NGender)
            ReDim EdPriDropoutByGradeNet(10, NR, NGender)
            ReDim sEdPriEnrn(NR, NGender)
            ReDim sOutofSchoolTot(NR, NGender)
            ReDim pristudentsbyage(10, NR, NGender)
            ReDim prigradsbyage(10, NR, NGender)
            ReDim outofschoolbyage(10, NR, NGender)
            ReDim OverageInGr1Count(NR, NGender)
            ReDim RetGr1Pcnt(NR, NGender)
            ReDim OverageInGr1Pcnt(NR, NGender)
            ReDim sfagedst(NAges, NR, 2)
            ReDim LateEntrants_pcnt(NR, NGender)
            ReDim PriNetGrossRatAllBut1st(NR, NGender)
            ReDim PrimAgeG1Shift(NR, NGender)
            ReDim gEDPRIINTN(NR, NGender)
            ReDim gEDPRISUR(NR, NGender)
            ReDim iEDPRIINTN(NR, NGender)
            ReDim sedseclowrenrg(NR, NGender)
            ReDim sEdSecUpprEnrG(NR, NGender)
            ReDim EdSLTranShift(NR, NGender)
            ReDim edseclowrenrgshift(NR, NGender)
            ReDim EdSecLowrSurShift(NR, NGender)
            ReDim EdSUTranShift(NR, NGender)
            ReDim edsecUpprenrgshift(NR, NGender)
            ReDim EdSecUpprSurShift(NR, NGender)
            ReDim seclowrstudents(NPriGr, NR, NGender)
            ReDim secupprstudents(7, NR, NGender)
            ' Last index selects the school level; SaveStudentCohorts below has four, and tertiary
            ' uses level 4 in GradeWiseEnrollmentCalc.
            ReDim SaveSecLowUpStudentCohorts(NR, 7, NGender, 2)
            ReDim sEdSecLowrTran(NR, NGender)
            ReDim sEdSecLowrEnrgGen(NR, NGender)
            ReDim sEdSecLowrShareVoc(NR, NGender)
            ReDim sEdSecUpprTran(NR, NGender)
            ReDim sEdSecUpprEnrgGen(NR, NGender)
            ReDim sEdSecUpprShareVoc(NR, NGender)
            ReDim sEdPriIntN_pre_qtql(NR, NGender)
            ReDim sEdPriSur_pre_qtql(NR, NGender)
            ReDim sEdSecLowrTran_pre_qtql(NR, NGender)
            ReDim sEdSecLowrGRate_pre_qtql(NR, NGender)
            ReDim sEdSecUpprTran_pre_qtql(NR, NGender)
            ReDim sEdSecUpprGRate_pre_qtql(NR, NGender)
            ReDim sEdTerInt_pre_qtql(NR, NGender)
            ReDim sEdTerGrate_pre_qtql(NR, NGender)
            ReDim iAS_EDEXPERPRI(NR)
            ReDim iAS_EDEXPERSECLOWR(NR)
            ReDim iAS_EDEXPERSECUPPR(NR)
            ReDim iAS_EDEXPERTER(NR)
            ReDim EdSecEnrNShift(NR, NGender)
            ReDim sEdSecEnrN(NR, NGender)
            ReDim sEdTerEnrG(NR, NGender)
            ReDim edterenrgshift(NR, NGender)
            ReDim EdTerGRateShift(NR, NGender)
            ReDim EdTerIntRateShift(NR, NGender)
            ReDim sEDTERINT(NR, NGender)
            ReDim sEDTERGRATE(NR, NGender)
            ReDim pristudents(10, NR, NGender)
            ReDim secstudents(10, NR, NGender)
            ReDim terstudents(10, NR, NGender)

            ReDim SaveStudentCohorts(NR, 10, NGender, 4)

            ReDim AdultPop(NR, NGender)
            ReDim EdPriPopPer(NCohorts, NR, NGender)
            ReDim sEdPriPopPer(NCohorts, NR, NGender)
            ReDim AdultPop15to24(NR, NGender)
            ReDim sEDSECPER15to24(NR, NGender)
            ReDim sEDSECPER(NR, NGender)
            ReDim EPPShft15to24(NR, NGender)
            ReDim ESPShft15to24(NR, NGender)
            ReDim EdUpprSecPopPer(NCohorts, NR, NGender)
            ReDim sEdUpprSecPopPer(NCohorts, NR, NGender)
            ReDim EdTerPopPer(NCohorts, NR, NGender)
            ReDim sEdTerPopPer(NCohorts, NR, NGender)
            ReDim EdPartialPopPer(NCohorts, NR, NGender)
            ReDim sEdPartialPopPer(NCohorts, NR, NGender)
            ReDim EdPartialPopPer15(NCohorts, NR, NGender)
            ReDim sEdPartialPopPer15(NCohorts, NR, NGender)
            ReDim EdPartialPopPer25(NCohorts, NR, NGender)
            ReDim sEdPartialPopPer25(NCohorts, NR, NGender)

            ReDim EdYears25(NCohorts, NR, NGender)
            ReDim EdPriPopPerTotWIC(NCohorts, NR, NGender)
            ReDim sEdPriPopPerTotWIC(NCohorts, NR, NGender)
            ReDim EdLowrSecPopPerTotWIC(NCohorts, NR, NGender)
            ReDim sEdLowrSecPopPerTotWIC(NCohorts, NR, NGender)
            ReDim EdUpprSecPopPerTotWIC(NCohorts, NR, NGender)
            ReDim sEdUpprSecPopPerTotWIC(NCohorts, NR, NGender)
            ReDim EdTerPopPerTotWIC(NCohorts, NR, NGender)
            ReDim sEdTerPopPerTotWIC(NCohorts, NR, NGender)
            ReDim EdPartialPopPerTotWIC(NCohorts, NR, NGender)
            ReDim sEdPartialPopPerTotWIC(NCohorts, NR, NGender)

            ReDim edexpperPriShift(NR)
            ReDim edexpperSecLowrShift(NR)
            ReDim edexpperSecUpprShift(NR)
            ReDim edexpperTerShift(NR)

            ReDim sedexpperSecUpprShift(NR)
            ReDim sedexpperTerShift(NR)
            ReDim spendcostRI(NR)
            ReDim spendcostRIShift(NR)
            ReDim convtoexchange(NR)
            ReDim intakefactor(NGender)
            ReDim edyrsag25difi(NR, NGender - 1)
            ReDim edyrsag15difi(NR, NGender - 1)
            ReDim edyrsag15to24difi(NR, NGender - 1)
            ReDim EdPartialPopPer15to24(NCohorts, NR, NGender)
            ReDim sEdPartialPopPer15to24(NCohorts, NR, NGender)

            ReDim AdultPop20to24(NR, NGender)
            ReDim AdultPop20to29(NR, NGender)

            ReDim sEDSECPER20to24(NR, NGender)
            ReDim ESPShft20to24(NR, NGender)

            ReDim edyrsag20to29difi(NR, NGender - 1)
            ReDim EdPartialPopPer20to29(NCohorts, NR, NGender)
            ReDim sEdPartialPopPer20to29(NCohorts, NR, NGender)

            ReDim iEdYrsAg15Tot(NR)
            ReDim iEdYrsAg25Tot(NR)
            ReDim iEdYrsAg15to24Tot(NR)
            ReDim iEdYrsAg20to29Tot(NR)

            ReDim edterenrategI(NR, NGender)
            ReDim sEDPRISUR_SS(NR, NGender)

            ReDim EDEXPERPRII(NR)
            ReDim sEDEXPERPRI(NR)
            ReDim sEdExPerSecLowr(NR)
            ReDim sEDEXPERSECUPPR(NR)
            ReDim sEdExPerTer(NR)
            ReDim sEDEXPERSEC(NR)
            ReDim YrsAhead_USec(NR)
            ReDim YrsAhead_Ter(NR)
            ' Level index matches fEdIntk/fEdSurv: 1 primary, 2 lower secondary, 3 upper
            ' secondary, 4 tertiary; sCostPerDelta uses the same numbering.
            ReDim sIntakeImpact(NR, 2, 5)
            ReDim sSurvImpact(NR, 2, 5)
            ReDim iEdIntk(NR, 2, 5)
            ReDim iEdSurv(NR, 2, 5)
            ReDim fEdIntk(NR, 2, 5)
            ReDim fEdSurv(NR, 2, 5)
            ReDim sCostPerDelta(NR, 5)
            ReDim ud_EdEnrGCt(NR, 2, 5)
            ReDim gEdSecLowrTran(NR, NGender)
            ReDim gEdSecUpprTran(NR, NGender)
            ReDim gEdTerInt(NR, NGender)
            ReDim gEdTerGrate(NR, NGender)
            ReDim pripop(NR, 2)
            ReDim seclowrpop(NR, 2)
            ReDim secupprpop(NR, 2)
            ReDim terpop(NR, 2)
            ReDim edPrienrgshiftCur(NR, NGender - 1)
            ReDim edseclowrenrgshiftCur(NR, NGender - 1)
            ReDim edsecUpprenrgshiftCur(NR, NGender - 1)
            ReDim edterenrgshiftCTime(NR, NGender - 1)
            ReDim iEdSecLowrTran(NR, NGender)
            ReDim iEdSecUpprTran(NR, NGender)
            ReDim iEDPRISUR(NR, NGender)
            ReDim mEdPriSur(NR, NGender)
            ReDim iEdTerInt(NR, NGender)
            ReDim iEdTerGrate(NR, NGender)
            ReDim EdYears(NCohorts, NR, NGender - 1)
            ReDim EdTerPopPerShift(NR, NGender - 1)
            ReDim secStart(NR)
            ReDim usec(NR)
            ReDim terendcohort(NR)
            ReDim terstart(NR)
            ReDim terlen(NR)
            ReDim calexpperstudpri(NR)
            ReDim calexpperstudseclowr(NR)
            ReDim calexpperstudsecuppr(NR)
            ReDim calexpperstudsec(NR)
            ReDim calexpperstudter(NR)
            ReDim sEdTerPer(NR, NGender)
            ReDim EdSecLowrGRateShift(NR, NGender)
            ReDim EdSecUpprGRateShift(NR, NGender)
            ReDim sEDSECLOWRGRate(NR, NGender)
            ReDim sEDSECUPPRGRate(NR, NGender)
            ReDim iEDSECLOWRGRate(NR, NGender)
            ReDim iEDSECUPPRGRate(NR, NGender)
            ReDim gEDSECLOWRGRate(NR, NGender)
            ReDim gEDSECUPPRGRate(NR, NGender)
            ReDim iiEdPrIInt(NR, NGender)
            ReDim mEDSECLOWRGRate(NR, NGender)
            ReDim mEDSECUPPRGRate(NR, NGender)
            ReDim seclowrStart(NR)
            ReDim secupprStart(NR)
            ReDim edseclen(NR)
            ReDim GovIndSecurShift(NR)
            ReDim EdEnrSecurImpact(NR, 3)
            ReDim EdQualSecurImpact(NR, 2)

            ReDim EdAttnNoEduc(NCohorts, NR, NGender)
            ReDim EdAttnPriInc(NCohorts, NR, NGender)
            ReDim EdAttnPriCom(NCohorts, NR, NGender)
            ReDim EdAttnSecLowr(NCohorts, NR, NGender)
            ReDim EdAttnSecUppr(NCohorts, NR, NGender)
            ReDim EdAttnTer(NCohorts, NR, NGender)
            ReDim EdLowrSecPopPer(NCohorts, NR, NGender)
            ReDim sEdLowrSecPopPer(NCohorts, NR, NGender)
            ReDim sEdTerEnrollGrossRAT(NR)

            ReDim EDSECLOWRSUR(NR, NGender)
            ReDim sEdSecLowrSur(NR, NGender)
            ReDim EdSecLowrSurShift(NR, NGender)
            ReDim ilEdSecLowrSur(NR, NGender)
            ReDim i1EdSecLowrDropoutByGrade(10, NR, NGender)
            ReDim EdSecLowrRptrGr(10, NR, NGender)
            ReDim EdSecLowrDropoutByGrade(10, NR, NGender)
            ReDim edSecLowrenrggr1shift(NR, NGender)

            ' Called only after every array is allocated, so values it sets are not wiped by the
            ' ReDim block above.
            EducInit()

            Dim IREG As Integer
            Dim ik As Integer
            For IREG = 1 To NR
                ' School stages are laid end to end by age. Example: primary start 6 and length 6
                ' put lower secondary at 12; a lower length of 3 puts upper secondary at 15, and
                ' with an upper length of 3 the secondary length is 6.
                ik = EDPRISTART(IREG) + EDPRILEN(IREG)
                seclowrStart(IREG) = ik
                secupprStart(IREG) = ik + edseclowrlen(IREG)
                edseclen(IREG) = edseclowrlen(IREG) + edsecupprlen(IREG)

            Next

            Dim igender As Integer

            ' The flag is set before CalcPopAllLevels runs, so the population step sees it.
            CalcPopFrom1YearDics = CalcPopFrom1YearDic()
            CalcPopAllLevels()

            For IREG = 1 To NR
                For igender = 1 To NGender - 1
                    ' The four adult-population totals are written by reference into per-region,
                    ' per-gender arrays, which are later used as denominators for adult attainment
                    ' shares.
                    CalcAdultPop(IREG, igender, AdultPop(IREG, igender), AdultPop15to24(IREG, igender), AdultPop20to24(IREG, igender), AdultPop20to29(IREG, igender))

                Next

            Next

            ' The data context is disposed when the block ends; all attainment reads must happen
            ' inside it.
            Using contextIFs As IFs2Context = New IFs2Context()

                ' Each of the six attainment levels is read three times; the fourth argument 1, 2
                ' or 3 matches the male, female and total table in that order.
                EducAttainRead(EdAttnNoEduc, 21, contextIFs.EducAttainNoEducMaleRegion, 1, 0.0001)
                EducAttainRead(EdAttnNoEduc, 21, contextIFs.EducAttainNoEducFemaleRegion, 2, 0.0001)
                EducAttainRead(EdAttnNoEduc, 21, contextIFs.EducAttainNoEducTotalRegion, 3, 0.0001)
                EducAttainRead(EdAttnPriInc, 21, contextIFs.EducAttainPriIncompleteMaleRegion, 1, 0.0001)
                EducAttainRead(EdAttnPriInc, 21, contextIFs.EducAttainPriIncompleteFemaleRegion, 2, 0.0001)
                EducAttainRead(EdAttnPriInc, 21, contextIFs.EducAttainPriIncompleteTotalRegion, 3, 0.0001)
                EducAttainRead(EdAttnPriCom, 21, contextIFs.EducAttainPriCompleteMaleRegion, 1, 0.0001)
                EducAttainRead(EdAttnPriCom, 21, contextIFs.EducAttainPriCompleteFemaleRegion, 2, 0.0001)
                EducAttainRead(EdAttnPriCom, 21, contextIFs.EducAttainPriCompleteTotalRegion, 3, 0.0001)
                EducAttainRead(EdAttnSecLowr, 21, contextIFs.EducAttainSecLowerMaleRegion, 1, 0.0001)
                EducAttainRead(EdAttnSecLowr, 21, contextIFs.EducAttainSecLowerFemaleRegion, 2, 0.0001)
                EducAttainRead(EdAttnSecLowr, 21, contextIFs.EducAttainSecLowerTotalRegion, 3, 0.0001)
                EducAttainRead(EdAttnSecUppr, 21, contextIFs.EducAttainSecUpperMaleRegion, 1, 0.0001)
                EducAttainRead(EdAttnSecUppr, 21, contextIFs.EducAttainSecUpperFemaleRegion, 2, 0.0001)
                EducAttainRead(EdAttnSecUppr, 21, contextIFs.EducAttainSecUpperTotalRegion, 3, 0.0001)
                EducAttainRead(EdAttnTer, 21, contextIFs.EducAttainTertiaryMaleRegion, 1, 0.0001)
                EducAttainRead(EdAttnTer, 21, contextIFs.EducAttainTertiaryFemaleRegion, 2, 0.0001)
                EducAttainRead(EdAttnTer, 21, contextIFs.EducAttainTertiaryTotalRegion, 3, 0.0001)
            End Using
            For IREG = 1 To NR
                For igender = 1 To NGender - 1
                    For tertiaryI = 4 To NCohorts
                        ' Shares of people at or above each level are built from the top down:
                        ' tertiary, then upper secondary plus tertiary, and so on, for cohorts 4
                        ' and older.
                        EdTerPopPerTotWIC(tertiaryI, IREG, igender) = EdAttnTer(tertiaryI, IREG, igender)
                        EdUpprSecPopPerTotWIC(tertiaryI, IREG, igender) = EdAttnSecUppr(tertiaryI, IREG, igender) + EdTerPopPerTotWIC(tertiaryI, IREG, igender)
                        EdLowrSecPopPerTotWIC(tertiaryI, IREG, igender) = EdAttnSecLowr(tertiaryI, IREG, igender) + EdUpprSecPopPerTotWIC(tertiaryI, IREG, igender)
                        EdLowrSecPopPerTotWIC(tertiaryI, IREG, igender) = 100 - (EdAttnNoEduc(tertiaryI, IREG, igender) + EdAttnPriInc(tertiaryI, IREG, igender) + EdAttnPriCom(tertiaryI, IREG, igender))


                        ' Share with at least primary equals completed primary plus the share at
                        ' lower secondary or above.
                        EdPriPopPerTotWIC(tertiaryI, IREG, igender) = EdAttnPriCom(tertiaryI, IREG, igender) + EdLowrSecPopPerTotWIC(tertiaryI, IREG, igender)
                        sEdPriPopPerTotWIC(tertiaryI, IREG, igender) = EdPriPopPerTotWIC(tertiaryI, IREG, igender)
                        sEdLowrSecPopPerTotWIC(tertiaryI, IREG, igender) = EdLowrSecPopPerTotWIC(tertiaryI, IREG, igender)
                        sEdUpprSecPopPerTotWIC(tertiaryI, IREG, igender) = EdUpprSecPopPerTotWIC(tertiaryI, IREG, igender)
                        sEdTerPopPerTotWIC(tertiaryI, IREG, igender) = EdTerPopPerTotWIC(tertiaryI, IREG, igender)
                    Next
                    ' With no 15-to-19 primary value, the primary completion rate EDPRICR stands
                    ' in as the comparison target.
                    If EDPRIPER15TO19(IREG, igender) = 0 Then EDPRIPER15TO19(IREG, igender) = EDPRICR(IREG, igender)
                    Dim diffo As Single = (EDPRIPER15TO19(IREG, igender) - EdPriPopPerTotWIC(4, IREG, igender))
                    ' If the data share is more than 10 points below target it moves up at most
                    ' 10%, stays 10 below target and within 5..100. Example: target 80, share 60
                    ' gives min(66, 70) = 66.
                    If diffo > 10 Then
                        EdPriPopPerTotWIC(4, IREG, igender) = AMAX(5, Commons.Amin(100, Commons.Amin(EdPriPopPerTotWIC(4, IREG, igender) * 1.1, EDPRIPER15TO19(IREG, igender) - 10)))
                        RecAttPriTotPivt(IREG, igender, 4, 1)

                    Else
                        ' Mirror case for a share more than 10 points above target. Example:
                        ' target 50, share 70 gives max(63, 60) = 63; RecAttPriTotPivt then runs
                        ' for cohort 4 with the changed share.
                        If diffo < -10 Then
                            EdPriPopPerTotWIC(4, IREG, igender) = (Commons.AMAX(5, Commons.Amin(100, Commons.AMAX(EdPriPopPerTotWIC(4, IREG, igender) * 0.9, (EDPRIPER15TO19(IREG, igender) + 10)))))
                            RecAttPriTotPivt(IREG, igender, 4, 1)
                        End If
                    End If


                Next


            Next


            ' Primary and secondary are initialised before the tertiary loop, which reads
            ' secondary results such as the 20-to-24 secondary share.
            IFsEducPri_new_init(1, context)
            IFsEducSec_new_init(1, context)

            For IREG = 1 To NR
                Commons.sErrorSub = "IFsEduc First Year Tertiary " & IFUN & " : " & GRPS(1, IREG)
                InitTots(IREG, "Ter")
                For igender = 1 To NGender - 1
                    Dim RegCoeff As Single
                    ' Historic runs predict tertiary intake from GDP per capita alone; other runs
                    ' use a two-variable function of the 20-to-24 secondary share and GDP per
                    ' capita.
                    If context.HistoricMode Then
                        If igender = 1 Then
                            TbName = "GDP/Capita (PPP) Versus Tertiary Gross Intake Rate Male (2000)"
                        Else
                            TbName = "GDP/Capita (PPP) Versus Tertiary Gross Intake Rate Female (2000)"
                        End If
                        Commons.XYTABL(TbName, GDPPCP(IREG), RegCoeff, context)
                    Else
                        If igender = 1 Then
                            Commons.AnalFunc("Ter Intake Male versus Sec Grads 20 to 24 Male, GDPPCP(Log) (Most Recent)", New Single() {EDSECPER20TO24(IREG, igender), GDPPCP(IREG)}, RegCoeff, {"EDSECPER20TO24 (Male)", "GDPPCP (Log)"}, context)
                        Else
                            Commons.AnalFunc("Ter Intake Female versus Sec Grads 20 to 24 Female, GDPPCP(Log) (Most Recent)", New Single() {EDSECPER20TO24(IREG, igender), GDPPCP(IREG)}, RegCoeff, {"EDSECPER20TO24 (Female)", "GDPPCP (Log)"}, context)
                        End If

                    End If

                    ' The predicted intake is floored at 0.5 so the shift below never rests on a
                    ' near-zero estimate.
                    RegCoeff = AMAX(0.5, RegCoeff)

                    ' Shift is observed minus predicted intake; later years add it back and let it
                    ' decay toward zero, so the forecast starts on the data and drifts to the
                    ' estimate.
                    EdTerIntRateShift(IREG, igender) = EDTERINT(IREG, igender) - RegCoeff

                    If igender = 1 Then
                        Commons.XYTABL("GDP/Capita (PPP) Versus Tertiary Graduation Rate 1st Degree Male Log (MostRecent)", GDPPCP(IREG), Intersection, context)
                    Else
                        Commons.XYTABL("GDP/Capita (PPP) Versus Tertiary Graduation Rate 1st Degree Female Log (MostRecent)", GDPPCP(IREG), Intersection, context)
                    End If
                    Dim Shft2 As Single
                    Shft2 = EDTERGRATE(IREG, igender) - Intersection
                    EdTerGRateShift(IREG, igender) = Shft2


                    ' Per-grade dropout is the rate that turns intake into graduation over terlen
                    ' grades. Example: intake 50, graduation 25, four years: 1 - 0.5^0.25 ≈ 0.159.
                    ' When graduation exceeds intake the value would be negative and is floored at
                    ' 0.
                    Dropoutrate = AMAX(0, 1 - (EDTERGRATE(IREG, igender) / EDTERINT(IREG, igender)) ^ (1 / terlen(IREG)))
                    GradeWiseEnrollmentInit(IREG, igender, terstart(IREG), terlen(IREG), EDTERINT(IREG, igender), terstudents, Dropoutrate, drpoutgr, EDTERTOT(IREG, igender))
                    ' Computed gross enrollment in percent of tertiary-age population, capped at
                    ' 100; the 0.001 floor keeps the division defined for an empty population.
                    CalEdTerEnrG = Commons.Amin(100, (EDTERTOT(IREG, igender) / AMAX(0.001, terpop(IREG, igender)) * 100))
                    edterenrgshift(IREG, igender) = EDTERENRG(IREG, igender) - CalEdTerEnrG
                    ' Positive enrollment gaps decay over 100 years, negative ones over 25.
                    edterenrgshiftCTime(IREG, igender) = If(edterenrgshift(IREG, igender) > 0, 100, 25)
                    ' The first-year enrollment rate is kept; when edterpushon is 0, later years
                    ' cap graduation by it.
                    edterenrategI(IREG, igender) = EDTERENRG(IREG, igender)

                    ' The count is reset from observed enrollment, replacing the cohort-built
                    ' value used for the shift.
                    EDTERTOT(IREG, igender) = AMAX(0.001, terpop(IREG, igender)) * EDTERENRG(IREG, igender) / 100
                    ' Graduates are the population at the age tertiary ends times the graduation
                    ' rate as a fraction.
                    EDTERGRADS(IREG, igender) = fagedst(terstart(IREG) + terlen(IREG), IREG, igender) * (EDTERGRATE(IREG, igender) / 100)

                    ' Index 3 accumulates the gender sums; InitTots at the top of the region loop
                    ' starts it fresh.
                    EDTERTOT(IREG, 3) = EDTERTOT(IREG, 3) + EDTERTOT(IREG, igender)
                    EDTERGRADS(IREG, 3) = EDTERGRADS(IREG, 3) + EDTERGRADS(IREG, igender)

                    SpreadAdultTer(IREG, igender, terendcohort(IREG), EdTerPopPer, TEPPRI(IREG, igender), EDTERPERShift(IREG, igender))

                Next

                Dim Errxy3 As Single
                ' GDP per capita is capped at 50 before the lookup and the result kept within
                ' 1..70, so the science/engineering shift is measured against a bounded estimate.
                Commons.XYTABL("GDP/Capita (PPP) Versus Tertiary SciEngg Graduation Share (MostRecent)", Commons.Amin(50, GDPPCP(IREG)), ErrXY3, context)
                Errxy3 = AMAX(1, Commons.Amin(70, Errxy3))
                EDTerGRSciEnShift(IREG) = EDTERGRSCIEN(IREG) - Errxy3

                TertiaryTotals(IREG, AdultPop(IREG, 1), AdultPop(IREG, 2))

                Commons.sErrorSub = "IFsEduc First Year Expenditure " & IFUN & " : " & GRPS(1, IREG)
                ' Sets the base spending ratio, per-level cost shifts and look-ahead years that
                ' PerStudentCostCalc uses in later years.
                BudgetInitialize(IREG, spendcostRI(IREG), edexpperPriShift(IREG), edexpperSecLowrShift(IREG), edexpperSecUpprShift(IREG), edexpperTerShift(IREG), YrsAhead_USec(IREG), YrsAhead_Ter(IREG), context)

                ' Copies of the upper-secondary and tertiary cost shifts are kept apart from the
                ' working shifts for later per-student cost calculations.
                sedexpperSecUpprShift(IREG) = edexpperSecUpprShift(IREG)
                sedexpperTerShift(IREG) = edexpperTerShift(IREG)

                spendcostRIShift(IREG) = spendcostRI(IREG) - 1.1


                'Calculated Educ Variables
                EDEXPERPRII(IREG) = EDEXPERPRI(IREG)
                ' This loop runs to NGender, so the combined slot also gets a school-life
                ' expectancy.
                For igender = 1 To NGender
                    EDYRSSLE(IREG, igender) = CalcSLE(IREG, igender)
                Next
            Next

        Else
            ' Later-year branch: arrays keep last year's values, so shifts, saved s-values and
            ' impacts carry forward.
            CalcPopAllLevels()

            For IREG = 1 To NR
                For igender = 1 To NGender - 1
                    CalcAdultPop(IREG, igender, AdultPop(IREG, igender), AdultPop15to24(IREG, igender), AdultPop20to24(IREG, igender), AdultPop20to29(IREG, igender))
                Next
                ' Fills this region's security impact arrays; EdEnrSecurImpact(IREG, 3) later
                ' adjusts tertiary graduation.
                CalSecurImpact(IREG, GovIndSecurShift(IREG), edenrsecur, edqualsecur, context)
            Next
            Commons.sErrorSub = "IFsEduc All Years but First Expenditure " & IFUN & " : "
            For IREG = 1 To NR
                ' The region name follows the prefix, so the error tag ends with the region being
                ' processed.
                Commons.sErrorSub = "IFsEduc All Years but First Expenditure " & IFUN & " : " & GRPS(1, IREG)

                ' Per-student costs for all four levels are updated before primary and secondary
                ' run, so their first pass uses this year's costs.
                PerStudentCostCalc(IREG, edexpperPriShift(IREG), sEdPriPTR(IREG), iEDEXPERPRI(IREG), iAS_EDEXPERPRI(IREG), sCostPerDelta(IREG, 1), edexpperSecLowrShift(IREG), iEDEXPERSECLOWR(IREG), iAS_EDEXPERSECLOWR(IREG), sCostPerDelta(IREG, 2), edexpperSecUpprShift(IREG), sedexpperSecUpprShift(IREG), iEDEXPERSECUPPR(IREG), iAS_EDEXPERSECUPPR(IREG), sCostPerDelta(IREG, 3), YrsAhead_USec(IREG), sedexpperTerShift(IREG), edexpperTerShift(IREG), iEDEXPERTER(IREG), iAS_EDEXPERTER(IREG), sCostPerDelta(IREG, 4), YrsAhead_Ter(IREG), context)
            Next
            IFsEducPri_new_init(1, context)
            IFsEducSec_new_init(1, context)

            Dim Gdprict10 As Double
            Dim RegCoeff As Single
            For IREG = 1 To NR
                InitTots(IREG, "Ter")
                For igender = 1 To NGender - 1
                    If context.HistoricMode Then
                        If igender = 1 Then
                            TbName = "GDP/Capita (PPP) Versus Tertiary Gross Intake Rate Male (2000)"
                        Else
                            TbName = "GDP/Capita (PPP) Versus Tertiary Gross Intake Rate Female (2000)"
                        End If
                        Commons.XYTABL(TbName, GDPPCP(IREG), RegCoeff, context)
                    Else
                        If igender = 1 Then
                            Commons.AnalFunc("Ter Intake Male versus Sec Grads 20 to 24 Male, GDPPCP(Log) (Most Recent)", New Single() {sEDSECPER20to24(IREG, igender), GDPPCP(IREG)}, RegCoeff, {"EDSECPER20TO24 (Male)", "GDPPCP (Log)"}, context)
                        Else
                            Commons.AnalFunc("Ter Intake Female versus Sec Grads 20 to 24 Female, GDPPCP(Log) (Most Recent)", New Single() {sEDSECPER20to24(IREG, igender), GDPPCP(IREG)}, RegCoeff, {"EDSECPER20TO24 (Female)", "GDPPCP (Log)"}, context)
                        End If
                    End If
                    RegCoeff = AMAX(0.5, RegCoeff)
                    Dim Crategr1 As Integer
                    ' Positive intake shifts fade over 500 years, negative ones over 50, so a data
                    ' excess over the estimate lasts far longer than a shortfall.
                    Crategr1 = If(EdTerIntRateShift(IREG, igender) > 0, 500, 50)
                    EDTERINT(IREG, igender) = AMAX(0.5, RegCoeff + ConvergeOverTimeSmooth(EdTerIntRateShift(IREG, igender), 0, Crategr1, True))
                    iEdIntk(IREG, igender, 4) = EDTERINT(IREG, igender)
                    EDTERINT(IREG, igender) = AMAX(0.5, Commons.Amin(120, EDTERINT(IREG, igender)))
                    ' Intake above 105 is pulled toward 100 over 40 years instead of being cut at
                    ' once.
                    If EDTERINT(IREG, igender) > 105 Then EDTERINT(IREG, igender) = ConvergeOverTime(EDTERINT(IREG, igender), 100, 40)
                    FlowGoals(gEdTerInt(IREG, igender), EDTERINT(IREG, igender), edterintgr(IREG, igender), edterintgr(IREG, NGender), 50, 120, 3, edterinttrgtyr(IREG), iEdTerInt(IREG, igender))

                Next


                ' Parity is applied to intake before graduation is set, because graduation is
                ' capped at intake minus 1.
                GenderParityCalc(edtergndreqint(IREG), EDTERINT(IREG, 1), EDTERINT(IREG, 2), "Ter")

                For igender = 1 To NGender - 1
                    If igender = 1 Then
                        Commons.XYTABL("GDP/Capita (PPP) Versus Tertiary Graduation Rate 1st Degree Male Log (MostRecent)", GDPPCP(IREG), Intersection, context)
                    Else
                        Commons.XYTABL("GDP/Capita (PPP) Versus Tertiary Graduation Rate 1st Degree Female Log (MostRecent)", GDPPCP(IREG), Intersection, context)
                    End If
                    Dim Crategr1 As Integer
                    Crategr1 = If(EdTerGRateShift(IREG, igender) > 0, 500, 60)
                    ' Graduation follows the GDP estimate plus a fading shift and stays between
                    ' 0.1 and intake minus 1.
                    EDTERGRATE(IREG, igender) = AMAX(0.1, Commons.Amin(EDTERINT(IREG, igender) - 1, Intersection + ConvergeOverTime(EdTerGRateShift(IREG, igender), 0, Crategr1)))
                    ' Security moves graduation by at most 5 points either way, then the result is
                    ' held within 0.1..85.
                    EDTERGRATE(IREG, igender) = EDTERGRATE(IREG, igender) + AMAX(-5, Commons.Amin(5, EdEnrSecurImpact(IREG, 3)))
                    EDTERGRATE(IREG, igender) = AMAX(0.1, Commons.Amin(85, EDTERGRATE(IREG, igender)))
                    iEdSurv(IREG, igender, 4) = EDTERGRATE(IREG, igender)

                    FlowGoals(gEdTerGrate(IREG, igender), EDTERGRATE(IREG, igender), edtergradgr(IREG, igender), edtergradgr(IREG, NGender), 50, 120, 3, edtergradtrgtyr(IREG), iEdTerGrate(IREG, igender))

                Next
                GenderParityCalc(edtergndreqgrad(IREG), EDTERGRATE(IREG, 1), EDTERGRATE(IREG, 2), "Ter")
                For igender = 1 To NGender - 1

                    ' Per-grade dropout from the current rates, same formula as the first year.
                    Dropoutrate = AMAX(0, 1 - (EDTERGRATE(IREG, igender) / EDTERINT(IREG, igender)) ^ (1 / terlen(IREG)))
                    ' Estimated tertiary enrollment count handed to BudgetAllocation; survival is
                    ' graduation as a percent of intake. Example: intake 50, graduation 25 gives
                    ' survival 50.
                    ud_EdEnrGCt(IREG, igender, 4) = terpop(IREG, igender) * CalcEnrfromIntakeNSurv(5, EDTERINT(IREG, igender), 100 * EDTERGRATE(IREG, igender) / EDTERINT(IREG, igender), Dropoutrate) / 100
                    ' The fading enrollment gap is added so the budget sees the same calibrated
                    ' level as the final enrollment.
                    ud_EdEnrGCt(IREG, igender, 4) = ud_EdEnrGCt(IREG, igender, 4) + terpop(IREG, igender) * (ConvergeOverTime1(edterenrgshift(IREG, igender), 0, edterenrgshiftCTime(IREG, igender)) / 100)
                    ' Intake is rebuilt from the stored base times the smoothed budget impact from
                    ' earlier years, then floored by the goal when one is set.
                    EDTERINT(IREG, igender) = AMAX(0.5, Commons.Amin(120, iEdIntk(IREG, igender, 4) * sIntakeImpact(IREG, igender, 4)))
                    If edterintgr(IREG, igender) > 0 Or edterintgr(IREG, NGender) > 0 Or edterinttrgtyr(IREG) > 0 Then
                        EDTERINT(IREG, igender) = AMAX(gEdTerInt(IREG, igender), EDTERINT(IREG, igender))
                    End If

                    EDTERGRATE(IREG, igender) = AMAX(0.1, Commons.Amin(85, iEdSurv(IREG, igender, 4) * sSurvImpact(IREG, igender, 4)))
                    If edtergradgr(IREG, igender) > 0 Or edtergradgr(IREG, NGender) > 0 Or edtergradtrgtyr(IREG) > 0 Then EDTERGRATE(IREG, igender) = AMAX(gEdTerGrate(IREG, igender), EDTERGRATE(IREG, igender))


                Next
                ' Parity is reapplied because the impact scaling and goal floors can change the
                ' gender gap.
                GenderParityCalc(edtergndreqint(IREG), EDTERINT(IREG, 1), EDTERINT(IREG, 2), "Ter")
                GenderParityCalc(edtergndreqgrad(IREG), EDTERGRATE(IREG, 1), EDTERGRATE(IREG, 2), "Ter")

                For igender = 1 To NGender - 1

                    ' A total multiplier other than 1 replaces the gender-specific one; otherwise
                    ' the gender multiplier applies. The result stays within 1..100.
                    EDTERINT(IREG, igender) = AMAX(1, Commons.Amin(100, EDTERINT(IREG, igender) * If(edterintm(IREG, NGender) <> 1, edterintm(IREG, NGender), edterintm(IREG, igender))))
                    EDTERGRATE(IREG, igender) = AMAX(1, Commons.Amin(100, EDTERGRATE(IREG, igender) * If(edtergradm(IREG, NGender) <> 1, edtergradm(IREG, NGender), edtergradm(IREG, igender))))
                    If edterpushon(IREG) = 0 Then EDTERGRATE(IREG, igender) = Commons.Amin(edterenrategI(IREG, igender), EDTERGRATE(IREG, igender))

                    ' These post-multiplier values are the denominators for the impact smoothing
                    ' at NsxTer.
                    iEdIntk(IREG, igender, 4) = EDTERINT(IREG, igender)
                    iEdSurv(IREG, igender, 4) = EDTERGRATE(IREG, igender)
                    Dropoutrate = AMAX(0, 1 - (EDTERGRATE(IREG, igender) / EDTERINT(IREG, igender)) ^ (1 / terlen(IREG)))
                    GradeWiseEnrollmentCalc(IREG, igender, terstart(IREG), terlen(IREG), EDTERINT(IREG, igender), 0, terstudents, SaveStudentCohorts, 4, EDTERTOT(IREG, igender), Dropoutrate, True, "All")
                    EDTERTOT(IREG, igender) = EDTERTOT(IREG, igender) + terpop(IREG, igender) * (ConvergeOverTime1(edterenrgshift(IREG, igender), 0, edterenrgshiftCTime(IREG, igender)) / 100)
                Next


                ' Target spending ratio is 1.1 plus a shift fading over 70 years.
                Gdprict10 = 1.1 + ConvergeOverTime1(spendcostRIShift(IREG), 0, 70)


                ' The ratio moves at most 1% a year toward the target. Example: ratio 1.5, target
                ' 1.3 gives max(1.485, min(1.515, 1.3)) = 1.485.
                spendcostRI(IREG) = AMAX(spendcostRI(IREG) * 0.99, Commons.Amin(spendcostRI(IREG) * 1.01, Gdprict10))

                For igender = 1 To NGender - 1
                    ' Current intake and survival for all four levels are passed to the budget
                    ' step, which may replace them.
                    fEdIntk(IREG, igender, 1) = EDPRIINTN(IREG, igender)
                    fEdIntk(IREG, igender, 2) = EDSECLOWRTRAN(IREG, igender)
                    fEdIntk(IREG, igender, 3) = EDSECUPPRTRAN(IREG, igender)
                    fEdIntk(IREG, igender, 4) = EDTERINT(IREG, igender)
                    fEdSurv(IREG, igender, 1) = EDPRISUR(IREG, igender)
                    fEdSurv(IREG, igender, 2) = EDSECLOWRGRATE(IREG, igender)
                    fEdSurv(IREG, igender, 3) = EDSECUPPRGRATE(IREG, igender)
                    fEdSurv(IREG, igender, 4) = EDTERGRATE(IREG, igender)
                Next
                BudgetAllocation(IREG, convtoexchange(IREG), spendcostRI(IREG), calexpperstudpri(IREG), calexpperstudseclowr(IREG), calexpperstudsecuppr(IREG), calexpperstudsec(IREG), calexpperstudter(IREG), iEDEXPERPRI(IREG), iEDEXPERSECLOWR(IREG), iEDEXPERSECUPPR(IREG), iEDEXPERTER(IREG), ud_EdEnrGCt)
            Next
            ' Yearly caps for the budget effect: intake and survival may fall at most 3 points or
            ' rise at most 6 from last year's pre-quality value.
            MxIntDown = 3
            MxIntUp = 6
            MxSurDown = 3
            MxSurUp = 6

            ' Primary and secondary run a second time, now with the allocated budget.
            IFsEducPri_new_init(2, context)
            IFsEducSec_new_init(2, context)

            Commons.sErrorSub = "IFsEduc All years but First After Budget: Tertiary " & IFUN
            For IREG = 1 To NR
                Commons.sErrorSub = "IFsEduc All years but First After Budget: Tertiary " & IFUN & ": " & GRPS(1, IREG)
                Dim sur2 As Single
                Dim Chg1 As Single
                ' With the budget off, the tertiary budget feedback is skipped and only cohorts
                ' and totals are recomputed at NsxTer.
                If edbudgon(IREG) = 0 Then GoTo NsxTer
                Dim GVar2 As Double
                BudgetImpactParam = CalcBudgetImpact("Tertiary", IREG, spendcostRI(IREG))


                ' Budget impact for level 4 (tertiary) is kept for reporting.
                EXTRASTDRATIO(IREG, 4) = BudgetImpactParam
                For igender = 1 To NGender - 1
                    intakefactor(igender) = FlowFactor(BudgetImpactParam, EDTERINT(IREG, igender), 100, EDTERINT(IREG, igender), 5, "Intk")
                    Chg1 = 100 * (BudgetImpactParam - 1) * intakefactor(igender)
                    If sCostPerDelta(IREG, 4) > 1 Then Chg1 = AMAX(0, Chg1)

                    ' If any intake multiplier or gdsm differs from 1, the year-to-year cap is
                    ' dropped and only the 1..120 bounds hold.
                    If edterintm(IREG, NGender) <> 1 Or edterintm(IREG, igender) <> 1 Or gdsm(IREG, 3) <> 1 Then
                        ' Budget effect scales with the room left below 100, and the impact is
                        ' floored at 0.95. Example: intake 40, impact 1.1 gives 40 × (1 + 0.1 ×
                        ' 0.6) = 42.4.
                        fEdIntk(IREG, igender, 4) = Commons.Amin(120, AMAX(1, EDTERINT(IREG, igender) * (1 + (Commons.AMAX(BudgetImpactParam, 0.95) - 1) * ((100 - EDTERINT(IREG, igender)) / 100))))
                    Else
                        fEdIntk(IREG, igender, 4) = Commons.Amin(sEdTerInt_pre_qtql(IREG, igender) + MxIntUp, AMAX(sEdTerInt_pre_qtql(IREG, igender) - MxIntDown, (EDTERINT(IREG, igender) * (1 + (AMAX(BudgetImpactParam, 0.95) - 1) * ((100 - EDTERINT(IREG, igender)) / 100)))))
                    End If
                    ' Saved so next year's cap is measured from this value.
                    sEdTerInt_pre_qtql(IREG, igender) = fEdIntk(IREG, igender, 4)

                    GVar2 = 1 + 0.4 * (fEdIntk(IREG, igender, 4) / EDTERINT(IREG, igender) - 1)
                    ' The quality term for tertiary scales the budget-adjusted intake, then the
                    ' 0.5 floor is applied.
                    EDTERINT(IREG, igender) = AMAX(0.2, Commons.Amin(120, fEdIntk(IREG, igender, 4) * edqtqltrm(IREG, 4)))
                    EDTERINT(IREG, igender) = AMAX(0.5, EDTERINT(IREG, igender))


                    ' FlowFactor is given the updated intake as well as the current graduation
                    ' rate.
                    sur2 = FlowFactor(BudgetImpactParam, EDTERGRATE(IREG, igender), 100, EDTERINT(IREG, igender), 5, "Sur")


                    Chg1 = 100 * (BudgetImpactParam - 1) * sur2
                    If sCostPerDelta(IREG, 4) > 1 Then Chg1 = AMAX(0, Chg1)


                    If edtergradm(IREG, NGender) <> 1 Or edtergradm(IREG, igender) <> 1 Or gdsm(IREG, 3) <> 1 Then
                        ' Graduation uses the same room-below-100 scaling, with room measured from
                        ' a rate capped at 100.
                        fEdSurv(IREG, igender, 4) = Commons.Amin(100, AMAX(1, EDTERGRATE(IREG, igender) * (1 + (Commons.AMAX(BudgetImpactParam, 0.95) - 1) * ((100 - Commons.Amin(EDTERGRATE(IREG, igender), 100)) / (100)))))
                    Else
                        fEdSurv(IREG, igender, 4) = Commons.Amin(sEdTerGrate_pre_qtql(IREG, igender) + MxSurUp, AMAX(sEdTerGrate_pre_qtql(IREG, igender) - MxSurDown, (EDTERGRATE(IREG, igender) * (1 + (AMAX(BudgetImpactParam, 0.95) - 1) * ((100 - Commons.Amin(EDTERGRATE(IREG, igender), 100)) / 100)))))
                    End If
                    sEdTerGrate_pre_qtql(IREG, igender) = fEdSurv(IREG, igender, 4)
                    ' Final graduation stays below intake minus 1 and 85 and is floored at 0.05.
                    EDTERGRATE(IREG, igender) = AMAX(0.05, Commons.Amin(EDTERINT(IREG, igender) - 1, Commons.Amin(85, fEdSurv(IREG, igender, 4) * edqtqltrm(IREG, 4))))
                    If edterpushon(IREG) = 0 Then EDTERGRATE(IREG, igender) = Commons.Amin(edterenrategI(IREG, igender), EDTERGRATE(IREG, igender))
                Next

' Both budget paths meet here; totals are cleared so the sum over genders is rebuilt from final
' rates.
NsxTer:
                EDTERTOT(IREG, 3) = 0
                EDTERGRADS(IREG, 3) = 0
                For igender = 1 To NGender - 1
                    ' Impact memory keeps 80% of its value and moves 20% by the ratio of
                    ' post-budget to pre-budget rate. Example: impact 1, ratio 1.1 gives 0.8 +
                    ' 0.22 = 1.02.
                    sIntakeImpact(IREG, igender, 4) = 0.8 * sIntakeImpact(IREG, igender, 4) + 0.2 * sIntakeImpact(IREG, igender, 4) * fEdIntk(IREG, igender, 4) / iEdIntk(IREG, igender, 4)
                    sSurvImpact(IREG, igender, 4) = 0.8 * sSurvImpact(IREG, igender, 4) + 0.2 * sSurvImpact(IREG, igender, 4) * fEdSurv(IREG, igender, 4) / iEdSurv(IREG, igender, 4)
                    Dropoutrate = AMAX(0, 1 - (EDTERGRATE(IREG, igender) / EDTERINT(IREG, igender)) ^ (1 / terlen(IREG)))
                    ' Second cohort pass with the final rates.
                    GradeWiseEnrollmentCalc(IREG, igender, terstart(IREG), terlen(IREG), EDTERINT(IREG, igender), 0, terstudents, SaveStudentCohorts, 4, EDTERTOT(IREG, igender), Dropoutrate, False, "All")
                    EDTERGRADS(IREG, igender) = fagedst(terstart(IREG) + terlen(IREG), IREG, igender) * (EDTERGRATE(IREG, igender) / 100)
                    ' Here the ratio is capped at 120, not 100 as in the first year, and the 1e-7
                    ' floor keeps the division defined.
                    CalEdTerEnrG = Commons.Amin(120, (EDTERTOT(IREG, igender) / AMAX(0.0000001, terpop(IREG, igender)) * 100))
                    EDTERENRG(IREG, igender) = CalEdTerEnrG + ConvergeOverTime1(edterenrgshift(IREG, igender), 0, edterenrgshiftCTime(IREG, igender))
                    ' The count is restated from the final enrollment ratio so it includes the
                    ' fading gap.
                    EDTERTOT(IREG, igender) = EDTERENRG(IREG, igender) * terpop(IREG, igender) / 100
                    EDTERTOT(IREG, 3) = EDTERTOT(IREG, 3) + EDTERTOT(IREG, igender)
                    EDTERGRADS(IREG, 3) = EDTERGRADS(IREG, 3) + EDTERGRADS(IREG, igender)
                    ' Five-year age cohorts age by one year: each moves a fifth toward the next
                    ' younger cohort. Running from oldest down means each update reads a younger
                    ' value not yet changed this year.
                    For idt = NCohorts To CInt(terendcohort(IREG) + 2) Step -1
                        EdTerPopPer(idt, IREG, igender) = EdTerPopPer(idt, IREG, igender) + (EdTerPopPer(idt - 1, IREG, igender) / 5) - EdTerPopPer(idt, IREG, igender) / 5

                    Next
                    Dim dq As Single
                    Dim df As Single
                    ' dq is derived from the tertiary end cohort and the age secondary ends plus
                    ' 5, in units of 5 years; it scales df for the usec cohort and a zero makes
                    ' that cohort's share 0.
                    dq = (terendcohort(IREG) * 5 - 1 - (EDPRISTART(IREG) + EDPRILEN(IREG) + edseclowrlen(IREG) + edsecupprlen(IREG) + 5)) / 5
                    df = AMAX(1, Commons.Amin(100, EDTERGRATE(IREG, igender)))
                    ' The graduation rate is scaled by a factor that moves TEPPRI toward 1 over 15
                    ' years, then kept within 1..100.
                    df = AMAX(1, Commons.Amin(100, df * ConvergeOverTime(TEPPRI(IREG, igender), 1, 15)))
                    ' The newest adult cohort moves one fifth toward df each year.
                    EdTerPopPer(terendcohort(IREG) + 1, IREG, igender) = AMAX(0.001, Commons.Amin(100, (EdTerPopPer(terendcohort(IREG) + 1, IREG, igender) * 4 + df) / 5))
                    If dq = 0 Then
                        EdTerPopPer(usec(IREG), IREG, igender) = 0
                    Else
                        EdTerPopPer(usec(IREG), IREG, igender) = Commons.Amin(100, AMAX(0.001, dq * df))
                    End If
                    ' Cohorts younger than the tertiary end cohort are cleared, from cohort 4 up.
                    For idt = 4 To CInt(terendcohort(IREG) - 1)
                        EdTerPopPer(idt, IREG, igender) = 0
                    Next
                    EDTERPER(IREG, igender) = 0
                    ' Adult tertiary share is the age-weighted sum of cohort shares, divided by
                    ' adult population (floored at 0.0001) and corrected by a shift fading over 70
                    ' years.
                    For idt = NCohorts To CInt(terendcohort(IREG)) Step -1
                        EDTERPER(IREG, igender) = EDTERPER(IREG, igender) + EdTerPopPer(idt, IREG, igender) * agedst(idt, IREG, igender)
                    Next

                    EDTERPER(IREG, igender) = EDTERPER(IREG, igender) / AMAX(0.0001, AdultPop(IREG, igender)) + ConvergeOverTime(EDTERPERShift(IREG, igender), 0, 70)
                    EDTERPER(IREG, igender) = AMAX(1, Commons.Amin(100, EDTERPER(IREG, igender)))

                Next

                ' Science and engineering share is updated with its first-year shift before totals
                ' are rebuilt.
                Call CalEdTerSciEn(IREG, EDTerGRSciEnShift(IREG), context)
                TertiaryTotals(IREG, AdultPop(IREG, 1), AdultPop(IREG, 2))

                For igender = 1 To NGender
                    EDYRSSLE(IREG, igender) = CalcSLE(IREG, igender)
                Next

            Next
        End If

        ' Runs every year after either branch, since education years depend on the student and
        ' attainment arrays just updated.
        For IREG = 1 To NR
            CalcEducationyears(IY, IREG, pristudents, seclowrstudents, secupprstudents, terstudents, EdPriPopPer, EdUpprSecPopPer, EdTerPopPer, edyrsag15to24difi(IREG, 1), edyrsag15to24difi(IREG, 2), EdPartialPopPer15to24, sEdPartialPopPer15to24, edyrsag20to29difi(IREG, 1), edyrsag20to29difi(IREG, 2), EdPartialPopPer20to29, sEdPartialPopPer20to29, edyrsag15difi(IREG, 1), edyrsag15difi(IREG, 2), EdPartialPopPer15, sEdPartialPopPer15, edyrsag25difi(IREG, 1), edyrsag25difi(IREG, 2), EdPartialPopPer25, sEdPartialPopPer25)


            If ifsexomodelid > 0 Then
                ' When an exogenous model is set, years of education at 15 and 25 are replaced for
                ' male, female and total; the year passed is FirstYear + IY - 1.
                ReplaceVarWithExogenousForecastxReg("EDYRSAG15", "Male", "", CStr(CShort(FirstYear + IY) - 1), IREG, context, False, 0, -5)
                ReplaceVarWithExogenousForecastxReg("EDYRSAG15", "Female", "", CStr(CShort(FirstYear + IY) - 1), IREG, context, False, 0, -5)
                ReplaceVarWithExogenousForecastxReg("EDYRSAG15", "Total", "", CStr(CShort(FirstYear + IY) - 1), IREG, context, False, 0, -5)
                ReplaceVarWithExogenousForecastxReg("EDYRSAG25", "Male", "", CStr(CShort(FirstYear + IY) - 1), IREG, context, False, 0, -5)
                ReplaceVarWithExogenousForecastxReg("EDYRSAG25", "Female", "", CStr(CShort(FirstYear + IY) - 1), IREG, context, False, 0, -5)
                ReplaceVarWithExogenousForecastxReg("EDYRSAG25", "Total", "", CStr(CShort(FirstYear + IY) - 1), IREG, context, False, 0, -5)
            End If


            ' Saved after any exogenous replacement, so the s-values hold the final figures.
            SEDYRSAG25(IREG, 3) = EDYRSAG25(IREG, 3)
            SEDYRSAG25(IREG, 2) = EDYRSAG25(IREG, 2)
            SEDYRSAG25(IREG, 1) = EDYRSAG25(IREG, 1)
            SEDYRSAG15v2(IREG, 3) = EDYRSAG15(IREG, 3)
            SEDYRSAG15v2(IREG, 2) = EDYRSAG15(IREG, 2)
            SEDYRSAG15v2(IREG, 1) = EDYRSAG15(IREG, 1)
        Next

        Commons.sErrorSub = "Education Saving Values : "
        For IREG = 1 To NR
            Commons.sErrorSub = "Education Saving Values : " & GRPS(1, IREG)

            If edprigoalexperon(IREG) = 0 Then edprigoalexper(IREG) = EDEXPERPRII(IREG)
            sEdPriPTR(IREG) = EDPRIPTR(IREG)


            If IY > 1 Then


                If edbudgon(IREG) > 0 Then
                    Dim classroncur As Boolean = True
                    Dim aer12 As Single
                    Dim aer23 As Single
                    Dim constantdeltacostscur As Single
                    Dim aer1 As Single
                    Dim aer2 As Single
                    Dim aer3 As Single
                    Dim aer4 As Single
                    Dim aer22 As Single
                    Dim aer33 As Single
                    Dim cuterror12 As Single
                    Dim currenterror As Single


                    ' Each level's per-student spending is rescaled so that spending times GDP per
                    ' capita times enrollment matches its budget share divided by the spending
                    ' ratio. Example: target 200, implied 250 scales spending by 0.8. Floors of
                    ' 1e-6 and 1e-7 keep the divisions defined.
                    If classroncur Then

                        convtoexchange(IREG) = 1

                        aer4 = GDS(IREG, 3) * GDSED(IREG, 1) / AMAX(0.0000001, spendcostRI(IREG))
                        aer12 = EDEXPERPRI(IREG) * GDPPC(IREG) * (EDPRITOT(IREG, 1) + EDPRITOT(IREG, 2)) / 100
                        EDEXPERPRI(IREG) = EDEXPERPRI(IREG) * aer4 / AMAX(0.000001, aer12)

                        aer23 = GDS(IREG, 3) * GDSED(IREG, 2) / AMAX(0.0000001, spendcostRI(IREG))
                        aer2 = EDEXPERSECLOWR(IREG) * GDPPC(IREG) * (EDSECLOWRTOT(IREG, 1) + EDSECLOWRTOT(IREG, 2)) / 100
                        EDEXPERSECLOWR(IREG) = EDEXPERSECLOWR(IREG) * aer23 / AMAX(0.000001, aer2)

                        constantdeltacostscur = GDS(IREG, 3) * GDSED(IREG, 3) / AMAX(0.0000001, spendcostRI(IREG))
                        aer3 = EDEXPERSECUPPR(IREG) * GDPPC(IREG) * (EDSECUPPRTOT(IREG, 1) + EDSECUPPRTOT(IREG, 2)) / 100
                        EDEXPERSECUPPR(IREG) = EDEXPERSECUPPR(IREG) * constantdeltacostscur / AMAX(0.000001, aer3)

                        cuterror12 = GDS(IREG, 3) * GDSED(IREG, 4) / AMAX(0.0000001, spendcostRI(IREG))
                        aer1 = EDEXPERTER(IREG) * GDPPC(IREG) * (EDTERTOT(IREG, 1) + EDTERTOT(IREG, 2)) / 100
                        EDEXPERTER(IREG) = EDEXPERTER(IREG) * cuterror12 / AMAX(0.000001, aer1)

                    End If

                    aer22 = GDS(IREG, 3) * convtoexchange(IREG)
                    aer22 = aer22 / spendcostRI(IREG)
                    aer12 = EDEXPERPRI(IREG) * GDPPC(IREG) * (EDPRITOT(IREG, 1) + EDPRITOT(IREG, 2)) / 100
                    aer2 = EDEXPERSECLOWR(IREG) * GDPPC(IREG) * (EDSECLOWRTOT(IREG, 1) + EDSECLOWRTOT(IREG, 2)) / 100
                    aer3 = EDEXPERSECUPPR(IREG) * GDPPC(IREG) * (EDSECUPPRTOT(IREG, 1) + EDSECUPPRTOT(IREG, 2)) / 100
                    aer1 = EDEXPERTER(IREG) * GDPPC(IREG) * (EDTERTOT(IREG, 1) + EDTERTOT(IREG, 2)) / 100
                    aer33 = aer2 + aer3
                    aer4 = (aer12 + aer33 + aer1) * convtoexchange(IREG)
                    currenterror = (aer22 - aer4)
                End If
                ' Updates the per-level cost deltas in sCostPerDelta; a delta above 1 later stops
                ' budget changes from going negative.
                EdCostDelta(IREG, sCostPerDelta, iEDEXPERPRI(IREG), iEDEXPERSECLOWR(IREG), iEDEXPERSECUPPR(IREG), iEDEXPERTER(IREG))
            End If
            EDTOTCOST(IREG) = SpendSumCalc(IREG)

            ' Final spending is saved for the next year's per-student cost step.
            sEDEXPERPRI(IREG) = EDEXPERPRI(IREG)
            sEdExPerSecLowr(IREG) = EDEXPERSECLOWR(IREG)
            sEDEXPERSECUPPR(IREG) = EDEXPERSECUPPR(IREG)
            sEdExPerTer(IREG) = EDEXPERTER(IREG)
            sEDEXPERSEC(IREG) = EDEXPERSEC(IREG)

            ' Parity on vocational shares is applied before saving, so the saved values include
            ' it.
            GenderParityCalc(edseclowrgndreqgrad(IREG), EDSECLOWRVOC(IREG, 1), EDSECLOWRVOC(IREG, 2), "SecLowr")
            GenderParityCalc(edsecupprgndreqgrad(IREG), EDSECUPPRVOC(IREG, 1), EDSECUPPRVOC(IREG, 2), "SecUppr")
            For igender = 1 To NGender


                ' Runs to NGender, so the combined slot is also saved.
                EducSaveForNextYear_New_Init(IREG, igender)
            Next

            For igender = 1 To NGender - 1
                sOvrAgeIntk_Pri(IREG, igender) = OverageInGr1Pcnt(IREG, igender)
            Next
            ' Female-to-male tertiary enrollment ratio, rounded to five decimals.
            sEdTerEnrollGrossRAT(IREG) = Math.Round(CDbl(EDTERENRG(IREG, 2) / EDTERENRG(IREG, 1)), 5)

        Next

        ' Quality has separate first-year and later-year steps, run after all regions are saved.
        If Commons.IY = 1 Then
            IFsEducQual1FirstYear(context)
        Else

            IFsEducQual1AllButFirstYear(context)
        End If

        ' Results are written to the population store only after the quality step has run.
        WritetoPOPDB(context)

    End Sub
End Module
