' Sets up the first forecast year of the domestic socio-political model by comparing each region's
' observed indicators with the values its estimated functions predict, and storing the gap as an
' additive shift or a multiplicative ratio. Later years use these stored gaps to keep forecasts
' tied to history. For each region the routine covers state-failure risks, governance, economic
' freedom, democracy, gender inequality and societal-violence deaths. Several values are stored
' twice, once in a working array and once in a prefixed copy. After all regions are done it calls
' IfsDomPolAllSteps.
Imports System.Console
Imports IFs.Data
Imports NLog
Imports System.IO
Partial Public Module SocioPol

#Region "DeclareVars"

    ''' <summary>
    ''' Mean of the natural log of infant mortality across all NR regions, rebuilt on every call of
    ''' the first-year routine.
    ''' </summary>
    Dim LNINFMORWORLD As Double

#End Region

#Region "Sub Dom"

    ' =============================================================================
    Public Sub IFsDomPol2FirstYear(context As IForecastContext)
        ' First pass over regions: loads exogenous state-failure series and builds
        ' population-weighted world infant mortality. With INFMOR 20 and 40, POP 1 and 3 and WPOP
        ' 4, the result is (20+120)/4 = 35.
        Dim i As Integer
        Dim wpopinfmor As Single = 0
        For i = 1 To NR
            ' When an exogenous model is active, the current-year internal-war and civil-war
            ' values come from the exogenous forecast before anything below reads them.
            If ifsexomodelid > 0 Then
                Call ReplaceVarWithExogenousForecastxReg("SFINTLWARALL", "", "", CShort(FirstYear + IY - 1), i, context)
                Call ReplaceVarWithExogenousForecastxReg("SFCIVILWARUCDP", "", "", CShort(FirstYear + IY - 1), i, context)
            End If
            wpopinfmor = wpopinfmor + INFMOR(i) * POP(i)
        Next
        ' The 0.0001 floor keeps the relative infant-mortality division further down finite when
        ' the weighted sum is zero.
        wpopinfmor = AMAX(0.0001, wpopinfmor / WPOP)

        ' Copies NR+1 elements, index 0 included, after the exogenous replacement. The governance
        ' and economic-freedom penalties below read these local copies.
        Array.Copy(sfintlwarall, ssfintlwarallLoc, NR + 1)
        Array.Copy(sfcivilwarucdp, ssfcivilwarucdpLoc, NR + 1)

        Dim nonsysadj As Single
        Dim rNPDI, DEMOC, ValAid As Single
        lninfmorworld = 0.0
        For i = 1 To NR
            ' Math.Log needs a positive INFMOR; a zero rate makes the mean negative infinity.
            lninfmorworld = lninfmorworld + Math.Log(infmor(i))
        Next
        lninfmorworld = lninfmorworld / NR
        For i = 1 To NR
            Dim wpoppoliure As Single
            ' Region infant mortality relative to the world weighted value, so 70 against a world
            ' 35 gives 2.
            nonsysadj = infmor(i) / wpopinfmor
            ' Trade openness in percent: X=30, M=20 and GDP=100 give 50.
            rNPDI = (X(i) + M(i)) / GDP(i) * 100
            DEMOC = DEMOCPOLITY(i)
            wpoppoliure = GDPPCP(i)
            educ15term = EDYRSAG15(i, 3)
            ' =============================================================================
            ' ------------ state bias coefficients, year 1 and rest -------------------
            AnalFunc("State Failure from Regime Instability, year 1", {GDPPCP(i), DEMOC, nonsysadj, rNPDI, educ15term}, ValAid, {"GDPPCP", "POLITY", "INFMOR", "tradeopen", "Educ25"}, context)
            ' Every function result that is later used as a divisor is floored at 0.001 so the
            ' ratio stays bounded.
            ValAid = AMAX(0.001, ValAid)

            AnalFunc("State Failure from Regime Instability, all years", {GDPPCP(i), DEMOC, nonsysadj, rNPDI, educ15term}, ValAid, {"GDPPCP", "POLITY", "INFMOR", "tradeopen", "Educ25"}, context)
            ValAid = AMAX(0.001, ValAid)

            ' Multiplicative ratio of the observed value to the function's value. For example,
            ' 0.02 observed against 0.01 predicted stores 2.
            SFINSTABALLRI(i) = SFINSTABALL(i) / ValAid

            AnalFunc("State Failure from Regime Instability, magnitude", {GDPPCP(i), DEMOC, nonsysadj, rNPDI, educ15term}, ValAid, {"GDPPCP", "POLITY", "INFMOR", "tradeopen", "Educ25"}, context)
            ValAid = AMAX(0.001, ValAid)

            SFINSTABMAGRI(i) = SFINSTABMAG(i) / ValAid
            ' =============================================================================
            '>>>>>>>>>>>SFINTLWARALL
            ' Note: variable rNPDI used here may be different than the use in version 3
            AnalFunc("State Failure from Internal War, year 1", {GDPPCP(i), DEMOC, nonsysadj, rNPDI, educ15term}, ValAid, {"GDPPCP", "POLITY", "INFMOR", "tradeopen", "Educ25"}, context)
            ValAid = AMAX(0.001, ValAid)

            AnalFunc("State Failure from Internal War, all years", {GDPPCP(i), DEMOC, nonsysadj, rNPDI, educ15term}, ValAid, {"GDPPCP", "POLITY", "INFMOR", "tradeopen", "Educ25"}, context)
            ValAid = AMAX(0.001, ValAid)

            ' The contiguity addition is copied before the UCDP civil-war function reads it as its
            ' neighbouring-conflict input.
            ContiguityIntlWarAddI(i) = ContiguityIntlWarAdd(i)

            ' Unlike the regime-instability ratios, internal war keeps an additive gap between
            ' observed and predicted.
            SFINTLWARALLADD(i) = SFINTLWARALL(i) - ValAid

            'Civil War UCDP
            AnalFunc("State Failure from Internal War UCDP",
                        {INFMOR(i), rNPDI, ythbulge(i) * 100,
                            GDPR(i), contiguityintlwaraddi(i), DEMOCPOLYARCHY(i) * 10, (10 * DEMOCPOLYARCHY(i)) ^ 2},
                        ValAid, {"IMR", "Tradeopen", "Ythbulge", "Gdpgrowth_ma60", "Neighboringconflict", "Polyarchy", "PolyarchySqr"}, context)

            ' Logistic transform of the function result into a probability between 0 and 1. A
            ' result of 0 gives 0.5 and a result of 2 gives about 0.881. The shift is then
            ' observed minus this probability, so 0.3 observed gives -0.2.
            ValAid = Math.Exp(ValAid) / (1 + Math.Exp(ValAid))
            SFCIVILWARUCDPADD(i) = SFCIVILWARUCDP(i) - ValAid
            SFCIVILWARUCDPI(i) = AMAX(0.001, SFCIVILWARUCDP(i))

            ' For the region whose first group name matches, the contiguity addition is written to
            ' SFCIVILWARUCDP.txt in the run folder. The False argument truncates any earlier file.
            If GRPS(1, i) = "Russian Federation" Then
                Dim file As StreamWriter
                file = New StreamWriter(PutFdrvRun & "SFCIVILWARUCDP.txt", False)
                file.WriteLine(ContiguityIntlWarAdd(i).ToString)
                file.Close()
            End If
            ' =============================================================================
            SFINTLWARALLI(i) = AMAX(0.001, SFINTLWARALL(i))

            SFINTLWARMAGI(i) = AMAX(0.001, SFINTLWARMAG(i))

            ' The saved magnitude is the input to the conflict-deaths table further down.
            SSFINTLWARMAG(i) = SFINTLWARMAG(i)

            ' ============================================================================
            'GOVERNANCE (1998) variables
            ' Govt Corruption
            energydepend(i) = EnX(i) * EnPri(i) / GDP(i)

            ' Energy dependence, computed just above, is export quantity times price over GDP. It
            ' feeds the corruption, effectiveness, regulatory-quality, economic-freedom and
            ' democracy functions.
            AnalFunc("GOVCORRUPTversus GDPPCP, DEMOCPOLITY, GEM, Ex Export Depend (2010)", {GDPPCP(i), DEMOCPOLITY(i), GEM(i), energydepend(i)}, ValAid, {"GDPPCP[0](0) (Linear)", "DEMOCPOLITY[0](0) (Linear)", "GEM[0](0) (Linear)", "EnExValPerGDP(0) (Linear)"}, context)

            ' With the conflict switch on, each governance prediction is lowered by the local
            ' internal-war value times a fixed weight. The weights are 0.5 for corruption, 0.08
            ' for effectiveness, 0.2 for regulatory quality and 0.3 for economic freedom.
            If confforsw = 1 Then
                ValAid = ValAid - 0.5 * ssfintlwarallLoc(i)
            End If

            ' GOVCORRUPT is now an exogenous variable
            If ifsexomodelid > 0 Then
                ' The exogenous replacement comes after the prediction, so the shift measures the
                ' exogenous value against the function.
                ReplaceVarWithExogenousForecastxReg("GOVCORRUPT", "", "", FirstYear + IY - 1, i, context)
            End If
            GovCorruptAdd(i) = GOVCORRUPT(i) - ValAid

            ' ================================================================================
            ' Govt Effectiveness
            AnalFunc("Governance Effectiveness (2005)", {GDPPCP(i), DEMOCPOLITY(i), energydepend(i)}, ValAid, {"GDPPCP", "DEMOCPOLITY", "EnExDep"}, context)
            If confforsw = 1 Then
                ValAid = ValAid - 0.08 * ssfintlwarallLoc(i)
            End If

            ' Clamps the prediction to the 0–5 range, so 5.7 becomes 5 and -0.3 becomes 0.
            ValAid = AMAX(0, Amin(5, ValAid))

            If ifsexomodelid > 0 Then
                ReplaceVarWithExogenousForecastxReg("GOVEFFECT", "", "", FirstYear + IY - 1, i, context)
            End If

            GovEffectAdd(i) = GOVEFFECT(i) - ValAid
            ' =============================================================================
            ' Reg Quality 
            AnalFunc("Governance Regulatory Quality (2005)", {GDPPCP(i), DEMOCPOLITY(i), energydepend(i)}, ValAid, {"GDPPCP", "DEMOCPOLITY", "EnExDep"}, context)
            If confforsw = 1 Then
                ValAid = ValAid - 0.2 * ssfintlwarallLoc(i)
            End If
            ' Same 0–5 clamp as effectiveness. Regulatory quality has no exogenous replacement, so
            ' its shift uses the stored observed value.
            ValAid = AMAX(0, Amin(5, ValAid))

            GovRegQualAdd(i) = GOVREGQUAL(i) - ValAid
            ' GovBusin Cost
            Dim Strscen As String

            ' The table name embeds the integer base year and is resolved through
            ' getFunctionNameYrOrMstRct before XYTABL looks it up by GDP per capita.
            Strscen = "GDP/Capita (PPP 2011) Versus Cost of Starting Business (" & CStr(CType(BaseYear, Integer)) & ")" & " Log"
            Strscen = getFunctionNameYrOrMstRct(Strscen, BaseYear, context)

            XYTABL(Strscen, CSng(GDPPCP(i)), ValAid, context)

            ' Both business-environment shifts are additive: observed minus the table value.
            GovBusCostShift(i) = GOVBUSCOST(i) - ValAid

            'GovBusin Regulatory 
            Strscen = "GDP/Capita (PPP 2011) Versus Business Regulation Index (" & CStr(CType(BaseYear, Integer)) & ")" & " Log"
            Strscen = getFunctionNameYrOrMstRct(Strscen, BaseYear, context)

            XYTABL(Strscen, CSng(GDPPCP(i)), ValAid, context)

            GovBusRegIndShift(i) = GOVBUSREGIND(i) - ValAid

            ' =============================================================================
            'Economic Freedom
            AnalFunc("Economic Freedom (2010)", {GDPPCP(i), DEMOCPOLITY(i), energydepend(i)}, ValAid, {"GDPPCP (Log)", "DEMOCPOLITY (Linear)", "ENX*ENPRI/GDP(Linear)"}, context)

            If confforsw = 1 Then
                ValAid = ValAid - 0.3 * ssfintlwarallLoc(i)
            End If

            ' Economic freedom keeps a ratio, with the divisor floored at 0.01.
            econfreeri(i) = ECONFREE(i) / AMAX(0.01, ValAid)

            ' =============================================================================
            ' Polity Democracy
            educ15term = EDYRSAG15(i, 3)

            Dim validaid2 As Single

            ' In historic mode the expected democracy equals the GEM-based result. Otherwise it
            ' comes from the GDP-per-capita and education function. In both branches the
            ' comparison value democcomp is the GEM-based result clamped to 1–20.
            If context.HistoricMode Then

                AnalFunc("Polity Democracy versus GEM, YTHBULGE, En Export Dependence (2010)", {GEM(i), YTHBULGE(i), energydepend(i)}, ValAid, {"GEM[0](0) (Linear)", "YTHBULGE[0](0) (Linear)", "EnExValPerGDP(0) (Linear)"}, context)

                democcomp(i) = AMAX(1, Amin(20, ValAid))
                validaid2 = ValAid

            Else

                AnalFunc("Polity Democ with GDPPCP and EdYears 15 (2005)", {GDPPCP(i), educ15term}, validaid2, {"GDPPCP", "Educ15"}, context)

                AnalFunc("Polity Democracy versus GEM, YTHBULGE, En Export Dependence (2010)", {GEM(i), YTHBULGE(i), energydepend(i)}, ValAid, {"GEM[0](0) (Linear)", "YTHBULGE[0](0) (Linear)", "EnExValPerGDP(0) (Linear)"}, context)

                democcomp(i) = AMAX(1, Amin(20, ValAid))

            End If

            ' Expected democracy is clamped to 1–20, so 23 becomes 20 and 0.4 becomes 1.
            DEMOCEXP(i) = AMAX(1, Amin(validaid2, 20))
            ' Democracy ratio of observed to comparison value, with the divisor floored at 0.01.
            democpolityri(i) = DEMOCPOLITY(i) / AMAX(0.01, democcomp(i))
            ' ============================================================================
            'Gender Inequality

            Dim pc_fm As Double = AMAX(1, ((3.28 * SCBR(i)) - 19.9))
            ' Maternal mortality is capped at 2000 and mapped onto 1 - (MMR-3)/1997. An MMR of
            ' 1000 gives about 0.50. The birth-rate term above is 3.28·SCBR - 19.9 floored at 1,
            ' so SCBR 10 gives 12.9.
            Dim pc_mm As Double = AMAX(0.001, 1 - AMAX(((Amin(2000, MATMORTRATIO(i)) - 3) / 1997), 0.001))
            ' The pc_ef composite is the cube root of three factors: the square root of
            ' pc_mm/pc_fm, the column-2 secondary share and the column-2 labour rate. The pc_em
            ' composite that follows uses column 1 with a health factor of 1.
            Dim pc_ef As Double = (((pc_mm * (1 / pc_fm)) ^ 0.5) * ((1 * EDSECPER(i, 2) / 100) ^ CType(1, Double)) * (LABPARR(i, 2) / 100)) ^ 0.3333333333333333333333333333333
            Dim pc_em As Double = (((1 * (1 * EDSECPER(i, 1) / 100)) ^ CType(1, Double)) * (LABPARR(i, 1) / 100)) ^ 0.3333333333333333333333333333333
            ' Harmonic mean of the two composites; a zero in either term drives the index toward
            ' 1.
            Dim pc_se As Double = ((pc_ef ^ -1 + pc_em ^ -1) / 2) ^ -1
            Dim pc_re As Double = (((pc_mm * (1 / pc_fm)) ^ 0.5) + 1) / 2
            Dim pc_sc As Double = ((1 * EDSECPER(i, 2) / 100) ^ CType(1, Double) + (1 * (1 * EDSECPER(i, 1) / 100)) ^ CType(1, Double)) / 2
            Dim pc_ss As Single = (LABPARR(i, 2) / 100 + LABPARR(i, 1) / 100) / 2
            ' Geometric mean of the averaged health, education and labour terms, which is the
            ' reference that the harmonic mean is divided by.
            Dim pc_gme As Double = (pc_re * pc_sc * pc_ss) ^ 0.3333333333333333333333333333333

            GIII(i) = (1 - pc_se / pc_gme)
            ' If the stored GII is exactly 0 or 1, it is replaced by the computed index, which
            ' makes the shift zero. Any other value keeps a shift of data minus computed.
            If GII(i) = 0 Or GII(i) = 1 Then
                GII(i) = GIII(i)
            End If
            GIIShift(i) = GII(i) - GIII(i)

            ' ============================================================================
            ' Homicide index inputs

            AdultMaleTerm = (agedst(4, i, 1) + agedst(5, i, 1) + agedst(6, i, 1) + agedst(7, i, 1) + agedst(8, i, 1) + agedst(9, i, 1) + +agedst(10, i, 1) + agedst(11, i, 1) + agedst(12, i, 1) + agedst(13, i, 1) + agedst(14, i, 1) + agedst(15, i, 1) + agedst(16, i, 1) + agedst(17, i, 1) + agedst(18, i, 1) + agedst(19, i, 1) + agedst(20, i, 1) + agedst(21, i, 1)) * 1000000

            ' The cohort sums are scaled by 1,000,000 into head counts. Adult males and women each
            ' sum cohorts 4–21 of their own sex, and children sum cohorts 0–3 of both sexes.
            WomenTerm = (agedst(4, i, 2) + agedst(5, i, 2) + agedst(6, i, 2) + agedst(7, i, 2) + agedst(8, i, 2) + agedst(9, i, 2) + +agedst(10, i, 2) + agedst(11, i, 2) + agedst(12, i, 2) + agedst(13, i, 2) + agedst(14, i, 2) + agedst(15, i, 2) + agedst(16, i, 2) + agedst(17, i, 2) + agedst(18, i, 2) + agedst(19, i, 2) + agedst(20, i, 2) + agedst(21, i, 2)) * 1000000

            ChildrenTerm = (agedst(0, i, 1) + agedst(0, i, 2) + agedst(1, i, 1) + agedst(1, i, 2) + agedst(2, i, 1) + agedst(2, i, 2) + agedst(3, i, 1) + agedst(3, i, 2)) * 1000000

            poptotalterm = AdultMaleTerm + WomenTerm + ChildrenTerm

            'Implements effects of user added deaths (Log) in emreglog germ subfunction.
            If svvionormsw > 0 Or svtohlsw > 0 Then

                'calculate total deaths
                Dim Totaltofordeaths = SDEATHIntIj(i) * CType(1000000, Single)

                ' Converts the saved rates per 100000 into deaths implied for each matching
                ' population, adds them, and then re-expresses the sum as one overall rate.
                Dim Totalofavgrates As Double = (SSVDTHSOTHERINTERPERSON(i) / CType(100000, Single)) * AdultMaleTerm + (SSVDTHSWOMEN(i) / CType(100000, Single)) * WomenTerm + (SSVDTHSCHIL(i) / CType(100000, Single)) * ChildrenTerm + (SSVDTHSCONFLICT(i) / CType(100000, Single)) * poptotalterm + (SSVDTHSPOLICS(i) / CType(100000, Single)) * poptotalterm + (SSVDTHSSELFHARM(i) / CType(100000, Single)) * poptotalterm

                Totalofavgrates = (Totalofavgrates / poptotalterm) * CType(100000, Single)

                ' Each category rate is multiplied by total deaths divided by the implied deaths,
                ' since the population terms cancel. If 500 deaths are recorded but the rates
                ' imply 400, every rate is scaled by 1.25.
                SVDTHSCONFLICT(i) = (Totaltofordeaths * ((SVDTHSCONFLICT(i) * poptotalterm) / (Totalofavgrates * poptotalterm)) / poptotalterm) * CType(100000, Single)

                SVDTHSOTHERINTERPERSON(i) = (Totaltofordeaths * ((SVDTHSOTHERINTERPERSON(i) * AdultMaleTerm) / (Totalofavgrates * poptotalterm)) / AdultMaleTerm) * CType(100000, Single)

                SVDTHSWOMENCHILDREN(i) = (Totaltofordeaths * ((SVDTHSWOMENCHILDREN(i) * (WomenTerm + ChildrenTerm)) / (Totalofavgrates * poptotalterm)) / (WomenTerm + ChildrenTerm)) * CType(100000, Single)

                SVDTHSWOMEN(i) = (Totaltofordeaths * ((SVDTHSWOMEN(i) * WomenTerm) / (Totalofavgrates * poptotalterm)) / WomenTerm) * CType(100000, Single)

                SVDTHSCHIL(i) = (Totaltofordeaths * ((SVDTHSCHIL(i) * ChildrenTerm) / (Totalofavgrates * poptotalterm)) / ChildrenTerm) * CType(100000, Single)

                SVDTHSPOLICS(i) = (Totaltofordeaths * ((SVDTHSPOLICS(i) * poptotalterm) / (Totalofavgrates * poptotalterm)) / poptotalterm) * CType(100000, Single)

                SVDTHSSELFHARM(i) = (Totaltofordeaths * ((SVDTHSSELFHARM(i) * poptotalterm) / (Totalofavgrates * poptotalterm)) / poptotalterm) * CType(100000, Single)

            End If


            Dim Conflictbeforeadding As Single

            ' The table gives log conflict deaths from the saved magnitude. Exponentiating and
            ' subtracting 1 turns a table output of 0 into 0 deaths.
            XYTABL("Conflict Deaths per 100000 (natural log)", SSFINTLWARMAG(i), Conflictbeforeadding, context)

            Conflictbeforeadding = CType(Math.Exp(Conflictbeforeadding) - 1, Single)

            ' Conflict uses an additive shift against the estimate clamped to 0.000001–636. The
            ' other violence categories below use ratios.
            ConflictShift(i) = SVDTHSCONFLICT(i) - Commons.Amin(Commons.AMAX(Conflictbeforeadding, 0.000001), 636)

            Dim Homicidebeforeadding As Single
            AnalFunc("Interpersonal deaths per 100000 people", {GINIDOM(i) * 100, YTHBULGE(i) * 100}, Homicidebeforeadding, {"GINIDOM", "Youthbulge"}, context)
            ' Homicide ratio of rate to the exponentiated function value, clamped to 0.000001–208.
            ' A function value of ln 5 and a rate of 10 give 2. The women, children and combined
            ' categories reuse the same function with a cap of 21.
            HomicideShift(i) = SVDTHSOTHERINTERPERSON(i) / Commons.Amin(Commons.AMAX(Math.Exp(Homicidebeforeadding), 0.000001), 208)

            Dim Womenandchilbeforeadding As Single
            AnalFunc("Interpersonal deaths per 100000 people", {GINIDOM(i) * 100, YTHBULGE(i) * 100}, Womenandchilbeforeadding, {"GINIDOM", "Youthbulge"}, context)
            WomenandChilshift(i) = SVDTHSWOMENCHILDREN(i) / Commons.Amin(Commons.AMAX(Math.Exp(Womenandchilbeforeadding), 0.000001), 21)

            Dim Womenbeforeadding As Single
            AnalFunc("Interpersonal deaths per 100000 people", {GINIDOM(i) * 100, YTHBULGE(i) * 100}, Womenbeforeadding, {"GINIDOM", "Youthbulge"}, context)
            Womenshift(i) = SVDTHSWOMEN(i) / Commons.Amin(Commons.AMAX(Math.Exp(Womenbeforeadding), 0.000001), 21)

            Dim Chilbeforeadding As Single
            AnalFunc("Interpersonal deaths per 100000 people", {GINIDOM(i) * 100, YTHBULGE(i) * 100}, Chilbeforeadding, {"GINIDOM", "Youthbulge"}, context)
            ChilShift(i) = SVDTHSCHIL(i) / Commons.Amin(Commons.AMAX(Math.Exp(Chilbeforeadding), 0.000001), 21)

            Dim Policebeforeadding As Single
            AnalFunc("PoliceViolenceDeaths (Deaths per 100000)", {SVDTHSOTHERINTERPERSON(i), GOVCORRUPT(i) / 10}, Policebeforeadding, {"Log(Homicides)", "Corruption"}, context)
            ' The function output is capped at 3 before exponentiation, and the result is then
            ' capped at 2. The police estimate stored later applies only the cap of 2, and both
            ' give the same bounded value.
            PoliceShift(i) = SVDTHSPOLICS(i) / Commons.Amin(Commons.AMAX(Math.Exp(Commons.Amin(Policebeforeadding, 3)), 0.000001), 2)

            ' Mental-health deaths per thousand people, floored at 0.1, drive a table whose output
            ' is divided by 4.36 and clamped to 0–4.2.
            Dim Mntlhealthdeaths As Single = Commons.AMAX(SDEATHMntlHealth(i) / POP(i) * 1000, 0.1)
            Dim Womenchilfrommntl As Single
            XYTABL("WomenandChilDeaths(per 100000) vs MentalHealth deaths (Log)", Mntlhealthdeaths, Womenchilfrommntl, context)
            Dim Mntlhealthfactor As Single = Commons.AMAX(Commons.Amin(Womenchilfrommntl / 4.36, 4.2), 0)
            Dim Selfharmbase As Single = 9.5
            ' The self-harm expectation is a base of 9.5 plus that factor times the
            ' women-and-children rate, and the divisor is capped at 53.
            Dim Selfharmecolog As Single = Selfharmbase + Mntlhealthfactor * SVDTHSWOMENCHILDREN(i)
            SelfHarmShift(i) = SVDTHSSELFHARM(i) / Commons.Amin(Commons.AMAX(Selfharmecolog, 0.0000001), 53)

            ' The estimates repeat the clamps used in the shift divisors. The self-harm estimate
            ' is stored unclamped.
            ConflictEstimate(i) = Commons.Amin(Commons.AMAX(Conflictbeforeadding, 0.000001), 636)
            HomicideEstimate(i) = Commons.Amin(Commons.AMAX(Math.Exp(Homicidebeforeadding), 0.000001), 208)
            WomenandChilEstimate(i) = Commons.Amin(Commons.AMAX(Math.Exp(Womenandchilbeforeadding), 0.000001), 21)
            PoliceEstimate(i) = Commons.Amin(Commons.AMAX(Math.Exp(Policebeforeadding), 0.000001), 2)

            SelfHarmEstimate(i) = Selfharmecolog

            sConflictEstimate(i) = ConflictEstimate(i)
            sHomicideEstimate(i) = HomicideEstimate(i)
            sWomenandChilEstimate(i) = WomenandChilEstimate(i)
            sPoliceEstimate(i) = PoliceEstimate(i)
            sSelfHarmEstimate(i) = SelfHarmEstimate(i)

            ' Each total converts a rate to deaths with its own population and adds a user column
            ' from svdthsadd, floored at 0. Column 4 is added to both women and children, and
            ' column 6 enters only the overall total.
            SVDTHSOTHERINTERTOT(i) = AMAX(SVDTHSOTHERINTERPERSON(i) / CType(100000, Single) * AdultMaleTerm + svdthsadd(i, 5), 0)
            SVDTHSPOLICSTOT(i) = AMAX(SVDTHSPOLICS(i) / CType(100000, Single) * poptotalterm + svdthsadd(i, 3), 0)
            SVDTHSCHILTOT(i) = AMAX(SVDTHSCHIL(i) / CType(100000, Single) * ChildrenTerm + svdthsadd(i, 4), 0)
            SVDTHSWOMENTOT(i) = AMAX(SVDTHSWOMEN(i) / CType(100000, Single) * WomenTerm + svdthsadd(i, 4), 0)
            SVDTHSSELFHARMTOT(i) = AMAX(SVDTHSSELFHARM(i) / CType(100000, Single) * poptotalterm + svdthsadd(i, 1), 0)
            SVDTHSCONFLICTTOT(i) = AMAX(SVDTHSCONFLICT(i) / CType(100000, Single) * poptotalterm + svdthsadd(i, 2), 0)
            SVDTHSSOCIETALVIOLENCETOT(i) = AMAX(SVDTHSOTHERINTERTOT(i) + SVDTHSPOLICSTOT(i) + SVDTHSCHILTOT(i) + SVDTHSWOMENTOT(i) + SVDTHSSELFHARMTOT(i) + SVDTHSCONFLICTTOT(i) + svdthsadd(i, 6), 0)

            ' Rates are rebuilt from the adjusted totals so they include the user additions.
            SVDTHSCONFLICT(i) = AMAX(SVDTHSCONFLICTTOT(i) / poptotalterm * 100000, 0)
            SVDTHSOTHERINTERPERSON(i) = AMAX(SVDTHSOTHERINTERTOT(i) / AdultMaleTerm * 100000, 0)
            SVDTHSPOLICS(i) = AMAX(SVDTHSPOLICSTOT(i) / poptotalterm * 100000, 0)
            SVDTHSCHIL(i) = AMAX(SVDTHSCHILTOT(i) / ChildrenTerm * 100000, 0)
            SVDTHSWOMEN(i) = AMAX(SVDTHSWOMENTOT(i) / WomenTerm * 100000, 0)
            SVDTHSSELFHARM(i) = AMAX(SVDTHSSELFHARMTOT(i) / poptotalterm * 100000, 0)
            SOCIETALVIOLENCEDEATHS(i) = AMAX(SVDTHSSOCIETALVIOLENCETOT(i) / poptotalterm * 100000, 0)

            ' Weighted average of the category totals using svindexm columns 2–5, divided by
            ' population and then scaled by MaxHomicides.
            Homicideindex(i) = (((SVDTHSCONFLICTTOT(i) * svindexm(i, 2)) + (SVDTHSOTHERINTERTOT(i) * svindexm(i, 5)) + (SVDTHSWOMENTOT(i) * svindexm(i, 4)) + (SVDTHSCHILTOT(i) * svindexm(i, 4)) + (SVDTHSPOLICSTOT(i) * svindexm(i, 3))) / (svindexm(i, 5) + svindexm(i, 2) + svindexm(i, 3) + svindexm(i, 4))) / POP(i)

            Homicideindex(i) = Homicideindex(i) / MaxHomicides

            ' The saved rates are what the death-rescaling step reads when this routine runs
            ' again.
            SSVDTHSCONFLICT(i) = SVDTHSCONFLICT(i)
            SSVDTHSOTHERINTERPERSON(i) = SVDTHSOTHERINTERPERSON(i)
            SSVDTHSWOMENCHILDREN(i) = SVDTHSWOMENCHILDREN(i)
            SSVDTHSSELFHARM(i) = SVDTHSSELFHARM(i)
            SSVDTHSPOLICS(i) = SVDTHSPOLICS(i)
            SSOCIETALVIOLENCEDEATHS(i) = SOCIETALVIOLENCEDEATHS(i)
            SHOMICIDEINDEX(i) = Homicideindex(i)
            SSVDTHSWOMEN(i) = SVDTHSWOMEN(i)
            SSVDTHSCHIL(i) = SVDTHSCHIL(i)
        Next i

        ' =============================================================================
        IfsDomPolAllSteps(context)
    End Sub

#End Region

End Module
