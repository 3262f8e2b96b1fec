' Module-level numeric helpers for a forecasting model. The two AnalFunc routines evaluate fitted
' regressions by summing polynomial, log, power and exponential terms over the matching inputs,
' with an optional logistic wrapper. matchMortWLifeExp bisects for a factor that scales a
' mortality schedule until its abridged life table gives a target life expectancy. The other
' functions blend a base value toward a target, or turn a standard-error target into an additive
' or multiplicative shift. The time-based blends read the shared module value IY, and
' matchMortWLifeExp reads NCohorts and GRPS.
Imports System.Math
Imports IFs.Data
Imports NLog

Partial Public Module Commons

    ''' <summary>
    ''' Evaluates regression TFName at the IndVar values and writes the result to DepVar. The
    ''' intercept "a" and the logistic numerator "b9" are read only from the first regression. Any
    ''' failure, including an empty regression list or an empty IndVarNames, is rethrown as
    ''' InvalidOperationException.
    ''' </summary>
    Public Sub AnalFunc(TFName As String, IndVar() As Single, ByRef DepVar As Single, IndVarNames() As String, context As IRebuildFacade)
        Try
            Dim regressions As IRegression() = context.GetRegression(TFName).ToArray()
            Dim coeffs As IReadOnlyDictionary(Of String, Double) = regressions.First().Coefficients
            Dim logisticNum As Double?
            If coeffs.ContainsKey("b9") Then
                logisticNum = coeffs("b9")
            Else
                logisticNum = 0
            End If
            If Not logisticNum.HasValue Then logisticNum = 0
            Dim intercept As Double? = 0
            If coeffs.ContainsKey("a") Then
                intercept = coeffs("a")
                If Not intercept.HasValue Then intercept = 0
            End If
            ' Only indexes 1 to 8 are used. Missing keys become 0.
            Dim bCoef(8) As Double?
            DepVar = CSng(intercept)
            Dim iCoef, iReg As Integer
            ' iVar keeps its value between regressions, so the name search starts at the previous
            ' match. Inputs listed in the same order as IndVarNames are found with no extra steps.
            Dim iVar As Integer = 0
            Dim nTried As Integer = 0
            For iReg = 0 To regressions.Length - 1
                nTried = 0
                ' Circular search through IndVarNames. Because And does not short-circuit,
                ' IndVarNames(iVar) is always read, which is why iVar wraps back to 0 before it
                ' can run past the end.
                Do While regressions(iReg).InputName <> IndVarNames(iVar) And nTried < IndVarNames.Length
                    iVar += 1
                    If iVar = IndVarNames.Length Then iVar = 0
                    nTried += 1
                Loop
                ' A full lap with no match means the input is absent. The regression is skipped
                ' after breaking into an attached debugger.
                If nTried = IndVarNames.Length Then
                    Debug.Print("InputVariable " & regressions(iReg).InputName & " not found in " & TFName)
                    Debugger.Break()
                    Continue For
                End If
                ' Regression 0 keeps the coefficients already loaded above. Later regressions use
                ' their own.
                If iReg > 0 Then coeffs = regressions(iReg).Coefficients
                For iCoef = 1 To 8
                    If coeffs.ContainsKey("b" & iCoef.ToString()) Then
                        bCoef(iCoef) = coeffs("b" & iCoef.ToString())
                        If Not bCoef(iCoef).HasValue Then bCoef(iCoef) = 0
                    Else
                        bCoef(iCoef) = 0
                    End If
                Next
                ' Adds b1·x + b2·x² + b3·x³ + b4·ln x + b5·x^b6 + b7·e^(b8·x). A non-positive x
                ' uses ln 1 = 0. When b6 or b8 is 0, the b5 or b7 term becomes a constant.
                ' Example: x = 2, b1 = 1, b4 = 1, rest 0 adds 2 + 0.693.
                DepVar += CSng(bCoef(1) * IndVar(iVar) + bCoef(2) * IndVar(iVar) ^ 2 + bCoef(3) * IndVar(iVar) ^ 3 + bCoef(4) * Math.Log(If(IndVar(iVar) <= 0, 1, IndVar(iVar)), Math.E) + bCoef(5) * IndVar(iVar) ^ bCoef(6).Value + bCoef(7) * Math.Exp(bCoef(8).Value * IndVar(iVar)))
            Next
            ' A nonzero b9 maps the linear sum through b9/(1+e^sum), so a larger sum gives a
            ' smaller result. Example: b9 = 1, sum = 0 gives 0.5.
            If logisticNum <> 0 Then
                DepVar = CSng(logisticNum / (1 + Math.Exp(DepVar)))
            End If
        Catch ex As Exception
            Dim msg As String = "Error occurred processing AnalFunc, using Function " & TFName
            msg &= ".  You will need to reverse changes made in multivariate "
            msg &= "functions or reload the original AnalFunc.mdb."
            Debug.Print(msg)
            Throw New InvalidOperationException(msg, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same evaluation as AnalFunc, but every coefficient comes from RegCoeffs under keys prefixed
    ''' with the regression's Seq and a dash. It also returns the first regression's standard error.
    ''' </summary>
    Public Sub AnalFuncSE(TFName As String, IndVar() As Single, ByRef DepVar As Single, ByRef StandardError As Single, IndVarNames() As String, context As IForecastContext)
        Try
            Dim regressions As IRegression() = context.GetRegression(TFName).ToArray()
            ' Intercept and logistic numerator are looked up under sequence 1 ("1-a", "1-b9").
            Dim coeffs As IReadOnlyDictionary(Of String, Double) = RegCoeffs(TFName)
            Dim logisticNum As Double?
            If coeffs.ContainsKey("1-b9") Then
                logisticNum = coeffs("1-b9")
            Else
                logisticNum = 0
            End If
            If Not logisticNum.HasValue Then logisticNum = 0
            Dim intercept As Double? = 0
            If coeffs.ContainsKey("1-a") Then
                intercept = coeffs("1-a")
                If Not intercept.HasValue Then intercept = 0
            End If
            ' StandardError is 0 when the first regression has no StdError.
            StandardError = 0
            If regressions(0).StdError.HasValue Then
                StandardError = CSng(regressions(0).StdError)
            End If
            Dim bCoef(8) As Double?
            DepVar = CSng(intercept)
            Dim iCoef, iReg, iVar, nTried As Integer
            iVar = 0
            nTried = 0
            For iReg = 0 To regressions.Length - 1
                nTried = 0
                Do While regressions(iReg).InputName <> IndVarNames(iVar) And nTried < IndVarNames.Length
                    iVar += 1
                    If iVar = IndVarNames.Length Then iVar = 0
                    nTried += 1
                Loop
                If nTried = IndVarNames.Length Then
                    Debug.Print("InputVariable " & regressions(iReg).InputName & " not found in " & TFName)
                    Debugger.Break()
                    Continue For
                End If
                For iCoef = 1 To 8
                    ' Keys are built like "2-b3" from the current regression's Seq, so each input
                    ' uses its own coefficient set.
                    If coeffs.ContainsKey(regressions(iReg).Seq.ToString() & "-b" & iCoef.ToString()) Then
                        bCoef(iCoef) = coeffs(regressions(iReg).Seq.ToString() & "-b" & iCoef.ToString())
                        If Not bCoef(iCoef).HasValue Then bCoef(iCoef) = 0
                    Else
                        bCoef(iCoef) = 0
                    End If
                Next
                DepVar += CSng(bCoef(1) * IndVar(iVar) + bCoef(2) * IndVar(iVar) ^ 2 + bCoef(3) * IndVar(iVar) ^ 3 + bCoef(4) * Math.Log(If(IndVar(iVar) <= 0, 1, IndVar(iVar)), Math.E) + bCoef(5) * IndVar(iVar) ^ bCoef(6).Value + bCoef(7) * Math.Exp(bCoef(8).Value * IndVar(iVar)))
            Next
            If logisticNum <> 0 Then
                DepVar = CSng(logisticNum / (1 + Math.Exp(DepVar)))
            End If
        Catch ex As Exception
            Dim msg As String = "Error occurred processing AnalFunc, using Function " & TFName
            msg &= ".  You will need to reverse changes made in multivariate "
            msg &= "functions or reload the original AnalFunc.mdb."
            Debug.Print(msg)
            Throw New InvalidOperationException(msg, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Recursive bisection on the mortality multiplier. Each call tries the midpoint of
    ''' [mFactorMin, mFactorMax], builds an abridged life table from MortDist(·, R, G) scaled by it,
    ''' and narrows the interval toward TargetLE. MortDist rows 0 and 1 may be rewritten in place on
    ''' every call.
    ''' </summary>
    Public Function matchMortWLifeExp(ByRef MortDist(,,) As Single, R As Integer, G As Integer, TargetLE As Single, mFactorMin As Single, mFactorMax As Single, ByRef bCancelMsg As Boolean, Optional INFMORdata As Single = 0, Optional CHILDDTHRData As Single = 0) As Single
        Dim infMort, lifeExp, survivors As Single
        Dim cohort, width As Integer
        Dim mortRate, personYrs, avgYrs, probDeath, infAvgYrs As Single
        Dim mFactor As Single = (mFactorMax + mFactorMin) / 2
        ' Stores the infant rate unscaled (data are per 1000) so that scaling by mFactor
        ' reproduces INFMORdata / 1000 exactly.
        If INFMORdata > 0 And mFactor > 0 Then MortDist(0, R, G) = INFMORdata / 1000 / mFactor
        infMort = MortDist(0, R, G) * mFactor
        lifeExp = 0
        survivors = 1
        Dim pctDiff As Single
        ' Interval widths are 1, 4, then 5 years. The last cohort is treated as open-ended.
        For cohort = 0 To NCohorts
            If cohort = 0 Then
                width = 1
            ElseIf cohort = 1 Then
                width = 4
            Else
                width = 5
            End If
            mortRate = MortDist(cohort, R, G) * mFactor
            If cohort = 0 Then
                ' Years lived by those dying in the interval. At high infant mortality it is
                ' fixed, otherwise it is linear in the rate. Example: a rate of 0.05 gives 0.049 +
                ' 0.137 = 0.186.
                If mortRate >= 0.107 Then
                    avgYrs = 0.34F
                Else
                    avgYrs = CSng(0.049 + 2.742 * mortRate)
                End If
                infAvgYrs = avgYrs
            ElseIf cohort = 1 Then
                If infMort >= 0.107 Then
                    avgYrs = 1.356F
                Else
                    avgYrs = CSng(1.587 - 2.167 * infMort)
                End If
                If CHILDDTHRData > 0 And mFactor > 0 Then
                    ' infMort / (1 + (1 − infAvgYrs)·infMort) is the first-year death probability,
                    ' using the same form as probDeath below. Dividing child survival by infant
                    ' survival gives the probability of dying in ages 1–4. Dividing by the
                    ' person-years lived in the interval turns that probability into a rate.
                    mortRate = 1 - (1 - CHILDDTHRData / 1000) / (1 - infMort / (1 + (1 - infAvgYrs) * infMort))
                    personYrs = 4 - (1 - (1 - CHILDDTHRData / 1000) / (1 - infMort / (1 + (1 - infAvgYrs) * infMort))) * (4 - avgYrs)
                    mortRate /= personYrs
                    ' A negative derived rate falls back to 2% of infant mortality.
                    If mortRate < 0 Then mortRate = CSng(0.02 * infMort)
                    ' Stored divided by mFactor because mortRate is already scaled. The next call
                    ' rescales it with its own factor.
                    MortDist(cohort, R, G) = mortRate / mFactor
                End If
            Else
                avgYrs = 2.5F
            End If
            If cohort = NCohorts Then
                probDeath = 1
            Else
                ' Converts the rate to a probability of dying within the interval. Example: m =
                ' 0.01, width 5, avgYrs 2.5 gives 0.05 / 1.025 ≈ 0.0488. It is capped at 1 for
                ' very high rates.
                probDeath = width * mortRate / (1 + (width - avgYrs) * mortRate)
                If probDeath > 1 Then probDeath = 1
            End If
            If cohort < NCohorts Then
                lifeExp = lifeExp + survivors * (1 - probDeath) * width + survivors * probDeath * avgYrs
            Else
                ' In the open last interval, the years lived are survivors / rate. A zero rate
                ' adds nothing.
                If mortRate > 0 Then lifeExp += survivors / mortRate
            End If
            survivors *= 1 - probDeath
        Next
        pctDiff = (TargetLE - lifeExp) / lifeExp
        ' Accepts a relative gap under 0.1%.
        If Math.Abs(pctDiff) < 0.001 Then
            Return mFactor
        ElseIf mFactorMin >= mFactorMax Or mFactor <= mFactorMin Or mFactor >= mFactorMax Then
            If Not bCancelMsg Then
                Debug.Print("Not possible to find matching factor between Mortality and Life Expectancy for " & GRPS(1, R))
                bCancelMsg = True
            End If
            If mFactorMin <= mFactorMax Then
                Return mFactor
            Else
                Return 1
            End If
        Else
            ' A target above the computed life expectancy means mortality is too high, so the
            ' search continues in the lower half.
            If pctDiff > 0 Then
                Return matchMortWLifeExp(MortDist, R, G, TargetLE, mFactorMin, mFactor, bCancelMsg, INFMORdata, CHILDDTHRData)
            Else
                Return matchMortWLifeExp(MortDist, R, G, TargetLE, mFactor, mFactorMax, bCancelMsg, INFMORdata, CHILDDTHRData)
            End If
        End If
    End Function

    ''' <summary>
    ''' Linear blend from Base to Target. The weight is IY capped at YearsToConverge, and the span
    ''' is floored at 1 so it never divides by zero. Example: Base 10, Target 20, span 5, IY 2 gives
    ''' (30 + 40) / 5 = 14. Once IY reaches the span, the result is Target.
    ''' </summary>
    Public Function ConvergeOverTime(Base As Single, Target As Single, YearsToConverge As Single) As Single
        YearsToConverge = AMAX(YearsToConverge, 1.0F)
        Dim yrs As Single = Amin(CSng(IY), YearsToConverge)
        Return (Base * (YearsToConverge - yrs) + Target * yrs) / YearsToConverge
    End Function

    ''' <summary>
    ''' Double and nullable arguments: each is converted to Single and the Single form above is
    ''' used. A missing Target throws InvalidOperationException.
    ''' </summary>
    Public Function ConvergeOverTime(Base As Double, Target As Double?, YearsToConverge As Double) As Single
        Return ConvergeOverTime(CSng(Base), CSng(Target), CSng(YearsToConverge))
    End Function

    ''' <summary>
    ''' Mul is the product of two elasticity factors. Each is 1 + Diff/BaseNum, clamped to [0.5,
    ''' 1.5], then raised to its Par. Example: BaseNum 100, Diff1 20, Par1 0.5 gives 1.2^0.5 ≈
    ''' 1.095. Diff1 80 is clamped to 1.5.
    ''' </summary>
    Public Sub ADJSTR(BaseNum As Single, Diff1 As Single, Diff2 As Single, Par1 As Single, Par2 As Single, ByRef Mul As Single)
        Dim adj1 As Single = 1 + Diff1 / BaseNum
        adj1 = CSng(AMAX(0.5, Amin(CDbl(adj1), 1.5)) ^ Par1)
        Dim adj2 As Single = 1 + Diff2 / BaseNum
        adj2 = CSng(AMAX(0.5, Amin(CDbl(adj2), 1.5)) ^ Par2)
        Mul = adj1 * adj2
    End Sub

    ''' <summary>
    ''' Returns an additive adjustment that is phased in linearly from FirstYr to TargetYr. Up to
    ''' and including FirstYr it returns 0.
    ''' </summary>
    Public Function StdErrorAdditiveShift(SE As Single, Prediction As Single, DataAddShift As Single, IDataAddShift As Single, TargetSEs As Single, TargetYr As Integer, currentYr As Integer, FirstYr As Integer, Optional UpperBound As Single = -9999) As Single
        If Not (currentYr > FirstYr) Then
            Return 0
        Else
            Dim shiftedVal As Single
            ' And binds tighter than Or. This picks the SE-based value when it lies further than
            ' the data shift in the direction of TargetSEs's sign, and the data-shifted value
            ' otherwise. Example: Prediction 50, SE 2, TargetSEs 1.5, shift 1 gives 53 rather than
            ' 51.
            If Prediction + SE * TargetSEs > Prediction + DataAddShift And TargetSEs >= 0 Or Prediction + SE * TargetSEs < Prediction + DataAddShift And TargetSEs <= 0 Then
                shiftedVal = Prediction + SE * TargetSEs
            Else
                shiftedVal = Prediction + DataAddShift
            End If
            ' -9999 means no upper bound. Both values are capped so the difference stays within
            ' the bound.
            If UpperBound <> -9999 Then shiftedVal = Amin(shiftedVal, UpperBound)
            Dim baseVal As Single = Prediction + DataAddShift
            If UpperBound <> -9999 Then baseVal = Amin(baseVal, UpperBound)
            If currentYr < TargetYr Then
                ' Example: a difference of 2, FirstYr 0, TargetYr 10 and currentYr 5 returns 1.
                Return (shiftedVal - baseVal) * (currentYr - FirstYr) / (TargetYr - FirstYr)
            Else
                Return shiftedVal - baseVal
            End If
        End If
    End Function

    ''' <summary>
    ''' Multiplicative counterpart of StdErrorAdditiveShift. It returns a factor relative to
    ''' Prediction·DataMultShift, which is 1 up to FirstYr or when that base is 0.
    ''' </summary>
    Public Function StdErrorMultShift(SE As Single, Prediction As Single, DataMultShift As Single, IDataMultShift As Single, TargetSEs As Single, TargetYr As Integer, currentYr As Integer, IData As Single, FirstYr As Integer) As Single
        If Not (currentYr > FirstYr) Then
            Return 1
        Else
            Dim shiftedVal As Single
            If Prediction + SE * TargetSEs > Prediction * DataMultShift And TargetSEs >= 0 Or Prediction + SE * TargetSEs < Prediction * DataMultShift And TargetSEs <= 0 Then
                shiftedVal = Prediction + SE * TargetSEs
            Else
                shiftedVal = Prediction * DataMultShift
            End If
            Dim baseVal As Single = Prediction * DataMultShift
            If baseVal = 0 Then
                Return 1
            Else
                If currentYr < TargetYr Then
                    ' Phases the ratio in linearly. Example: Prediction 10, multiplier 1.1, SE 1,
                    ' TargetSEs 2 gives 12/11 ≈ 1.091 at the target year and ≈ 1.045 halfway.
                    Return 1 + (shiftedVal / baseVal - 1) * (currentYr - FirstYr) / (TargetYr - FirstYr)
                Else
                    Return shiftedVal / baseVal
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Integer-span version of the linear blend. The weight is CInt(IY) capped at the span, and the
    ''' span is floored at 1.
    ''' </summary>
    Public Function ConvergeOverTime(Base As Single, Target As Single, YearsToConverge As Integer) As Single
        YearsToConverge = AMAX(YearsToConverge, 1)
        Dim yrs As Integer = Amin(CInt(IY), YearsToConverge)
        Return (Base * (YearsToConverge - yrs) + Target * yrs) / YearsToConverge
    End Function

    ''' <summary>
    ''' Linear blend that starts moving at StartYr, which is at least 2, and arrives at
    ''' YearsToConverge. Example: span 10, StartYr 4 leaves 7 steps, so IY 4 gives Base·6/7 +
    ''' Target/7. Earlier values of IY return Base.
    ''' </summary>
    Public Function ConvergeOverTimeFromStartYear(Base As Single, Target As Single, YearsToConverge As Integer, Optional StartYr As Integer = 2) As Single
        StartYr = AMAX(2, StartYr)
        YearsToConverge = AMAX(YearsToConverge - StartYr + 1, 1)
        Dim yrs As Integer = AMAX(0, Amin(IY - StartYr + 1, YearsToConverge))
        Return (Base * (YearsToConverge - yrs) + Target * yrs) / YearsToConverge
    End Function

    ''' <summary>
    ''' Like ConvergeOverTimeFromStartYear, but START has no floor and any IY before START returns
    ''' Base.
    ''' </summary>
    Public Function ConvergeOverTimeStartX(Base As Single, Target As Single, YearsToConverge As Integer, START As Integer) As Single
        YearsToConverge = AMAX(YearsToConverge - START + 1, 1)
        Dim yrs As Integer = Amin(IY - START + 1, YearsToConverge)
        If IY < START Then yrs = 0
        Return (Base * (YearsToConverge - yrs) + Target * yrs) / YearsToConverge
    End Function

    ''' <summary>
    ''' Two linear legs: Base to midVal over the first half, then midVal to Target over the second.
    ''' A MidwayPercShare above 50 front-loads the change. The span is at least 3, so halfYrs is at
    ''' least 2. CInt rounds half to even, so 5 gives 2 and 7 gives 4.
    ''' </summary>
    Public Function ConvergeOverTimeSlowing(Base As Single, Target As Single, YearsToConverge As Integer, MidwayPercShare As Single) As Single
        YearsToConverge = AMAX(YearsToConverge, 3)
        Dim halfYrs As Integer = CInt(YearsToConverge / 2)
        ' Example: Base 0, Target 100, share 75 gives a midpoint of 75, reached at IY = halfYrs.
        Dim midVal As Single = Base + (Target - Base) * MidwayPercShare / 100
        Dim yrs As Integer
        If Not (IY > halfYrs) Then
            yrs = Amin(CInt(IY), halfYrs)
            Return (Base * (halfYrs - yrs) + midVal * yrs) / halfYrs
        Else
            yrs = Amin(IY - halfYrs, halfYrs)
            Return (midVal * (halfYrs - yrs) + Target * yrs) / halfYrs
        End If
    End Function

    ''' <summary>
    ''' Returns Base times the constant per-step ratio that would reach Target in YearsToConverge
    ''' steps, independent of IY. Example: 100 toward 200 over 10 gives 100·2^0.1 ≈ 107.18. A
    ''' non-positive Base or Target falls back to the linear Integer blend.
    ''' </summary>
    Public Function ConvergeOverTimeRate(Base As Single, Target As Single, YearsToConverge As Integer) As Single
        If Base <= 0 Or Target <= 0 Then
            Return ConvergeOverTime(Base, Target, YearsToConverge)
        Else
            YearsToConverge = AMAX(YearsToConverge, 1)
            Dim rate As Single = CSng((Target / Base) ^ (1 / YearsToConverge))
            Return Base * rate
        End If
    End Function

    ''' <summary>
    ''' Same as the Integer linear blend but weighted by IY − 1, so it lags one step. IY = 1 returns
    ''' Base.
    ''' </summary>
    Public Function ConvergeOverTime1(Base As Single, Target As Single, YearsToConverge As Integer) As Single
        YearsToConverge = AMAX(YearsToConverge, 1)
        Dim yrs As Integer = Amin(IY - 1, YearsToConverge)
        Return (Base * (YearsToConverge - yrs) + Target * yrs) / YearsToConverge
    End Function

    ''' <summary>
    ''' Moves 1/YearsToConverge of the remaining gap per call. With Changebase the new value is
    ''' written back to Base, so repeated calls approach Target geometrically. Example: 10 toward 20
    ''' over 5 gives 12, then 13.6.
    ''' </summary>
    Public Function ConvergeOverTimeSmooth(ByRef Base As Single, Target As Single, YearsToConverge As Integer, Optional Changebase As Boolean = True) As Single
        Dim newVal As Single = Base + (Target - Base) / YearsToConverge
        If Changebase Then Base = newVal
        Return newVal
    End Function

    ''' <summary>
    ''' Blends by how far path_cur_val has moved from path_init_val toward path_final_val. Equal
    ''' endpoints return Base unchanged.
    ''' </summary>
    Public Function ConvergeOverPath(ByRef Base As Single, Target As Single, path_cur_val As Single, path_init_val As Single, path_final_val As Single) As Single
        If path_final_val = path_init_val Then
            Return Base
        Else
            Dim share As Single = (path_cur_val - path_init_val) / (path_final_val - path_init_val)
            ' The share is clamped to [-0.3, 1]. Going past the final value returns Target, and
            ' going below the initial value can move the result away from Target by at most 30% of
            ' the gap. Example: init 0, final 100, current 25 gives 0.75·Base + 0.25·Target.
            share = AMAX(-0.3, Amin(1.0F, share))
            Return Base * (1 - share) + Target * share
        End If
    End Function

End Module
