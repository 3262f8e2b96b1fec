' Estimates average annual growth rates from per-country yearly series, looks up a value near a
' chosen year, stores per-region growth rates, and computes normal and log-normal distribution
' values. The series functions share one layout: Yrs (or years) holds the year for each column,
' and tbl(sCtry)(i) holds that country's value for the year at index i, so both arrays must line
' up by index. getYearOrMstRct finds the requested year with getYearIdx and otherwise falls back
' to getYearIdxMstRctWData. The distribution code chains CalcNormalInverse to CalcNormalCDF, then
' DERF, then DCSEVL, with D1MACH supplying machine constants. DERF, D1MACH and DCSEVL keep Static
' state that they fill on their first call.
Imports IFs.Data

Partial Public Module Commons

    ''' <summary>
    ''' Walks the country's series and takes the first usable year inside the end window as the end
    ''' value. Each later usable year that passes the filters becomes the start value, and the rate
    ''' is computed once the span reaches grintrvalMin. The rate is a straight yearly difference
    ''' when IsAbsolute is set; otherwise it is a compound rate held between MinGrowthRate and
    ''' MaxGrowthRate. The years and start value actually used come back through iInitYrUsed,
    ''' ifinYrUsed and ValUsed. The result is Nothing when no pair qualifies.
    ''' </summary>
    Friend Function getAnnualGrowthRatePeriodAvgExtended(ByRef tblPhys As IDictionary(Of String, Single?()), ByRef Yrs() As Int16, ByVal sCtry As String, ByVal iPeriodEnd As Integer, ByRef iInitYrUsed As Int16?, ByRef ifinYrUsed As Int16?,
                                                         ByRef ValUsed As Single?, Optional ByVal MaxGrowthRate As Single = 0.1, Optional ByVal MinGrowthRate As Single = 0.0005, Optional ByVal grintrvalMin As Integer = 2, Optional ByVal grintrvalMax As Integer = 5,
                                                         Optional ByVal MaxBackUp As Integer = 10, Optional ByVal MaxForward As Integer = 3, Optional ByVal IsAbsolute As Boolean = False, Optional ByVal ContinueBackUp As Boolean = False,
                                                         Optional ByVal iPeriodInit As Integer = 9999, Optional ByVal MaxBackUpEnd As Integer = 3, Optional ByVal MaxForwardEnd As Integer = 3, Optional ByVal MaxBackUpInit As Integer = 3, Optional ByVal MaxForwardInit As Integer = 3) As Single?

        'Simple function to calculate an average annual growth rate for a variable

        Dim valEnd As Single? = Nothing
        Dim i As Integer
        Dim valInit As Single? = Nothing
        Dim valInityr As Int16? = Nothing
        Dim valendYr As Int16? = Nothing
        Dim valFin As Single? = Nothing
        Dim iYr As Short
        Dim iyrtmp As Short?
        ' These outputs are cleared first, so a Nothing result never leaves values from an earlier
        ' call in the caller's variables.
        iInitYrUsed = Nothing
        ifinYrUsed = Nothing
        ValUsed = Nothing

        ' Each bad argument combination ends the call with Nothing before any data is read. The
        ' only trace is a Debug message.
        If MinGrowthRate > MaxGrowthRate Then
            Debug.Write("Max Growth rate has to be higher than Min Growth rate")
            Return Nothing
        End If

        If grintrvalMin > grintrvalMax Then
            Debug.Write("Max Growth rate interval has to be higher than Min Growth rate interval")
            Return Nothing
        End If

        If grintrvalMin < 1 Then
            Debug.Write("Growth Interval needs to be higher than 0")
            Return Nothing
        End If

        If MaxBackUp < 2 Then
            Debug.Write("Max number of years to look before " & CType(iPeriodEnd, String) & " needs to be higher than 1")
            Return Nothing
        End If

        If MaxForward < 0 Then
            Debug.Write("Max number of years to look after " & CType(iPeriodEnd, String) & " can't be negative")
            Return Nothing
        End If
        ' The loop quits at the first year at or before iPeriodEnd - MaxBackUp, and also when the
        ' first usable year falls before the end window. So it only reaches earlier start years
        ' when Yrs runs from the latest year to the earliest.
        For i = 0 To Yrs.Count - 1
            iYr = Yrs(i)
            ' Throws if sCtry is not a key of tblPhys.
            valFin = tblPhys(sCtry)(i)

            Select Case iYr
                ' Only years after iPeriodEnd - MaxBackUp are considered. With iPeriodEnd 2020 and
                ' MaxBackUp 10, that is 2011 onward.
                Case Is > iPeriodEnd - MaxBackUp
                    ' In relative mode a zero value is skipped, because the end value is a
                    ' numerator and the start value a divisor. Absolute differences can use zeros.
                    If valFin IsNot Nothing AndAlso (valFin <> 0 OrElse IsAbsolute = True) Then
                        If Yrs(i) <= iPeriodEnd + MaxForward Then
                            If valEnd Is Nothing Then
                                ' With the defaults, an end year from iPeriodEnd - 3 up to
                                ' iPeriodEnd + 2 is accepted. The upper bound is strict.
                                If iYr >= iPeriodEnd - MaxBackUpEnd Then
                                    If iYr < iPeriodEnd + MaxForwardEnd Then
                                        valEnd = valFin
                                        valendYr = iYr
                                    End If
                                Else
                                    ' The first usable value lies before the end window, so no end
                                    ' value can be found and the result stays Nothing.
                                    Exit For
                                End If
                            Else
                                ' A start value above the end value is only allowed when
                                ' MinGrowthRate is negative.
                                If valFin <= valEnd OrElse MinGrowthRate < 0 Then
                                    ' 9999 means no start year was requested. Otherwise the start
                                    ' year must fall within MaxBackUpInit before to MaxForwardInit
                                    ' after iPeriodInit. If it does not, the previous start (or
                                    ' Nothing) is kept.
                                    If iPeriodInit = 9999 OrElse (iYr >= iPeriodInit - MaxBackUpInit And iYr <= iPeriodInit + MaxForwardInit) Then
                                        valInit = valFin
                                        valInityr = iYr
                                    End If
                                    ' While valInityr is still Nothing the span is Nothing, the
                                    ' comparison below is not True, and the year is passed over.
                                    iyrtmp = valendYr - valInityr
                                    If iyrtmp >= grintrvalMin Then
                                        iyrtmp = valendYr - valInityr
                                        ' A span longer than grintrvalMax is refused when the end
                                        ' year is at or after iPeriodEnd. Any span longer than
                                        ' twice grintrvalMax is always refused. In both cases any
                                        ' result from an earlier year is kept.
                                        If iyrtmp > grintrvalMax AndAlso valendYr >= iPeriodEnd Then
                                            Exit For
                                        End If

                                        iyrtmp = valendYr - valInityr
                                        If iyrtmp > 2 * grintrvalMax Then
                                            Exit For
                                        End If

                                        If IsAbsolute Then
                                            Dim diff = valEnd - valInit
                                            Dim numberYrs = valendYr - valInityr
                                            ' For example, an end value of 150 in 2020 and a start
                                            ' value of 120 in 2014 give (150 - 120) / 6 = 5 per
                                            ' year.
                                            getAnnualGrowthRatePeriodAvgExtended = diff / CType(numberYrs, Single?)
                                            iInitYrUsed = valInityr
                                            ifinYrUsed = valendYr
                                            ValUsed = valInit
                                            If iInitYrUsed = iPeriodInit Then
                                                Exit For
                                            End If
                                            If ContinueBackUp = True Then
                                            Else
                                                Exit For
                                            End If
                                        Else
                                            ' Compound rate (valEnd / valInit)^(1 / years) - 1.
                                            ' For example, 121 over 100 across 2 years gives
                                            ' 1.21^0.5 - 1 = 0.1.
                                            Dim zi = valEnd / valInit
                                            Dim nYrs = valendYr - valInityr
                                            Dim div = 1 / nYrs
                                            Dim bef = zi ^ div
                                            Dim toRet = bef - 1
                                            getAnnualGrowthRatePeriodAvgExtended = CType(toRet, Single)
                                            ' A rate above MinGrowthRate is accepted, and so is
                                            ' any rate at the earliest year the window allows. The
                                            ' rate is then capped at MaxGrowthRate. The search
                                            ' stops only if the raw rate was under 1.5 times the
                                            ' cap, or this is the last allowed year.
                                            If getAnnualGrowthRatePeriodAvgExtended > MinGrowthRate OrElse iYr <= iPeriodEnd - MaxBackUp + 1 Then
                                                getAnnualGrowthRatePeriodAvgExtended = AMAX(MinGrowthRate, getAnnualGrowthRatePeriodAvgExtended)
                                                If getAnnualGrowthRatePeriodAvgExtended < MaxGrowthRate * 1.5 OrElse iYr <= iPeriodEnd - MaxBackUp + 1 Then
                                                    getAnnualGrowthRatePeriodAvgExtended = Amin(getAnnualGrowthRatePeriodAvgExtended, MaxGrowthRate)
                                                    Exit For
                                                Else
                                                    ' The rate is already capped, but it was more than
                                                    ' 1.5 times MaxGrowthRate. With ContinueBackUp the
                                                    ' search goes on to earlier years, which may replace
                                                    ' it.
                                                    getAnnualGrowthRatePeriodAvgExtended = Amin(getAnnualGrowthRatePeriodAvgExtended, MaxGrowthRate)
                                                End If
                                            Else
                                                ' A rate at or below MinGrowthRate is raised to
                                                ' MinGrowthRate. The search can still continue if
                                                ' ContinueBackUp is set.
                                                getAnnualGrowthRatePeriodAvgExtended = AMAX(MinGrowthRate, getAnnualGrowthRatePeriodAvgExtended)
                                            End If
                                            iInitYrUsed = valInityr
                                            ifinYrUsed = valendYr
                                            ValUsed = valInit
                                            ' Reaching the requested start year ends the search
                                            ' whatever ContinueBackUp says.
                                            If iInitYrUsed = iPeriodInit Then
                                                Exit For
                                            End If
                                            If ContinueBackUp = True Then
                                            Else
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ' Past the back-up window, so no earlier year can be used.
                Case Is <= iPeriodEnd - MaxBackUp
                    Exit For
            End Select
        Next

    End Function


    ''' <summary>
    ''' Assuming ascending years, returns the first non-null value from iYr to iYr + iYrRange.
    ''' Failing that, it returns the last non-null value strictly between iYr - iYrRange and iYr.
    ''' For iYr 2010 and range 3, years 2008 to 2013 count, 2010 onward first. A year at or below
    ''' iYr - iYrRange matches no branch and is skipped.
    ''' </summary>
    Friend Function getYearOrEarliestWithinRange(ByRef tbl As IDictionary(Of String, Single?()), ByRef years() As Int16, ByVal sCtry As String, iYr As Integer, iYrRange As Integer) As Single?
        Dim result As Single? = Nothing
        For i As Integer = 0 To years.Count - 1
            Dim thisYr As Short = years(i)
            If thisYr > iYr - iYrRange And thisYr < iYr Then
                Dim v = tbl(sCtry)(i)
                If v IsNot Nothing Then
                    result = v
                End If
            ElseIf thisYr > iYr + iYrRange Then
                Exit For
            ElseIf thisYr >= iYr Then
                Dim v = tbl(sCtry)(i)
                If v IsNot Nothing Then
                    result = v
                    Exit For
                End If
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Find the index of a year YrName.
    ''' Return negative of not found.
    ''' </summary>
    Friend Function getYearIdx(ByRef years() As Int16, YrName As Short) As Short
        Dim iYrIdx As Int16 = -1
        ' The scan runs from the last index down, so if a year appears twice, the higher index is
        ' returned.
        For i As Short = CType(years.Count, Int16) - 1 To 0 Step -1
            Dim yr = years(i)
            If yr = YrName Then
                iYrIdx = i
                Exit For
            End If
        Next
        Return iYrIdx
    End Function

    ''' <summary>
    ''' Returns the value for iYr when that year exists and holds data. Otherwise it returns the
    ''' value at the index getYearIdxMstRctWData gives for 2100. The result stays Nothing when that
    ''' index is Nothing or negative.
    ''' </summary>
    Friend Function getYearOrMstRct(ByRef tbl As IDictionary(Of String, Single?()), ByRef years() As Int16, ByVal sCtry As String, iYr As Integer) As Single?
        Dim result As Single? = Nothing
        ' First, look for the given year
        Dim iYrIdx = getYearIdx(years, CType(iYr, Int16))
        If iYrIdx >= 0 Then
            result = tbl(sCtry)(iYrIdx)
            If result IsNot Nothing Then
                Return result ' The given year has a value
            End If
        End If
        ' Not found for the given year
        ' Look for a latest data year
        Dim iYrIdxMR = getYearIdxMstRctWData(tbl, sCtry, years, 2100)
        If iYrIdxMR IsNot Nothing Then
            iYrIdx = iYrIdxMR
            If iYrIdx >= 0 Then
                result = tbl(sCtry)(iYrIdx)
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Adds one growth-rate row per region of dimension 1, tagged with sVar, the region's bucket
    ''' name and sDim2, with Dim3 left empty. HistoricMode chooses the historical table or the
    ''' regular one. Vals is keyed by the 1-based region number, so a missing key makes the
    ''' dictionary lookup throw.
    ''' </summary>
    Friend Sub BasePutAnnualGrowthTwoDim(sVar As String, ByVal Vals As IDictionary(Of Integer, Single?), ByVal cntx As IRebuildFacade, ByVal sDim2 As String)

        Using iEnt As New Data.IFs2Context

            Dim nRegs As Short = CType(cntx.GetDimension(1).Buckets.Count, Int16)
            If cntx.HistoricMode Then
                For iReg As Short = 1 To nRegs
                    Dim r As New AnnualGrowthRatesHist
                    r.VarName = sVar
                    r.RegName = cntx.GetDimension(1).Buckets(iReg)
                    r.Dim2 = sDim2
                    r.Dim3 = ""
                    r.GrowthRate = CSng(Vals(iReg))
                    iEnt.AnnualGrowthRatesHist.Add(r)
                Next
            Else
                For iReg As Short = 1 To nRegs
                    Dim r As New AnnualGrowthRates
                    r.VarName = sVar
                    r.RegName = cntx.GetDimension(1).Buckets(iReg)
                    r.Dim2 = sDim2
                    r.Dim3 = ""
                    r.GrowthRate = CSng(Vals(iReg))
                    iEnt.AnnualGrowthRates.Add(r)
                Next
            End If
            ' Flush runs once, after every region's row has been added and before the Using block
            ' disposes the context.
            iEnt.Flush()
        End Using
    End Sub

    ''' <summary>
    ''' Same as BasePutAnnualGrowthTwoDim but also sets Dim3. An empty Vals writes nothing and opens
    ''' no context.
    ''' </summary>
    Friend Sub BasePutAnnualGrowthThreeDim(sVar As String, ByVal Vals As IDictionary(Of Integer, Single?), ByVal cntx As IRebuildFacade, ByVal sDim2 As String, ByVal sDim3 As String)

        If Vals.Count = 0 Then
            Exit Sub
        End If

        Using iEnt As New Data.IFs2Context

            Dim nRegs As Short = CType(cntx.GetDimension(1).Buckets.Count, Int16)
            If cntx.HistoricMode Then
                For iReg As Short = 1 To nRegs
                    Dim r As New AnnualGrowthRatesHist
                    r.VarName = sVar
                    r.RegName = cntx.GetDimension(1).Buckets(iReg)
                    r.Dim2 = sDim2
                    r.Dim3 = sDim3
                    r.GrowthRate = CSng(Vals(iReg))
                    iEnt.AnnualGrowthRatesHist.Add(r)
                Next
            Else
                For iReg As Short = 1 To nRegs
                    Dim r As New AnnualGrowthRates
                    r.VarName = sVar
                    r.RegName = cntx.GetDimension(1).Buckets(iReg)
                    r.Dim2 = sDim2
                    r.Dim3 = sDim3
                    r.GrowthRate = CSng(Vals(iReg))
                    iEnt.AnnualGrowthRates.Add(r)
                Next
            End If
            iEnt.Flush()
        End Using
    End Sub

#Region "Statistical Distributions, e.g. Normal, Log-Normal, and Chi-square. Uses MATH2.F in the slatec library of Fortran programs."

    ''' <summary>
    ''' This function computes the cumulative normal distribution.  It calculates the probability that a random variable having a normal distribution with
    ''' mean M, and standard deviation S has a value less than or equal to X. (Copy from MATH2.F.)
    ''' </summary>
    ''' <param name="X">Value</param>
    ''' <returns>Result</returns>
    Public Function CalcNormalCDF(ByVal X As Double, Optional ByVal M As Double = 0.0, Optional ByVal S As Double = 1.0) As Double
        Try
            ' A zero or negative standard deviation gives 0, as does any exception.
            If S <= 0 Then Return 0
            X = X
            M = M
            S = S
            Dim t0 As Double = 0.5
            Dim t1 As Double = 1.0
            ' Standardises X so the error function gives the CDF. X = M gives erf(0) = 0 and a
            ' result of 0.5. X = M + S gives about 0.8413.
            Dim t2 As Double = (X - M) / (Math.Sqrt(2) * S)
            Return t0 * (t1 + DERF(t2))
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' This function computes the cumulative log-normal distribution. Returns the probability that a random variable having a normal distribution with mean M
    ''' and standard deviation S has a value less than or equal to the log of X.
    ''' </summary>
    ''' <param name="X">Value</param>
    ''' <param name="M">Mean</param>
    ''' <param name="S">Std Deviation</param>
    ''' <returns>Result</returns>
    Public Function CalcLogNormalCDF(ByVal X As Single, ByVal M As Nullable(Of Single), ByVal S As Nullable(Of Single)) As Nullable(Of Single)
        Try
            ' The normal CDF is applied to ln X. A failure returns Nothing rather than 0.
            Return CType(CalcNormalCDF(Math.Log(X), M, S), Single)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Finds X with CalcNormalCDF(X, M, S) = P by bisection, starting from M - 10S to M + 10S. It
    ''' returns 0 for P outside 0 to 1, for S &lt;= 0, on an exception, or when 256 halvings do not
    ''' converge.
    ''' </summary>
    Friend Function CalcNormalInverse(ByVal P As Nullable(Of Single), Optional ByVal M As Single = 0.0, Optional ByVal S As Single = 1.0) As Single
        Try
            Const ITMAX As Integer = 256
            Dim EPS As Double
            Dim JAK As Integer
            Dim MID As Double
            Dim A As Double
            Dim BMA As Double

            CalcNormalInverse = 0.0
            If P < 0.0 OrElse P > 1.0 OrElse S <= 0.0 Then Exit Function
            A = -S * 10.0 + M
            BMA = S * 10.0 + M
            EPS = D1MACH(4)
            ' For P 0.5, M 0, S 1, the first midpoint 0 has CDF 0.5, which is not below P, so the
            ' upper bound becomes 0. The lower bound then closes in on 0 from below.
            For JAK = 1 To ITMAX
                MID = (A + BMA) / 2.0
                If CalcNormalCDF(MID, M, S) < P Then
                    A = MID
                Else
                    BMA = MID
                End If
                ' When the upper bound is exactly 0 a relative width cannot be formed, so the
                ' absolute width is tested against EPS instead.
                If BMA = 0.0 Then
                    If BMA - A < EPS Then
                        CalcNormalInverse = MID
                        Exit Function
                    End If
                ElseIf Math.Abs((BMA - A) / BMA) < EPS Then
                    CalcNormalInverse = MID
                    Exit Function
                End If
            Next
            Exit Function
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Error function erf(X). For |X| &lt;= 1 it uses a series of the 21 coefficients in CS,
    ''' evaluated by DCSEVL; CS(0) is never read. For larger |X| it uses 1 - DERFC(|X|) with the
    ''' sign of X.
    ''' </summary>
    Public Function DERF(ByRef X As Double) As Double
        Static CS(0 To 21) As Double
        Static YMAX As Double
        Static SQRTPI As Double
        Static XBIG As Double
        Static Y As Double
        Static NTERF As Long
        Static FIRST As Boolean
        ' The Static coefficients and limits are filled only on the first call, and every later
        ' call reuses them.
        If Not FIRST Then
            CS(1) = -0.0490461212346918
            CS(2) = -0.142261205103714
            CS(3) = 0.0100355821875998
            CS(4) = -0.000576876469976749
            CS(5) = 2.74199312521961E-05
            CS(6) = -1.10431755073445E-06
            CS(7) = 3.8488755420345E-08
            CS(8) = -1.18085825338755E-09
            CS(9) = 3.23342158260509E-11
            CS(10) = -7.99101594700455E-13
            CS(11) = 1.79907251139615E-14
            CS(12) = -3.71863548781869E-16
            CS(13) = 7.10359900371425E-18
            CS(14) = -1.26124551191552E-19
            CS(15) = 2.09164069417693E-21
            CS(16) = -3.25397310293141E-23
            CS(17) = 4.76686720979767E-25
            CS(18) = -6.59801207828513E-27
            CS(19) = 8.65501146996376E-29
            CS(20) = -1.07889251774981E-30
            CS(21) = 1.2811883993017E-32
            SQRTPI = 1.77245385090552
            ' INITDS chooses how many of the 21 terms are evaluated, from a tolerance of a tenth
            ' of D1MACH(3).
            NTERF = INITDS(CS, 21, 0.1 * REAL(CSng(D1MACH(3))))
            XBIG = SQRT_(-LOG_(SQRTPI * D1MACH(3)))
            YMAX = SQRT_(2.0 * D1MACH(3))
            FIRST = True
        End If
        Y = ABS_(X)
        If Y > 1.0 Then GoTo 1
        ' For |X| up to YMAX, the leading term 2X/sqrt(pi) is used alone.
        If Y <= YMAX Then DERF = 2.0 * X / SQRTPI
        ' The argument 2X^2 - 1 maps |X| in 0 to 1 onto -1 to 1, the interval DCSEVL checks.
        If Y > YMAX Then DERF = X * (1.0 + DCSEVL(2.0 * X * X - 1.0, CS, NTERF))
        Exit Function
1:          If Y <= XBIG Then DERF = SIGN_(1.0 - DERFC(Y), X)
        If Y > XBIG Then DERF = SIGN_(1.0, X)
        Exit Function
    End Function


    ''' <summary>
    ''' Returns entry vI of a table of machine constants computed from I1MACH on the first call.
    ''' Only 1 to 5 are filled; 0 holds 0, and any other vI is outside the array.
    ''' </summary>
    Public Function D1MACH(ByVal vI As Byte) As Double
        Static S_DEL(5) As Double
        Static FIRST As Boolean
        If Not FIRST Then
            ' If I1MACH(10) is 2 and I1MACH(14) is 53, entry 3 is 2^-53 and entry 4 is 2^-52.
            ' Entry 4 is always I1MACH(10) times entry 3.
            S_DEL(1) = CDbl(I1MACH(10)) ^ CDbl(I1MACH(15) - 1)
            S_DEL(2) = 1.79769313486231E+308
            S_DEL(3) = (CDbl(I1MACH(10)) ^ CDbl(-I1MACH(14)))
            S_DEL(4) = (CDbl(I1MACH(10)) ^ CDbl(1 - I1MACH(14)))
            S_DEL(5) = Math.Log(CDbl(I1MACH(10))) / Math.Log(10.0)
            FIRST = True   ' .TRUE.
        End If
        D1MACH = S_DEL(vI)
        Return D1MACH
    End Function


    ''' <summary>
    ''' Sums N series terms from CS(1) to CS(N) with a backward three-term recurrence. The first
    ''' coefficient counts at half weight: for N = 2 the result is X*CS(2) + CS(1)/2.
    ''' </summary>
    Public Function DCSEVL(ByRef X As Double, ByRef CS() As Double, ByRef N As Long) As Double
        Static B0, B1, B2, ONEPL, TWOX As Double
        Static FIRST As Boolean
        Static I As Long
        Static NI As Long
        If Not FIRST Then
            ONEPL = 1.0 + D1MACH(4)
            FIRST = True
        End If
        ' Bad N or X reach RaiseError, and the sum is computed afterwards only if RaiseError
        ' returns.
        If N < 1 Then
            Call RaiseError(30090, "SLATEC", "DCSEVL", "NUMBER OF TERMS .LE. 0", 2, 2)
        End If
        If N > 1000 Then
            Call RaiseError(30091, "SLATEC", "DCSEVL", "NUMBER OF TERMS .GT. 1000", 3, 2)
        End If
        ' X may exceed 1 by up to one D1MACH(4) of rounding before it is reported.
        If ABS_(CSng(X)) > ONEPL Then
            Call RaiseError(30092, "SLATEC", "DCSEVL", "X OUTSIDE THE INTERVAL (-1,+1)", 1, 1)
        End If

        ' The Static accumulators are reset on every call, so earlier calls do not affect the sum.
        B1 = 0.0
        B0 = 0.0
        TWOX = 2.0 * X
        ' Coefficients are read from CS(N) down to CS(1), and each step folds the next coefficient
        ' into B0.
        For I = 1 To N
            B2 = B1
            B1 = B0
            NI = N + 1 - I
            B0 = TWOX * B1 - B2 + CS(NI)
        Next I
        ' Halving B0 - B2 is what gives CS(1) its half weight.
        DCSEVL = 0.5 * (B0 - B2)

        Return DCSEVL
    End Function

#End Region

End Module
