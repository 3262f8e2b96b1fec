Imports System.Linq
Imports IFs.Data

Partial Public Module Population
#Region "IFsPopMarriage variables or functions"
#End Region

   Private Sub IFsPopMarriage1AllbutFirst(ByVal context As IForecastContext)

      Dim FName As String
      Dim AReturnM As Single
      Dim i As Integer
      Dim j As Integer
      Dim GrowthOverride As Single

      'Female Marriage------------------------------------------------------------------------------
      For i = 1 To NR
         If context.HistoricMode Then
            ' In historic mode the first-year function is used. Otherwise the base-year fit is
            ' used.
            FName = "Education (Both Sexes, 25+) Versus Women in Marriage or Union, 15 to 19 (" & FirstYear & ") Log"
            FName = getFunctionNameYrOrMstRct(FName, FirstYear, context)
         Else
            FName = "Education (Both Sexes, 25+) Versus Women in Marriage or Union, 15 to 19 (" & BaseYear & ") Log"
            FName = getFunctionNameYrOrMstRct(FName, BaseYear, context)
         End If
         ' Education years are clamped to 1-16 before the table lookup.
         XYTABL(FName, AMAX(1, Amin(16, SEDYRSAG25(i, 3))), AReturnM, context)
         ' The 15-19 share stays between 1 and 95 percent at every step.
         MARRIEDFEMSHR(i, 1) = AMAX(1, Amin(95, AReturnM + ConvergeOverTime1(MARRIEDFEMSHRShift(i, 1), 0, 100)))

         'GR History STARTS---------------------------------------------------------------------------------
         If MARRIEDFEMSHRGR(i, 1) > -9999 Then
            Dim SumG As Single = (MARRIEDFEMSHR(i, 1) - sMARRIEDFEMSHR(i, 1)) / AMAX(0.01, sMARRIEDFEMSHR(i, 1))
            GrowthOverride = ConvergeOverTime(MARRIEDFEMSHRGR(i, 1), SumG, 20)
            MARRIEDFEMSHR(i, 1) = AMAX(1, Amin(95, sMARRIEDFEMSHR(i, 1) * (1 + GrowthOverride)))
         End If
         ' This is stored before the marriedfemshrm multiplier, so next year's growth base and the
         ' feedback in IFsPopMarriage1AllYears exclude that multiplier.
         sMARRIEDFEMSHR(i, 1) = MARRIEDFEMSHR(i, 1)
         'GR History ENDS----------------------------------------------------------------------------------
#Disable Warning BC42016 ' Conversion from 'Single' to 'Integer' may cause loss of precision.
         MARRIEDFEMSHR(i, 1) = AMAX(1, Amin(95, MARRIEDFEMSHR(i, 1) * marriedfemshrm(i, 1)))
#Enable Warning BC42016 ' Conversion from 'Single' to 'Integer' may cause loss of precision.


         'History of MARRIEDFEMSHR(i,2)
         If context.HistoricMode Then
            FName = "Education (Both Sexes, 25+) Vs Married % Diff, 20_24 and 15_19, Women (" & FirstYear & ") Lin"
            FName = getFunctionNameYrOrMstRct(FName, FirstYear, context)
         Else
            FName = "Education (Both Sexes, 25+) Vs Married % Diff, 20_24 and 15_19, Women (" & BaseYear & ") Cubic"
            FName = getFunctionNameYrOrMstRct(FName, BaseYear, context)
         End If
         XYTABL(FName, AMAX(1, Amin(16, SEDYRSAG25(i, 3))), AReturnM, context)
         ' The 20-24 share is the 15-19 share plus a difference, so the 15-19 share must already
         ' be final, after its multiplier.
         MARRIEDFEMSHR(i, 2) = AMAX(1, Amin(95, MARRIEDFEMSHR(i, 1) + AReturnM + ConvergeOverTime1(MARRIEDFEMSHRShift(i, 2), 0, 100)))

         'GR History STARTS---------------------------------------------------------------------------------
         If MARRIEDFEMSHRGR(i, 2) > -9999 Then
            Dim SumG As Single
            SumG = (MARRIEDFEMSHR(i, 2) - sMARRIEDFEMSHR(i, 2)) / AMAX(0.01, sMARRIEDFEMSHR(i, 2))
            GrowthOverride = ConvergeOverTime(MARRIEDFEMSHRGR(i, 2), SumG, 20)
            MARRIEDFEMSHR(i, 2) = AMAX(1, Amin(95, sMARRIEDFEMSHR(i, 2) * (1 + GrowthOverride)))
         End If
         sMARRIEDFEMSHR(i, 2) = MARRIEDFEMSHR(i, 2)
         'GR History ENDS----------------------------------------------------------------------------------

#Disable Warning BC42016 ' Conversion from 'Single' to 'Integer' may cause loss of precision.
         MARRIEDFEMSHR(i, 2) = AMAX(1, Amin(95, MARRIEDFEMSHR(i, 2) * marriedfemshrm(i, 2)))

#Enable Warning BC42016 ' Conversion from 'Single' to 'Integer' may cause loss of precision.

         For j = 1 To 2
            If j = 1 Then
               AnalFunc("AgeOfMarraigeMaleWB V. GDPPC (Log) & EdYears15Male (Log) (All Most Recent)", New Single() {GDPPCP(i), SEDYRSAG15v2(i, 1)}, ageofmarriagecomp(j), New String() {"GDPPC (Log)", "EdYearsAge15Male(MOSTRECENT) (Log)"}, context)
            Else
               AnalFunc("AgeOfMarraigeWomenWB v. GDPPC (Log) & EdYears15Female (Log) (All Most Recent)", New Single() {GDPPCP(i), SEDYRSAG15v2(i, 2)}, ageofmarriagecomp(j), New String() {"GDPPC (Log)", "EdYearsAge15Female(MOSTRECENT) (Log)"}, context)
            End If

            AGEOFMARRIAGE(i, j) = (ageofmarriagecomp(j) * (ConvergeOverTime(AGEOFMARRIAGEShift(i, j), 1.0, 150)))

            'GR History STARTS------------------------------------------------------------------------------------------------
            If AGEOFMARRIAGEGR(i, j) > -9999 And AGEOFMARRIAGEGR(i, j) < 0.015 Then
               Dim SumG As Single = (AGEOFMARRIAGE(i, j) - sAGEOFMARRIAGE(i, j)) / AMAX(0.01, sAGEOFMARRIAGE(i, j))
               GrowthOverride = ConvergeOverTime(AGEOFMARRIAGEGR(i, j), SumG, 10)

               AGEOFMARRIAGE(i, j) = sAGEOFMARRIAGE(i, j) * (1 + GrowthOverride)
            End If
            sAGEOFMARRIAGE(i, j) = AGEOFMARRIAGE(i, j)
#Disable Warning BC42016 ' Conversion from 'Single' to 'Integer' may cause loss of precision.
            ' The age multiplier is applied last, and the result is clamped to 12-50 years.
            AGEOFMARRIAGE(i, j) = Amin(50, AMAX(12, AGEOFMARRIAGE(i, j) * ageofmarriagem(i, j)))
#Enable Warning BC42016 ' Conversion from 'Single' to 'Integer' may cause loss of precision.
         Next

      Next

      ' This must run after every region's current and stored values are set, because the feedback
      ' compares the two.
      IFsPopMarriage1AllYears()

   End Sub

   Private Sub IFsPopMarriage1AllYears()

      Dim i As Integer
      Dim growmale As Double
      Dim growfemale As Double

      For i = 1 To NR
         growmale = 0
         growfemale = 0
         For j As Integer = 4 To 10
            growmale += agedst(j, i, 1)
            growfemale += agedst(j, i, 2)
         Next
         growmale += fagedst(50, i, 1)
         growfemale += fagedst(50, i, 2)

         'Age of marriage feedback from the 15-19 married share shift-----------------------------
#Disable Warning BC42016 ' Conversion from 'Single' to 'Integer' may cause loss of precision.
         ' Not binds tighter than And here, so this runs only when the 15-19 share multiplier is
         ' set and the female age-of-marriage multiplier is left at 1; feedback flows one way per
         ' pair.
         If Not marriedfemshrm(i, 1) = 1 And ageofmarriagem(i, 2) = 1 Then

            'Use the marriedfemshr because we are no changing the historic values so such an include a fictitious marriedfemshrshift
            Dim msp As Single = sMARRIEDFEMSHR(i, 1)
            Dim mp As Single = MARRIEDFEMSHR(i, 1)

            ' A higher married share lowers the female age. For example, agedst 5, a share change
            ' of 10 points and growfemale 30 give 3*5*0.1/30 = 0.05 years.
            Dim mrgnrsns As Double = 3 * agedst(4, i, 2) * (mp - msp) / 100
            Dim mrgnr As Double = mrgnrsns / AMAX(0.00000001, growfemale)

#Disable Warning BC42016 ' Conversion from 'Double' to 'Single' may cause loss of precision.
            AGEOFMARRIAGE(i, 2) = Amin(50, AMAX(12, AGEOFMARRIAGE(i, 2) - mrgnr))
#Enable Warning BC42016 ' Conversion from 'Double' to 'Single' may cause loss of precision.
         End If

         'Age of marriage feedback from the 20-24 married share shift-----------------------------
         If Not marriedfemshrm(i, 2) = 1 And ageofmarriagem(i, 2) = 1 Then

            ' These are the 20-24 increments over the stored 15-19 share, floored at 0. Their
            ' difference drives the age reduction below.
            Dim sp As Single = AMAX(0, sMARRIEDFEMSHR(i, 2) - sMARRIEDFEMSHR(i, 1))
            Dim p As Single = AMAX(0, MARRIEDFEMSHR(i, 2) - sMARRIEDFEMSHR(i, 1))

            Dim mrgnrsns As Double = 3 * agedst(5, i, 2) * (p - sp) / 100
            Dim mrgnr As Double = mrgnrsns / AMAX(0.00000001, growfemale)

#Disable Warning BC42016 ' Conversion from 'Double' to 'Single' may cause loss of precision.
            AGEOFMARRIAGE(i, 2) = Amin(50, AMAX(12, AGEOFMARRIAGE(i, 2) - mrgnr))
#Enable Warning BC42016 ' Conversion from 'Double' to 'Single' may cause loss of precision.
         End If

         'Married share feedback from the age of marriage shift, 15-19-----------------------------
         If (Not ageofmarriagem(i, 2) = 1 Or Not ageofmarriagem(i, 3) = 1) And marriedfemshrm(i, 1) = 1 Then

            Dim p5percent As Double = sAGEOFMARRIAGE(i, 2) * growfemale
            Dim actual1percent As Double = AGEOFMARRIAGE(i, 2) * growfemale
            Dim ovrpeven As Double
            ' growfemale cancels out, so this ratio is simply the current female age over the
            ' stored age.
            ovrpeven = actual1percent / p5percent

            Dim replowermrg As Double
            replowermrg = 17 * MARRIEDFEMSHR(i, 1) * agedst(4, i, 2) / 100     'Calculate # of over 25 women marrying as men 15-24 marry. Marriage rates of 15-19 and 20-24 are normalized by their population.
            replowermrg = replowermrg + sAGEOFMARRIAGE(i, 2) * (100 - MARRIEDFEMSHR(i, 1)) * agedst(4, i, 2) / 100

            Dim replowertotal As Double
            replowertotal = replowermrg * ovrpeven
            Dim replowercomp As Double
            replowercomp = replowertotal - replowermrg            'Compute the increase in 15-24 marriages.
            Dim replowerage As Double
            replowerage = (AGEOFMARRIAGE(i, 2) - sAGEOFMARRIAGE(i, 2)) * (100 - MARRIEDFEMSHR(i, 1)) * agedst(4, i, 2) / 100
            replowercomp = replowercomp - replowerage

            Dim mrchgamf As Double
            mrchgamf = replowercomp / 17                'The change in marriages (by 20 year olds and by 15-24 and age 20 married women) can be translated into a change in ageofmarriage.

            Dim mrchgmsl As Double
            ' This turns the marriage change into percentage points of agedst(4). The floor on the
            ' divisor prevents division by zero.
            mrchgmsl = 100 * mrchgamf / AMAX(0.00000001, agedst(4, i, 2))

#Disable Warning BC42016 ' Conversion from 'Double' to 'Single' may cause loss of precision.
            ' A higher age of marriage lowers the married share. The result is clamped to the same
            ' 1-95 range as the base calculation.
            MARRIEDFEMSHR(i, 1) = AMAX(1, (Amin(95, MARRIEDFEMSHR(i, 1) - mrchgmsl)))
#Enable Warning BC42016 ' Conversion from 'Double' to 'Single' may cause loss of precision.
         End If

         'Married share feedback from the age of marriage shift, 20-24-----------------------------
         If (Not ageofmarriagem(i, 2) = 1 Or Not ageofmarriagem(i, 3) = 1) And marriedfemshrm(i, 2) = 1 Then

            Dim actual As Double = sAGEOFMARRIAGE(i, 2) * growfemale
            Dim overp As Double = AGEOFMARRIAGE(i, 2) * growfemale

            Dim ovrp As Double
            ovrp = overp / actual

            Dim p As Single = AMAX(0, MARRIEDFEMSHR(i, 2) - MARRIEDFEMSHR(i, 1))

            Dim replower As Double
            replower = 22 * p * agedst(5, i, 2) / 100
            replower = replower + sAGEOFMARRIAGE(i, 2) * (100 - p) * agedst(5, i, 2) / 100

            Dim replowertotal As Double
            replowertotal = replower * ovrp

            Dim replowerc As Double
            replowerc = replowertotal - replower
            Dim replowerage As Double
            replowerage = (AGEOFMARRIAGE(i, 2) - sAGEOFMARRIAGE(i, 2)) * (100 - p) * agedst(5, i, 2) / 100
            replowerc = replowerc - replowerage

            Dim mrchga As Double
            mrchga = replowerc / 22
            Dim mrchgma As Double
            mrchgma = 100 * mrchga / AMAX(0.00000001, agedst(5, i, 2))

#Disable Warning BC42016 ' Conversion from 'Double' to 'Single' may cause loss of precision.
            MARRIEDFEMSHR(i, 2) = AMAX(1, (Amin(95, MARRIEDFEMSHR(i, 2) - mrchgma)))
#Enable Warning BC42016 ' Conversion from 'Double' to 'Single' may cause loss of precision.

         End If
#Enable Warning BC42016 ' Conversion from 'Single' to 'Integer' may cause loss of precision.

         ' This is a weighted average of male and female ages. For example, weights 10 and 30 with
         ' ages 28 and 24 give (280+720)/40 = 25.
         AGEOFMARRIAGE(i, 3) = (AGEOFMARRIAGE(i, 1) * growmale + AGEOFMARRIAGE(i, 2) * growfemale) / AMAX(0.0000001, growmale + growfemale)
      Next
   End Sub

   Private Sub SAMAdmissionInitialization(ByVal context As IForecastContext)

      'Initialization for role of children vulnerable to malnutrition SAM admissions.  From AGE MODULE.
      'Malnutrition Admissions
      'Added to convert historical admission data to the definition used by IFs.
      Dim samAdmit As IDictionary(Of String, Single?) = New Dictionary(Of String, Single?)

      If context.HistoricMode Then
         For Each item In context.GetSlice("SeriesMalnChilSAMAdmission", "Earliest").Select(Function(s) New With {Key .Key = s.Key, Key .Value = s.Value})
            ' A missing value becomes -9999 and is summed along with the reported values. A
            ' region's total is negative when these outweigh the real figures.
            samAdmit.Add(item.Key, item.Value.GetValueOrDefault(-9999))
         Next
      Else
         For Each item In context.GetSlice("SeriesMalnChilSAMAdmission", BaseYear, CoalescePolicy.Null).Select(Function(s) New With {Key .Key = s.Key, Key .Value = s.Value})
            samAdmit.Add(item.Key, item.Value.GetValueOrDefault(-9999))
         Next
      End If

      ' The inner join drops series keys that are absent from Regionalization.
      Dim admissions = (From s In samAdmit
                        Join r In context.Regionalization On s.Key Equals r.Key
                     ).GroupBy(
                        Function(c) c.r.Value,
                        Function(c) c.s.Value,
                        Function(RegionId, data) New With {Key .RegionId = RegionId, Key .Data = data}
                     ).
                     ToDictionary(
                           Function(grp) grp.RegionId,
                           Function(grp) grp.Data.Sum(Function(v) v.Value))

      ' Regions with no joined entries keep whatever SAMADMISSION already held.
      For Each kv In admissions
         SAMADMISSION(kv.Key) = kv.Value
      Next

      ' GroupIDCodesEnum1 is deferred, so it is enumerated by each Contains call and must stay
      ' inside this Using block.
      Using db As New IFsContext()
         'Let's create complete lists of countries in the OECD group
         Dim GroupIDCodesEnum1 = (From GI In db.GroupIDNewFull
                                  Join G In db.GroupingFull On GI.GroupNum Equals G.GroupId
                                  Where GI.GroupName = "OECD"
                                  Order By G.RegionId
                                  Select New With {Key .Key = G.RegionId, Key .Value = G.RegionName}).AsEnumerable()

         For regNum As Integer = 1 To NR
            'Here we limit the exercise to OECD countries, so we keep the low existing  SAM admission
            If SAMADMISSION(regNum) < 0 Then

               ' Anonymous types with Key fields compare by value, so a region matches only if
               ' both its id and its GRPS(1) name equal an OECD row.
               If (GroupIDCodesEnum1.Contains(New With {Key .Key = regNum, Key .Value = GRPS(1, regNum)}) OrElse
                   MALNCHPSAM(regNum) < 0.05) Then
                  ' A missing value gets 100 for OECD members or when prevalence is below 0.05,
                  ' and 0 otherwise.
                  SAMADMISSION(regNum) = 100
               Else
                  'This  value is assigned to each kid(I.E. person in the malnoch) .we need at regional level a value allowing to reconstruct the total admission 
                  SAMADMISSION(regNum) = 0
               End If
            Else
               ' For example, admissions of 5000 become 5. With MALNCHPSAM 2, POP0TO5 100,
               ' SAMAVERTED 50 and adj 1, the denominator is 2+2.5 = 4.5, giving 111, which is
               ' capped to 100 below.
               SAMADMISSION(regNum) = (SAMADMISSION(regNum) / 1000 / (malnchpsamadj * ((MALNCHPSAM(regNum) / 100 * POP0TO5(regNum)) + (SAMADMISSION(regNum) / 1000 * SAMAVERTED(regNum) / 100)))) * 100
               'hint : if MALNCHPSAMadj is eual to 1, The SAMADMISSION(i) value of MALNCHPSAM(regNum) can be lower than MALNCHSAMADMISSION(regNum)/1000  , not logical !
               'If we bring back  less than 100% of the admission SAM declared in the real world, it means that some people combine the right to come back
               ' as an outpatient and the decision not  to come. or inversely, at least for some time period some people do not come even in Outpatient because of lack  
               'of motivation of because a number of previously favorable conditions dont exist even in Outpatient.
               'All in actual world everybody is not  favorable  to people getting biological treatment even at decease treamtment level. If all people satisfying the heigth/age 
               'perscription were receiving a biological treatment and if this treatment was the issue for a lot of people, all people respecting this prescription should be out
               'of the sample, I.E. none should be malnutrtioned and  hungry any more.And obviously, this is not the case.
               'MALNCHPSAM is not a constant. In fact there is no general lower limit value of severe acute malnourished children.Statistically it is the value
               'acute daily malnourished in different places at different time, basically 5% (The percentage of kids having a GDD value less or equal to -3).This value
               'can be higher and lower than 5%, it is a not a constant value of part of the world population.
               'Reexamining the historical SAM admission conditional on the MALNCHPSAM at the SAM admission time as what happened in the being after the genenal nutriton
               'crisis of different kind and obvioulsy caused by civil war or population displacement or temperatures as well. At a point in time, A 100% coverage of t
               'he admission desinee is not necssasary the one to observe. SAMADMISSION needs to be adjusted depending this values of MALNCHPSAM(REgNum)
            End If
            'Checking SAMADMISSION(regnum)
            If SAMADMISSION(regNum) > 100 Then SAMADMISSION(regNum) = 100
            ' The final rate is always kept within 0 to 100.
            If SAMADMISSION(regNum) < 0 Then SAMADMISSION(regNum) = 0
         Next regNum
      End Using


   End Sub

End Module
