' Builds the base-year primary education values for one country and stores them in per-country
' dictionaries: school length and start age, pupil-teacher ratio, intake, enrollment and survival
' (gross and net), completion rate, and graduate shares. Each value is read from its data table
' first; when it is missing, a GDP per capita (PPP) function lookup through XYTABL or a regression
' fills it, and most results are then clamped. Historic mode reads the value closest to
' cntx.FirstYear, while other modes read around BaseYear. ReadEdData is the shared reader, and the
' order of steps matters because later fill-ins and caps use values read earlier.
Imports IFs.Data

Partial Public Module Education

  Partial Public Class EDUAggregator
    Inherits Commons.DefaultSumAggregator


    'Return Empirical data for completion ratio (Total, New Version)
    Private Sub RecomputePrimaryTot_New_Init(sCountryName As String,
                                             EnrollTotfromdata As Boolean,
                                             PRIENRNTfromData As Boolean,
                                             IntakeGTfromData As Boolean,
                                             IntakeNTfromData As Boolean,
                                             SurvTotFromData As Boolean,
                                             PriCRTFromData As Boolean,
                                             GDPPCPPPTblCur As IDictionary(Of String, Single?()),
                                             yearsGDPPCP As Short(),
                                             cntx As IRebuildFacade)
      Dim temp As Single?, temp1 As Single?, MST, RET, RETCRT As Single
      Dim i As Int32, t1 As Single, t2 As Single, tv As Single?

      ' A missing length falls back to 5 years, and a missing start age falls back to 6.
      CEdprilen(sCountryName) = getYearOrMstRct(EDPriLenTbl, yrsEDPriLen, sCountryName, BaseYear)
      tv = CEdprilen(sCountryName)
      If Not tv.HasValue Then CEdprilen(sCountryName) = 5

      CEdpristart(sCountryName) = getYearOrMstRct(EDPriStartTbl, yrsEDPriStart, sCountryName, BaseYear)
      tv = CEdpristart(sCountryName)
      If Not tv.HasValue Then CEdpristart(sCountryName) = 6


      If cntx.HistoricMode Then
        'Retrieve PTR in Historic Mode
        temp = getClosestYrVal(EDPriPTRTbl, yrsEDPriPTRT, sCountryName, cntx.FirstYear, HistDist)
        If Not temp.HasValue Then
          XYTABL("GDP/Capita (PPP) Versus Primary Pupil Teacher Ratio (1970)", CGDPPCP(sCountryName), RET, cntx)
          temp = RET
        End If
      Else
        temp = getYearOrMstRct(EDPriPTRTbl, yrsEDPriPTRT, sCountryName, BaseYear)
        If Not temp.HasValue Then
          TbName = "GDP/Capita (PPP) Versus Primary Pupil Teacher Ratio (2000)"
          XYTABL(TbName, CGDPPCP(sCountryName), RET, cntx)
          temp = RET
        End If
      End If
      ' The pupil-teacher ratio is clamped to 10..90, so 95 becomes 90 and 4 becomes 10.
      CEdPriPTR(sCountryName) = AMAX(10!, Amin(90!, temp))

      ' These values and imputation flags are reset before the reads and fill-ins below, so stale
      ' values for this country cannot carry over.
      CEDPRIINTT(sCountryName) = Nothing
      CEDPRIENRGT(sCountryName) = Nothing
      CEDPRISURT(sCountryName) = Nothing

      CEDPRIINTNT(sCountryName) = Nothing
      CEDPRIENRNT(sCountryName) = Nothing

      CEDPRIINTTImp(sCountryName) = False
      CEDPRIENRTImp(sCountryName) = False
      CEDPRISURTImp(sCountryName) = False
      CEDPRIINTNTImp(sCountryName) = False
      CEDPRIENRNTImp(sCountryName) = False
      CEDPRICRTImp(sCountryName) = False

      'Intake Total: total number of new students per total population in primary age
      i = 0
      ' The trailing arguments are MaxVal, MinVal, HistMaxval, HistMinval, Proximity,
      ' HistProximity and UYr. They only set warning ranges and search windows. The same table is
      ' passed twice, so ReadEdData never tries a second table here.
      ReadEdData(EDPriIntTotTbl, yrsEDPriIntTot, "SeriesEdPriAIRTotal", sCountryName, EDPriIntTotTbl, yrsEDPriIntTot, "SeriesEdPriAIRTotal", CEDPRIINTT(sCountryName), cntx, 270, 5, 270, 1, 7, HistDist, i)

      'Enrollment Total: Number of student aged 7-12 per population 7-12 (it could be more than 100% because some students are younger and some are older)
      i = 0
      ReadEdData(EDPriEnrGTotTbl, yrsEDPriEnrGTot, "SeriesEdPriEnrollGrossTotalPcnt", sCountryName, EDPriEnrGTotTbl, yrsEDPriEnrGTot, "SeriesEdPriEnrollGrossTotalPcnt", CEDPRIENRGT(sCountryName), cntx, 245, 5, 245, 1, 7, HistDist, i)

      'Survival Total: number of students enter primary age that survive primary school age divide by number entering primary age
      i = 0
      ReadEdData(EDPriSurTotTbl, yrsEDPriSurTot, "SeriesEdPriSurvivalTotal", sCountryName, EDPriSurTotTbl, yrsEDPriSurTot, "SeriesEdPriSurvivalTotal", CEDPRISURT(sCountryName), cntx, 100, 5, 100, 1, 7, HistDist, i)

      'In some country only the intake gross and intake net is measured, no enrollment gross and enrollment net
      'In this case it is necessary to convert intake gross and intake net into enrollment gross and enrollment net
      If cntx.HistoricMode Then
        ' This call must run after the three gross reads above, because it takes their results.
        ' The three bound pairs differ by mode: intake uses 170/1 in historic mode and 200/5
        ' otherwise.
        FillInEdPriGross(CEDPRIINTT(sCountryName), CEDPRIENRGT(sCountryName), CEDPRISURT(sCountryName), CEdprilen(sCountryName), sCountryName, NGender, 170, 1, 145, 1, 100, 1, CEDPRIINTTImp(sCountryName), CEDPRIENRTImp(sCountryName), CEDPRISURTImp(sCountryName), cntx)
      Else
        FillInEdPriGross(CEDPRIINTT(sCountryName), CEDPRIENRGT(sCountryName), CEDPRISURT(sCountryName), CEdprilen(sCountryName), sCountryName, NGender, 200, 5, 145, 5, 100, 5, CEDPRIINTTImp(sCountryName), CEDPRIENRTImp(sCountryName), CEDPRISURTImp(sCountryName), cntx)
      End If

      'Initialize Intake Net extrapolated: if model structure required that intake net is equal to enrollment net for the graduation age. This is used in education calculation
      i = 0
      ' The extrapolated net intake entry is created empty, and ReadEdDataExt then fills it from
      ' the net intake table and the two age tables.
      CEDPRIINTNTExt.Add(sCountryName, Nothing)

      ReadEdDataExt(EDPriIntNTotTbl, yrsEDPriIntNTot, sCountryName, "SeriesEdPriNIRTotal%", EdPriIntNTotUAge1Tbl, yrsEdPriIntNTotUAge1, EdPriIntNTotOAge1Tbl, yrsEdPriIntNTotOAge1, CEDPRIINTNTExt(sCountryName), cntx, 150, 5, 150, 5, 5, HistDist, i)

      tv = CEDPRIINTNTExt(sCountryName)

      If Not tv.HasValue Then
        CEDPRIINTNT(sCountryName) = Nothing
      Else
        ' Net intake is capped by total intake and then by 100. With total 92 and extrapolated 97,
        ' both become 92. With total 130 and extrapolated 110, the extrapolated value stays 110
        ' and net becomes 100.
        CEDPRIINTNTExt(sCountryName) = Amin(CEDPRIINTT(sCountryName), CEDPRIINTNTExt(sCountryName))
        CEDPRIINTNT(sCountryName) = Amin(100!, CEDPRIINTNTExt(sCountryName))
      End If

      'Enrollment Net Total
      i = 0
      ReadEdData(EDPriEnrNTotTbl, yrsEDPriEnrNTot, "SeriesEdPriEnrollNetTotalPcnt", sCountryName, EDPriEnrNTotTbl, yrsEDPriEnrNTot, "SeriesEdPriEnrollNetTotalPcnt", CEDPRIENRNT(sCountryName), cntx, 100, 5, 100, 5, 7, HistDist, i)

      ' This runs after enrollment net is read, and it can work from net intake, gross totals,
      ' survival and school length.
      FillInEdPriNet(CEDPRIINTNT(sCountryName), CEDPRIINTT(sCountryName), CEDPRIENRNT(sCountryName), CEDPRIENRGT(sCountryName), CEDPRISURT(sCountryName), CEdprilen(sCountryName), sCountryName, 1, CEDPRIINTNTImp(sCountryName), CEDPRIENRNTImp(sCountryName), cntx)

      tv = CEDPRIINTNTExt(sCountryName)
      ' When no extrapolated value was found, it takes whatever net intake FillInEdPriNet left.
      If Not tv.HasValue Then CEDPRIINTNTExt(sCountryName) = CEDPRIINTNT(sCountryName)

      ' Only the non-historic branch can clear this flag; in historic mode the completion rate
      ' always comes from the function table.
      PriCRTFromData = True
      If cntx.HistoricMode Then
        'Retrieve CRT (historic)
        XYTABL("GDP/Capita (PPP) Versus Primary Completion Total (2000)", CGDPPCP(sCountryName), RET, cntx)
        temp = RET
      Else
        ' The most recent year from getMR is passed along with BaseYear and a window of 5 years.
        ' Data above 120 is treated as missing.
        temp1 = getMR(EDPriCRTotTbl, yrsEDPriCRTot, sCountryName)
        temp = getYearAroundOrRecent(EDPriCRTotTbl, yrsEDPriCRTot, sCountryName, temp1, BaseYear, False, 5)
        If temp > 120 Then temp = Nothing
        ' The function table name is built from BaseYear and then resolved by
        ' getFunctionNameYrOrMstRct. The lookup result RETCRT is computed even when data exists,
        ' but it is used only when temp is empty.
        TbName = "GDP/Capita (PPP 2011) Versus Primary Completion Rate Total (" & CInt(BaseYear) & ") Log"
        TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, cntx)
        XYTABL(TbName, CGDPPCP(sCountryName), RETCRT, cntx)
        If Not temp.HasValue Then
          PriCRTFromData = False
          temp = RETCRT
          CEDPRICRTImp(sCountryName) = True
        End If
        ' These entries are created empty so the growth-rate call can fill the start year, end
        ' year and start value for the period it averages.
        CEDPRICRIYR.Add(sCountryName, Nothing)
        CEDPRICRFYR.Add(sCountryName, Nothing)
        CEDPRICRIVal.Add(sCountryName, Nothing)
        CEDPRICRGR(sCountryName) = getAnnualGrowthRatePeriodAvgExtended(EDPriCRTotTbl, yrsEDPriCRTot, sCountryName, BaseYear, CEDPRICRIYR(sCountryName), CEDPRICRFYR(sCountryName), CEDPRICRIVal(sCountryName), 0.1!, 0.0005!, 5, 20, 16, 3, True, True, 2000, 4, 2, 2, 2)
      End If
      ' Completion is clamped to 5..120, so a function value of 3 becomes 5.
      CEdPriCRT(sCountryName) = AMAX(5!, Amin(120!, temp))

      If cntx.HistoricMode Then
        ' The lower clamp bound is 0.2 in historic mode and 3 otherwise. Historic lookups fall
        ' back from the closest year to an LReg on constant-dollar GDPPCP, and then to the 1960
        ' function table.
        T1 = 0.2
        'Retrieve PerTot (historic)  (0 to 100)
        temp = getClosestYrVal(EDPriPerTotTbl, yrsEDPriPerTot, sCountryName, cntx.FirstYear, HistDist)
        If Not temp.HasValue Then
          temp = LReg(EDPriPerTotTbl, yrsEDPriPerTot, "GDPPCP" & ConstantDollarsYear.ToString, sCountryName, "", cntx.FirstYear, cntx, 100.0, 0.0, "Div", 1000.0, 7)
        End If
        If Not temp.HasValue Then
          XYTABL("GDP/Capita (PPP) Versus Primary Graduates Total (1960)", CGDPPCP(sCountryName), RET, cntx)
          temp = RET
        End If
      Else
        T1 = 3
        temp1 = getMR(EDPriPerTotTbl, yrsEDPriPerTot, sCountryName)
        temp = getYearOrEstimation(EDPriPerTotTbl, yrsEDPriPerTot, sCountryName, temp1, BaseYear, 5, 15)
        If Not temp.HasValue Then
          TbName = "GDP/Capita (PPP 2000) Versus Primary Graduates 15+ Total (Log) (MostRecent)"
          XYTABL(TbName, CGDPPCP(sCountryName), RET, cntx)
          temp = RET
        End If
      End If
      ' Outside historic mode, an estimate of 1.5 becomes 3, and anything above 100 becomes 100.
      CEDPRIPERT(sCountryName) = AMAX(T1, Amin(100!, temp))

      If cntx.HistoricMode Then
        T1 = 0.2
        'Retrieve PerTot15to24 (historic)  (0 to 100)
        temp = getClosestYrVal(EdPriPerTot15to24Tbl, yrsEdPriPerTot15to24, sCountryName, cntx.FirstYear, HistDist)
        If Not temp.HasValue Then
          temp = LReg(EdPriPerTot15to24Tbl, yrsEdPriPerTot15to24, "GDPPCP" & ConstantDollarsYear.ToString, sCountryName, "", cntx.FirstYear, cntx, 100.0, 0.0, "Div", 1000.0, 7)
        End If
        If Not temp.HasValue Then
          XYTABL("GDP/Capita (PPP 2011) Versus Primary Graduates 15 to 24 Total (1960) Log", CGDPPCP(sCountryName), RET, cntx)
          temp = RET
        End If
      Else
        T1 = 3
        temp1 = getMR(EdPriPerTot15to24Tbl, yrsEdPriPerTot15to24, sCountryName)
        temp = getYearOrEstimation(EdPriPerTot15to24Tbl, yrsEdPriPerTot15to24, sCountryName, temp1, BaseYear, 5, 15)
        If Not temp.HasValue Then
          TbName = "GDP/Capita (PPP 2011) Versus Primary Graduates 15 to 24 Total (" & CInt(BaseYear) & ") Log"
          TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, cntx)
          XYTABL(TbName, CGDPPCP(sCountryName), RET, cntx)
          temp = RET
        End If
      End If
      ' The same clamp applies as for the total share, so 0.2 or 3 up to 100.
      CEDPRIPER15TO24T(sCountryName) = AMAX(T1, Amin(100!, temp))
      ' The 15-24 share is kept at least 2 points above the total share. With a total of 60 and a
      ' 15-24 value of 55, the result is 62. A total above 98 pushes the 15-24 share past 100.
      CEDPRIPER15TO24T(sCountryName) = AMAX(CEDPRIPERT(sCountryName) + 2, CEDPRIPER15TO24T(sCountryName))

    End Sub

    ''' <summary>
    ''' Fills VarData by reference. Out-of-range values are only reported through Debug.Print and
    ''' never clamped. When the value is Nothing, the range comparisons are not True, so a missing
    ''' value raises no warning.
    ''' </summary>
    Public Sub ReadEdData(DataTbl As IDictionary(Of String, Single?()), years As Short(), DataTblName As String, sCountryName As String, DataTbl1 As IDictionary(Of String, Single?()), years1 As Short(), DataTbl1Name As String, ByRef VarData As Single?, cntx As IRebuildFacade, Optional MaxVal As Single = 100!, Optional MinVal As Single = 0, Optional HistMaxval As Single = 100!, Optional HistMinval As Single = 0, Optional Proximity As Int32 = 7, Optional ByVal HistProximity As Int32 = 100, Optional UYr As Int32 = 0)

      Try
        If cntx.HistoricMode Then
          VarData = getClosestYrVal(DataTbl, years, sCountryName, cntx.FirstYear, HistProximity)
          ' The second table is consulted only when the first gave nothing and the two table names
          ' differ.
          If VarData Is Nothing And Not DataTblName = DataTbl1Name Then
            VarData = getClosestYrVal(DataTbl1, years1, sCountryName, cntx.FirstYear, HistProximity)
          End If

          If VarData < HistMinval Then
            Debug.Print("Education Pre-Processor Warning: Value for " & sCountryName & " in Table " & DataTblName & " is too Low; " & VarData)
          ElseIf VarData > HistMaxval Then
            Debug.Print("Education Pre-Processor Warning: Value for " & sCountryName & " in Table " & DataTblName & " is too high; " & VarData)
          End If
        Else
          ' Most recent year from getMR plus BaseYear, Proximity and UYr choose which observation
          ' is returned.
          Dim MST = getMR(DataTbl, years, sCountryName)
          VarData = getYearAroundOrRecent(DataTbl, years, sCountryName, MST, BaseYear, False, Proximity, UYr)

          If VarData Is Nothing And Not DataTblName = DataTbl1Name Then
            MST = getMR(DataTbl1, years1, sCountryName)
            VarData = getYearAroundOrRecent(DataTbl1, years1, sCountryName, MST, BaseYear, False, Proximity, UYr)
          End If

          If VarData < MinVal Then
            Debug.Print("Education Pre-Processor Warning: Value for " & sCountryName & " in Table " & DataTblName & " is too Low; " & VarData)
          ElseIf VarData > MaxVal Then
            Debug.Print("Education Pre-Processor Warning: Value for " & sCountryName & " in Table " & DataTblName & " is too high; " & VarData)
          End If
        End If
      Catch ex As Exception
        ' Exceptions are printed and swallowed, and VarData keeps whatever it held when the error
        ' occurred.
        Debug.Print("Error in Educ PPc: ReadEdData " & ex.Message)
      End Try

    End Sub

  End Class

End Module
