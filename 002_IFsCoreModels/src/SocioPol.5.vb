' Moves each region's politics, governance, gender and violent-death variables forward by one
' forecast year after the first. The routine first builds swing-state effects and a global
' democracy wave. It then runs five loops over all NR regions in a fixed order: democracy, then
' freedom, governance, business, GEM and GII, then violent deaths, then internet users. Later
' loops read values that earlier ones wrote, such as DEMOCPOLITY in the governance regressions and
' GOVCORRUPT in police deaths, so the order matters. Many results are copied into S-prefixed
' arrays, which later loops and the next call read, and the routine ends by calling
' IfsDomPolAllSteps.
Imports System.Math
Imports IFs.Core.Tables
Imports IFs.Data.Entities
Imports IFs.Data
Imports NLog

Partial Public Module SocioPol

    Public Sub IFsDomPol1AllButFirstYear(ByVal context As IFs.Data.IForecastContext)
        Dim ims As Integer

        ' Index 0 of polget is never filled, and only slots 1 to 9 are searched when matching
        ' region names.
        Dim polget(9) As String
        Dim grput(9) As String

        ValueChange(context)

        computeRegQualExp(sedyrsag15, context)
        polget(1) = "Brazil"
        polget(2) = "Indonesia"
        polget(3) = "Mexico"
        polget(4) = "Nigeria"
        polget(5) = "Pakistan"
        polget(6) = "Russian Federation"
        polget(7) = "South Africa"
        polget(8) = "Turkey"
        polget(9) = "Ukraine"
        Dim gm As Single
        ' gm collects the mean of last year's SDEMOCPOLITY over all regions and is used as the
        ' global pull in swing effects.
        gm = 0

        Dim i As Short
        Dim seShift As Single
        Dim stdErr As Single
        Dim estimate As Single
        Dim democwvm As Single
        Dim democwvs As Single
        Dim wvlim As Single
        Dim rec As Single
        Dim ms As Single
        Dim iss2Temp As Single
        Dim mentalHealthDeaths, womenChildFromMental, mentalHealthFactor As Single
        Dim selfHarmBase As Single
        Dim selfHarmEst As Single
        Dim gemFunction As String
        Dim gemCurrentEst As Single
        Dim gemInitialEst As Single
        Dim tf As Short
        Dim tr As Single
        Dim gemRatio As Single
        Dim birthRateTerm As Double
        Dim matMortTerm As Double
        Dim femaleIndex As Double
        Dim maleIndex, harmonicMean As Double
        Dim avgHealth, avgEducation As Double
        Dim avgLabour As Single
        Dim referenceIndex As Double
        Dim conflictDeathRate As Single
        Dim imsNr As Integer
        Dim shiftConvYears As Single
        Dim freedomCurrentEst, freedomInitialEst, freedomRatio As Single
        Dim educ15fterm, educ15termi, educ15ftermi As Single
        Dim decayedAddShift As Single
        Dim tableName As String
        Dim homicideLogEst, womenChildLogEst, womenLogEst, childLogEst, policeLogEst As Single
        Dim useTargetShare As Single
        Dim userTarget As Single
        Dim flooredTarget As Single
        Dim convergedUsers As Single
        Dim reg As Boolean

        For ir = 1 To NR
            gm = gm + SDEMOCPOLITY(ir)
            ' swingeffects is reset for every region, so a region that is not linked to any
            ' matched name gets no swing effect.
            swingeffects(ir) = 0
        Next ir

        gm = gm / NR

        For j = 1 To NR
            If (swseffects = 1) Then
                reg = False
                ' After Exit For, i keeps the index of the matching name. If no name matches, the
                ' loop leaves i at 10 with reg False, and the block below is skipped.
                For i = 1 To 9
                    If (GRPS(1, j) = polget(i)) Then
                        reg = True
                        Exit For
                    End If
                Next i
                If (reg) Then
                    ' The group average starts from the matched country itself and then adds each
                    ' region flagged in SWINGSTS(i, k). For example, values of 8, 10 and 12 give
                    ' 30 / 3 = 10.
                    SwingStsDemoc(i) = SDEMOCPOLITY(j)
                    SwingStsNumb(i) = 1
                    For k = 1 To NR
                        If (SWINGSTS(i, k) = 1) Then
                            SwingStsDemoc(i) = SwingStsDemoc(i) + SDEMOCPOLITY(k)
                            SwingStsNumb(i) = SwingStsNumb(i) + 1
                        End If
                    Next k
                    SwingStsDemoc(i) = SwingStsDemoc(i) / AMAX(1, SwingStsNumb(i))
                    For k = 1 To NR
                        ' Each linked region, and the matched country itself, is pulled by three
                        ' terms: toward the global mean gm, toward the matched country, and toward
                        ' the group average. Each term is weighted by 0.2 times its swingstsdem
                        ' coefficient. A later assignment for the same region overwrites an
                        ' earlier one.
                        If (SWINGSTS(i, k) = 1 Or k = j) Then swingeffects(k) = (0.2 * swingstsdem(i, 1) * (gm - SDEMOCPOLITY(k)) +
                                                                                 0.2 * swingstsdem(i, 2) * (SDEMOCPOLITY(j) - SDEMOCPOLITY(k)) +
                                                                                 0.2 * swingstsdem(i, 3) * (SwingStsDemoc(i) - SDEMOCPOLITY(k)))
                    Next k
                End If
            End If
        Next j

        'Make the DemocWave
        Const democimpr As Single = 3
        democwvm = SDEMOCWVDIR
        ' The wave step is the maximum wave size spread over the wave length, with the length
        ' floored at 10, times the direction. For example, democwvmax 4, length 20 and direction
        ' +1 give a step of 0.2.
        democwvs = DeclareVars.democwvmax / AMAX(10, DeclareVars.democwvlen) * democwvm
        'just changes one way
        If (democwvm < -0.5) Then democwvs = democwvs / 3
        iss2Temp = (DeclareVars.democimpus - DeclareVars.democimpusn) * DeclareVars.eldemocimp / AMAX(10, DeclareVars.democwvlen)
        DEMOCWAVE = SDEMOCWAVE + iss2Temp + democimpoth + democwvs
        wvlim = (democimpr + DeclareVars.democwvmax) / 2

        ' The wave is held within plus or minus the mean of democimpr and democwvmax. For example,
        ' democwvmax 4 gives a limit of 3.5.
        DEMOCWAVE = AMAX(-wvlim, Amin(DEMOCWAVE, wvlim))

        SDEMOCWAVE = DEMOCWAVE
        DEMOCWVCOUNT = SDEMOCWVCOUNT + 1

        ' When the counter reaches democwvlen, the direction flips and counting restarts, so the
        ' wave alternates up and down phases of that length.
        If (DEMOCWVCOUNT >= democwvlen) Then
            DEMOCWVCOUNT = 0
            democwvm = -democwvm
        End If

        SDEMOCWVDIR = democwvm
        SDEMOCWVCOUNT = DEMOCWVCOUNT

        For ims = 1 To NR
            ' ms peaks at democimpr at an initial Polity of 10 and falls linearly to 0 at 1 and at
            ' 20. For example, 6 and 14 both give 1.8. Regions whose initial GDPPCIP is above 10
            ' get no global wave effect.
            If (DEMOCPOLITYI(ims) <= 10) Then
                ms = DEMOCPOLITYI(ims) / 10 * democimpr
            Else
                ms = AMAX(0, (20 - DEMOCPOLITYI(ims)) / 10 * democimpr)
            End If
            If (GDPPCIP(ims) > 10) Then ms = 0
            ' Only the wave's change since its initial value DemocWaveI affects regions, so the
            ' first-year wave level adds nothing.
            demglobaleffects(ims) = (DEMOCWAVE - DemocWaveI) * ms
        Next ims


        For ir = 1 To NR
            educ15term = sedyrsag15(ir)
            ' energydepend is smoothed: 80% of last value plus 20% of the current ratio of energy
            ' export value to GDP.
            energydepend(ir) = energydepend(ir) * 0.8 + ENX(ir) * ENPRI(ir) / GDP(ir) * 0.2
            ' Both branches make the same two regression calls in opposite order. In historic mode
            ' tr is first set from estimate and then passed to the Polity expectation function.
            If (context.HistoricMode) Then
                AnalFuncSE("Polity Democracy versus GEM, YTHBULGE, En Export Dependence (2010)", New Single() {SGEM(ir), YTHBULGE(ir), energydepend(ir)},
                   estimate, stdErr, New String() {"GEM[0](0) (Linear)", "YTHBULGE[0](0) (Linear)", "EnExValPerGDP(0) (Linear)"}, context)
                democcomp(ir) = AMAX(1, Amin(20, estimate))
                tr = estimate
                AnalFunc("Polity Democ with GDPPCP and EdYears 15 (2005)", New Single() {GDPPCP(ir), educ15term}, tr,
                  New String() {"GDPPCP", "Educ15"}, context)
            Else
                AnalFunc("Polity Democ with GDPPCP and EdYears 15 (2005)", New Single() {GDPPCP(ir), educ15term}, tr,
                 New String() {"GDPPCP", "Educ15"}, context)
                AnalFuncSE("Polity Democracy versus GEM, YTHBULGE, En Export Dependence (2010)", New Single() {SGEM(ir), YTHBULGE(ir), energydepend(ir)},
                   estimate, stdErr, New String() {"GEM[0](0) (Linear)", "YTHBULGE[0](0) (Linear)", "EnExValPerGDP(0) (Linear)"}, context)
                democcomp(ir) = AMAX(1, Amin(20, estimate))
            End If
            If (democpolitysetar(ir) <> 0) Then
                ' The multiplicative standard-error shift only runs when a target is set;
                ' otherwise a factor of 1 leaves the result unchanged.
                seShift = StdErrorMultShift(stdErr, democcomp(ir), democpolityri(ir), democpolityri(ir),
                         democpolitysetar(ir), FirstYear + democpolityseyrtar(ir), IY + FirstYear - 1, DEMOCPOLITYI(ir), FirstYear)
            Else
                seShift = 1
            End If

            ' Polity combines the region's ratio term, the regression value and the shift. It is
            ' clamped to 1 to 20 before the multiplier democm, so the multiplier can push it
            ' outside that range until the final clamp.
            DEMOCPOLITY(ir) = democpolityri(ir) * democcomp(ir) * seShift

            DEMOCPOLITY(ir) = AMAX(1, Amin(20, DEMOCPOLITY(ir)))

            DEMOCPOLITY(ir) = DEMOCPOLITY(ir) * democm(ir)

            democcomp(ir) = AMAX(1, Amin(20, estimate))
            ' The value after the multiplier is moved toward the regression value democcomp, with
            ' democconv scaled by 1.5, through ConvergeOverTime.
            DEMOCPOLITY(ir) = ConvergeOverTime(DEMOCPOLITY(ir), democcomp(ir), democconv * 1.5)

            DEMOCEXP(ir) = AMAX(1, Amin(tr, 20))

            ' The swing effect is limited to plus or minus swseffmax times (IY - 1), so the limit
            ' widens each forecast year.
            If (swseffects = 1) Then DEMOCPOLITY(ir) = DEMOCPOLITY(ir) + AMAX(-1 * swseffmax * (IY - 1),
                     Amin(swseffmax * (IY - 1), swingeffects(ir)))

            DEMOCPOLITY(ir) = DEMOCPOLITY(ir) + demglobaleffects(ir)

            ' This final clamp keeps DEMOCPOLITY in 1 to 20 after the swing and global additions.
            DEMOCPOLITY(ir) = AMAX(1, Amin(DEMOCPOLITY(ir), 20))

            SDEMOCPOLITY(ir) = DEMOCPOLITY(ir)
            ' smdemocpolity is a smoothed copy: 60% of the old value plus 40% of this year's
            ' Polity.
            smdemocpolity(ir) = 0.6 * smdemocpolity(ir) + 0.4 * DEMOCPOLITY(ir)
            ' imsNr is 1 when energy produced per person, scaled as shown, reaches 250, and 0
            ' otherwise. A value of 1 lowers polyarchy by about 0.031.
            If (ENPRI(ir) * ENP(ir, 1) * 1000000000 / (POP(ir) * 1000000) < 250) Then
                imsNr = 0
            Else
                imsNr = 1
            End If
            ' For example, 8 years of education, infant mortality 30 and imsNr 0 give 0.1269731 +
            ' 0.4470456 - 0.002529 = 0.5714897.
            rec = 0.1269731 + sedyrsag15(ir) * 0.0558807 + sinfmor(ir) * -0.0000843 +
            imsNr * -0.0312973
            DEMOCPOLYARCHY(ir) = rec + DEMOCPOLYARCHYShift(ir)

            DEMOCPOLYARCHY(ir) = DEMOCPOLYARCHY(ir) * democpolyarchym(ir)

            DEMOCPOLYARCHY(ir) = DEMOCPOLYARCHY(ir) + democpolyarchyadd(ir)

            ' The shift, multiplier and additive term are applied first, and then polyarchy is
            ' clamped to 0 to 1. After that an exogenous forecast may replace it.
            DEMOCPOLYARCHY(ir) = AMAX(Amin(DEMOCPOLYARCHY(ir), 1), 0)

            If (ifsexomodelid > 0) Then
                ReplaceVarWithExogenousForecastxReg("DEMOCPOLYARCHY", "", "", (FirstYear + IY) - 1, ir, context, False, 0, -5)
            End If

            SDEMOCPOLYARCHY(ir) = DEMOCPOLYARCHY(ir)

        Next ir

        For shm = 1 To NR

            ' In historic mode freedom comes from a GDP-only table, and educ15termi is not set,
            ' because only the female education terms are used later for GEM.
            If (context.HistoricMode) Then
                XYTABL("GDP/Capita (PPP) Versus Freedom -Logged and Inverted (Earliest)", GDPPCP(shm), freedomCurrentEst, context)
                XYTABL("GDP/Capita (PPP) Versus Freedom -Logged and Inverted (Earliest)", GDPPCIP(shm), freedomInitialEst, context)
                educ15fterm = sedyrsag15fem(shm)
                educ15ftermi = EDYRSAG15FemI(shm)
            Else
                educ15term = sedyrsag15(shm)
                educ15fterm = sedyrsag15fem(shm)
                educ15termi = EDYRSAG15I(shm)
                educ15ftermi = EDYRSAG15FemI(shm)
                AnalFunc("Freedom (Inverted) with GDPPCP and EdYears 15 (2012)", New Single() {GDPPCP(shm), educ15term}, freedomCurrentEst,
                 New String() {"GDP2005PCPPP(MOSTRECENT)/ 1000 (Log)", "EdYearsAge15Total(MOSTRECENT) (Linear)"}, context)
                AnalFunc("Freedom (Inverted) with GDPPCP and EdYears 15 (2012)", New Single() {GDPPCIP(shm), educ15termi}, freedomInitialEst,
                   New String() {"GDP2005PCPPP(MOSTRECENT)/ 1000 (Log)", "EdYearsAge15Total(MOSTRECENT) (Linear)"}, context)
            End If
            ' Freedom moves with the ratio of the current estimate to the base-year estimate, with
            ' the denominator floored at 0.01. For example, estimates of 5 and 4 and FREEDOMI 6
            ' give 7.5 before the multiplier and the 2 to 14 clamp.
            freedomRatio = freedomCurrentEst / AMAX(0.01, freedomInitialEst)

            FREEDOM(shm) = FREEDOMI(shm) * freedomRatio * freedomm(shm)
            FREEDOM(shm) = AMAX(2, Amin(FREEDOM(shm), 14))

            AnalFuncSE("GOVCORRUPTversus GDPPCP, DEMOCPOLITY, GEM, Ex Export Depend (2010)", New Single() {GDPPCP(shm), DEMOCPOLITY(shm), SGEM(shm), energydepend(shm)},
                   estimate, stdErr, New String() {"GDPPCP[0](0) (Linear)", "DEMOCPOLITY[0](0) (Linear)", "GEM[0](0) (Linear)", "EnExValPerGDP(0) (Linear)"}, context)
            ' When confforsw is 1, conflict lowers the corruption estimate by 0.5 per unit of
            ' ssfintlwarallLoc.
            If (confforsw = 1) Then
                estimate = estimate - 0.5 * ssfintlwarallLoc(shm)
            End If
            ' The user's additive corruption shift is passed through ConvergeOverTime toward 0.0
            ' over goveffconv, so its effect changes over the run.
            decayedAddShift = ConvergeOverTime(GovCorruptAdd(shm), 0.0, goveffconv)

            If (govcorruptsetar(shm) <> 0) Then
                seShift = StdErrorAdditiveShift(stdErr, estimate, decayedAddShift, GovCorruptAdd(shm), govcorruptsetar(shm), FirstYear + govcorruptseyrtar(shm), IY + FirstYear - 1, FirstYear, -9999)
            Else
                seShift = 0.0
            End If
            ' Corruption sums the estimate, the decayed shift and the standard-error shift,
            ' applies the multiplier, and then clamps to 1 to 10.
            GOVCORRUPT(shm) = AMAX(1, Amin(10, (estimate + decayedAddShift + seShift) * govcorruptm(shm)))
            If (ifsexomodelid > 0) Then
                ReplaceVarWithExogenousForecastxReg("GOVCORRUPT", "", "", (FirstYear + IY) - 1, shm, context, False, 0, -5)
            End If
            AnalFuncSE("Governance Effectiveness (2005)", New Single() {GDPPCP(shm), DEMOCPOLITY(shm), energydepend(shm)},
               estimate, stdErr, New String() {"GDPPCP", "DEMOCPOLITY", "EnExDep"}, context)

            ' For governance effectiveness estimate is clamped before the conflict term; for regulatory
            ' quality it is clamped after it. The final 0 to 5 clamp applies in both.
            estimate = AMAX(0, Amin(5, estimate))
            If (confforsw = 1) Then
                estimate = estimate - 0.08 * ssfintlwarallLoc(shm)
            End If
            decayedAddShift = ConvergeOverTime(GovEffectAdd(shm), 0.0, goveffconv)
            If (goveffectsetar(shm) <> 0) Then
                seShift = StdErrorAdditiveShift(stdErr, estimate, decayedAddShift, GovEffectAdd(shm), goveffectsetar(shm), FirstYear + goveffectseyrtar(shm), IY + FirstYear - 1, FirstYear, -9999)
            Else
                seShift = 0.0
            End If
            ' Governance effectiveness follows the same pattern with a 0 to 5 range and a conflict
            ' weight of 0.08.
            GOVEFFECT(shm) = AMAX(0, Amin(5, (estimate + decayedAddShift + seShift) * goveffectm(shm)))
            If (ifsexomodelid > 0) Then
                ReplaceVarWithExogenousForecastxReg("GOVEFFECT", "", "", (FirstYear + IY) - 1, shm, context, False, 0, -5)
            End If
            AnalFuncSE("Governance Regulatory Quality (2005)", New Single() {GDPPCP(shm), DEMOCPOLITY(shm), energydepend(shm)},
              estimate, stdErr, New String() {"GDPPCP", "DEMOCPOLITY", "EnExDep"}, context)
            If (confforsw = 1) Then
                estimate = estimate - 0.2 * ssfintlwarallLoc(shm)
            End If
            estimate = AMAX(0, Amin(5, estimate))
            decayedAddShift = ConvergeOverTime(GovRegQualAdd(shm), 0.0, goveffconv)
            If (govregqualsetar(shm) <> 0) Then
                seShift = StdErrorAdditiveShift(stdErr, estimate, decayedAddShift, GovRegQualAdd(shm), govregqualsetar(shm), FirstYear + govregqualseyrtar(shm), IY + FirstYear - 1, FirstYear, -9999)
            Else
                seShift = 0.0
            End If
            ' Regulatory quality uses a conflict weight of 0.2, and the result is copied into
            ' SGOVREGQUAL.
            GOVREGQUAL(shm) = AMAX(0, Amin(5, (estimate + decayedAddShift + seShift) * govregqualm(shm)))

            SGOVREGQUAL(shm) = GOVREGQUAL(shm)

            tableName = "GDP/Capita (PPP 2011) Versus Cost of Starting Business (MOSTRECENT) Log"
            XYTABL(tableName, GDPPCP(shm), estimate, context)
            ' A positive business-cost shift goes to ConvergeOverTime toward 0.0 with 50 years,
            ' and any other shift goes with 120 years.
            If (GovBusCostShift(shm) > 0) Then
                shiftConvYears = 50
            Else
                shiftConvYears = 120
            End If
            ' Business cost is clamped to 1 to 300 both before and after the multiplier
            ' govbuscostm.
            GOVBUSCOST(shm) = AMAX(1, Amin(300, estimate + ConvergeOverTime(GovBusCostShift(shm), 0.0, shiftConvYears)))
            GOVBUSCOST(shm) = AMAX(1, Amin(300, GOVBUSCOST(shm) * govbuscostm(shm)))

            tableName = "GDP/Capita (PPP 2011) Versus Business Regulation Index (MOSTRECENT) Log"
            XYTABL(tableName, GDPPCP(shm), estimate, context)
            ' For the regulation index the choice is the other way round: a negative shift gets 50
            ' years and any other shift gets 200. The index is clamped to 0.01 to 10.
            If (GovBusRegIndShift(shm) < 0) Then
                shiftConvYears = 50
            Else
                shiftConvYears = 200
            End If
            GOVBUSREGIND(shm) = AMAX(0.01, Amin(10, estimate + ConvergeOverTime(GovBusRegIndShift(shm), 0.0, shiftConvYears)))
            GOVBUSREGIND(shm) = AMAX(0.01, Amin(10, GOVBUSREGIND(shm) * govbusregindm(shm)))

            AnalFunc("Economic Freedom (2010)", New Single() {GDPPCP(shm), DEMOCPOLITY(shm), energydepend(shm)},
           estimate, New String() {"GDPPCP (Log)", "DEMOCPOLITY (Linear)", "ENX*ENPRI/GDP(Linear)"}, context)
            If (confforsw = 1) Then
                estimate = estimate - 0.3 * ssfintlwarallLoc(shm)
            End If
            estimate = AMAX(0.01, Amin(10, estimate))
            ' The conflict-adjusted estimate is clamped to 0.01 to 10. It is then scaled by
            ' econfreeri and the multiplier and clamped again.
            ECONFREE(shm) = AMAX(0.01, Amin(10, econfreeri(shm) * estimate * econfreem(shm)))

            gemFunction = "GEM versus GDPPCP,EDYRSAG15 Female, YTHBULGE(2010)"
            ' The same GEM function is run on base-year inputs and on current inputs. stdErr from
            ' the second call is the one passed to the shift.
            AnalFuncSE(gemFunction, New Single() {GDPPCIP(shm), educ15ftermi, YTHBULGEI(shm)},
             gemInitialEst, stdErr, New String() {"GDPPCP[0](0) (Linear)", "EDYRSAG15[0],Female(0) (Linear)", "YTHBULGE[0](0) (Linear)"}, context)

            AnalFuncSE(gemFunction, New Single() {GDPPCP(shm), educ15fterm, YTHBULGE(shm)},
             gemCurrentEst, stdErr, New String() {"GDPPCP[0](0) (Linear)", "EDYRSAG15[0],Female(0) (Linear)", "YTHBULGE[0](0) (Linear)"}, context)

            If (gemsetar(shm) <> 0) Then
                tf = 1
                ' tf = 1 is passed in both ratio positions of StdErrorMultShift, and gemInitialEst
                ' is passed as the base value.
                seShift = StdErrorMultShift(stdErr, gemCurrentEst, tf, tf, gemsetar(shm), FirstYear + gemseyrtar(shm), IY + FirstYear - 1, gemInitialEst, FirstYear)
            Else
                seShift = 1
            End If

            ' For example, a base estimate of 0.5, a current estimate of 0.55 and GEMI 0.6 give a
            ' ratio of 1.1 and a GEM of 0.66 before the shift and multiplier. GEM is clamped to 0
            ' to 1.
            gemRatio = gemCurrentEst / AMAX(0.01, gemInitialEst)
            GEM(shm) = GEMI(shm) * gemRatio * seShift * gemm(shm)
            GEM(shm) = AMAX(0, Amin(GEM(shm), 1.0))
            SGEM(shm) = GEM(shm)

            ' SCBR 20 gives birthRateTerm 45.7. sMATMORTRATIO 200 gives matMortTerm = 1 - 197/1997 = 0.901. matMortTerm stays
            ' between 0.001 and 0.999.
            birthRateTerm = AMAX(1, 3.28 * SCBR(shm) - 19.9)
            matMortTerm = AMAX(0.001, 1 - AMAX((Amin(2000, sMATMORTRATIO(shm)) - 3) / (2000 - 3), 0.001))

            ' The female index is a geometric mean of three parts: a health term (square root of
            ' matMortTerm divided by birthRateTerm), secondary enrolment share and labour
            ' participation share. For example, SCBR 20 and ratio 200 give a health term of about
            ' 0.1404, and 60% enrolment with 50% labour gives about 0.348.
            femaleIndex = ((matMortTerm * (1 / birthRateTerm)) ^ 0.5 * (1 * sEDSECPER(shm, 2) / 100) ^ 1 * (LABPARR(shm, 2) / 100)) ^ (1 / 3)

            ' The male index uses a health term of 1, so with 70% enrolment and 80% labour it is
            ' the cube root of 0.56, about 0.824.
            maleIndex = ((1 * (1 * sEDSECPER(shm, 1) / 100)) ^ 1 * (LABPARR(shm, 1) / 100)) ^ (1 / 3)

            ' This is the harmonic mean of the two groups' geometric means. In Double arithmetic a
            ' zero education or labour share gives a zero mean, an infinite reciprocal and harmonicMean = 0,
            ' so GII becomes 1 plus the shift.
            harmonicMean = ((femaleIndex ^ (-1) + maleIndex ^ (-1)) / 2) ^ (-1)


            ' The reference index uses averages of the female and male parts. For the example
            ' above the averages are 0.570, 0.65 and 0.65, giving a cube root of about 0.622.
            avgHealth = ((matMortTerm * (1 / birthRateTerm)) ^ 0.5 + 1) / 2
            avgEducation = ((1 * sEDSECPER(shm, 2) / 100) ^ 1 + (1 * (1 * sEDSECPER(shm, 1) / 100)) ^ 1) / 2
            avgLabour = (LABPARR(shm, 2) / 100 + LABPARR(shm, 1) / 100) / 2

            referenceIndex = (avgHealth * avgEducation * avgLabour) ^ (1 / 3)
            ' The harmonic mean in the example is about 0.489, so GII = 1 - 0.489 / 0.622, about
            ' 0.214, plus the converging GIIShift.
            GII(shm) = 1 - harmonicMean / referenceIndex + ConvergeOverTime(GIIShift(shm), 0, 100)
        Next shm

        For iw = 1 To NR

            XYTABL("Conflict Deaths per 100000 (natural log)", SSFINTLWARMAG(iw), conflictDeathRate, context)
            ' The table gives the natural log of the rate plus one, so exp minus 1 recovers the
            ' rate. For example, 1.0 becomes about 1.718.
            conflictDeathRate = Exp(conflictDeathRate) - 1


            ' A shift larger than the table rate is passed to ConvergeOverTime with 5 years, and
            ' any other shift with 200. The base rate is clamped to 0.000001 to 636 before the
            ' shift is added.
            If (ConflictShift(iw) > conflictDeathRate) Then
                SVDTHSCONFLICT(iw) = (Amin(AMAX(conflictDeathRate, 0.000001), 636) + ConvergeOverTime(ConflictShift(iw), 0.0, 5)) * svmulm(iw, 2)
            Else
                SVDTHSCONFLICT(iw) = (Amin(AMAX(conflictDeathRate, 0.000001), 636) + ConvergeOverTime(ConflictShift(iw), 0.0, 200)) * svmulm(iw, 2)
            End If

            AnalFunc("Interpersonal deaths per 100000 people", New Single() {GINIDOM(iw) * 100, YTHBULGE(iw) * 100},
              homicideLogEst, New String() {"GINIDOM", "Youthbulge"}, context)
            HomicideEstimate(iw) = Amin(AMAX(Exp(homicideLogEst), 0.000001), 208)

            ' Other interpersonal deaths scale last year's rate by the ratio of this year's
            ' homicide estimate to the stored sHomicideEstimate.
            SVDTHSOTHERINTERPERSON(iw) = SSVDTHSOTHERINTERPERSON(iw) * HomicideEstimate(iw) / sHomicideEstimate(iw) * svmulm(iw, 5)

            AnalFunc("Interpersonal deaths per 100000 people", New Single() {GINIDOM(iw) * 100, YTHBULGE(iw) * 100},
                   womenChildLogEst, New String() {"GINIDOM", "Youthbulge"}, context)
            ' Women-and-children deaths use the same homicide ratio as the line above.
            SVDTHSWOMENCHILDREN(iw) = SSVDTHSWOMENCHILDREN(iw) * HomicideEstimate(iw) / sHomicideEstimate(iw) * svmulm(iw, 4)
            AnalFunc("Interpersonal deaths per 100000 people", New Single() {GINIDOM(iw) * 100, YTHBULGE(iw) * 100},
               womenLogEst, New String() {"GINIDOM", "Youthbulge"}, context)
            ' The women and children rates come straight from the exponential of the estimate
            ' times a shift, and are clamped to at most 21.
            SVDTHSWOMEN(iw) = Amin(AMAX(Exp(womenLogEst) * Womenshift(iw), 0.00001), 21) * svmulm(iw, 4)

            AnalFunc("Interpersonal deaths per 100000 people", New Single() {GINIDOM(iw) * 100, YTHBULGE(iw) * 100},
             childLogEst, New String() {"GINIDOM", "Youthbulge"}, context)
            SVDTHSCHIL(iw) = Amin(AMAX(Exp(childLogEst) * ChilShift(iw), 0.000001), 21) * svmulm(iw, 4)

            AnalFunc("PoliceViolenceDeaths (Deaths per 100000)", New Single() {SVDTHSOTHERINTERPERSON(iw), GOVCORRUPT(iw) / 10},
               policeLogEst, New String() {"Log(Homicides)", "Corruption"}, context)

            ' The log estimate is capped at 3 before exponentiation, and the rate is then clamped
            ' to 0.000001 to 2.
            PoliceEstimate(iw) = Amin(AMAX(Exp(Amin(policeLogEst, 3)), 0.000001), 2)

            SVDTHSPOLICS(iw) = SSVDTHSPOLICS(iw) * PoliceEstimate(iw) / sPoliceEstimate(iw) * svmulm(iw, 3)

            ' Mental-health deaths per thousand people are floored at 0.1 before the table lookup.
            mentalHealthDeaths = AMAX(SDEATHMntlHealth(iw) / POP(iw) * 1000, 0.1)
            XYTABL("WomenandChilDeaths(per 100000) vs MentalHealth deaths (Log)", mentalHealthDeaths, womenChildFromMental, context)
            ' womenChildFromMental 8.72 gives mentalHealthFactor 2. With a women-and-children rate of 1.5 the estimate is 9.5 +
            ' 3 = 12.5.
            mentalHealthFactor = AMAX(Amin(womenChildFromMental / 4.36, 4.2), 0)
            selfHarmBase = 9.5
            selfHarmEst = selfHarmBase + mentalHealthFactor * SVDTHSWOMENCHILDREN(iw)
            SelfHarmEstimate(iw) = selfHarmEst
            SVDTHSSELFHARM(iw) = SSVDTHSSELFHARM(iw) * SelfHarmEstimate(iw) / sSelfHarmEstimate(iw) * svmulm(iw, 1)

            If (SVDTHSSELFHARM(iw) > 0) Then
                ' Self-harm growth is limited to 2% a year: a new value of 10.3 against a previous
                ' 10 gives 0.3 / 10.3, about 2.9%, so it is set to 10.2.
                If (SVDTHSSELFHARM(iw) > SSVDTHSSELFHARM(iw) And
                 (SVDTHSSELFHARM(iw) - SSVDTHSSELFHARM(iw)) / SVDTHSSELFHARM(iw) > 0.02) Then SVDTHSSELFHARM(iw) = SSVDTHSSELFHARM(iw) * 1.02
            End If

            If (SSVDTHSPOLICS(iw) > 0) Then
                ' Police deaths are limited to 2% a year as well, measured against the previous
                ' value: 1.05 against 1.0 is 5%, so it becomes 1.02.
                If (SVDTHSPOLICS(iw) > SSVDTHSPOLICS(iw) And
           (SVDTHSPOLICS(iw) - SSVDTHSPOLICS(iw)) / SSVDTHSPOLICS(iw) > 0.02) Then SVDTHSPOLICS(iw) = SSVDTHSPOLICS(iw) * 1.02
            End If

            ' Age groups 4 to 21 of sex 1 are summed for the adult male base and of sex 2 for the
            ' women base. Groups 0 to 3 of both sexes are summed for the children base. Each sum
            ' is multiplied by 1,000,000.
            AdultMaleTerm = (agedst(4, iw, 1) + agedst(5, iw, 1) + agedst(6, iw, 1) + agedst(7, iw, 1) +
            agedst(8, iw, 1) + agedst(9, iw, 1) + agedst(10, iw, 1) + agedst(11, iw, 1) + agedst(12, iw, 1) +
            agedst(13, iw, 1) + agedst(14, iw, 1) + agedst(15, iw, 1) + agedst(16, iw, 1) + agedst(17, iw, 1) +
            agedst(18, iw, 1) + agedst(19, iw, 1) + agedst(20, iw, 1) + agedst(21, iw, 1)) * 1000000.0
            WomenTerm = (agedst(4, iw, 2) + agedst(5, iw, 2) + agedst(6, iw, 2) + agedst(7, iw, 2) +
            agedst(8, iw, 2) + agedst(9, iw, 2) + agedst(10, iw, 2) + agedst(11, iw, 2) + agedst(12, iw, 2) +
            agedst(13, iw, 2) + agedst(14, iw, 2) + agedst(15, iw, 2) + agedst(16, iw, 2) + agedst(17, iw, 2) +
            agedst(18, iw, 2) + agedst(19, iw, 2) + agedst(20, iw, 2) + agedst(21, iw, 2)) * 1000000.0
            ChildrenTerm = ((agedst(0, iw, 1) + agedst(0, iw, 2) + agedst(1, iw, 1) + agedst(1, iw, 2) +
       agedst(2, iw, 1) + agedst(2, iw, 2) + agedst(3, iw, 1) + agedst(3, iw, 2))) * 1000000.0
            poptotalterm = AdultMaleTerm + WomenTerm + ChildrenTerm

            ' Each count is the rate per 100,000 applied to its population base, plus the additive
            ' term from svdthsadd. Women and children share index 4 of svdthsadd.
            SVDTHSOTHERINTERTOT(iw) = AMAX(SVDTHSOTHERINTERPERSON(iw) / 100000 * AdultMaleTerm + svdthsadd(iw, 5), 0)
            SVDTHSPOLICSTOT(iw) = AMAX(SVDTHSPOLICS(iw) / 100000 * poptotalterm + svdthsadd(iw, 3), 0)
            SVDTHSCHILTOT(iw) = AMAX(SVDTHSCHIL(iw) / 100000 * ChildrenTerm + svdthsadd(iw, 4), 0)
            SVDTHSWOMENTOT(iw) = AMAX(SVDTHSWOMEN(iw) / 100000 * WomenTerm + svdthsadd(iw, 4), 0)
            SVDTHSSELFHARMTOT(iw) = AMAX(SVDTHSSELFHARM(iw) / 100000 * poptotalterm + svdthsadd(iw, 1), 0)
            SVDTHSCONFLICTTOT(iw) = AMAX(SVDTHSCONFLICT(iw) / 100000 * poptotalterm + svdthsadd(iw, 2), 0)
            SVDTHSSOCIETALVIOLENCETOT(iw) = AMAX(SVDTHSOTHERINTERTOT(iw) + SVDTHSPOLICSTOT(iw) +
           SVDTHSCHILTOT(iw) + SVDTHSWOMENTOT(iw) + SVDTHSSELFHARMTOT(iw) + SVDTHSCONFLICTTOT(iw) + svdthsadd(iw, 6), 0)
            ' Rates are recomputed from the totals, so the additive counts feed back into the
            ' per-100,000 rates.
            SVDTHSCONFLICT(iw) = AMAX(SVDTHSCONFLICTTOT(iw) / poptotalterm * 100000, 0)
            SVDTHSOTHERINTERPERSON(iw) = AMAX(SVDTHSOTHERINTERTOT(iw) / AdultMaleTerm * 100000, 0)
            SVDTHSPOLICS(iw) = AMAX(SVDTHSPOLICSTOT(iw) / poptotalterm * 100000, 0)
            SVDTHSCHIL(iw) = AMAX(SVDTHSCHILTOT(iw) / ChildrenTerm * 100000, 0)
            SVDTHSWOMEN(iw) = AMAX(SVDTHSWOMENTOT(iw) / WomenTerm * 100000, 0)
            SVDTHSSELFHARM(iw) = AMAX(SVDTHSSELFHARMTOT(iw) / poptotalterm * 100000, 0)
            SOCIETALVIOLENCEDEATHS(iw) = AMAX(SVDTHSSOCIETALVIOLENCETOT(iw) / poptotalterm * 100000, 0)
            ' The index is a weighted sum of the totals: women and children both use weight
            ' svindexm(iw, 4), and that weight appears once in the divisor. The result is divided
            ' by POP and then by MaxHomicides.
            HOMICIDEINDEX(iw) = ((SVDTHSCONFLICTTOT(iw) * svindexm(iw, 2) + SVDTHSOTHERINTERTOT(iw) * svindexm(iw, 5) + SVDTHSWOMENTOT(iw) * svindexm(iw, 4) +
            SVDTHSCHILTOT(iw) * svindexm(iw, 4) + SVDTHSPOLICSTOT(iw) * svindexm(iw, 3)) / (svindexm(iw, 5) + svindexm(iw, 2) + svindexm(iw, 3) + svindexm(iw, 4))) / POP(iw)

            HOMICIDEINDEX(iw) = HOMICIDEINDEX(iw) / MaxHomicides

        Next iw

        For shm = 1 To NR

            ' GDP per capita is capped at 40 before the lookup, and the percent target becomes a
            ' share of POP.
            XYTABL("GDP/Capita (PPP) Versus Internet Percent Use Target", Amin(40, GDPPCP(shm)), useTargetShare, context)
            useTargetShare = useTargetShare / 100
            userTarget = useTargetShare * POP(shm)
            ' Growth scales the initial rate by the remaining gap over the initial gap, floored at
            ' 0.01, cubed. For example, target 100, initial 20, current 60 and initial rate 10
            ' give 10 times 0.5 cubed, which is 1.25%. Growth is capped at 200%.
            NUMNWPGR(shm) = inumnwpgr(shm) * numnwpgrm(shm) * (AMAX(0.01, (userTarget - snumnwp(shm)) / (userTarget - INUMNWP(shm)))) ^ 3
            NUMNWPGR(shm) = Amin(NUMNWPGR(shm), 200)

            ' If ten years at this rate would pass the target, the rate is reset to the one that
            ' reaches the target in exactly ten years. The rate is then floored at 0.1%.
            If (snumnwp(shm) * (1 + NUMNWPGR(shm) / 100) ^ 10 > userTarget) Then NUMNWPGR(shm) = ((userTarget / snumnwp(shm)) ^ 0.1 - 1) * 100
            NUMNWPGR(shm) = AMAX(NUMNWPGR(shm), 0.1)

            NUMNWP(shm) = snumnwp(shm) * (1 + NUMNWPGR(shm) / 100)
            flooredTarget = AMAX(0, useTargetShare * POP(shm))
            convergedUsers = ConvergeOverTime(NUMNWP(shm), flooredTarget, mfpconv(shm))
            ' Users are limited to 1.5 times the grown value and to the result of ConvergeOverTime
            ' toward the target.
            NUMNWP(shm) = Amin(NUMNWP(shm) * 1.5, convergedUsers)

            ' numnwpmin keeps the highest user count so far, so NUMNWP never drops below an
            ' earlier year's value.
            numnwpmin(shm) = AMAX(numnwpmin(shm), NUMNWP(shm))
            NUMNWP(shm) = AMAX(numnwpmin(shm), NUMNWP(shm))
            snumnwp(shm) = NUMNWP(shm)
        Next shm
        IfsDomPolAllSteps(context)

    End Sub

End Module
