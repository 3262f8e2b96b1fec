' Adjusts the per-cohort, per-region, per-row mortality arrays modmordstdet and, under the
' transition switch, modmordstdet2, using multipliers built from risk-factor prevalences. For each
' region the method first derives scalar factors for malnutrition, BMI, health spending, water and
' sanitation, solid fuel or cookstoves, PM2 and stunting. Most of these factors are a ratio of the
' form (1 − PAF)/(1 − PAF) − 1 taken from PAF helper functions. It then walks every cohort and
' row, applying the factors, moving added deaths from sub-rows into their total rows and
' rebalancing so sub-rows cannot exceed the total. When IY > 1, the prevalences it derived are
' bulk-inserted into ifsPopWorkDB, either directly or by posting to ifs_buffer when MultiThreading
' is set. Module arrays such as the COOKST*Diff lag slots, TransitionInc and GDSHI carry values
' from one call to the next, so the order of calls matters.
Imports System.Threading.Tasks.Dataflow
Imports IFs.Core.BaseMod
Imports IFs.Data.IFsContext
Imports IFs.Core.Climate.ClimateMod
Imports IFs.Core.Econ.EconMod
Imports IFs.Data

Partial Public Module HealthMod

    ''' <summary>
    ''' Loops once over every region n from 1 to Commons.NR, computing all scalar factors for that
    ''' region before its cohort loop applies them together row by row. Locals such as Less5RR, EMI,
    ''' Econ2 and PM2 are declared outside the region loop. Each branch that skips a factor
    ''' therefore resets it to zero, so the previous region's value does not carry over.
    ''' </summary>
    Private Sub ApplyFactors(context As IForecastContext)
        Dim i As Integer
        'applies the mortality factors for malnutrition and the other health risk factors

        Dim malnRecords(NR) As Single
        ' Columns 1 and 2 receive the "M" and "F" BMI values; column 0 stays unused.
        Dim bmiRecords(NR, 2) As Single
        Dim solfuelRecords(NR) As Single
        Dim newfactor!
        Dim n1, em As Single
        Dim agstr As String
        Dim EMI(,) As Single
        ' Rows 1–5 index the five BMI age bands, from "30-44" through "80+", and columns 1–2 index
        ' the two sexes. Index 0 in each dimension is not used.
        EMI = New Single(5, 2) {}
        Dim CCV As Double, USString As Double

        Dim lhl As Integer
        Dim ighc As Single
        Dim AdjMBMI As Single
        Dim mtest, mtestI As Single
        Dim HLSTUNT(3) As Single
        ' One shift per pair of mortality rows. Later, (row + 1) \ 2 maps rows 1 and 2 to entry 1,
        ' rows 3 and 4 to entry 2, and so on.
        Dim gelshift(Ntypes / 2) As Single
        Dim Less5RR, Less5AMRR, Less5HRR1, Less5LRR As Single
        Dim AvgLess5RR As Single
        Dim Mless5PAFM, Less5PAFM As Single
        Dim Econ2, Econ7, fbr As Single
        Dim bl, br, cbm, cda As Single
        Dim IHDSolfuelFct, IHDSolfuelFctD, StrokeSolfuelFctD, PM2 As Single
        Dim kv, mds, modinc, modinc2 As Double
        '-----------------------------------------------------------------------------------------------
        ' This chunk of code applies health modifiers to the mortality rates.
        ' Parallell code is present in the Update() function as well, for when health mortality is
        ' excluded.
        '-----------------------------------------------------------------------------------------------
        For n = 1 To Commons.NR
            ' Malnutrition factors are built only after IY = 1 and when hlmlnsw is on. n1 becomes
            ' the child-underweight percentage and em the SAM percentage that feed the PAFs.
            If IY > 1 And hlmlnsw > 0 Then
                'need to apply new malnutrition relative risk factors
                'first find new prevalence of child underweight
                n1 = -0.714297 - 0.58979 * Math.Log(GDPPCP(n)) - 0.544938 * Math.Log(EDYRSAG25(n, 3))
                ' The logistic transform 100·e^x/(1 + e^x) maps the linear index onto 0..100. For
                ' example, x = 0 gives 50 and x = −2 gives about 11.9.
                n1 = 100 * Math.Exp(n1) / (1 + Math.Exp(n1))
                ' Adds an adjustment from ConvergeOverTime on MNfactors(n). The two clamps that
                ' follow bring the sum back into 0..100, since the adjustment can push it outside
                ' that range.
                n1 += ConvergeOverTime(MNfactors(n), 0, 100)
                n1 = Amin(n1, 100)
                n1 = AMAX(n1, 0)
                ' A second logistic index with its own coefficients, transformed the same way and
                ' then adjusted by SAMfactors(n).
                em = -1.453 - 0.432 * Math.Log(GDPPCP(n)) - 0.553 * Math.Log(EDYRSAG25(n, 3))
                em = 100 * Math.Exp(em) / (1 + Math.Exp(em))
                em += ConvergeOverTime(SAMfactors(n), 0, 100)
                ' em is capped at 91% of n1 and then floored at zero. For n1 = 20, em can be at
                ' most 18.2.
                em = Amin(em, 0.91 * n1)
                em = AMAX(em, 0)

                '------------------------------------------------------------------------------------
                ' Changes to apply Cohort Malnutrition Analysis factors to calculate "Mortality by Cohort Prevalence of Child Underweight"
                ' Changes incorporate the following:
                '   1.  The risk that the mortality curve is inflated
                '   2.  Applying the newly generated  (cm) Child Underweight Prevalence (n1) to obtain a PAF for the Mortality Inflation Risk
                '   3.  Applying the newly generated SAM Malnutrition Prevalence (em) to obtain the PAF for Mortality Inflation Risk
                '------------------------------------------------------------------------------

                Dim Mless5PAFOCD, Mless5PAFD, Mless5PAFRI1 As Single
                Dim Less5PAFOCD, Less5PAFD, Less5PAFRI1 As Single

                '4/22/2021 added PAF function to simplify code
                'First the new WITH malnutrition PAFs are calculated without the "rr" parameter which allows the for the Cohort RELATIVE Malnutrition to
                'be applied.  The PAFs are calculated using the Cohort prevalence of CHILD UNDERWEIGHT between 0 and 5 years, as described in a
                'forthcoming academic paper, and the modeled values GDPPCP and EDYRSAG25

                'Secondly, The PAFs with no malnutrition (i.e. without the Cohort Relative Malnutrition Risk) are calculated in order to obtain the
                'ratio of the PAF for the new (i.e. current year) malnutrition prevalence to the PAF for the base year.  This ratio is used to indicate the
                'increase in risk of mortality. The WithoutMalnutritionPAF is calculated using the model variables GDPPCP, EDYRSAG25 and
                'MALNCHP as before.

                '-------------------------------------------------------------------------
                'Then the PAFs without the Cohort Malnutrition effect, SAM-effect, etc are found and the ratio of (1-PAFwithout)/(1-PAFwith) - 1 is calculated
                'These ratios are then used as multipliers to represent the increase in risk resulting from the CURRENT year malnutrition rates
                'compared with those in the base year.

                'Without Malnutrition PAF
                Mless5PAFOCD = PAF(MALNCHP(n) / 100, MALNCHPSAM(n) / 100, rrOCD)
                'With Malnutrition PAF
                Less5PAFOCD = PAF(n1 / 100, em / 100, rrOCD)
                'PAF Ratio after Malnutrition Effect
                Less5RR = (1 - Less5PAFOCD) / (1 - Mless5PAFOCD) - 1

                'Without Malnutrition PAF
                Mless5PAFD = PAF(MALNCHP(n) / 100, MALNCHPSAM(n) / 100, rrD)
                'With Malnutrition PAF
                Less5PAFD = PAF(n1 / 100, em / 100, rrD)
                'PAF Ratio after Malnutrition Effect
                Less5AMRR = (1 - Less5PAFD) / (1 - Mless5PAFD) - 1

                'Without Malnutrition PAF
                Mless5PAFM = PAF(MALNCHP(n) / 100, MALNCHPSAM(n) / 100, rrM)
                'With Malnutrition PAF
                Less5PAFM = PAF(n1 / 100, em / 100, rrM)
                'PAF Ratio after Malnutrition Effect
                Less5HRR1 = (1 - Less5PAFM) / (1 - Mless5PAFM) - 1

                'Without Malnutrition PAF
                Mless5PAFRI1 = PAF(MALNCHP(n) / 100, MALNCHPSAM(n) / 100, rrRI)
                'With Malnutrition PAF
                Less5PAFRI1 = PAF(n1 / 100, em / 100, rrRI)
                ' Each of the four ratios compares the PAF at the new prevalences n1 and em with
                ' the PAF at the stored MALNCHP and MALNCHPSAM, all divided by 100 to make
                ' fractions. With a new PAF of 0.2 and a stored one of 0.1, the result is 0.8/0.9
                ' − 1 ≈ −0.111, so the row multiplier becomes about 0.889. Equal PAFs give 0 and
                ' leave rows unchanged.
                Less5LRR = (1 - Less5PAFRI1) / (1 - Mless5PAFRI1) - 1

                'The REAL Malnutrion Prevalence  (MALNCHP) for mortality purposes (n1)
                malnRecords(n) = n1
            Else
                ' these might not be set, but aren't initialized - Mar2023
                Less5RR = 0
                ' These zeros turn the later (1 + factor) multiplications into no-ops for this
                ' region.
                Less5AMRR = 0
                Less5HRR1 = 0
                Less5LRR = 0
            End If


            ' Builds one BMI multiplier per sex and age band from PAFBMI. The stored HLBMI(n, sex)
            ' gives the base PAF and the newly estimated BMI gives the current one.
            If IY > 1 And hlobsw > 0 Then
                ' The analytic function is evaluated at this region's GDPPCP and EDYRSAG25, and
                ' its result in newfactor is then scaled by the region's BMIfactorsM adjustment.
                AnalFunc("BMI Male (2005)", {GDPPCP(n), EDYRSAG25(n, 3)}, newfactor, {"GDPPCP", "Educ25"}, context)

                newfactor *= BMIfactorsM(n)
                Mless5PAFM = PAFBMI(HLBMI(n, 1), "30-44", "M", rrCV)
                Less5PAFM = PAFBMI(newfactor, "30-44", "M", rrCV)

                ' EMI(1,1) is the first age band for the first sex; the same ratio pattern fills
                ' bands 2–5 below. Mless5PAFM and Less5PAFM serve as scratch here and overwrite
                ' the malnutrition PAFs computed above.
                EMI(1, 1) = (1 - Less5PAFM) / (1 - Mless5PAFM) - 1

                Mless5PAFM = PAFBMI(HLBMI(n, 1), "45-59", "M", rrCV)
                Less5PAFM = PAFBMI(newfactor, "45-59", "M", rrCV)

                EMI(2, 1) = (1 - Less5PAFM) / (1 - Mless5PAFM) - 1

                Mless5PAFM = PAFBMI(HLBMI(n, 1), "60-69", "M", rrCV)
                Less5PAFM = PAFBMI(newfactor, "60-69", "M", rrCV)

                EMI(3, 1) = (1 - Less5PAFM) / (1 - Mless5PAFM) - 1

                Mless5PAFM = PAFBMI(HLBMI(n, 1), "70-79", "M", rrCV)
                Less5PAFM = PAFBMI(newfactor, "70-79", "M", rrCV)

                EMI(4, 1) = (1 - Less5PAFM) / (1 - Mless5PAFM) - 1

                Mless5PAFM = PAFBMI(HLBMI(n, 1), "80+", "M", rrCV)
                Less5PAFM = PAFBMI(newfactor, "80+", "M", rrCV)

                EMI(5, 1) = (1 - Less5PAFM) / (1 - Mless5PAFM) - 1

                '  ***************************
                '  * Updating the data records  *
                '  *    code 1 02/26/2009      *
                '  ***************************

                AdjMBMI = newfactor
                ' The adjusted male BMI is kept for the bulk insert after the region loop.
                bmiRecords(n, 1) = AdjMBMI
                '  **********************
                '  * End of code 1 changes *
                '  **********************

                AnalFunc("BMI Female (2005)", {GDPPCP(n), EDYRSAG25(n, 3)}, newfactor, {"GDPPCP", "Educ25"}, context)


                ' Same steps as for the first sex, now with BMIfactorsF and column 2 of HLBMI and
                ' EMI.
                newfactor *= BMIfactorsF(n)
                Mless5PAFM = PAFBMI(HLBMI(n, 2), "30-44", "F", rrCV)
                Less5PAFM = PAFBMI(newfactor, "30-44", "F", rrCV)

                EMI(1, 2) = (1 - Less5PAFM) / (1 - Mless5PAFM) - 1

                Mless5PAFM = PAFBMI(HLBMI(n, 2), "45-59", "F", rrCV)
                Less5PAFM = PAFBMI(newfactor, "45-59", "F", rrCV)

                EMI(2, 2) = (1 - Less5PAFM) / (1 - Mless5PAFM) - 1

                Mless5PAFM = PAFBMI(HLBMI(n, 2), "60-69", "F", rrCV)
                Less5PAFM = PAFBMI(newfactor, "60-69", "F", rrCV)

                EMI(3, 2) = (1 - Less5PAFM) / (1 - Mless5PAFM) - 1


                Mless5PAFM = PAFBMI(HLBMI(n, 2), "70-79", "F", rrCV)
                Less5PAFM = PAFBMI(newfactor, "70-79", "F", rrCV)

                EMI(4, 2) = (1 - Less5PAFM) / (1 - Mless5PAFM) - 1

                Mless5PAFM = PAFBMI(HLBMI(n, 2), "80+", "F", rrCV)
                Less5PAFM = PAFBMI(newfactor, "80+", "F", rrCV)

                EMI(5, 2) = (1 - Less5PAFM) / (1 - Mless5PAFM) - 1

                '  **********************************
                '  * End of code 1 updating data records *
                '  **********************************

                ighc = newfactor
                ' newfactor now holds the female value. ighc only carries it into column 2 of
                ' bmiRecords.
                bmiRecords(n, 2) = ighc
            Else
                ' EMI is shared across regions, so all ten used cells are zeroed whenever the BMI
                ' branch is skipped.
                For icol = 1 To 5
                    For irow = 1 To 2
                        EMI(icol, irow) = 0
                    Next irow
                Next icol
            End If
            ' GDSHI stores the starting spending share of GDP, in percent, and is set only when IY
            ' = 1. Later calls compare the current share against it.
            If IY = 1 Then GDSHI(n) = GDS(n, 2) / GDP(n) * 100

            'this assumes a 1% reduction in mortality per 1% increase in health expenditures as a share of GDP thanks to income effect and technology
            'the way this is implemented prevents large increases in share of GDP spent on health and assumes
            'government effort is required to reduce mortality
            If IY > 1 And GDPPCIP(n) < 15 And GDSHI(n) > 0 Then
                ' Proportional change of the current share from the starting share, times the
                ' elasticity elhlmortspn. For a starting share of 4, a current share of 5 and an
                ' elasticity of −1, Econ7 = −1 × 1/4 = −0.25. The GDSHI(n) > 0 test keeps the
                ' division defined.
                Econ7 = elhlmortspn * (100 * GDS(n, 2) / GDP(n) - GDSHI(n)) / GDSHI(n)
                ' The floor of −0.8 keeps the multiplier (1 + Econ7) at 0.2 or more, so this path
                ' can never drive a rate to zero or below.
                Econ7 = AMAX(Econ7, -0.8)
            Else
                Econ7 = 0
            End If

            ' gelshift starts only once IY > 2; before that every entry is zero.
            If IY > 2 Then
                For lhl = 1 To Ntypes / 2
                    ' this first if statement is turned off field hllongvty is added, by setting hllongvtyalhpa flags to -1
                    If hllongvtyalpha(n, lhl, 1) = -1 And hllongvtyalpha(n, lhl, 2) = -1 And hllongvtyalpha(n, lhl, 3) = -1 And hllongvtyalpharatio(lhl, 1) = 0 And hllongvtyalpharatio(lhl, 2) = 0 And hllongvtyalpharatio(lhl, 3) = 0 Then
                        ' The shift applies only when all three hllongvtyalpha flags for this
                        ' region and pair are −1 and all three hllongvtyalpharatio values are 0.
                        ' Otherwise the pair gets no shift.
                        gelshift(lhl) = hlexpcostgaptohealthel(lhl) * SHealthExpToCostGap(n)
                        ' Same −0.8 floor, keeping (1 + gelshift) at 0.2 or above.
                        gelshift(lhl) = AMAX(gelshift(lhl), -0.8)
                    Else
                        gelshift(lhl) = 0
                    End If
                Next lhl
            Else
                For lhl = 1 To Ntypes / 2
                    gelshift(lhl) = 0
                Next lhl
            End If

            '' B. Watsan

            If IY > 1 And hlwatsansw > 0 Then
                ' With both water switches set to 1, the PAF is built from the third slot of the
                ' WATERHH and SANITHH household shares. Otherwise it falls back to WATSAFE and
                ' SANITATION.
                If watsafenewsw = 1 And watsafefwdsw = 1 Then
                    bl = WATERHH(n, 1, 3) + WATERHH(n, 2, 3) 'improved
                    br = WATERHH(n, 3, 3) + WATERHH(n, 4, 3) 'unimproved
                    cbm = WATERHH(n, 5, 3) 'surface water
                    cda = SANITHH(n, 5, 3) 'open defecation

                    mtest = PAFWATSAN(bl, br, cbm, cda,
                            WATERFILTERED, rrSANDia(1), rrWATDia, n)

                Else

                    mtest = PAFWATSAN(WATSAFE(n, 1),
                            WATSAFE(n, 2), WATSAFE(n, 3), SANITATION(n, 3),
                               WATERFILTERED,
                            rrSANDia(1), rrWATDia, n)
                End If

                'today's water and sanitation
                'alternative approach -> PAF without diarrhea effect / PAF with diarrhea effect
                fbr = PAFWATSAN(WATSAFE2(n, 1),
                    WATSAFE2(n, 2), WATSAFE2(n, 3), SANITATION2(n, 3),
                       WATERFILTEREDI,
                    rrSANDia(1), rrWATDia, n)

                ' Econ2 compares the two PAFWATSAN results: mtest from the current shares and fbr
                ' from the WATSAFE2, SANITATION2 and WATERFILTEREDI set. For mtest = 0.3 and fbr =
                ' 0.2, Econ2 = 0.8/0.7 − 1 ≈ 0.143.
                Econ2 = (1 - fbr) / (1 - mtest) - 1
            Else
                Econ2 = 0
            End If


            ' When IY = 1, regions with GDPPCI below 5 or ENSOLFUELI above 10 get starting
            ' ventilation weights from ensfvent. The row whose GRPS(1, n) is "China" gets half of
            ' it in VentFctChI. These starting weights sit in the denominators of the solid-fuel
            ' ratios below.
            If IY = 1 And (GDPPCI(n) < 5 Or ENSOLFUELI(n) > 10) Then 'new, copies code from later on
                VentFctI(n) = ensfvent(n)
                If GRPS(1, n) = "China" Then
                    VentFctChI(n) = VentFctI(n) * 0.5
                Else
                    VentFctChI(n) = ensfvent(n)
                End If
            End If

            If IY > 1 And hlsolfuelsw = 1 Then

                AnalFunc("Percent of People using Primarily Solid Fuels (Distal 2010)", {GDPPCP(n), EDYRSAG25(n, 3)}, newfactor, {"GDPPCP", "Educ25"}, context)

                ' Logistic share of the AnalFunc result, scaled by ENSOLFUELShift(n). The exponent
                ' is capped at 709 because Math.Exp of larger arguments overflows Double to
                ' infinity. A newfactor of 0 gives 50 × the shift, and a very negative newfactor
                ' drives the share toward 0.
                n1 = ENSOLFUELShift(n) * (100 / (Math.Exp(Amin(-1 * newfactor, 709)) + 1))
                ' Clamped to 0..100, because the shift multiplier can push the share past 100.
                n1 = Amin(AMAX(n1, 0), 100)
                solfuelRecords(n) = n1


                ' USString and CCV are the current ventilation weights, mirroring the IY = 1
                ' setup: the full ensfvent value, or half of it in CCV for the "China" row.
                USString = ensfvent(n)
                If GRPS(1, n) = "China" Then
                    CCV = CSng(USString * 0.5)
                Else
                    CCV = USString
                End If

                ' Regions above 5 on GDPPCI and below 10 on ENSOLFUELI get zero weights. Their
                ' numerators below then collapse to 1, and each factor becomes 1/denominator − 1.
                If GDPPCI(n) > 5 And ENSOLFUELI(n) < 10 Then
                    USString = 0
                    CCV = 0
                End If

                ' Ratio of relative-risk-weighted exposures, minus one. The numerator uses
                ' ENSOLFUEL(n) with the current weight, and the denominator uses the new share n1
                ' with the starting weight. With rrSFRI(1) = 2, ENSOLFUEL = 40, CCV = 1, n1 = 30
                ' and VentFctChI = 1, the factor is 1.4/1.3 − 1 ≈ 0.077.
                IHDSolfuelFct = (((rrSFRI(1) - 1) * ENSOLFUEL(n) / 100 * CCV + 1) / ((rrSFRI(1) - 1) * n1 / 100 * VentFctChI(n) + 1)) - 1
                ' The D variants use rrSFRD with the unhalved weights USString and VentFctI. Index
                ' 1 later feeds row 9 and index 2 feeds row 10.
                IHDSolfuelFctD = (((rrSFRD(1) - 1) * ENSOLFUEL(n) / 100 * USString + 1) / ((rrSFRD(1) - 1) * n1 / 100 * VentFctI(n) + 1)) - 1
                StrokeSolfuelFctD = (((rrSFRD(2) - 1) * ENSOLFUEL(n) / 100 * USString + 1) / ((rrSFRD(2) - 1) * n1 / 100 * VentFctI(n) + 1)) - 1
            Else
                ' Zeroed so rows 9, 10, 27 and 28 are untouched when this mode is off.
                IHDSolfuelFct = 0
                IHDSolfuelFctD = 0
                StrokeSolfuelFctD = 0
            End If

            ' Mode 2 of hlsolfuelsw replaces the single solid-fuel ratio with cookstove
            ' differences, kept as short lag histories in module arrays.
            If IY > 1 And hlsolfuelsw = 2 Then

                For j = 1 To 2    'cookstove matrices do not distinguish between men and women
                    For i = 1 To 12 'cookstove matrix tracks ages 5 through 79
                        ' Shifts the COOKSTIHDDiff and COOKSTSTDiff histories one slot back,
                        ' copying slot 2 into 3 before slot 1 into 2. Stepping downward keeps each
                        ' value from being overwritten before it is copied. Slot 1 is refilled
                        ' below, and the cohort loop reads slot 3, which holds the value from two
                        ' calls earlier.
                        For k = 3 To 2 Step -1
                            COOKSTIHDDiff(n, j, i, k) = COOKSTIHDDiff(n, j, i, k - 1)
                            COOKSTSTDiff(n, j, i, k) = COOKSTSTDiff(n, j, i, k - 1)
                        Next
                    Next
                Next
                For j = 1 To 2
                    ' The COOKSTRDDiff and COOKSTLCDiff histories have five slots. Slot 5, reached
                    ' after four shifts, is the one applied to rows 9–10 and 3–4.
                    For k = 5 To 2 Step -1
                        COOKSTRDDiff(n, j, k) = COOKSTRDDiff(n, j, k - 1)
                        COOKSTLCDiff(n, j, k) = COOKSTLCDiff(n, j, k - 1)
                    Next
                Next

                ' mtest is the PAFCOOKST result and mtestI the PAFCOOKSTDD result with
                ' COOKSTOVESDD, both for "0-4" with no sex code. AvgLess5RR is their ratio and is
                ' applied to the two youngest cohorts.
                mtest = PAFCOOKST(rrCOOKSTRI, "", "0-4", n)
                mtestI = PAFCOOKSTDD(rrCOOKSTRIDD, "", "0-4", n, COOKSTOVESDD)
                AvgLess5RR = (1 - mtestI) / (1 - mtest) - 1

                mtest = PAFCOOKST(rrCOOKSTRD, "M", "25+", n)
                mtestI = PAFCOOKSTDD(rrCOOKSTRDDD, "M", "25+", n, COOKSTOVESDD)
                ' Slot 1 of each history takes this call's ratio for "M" in column 1 and "F" in
                ' column 2, both for ages "25+".
                COOKSTRDDiff(n, 1, 1) = (1 - mtestI) / (1 - mtest) - 1
                mtest = PAFCOOKST(rrCOOKSTRD, "F", "25+", n)
                mtestI = PAFCOOKSTDD(rrCOOKSTRDDD, "F", "25+", n, COOKSTOVESDD)
                COOKSTRDDiff(n, 2, 1) = (1 - mtestI) / (1 - mtest) - 1

                mtest = PAFCOOKST(rrCOOKSTLC, "M", "25+", n)
                mtestI = PAFCOOKSTDD(rrCOOKSTLCDD, "M", "25+", n, COOKSTOVESDD)
                COOKSTLCDiff(n, 1, 1) = (1 - mtestI) / (1 - mtest) - 1
                mtest = PAFCOOKST(rrCOOKSTLC, "F", "25+", n)
                mtestI = PAFCOOKSTDD(rrCOOKSTLCDD, "F", "25+", n, COOKSTOVESDD)
                COOKSTLCDiff(n, 2, 1) = (1 - mtestI) / (1 - mtest) - 1

                For i = 1 To 12
                    If i < 12 Then
                        ' Builds the five-year age label: i = 1 gives "25-29", i = 11 gives
                        ' "75-79", and i = 12 switches to "80+".
                        agstr = CStr((i + 4) * 5) & "-" & CStr((i + 5) * 5 - 1)
                    Else
                        agstr = "80+"
                    End If
                    mtest = PAFCOOKST(rrCOOKSTIHD, "M", agstr, n)
                    mtestI = PAFCOOKSTDD(rrCOOKSTIHDDD, "M", agstr, n, COOKSTOVESDD)
                    ' Per-age ratios for COOKSTIHDDiff, first sex. The three loops that follow
                    ' repeat this for the second sex and for COOKSTSTDiff.
                    COOKSTIHDDiff(n, 1, i, 1) = (1 - mtestI) / (1 - mtest) - 1
                Next
                For i = 1 To 12
                    If i < 12 Then
                        agstr = CStr((i + 4) * 5) & "-" & CStr((i + 5) * 5 - 1)
                    Else
                        agstr = "80+"
                    End If
                    mtest = PAFCOOKST(rrCOOKSTIHD, "F", agstr, n)
                    mtestI = PAFCOOKSTDD(rrCOOKSTIHDDD, "F", agstr, n, COOKSTOVESDD)
                    COOKSTIHDDiff(n, 2, i, 1) = (1 - mtestI) / (1 - mtest) - 1
                Next


                For i = 1 To 12
                    If i < 12 Then
                        agstr = CStr((i + 4) * 5) & "-" & CStr((i + 5) * 5 - 1)
                    Else
                        agstr = "80+"
                    End If
                    mtest = PAFCOOKST(rrCOOKSTST, "M", agstr, n)
                    mtestI = PAFCOOKSTDD(rrCOOKSTSTDD, "M", agstr, n, COOKSTOVESDD)
                    COOKSTSTDiff(n, 1, i, 1) = (1 - mtestI) / (1 - mtest) - 1
                Next
                For i = 1 To 12
                    If i < 12 Then
                        agstr = CStr((i + 4) * 5) & "-" & CStr((i + 5) * 5 - 1)
                    Else
                        agstr = "80+"
                    End If
                    mtest = PAFCOOKST(rrCOOKSTST, "F", agstr, n)
                    mtestI = PAFCOOKSTDD(rrCOOKSTSTDD, "F", agstr, n, COOKSTOVESDD)
                    COOKSTSTDiff(n, 2, i, 1) = (1 - mtestI) / (1 - mtest) - 1

                Next

            Else
                'added Jan2024 b/c not being initialized, causing an issue during injury calcs
                AvgLess5RR = 0
                ' When mode 2 is off, only slot 1 of each history is zeroed and nothing is
                ' shifted, so the older slots keep whatever values they already held.
                COOKSTRDDiff(n, 1, 1) = 0
                COOKSTRDDiff(n, 2, 1) = 0
                COOKSTLCDiff(n, 1, 1) = 0
                COOKSTLCDiff(n, 2, 1) = 0
                For i = 1 To 12
                    COOKSTIHDDiff(n, 1, i, 1) = 0
                    COOKSTIHDDiff(n, 2, i, 1) = 0
                    COOKSTSTDiff(n, 1, i, 1) = 0
                    COOKSTSTDiff(n, 2, i, 1) = 0
                Next

            End If


            If IY > 1 And hlpm2pt5sw > 0 Then
                ' Ratio of SENVPM2PT5 to SENVPM2PT5DDF, each plus 1 so a zero level cannot divide
                ' by zero, raised to rrPM2RI(1). For levels 30 and 20 with an exponent of 0.5, the
                ' ratio is 31/21 ≈ 1.476, its root ≈ 1.215, and PM2 ≈ 0.215.
                PM2 = (Environment.SENVPM2PT5(n) + 1) / (Environment.SENVPM2PT5DDF(n) + 1)
                PM2 = PM2 ^ rrPM2RI(1) - 1
            Else
                PM2 = 0
            End If


            If IY > 1 And hlstuntchlsw > 0 Then
                ' The stunting estimate from AnalFunc is scaled by HLSTUNTCHLShift(n) and floored
                ' at 0.01, so PAFSTUNTCHL always receives a positive prevalence.
                AnalFunc("Child Stunting (2017) versus GDPPCP and EDYRSAG25", {GDPPCP(n), EDYRSAG25(n, 3)}, newfactor, {"GDPPCP[0](2017) (Log)", "EDYRSAG25[0],Total(2017) (Log)"}, context)
                newfactor *= HLSTUNTCHLShift(n)
                newfactor = AMAX(newfactor, 0.01)

                mtest = PAFSTUNTCHL(HLSTUNTCHL(n), rrOCD_Stunt)
                mtestI = PAFSTUNTCHL(newfactor, rrOCD_Stunt)
                ' HLSTUNT(1), (2) and (3) pair with rrOCD_Stunt, rrD_Stunt and rrRI_Stunt. The
                ' cohort loop applies (2) to rows 23–24, (3) to rows 27–28, and (1) to rows 1–2
                ' and 25–26.
                HLSTUNT(1) = (1 - mtestI) / (1 - mtest) - 1

                mtest = PAFSTUNTCHL(HLSTUNTCHL(n), rrD_Stunt)
                mtestI = PAFSTUNTCHL(newfactor, rrD_Stunt)
                HLSTUNT(2) = (1 - mtestI) / (1 - mtest) - 1


                mtest = PAFSTUNTCHL(HLSTUNTCHL(n), rrRI_Stunt)
                mtestI = PAFSTUNTCHL(newfactor, rrRI_Stunt)
                HLSTUNT(3) = (1 - mtestI) / (1 - mtest) - 1
                ' The new estimate is kept in the module array SHLSTUNTCHLDDF, which the end of
                ' the method writes out.
                SHLSTUNTCHLDDF(n) = newfactor

            Else
                HLSTUNT(1) = 0
                HLSTUNT(2) = 0
                HLSTUNT(3) = 0

            End If

            ' Cohort loop: sk runs from 0 up to NCohorts but stops after 21, whichever comes
            ' first.
            For sk = 0 To NCohorts
                If sk > 21 Then Exit For

                ' kv is the ceiling on any single rate: 400 for sk = 0, 200 for sk = 1, and 750
                ' for every older cohort.
                If sk = 0 Then
                    kv = 400
                ElseIf sk = 1 Then
                    kv = 200
                Else
                    kv = 750
                End If

                For row = 1 To Ntypes
                    ' Rows 21 and 22 are skipped entirely, so neither the multipliers nor the kv
                    ' cap touch them.
                    If row <> 21 And row <> 22 Then
                        ' After IY = 1, NormFactors above 1 pass through ConvergeOverTime with
                        ' hlgbdconvDown, and those below 1 with hlgbdconvUp, each only when its
                        ' switch is positive. In every other case the raw factor multiplies the
                        ' rate.
                        If hlgbdconvDown > 0 And NormFactors(sk, n, row) > 1 And IY > 1 Then
                            modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * ConvergeOverTime(NormFactors(sk, n, row), 1, hlgbdconvDown)
                        ElseIf hlgbdconvUp > 0 And NormFactors(sk, n, row) < 1 And IY > 1 Then
                            modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * ConvergeOverTime(NormFactors(sk, n, row), 1, hlgbdconvUp)
                        Else
                            modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * NormFactors(sk, n, row)
                        End If

                        ' Factors is handled the same way, except that only values above 1, with
                        ' hlscaleconvdown, take the ConvergeOverTime route.
                        If hlscaleconvdown > 0 And Factors(sk, n, row) > 1 And IY > 1 Then
                            modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * ConvergeOverTime(Factors(sk, n, row), 1, hlscaleconvdown)
                        Else
                            modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * Factors(sk, n, row)
                        End If

                        ' In Visual Basic And binds tighter than Or, so the test reads row < 3 Or
                        ' (row > 22 And row < 29): rows 1–2 and 23–28, for the two youngest
                        ' cohorts. Rows 23–24 take Less5AMRR, 25–26 take Less5HRR1, 27–28 take
                        ' Less5LRR, and 1–2 take Less5RR.
                        If IY > 1 And (row < 3 Or row > 22 And row < 29) And sk < 2 Then
                            If row = 23 Or row = 24 Then
                                modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + Less5AMRR)
                            ElseIf row = 25 Or row = 26 Then
                                modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + Less5HRR1)
                            ElseIf row = 27 Or row = 28 Then
                                modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + Less5LRR)
                            Else
                                modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + Less5RR)
                            End If
                        End If

                        ' Same rows and cohorts, now multiplied by the stunting factors.
                        If IY > 1 And (row < 3 Or row > 22 And row < 29) And sk < 2 Then
                            If row = 23 Or row = 24 Then
                                modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + HLSTUNT(2))
                            ElseIf row = 25 Or row = 26 Then
                                modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + HLSTUNT(1))
                            ElseIf row = 27 Or row = 28 Then
                                modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + HLSTUNT(3))
                            Else
                                modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + HLSTUNT(1))
                            End If

                        End If

                        ' BMI multipliers reach only rows 5–6, for sk above 6, and lhl = row − 4
                        ' picks column 1 or 2 of EMI. Cohorts 7–9 use band 1, 10–12 band 2, 13–14
                        ' band 3, 15–16 band 4, and 17 and up band 5.
                        If IY > 1 And sk > 6 Then
                            lhl = row - 4
                            If row = 5 Or row = 6 Then
                                Select Case sk
                                    Case 7 To 9
                                        modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + EMI(1, lhl))
                                    Case 10 To 12
                                        modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + EMI(2, lhl))
                                    Case 13 To 14
                                        modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + EMI(3, lhl))
                                    Case 15 To 16
                                        modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + EMI(4, lhl))
                                    Case Else
                                        modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + EMI(5, lhl))
                                End Select
                            End If
                        End If

                        ' The health-spending factor touches only cohorts 0 and 1.
                        If IY > 1 And sk < 2 Then modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + Econ7)

                        If IY > 2 Then
                            ' Integer division maps each row to its pair: row 9 gives 10 \ 2 = 5,
                            ' and row 10 gives 11 \ 2 = 5.
                            modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + gelshift((row + 1) \ 2))
                        End If


                        If hlwatsansw > 0 Then
                            If IY > 1 And (row = 23 Or row = 24) Then
                                ' Before rows 23–24 are scaled, the same absolute change is added
                                ' to rows 1–2, so the total row rises by what the sub-row gains.
                                ' For row 23 at 10 and Econ2 = 0.1, row 1 gains 1 and row 23
                                ' becomes 11. Swapping the two lines would add 1.1 instead.
                                modmordstdet(sk, n, row - 22) = modmordstdet(sk, n, row - 22) + modmordstdet(sk, n, row) * Econ2
                                modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + Econ2)
                            End If
                        End If
                        If IY > 1 And hlsolfuelsw > 0 Then
                            If hlsolfuelsw = 1 Then
                                If sk < 2 Then
                                    If row = 27 Or row = 28 Then
                                        ' Same transfer pattern, from rows 27–28 into rows 1–2,
                                        ' limited to cohorts 0 and 1.
                                        modmordstdet(sk, n, row - 26) = modmordstdet(sk, n, row - 26) + modmordstdet(sk, n, row) * IHDSolfuelFct
                                        modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + IHDSolfuelFct)
                                    End If

                                End If
                                ' Cohorts above 6 get the D factors on rows 9 and 10 only, with no
                                ' transfer.
                                If sk > 6 Then
                                    If row = 9 Then
                                        modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + IHDSolfuelFctD)
                                    ElseIf row = 10 Then
                                        modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + StrokeSolfuelFctD)
                                    End If
                                End If

                            Else
                                If IY > 1 And (sk = 0 Or sk = 1) Then
                                    If row = 27 Or row = 28 Then
                                        ' Mode 2 counterpart for the two youngest cohorts, using
                                        ' AvgLess5RR.
                                        modmordstdet(sk, n, row - 26) = modmordstdet(sk, n, row - 26) + modmordstdet(sk, n, row) * AvgLess5RR
                                        modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + AvgLess5RR)
                                    End If
                                End If

                                If IY > 1 And sk > 5 And (row = 9 Or row = 10) Then
                                    If row = 9 Then
                                        lhl = 1
                                    Else
                                        lhl = 2
                                    End If
                                    ' Only the COPDDist share of the rate takes slot 5 of
                                    ' COOKSTRDDiff; the rest is kept as it was. The share is
                                    ' looked up with the cohort capped at 17 and sex column row −
                                    ' 8. With a share of 0.3 and a difference of 0.1, the rate is
                                    ' multiplied by 0.3 × 1.1 + 0.7 = 1.03.
                                    modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * COPDDist(n, Amin(sk, 17), row - 8) * (1 + COOKSTRDDiff(n, lhl, 5)) + modmordstdet(sk, n, row) * (1 - COPDDist(n, Amin(sk, 17), row - 8))
                                End If
                                ' LC
                                If row = 3 Then
                                    ' lhl is chosen before the row test: row 3 maps to 1 and every
                                    ' other row to 2, which matters only when the row is 4.
                                    lhl = 1
                                Else
                                    lhl = 2
                                End If
                                ' A zero difference skips the update; applying it would leave the
                                ' rate unchanged anyway.
                                If IY > 1 And sk > 5 And (row = 3 Or row = 4) And COOKSTLCDiff(n, lhl, 5) <> 0 Then
                                    modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * LungCancerDist(n, Amin(sk, 17), row - 2) * (1 + COOKSTLCDiff(n, lhl, 5)) + modmordstdet(sk, n, row) * (1 - LungCancerDist(n, Amin(sk, 17), row - 2))
                                End If

                                If row = 5 Then
                                    lhl = 1
                                Else
                                    lhl = 2
                                End If
                                If IY > 1 And sk > 5 And (row = 5 Or row = 6) Then
                                    ' Both lag lookups use the cohort offset sk − 5 clamped to
                                    ' 1..12, so sk = 6 reads age slot 1 and sk = 17 or above reads
                                    ' slot 12.
                                    If COOKSTSTDiff(n, lhl, Amin(AMAX(sk - 5, 1), 12), 3) <> 0 Or COOKSTIHDDiff(n, lhl, Amin(AMAX(sk - 5, 1), 12), 3) <> 0 Then
                                        ' The rate is split into the IHDDist share, the StrokeDist
                                        ' share and the remainder, and the first two are scaled by
                                        ' their slot-3 differences. With shares 0.4 and 0.3 and
                                        ' differences 0.1 and −0.2, the multiplier is 0.44 + 0.24
                                        ' + 0.3 = 0.98.
                                        modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * IHDDist(n, Amin(sk, 17), row - 4) * (1 + COOKSTIHDDiff(n, lhl, Amin(sk - 5, 12), 3)) + modmordstdet(sk, n, row) * StrokeDist(n, Amin(sk, 17), row - 4) * (1 + COOKSTSTDiff(n, lhl, Amin(sk - 5, 12), 3)) + modmordstdet(sk, n, row) * (1 - IHDDist(n, Amin(sk, 17), row - 4) - StrokeDist(n, Amin(sk, 17), row - 4))
                                    End If
                                End If

                            End If

                        End If


                        If IY > 1 And hlpm2pt5sw > 0 Then
                            If sk > 6 Then
                                ' PM2 scales rows 5–6, 9–10 and 27–28 for sk above 6. Rows 27–28
                                ' first pass the added amount on to rows 1–2, as with the other
                                ' transfers.
                                If row = 27 Or row = 28 Or row = 9 Or row = 10 Or row = 5 Or row = 6 Then
                                    If row = 27 Or row = 28 Then
                                        modmordstdet(sk, n, row - 26) = modmordstdet(sk, n, row - 26) + modmordstdet(sk, n, row) * PM2
                                    End If
                                    modmordstdet(sk, n, row) = modmordstdet(sk, n, row) * (1 + PM2)
                                End If
                            End If
                        End If


                        If row = 27 Or row = 28 Then
                            If modmordstdet(sk, n, row - 26) > 0 Then
                                ' mds is the share of rows 1–2 taken by the three sub-rows at row
                                ' − 4, row − 2 and row: 23, 25 and 27 for row 27, or 24, 26 and 28
                                ' for row 28. Rows run in ascending order, so all three are
                                ' already adjusted when row 27 or 28 is reached.
                                mds = (modmordstdet(sk, n, row - 4) + modmordstdet(sk, n, row - 2) + modmordstdet(sk, n, row)) / modmordstdet(sk, n, row - 26)
                                If mds > 0.95 Then
                                    ' Rescales the three sub-rows so they sum to 95% of the total.
                                    ' With a total of 100 and sub-rows 50, 30 and 20, mds = 1.0;
                                    ' they become 47.5, 28.5 and 19, and row 1 then drops to 5.
                                    modmordstdet(sk, n, row - 4) = CSng(modmordstdet(sk, n, row - 4) * 0.95 / mds)
                                    modmordstdet(sk, n, row - 2) = CSng(modmordstdet(sk, n, row - 2) * 0.95 / mds)
                                    modmordstdet(sk, n, row) = CSng(modmordstdet(sk, n, row) * 0.95 / mds)
                                End If
                                ' Rows 1–2 end up holding only what remains after the three
                                ' sub-rows are taken out.
                                modmordstdet(sk, n, row - 26) = modmordstdet(sk, n, row - 26) - modmordstdet(sk, n, row - 4) - modmordstdet(sk, n, row - 2) - modmordstdet(sk, n, row)
                            Else
                                ' A total of zero or less zeroes the total and all three sub-rows
                                ' together.
                                modmordstdet(sk, n, row - 26) = 0
                                modmordstdet(sk, n, row - 4) = 0
                                modmordstdet(sk, n, row - 2) = 0
                                modmordstdet(sk, n, row) = 0
                            End If

                        End If

                        If (row = 29 Or row = 30) And modmordstdet(sk, n, row) > 0 Then
                            ' Rows 29–30 are taken out of rows 11–12, flooring those at zero when
                            ' rows 29–30 exceed them. Rows 11–12 come earlier in the loop, so they
                            ' are already adjusted by then.
                            If modmordstdet(sk, n, row - 18) >= modmordstdet(sk, n, row) Then
                                modmordstdet(sk, n, row - 18) = modmordstdet(sk, n, row - 18) - modmordstdet(sk, n, row)
                            Else
                                modmordstdet(sk, n, row - 18) = 0
                            End If
                        End If

                        ' Transition path: for regions with GDPPCIP under 3, after IY = 1, a
                        ' second array modmordstdet2 goes through the same adjustments so the two
                        ' arrays can be blended. Rows 13–14 join this path only when hlvehsw is 0.
                        If hlmorttranssw > 0 Then
                            'we use row 13 for car deaths because women have a much higher rate
                            If GDPPCIP(n) < 3 And IY > 1 And row <> 21 And row <> 22 And (row <> 13 And row <> 14 Or hlvehsw = 0) Then
                                'baseline
                                If GDPPCP(n) > 3 Then
                                    ' modmordstdet2 receives the NormFactors2 and Factors2 scaling
                                    ' only once GDPPCP exceeds 3, the same point where the blend
                                    ' below starts.
                                    If hlgbdconvDown > 0 And NormFactors2(sk, n, row) > 1 And IY > 1 Then
                                        modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * ConvergeOverTime(NormFactors2(sk, n, row), 1, hlgbdconvDown)
                                    ElseIf hlgbdconvUp > 0 And NormFactors2(sk, n, row) < 1 And IY > 1 Then
                                        modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * ConvergeOverTime(NormFactors2(sk, n, row), 1, hlgbdconvUp)
                                    Else
                                        modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * NormFactors2(sk, n, row)
                                    End If

                                    If hlscaleconvdown > 0 And Factors2(sk, n, row) > 1 And IY > 1 Then
                                        modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * ConvergeOverTime(Factors2(sk, n, row), 1, hlscaleconvdown)
                                    Else
                                        modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * Factors2(sk, n, row)
                                    End If
                                End If


                                ' From here the steps repeat those applied to modmordstdet, in the
                                ' same order, so the transfers and the 95% rebalance also hold for
                                ' modmordstdet2.
                                If (row < 3 Or row > 22 And row < 29) And sk < 2 Then
                                    If row = 23 Or row = 24 Then
                                        modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + Less5AMRR)
                                    ElseIf row = 25 Or row = 26 Then
                                        modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + Less5HRR1)
                                    ElseIf row = 27 Or row = 28 Then
                                        modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + Less5LRR)
                                    Else
                                        modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + Less5RR)
                                    End If
                                End If

                                If IY > 1 And (row < 3 Or row > 22 And row < 29) And sk < 2 Then
                                    If row = 23 Or row = 24 Then
                                        modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + HLSTUNT(2))
                                    ElseIf row = 25 Or row = 26 Then
                                        modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + HLSTUNT(1))
                                    ElseIf row = 27 Or row = 28 Then
                                        modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + HLSTUNT(3))
                                    Else
                                        modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + HLSTUNT(1))
                                    End If
                                End If
                                If sk > 6 Then
                                    lhl = row - 4
                                    If row = 5 Or row = 6 Then
                                        Select Case sk
                                            Case 7 To 9
                                                modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + EMI(1, lhl))
                                            Case 10 To 12
                                                modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + EMI(2, lhl))
                                            Case 13 To 14
                                                modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + EMI(3, lhl))
                                            Case 15 To 16
                                                modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + EMI(4, lhl))
                                            Case Else
                                                modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + EMI(5, lhl))
                                        End Select
                                    End If
                                End If


                                If sk < 2 Then modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + Econ7)

                                If IY > 2 Then
                                    modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + gelshift((row + 1) \ 2))
                                End If

                                If hlwatsansw > 0 Then
                                    If row = 23 Or row = 24 Then
                                        modmordstdet2(sk, n, row - 22) = modmordstdet2(sk, n, row - 22) + modmordstdet2(sk, n, row) * Econ2
                                        modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + Econ2)
                                    End If
                                End If
                                If IY > 1 And hlsolfuelsw > 0 Then
                                    If hlsolfuelsw = 1 Then
                                        If sk < 2 Then
                                            If row = 27 Or row = 28 Then
                                                modmordstdet2(sk, n, row - 26) = modmordstdet2(sk, n, row - 26) + modmordstdet2(sk, n, row) * IHDSolfuelFct
                                                modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + IHDSolfuelFct)
                                            End If

                                        End If
                                        If sk > 6 Then
                                            If row = 9 Then
                                                modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + IHDSolfuelFctD)
                                            ElseIf row = 10 Then
                                                modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + StrokeSolfuelFctD)
                                            End If
                                        End If

                                    Else
                                        If IY > 1 And (sk = 0 Or sk = 1) Then
                                            If row = 27 Or row = 28 Then
                                                modmordstdet2(sk, n, row - 26) = modmordstdet2(sk, n, row - 26) + modmordstdet2(sk, n, row) * AvgLess5RR
                                                modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + AvgLess5RR)
                                            End If
                                        End If

                                        If IY > 1 And sk > 5 And (row = 9 Or row = 10) Then
                                            If row = 9 Then
                                                lhl = 1
                                            Else
                                                lhl = 2
                                            End If
                                            modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * COPDDist(n, Amin(sk, 17), row - 8) * (1 + COOKSTRDDiff(n, lhl, 5)) + modmordstdet2(sk, n, row) * (1 - COPDDist(n, Amin(sk, 17), row - 8))
                                        End If
                                        ' LC
                                        If row = 3 Then
                                            lhl = 1
                                        Else
                                            lhl = 2
                                        End If
                                        If IY > 1 And sk > 5 And (row = 3 Or row = 4) And COOKSTLCDiff(n, lhl, 5) <> 0 Then
                                            modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * LungCancerDist(n, Amin(sk, 17), row - 2) * (1 + COOKSTLCDiff(n, lhl, 5)) + modmordstdet2(sk, n, row) * (1 - LungCancerDist(n, Amin(sk, 17), row - 2))
                                        End If
                                        ' ST
                                        If row = 5 Then
                                            lhl = 1
                                        Else
                                            lhl = 2
                                        End If
                                        If IY > 1 And sk > 5 And (row = 5 Or row = 6) Then
                                            If COOKSTSTDiff(n, lhl, Amin(AMAX(sk - 5, 1), 12), 3) <> 0 Or COOKSTIHDDiff(n, lhl, Amin(AMAX(sk - 5, 1), 12), 3) <> 0 Then
                                                modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * IHDDist(n, Amin(sk, 17), row - 4) * (1 + COOKSTIHDDiff(n, lhl, Amin(sk - 5, 12), 3)) + modmordstdet2(sk, n, row) * StrokeDist(n, Amin(sk, 17), row - 4) * (1 + COOKSTSTDiff(n, lhl, Amin(sk - 5, 12), 3)) + modmordstdet2(sk, n, row) * (1 - IHDDist(n, Amin(sk, 17), row - 4) - StrokeDist(n, Amin(sk, 17), row - 4))
                                            End If
                                        End If
                                    End If

                                End If


                                If IY > 1 And hlpm2pt5sw > 0 Then
                                    If sk > 6 Then
                                        If row = 27 Or row = 28 Or row = 9 Or row = 10 Or row = 5 Or row = 6 Then
                                            If row = 27 Or row = 28 Then
                                                modmordstdet2(sk, n, row - 26) = modmordstdet2(sk, n, row - 26) + modmordstdet2(sk, n, row) * PM2
                                            End If
                                            modmordstdet2(sk, n, row) = modmordstdet2(sk, n, row) * (1 + PM2)
                                        End If
                                    End If

                                End If

                                If row = 27 Or row = 28 Then
                                    If modmordstdet2(sk, n, row - 26) > 0 Then
                                        mds = (modmordstdet2(sk, n, row - 4) + modmordstdet2(sk, n, row - 2) + modmordstdet2(sk, n, row)) / modmordstdet2(sk, n, row - 26)
                                        If mds > 0.95 Then
                                            modmordstdet2(sk, n, row - 4) = CSng(modmordstdet2(sk, n, row - 4) * 0.95 / mds)
                                            modmordstdet2(sk, n, row - 2) = CSng(modmordstdet2(sk, n, row - 2) * 0.95 / mds)
                                            modmordstdet2(sk, n, row) = CSng(modmordstdet2(sk, n, row) * 0.95 / mds)
                                        End If
                                        modmordstdet2(sk, n, row - 26) = modmordstdet2(sk, n, row - 26) - modmordstdet2(sk, n, row - 4) - modmordstdet2(sk, n, row - 2) - modmordstdet2(sk, n, row)
                                    Else
                                        modmordstdet2(sk, n, row - 26) = 0
                                        modmordstdet2(sk, n, row - 4) = 0
                                        modmordstdet2(sk, n, row - 2) = 0
                                        modmordstdet2(sk, n, row) = 0
                                    End If

                                End If

                                If (row = 29 Or row = 30) And modmordstdet2(sk, n, row) > 0 Then
                                    If modmordstdet2(sk, n, row - 18) >= modmordstdet2(sk, n, row) Then
                                        modmordstdet2(sk, n, row - 18) = modmordstdet2(sk, n, row - 18) - modmordstdet2(sk, n, row)
                                    Else
                                        modmordstdet2(sk, n, row - 18) = 0
                                    End If
                                End If


                                ' The blend runs only when GDPPCP is above 3, and both arrays are
                                ' capped at kv first.
                                If GDPPCP(n) > 3 Then
                                    'transition adjustments
                                    modmordstdet(sk, n, row) = Amin(modmordstdet(sk, n, row), kv)
                                    modmordstdet2(sk, n, row) = Amin(modmordstdet2(sk, n, row), kv)

                                    ' Above TransitionLevel, the target change is the full gap to
                                    ' modmordstdet2; between 3 and TransitionLevel, the target is
                                    ' a linear mix of the two arrays. With TransitionLevel 13,
                                    ' GDPPCP 8, modmordstdet 100 and modmordstdet2 60, both
                                    ' weights are 0.5, the mix is 80 and modinc is −20.
                                    If GDPPCP(n) > TransitionLevel Then modinc = modmordstdet2(sk, n, row) - modmordstdet(sk, n, row) Else modinc = modmordstdet(sk, n, row) * (TransitionLevel - GDPPCP(n)) / (TransitionLevel - 3) + modmordstdet2(sk, n, row) * (GDPPCP(n) - 3) / (TransitionLevel - 3) - modmordstdet(sk, n, row)

                                    ' Smooths the change using the previous TransitionInc.
                                    ' Continuing the example with a stored −5, modinc2 = −4 − 4 =
                                    ' −8.
                                    modinc2 = CSng(0.2 * modinc + 0.8 * TransitionInc(sk, n, row))

                                    ' Taking the larger of the two means falls are slowed by the
                                    ' smoothing while rises pass through in full. In the example
                                    ' the rate becomes 92, whereas a modinc of +10 with a stored 0
                                    ' gives modinc2 = 2, and the whole +10 applies.
                                    modmordstdet(sk, n, row) = modmordstdet(sk, n, row) + AMAX(modinc2, modinc)

                                    ' The applied change is stored for the next call's smoothing.
                                    TransitionInc(sk, n, row) = AMAX(modinc2, modinc)
                                End If

                            End If
                        End If

                        ' Final ceiling for every row except 21 and 22, applied after all factors
                        ' and the transition blend.
                        modmordstdet(sk, n, row) = Amin(modmordstdet(sk, n, row), kv)

                    End If
                Next row
            Next sk


        Next n

        ' Records are written only after IY = 1, and pyear = IY + FirstYear − 1 is passed to every
        ' insert.
        If IY > 1 Then
            Dim pyear = IY + FirstYear - 1
            If hlmlnsw > 0 Then
                If MultiThreading Then
                    ' The queued insert runs later on the buffer, so it gets the year taken now.
                    ' This method does not write malnRecords after posting.
                    ifs_buffer.Post(Sub() ifsPopWorkDB.BulkInsertHLProxDrivers(malnRecords, NR, pyear, "MALNCHP"))
                Else
                    ifsPopWorkDB.BulkInsertHLProxDrivers(malnRecords, NR, IY + FirstYear - 1, "MALNCHP")
                End If
            End If

            If hlobsw > 0 Then
                If MultiThreading Then
                    ' popgdr is cloned so the queued insert reads the values as they stand at
                    ' posting time. bmiRecords is local to this call and needs no copy.
                    Dim popgdrCopy = DirectCast(popgdr.Clone(), Double(,))
                    ' Two posts for the same BMI array: the first passes an extra argument 2, and
                    ' the second also passes the population copy to the T variant.
                    ifs_buffer.Post(Sub() ifsPopWorkDB.BulkInsertHLProxDrivers(bmiRecords, NR, pyear, "HLBMI", 2))
                    ifs_buffer.Post(Sub() ifsPopWorkDB.BulkInsertHLProxDriversT(bmiRecords, popgdrCopy, NR, pyear, "HLBMI"))
                Else
                    ' Without MultiThreading the same inserts run at once against the live arrays,
                    ' so no copies are made.
                    ifsPopWorkDB.BulkInsertHLProxDrivers(bmiRecords, NR, IY + FirstYear - 1, "HLBMI", 2)
                    ifsPopWorkDB.BulkInsertHLProxDriversT(bmiRecords, popgdr, NR, IY + FirstYear - 1, "HLBMI")

                End If
            End If
            ' Solid-fuel shares are written only in mode 1, the only mode that fills
            ' solfuelRecords.
            If hlsolfuelsw = 1 Then
                If MultiThreading Then
                    ifs_buffer.Post(Sub() ifsPopWorkDB.BulkInsertHLProxDrivers(solfuelRecords, NR, pyear, "ENSOLFUEL"))
                Else
                    ifsPopWorkDB.BulkInsertHLProxDrivers(solfuelRecords, NR, IY + FirstYear - 1, "ENSOLFUEL")
                End If
            End If
            If hlpm2pt5sw > 0 Then
                If MultiThreading Then
                    ' SENVPM2PT5DDF and SHLSTUNTCHLDDF are not local, so the queued inserts get
                    ' copies of them as they are now.
                    Dim pm25Copy = DirectCast(Environment.SENVPM2PT5DDF.Clone(), Single())
                    ifs_buffer.Post(Sub() ifsPopWorkDB.BulkInsertHLProxDrivers(pm25Copy, NR, pyear, "ENVPM2PT5"))
                Else
                    ifsPopWorkDB.BulkInsertHLProxDrivers(Environment.SENVPM2PT5DDF, NR, IY + FirstYear - 1, "ENVPM2PT5")
                End If
            End If
            ' SHLSTUNTCHLDDF was filled in the stunting branch above, for each region that ran
            ' that branch.
            If hlstuntchlsw > 0 Then
                If MultiThreading Then
                    Dim stuntchlCopy = DirectCast(SHLSTUNTCHLDDF.Clone(), Single())
                    ifs_buffer.Post(Sub() ifsPopWorkDB.BulkInsertHLProxDrivers(stuntchlCopy, NR, pyear, "HLSTUNTCHL"))
                Else
                    ifsPopWorkDB.BulkInsertHLProxDrivers(SHLSTUNTCHLDDF, NR, IY + FirstYear - 1, "HLSTUNTCHL")
                End If
            End If
        End If
    End Sub

End Module
