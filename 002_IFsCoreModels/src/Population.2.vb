' Sets up the population model's first year and then starts the yearly forecast. It resizes the
' working arrays and loads global cohort profiles from the database: migration and AIDS-death
' shares, ultimate fertility, and ultimate survival, which it turns into per-year mortality rates.
' It then reads regional age, mortality and fertility distributions. For each region it derives
' the first-year values and saves starting copies: age bands, household size shift, fertility
' scale, CBR, CDR, urban and rural population, and education averages. The steps run in a fixed
' order: the arrays are sized first, the distributions are loaded before the region loop uses
' them, and ifsPOPAllYears runs last.
Imports IFs.Data
Imports ifs.core

Partial Public Module Population

    Public Sub ifsPOP1FirstYear(context As IForecastContext)   'Population Initialization
        Dim i As Integer

        '//*****************************************************************/
        'POP1-FIRST YEAR CALCULATIONS
        '//*****************************************************************/

        ReDim modmordst(NCohorts, NR, 2)
        ReDim modFERDST(NCohorts, NR)
        ReDim agedst(NCohorts, NR, 2)
        ReDim mordst(NCohorts, NR, 2)
        ReDim BasMordst(NCohorts, NR, 2)
        ReDim ferdst(NCohorts, NR)
        ReDim basferdst(NCohorts, NR)
        ReDim fagedst(NAges, NR, 2)
        ReDim d(NCohorts, NR, 2)

        ReDim clmage(NCohorts)
        ReDim clage(NCohorts)


        ReDim LITI(NR)


        ReDim Migratebyage(NCohorts, 2)
        ReDim ultimatefertility(NCohorts)
        ReDim ultimatemort(NCohorts, 2)


        ReDim AdjMorDst(NCohorts, NR, 2)
        ReDim coname(NCohorts)
        ReDim fb(NR)

        ReDim infmori(NR)
        ReDim infmoradj(NR)
        ReDim sinfmor(NR)
        ReDim laginfmor(NR)
        ReDim TFRI(NR)
        ReDim tfrdst(NR)
        ReDim TFRAdj(NR)
        ReDim ConAdj(NR)

        ReDim PopUrbGRI(NR)
        ReDim SPOPURBAN(NR)

        ReDim POPURBANRMAX(NR)
        ReDim PopUrbanCalc(NR)
        ReDim sPOPRURAL(NR)

        ReDim conusei(NR)
        ReDim IncAdj(NR)
        ReDim tfrminr(NR)
        ReDim ContrExcessMin(NR)

        ReDim malnchpi(NR)
        ReDim CLPCi(NR)
        ReDim malnchpsami(NR)
        ReDim samadmshift(NR)
        ReDim sSAMAVERTED(NR)
        ReDim PopCohorts(NR, WVSCohorts)
        ReDim AdvCohorts(NR, WVSCohorts - 1)


        ReDim mortdstmg(2)

        ReDim infmorg(2)
        ReDim sPOP15TO65(NR)


        ReDim deathchk(NR)
        ReDim birthchk(NR)

        ReDim popchk(NR)
        ReDim popchk2(NR)
        ReDim popchk3(NR)
        ReDim SHIVRate(NR)
        ReDim maxhivrate(NR)
        ReDim aidsdeathsbyage(NCohorts, 2)
        ReDim incaidsdths(NR)
        ReDim AIDSDthRateI(NR)

        ReDim sGDPPCP(NR)

        ReDim GDPPCPI(NR)

        ReDim SGDPinPOP(NR)

        ReDim SCBR(NR)
        ReDim SCDR(NR)
        ReDim SPopForeign(NR)


        ReDim SLit(NR)
        ReDim SPopForeignIn(NR)
        ReDim SPopForeignOut(NR)
        ReDim PopForInRatioI(NR)
        ReDim MigInflowMul(NR)
        ReDim MigOutFlowMul(NR)


        ReDim EDYRSAG25I(NR, 3)
        ReDim EDYRSAG15I(NR, 3)
        ReDim EDPRIPERI(NR, 3)

        ReDim sedyrsag15(NR)
        ReDim CumSDeath(NR)

        ReDim HIVTECCNTLReg(NR)
        ReDim SHIVTECCNTLReg(NR)
        ReDim SHIVTECCNTLRegI(NR)
        ReDim SAIDSDTHSCM(NR)
        ReDim POPRI(NR)
        ReDim CalIAdj(NR)
        ReDim malnpoppi(NR)
        ReDim HIVRateL(NR, 10)
        ReDim SAIDSDRATE(NR)
        ReDim HIVAIDSRI(NR)
        ReDim HIVRateMAvg(NR)
        ReDim HlthSpendRGDPI(NR)

        ReDim SmLifExpTarBase(NR, 2)

        ReDim POPURBShift(NR)

        ReDim LifeCompI(2)
        ReDim LifExpTarBas(2)
        ReDim LifExpTarBas2(2)
        ReDim LifExpTar(2)
        ReDim lifexpmaxi(2)
        ReDim LifTechAdv(2)
        ReDim LifNormMax(2)
        ReDim LifMax(2)
        ReDim LifExpMax(2)
        ReDim LifExpTarMax(2)

        ReDim SLIFEXPRat(NR)

        ReDim SEdSecEnrGFem(NR)
        ReDim WATSAFEI(NR)
        ReDim sCLPC(NR)


        ReDim LifExpI(NR, NGender)
        ReDim LIFEXPshift(NR, NGender)
        ReDim deathsNS(2, NGender)
        ReDim LIFEXPNS(NR, NGender)
        ReDim LIFEXPshiftNS(NR, NGender)


        ReDim SLIFEXP(NR, NGender)
        ReDim SLIFEXPFin(NR, NGender)
        ReDim MalnChilCompI(NR)
        ReDim MalnChilShift(NR)
        ReDim SMalnChP(NR)
        ReDim smalnsamcomp(NR)
        ReDim SMALNCHPSAM(NR)
        ReDim SEDYRSAG25(NR, 3)
        ReDim SEDYRSAG15v2(NR, 3)
        ReDim SHDINEW(NR)
        ReDim SavingsNeeded(NR)
        ReDim SavingsNew(NR)
        ReDim SavingsOld(NR)
        ReDim sworkageretire(NR)
        ReDim WorkAgeRetireI(NR)
        ReDim sPOPTotal(NR)
        ReDim HHSizeShift(NR)
        ReDim HHSizeGR(NR)
        ReDim sHHSIZE(NR)
        ReDim sPopUrban1(NR)
        ReDim migrateRI(NR)
        ReDim sPopTotal1(NR)
        ReDim sPOPR(NR)
        ReDim lifexptari(NR, 2)

        ' These starting values must come after the ReDim of lifexpmaxi above, or that ReDim would
        ' wipe them.
        lifexpmaxi(1) = 80
        lifexpmaxi(2) = 85
        ReDim HIVRATEI(NR)

        ReDim aidsdeathsbyageHeavy(NCohorts, NR, 2)
        ReDim smalnpopmul(NR)
        ReDim smalnmul(NR)

        ReDim EdIndHDINew(NR, NGender)
        ReDim LifeExpIndHDINew(NR, NGender)
        ReDim TFRGR(NR)

        ReDim stfr(NR)
        ReDim smigrater(NR)
        ReDim smigrants(NR)
        ReDim SMigrateIn(NR)
        ReDim SMigrateOut(NR)
        ReDim SMigrantsIn(NR)
        ReDim SMigrantsOut(NR)
        ReDim StuntingByAge(NCohorts, NR, 2)
        ReDim fStuntingByAge(NAges, NR, 2)

        ReDim sGDPPC(NR)
        ReDim SDEATHS(NR)
        ReDim GDPPCPHDINewMinLog(NGender)

        ReDim GDPPCPHDINewDenom(NGender)
        ReDim SPOPLE15(NR)


        ReDim UnchainedLastYearUnpaidLabor(NR, 3)
        ReDim ChainedLastYearUnpaidLabor(NR, 3)

        ReDim sAGEOFMARRIAGE(NR, NGender)

        ReDim UnchainedLastYearWomenLeadership(NR)
        ReDim ChainedLastYearWomenLeadership(NR)
        ReDim UnchainedLastYearFoodInsecurity(NR, 3)
        ReDim ChainedLastYearFoodInsecurity(NR, 3)



        ' Preserve keeps the existing Groupings entries while resizing to NR.
        ReDim Preserve Groupings(NR)


        ' Growth rates for household size are loaded only outside historic mode. Entries left as
        ' Nothing get the default in the loop below.
        If Not context.HistoricMode Then LoadGrowthRatesOneDim("HHSIZEGR", HHSizeGR, context)


        For i = 1 To NR

            sHHSIZE(i) = HHSIZE(i)
            ' A region with no loaded rate gets a household size growth rate of -0.005.
            If HHSizeGR(i) Is Nothing Then HHSizeGR(i) = -0.005

        Next

        ' The flag is cleared here before it is passed by reference to each matchMortWLifeExp call
        ' in the region loop.
        bCancelMsgMatchMortLE = False

        ' In VB.NET every name in this Dim is Single. The four sums are reused as totals for the
        ' migration and AIDS-death age profiles below.
        Dim sumcohtotage15met, sumhivcohtotage15met, sumcohtotage65plusmet, sumhivcohtotage65plusmet, maxhhsize, ay As Single
        Dim fertsum, births, malepop, femalepop, deaths As Double
        Dim avglifexpg As Single

        birthfshr = 1 - birthmshr

        For i = 0 To NCohorts
            coname(i) = "Cohort" & (i.ToString.Trim())
        Next

        Using entityContext = New IFs2Context()
            ' Single() throws if the variable has no row or more than one row in PopCohortGlobal.
            Dim g As PopCohortGlobal = entityContext.PopCohortGlobal.Where(Function(gg) gg.Variable = "Clage").Single()
            LoadPopCohortGlobalVar(clage, g, context)

            g = entityContext.PopCohortGlobal.Where(Function(gg) gg.Variable = "Clmage").Single()
            LoadPopCohortGlobalVar(clmage, g, context)

            g = entityContext.PopCohortGlobal.Where(Function(gg) gg.Variable = "MigrateByAgeM").Single()
            ' The last argument picks the gender column to fill, 1 or 2. Male and female profiles
            ' land in the same array.
            LoadPopCohortGlobalVar(Migratebyage, g, context, 1)

            For k = 0 To NCohorts

                If Migratebyage(k, 1) IsNot Nothing Then sumcohtotage15met += Migratebyage(k, 1)

            Next

            g = entityContext.PopCohortGlobal.Where(Function(gg) gg.Variable = "MigrateByAgeF").Single()
            LoadPopCohortGlobalVar(Migratebyage, g, context, 2)

            For k = 0 To NCohorts
                If Migratebyage(k, 2) IsNot Nothing Then sumhivcohtotage15met += Migratebyage(k, 2)
            Next

            For k = 0 To NCohorts


                ' Each gender's profile is divided by its own total so that it sums to 1. For
                ' example, raw shares of 2, 3 and 5 become 0.2, 0.3 and 0.5.
                Migratebyage(k, 1) /= sumcohtotage15met
                Migratebyage(k, 2) /= sumhivcohtotage15met

            Next

            g = entityContext.PopCohortGlobal.Where(Function(gg) gg.Variable = "AIDSDeathsByAgeM").Single()
            LoadPopCohortGlobalVar(aidsdeathsbyage, g, context, 1)

            For k = 0 To NCohorts

                If aidsdeathsbyage(k, 1) IsNot Nothing Then sumcohtotage65plusmet += aidsdeathsbyage(k, 1)

            Next

            g = entityContext.PopCohortGlobal.Where(Function(gg) gg.Variable = "AIDSDeathsByAgeF").Single()
            LoadPopCohortGlobalVar(aidsdeathsbyage, g, context, 2)

            For k = 0 To NCohorts
                If aidsdeathsbyage(k, 2) IsNot Nothing Then sumhivcohtotage65plusmet += aidsdeathsbyage(k, 2)
            Next

            For k = 0 To NCohorts


                ' AIDS deaths by age are normalised per gender in the same way as the migration
                ' profile.
                aidsdeathsbyage(k, 1) /= sumcohtotage65plusmet
                aidsdeathsbyage(k, 2) /= sumhivcohtotage65plusmet

            Next

            g = entityContext.PopCohortGlobal.Where(Function(gg) gg.Variable = "UltimateFertility").Single()
            LoadPopCohortGlobalVar(ultimatefertility, g, context)

            For k = 0 To NCohorts
                ' The loaded values are per thousand, so dividing by 1000 gives per-woman rates.
                ultimatefertility(k) /= 1000
            Next


            ' Survivor counts go into ultimatemort as loaded: column 2 holds females and column 1
            ' holds males. The loop below turns them into annual death rates in place.
            g = entityContext.PopCohortGlobal.Where(Function(gg) gg.Variable = "UltimateSurvByAgeF").Single()
            LoadPopCohortGlobalVar(ultimatemort, g, context, 2)

            g = entityContext.PopCohortGlobal.Where(Function(gg) gg.Variable = "UltimateSurvByAgeM").Single()
            LoadPopCohortGlobalVar(ultimatemort, g, context, 1)


            For Each c As PopCohortAIDSRegion In entityContext.PopCohortAIDSRegion

                LoadPopCohortAIDSRegion(aidsdeathsbyageHeavy, c, context)

            Next

        End Using


        Dim gIndex As Integer

        For gIndex = 1 To 2

            ' The loop runs downward so that each step still reads the unconverted survivor count
            ' at k-1 before that entry is overwritten.
            For k = NCohorts - 1 To 0 Step -1

                If k = 0 Then
                    ' Survivors out of 100000 become a death fraction. For example, 95000 gives
                    ' 0.05.
                    ultimatemort(k, gIndex) = (100000 - ultimatemort(k, gIndex)) / 100000

                ElseIf k = 1 Then
                    ' avglifexpg holds the share dying between cohorts k-1 and k. For cohort 1
                    ' this is spread over 4 years. For example, 95000 and 94000 give q≈0.01053,
                    ' and 1-(0.98947)^(1/4)≈0.00264 per year.
                    avglifexpg = (ultimatemort(k - 1, gIndex) - ultimatemort(k, gIndex)) / ultimatemort(k - 1, gIndex)

                    ultimatemort(k, gIndex) = 1 - (1 - avglifexpg) ^ (1 / 4)

                Else


                    If (ultimatemort(k - 1, gIndex) IsNot Nothing AndAlso ultimatemort(k, gIndex) IsNot Nothing) Then
                        avglifexpg = (ultimatemort(k - 1, gIndex) - ultimatemort(k, gIndex)) / ultimatemort(k - 1, gIndex)
                    Else
                        avglifexpg = 0
                    End If

                    ' Later cohorts span 5 years. A missing survivor value on either side gives a
                    ' rate of 0.
                    ultimatemort(k, gIndex) = 1 - (1 - avglifexpg) ^ (1 / 5)

                End If

            Next

            ' The open-ended last cohort takes the converted rate of the cohort before it, plus
            ' ten times the larger of 0.045 and the last step between cohorts, capped at 1000. For
            ' example, 0.06 and 0.04 give a step of 0.02, which is raised to 0.045, so the result
            ' is 0.06+0.45=0.51.
            If ultimatemort(NCohorts - 1, gIndex) = 0 Then
                ultimatemort(NCohorts, gIndex) = 0
            Else
                ultimatemort(NCohorts, gIndex) = Amin(ultimatemort(NCohorts - 1, gIndex) + Amax(0.045, (ultimatemort(NCohorts - 1, gIndex) - ultimatemort(NCohorts - 2, gIndex))) * 10, 1000)
            End If

        Next

        ReDim POPMaleG(NR)
        ReDim POPFemaleG(NR)

        Using entityContext = New IFs2Context()
            ' ReadPopCohortDist fills agedst and the male and female totals that are later used to
            ' weight life expectancy.
            ReadPopCohortDist(agedst, context, entityContext, POPMaleG, POPFemaleG)
        End Using

        ReadMortCohortDist(BasMordst, context)

        Using entityContext = New IFs2Context()
            ' Historic mode reads base fertility from the historical table. Otherwise the most
            ' recent table is used.
            If context.HistoricMode Then

                For Each g0 As PopFertilityCohortRegionFemaleHist In entityContext.PopFertilityCohortRegionFemaleHist
                    LoadFertCohReg(basferdst, g0)
                Next
            Else
                For Each g0 As PopFertilityCohortRegionFemale In entityContext.PopFertilityCohortRegionFemale
                    LoadFertCohReg(basferdst, g0)
                Next
            End If
        End Using

        For i = 1 To NR

            Dim msf, msm As Single

            If ifsexomodelid > 0 Then

                ' The exogenous POP replacement happens before AdjustCohPop, so that call sees the
                ' replaced total.
                ReplaceVarWithExogenousForecastxReg("POP", "", "", CStr(context.FirstYear), i, context, False, 0, -5)

            End If

            AdjustCohPop(agedst, POP, i)


            POPLE15(i) = 0
            POPGT65(i) = 0
            ' POPLE15 sums cohorts 1–3 and POPGT65 sums cohort 14 onward, both genders. POP15TO65
            ' is whatever is left of POP.
            For j = 1 To 3
                POPLE15(i) = POPLE15(i) + agedst(j, i, 1) + agedst(j, i, 2)
            Next
            For j = 14 To NCohorts
                POPGT65(i) = POPGT65(i) + agedst(j, i, 1) + agedst(j, i, 2)
            Next


            POP15TO65(i) = POP(i) - POPLE15(i) - POPGT65(i)
            SPOPLE15(i) = POPLE15(i)
            sPOP15TO65(i) = POP15TO65(i)

            POPPREWORK(i) = 0

            For j = 1 To 3
                POPPREWORK(i) = POPPREWORK(i) + agedst(j, i, 1) + agedst(j, i, 2)
            Next

            If context.HistoricMode Then
                ' The table is read with the pre-work share of population as a percentage and
                ' returns ay. AMAX keeps a zero POP from dividing by zero.
                XYTABL("Population Age Ratio Versus Households Intensity (1960)", 100 * POPPREWORK(i) / AMAX(0.000001, POP(i)), ay, context)
            Else
                XYTABL("Population Age Ratio Versus Households Intensity (MOSTRECENT)", 100 * POPPREWORK(i) / AMAX(0.000001, POP(i)), ay, context)
            End If


            ' maxhhsize is the inverse of the table value. HHSizeShift keeps the gap between the
            ' data and that implied size.
            maxhhsize = 1 / AMAX(0.000001, ay)

            HHSizeShift(i) = HHSIZE(i) - maxhhsize

            IFsPOPSpreadAgeDst(i)

            'rescale TFR to exogenous value, if exists'''''''''''''

            If tfrexovals(i) > -100 Then

                TFR(i) = tfrexovals(i)
            End If


            If ifsexomodelid > 0 Then

                ReplaceVarWithExogenousForecastxReg("TFR", "", "", CStr(FirstYear + IY - 1), i, context, False, 0, -5)

            End If


            ' Summing the base age-specific rates times 5, for five-year cohorts, gives the TFR
            ' they imply. fb scales them to the actual TFR. For example, a sum of 2.5 and a TFR of
            ' 3 give fb=1.2. The 0.001 floor avoids division by zero.
            fertsum = 0
            For j = 0 To NCohorts
                fertsum += (basferdst(j, i) * 5)
            Next
            fb(i) = TFR(i) / AMAX(0.001, fertsum)

            TFRI(i) = TFR(i)

            stfr(i) = TFR(i)

            births = 0
            ' Births come from female cohorts times the scaled rates. CBR is births per 1000
            ' population.
            For j = 1 To NCohorts
                births += (agedst(j, i, 2) * basferdst(j, i) * fb(i))
            Next
            CBR(i) = births / POP(i) * 1000


            'Life expectancy for both genders
            malepop = POPMaleG(i)
            femalepop = POPFemaleG(i)
            ' Combined life expectancy is weighted by the male and female totals read earlier. The
            ' 0.00001 floor guards an empty region.
            LIFEXP(i, 3) = (LIFEXP(i, 1) * malepop + LIFEXP(i, 2) * femalepop) / AMAX(0.00001, (malepop + femalepop))

            ' The returned multipliers scale BasMordst for each gender in the death count below.
            msf = matchMortWLifeExp(BasMordst, i, 1, LIFEXP(i, 1), 0, 14, bCancelMsgMatchMortLE, 0, 0)
            msm = matchMortWLifeExp(BasMordst, i, 2, LIFEXP(i, 2), 0, 16, bCancelMsgMatchMortLE, 0, 0)

            For j = 1 To NGender
                LifExpI(i, j) = LIFEXP(i, j)
                SLIFEXPFin(i, j) = LifExpI(i, j)
            Next


            ' CBR*POP equals births times 1000, so the infant term and the cohort terms are both
            ' in thousandths. Dividing by POP then gives CDR per thousand. Infant deaths split the
            ' births by birthmshr and birthfshr and apply cohort-0 mortality.
            deaths = CBR(i) * POP(i) * (birthmshr * msf * BasMordst(0, i, 1) + birthfshr * msm * BasMordst(0, i, 2))

            For j = 1 To NCohorts
                deaths += (agedst(j, i, 1) * BasMordst(j, i, 1) * msf * 1000)
                deaths += (agedst(j, i, 2) * BasMordst(j, i, 2) * msm * 1000)
            Next
            CDR(i) = deaths / POP(i)

            ' The mortality multiplier starts at 1, which means no adjustment in the first year.
            MORTMG(i) = 1

            conusei(i) = CONTRUSE(i)
            ContrExcessMin(i) = 0


            LITI(i) = LIT(i)
            SLit(i) = LIT(i)
            For j = 1 To NGender
                EDYRSAG25I(i, j) = EDYRSAG25(i, j)
                EDYRSAG15I(i, j) = EDYRSAG15(i, j)
            Next

            SHIVRate(i) = HIVRATE(i)

            '**********************************************************************
            'incorporate urban-rural shifts
            '**********************************************************************

            PopUrbGRI(i) = POPURBGR(i) / 100

            If ifsexomodelid > 0 Then

                ReplaceVarWithExogenousForecastxReg("POPURBAN", "", "", CStr(FirstYear + IY - 1), i, context, False, 0, -5)

            End If

            ' The previous year's urban population is backed out from the growth rate, after any
            ' exogenous replacement. For example, 110 at 10% gives 100.
            sPopUrban1(i) = POPURBAN(i) / (1 + PopUrbGRI(i))

            ' Rural population is the remainder. Households are population divided by household
            ' size.
            POPRURAL(i) = POP(i) - POPURBAN(i)
            HHTOTAL(i) = POP(i) / HHSIZE(i)
            SPOPURBAN(i) = POPURBAN(i)
            sPOPRURAL(i) = POPRURAL(i)

            migrateRI(i) = migrater(i)
            sGDPPCP(i) = GDPPCP(i)
            GDPPCPI(i) = GDPPCP(i)

            SGDPinPOP(i) = GDP(i)
            sGDPPC(i) = GDPPC(i)

            SCBR(i) = Cbr(i)
            SCDR(i) = CDR(i)
            SPopForeign(i) = POPFOREIGN(i)
            SPopForeignIn(i) = POPFOREIGNIN(i)
            SPopForeignOut(i) = POPFOREIGNOUT(i)
            CumSDeath(i) = 0

            HIVTECCNTLReg(i) = 0.0
            SHIVTECCNTLReg(i) = 0.0

            ' A negative HIV increase is stored as a positive fractional control. For example, -5
            ' gives 0.05.
            If (hivincr(i) < 0) Then

                SHIVTECCNTLReg(i) = -hivincr(i) / 100

            End If

            SHIVTECCNTLRegI(i) = SHIVTECCNTLReg(i)
            AIDSDTHSCM(i) = 0.0
            SAIDSDTHSCM(i) = 0.0
            HIVRATEI(i) = HIVRATE(i)

            SHDINEW(i) = HDINEW(i)

            Dim femage, femage10 As Double

            femage10 = 0

            ' femage10 sums gender 1 from cohort 6 onward and femage sums gender 2. Column 3
            ' becomes the population-weighted average of the two gender values.
            For ie = 6 To NCohorts
                femage10 += (agedst(ie, i, 1))
            Next

            femage = 0

            For ie = 6 To NCohorts
                femage += agedst(ie, i, 2)
            Next
            EDYRSAG25(i, 3) = ((femage10 * EDYRSAG25(i, 1)) + (femage * EDYRSAG25(i, 2))) / (femage10 + femage)

            SEDYRSAG25(i, 3) = EDYRSAG25(i, 3)
            SEDYRSAG25(i, 2) = EDYRSAG25(i, 2)

            SEDYRSAG25(i, 1) = EDYRSAG25(i, 1)

            Dim femage15, femage15m As Double

            femage15 = 0

            ' The age-15 average uses cohorts 4 onward, weighted in the same way as the age-25
            ' average.
            For ie = 4 To NCohorts
                femage15 += agedst(ie, i, 1)
            Next

            femage15m = 0

            For ie = 4 To NCohorts
                femage15m += agedst(ie, i, 2)
            Next

            EDYRSAG15(i, 3) = ((femage15 * EDYRSAG15(i, 1)) + (femage15m * EDYRSAG15(i, 2))) / (femage15 + femage15m)

            SEDYRSAG15v2(i, 3) = EDYRSAG15(i, 3)
            SEDYRSAG15v2(i, 2) = EDYRSAG15(i, 2)
            SEDYRSAG15v2(i, 1) = EDYRSAG15(i, 1)

        Next


        ' TFR growth rates are loaded in every mode, unlike household size growth, which is loaded
        ' only outside historic mode.
        LoadGrowthRatesOneDim("TFRGR", TFRGR, context)

        ' The yearly calculations start only after all first-year state above has been set.
        ifsPOPAllYears(context)

    End Sub
End Module
