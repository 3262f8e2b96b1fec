' Fills per-country poverty-rate slots, keyed by age-group index, from one row of an age-band
' table. Depending on the method and its flags, it either copies band rates straight through or
' combines several narrow bands into wider model age groups. For a wide group each band adds
' population times rate over 100, a headcount in poverty, into PovRateArr(key)(j), taking
' population from the shared cagedstM and cagedstF cohort tables. When the group's closing band is
' reached the headcount is divided by the group's PopPovArr value and scaled by 100, so a slot
' holds a count mid-loop and a percentage afterwards. Callers must fill PopPovArr, the cohort
' tables and the group slots of PovRateArr(key) first, because most paths read a slot before
' writing it. The two EU readers match an eleven-band layout against group names from AGName; the
' other reader uses seventeen bands plus all ages, matched by the agStart and agEnd index ranges.
Imports System.Collections.Concurrent
Imports System.Runtime.InteropServices
Imports System.Runtime.Intrinsics.Arm
Imports IFs.Core.Commons
Imports IFs.Data
Imports NLog
Imports Parameters = IFs.Core.Parameters
Imports IFs.Core.Interfaces
Imports Core = IFs.Core

Partial Public Module Economy

    Partial Public Class EconomicAggregator
        Inherits Commons.GdpWeightedAverageAggregator

        ''' <summary>
        ''' Reads the eleven-band EU row for one country and sums male and female population for
        ''' each band, so the result is not split by sex. A band reaches a group in one of three
        ''' ways: an exact name match copies the rate, a band whose start matches the group's start
        ''' adds the first headcount, and a band whose end matches the group's end adds the last
        ''' headcount and converts the total to a percentage.
        ''' </summary>
        Private Sub ReadPovRateAGEU(key As String, DatTbl2 As IEnumerable(Of PovAgeSexCtry60EU), sTblName As String, PovRateArr As Dictionary(Of String, Dictionary(Of Integer, Single?)), PopPovArr As Dictionary(Of String, Dictionary(Of Integer, Single?)), agStart() As Integer, agEnd() As Integer, PovRateAgeMult() As Single?, NatPovPcnt As Single?, Optional AGAgg As Boolean = True)
            Dim i As Integer
            ' Single throws if the country has no row or more than one, so the table must carry
            ' exactly one row per key.
            Dim rowkey As PovAgeSexCtry60EU = DatTbl2.Where(Function(x) x.Country = key).Single

            Dim IsEU As Boolean = False

            IsEU = True

            Dim arry As Integer = 11
            ' Bands 1 to 10 are the dashed bands from 0-4 to 55-59 and band 11 is 60 and over;
            ' SCohort and Ecohort hold each band's bounds as text for matching against group
            ' names.
            For i = 1 To arry
                Dim Povrte As Single?

                Dim Cohort As String
                Dim SCohort As String
                Dim Ecohort As String
                Select Case i
                    Case 1
                        Povrte = rowkey.a0_4
                        Cohort = "0-4"
                        SCohort = "0"
                        Ecohort = "4"
                    Case 2
                        Povrte = rowkey.a5_9
                        Cohort = "5-9"
                        SCohort = "5"
                        Ecohort = "9"
                    Case 3
                        Povrte = rowkey.a10_14
                        Cohort = "10-14"
                        SCohort = "10"
                        Ecohort = "14"
                    Case 4
                        Povrte = rowkey.a15_24
                        Cohort = "15-24"
                        SCohort = "15"
                        Ecohort = "24"
                    Case 5
                        Povrte = rowkey.a25_34
                        Cohort = "25-34"
                        SCohort = "25"
                        Ecohort = "34"
                    Case 6
                        Povrte = rowkey.a35_39
                        Cohort = "35-39"
                        SCohort = "35"
                        Ecohort = "39"
                    Case 7
                        Povrte = rowkey.a40_44
                        Cohort = "40-44"
                        SCohort = "40"
                        Ecohort = "44"
                    Case 8
                        Povrte = rowkey.a45_49
                        Cohort = "45-49"
                        SCohort = "45"
                        Ecohort = "49"
                    Case 9
                        Povrte = rowkey.a50_54
                        Cohort = "50-54"
                        SCohort = "50"
                        Ecohort = "54"
                    Case 10
                        Povrte = rowkey.a55_59
                        Cohort = "55-59"
                        SCohort = "55"
                        Ecohort = "59"
                    Case 11
                        Povrte = rowkey.a60andOver
                        Cohort = "60 and over"
                        SCohort = ""
                        Ecohort = ""
                End Select

                ' A missing rate skips only this band. The later bands, including 60 and
                ' over, are still read.
                If Not Povrte.HasValue Then
                    Continue For
                End If

                ' Groups are tried in order from 1 to 10 and the first one that matches takes the
                ' band; a band that matches no group is dropped.
                For j = 1 To 10
                    Dim agnm = AGName(j)
                    ' An exact name match, compared trimmed and case-insensitively, overwrites the
                    ' slot with the rate itself and discards any headcount already there. 60 and
                    ' over can only be placed this way, because it has no dash.
                    If Cohort.Trim.ToUpper = agnm.Trim.ToUpper Then
                        PovRateArr(key)(j) = Povrte
                        Exit For
                    End If
                    ' Both names need a dash after their first character. The group name is then
                    ' split into start and end text, and these are compared as strings with the
                    ' band's bounds, so a group written 05-09 would not match the band 5-9.
                    If Cohort.IndexOf("-") > 0 Then
                        If agnm.IndexOf("-") > 0 Then
                            Dim cagstrt As String = agnm.Substring(0, agnm.IndexOf("-"))
                            Dim cagend As String = agnm.Substring(agnm.IndexOf("-") + 1)
                            ' The band's lower bound must equal the group's, be a multiple of 5
                            ' and not be 0, so 0-4 never opens a group here. The cohort number is
                            ' the lower bound divided by 5; for 15-24 that is 3, which is read as
                            ' Cohort3.
                            If SCohort = cagstrt And CInt(SCohort) Mod 5 = 0 And Not (CInt(SCohort) = 0) Then

                                Dim ThisCohort As Single = CInt(SCohort) / 5
                                Dim Incr As Single? = Povrte
                                ' Both cohort tables are indexed by key and by the text Cohort
                                ' plus the number, so they must hold that entry or the lookup
                                ' throws.
                                Dim popM = cagedstM(key)("Cohort" + ThisCohort.ToString)
                                Dim popF = cagedstF(key)("Cohort" + ThisCohort.ToString)

                                Dim PopAg As Single?
                                ' If either sex's value is Nothing the sum is Nothing, and the
                                ' nullable arithmetic below then turns the slot itself into
                                ' Nothing.
                                If popM.HasValue And popF.HasValue Then
                                    PopAg = popM + popF
                                Else
                                    PopAg = Nothing
                                End If
                                ' The end branch below does not reset the slot, so a group reached
                                ' only through its closing band, with a slot still at Nothing,
                                ' stays Nothing.
                                If Not PovRateArr(key)(j).HasValue Then
                                    PovRateArr(key)(j) = 0
                                End If
                                ' Example: 40 males and 60 females at a 20% rate add 100 * 20 /
                                ' 100 = 20 people in poverty.
                                PovRateArr(key)(j) = PovRateArr(key)(j) + PopAg * Incr / 100

                                Exit For
                            ElseIf Ecohort = cagend And (CInt(Ecohort) + 1) Mod 5 = 0 And Not CInt(Ecohort) = 0 Then
                                Dim ThisCohort As Single = (CInt(Ecohort) + 1) / 5

                                Dim Incr As Single? = Povrte
                                Dim popM = cagedstM(key)("Cohort" + ThisCohort.ToString)
                                Dim popF = cagedstF(key)("Cohort" + ThisCohort.ToString)
                                Dim PopAg As Single?
                                If popM.HasValue And popF.HasValue Then
                                    PopAg = popM + popF
                                Else
                                    PopAg = Nothing
                                End If
                                PovRateArr(key)(j) = PovRateArr(key)(j) + PopAg * Incr / 100

                                ' Closes the group. Example: a group 15-34 fed by 15-24 (20
                                ' people) and 25-34 (50 people at 10%, adding 5) totals 25, and
                                ' with a PopPovArr value of 200 that gives 100 * 25 / 200 = 12.5.
                                ' The divisor is what AMAX returns for 1e-6 and the group's
                                ' population.
                                PovRateArr(key)(j) = CSng((100 * PovRateArr(key)(j)) / AMAX(1 * 10 ^ -6, PopPovArr(key)(j)))

                                Exit For
                            End If
                        End If
                    End If

                Next
            Next

        End Sub

        ''' <summary>
        ''' Reads the per-sex row; gndr 1 selects the male cohort table and any other value the
        ''' female one. AGAgg chooses between population-weighted aggregation into groups 1 to 10
        ''' and a raw copy of every band.
        ''' </summary>
        Private Sub ReadPovRateAgeSex(key As String, DatTbl2 As IEnumerable(Of PovAgeSexCtry), sTblName As String, PovRateArr As Dictionary(Of String, Dictionary(Of Integer, Single?)), PopPovArr As Dictionary(Of String, Dictionary(Of Integer, Single?)), agStart() As Integer, agEnd() As Integer, PovRateAgeMult() As Single?, NatPovPcnt As Single?, gndr As Integer, Optional AGAgg As Boolean = True)
            Dim i As Integer
            Dim rowkey As PovAgeSexCtry = DatTbl2.Where(Function(x) x.Country = key).Single
            Dim IsEU As Boolean = False
            ' sTblName must have at least two characters or Substring throws; IsEU is set from its
            ' last two characters.
            If sTblName.Substring(sTblName.Length - 2) = "EU" Then
                IsEU = True
            End If
            ' Bands 1 to 17 step by five years up to 80 and over, and band i lines up with
            ' population cohort i - 1; band 18 is the all-ages rate.
            Dim arry As Integer = 18
            If AGAgg = True Then
                For i = 1 To arry
                    Dim Povrte As Single?
                    Select Case i
                        Case 1
                            Povrte = rowkey.a0_4
                        Case 2
                            Povrte = rowkey.a5_9
                        Case 3
                            Povrte = rowkey.a10_14
                        Case 4
                            Povrte = rowkey.a15_19
                        Case 5
                            Povrte = rowkey.a20_24
                        Case 6
                            Povrte = rowkey.a25_29
                        Case 7
                            Povrte = rowkey.a30_34
                        Case 8
                            Povrte = rowkey.a35_39
                        Case 9
                            Povrte = rowkey.a40_44
                        Case 10
                            Povrte = rowkey.a45_49
                        Case 11
                            Povrte = rowkey.a50_54
                        Case 12
                            Povrte = rowkey.a55_59
                        Case 13
                            Povrte = rowkey.a60_64
                        Case 14
                            Povrte = rowkey.a65_69
                        Case 15
                            Povrte = rowkey.a70_74
                        Case 16
                            Povrte = rowkey.a75_79
                        Case 17
                            Povrte = rowkey.a80andOver
                        Case 18
                            Povrte = rowkey.AllAges
                    End Select
                    For j = 1 To 10
                        ' A band belongs to group j when its cohort index i - 1 lies within
                        ' agStart(j) to agEnd(j). For example, agStart 3 and agEnd 4 send bands 4
                        ' and 5 (15-19 and 20-24) to that group.
                        If i - 1 >= agStart(j) And i - 1 <= agEnd(j) Then
                            If Povrte.HasValue Then
                                If Not PovRateArr(key)(j).HasValue Then
                                    PovRateArr(key)(j) = 0
                                End If

                                Dim PopAg As Single?

                                ' Population comes from one sex only, so each group is weighted by
                                ' that sex's cohort sizes.
                                If gndr = 1 Then
                                    PopAg = cagedstM(key)("Cohort" + (i - 1).ToString)
                                Else
                                    PopAg = cagedstF(key)("Cohort" + (i - 1).ToString)
                                End If
                                ' For 80 and over (i = 17), cohort 16 is pooled with every cohort
                                ' from 17 up to NCohorts before weighting; if any of them is
                                ' Nothing, the pooled sum is Nothing.
                                If i = arry - 1 Then
                                    For pp = i To NCohorts
                                        Dim popN As Single?
                                        If gndr = 1 Then
                                            popN = cagedstM(key)("Cohort" + pp.ToString)
                                        Else
                                            popN = cagedstF(key)("Cohort" + pp.ToString)
                                        End If
                                        PopAg = PopAg + popN
                                    Next

                                End If
                                PovRateArr(key)(j) = PovRateArr(key)(j) + ((PopAg * Povrte) / 100)
                                ' The headcount becomes a percentage only on the group's last
                                ' band, or on i = 17 (80 and over) whatever the group. Example:
                                ' cohorts 3 and 4 with 100 and 200 people at 10% and 20% give
                                ' 10 + 40 = 50, and with PopPovArr at 300 that is 100 * 50 /
                                ' 300 = 16.67. If that band's rate is missing, this step is
                                ' skipped and the slot keeps a raw headcount.
                                If i - 1 = agEnd(j) Or i = arry - 1 Then
                                    PovRateArr(key)(j) = CSng((100 * PovRateArr(key)(j)) / AMAX(1 * 10 ^ -6, PopPovArr(key)(j)))
                                End If
                            End If

                            ' The loop stops at the first group whose range holds the band, even
                            ' when the band's rate is missing, so with overlapping ranges only the
                            ' lowest j gets the band. The all-ages band is aggregated only if some
                            ' agEnd reaches 17.
                            Exit For
                        End If
                    Next
                Next
                ' In this branch slot 11 (arry - 7) is given the unweighted all-ages rate after
                ' groups 1 to 10 are filled.
                PovRateArr(key)(arry - 7) = rowkey.AllAges
            Else

                ' Without aggregation the 18 rates are copied unweighted into slots 1 to 18, with
                ' i2 moving in step with i, so slot 18 holds all ages and agStart, agEnd and the
                ' populations are not consulted.
                Dim i2 As Integer = 0
                For i = 1 To arry
                    i2 = i2 + 1
                    Dim Povrte As Single?
                    Select Case i
                        Case 1
                            Povrte = rowkey.a0_4
                        Case 2
                            Povrte = rowkey.a5_9
                        Case 3
                            Povrte = rowkey.a10_14
                        Case 4
                            Povrte = rowkey.a15_19
                        Case 5
                            Povrte = rowkey.a20_24
                        Case 6
                            Povrte = rowkey.a25_29
                        Case 7
                            Povrte = rowkey.a30_34
                        Case 8
                            Povrte = rowkey.a35_39
                        Case 9
                            Povrte = rowkey.a40_44
                        Case 10
                            Povrte = rowkey.a45_49
                        Case 11
                            Povrte = rowkey.a50_54
                        Case 12
                            Povrte = rowkey.a55_59
                        Case 13
                            Povrte = rowkey.a60_64
                        Case 14
                            Povrte = rowkey.a65_69
                        Case 15
                            Povrte = rowkey.a70_74
                        Case 16
                            Povrte = rowkey.a75_79
                        Case 17
                            Povrte = rowkey.a80andOver
                        Case 18
                            Povrte = rowkey.AllAges
                    End Select
                    ' A missing rate is copied as Nothing and overwrites whatever the slot held.
                    PovRateArr(key)(i2) = Povrte
                Next
            End If

        End Sub

        ''' <summary>
        ''' Applies the same eleven-band EU mapping as ReadPovRateAGEU. Population still sums the
        ''' male and female cohort tables, so gndr does not change the result here.
        ''' </summary>
        Private Sub ReadPovRateAgeSexEU(key As String, DatTbl2 As IEnumerable(Of PovAgeSexCtry60EU), sTblName As String, PovRateArr As Dictionary(Of String, Dictionary(Of Integer, Single?)), PopPovArr As Dictionary(Of String, Dictionary(Of Integer, Single?)), agStart() As Integer, agEnd() As Integer, PovRateAgeMult() As Single?, NatPovPcnt As Single?, gndr As Integer, Optional AGAgg As Boolean = True)
            Dim i As Integer
            Dim rowkey As PovAgeSexCtry60EU = DatTbl2.Where(Function(x) x.Country = key).Single

            Dim IsEU As Boolean = False

            IsEU = True

            Dim arry As Integer = 11
            For i = 1 To arry
                Dim Povrte As Single?

                Dim Cohort As String
                Dim SCohort As String
                Dim Ecohort As String
                Select Case i
                    Case 1
                        Povrte = rowkey.a0_4
                        Cohort = "0-4"
                        SCohort = "0"
                        Ecohort = "4"
                    Case 2
                        Povrte = rowkey.a5_9
                        Cohort = "5-9"
                        SCohort = "5"
                        Ecohort = "9"
                    Case 3
                        Povrte = rowkey.a10_14
                        Cohort = "10-14"
                        SCohort = "10"
                        Ecohort = "14"
                    Case 4
                        Povrte = rowkey.a15_24
                        Cohort = "15-24"
                        SCohort = "15"
                        Ecohort = "24"
                    Case 5
                        Povrte = rowkey.a25_34
                        Cohort = "25-34"
                        SCohort = "25"
                        Ecohort = "34"
                    Case 6
                        Povrte = rowkey.a35_39
                        Cohort = "35-39"
                        SCohort = "35"
                        Ecohort = "39"
                    Case 7
                        Povrte = rowkey.a40_44
                        Cohort = "40-44"
                        SCohort = "40"
                        Ecohort = "44"
                    Case 8
                        Povrte = rowkey.a45_49
                        Cohort = "45-49"
                        SCohort = "45"
                        Ecohort = "49"
                    Case 9
                        Povrte = rowkey.a50_54
                        Cohort = "50-54"
                        SCohort = "50"
                        Ecohort = "54"
                    Case 10
                        Povrte = rowkey.a55_59
                        Cohort = "55-59"
                        SCohort = "55"
                        Ecohort = "59"
                    Case 11
                        Povrte = rowkey.a60andOver
                        Cohort = "60 and over"
                        SCohort = ""
                        Ecohort = ""
                End Select

                ' A missing rate skips only this band. The later bands are still read.
                If Not Povrte.HasValue Then
                    Continue For
                End If

                For j = 1 To 10
                    Dim agnm = AGName(j)
                    If Cohort.Trim.ToUpper = agnm.Trim.ToUpper Then
                        PovRateArr(key)(j) = Povrte
                        Exit For
                    End If
                    If Cohort.IndexOf("-") > 0 Then
                        If agnm.IndexOf("-") > 0 Then
                            Dim cagstrt As String = agnm.Substring(0, agnm.IndexOf("-"))
                            Dim cagend As String = agnm.Substring(agnm.IndexOf("-") + 1)
                            ' Example: the band 50-54 against a group 50-59 reads Cohort10 (50 /
                            ' 5), and the closing band 55-59 reads Cohort12 ((59 + 1) / 5).
                            If SCohort = cagstrt And CInt(SCohort) Mod 5 = 0 And Not (CInt(SCohort) = 0) Then

                                Dim ThisCohort As Single = CInt(SCohort) / 5
                                Dim Incr As Single? = Povrte
                                Dim popM = cagedstM(key)("Cohort" + ThisCohort.ToString)
                                Dim popF = cagedstF(key)("Cohort" + ThisCohort.ToString)

                                Dim PopAg As Single?
                                If popM.HasValue And popF.HasValue Then
                                    PopAg = popM + popF
                                Else
                                    PopAg = Nothing
                                End If
                                If Not PovRateArr(key)(j).HasValue Then
                                    PovRateArr(key)(j) = 0
                                End If
                                PovRateArr(key)(j) = PovRateArr(key)(j) + PopAg * Incr / 100

                                Exit For
                            ElseIf Ecohort = cagend And (CInt(Ecohort) + 1) Mod 5 = 0 And Not CInt(Ecohort) = 0 Then
                                Dim ThisCohort As Single = (CInt(Ecohort) + 1) / 5

                                Dim Incr As Single? = Povrte
                                Dim popM = cagedstM(key)("Cohort" + ThisCohort.ToString)
                                Dim popF = cagedstF(key)("Cohort" + ThisCohort.ToString)
                                Dim PopAg As Single?
                                If popM.HasValue And popF.HasValue Then
                                    PopAg = popM + popF
                                Else
                                    PopAg = Nothing
                                End If
                                PovRateArr(key)(j) = PovRateArr(key)(j) + PopAg * Incr / 100

                                ' The slot becomes a percentage only when the group's closing band
                                ' has a rate; if that band's rate is missing, the slot keeps the
                                ' raw headcount.
                                PovRateArr(key)(j) = CSng((100 * PovRateArr(key)(j)) / AMAX(1 * 10 ^ -6, PopPovArr(key)(j)))

                                Exit For
                            End If
                        End If
                    End If

                Next
            Next

        End Sub
    End Class

End Module
