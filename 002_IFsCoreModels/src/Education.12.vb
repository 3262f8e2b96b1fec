' Runs one region's yearly step for secondary and tertiary education, after budget effects on
' intake and survival are known: enrollment, graduates, attainment and school life expectancy.
' AfterSecBudgetImpact does lower and upper secondary for each gender, then calls
' AfterTerBudgetImpact, either directly or after CalcBudgetImpact has scaled tertiary intake and
' graduation rates. AfterTerBudgetImpact finishes tertiary, the science and engineering share and
' the totals. Smoothed impacts, prior-year values and cohort attainment shares are kept in shared
' arrays from one call to the next, so each step builds on the last year's values.
Option Strict Off
Option Explicit On
Imports System
Imports IFs.Data

Partial Public Module Education

  ''' <summary>
  ''' Returns the ratio of government money allotted to a level to what that level's enrolled
  ''' students cost, so a value above 1 means funds exceed cost. Example: EDEXPERPRI 20, GDPPC 5 and
  ''' 10+10 students give a cost of 20*5*1/100*20 = 20; GDS 100, GDSED 0.3 and spendcostRI 1 give
  ''' 30, so the result is 1.5. The level is matched case-insensitively, and an unknown level yields
  ''' 1/1 = 1.
  ''' </summary>
  Private Function CalcBudgetImpact(level As String, R As Int32, spendcostRI As Single) As Single
    Dim NoBudgetImpactYears As Int32 = 1
    Dim actualspend As Single = 0, actualgdscost As Single = 0
    Select Case level.ToUpper
      Case "PRIMARY"
        actualspend = DeclareVars.EDEXPERPRI(R) * DeclareVars.GDPPC(R) * NoBudgetImpactYears / 100 * (DeclareVars.EDPRITOT(R, 1) + DeclareVars.EDPRITOT(R, 2))
        ' The 1e-7 floor on the cost index, like the one on actualspend below, keeps a zero input
        ' from dividing by zero.
        actualgdscost = DeclareVars.GDS(R, 3) * DeclareVars.GDSED(R, 1) / AMAX(0.0000001, spendcostRI)
      Case "SECLOWR"
        actualspend = DeclareVars.EDEXPERSECLOWR(R) * DeclareVars.GDPPC(R) * NoBudgetImpactYears / 100 * (DeclareVars.EDSECLOWRTOT(R, 1) + DeclareVars.EDSECLOWRTOT(R, 2))
        actualgdscost = DeclareVars.GDS(R, 3) * DeclareVars.GDSED(R, 2) / AMAX(0.0000001, spendcostRI)
      Case "SECUPPR"
        actualspend = DeclareVars.EDEXPERSECUPPR(R) * DeclareVars.GDPPC(R) * NoBudgetImpactYears / 100 * (DeclareVars.EDSECUPPRTOT(R, 1) + DeclareVars.EDSECUPPRTOT(R, 2))
        actualgdscost = DeclareVars.GDS(R, 3) * DeclareVars.GDSED(R, 3) / AMAX(0.0000001, spendcostRI)
      Case "TERTIARY"
        actualspend = DeclareVars.EDEXPERTER(R) * DeclareVars.GDPPC(R) * NoBudgetImpactYears / 100 * (DeclareVars.EDTERTOT(R, 1) + DeclareVars.EDTERTOT(R, 2))
        actualgdscost = DeclareVars.GDS(R, 3) * DeclareVars.GDSED(R, 4) / AMAX(0.0000001, spendcostRI)
      Case Else
        actualspend = 1
        actualgdscost = 1
    End Select
    Return actualgdscost / AMAX(0.0000001, actualspend)
  End Function

  ''' <summary>
  ''' Sets net secondary enrollment for one gender from gross enrollment. sEdSecEnrNet and
  ''' EdSecEnrNetShift are ByRef state that carries over to the next year.
  ''' </summary>
  Private Sub CalcSecondaryNet(R As Int32, gndr As Int32, ByRef CalEDSECENRN As Single, ByRef sEdSecEnrNet As Single, ByRef EdSecEnrNetShift As Single, sEdSecSurMax As Single,
                               EdSecSurCur As Single, sEdSecSurCur As Single, context As IForecastContext)
    Dim EdSecEnrNetShift_xtadj As Single
    ' -9999 marks a region that has left the table path, so once gross enrollment reaches 95 the
    ' lookup is never used again, even if gross later falls.
    If DeclareVars.EDSECENRG(R, gndr) < 95 And EdSecEnrNetShift <> -9999 Then
      ' Historic runs use the 1970 gross-to-net tables and forecasts the 2000 ones, each split by
      ' gender.
      If context.HistoricMode Then
        If gndr = 1 Then
          Call XYTABL("Secondary Gross Enrollment Versus Secondary Net Enrollment Male (1970)",
                      DeclareVars.EDSECENRG(R, gndr), CalEDSECENRN, context)
        Else
          Call XYTABL("Secondary Gross Enrollment Versus Secondary Net Enrollment Female (1970)",
                      DeclareVars.EDSECENRG(R, gndr), CalEDSECENRN, context)
        End If
      Else
        If gndr = 1 Then
          Call XYTABL("Secondary Gross Enrollment Versus Secondary Net Enrollment Male (2000)",
                      DeclareVars.EDSECENRG(R, gndr), CalEDSECENRN, context)
        Else
          Call XYTABL("Secondary Gross Enrollment Versus Secondary Net Enrollment Female (2000)",
                      DeclareVars.EDSECENRG(R, gndr), CalEDSECENRN, context)
        End If
      End If
      EdSecEnrNetShift_xtadj = ConvergeOverTime1(EdSecEnrNetShift, 0, 25)
      ' The table value plus the converging shift is capped at 100 and at gross enrollment, since
      ' net cannot exceed gross, and floored just above zero.
      DeclareVars.EDSECENRN(R, gndr) = AMAX(0.0000001, Amin(DeclareVars.EDSECENRG(R, gndr), Amin(100.0!, CalEDSECENRN + EdSecEnrNetShift_xtadj)))
    Else
      EdSecEnrNetShift = -9999
      Dim ragtca As Single = 0.05!
      ' Closes 5% of the gap to 100 each year, capped by gross. Example: last year's 80 becomes 80
      ' + 20*0.05 = 81.
      DeclareVars.EDSECENRN(R, gndr) = AMAX(0.0000001, Amin(DeclareVars.EDSECENRG(R, gndr), Amin(100.0!, sEdSecEnrNet + (100.0! - sEdSecEnrNet) * ragtca)))
    End If
    ' Saved as last year's value for the next call's gap-closing branch.
    sEdSecEnrNet = DeclareVars.EDSECENRN(R, gndr)
  End Sub

  ''' <summary>
  ''' Completes secondary for region R, then routes into tertiary with or without the tertiary
  ''' budget adjustment. It must run after the intake and survival values fEdIntk and fEdSurv are
  ''' set.
  ''' </summary>
  Private Sub AfterSecBudgetImpact(R As Int32, context As IForecastContext)
    Dim fagrd As Single = 0, agpct As Single = 0

    ' Slot 3 holds the both-gender sums, rebuilt below by adding each gender.
    DeclareVars.EDSECTOT(R, 3) = 0.0!
    DeclareVars.EDSECLOWRTOT(R, 3) = 0.0!
    DeclareVars.EDSECLOWRGRADS(R, 3) = 0.0!
    DeclareVars.EDSECUPPRTOT(R, 3) = 0.0!
    DeclareVars.EDSECUPPRGRADS(R, 3) = 0.0!

    For gender As Int32 = 1 To NGender - 1
      ' Impact indices are smoothed 80/20. Lower secondary blends toward the final-to-initial
      ' ratio itself, while upper secondary blends toward the prior index times that ratio.
      sIntakeImpact(R, gender, 2) = 0.8 * sIntakeImpact(R, gender, 2) + 0.2 * fEdIntk(R, gender, 2) / iEdIntk(R, gender, 2)
      sSurvImpact(R, gender, 2) = 0.8 * sSurvImpact(R, gender, 2) + 0.2 * fEdSurv(R, gender, 2) / iEdSurv(R, gender, 2)
      sIntakeImpact(R, gender, 3) = 0.8 * sIntakeImpact(R, gender, 3) + 0.2 * sIntakeImpact(R, gender, 3) * fEdIntk(R, gender, 3) / iEdIntk(R, gender, 3)
      sSurvImpact(R, gender, 3) = 0.8 * sSurvImpact(R, gender, 3) + 0.2 * sSurvImpact(R, gender, 3) * fEdSurv(R, gender, 3) / iEdSurv(R, gender, 3)

      ' Entrants to lower secondary are the final primary grade (cohort index edprilen) times the
      ' transition rate in percent.
      fagrd = SaveStudentCohorts(R, CInt(DeclareVars.edprilen(R)), gender, 1) * DeclareVars.EDSECLOWRTRAN(R, gender) / 100.0!
      ' Yearly dropout fraction is chosen so that compounding over the cycle links the first-grade
      ' cohort to the graduation rate. Example: 60/80 = 0.75 over 3 years gives 1 - 0.75^(1/3) ≈
      ' 0.091. It is floored at 0.
      agpct = AMAX(0, 1 - (DeclareVars.EDSECLOWRGRATE(R, gender) / SaveSecLowUpStudentCohorts(R, 1, gender, 1)) ^ (1 / DeclareVars.edseclowrlen(R)))
      Call GradeWiseEnrollmentCalc(R, gender, secStart(R), DeclareVars.edseclowrlen(R), fagrd, 0.0!, seclowrstudents, SaveSecLowUpStudentCohorts, 1, DeclareVars.EDSECLOWRTOT(R, gender), agpct, False, "SecLowr")

      ' EDSECLOWRTOT here is the cohort-based total left by GradeWiseEnrollmentCalc. The rate is
      ' capped at 150%.
      Dim enrgcal_lwr As Single = Amin(150.0!, DeclareVars.EDSECLOWRTOT(R, gender) / AMAX(0.0000001, seclowrpop(R, gender)) * 100.0!)
      DeclareVars.EDSECLOWRENRG(R, gender) = enrgcal_lwr + edseclowrenrgshiftCur(R, gender)
      ' The total is recomputed from the shifted rate so that rate and headcount agree. Example:
      ' 45 of 50 gives 90; a shift of 2 gives 92, so the total becomes 46.
      DeclareVars.EDSECLOWRTOT(R, gender) = seclowrpop(R, gender) * DeclareVars.EDSECLOWRENRG(R, gender) / 100.0!

      ' Graduates are the single-year population at the age that finishes lower secondary, times
      ' the graduation rate.
      DeclareVars.EDSECLOWRGRADS(R, gender) = Population.fagedst(CInt(secStart(R) + DeclareVars.edseclowrlen(R)), R, gender) * (DeclareVars.EDSECLOWRGRATE(R, gender) / 100.0!)
      DeclareVars.EDSECLOWRTOT(R, 3) = DeclareVars.EDSECLOWRTOT(R, 3) + DeclareVars.EDSECLOWRTOT(R, gender)
      DeclareVars.EDSECLOWRGRADS(R, 3) = DeclareVars.EDSECLOWRGRADS(R, 3) + DeclareVars.EDSECLOWRGRADS(R, gender)
      ' Population-weighted mean of primary and lower secondary gross rates. Example: 80 on 50 and
      ' 100 on 100 give 14000/150 ≈ 93.3.
      DeclareVars.EDBASENRG(R, gender) = (DeclareVars.EDSECLOWRENRG(R, gender) * seclowrpop(R, gender) + DeclareVars.EDPRIENRG(R, gender) * pripop(R, gender)) / (seclowrpop(R, gender) + pripop(R, gender))

      ' Upper secondary entrants come from the last lower secondary grade and use cohort slot 2 of
      ' SaveSecLowUpStudentCohorts.
      fagrd = SaveSecLowUpStudentCohorts(R, CInt(DeclareVars.edseclowrlen(R)), gender, 1) * DeclareVars.EDSECUPPRTRAN(R, gender) / 100.0!
      agpct = AMAX(0, 1 - (DeclareVars.EDSECUPPRGRATE(R, gender) / SaveSecLowUpStudentCohorts(R, 1, gender, 2)) ^ (1 / DeclareVars.edsecupprlen(R)))
      Call GradeWiseEnrollmentCalc(R, gender, secStart(R) + DeclareVars.edseclowrlen(R), DeclareVars.edsecupprlen(R), fagrd, 0.0!, secupprstudents, SaveSecLowUpStudentCohorts, 2, DeclareVars.EDSECUPPRTOT(R, gender), agpct, False, "SecUppr")

      Dim enrgcal_uppr As Single = Amin(150.0!, DeclareVars.EDSECUPPRTOT(R, gender) / AMAX(0.001, secupprpop(R, gender)) * 100.0!)
      DeclareVars.EDSECUPPRENRG(R, gender) = enrgcal_uppr + edsecUpprenrgshiftCur(R, gender)
      DeclareVars.EDSECUPPRTOT(R, gender) = secupprpop(R, gender) * DeclareVars.EDSECUPPRENRG(R, gender) / 100.0!
      ' The graduation rate stays at least 1. It is capped one point below smoothed upper gross
      ' enrollment times a multiplier that is at least 1, where the NGender slot overrides the
      ' gender slot whenever it is not 1. Below that cap it is raised, if needed, to one point
      ' above last year's tertiary graduation rate.
      DeclareVars.EDSECUPPRGRATE(R, gender) = AMAX(1.0!, Amin(sEdSecUpprEnrG(R, gender) * AMAX(1.0!, If(DeclareVars.edsecupprgram(R, NGender) <> 1.0!, DeclareVars.edsecupprgram(R, NGender), DeclareVars.edsecupprgram(R, gender))) - 1.0!,
                                                              AMAX(sEDTERGRATE(R, gender) + 1.0!, DeclareVars.EDSECUPPRGRATE(R, gender))))
      DeclareVars.EDSECUPPRGRADS(R, gender) = Population.fagedst(CInt(secStart(R) + DeclareVars.edseclowrlen(R) + DeclareVars.edsecupprlen(R)), R, gender) * (DeclareVars.EDSECUPPRGRATE(R, gender) / 100.0!)

      ' Five-year cohorts younger than the first completing cohort usec hold no upper secondary
      ' attainment.
      For ys As Int32 = 4 To CInt(usec(R)) - 1
        EdUpprSecPopPer(ys, R, gender) = 0.0!
      Next ys

      ' Ages each cohort one year by moving it a fifth of the way toward the next younger cohort,
      ' for example 40 next to 60 becomes 40 + 12 - 8 = 44. Running from oldest to youngest reads
      ' each younger cohort before it is updated.
      For ys As Int32 = NCohorts To CInt(usec(R)) + 2 Step -1
        EdUpprSecPopPer(ys, R, gender) = EdUpprSecPopPer(ys, R, gender) + EdUpprSecPopPer(ys - 1, R, gender) / 5.0! - EdUpprSecPopPer(ys, R, gender) / 5.0!
      Next ys

      ' Fraction of cohort usec old enough to have finished upper secondary. Example: usec 4
      ' (upper age 19) with a finish age of 18 gives (20 - 1 - 18)/5 = 0.2.
      Dim EnPopApSe As Single = (usec(R) * 5.0! - 1.0! - (DeclareVars.edpristart(R) + DeclareVars.edprilen(R) + DeclareVars.edseclowrlen(R) + DeclareVars.edsecupprlen(R))) / 5.0!
      Dim sEdSecUpprEnrNewPct As Single = AMAX(1.0!, Amin(100.0!, DeclareVars.EDSECUPPRGRATE(R, gender)))
      ' Completion percent for new finishers: the graduation rate times a factor converging to 1
      ' over 15, held within 1 to 100.
      sEdSecUpprEnrNewPct = AMAX(1.0!, Amin(100.0!, sEdSecUpprEnrNewPct * ConvergeOverTime(SEPPRI(R, gender), 1.0!, 15)))
      ' The first fully completed cohort takes a fifth of the new finishers' percent and keeps
      ' four fifths of its old value.
      EdUpprSecPopPer(CInt(usec(R) + 1.0!), R, gender) = AMAX(0.001, Amin(100.0!, (EdUpprSecPopPer(CInt(usec(R) + 1.0!), R, gender) * 4.0! + sEdSecUpprEnrNewPct) / 5.0!))
      If EnPopApSe = 0.0! Then
        EdUpprSecPopPer(CInt(usec(R)), R, gender) = 0.0!
      Else
        EdUpprSecPopPer(CInt(usec(R)), R, gender) = Amin(100.0!, AMAX(0.001, EnPopApSe * sEdSecUpprEnrNewPct))
      End If

      DeclareVars.EDSECPER(R, gender) = 0.0!

      ' Sums the people with completed upper secondary over all cohorts from usec to the oldest.
      For ys As Int32 = NCohorts To CInt(usec(R)) Step -1
        DeclareVars.EDSECPER(R, gender) = DeclareVars.EDSECPER(R, gender) + EdUpprSecPopPer(ys, R, gender) * Population.agedst(ys, R, gender)
      Next ys

      ' Share of adults, plus a shift converging to 0 over 30. The 0.05 floor is later raised to 1
      ' by the clamp below.
      DeclareVars.EDSECPER(R, gender) = AMAX(0.05, (DeclareVars.EDSECPER(R, gender) / AMAX(0.0000001, AdultPop(R, gender)) + ConvergeOverTime(ESPShft(R, gender), 0.0!, 30)))
      ' When completion starts before cohort 5, cohort 4 also falls in the 15 to 24 band.
      If usec(R) < 5.0! Then
        DeclareVars.EDSECPER15TO24(R, gender) = EdUpprSecPopPer(4, R, gender) * Population.agedst(4, R, gender) + EdUpprSecPopPer(5, R, gender) * Population.agedst(5, R, gender)
      Else
        DeclareVars.EDSECPER15TO24(R, gender) = EdUpprSecPopPer(5, R, gender) * Population.agedst(5, R, gender)
      End If
      DeclareVars.EDSECPER15TO24(R, gender) = DeclareVars.EDSECPER15TO24(R, gender) / AMAX(0.0000001, AdultPop15to24(R, gender)) + ConvergeOverTime(ESPShft15to24(R, gender), 0.0!, 700)

      DeclareVars.EDSECPER20TO24(R, gender) = EdUpprSecPopPer(5, R, gender) * Population.agedst(5, R, gender)
      DeclareVars.EDSECPER20TO24(R, gender) = DeclareVars.EDSECPER20TO24(R, gender) / AMAX(0.0000001, AdultPop20to24(R, gender)) + ConvergeOverTime(ESPShft20to24(R, gender), 0.0!, 700)
      DeclareVars.EDSECPER(R, gender) = AMAX(1.0!, Amin(100.0!, DeclareVars.EDSECPER(R, gender)))
      DeclareVars.EDSECPER15TO24(R, gender) = AMAX(1.0!, Amin(100.0!, DeclareVars.EDSECPER15TO24(R, gender)))
      DeclareVars.EDSECPER20TO24(R, gender) = AMAX(1.0!, Amin(100.0!, DeclareVars.EDSECPER20TO24(R, gender)))

      ' Combined secondary gross enrollment for the net calculation, capped at 150%.
      DeclareVars.EDSECTOT(R, gender) = DeclareVars.EDSECLOWRTOT(R, gender) + DeclareVars.EDSECUPPRTOT(R, gender)
      secpop = seclowrpop(R, gender) + secupprpop(R, gender)
      CalEdSecEnrG = Amin(150.0!, DeclareVars.EDSECTOT(R, gender) / AMAX(0.0000001, secpop) * 100.0!)
      DeclareVars.EDSECENRG(R, gender) = CalEdSecEnrG
      DeclareVars.EDSECTOT(R, 3) = DeclareVars.EDSECTOT(R, 3) + DeclareVars.EDSECTOT(R, gender)
      ' Passes the region's stored net value and shift so CalcSecondaryNet can update them for
      ' next year.
      CalcSecondaryNet(R, gender, CalEDSECENRN, sEdSecEnrN(R, gender), EdSecEnrNShift(R, gender), 100.0!, 100.0!, 100.0!, context)
    Next gender

    Call SecondaryTotals(R, AdultPop(R, 1), AdultPop(R, 2), seclowrstudents(CInt(DeclareVars.edseclowrlen(R)), R, 1),
                         seclowrstudents(CInt(DeclareVars.edseclowrlen(R)), R, 2), AdultPop15to24(R, 1), AdultPop15to24(R, 2), AdultPop20to24(R, 1), AdultPop20to24(R, 2))

    ' With the budget switch at 0, tertiary rates are used as they stand.
    If DeclareVars.edbudgon(R) = 0.0! Then
      Call AfterTerBudgetImpact(R, context)
    Else
      ' The tertiary funding ratio is also stored in EXTRASTDRATIO slot 4.
      BudgetImpactParam = CalcBudgetImpact("Tertiary", R, spendcostRI(R))
      DeclareVars.EXTRASTDRATIO(R, 4) = BudgetImpactParam
      For gender As Int32 = 1 To NGender - 1
        intakefactor(gender) = FlowFactor(BudgetImpactParam, DeclareVars.EDTERINT(R, gender), 100.0!, DeclareVars.EDTERINT(R, gender), 5.0!, "Intk")
        Dim cInEnTou As Single = 100.0! * (BudgetImpactParam - 1.0!) * intakefactor(gender)
        If sCostPerDelta(R, 4) > 1.0! Then cInEnTou = AMAX(0.0!, cInEnTou)
        ' Under any intake or spending multiplier other than 1, intake is bounded only to 1 to
        ' 120. Otherwise it may move only MxIntUp or MxIntDown from last year's pre-quality value.
        If DeclareVars.edterintm(R, NGender) <> 1.0! Or DeclareVars.edterintm(R, gender) <> 1.0! Or DeclareVars.gdsm(R, 3) <> 1.0! Then
          ' Intake grows by the funding excess scaled by the remaining room below 100, and the
          ' ratio is floored at 0.95. Example: intake 40 at ratio 1.2 gives 40*(1 + 0.2*0.6) =
          ' 44.8. A ratio of 0.8 counts as 0.95 and gives 38.8.
          fEdIntk(R, gender, 4) = Amin(120.0, AMAX(1.0, DeclareVars.EDTERINT(R, gender) * (1.0 + (AMAX(BudgetImpactParam, 0.95) - 1.0) * ((100.0! - DeclareVars.EDTERINT(R, gender)) / 100.0!))))
        Else
          fEdIntk(R, gender, 4) = Amin(sEdTerInt_pre_qtql(R, gender) + MxIntUp, AMAX(sEdTerInt_pre_qtql(R, gender) - MxIntDown,
                                                                                     DeclareVars.EDTERINT(R, gender) * (1.0 + (AMAX(BudgetImpactParam, 0.95) - 1.0) * ((100.0! - DeclareVars.EDTERINT(R, gender)) / 100.0!))))
        End If
        ' The pre-quality value is stored so next year's movement bounds use it.
        sEdTerInt_pre_qtql(R, gender) = fEdIntk(R, gender, 4)
        Dim sIntQtmh As Double = 1.0! + 0.4 * (fEdIntk(R, gender, 4) / DeclareVars.EDTERINT(R, gender) - 1.0!)
        ' The quality multiplier for slot 4 is applied after the budget step, and intake is then
        ' held to at least 0.5.
        DeclareVars.EDTERINT(R, gender) = AMAX(0.2, Amin(120.0!, fEdIntk(R, gender, 4) * DeclareVars.edqtqltrm(R, 4)))
        DeclareVars.EDTERINT(R, gender) = AMAX(0.5, DeclareVars.EDTERINT(R, gender))

        Dim survfactor As Single = FlowFactor(BudgetImpactParam, DeclareVars.EDTERGRATE(R, gender), 100.0!, DeclareVars.EDTERINT(R, gender),
                                              5.0!, "Sur")
        Dim dSerGInEnt As Single = 100.0! * (BudgetImpactParam - 1.0!) * survfactor
        If sCostPerDelta(R, 4) > 1.0! Then dSerGInEnt = AMAX(0.0!, dSerGInEnt)
        ' Graduation follows the same pattern as intake: bounded to 1 to 100 under multipliers,
        ' otherwise held within MxSurUp or MxSurDown of last year's rate.
        If DeclareVars.edtergradm(R, NGender) <> 1.0! Or DeclareVars.edtergradm(R, gender) <> 1.0! Or DeclareVars.gdsm(R, 3) <> 1.0! Then
          fEdSurv(R, gender, 4) = Amin(100.0, AMAX(1.0, DeclareVars.EDTERGRATE(R, gender) * (1.0 + (AMAX(BudgetImpactParam, 0.95) - 1.0) * ((100.0! - Amin(DeclareVars.EDTERGRATE(R, gender), 100.0!)) / 100.0!))))
        Else
          fEdSurv(R, gender, 4) = Amin(sEDTERGRATE(R, gender) + MxSurUp, AMAX(sEDTERGRATE(R, gender) - MxSurDown,
                                                                              DeclareVars.EDTERGRATE(R, gender) * (1.0 + (AMAX(BudgetImpactParam, 0.95) - 1.0) * ((100.0! - Amin(DeclareVars.EDTERGRATE(R, gender), 100.0!)) / 100.0!))))
        End If
        ' Graduation stays at least one point below intake, no higher than 85 and no lower than
        ' 0.05.
        DeclareVars.EDTERGRATE(R, gender) = AMAX(0.05, Amin(DeclareVars.EDTERINT(R, gender) - 1.0!, Amin(85.0!, fEdSurv(R, gender, 4) * DeclareVars.edqtqltrm(R, 4))))
        If DeclareVars.edterpushon(R) = 0.0! Then
          ' Without the push switch, graduation cannot exceed edterenrategI.
          DeclareVars.EDTERGRATE(R, gender) = Amin(edterenrategI(R, gender), DeclareVars.EDTERGRATE(R, gender))
        End If
      Next gender
      Call AfterTerBudgetImpact(R, context)
    End If
  End Sub

  ''' <summary>
  ''' Sets the science and engineering share of tertiary graduates from the GDP per capita table,
  ''' with the table input capped at 50.
  ''' </summary>
  Private Sub CalEdTerSciEn(R As Int32, ShiftVal As Single, context As IForecastContext)
    Dim sciEnShare As Single = 0
    Call XYTABL("GDP/Capita (PPP) Versus Tertiary SciEngg Graduation Share (MostRecent)",
                Amin(50.0!, DeclareVars.GDPPCP(R)), sciEnShare, context)
    sciEnShare = AMAX(1.0!, Amin(70.0!, sciEnShare))
    ' A negative shift fades over 30 years and a positive one over 100, so a positive shift lasts
    ' longer.
    If ShiftVal < 0 Then
      DeclareVars.EDTERGRSCIEN(R) = AMAX(0.1, sciEnShare + ConvergeOverTime1(ShiftVal, 0.0!, 30))
    Else
      DeclareVars.EDTERGRSCIEN(R) = AMAX(0.1, sciEnShare + ConvergeOverTime1(ShiftVal, 0.0!, 100))
    End If
    ' The additive scenario share is applied last, and the result is held within 0.1 to 70.
    DeclareVars.EDTERGRSCIEN(R) = AMAX(0.1, Amin(70.0!, DeclareVars.EDTERGRSCIEN(R) + DeclareVars.edterscienshradd(R)))
  End Sub

  ''' <summary>
  ''' Finishes tertiary for region R from the intake and graduation rates set by the caller. It also
  ''' rebuilds tertiary attainment, the science and engineering share, tertiary totals and school
  ''' life expectancy.
  ''' </summary>
  Private Sub AfterTerBudgetImpact(R As Int32, context As IForecastContext)
    DeclareVars.EDTERTOT(R, 3) = 0.0!
    DeclareVars.EDTERGRADS(R, 3) = 0.0!
    For gender As Int32 = 1 To NGender - 1
      ' Same smoothing form as upper secondary, using slot 4 for tertiary.
      sIntakeImpact(R, gender, 4) = 0.8 * sIntakeImpact(R, gender, 4) + 0.2 * sIntakeImpact(R, gender, 4) * fEdIntk(R, gender, 4) / iEdIntk(R, gender, 4)
      sSurvImpact(R, gender, 4) = 0.8 * sSurvImpact(R, gender, 4) + 0.2 * sSurvImpact(R, gender, 4) * fEdSurv(R, gender, 4) / iEdSurv(R, gender, 4)
      ' Yearly dropout rate that turns intake into the graduation rate over terlen years. Example:
      ' 30/60 over 4 years gives 1 - 0.5^0.25 ≈ 0.159.
      Dropoutrate = AMAX(0, 1 - (DeclareVars.EDTERGRATE(R, gender) / DeclareVars.EDTERINT(R, gender)) ^ (1 / terlen(R)))
      Call GradeWiseEnrollmentCalc(R, gender, terstart(R), terlen(R), DeclareVars.EDTERINT(R, gender), 0.0!, terstudents, SaveStudentCohorts, 4, DeclareVars.EDTERTOT(R, gender), Dropoutrate, False, "Ter")
      DeclareVars.EDTERGRADS(R, gender) = Population.fagedst(CInt(terstart(R) + terlen(R)), R, gender) * (DeclareVars.EDTERGRATE(R, gender) / 100.0!)
      ' Cohort-based gross rate capped at 120, plus a shift converging to 0 over a per-gender
      ' span. The total is then recomputed from the shifted rate.
      CalEdTerEnrG = Amin(120.0!, DeclareVars.EDTERTOT(R, gender) / AMAX(0.0000001, terpop(R, gender)) * 100.0!)
      DeclareVars.EDTERENRG(R, gender) = CalEdTerEnrG + ConvergeOverTime1(edterenrgshift(R, gender), 0.0!, CInt(edterenrgshiftCTime(R, gender)))
      DeclareVars.EDTERTOT(R, gender) = DeclareVars.EDTERENRG(R, gender) * terpop(R, gender) / 100.0!
      DeclareVars.EDTERTOT(R, 3) = DeclareVars.EDTERTOT(R, 3) + DeclareVars.EDTERTOT(R, gender)
      DeclareVars.EDTERGRADS(R, 3) = DeclareVars.EDTERGRADS(R, 3) + DeclareVars.EDTERGRADS(R, gender)

      ' Ages tertiary attainment shares a fifth per year, from oldest to youngest, in the same way
      ' as upper secondary.
      For ys As Int32 = NCohorts To CInt(terendcohort(R)) + 2 Step -1
        EdTerPopPer(ys, R, gender) = EdTerPopPer(ys, R, gender) + EdTerPopPer(ys - 1, R, gender) / 5.0! - EdTerPopPer(ys, R, gender) / 5.0!
      Next ys

      ' Like the secondary fraction, but the finish age adds 5 years of tertiary study after upper
      ' secondary.
      Dim EnPopApSe As Single = (terendcohort(R) * 5.0! - 1.0! - (CInt(DeclareVars.edpristart(R)) + CInt(DeclareVars.edprilen(R)) +
                                                                  CInt(DeclareVars.edseclowrlen(R)) + CInt(DeclareVars.edsecupprlen(R)) + 5)) / 5.0!
      Dim sEdSecUpprEnrNewPct As Single = AMAX(1.0!, Amin(100.0!, DeclareVars.EDTERGRATE(R, gender)))
      sEdSecUpprEnrNewPct = AMAX(1.0!, Amin(100.0!, sEdSecUpprEnrNewPct * ConvergeOverTime(TEPPRI(R, gender), 1.0!, 15)))
      EdTerPopPer(CInt(terendcohort(R)) + 1, R, gender) = AMAX(0.001, Amin(100.0!, (EdTerPopPer(CInt(terendcohort(R)) + 1, R, gender) * 4.0! + sEdSecUpprEnrNewPct) / 5.0!))
      If EnPopApSe = 0.0! Then
        EdTerPopPer(CInt(terendcohort(R)), R, gender) = 0.0!
      Else
        EdTerPopPer(CInt(terendcohort(R)), R, gender) = Amin(100.0!, AMAX(0.001, EnPopApSe * sEdSecUpprEnrNewPct))
      End If
      For ys As Int32 = 4 To CInt(terendcohort(R)) - 1
        EdTerPopPer(ys, R, gender) = 0.0!
      Next ys

      DeclareVars.EDTERPER(R, gender) = 0.0!
      ' Attainment over cohorts from terendcohort upward, as a share of adults, with a shift
      ' converging to 0 over 70 and clamped to 1 to 100.
      For ys As Int32 = NCohorts To CInt(terendcohort(R)) Step -1
        DeclareVars.EDTERPER(R, gender) = DeclareVars.EDTERPER(R, gender) + EdTerPopPer(ys, R, gender) * Population.agedst(ys, R, gender)
      Next ys
      DeclareVars.EDTERPER(R, gender) = DeclareVars.EDTERPER(R, gender) / AMAX(0.0001, AdultPop(R, gender)) + ConvergeOverTime(EDTERPERShift(R, gender), 0.0!, 70)
      DeclareVars.EDTERPER(R, gender) = AMAX(1.0!, Amin(100.0!, DeclareVars.EDTERPER(R, gender)))
    Next gender

    Call CalEdTerSciEn(R, EDTerGRSciEnShift(R), context)
    Call TertiaryTotals(R, AdultPop(R, 1), AdultPop(R, 2))
    ' This loop runs through NGender inclusive, so the NGender slot's school life expectancy is
    ' also set.
    For gender As Int32 = 1 To NGender
      DeclareVars.EDYRSSLE(R, gender) = CalcSLE(R, gender)
    Next gender
  End Sub

End Module
