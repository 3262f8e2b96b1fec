' Builds, for one region and gender, the share of each five-year age cohort that has completed
' primary, secondary or tertiary schooling, and combines male and female education indicators into
' the total held at gender index 3. Each Spread routine zeroes the cohorts too young to have
' finished a level. It then seeds the first finishing cohorts from a graduation or completion rate
' and lets older cohorts decline cohort by cohort. Next it takes the agedst-weighted average of
' the profile and returns the gap to the target attainment share as additive shifts. The primary
' and tertiary versions search iteratively for a decline steepness, and the older tertiary version
' rescales a linear profile. The Totals routines and EdSecTotShifts read gender-level arrays that
' must already be filled and write the aggregates back into the same module-level arrays.
Imports IFs.Data

Partial Public Module Education

   Private Sub SpreadAdultSecNewSave(R As Integer, gndr As Integer, secendcohort As Single, ByRef EdSecPopPer(,,) As Single, ByRef cSecEndPopPerRI As Single, ByRef ShiftAdditive As Single, ByRef ShiftAdditive15to24 As Single, ByRef ShiftAdditive20to24 As Single)
      Dim c, cohort As Integer, ii As Integer = 20, PowerD As Single = 2, cohortcount As Integer
      ' Both the graduation rate and the target attainment are clamped to 1..99 before use, so
      ' TempFrac below stays between about 0.005 and 0.5.
      Dim EdSecGRate As Single = AMAX(1, Amin(99, EDSECUPPRGRATE(R, gndr)))
      Dim SecPer As Single = AMAX(1, Amin(99, EDSECPER(R, gndr)))
      Dim SecEndPer As Single = edpristart(R) + edprilen(R) + edseclowrlen(R) + edsecupprlen(R)
      ' Fraction of the finishing cohort that counts as completed; e.g. starting age 6 with 6+3+3
      ' years gives SecEndPer 18, and secendcohort 4 gives sl = (20-1-18)/5 = 0.2.
      Dim sl As Single = ((secendcohort * 5) - 1 - SecEndPer) / 5
      ' Cohorts from 4 up to the one before secendcohort are too young to have finished; when
      ' secendcohort is 4 this loop does not run.
      For cohortcount = 4 To secendcohort - 1
         EdSecPopPer(cohortcount, R, gndr) = 0
      Next cohortcount
      EdSecPopPer(secendcohort, R, gndr) = Amin(100, (AMAX(0.01, EdSecGRate))) * sl
      ' The first cohort fully past the end age takes the whole graduation rate; older cohorts are
      ' built from it.
      EdSecPopPer(secendcohort + 1, R, gndr) = Amin(100, AMAX(0.01, EdSecGRate))
      Dim TempFrac, PowerA, temp1, EdSecNFor, AdultTotPop, EdSecPopTot, EdSecTemp1 As Single
      ' A higher target attainment gives a smaller TempFrac and so a slower decline with age; e.g.
      ' SecPer 50 gives 0.01.
      TempFrac = 0.5 / SecPer
      PowerA = 3
      ' Each older cohort is the previous one times 1/(1+TempFrac*k^3), k counting from the full
      ' cohort; with TempFrac 0.01, k=1,2,3 give factors 0.990, 0.926 and 0.787, and these
      ' compound. Unlike the primary and tertiary versions, there is no calibration loop here.
      For cohortcount = secendcohort + 2 To NCohorts
         temp1 = 1 / (1 + (TempFrac * (CSng(cohortcount - (secendcohort + 1))) ^ PowerA))
         EdSecPopPer(cohortcount, R, gndr) = EdSecPopPer(cohortcount - 1, R, gndr) * temp1
      Next cohortcount
      EdSecPopTot = 0
      AdultTotPop = 0
      ' Cohorts 4 and 5 alone give the 15-to-24 average; the sums are then carried on, not reset,
      ' so the loop below extends them to all adult cohorts.
      For cohortcount = 4 To 5
         EdSecPopTot += CSng(EdSecPopPer(cohortcount, R, gndr) * agedst(cohortcount, R, gndr))
         AdultTotPop += CSng(agedst(cohortcount, R, gndr))
      Next cohortcount
      If AdultTotPop <> 0 Then
         EdSecNFor = EdSecPopTot / AdultTotPop
      Else
         EdSecNFor = 0
      End If

      ShiftAdditive15to24 = EDSECPER15TO24(R, gndr) - EdSecNFor
      ' The average is recomputed each pass, but only the value after the last cohort is used for
      ' the total shift.
      For cohortcount = 6 To NCohorts
         EdSecPopTot += CSng(EdSecPopPer(cohortcount, R, gndr) * agedst(cohortcount, R, gndr))
         AdultTotPop += CSng(agedst(cohortcount, R, gndr))
         If AdultTotPop <> 0 Then
            EdSecNFor = EdSecPopTot / AdultTotPop
         Else
            EdSecNFor = 0
         End If
      Next cohortcount


      ShiftAdditive = EDSECPER(R, gndr) - EdSecNFor

      ' The 20-to-24 shift compares the target with cohort 5's share directly, not with a
      ' population-weighted mean.
      EdSecTemp1 = EdSecPopPer(5, R, gndr)
      ShiftAdditive20to24 = EDSECPER20TO24(R, gndr) - EdSecTemp1

      cSecEndPopPerRI = EdSecPopPer(secendcohort + 1, R, gndr) / EdSecPopPer(secendcohort + 1, R, gndr)

   End Sub


   Private Sub SpreadAdultPri(R As Integer, gndr As Integer, AdultPop As Single, AdultPop15to24 As Single, ByRef EdPriPopPer(,,) As Single, ByRef cPriEndPopPerRI As Single, ByRef ShiftAdditive As Single, ByRef ShiftAdditive15to24 As Single)
      Dim TempPrm1, c, cohort As Integer, ii As Integer = 20, PowerD As Single = 3, cohortcount As Integer
      ' The completion rate is clamped to 1..100 and the target attainment to 1..99.
      Dim EdPriGRate As Single = AMAX(1, Amin(100, EDPRICR(R, gndr)))
      Dim PriPer As Single = AMAX(1, Amin(99, EDPRIPER(R, gndr)))
      EdPriPopPer(4, R, gndr) = Amin(100, AMAX(1, EdPriGRate))
      ' Cohort 4 never starts below the target attainment; e.g. completion 80 with target 90
      ' starts it at 90.
      If EdPriPopPer(4, R, gndr) < PriPer Then EdPriPopPer(4, R, gndr) = PriPer

      Dim TempFrac, PowerA, temp1 As Single
      ' Starting steepness of the age decline; the loop below moves it up or down to match the
      ' target.
      TempFrac = 0.0005
      PowerA = 3

      Dim EdPriNFor, AdultTotPop, EdPriPopTot, EdPriTemp1 As Single
      Dim pripoptotstart As Single = EdPriPopPer(4, R, gndr)
      ' Up to ii passes. Each pass rebuilds the profile, and the pass stops once the weighted mean
      ' is within PowerD (3 points) of the target. If no pass converges, the profile from the last
      ' pass is kept.
      For TempPrm1 = 1 To ii
         For cohortcount = 5 To NCohorts
            ' Decline depends on distance from cohort 4; with TempFrac 0.0005 the tenth cohort
            ' after it is scaled by 1/(1+0.5), about 0.667, relative to its neighbour.
            temp1 = 1 / (1 + (TempFrac * (cohortcount - 4) ^ PowerA))
            EdPriPopPer(cohortcount, R, gndr) = EdPriPopPer(cohortcount - 1, R, gndr) * temp1
         Next cohortcount
         EdPriPopTot = 0
         AdultTotPop = 0
         For cohortcount = 4 To NCohorts
            EdPriPopTot = EdPriPopTot + CSng(EdPriPopPer(cohortcount, R, gndr) * agedst(cohortcount, R, gndr))
            AdultTotPop = AdultTotPop + CSng(agedst(cohortcount, R, gndr))
         Next cohortcount
         If AdultTotPop <> 0 Then
            EdPriNFor = EdPriPopTot / AdultTotPop
         Else
            EdPriNFor = 0
         End If

         If Math.Abs(PriPer - EdPriNFor) < PowerD Then
            Exit For
         End If
         ' Too high a mean makes the decline steeper. TempFrac changes after the profile was
         ' built, so an exit on the bound leaves the profile from the previous TempFrac in place.
         If EdPriNFor > PriPer Then
            TempFrac += 0.0001
            If TempFrac > 0.003 Then
               Exit For
            End If
         End If
         ' Too low a mean flattens the decline in smaller steps than the increase, and the search
         ' gives up once TempFrac falls below its floor.
         If EdPriNFor < PriPer Then
            TempFrac -= 0.00005
            If TempFrac < 0.00005 Then
               Exit For
            End If
         End If
      Next TempPrm1

      ' Same split as in the secondary routine: first the 15-to-24 mean from cohorts 4 and 5, then
      ' the same running sums extended to every adult cohort.
      EdPriPopTot = 0
      AdultTotPop = 0
      For cohortcount = 4 To 5
         EdPriPopTot = EdPriPopTot + CSng(EdPriPopPer(cohortcount, R, gndr) * agedst(cohortcount, R, gndr))
         AdultTotPop = AdultTotPop + CSng(agedst(cohortcount, R, gndr))
      Next cohortcount
      If AdultTotPop <> 0 Then
         EdPriNFor = EdPriPopTot / AdultTotPop
      Else
         EdPriNFor = 0
      End If

      ShiftAdditive15to24 = EDPRIPER15TO24(R, gndr) - EdPriNFor
      For cohortcount = 6 To NCohorts
         EdPriPopTot = EdPriPopTot + CSng(EdPriPopPer(cohortcount, R, gndr) * agedst(cohortcount, R, gndr))
         AdultTotPop = AdultTotPop + CSng(agedst(cohortcount, R, gndr))
         If AdultTotPop <> 0 Then
            EdPriNFor = EdPriPopTot / AdultTotPop
         Else
            EdPriNFor = 0
         End If
      Next cohortcount

      ShiftAdditive = EDPRIPER(R, gndr) - EdPriNFor

      ' This ratio is 1 unless cohort 4 was raised to the target at the start; e.g. 90/80 = 1.125.
      cPriEndPopPerRI = EdPriPopPer(4, R, gndr) / EdPriGRate
   End Sub


   Private Sub EdSecTotShifts(R As Integer, seclowrpop(,) As Single, secupprpop(,) As Single,
      EdSecEnrNShift(,) As Single, context As IForecastContext)
      Dim gndr As Integer
      ' Genders 1 to NGender-1 are handled separately. Index 3 is the total and is accumulated
      ' here, not computed directly.
      For gndr = 1 To NGender - 1
         EDSECTOT(R, gndr) = EDSECLOWRTOT(R, gndr) + EDSECUPPRTOT(R, gndr)
         secpop = seclowrpop(R, gndr) + secupprpop(R, gndr)
         ' Gross enrollment is enrolled students over school-age population in percent. The
         ' population is floored at 0.001 to avoid division by zero, and the result is capped at
         ' 150.
         CalEdSecEnrG = Amin(150, EDSECTOT(R, gndr) / AMAX(0.001, secpop) * 100)
         EDSECENRG(R, gndr) = CalEdSecEnrG
         ' Adds onto whatever EDSECTOT(R, 3) already holds, so its value on entry carries into the
         ' total.
         EDSECTOT(R, 3) = EDSECTOT(R, 3) + EDSECTOT(R, gndr)

         ' XYTABL reads net enrollment off a gender-specific gross-versus-net table into
         ' CalEDSECENRN. The historic run uses a different pair of tables from the forecast run.
         If context.HistoricMode Then
            If gndr = 1 Then
               XYTABL("Secondary Gross Enrollment Versus Secondary Net Enrollment Male (1970)", EDSECENRG(R, gndr), CalEDSECENRN, context)
            Else
               XYTABL("Secondary Gross Enrollment Versus Secondary Net Enrollment Female (1970)", EDSECENRG(R, gndr), CalEDSECENRN, context)
            End If
         Else
            If gndr = 1 Then
               XYTABL("Secondary Gross Enrollment Versus Secondary Net Enrollment Male (2000)", EDSECENRG(R, gndr), CalEDSECENRN, context)
            Else
               XYTABL("Secondary Gross Enrollment Versus Secondary Net Enrollment Female (2000)", EDSECENRG(R, gndr), CalEDSECENRN, context)
            End If
         End If

         ' The shift is observed net enrollment minus the table's value, with the table value
         ' capped at 100 first.
         CalEDSECENRN = Amin(100, CalEDSECENRN)
         EdSecEnrNShift(R, gndr) = EDSECENRN(R, gndr) - CalEDSECENRN
         ' At gross enrollment of 95 or more, the shift is replaced by the marker -9999.
         If EDSECENRG(R, gndr) >= 95 Then EdSecEnrNShift(R, gndr) = -9999
      Next gndr
   End Sub

   ''' <summary>
   ''' Gender 1 and 2 values combine into index 3. Counts are summed, and rates are weighted by the
   ''' population the rate refers to. Each weighted mean floors its denominator at 0.0000001, so
   ''' zero weights give about 0 and not an error.
   ''' </summary>
   Private Sub SecondaryTotals(R As Integer, AdultMales As Single, AdultFemales As Single, SecLowrLGGenM As Single, SecLowrLGGenF As Single,
               AdultMales15to24 As Single, AdultFemales15to24 As Single, AdultMales20to24 As Single, AdultFemales20to24 As Single)
      EDSECLOWRTOT(R, 3) = EDSECLOWRTOT(R, 1) + EDSECLOWRTOT(R, 2)
      EDSECLOWRGRADS(R, 3) = EDSECLOWRGRADS(R, 1) + EDSECLOWRGRADS(R, 2)
      ' Transition into lower secondary is weighted by single-year population at its entry age;
      ' e.g. 90 with weight 100 and 80 with weight 300 give (9000+24000)/400 = 82.5.
      EDSECLOWRTRAN(R, 3) = (EDSECLOWRTRAN(R, 1) * fagedst(seclowrStart(R), R, 1) + EDSECLOWRTRAN(R, 2) * fagedst(seclowrStart(R), R, 2)) / AMAX(0.0000001, (fagedst(seclowrStart(R), R, 1) + fagedst(seclowrStart(R), R, 2)))
      Dim LGgrad1, LGgrad2 As Single
      LGgrad1 = EDSECLOWRTRAN(R, 1) * EDPRICR(R, 1)
      LGgrad2 = EDSECLOWRTRAN(R, 2) * EDPRICR(R, 2)

      Dim wmale, wfem As Single
      ' Enrollment ratios use the school-age populations that CalcPopFrom1YearDics returns for
      ' each level key.
      wmale = CalcPopFrom1YearDics("secl")(R, 1)
      wfem = CalcPopFrom1YearDics("secl")(R, 2)
      EDSECLOWRENRG(R, 3) = (EDSECLOWRENRG(R, 1) * wmale + EDSECLOWRENRG(R, 2) * wfem) / AMAX(0.0000001, (wmale + wfem))
      EDSECLOWRVOC(R, 3) = (EDSECLOWRVOC(R, 1) * wmale + EDSECLOWRVOC(R, 2) * wfem) / AMAX(0.0000001, (wmale + wfem))

      Dim primale, prifem As Single
      primale = CalcPopFrom1YearDics("pri")(R, 1)
      prifem = CalcPopFrom1YearDics("pri")(R, 2)
      Dim wmaletotal, wfemtotal As Single
      wmaletotal = primale + wmale
      wfemtotal = prifem + wfem
      ' Basic enrollment spans primary and lower secondary, so it is weighted by both age groups
      ' added together.
      EDBASENRG(R, 3) = ((EDBASENRG(R, 1) * wmaletotal + EDBASENRG(R, 2) * wfemtotal) / AMAX(0.0000001, (wmaletotal + wfemtotal)))

      Dim psecmale, psecfem As Single
      ' Graduation rates are weighted by population at the age a level ends, entry age plus its
      ' length.
      psecmale = fagedst(seclowrStart(R) + edseclowrlen(R), R, 1)
      psecfem = fagedst(seclowrStart(R) + edseclowrlen(R), R, 2)
      EDSECLOWRGRATE(R, 3) = (EDSECLOWRGRATE(R, 1) * psecmale + EDSECLOWRGRATE(R, 2) * psecfem) / AMAX(0.0000001, (psecmale + psecfem))

      ' Upper secondary entry age is the primary start plus the primary and lower secondary
      ' lengths.
      Dim SecUpprStart As Single
      SecUpprStart = edpristart(R) + edprilen(R) + edseclowrlen(R)
      EDSECUPPRTRAN(R, 3) = (EDSECUPPRTRAN(R, 1) * fagedst(SecUpprStart, R, 1) + EDSECUPPRTRAN(R, 2) * fagedst(SecUpprStart, R, 2)) / AMAX(0.0000001, (fagedst(SecUpprStart, R, 1) + fagedst(SecUpprStart, R, 2)))
      LGgrad1 = EDSECUPPRTRAN(R, 1) * SecLowrLGGenM
      LGgrad2 = EDSECUPPRTRAN(R, 2) * SecLowrLGGenF

      wmale = CalcPopFrom1YearDics("secu")(R, 1)
      wfem = CalcPopFrom1YearDics("secu")(R, 2)
      EDSECUPPRENRG(R, 3) = (EDSECUPPRENRG(R, 1) * wmale + EDSECUPPRENRG(R, 2) * wfem) / AMAX(0.0000001, (wmale + wfem))
      EDSECUPPRVOC(R, 3) = (EDSECUPPRVOC(R, 1) * wmale + EDSECUPPRVOC(R, 2) * wfem) / AMAX(0.0000001, (wmale + wfem))

      psecmale = fagedst(SecUpprStart + edsecupprlen(R), R, 1)
      psecfem = fagedst(SecUpprStart + edsecupprlen(R), R, 2)
      EDSECUPPRGRATE(R, 3) = (EDSECUPPRGRATE(R, 1) * psecmale + EDSECUPPRGRATE(R, 2) * psecfem) / AMAX(0.0000001, (psecmale + psecfem))

      EDSECUPPRTOT(R, 3) = EDSECUPPRTOT(R, 1) + EDSECUPPRTOT(R, 2)
      EDSECUPPRGRADS(R, 3) = EDSECUPPRGRADS(R, 1) + EDSECUPPRGRADS(R, 2)

      Dim totsecmale = CalcPopFrom1YearDics("sec")(R, 1)
      Dim totsecFem = CalcPopFrom1YearDics("sec")(R, 2)
      EDSECENRG(R, 3) = (EDSECENRG(R, 1) * totsecmale + EDSECENRG(R, 2) * totsecFem) / AMAX(0.0000001, (totsecmale + totsecFem))
      EDSECENRN(R, 3) = (EDSECENRN(R, 1) * totsecmale + EDSECENRN(R, 2) * totsecFem) / AMAX(0.0000001, (totsecmale + totsecFem))
      ' Attainment shares are weighted by the adult populations passed in, separately for all
      ' adults, ages 15 to 24 and 20 to 24.
      EDSECPER(R, 3) = (EDSECPER(R, 1) * AdultMales + EDSECPER(R, 2) * AdultFemales) / AMAX(0.0000001, (AdultMales + AdultFemales))
      EDSECPER15TO24(R, 3) = (EDSECPER15TO24(R, 1) * AdultMales15to24 + EDSECPER15TO24(R, 2) * AdultFemales15to24) / AMAX(0.0000001, (AdultMales15to24 + AdultFemales15to24))
      EDSECPER20TO24(R, 3) = (EDSECPER20TO24(R, 1) * AdultMales20to24 + EDSECPER20TO24(R, 2) * AdultFemales20to24) / AMAX(0.0000001, (AdultMales20to24 + AdultFemales20to24))
   End Sub
   ''' <summary>
   ''' Builds a linear tertiary profile instead of the power-law decline and rescales it to the
   ''' target. It returns how far that rescaling moved the first full cohort.
   ''' </summary>
   Private Sub SpreadAdultTerOld(R As Integer, gndr As Integer, AdultPop As Single, ByRef EdTerPopPer(,,) As Single, ByRef sEdTerPopPer(,,) As Single, ByRef EdSecPopPer(,,) As Single, ByRef cTerEndPopPerShift As Single, ByRef ShiftAdditive As Single)
      ' Tertiary completion is taken as five years after the end of secondary.
      Dim SecEndPer As Single = edpristart(R) + edprilen(R) + edseclowrlen(R) + edsecupprlen(R) + 5
      Dim sl As Single = ((terendcohort(R) * 5) - 1 - SecEndPer) / 5

      ' Tertiary share is held at least one point below the secondary share of the same cohort,
      ' with a floor of 0.1; e.g. rate 30 and secondary 25 give 24 before scaling by sl.
      EdTerPopPer(terendcohort(R), R, gndr) = Amin(100, (AMAX(0.1, Amin((EdSecPopPer(terendcohort(R), R, gndr) - 1), EDTERGRATE(R, gndr))) * sl))
      EdTerPopPer(terendcohort(R) + 1, R, gndr) = Amin(100, (AMAX(0.1, Amin((EdSecPopPer(terendcohort(R) + 1, R, gndr) - 1), EDTERGRATE(R, gndr)))))

      Dim fromcohort, upptocohort As Integer
      ' When the target is 10 or less, the doubled decline starts right after the first full
      ' cohort and the averaging span is shorter. Otherwise doubling starts after cohort 12.
      If EDTERPER(R, gndr) <= 10 Then
         fromcohort = terendcohort(R) + 2
         upptocohort = NCohorts - 7
      Else
         fromcohort = 12
         upptocohort = NCohorts - 2
      End If

      Dim PopNFor, PopExp, PowerA, temp1, EdTerNFor, AdultTotPop, EdTerTot, PopAdj, curtop As Single
      Dim cohortcount As Integer

      Dim temppop01 As Single = 0
      For cohortcount = terendcohort(R) + 1 To upptocohort
         temppop01 = temppop01 + agedst(cohortcount, R, gndr)
      Next cohortcount

      ' Each cohort's population is weighted by how many decrements it lies from the start, and
      ' cohorts past fromcohort count twice.
      PopExp = 0
      For cohortcount = terendcohort(R) + 2 To upptocohort
         PopExp = PopExp + (cohortcount - (terendcohort(R)) - 1 + AMAX(0, cohortcount - fromcohort)) * agedst(cohortcount, R, gndr)
      Next cohortcount

      ' Per-cohort decrement that would bring the mean from the graduation rate down to the
      ' target, floored at 0.02; e.g. rate 30, target 20, population 1000, PopExp 5000 give 2.
      PopAdj = AMAX(0.02, ((EDTERGRATE(R, gndr) * temppop01 - EDTERPER(R, gndr) * temppop01) / AMAX(0.0000001, PopExp)))
      ' Counts how many cohorts before the last the straight line would already have reached zero,
      ' e.g. 12 remaining cohorts, start 20 and step 4 give 12-5 = 7. Beyond 3, the step shrinks
      ' by 3% per cohort, giving 4*0.79 = 3.16 here.
      curtop = AMAX(0, ((NCohorts - 1 - (terendcohort(R) + 1)) * PopAdj - EdTerPopPer(terendcohort(R) + 1, R, gndr)) / PopAdj)
      If curtop > 3 Then
         PopAdj = PopAdj * (1 - (curtop * 0.03))
      End If

      For cohortcount = terendcohort(R) + 2 To NCohorts
         sEdTerPopPer(cohortcount - 1, R, gndr) = EdTerPopPer(cohortcount - 1, R, gndr)
         ' Each cohort drops by PopAdj, or twice that past fromcohort. It stays 0.05 under the
         ' secondary share and above a floor that runs from 0.05 far from the last cohort down to
         ' 0.005 at it.
         EdTerPopPer(cohortcount, R, gndr) = AMAX(55 / 1000 - 50 / 1000 / Amin(10, AMAX(1, (NCohorts - cohortcount))),
                   Amin(EdSecPopPer(cohortcount, R, gndr) - 0.05, (EdTerPopPer(cohortcount - 1, R, gndr) - (PopAdj * (If(cohortcount > fromcohort, 2, 1))))))
      Next cohortcount


      Dim sddd As Single
      ' If the second full cohort sits more than 2 points above the first, it is pulled down. The
      ' next six cohorts are then lowered by a sixth of sddd, never below the floor.
      If EdTerPopPer(terendcohort(R) + 1, R, gndr) < (EdTerPopPer(terendcohort(R) + 2, R, gndr) - 2) Then
         sEdTerPopPer(terendcohort(R) + 2, R, gndr) = EdTerPopPer(terendcohort(R) + 2, R, gndr)
         EdTerPopPer(terendcohort(R) + 2, R, gndr) = AMAX(EdTerPopPer(terendcohort(R) + 1, R, gndr) - 2, EdTerPopPer(terendcohort(R) + 3, R, gndr) + 0.5)

         sddd = AMAX(55 / 1000 - 50 / 1000 / Amin(10, AMAX(1, NCohorts - cohortcount)), (EdTerPopPer(terendcohort(R) + 2, R, gndr) - sEdTerPopPer(terendcohort(R) + 2, R, gndr)))
         For cohortcount = 3 To 8
            EdTerPopPer(terendcohort(R) + cohortcount, R, gndr) = AMAX(55 / 1000 - 50 / 1000 / Amin(10, AMAX(1, NCohorts - cohortcount)),
                EdTerPopPer(terendcohort(R) + cohortcount, R, gndr) - (sddd / 6))
         Next cohortcount
      End If

      EdTerTot = 0
      For cohortcount = terendcohort(R) To NCohorts
         EdTerTot = EdTerTot + EdTerPopPer(cohortcount, R, gndr) * agedst(cohortcount, R, gndr)
      Next cohortcount

      ' The mean is over the AdultPop argument, not over the agedst sum, so the caller's
      ' population defines the base.
      EdTerNFor = EdTerTot / AMAX(0.0000001, AdultPop)
      ' Holds the first full cohort's share before rescaling, to measure the shift afterwards.
      Dim AdultTotPop2 As Single = EdTerPopPer(terendcohort(R) + 1, R, gndr)

      Dim OK, NotOK As Integer, PopAdj2 As Single
      OK = 0
      NotOK = 0
      PopAdj2 = 1
      ' The direction is fixed by the first comparison. Each pass scales every cohort from 5 up by
      ' 0.99 or 1.01 until the mean is within 2 points of the target, or for at most 200 passes.
      If EdTerNFor > EDTERPER(R, gndr) + 2 Then
         While EdTerNFor > EDTERPER(R, gndr) + 2 And NotOK < 200
            NotOK += 1
            PopAdj2 = 0.99
            EdTerTot = 0
            For cohortcount = 5 To NCohorts
               ' The two finishing cohorts keep the one-point gap below secondary, and the others
               ' keep 0.05. The outer floor of 0.1 overrides the smaller age floor.
               If (cohortcount = terendcohort(R) Or (cohortcount = terendcohort(R) + 1)) Then
                  EdTerPopPer(cohortcount, R, gndr) = AMAX(0.1,
                       Amin(EdSecPopPer(cohortcount, R, gndr) - 1, AMAX(55 / 1000 - 50 / 1000 / Amin(10, AMAX(1, (NCohorts - cohortcount))), (EdTerPopPer(cohortcount, R, gndr) * PopAdj2))))
               Else
                  EdTerPopPer(cohortcount, R, gndr) = AMAX(0.1,
                      Amin(EdSecPopPer(cohortcount, R, gndr) - 0.05, (AMAX(55 / 1000 - 50 / 1000 / Amin(10, AMAX(1, (NCohorts - cohortcount))), (EdTerPopPer(cohortcount, R, gndr) * PopAdj2)))))
               End If
               EdTerTot = EdTerTot + EdTerPopPer(cohortcount, R, gndr) * agedst(cohortcount, R, gndr)
            Next cohortcount

            EdTerNFor = EdTerTot / AMAX(0.0000001, AdultPop)
         End While
      Else
         While EdTerNFor < EDTERPER(R, gndr) - 2 And OK < 200
            OK += 1
            PopAdj2 = 1.01
            EdTerTot = 0
            For cohortcount = 5 To NCohorts
               If (cohortcount = terendcohort(R) Or (cohortcount = terendcohort(R) + 1)) Then
                  EdTerPopPer(cohortcount, R, gndr) = AMAX(0.1,
                      Amin(EdSecPopPer(cohortcount, R, gndr) - 1, (AMAX(55 / 1000 - 50 / 1000 / Amin(10, AMAX(1, (NCohorts - cohortcount))), (EdTerPopPer(cohortcount, R, gndr) * PopAdj2)))))
               Else
                  EdTerPopPer(cohortcount, R, gndr) = AMAX(0.1,
                       Amin(EdSecPopPer(cohortcount, R, gndr) - 0.05, (AMAX(55 / 1000 - 50 / 1000 / Amin(10, AMAX(1, (NCohorts - cohortcount))), (EdTerPopPer(cohortcount, R, gndr) * PopAdj2)))))
               End If
               EdTerTot = EdTerTot + EdTerPopPer(cohortcount, R, gndr) * agedst(cohortcount, R, gndr)
            Next cohortcount
            EdTerNFor = EdTerTot / AMAX(0.0000001, AdultPop)
         End While
      End If

      ' Rescaling starts at cohort 5 and floors at 0.1, so the too-young cohorts are reset to zero
      ' afterwards.
      For cohortcount = 4 To terendcohort(R) - 1
         EdTerPopPer(cohortcount, R, gndr) = 0
      Next cohortcount

      EdTerTot = 0
      For cohortcount = terendcohort(R) To NCohorts
         EdTerTot = EdTerTot + EdTerPopPer(cohortcount, R, gndr) * agedst(cohortcount, R, gndr)
      Next cohortcount
      EdTerNFor = EdTerTot / AMAX(0.0000001, AdultPop)

      Dim ratter = EdTerPopPer(terendcohort(R) + 1, R, gndr) / AdultTotPop2
      ratter = Amin(3, ratter)
      ' Change in the first full cohort from the rescaling, clamped to ±25; e.g. 24 shrunk over
      ' ten passes becomes about 21.7, a shift of -2.3.
      cTerEndPopPerShift = AMAX(-25, Amin(25, EdTerPopPer(terendcohort(R) + 1, R, gndr) - AdultTotPop2))

      ShiftAdditive = EDTERPER(R, gndr) - EdTerNFor
   End Sub

   Private Sub SpreadAdultTer(R As Integer, gndr As Integer, TerEndCohortNo As Integer, ByRef EdTerPopPer(,,) As Single, ByRef cTerEndPopPerRI As Single, ByRef ShiftAdditive As Single)
      Dim c, cohort As Integer, ii As Integer = 20, PowerD As Single = 2, cohortcount As Integer
      ' Graduation rate and target are clamped to 1..99, as in the secondary routine.
      Dim TerGRate As Single = AMAX(1, Amin(99, EDTERGRATE(R, gndr)))
      Dim TerPer As Single = AMAX(1, Amin(99, EDTERPER(R, gndr)))
      Dim SecEndPer As Single = edpristart(R) + edprilen(R) + edseclowrlen(R) + edsecupprlen(R) + 5
      Dim sl As Single = ((TerEndCohortNo * 5) - 1 - SecEndPer) / 5
      For cohortcount = 4 To TerEndCohortNo - 1
         EdTerPopPer(cohortcount, R, gndr) = 0
      Next cohortcount
      ' Zeroing and seeding follow the secondary pattern, with the end age five years later.
      EdTerPopPer(TerEndCohortNo, R, gndr) = Amin(100, (AMAX(0.01, TerGRate))) * sl
      EdTerPopPer(TerEndCohortNo + 1, R, gndr) = Amin(100, (AMAX(0.01, TerGRate)))

      Dim TempFrac, PowerA, temp1, EdTerNFor, AdultTotPop, EdTerPopTot As Single
      TempFrac = 0.005
      PowerA = 3
      Dim terstartpop As Single = EdTerPopPer(TerEndCohortNo + 1, R, gndr)

      ' The calibration mirrors the primary one. The tolerance is PowerD (2 points), TempFrac
      ' starts at 0.005, and it rises by 0.001 up to a 0.02 cap.
      For c = 1 To ii
         For cohortcount = TerEndCohortNo + 2 To NCohorts
            temp1 = 1 / (1 + (TempFrac * (CSng(cohortcount - (TerEndCohortNo + 1))) ^ PowerA))
            EdTerPopPer(cohortcount, R, gndr) = EdTerPopPer(cohortcount - 1, R, gndr) * temp1
         Next cohortcount

         EdTerPopTot = 0
         AdultTotPop = 0
         ' The denominator includes the zeroed young cohorts, so their population lowers the mean.
         For cohortcount = 4 To NCohorts
            EdTerPopTot = EdTerPopTot + CSng(EdTerPopPer(cohortcount, R, gndr) * agedst(cohortcount, R, gndr))
            AdultTotPop = AdultTotPop + CSng(agedst(cohortcount, R, gndr))
         Next cohortcount
         If AdultTotPop <> 0 Then
            EdTerNFor = EdTerPopTot / AdultTotPop
         Else
            EdTerNFor = 0
         End If

         If Math.Abs(TerPer - EdTerNFor) < PowerD Then
            Exit For
         End If
         If EdTerNFor > TerPer Then
            TempFrac += 0.001
            If TempFrac > 0.02 Then
               Exit For
            End If
         End If
         ' Flattening steps 0.0005 while that keeps TempFrac positive, then 0.00005; the search
         ' stops once TempFrac is negative.
         If EdTerNFor < TerPer Then
            If TempFrac - 0.0005 > 0 Then
               TempFrac -= 0.0005
            Else
               TempFrac -= 0.00005
               If TempFrac < 0 Then
                  Exit For
               End If
            End If
         End If
      Next c

      ' Recomputes the mean from the final profile, since the loop may have ended after changing
      ' TempFrac.
      EdTerPopTot = 0
      AdultTotPop = 0
      For cohortcount = 4 To NCohorts
         EdTerPopTot = EdTerPopTot + CSng(EdTerPopPer(cohortcount, R, gndr) * agedst(cohortcount, R, gndr))
         AdultTotPop = AdultTotPop + CSng(agedst(cohortcount, R, gndr))
         If AdultTotPop <> 0 Then
            EdTerNFor = EdTerPopTot / AdultTotPop
         Else
            EdTerNFor = 0
         End If
      Next cohortcount

      ShiftAdditive = EDTERPER(R, gndr) - EdTerNFor
      cTerEndPopPerRI = EdTerPopPer(TerEndCohortNo + 1, R, gndr) / TerGRate

   End Sub

   ''' <summary>
   ''' Same weighting scheme as SecondaryTotals. AdultMales and AdultFemales are only read here,
   ''' even though they are passed ByRef.
   ''' </summary>
   Private Sub TertiaryTotals(R As Integer, ByRef AdultMales As Single, ByRef AdultFemales As Single)
      ' Entry rate is weighted by population at the tertiary starting age, and graduation rate by
      ' population at start plus length.
      EDTERINT(R, 3) = (EDTERINT(R, 1) * fagedst(terstart(R), R, 1) + EDTERINT(R, 2) * fagedst(terstart(R), R, 2)) / AMAX(0.0000001, (fagedst(terstart(R), R, 1) + fagedst(terstart(R), R, 2)))
      EDTERGRATE(R, 3) = (EDTERGRATE(R, 1) * fagedst(terstart(R) + terlen(R), R, 1) + EDTERGRATE(R, 2) * fagedst(terstart(R) + terlen(R), R, 2)) / AMAX(0.0000001, (fagedst(terstart(R) + terlen(R), R, 1) + fagedst(terstart(R) + terlen(R), R, 2)))

      Dim primale, prifem As Single
      ' Enrollment is weighted by the tertiary-age population for each gender.
      primale = CalcPopFrom1YearDics("ter")(R, 1)
      prifem = CalcPopFrom1YearDics("ter")(R, 2)
      EDTERENRG(R, 3) = (EDTERENRG(R, 1) * primale + EDTERENRG(R, 2) * prifem) / AMAX(0.0000001, (primale + prifem))
      ' Attainment is weighted by the adult populations, with the denominator floored at
      ' 0.0000001.
      EDTERPER(R, 3) = (EDTERPER(R, 1) * AdultMales + EDTERPER(R, 2) * AdultFemales) / AMAX(0.0000001, (AdultMales + AdultFemales))

   End Sub

End Module
