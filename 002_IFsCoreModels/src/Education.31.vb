' Rebuilds, for one country, historical graduation and completion values for primary, lower
' secondary, upper secondary and tertiary education, each by male, female and total, and stores
' them in twelve per-country series. A target year behind BaseYear is first derived from the
' country's entry age and level durations. Where observed data exist at that year (read with
' getHistAverage), the value is reconciled against companion flow series through
' ReconcileFlowRates, ReconcileSec_New or a tertiary enrolment cap. Where no data exist, the
' base-year value is shifted by how far a GDP-per-capita curve moves between the target year's GDP
' and the base-year GDP. Every section reuses the same locals, so each one resets them before it
' runs and writes its result before the next section overwrites them.
Imports IFs.Data

Partial Public Module Education
    Partial Public Class EDUAggregator : Inherits DefaultSumAggregator
        ''' <summary>
        ''' Each table arrives with the year array that indexes it, and the two must stay paired,
        ''' because every lookup below passes them side by side. Country-level values such as
        ''' CEdpristart, CEdprilen, CGDPPCP and the base-year rates are read by sCtry, so they must
        ''' already be set for this country before the call.
        ''' </summary>
        Private Sub RecomputeEducateGRateHist(cntx As IRebuildFacade, sCtry As String, ByRef GDPPCPPPTbl As IDictionary(Of String, Single?()), ByRef yrsGDPPCP() As Short, ByRef EDPriCRMaleTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriCRMale() As Short, ByRef EDPriIntMaleTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriIntMale() As Short, ByRef EDPriEnrGMaleTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriEnrGMale() As Short, ByRef EDPriSurMaleTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriSurMale() As Short, ByRef EDPriEnrNMaleTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriEnrNMale() As Short, ByRef EDPriIntNMaleTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriIntNMale() As Short, ByRef EDPriCRFemTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriCRFem() As Short, ByRef EDPriIntFemTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriIntFem() As Short, ByRef EDPriEnrGFemTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriEnrGFem() As Short, ByRef EDPriSurFemTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriSurFem() As Short, ByRef EDPriEnrNFemTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriEnrNFem() As Short, ByRef EDPriIntNFemTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriIntNFem() As Short, ByRef EDPriCRTotTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriCRTot() As Short, ByRef EDPriIntTotTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriIntTot() As Short, ByRef EDPriEnrGTotTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriEnrGTot() As Short, ByRef EDPriSurTotTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriSurTot() As Short, ByRef EDPriEnrNTotTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriEnrNTot() As Short, ByRef EDPriIntNTotTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriIntNTot() As Short, ByRef EDSecLowrGRateMaleTbl As IDictionary(Of String, Single?()), ByRef yrsEDSecLowrGRateMale() As Short, ByRef EDPriTranSecMaleTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriTranSecMale() As Short, ByRef EDSecLowrEnrGMaleTbl As IDictionary(Of String, Single?()), ByRef yrsEDSecLowrEnrGMale() As Short, ByRef EDSecLowrGRateFemTbl As IDictionary(Of String, Single?()), ByRef yrsEDSecLowrGRateFem() As Short, ByRef EDSecLowrGRateTotTbl As IDictionary(Of String, Single?()), ByRef yrsEDSecLowrGRateTot() As Short, ByRef EDPriTranSecFemTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriTranSecFem() As Short, ByRef EDSecLowrEnrGFemTbl As IDictionary(Of String, Single?()), ByRef yrsEDSecLowrEnrGFem() As Short, ByRef EDPriTranSecTotTbl As IDictionary(Of String, Single?()), ByRef yrsEDPriTranSecTot() As Short, ByRef EDSecLowrEnrGTotTbl As IDictionary(Of String, Single?()), ByRef yrsEDSecLowrEnrGTot() As Short, ByRef EDSecUpprGRateMaleTbl As IDictionary(Of String, Single?()), ByRef yrsEDSecUpprGRateMale() As Short, ByRef EDSecLowr2UpprMaleTbl As IDictionary(Of String, Single?()), ByRef yrsEDSecLowr2UpprMale() As Short, ByRef EDSecUpprEnrGMaleTbl As IDictionary(Of String, Single?()), ByRef yrsEDSecUpprEnrGMale() As Short, ByRef EDSecUpprGRateFemTbl As IDictionary(Of String, Single?()), ByRef yrsEDSecUpprGRateFem() As Short, ByRef EDSecLowr2UpprFemTbl As IDictionary(Of String, Single?()), ByRef yrsEDSecLowr2UpprFem() As Short, ByRef EDSecUpprEnrGFemTbl As IDictionary(Of String, Single?()), ByRef yrsEDSecUpprEnrGFem() As Short, ByRef EDSecUpprGRateTotTbl As IDictionary(Of String, Single?()), ByRef yrsEDSecUpprGRateTot() As Short, ByRef EDSecLowr2UpprTotTbl As IDictionary(Of String, Single?()), ByRef yrsEDSecLowr2UpprTot() As Short, ByRef EDSecUpprEnrGTotTbl As IDictionary(Of String, Single?()), ByRef yrsEDSecUpprEnrGTot() As Short, ByRef EDTerGRateMaleTbl As IDictionary(Of String, Single?()), ByRef yrsEDTerGRateMale() As Short, ByRef EDTerGRateFemTbl As IDictionary(Of String, Single?()), ByRef yrsEDTerGRateFem() As Short, ByRef EDTerGRateTotTbl As IDictionary(Of String, Single?()), ByRef yrsEDTerGRateTot() As Short, ByRef EDTerEnrgFemTbl As IDictionary(Of String, Single?()), ByRef yrsEDTerEnrgFem() As Short, ByRef EDTerEnrgMaleTbl As IDictionary(Of String, Single?()), ByRef yrsEDTerEnrgMale() As Short, ByRef EDTerEnrgTotTbl As IDictionary(Of String, Single?()), ByRef yrsEDTerEnrgTot() As Short)
            'Compute the historical points
            Dim iYear1, iYear2 As Integer
            ' PHISTS holds GDP per capita at the current target year iYear1. PHISTO holds it at
            ' iYear2 and is only used for the second upper secondary estimate.
            Dim PHISTS, PHISTO As Single?
            ' These hold the curve readings at the historical GDP (PHISTO2) and the base-year GDP
            ' (PHIST2). They are shared by all sections, and each imputed branch fills both before
            ' subtracting them, so stale values from an earlier section are never used.
            Dim PHISTO2, PHIST2 As Single
            Dim it, it2 As Integer
            Dim PHIST, PHISTU, RAW, RAWU As Object
            ' RAWD carries each section's result to its store. RAWS serves as the intake or
            ' transition input to the reconciliation calls, and in upper secondary it is reused to
            ' hold the second, iYear2-based estimate.
            Dim RAWD, RAWS, RAWTER, RAWUPPR, tmp0, tmp1, tmp2 As Single?
            Dim Used, UsedU As String
            ' These four bounds are passed, unchanged and in this order after the duration and six
            ' flags, to all three ReconcileFlowRates calls. Editing one changes the male, female
            ' and total primary reconciliations together.
            Const UBS As Single = 170
            Const LBS As Single = 100
            Const UBM As Single = 145
            Const LBM As Single = 120

            'Compute the number of years to specified history
            iYear1 = CInt(BaseYear - AMAX(New Single?(0.0F), 15 - CEdpristart(sCtry) - CEdprilen(sCtry)))

            ' Dividing a Nullable Single keeps Nothing when no historical GDP exists, so the
            ' HasValue test below still catches missing data. The table value is scaled by 1000,
            ' while the fallback and the base-year curve lookup use CGDPPCP as it stands.
            PHISTS = getHistAverage(GDPPCPPPTbl, yrsGDPPCP, sCtry, iYear1, 5, 0) / 1000
            If Not PHISTS.HasValue Then
                ' When history is missing, GDP is discounted backwards from the base-year value by
                ' a factor of 0.985 per year. For 10 years, 0.985^10 ≈ 0.86, so a CGDPPCP of 20
                ' becomes about 17.2. When iYear1 equals BaseYear, the exponent is 0 and CGDPPCP
                ' is used unchanged.
                PHISTS = CSng(CGDPPCP(sCtry) * 0.985 ^ (BaseYear - iYear1))
            End If

            ' Every section begins by resetting the shared locals it touches. A new section added
            ' to this method needs the same reset, or it would inherit the previous section's
            ' values.
            it = 0
            PHIST = Nothing
            RAW = Nothing
            ' If primary completion has a historical value at iYear1, that value is the starting
            ' point and is adjusted only when all companion series exist. If it has none, the Else
            ' branch imputes a value from the GDP curve.
            RAWD = getHistAverage(EDPriCRMaleTbl, yrsEDPriCRMale, sCtry, iYear1, 5, it)
            RAW = RAWD
            Used = "Raw"
            If RAWD.HasValue Then
                RAWS = getHistAverage(EDPriIntMaleTbl, yrsEDPriIntMale, sCtry, iYear1, 5, 0)
                tmp0 = getHistAverage(EDPriEnrGMaleTbl, yrsEDPriEnrGMale, sCtry, iYear1, 5, 0)
                tmp1 = getHistAverage(EDPriSurMaleTbl, yrsEDPriSurMale, sCtry, iYear1, 5, 0)
                tmp2 = getHistAverage(EDPriEnrNMaleTbl, yrsEDPriEnrNMale, sCtry, iYear1, 5, 0)
                RAWTER = getHistAverage(EDPriIntNMaleTbl, yrsEDPriIntNMale, sCtry, iYear1, 5, 0)
                ' Reconciliation needs all five companion series at iYear1. If any one is missing,
                ' RAWD stays as the raw historical average. VB's And evaluates every operand,
                ' which is harmless here because each operand is only a HasValue check.
                If RAWS.HasValue And tmp0.HasValue And tmp1.HasValue And tmp2.HasValue And RAWTER.HasValue Then
                    ' The intake value is read at the year the cohort entered primary, iYear1 -
                    ' duration + 1. For example, with iYear1 = BaseYear - 3 and a 6-year primary,
                    ' that is BaseYear - 8. A missing value becomes 0, so the call always receives
                    ' a number.
                    RAWUPPR = getYearAroundOrRecent(EDPriIntMaleTbl, yrsEDPriIntMale, sCtry, Nothing, iYear1 - CInt(CEdprilen(sCtry)) + 1, False, 5, 0)
                    If Not RAWUPPR.HasValue Then RAWUPPR = 0
                    ' Argument positions matter here. After the bounds and two 9999 values come
                    ' intake (RAWS), survival (tmp1), gross enrolment (tmp0), completion (RAWD),
                    ' net intake (RAWTER), net enrolment (tmp2) and the entry-year intake
                    ' (RAWUPPR). Whatever RAWD holds after this call is what gets stored below.
                    ReconcileFlowRates(cntx, CEdprilen(sCtry), True, True, True, True, True, True, UBS _
                         , LBS, UBM, LBM, New Single?(9999.0F), New Single?(9999.0F), RAWS, tmp1, tmp0, RAWD, RAWTER, tmp2, RAWUPPR)
                    Used = "AdjustedHist"
                End If
            Else
                ' The table name embeds BaseYear and then passes through getFunctionNameYrOrMstRct
                ' with BaseYear and the context before XYTABL uses it. The female and total
                ' sections follow the same two steps with their own names.
                TbName = ("GDP/Capita (PPP) Versus Primary Completion Male (" & BaseYear & ")")
                TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, cntx)
                If PHISTS.HasValue Then
                    ' The same curve is read twice: at the target-year GDP into PHISTO2, and at
                    ' the base-year GDP into PHIST2. Only their difference is used, so any
                    ' constant offset in the curve cancels out.
                    XYTABL(TbName, PHISTS, PHISTO2, cntx)
                    XYTABL(TbName, CGDPPCP(sCtry), PHIST2, cntx)
                    ' The FromData flag only chooses the label recorded in Used. RAWD is computed
                    ' the same way in both cases.
                    If PriCRMFromData Then
                        Used = "ImputedUsingAdjBaseData"
                    Else
                        Used = "ImputedUsingAdjBaseEst"
                    End If
                    ' The base-year rate is moved by the curve's change between the two GDP
                    ' levels. For example, with a base-year completion of 90, a curve reading of
                    ' 85 at current GDP and 70 at historical GDP, the result is 90 - (85 - 70) =
                    ' 75. No floor is applied in this primary section.
                    RAWD = CEdPriCRM(sCtry) - (PHIST2 - PHISTO2)
                    PHIST = PHISTO2
                Else
                    ' This branch keeps the base-year completion unchanged.
                    RAWD = CEdPriCRM(sCtry)
                    Used = "AdjustedBaseYear"
                End If
            End If

            ' The male primary result is stored. RAWD is overwritten by the female section next,
            ' so anything that needs the male value must read it from CEDPRIPER15TO19M.
            CEDPRIPER15TO19M(sCtry) = RAWD

            it = 0
            PHIST = Nothing
            RAW = Nothing
            ' The female primary section repeats the male steps with the female tables, CEdPriCRF
            ' and PriCRFFromData, at the same iYear1 and PHISTS.
            RAWD = getHistAverage(EDPriCRFemTbl, yrsEDPriCRFem, sCtry, iYear1, 5, it)
            RAW = RAWD
            Used = "Raw"
            If RAWD.HasValue Then
                RAWS = getHistAverage(EDPriIntFemTbl, yrsEDPriIntFem, sCtry, iYear1, 5, 0)
                tmp0 = getHistAverage(EDPriEnrGFemTbl, yrsEDPriEnrGFem, sCtry, iYear1, 5, 0)
                tmp1 = getHistAverage(EDPriSurFemTbl, yrsEDPriSurFem, sCtry, iYear1, 5, 0)
                tmp2 = getHistAverage(EDPriEnrNFemTbl, yrsEDPriEnrNFem, sCtry, iYear1, 5, 0)
                RAWTER = getHistAverage(EDPriIntNFemTbl, yrsEDPriIntNFem, sCtry, iYear1, 5, 0)
                If RAWS.HasValue And tmp0.HasValue And tmp1.HasValue And tmp2.HasValue And RAWTER.HasValue Then
                    RAWUPPR = getYearAroundOrRecent(EDPriIntFemTbl, yrsEDPriIntFem, sCtry, Nothing, iYear1 - CInt(CEdprilen(sCtry)) + 1, False, 5, 0)
                    If Not RAWUPPR.HasValue Then RAWUPPR = 0
                    ReconcileFlowRates(cntx, CEdprilen(sCtry), True, True, True, True, True, True, UBS _
                         , LBS, UBM, LBM, New Single?(9999.0F), New Single?(9999.0F), RAWS, tmp1, tmp0, RAWD, RAWTER, tmp2, RAWUPPR)
                    Used = "AdjustedHist"
                End If
            Else
                TbName = "GDP/Capita (PPP) Versus Primary Completion Female (" & CStr(BaseYear) & ")"
                TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, cntx)
                If PHISTS.HasValue Then
                    XYTABL(TbName, PHISTS, PHISTO2, cntx)
                    XYTABL(TbName, CGDPPCP(sCtry), PHIST2, cntx)
                    If PriCRFFromData Then
                        Used = "ImputedUsingAdjBaseData"
                    Else
                        Used = "ImputedUsingAdjBaseEst"
                    End If
                    RAWD = CEdPriCRF(sCtry) - (PHIST2 - PHISTO2)
                    PHIST = PHISTO2
                Else
                    RAWD = CEdPriCRF(sCtry)
                    Used = "AdjustedBaseYear"
                End If
            End If

            CEDPRIPER15TO19F(sCtry) = RAWD

            it = 0
            PHIST = Nothing
            RAW = Nothing
            ' The total primary section repeats the same steps with the total tables, CEdPriCRT
            ' and PriCRTFromData.
            RAWD = getHistAverage(EDPriCRTotTbl, yrsEDPriCRTot, sCtry, iYear1, 5, it)
            RAW = RAWD
            Used = "Raw"
            If RAWD.HasValue Then
                RAWS = getHistAverage(EDPriIntTotTbl, yrsEDPriIntTot, sCtry, iYear1, 5, 0)
                tmp0 = getHistAverage(EDPriEnrGTotTbl, yrsEDPriEnrGTot, sCtry, iYear1, 5, 0)
                tmp1 = getHistAverage(EDPriSurTotTbl, yrsEDPriSurTot, sCtry, iYear1, 5, 0)
                tmp2 = getHistAverage(EDPriEnrNTotTbl, yrsEDPriEnrNTot, sCtry, iYear1, 5, 0)
                RAWTER = getHistAverage(EDPriIntNTotTbl, yrsEDPriIntNTot, sCtry, iYear1, 5, 0)
                If RAWS.HasValue And tmp0.HasValue And tmp1.HasValue And tmp2.HasValue And RAWTER.HasValue Then
                    RAWUPPR = getYearAroundOrRecent(EDPriIntTotTbl, yrsEDPriIntTot, sCtry, Nothing, iYear1 - CInt(CEdprilen(sCtry)) + 1, False, 5, 0)
                    If Not RAWUPPR.HasValue Then RAWUPPR = 0
                    ReconcileFlowRates(cntx, CEdprilen(sCtry), True, True, True, True, True, True, UBS _
                         , LBS, UBM, LBM, New Single?(9999.0F), New Single?(9999.0F), RAWS, tmp1, tmp0, RAWD, RAWTER, tmp2, RAWUPPR)
                    Used = "AdjustedHist"
                End If
            Else
                TbName = "GDP/Capita (PPP) Versus Primary Completion Total (" & CStr(BaseYear) & ")"
                TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, cntx)
                If PHISTS.HasValue Then
                    XYTABL(TbName, PHISTS, PHISTO2, cntx)
                    XYTABL(TbName, CGDPPCP(sCtry), PHIST2, cntx)
                    If PriCRTFromData Then
                        Used = "ImputedUsingAdjBaseData"
                    Else
                        Used = "ImputedUsingAdjBaseEst"
                    End If
                    RAWD = CEdPriCRT(sCtry) - (PHIST2 - PHISTO2)
                    PHIST = PHISTO2
                Else
                    RAWD = CEdPriCRT(sCtry)
                    Used = "AdjustedBaseYear"
                End If
            End If

            CEDPRIPER15TO19T(sCtry) = RAWD

            ' The target year moves back for the lower secondary cohort. For example, with entry
            ' age 6, primary 6 and lower secondary 3, 20 - 15 = 5 gives BaseYear - 5. Unlike the
            ' primary formula there is no zero clamp, so durations summing past 20 put iYear1
            ' after BaseYear.
            iYear1 = CInt(BaseYear - (20 - CEdpristart(sCtry) - CEdprilen(sCtry) - CEdseclowrlen(sCtry)))
            ' PHISTS is recomputed for the new iYear1 and replaces the primary value, so all three
            ' lower secondary sections use GDP at this year.
            PHISTS = getHistAverage(GDPPCPPPTbl, yrsGDPPCP, sCtry, iYear1, 5, 0) / 1000
            If Not PHISTS.HasValue Then
                PHISTS = CSng(CGDPPCP(sCtry) * 0.985 ^ (BaseYear - iYear1))
            End If

            it = 0
            PHIST = Nothing
            RAW = Nothing
            ' Lower secondary male graduation is read at the lower secondary target year.
            RAWD = getHistAverage(EDSecLowrGRateMaleTbl, yrsEDSecLowrGRateMale, sCtry, iYear1, 5, it)
            RAW = RAWD
            Used = "Raw"
            If RAWD.HasValue Then
                RAWS = getHistAverage(EDPriTranSecMaleTbl, yrsEDPriTranSecMale, sCtry, iYear1, 5, 0)
                tmp0 = getHistAverage(EDSecLowrEnrGMaleTbl, yrsEDSecLowrEnrGMale, sCtry, iYear1, 5, 0)
                ' Primary completion is read at the same iYear1 and serves as the inflow series
                ' for the lower secondary reconciliation.
                tmp1 = getHistAverage(EDPriCRMaleTbl, yrsEDPriCRMale, sCtry, iYear1, 5, 0)
                If RAWS.HasValue And tmp0.HasValue And tmp1.HasValue Then
                    ' ReconcileSec_New takes the duration as an integer, three flags, then the
                    ' prior-level graduation (tmp1), enrolment (tmp0), transition (RAWS) and this
                    ' level's graduation (RAWD), followed by a 9999 value. The upper secondary
                    ' calls keep the same positional roles.
                    ReconcileSec_New(sCtry, CInt(CEdseclowrlen(sCtry)), True, True, True, tmp1, tmp0, RAWS, RAWD, New Single?(9999.0F))
                    Used = "AdjustedHist"
                End If
            Else
                ' For a Nullable Single, IsNot Nothing tests the same thing as HasValue. The
                ' imputation then mirrors primary, using the log-named lower secondary table and
                ' the base-year lower secondary graduation rate.
                TbName = "GDP/Capita (PPP 2011) Versus Secondary Lower Graduation Rate, All, Male (" & BaseYear & ") Log"
                TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, cntx)
                If PHISTS IsNot Nothing Then
                    XYTABL(TbName, PHISTS, PHISTO2, cntx)
                    XYTABL(TbName, CGDPPCP(sCtry), PHIST2, cntx)
                    If GradSLMfromData Then
                        Used = "ImputedUsingAdjBaseData"
                    Else
                        Used = "ImputedUsingAdjBaseEst"
                    End If
                    ' The imputation has the same form as primary. For example, a base of 60 with
                    ' curve readings 50 (current) and 40 (historical) gives 60 - 10 = 50, with no
                    ' floor.
                    RAWD = CEDSECLowrGRateM(sCtry) - (PHIST2 - PHISTO2)
                    PHIST = PHISTO2
                Else
                    RAWD = CEDSECLowrGRateM(sCtry)
                    Used = "AdjBaseData"
                End If
            End If

            CEDSECLOWRPER20TO24M(sCtry) = RAWD

            it = 0
            PHIST = Nothing
            RAW = Nothing
            ' The female lower secondary section repeats the male steps with the female tables,
            ' CEDSECLowrGRateF and GradSLFfromData.
            RAWD = getHistAverage(EDSecLowrGRateFemTbl, yrsEDSecLowrGRateFem, sCtry, iYear1, 5, it)
            RAW = RAWD
            Used = "Raw"
            If RAWD.HasValue Then
                RAWS = getHistAverage(EDPriTranSecFemTbl, yrsEDPriTranSecFem, sCtry, iYear1, 5, 0)
                tmp0 = getHistAverage(EDSecLowrEnrGFemTbl, yrsEDSecLowrEnrGFem, sCtry, iYear1, 5, 0)
                tmp1 = getHistAverage(EDPriCRFemTbl, yrsEDPriCRFem, sCtry, iYear1, 5, 0)
                If RAWS.HasValue And tmp0.HasValue And tmp1.HasValue Then
                    ReconcileSec_New(sCtry, CInt(CEdseclowrlen(sCtry)), True, True, True, tmp1, tmp0, RAWS, RAWD, New Single?(9999.0F))
                    Used = "AdjustedHist"
                End If
            Else
                TbName = "GDP/Capita (PPP 2011) Versus Secondary Lower Graduation Rate, All, Female (" & BaseYear & ") Log"
                TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, cntx)
                If PHISTS IsNot Nothing Then
                    XYTABL(TbName, PHISTS, PHISTO2, cntx)
                    XYTABL(TbName, CGDPPCP(sCtry), PHIST2, cntx)
                    If GradSLFfromData Then
                        Used = "ImputedUsingAdjBaseData"
                    Else
                        Used = "ImputedUsingAdjBaseEst"
                    End If
                    RAWD = CEDSECLowrGRateF(sCtry) - (PHIST2 - PHISTO2)
                    PHIST = PHISTO2
                Else
                    RAWD = CEDSECLowrGRateF(sCtry)
                    Used = "AdjustedBaseYear"
                End If
            End If

            CEDSECLOWRPER20TO24F(sCtry) = RAWD

            it = 0
            PHIST = Nothing
            RAW = Nothing
            ' The total lower secondary section repeats the same steps with the total tables,
            ' CEDSECLowrGRateT and GradSLTfromData.
            RAWD = getHistAverage(EDSecLowrGRateTotTbl, yrsEDSecLowrGRateTot, sCtry, iYear1, 5, it)
            RAW = RAWD
            Used = "Raw"
            If RAWD.HasValue Then
                RAWS = getHistAverage(EDPriTranSecTotTbl, yrsEDPriTranSecTot, sCtry, iYear1, 5, 0)
                tmp0 = getHistAverage(EDSecLowrEnrGTotTbl, yrsEDSecLowrEnrGTot, sCtry, iYear1, 5, 0)
                tmp1 = getHistAverage(EDPriCRTotTbl, yrsEDPriCRTot, sCtry, iYear1, 5, 0)
                If RAWS.HasValue And tmp0.HasValue And tmp1.HasValue Then
                    ReconcileSec_New(sCtry, CInt(CEdseclowrlen(sCtry)), True, True, True, tmp1, tmp0, RAWS, RAWD, New Single?(9999.0F))
                    Used = "AdjustedHist"
                End If
            Else
                TbName = "GDP/Capita (PPP 2011) Versus Secondary Lower Graduation Rate, All, Total (" & BaseYear & ") Log"
                TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, cntx)
                If PHISTS IsNot Nothing Then
                    XYTABL(TbName, PHISTS, PHISTO2, cntx)
                    XYTABL(TbName, CGDPPCP(sCtry), PHIST2, cntx)
                    If GradSLTfromData Then
                        Used = "ImputedUsingAdjBaseData"
                    Else
                        Used = "ImputedUsingAdjBaseEst"
                    End If
                    RAWD = CEDSECLowrGRateT(sCtry) - (PHIST2 - PHISTO2)
                    PHIST = PHISTO2
                Else
                    RAWD = CEDSECLowrGRateT(sCtry)
                    Used = "AdjustedBaseYear"
                End If
            End If

            CEDSECLOWRPER20TO24T(sCtry) = RAWD
            'Upper secondary is trickiest since we don't do major shift of lower secondary duration
            'Because of this there are, in principle a couple of graduation rates for upper secondary
            'in this aggregation effort.  The first is for the computation of the classic upper secondary graduation rate
            'the latter is to seperately compute the lower secondary graduation rate which then the upper secondary lower secondary
            'duration can be offset by CEdsecupprstart - CEdprilen-xxx
            iYear1 = CInt(BaseYear - (20 - CEdpristart(sCtry) - CEdprilen(sCtry) - CEdseclowrlen(sCtry) - CEdsecupprlen(sCtry)))
            ' iYear2 always lies 5 years before iYear1, because only the leading constant differs
            ' (25 versus 20). For example, with durations 6, 6, 3 and 3 summing to 18, iYear1 =
            ' BaseYear - 2 and iYear2 = BaseYear - 7.
            iYear2 = CInt(BaseYear - (25 - CEdpristart(sCtry) - CEdprilen(sCtry) - CEdseclowrlen(sCtry) - CEdsecupprlen(sCtry)))
            PHISTS = getHistAverage(GDPPCPPPTbl, yrsGDPPCP, sCtry, iYear1, 5, 0) / 1000
            If Not PHISTS.HasValue Then
                PHISTS = CSng(CGDPPCP(sCtry) * 0.985 ^ (BaseYear - iYear1))
            End If
            ' GDP at iYear2 gets its own history lookup and backward-discount fallback, so that
            ' the second upper secondary estimate reads the curve at that year's GDP.
            PHISTO = getHistAverage(GDPPCPPPTbl, yrsGDPPCP, sCtry, iYear2, 5, 0) / 1000
            If Not PHISTO.HasValue Then
                PHISTO = CSng(CGDPPCP(sCtry) * 0.985 ^ (BaseYear - iYear2))
            End If

            it = 0
            PHIST = Nothing
            RAW = Nothing
            ' This is the first upper secondary estimate, taken at iYear1. Lower secondary
            ' graduation at the same year is its inflow series.
            RAWD = getHistAverage(EDSecUpprGRateMaleTbl, yrsEDSecUpprGRateMale, sCtry, iYear1, 5, it)
            RAW = RAWD
            Used = "Raw"
            If RAWD.HasValue Then
                RAWS = getHistAverage(EDSecLowr2UpprMaleTbl, yrsEDSecLowr2UpprMale, sCtry, iYear1, 5, 0)
                tmp0 = getHistAverage(EDSecUpprEnrGMaleTbl, yrsEDSecUpprEnrGMale, sCtry, iYear1, 5, 0)
                tmp1 = getHistAverage(EDSecLowrGRateMaleTbl, yrsEDSecLowrGRateMale, sCtry, iYear1, 5, 0)
                If RAWS.HasValue And tmp0.HasValue And tmp1.HasValue Then
                    ReconcileSec_New(sCtry, CInt(CEdsecupprlen(sCtry)), True, True, True, tmp1, tmp0, RAWS, RAWD, New Single?(9999.0F))
                    Used = "AdjustedHist"
                End If
            Else
                TbName = "GDP/Capita (PPP 2011) Versus Secondary Upper Graduation Rate, All, Male (" & BaseYear & ") Log"
                TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, cntx)
                If PHISTS IsNot Nothing Then
                    XYTABL(TbName, PHISTS, PHISTO2, cntx)
                    XYTABL(TbName, CGDPPCP(sCtry), PHIST2, cntx)
                    If GradSUMfromData Then
                        Used = "ImputedUsingAdjBaseData"
                    Else
                        Used = "ImputedUsingAdjBaseEst"
                    End If
                    ' The imputed upper secondary rate is floored at 4. For example, a base of 10
                    ' with a curve difference of 8 would give 2, which becomes 4.
                    RAWD = AMAX(4.0F, CEDSECUpprGRateM(sCtry) - (PHIST2 - PHISTO2))
                    PHIST = PHISTO2
                Else
                    RAWD = CEDSECUpprGRateM(sCtry)
                    Used = "AdjustedBaseYear"
                End If
            End If

            'This determine if there is a known base year value which is used, otherwise it is estimated
            it2 = 0
            PHISTU = Nothing
            RAWU = Nothing
            ' This is the second upper secondary estimate, taken at iYear2 from the same
            ' graduation table. It overwrites RAWS, so the iYear1 transition value read above is
            ' no longer available after this point.
            RAWS = getHistAverage(EDSecUpprGRateMaleTbl, yrsEDSecUpprGRateMale, sCtry, iYear2, 5, it2)
            RAWU = RAWS
            UsedU = "Raw"
            If RAWS.HasValue Then
                tmp0 = getHistAverage(EDSecLowr2UpprMaleTbl, yrsEDSecLowr2UpprMale, sCtry, iYear2, 5, 0)
                tmp1 = getHistAverage(EDSecUpprEnrGMaleTbl, yrsEDSecUpprEnrGMale, sCtry, iYear2, 5, 0)
                tmp2 = getHistAverage(EDSecLowrGRateMaleTbl, yrsEDSecLowrGRateMale, sCtry, iYear2, 5, 0)
                If tmp0.HasValue And tmp1.HasValue And tmp2.HasValue Then
                    ' The variables differ from the iYear1 call, but the roles match: tmp2 is
                    ' lower secondary graduation, tmp1 is enrolment, tmp0 is transition and RAWS
                    ' is this level's graduation.
                    ReconcileSec_New(sCtry, CInt(CEdsecupprlen(sCtry)), True, True, True, tmp2, tmp1, tmp0, RAWS, New Single?(9999.0F))
                    UsedU = "AdjustedHist"
                End If
            Else
                TbName = ("GDP/Capita (PPP 2011) Versus Secondary Upper Graduation Rate, All, Male (" & BaseYear & ") Log")
                TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, cntx)
                If PHISTO IsNot Nothing Then
                    ' Here the curve is read at PHISTO, the iYear2 GDP, so the imputed value
                    ' reflects the cohort five years earlier than the iYear1 estimate.
                    XYTABL(TbName, PHISTO, PHISTO2, cntx)
                    XYTABL(TbName, CGDPPCP(sCtry), PHIST2, cntx)
                    If GradSUMfromData Then
                        UsedU = "ImputedUsingAdjBaseData"
                    Else
                        UsedU = "ImputedUsingAdjBaseEst"
                    End If
                    'The most centrally important regressionin the static is this one
                    RAWS = AMAX(4.0F, CEDSECUpprGRateM(sCtry) - (PHIST2 - PHISTO2))
                    PHISTU = PHISTO2
                Else
                    RAWS = CEDSECUpprGRateM(sCtry)
                    UsedU = "AdjustedBaseYear"
                End If
            End If

            'Here we must check to see if the curriculum of Vocational is less than 10 and then use the older lower secondary decomposition method
            'This will enable the secondary upper to be deeper in terms of years
            If CEdSecUpprVocM(sCtry) < 10 Then
                ' The vocational value picks which estimate is stored. Below 10, the iYear1
                ' estimate (RAWD) is used; at 10 or above, the iYear2 estimate (RAWS) is used. For
                ' example, 8 stores RAWD, while 10 or 12 stores RAWS.
                CEDSECUPPRPER20TO24M(sCtry) = RAWD
            Else
                CEDSECUPPRPER20TO24M(sCtry) = RAWS
            End If

            it = 0
            PHIST = Nothing
            RAW = Nothing
            ' The female upper secondary section computes both estimates as the male section does,
            ' using the female tables, CEDSECUpprGRateF and GradSUFfromData.
            RAWD = getHistAverage(EDSecUpprGRateFemTbl, yrsEDSecUpprGRateFem, sCtry, iYear1, 5, it)
            RAW = RAWD
            Used = "Raw"
            If RAWD.HasValue Then
                RAWS = getHistAverage(EDSecLowr2UpprFemTbl, yrsEDSecLowr2UpprFem, sCtry, iYear1, 5, 0)
                tmp0 = getHistAverage(EDSecUpprEnrGFemTbl, yrsEDSecUpprEnrGFem, sCtry, iYear1, 5, 0)
                tmp1 = getHistAverage(EDSecLowrGRateFemTbl, yrsEDSecLowrGRateFem, sCtry, iYear1, 5, 0)
                If RAWS.HasValue And tmp0.HasValue And tmp1.HasValue Then
                    ReconcileSec_New(sCtry, CInt(CEdsecupprlen(sCtry)), True, True, True, tmp1, tmp0, RAWS, RAWD, New Single?(9999.0F))
                    Used = "AdjustedHist"
                End If
            Else
                TbName = "GDP/Capita (PPP 2011) Versus Secondary Upper Graduation Rate, All, Female (" & BaseYear & ") Log"
                TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, cntx)
                If PHISTS IsNot Nothing Then
                    XYTABL(TbName, PHISTS, PHISTO2, cntx)
                    XYTABL(TbName, CGDPPCP(sCtry), PHIST2, cntx)
                    If GradSUFfromData Then
                        Used = "ImputedUsingAdjBaseData"
                    Else
                        Used = "ImputedUsingAdjBaseEst"
                    End If
                    RAWD = AMAX(4.0F, CEDSECUpprGRateF(sCtry) - (PHIST2 - PHISTO2))
                    PHIST = PHISTO2
                Else
                    RAWD = CEDSECUpprGRateF(sCtry)
                    Used = "AdjustedBaseYear"
                End If
            End If

            it2 = 0
            PHISTU = Nothing
            RAWU = Nothing
            RAWS = getHistAverage(EDSecUpprGRateFemTbl, yrsEDSecUpprGRateFem, sCtry, iYear2, 5, it2)
            RAWU = RAWS
            UsedU = "Raw"
            If RAWS.HasValue Then
                tmp0 = getHistAverage(EDSecLowr2UpprFemTbl, yrsEDSecLowr2UpprFem, sCtry, iYear2, 5, 0)
                tmp1 = getHistAverage(EDSecUpprEnrGFemTbl, yrsEDSecUpprEnrGFem, sCtry, iYear2, 5, 0)
                tmp2 = getHistAverage(EDSecLowrGRateFemTbl, yrsEDSecLowrGRateFem, sCtry, iYear2, 5, 0)
                If tmp0.HasValue And tmp1.HasValue And tmp2.HasValue Then
                    ReconcileSec_New(sCtry, CInt(CEdsecupprlen(sCtry)), True, True, True, tmp2, tmp1, tmp0, RAWS, New Single?(9999.0F))
                    UsedU = "AdjustedHist"
                End If
            Else
                TbName = "GDP/Capita (PPP 2011) Versus Secondary Upper Graduation Rate, All, Female (" & BaseYear & ") Log"
                TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, cntx)
                If PHISTO IsNot Nothing Then
                    XYTABL(TbName, PHISTO, PHISTO2, cntx)
                    XYTABL(TbName, CGDPPCP(sCtry), PHIST2, cntx)
                    If GradSUFfromData Then
                        UsedU = "ImputedUsingAdjBaseData"
                    Else
                        UsedU = "ImputedUsingAdjBaseEst"
                    End If
                    'The most centrally important regressionin the static is this one
                    RAWS = AMAX(4.0F, CEDSECUpprGRateF(sCtry) - (PHIST2 - PHISTO2))
                    PHISTU = PHISTO2
                Else
                    RAWS = CEDSECUpprGRateF(sCtry)
                    UsedU = "AdjustedBaseYear"
                End If
            End If

            ' The switch reads CEdSecUpprVocM, as in the male section, so the same country value
            ' picks the stored estimate for the female and total series too.
            If CEdSecUpprVocM(sCtry) < 10 Then
                CEDSECUPPRPER20TO24F(sCtry) = RAWD
            Else
                CEDSECUPPRPER20TO24F(sCtry) = RAWS
            End If

            it = 0
            PHIST = Nothing
            RAW = Nothing
            ' The total upper secondary section computes both estimates with the total tables,
            ' CEDSECUpprGRateT and GradSUTfromData.
            RAWD = getHistAverage(EDSecUpprGRateTotTbl, yrsEDSecUpprGRateTot, sCtry, iYear1, 5, it)
            RAW = RAWD
            Used = "Raw"
            If RAWD.HasValue Then
                RAWS = getHistAverage(EDSecLowr2UpprTotTbl, yrsEDSecLowr2UpprTot, sCtry, iYear1, 5, 0)
                tmp0 = getHistAverage(EDSecUpprEnrGTotTbl, yrsEDSecUpprEnrGTot, sCtry, iYear1, 5, 0)
                tmp1 = getHistAverage(EDSecLowrGRateTotTbl, yrsEDSecLowrGRateTot, sCtry, iYear1, 5, 0)
                If RAWS.HasValue And tmp0.HasValue And tmp1.HasValue Then
                    ReconcileSec_New(sCtry, CInt(CEdsecupprlen(sCtry)), True, True, True, tmp1, tmp0, RAWS, RAWD, New Single?(9999.0F))
                    Used = "AdjustedHist"
                End If
            Else
                TbName = "GDP/Capita (PPP 2011) Versus Secondary Upper Graduation Rate, All, Total (" & BaseYear & ") Log"
                TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, cntx)
                If PHISTS IsNot Nothing Then
                    XYTABL(TbName, PHISTS, PHISTO2, cntx)
                    XYTABL(TbName, CGDPPCP(sCtry), PHIST2, cntx)
                    If GradSUTfromData Then
                        Used = "ImputedUsingAdjBaseData"
                    Else
                        Used = "ImputedUsingAdjBaseEst"
                    End If
                    'The most centrally important regressionin the static is this one
                    RAWD = AMAX(4.0F, CEDSECUpprGRateT(sCtry) - (PHIST2 - PHISTO2))
                    PHIST = PHISTO2
                Else
                    RAWD = CEDSECUpprGRateT(sCtry)
                    Used = "AdjustedBaseYear"
                End If
            End If

            it2 = 0
            PHISTU = Nothing
            RAWU = Nothing
            RAWS = getHistAverage(EDSecUpprGRateTotTbl, yrsEDSecUpprGRateTot, sCtry, iYear2, 5, it2)
            RAWU = RAWS
            UsedU = "Raw"
            If RAWS.HasValue Then
                tmp0 = getHistAverage(EDSecLowr2UpprTotTbl, yrsEDSecLowr2UpprTot, sCtry, iYear2, 5, 0)
                tmp1 = getHistAverage(EDSecUpprEnrGTotTbl, yrsEDSecUpprEnrGTot, sCtry, iYear2, 5, 0)
                tmp2 = getHistAverage(EDSecLowrGRateTotTbl, yrsEDSecLowrGRateTot, sCtry, iYear2, 5, 0)
                If tmp0.HasValue And tmp1.HasValue And tmp2.HasValue Then
                    ReconcileSec_New(sCtry, CInt(CEdsecupprlen(sCtry)), True, True, True, tmp2, tmp1, tmp0, RAWS, New Single?(9999.0F))
                    UsedU = "AdjustedHist"
                End If
            Else
                TbName = "GDP/Capita (PPP 2011) Versus Secondary Upper Graduation Rate, All, Total (" & BaseYear & ") Log"
                TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, cntx)
                If PHISTO IsNot Nothing Then
                    XYTABL(TbName, PHISTO, PHISTO2, cntx)
                    XYTABL(TbName, CGDPPCP(sCtry), PHIST2, cntx)
                    If GradSUTfromData Then
                        UsedU = "ImputedUsingAdjBaseData"
                    Else
                        UsedU = "ImputedUsingAdjBaseEst"
                    End If
                    'The most centrally important regressionin the static is this one
                    RAWS = AMAX(4.0F, CEDSECUpprGRateT(sCtry) - (PHIST2 - PHISTO2))
                    PHISTU = PHISTO2
                Else
                    RAWS = CEDSECUpprGRateT(sCtry)
                    UsedU = "AdjustedBaseYear"
                End If
            End If

            If CEdSecUpprVocM(sCtry) < 10 Then
                CEDSECUPPRPER20TO24T(sCtry) = RAWD
            Else
                CEDSECUPPRPER20TO24T(sCtry) = RAWS
            End If

            ' The target year moves back for the tertiary cohort. For example, with durations 6,
            ' 6, 3 and 3 summing to 18, 30 - 18 - 5 = 7 gives BaseYear - 7. PHISTS is then
            ' refreshed for that year and used by all three tertiary sections.
            iYear1 = CInt(BaseYear - (30 - CEdpristart(sCtry) - CEdprilen(sCtry) - CEdseclowrlen(sCtry) - CEdsecupprlen(sCtry) - 5))
            PHISTS = getHistAverage(GDPPCPPPTbl, yrsGDPPCP, sCtry, iYear1, 5, 0) / 1000
            If Not PHISTS.HasValue Then
                PHISTS = CSng(CGDPPCP(sCtry) * 0.985 ^ (BaseYear - iYear1))
            End If

            it = 0
            PHIST = Nothing
            RAW = Nothing
            ' Tertiary history is only bounded by enrolment at the same year. No reconciliation
            ' routine is called here.
            RAWD = getHistAverage(EDTerGRateMaleTbl, yrsEDTerGRateMale, sCtry, iYear1, 5, it)
            RAW = RAWD
            Used = "Raw"
            If RAWD.HasValue Then
                tmp0 = getHistAverage(EDTerEnrgMaleTbl, yrsEDTerEnrgMale, sCtry, iYear1, 5, 0)
                If tmp0.HasValue Then
                    ' Graduation is capped at one below enrolment and floored at 0.01. For
                    ' example, graduation 30 with enrolment 25 gives min(24, 30) = 24. Enrolment
                    ' 0.5 gives -0.5, which the floor raises to 0.01.
                    RAWD = CSng(AMAX(0.01, Amin(tmp0 - 1, RAWD)))
                    Used = "AdjustedHist"
                End If
            Else
                TbName = "GDP/Capita (PPP) Versus Tertiary Graduation Rate 1st Degree Male Log (" & BaseYear & ")"
                TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, cntx)
                If PHISTS IsNot Nothing Then
                    XYTABL(TbName, PHISTS, PHISTO2, cntx)
                    XYTABL(TbName, CGDPPCP(sCtry), PHIST2, cntx)
                    If GRateTMfromData Then
                        Used = "ImputedUsingAdjBaseData"
                    Else
                        Used = "ImputedUsingAdjBaseEst"
                    End If
                    ' An imputed tertiary rate is floored at 0.1, which is higher than the 0.01
                    ' floor on the historical path.
                    RAWD = CSng(AMAX(0.1, CEDTERGRATEM(sCtry) - (PHIST2 - PHISTO2)))
                    PHIST = PHISTO2
                Else
                    RAWD = CEDTERGRATEM(sCtry)
                    Used = "AdjustedBaseYear"
                End If
            End If

            ' The male tertiary result is stored before RAWD is reused by the female section.
            CEDTERPER25TO29M(sCtry) = RAWD

            it = 0
            PHIST = Nothing
            RAW = Nothing
            ' The female tertiary section repeats the male steps with the female tables,
            ' CEDTERGRATEF and GRateTFfromData.
            RAWD = getHistAverage(EDTerGRateFemTbl, yrsEDTerGRateFem, sCtry, iYear1, 5, it)
            RAW = RAWD
            Used = "Raw"
            If RAWD.HasValue Then
                tmp0 = getHistAverage(EDTerEnrgFemTbl, yrsEDTerEnrgFem, sCtry, iYear1, 5, 0)
                If tmp0.HasValue Then
                    RAWD = CSng(AMAX(0.01, Amin(tmp0 - 1, RAWD)))
                    Used = "AdjustedHist"
                End If
            Else
                TbName = "GDP/Capita (PPP) Versus Tertiary Graduation Rate 1st Degree Female Log (" & BaseYear & ")"
                TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, cntx)
                If PHISTS IsNot Nothing Then
                    XYTABL(TbName, PHISTS, PHISTO2, cntx)
                    XYTABL(TbName, CGDPPCP(sCtry), PHIST2, cntx)
                    If GRateTFfromData Then
                        Used = "ImputedUsingAdjBaseData"
                    Else
                        Used = "ImputedUsingAdjBaseEst"
                    End If
                    RAWD = CSng(AMAX(0.1, CEDTERGRATEF(sCtry) - (PHIST2 - PHISTO2)))
                    PHIST = PHISTO2
                Else
                    RAWD = CEDTERGRATEF(sCtry)
                    Used = "AdjustedBaseYear"
                End If
            End If

            CEDTERPER25TO29F(sCtry) = RAWD

            it = 0
            PHIST = Nothing
            RAW = Nothing
            ' The total tertiary section repeats the same steps with the total tables,
            ' CEDTERGRATET and GRateTTfromData.
            RAWD = getHistAverage(EDTerGRateTotTbl, yrsEDTerGRateTot, sCtry, iYear1, 5, it)
            RAW = RAWD
            Used = "Raw"
            If RAWD.HasValue Then
                tmp0 = getHistAverage(EDTerEnrgTotTbl, yrsEDTerEnrgTot, sCtry, iYear1, 5, 0)
                If tmp0.HasValue Then
                    RAWD = CSng(AMAX(0.01, Amin(tmp0 - 1, RAWD)))
                    Used = "AdjustedHist"
                End If
            Else
                TbName = "GDP/Capita (PPP) Versus Tertiary Graduation Rate 1st Degree Total Log (" & BaseYear & ")"
                TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, cntx)
                If PHISTS IsNot Nothing Then
                    XYTABL(TbName, PHISTS, PHISTO2, cntx)
                    XYTABL(TbName, CGDPPCP(sCtry), PHIST2, cntx)
                    If GRateTTfromData Then
                        Used = "ImputedUsingAdjBaseData"
                    Else
                        Used = "ImputedUsingAdjBaseEst"
                    End If
                    ' The same 0.1 floor applies here, written with a Single literal, so no CSng
                    ' conversion is needed.
                    RAWD = AMAX(0.1F, CEDTERGRATET(sCtry) - (PHIST2 - PHISTO2))
                    PHIST = PHISTO2
                Else
                    RAWD = CEDTERGRATET(sCtry)
                    Used = "AdjustedBaseYear"
                End If
            End If

            ' This is the last of the twelve stores. None of the shared locals is read after this
            ' point.
            CEDTERPER25TO29T(sCtry) = RAWD

        End Sub
    End Class

End Module
