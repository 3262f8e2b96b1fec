' Projects, for each region and for urban and rural areas, the percentage of households in five
' water-service and five sanitation-service categories, and turns those shares into capital and
' maintenance investment. For each category a fractional-logit odds ratio is computed from GDP per
' capita, adult education and poverty, then adjusted in order: a converging shift, a growth-rate
' memory, a bound on how far category 5 may move from last year's base value, scenario
' multipliers, and soft targets. The module arrays used here keep values from one year to the next
' and carry them into the following year: previous model values, growth rates, base values (BF)
' and target start points. The method must therefore run once per year, in year order. After
' shares are set, CalcInfraInvestWatSanNew prices both the adjusted path and the base path, and
' urban and rural results are summed into location index 3.
Option Strict Off
Option Explicit On

Imports System.Math
Imports IFs.Data

Partial Public Module Infrastructure

    ''' <summary>
    ''' Runs once per simulated year (IY) across all NR regions and writes the final shares to
    ''' WATERHH and SANITHH, the demand copies to WATERHHDEM and SANITHHDEM, and the investment
    ''' results.
    ''' </summary>
    Public Sub IFsInfraWATSANNewAllbutFirst(ByVal context As IForecastContext)

        Dim VarName As String
        Dim iur, ir As Integer
        Dim nperiods As Integer
        Dim startyr, endval As Single
        Dim gdppc, S25 As Single
        Dim SumOddRat, SumWaterHH, WaterRem, sumtmp, targval As Single
        Dim WaterHHTemp As Single?
        Dim tmp, mtmp As Single
        Dim wgt As Double
        Dim SumSanitHH, WastewaterRem As Single

        VarName = "IFsInfraWatSanNew1: "
        ' freeze2020 is 1 only when the calendar year (IY - 1 + FirstYear) is 2020 or 2021 and
        ' gdprext(USAidx) is negative. In that case the growth-memory blend below weights the
        ' model change more heavily and does not store the new rate.
        Dim freeze2020 As Integer = 0
        If IY - 1 + FirstYear = 2020 And gdprext(USAidx) < 0 Then
            freeze2020 = 1
        End If
        If IY - 1 + FirstYear = 2021 And gdprext(USAidx) < 0 Then
            freeze2020 = 1
        End If

        For jr = 1 To NR

            ' Records the current year and region in sErrorSub so that errors raised later in the
            ' loop can be traced to them.
            sErrorSub = VarName & ": Yr (" & IY & "): Country: " & GRPS(1, jr)

            ' Poverty is the headcount below the poverty line as a percentage of total population.
            ' The series depends on the constant-dollar base year: the 1.90 series when the base
            ' is 2011, otherwise the 2.15 series.
            If ConstantDollarsYear = 2011 Then
                Poverty = SINCOMELT190LN(jr) / sPOPTotal(jr) * 100
            Else
                Poverty = SINCOMELT215LN(jr) / sPOPTotal(jr) * 100
            End If

            gdppc = sGDPPCP(jr)
            S25 = SEDYRSAG25(jr, 3)

            ' iur 1 is urban and 2 is rural. Index 3 in the same arrays holds the total, which is
            ' used below as an override and as a sum.
            For iur = 1 To 2 'URBAN/RURAL
                If iur = 1 Then Loc_Str = "Urban"
                If iur = 2 Then Loc_Str = "Rural"
                'urban/rural
                'WATER

                AnalFunc("Water Services, Fractional Logit, Surface Water, " & Loc_Str, {gdppc, S25, Poverty}, cVal, {"GDPPCP", "Educ25", "Poverty"}, context)
                ' Each AnalFunc call leaves its logit result in cVal, and Exp turns it into the
                ' odds of that category against category 5. Category 5 is the reference, so its
                ' odds are fixed at 1.
                OddRat(1) = Exp(cVal)
                AnalFunc("Water Services, Fractional Logit, Unimproved Source, " & Loc_Str, {gdppc, S25, Poverty}, cVal, {"GDPPCP", "Educ25", "Poverty"}, context)
                OddRat(2) = Exp(cVal)
                AnalFunc("Water Services, Fractional Logit, Limited Service, " & Loc_Str, {gdppc, S25, Poverty}, cVal, {"GDPPCP", "Educ25", "Poverty"}, context)
                OddRat(3) = Exp(cVal)
                AnalFunc("Water Services, Fractional Logit, Basic Service, " & Loc_Str, {gdppc, S25, Poverty}, cVal, {"GDPPCP", "Educ25", "Poverty"}, context)
                OddRat(4) = Exp(cVal)
                OddRat(5) = 1

                ' The sum starts at 1 to include the reference category. If the four odds are all
                ' 1, the sum is 5 and every category gets 20%.
                SumOddRat = 1
                For ir = 1 To 4
                    SumOddRat = SumOddRat + OddRat(ir)
                Next ir
                SumOddRat = AMAX(0.001, SumOddRat)

                SumWaterHH = 0
                For ir = 1 To 5

                    ' Share in percent, clamped to the range 0 to 100.
                    WaterHHTemp = AMAX(AMIN(100, OddRat(ir) / SumOddRat * 100), 0)
                    nperiods = 50
                    ' The shift is passed to ConvergeOverTime with target 0 and a horizon that
                    ' depends on the sign of the shift and the category. A positive shift uses
                    ' 1000 for category 5 and 50 for the others. A zero or negative shift uses 50
                    ' for category 5 and 1000 for the others.
                    If WATERHHShift(jr, ir, iur) > 0 Then
                        If ir = 5 Then
                            WATERHH(jr, ir, iur) = AMAX(0, AMIN(100, WaterHHTemp + ConvergeOverTime(WATERHHShift(jr, ir, iur), 0, 1000)))
                        Else
                            WATERHH(jr, ir, iur) = AMAX(0, AMIN(100, WaterHHTemp + ConvergeOverTime(WATERHHShift(jr, ir, iur), 0, nperiods)))
                        End If
                    Else
                        If ir = 5 Then
                            WATERHH(jr, ir, iur) = AMAX(0, AMIN(100, WaterHHTemp + ConvergeOverTime(WATERHHShift(jr, ir, iur), 0, nperiods)))
                        Else
                            WATERHH(jr, ir, iur) = AMAX(0, AMIN(100, WaterHHTemp + ConvergeOverTime(WATERHHShift(jr, ir, iur), 0, 1000)))
                        End If
                    End If
                    ' tmp keeps the raw model share before smoothing, because sWATERHHModel must
                    ' store the raw value for next year's relative-change calculation.
                    tmp = WATERHH(jr, ir, iur)
                    ' -9999 marks a category with no growth memory, and then WATERHH keeps the raw
                    ' value. A previous raw value of 0 cannot be divided by, so the rate is only
                    ' decayed.
                    If WaterHHGR(jr, ir, iur) <> -9999 And sWATERHHModel(jr, ir, iur) <> 0 Then
                        wgt = 0.1
                        If freeze2020 = 0 Then
                            ' Blends 10% of the raw relative change with 90% of last year's rate
                            ' and clips the result to ±0.1. Example: raw value 40→44 (change 0.1)
                            ' with previous rate 0.02 gives 0.1*0.1+0.9*0.02=0.028, and a previous
                            ' smoothed share of 50 becomes 51.4.
                            mtmp = AMAX(-0.1, AMIN(0.1, wgt * (tmp / sWATERHHModel(jr, ir, iur) - 1) + (1 - wgt) * WaterHHGR(jr, ir, iur)))
                            WaterHHGR(jr, ir, iur) = mtmp
                        Else
                            ' Under the freeze the weights are 0.4 and 0.6, which gives 0.052 in
                            ' the example above. WaterHHGR is left unchanged, so the rate does not
                            ' carry into later years.
                            mtmp = AMAX(-0.1, AMIN(0.1, 0.4 * (tmp / sWATERHHModel(jr, ir, iur) - 1) + 0.6 * WaterHHGR(jr, ir, iur)))
                        End If
                        WATERHH(jr, ir, iur) = AMIN(100, AMAX(0, sWATERHHModelPlus(jr, ir, iur) * (1 + mtmp)))
                    Else
                        If WaterHHGR(jr, ir, iur) <> -9999 Then
                            ' With no valid previous raw value, the stored rate shrinks by 15%
                            ' each year and is still applied to last year's smoothed share.
                            WaterHHGR(jr, ir, iur) = 0.85 * WaterHHGR(jr, ir, iur)
                            WATERHH(jr, ir, iur) = AMIN(100, AMAX(0, sWATERHHModelPlus(jr, ir, iur) * (1 + WaterHHGR(jr, ir, iur))))
                        End If
                    End If
                    ' These two arrays carry the raw value and the smoothed value forward. They
                    ' are the inputs to the next year's blend.
                    sWATERHHModel(jr, ir, iur) = tmp
                    sWATERHHModelPlus(jr, ir, iur) = WATERHH(jr, ir, iur)


                    SumWaterHH = SumWaterHH + WATERHH(jr, ir, iur)
                Next ir

                ' Rescales the five categories to sum to 100. The 0.0001 floor avoids dividing by
                ' zero when every category is 0.
                For ir = 1 To 5
                    WATERHH(jr, ir, iur) = WATERHH(jr, ir, iur) / AMAX(0.0001, SumWaterHH) * 100
                Next ir

                ' Category 5 may fall at most 2 points or rise at most 5 points from last year's
                ' base value. Example: a base of 60 and a computed 70 give 65.
                WATERHH(jr, 5, iur) = AMAX(WaterHHBF(jr, 5, iur) - 2, AMIN(WaterHHBF(jr, 5, iur) + 5, WATERHH(jr, 5, iur)))
                WaterRem = 100 - WATERHH(jr, 5, iur)
                sumtmp = 0
                For ir = 1 To 4
                    sumtmp = sumtmp + WATERHH(jr, ir, iur)
                Next ir
                ' Categories 1–4 are rescaled to fill what category 5 leaves. If they all sum to
                ' 0, the remainder is split equally, or they are set to 0 when nothing remains.
                For ir = 1 To 4
                    If (sumtmp > 0) Then
                        WATERHH(jr, ir, iur) = WATERHH(jr, ir, iur) / sumtmp * WaterRem
                    Else
                        If WaterRem > 0 Then
                            WATERHH(jr, ir, iur) = WaterRem / 4
                        Else
                            WATERHH(jr, ir, iur) = 0
                        End If
                    End If
                Next ir
                ' The base (BF) shares are saved before multipliers and targets are applied. Next
                ' year's bound and the base-path investment therefore follow the unadjusted path.
                For ir = 1 To 5
                    WaterHHBF(jr, ir, iur) = WATERHH(jr, ir, iur)
                Next ir

                'apply trajectories
                SumWaterHH = 0
                For ir = 1 To 5
                    ' The total-level multiplier (index 3) takes precedence whenever it differs
                    ' from 1. Otherwise the urban or rural multiplier is used. The shares are then
                    ' renormalized to 100.
                    WATERHH(jr, ir, iur) = AMIN(100, (WATERHH(jr, ir, iur) * If(waterhhm(jr, ir, 3) <> 1, waterhhm(jr, ir, 3), waterhhm(jr, ir, iur))))
                    SumWaterHH = SumWaterHH + WATERHH(jr, ir, iur)
                Next ir
                For ir = 1 To 5
                    WATERHH(jr, ir, iur) = WATERHH(jr, ir, iur) / AMAX(0.0001, SumWaterHH) * 100
                Next ir

                'apply soft targets
                startyr = waterhhsafetrgtyr(jr, iur)
                endval = waterhhsafetrgtval(jr, iur)
                If (waterhhsafetrgtyr(jr, 3) <> 0.0) Then
                    startyr = waterhhsafetrgtyr(jr, 3)
                    endval = waterhhsafetrgtval(jr, 3)
                End If
                ' The start value and start year are recorded only the first year the target is
                ' active, so the path runs from that fixed point. The start value is the
                ' previous-year share in sWaterHH.
                If (startyr > 0) Then
                    If (Not WaterHHSafeTrgtStartValue(jr, iur).HasValue) Then
                        WaterHHSafeTrgtStartValue(jr, iur) = sWaterHH(jr, 5, iur)
                    End If
                    If (WaterHHSafeTrgtStartYr(jr, iur) = 0) Then
                        WaterHHSafeTrgtStartYr(jr, iur) = IY
                    End If
                    ' The target can only raise category 5, never lower it. Categories 1–4 are
                    ' then scaled to fill the rest. If they sum to 0 they are left as they are,
                    ' and the total can differ from 100.
                    WATERHH(jr, 5, iur) = AMAX(WATERHH(jr, 5, iur), ConvergeOverTimeFromStartYear(WaterHHSafeTrgtStartValue(jr, iur).Value, endval, startyr, WaterHHSafeTrgtStartYr(jr, iur)))
                    sumtmp = 0
                    For ir = 1 To 4
                        sumtmp = sumtmp + WATERHH(jr, ir, iur)
                    Next ir
                    If (sumtmp > 0) Then
                        For ir = 1 To 4
                            WATERHH(jr, ir, iur) = WATERHH(jr, ir, iur) * (100 - WATERHH(jr, 5, iur)) / sumtmp
                        Next ir
                    End If
                End If

                ' Basic target for categories 4 and 5 combined, with the same rule that index 3
                ' overrides the location's own target.
                startyr = waterhhbasictrgtyr(jr, iur)
                endval = waterhhbasictrgtval(jr, iur)
                If (waterhhbasictrgtyr(jr, 3) <> 0.0) Then
                    startyr = waterhhbasictrgtyr(jr, 3)
                    endval = waterhhbasictrgtval(jr, 3)
                End If
                If (startyr > 0) Then
                    If (Not WaterHHBasicTrgtStartValue(jr, iur).HasValue) Then
                        WaterHHBasicTrgtStartValue(jr, iur) = sWaterHH(jr, 5, iur) + sWaterHH(jr, 4, iur)
                    End If
                    If (WaterHHBasicTrgtStartYr(jr, iur) = 0) Then
                        WaterHHBasicTrgtStartYr(jr, iur) = IY
                    End If

                    ' targval is the larger of the current combined share and the converged
                    ' target, so this step only raises the combined share. Example: category 4 at
                    ' 20 and category 5 at 50 with a target of 80 are scaled by 80/70 to about
                    ' 22.86 and 57.14. Categories 1–3, which sum to 30, are then scaled to 20.
                    targval = AMAX(WATERHH(jr, 5, iur) + WATERHH(jr, 4, iur), ConvergeOverTimeFromStartYear(WaterHHBasicTrgtStartValue(jr, iur).Value, endval, startyr, WaterHHBasicTrgtStartYr(jr, iur)))
                    sumtmp = 0
                    For ir = 4 To 5
                        sumtmp = sumtmp + WATERHH(jr, ir, iur)
                    Next ir
                    If (sumtmp > 0) Then
                        For ir = 4 To 5
                            WATERHH(jr, ir, iur) = WATERHH(jr, ir, iur) * targval / sumtmp
                        Next ir
                    End If
                    sumtmp = 0
                    For ir = 1 To 3
                        sumtmp = sumtmp + WATERHH(jr, ir, iur)
                    Next ir
                    If (sumtmp > 0) Then
                        For ir = 1 To 3
                            WATERHH(jr, ir, iur) = WATERHH(jr, ir, iur) * (100 - WATERHH(jr, 5, iur) - WATERHH(jr, 4, iur)) / sumtmp
                        Next ir
                    End If
                End If

                ' WATERHHDEM receives the fully adjusted shares and is the demand input to the
                ' investment calculation below.
                For ir = 1 To 5
                    WATERHHDEM(jr, ir, iur) = WATERHH(jr, ir, iur)
                Next ir

            Next iur

            ' The sanitation loop mirrors the water loop with its own arrays. Only the shift
            ' horizons differ.
            For iur = 1 To 2 'URBAN/RURAL
                If iur = 1 Then Loc_Str = "Urban"
                If iur = 2 Then Loc_Str = "Rural"

                'urban/rural
                'SANITATION

                AnalFunc("Sanitation Services, Fractional Logit, Open Defecation, " & Loc_Str, {gdppc, S25, Poverty}, cVal, {"GDPPCP", "Educ25", "Poverty"}, context)
                OddRat(1) = Exp(cVal)
                AnalFunc("Sanitation Services, Fractional Logit, Unimproved Services, " & Loc_Str, {gdppc, S25, Poverty}, cVal, {"GDPPCP", "Educ25", "Poverty"}, context)
                OddRat(2) = Exp(cVal)
                AnalFunc("Sanitation Services, Fractional Logit, Limited Service, " & Loc_Str, {gdppc, S25, Poverty}, cVal, {"GDPPCP", "Educ25", "Poverty"}, context)
                OddRat(3) = Exp(cVal)
                AnalFunc("Sanitation Services, Fractional Logit, Basic Service, " & Loc_Str, {gdppc, S25, Poverty}, cVal, {"GDPPCP", "Educ25", "Poverty"}, context)
                OddRat(4) = Exp(cVal)

                OddRat(5) = 1

                SumOddRat = 1
                For ir = 1 To 4
                    SumOddRat = SumOddRat + OddRat(ir)
                Next ir

                SumOddRat = AMAX(0.001, SumOddRat)

                SumSanitHH = 0
                For ir = 1 To 5

                    Dim SanitHHTemp As Single?
                    ' Unlike the water share, this value is not clamped here. The AMAX/AMIN around
                    ' the shift addition does the clamping.
                    SanitHHTemp = OddRat(ir) / SumOddRat * 100
                    nperiods = 50
                    ' A positive shift uses a horizon of 50 for every category. A zero or negative
                    ' shift uses watsanconv for category 5 and 1000 for the others.
                    If SanitHHShift(jr, ir, iur) > 0 Then
                        If ir = 5 Then
                            SANITHH(jr, ir, iur) = AMAX(0, AMIN(100, SanitHHTemp + ConvergeOverTime(SanitHHShift(jr, ir, iur), 0, nperiods)))
                        Else
                            SANITHH(jr, ir, iur) = AMAX(0, AMIN(100, SanitHHTemp + ConvergeOverTime(SanitHHShift(jr, ir, iur), 0, nperiods)))
                        End If
                    Else
                        If ir = 5 Then
                            SANITHH(jr, ir, iur) = AMAX(0, AMIN(100, SanitHHTemp + ConvergeOverTime(SanitHHShift(jr, ir, iur), 0, watsanconv)))
                        Else
                            SANITHH(jr, ir, iur) = AMAX(0, AMIN(100, SanitHHTemp + ConvergeOverTime(SanitHHShift(jr, ir, iur), 0, 1000)))
                        End If
                    End If
                    tmp = SANITHH(jr, ir, iur)
                    ' Same growth-memory blend as for water, with the -9999 marker and the freeze
                    ' weights.
                    If SanitHHGR(jr, ir, iur) <> -9999 And sSANITHHModel(jr, ir, iur) <> 0 Then
                        wgt = 0.1
                        If freeze2020 = 0 Then
                            mtmp = AMAX(-0.1, AMIN(0.1, wgt * (tmp / sSANITHHModel(jr, ir, iur) - 1) + (1 - wgt) * SanitHHGR(jr, ir, iur)))
                            SanitHHGR(jr, ir, iur) = mtmp
                        Else
                            mtmp = AMAX(-0.1, AMIN(0.1, 0.4 * (tmp / sSANITHHModel(jr, ir, iur) - 1) + 0.6 * SanitHHGR(jr, ir, iur)))
                        End If
                        SANITHH(jr, ir, iur) = AMIN(100, AMAX(0, sSANITHHModelPlus(jr, ir, iur) * (1 + mtmp)))
                    Else
                        If SanitHHGR(jr, ir, iur) <> -9999 Then
                            SanitHHGR(jr, ir, iur) = 0.85 * SanitHHGR(jr, ir, iur)
                            SANITHH(jr, ir, iur) = AMIN(100, AMAX(0, sSANITHHModelPlus(jr, ir, iur) * (1 + SanitHHGR(jr, ir, iur))))
                        End If
                    End If
                    sSANITHHModel(jr, ir, iur) = tmp
                    sSANITHHModelPlus(jr, ir, iur) = SANITHH(jr, ir, iur)


                    SumSanitHH = SumSanitHH + SANITHH(jr, ir, iur)
                Next ir

                For ir = 1 To 5
                    SANITHH(jr, ir, iur) = SANITHH(jr, ir, iur) / AMAX(0.0001, SumSanitHH) * 100
                Next ir
                ' Category 5 is bounded to within −2/+5 points of last year's base value, and
                ' categories 1–4 share the remainder.
                SANITHH(jr, 5, iur) = AMAX(SanitHHBF(jr, 5, iur) - 2, AMIN(SanitHHBF(jr, 5, iur) + 5, SANITHH(jr, 5, iur)))
                WastewaterRem = 100 - SANITHH(jr, 5, iur)
                sumtmp = 0
                For ir = 1 To 4
                    sumtmp = sumtmp + SANITHH(jr, ir, iur)
                Next ir
                For ir = 1 To 4
                    If (sumtmp > 0) Then
                        SANITHH(jr, ir, iur) = SANITHH(jr, ir, iur) / sumtmp * WastewaterRem
                    Else
                        If WastewaterRem > 0 Then
                            SANITHH(jr, ir, iur) = WastewaterRem / 4
                        Else
                            SANITHH(jr, ir, iur) = 0
                        End If
                    End If
                Next ir
                ' The sanitation base shares are saved before multipliers and targets, as for
                ' water.
                For ir = 1 To 5
                    SanitHHBF(jr, ir, iur) = SANITHH(jr, ir, iur)
                Next ir

                'apply trajectories
                SumSanitHH = 0
                For ir = 1 To 5
                    ' The index 3 multiplier overrides the location multiplier whenever it is not
                    ' 1.
                    SANITHH(jr, ir, iur) = AMIN(100, (SANITHH(jr, ir, iur) * If(sanithhm(jr, ir, 3) <> 1, sanithhm(jr, ir, 3), sanithhm(jr, ir, iur))))
                    SumSanitHH = SumSanitHH + SANITHH(jr, ir, iur)
                Next ir
                For ir = 1 To 5
                    SANITHH(jr, ir, iur) = SANITHH(jr, ir, iur) / AMAX(0.0001, SumSanitHH) * 100
                Next ir

                'apply soft targets
                startyr = sanithhsafetrgtyr(jr, iur)
                endval = sanithhsafetrgtval(jr, iur)
                If (sanithhsafetrgtyr(jr, 3) <> 0.0) Then
                    startyr = sanithhsafetrgtyr(jr, 3)
                    endval = sanithhsafetrgtval(jr, 3)
                End If
                ' The sanitation safe target only raises category 5. Its start value and start
                ' year are fixed on first use.
                If (startyr > 0) Then
                    If (Not SANITHHSafeTrgtStartValue(jr, iur).HasValue) Then
                        SANITHHSafeTrgtStartValue(jr, iur) = sSanitHH(jr, 5, iur)
                    End If
                    If (SANITHHSafeTrgtStartYr(jr, iur) = 0) Then
                        SANITHHSafeTrgtStartYr(jr, iur) = IY
                    End If
                    SANITHH(jr, 5, iur) = AMAX(SANITHH(jr, 5, iur), ConvergeOverTimeFromStartYear(SANITHHSafeTrgtStartValue(jr, iur).Value, endval, startyr, SANITHHSafeTrgtStartYr(jr, iur)))
                    sumtmp = 0
                    For ir = 1 To 4
                        sumtmp = sumtmp + SANITHH(jr, ir, iur)
                    Next ir
                    If (sumtmp > 0) Then
                        For ir = 1 To 4
                            SANITHH(jr, ir, iur) = SANITHH(jr, ir, iur) * (100 - SANITHH(jr, 5, iur)) / sumtmp
                        Next ir
                    End If
                End If

                startyr = sanithhbasictrgtyr(jr, iur)
                endval = sanithhbasictrgtval(jr, iur)
                If (sanithhbasictrgtyr(jr, 3) <> 0.0) Then
                    startyr = sanithhbasictrgtyr(jr, 3)
                    endval = sanithhbasictrgtval(jr, 3)
                End If
                ' The basic target raises categories 4 and 5 together to targval, and categories
                ' 1–3 absorb the difference.
                If (startyr > 0) Then
                    If (Not SanitHHBasicTrgtStartValue(jr, iur).HasValue) Then
                        SanitHHBasicTrgtStartValue(jr, iur) = sSanitHH(jr, 5, iur) + sSanitHH(jr, 4, iur)
                    End If
                    If (SanitHHBasicTrgtStartYr(jr, iur) = 0) Then
                        SanitHHBasicTrgtStartYr(jr, iur) = IY
                    End If
                    targval = AMAX(SANITHH(jr, 5, iur) + SANITHH(jr, 4, iur), ConvergeOverTimeFromStartYear(SanitHHBasicTrgtStartValue(jr, iur).Value, endval, startyr, SanitHHBasicTrgtStartYr(jr, iur)))
                    sumtmp = 0
                    For ir = 4 To 5
                        sumtmp = sumtmp + SANITHH(jr, ir, iur)
                    Next ir
                    If (sumtmp > 0) Then
                        For ir = 4 To 5
                            SANITHH(jr, ir, iur) = SANITHH(jr, ir, iur) * targval / sumtmp
                        Next ir
                    End If
                    sumtmp = 0
                    For ir = 1 To 3
                        sumtmp = sumtmp + SANITHH(jr, ir, iur)
                    Next ir
                    If (sumtmp > 0) Then
                        For ir = 1 To 3
                            SANITHH(jr, ir, iur) = SANITHH(jr, ir, iur) * (100 - SANITHH(jr, 5, iur) - SANITHH(jr, 4, iur)) / sumtmp
                        Next ir
                    End If
                End If

                ' SANITHHDEM is the demand input for the sanitation investment calls.
                For ir = 1 To 5
                    SANITHHDEM(jr, ir, iur) = SANITHH(jr, ir, iur)
                Next ir

            Next iur

            'New water/sanitation indexes
            If watsafenewsw = 1 Then

                ' Columns 7–10 are cleared before being rebuilt from the category totals in the
                ' loop at the end of this region's pass.
                INFRAINVESTNEW(jr, 7) = 0
                INFRAINVESTMAINT(jr, 7) = 0
                INFRAINVESTNEW(jr, 8) = 0
                INFRAINVESTMAINT(jr, 8) = 0
                INFRAINVESTNEW(jr, 9) = 0
                INFRAINVESTMAINT(jr, 9) = 0
                INFRAINVESTNEW(jr, 10) = 0
                INFRAINVESTMAINT(jr, 10) = 0

                INFRAINVESTNEWBF(jr, 7) = 0
                INFRAINVESTMAINTBF(jr, 7) = 0
                INFRAINVESTNEWBF(jr, 8) = 0
                INFRAINVESTMAINTBF(jr, 8) = 0
                INFRAINVESTNEWBF(jr, 9) = 0
                INFRAINVESTMAINTBF(jr, 9) = 0
                INFRAINVESTNEWBF(jr, 10) = 0
                INFRAINVESTMAINTBF(jr, 10) = 0

            End If


            'Updated cost and lifetimes
            CalcInfraInvestWatSanNew(jr, WATERHHCOSTLOWER, WATERHHCOSTHIGHER, WATERHHDEM, WaterHHBF, sWaterHH, WATERHH, waterhhlifelowcost, waterhhlifehighcost, waterhhcostlowershr, WATERHHINVESTCAP, WATERHHINVESTMAINT, 1, 1, False)
            ' The call above prices the adjusted path. This call prices the base path: it passes
            ' WaterHHBF as both demand and base and sWaterHHBF as the prior values, and writes
            ' into the BF capital and maintenance arrays.
            CalcInfraInvestWatSanNew(jr, WATERHHCOSTLOWER, WATERHHCOSTHIGHER, WaterHHBF, WaterHHBF, sWaterHHBF, WATERHH, waterhhlifelowcost, waterhhlifehighcost, waterhhcostlowershr, WaterHHInvestCapBF, WaterHHInvestMaintBF, 1, 1, False)
            ' The same pair of calls for sanitation: the adjusted path, then the base path.
            CalcInfraInvestWatSanNew(jr, SANITHHCOSTLOWER, SANITHHCOSTHIGHER, SANITHHDEM, SanitHHBF, sSanitHH, SANITHH, sanithhlifelowcost, sanithhlifehighcost, sanithhcostlowershr, SANITHHINVESTCAP, SANITHHINVESTMAINT, 1, 1, False)
            CalcInfraInvestWatSanNew(jr, SANITHHCOSTLOWER, SANITHHCOSTHIGHER, SanitHHBF, SanitHHBF, sSanitHHBF, SANITHH, sanithhlifelowcost, sanithhlifehighcost, sanithhcostlowershr, SanitHHInvestCapBF, SanitHHInvestMaintBF, 1, 1, False)

            ' Copies the base shares for all three location indices into the arrays that the next
            ' year's base-path calls read as prior values. This copy must follow those calls.
            For iur = 1 To 3
                For ir = 1 To 5
                    sWaterHHBF(jr, ir, iur) = WaterHHBF(jr, ir, iur)
                    sSanitHHBF(jr, ir, iur) = SanitHHBF(jr, ir, iur)
                Next ir
            Next iur

            ' For each category, index 3 becomes the urban plus rural sum of capital and
            ' maintenance investment, for both the adjusted path and the base path.
            For irow = 1 To 5
                WATERHHINVESTCAP(jr, irow, 3) = WATERHHINVESTCAP(jr, irow, 2) + WATERHHINVESTCAP(jr, irow, 1)
                WATERHHINVESTMAINT(jr, irow, 3) = WATERHHINVESTMAINT(jr, irow, 2) + WATERHHINVESTMAINT(jr, irow, 1)
                SANITHHINVESTCAP(jr, irow, 3) = SANITHHINVESTCAP(jr, irow, 2) + SANITHHINVESTCAP(jr, irow, 1)
                SANITHHINVESTMAINT(jr, irow, 3) = SANITHHINVESTMAINT(jr, irow, 2) + SANITHHINVESTMAINT(jr, irow, 1)
                WaterHHInvestCapBF(jr, irow, 3) = WaterHHInvestCapBF(jr, irow, 2) + WaterHHInvestCapBF(jr, irow, 1)
                WaterHHInvestMaintBF(jr, irow, 3) = WaterHHInvestMaintBF(jr, irow, 2) + WaterHHInvestMaintBF(jr, irow, 1)
                SanitHHInvestCapBF(jr, irow, 3) = SanitHHInvestCapBF(jr, irow, 2) + SanitHHInvestCapBF(jr, irow, 1)
                SanitHHInvestMaintBF(jr, irow, 3) = SanitHHInvestMaintBF(jr, irow, 2) + SanitHHInvestMaintBF(jr, irow, 1)

                If watsafenewsw = 1 Then
                    ' Category 5 maps directly to column 7 for water and column 9 for sanitation.
                    If irow = 5 Then
                        INFRAINVESTNEW(jr, 7) = WATERHHINVESTCAP(jr, irow, 3)
                        INFRAINVESTMAINT(jr, 7) = WATERHHINVESTMAINT(jr, irow, 3)
                        INFRAINVESTNEWBF(jr, 7) = WaterHHInvestCapBF(jr, irow, 3)
                        INFRAINVESTMAINTBF(jr, 7) = WaterHHInvestMaintBF(jr, irow, 3)

                        INFRAINVESTNEW(jr, 9) = SANITHHINVESTCAP(jr, irow, 3)
                        INFRAINVESTMAINT(jr, 9) = SANITHHINVESTMAINT(jr, irow, 3)
                        INFRAINVESTNEWBF(jr, 9) = SanitHHInvestCapBF(jr, irow, 3)
                        INFRAINVESTMAINTBF(jr, 9) = SanitHHInvestMaintBF(jr, irow, 3)
                    Else
                        ' Categories 1–4 are summed into columns 8 and 10. Category 1 overwrites
                        ' the column and categories 2–4 add to it.
                        If irow = 1 Then
                            INFRAINVESTNEW(jr, 8) = WATERHHINVESTCAP(jr, irow, 3)
                            INFRAINVESTMAINT(jr, 8) = WATERHHINVESTMAINT(jr, irow, 3)
                            INFRAINVESTNEWBF(jr, 8) = WaterHHInvestCapBF(jr, irow, 3)
                            INFRAINVESTMAINTBF(jr, 8) = WaterHHInvestMaintBF(jr, irow, 3)

                            INFRAINVESTNEW(jr, 10) = SANITHHINVESTCAP(jr, irow, 3)
                            INFRAINVESTMAINT(jr, 10) = SANITHHINVESTMAINT(jr, irow, 3)
                            INFRAINVESTNEWBF(jr, 10) = SanitHHInvestCapBF(jr, irow, 3)
                            INFRAINVESTMAINTBF(jr, 10) = SanitHHInvestMaintBF(jr, irow, 3)
                        Else
                            INFRAINVESTNEW(jr, 8) = INFRAINVESTNEW(jr, 8) + WATERHHINVESTCAP(jr, irow, 3)
                            INFRAINVESTMAINT(jr, 8) = INFRAINVESTMAINT(jr, 8) + WATERHHINVESTMAINT(jr, irow, 3)
                            INFRAINVESTNEWBF(jr, 8) = INFRAINVESTNEWBF(jr, 8) + WaterHHInvestCapBF(jr, irow, 3)
                            INFRAINVESTMAINTBF(jr, 8) = INFRAINVESTMAINTBF(jr, 8) + WaterHHInvestMaintBF(jr, irow, 3)

                            INFRAINVESTNEW(jr, 10) = INFRAINVESTNEW(jr, 10) + SANITHHINVESTCAP(jr, irow, 3)
                            INFRAINVESTMAINT(jr, 10) = INFRAINVESTMAINT(jr, 10) + SANITHHINVESTMAINT(jr, irow, 3)
                            INFRAINVESTNEWBF(jr, 10) = INFRAINVESTNEWBF(jr, 10) + SanitHHInvestCapBF(jr, irow, 3)
                            INFRAINVESTMAINTBF(jr, 10) = INFRAINVESTMAINTBF(jr, 10) + SanitHHInvestMaintBF(jr, irow, 3)
                        End If
                    End If
                End If

            Next

        Next jr

    End Sub

End Module
