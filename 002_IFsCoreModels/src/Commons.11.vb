' Gathers helpers that read country rows of nullable yearly values, each row index-aligned with a
' year array, and fill a requested year. Three lookups scan a row from its newest or oldest end
' for the first non-empty value or year. The two estimators return the exact value for the
' requested year or interpolate between nearby years. Failing that, they shift the nearest
' observation by the change that the regression named FuncName, fetched from the rebuild context,
' predicts between two driver-series values. They may instead fall back on that regression
' evaluated at GDPPCPBaseYear, and optional limits clamp these last results.
Partial Public Module Commons
    ''' <summary>
    ''' Returns the latest non-empty value in the country's row. Order is judged only by whether the
    ''' first year exceeds the last, so Yrs must be sorted and index-aligned with the row. With
    ''' years 2020, 2019, 2018 and values null, 5, 7, the descending scan returns 5. An all-empty
    ''' row gives Nothing, while an empty Yrs or an unknown country throws.
    ''' </summary>
    Friend Function getMR(ByRef DatTbl As IDictionary(Of String, Single?()), ByRef Yrs() As Int16, sCtry As String) As Single?
        getMR = Nothing
        Dim col As Integer = 0

        ' A single-year array has first equal to last and takes the ascending branch, which gives
        ' the same result.
        If Yrs(0) > Yrs(Yrs.Count - 1) Then
            'descending series
            For col = 0 To Yrs.Count - 1
                If DatTbl(sCtry)(col).HasValue Then
                    getMR = DatTbl(sCtry)(col)
                    Exit For
                End If
            Next
        Else
            'ascending series
            For col = Yrs.Count - 1 To 0 Step -1
                If DatTbl(sCtry)(col).HasValue Then
                    getMR = DatTbl(sCtry)(col)
                    Exit For
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Mirrors getMR but scans from the oldest end, so years 2018, 2019, 2020 with values null, 4,
    ''' 9 return 4.
    ''' </summary>
    Friend Function getEarliest(ByRef DatTbl As IDictionary(Of String, Single?()), ByRef Yrs() As Int16, sCtry As String) As Single?
        getEarliest = Nothing
        Dim col As Integer = 0

        If Yrs(0) > Yrs(Yrs.Count - 1) Then
            'descending series
            For col = Yrs.Count - 1 To 0 Step -1
                If DatTbl(sCtry)(col).HasValue Then
                    getEarliest = DatTbl(sCtry)(col)
                    Exit For
                End If
            Next
        Else
            'ascending series
            For col = 0 To Yrs.Count - 1
                If DatTbl(sCtry)(col).HasValue Then
                    getEarliest = DatTbl(sCtry)(col)
                    Exit For
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Same scan as getMR, but returns the year of the latest non-empty value instead of the value,
    ''' and 0 when the row has none.
    ''' </summary>
    Friend Function getMstRctYr(tbl As IDictionary(Of String, Single?()), Years() As Int16, sCtry As String) As Integer
        Dim result As Integer = 0
        Dim col As Integer = 0
        If Years(0) > Years(Years.Count - 1) Then
            'descending series
            For col = 0 To Years.Count - 1
                If tbl(sCtry)(col).HasValue Then
                    result = Years(col)
                    Exit For
                End If
            Next
        Else
            'ascending series
            For col = Years.Count - 1 To 0 Step -1
                If tbl(sCtry)(col).HasValue Then
                    result = Years(col)
                    Exit For
                End If
            Next
        End If

        Return result
    End Function
    ''' <summary>
    ''' Fills Year2Estimate for Country from valtbl, trying in turn the exact value, interpolation
    ''' between the nearest earlier and later years, a driver-based shift of the nearest
    ''' observation, and then, if EstimateWhenNull, the regression at GDPPCPBaseYear.
    ''' </summary>
    Friend Function EstimateFromMostRecentRevBBH _
        (GDPPCPBaseYear As Single?,
          Year2Estimate As Int16,
          valtbl As IDictionary(Of String, Single?()),
          years() As Int16,
          tbldriver As IDictionary(Of String, Single?()),
          yearsDrv() As Int16,
          Country As String, FuncName As String, ByRef cntx As Data.IRebuildFacade,
          Optional MaxV As Single? = Nothing,
          Optional MinV As Single? = Nothing, Optional Conversion As String = "", Optional ConversionNumber As Double? = Nothing,
          Optional Proximity As Integer = 100, Optional EstimateWhenNull As Boolean = True
         ) As Single?
        EstimateFromMostRecentRevBBH = Nothing

        Dim YrPrev2Est As Int16 = 0
        Dim ValPrev2Est As Single? = Nothing
        Dim ValExact2Est As Single? = Nothing
        Dim YrNextFollowingEst As Nullable(Of Single) = 0
        Dim ValNextFollowingEst As Single? = Nothing
        ' The scan assumes years ascend. Each earlier year within Proximity (strictly less)
        ' overwrites the candidate, so the last one wins, and the first later year ends the loop
        ' with no Proximity check. Entries whose year is 0 or less are skipped.
        For col As Integer = 0 To years.Count - 1

            Dim H As Short = years(col)

            If H > 0 Then
                Dim V As Single? = valtbl(Country)(col)
                If V.HasValue Then
                    If H = Year2Estimate Then
                        ValExact2Est = V
                        Exit For
                    ElseIf H < Year2Estimate Then
                        If Year2Estimate - H < Proximity Then
                            YrPrev2Est = H
                            ValPrev2Est = V
                        End If
                    Else
                        YrNextFollowingEst = CSng(H)
                        ValNextFollowingEst = V
                        Exit For
                    End If
                End If
            End If
        Next

        If ValExact2Est.HasValue Then
            EstimateFromMostRecentRevBBH = ValExact2Est
        ElseIf ValPrev2Est.HasValue And ValNextFollowingEst.HasValue Then
            ' Linear interpolation: with 100 at 2010, 120 at 2014 and Year2Estimate 2012,
            ' del_value is 20 * 2 / 4 = 10, giving 110.
            Dim del_year As Single? = YrNextFollowingEst - YrPrev2Est
            Dim del_ratio As Int16 = Year2Estimate - YrPrev2Est
            Dim del_value As Single? = (ValNextFollowingEst - ValPrev2Est) * del_ratio / del_year
            EstimateFromMostRecentRevBBH = ValPrev2Est + del_value
        Else
            Dim Yr1 As Single?
            Dim Val1 As Single?
            ' The later neighbour is preferred as anchor. With neither neighbour, Yr1 is 0 and
            ' Val1 Nothing, and the Yr1 > 0 test below sends that case to the fallback.
            If ValNextFollowingEst.HasValue Then
                Yr1 = YrNextFollowingEst
                Val1 = ValNextFollowingEst
            Else
                Yr1 = CSng(YrPrev2Est)
                Val1 = ValPrev2Est
            End If

            Dim ValExact2EstDriver As Single? = Nothing
            Dim ValHist As Single? = Nothing

            ' Reads the driver at the anchor year and at Year2Estimate; if a year repeats in
            ' yearsDrv, the last matching column wins.
            For col As Integer = 0 To yearsDrv.Count - 1
                Dim drvY As Single = yearsDrv(col)
                If drvY = Yr1 Then
                    ValHist = tbldriver(Country)(col)
                End If
                If yearsDrv(col) = Year2Estimate Then
                    ValExact2EstDriver = tbldriver(Country)(col)
                End If
            Next

            If ValExact2EstDriver.HasValue AndAlso ValHist.HasValue AndAlso Yr1 > 0 Then
                ' When ConversionNumber is Nothing, the comparison yields Nothing, which the If
                ' treats as false, so no scaling happens.
                If Conversion = "Div" AndAlso ConversionNumber <> 0 Then
                    ValHist = CSng(ValHist / ConversionNumber)
                    ValExact2EstDriver = CSng(ValExact2EstDriver / ConversionNumber)
                End If

                ' The estimator is built over both keyed driver values and queried once per key.
                Dim pe As Data.SeriesEstimator =
                                    DirectCast(cntx, Data.IContext).GetRegression(FuncName) _
                                        .ToEstimator(New Dictionary(Of String, Single?) From {
                                                        {"DrvVAl_EstYear", ValExact2EstDriver},
                                                        {"DrvVal_LatestYear", ValHist}
                                                      })
                Dim EstimatedVal As Single? = pe.Invoke("DrvVAl_EstYear")
                Dim ObsValDrv As Single? = pe.Invoke("DrvVal_LatestYear")

                ' Val1 is moved by the fitted change between the two driver values: with Val1 50,
                ' a fit of 30 for the estimate year's driver and 25 for the anchor's, del_value is
                ' -5 and the result 55.
                Dim del_value As Single? = ObsValDrv - EstimatedVal

                EstimateFromMostRecentRevBBH = Val1 - del_value

                Dim val2lmt As Single? = EstimateFromMostRecentRevBBH

                ' The shifted result goes through AMAX with one tenth of Val1 as the other
                ' argument.
                EstimateFromMostRecentRevBBH = AMAX(val2lmt, CSng(0.1 * Val1))

            Else

                ' Without usable driver data, the regression is evaluated at GDPPCPBaseYear alone;
                ' with EstimateWhenNull false, the result stays Nothing.
                If EstimateWhenNull Then
                    Dim pe As Data.SeriesEstimator =
                                        DirectCast(cntx, Data.IContext).GetRegression(FuncName) _
                                            .ToEstimator(New Dictionary(Of String, Single?) From {
                                                            {"GDPPCPBaseYear", GDPPCPBaseYear}
                                            })
                    Dim ef As Single? = pe.Invoke("GDPPCPBaseYear")
                    EstimateFromMostRecentRevBBH = ef
                End If

            End If

            ' A missing bound defaults to the full Single range, so either bound can be applied
            ' alone. Exact and interpolated values never reach this step.
            If EstimateFromMostRecentRevBBH.HasValue And (MaxV.HasValue Or MinV.HasValue) Then
                EstimateFromMostRecentRevBBH = ApplyLimits(EstimateFromMostRecentRevBBH, MinV.GetValueOrDefault(Single.MinValue), MaxV.GetValueOrDefault(Single.MaxValue))
            End If

        End If

    End Function

    ''' <summary>
    ''' Variant of the BBH estimator that keeps a two-value window within a symmetric Proximity and
    ''' makes interpolation optional. Its fallback prefers a nearby observation over the regression,
    ''' and ReturnNullWhenNoData replaces that fallback with Nothing.
    ''' </summary>
    Friend Function EstimateFromMostRecentRevMTI _
        (GDPPCPBaseYear As Single?,
         Year2Estimate As Int16,
         valtbl As IDictionary(Of String, Single?()),
         years() As Int16,
         tbldriver As IDictionary(Of String, Single?()),
         yearsDrv() As Int16,
         Country As String, FuncName As String, ByRef cntx As Data.IRebuildFacade,
         Optional MaxV As Single? = Nothing,
         Optional MinV As Single? = Nothing, Optional Conversion As String = "", Optional ConversionNumber As Double? = Nothing,
         Optional Proximity As Integer = 100, Optional ReturnNullWhenNoData As Boolean = False, Optional UseInterpolation As Boolean = True
        ) As Single?
        EstimateFromMostRecentRevMTI = Nothing

        ' Both year holders start at 0, so every non-exact value within Proximity reaches one of
        ' the last two branches.
        Dim YrPrev2Est As Int16? = 0
        Dim ValPrev2Est As Single? = Nothing
        Dim ValExact2Est As Single? = Nothing
        Dim YrNextFollowingEst As Int16? = 0
        Dim ValNextFollowingEst As Single? = Nothing
        ' Years are taken in array order, and values more than Proximity years away in either
        ' direction are ignored; the first exact match ends the scan.
        For col As Integer = 0 To years.Count - 1
            Dim H As Int16 = years(col)
            If H > 0 Then
                Dim V As Single? = valtbl(Country)(col)
                If V.HasValue Then
                    If H = Year2Estimate Then
                        ValExact2Est = V
                        Exit For
                    ElseIf Math.Abs(Year2Estimate - H) > Proximity Then
                    ElseIf Not YrPrev2Est.HasValue Then
                        YrPrev2Est = H
                        ValPrev2Est = V
                    ElseIf Not YrNextFollowingEst.HasValue Then
                        YrNextFollowingEst = H
                        ValNextFollowingEst = V
                    ElseIf UseInterpolation AndAlso ValPrev2Est.HasValue AndAlso
                           (YrPrev2Est.Value < Year2Estimate) <> (YrNextFollowingEst.Value < Year2Estimate) Then
                        ' For interpolation, a pair on both sides of Year2Estimate is kept.
                    Else
                        ' Slides the pair forward (when interpolating, until it lies on both
                        ' sides of Year2Estimate); otherwise it ends as the last two non-empty
                        ' values within Proximity. These can both lie before or both after
                        ' Year2Estimate. With values at 2010 and 2012 and Year2Estimate
                        ' 2015, the step below extrapolates as V2010 + (V2012 - V2010) * 5 / 2.
                        YrPrev2Est = YrNextFollowingEst
                        ValPrev2Est = ValNextFollowingEst
                        YrNextFollowingEst = H
                        ValNextFollowingEst = V
                    End If
                End If
            End If
        Next

        If ValExact2Est.HasValue Then
            EstimateFromMostRecentRevMTI = ValExact2Est
        ElseIf UseInterpolation And ValPrev2Est.HasValue And ValNextFollowingEst.HasValue Then
            ' Interpolates, or extrapolates for a one-sided pair: 100 at 2010 and 120 at 2014 with
            ' Year2Estimate 2011 give 100 + 20 * 1 / 4 = 105.
            Dim del_year As Int16? = YrNextFollowingEst - YrPrev2Est
            Dim del_ratio As Int16 = Year2Estimate - YrPrev2Est.Value
            Dim del_value As Single? = (ValNextFollowingEst - ValPrev2Est) * del_ratio / del_year
            EstimateFromMostRecentRevMTI = ValPrev2Est + del_value
        Else
            Dim Yr1 As Single?
            Dim Val1 As Single?
            ' When interpolation is off or only one value was found, the later value of the window
            ' becomes the anchor.
            If ValNextFollowingEst.HasValue Then
                Yr1 = YrNextFollowingEst
                Val1 = ValNextFollowingEst
            Else
                Yr1 = YrPrev2Est
                Val1 = ValPrev2Est
            End If

            Dim ValExact2EstDriver As Single? = Nothing
            Dim ValHist As Single? = Nothing

            ' Same driver lookup as the BBH variant, with the last matching column winning for a
            ' repeated year.
            For col As Integer = 0 To yearsDrv.Count - 1
                Dim drvY As Single = yearsDrv(col)
                If drvY = Yr1 Then
                    ValHist = tbldriver(Country)(col)
                End If
                If yearsDrv(col) = Year2Estimate Then
                    ValExact2EstDriver = tbldriver(Country)(col)
                End If
            Next

            If ValExact2EstDriver.HasValue AndAlso ValHist.HasValue AndAlso Yr1 > 0 Then
                If Conversion = "Div" AndAlso ConversionNumber <> 0 Then
                    ValHist = CSng(ValHist / ConversionNumber)
                    ValExact2EstDriver = CSng(ValExact2EstDriver / ConversionNumber)
                End If

                Dim pe As Data.SeriesEstimator =
                                    DirectCast(cntx, Data.IContext).GetRegression(FuncName) _
                                        .ToEstimator(New Dictionary(Of String, Single?) From {
                                                        {"DrvVAl_EstYear", ValExact2EstDriver},
                                                        {"DrvVal_LatestYear", ValHist}
                                                      })
                Dim EstimatedVal As Single? = pe.Invoke("DrvVAl_EstYear")
                Dim ObsValDrv As Single? = pe.Invoke("DrvVal_LatestYear")


                Dim del_value As Nullable(Of Single) = ObsValDrv - EstimatedVal

                EstimateFromMostRecentRevMTI = Val1 - del_value

                Dim val2lmt As Single? = EstimateFromMostRecentRevMTI

                ' As in the BBH variant, the shifted value goes through AMAX with one tenth of
                ' Val1.
                EstimateFromMostRecentRevMTI = AMAX(val2lmt, CSng(0.1 * Val1))

            Else

                ' ReturnNullWhenNoData skips both the regression and the nearby-value fallback.
                If ReturnNullWhenNoData Then
                    EstimateFromMostRecentRevMTI = Nothing
                Else

                    Dim pe As Data.SeriesEstimator =
                                        DirectCast(cntx, Data.IContext).GetRegression(FuncName) _
                                            .ToEstimator(New Dictionary(Of String, Single?) From {
                                                            {"GDPPCPBaseYear", GDPPCPBaseYear}
                                            })
                    Dim ef As Single? = pe.Invoke("GDPPCPBaseYear")
                    EstimateFromMostRecentRevMTI = ef

                    ' Only values within Proximity set the year holders, so Yr1 is positive
                    ' exactly when such a value was kept. In that case Val1 overwrites the
                    ' regression result, which survives only when no nearby value exists.
                    If Yr1 > 0 AndAlso
                       Math.Abs(Year2Estimate - CShort(Yr1)) <= Proximity Then
                        EstimateFromMostRecentRevMTI = Val1
                    End If

                End If

            End If

            ' Limits apply only on this path, as in the BBH variant.
            If EstimateFromMostRecentRevMTI.HasValue And (MaxV.HasValue Or MinV.HasValue) Then
                EstimateFromMostRecentRevMTI = ApplyLimits(EstimateFromMostRecentRevMTI, MinV.GetValueOrDefault(Single.MinValue), MaxV.GetValueOrDefault(Single.MaxValue))
            End If

        End If

    End Function
End Module
