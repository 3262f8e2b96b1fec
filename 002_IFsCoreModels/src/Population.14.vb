' Splits a country's population held as five-year cohorts into estimates for single years of age.
' The one function looks up the country's inner dictionary of cohort values, keyed "Cohort1",
' "Cohort2" and so on. It finds the cohort that holds the requested age and blends it with
' neighbouring cohorts using fixed signed weights, chosen by where the age sits inside its
' five-year span. For ages 0 to 9 and 90 to 99 it uses four-cohort weight sets anchored on Cohort1
' to Cohort4 or Cohort17 to Cohort20 instead of a centred window. From age 100 it takes a plain
' fifth of the cohort.
Option Strict Off
Option Explicit On
Imports System.Collections.Generic

Partial Public Module Population

    ''' <summary>
    ''' Only reads cagedst. sCtry must be a key of cagedst, and every cohort key the chosen branch
    ''' builds must exist in the inner dictionary, or the Dictionary lookup throws
    ''' KeyNotFoundException. A cohort value of Nothing makes the nullable products empty.
    ''' </summary>
    Public Function Pop_AgeYearCountry(ByVal ageyear As Integer, ByVal sCtry As String, ByRef cagedst As Dictionary(Of String, Dictionary(Of String, Single?))) As Single
        ' A negative age, or one at or above Commons.NAges, matches no Case, so the function
        ' returns this 0.
        Pop_AgeYearCountry = 0

        'THIS FUNCTION RETURNS A POPULATION FOR THE GIVEN AGE IN A GIVEN YEAR

        Select Case ageyear
            ' Ages 0 to 4 share Cohort1 to Cohort4, with one weight set per age. Each set sums to
            ' 0.2, so a flat 1000 per cohort gives 200 per year. Across ages 0 to 4 the Cohort1
            ' weights add to 1 (0.3616+0.264+0.184+0.12+0.0704), while the Cohort2, Cohort3 and
            ' Cohort4 weights each add to 0, so the five single years sum back to Cohort1.
            Case 0
                Dim pop_1s, pop_2s, pop_3s, pop_4s As Single?
                Dim pop_1t, pop_2t, pop_3t, pop_4t As Double?

                'NON-GROUPED
                pop_1s = cagedst(sCtry)("Cohort1")
                pop_2s = cagedst(sCtry)("Cohort2")
                pop_3s = cagedst(sCtry)("Cohort3")
                pop_4s = cagedst(sCtry)("Cohort4")
                ' Multiplying a Single? by a Double literal yields Double?, so each term keeps
                ' double precision until the return value is converted to Single.
                pop_1t = 0.3616 * pop_1s
                pop_2t = 0.2768 * pop_2s
                pop_3t = 0.1488 * pop_3s
                pop_4t = 0.0336 * pop_4s


                ' The signs live in this expression, not in the coefficients, so flipping a weight
                ' means editing the operator here; age 0 is 0.3616*C1 - 0.2768*C2 + 0.1488*C3 -
                ' 0.0336*C4.
                Pop_AgeYearCountry = pop_1t - pop_2t + pop_3t - pop_4t
            Case 1
                Dim pop_1s, pop_2s, pop_3s, pop_4s As Single?
                Dim pop_1t, pop_2t, pop_3t, pop_4t As Double?

                'NON-GROUPED
                pop_1s = cagedst(sCtry)("Cohort1")
                pop_2s = cagedst(sCtry)("Cohort2")
                pop_3s = cagedst(sCtry)("Cohort3")
                pop_4s = cagedst(sCtry)("Cohort4")
                pop_1t = 0.264 * pop_1s
                pop_2t = 0.096 * pop_2s
                pop_3t = 0.04 * pop_3s
                pop_4t = 0.008 * pop_4s


                Pop_AgeYearCountry = pop_1t - pop_2t + pop_3t - pop_4t
            Case 2
                Dim pop_1s, pop_2s, pop_3s, pop_4s As Single?
                Dim pop_1t, pop_2t, pop_3t, pop_4t As Double?

                'NON-GROUPED
                pop_1s = cagedst(sCtry)("Cohort1")
                pop_2s = cagedst(sCtry)("Cohort2")
                pop_3s = cagedst(sCtry)("Cohort3")
                pop_4s = cagedst(sCtry)("Cohort4")
                pop_1t = 0.184 * pop_1s
                pop_2t = 0.04 * pop_2s
                pop_3t = 0.032 * pop_3s
                pop_4t = 0.008 * pop_4s


                ' The sign pattern changes from age 2 on (the Cohort2 term is added), so each
                ' case's operators must be read together with its weights.
                Pop_AgeYearCountry = pop_1t + pop_2t - pop_3t + pop_4t
            Case 3
                Dim pop_1s, pop_2s, pop_3s, pop_4s As Single?
                Dim pop_1t, pop_2t, pop_3t, pop_4t As Double?

                'NON-GROUPED
                pop_1s = cagedst(sCtry)("Cohort1")
                pop_2s = cagedst(sCtry)("Cohort2")
                pop_3s = cagedst(sCtry)("Cohort3")
                pop_4s = cagedst(sCtry)("Cohort4")
                pop_1t = 0.12 * pop_1s
                pop_2t = 0.136 * pop_2s
                pop_3t = 0.072 * pop_3s
                pop_4t = 0.016 * pop_4s


                Pop_AgeYearCountry = pop_1t + pop_2t - pop_3t + pop_4t
            Case 4
                Dim pop_1s, pop_2s, pop_3s, pop_4s As Single?
                Dim pop_1t, pop_2t, pop_3t, pop_4t As Double?

                'NON-GROUPED
                pop_1s = cagedst(sCtry)("Cohort1")
                pop_2s = cagedst(sCtry)("Cohort2")
                pop_3s = cagedst(sCtry)("Cohort3")
                pop_4s = cagedst(sCtry)("Cohort4")
                pop_1t = 0.0704 * pop_1s
                pop_2t = 0.1968 * pop_2s
                pop_3t = 0.0848 * pop_3s
                pop_4t = 0.0176 * pop_4s


                Pop_AgeYearCountry = pop_1t + pop_2t - pop_3t + pop_4t
            ' Ages 5 to 9 still read Cohort1 to Cohort4, but the variables are renamed pop_0 to
            ' pop_3, so pop_1s here is Cohort2, the cohort that holds these ages under the
            ' Int(age/5)+1 numbering.
            Case 5 To 9
                'NON-GROUPED
                Dim pop_0s, pop_1s, pop_2s, pop_3s As Single?
                Dim pop_0t, pop_1t, pop_2t, pop_3t As Double?

                pop_0s = cagedst(sCtry)("Cohort1")
                pop_1s = cagedst(sCtry)("Cohort2")
                pop_2s = cagedst(sCtry)("Cohort3")
                pop_3s = cagedst(sCtry)("Cohort4")
                Select Case ageyear
                    Case 5
                        pop_0t = 0.0336 * pop_0s
                        pop_1t = 0.2272 * pop_1s
                        pop_2t = 0.0752 * pop_2s
                        pop_3t = 0.0144 * pop_3s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_0t + pop_1t - pop_2t + pop_3t
                    Case 6
                        pop_0t = 0.008 * pop_0s
                        pop_1t = 0.232 * pop_1s
                        pop_2t = 0.048 * pop_2s
                        pop_3t = 0.008 * pop_3s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_0t + pop_1t - pop_2t + pop_3t
                    ' Age 7 leaves out the Cohort4 term, which gives it zero weight;
                    ' -0.008+0.216-0.008 still sums to 0.2.
                    Case 7
                        pop_0t = -0.008 * pop_0s
                        pop_1t = 0.216 * pop_1s
                        pop_2t = 0.008 * pop_2s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_0t + pop_1t - pop_2t
                    Case 8
                        pop_0t = -0.016 * pop_0s
                        pop_1t = 0.184 * pop_1s
                        pop_2t = 0.04 * pop_2s
                        pop_3t = 0.008 * pop_3s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_0t + pop_1t + pop_2t - pop_3t
                    Case 9
                        pop_0t = -0.0176 * pop_0s
                        pop_1t = 0.1408 * pop_1s
                        pop_2t = 0.0912 * pop_2s
                        pop_3t = 0.0144 * pop_3s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_0t + pop_1t + pop_2t - pop_3t
                End Select
            ' Interior ages use a centred window of five cohorts, two below to two above the one
            ' holding the age. Age 10 reads Cohort1 to Cohort5 and age 89 reads Cohort16 to
            ' Cohort20, so this range keeps the window within those keys.
            Case 10 To 89
                Dim lCagecode As Integer
                Dim pop_0s, pop_1s, pop_2s, pop_3s, pop_4s As Single?
                Dim pop_0t, pop_1t, pop_2t, pop_3t, pop_4t As Double?
                ' Int floors the Double quotient, so ages 10 to 14 map to 3 and ages 15 to 19 map
                ' to 4; age 12 gives Int(2.4)+1 = 3.
                lCagecode = Int(ageyear / 5) + 1
                pop_0s = cagedst(sCtry)("Cohort" & CStr(lCagecode - 2))
                pop_1s = cagedst(sCtry)("Cohort" & CStr(lCagecode - 1))
                pop_2s = cagedst(sCtry)("Cohort" & CStr(lCagecode))
                pop_3s = cagedst(sCtry)("Cohort" & CStr(lCagecode + 1))
                pop_4s = cagedst(sCtry)("Cohort" & CStr(lCagecode + 2))

                ' The weights depend only on the position within the five-year span. Age 12 (Mod 5
                ' = 2) puts 0.0064, -0.0336, 0.2544, -0.0336 and 0.0064 on Cohort1 to Cohort5,
                ' which sum to 0.2. Cases 3 and 4 are cases 1 and 0 with the window reversed.
                Select Case ageyear Mod 5
                    Case 0
                        pop_0t = -0.0128 * pop_0s
                        pop_1t = 0.0848 * pop_1s
                        pop_2t = 0.1504 * pop_2s
                        pop_3t = 0.024 * pop_3s
                        pop_4t = 0.0016 * pop_4s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_0t + pop_1t + pop_2t - pop_3t + pop_4t
                    Case 1
                        pop_0t = -0.0016 * pop_0s
                        pop_1t = 0.0144 * pop_1s
                        pop_2t = 0.2224 * pop_2s
                        pop_3t = 0.0416 * pop_3s
                        pop_4t = 0.0064 * pop_4s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_0t + pop_1t + pop_2t - pop_3t + pop_4t
                    Case 2
                        pop_0t = 0.0064 * pop_0s
                        pop_1t = 0.0336 * pop_1s
                        pop_2t = 0.2544 * pop_2s
                        pop_3t = 0.0336 * pop_3s
                        pop_4t = 0.0064 * pop_4s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_0t - pop_1t + pop_2t - pop_3t + pop_4t
                    Case 3
                        pop_0t = 0.0064 * pop_0s
                        pop_1t = 0.0416 * pop_1s
                        pop_2t = 0.2224 * pop_2s
                        pop_3t = 0.0144 * pop_3s
                        pop_4t = 0.0016 * pop_4s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_0t - pop_1t + pop_2t + pop_3t - pop_4t
                    Case 4
                        pop_0t = 0.0016 * pop_0s
                        pop_1t = 0.024 * pop_1s
                        pop_2t = 0.1504 * pop_2s
                        pop_3t = 0.0848 * pop_3s
                        pop_4t = 0.0128 * pop_4s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_0t - pop_1t + pop_2t + pop_3t - pop_4t
                End Select
            ' Ages 90 to 94 all map to lCagecode 19 and read Cohort17 to Cohort20, one cohort
            ' fewer above than the centred window. Their weight sets are the ages 9 to 5 sets with
            ' the cohort order reversed.
            Case 90 To 94
                Dim lCagecode As Integer
                Dim pop_0s, pop_1s, pop_2s, pop_3s As Single?
                Dim pop_0t, pop_1t, pop_2t, pop_3t As Double?
                lCagecode = Int(ageyear / 5) + 1
                pop_0s = cagedst(sCtry)("Cohort" & CStr(lCagecode - 2))
                pop_1s = cagedst(sCtry)("Cohort" & CStr(lCagecode - 1))
                pop_2s = cagedst(sCtry)("Cohort" & CStr(lCagecode))
                pop_3s = cagedst(sCtry)("Cohort" & CStr(lCagecode + 1))
                Select Case ageyear
                    Case 90
                        pop_0t = -0.0144 * pop_0s
                        pop_1t = 0.0912 * pop_1s
                        pop_2t = 0.1408 * pop_2s
                        pop_3t = 0.0176 * pop_3s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_0t + pop_1t + pop_2t - pop_3t
                    Case 91
                        pop_0t = -0.008 * pop_0s
                        pop_1t = 0.04 * pop_1s
                        pop_2t = 0.184 * pop_2s
                        pop_3t = 0.016 * pop_3s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_0t + pop_1t + pop_2t - pop_3t
                    ' Age 92 leaves out the Cohort17 term, which gives it zero weight, mirroring
                    ' age 7.
                    Case 92
                        pop_1t = -0.008 * pop_1s
                        pop_2t = 0.216 * pop_2s
                        pop_3t = 0.008 * pop_3s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_1t + pop_2t - pop_3t
                    Case 93
                        pop_0t = 0.008 * pop_0s
                        pop_1t = 0.048 * pop_1s
                        pop_2t = 0.232 * pop_2s
                        pop_3t = 0.008 * pop_3s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_0t - pop_1t + pop_2t + pop_3t
                    Case 94
                        pop_0t = 0.0144 * pop_0s
                        pop_1t = 0.0752 * pop_1s
                        pop_2t = 0.2272 * pop_2s
                        pop_3t = 0.0336 * pop_3s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_0t - pop_1t + pop_2t + pop_3t
                End Select
            ' Ages 95 to 99 map to lCagecode 20, so the window is Cohort17 to Cohort20, with the
            ' ages held in Cohort20; pop_m1 is the cohort three below.
            Case 95 To 99
                Dim lCagecode As Integer
                Dim pop_m1s, pop_0s, pop_1s, pop_2s As Single?
                Dim pop_m1t, pop_0t, pop_1t, pop_2t As Double?
                lCagecode = Int(ageyear / 5) + 1
                pop_m1s = cagedst(sCtry)("Cohort" & CStr(lCagecode - 3))
                pop_0s = cagedst(sCtry)("Cohort" & CStr(lCagecode - 2))
                pop_1s = cagedst(sCtry)("Cohort" & CStr(lCagecode - 1))
                pop_2s = cagedst(sCtry)("Cohort" & CStr(lCagecode))
                ' These sets are the ages 0 to 4 sets reversed, with age 99 matching age 0. The
                ' Cohort20 weights add to 1 (0.0704+0.12+0.184+0.264+0.3616) and the other cohorts
                ' add to 0, so ages 95 to 99 sum back to Cohort20.
                Select Case ageyear
                    Case 95
                        pop_m1t = 0.0176 * pop_m1s
                        pop_0t = 0.0848 * pop_0s
                        pop_1t = 0.1968 * pop_1s
                        pop_2t = 0.0704 * pop_2s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_m1t - pop_0t + pop_1t + pop_2t
                    Case 96
                        pop_m1t = 0.016 * pop_m1s
                        pop_0t = 0.072 * pop_0s
                        pop_1t = 0.136 * pop_1s
                        pop_2t = 0.12 * pop_2s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_m1t - pop_0t + pop_1t + pop_2t
                    Case 97
                        pop_m1t = 0.008 * pop_m1s
                        pop_0t = 0.032 * pop_0s
                        pop_1t = 0.04 * pop_1s
                        pop_2t = 0.184 * pop_2s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_m1t - pop_0t + pop_1t + pop_2t
                    Case 98
                        pop_m1t = -0.008 * pop_m1s
                        pop_0t = 0.04 * pop_0s
                        pop_1t = 0.096 * pop_1s
                        pop_2t = 0.264 * pop_2s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_m1t + pop_0t - pop_1t + pop_2t
                    Case 99
                        pop_m1t = -0.0336 * pop_m1s
                        pop_0t = 0.1488 * pop_0s
                        pop_1t = 0.2768 * pop_1s
                        pop_2t = 0.3616 * pop_2s

                        'NON-GROUPED
                        Pop_AgeYearCountry = pop_m1t + pop_0t - pop_1t + pop_2t
                End Select
            ' Ages from 100 up to Commons.NAges - 1 take no blending. Ages 100 to 104 read
            ' Cohort21, 105 to 109 read Cohort22, and so on, and each of those keys must exist for
            ' the country. If Commons.NAges is 100 or less, this range matches nothing.
            Case 100 To Commons.NAges - 1
                Dim lCagecode As Integer
                lCagecode = Int(ageyear / 5) + 1
                Dim PopTemp As Single?
                PopTemp = cagedst.Item(sCtry).Item("Cohort" & CStr(lCagecode))
                ' Each single year gets an equal fifth of its cohort, so a PopTemp of 1000 gives
                ' 200 for each of its five ages.
                Pop_AgeYearCountry = (PopTemp) * 0.2
        End Select
    End Function

End Module
