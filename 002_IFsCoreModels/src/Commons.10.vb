' Estimates and looks up values in per-country series held as dictionaries keyed by country, where
' each array of nullable Singles lines up by position with a separate array of years. LReg fits a
' straight year-versus-value line to recent observations and, outside historic mode, makes up for
' sparse data with points predicted by a named driver regression taken from the context. The
' LinReg overloads, LogRegRun and estimateWLineFitXyrs fit or evaluate simple lines;
' RegionalizeFullTableSUM adds countries up into regional rows. The remaining functions choose a
' regression name, or a year or value near a target year, and every one of them relies on
' valtbl(country)(i) belonging to yrs(i).
Imports IFs.Data
Imports Microsoft.EntityFrameworkCore

Partial Public Module Commons
#Region "  Definitions "

#End Region
#Region " I/O functions "


    ''' <summary>
    ''' Returns the fitted degree-1 line evaluated at IFsYear, or Nothing unless at least two points
    ''' were fitted and IFsYear passed the extrapolation check. The points are the observations from
    ''' LocalBaseYear - 5 onward. Outside historic mode, if there are fewer than two of them, they
    ''' are replaced by up to two points predicted from a driver table through the regression named
    ''' by the incoming FuncName. FuncName is ByRef and is overwritten to show the path taken,
    ''' ending as "Regression" whenever a value is returned.
    ''' </summary>
    Friend Function LReg(ByVal valtbl As IDictionary(Of String, Single?()), ByVal yrs() As Short, ByVal drivertblname As String, ByVal Country As String, ByRef FuncName As String, ByVal IFsYear As Short, ByVal cntx As Data.IRebuildFacade, Optional ByVal MaxV As Double? = Nothing, Optional ByVal MinV As Double? = Nothing, Optional ByVal Conversion As String = "", Optional ByVal ConversionNumber As Double? = Nothing, Optional ByVal ExtrapolationRange As Short = 7) As Single?

        Dim RE As New RegressionObject()
        Dim xVal As Double, yVal As Double
        Dim iVal As Integer

        Dim iValYr As Integer
        Dim kk As Integer
        Dim pVal As Single?
        ' Base year as text, converted with CInt when the code is not in historic mode.
        Dim paxt As String = "1990"
        Dim iRYr As Integer, iAlYrs As Integer, IsAllowed As Boolean

        Dim StartYr, EndYr, YearSpan As Integer
        Dim MRyr As Integer
        Dim lCurVal As Single?

        Dim dice As IDictionary(Of String, Single?())
        Dim driverseries As Short()
        Dim DriverValue As Single?
        Dim EstimatedValue As Single?
        Dim AdditionalTermR As Single = 0.0#
        Dim YeartoUseForR As Integer
        Dim TheoreticalLReg As Single?

        Dim LocalBaseYear As Integer

        ' Only observations from LocalBaseYear - 5 onward are fitted, e.g. IFsYear 2015 in
        ' historic mode gives base 2010, so years from 2005 are used; outside historic mode the
        ' cutoff is 1985.
        If cntx.HistoricMode Then
            LocalBaseYear = IFsYear - 5
        Else
            LocalBaseYear = CInt(paxt)
        End If

        StartYr = 0
        EndYr = 0
        MRyr = 0

        With RE
            .Init()
            .Degree = 1
            iAlYrs = 0
            LReg = Nothing
            For i As Integer = 0 To yrs.Count - 1
                iValYr = yrs(i)
                ' A year of zero or less marks an empty slot and is treated as missing without
                ' reading valtbl.
                Select Case iValYr
                    Case > 0
                        ' The value is read by position i, so the country's array must be at least
                        ' as long as yrs and in the same order.
                        pVal = valtbl(Country)(i)
                    Case Else
                        pVal = Nothing
                End Select
                If pVal.HasValue Then
                    If iValYr >= LocalBaseYear - 5 Then
                        xVal = iValYr
                        yVal = pVal
                        .XYAdd(xVal, yVal)
                        ' iVal and lCurVal keep the last qualifying year and value in iteration
                        ' order, and are used later to shift the driver line through a lone
                        ' observation.
                        iVal = iValYr
                        lCurVal = pVal
                        iAlYrs += 1
                        ' StartYr takes the first qualifying year met and EndYr only grows for
                        ' later, larger years, so the span below describes the data when yrs is
                        ' ascending.
                        If StartYr = 0 Then
                            StartYr = iValYr
                        ElseIf iValYr > EndYr Then
                            EndYr = iValYr
                        End If
                    End If
                End If
            Next

            ' With zero or one observation IsAllowed stays True; the span check applies only when
            ' at least two years were fitted.
            IsAllowed = True
            If iAlYrs > 1 Then
                ' Twice the observed span, e.g. data for 2008 to 2010 gives 4, before Amin
                ' combines it with ExtrapolationRange.
                YearSpan = CInt(2 * (EndYr - StartYr))
                YearSpan = Amin(YearSpan, ExtrapolationRange)

                ' Rejects IFsYear when it lies further outside the observed years, on either side,
                ' than YearSpan allows.
                If IFsYear > EndYr Then
                    If IFsYear - EndYr > YearSpan Then
                        IsAllowed = False
                    End If
                ElseIf IFsYear < StartYr Then
                    If StartYr - IFsYear > YearSpan Then
                        IsAllowed = False
                    End If
                End If
            End If

            If Not cntx.HistoricMode Then
                Dim IsDrivervalfromLasttoStartYear As Boolean
                IsDrivervalfromLasttoStartYear = False
                ' Records that exactly one observation existed, so that the driver line can later
                ' be shifted to pass through it.
                If iAlYrs = 1 Then
                    IsDrivervalfromLasttoStartYear = True
                End If
                ' The regression is cleared, so a single observation is not fitted directly; it
                ' survives only in iVal and lCurVal.
                If iAlYrs < 2 Then
                    .Init()
                    iAlYrs = 0
                    ' Driver years are sorted latest-first, and GetDice is asked for the same
                    ' order, so dice(Country)(j) belongs to driverseries(j).
                    driverseries = cntx.GetYears(drivertblname).OrderByDescending(Function(yy) yy).ToArray()

                    dice = cntx.GetDice(drivertblname, driverseries)

                    ' The driver year is sought at the base year, then base + 1, then base + 3,
                    ' then base - 1, e.g. 1990, 1991, 1993, 1989. A year present with a null value
                    ' counts as not found.
                    For j = 0 To driverseries.Count - 1
                        If driverseries(j) = LocalBaseYear Then
                            DriverValue = dice(Country)(j)
                            Exit For
                        End If
                    Next

                    YeartoUseForR = LocalBaseYear
                    If DriverValue Is Nothing Then
                        YeartoUseForR = LocalBaseYear + 1
                        For j = 0 To driverseries.Count - 1
                            If driverseries(j) = YeartoUseForR Then
                                DriverValue = dice(Country)(j)
                                Exit For
                            End If
                        Next
                    End If


                    If DriverValue Is Nothing Then
                        YeartoUseForR = YeartoUseForR + 2
                        For j = 0 To driverseries.Count - 1
                            If driverseries(j) = YeartoUseForR Then
                                DriverValue = dice(Country)(j)
                                Exit For
                            End If
                        Next
                    End If

                    If DriverValue Is Nothing Then
                        YeartoUseForR = LocalBaseYear
                        YeartoUseForR = YeartoUseForR - 1
                        For j = 0 To driverseries.Count - 1
                            If driverseries(j) = YeartoUseForR Then
                                DriverValue = dice(Country)(j)
                                Exit For
                            End If
                        Next
                    End If
                    ' With Conversion "Div", the driver is divided by ConversionNumber before it
                    ' enters the regression, here and again for the IFsYear driver.
                    If DriverValue.HasValue Then
                        If Conversion = "Div" Then
                            DriverValue = CSng(CType(DriverValue, Double?) / ConversionNumber)
                        End If
                        Dim driverDic As Dictionary(Of String, Single?) = New Dictionary(Of String, Single?)()
                        driverDic.Add("DrvVal", DriverValue)

                        ' The estimator is built from a one-entry dictionary and read back under
                        ' the same "DrvVal" key. FuncName still holds the caller's regression name
                        ' here, because it is overwritten only after both lookups.
                        Dim getdrivereg = cntx.GetRegression(FuncName).ToEstimator(driverDic)
                        TheoreticalLReg = getdrivereg("DrvVal")
                        ' Limits are applied only when both MinV and MaxV are supplied; a single
                        ' bound is ignored.
                        If TheoreticalLReg.HasValue And MaxV.HasValue And MinV.HasValue Then
                            TheoreticalLReg = ApplyLimits(TheoreticalLReg, MinV, MaxV) 'Apply MinMax values to Regression value of driver (Theoritical lreg or extrapolation)
                        End If
                        If TheoreticalLReg.HasValue Then
                            ' The theoretical point is placed at the year the driver value came
                            ' from, not at the base year itself.
                            xVal = YeartoUseForR
                            yVal = TheoreticalLReg
                            .XYAdd(xVal, yVal)
                            iAlYrs += 1
                        End If
                    End If

                    ' The search for IFsYear among the driver years leaves kk equal to the array
                    ' count when it is not found, because a completed For loop ends one past its
                    ' upper bound.
                    For kk = 0 To driverseries.Count - 1
                        iRYr = driverseries(kk)
                        If iRYr = IFsYear Then
                            YeartoUseForR = IFsYear
                            Exit For
                        End If
                    Next

                    If kk = driverseries.Count Then
                        ' Falls back to the first non-null driver value, which is the latest year
                        ' with data since the years are sorted latest-first, and to index 0 if
                        ' every value is null.
                        For kk = 0 To driverseries.Count - 1 '++ beginning years are null
                            If dice(Country)(kk).HasValue Then
                                Exit For
                            End If
                        Next

                        If kk = driverseries.Count Then
                            kk = 0
                        End If
                    End If
                    DriverValue = dice(Country)(kk)

                    If Conversion = "Div" And DriverValue.HasValue Then
                        DriverValue = CSng(CType(DriverValue, Double?) / ConversionNumber)
                    End If

                    If DriverValue.HasValue Then

                        Dim driverDic As Dictionary(Of String, Single?) = New Dictionary(Of String, Single?)()
                        driverDic.Add("DrvVal", DriverValue)
                        Dim getdrivereg = cntx.GetRegression(FuncName).ToEstimator(driverDic)
                        EstimatedValue = getdrivereg("DrvVal") 'call minmax function and update EstimatedVal value
                        If EstimatedValue.HasValue And MaxV.HasValue And MinV.HasValue Then
                            EstimatedValue = ApplyLimits(EstimatedValue, MinV, MaxV)
                        End If
                        If EstimatedValue.HasValue Then
                            ' The second point is always placed at IFsYear, even when its driver
                            ' value came from the fallback year.
                            xVal = IFsYear
                            yVal = EstimatedValue
                            .XYAdd(xVal, yVal)
                            iAlYrs += 1
                        End If
                    End If

                    dice = Nothing
                    ' Marks that the line was built from driver estimates rather than from
                    ' observed data.
                    FuncName = "Estimate"
                End If

                AdditionalTermR = 0.0

                ' This applies only with one real observation and both driver points.
                ' AdditionalTermR is the observation minus the driver line at that year, e.g.
                ' observed 10 where the line gives 8 adds 2 to the IFsYear result.
                If IsDrivervalfromLasttoStartYear And TheoreticalLReg.HasValue And EstimatedValue.HasValue Then
                    FuncName = "Data"
                    xVal = iVal
                    yVal = .RegVal(xVal)
                    AdditionalTermR = CSng(lCurVal - yVal)

                End If

            End If

            ' Observations and driver points count alike here; two of either kind are enough to
            ' produce a value.
            If iAlYrs >= 2 And IsAllowed Then
                FuncName = "Regression"
                xVal = IFsYear
                yVal = .RegVal(xVal)
                LReg = CType(yVal + AdditionalTermR, Single)
            Else
                LReg = Nothing
            End If

        End With

        Return LReg

    End Function

    ''' <summary>
    ''' Fits value against year for one country, skipping null slots, and returns RE.Item(0) in A
    ''' and RE.Item(1) in B. estimateWLineFitXyrs uses them as A + B * year. Both are -9999 when
    ''' fewer than two non-null values exist, so callers test for that sentinel.
    ''' </summary>
    Friend Sub LinReg(ByRef valtbl As IDictionary(Of String, Single?()), ByRef XYears() As Short, ByVal sCtry As String, ByRef A As Single, ByRef B As Single)
        'assigns regression coefficients for year vs. value data to arguments A and B respectively
        Dim iValYr As Integer
        Dim pVal As Single?
        Dim RE As New RegressionObject()
        Dim xVal As Double, yVal As Double
        Dim iVal As Integer

        With RE
            .Init()
            .Degree = 1
            iVal = 0
            Dim iCtr As Integer = 0
            For Each iValYr In XYears
                ' Values are read by position, so XYears and the country's array must line up.
                pVal = valtbl(sCtry)(iCtr)
                iCtr += 1
                If pVal.HasValue Then
                    xVal = iValYr
                    yVal = pVal
                    .XYAdd(xVal, yVal)
                    iVal += 1
                End If
            Next

            A = -9999.0!
            B = -9999.0!
            If iVal > 1 Then
                A = CType(RE.Item(0), Single)
                B = CType(RE.Item(1), Single)
            End If
        End With 'RE
    End Sub

    ''' <summary>
    ''' Same fit as the Single overload, returning the coefficients as Double with the same -9999
    ''' sentinel.
    ''' </summary>
    Friend Sub LinReg(ByRef valtbl As IDictionary(Of String, Single?()), ByRef XYears() As Short, ByVal sCtry As String, ByRef A As Double, ByRef B As Double)
        'assigns regression coefficients for year vs. value data to arguments A and B respectively
        Dim iValYr As Integer
        Dim pVal As Single?
        Dim RE As New RegressionObject()
        Dim xVal As Double, yVal As Double
        Dim iVal As Integer

        With RE
            .Init()
            .Degree = 1
            iVal = 0
            Dim iCtr As Integer = 0
            For Each iValYr In XYears
                pVal = valtbl(sCtry)(iCtr)
                iCtr += 1
                If pVal.HasValue Then
                    xVal = iValYr
                    ' The value goes through its string form before becoming Double, so yVal
                    ' carries the Single's decimal text, e.g. 0.1 rather than the widened
                    ' 0.100000001490116.
                    yVal = pVal.ToString()
                    .XYAdd(xVal, yVal)
                    iVal += 1
                End If
            Next

            A = -9999.0#
            B = -9999.0#
            If iVal > 1 Then
                A = RE.Item(0)
                B = RE.Item(1)
            End If
        End With 'RE
    End Sub

    ''' <summary>
    ''' Fits YArr against the natural log of XArr for indexes 1 to NR, so index 0 of both arrays is
    ''' never read. A and B are always taken from the fit, with no sentinel for too few points. An
    ''' XArr value of zero gives a log of negative infinity, and a negative one gives NaN.
    ''' </summary>
    Public Sub LogRegRun(ByVal XArr() As Single, ByVal YArr() As Single, ByRef A As Single, ByRef B As Single)
        'setup and run a log regression, return log regression coefficents
        Dim i As Integer
        Dim RE As New RegressionObject()
        Dim xVal As Double, yVal As Double

        With RE
            .Init()
            .Degree = 1
            For i = 1 To NR
                xVal = Math.Log(XArr(i))
                yVal = YArr(i)
                .XYAdd(xVal, yVal)
            Next

            A = -9999.0!
            B = -9999.0!
            A = CType(RE.Item(0), Single)
            B = CType(RE.Item(1), Single)

        End With 'RE
    End Sub

    ''' <summary>
    ''' Fits the country's values against XYrs with LinReg and evaluates A + B * iYear. The result
    ''' is Nothing when either coefficient is the -9999 sentinel.
    ''' </summary>
    Friend Function estimateWLineFitXyrs(ByRef valtbl As IDictionary(Of String, Single?()), ByVal iYear As Integer, ByVal XYrs() As Short, ByVal sCtry As String) As Single?
        '**then estimate value
        estimateWLineFitXyrs = Nothing
        Dim A, B As Single
        LinReg(valtbl, XYrs, sCtry, A, B)
        If Not A = -9999.0! And Not B = -9999.0! Then
            estimateWLineFitXyrs = CSng(A + (B * CDbl(iYear)))
            ' Results below 1000 are recomputed with a Decimal addition, e.g. A = -400, B = 0.25,
            ' iYear 2000 gives 100 and takes this path. B * iYear is still computed as a Single.
            If estimateWLineFitXyrs < 1000 Then
                estimateWLineFitXyrs = Convert.ToSingle(CDec(A) + CDec(B * iYear))
            End If
        End If
    End Function

    ''' <summary>
    ''' For each region ID from 1 to the number of region buckets, adds up by year the series of
    ''' every country that cntx.Regionalization maps to that ID. It then stages one SeriesRegGDP2011
    ''' row per region in VarReg, which this method does not save.
    ''' </summary>
    Friend Sub RegionalizeFullTableSUM(ByVal VarCtry As IDictionary(Of String, Single?()), ByVal YrsCtry() As Short, ByVal cntx As IRebuildFacade, ByVal VarReg As DbSet(Of SeriesRegGDP2011))
        'sums SEP arrays and set up SEC values
        Dim iCtr As Integer
        Dim lRegnID As Integer

        Dim dic_valsum As Dictionary(Of Short, Single?)
        For lRegnID = 1 To cntx.GetDimension(DimensionType.Region).Buckets.Count
            dic_valsum = New Dictionary(Of Short, Single?)()
            ' Regionalization pairs a country key with a region ID, so each country adds only to
            ' the region its value names.
            For Each ky In cntx.Regionalization.Where(Function(itm) itm.Value = lRegnID) '--get key(wliso3) for each value (ID)
                For iCtr = 0 To YrsCtry.Count() - 1
                    If dic_valsum.ContainsKey(YrsCtry(iCtr)) Then
                        ' Nullable addition makes a year's regional sum Nothing as soon as any
                        ' member country lacks that year.
                        dic_valsum(YrsCtry(iCtr)) = dic_valsum(YrsCtry(iCtr)) + VarCtry(ky.Key)(iCtr)
                    Else
                        dic_valsum.Add(YrsCtry(iCtr), VarCtry(ky.Key)(iCtr))
                    End If
                Next iCtr
            Next
            ' A region ID with no mapped countries leaves dic_valsum empty, so reading it below
            ' throws KeyNotFoundException.
            Dim srg = New SeriesRegGDP2011()
            srg.RegionId = lRegnID
            For iCtr = 0 To YrsCtry.Count - 1
                ' Only years 1960 to 2022 have columns; other years are summed but stored only
                ' through Earliest and MostRecent.
                Select Case YrsCtry(iCtr)
                    Case 1960 : srg.Val1960 = dic_valsum(YrsCtry(iCtr))
                    Case 1961 : srg.Val1961 = dic_valsum(YrsCtry(iCtr))
                    Case 1962 : srg.Val1962 = dic_valsum(YrsCtry(iCtr))
                    Case 1963 : srg.Val1963 = dic_valsum(YrsCtry(iCtr))
                    Case 1964 : srg.Val1964 = dic_valsum(YrsCtry(iCtr))
                    Case 1965 : srg.Val1965 = dic_valsum(YrsCtry(iCtr))
                    Case 1966 : srg.Val1966 = dic_valsum(YrsCtry(iCtr))
                    Case 1967 : srg.Val1967 = dic_valsum(YrsCtry(iCtr))
                    Case 1968 : srg.Val1968 = dic_valsum(YrsCtry(iCtr))
                    Case 1969 : srg.Val1969 = dic_valsum(YrsCtry(iCtr))
                    Case 1970 : srg.Val1970 = dic_valsum(YrsCtry(iCtr))
                    Case 1971 : srg.Val1971 = dic_valsum(YrsCtry(iCtr))
                    Case 1972 : srg.Val1972 = dic_valsum(YrsCtry(iCtr))
                    Case 1973 : srg.Val1973 = dic_valsum(YrsCtry(iCtr))
                    Case 1974 : srg.Val1974 = dic_valsum(YrsCtry(iCtr))
                    Case 1975 : srg.Val1975 = dic_valsum(YrsCtry(iCtr))
                    Case 1976 : srg.Val1976 = dic_valsum(YrsCtry(iCtr))
                    Case 1977 : srg.Val1977 = dic_valsum(YrsCtry(iCtr))
                    Case 1978 : srg.Val1978 = dic_valsum(YrsCtry(iCtr))
                    Case 1979 : srg.Val1979 = dic_valsum(YrsCtry(iCtr))
                    Case 1980 : srg.Val1980 = dic_valsum(YrsCtry(iCtr))
                    Case 1981 : srg.Val1981 = dic_valsum(YrsCtry(iCtr))
                    Case 1982 : srg.Val1982 = dic_valsum(YrsCtry(iCtr))
                    Case 1983 : srg.Val1983 = dic_valsum(YrsCtry(iCtr))
                    Case 1984 : srg.Val1984 = dic_valsum(YrsCtry(iCtr))
                    Case 1985 : srg.Val1985 = dic_valsum(YrsCtry(iCtr))
                    Case 1986 : srg.Val1986 = dic_valsum(YrsCtry(iCtr))
                    Case 1987 : srg.Val1987 = dic_valsum(YrsCtry(iCtr))
                    Case 1988 : srg.Val1988 = dic_valsum(YrsCtry(iCtr))
                    Case 1989 : srg.Val1989 = dic_valsum(YrsCtry(iCtr))
                    Case 1990 : srg.Val1990 = dic_valsum(YrsCtry(iCtr))
                    Case 1991 : srg.Val1991 = dic_valsum(YrsCtry(iCtr))
                    Case 1992 : srg.Val1992 = dic_valsum(YrsCtry(iCtr))
                    Case 1993 : srg.Val1993 = dic_valsum(YrsCtry(iCtr))
                    Case 1994 : srg.Val1994 = dic_valsum(YrsCtry(iCtr))
                    Case 1995 : srg.Val1995 = dic_valsum(YrsCtry(iCtr))
                    Case 1996 : srg.Val1996 = dic_valsum(YrsCtry(iCtr))
                    Case 1997 : srg.Val1997 = dic_valsum(YrsCtry(iCtr))
                    Case 1998 : srg.Val1998 = dic_valsum(YrsCtry(iCtr))
                    Case 1999 : srg.Val1999 = dic_valsum(YrsCtry(iCtr))
                    Case 2000 : srg.Val2000 = dic_valsum(YrsCtry(iCtr))
                    Case 2001 : srg.Val2001 = dic_valsum(YrsCtry(iCtr))
                    Case 2002 : srg.Val2002 = dic_valsum(YrsCtry(iCtr))
                    Case 2003 : srg.Val2003 = dic_valsum(YrsCtry(iCtr))
                    Case 2004 : srg.Val2004 = dic_valsum(YrsCtry(iCtr))
                    Case 2005 : srg.Val2005 = dic_valsum(YrsCtry(iCtr))
                    Case 2006 : srg.Val2006 = dic_valsum(YrsCtry(iCtr))
                    Case 2007 : srg.Val2007 = dic_valsum(YrsCtry(iCtr))
                    Case 2008 : srg.Val2008 = dic_valsum(YrsCtry(iCtr))
                    Case 2009 : srg.Val2009 = dic_valsum(YrsCtry(iCtr))
                    Case 2010 : srg.Val2010 = dic_valsum(YrsCtry(iCtr))
                    Case 2011 : srg.Val2011 = dic_valsum(YrsCtry(iCtr))
                    Case 2012 : srg.Val2012 = dic_valsum(YrsCtry(iCtr))
                    Case 2013 : srg.Val2013 = dic_valsum(YrsCtry(iCtr))
                    Case 2014 : srg.Val2014 = dic_valsum(YrsCtry(iCtr))
                    Case 2015 : srg.Val2015 = dic_valsum(YrsCtry(iCtr))
                    Case 2016 : srg.Val2016 = dic_valsum(YrsCtry(iCtr))
                    Case 2017 : srg.Val2017 = dic_valsum(YrsCtry(iCtr))
                    Case 2018 : srg.Val2018 = dic_valsum(YrsCtry(iCtr))
                    Case 2019 : srg.Val2019 = dic_valsum(YrsCtry(iCtr))
                    Case 2020 : srg.Val2020 = dic_valsum(YrsCtry(iCtr))
                    Case 2021 : srg.Val2021 = dic_valsum(YrsCtry(iCtr))
                    Case 2022 : srg.Val2022 = dic_valsum(YrsCtry(iCtr))
                End Select

                ' Earliest keeps the first non-null sum in YrsCtry order, since assigning Nothing
                ' leaves it open for the next year. MostRecent ends as the last non-null sum.
                If srg.Earliest Is Nothing Then srg.Earliest = dic_valsum(YrsCtry(iCtr))
                If dic_valsum(YrsCtry(iCtr)) IsNot Nothing Then srg.MostRecent = dic_valsum(YrsCtry(iCtr))
            Next iCtr
            VarReg.Add(srg)
        Next lRegnID
    End Sub

    ''' <summary>
    ''' Extension on the function name: returns the first name found in Commons.RegCoeffs, trying
    ''' the name as given, then later years, then MostRecent spellings, then earlier years. Returns
    ''' "" if none matches.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Friend Function getFunctionNameYrOrMstRct(ByVal sFuncName As String, ByVal iYr As Integer, ByVal cntx As IContext) As String

        If Commons.RegCoeffs.ContainsKey(sFuncName) Then
            getFunctionNameYrOrMstRct = sFuncName
            Exit Function
        End If
        'If not found, then keep looking to build the function from data
        'starting with the most recent year of IFs data

        For k As Integer = iYr + 1 To Now.Year
            ' Only the year in parentheses is replaced, trying iYr + 1 up to the current calendar
            ' year, so the result can change with the clock, e.g. "F(2015)" tries "F(2016)" first.
            getFunctionNameYrOrMstRct = sFuncName.Replace("(" & iYr.ToString & ")", "(" & k.ToString & ")")
            If Commons.RegCoeffs.ContainsKey(getFunctionNameYrOrMstRct) Then
                Exit Function
            End If
        Next

        'no regression function from any year of data - replace the year with MostRecent
        getFunctionNameYrOrMstRct = sFuncName.Replace(iYr.ToString, "MostRecent")
        If Commons.RegCoeffs.ContainsKey(getFunctionNameYrOrMstRct) Then
            Exit Function
        Else
            getFunctionNameYrOrMstRct = sFuncName.Replace(iYr.ToString, "MOSTRECENT")
            If Commons.RegCoeffs.ContainsKey(getFunctionNameYrOrMstRct) Then
                Exit Function
            End If
        End If

        ' Walks back one year at a time from iYr - 1 to the bound given by AMAX(iYr - 25, 1960).
        For k As Integer = iYr - 1 To AMAX(iYr - 25, 1960) Step -1
            getFunctionNameYrOrMstRct = sFuncName.Replace("(" & iYr.ToString & ")", "(" & k.ToString & ")")
            If Commons.RegCoeffs.ContainsKey(getFunctionNameYrOrMstRct) Then
                Exit Function
            End If
        Next


        getFunctionNameYrOrMstRct = ""
    End Function

    ''' <summary>
    ''' Returns the latest year not after StartYr whose value for the country is non-null, or
    ''' Nothing. The year order is judged from the first and last entries: ascending arrays are
    ''' scanned from the end, while descending ones, and single-entry arrays, are scanned from the
    ''' start.
    ''' </summary>
    Friend Function getYearNameMstRctWData(ByVal dice As IDictionary(Of String, Single?()), ByVal ctryName As String, ByVal Yrs() As Short, Optional ByVal StartYr As Integer = 2100) As Short?
        Dim Idx As Integer = 0
        getYearNameMstRctWData = Nothing
        Dim Asc = False
        If Yrs.Length > 1 Then
            If (Yrs(0) < Yrs(Yrs.Length - 1)) Then Asc = True
        End If

        If Asc Then
            For Idx = Yrs.Length - 1 To 0 Step -1
                Dim yy = Yrs(Idx)
                If yy <= StartYr Then
                    If dice(ctryName)(Idx) IsNot Nothing Then
                        getYearNameMstRctWData = yy
                        Exit For
                    End If
                End If
            Next
        Else
            For Each yy As Short In Yrs
                If yy <= StartYr Then
                    If dice(ctryName)(Idx) IsNot Nothing Then
                        getYearNameMstRctWData = yy
                        Exit For
                    End If
                End If
                Idx += 1
            Next
        End If
    End Function

    ''' <summary>
    ''' Like getYearNameMstRctWData but returns the array index instead of the year. The order is
    ''' judged from the first two entries, and ascending arrays are handed to the Asc variant.
    ''' </summary>
    Friend Function getYearIdxMstRctWData(ByVal dice As IDictionary(Of String, Single?()), ByVal ctryName As String, ByVal Yrs() As Short, Optional ByVal StartYr As Integer = 2100) As Short?
        Dim Idx As Short
        If Yrs.Count > 1 Then
            If (Yrs(0) < Yrs(1)) Then
                Return getYearIdxMstRctWDataAsc(dice, ctryName, Yrs, StartYr)
            End If
        End If
        Idx = 0
        getYearIdxMstRctWData = Nothing
        ' In latest-first order, the first match is the most recent year with data.
        For Each yy As Short In Yrs
            If yy <= StartYr Then
                If dice(ctryName)(Idx) IsNot Nothing Then
                    getYearIdxMstRctWData = Idx
                    Exit For
                End If
            End If
            Idx += 1
        Next
    End Function

    ''' <summary>
    ''' Scans from the last index down, so for ascending years the first hit is the most recent
    ''' non-null year not after StartYr.
    ''' </summary>
    Friend Function getYearIdxMstRctWDataAsc(ByVal dice As IDictionary(Of String, Single?()), ByVal ctryName As String, ByVal Yrs() As Short, Optional ByVal StartYr As Integer = 2100) As Short?
        Dim Idx As Short = Yrs.Count - 1
        getYearIdxMstRctWDataAsc = Nothing
        Do Until Idx < 0
            Dim yy = Yrs(Idx)
            If yy <= StartYr Then
                If dice(ctryName)(Idx) IsNot Nothing Then
                    getYearIdxMstRctWDataAsc = Idx
                    Exit Do
                End If
            End If
            Idx -= 1
        Loop
    End Function

    ''' <summary>
    ''' Returns the value at DYear. Failing that, it tries the nearest years out to Max_yr_adv_bkup,
    ''' earlier before later at each distance, e.g. 2009, 2011, 2008, 2012 for 2010. If
    ''' TakeMostRecent is set it finally falls back to MRval. UsedYear reports the year the value
    ''' came from.
    ''' </summary>
    Friend Function getYearAroundOrRecent(ByRef DatTbl As IDictionary(Of String, Single?()), ByRef Yrs() As Short, ByVal sCtry As String, ByVal MRval As Single?, ByVal DYear As Integer, Optional ByRef TakeMostRecent As Boolean = True, Optional ByVal Max_yr_adv_bkup As Integer = 5, Optional ByRef UsedYear As Integer = 0) As Single?
        '*MostRec
        getYearAroundOrRecent = Nothing
        Dim iVal As Integer
        Dim Idx As Integer = 0
        For Each yr As Short In Yrs
            If yr = DYear Then
                getYearAroundOrRecent = DatTbl(sCtry)(Idx)
                If getYearAroundOrRecent IsNot Nothing Then
                    UsedYear = yr
                    Exit Function
                End If
                ' A DYear that is present but null stops this scan and moves on to the
                ' neighbouring years.
                Exit For
            End If
            Idx += 1
        Next

        For Yr_Adv As Integer = 1 To Max_yr_adv_bkup
            If getYearAroundOrRecent Is Nothing Then
                iVal = DYear - Yr_Adv
                Idx = 0
                For Each yr As Short In Yrs
                    If yr = iVal Then
                        getYearAroundOrRecent = DatTbl(sCtry)(Idx)
                        UsedYear = iVal
                        Exit For
                    End If
                    Idx += 1
                Next
            End If


            If getYearAroundOrRecent Is Nothing Then
                iVal = DYear + Yr_Adv
                Idx = 0
                For Each yr As Short In Yrs
                    If yr = iVal Then
                        getYearAroundOrRecent = DatTbl(sCtry)(Idx)
                        UsedYear = iVal
                        Exit For
                    End If
                    Idx += 1
                Next
            End If
            If getYearAroundOrRecent IsNot Nothing Then Exit For
        Next Yr_Adv

        If getYearAroundOrRecent Is Nothing Then
            If TakeMostRecent Then
                getYearAroundOrRecent = MRval
                ' The year reported for MRval comes from getMstRctYr rather than from the search.
                If getYearAroundOrRecent IsNot Nothing Then UsedYear = getMstRctYr(DatTbl, Yrs, sCtry)
            Else
                ' With TakeMostRecent off, UsedYear 0 signals that no year supplied a value.
                UsedYear = 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Finds a starting value at DYear; if that is null it falls back to MRval (when TakeMostRecent
    ''' is set) before trying nearby years. It then combines the starting value, through AMAX, with
    ''' each non-null value up to Yr_bkup_For_MaxVal years before it.
    ''' </summary>
    Friend Function getYearMaxAmongRecent(ByRef DatTbl As IDictionary(Of String, Single?()), ByRef Yrs() As Short, ByVal sCtry As String, ByVal MRval As Single?, ByRef DYear As Integer, Optional ByRef TakeMostRecent As Boolean = True, Optional ByRef Max_yr_adv_bkup As Integer = 5, Optional ByRef Yr_bkup_For_MaxVal As Integer = 5) As Single?
        getYearMaxAmongRecent = Nothing
        Dim iVal As Integer = DYear
        Dim Idx As Integer = 0
        For Each yr As Short In Yrs
            If yr = iVal Then
                getYearMaxAmongRecent = DatTbl(sCtry)(Idx)
                Exit For
            End If
            Idx += 1
        Next

        If getYearMaxAmongRecent Is Nothing And TakeMostRecent Then
            getYearMaxAmongRecent = MRval
            ' The MRval fallback is tried here before the neighbour search, the reverse of
            ' getYearAroundOrRecent. iVal moves to the year getMstRctYr returns, so the backward
            ' window is measured from it.
            If getYearMaxAmongRecent IsNot Nothing Then iVal = getMstRctYr(DatTbl, Yrs, sCtry)
        End If
        For Yr_Adv As Integer = 1 To Max_yr_adv_bkup
            If getYearMaxAmongRecent Is Nothing Then
                iVal = DYear - Yr_Adv
                Idx = 0
                For Each yr As Short In Yrs
                    If yr = iVal Then
                        getYearMaxAmongRecent = DatTbl(sCtry)(Idx)
                        Exit For
                    End If
                    Idx += 1
                Next
            End If

            If getYearMaxAmongRecent Is Nothing Then
                iVal = DYear + Yr_Adv
                Idx = 0
                For Each yr As Short In Yrs
                    If yr = iVal Then
                        getYearMaxAmongRecent = DatTbl(sCtry)(Idx)
                        Exit For
                    End If
                    Idx += 1
                Next
            End If

            ' The search stops as soon as a value is found, so iVal is left at the year that
            ' supplied it.
            If getYearMaxAmongRecent IsNot Nothing Then
                Exit For
            End If
        Next

        If getYearMaxAmongRecent IsNot Nothing Then
            Dim y = iVal
            Dim val As Single?
            ' e.g. a value found at 2015 with the default of 5 also looks at 2010 to 2014,
            ' skipping null years.
            For Yr_Adv As Integer = 1 To Yr_bkup_For_MaxVal
                iVal = y - Yr_Adv
                Idx = 0
                For Each yr As Short In Yrs
                    If yr = iVal Then
                        val = DatTbl(sCtry)(Idx)
                        If val IsNot Nothing Then getYearMaxAmongRecent = AMAX(val, getYearMaxAmongRecent)
                    End If
                    Idx += 1
                Next
            Next
        End If
    End Function

#End Region
End Module
