Imports IFs.Data
Imports IFs.Data.EstimateExtensions

Partial Public Module Commons

#Region "Variable transformation"

  ''' <summary>
  ''' Gets the non-missing value from a series of <paramref name="years"/>.
  ''' </summary>
  ''' <param name="GDPPCPBaseYear">Last value of GDP per capita in the base year of the series.</param>
  ''' <param name="Year2Estimate">The reference year where the value needs to be estimated.</param>
  ''' <param name="valtbl">The reference table containing the series of float values (specified as: [Category:*][year:*]) to be estimated.</param>
  ''' <param name="years">The list of the years for which data are provided in <paramref name="valtbl"/>.</param>
  ''' <param name="tbldriver">the reference table containing the driver variable - specified as [Cat:*] [yrs:*] </param>
  ''' <param name="yearsDrv">The list of years for which data are provided in <paramref name="tbldriver"/>.</param>
  ''' <param name="Country">The name of the active country.</param>
  ''' <param name="FuncName">Name of the regressor function to be used to estimate the value from the scatter, if any.</param>
  ''' <param name="cntx">The context providing the regression functions.</param>
  ''' <param name="MaxV">End-use maximum value.</param>
  ''' <param name="MinV">End-use minimum value.</param>
  ''' <param name="ValTbl1">Conversion table name</param>
  ''' <param name="years1">list of years of the conversion table</param>
  ''' <param name="ValTbl1Formula">Formula to convert the values with the conversion table: an operator applied with the table value, followed by an operator and a number.</param>
  ''' <param name="DrvFormula">Formula to convert the driver values: an operator followed by a number.</param>
  ''' <param name="Proximity">Max. distance of past <paramref name="years"/> from <paramref name="Year2Estimate"/> to be considered in the estimation.</param>
  ''' <param name="SlopeDir">Specify the slope of the curve to avoid unrealistic local segments.</param>
  ''' <param name="Grate">Growth rate used to bend the driver-based estimate; zero disables the bending. Grate can be negative or positive.</param>
  ''' <returns>The value read or estimated for <paramref name="Year2Estimate"/>.</returns>
  Friend Function ReadOrEstimateDataPoint(GDPPCPBaseYear As Single?,
                                          Year2Estimate As Short,
                                          valtbl As IDictionary(Of String, Single?()),
                                          years As Short(),
                                          tbldriver As IDictionary(Of String, Single?()),
                                          yearsDrv As Short(),
                                          Country As String,
                                          FuncName As String,
                                          ByRef cntx As IRebuildFacade,
                                          Optional MaxV As Single? = Nothing,
                                          Optional MinV As Single? = Nothing,
                                          Optional ValTbl1 As IDictionary(Of String, Single?()) = Nothing,
                                          Optional years1 As Short() = Nothing,
                                          Optional ValTbl1Formula As String = "",
                                          Optional DrvFormula As String = "",
                                          Optional Proximity As Integer = 100,
                                          Optional SlopeDir As String = "Upward",
                                          Optional Grate As Single = 0) As Single?
    Dim valPost As Single?, valPre As Single?, valAveragePostPre As Single? = Nothing
    Dim valPostVal As Single? = Nothing, valPreVal As Single? = Nothing, yearsPost As Single = 0, yearsPre As Single?
    Dim valNext1 As Single? = Nothing, valNext2 As Single? = Nothing
    Dim valPron As Single? = Nothing
    Dim valOrig As Single?, yearsOrig As Single?

    'Search in values before the year param - overwrite allowing to set always the value from the closest year
    For ix As Integer = 0 To years.Count - 1
      Dim YvPre As Single? = years(ix)

      ' Years of zero or less are skipped. Later matches overwrite earlier past ones, so with
      ' ascending years valPostVal ends as the closest past year within Proximity. The first
      ' usable year from Year2Estimate onward stops the scan.
      If YvPre > 0 Then

        Dim val = valtbl(Country)(ix)
        If val IsNot Nothing Then
          'How much far is the searched year?
          If YvPre = Year2Estimate Then
            'Search in the conversion table - in case the value exists but needs to be converted
            Commons.ValueConversion(val, CShort(YvPre), ValTbl1, years1, Country, ValTbl1Formula)
            ' ValueConversion can clear val when there is no conversion value within two years,
            ' a zero divisor or a bad formula; the year then counts as missing and the search
            ' goes on.
            If val IsNot Nothing Then
              valPron = val
              Exit For  'The first instance is what we seek
            End If
          ElseIf YvPre = Year2Estimate + 1 Then
            'Search in the conversion table - in case the value exists but needs to be converted
            Commons.ValueConversion(val, CShort(YvPre), ValTbl1, years1, Country, ValTbl1Formula)
            If val IsNot Nothing Then
              valNext1 = val
              Exit For  'The first instance is what we seek
            End If
          ElseIf YvPre = Year2Estimate + 2 Then
            'Search in the conversion table - in case the value exists but needs to be converted
            Commons.ValueConversion(val, CShort(YvPre), ValTbl1, years1, Country, ValTbl1Formula)
            If val IsNot Nothing Then
              valNext2 = val
              Exit For  'The first instance is what we seek
            End If
          ElseIf YvPre = Year2Estimate - 1 Then
            'Search in the conversion table - in case the value exists but needs to be converted
            Commons.ValueConversion(val, CShort(YvPre), ValTbl1, years1, Country, ValTbl1Formula)
            ' valPre holds Year2Estimate-1 and valPost holds Year2Estimate-2; neither ends the
            ' loop because a nearer year may still match.
            If val IsNot Nothing Then valPre = val
          ElseIf YvPre = Year2Estimate - 2 Then
            'Search in the conversion table - in case the value exists but needs to be converted
            Commons.ValueConversion(val, CShort(YvPre), ValTbl1, years1, Country, ValTbl1Formula)
            If val IsNot Nothing Then valPost = val
          ElseIf YvPre < Year2Estimate Then
            If (Year2Estimate - YvPre) < Proximity Then
              'Search in the conversion table - in case the value exists but needs to be converted
              Commons.ValueConversion(val, CShort(YvPre), ValTbl1, years1, Country, ValTbl1Formula)
              If val IsNot Nothing Then
                yearsPost = YvPre.Value
                valPostVal = val
              End If
            End If
          Else
            'Search in the conversion table - in case the value exists but needs to be converted
            Commons.ValueConversion(val, CShort(YvPre), ValTbl1, years1, Country, ValTbl1Formula)
            If val IsNot Nothing Then
              ' yearsPre and valPreVal hold the first later year beyond +2, while yearsPost and
              ' valPostVal hold the closest earlier one.
              yearsPre = YvPre
              valPreVal = val
              Exit For  'The first instance is what we seek
            End If
          End If
        End If
      End If
    Next

    ' Priority is the exact year, then +1, -1, +2, -2. Values taken here are never clamped by
    ' MaxV or MinV.
    If valPron.HasValue Then
      valAveragePostPre = valPron 'If there, read from the table cell corresponding to Year2Estimate
    ElseIf valNext1.HasValue Then
      valAveragePostPre = valNext1
    ElseIf valPre.HasValue Then
      valAveragePostPre = valPre
    ElseIf valNext2.HasValue Then
      valAveragePostPre = valNext2
    ElseIf valPost.HasValue Then
      valAveragePostPre = valPost
    Else
      'No non-na data or no data at all
      'Either because valtbl(Year2Estimate) is na or because nothing else could be found.

      'Interpolate between the nearest past and future values
      If valPostVal.HasValue And valPreVal.HasValue Then
        ' Linear interpolation, e.g. 10 in 2010 and 20 in 2020 give 15 for 2015. Interpolated
        ' values are not clamped by MaxV or MinV either.
        valAveragePostPre = valPostVal + (valPreVal - valPostVal) * (Year2Estimate - yearsPost) / (yearsPre - yearsPost)
      Else
        ' The later year is preferred as the anchor. With no data at all, yearsOrig is 0 and
        ' valOrig is Nothing, which forces the GDP regression below.
        If valPreVal.HasValue Then
          yearsOrig = yearsPre
          valOrig = valPreVal
        Else
          yearsOrig = yearsPost
          valOrig = valPostVal
        End If
        Dim newvar1 As Single? = Nothing
        Dim newvar2 As Single? = Nothing
        For ixReg As Integer = 0 To yearsDrv.Count - 1
          ' Years are matched by their text, so the Single yearsOrig and the Short years compare
          ' as e.g. "2015".
          If yearsDrv(ixReg).ToString.Trim() = yearsOrig.ToString.Trim() Then newvar1 = tbldriver(Country)(ixReg)
          If yearsDrv(ixReg).ToString.Trim() = Year2Estimate.ToString.Trim() Then newvar2 = tbldriver(Country)(ixReg)
        Next

        ' Both driver values must exist; otherwise the GDP-based regression is used.
        If yearsOrig > 0 AndAlso newvar2 IsNot Nothing AndAlso newvar1 IsNot Nothing Then
          'Convert the original parameter as requested
          If DrvFormula.Length > 0 Then
            ' Everything after the operator must parse as a number or CSng throws. A "/" with
            ' zero leaves the driver values unconverted.
            Dim lgth As Single? = CSng(DrvFormula.Remove(0, 1))
            ' calculate value for an operator
            Select Case DrvFormula.Substring(0, 1)
              Case "/"
                If lgth <> 0 Then
                  newvar1 /= lgth
                  newvar2 /= lgth
                End If
              Case "*"
                newvar1 *= lgth
                newvar2 *= lgth
              Case "+"
                newvar1 += lgth
                newvar2 += lgth
              Case "-"
                newvar1 -= lgth
                newvar2 -= lgth
              Case "^"
                newvar1 = CType(newvar1 ^ lgth, Single)
                newvar2 = CType(newvar2 ^ lgth, Single)
            End Select
          End If
          'Compute a dictionary
          Dim dic As New Dictionary(Of String, Single?)
          dic.Add("DrvVAl_EstYear", newvar2)
          dic.Add("DrvVal_NearestYear", newvar1)
          Dim newestim = cntx.GetRegression(FuncName).ToEstimator(dic)
          Dim dummyHistVal = newestim.Invoke("DrvVAl_EstYear")
          Dim dummyEstimVal = newestim.Invoke("DrvVal_NearestYear")

          ' valMean is f(nearest year) minus f(estimation year), so the result is valOrig
          ' shifted by the model's change between the two years.
          Dim valMean = dummyEstimVal - dummyHistVal
          If Grate <> 0 Then
            'Bend the curve forward based on a Grate. The higher the grate, the higher the delta - the bend is progressive.
            Dim minVal As Double? = dummyHistVal
            Dim lvalVal As Double = 1 + Grate
            ' Example: Grate 0.02, anchor 2020 and target 2015 give delta 4 and a factor of
            ' about 1.0824, so the bound handed to Amin is about 8.24% of f(estimation year).
            Dim delta = yearsOrig - Year2Estimate - 1
            Dim newval = lvalVal ^ delta
            Dim newAmin As Single? = CSng(minVal * newval)
            valMean = Amin(valMean, newAmin - dummyHistVal)
          End If

          'Compute the estimate from the original value and the driver delta.
          valAveragePostPre = valOrig - valMean

          ' E.g. valOrig 50 floors the estimate at 5.
          valAveragePostPre = AMAX(valAveragePostPre, CSng(0.1 * valOrig)) 'not below 10% of the original value
        Else
          Dim sl As New Dictionary(Of String, Single?)
          sl.Add("GDPPCPBaseYear", GDPPCPBaseYear)
          Dim regr = cntx.GetRegression(FuncName).ToEstimator(sl)
          valAveragePostPre = regr.Invoke("GDPPCPBaseYear")

          ' Only the exact text "Upward" bounds the regression value: it may not exceed a later
          ' known value nor fall below an earlier one.
          If valOrig IsNot Nothing Then
            If yearsOrig > Year2Estimate Then
              If SlopeDir = "Upward" Then valAveragePostPre = Amin(valAveragePostPre, valOrig)
            Else
              If SlopeDir = "Upward" Then valAveragePostPre = AMAX(valAveragePostPre, valOrig)
            End If
          End If
        End If

        ' These bounds apply only to driver or regression estimates.
        If valAveragePostPre IsNot Nothing Then
          'End use min and max
          If MaxV IsNot Nothing Then valAveragePostPre = Amin(MaxV, valAveragePostPre)
          If MinV IsNot Nothing Then valAveragePostPre = AMAX(MinV, valAveragePostPre)
        End If
      End If
    End If

    Return valAveragePostPre
  End Function

  Friend Sub ValueConversion(ByRef Value2Convert As Single?, YearVal As Short,
                             ValTblConvert As IDictionary(Of String, Single?()), ByVal years As Short(),
                             ByVal CtryName As String, ByVal FormulaConvert As String)
    Dim val As Single?
    Dim val1 As Single? = Nothing
    Dim val_1 As Single? = Nothing
    Dim val_2 As Single? = Nothing
    Dim val2 As Single? = Nothing
    Dim val3 As Single? = Nothing

    'Trap answer if conversion not necessary (same values)
    If FormulaConvert = "" Then Exit Sub

    'Search the values: preferred is to put the preferred one last in the arguments
    For ix As Integer = 0 To years.Count - 1
      ' If years repeat, the last match wins. The table value is taken from the same year, else
      ' +1, -1, +2, -2.
      If years(ix) = YearVal Then val = ValTblConvert(CtryName)(ix)
      If years(ix) = YearVal - 1 Then val_1 = ValTblConvert(CtryName)(ix)
      If years(ix) = YearVal - 2 Then val_2 = ValTblConvert(CtryName)(ix)
      If years(ix) = YearVal + 1 Then val2 = ValTblConvert(CtryName)(ix)
      If years(ix) = YearVal + 2 Then val3 = ValTblConvert(CtryName)(ix)
    Next
    If val Is Nothing Then val = val2
    If val Is Nothing Then val = val_1
    If val Is Nothing Then val = val3
    If val Is Nothing Then val = val_2

    If val IsNot Nothing Then
      'Convert the original parameter as requested
      Select Case FormulaConvert.Substring(0, 1)
        Case "/"
          If val <> 0 Then
            Value2Convert /= val
          Else
            Value2Convert = Nothing
          End If
        Case "*"
          Value2Convert *= val
        Case "+"
          Value2Convert += val
        Case "-"
          Value2Convert -= val
        Case "^"
          Value2Convert = CType(Value2Convert ^ val, Single)
        Case Else
          Value2Convert = Nothing
      End Select

      Dim x As Single?
      ' A two-character formula leaves x Nothing, and nullable arithmetic then yields Nothing.
      If FormulaConvert.Length > 2 Then x = CSng(FormulaConvert.Remove(0, 2))

      If FormulaConvert.Length > 1 Then
        'Convert the original parameter as requested
        Select Case FormulaConvert.Substring(1, 1)
          Case "/"
            If x <> 0 Then
              Value2Convert /= x
            Else
              Value2Convert = Nothing
            End If
          Case "*"
            Value2Convert *= x
          Case "+"
            Value2Convert += x
          Case "-"
            Value2Convert -= x
          Case "^"
            Value2Convert = CType(Value2Convert ^ x, Single)
          Case Else
            Value2Convert = Nothing
        End Select
      Else
        ' A one-character formula has no second operator, so the result is discarded.
        Value2Convert = Nothing
      End If
    Else
      ' With no conversion value within two years, the result is Nothing.
      Value2Convert = Nothing
    End If
  End Sub

#End Region

End Module
