' Imputes missing primary and lower-secondary education indicators for one country and gender by
' reading a value off a named XY table function, using the country's GDP per capita (PPP) as the x
' value. Each Impute method builds the function name from cntx.HistoricMode and the gender code
' (1, 2 or NGender), passes CGDPPCP(sCountryName) to XYTABL, and clamps the result into its
' Min/Max bounds. For primary schooling, FillInEdPriGross works out which of intake, enrollment
' and survival are missing and flags them. It then mixes table imputation with the Adjust_
' methods, which derive one value from the other two and the cycle length. Errors are caught
' inside each method and only printed, so a ByRef output keeps whatever it held when the failure
' happened.
Option Strict Off
Imports System.Math

Imports IFs.Data

Partial Public Module Education

Partial Public Class EDUAggregator
  Inherits DefaultSumAggregator


  ''' <summary>
  ''' Country name to GDP per capita (PPP), the x value for every table lookup below. A country
  ''' missing from the dictionary makes the indexer throw; inside an Impute method that exception is
  ''' caught and only printed.
  ''' </summary>
  Private Property CGDPPCP As IDictionary(Of String, Single?)


  ''' <summary>
  ''' Imputes lower-secondary gross enrollment. Historic mode uses fixed-year function names;
  ''' otherwise the name embeds BaseYear and is passed through getFunctionNameYrOrMstRct before the
  ''' lookup.
  ''' </summary>
  Public Sub ImputeSecLowrEnrol(sCountryName As String, gndr As Integer, ByRef Enrol As Single?, MaxEnrl As Single?, MinEnrl As Single?, cntx As IRebuildFacade)
    Try
      Dim vFuncImputed As String
      Dim SingleVariable As Single
      ' In historic mode, a gender code other than 1, 2 or NGender skips XYTABL, so SingleVariable
      ' stays 0 and the result is 0 clamped into [MinEnrl, MaxEnrl].
      If cntx.HistoricMode Then
        If gndr = 1 Then
          vFuncImputed = "GDP/Capita (PPP) Versus Secondary Lower Gross Enrollment Rate Male (2000)"
          XYTABL(vFuncImputed,
                   CGDPPCP(sCountryName), SingleVariable, cntx)
        ElseIf gndr = 2 Then
          vFuncImputed = "GDP/Capita (PPP) Versus Secondary Lower Gross Enrollment Rate Female (2000)"
          XYTABL(vFuncImputed,
                   CGDPPCP(sCountryName), SingleVariable, cntx)
        ElseIf gndr = NGender Then
          vFuncImputed = "GDP/Capita (PPP) Versus Secondary Lower Gross Enrollment Rate Total (2000)"
          XYTABL(vFuncImputed,
                   CGDPPCP(sCountryName), SingleVariable, cntx)
        End If
      Else
        If gndr = 1 Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Secondary Lower Gross Enrollment Rate Male (" & BaseYear & ") Log"
        ElseIf gndr = 2 Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Secondary Lower Gross Enrollment Rate Female (" & BaseYear & ") Log"
        ElseIf gndr = NGender Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Secondary Lower Gross Enrollment Rate Total (" & BaseYear & ") Log"
        End If
        ' The name is rewritten by getFunctionNameYrOrMstRct using BaseYear and cntx, and XYTABL
        ' is called with whatever name it returns.
        vFuncImputed = getFunctionNameYrOrMstRct(vFuncImputed, BaseYear, cntx)
        XYTABL(vFuncImputed,
                 CGDPPCP(sCountryName), SingleVariable, cntx)
      End If
      ' AMAX applies the floor first, then Amin applies the ceiling. For example, with MinEnrl 10,
      ' MaxEnrl 120 and a lookup of 135, the result is 120.
      Enrol = Amin(MaxEnrl, AMAX(MinEnrl, SingleVariable))
    Catch ex As Exception
      ' Debug.Print only runs in Debug builds, so in Release a failure leaves Enrol unchanged with
      ' no trace.
      Debug.Print("Error in Educ PPc: ImputeSecLowrEnrol " & ex.Message)
    End Try
  End Sub
  ''' <summary>
  ''' Same structure as ImputeSecLowrEnrol, for the primary to lower-secondary transition rate. Here
  ''' the historic names also use the PPP 2011 log functions, but with a fixed year.
  ''' </summary>
  Public Sub ImputeSecLowrTransition(sCountryName As String, gndr As Integer, ByRef Transition As Single?, MaxTran As Single?, MinTran As Single?, cntx As IRebuildFacade)
    Try
      Dim vFuncImputed As String
      Dim SingleVariable As Single
      If cntx.HistoricMode Then
        If gndr = 1 Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Transition From Primary to Lower Sec Male (2000) Log"
          XYTABL(vFuncImputed,
                   CGDPPCP(sCountryName), SingleVariable, cntx)
        ElseIf gndr = 2 Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Transition From Primary to Lower Sec Female (2000) Log"
          XYTABL(vFuncImputed,
                   CGDPPCP(sCountryName), SingleVariable, cntx)
        ElseIf gndr = NGender Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Transition From Primary to Lower Sec Total (2000) Log"
          XYTABL(vFuncImputed,
                   CGDPPCP(sCountryName), SingleVariable, cntx)
        End If
      Else
        If gndr = 1 Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Transition From Primary to Lower Sec Male (" & BaseYear & ") Log"
        ElseIf gndr = 2 Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Transition From Primary to Lower Sec Female (" & BaseYear & ") Log"
        ElseIf gndr = NGender Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Transition From Primary to Lower Sec Total (" & BaseYear & ") Log"
        End If
        vFuncImputed = getFunctionNameYrOrMstRct(vFuncImputed, BaseYear, cntx)
        XYTABL(vFuncImputed,
                 CGDPPCP(sCountryName), SingleVariable, cntx)
      End If
      ' The clamp is applied after either branch. An unmatched gender in historic mode therefore
      ' clamps the default 0.
      Transition = Amin(MaxTran, AMAX(MinTran, SingleVariable))
    Catch ex As Exception
      Debug.Print("Error in Educ PPc: ImputeSecLowrTransition " & ex.Message)
    End Try
  End Sub
  ''' <summary>
  ''' Lower-secondary graduation rate. The historic functions are tied to a fixed year, while the
  ''' non-historic names use BaseYear.
  ''' </summary>
  Public Sub ImputeSecLowrGradRate(sCountryName As String, gndr As Integer, ByRef GradRate As Single?, MaxGrad As Single?, MinGrad As Single?, cntx As IRebuildFacade)
    Try
      Dim vFuncImputed As String
      Dim SingleVariable As Single
      If cntx.HistoricMode Then
        If gndr = 1 Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Secondary Lower Graduation Rate, All, Male (2008) Log"
          XYTABL(vFuncImputed,
                   CGDPPCP(sCountryName), SingleVariable, cntx)
        ElseIf gndr = 2 Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Secondary Lower Graduation Rate, All, Female (2008) Log"
          XYTABL(vFuncImputed,
                   CGDPPCP(sCountryName), SingleVariable, cntx)
        ElseIf gndr = NGender Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Secondary Lower Graduation Rate, All, Total (2008) Log"
          XYTABL(vFuncImputed,
                   CGDPPCP(sCountryName), SingleVariable, cntx)
        End If
      Else
        If gndr = 1 Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Secondary Lower Graduation Rate, All, Male (" & BaseYear & ") Log"
        ElseIf gndr = 2 Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Secondary Lower Graduation Rate, All, Female (" & BaseYear & ") Log"
        ElseIf gndr = NGender Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Secondary Lower Graduation Rate, All, Total (" & BaseYear & ") Log"
        End If
        vFuncImputed = getFunctionNameYrOrMstRct(vFuncImputed, BaseYear, cntx)
        XYTABL(vFuncImputed,
                 CGDPPCP(sCountryName), SingleVariable, cntx)
      End If
      GradRate = Amin(MaxGrad, AMAX(MinGrad, SingleVariable))
    Catch ex As Exception
      Debug.Print("Error in Educ PPc: ImputeSecLowrGradRate " & ex.Message)
    End Try
  End Sub
  ''' <summary>
  ''' Primary net intake rate. Unlike its siblings, it writes the raw lookup into PriIntakeNet first
  ''' and clamps afterwards. So an unmatched gender in historic mode clamps the caller's incoming
  ''' value rather than 0.
  ''' </summary>
  Public Sub ImputePriIntakeNet(sCountryName As String, gndr As Integer, ByRef PriIntakeNet As Single?, MaxVal As Single?, MinVal As Single?, cntx As IRebuildFacade)
    Try
      Dim vFuncImputed As String
      Dim SingleVariable As Single
      If cntx.HistoricMode Then
        If gndr = 1 Then
          vFuncImputed = "GDP/Capita (PPP) Versus Primary Net Intake Rate Male(1995)"
          XYTABL(vFuncImputed,
                 CGDPPCP(sCountryName), SingleVariable, cntx)
          PriIntakeNet = SingleVariable
        ElseIf gndr = 2 Then
          vFuncImputed = "GDP/Capita (PPP) Versus Primary Net Intake Rate Female(1995)"
          XYTABL(vFuncImputed,
                 CGDPPCP(sCountryName), SingleVariable, cntx)
          PriIntakeNet = SingleVariable
        ElseIf gndr = NGender Then
          vFuncImputed = "GDP/Capita (PPP) Versus Primary Net Intake Rate Total(1995)"
          XYTABL(vFuncImputed,
                 CGDPPCP(sCountryName), SingleVariable, cntx)
          PriIntakeNet = SingleVariable
        End If
      Else
        ' The year in these non-historic names is the literal in the string, not BaseYear,
        ' although BaseYear is still passed to getFunctionNameYrOrMstRct below.
        If gndr = 1 Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Primary Net Intake Rate Male (2021) Log"
        ElseIf gndr = 2 Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Primary Net Intake Rate Female (2021) Log"
        ElseIf gndr = NGender Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Primary Net Intake Rate Total (2021) Log"
        End If
        vFuncImputed = getFunctionNameYrOrMstRct(vFuncImputed, BaseYear, cntx)
        XYTABL(vFuncImputed,
                 CGDPPCP(sCountryName), SingleVariable, cntx)
        PriIntakeNet = SingleVariable
      End If
      ' The clamp works on the ByRef value itself, so it also bounds a value that was never looked
      ' up.
      PriIntakeNet = Amin(MaxVal, AMAX(MinVal, PriIntakeNet))
    Catch ex As Exception
      Debug.Print("Error in Educ PPc: ImputePriIntakeNet - " & sCountryName & " " & ex.Message)
    End Try
  End Sub
  ''' <summary>
  ''' Primary gross enrollment. FillInEdPriGross calls it whenever enrollment is among two or three
  ''' missing values. Its output then feeds Adjust_Intake or FillIn_One_Missing_Pri.
  ''' </summary>
  Public Sub ImputePriEnrol(sCountryName As String, gndr As Integer, ByRef Enrol As Single?, MaxEnrl As Single?, MinEnrl As Single?, cntx As IRebuildFacade)
    Try
      Dim vFuncImputed As String
      Dim SingleVariable As Single
      If cntx.HistoricMode Then
        If gndr = 1 Then
          vFuncImputed = "GDP/Capita (PPP) Versus Primary Gross Enrollment Male (1970)"
          XYTABL(vFuncImputed,
                   CGDPPCP(sCountryName), SingleVariable, cntx)
        ElseIf gndr = 2 Then
          vFuncImputed = "GDP/Capita (PPP) Versus Primary Gross Enrollment Female (1970)"
          XYTABL(vFuncImputed,
                   CGDPPCP(sCountryName), SingleVariable, cntx)
        ElseIf gndr = NGender Then
          vFuncImputed = "GDP/Capita (PPP) Versus Primary Gross Enrollment Total (1970)"
          XYTABL(vFuncImputed,
                   CGDPPCP(sCountryName), SingleVariable, cntx)
        End If
      Else
        If gndr = 1 Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Primary Gross Enrollment Rate Male (" & BaseYear & ") Log"
        ElseIf gndr = 2 Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Primary Gross Enrollment Rate Female (" & BaseYear & ") Log"
        ElseIf gndr = NGender Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Primary Gross Enrollment Rate Total (" & BaseYear & ") Log"
        End If
        vFuncImputed = getFunctionNameYrOrMstRct(vFuncImputed, BaseYear, cntx)
        XYTABL(vFuncImputed,
                 CGDPPCP(sCountryName), SingleVariable, cntx)
      End If
      Enrol = Amin(MaxEnrl, AMAX(MinEnrl, SingleVariable))
    Catch ex As Exception
      Debug.Print("Error in Educ PPc: ImputePriEnrol " & ex.Message)
    End Try
  End Sub
  ''' <summary>
  ''' Primary net enrollment rate, imputed independently of the intake/enrollment/survival triple
  ''' handled by FillInEdPriGross.
  ''' </summary>
  Public Sub ImputePriEnrollNet(sCountryName As String, gndr As Integer, ByRef PriEnrollNet As Single?, MaxVal As Single?, MinVal As Single?, cntx As IRebuildFacade)
    Try
      Dim vFuncImputed As String
      Dim SingleVariable As Single
      If cntx.HistoricMode Then
        If gndr = 1 Then
          vFuncImputed = "GDP/Capita (PPP) Versus Primary Net Enrollment Male (1970)"
          XYTABL(vFuncImputed,
                 CGDPPCP(sCountryName), SingleVariable, cntx)
        ElseIf gndr = 2 Then
          vFuncImputed = "GDP/Capita (PPP) Versus Primary Net Enrollment Female (1970)"
          XYTABL(vFuncImputed,
                 CGDPPCP(sCountryName), SingleVariable, cntx)
        ElseIf gndr = NGender Then
          vFuncImputed = "GDP/Capita (PPP) Versus Primary Net Enrollment Total (1970)"
          XYTABL(vFuncImputed,
                 CGDPPCP(sCountryName), SingleVariable, cntx)
        End If
      Else
        If gndr = 1 Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Primary Net Enrollment Rate Male (" & BaseYear & ") Log"
        ElseIf gndr = 2 Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Primary Net Enrollment Rate Female (" & BaseYear & ") Log"
        ElseIf gndr = NGender Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Primary Net Enrollment Rate Total (" & BaseYear & ") Log"
        End If
        vFuncImputed = getFunctionNameYrOrMstRct(vFuncImputed, BaseYear, cntx)
        XYTABL(vFuncImputed,
                 CGDPPCP(sCountryName), SingleVariable, cntx)
      End If
      PriEnrollNet = Amin(MaxVal, AMAX(MinVal, SingleVariable))
    Catch ex As Exception
      Debug.Print("Error in Educ PPc: ImputePriEnrollNet - " & sCountryName & " " & ex.Message)
    End Try
  End Sub
  ''' <summary>
  ''' Fills the missing members of the primary triple (intake, gross enrollment, survival) in place.
  ''' The three *_Imputed flags record which were missing on entry, whether they are later looked up
  ''' or derived.
  ''' </summary>
  Public Sub FillInEdPriGross(ByRef Intake As Single?, ByRef Enrol As Single?, ByRef Survival As Single?,
                              lencycle As Single?, sCountryName As String, gndrInd As Integer,
                              MaxIntk As Single?, MinIntk As Single?, MaxEnrl As Single?, MinEnrl As Single?,
                              MaxSurv As Single?, MinSurv As Single?,
                              ByRef Intake_Imputed As Boolean, ByRef Enroll_Imputed As Boolean, ByRef Surv_Imputed As Boolean, cntx As IRebuildFacade)
    ' Missing_Count starts at 0. With nothing missing, no Case matches, so the three values are
    ' left untouched and all flags are False.
    Dim Missing_Count As Integer
    Try
      If Not Intake.HasValue Then
        Missing_Count = Missing_Count + 1
        Intake_Imputed = True
      Else
        Intake_Imputed = False
      End If
      If Not Enrol.HasValue Then
        Missing_Count = Missing_Count + 1
        Enroll_Imputed = True
      Else
        Enroll_Imputed = False
      End If
      If Not Survival.HasValue Then
        Missing_Count = Missing_Count + 1
        Surv_Imputed = True
      Else
        Surv_Imputed = False
      End If
      ' Table imputation fills as many values as needed until exactly two are known, then one
      ' Adjust_ method derives the last from them and lencycle.
      Select Case Missing_Count
        Case 1
          FillIn_One_Missing_Pri(Intake, Enrol, Survival, lencycle, sCountryName, gndrInd, MaxIntk, MinIntk, MaxEnrl, MinEnrl, MaxSurv, MinSurv, cntx)

        ' Intake cannot be derived without survival, so when both are missing survival is looked
        ' up first, then intake is solved from survival and enrollment.
        Case 2
          'Have to get Survival to get other value
          If Not Intake.HasValue And Not Survival.HasValue Then
            ImputePriSurvival(sCountryName, gndrInd, Survival, MaxSurv, MinSurv, cntx)
            Adjust_Intake(lencycle, Survival, Enrol, Intake, MaxIntk, MinIntk)
          Else
            ' Here enrollment is missing along with either intake or survival. Enrollment is
            ' imputed first, which leaves exactly one gap for FillIn_One_Missing_Pri.
            ImputePriEnrol(sCountryName, gndrInd, Enrol, MaxEnrl, MinEnrl, cntx)
            FillIn_One_Missing_Pri(Intake, Enrol, Survival, lencycle, sCountryName, gndrInd, MaxIntk, MinIntk, MaxEnrl, MinEnrl, MaxSurv, MinSurv, cntx)
          End If
        ' All three are missing: enrollment and survival come from the tables, and intake is
        ' derived so the three stay consistent through CalcIntakeFromSurvEnr.
        Case 3
          ImputePriEnrol(sCountryName, gndrInd, Enrol, MaxEnrl, MinEnrl, cntx)
          ImputePriSurvival(sCountryName, gndrInd, Survival, MaxSurv, MinSurv, cntx)
          Adjust_Intake(lencycle, Survival, Enrol, Intake, MaxIntk, MinIntk)

      End Select
    Catch ex As Exception
      Debug.Print("Error in Educ PPc: FillInEdPriGross - " & sCountryName & " " & ex.Message)
    End Try
  End Sub
  ''' <summary>
  ''' Primary survival rate lookup. It is private and used only by the fill-in logic in this class.
  ''' </summary>
  Private Sub ImputePriSurvival(sCountryName As String, gndr As Integer, ByRef Survival As Single?, MaxSurv As Single?, MinSurv As Single?, ByRef cntx As IRebuildFacade)
    Try
      Dim vFuncImputed As String
      Dim SingleVariable As Single
      If cntx.HistoricMode Then
        If gndr = 1 Then
          vFuncImputed = "GDP/Capita (PPP) Versus Primary Survival Rate Male(1970)"
          XYTABL(vFuncImputed,
                      CGDPPCP(sCountryName), SingleVariable, cntx)
        ElseIf gndr = 2 Then
          vFuncImputed = "GDP/Capita (PPP) Versus Primary Survival Rate Female(1970)"
          XYTABL(vFuncImputed,
                 CGDPPCP(sCountryName), SingleVariable, cntx)
        ElseIf gndr = NGender Then
          vFuncImputed = "GDP/Capita (PPP) Versus Primary Survival Rate Total(1970)"
          XYTABL(vFuncImputed,
                 CGDPPCP(sCountryName), SingleVariable, cntx)
        End If
        ' This assignment runs whatever the gender code, so an unmatched code in historic mode
        ' yields 0 before clamping.
        Survival = SingleVariable
      Else
        If gndr = 1 Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Primary Survival Rate Male (" & BaseYear & ") Log"
        ElseIf gndr = 2 Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Primary Survival Rate Female (" & BaseYear & ") Log"
        ElseIf gndr = NGender Then
          vFuncImputed = "GDP/Capita (PPP 2011) Versus Primary Survival Rate Total (" & BaseYear & ") Log"
        End If
        vFuncImputed = getFunctionNameYrOrMstRct(vFuncImputed, BaseYear, cntx)
        XYTABL(vFuncImputed, CGDPPCP(sCountryName), SingleVariable, cntx)
        Survival = SingleVariable
      End If
      ' The same floor-then-ceiling clamp as the other lookups.
      Survival = Amin(MaxSurv, AMAX(MinSurv, Survival))
    Catch ex As Exception
      Debug.Print("Error in Educ PPc: ImputePriSurvival " & ex.Message)
    End Try
  End Sub
  ''' <summary>
  ''' Expects exactly one of the three values to be missing and checks intake, then survival.
  ''' Otherwise it recomputes enrollment, so calling it with all three present overwrites Enrol. It
  ''' has no Try of its own: a missing CGDPPCP key here propagates to the caller's handler.
  ''' </summary>
  Public Sub FillIn_One_Missing_Pri(ByRef Intake As Single?, ByRef Enrol As Single?, ByRef Survival As Single?,
                                lencycle As Single?, sCountryName As String, gndrInd As Integer,
                                MaxIntk As Single?, MinIntk As Single?, MaxEnrl As Single?, MinEnrl As Single?,
                                MaxSurv As Single?, MinSurv As Single?, cntx As IRebuildFacade)
    ' A missing intake is always derived, never looked up.
    If Not Intake.HasValue Then
      Adjust_Intake(lencycle, Survival, Enrol, Intake, MaxIntk, MinIntk)
    ElseIf Not Survival.HasValue Then
      'For survival, we need to make sure that there is no collapse with drop outs going negative, due to
      'IFS rules, enrollment greater than intake or because the imputed period is less than the life cycle
      'In this equation we get dropout rate - make sure is not less than negative (nneg)
      'enrollment is not more than intake, the life cycle is not less than imputed periods
      If CGDPPCP(sCountryName) > 5 AndAlso
          Enrol <= Intake Then
        ' Survival is derived from intake and enrollment only when GDP per capita exceeds 5 and
        ' enrollment does not exceed intake. If either test fails, or the GDP value is Nothing,
        ' the table lookup is used instead.
        Adjust_Survival(lencycle, Intake, Enrol, Survival, MaxSurv, MinSurv)
      Else
        ImputePriSurvival(sCountryName, gndrInd, Survival, MaxSurv, MinSurv, cntx)
      End If
    Else
      ' Reached when intake and survival are both present, so enrollment is derived from them.
      Adjust_Enrol(lencycle, Survival, Intake, Enrol, MaxEnrl, MinEnrl)
    End If
  End Sub
  ''' <summary>
  ''' Solves intake from survival, enrollment and cycle length. The trailing arguments 1, 0, 0 are
  ''' passed as given to CalcIntakeFromSurvEnr.
  ''' </summary>
  Public Sub Adjust_Intake(lencycle As Single?, Survival As Single?, Enrol As Single?, ByRef Intake As Single?, MaxIntk As Single?, MinIntk As Single?)
    Try
      ' The ceiling is applied to the raw result before the full floor-and-ceiling clamp on the
      ' next line.
      Intake = CSng(Amin(MaxIntk, CalcIntakeFromSurvEnr(lencycle, Survival, Enrol, 1, 0, 0)))
      Intake = AMAX(MinIntk, Amin(MaxIntk, Intake))
    Catch ex As Exception
      Debug.Print("Error in Educ PPc: Adjust_Intake " & ex.Message)
    End Try
  End Sub
  ''' <summary>
  ''' Converts the dropout rate implied by intake and enrollment into a survival percentage over the
  ''' cycle.
  ''' </summary>
  Public Sub Adjust_Survival(lencycle As Single?, Intake As Single?, Enrol As Single?, ByRef Survival As Single?, MaxSurv As Single?, MinSurv As Single?)
    'This lies on some chance that the first estimate of dropout rate made it so
    'the function was negative, enrollment  >  intake, or life cycle less than
    'periods in which we get dropout rate. This replaces the estimate of dropout
    'rate with the equation that was based on Missing survival non ppp version -
    'the preference is that the PPP coefficients are reestimated to have the
    'same shape as the non PPP non SE corrected coefficients.
    Try
      Dim drpouttran As Single
      ' A negative dropout from CalcDropoutFromEnrNIntk is raised to 0. That keeps (1 - d) at or
      ' below 1, so survival cannot exceed 100 before clamping.
      drpouttran = AMAX(0, CalcDropoutFromEnrNIntk(lencycle, Intake, Enrol))
      ' The dropout rate is compounded over lencycle - 1 steps. For example, d = 0.02 and lencycle
      ' = 6 give 100 * 0.98^5 ≈ 90.39.
      Survival = CSng(Amin(MaxSurv, 100 * ((1 - drpouttran) ^ (lencycle - 1))))
      Survival = AMAX(MinSurv, Amin(MaxSurv, Survival))
    Catch ex As Exception
      ' This message, like the one in Adjust_Enrol, omits ex.Message, so the cause is not printed.
      Debug.Print("Error in Educ PPc: Adjust_Survival ")
    End Try
  End Sub
  ''' <summary>
  ''' Enrollment is computed from intake, survival and cycle length, then bounded. This makes the
  ''' triple consistent when intake and survival are known.
  ''' </summary>
  Public Sub Adjust_Enrol(lencycle As Single?, Survival As Single?, Intake As Single?, ByRef Enrol As Single?, MaxEnrl As Single?, MinEnrl As Single?)
    Try
      ' CSng narrows the helper's result before the clamp on the next line.
      Enrol = CSng(CalcEnrfromIntakeNSurv(lencycle, Intake, Survival))
      Enrol = AMAX(MinEnrl, Amin(MaxEnrl, Enrol))
    Catch ex As Exception
      Debug.Print("Error in Educ PPc: Adjust_Enrol ")
    End Try
  End Sub
End Class

End Module
