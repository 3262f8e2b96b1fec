' Replaces one model variable for one region with a value taken from exogenous forecast tables.
' The tables are keyed by the variable name plus two dimension strings, then by the region index
' as text, and hold one nullable value per table year. The global ifsexomodeltype picks the
' method. In mode 1 (technology) a present table value is written straight into the shared model
' arrays. In mode 2 (judgment) the model value becomes a stored base value times the ratio of this
' year's table value to last year's, so the model follows the table's growth rather than its
' level. In mode 3 (scenario analysis) only POP, GDPPCP and DEMOCPOLYARCHY are handled, and their
' previous values are saved first. All results go into module-level arrays, and every branch
' leaves through the single ExitReplaceVar label.
Imports IFs.Data

Partial Public Module Commons

    ''' <summary>
    ''' sYr is a year in text form, parsed with CShort for the table lookup and CInt for comparisons
    ''' with context.FirstYear. SGDPR is the divisor used to turn an exogenous GDP into the
    ''' percentage in gdprext, so callers must supply it for GDPPCP after the first year.
    ''' ExogenousYrNo keeps its incoming value (default -5) whenever no table or no table year is
    ''' found. bGDPPCPExogenous is only ever set to True here, never cleared.
    ''' </summary>
    Public Sub ReplaceVarWithExogenousForecastxReg(sVarName As String, sDim2 As String, sDim3 As String, sYr As String, iReg As Integer, ByVal context As IForecastContext, Optional ByRef bGDPPCPExogenous As Boolean = False, Optional ByVal SGDPR As Single = 0, Optional ByRef ExogenousYrNo As Integer = -5)
        Dim iIdx As Integer, TMPSng As Single, SGDP As Single
        Dim IntVal As Integer, TMPSng2 As Single
        Dim TMPLkUp As String, iSaveYr As Short
        ' The CDR and CBR groups are used only by the judgment-mode DEATHS and BIRTHS branches.
        Dim CDR1 As Single, CDR2 As Single, CDRRATIO1 As Single, CDRRATIO2 As Single, CDRFACTOR As Single
        Dim CBR1 As Single, CBR2 As Single, CBRRATIO1 As Single, CBRRATIO2 As Single, CBRFACTOR As Single


        ' The key is a plain concatenation with no separator, e.g. "EDYRSAG15" + "Male" + "" gives
        ' "EDYRSAG15Male"; callers must pass sDim2 and sDim3 exactly as they were used when the
        ' tables were built.
        TMPLkUp = sVarName + sDim2 + sDim3
        ' With no table for this key, nothing in the model is touched and ExogenousYrNo stays as
        ' the caller passed it.
        If Not IFsVarsExTbls.ContainsKey(TMPLkUp) Then GoTo ExitReplaceVar
        ' TMPArray3 maps a region number in text form to an array of nullable yearly values; a
        ' value without HasValue means the table has no figure for that region and year.
        Dim TMPArray3 As IDictionary(Of String, Single?()) = IFsVarsExTbls(TMPLkUp)
        ' TMPArray is the list of years that the per-region value arrays are indexed by;
        ' getYearIdx turns sYr into a position in it.
        Dim TMPArray = IFsVarsExTblsYrs(TMPLkUp)

        Dim TMPLkUpL As String, TMPArrayL As IDictionary(Of String, Single?())
        Dim TMPArrayL2() As Short, iYrNo As Short
        ' Judgment-mode BIRTHS and DEATHS are scaled against the POP table with the same
        ' dimensions, so that table and its own year position iYrNo are fetched here. This code
        ' assumes such a POP table exists. iYrNo comes from the POP table's year list, which can
        ' differ from the variable's own list.
        If CInt(ifsexomodeltype) = 2 AndAlso (sVarName = "BIRTHS" OrElse sVarName = "DEATHS") Then
            TMPLkUpL = "POP" + sDim2 + sDim3

            TMPArrayL = IFsVarsExTbls(TMPLkUpL)
            TMPArrayL2 = IFsVarsExTblsYrs(TMPLkUpL)
            iYrNo = getYearIdx(TMPArrayL2, CShort(sYr))

        End If

        ' A result of -1 is treated below as the year being absent from the table.
        iSaveYr = getYearIdx(TMPArray, CShort(sYr))

        ' When the year is absent and the mode is not scenario analysis, no value is replaced. For
        ' GDPPCP in judgment mode, the current GDPPCP is still copied into Economy.sGDPPCP so that
        ' later ratio steps chain from the model's own value, and the caller is told GDPPCP counts
        ' as exogenous. Scenario mode is let through with -1 because its fallback branches need to
        ' run.
        If iSaveYr = -1 And CInt(ifsexomodeltype) <> 3 Then
            'aadata (no scenario business)
            If sVarName = "GDPPCP" Then
                If DeclareVars.ifsexomodeltype = 2 Then Economy.sGDPPCP(iReg) = GDPPCP(iReg)
                bGDPPCPExogenous = True
            End If
            GoTo ExitReplaceVar
        End If

        ' This is set before any mode checks, so the caller gets the year position even when the
        ' value for this region turns out to be missing.
        ExogenousYrNo = iSaveYr

        '*******************************************************************************
        'Technology mode
        '*******************************************************************************
        Dim yStr = iReg.ToString ' each iReg, a Dictionary entry

        ' Technology mode writes the table value itself. When the region has no value for this
        ' year, the whole block is skipped and the model keeps its own value.
        If CInt(ifsexomodeltype) = 1 Then

            If TMPArray3(yStr)(iSaveYr).HasValue Then

                If sVarName = "TFR" Then
                    TFR(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "POP" Then
                    ' The total is set first because AdjustCohPop and IFsPOPSpreadAgeDst are both
                    ' handed the already updated POP for this region.
                    POP(iReg) = TMPArray3(yStr)(iSaveYr).Value
                    AdjustCohPop(agedst, POP, iReg)
                    IFsPOPSpreadAgeDst(iReg)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "POPURBAN" Then
                    ' The table holds urban population as a percentage of POP. For example, 40
                    ' with POP 50 gives POPURBAN 20. This uses whatever POP holds at the time of
                    ' the call.
                    POPURBAN(iReg) = TMPArray3(yStr)(iSaveYr) * POP(iReg) / 100
                    GoTo ExitReplaceVar
                End If

                If sVarName = "DEATHS" Then
                    DEATHS(iReg) = TMPArray3(yStr)(iSaveYr).Value
                    GoTo ExitReplaceVar
                End If

                If sVarName = "BIRTHS" Then
                    BIRTHS(iReg) = TMPArray3(yStr)(iSaveYr).Value
                    GoTo ExitReplaceVar
                End If

                If sVarName = "EDYRSAG15" Then
                    ' Column 1 is used for "Male" and 2 for "Female"; any other sDim2, including
                    ' an empty one, writes column 3. EDYRSAG25 below follows the same rule.
                    If sDim2 = "Male" Then
                        EDYRSAG15(iReg, 1) = TMPArray3(yStr)(iSaveYr).Value
                    ElseIf sDim2 = "Female" Then
                        EDYRSAG15(iReg, 2) = TMPArray3(yStr)(iSaveYr).Value
                    Else
                        EDYRSAG15(iReg, 3) = TMPArray3(yStr)(iSaveYr).Value
                    End If

                    GoTo ExitReplaceVar
                End If

                If sVarName = "EDYRSAG25" Then
                    If sDim2 = "Male" Then
                        EDYRSAG25(iReg, 1) = TMPArray3(yStr)(iSaveYr).Value
                    ElseIf sDim2 = "Female" Then
                        EDYRSAG25(iReg, 2) = TMPArray3(yStr)(iSaveYr).Value
                    Else
                        EDYRSAG25(iReg, 3) = TMPArray3(yStr)(iSaveYr).Value
                    End If

                    GoTo ExitReplaceVar
                End If

                If sVarName = "GDPPCP" Then
                    ' The table value is divided by 1000, e.g. 12000 becomes 12. GDPP, GDPPC
                    ' (through PPPCONV) and GDP are then rebuilt from it using the current POP.
                    ' SGDP keeps the GDP from before the overwrite.
                    GDPPCP(iReg) = TMPArray3(yStr)(iSaveYr) / 1000
                    GDPP(iReg) = GDPPCP(iReg) * POP(iReg)
                    GDPPC(iReg) = GDPPCP(iReg) / PPPCONV(iReg)
                    SGDP = GDP(iReg)
                    GDP(iReg) = GDPPC(iReg) * POP(iReg)
                    ' After the first year the new GDP is not kept directly. It is turned into a
                    ' percentage relative to SGDPR, e.g. GDP 105 with SGDPR 100 gives gdprext 5,
                    ' and GDP is then zeroed.
                    If CInt(sYr) > context.FirstYear Then
                        gdprext(iReg) = GDP(iReg) / SGDPR * 100 - 100
                        GDP(iReg) = 0

                    Else
                        bGDPPCPExogenous = True
                        For iIdx = 1 To NSec
                            VADD(iReg, iIdx) = VADD(iReg, iIdx) * GDP(iReg) / SGDP
                            ZS(iReg, iIdx) = ZS(iReg, iIdx) * GDP(iReg) / SGDP
                        Next

                    End If
                    GoTo ExitReplaceVar
                End If

                ' The following single-value variables take the table value as is, with no unit
                ' conversion.
                If sVarName = "migrater" Then
                    migrater(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "MIGRATEIN" Then
                    MIGRATEIN(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "MIGRATEOUT" Then
                    MIGRATEOUT(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "MIGRANTS" Then
                    MIGRANTS(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "MIGRANTSIN" Then
                    MIGRANTSIN(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "MIGRANTSOUT" Then
                    MIGRANTSOUT(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "C" Then
                    C(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "SFINTLWARALL" Then
                    SFINTLWARALL(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "SFCIVILWARUCDP" Then
                    SFCIVILWARUCDP(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "ENVTPCHG" Then
                    ENVTPCHG(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "ENVPRCHG" Then
                    ENVPRCHG(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "WTEMP" Then
                    ' WTEMP is one value with no region index, so each region's call overwrites it
                    ' and the last region processed for the year wins.
                    WTEMP = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "GINIDOM" Then
                    GINIDOM(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "DEMOCPOLYARCHY" Then
                    DEMOCPOLYARCHY(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "CARANN" Then
                    CARANN(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "YL" Then
                    YL(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "I" Then
                    I(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "ENDEM" Then
                    ENDEM(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "INFRAELEC" Then
                    INFRAELEC(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "INFRAELECACC" Then
                    ' The table gives a target for column 3, and all three columns are scaled by
                    ' target over the current column 3. For example, a current value of 80 with a
                    ' target of 60 gives a factor of 0.75 on columns 1 to 3. A zero column 3 gives
                    ' factor 1, leaving them unchanged.
                    If INFRAELECACC(iReg, 3) <> 0 Then
                        TMPSng = CSng(TMPArray3(yStr)(iSaveYr)) / INFRAELECACC(iReg, 3)
                    Else
                        TMPSng = 1
                    End If

                    For iIdx = 1 To 3
                        INFRAELECACC(iReg, iIdx) = INFRAELECACC(iReg, iIdx) * TMPSng
                    Next
                    GoTo ExitReplaceVar
                End If

                If sVarName = "LD" Then
                    ' Only the "Crop" dimension is handled; other LD dimensions fall through and
                    ' change nothing. Column 1 is set to the target, and the change is taken from
                    ' columns 2 to 5 in proportion to their size, so the total over the five
                    ' columns stays the same. For example, crop going from 100 to 120 with others
                    ' 50, 30, 20 and 0 (sum 100) removes 20% of each: 40, 24, 16, 0.
                    If sDim2 = "Crop" Then
                        TMPSng = CSng(TMPArray3(yStr)(iSaveYr).Value) - LD(iReg, 1)
                        TMPSng2 = 0
                        For IntVal = 2 To 5
                            TMPSng2 = CSng(TMPSng2 + LD(iReg, IntVal))
                        Next
                        LD(iReg, 1) = CSng(TMPArray3(yStr)(iSaveYr).Value)
                        ' When columns 2 to 5 sum to zero there is nothing to take from, so only
                        ' column 1 changes and the total grows.
                        If TMPSng2 > 0 Then
                            For IntVal = 2 To 5
                                LD(iReg, IntVal) = CSng(LD(iReg, IntVal) - TMPSng * LD(iReg, IntVal) / TMPSng2)
                            Next
                        End If
                        ' sld is kept equal to the adjusted LD so the judgment-mode restore step
                        ' has the latest values to go back to.
                        For IntVal = 1 To 5
                            sld(iReg, IntVal) = LD(iReg, IntVal)
                        Next
                        GoTo ExitReplaceVar
                    End If
                End If

                If sVarName = "ENP" Then
                    ' For "Total" all six columns are scaled so that their sum equals the target.
                    ' For example, a current sum of 10 with a target of 12 multiplies each column
                    ' by 1.2. "OthRenew" overwrites column 6 alone, which changes the total.
                    If sDim2 = "Total" Then
                        TMPSng2 = 0
                        For IntVal = 1 To 6
                            TMPSng2 = TMPSng2 + ENP(iReg, IntVal)
                        Next
                        TMPSng = CSng(TMPArray3(yStr)(iSaveYr).Value) - TMPSng2
                        If TMPSng2 > 0 Then
                            For IntVal = 1 To 6
                                ENP(iReg, IntVal) = ENP(iReg, IntVal) + TMPSng * ENP(iReg, IntVal) / TMPSng2
                            Next
                        End If
                        GoTo ExitReplaceVar
                    ElseIf sDim2 = "OthRenew" Then
                        ENP(iReg, 6) = TMPArray3(yStr)(iSaveYr).Value
                        GoTo ExitReplaceVar
                    End If
                End If

                If sVarName = "SANITATION" Then
                    ' Column 3 is set to the target and the difference is taken from columns 1 and
                    ' 2 in proportion to their size, so the sum of the three columns holds
                    ' whenever columns 1 and 2 are positive.
                    If sDim2 = "Improved" Then
                        TMPSng = TMPArray3(yStr)(iSaveYr).Value - SANITATION(iReg, 3)
                        TMPSng2 = 0
                        For IntVal = 1 To 2
                            TMPSng2 = TMPSng2 + SANITATION(iReg, IntVal)
                        Next
                        SANITATION(iReg, 3) = CSng(TMPArray3(yStr)(iSaveYr).Value)
                        If TMPSng2 > 0 Then
                            For IntVal = 1 To 2
                                SANITATION(iReg, IntVal) = SANITATION(iReg, IntVal) _
                                - TMPSng * SANITATION(iReg, IntVal) / TMPSng2
                            Next
                        End If
                        GoTo ExitReplaceVar
                    End If
                End If

                If sVarName = "WATSAFE" Then
                    ' Same pattern as SANITATION: column 3 takes the target for "Piped", and
                    ' columns 1 and 2 absorb the change in proportion.
                    If sDim2 = "Piped" Then
                        TMPSng = TMPArray3(yStr)(iSaveYr).Value - WATSAFE(iReg, 3)
                        TMPSng2 = 0
                        For IntVal = 1 To 2
                            TMPSng2 = TMPSng2 + WATSAFE(iReg, IntVal)
                        Next
                        WATSAFE(iReg, 3) = TMPArray3(yStr)(iSaveYr).Value
                        If TMPSng2 > 0 Then
                            For IntVal = 1 To 2
                                WATSAFE(iReg, IntVal) = WATSAFE(iReg, IntVal) - TMPSng * WATSAFE(iReg, IntVal) / TMPSng2
                            Next
                        End If
                        GoTo ExitReplaceVar
                    End If
                End If

                ' AGP and FDEM ignore sDim2. All three columns are scaled so their sum equals the
                ' table value, and nothing changes when the current sum is zero.
                If sVarName = "AGP" Then
                    TMPSng2 = 0
                    For IntVal = 1 To 3
                        TMPSng2 = TMPSng2 + AGP(iReg, IntVal)
                    Next
                    TMPSng = TMPArray3(yStr)(iSaveYr).Value - TMPSng2
                    If TMPSng2 > 0 Then
                        For IntVal = 1 To 3
                            AGP(iReg, IntVal) = AGP(iReg, IntVal) + TMPSng * AGP(iReg, IntVal) / TMPSng2
                        Next
                    End If
                    GoTo ExitReplaceVar
                End If

                If sVarName = "FDEM" Then
                    TMPSng2 = 0
                    For IntVal = 1 To 3
                        TMPSng2 = TMPSng2 + FDEM(iReg, IntVal)
                    Next
                    TMPSng = TMPArray3(yStr)(iSaveYr).Value - TMPSng2
                    If TMPSng2 > 0 Then
                        For IntVal = 1 To 3
                            FDEM(iReg, IntVal) = FDEM(iReg, IntVal) + TMPSng * FDEM(iReg, IntVal) / TMPSng2
                        Next
                    End If
                    GoTo ExitReplaceVar
                End If

                If sVarName = "COOKSTOVES" Then
                    ' Only column 1 is written, and only for "Traditional"; any other dimension
                    ' leaves COOKSTOVES unchanged.
                    If sDim2 = "Traditional" Then
                        COOKSTOVES(iReg, 1) = TMPArray3(yStr)(iSaveYr).Value
                    End If
                    GoTo ExitReplaceVar
                End If

                If sVarName = "GOVCORRUPT" Then
                    GOVCORRUPT(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                If sVarName = "GOVEFFECT" Then
                    GOVEFFECT(iReg) = TMPArray3(yStr)(iSaveYr)
                    GoTo ExitReplaceVar
                End If

                ' Variable names not listed above reach this point and leave the model unchanged.
                GoTo ExitReplaceVar

            End If
            '*******************************************************************************
            'Judgment mode
            '*******************************************************************************

        ElseIf CInt(ifsexomodeltype) = 2 Then
            ' In judgment mode the result is base × (table this year / table last year). The base
            ' is the s-prefixed stored value of the variable. Each divisor goes through AMAX with
            ' 0.000001.
            If TMPArray3(yStr)(iSaveYr).HasValue Then

                ' In the first year GDPPCP is not changed; its current value is only recorded as
                ' the base for later ratios.
                If CInt(sYr) = context.FirstYear And sVarName = "GDPPCP" Then
                    Economy.sGDPPCP(iReg) = GDPPCP(iReg)
                    bGDPPCPExogenous = True
                    GoTo ExitReplaceVar
                End If

                If CInt(sYr) > context.FirstYear Then

                    ' A ratio needs both the previous table year and a value in it. With either
                    ' missing, or in the first year for variables other than GDPPCP, nothing is
                    ' replaced.
                    If iSaveYr > 0 Then
                        If TMPArray3(yStr)(iSaveYr - 1).HasValue Then


                            If sVarName = "TFR" Then
                                ' Example: stfr 3.0 with the table going from 2.4 to 2.2 gives TFR
                                ' = 3.0 × 2.2 / 2.4 = 2.75.
                                TFR(iReg) = CSng(stfr(iReg) * TMPArray3(yStr)(iSaveYr) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "POPURBAN" Then
                                ' The table percentages are first turned into urban counts, using
                                ' current POP for this year and sPOPTotal for last year. The base
                                ' SPOPURBAN is then scaled by the ratio of those counts.
                                POPURBAN(iReg) = CSng(SPOPURBAN(iReg) * (TMPArray3(yStr)(iSaveYr) * POP(iReg) / 100) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1) * sPOPTotal(iReg) / 100))
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "DEATHS" Then
                                ' The two values read here come from the POP table for the
                                ' previous and current year. Each ratio is the deaths table value
                                ' over that year's POP table value. SCDR is scaled by how that
                                ' ratio moved, and the result is read per 1000 of the current POP.
                                ' Example: SCDR 8 with the ratio rising 10% gives 8.8, and POP 50
                                ' then gives 0.44 deaths.
                                CDR1 = CSng(TMPArrayL.Item(yStr)(iYrNo - 1))
                                CDR2 = CSng(TMPArrayL.Item(yStr)(iYrNo))
                                CDRRATIO1 = CSng(TMPArray3(yStr)(iSaveYr - 1)) / AMAX(0.000001, CDR1)
                                CDRRATIO2 = CSng(TMPArray3(yStr)(iSaveYr)) / AMAX(0.000001, CDR2)
                                CDRFACTOR = SCDR(iReg) * CDRRATIO2 / AMAX(0.000001, CDRRATIO1)
                                DEATHS(iReg) = CDRFACTOR / 1000 * POP(iReg)
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "BIRTHS" Then
                                ' BIRTHS mirrors DEATHS, using SCBR as the base rate per 1000 and
                                ' the current POP.
                                CBR1 = CSng(TMPArrayL.Item(yStr)(iYrNo - 1))
                                CBR2 = CSng(TMPArrayL.Item(yStr)(iYrNo))
                                CBRRATIO1 = CSng(TMPArray3(yStr)(iSaveYr - 1)) / AMAX(0.000001, CBR1)
                                CBRRATIO2 = CSng(TMPArray3(yStr)(iSaveYr)) / AMAX(0.000001, CBR2)
                                CBRFACTOR = SCBR(iReg) * CBRRATIO2 / AMAX(0.000001, CBRRATIO1)
                                BIRTHS(iReg) = CBRFACTOR / 1000 * POP(iReg)
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "EDYRSAG15" Then
                                If sDim2 = "Male" Then
                                    ' The ratio is applied in two steps, a multiply and then a
                                    ' divide, with the column chosen by sDim2 as in technology
                                    ' mode.
                                    EDYRSAG15(iReg, 1) = CSng(SEDYRSAG15v2(iReg, 1) * TMPArray3(yStr)(iSaveYr))
                                    EDYRSAG15(iReg, 1) = CSng(EDYRSAG15(iReg, 1) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                    GoTo ExitReplaceVar
                                ElseIf sDim2 = "Female" Then
                                    EDYRSAG15(iReg, 2) = CSng(SEDYRSAG15v2(iReg, 2) * TMPArray3(yStr)(iSaveYr))
                                    EDYRSAG15(iReg, 2) = CSng(EDYRSAG15(iReg, 2) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                    GoTo ExitReplaceVar
                                Else
                                    EDYRSAG15(iReg, 3) = CSng(SEDYRSAG15v2(iReg, 3) * TMPArray3(yStr)(iSaveYr))
                                    EDYRSAG15(iReg, 3) = CSng(EDYRSAG15(iReg, 3) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                    GoTo ExitReplaceVar
                                End If
                            End If

                            If sVarName = "EDYRSAG25" Then
                                If sDim2 = "Male" Then
                                    EDYRSAG25(iReg, 1) = CSng(SEDYRSAG25(iReg, 1) * TMPArray3(yStr)(iSaveYr))
                                    EDYRSAG25(iReg, 1) = CSng(EDYRSAG25(iReg, 1) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                    GoTo ExitReplaceVar
                                ElseIf sDim2 = "Female" Then
                                    EDYRSAG25(iReg, 2) = CSng(SEDYRSAG25(iReg, 2) * TMPArray3(yStr)(iSaveYr))
                                    EDYRSAG25(iReg, 2) = CSng(EDYRSAG25(iReg, 2) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                    GoTo ExitReplaceVar
                                Else
                                    EDYRSAG25(iReg, 3) = CSng(SEDYRSAG25(iReg, 3) * TMPArray3(yStr)(iSaveYr))
                                    EDYRSAG25(iReg, 3) = CSng(EDYRSAG25(iReg, 3) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                    GoTo ExitReplaceVar
                                End If
                            End If

                            If sVarName = "GDPPCP" Then
                                ' While gdpadjsw is 0 or gdprext is below -99.0, GDPPCP is rebuilt
                                ' from Economy.sGDPPCP times the table ratio. Economy.sGDPPCP is
                                ' then overwritten, so next year's ratio chains from this year's
                                ' result. GDP is turned into gdprext and zeroed, as in technology
                                ' mode.
                                If gdpadjsw = 0 Or gdprext(iReg) < -99.0# Then

                                    GDPPCP(iReg) = CSng(Economy.sGDPPCP(iReg) * TMPArray3(yStr)(iSaveYr))
                                    GDPPCP(iReg) = CSng(GDPPCP(iReg) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                    GDPP(iReg) = GDPPCP(iReg) * POP(iReg)
                                    GDPPC(iReg) = GDPPCP(iReg) / AMAX(0.000001, PPPCONV(iReg))
                                    Economy.sGDPPCP(iReg) = GDPPCP(iReg)
                                    SGDP = GDP(iReg)
                                    GDP(iReg) = GDPPC(iReg) * POP(iReg)
                                    gdprext(iReg) = GDP(iReg) / AMAX(0.000001, SGDPR) * 100 - 100
                                    GDP(iReg) = 0
                                Else
                                    ' Otherwise the existing gdprext decides: GDP = SGDPR × (1 +
                                    ' gdprext/100), e.g. 200 with gdprext 5 gives 210. GDPPC,
                                    ' GDPPCP and GDPP are then derived back from it, and GDP is
                                    ' zeroed again.
                                    GDP(iReg) = SGDPR * (1 + gdprext(iReg) / 100)
                                    GDPPC(iReg) = CSng(GDP(iReg) / POP(iReg))
                                    SGDP = GDP(iReg)
                                    GDPPCP(iReg) = CSng(GDPPC(iReg) * PPPCONV(iReg))
                                    Economy.sGDPPCP(iReg) = GDPPCP(iReg)
                                    GDPP(iReg) = GDPPCP(iReg) * POP(iReg)
                                    GDP(iReg) = 0

                                End If
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "migrater" Then
                                ' When the table changes sign between the two years, a ratio would
                                ' flip or explode. Instead the base value's size is kept and given
                                ' the sign of this year's table value. Example: base 3 with the
                                ' table going from 2 to -1 gives -3. Math.Sign of zero is 0, so a
                                ' zero in either year also takes this path. The five migration
                                ' variables below use the same rule.
                                If System.Math.Sign(TMPArray3(yStr)(iSaveYr).Value) <> Math.Sign(TMPArray3(yStr)(iSaveYr - 1).Value) Then
                                    If Math.Sign(TMPArray3(yStr)(iSaveYr).Value) <> Math.Sign(smigrater(iReg)) Then
                                        migrater(iReg) = -1 * smigrater(iReg)
                                    Else
                                        migrater(iReg) = smigrater(iReg)
                                    End If
                                Else
                                    migrater(iReg) = CSng(smigrater(iReg) * TMPArray3(yStr)(iSaveYr))
                                    migrater(iReg) = CSng(migrater(iReg) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                End If
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "MIGRATEIN" Then
                                If System.Math.Sign(TMPArray3(yStr)(iSaveYr).Value) <> Math.Sign(TMPArray3(yStr)(iSaveYr - 1).Value) Then
                                    If Math.Sign(TMPArray3(yStr)(iSaveYr).Value) <> Math.Sign(sMigrateIn(iReg)) Then
                                        MIGRATEIN(iReg) = -1 * sMigrateIn(iReg)
                                    Else
                                        MIGRATEIN(iReg) = sMigrateIn(iReg)
                                    End If
                                Else
                                    MIGRATEIN(iReg) = CSng(sMigrateIn(iReg) * TMPArray3(yStr)(iSaveYr))
                                    MIGRATEIN(iReg) = CSng(MIGRATEIN(iReg) / AMAX(TMPArray3(yStr)(iSaveYr - 1), 0.000001))
                                End If
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "MIGRATEOUT" Then
                                If System.Math.Sign(TMPArray3(yStr)(iSaveYr).Value) <> Math.Sign(TMPArray3(yStr)(iSaveYr - 1).Value) Then
                                    If Math.Sign(TMPArray3(yStr)(iSaveYr).Value) <> Math.Sign(sMigrateOut(iReg)) Then
                                        MIGRATEOUT(iReg) = -1 * sMigrateOut(iReg)
                                    Else
                                        MIGRATEOUT(iReg) = sMigrateOut(iReg)
                                    End If
                                Else
                                    MIGRATEOUT(iReg) = CSng(sMigrateOut(iReg) * TMPArray3(yStr)(iSaveYr))
                                    MIGRATEOUT(iReg) = CSng(MIGRATEOUT(iReg) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                End If
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "MIGRANTS" Then
                                If System.Math.Sign(TMPArray3(yStr)(iSaveYr).Value) <> Math.Sign(TMPArray3(yStr)(iSaveYr - 1).Value) Then
                                    If Math.Sign(TMPArray3(yStr)(iSaveYr).Value) <> Math.Sign(smigrants(iReg)) Then
                                        MIGRANTS(iReg) = -1 * smigrants(iReg)
                                    Else
                                        MIGRANTS(iReg) = smigrants(iReg)
                                    End If
                                Else
                                    MIGRANTS(iReg) = CSng(smigrants(iReg) * TMPArray3(yStr)(iSaveYr))
                                    MIGRANTS(iReg) = CSng(MIGRANTS(iReg) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                End If
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "MIGRANTSIN" Then
                                If System.Math.Sign(TMPArray3(yStr)(iSaveYr).Value) <> Math.Sign(TMPArray3(yStr)(iSaveYr - 1).Value) Then
                                    If Math.Sign(TMPArray3(yStr)(iSaveYr).Value) <> Math.Sign(SMigrantsIn(iReg)) Then
                                        MIGRANTSIN(iReg) = -1 * SMigrantsIn(iReg)
                                    Else
                                        MIGRANTSIN(iReg) = SMigrantsIn(iReg)
                                    End If
                                Else
                                    MIGRANTSIN(iReg) = CSng(SMigrantsIn(iReg) * TMPArray3(yStr)(iSaveYr))
                                    MIGRANTSIN(iReg) = CSng(MIGRANTSIN(iReg) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                End If
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "MIGRANTSOUT" Then
                                If System.Math.Sign(TMPArray3(yStr)(iSaveYr).Value) <> Math.Sign(TMPArray3(yStr)(iSaveYr - 1).Value) Then
                                    If Math.Sign(TMPArray3(yStr)(iSaveYr).Value) <> Math.Sign(SMigrantsOut(iReg)) Then
                                        MIGRANTSOUT(iReg) = -1 * SMigrantsOut(iReg)
                                    Else
                                        MIGRANTSOUT(iReg) = SMigrantsOut(iReg)
                                    End If
                                Else
                                    MIGRANTSOUT(iReg) = CSng(SMigrantsOut(iReg) * TMPArray3(yStr)(iSaveYr))
                                    MIGRANTSOUT(iReg) = CSng(MIGRANTSOUT(iReg) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                End If
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "POP" Then
                                ' POP is scaled from sPOPTotal, then the same two cohort routines
                                ' as in technology mode are called with the updated total.
                                POP(iReg) = CSng(sPOPTotal(iReg) * TMPArray3(yStr)(iSaveYr))
                                POP(iReg) = CSng(POP(iReg) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                AdjustCohPop(agedst, POP, iReg)
                                IFsPOPSpreadAgeDst(iReg)
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "C" Then
                                C(iReg) = CSng(sc(iReg) * TMPArray3(yStr)(iSaveYr))
                                C(iReg) = CSng(C(iReg) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "SFINTLWARALL" Then
                                SFINTLWARALL(iReg) = CSng(ssfintlwarall(iReg) * TMPArray3(yStr)(iSaveYr))
                                SFINTLWARALL(iReg) = CSng(SFINTLWARALL(iReg) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "SFCIVILWARUCDP" Then
                                SFCIVILWARUCDP(iReg) = CSng(sSFCIVILWARUCDP(iReg) * TMPArray3(yStr)(iSaveYr))
                                SFCIVILWARUCDP(iReg) = CSng(SFCIVILWARUCDP(iReg) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "ENVTPCHG" Then
                                ' ENVTPCHG, ENVPRCHG and WTEMP divide by the previous table value
                                ' directly, without the AMAX step used elsewhere.
                                ENVTPCHG(iReg) = CSng(SENVTPCHG(iReg) * TMPArray3(yStr)(iSaveYr) / TMPArray3(yStr)(iSaveYr - 1))
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "ENVPRCHG" Then
                                ENVPRCHG(iReg) = CSng(SENVPRCHG(iReg) * TMPArray3(yStr)(iSaveYr) / TMPArray3(yStr)(iSaveYr - 1))
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "WTEMP" Then
                                WTEMP = CSng(SWTEMP * TMPArray3(yStr)(iSaveYr) / TMPArray3(yStr)(iSaveYr - 1))
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "GINIDOM" Then
                                GINIDOM(iReg) = CSng(sGINIDOM(iReg) * TMPArray3(yStr)(iSaveYr))
                                GINIDOM(iReg) = CSng(GINIDOM(iReg) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "DEMOCPOLYARCHY" Then
                                DEMOCPOLYARCHY(iReg) = CSng(SocioPol.SDEMOCPOLYARCHY(iReg) * TMPArray3(yStr)(iSaveYr))
                                DEMOCPOLYARCHY(iReg) = CSng(DEMOCPOLYARCHY(iReg) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "CARANN" Then
                                CARANN(iReg) = CSng(SCARANN(iReg) * TMPArray3(yStr)(iSaveYr))
                                CARANN(iReg) = CSng(CARANN(iReg) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "YL" Then
                                YL(iReg) = CSng(syl(iReg) * TMPArray3(yStr)(iSaveYr))
                                YL(iReg) = CSng(YL(iReg) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "I" Then
                                I(iReg) = CSng(SI(iReg) * TMPArray3(yStr)(iSaveYr))
                                I(iReg) = CSng(I(iReg) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "ENDEM" Then
                                ENDEM(iReg) = CSng(SEnDem(iReg) * TMPArray3(yStr)(iSaveYr))
                                ENDEM(iReg) = CSng(ENDEM(iReg) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "INFRAELEC" Then
                                INFRAELEC(iReg) = CSng(SINFRAELEC(iReg) * TMPArray3(yStr)(iSaveYr))
                                INFRAELEC(iReg) = CSng(INFRAELEC(iReg) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "INFRAELECACC" Then

                                If INFRAELECACC(iReg, 3) <> 0 Then
                                    ' The target for column 3 is the base sINFRAELECACC column 3
                                    ' times the table ratio. All three columns are then scaled by
                                    ' that target over the current column 3, which is left alone
                                    ' when it is zero.
                                    TMPSng = CSng(sINFRAELECACC(iReg, 3) * TMPArray3(yStr)(iSaveYr))
                                    TMPSng = CSng(TMPSng / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                    TMPSng = TMPSng / INFRAELECACC(iReg, 3)
                                Else
                                    TMPSng = 1
                                End If

                                For iIdx = 1 To 3
                                    INFRAELECACC(iReg, iIdx) = INFRAELECACC(iReg, iIdx) * TMPSng
                                Next
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "LD" Then
                                If sDim2 = "Crop" Then
                                    ' The crop target is ssld column 1 times the table ratio. The
                                    ' difference from the current crop area is shifted out of
                                    ' columns 2 to 5 in proportion to their size, as in technology
                                    ' mode.
                                    TMPSng = CSng(ssld(iReg, 1) * TMPArray3(yStr)(iSaveYr))
                                    TMPSng = CSng(TMPSng / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                    TMPSng = TMPSng - LD(iReg, 1)
                                    TMPSng2 = 0
                                    For IntVal = 2 To 5
                                        TMPSng2 = CSng(TMPSng2 + LD(iReg, IntVal))
                                    Next

                                    LD(iReg, 1) = CSng(ssld(iReg, 1) * TMPArray3(yStr)(iSaveYr))
                                    LD(iReg, 1) = CSng(LD(iReg, 1) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))

                                    If TMPSng2 > 0 Then
                                        For IntVal = 2 To 5
                                            LD(iReg, IntVal) = CSng(LD(iReg, IntVal) - TMPSng * LD(iReg, IntVal) / TMPSng2)
                                            ' If a column would fall below 0.001, columns 1
                                            ' through that column are restored from sld and the
                                            ' loop stops. Any later columns keep the share already
                                            ' removed from them, or stay unadjusted.
                                            If LD(iReg, IntVal) < 0.001 Then
                                                For iLndIdx = 1 To IntVal
                                                    LD(iReg, iLndIdx) = sld(iReg, iLndIdx)
                                                Next iLndIdx
                                                Exit For
                                            End If

                                        Next
                                    End If

                                    ' Both sld and ssld take the final values, so next year's
                                    ' ratio is applied to this year's result.
                                    For IntVal = 1 To 5
                                        sld(iReg, IntVal) = LD(iReg, IntVal)
                                        ssld(iReg, IntVal) = LD(iReg, IntVal)
                                    Next
                                    GoTo ExitReplaceVar
                                End If
                            End If

                            If sVarName = "ENP" Then
                                If sDim2 = "Total" Then
                                    TMPSng2 = 0
                                    For IntVal = 1 To 6
                                        TMPSng2 = TMPSng2 + ENP(iReg, IntVal)
                                    Next
                                    ' The target total is SENPTOT times the table ratio, and all
                                    ' six columns are scaled to reach it. "OthRenew" sets column 6
                                    ' from SENPRENEW in the same ratio way.
                                    TMPSng = CSng(SENPTOT(iReg) * TMPArray3(yStr)(iSaveYr))
                                    TMPSng = CSng(TMPSng / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                    TMPSng = TMPSng - TMPSng2
                                    If TMPSng2 > 0 Then
                                        For IntVal = 1 To 6
                                            ENP(iReg, IntVal) = ENP(iReg, IntVal) + TMPSng * ENP(iReg, IntVal) / TMPSng2
                                        Next
                                    End If
                                    GoTo ExitReplaceVar
                                ElseIf sDim2 = "OthRenew" Then
                                    ENP(iReg, 6) = CSng(SENPRENEW(iReg) * TMPArray3(yStr)(iSaveYr))
                                    ENP(iReg, 6) = CSng(ENP(iReg, 6) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                    GoTo ExitReplaceVar
                                End If
                            End If

                            If sVarName = "SANITATION" Then
                                If sDim2 = "Improved" Then
                                    ' The column 3 target comes from SSANITATION column 3 times
                                    ' the ratio. Columns 1 and 2 give up the difference in
                                    ' proportion, as in technology mode. WATSAFE below does the
                                    ' same with SWATSAFE.
                                    TMPSng = CSng(SSANITATION(iReg, 3) * TMPArray3(yStr)(iSaveYr))
                                    TMPSng = CSng(TMPSng / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                    TMPSng = TMPSng - SANITATION(iReg, 3)
                                    TMPSng2 = 0
                                    For IntVal = 1 To 2
                                        TMPSng2 = TMPSng2 + SANITATION(iReg, IntVal)
                                    Next
                                    SANITATION(iReg, 3) = CSng(SSANITATION(iReg, 3) * TMPArray3(yStr)(iSaveYr))
                                    SANITATION(iReg, 3) = CSng(SANITATION(iReg, 3) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                    If TMPSng2 > 0 Then
                                        For IntVal = 1 To 2
                                            SANITATION(iReg, IntVal) = SANITATION(iReg, IntVal) - TMPSng * SANITATION(iReg, IntVal) / TMPSng2
                                        Next
                                    End If
                                    GoTo ExitReplaceVar
                                End If
                            End If

                            If sVarName = "WATSAFE" Then
                                If sDim2 = "Piped" Then
                                    TMPSng = CSng(SWATSAFE(iReg, 3) * TMPArray3(yStr)(iSaveYr))
                                    TMPSng = CSng(TMPSng / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                    TMPSng = TMPSng - WATSAFE(iReg, 3)
                                    TMPSng2 = 0
                                    For IntVal = 1 To 2
                                        TMPSng2 = TMPSng2 + WATSAFE(iReg, IntVal)
                                    Next
                                    WATSAFE(iReg, 3) = CSng(SWATSAFE(iReg, 3) * TMPArray3(yStr)(iSaveYr))
                                    WATSAFE(iReg, 3) = CSng(WATSAFE(iReg, 3) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                    If TMPSng2 > 0 Then
                                        For IntVal = 1 To 2
                                            WATSAFE(iReg, IntVal) = WATSAFE(iReg, IntVal) - TMPSng * WATSAFE(iReg, IntVal) / TMPSng2
                                        Next
                                    End If
                                    GoTo ExitReplaceVar
                                End If
                            End If

                            If sVarName = "AGP" Then
                                TMPSng2 = 0
                                For IntVal = 1 To 3
                                    TMPSng2 = TMPSng2 + AGP(iReg, IntVal)
                                Next
                                ' The target total is SAGPTOT times the ratio; FDEM below uses
                                ' SFDEMTOT the same way.
                                TMPSng = CSng(SAGPTOT(iReg) * TMPArray3(yStr)(iSaveYr))
                                TMPSng = CSng(TMPSng / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                TMPSng = TMPSng - TMPSng2
                                If TMPSng2 > 0 Then
                                    For IntVal = 1 To 3
                                        AGP(iReg, IntVal) = AGP(iReg, IntVal) + TMPSng * AGP(iReg, IntVal) / TMPSng2
                                    Next
                                End If
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "FDEM" Then
                                TMPSng2 = 0
                                For IntVal = 1 To 3
                                    TMPSng2 = TMPSng2 + FDEM(iReg, IntVal)
                                Next
                                TMPSng = CSng(SFDEMTOT(iReg) * TMPArray3(yStr)(iSaveYr))
                                TMPSng = CSng(TMPSng / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                TMPSng = TMPSng - TMPSng2
                                If TMPSng2 > 0 Then
                                    For IntVal = 1 To 3
                                        FDEM(iReg, IntVal) = FDEM(iReg, IntVal) + TMPSng * FDEM(iReg, IntVal) / TMPSng2
                                    Next
                                End If
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "COOKSTOVES" Then
                                If sDim2 = "Traditional" Then
                                    COOKSTOVES(iReg, 1) = CSng(SCOOKSTOVES(iReg, 1) * TMPArray3(yStr)(iSaveYr))
                                    COOKSTOVES(iReg, 1) = CSng(COOKSTOVES(iReg, 1) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                End If
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "GOVCORRUPT" Then
                                GOVCORRUPT(iReg) = CSng(sgovcorrupt(iReg) * TMPArray3(yStr)(iSaveYr))
                                GOVCORRUPT(iReg) = CSng(GOVCORRUPT(iReg) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                GoTo ExitReplaceVar
                            End If

                            If sVarName = "GOVEFFECT" Then
                                GOVEFFECT(iReg) = CSng(SGoveffect(iReg) * TMPArray3(yStr)(iSaveYr))
                                GOVEFFECT(iReg) = CSng(GOVEFFECT(iReg) / AMAX(0.000001, TMPArray3(yStr)(iSaveYr - 1)))
                                GoTo ExitReplaceVar
                            End If

                        End If

                    End If
                    ' Every judgment-mode path after the first year ends here, whether a value was
                    ' replaced or not.
                    GoTo ExitReplaceVar

                End If
            End If
            '*******************************************************************************
            'Scenario analysis mode
            '*******************************************************************************

        ElseIf CInt(ifsexomodeltype) = 3 Then

            ' On the first step, the call for region 1 re-dimensions the three save arrays to NR.
            ' ReDim without Preserve also sets every element back to zero, so region 1 must be
            ' processed first.
            If IY = 1 And iReg = 1 Then
                ReDim SEPOP(NR)
                ReDim SEGDPPOT(NR)
                ReDim SEDEMOCPOLYARCHY(NR)
            End If

            ' iSaveYr is checked here because scenario mode is let through even when the year is
            ' missing from the table.
            If iSaveYr >= 0 AndAlso TMPArray3(yStr)(iSaveYr).HasValue Then
                If sVarName = "POP" Then
                    ' The model's own POP is kept in SEPOP before the table value replaces it.
                    SEPOP(iReg) = POP(iReg)
                    POP(iReg) = CSng(TMPArray3(yStr)(iSaveYr).Value)
                    AdjustCohPop(agedst, POP, iReg)
                    IFsPOPSpreadAgeDst(iReg)
                ElseIf sVarName = "GDPPCP" Then
                    ' GDPPOT is saved in SEGDPPOT. The GDPPCP handling that follows matches
                    ' technology mode: thousands conversion, gdprext after the first year, sector
                    ' rescaling in the first year.
                    SEGDPPOT(iReg) = GDPPOT(iReg)
                    GDPPCP(iReg) = CSng(TMPArray3(yStr)(iSaveYr) / 1000)
                    GDPP(iReg) = CSng(GDPPCP(iReg) * POP(iReg))
                    GDPPC(iReg) = CSng(GDPPCP(iReg) / PPPCONV(iReg))
                    SGDP = GDP(iReg)
                    GDP(iReg) = CSng(GDPPC(iReg) * POP(iReg))
                    If CInt(sYr) > context.FirstYear Then
                        gdprext(iReg) = GDP(iReg) / SGDPR * 100 - 100
                        GDP(iReg) = 0
                    Else
                        bGDPPCPExogenous = True
                        For iIdx = 1 To NSec
                            VADD(iReg, iIdx) = CSng(VADD(iReg, iIdx) * GDP(iReg)) / SGDP
                            ZS(iReg, iIdx) = CSng(ZS(iReg, iIdx) * GDP(iReg)) / SGDP
                        Next
                    End If
                ElseIf sVarName = "DEMOCPOLYARCHY" Then
                    ' The model's own value is saved so the fallback branch below can scale
                    ' relative to it in a later call.
                    SEDEMOCPOLYARCHY(iReg) = DEMOCPOLYARCHY(iReg)
                    DEMOCPOLYARCHY(iReg) = CSng(TMPArray3(yStr)(iSaveYr).Value)
                End If
            ElseIf (sVarName = "POP") Then
                'Do nothing
            ElseIf (sVarName = "GDPPCP") Then
                ' do nothing  
            ElseIf (sVarName = "DEMOCPOLYARCHY") Then
                ' Without a table value, DEMOCPOLYARCHY becomes SocioPol.SDEMOCPOLYARCHY times the
                ' model's change since the last save. For example, a base of 6, saved 5 and
                ' current 5.5 gives 6.6. The current value then becomes the new saved value.
                TMPVal = CSng(SocioPol.SDEMOCPOLYARCHY(iReg) * DEMOCPOLYARCHY(iReg) / SEDEMOCPOLYARCHY(iReg))
                SEDEMOCPOLYARCHY(iReg) = DEMOCPOLYARCHY(iReg)
                DEMOCPOLYARCHY(iReg) = TMPVal
            End If

        End If
' The only exit; every early GoTo lands here with no further work.
ExitReplaceVar:

    End Sub
End Module
