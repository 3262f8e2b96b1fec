' Sets up the education model's base year. It reallocates every education array for NR regions and
' the gender columns, then loads attainment data by level. It turns that data into cumulative
' population shares by cohort, pulling the cohort-4 primary share toward EDPRIPER15TO19. For each
' region and gender, it compares observed transition, graduation, intake and enrollment rates with
' table or function estimates at GDPPCP(r), and keeps the differences as shift arrays. It then
' rebuilds grade cohorts, totals and budget shifts. Order matters: allocation runs before
' EducInit, primary before secondary, secondary before tertiary within each region, and
' IFsEduc1AllYears runs last. Option Strict Off lets Rounded Doubles land in Integers and Double
' expressions land in Singles without explicit casts.
Option Strict Off


Imports ifs.data
Imports System.Runtime.InteropServices

Partial Public Module Education

    '*******************************************************************************************************
    '***************************************** First Year Subroutine ***************************************
    '*******************************************************************************************************

    Public Sub IFsEduc1FirstYear(context As IForecastContext)
        ' ReDim without Preserve drops any earlier contents, so every array below starts at zero
        ' on each call. A bound of NR gives indices 0 to NR, while the loops use 1 to NR.
        ReDim Economy.SGOVINDSECUR(NR)

        ' sErrorSub is a progress label that is overwritten at each stage, and later per region,
        ' so it always names the step that was last entered.
        sErrorSub = "IFsEduc1"

        ReDim iEDEXPERPRI(NR), _
            iEDEXPERSECLOWR(NR), _
            iEDEXPERSECUPPR(NR), _
            iEDEXPERTER(NR)

        ReDim EDSECLOWRVOCI(NR, NGender), _
            EDSECUPPRVOCI(NR, NGender), _
            SEPPRI(NR, NGender), _
            PEPPRI(NR, NGender), _
            TEPPRI(NR, NGender), _
            EPPShft(NR, NGender), _
            ESPShft(NR, NGender), _
            EDTERPERShift(NR, NGender), _
            EDTerGRSciEnShift(NR), _
            EDBUDDEM(NR)

        ReDim drpoutgr(10)

        ReDim edPrienrgshift(NR, NGender), _
            edpriintnshift(NR, NGender), _
            edprienrnshift(NR, NGender), _
            EDPRICRShift(NR, NGender), _
            edprisurshift(NR, NGender)

        ' These arrays stop at NGender - 1, matching the gender loops below, which run c = 1 To
        ' NGender - 1 and never touch the last gender column.
        ReDim sOvrAgeIntk_Pri(NR, NGender - 1), cOvrAgeIntk_Pri(NR, NGender - 1)

        ReDim PcntBack(NR, NGender), PoolPrimary(NR, NGender), RtrnRt(NR, NGender), PoolInflow(15, NR, NGender), _
            DropOut1st_No(NR, NGender), _
            sEDPRIINT(NR, NGender), _
            sEDPRIINT_Max(NR, NGender), _
            sEDPRISUR(NR, NGender), _
            sEdPriPTR(NR), sedpriintn(NR, NGender),
            spridropoutnet(NR, NGender)

        ReDim PristudentsNet(10, NR, NGender),
            sEdPriEnrn(NR, NGender), _
            pristudentsbyage(10, NR, NGender), _
            prigradsbyage(10, NR, NGender), _
            outofschoolbyage(10, NR, NGender)

        ReDim OverageInGr1Count(NR, NGender), _
            RetGr1Pcnt(NR, NGender), _
            OverageInGr1Pcnt(NR, NGender)

        ReDim sfagedst(NAges, NR, 2)

        ReDim gEDPRIINTN(NR, NGender), _
            gEDPRISUR(NR, NGender), _
            iEDPRIINTN(NR, NGender)

        ReDim sedseclowrenrg(NR, NGender), _
            sEdSecUpprEnrG(NR, NGender), _
            EdSLTranShift(NR, NGender), _
            edseclowrenrgshift(NR, NGender), _
            EdSecLowrSurShift(NR, NGender), _
            EdSUTranShift(NR, NGender), _
            edsecUpprenrgshift(NR, NGender), _
            EdSecUpprSurShift(NR, NGender)

        ReDim seclowrstudents(7, NR, NGender), _
            secupprstudents(7, NR, NGender), _
            SaveSecLowUpStudentCohorts(NR, 7, NGender, 2)

        ReDim sEdSecLowrTran(NR, NGender), sEdSecLowrEnrgGen(NR, NGender), sEdSecLowrShareVoc(NR, NGender), _
            sEdSecUpprTran(NR, NGender), sEdSecUpprEnrgGen(NR, NGender), sEdSecUpprShareVoc(NR, NGender)

        ReDim sEdPriIntN_pre_qtql(NR, NGender), _
            sEdPriSur_pre_qtql(NR, NGender), _
            sEdSecLowrTran_pre_qtql(NR, NGender), _
            sEdSecLowrGRate_pre_qtql(NR, NGender), _
            sEdSecUpprTran_pre_qtql(NR, NGender), _
            sEdSecUpprGRate_pre_qtql(NR, NGender), _
            sEdTerInt_pre_qtql(NR, NGender), _
            sEdTerGrate_pre_qtql(NR, NGender)

        ReDim iAS_EDEXPERPRI(NR), _
            iAS_EDEXPERSECLOWR(NR), _
            iAS_EDEXPERSECUPPR(NR), _
            iAS_EDEXPERTER(NR), _
            sEdSLTrnMx(NR, NGender - 1), _
            sEdSLSurMx(NR, NGender), _
            sEdSUTrnMx(NR, NGender - 1), _
            sEdSUSurMx(NR, NGender), _
            EdSecEnrNShift(NR, NGender), _
            sEdSecEnrN(NR, NGender), _
            sEdTerEnrG(NR, NGender), _
            edterenrgshift(NR, NGender), _
            EdTerGRateShift(NR, NGender), _
            EdTerIntRateShift(NR, NGender), _
            sEDTERINT(NR, NGender), _
            sEDTERGRATE(NR, NGender)

        ReDim pristudents(10, NR, NGender), _
            secstudents(10, NR, NGender), _
            terstudents(10, NR, NGender), _
            SaveStudentCohorts(NR, 10, NGender, 4)

        ReDim AdultPop(NR, NGender), _
            EdPriPopPer(NCohorts, NR, NGender), _
            sEdPriPopPer(NCohorts, NR, NGender), _
            AdultPop15to24(NR, NGender), _
            sEDSECPER15to24(NR, NGender), _
            sEDSECPER(NR, NGender), _
            EPPShft15to24(NR, NGender), _
            ESPShft15to24(NR, NGender), _
            EdUpprSecPopPer(NCohorts, NR, NGender), _
            sEdUpprSecPopPer(NCohorts, NR, NGender), _
            EdTerPopPer(NCohorts, NR, NGender), _
            sEdTerPopPer(NCohorts, NR, NGender), _
            EdPartialPopPer(NCohorts, NR, NGender), _
            sEdPartialPopPer(NCohorts, NR, NGender), _
            EdPartialPopPer15(NCohorts, NR, NGender), _
            sEdPartialPopPer15(NCohorts, NR, NGender), _
            EdPartialPopPer25(NCohorts, NR, NGender), _
            sEdPartialPopPer25(NCohorts, NR, NGender), _
            EdYears25(NCohorts, NR, NGender), _
            EdPriPopPerTotWIC(NCohorts, NR, NGender), _
            sEdPriPopPerTotWIC(NCohorts, NR, NGender), _
            EdLowrSecPopPerTotWIC(NCohorts, NR, NGender), _
            sEdLowrSecPopPerTotWIC(NCohorts, NR, NGender), _
            EdUpprSecPopPerTotWIC(NCohorts, NR, NGender), _
            sEdUpprSecPopPerTotWIC(NCohorts, NR, NGender), _
            EdTerPopPerTotWIC(NCohorts, NR, NGender), _
            sEdTerPopPerTotWIC(NCohorts, NR, NGender), _
            EdPartialPopPerTotWIC(NCohorts, NR, NGender), _
            sEdPartialPopPerTotWIC(NCohorts, NR, NGender)

        ReDim edexpperPriShift(NR), _
            edexpperSecLowrShift(NR), _
            edexpperSecUpprShift(NR), _
            edexpperTerShift(NR), _
            sedexpperSecUpprShift(NR), _
            sedexpperTerShift(NR), _
            spendcostRI(NR), _
            spendcostRIShift(NR), _
            convtoexchange(NR), _
            intakefactor(NGender)

        ReDim edyrsag25difi(NR, NGender - 1), _
            edyrsag15difi(NR, NGender - 1), _
            edyrsag15to24difi(NR, NGender - 1), _
            EdPartialPopPer15to24(NCohorts, NR, NGender), _
            sEdPartialPopPer15to24(NCohorts, NR, NGender), _
            AdultPop20to24(NR, NGender), _
            AdultPop20to29(NR, NGender), _
            sEDSECPER20to24(NR, NGender), _
            ESPShft20to24(NR, NGender), _
            edyrsag20to29difi(NR, NGender - 1), _
            EdPartialPopPer20to29(NCohorts, NR, NGender), _
            sEdPartialPopPer20to29(NCohorts, NR, NGender), _
            iEdYrsAg15Tot(NR), _
            iEdYrsAg25Tot(NR), _
            iEdYrsAg15to24Tot(NR), _
            iEdYrsAg20to29Tot(NR)

        ReDim edterenrategI(NR, NGender), _
            sEDPRISUR_SS(NR, NGender)

        ReDim EDEXPERPRII(NR), _
            sEDEXPERPRI(NR), _
            sEdExPerSecLowr(NR), _
            sEDEXPERSECUPPR(NR), _
            sEdExPerTer(NR), _
            sEDEXPERSEC(NR), _
            YrsAhead_USec(NR), _
            YrsAhead_Ter(NR)

        ReDim sIntakeImpact(NR, 2, 5), _
            sSurvImpact(NR, 2, 5), _
            iEdIntk(NR, 2, 5), _
            iEdSurv(NR, 2, 5), _
            fEdIntk(NR, 2, 5), _
            fEdSurv(NR, 2, 5), _
            sCostPerDelta(NR, 5), _
            ud_EdEnrGCt(NR, 2, 5)

        ReDim gEdSecLowrTran(NR, NGender), _
            gEdSecUpprTran(NR, NGender), _
            gEdTerInt(NR, NGender), _
            gEdTerGrate(NR, NGender)

        ReDim pripop(NR, 2), _
            seclowrpop(NR, 2), _
            secupprpop(NR, 2), _
            terpop(NR, 2), _
            edPrienrgshiftCur(NR, NGender - 1), _
            edseclowrenrgshiftCur(NR, NGender - 1), _
            edsecUpprenrgshiftCur(NR, NGender - 1), _
            edterenrgshiftCTime(NR, NGender - 1), _
            iEdSecLowrTran(NR, NGender), _
            iEdSecUpprTran(NR, NGender), _
            iEDPRISUR(NR, NGender), _
            mEdPriSur(NR, NGender), _
            iEdTerInt(NR, NGender), _
            iEdTerGrate(NR, NGender), _
            EdYears(NCohorts, NR, NGender - 1), _
            EdTerPopPerShift(NR, NGender - 1), _
            secStart(NR), _
            usec(NR), _
            terendcohort(NR), _
            terstart(NR), _
            terlen(NR), _
            calexpperstudpri(NR), _
            calexpperstudseclowr(NR), _
            calexpperstudsecuppr(NR), _
            calexpperstudsec(NR), _
            calexpperstudter(NR)

        ReDim sEdTerPer(NR, NGender), _
            EdSecLowrGRateShift(NR, NGender), _
            EdSecUpprGRateShift(NR, NGender), _
            sEDSECLOWRGRate(NR, NGender), _
            sEDSECUPPRGRate(NR, NGender), _
            iEDSECLOWRGRate(NR, NGender), _
            iEDSECUPPRGRate(NR, NGender), _
            gEDSECLOWRGRate(NR, NGender), _
            gEDSECUPPRGRate(NR, NGender), _
            iiEdPrIInt(NR, NGender), _
            mEDSECLOWRGRate(NR, NGender), _
            mEDSECUPPRGRate(NR, NGender), _
            seclowrStart(NR), _
            secupprStart(NR), _
            edseclen(NR)

        ReDim GovIndSecurShift(NR), _
            EdEnrSecurImpact(NR, 3), _
            EdQualSecurImpact(NR, 2), _
            EdAttnNoEduc(NCohorts, NR, NGender), _
            EdAttnPriInc(NCohorts, NR, NGender), _
            EdAttnPriCom(NCohorts, NR, NGender), _
            EdAttnSecLowr(NCohorts, NR, NGender), _
            EdAttnSecUppr(NCohorts, NR, NGender), _
            EdAttnTer(NCohorts, NR, NGender), _
            EdLowrSecPopPer(NCohorts, NR, NGender), _
            sEdLowrSecPopPer(NCohorts, NR, NGender)

        ReDim sEdTerEnrollGrossRAT(NR)

        ' EducInit runs only after every ReDim, because a ReDim placed after it would wipe
        ' anything it wrote into these arrays.
        EducInit()

        Dim c As Integer
        Dim sPriSurI_MP As Single
        Dim sSecLowrGRateI As Single
        Dim sSecLowTotI As Single, sSecLowrDroI As Single, sEdSecLowrEnrollGrossRAT As Single
        Dim sSecUpprI As Single, sSecUprGRateI As Single
        Dim sSecUprTotI As Single, sSecUprDroI As Single, sEdSecUpprEnrollGrossRAT As Single
        Dim sTerIntI As Single, sTerGRateI As Single, sTerDroI As Single
        Dim sEdTerGrRateSciEng As Single

        Dim cCheckTotalinLog As String

        For r As Integer = 1 To NR
            ' Math.Round on a Double rounds halves to the even neighbour, so a start of 6 plus a
            ' length of 0.5 gives 6, not 7. Lower secondary begins where primary ends, and upper
            ' secondary begins after the lower-secondary length.
            Dim EndOfPri As Integer = Math.Round(edpristart(r) + edprilen(r))
            seclowrStart(r) = EndOfPri
            secupprStart(r) = EndOfPri + edseclowrlen(r)
            edseclen(r) = edseclowrlen(r) + edsecupprlen(r)
        Next

        ' The result is kept in CalcPopFrom1YearDics before CalcPopAllLevels runs, so anything
        ' CalcPopAllLevels reads from it is already set.
        CalcPopFrom1YearDics = CalcPopFrom1YearDic()

        CalcPopAllLevels()

        For r As Integer = 1 To NR
            For c = 1 To NGender - 1
                ' Adult population slots for all four age bands are handed over per region and
                ' gender. They are filled before the secondary and tertiary totals further down
                ' read them.
                CalcAdultPop(r, c, AdultPop(r, c), AdultPop15to24(r, c), AdultPop20to24(r, c), AdultPop20to29(r, c))
            Next
        Next

        Using ctx = New IFs2Context()

            ' Each attainment level is read three times, into gender index 1, 2 and 3, from the
            ' male, female and total sources. All reads share the same 21 and 0.0001F arguments.
            ' The Using block disposes ctx once the eighteen reads finish.
            EducAttainRead(EdAttnNoEduc, 21, ctx.EducAttainNoEducMaleRegion, 1, 0.0001F)
            EducAttainRead(EdAttnNoEduc, 21, ctx.EducAttainNoEducFemaleRegion, 2, 0.0001F)
            EducAttainRead(EdAttnNoEduc, 21, ctx.EducAttainNoEducTotalRegion, 3, 0.0001F)
            EducAttainRead(EdAttnPriInc, 21, ctx.EducAttainPriIncompleteMaleRegion, 1, 0.0001F)
            EducAttainRead(EdAttnPriInc, 21, ctx.EducAttainPriIncompleteFemaleRegion, 2, 0.0001F)
            EducAttainRead(EdAttnPriInc, 21, ctx.EducAttainPriIncompleteTotalRegion, 3, 0.0001F)
            EducAttainRead(EdAttnPriCom, 21, ctx.EducAttainPriCompleteMaleRegion, 1, 0.0001F)
            EducAttainRead(EdAttnPriCom, 21, ctx.EducAttainPriCompleteFemaleRegion, 2, 0.0001F)
            EducAttainRead(EdAttnPriCom, 21, ctx.EducAttainPriCompleteTotalRegion, 3, 0.0001F)
            EducAttainRead(EdAttnSecLowr, 21, ctx.EducAttainSecLowerMaleRegion, 1, 0.0001F)
            EducAttainRead(EdAttnSecLowr, 21, ctx.EducAttainSecLowerFemaleRegion, 2, 0.0001F)
            EducAttainRead(EdAttnSecLowr, 21, ctx.EducAttainSecLowerTotalRegion, 3, 0.0001F)
            EducAttainRead(EdAttnSecUppr, 21, ctx.EducAttainSecUpperMaleRegion, 1, 0.0001F)
            EducAttainRead(EdAttnSecUppr, 21, ctx.EducAttainSecUpperFemaleRegion, 2, 0.0001F)
            EducAttainRead(EdAttnSecUppr, 21, ctx.EducAttainSecUpperTotalRegion, 3, 0.0001F)
            EducAttainRead(EdAttnTer, 21, ctx.EducAttainTertiaryMaleRegion, 1, 0.0001F)
            EducAttainRead(EdAttnTer, 21, ctx.EducAttainTertiaryFemaleRegion, 2, 0.0001F)
            EducAttainRead(EdAttnTer, 21, ctx.EducAttainTertiaryTotalRegion, 3, 0.0001F)

        End Using

        For r As Integer = 1 To NR
            For c = 1 To NGender - 1
                ' Cohorts below 4 are skipped, so their WIC shares stay at zero from the ReDim.
                For coh As Integer = 4 To NCohorts
                    ' Shares are built from the top level down, so each level's share includes
                    ' everyone who reached a higher level.
                    EdTerPopPerTotWIC(coh, r, c) = EdAttnTer(coh, r, c)
                    EdUpprSecPopPerTotWIC(coh, r, c) = EdAttnSecUppr(coh, r, c) + EdTerPopPerTotWIC(coh, r, c)
                    EdLowrSecPopPerTotWIC(coh, r, c) = EdAttnSecLowr(coh, r, c) + EdUpprSecPopPerTotWIC(coh, r, c)
                    ' The lower-secondary share that remains is 100 minus the three lowest
                    ' attainment groups. With NoEduc 10, PriInc 15 and PriCom 20 this gives 55,
                    ' and the next line then gives a primary share of 20 + 55 = 75.
                    EdLowrSecPopPerTotWIC(coh, r, c) = 100 - (EdAttnNoEduc(coh, r, c) + EdAttnPriInc(coh, r, c) + EdAttnPriCom(coh, r, c))
                    EdPriPopPerTotWIC(coh, r, c) = EdAttnPriCom(coh, r, c) + EdLowrSecPopPerTotWIC(coh, r, c)
                    ' The s-prefixed copies keep the values as computed here, before cohort 4 of
                    ' the primary share is adjusted below.
                    sEdPriPopPerTotWIC(coh, r, c) = EdPriPopPerTotWIC(coh, r, c)
                    sEdLowrSecPopPerTotWIC(coh, r, c) = EdLowrSecPopPerTotWIC(coh, r, c)
                    sEdUpprSecPopPerTotWIC(coh, r, c) = EdUpprSecPopPerTotWIC(coh, r, c)
                    sEdTerPopPerTotWIC(coh, r, c) = EdTerPopPerTotWIC(coh, r, c)
                Next
                ' A zero EDPRIPER15TO19 is replaced with EDPRICR, so the comparison below always
                ' has a target.
                If EDPRIPER15TO19(r, c) = 0 Then EDPRIPER15TO19(r, c) = EDPRICR(r, c)

                ' tNew is the gap between the target and the attainment-based cohort-4 primary
                ' share. Only gaps beyond 10 points in either direction lead to an adjustment.
                Dim tNew As Single = EDPRIPER15TO19(r, c) - EdPriPopPerTotWIC(4, r, c)

                If tNew > 10 Then
                    ' When the target is more than 10 above, the share rises by at most 10% and
                    ' never past target minus 10, and is kept within 5 to 100. For example, with a
                    ' target of 80 and a share of 60, tNew is 20, min(66, 70) = 66, so the share
                    ' becomes 66.
                    EdPriPopPerTotWIC(4, r, c) = AMAX(5, Amin(100, Amin(EdPriPopPerTotWIC(4, r, c) * 1.1, EDPRIPER15TO19(r, c) - 10)))
                    RecAttPriTotPivt(r, c, 4, 1)
                ElseIf tNew < -10 Then
                    ' When the target is more than 10 below, the share falls by at most 10% and
                    ' never below target plus 10. For example, with a target of 40 and a share of
                    ' 60, max(54, 50) = 54.
                    EdPriPopPerTotWIC(4, r, c) = AMAX(5, Amin(100, AMAX(EdPriPopPerTotWIC(4, r, c) * 0.9, EDPRIPER15TO19(r, c) + 10)))
                    RecAttPriTotPivt(r, c, 4, 1)
                Else

                End If

                If c = 1 And Not EdPriPopPerTotWIC(4, r, c) = sEdPriPopPerTotWIC(4, r, c) Then

                End If

            Next
        Next

        ' Primary first-year setup runs before the secondary loop, which reads pristudents at the
        ' last primary grade.
        IFsEducPri1FirstYear(context)

        sErrorSub = "IFsEduc1 : First Year: Lower and Upper Sec"

        For r As Integer = 1 To NR
            ' The label carries the current region from GRPS(1, r), so each pass through the loop
            ' can be told apart.
            sErrorSub = "IFsEduc1 : First Year: Lower and Upper Sec" & " : " & GRPS(1, r)
            InitTots(r, "Sec")

            For c = 1 To NGender - 1
                If c = 1 Then
                    ' Gender 1 uses the male table and any other gender uses the female one.
                    ' sPriSurI_MP receives the table result for this region's GDPPCP.
                    XYTABL("GDP/Capita (PPP 2011) Versus Transition From Primary to Lower Sec Male (MostRecent) Log", GDPPCP(r), sPriSurI_MP, context)
                Else
                    XYTABL("GDP/Capita (PPP 2011) Versus Transition From Primary to Lower Sec Female (MostRecent) Log", GDPPCP(r), sPriSurI_MP, context)
                End If

                ' The shift is the observed rate minus the table estimate. An observed transition
                ' of 85 against a table value of 80 stores 5.
                EdSLTranShift(r, c) = EDSECLOWRTRAN(r, c) - sPriSurI_MP
                If c = 1 Then
                    XYTABL("GDP/Capita (PPP 2011) Versus Secondary Lower Graduation Rate, All, Male (MostRecent) Log", GDPPCP(r), sSecLowrGRateI, context)
                Else
                    XYTABL("GDP/Capita (PPP 2011) Versus Secondary Lower Graduation Rate, All, Female (MostRecent) Log", GDPPCP(r), sSecLowrGRateI, context)
                End If

                EdSecLowrGRateShift(r, c) = EDSECLOWRGRATE(r, c) - sSecLowrGRateI

                ' Entrants to lower secondary are the students in the last primary grade times the
                ' transition percentage, so 1000 students at 90% gives 900.
                sSecLowTotI = pristudents(CInt(edprilen(r)), r, c) * EDSECLOWRTRAN(r, c) / 100
                ' This is the per-grade dropout d that solves (1 - d)^len = GRATE / entrants. A
                ' ratio of 0.729 over 3 grades gives d = 0.1. A ratio above 1 would make d
                ' negative, so it is clamped to 0.
                sSecLowrDroI = AMAX(0, 1 - (EDSECLOWRGRATE(r, c) / sSecLowTotI) ^ (1 / edseclowrlen(r)))

                GradeWiseEnrollmentInit1(r, c, secStart(r), edseclowrlen(r), sSecLowTotI, "", seclowrstudents, sSecLowrDroI, drpoutgr, EDSECLOWRTOT(r, c), EDSECLOWRENRG(r, c), "SecLowr", context)
                ' The computed gross ratio divides the total by the school-age population, with a
                ' 0.001 floor against division by zero, and caps the result at 150. A total of
                ' 1200 over a population of 1000 gives 120.
                sEdSecLowrEnrollGrossRAT = Amin(150, EDSECLOWRTOT(r, c) / AMAX(0.001, seclowrpop(r, c)) * 100)
                ' The shift holds the gap between the observed gross enrollment and the
                ' cohort-built ratio.
                edseclowrenrgshift(r, c) = EDSECLOWRENRG(r, c) - sEdSecLowrEnrollGrossRAT 'to first forecast year

                ' After the shift is taken, the total is reset from the observed enrollment rate,
                ' so later years start from the data rather than from the cohort build.
                EDSECLOWRTOT(r, c) = AMAX(0.001, seclowrpop(r, c)) * EDSECLOWRENRG(r, c) / 100
                ' Graduates are the population at the age that ends lower secondary, from fagedst,
                ' times the graduation percentage.
                EDSECLOWRGRADS(r, c) = fagedst(CInt(secStart(r) + edseclowrlen(r)), r, c) * (EDSECLOWRGRATE(r, c) / 100)

                If c = 1 Then
                    XYTABL("GDP/Capita (PPP 2011) Versus Transition From Lower to Upper Sec Male (MostRecent) Log", GDPPCP(r), sSecUpprI, context)
                Else
                    XYTABL("GDP/Capita (PPP 2011) Versus Transition From Lower to Upper Sec Female (MostRecent) Log", GDPPCP(r), sSecUpprI, context)
                End If
                EdSUTranShift(r, c) = EDSECUPPRTRAN(r, c) - sSecUpprI
                If c = 1 Then
                    XYTABL("GDP/Capita (PPP 2011) Versus Secondary Upper Graduation Rate, All, Male (MostRecent) Log", GDPPCP(r), sSecUprGRateI, context)
                Else
                    XYTABL("GDP/Capita (PPP 2011) Versus Secondary Upper Graduation Rate, All, Female (MostRecent) Log", GDPPCP(r), sSecUprGRateI, context)
                End If
                EdSecUpprGRateShift(r, c) = EDSECUPPRGRATE(r, c) - sSecUprGRateI

                ' Upper-secondary entrants come from the last lower-secondary grade just filled,
                ' so the lower-secondary build must run first.
                sSecUprTotI = seclowrstudents(CInt(edseclowrlen(r)), r, c) * EDSECUPPRTRAN(r, c) / 100
                ' With a one-grade upper secondary, dropout is fixed at 0.05 instead of being
                ' solved from the graduation ratio.
                If edsecupprlen(r) = 1 Then
                    sSecUprDroI = 0.05
                Else
                    sSecUprDroI = AMAX(0, 1 - (EDSECUPPRGRATE(r, c) / sSecUprTotI) ^ (1 / edsecupprlen(r)))
                End If

                GradeWiseEnrollmentInit(r, c, secStart(r) + edseclowrlen(r), edsecupprlen(r), sSecUprTotI, secupprstudents, sSecUprDroI, drpoutgr, EDSECUPPRTOT(r, c))

                ' As for lower secondary: the computed ratio is capped at 150, the shift is
                ' observed minus computed, and the total is then reset from the observed rate.
                sEdSecUpprEnrollGrossRAT = Amin(150, EDSECUPPRTOT(r, c) / AMAX(0.001, secupprpop(r, c)) * 100)
                edsecUpprenrgshift(r, c) = EDSECUPPRENRG(r, c) - sEdSecUpprEnrollGrossRAT 'to first forecast year
                EDSECUPPRTOT(r, c) = AMAX(0.001, secupprpop(r, c)) * EDSECUPPRENRG(r, c) / 100
                EDSECUPPRGRADS(r, c) = fagedst(CInt(secStart(r) + edseclowrlen(r) + edsecupprlen(r)), r, c) * (EDSECUPPRGRATE(r, c) / 100)

                ' Upper-secondary attainment is spread over adult cohorts from usec(r), with this
                ' gender's SEPPRI and shift slots passed in.
                SpreadAdultSec(r, c, CInt(usec(r)), EdUpprSecPopPer, SEPPRI(r, c), ESPShft(r, c), ESPShft15to24(r, c), ESPShft20to24(r, c))

            Next

            ' The secondary total shifts are computed once per region, after both genders are
            ' done, using the per-gender school-age populations.
            EdSecTotShifts(r, seclowrpop, secupprpop, EdSecEnrNShift, context)

            ' Both genders' adult populations and last-grade lower-secondary students are passed
            ' together, so this must follow the gender loop.
            SecondaryTotals(r, _
                        AdultPop(r, 1), AdultPop(r, 2), _
                        seclowrstudents(CInt(edseclowrlen(r)), r, 1), seclowrstudents(CInt(edseclowrlen(r)), r, 2), _
                         AdultPop15to24(r, 1), AdultPop15to24(r, 2), _
                        AdultPop20to24(r, 1), AdultPop20to24(r, 2) _
                        )
            sErrorSub = "IFsEduc First Year Tertiary1 : " & GRPS(1, r)
            InitTots(r, "Ter")

            For c = 1 To (NGender - 1)

                ' In historic mode, intake comes from a GDP-only table. Otherwise AnalFunc
                ' estimates it from two inputs, the secondary share aged 20 to 24 and GDPPCP.
                If CType(context, IContext).HistoricMode Then
                    If c = 1 Then
                        cCheckTotalinLog = "GDP/Capita (PPP) Versus Tertiary Gross Intake Rate Male (2000)"
                    Else
                        cCheckTotalinLog = "GDP/Capita (PPP) Versus Tertiary Gross Intake Rate Female (2000)"
                    End If
                    XYTABL(cCheckTotalinLog, GDPPCP(r), sTerIntI, context)
                Else
                    If c = 1 Then

                        AnalFunc("Ter Intake Male versus Sec Grads 20 to 24 Male, GDPPCP(Log) (Most Recent)", _
                                        {EDSECPER20TO24(r, c), GDPPCP(r)}, sTerIntI, {"EDSECPER20TO24 (Male)", "GDPPCP (Log)"}, context)
                    Else
                        AnalFunc("Ter Intake Female versus Sec Grads 20 to 24 Female, GDPPCP(Log) (Most Recent)", _
                                      {EDSECPER20TO24(r, c), GDPPCP(r)}, sTerIntI, {"EDSECPER20TO24 (Female)", "GDPPCP (Log)"}, context)
                    End If
                End If
                ' The estimated intake is floored at 0.5 before the shift is taken, so a table
                ' value of 0.2 stores a shift of EDTERINT minus 0.5.
                sTerIntI = AMAX(0.5, sTerIntI)
                EdTerIntRateShift(r, c) = EDTERINT(r, c) - sTerIntI
                If c = 1 Then
                    XYTABL("GDP/Capita (PPP) Versus Tertiary Graduation Rate 1st Degree Male Log (MostRecent)", GDPPCP(r), sTerGRateI, context)
                Else
                    XYTABL("GDP/Capita (PPP) Versus Tertiary Graduation Rate 1st Degree Female Log (MostRecent)", GDPPCP(r), sTerGRateI, context)
                End If

                EdTerGRateShift(r, c) = EDTERGRATE(r, c) - sTerGRateI
                ' This uses the same per-grade dropout solve as secondary, but on rates.
                ' Graduation 40 over intake 50 for 4 years gives 1 - 0.8^0.25 ≈ 0.054.
                sTerDroI = AMAX(0, 1 - (EDTERGRATE(r, c) / EDTERINT(r, c)) ^ (1 / terlen(r)))
                GradeWiseEnrollmentInit(r, c, terstart(r), terlen(r), EDTERINT(r, c), terstudents, sTerDroI, drpoutgr, EDTERTOT(r, c))
                ' Unlike the secondary ratios, which cap at 150, the tertiary computed ratio is
                ' capped at 100.
                CalEdTerEnrG = Amin(100, EDTERTOT(r, c) / AMAX(0.001, terpop(r, c)) * 100)
                edterenrgshift(r, c) = EDTERENRG(r, c) - CalEdTerEnrG
                ' A positive enrollment gap gets a time value of 100, and a zero or negative gap
                ' gets 25.
                If edterenrgshift(r, c) > 0 Then
                    edterenrgshiftCTime(r, c) = 100
                Else
                    edterenrgshiftCTime(r, c) = 25
                End If
                ' The observed base-year tertiary enrollment rate is kept in edterenrategI, since
                ' EDTERTOT is rewritten next.
                edterenrategI(r, c) = EDTERENRG(r, c)

                EDTERTOT(r, c) = AMAX(0.001, terpop(r, c)) * EDTERENRG(r, c) / 100
                EDTERGRADS(r, c) = fagedst(CInt(terstart(r) + terlen(r)), r, c) * (EDTERGRATE(r, c) / 100)
                ' Each gender's total and graduates are added into column 3, so after both genders
                ' column 3 holds their sum on top of whatever it held once InitTots(r, "Ter") had
                ' run.
                EDTERTOT(r, 3) = EDTERTOT(r, 3) + EDTERTOT(r, c)
                EDTERGRADS(r, 3) = EDTERGRADS(r, 3) + EDTERGRADS(r, c)

                SpreadAdultTer(r, c, CInt(terendcohort(r)), EdTerPopPer, TEPPRI(r, c), EDTERPERShift(r, c))
            Next
            ' GDPPCP is capped at 50 before the lookup, so richer regions all read the table at
            ' 50.
            XYTABL("GDP/Capita (PPP) Versus Tertiary SciEngg Graduation Share (MostRecent)", Amin(50, GDPPCP(r)), sEdTerGrRateSciEng, context)

            ' The share estimate is held within 1 to 70, so a table value of 80 becomes 70 and a
            ' value of 0 becomes 1.
            sEdTerGrRateSciEng = AMAX(1, Amin(70, sEdTerGrRateSciEng))
            EDTerGRSciEnShift(r) = EDTERGRSCIEN(r) - sEdTerGrRateSciEng
            TertiaryTotals(r, AdultPop(r, 1), AdultPop(r, 2))

            sErrorSub = "IFsEduc First Year Expenditure1 : " & GRPS(1, r)
            ' BudgetInitialize fills this region's spending ratio, the per-level expenditure
            ' shifts and the years-ahead values in one call.
            BudgetInitialize(r, spendcostRI(r), edexpperPriShift(r), edexpperSecLowrShift(r), edexpperSecUpprShift(r), edexpperTerShift(r), YrsAhead_USec(r), YrsAhead_Ter(r), context)

            ' The upper-secondary and tertiary shifts are copied into the s-prefixed arrays, so
            ' the values as initialized stay available.
            sedexpperSecUpprShift(r) = edexpperSecUpprShift(r)
            sedexpperTerShift(r) = edexpperTerShift(r)
            ' The spending shift is the initialized spending ratio measured against 1.1.
            spendcostRIShift(r) = spendcostRI(r) - 1.1

            ' EDEXPERPRII keeps this region's first-year primary expenditure per student.
            EDEXPERPRII(r) = EDEXPERPRI(r)
            ' This loop runs through NGender, so the last gender column also gets EDYRSSLE, unlike
            ' the loops above, which stop at NGender - 1.
            For c = 1 To NGender
                EDYRSSLE(r, c) = CalcSLE(r, c)
            Next

        Next
        ' The all-years step runs only once every region's shifts, cohorts and totals have been
        ' set above.
        IFsEduc1AllYears(context)
    End Sub


End Module
