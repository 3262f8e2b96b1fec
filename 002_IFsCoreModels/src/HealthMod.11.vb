' Forecasts per-region health risk factors for the current year, all held in shared module arrays
' indexed by region n from 1 to NR, with column 1 for male, 2 for female and 3 for the
' population-weighted total. BMI comes from calories per capita through lookup tables, obesity
' comes from BMI, and after the first year policy multipliers scale both obesity and smoking.
' Smoking and obesity are then clamped to bounds, and diabetes relative risks are rebuilt from
' BMI. Obesity and the diabetes risks read HLBMI, so BMI must be forecast first.
' Health_Forecast_DRR must run with IY = 1 before later years, because only that run allocates and
' fills the HLDRRShift ratios that later years multiply back.
Imports IFs.Data
Imports IFs.Core.Extensions

Partial Public Module HealthMod

    ''' <summary>
    ''' Per region and sex, slot 11 of this array is the reference value that CheckSmokObMinMax
    ''' compares against the user floor and ceiling to choose which smoking bounds apply.
    ''' </summary>
    Private SHLSMOKING(,,) As Single

    'Health Variables as the forecast year

    Private Sub Health_Forecast_BMI(context As Data.IForecastContext)

        Dim CPCBMI, x As String, BMI As Single, n As Integer

        '***Female

        CPCBMI = "Calories per Capita Versus Female BMI (" & BaseYear & ") Linear"
        ' The base-year label is resolved through getFunctionNameYrOrMstRct, and the returned name
        ' is the one XYTABL looks up.
        CPCBMI = getFunctionNameYrOrMstRct(CPCBMI, BaseYear, context)

        For n = 1 To NR
            ' XYTABL takes the table name and column 4 of CLPC and fills BMI, which is then scaled
            ' by the region's female factor into column 2.
            Call XYTABL(CPCBMI, CLPC(n, 4), BMI, context)

            HLBMI(n, 2) = BMIfullfactorsF(n) * BMI
        Next n

        '***Male

        CPCBMI = "Calories per Capita Versus Male BMI (" & BaseYear & ") Linear"
        CPCBMI = getFunctionNameYrOrMstRct(CPCBMI, BaseYear, context)

        For n = 1 To NR
            Call XYTABL(CPCBMI, CLPC(n, 4), BMI, context)

            HLBMI(n, 1) = BMIfullfactorsM(n) * BMI
        Next n

        ' Policy multipliers apply only after the first year. Each sex uses its own multiplier
        ' (column 1 or 2) times the shared one (column 3). Above 1, BMI is scaled up and capped at
        ' 40, so 30 × 1.5 = 45 becomes 40. Below 1, only the excess over 21 shrinks, so 31 with
        ' 0.9 becomes 31 − 10 × 0.1 = 30, and a BMI of 21 or less is left alone. A product of
        ' exactly 1 changes nothing.
        If IY > 1 Then
            For n = 1 To NR

                '*** modify BMI by policy factors
                If hlbmim(n, 1) * hlbmim(n, 3) > 1 Then
                    HLBMI(n, 1) = Amin(HLBMI(n, 1) * hlbmim(n, 1) * hlbmim(n, 3), 40)
                ElseIf hlbmim(n, 1) * hlbmim(n, 3) < 1 Then
                    If HLBMI(n, 1) > 21 Then HLBMI(n, 1) = HLBMI(n, 1) - (HLBMI(n, 1) - 21) * (1 - hlbmim(n, 1) * hlbmim(n, 3))
                End If
                If hlbmim(n, 2) * hlbmim(n, 3) > 1 Then
                    HLBMI(n, 2) = Amin(HLBMI(n, 2) * hlbmim(n, 2) * hlbmim(n, 3), 40)
                ElseIf hlbmim(n, 2) * hlbmim(n, 3) < 1 Then
                    If HLBMI(n, 2) > 21 Then HLBMI(n, 2) = HLBMI(n, 2) - (HLBMI(n, 2) - 21) * (1 - hlbmim(n, 2) * hlbmim(n, 3))

                End If

            Next n
        End If

    End Sub

    ''' <summary>
    ''' Obesity prevalence for each sex is read from a BMI curve and then offset additively by the
    ''' region's sex-specific ObesityFactors value, so it depends on HLBMI already holding this
    ''' year's values.
    ''' </summary>
    Private Sub Health_Forecast_Obesity(context As Data.IForecastContext)

        'Obesity (all genders %)

        Dim x As String, Y As String, shift As Single, ob As Single, n As Integer

        '***Male

        x = "BMI Versus Male Obesity % (CRA) Quad"

        For n = 1 To NR
            shift = ObesityFactors(n, 1)
            Call XYTABL(x, HLBMI(n, 1), ob, context)

            HLOBESITY(n, 1) = ob + shift
        Next

        '*** Female

        x = "BMI Versus Female Obesity % (CRA) Quad"

        For n = 1 To NR
            shift = ObesityFactors(n, 2)
            Call XYTABL(x, HLBMI(n, 2), ob, context)

            HLOBESITY(n, 2) = ob + shift
        Next

    End Sub

    ''' <summary>
    ''' From the second year on, obesity and smoking for each sex are multiplied by that sex's
    ''' multiplier and the shared column-3 multiplier. No bounds are applied here; clamping is done
    ''' in CheckSmokObMinMax.
    ''' </summary>
    Private Sub Health_Forecast_Multipliers()

        Dim n As Integer
        For n = 1 To NR
            If IY > 1 Then

                ' *** adjust the prevalence by both the effect of 'ifsm' events and targest
                HLOBESITY(n, 1) = HLOBESITY(n, 1) * hlobesitym(n, 1) * hlobesitym(n, 3)
                HLOBESITY(n, 2) = HLOBESITY(n, 2) * hlobesitym(n, 2) * hlobesitym(n, 3)
                HLSMOKING(n, 1) = HLSMOKING(n, 1) * hlsmokingm(n, 1) * hlsmokingm(n, 3)
                HLSMOKING(n, 2) = HLSMOKING(n, 2) * hlsmokingm(n, 2) * hlsmokingm(n, 3)

            Else

            End If

        Next n


    End Sub

    Private Sub CheckSmokObMinMax()
        Dim n As Integer

        For n = 1 To NR


            ' In the first year, or when hlsmokingstsw is 0, smoking is simply clamped to
            ' SmokingMin..SmokingMax. Otherwise each bound is chosen per sex from the reference
            ' value in SHLSMOKING.
            If hlsmokingstsw = 0 Or IY = 1 Then

                'Check for min and max smoking values
                If HLSMOKING(n, 1) < SmokingMin Then HLSMOKING(n, 1) = SmokingMin
                If HLSMOKING(n, 2) < SmokingMin Then HLSMOKING(n, 2) = SmokingMin
                If HLSMOKING(n, 1) > SmokingMax Then HLSMOKING(n, 1) = SmokingMax
                If HLSMOKING(n, 2) > SmokingMax Then HLSMOKING(n, 2) = SmokingMax


            Else

                'If the Current HLSMOKING floor value in 2050 is abouve the user defined floor, then smoking can trend down below the furture forecast values

                If SHLSMOKING(n, 1, 11) >= hlsmokingfloor(1) Then
                    If HLSMOKING(n, 1) < hlsmokingfloor(1) Then HLSMOKING(n, 1) = hlsmokingfloor(1)
                Else
                    If HLSMOKING(n, 1) < SmokingMin Then HLSMOKING(n, 1) = SmokingMin
                End If

                If SHLSMOKING(n, 2, 11) >= hlsmokingfloor(2) Then
                    If HLSMOKING(n, 2) < hlsmokingfloor(2) Then HLSMOKING(n, 2) = hlsmokingfloor(2)
                Else
                    If HLSMOKING(n, 2) < SmokingMin Then HLSMOKING(n, 2) = SmokingMin
                End If

                'If the Current HLSMOKING ceiling value in 2050 is abouve the user defined floor, then smoking can trend up above the furture forecast values

                If SHLSMOKING(n, 1, 11) <= hlsmokingceiling(1) Then
                    If HLSMOKING(n, 1) > hlsmokingceiling(1) Then HLSMOKING(n, 1) = hlsmokingceiling(1)
                Else
                    If HLSMOKING(n, 1) > SmokingMax Then HLSMOKING(n, 1) = SmokingMax
                End If

                If SHLSMOKING(n, 2, 11) <= hlsmokingceiling(2) Then
                    If HLSMOKING(n, 2) > hlsmokingceiling(2) Then HLSMOKING(n, 2) = hlsmokingceiling(2)
                Else
                    If HLSMOKING(n, 2) > SmokingMax Then HLSMOKING(n, 2) = SmokingMax
                End If

            End If


            ' Obesity is clamped to ObesityMin..ObesityMax in every case, whatever the smoking
            ' switch is.
            If HLOBESITY(n, 1) < ObesityMin Then HLOBESITY(n, 1) = ObesityMin
            If HLOBESITY(n, 2) < ObesityMin Then HLOBESITY(n, 2) = ObesityMin
            If HLOBESITY(n, 1) > ObesityMax Then HLOBESITY(n, 1) = ObesityMax
            If HLOBESITY(n, 2) > ObesityMax Then HLOBESITY(n, 2) = ObesityMax

        Next n

    End Sub

    Private Sub Health_Forecast_DRR()

        Dim n As Integer, RRbaseM(), RRbaseF() As Single

        ' Index 0 of these arrays is unused; slots 1 to 6 hold the expected risk for each of the
        ' six outcome indices.
        ReDim RRbaseM(6), RRbaseF(6)

        'STEP 1: compute the potentential increase in RR given only the change in BMI since initial year
        'determine equivelant increase in LogRR given shift in BMI, and applies that shift to the crosswalk base values

        If IY = 1 Then
            ' HLDRRShift is allocated only here, so later years depend on a first-year run having
            ' filled it.
            ReDim HLDRRShift(NR, 6, 2)

            For n = 1 To NR

                'Male

                RRbaseM(1) = Expected_DRR(HLBMI(n, 1), 0.233)
                RRbaseM(1) = AMAX(RRbaseM(1), 1)
                HLDRRShift(n, 1, 1) = HLDIABETESRR(n, 1, 1) / RRbaseM(1)

                RRbaseM(2) = Expected_DRR(HLBMI(n, 1), 0.307)
                RRbaseM(2) = AMAX(RRbaseM(2), 1)
                HLDRRShift(n, 2, 1) = HLDIABETESRR(n, 2, 1) / RRbaseM(2)

                RRbaseM(3) = Expected_DRR(HLBMI(n, 1), 0.215)
                RRbaseM(3) = AMAX(RRbaseM(3), 1)
                HLDRRShift(n, 3, 1) = HLDIABETESRR(n, 3, 1) / RRbaseM(3)

                RRbaseM(4) = Expected_DRR(HLBMI(n, 1), 0.166)
                RRbaseM(4) = AMAX(RRbaseM(4), 1)
                HLDRRShift(n, 4, 1) = HLDIABETESRR(n, 4, 1) / RRbaseM(4)

                RRbaseM(5) = Expected_DRR(HLBMI(n, 1), 0.239)
                RRbaseM(5) = AMAX(RRbaseM(5), 1)
                HLDRRShift(n, 5, 1) = HLDIABETESRR(n, 5, 1) / RRbaseM(5)

                RRbaseM(6) = Expected_DRR(HLBMI(n, 1), 0.239)
                RRbaseM(6) = AMAX(RRbaseM(6), 1)
                HLDRRShift(n, 6, 1) = HLDIABETESRR(n, 6, 1) / RRbaseM(6)

                'Female

                RRbaseF(1) = Expected_DRR(HLBMI(n, 2), 0.247)
                RRbaseF(1) = AMAX(RRbaseF(1), 1)
                HLDRRShift(n, 1, 2) = HLDIABETESRR(n, 1, 2) / RRbaseF(1)

                RRbaseF(2) = Expected_DRR(HLBMI(n, 2), 0.385)
                RRbaseF(2) = AMAX(RRbaseF(2), 1)
                HLDRRShift(n, 2, 2) = HLDIABETESRR(n, 2, 2) / RRbaseF(2)

                RRbaseF(3) = Expected_DRR(HLBMI(n, 2), 0.293)
                RRbaseF(3) = AMAX(RRbaseF(3), 1)
                HLDRRShift(n, 3, 2) = HLDIABETESRR(n, 3, 2) / RRbaseF(3)

                RRbaseF(4) = Expected_DRR(HLBMI(n, 2), 0.191)
                RRbaseF(4) = AMAX(RRbaseF(4), 1)
                HLDRRShift(n, 4, 2) = HLDIABETESRR(n, 4, 2) / RRbaseF(4)

                RRbaseF(5) = Expected_DRR(HLBMI(n, 2), 0.182)
                RRbaseF(5) = AMAX(RRbaseF(5), 1)
                HLDRRShift(n, 5, 2) = HLDIABETESRR(n, 5, 2) / RRbaseF(5)

                RRbaseF(6) = Expected_DRR(HLBMI(n, 2), 0.182)
                RRbaseF(6) = AMAX(RRbaseF(6), 1)
                HLDRRShift(n, 6, 2) = HLDIABETESRR(n, 6, 2) / RRbaseF(6)

            Next

        Else

            'STEPS 2 & 3: compute change  in RR as a function BMI and PHC, combined with the original relationship determined in 1980
            'bound DMRR in ranges used for dose response curve

            For n = 1 To NR

                'First APPEND the change in BMI to DIMRR

                'Male
                RRbaseM(1) = Expected_DRR(HLBMI(n, 1), 0.233)
                RRbaseM(1) = AMAX(RRbaseM(1), 1)
                HLDIABETESRR(n, 1, 1) = HLDRRShift(n, 1, 1) * RRbaseM(1)
                HLDIABETESRR(n, 1, 1) = AMAX(HLDIABETESRR(n, 1, 1), 1)

                RRbaseM(2) = Expected_DRR(HLBMI(n, 1), 0.307)
                RRbaseM(2) = AMAX(RRbaseM(2), 1)
                HLDIABETESRR(n, 2, 1) = HLDRRShift(n, 2, 1) * RRbaseM(2)
                HLDIABETESRR(n, 2, 1) = AMAX(HLDIABETESRR(n, 2, 1), 1)

                RRbaseM(3) = Expected_DRR(HLBMI(n, 1), 0.215)
                RRbaseM(3) = AMAX(RRbaseM(3), 1)
                HLDIABETESRR(n, 3, 1) = HLDRRShift(n, 3, 1) * RRbaseM(3)
                HLDIABETESRR(n, 3, 1) = AMAX(HLDIABETESRR(n, 3, 1), 1)

                RRbaseM(4) = Expected_DRR(HLBMI(n, 1), 0.166)
                RRbaseM(4) = AMAX(RRbaseM(4), 1)
                HLDIABETESRR(n, 4, 1) = HLDRRShift(n, 4, 1) * RRbaseM(4)
                HLDIABETESRR(n, 4, 1) = AMAX(HLDIABETESRR(n, 4, 1), 1)

                RRbaseM(5) = Expected_DRR(HLBMI(n, 1), 0.239)
                RRbaseM(5) = AMAX(RRbaseM(5), 1)
                HLDIABETESRR(n, 5, 1) = HLDRRShift(n, 5, 1) * RRbaseM(5)
                HLDIABETESRR(n, 5, 1) = AMAX(HLDIABETESRR(n, 5, 1), 1)

                RRbaseM(6) = Expected_DRR(HLBMI(n, 1), 0.239)
                RRbaseM(6) = AMAX(RRbaseM(6), 1)
                HLDIABETESRR(n, 6, 1) = HLDRRShift(n, 6, 1) * RRbaseM(6)
                HLDIABETESRR(n, 6, 1) = AMAX(HLDIABETESRR(n, 6, 1), 1)

                'Female
                RRbaseF(1) = Expected_DRR(HLBMI(n, 2), 0.247)
                RRbaseF(1) = AMAX(RRbaseF(1), 1)
                HLDIABETESRR(n, 1, 2) = HLDRRShift(n, 1, 2) * RRbaseF(1)
                HLDIABETESRR(n, 1, 2) = AMAX(HLDIABETESRR(n, 1, 2), 1)

                RRbaseF(2) = Expected_DRR(HLBMI(n, 2), 0.385)
                RRbaseF(2) = AMAX(RRbaseF(2), 1)
                HLDIABETESRR(n, 2, 2) = HLDRRShift(n, 2, 2) * RRbaseF(2)
                HLDIABETESRR(n, 2, 2) = AMAX(HLDIABETESRR(n, 2, 2), 1)

                RRbaseF(3) = Expected_DRR(HLBMI(n, 2), 0.293)
                RRbaseF(3) = AMAX(RRbaseF(3), 1)
                HLDIABETESRR(n, 3, 2) = HLDRRShift(n, 3, 2) * RRbaseF(3)
                HLDIABETESRR(n, 3, 2) = AMAX(HLDIABETESRR(n, 3, 2), 1)

                RRbaseF(4) = Expected_DRR(HLBMI(n, 2), 0.191)
                RRbaseF(4) = AMAX(RRbaseF(4), 1)
                HLDIABETESRR(n, 4, 2) = HLDRRShift(n, 4, 2) * RRbaseF(4)
                HLDIABETESRR(n, 4, 2) = AMAX(HLDIABETESRR(n, 4, 2), 1)

                RRbaseF(5) = Expected_DRR(HLBMI(n, 2), 0.182)
                RRbaseF(5) = AMAX(RRbaseF(5), 1)
                HLDIABETESRR(n, 5, 2) = HLDRRShift(n, 5, 2) * RRbaseF(5)
                HLDIABETESRR(n, 5, 2) = AMAX(HLDIABETESRR(n, 5, 2), 1)

                RRbaseF(6) = Expected_DRR(HLBMI(n, 2), 0.182)
                RRbaseF(6) = AMAX(RRbaseF(6), 1)
                HLDIABETESRR(n, 6, 2) = HLDRRShift(n, 6, 2) * RRbaseF(6)
                HLDIABETESRR(n, 6, 2) = AMAX(HLDIABETESRR(n, 6, 2), 1)

            Next n

        End If

    End Sub

    ''' <summary>
    ''' Returns the mean relative risk over a normal BMI distribution centred on avgBMI. The risk is
    ''' exp((BMI − 21) × LogRR) above 21 and 1 at or below it, and each step adds risk × density ×
    ''' step width.
    ''' </summary>
    Private Function Expected_DRR(avgBMI As Single, LogRR As Single) As Single
        Dim i As Integer

        Dim stdBMI As Single, exposureWidth As Single, expected_RR As Single

        'Uses trapezoidal sum over a normal distribution to calculate expected
        'RR for a given mean BMI, steps through a +/-3 SD BMI exposure range at 0.1 x BMI interval

        stdBMI = 0.1 * avgBMI    ' Assume a normal distribution, SD of Exp
        ' The SD is 10% of the mean, and each of the 50 steps is 0.12 SD wide. With avgBMI 25 the
        ' SD is 2.5 and the width is 0.3.
        exposureWidth = 6 * stdBMI / 50

        Dim pi As Double, bmimid As Single
        Dim pr As Single
        pi = 3.14159265358979
        expected_RR = 0
        For i = 1 To 50         'Apply trapezoidal sum over BMI distribution vs RR 50 steps
            ' Step i sits (i − 25) widths from the mean, so midpoints run from −24 to +25 widths.
            ' At i = 25 with avgBMI 25, the density is about 0.1596, and with LogRR 0.233 the step
            ' adds about exp(0.932) × 0.1596 × 0.3 ≈ 0.122.
            bmimid = avgBMI + exposureWidth * (i - 25)
            pr = 1 / (2 * pi * stdBMI ^ 2) ^ 0.5 * Math.Exp(-((bmimid - avgBMI) ^ 2) / (2 * stdBMI ^ 2))

            If bmimid > 21 Then    'Bounds the relationship between BMI of 21 and 40
                expected_RR = expected_RR + Math.Exp((bmimid - 21) * LogRR) * pr * exposureWidth
            Else
                expected_RR = expected_RR + pr * exposureWidth        'Risk of 1 for BMI < 21
            End If
        Next

        Return expected_RR

    End Function

    ''' <summary>
    ''' popgdr is an array, so passing it ByVal still passes the same array, and the caller receives
    ''' the per-sex population sums written into it.
    ''' </summary>
    Private Sub ComputeSmokObBMIWeightAvgTotals(ByVal popgdr(,) As Double, ByVal agedst(,,) As Double)

        Dim n, c As Integer
        For n = 1 To NR
            popgdr(n, 1) = 0
            popgdr(n, 2) = 0
            For c = 1 To NCohorts
                ' Each sex's population is the sum of agedst over every cohort for that region.
                popgdr(n, 1) = popgdr(n, 1) + agedst(c, n, 1)
                popgdr(n, 2) = popgdr(n, 2) + agedst(c, n, 2)
            Next c

            ' Totals are population-weighted means. For example, male smoking 30 with population
            ' 40 and female smoking 10 with population 60 give (1200 + 600) / 100 = 18.
            HLSMOKING(n, 3) = (HLSMOKING(n, 1) * popgdr(n, 1) + HLSMOKING(n, 2) * popgdr(n, 2)) / (popgdr(n, 1) + popgdr(n, 2))
            HLOBESITY(n, 3) = (HLOBESITY(n, 1) * popgdr(n, 1) + HLOBESITY(n, 2) * popgdr(n, 2)) / (popgdr(n, 1) + popgdr(n, 2))
            HLBMI(n, 3) = (HLBMI(n, 1) * popgdr(n, 1) + HLBMI(n, 2) * popgdr(n, 2)) / (popgdr(n, 1) + popgdr(n, 2))

        Next

    End Sub

End Module
