' Fills gaps in education input data for one country at a time. ReadEdDataExt sums one value from
' each of three year-indexed tables, searching around the first or base year. The FillIn routines
' count which enrolment, intake, transition and graduation figures are missing and pass them,
' ByRef, to the matching Impute routine. Net rates that come out above gross rates are pulled back
' using the survival rate. The two line-fit routines fill each missing grade of a country's
' grade-by-gender array with a straight line fitted to its known grades.
Imports IFs.Data

Imports NLog

Partial Public Module Education

   Partial Public Class EDUAggregator
      Inherits DefaultSumAggregator

#Region " Dictionaries "

      ''' <summary>
      ''' Keyed by country name and indexed (grade, gender). GradEnrFromLineFitSecLowr reads the
      ''' last primary grade from it, so the country's entry must be filled before that runs;
      ''' otherwise the Dictionary indexer throws.
      ''' </summary>
      Private CEdPriEnrGGrd As Dictionary(Of String, Single?(,)) ' An array of ONE of the inputs data fields

#End Region

#Region " Read Data and Handle Bad Values "


      ''' <summary>
      ''' This code reads Education variables. It searches the database for data specific to a time period around the Base Year - usually plus or minus 5 years.
      ''' For data extension, only the value the CLOSEST to Base year is used. If the closest has 0 or NA, then a NA value is returned.
      ''' </summary>
      ''' <remarks></remarks>
      Public Sub ReadEdDataExt(DataTbl As IDictionary(Of String, Single?()), years() As Int16, sCountryName As String, DataTblName As String,
                          DataTbl1 As IDictionary(Of String, Single?()), years1() As Int16,
                          DataTbl2 As IDictionary(Of String, Single?()), years2() As Int16,
                          ByRef VarData As Single?, cntx As IRebuildFacade,
                          Optional MaxVal As Single? = 100, Optional MinVal As Single? = 0,
                          Optional HistMaxval As Single? = 100, Optional HistMinval As Single? = 0,
                          Optional Proximity As Integer = 5, Optional HistProximity As Integer = 100, Optional UYr As Integer = 0)

         ' Nullable addition yields Nothing when any operand is Nothing, so the sum exists only if
         ' all three tables have a value. Nullable comparisons with Nothing are not True, so a
         ' missing result prints no warning. Out-of-range values are only reported, never clamped.
         ' Any exception is printed and swallowed, leaving VarData as last set.
         Try
            Dim Tyr1, Tyr2 As Integer

            Dim VarData1, VarData2 As Single?

            If cntx.HistoricMode Then
               UYr = 0
               VarData = getClosestYrVal(DataTbl, years, sCountryName, cntx.FirstYear, HistProximity, UYr)
               VarData1 = getClosestYrVal(DataTbl1, years1, sCountryName, cntx.FirstYear, HistProximity, Tyr1)
               VarData2 = getClosestYrVal(DataTbl2, years2, sCountryName, cntx.FirstYear, HistProximity, Tyr2)
               VarData = VarData + VarData1 + VarData2
               ' Discards the sum when the mean of UYr, Tyr1 and Tyr2 lies more than 3 from UYr.
               ' For example, 2010, 2010 and 2020 give a mean of 2013.33, which is above 2013, so
               ' the value is dropped.
               If ((UYr + Tyr1 + Tyr2) / 3 > UYr + 3) Or ((UYr + Tyr1 + Tyr2) / 3 < UYr - 3) Then
                  VarData = Nothing
               End If

               If VarData < HistMinval Then
                  Debug.Print("Education Pre-Processor Warning: Value for " & sCountryName & " in Table " & DataTblName & " is too Low; " & VarData)
               ElseIf VarData > HistMaxval Then
                  Debug.Print("Education Pre-Processor Warning: Value for " & sCountryName & " in Table " & DataTblName & " is too high; " & VarData)
               End If

            Else '   ' get most recent
               UYr = 0
               Dim Byr As Integer = BaseYear
               ' Each pass asks all three tables for year Byr and stops at the first year where
               ' all three answer.
               Do
                  VarData = getYearAroundOrRecent(DataTbl, years, sCountryName, getMR(DataTbl, years, sCountryName), Byr, False, 2, UYr)
                  VarData1 = getYearAroundOrRecent(DataTbl1, years1, sCountryName, getMR(DataTbl1, years1, sCountryName), Byr, False, 2, UYr)
                  VarData2 = getYearAroundOrRecent(DataTbl2, years2, sCountryName, getMR(DataTbl2, years2, sCountryName), Byr, False, 2, UYr)
                  VarData = VarData + VarData1 + VarData2
                  If VarData IsNot Nothing Then
                     UYr = Byr
                     Exit Do
                  End If
                  ' The search order with Proximity 5 is: BaseYear, then BaseYear-1 down to
                  ' BaseYear-6, then BaseYear+1 up to BaseYear+6. The loop exits after BaseYear+6
                  ' fails.
                  If Byr < BaseYear - Proximity Then Byr = BaseYear + 1 Else If Byr > BaseYear + Proximity Then Exit Do Else If Byr > BaseYear Then Byr = Byr + 1 Else Byr = Byr - 1
               Loop

               If VarData < MinVal Then
                  Debug.Print("Education Pre-Processor Warning: Value for " & sCountryName & " in Table " & DataTblName & " is too Low; " & VarData)
               ElseIf VarData > MaxVal Then
                  Debug.Print("Education Pre-Processor Warning: Value for " & sCountryName & " in Table " & DataTblName & " is too high; " & VarData)
               End If

            End If
         Catch ex As System.Exception
            Debug.Print("Error in Educ PPc: ReadEdData " & ex.Message)
         End Try

      End Sub

#End Region

#Region " Grade Enrolment Extension "

      ''' <summary>
      ''' gndr 1 and 2 select the M and F suffixed series; any other value selects the T series.
      ''' </summary>
      Private Sub GradEnrFromLineFit(GradeEnr As Dictionary(Of String, Single?(,)), sCountryName As String, gndr As Integer)

         Dim regin As New RegressionObject

         Dim EdPriSurvRate, EdPriCR As Single?

         If gndr = 1 Then
            EdPriSurvRate = CEDPRISURM(sCountryName)   ' from historic data
            EdPriCR = CEdPriCRM(sCountryName)
         Else
            If gndr = 2 Then
               EdPriSurvRate = CEDPRISURF(sCountryName)   ' from historic data
               EdPriCR = CEdPriCRF(sCountryName)
            Else
               EdPriSurvRate = CEDPRISURT(sCountryName)    ' from historic data ... these are total values not gender specific
               EdPriCR = CEdPriCRT(sCountryName)
            End If
         End If


         ' When the last primary grade is missing, it is seeded from the completion rate. A
         ' per-grade dropout is taken from survival over len-1 transitions, with a floor of 0.005.
         ' Example: survival 81 and length 3 give 1 - 0.81^(1/2) = 0.1, so a completion rate of 90
         ' becomes 90/0.9 = 100.
         If GradeEnr(sCountryName)(CEdprilen(sCountryName), gndr) Is Nothing Then
            Dropoutrate = AMAX(0.005, 1 - (EdPriSurvRate.GetValueOrDefault(0) / 100) ^ (1 / (CEdprilen(sCountryName) - 1)))
            GradeEnr(sCountryName)(CEdprilen(sCountryName), gndr) = EdPriCR / (1 - Dropoutrate)
         End If

         ' A degree-1 fit through every known grade K. regin(0) is used as the intercept and
         ' regin(1) as the slope. Only Nothing entries are overwritten. For example, with grade 1
         ' = 100 and grade 3 = 90, grade 2 becomes 95.
         With regin
            .Init()
            .Degree = 1
            Dim N As Integer = 0
            For K As Integer = 1 To CEdprilen(sCountryName)
               If GradeEnr(sCountryName)(K, gndr) IsNot Nothing Then
                  .XYAdd(K, GradeEnr(sCountryName)(K, gndr))
                  N += 1
               End If
            Next
            Dim C As Double = regin(0)
            Dim B As Double = regin(1)

            Dim EV As Single
            For K As Integer = 1 To CEdprilen(sCountryName)
               If GradeEnr(sCountryName)(K, gndr) Is Nothing Then
                  EV = C + B * K
                  GradeEnr(sCountryName)(K, gndr) = EV
               End If
            Next

         End With

      End Sub

      ''' <summary>
      ''' Follows the same pattern as GradEnrFromLineFit, but seeds the last lower-secondary grade
      ''' from the graduation rate.
      ''' </summary>
      Private Sub GradEnrFromLineFitSecLowr(GradeEnr As Dictionary(Of String, Single?(,)), sCountryName As String, gndr As Integer)

         Dim regin As New RegressionObject
         Dim B1 As Single?
         Dim N As Integer
         Dim GrossEnrol, GrossLenCycl, NetIntake, WD As Single?

         If gndr = 1 Then
            ' The net intake is the graduation figure times 100, divided by the last-grade primary
            ' enrolment, times the transition rate, capped at 100. WD is the non-vocational share,
            ' (100 - vocational)/100.
            GrossEnrol = 100 * CEDSECLowrGRateM(sCountryName)
            GrossLenCycl = GrossEnrol / CEdPriEnrGGrd(sCountryName)(CEdprilen(sCountryName), gndr)
            NetIntake = Amin(100, GrossLenCycl * CEDSECLowrTRANM(sCountryName))
            B1 = CEDSECLowrGRateM(sCountryName)
            WD = (100 - CEdSecLowrVocM(sCountryName)) / 100
         ElseIf gndr = 2 Then
            GrossEnrol = 100 * CEDSECLowrGRateF(sCountryName)
            GrossLenCycl = GrossEnrol / CEdPriEnrGGrd(sCountryName)(CEdprilen(sCountryName), gndr)
            NetIntake = Amin(100, GrossLenCycl * CEDSECLowrTRANF(sCountryName))
            B1 = CEDSECLowrGRateF(sCountryName)
            WD = (100 - CEdSecLowrVocF(sCountryName)) / 100
         Else
            GrossEnrol = 100 * CEDSECLowrGRateT(sCountryName)
            GrossLenCycl = GrossEnrol / CEdPriEnrGGrd(sCountryName)(CEdprilen(sCountryName), gndr)
            NetIntake = Amin(100, GrossLenCycl * CEDSECLowrTRANT(sCountryName))
            B1 = CEDSECLowrGRateT(sCountryName)
            ' The total case has no vocational series of its own, so it uses the F series, clamped
            ' to 0..1.
            WD = AMAX(CSng(0), Amin(CSng(1), (100 - CEdSecLowrVocF(sCountryName)) / 100))       ' Only have female data for vocational dataset
         End If

         ' The dropout exponent here is 1/len rather than the primary routine's 1/(len-1).
         ' Example: net intake 81 and length 2 give dropout 0.1, so B1 = 45 with WD = 0.8 seeds
         ' 36/0.9 = 40.
         If GradeEnr(sCountryName)(CEdseclowrlen(sCountryName), gndr) Is Nothing Then
            Dropoutrate = AMAX(0.005, 1 - (NetIntake / 100) ^ (1 / CEdseclowrlen(sCountryName)))
            GradeEnr(sCountryName)(CEdseclowrlen(sCountryName), gndr) = (B1 * WD) / (1 - Dropoutrate)
         End If

         With regin
            .Init()
            .Degree = 1
            N = 0
            For K As Integer = 1 To CEdseclowrlen(sCountryName)
               If GradeEnr(sCountryName)(K, gndr) IsNot Nothing Then
                  .XYAdd(K, GradeEnr(sCountryName)(K, gndr))
                  N += 1
               End If
            Next
            Dim C As Double = regin(0)
            Dim B As Double = regin(1)

            Dim EV As Single
            For K As Integer = 1 To CEdseclowrlen(sCountryName)
               If GradeEnr(sCountryName)(K, gndr) Is Nothing Then
                  EV = C + B * K
                  GradeEnr(sCountryName)(K, gndr) = EV
               End If
            Next

         End With


      End Sub

#End Region

#Region " Missing Data (Enrolment Ext)"

      Public Sub FillInEdSecLowrGross(ByRef Transition As Single?, ByRef Enrol As Single?, ByRef GradRate As Single?, lencycle As Single?, sCountryName As String, gndrInd As Integer,
                                  MaxTran As Single?, MinTran As Single?, MaxEnrl As Single?, MinEnrl As Single?, MaxGrad As Single?, MinGrad As Single?,
                                      ByRef Transition_Imputed As Boolean?, ByRef Enroll_Imputed As Boolean?, ByRef GradRate_Imputed As Boolean?, cntx As IRebuildFacade)
         ' Counts how many of the three ByRef inputs are Nothing. The imputed flags record which
         ' ones were missing on entry, whether or not imputation succeeds.
         Dim loopvar As Integer

         Try
            If Transition Is Nothing Then
               loopvar += 1
               Transition_Imputed = True
            Else
               Transition_Imputed = False
            End If
            If Enrol Is Nothing Then
               loopvar += 1
               Enroll_Imputed = True
            Else
               Enroll_Imputed = False
            End If
            If GradRate Is Nothing Then
               loopvar += 1
               GradRate_Imputed = True
            Else
               GradRate_Imputed = False
            End If

            ' A count of 0 falls through every Case and leaves the inputs untouched.
            Select Case loopvar
               Case 1
                  FillIn_One_Missing_SecLowr(Transition, Enrol, GradRate, lencycle, sCountryName, gndrInd, MaxTran, MinTran, MaxEnrl, MinEnrl, MaxGrad, MinGrad, cntx)
               Case 2
                  If Transition Is Nothing And GradRate Is Nothing Then
                     ' Transition and graduation are missing, but Enrolment is given.
                     ImputeSecLowrTransition(sCountryName, gndrInd, Transition, MaxTran, MinTran, cntx)
                     ' MaxGrad is ByVal, so this cap affects only the call below. It keeps the
                     ' graduation rate at least 1 below enrolment, with a floor of 1. For example,
                     ' Enrol 60 gives a cap of 59, and Enrol 1.5 gives 1.
                     MaxGrad = Amin(AMAX(1, Enrol - 1), MaxGrad)
                     ImputeSecLowrGradRate(sCountryName, gndrInd, GradRate, MaxGrad, MinGrad, cntx)
                  Else
                     ' Here Enrol and one other value are missing. Enrol is imputed first, which
                     ' leaves exactly one gap for FillIn_One_Missing_SecLowr.
                     ImputeSecLowrEnrol(sCountryName, gndrInd, Enrol, MaxEnrl, MinEnrl, cntx)
                     FillIn_One_Missing_SecLowr(Transition, Enrol, GradRate, lencycle, sCountryName, gndrInd, MaxTran, MinTran, MaxEnrl, MinEnrl, MaxGrad, MinGrad, cntx)
                  End If

               Case 3
                     ' With nothing to anchor on, each value is imputed on its own from the
                     ' country and gender alone.
                     ImputeSecLowrEnrol(sCountryName, gndrInd, Enrol, MaxEnrl, MinEnrl, cntx)
                     ImputeSecLowrTransition(sCountryName, gndrInd, Transition, MaxTran, MinTran, cntx)
                     ImputeSecLowrGradRate(sCountryName, gndrInd, GradRate, MaxGrad, MinGrad, cntx)
            End Select
            

         Catch ex As Exception
            Debug.Print("Error in Educ PPc: FillInEdSecLowrGross - " & sCountryName & " " & ex.Message)
         End Try

      End Sub

      Public Sub FillInEdPriNet(ByRef IntakeNet As Single?, ByRef IntakeGross As Single?, ByRef EnrolNet As Single?, EnrolGross As Single?, Survival As Single?, lencycle As Single?,
                                sCountryName As String, gndrInd As Integer, ByRef IntakeNet_Imputed As Boolean, ByRef EnrolNet_Imputed As Boolean, cntx As IRebuildFacade)

         Try
            'Fill in net gross ratio using either net or gross values
            If EnrolNet Is Nothing Then
               ' The 100 and 5 are passed where the other Impute calls pass their maximum and
               ' minimum.
               ImputePriEnrollNet(sCountryName, gndrInd, EnrolNet, 100, 5, cntx)
               EnrolNet_Imputed = True
            Else
               EnrolNet_Imputed = False

            End If

            ' A net figure above gross is replaced and flagged as imputed, whatever its source.
            ' Example: gross 95 and survival 80 give 95 - 0.5*20 = 85. If Survival is Nothing,
            ' EnrolNet becomes Nothing.
            If EnrolNet > EnrolGross Then
               EnrolNet = EnrolGross - 0.5 * (100 - Survival)
               EnrolNet_Imputed = True
            End If

            If IntakeNet Is Nothing Then
               ImputePriIntakeNet(sCountryName, gndrInd, IntakeNet, 100, 5, cntx)
               IntakeNet_Imputed = True
            Else
               IntakeNet_Imputed = False

            End If


            ' An imputed net intake above gross is lowered by 0.75 times the non-surviving share,
            ' so gross 100 with survival 80 gives 85. An observed value is instead set equal to
            ' gross, with a warning.
            If IntakeNet > IntakeGross Then
               If IntakeNet_Imputed Then
                  IntakeNet = IntakeGross - 0.75 * (100 - Survival)
               Else
                  Debug.Print("Education Pre-Processor Warning: Value for Net Intake (Ext) rate is greater than Gross Intake Rate. Setting net intake to the same value as gross. Country " & sCountryName)
                  IntakeNet = IntakeGross
               End If

            End If

         Catch ex As Exception
            Debug.Print("Error in Educ PPc: FillInEdPriNet - " & sCountryName & " " & ex.Message)
         End Try


      End Sub

      ' This subroutine attempts to fill in one missing value from the 3 key variables for Sec Lowr: Transition, Enrolment, Graduation Rate
      Public Sub FillIn_One_Missing_SecLowr(ByRef Transition As Single?, ByRef Enrol As Single?, ByRef GradRate As Single?, lencycle As Single?,
                                          sCountryName As String, gndrInd As Integer,
                                          MaxTran As Single?, MinTran As Single?, MaxEnrl As Single?, MinEnrl As Single?, MaxGrad As Single?, MinGrad As Single?, cntx As IRebuildFacade)

         ' Only the first missing value in the order Transition, GradRate is imputed. If neither
         ' is missing, Enrol is imputed whether or not it already holds a value.
         If Transition Is Nothing Then
            ImputeSecLowrTransition(sCountryName, gndrInd, Transition, MaxTran, MinTran, cntx)
         ElseIf GradRate Is Nothing Then
            ImputeSecLowrGradRate(sCountryName, gndrInd, GradRate, MaxGrad, MinGrad, cntx)
         Else
            ImputeSecLowrEnrol(sCountryName, gndrInd, Enrol, MaxEnrl, MinEnrl, cntx)
         End If

      End Sub

#End Region


   End Class

End Module
