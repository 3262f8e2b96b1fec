' Reads historical poverty rates by age and sex from database tables and turns them into
' per-region arrays of age slots 1 to 10 plus a total in slot 11. ReadPovertyAgeSex opens the
' requested tables through TblOpen and TblOpenEU, derives a poverty line for each region from the
' chosen income threshold, and fills each region from the listed tables in order of priority. It
' then fills slot 11 as a population-weighted average of slots 1 to 10 wherever that slot is still
' empty. ReadPovRateAG maps one country's five-year age-group rates onto the caller's age slots,
' or copies them one-to-one with a fallback built from a national rate.
Option Strict On
Option Explicit On
Imports System.Linq
Imports System.Math
Imports IFs.Commons
Imports IFs.Data
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports NLog


Partial Public Module Economy

    Partial Public Class EconomicAggregator
        Inherits Commons.GdpWeightedAverageAggregator

#Region "Income & Poverty"


        ''' <summary>
        ''' PovRateArr and PopArr must hold an entry for every region key, each with integer keys 1
        ''' to 11, or the indexing below throws. An empty table name skips that table, and gndr,
        ''' agStart, agEnd and PovRateAgeMult are handed unchanged to the readers.
        ''' </summary>
        Private Sub ReadPovertyAgeSex(dbPov As IFsContext,
                                      PovTbl1 As String, PovTbl2 As String,
                                      PovTbl3 As String,
                                      PovRateArr As Dictionary(Of String, Dictionary(Of Integer, Single?)),
                                      PopArr As Dictionary(Of String, Dictionary(Of Integer, Single?)),
                                      agStart As Integer(), agEnd As Integer(),
                                      PovRateAgeMult As Single?(),
                                      Threshold As String, gndr As Integer,
                                      cntx As IRebuildFacade)

            ' Each table is opened once, before the region loop, and its record variable stays
            ' Nothing when the name is empty or matches no case.
            Dim RecsTbl1 As IEnumerable(Of PovAgeSexCtry)
            If PovTbl1 <> "" Then
                Call TblOpen(dbPov, RecsTbl1, PovTbl1)
            End If
            Dim RecsTbl2 As IEnumerable(Of PovAgeSexCtry)
            If PovTbl2 <> "" Then
                Call TblOpen(dbPov, RecsTbl2, PovTbl2)
            End If

            Dim RecsTbl3 As IEnumerable(Of PovAgeSexCtry60EU)
            If PovTbl3 <> "" Then
                Call TblOpenEU(dbPov, RecsTbl3, PovTbl3)
            End If

            Dim PovLine As Single?
            Dim PovThresh As Single?
            Dim aTS As Integer

            For Each kvp As String In cntx.Regionalization.Keys
                ' Threshold must be one of the five codes below. PovLine is the
                ' income-below-threshold figure as a percentage of population, with population
                ' floored at 0.000001 to avoid dividing by zero; for example, 20 over a population
                ' of 80 gives 25.
                If Threshold = "32" Then
                    PovLine = CSng(100 * CINCOMELT32(kvp) / (AMAX(0.000001, CPOP(kvp))))
                    PovThresh = CINCOMELT32(kvp)
                ElseIf Threshold = "365" Then
                    PovLine = CSng(100 * CINCOMELT365(kvp) / (AMAX(0.000001, CPOP(kvp))))
                    PovThresh = CINCOMELT365(kvp)
                ElseIf Threshold = "55" Then
                    PovLine = CSng(100 * CINCOMELT55(kvp) / (AMAX(0.000001, CPOP(kvp))))
                    PovThresh = CINCOMELT55(kvp)
                ElseIf Threshold = "685" Then
                    PovLine = CSng(100 * CINCOMELT685(kvp) / (AMAX(0.000001, CPOP(kvp))))
                    PovThresh = CINCOMELT685(kvp)
                ElseIf Threshold = "NPL" Then
                    PovLine = CSng(100 * CINCOMELTNPL(kvp) / (AMAX(0.000001, CPOP(kvp))))
                    PovThresh = CINCOMELTNPL(kvp)
                End If

                ' The tables are tried in priority order. The second and third are read only while
                ' slot 1 is still Nothing, so the first table that fills slot 1 decides that
                ' region. The EU reader gets False as its last argument, while the others get
                ' True.
                If PovTbl1 <> "" Then
                    Call ReadPovRateAgeSex(kvp, RecsTbl1, PovTbl1, PovRateArr, PopArr, agStart, agEnd, PovRateAgeMult, PovLine, gndr, True)
                End If
                If PovTbl2 <> "" Then
                    If PovRateArr(kvp)(1) Is Nothing Then
                        Call ReadPovRateAgeSex(kvp, RecsTbl2, PovTbl2, PovRateArr, PopArr, agStart, agEnd, PovRateAgeMult, PovLine, gndr, True)
                    End If
                End If
                If PovTbl3 <> "" Then
                    If PovRateArr(kvp)(1) Is Nothing Then
                        Call ReadPovRateAgeSexEU(kvp, RecsTbl3, PovTbl3, PovRateArr, PopArr, agStart, agEnd, PovRateAgeMult, PovLine, gndr, False)
                    End If
                End If
            Next

            ' This runs only after every region has been read, so it sees the final result of all
            ' three tables.
            For Each kvp As String In cntx.Regionalization.Keys
                ' Slot 11 is filled only when it is empty and slot 1 has a value. Nullable
                ' arithmetic makes the total Nothing if any of slots 1 to 10 or their populations
                ' is Nothing.
                If PovRateArr(kvp)(11) Is Nothing And PovRateArr(kvp)(1) IsNot Nothing Then
                    PovRateArr(kvp)(11) = 0
                    For aTS = 1 To 10
                        ' Rates stay in percent: for example, 10 on population 100 and 20 on
                        ' population 300, with the other slots adding nothing, give (1000 + 6000)
                        ' / 400 = 17.5 when slot 11's population is 400.
                        PovRateArr(kvp)(11) += PovRateArr(kvp)(aTS) * PopArr(kvp)(aTS)
                    Next
                    PovRateArr(kvp)(11) /= PopArr(kvp)(11)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Matches a table name to the record set of the context with the same name, for thresholds
        ''' 32, 55 and NPL, for both sexes, male and female, in IncLIS and LIS forms. An unmatched
        ''' name leaves RecTbl as it was passed in.
        ''' </summary>
        Private Sub TblOpen(ByRef dbHist As IFsContext, ByRef RecTbl As IEnumerable(Of PovAgeSexCtry), ByRef Tblname As String)

            Select Case Tblname

                Case "PovRateAgeBothSexes32IncLIS"

                    RecTbl = dbHist.PovRateAgeBothSexes32IncLIS

                Case "PovRateAgeBothSexes32LIS"

                    RecTbl = dbHist.PovRateAgeBothSexes32LIS

                Case "PovRateAgeMale32IncLIS"

                    RecTbl = dbHist.PovRateAgeMale32IncLIS

                Case "PovRateAgeMale32LIS"

                    RecTbl = dbHist.PovRateAgeMale32LIS

                Case "PovRateAgeFemale32IncLIS"

                    RecTbl = dbHist.PovRateAgeFemale32IncLIS

                Case "PovRateAgeFemale32LIS"

                    RecTbl = dbHist.PovRateAgeFemale32LIS

                Case "PovRateAgeBothSexes55IncLIS"

                    RecTbl = dbHist.PovRateAgeBothSexes55IncLIS

                Case "PovRateAgeBothSexes55LIS"

                    RecTbl = dbHist.PovRateAgeBothSexes55LIS

                Case "PovRateAgeMale55IncLIS"

                    RecTbl = dbHist.PovRateAgeMale55IncLIS

                Case "PovRateAgeMale55LIS"

                    RecTbl = dbHist.PovRateAgeMale55LIS

                Case "PovRateAgeFemale55IncLIS"

                    RecTbl = dbHist.PovRateAgeFemale55IncLIS

                Case "PovRateAgeFemale55LIS"

                    RecTbl = dbHist.PovRateAgeFemale55LIS

                Case "PovRateAgeBothSexesNPLIncLIS"

                    RecTbl = dbHist.PovRateAgeBothSexesNPLIncLIS

                Case "PovRateAgeBothSexesNPLLIS"

                    RecTbl = dbHist.PovRateAgeBothSexesNPLLIS

                Case "PovRateAgeMaleNPLIncLIS"

                    RecTbl = dbHist.PovRateAgeMaleNPLIncLIS

                Case "PovRateAgeMaleNPLLIS"

                    RecTbl = dbHist.PovRateAgeMaleNPLLIS

                Case "PovRateAgeFemaleNPLIncLIS"

                    RecTbl = dbHist.PovRateAgeFemaleNPLIncLIS

                Case "PovRateAgeFemaleNPLLIS"

                    RecTbl = dbHist.PovRateAgeFemaleNPLLIS

            End Select

        End Sub

        ''' <summary>
        ''' Same mapping for the three EU tables of both sexes, male and female; an unmatched name
        ''' leaves RecTbl unchanged.
        ''' </summary>
        Private Sub TblOpenEU(ByRef dbHist As IFsContext, ByRef RecTbl As IEnumerable(Of PovAgeSexCtry60EU), ByRef Tblname As String)

            Select Case Tblname

                Case "PovRateAgeBothSexes50MedEU"

                    RecTbl = dbHist.PovRateAgeBothSexes50MedEU

                Case "PovRateAgeMale50MedEU"

                    RecTbl = dbHist.PovRateAgeMale50MedEU

                Case "PovRateAgeFemale50MedEU"

                    RecTbl = dbHist.PovRateAgeFemale50MedEU

            End Select

        End Sub

        ''' <summary>
        ''' Fills PovRateArr(key) from the country's single row. With AGAgg it pools five-year
        ''' groups into the slots given by agStart and agEnd, weighting by cohort population and
        ''' normalising by PopPovArr. Otherwise it copies the 18 groups into slots 1 to 18.
        ''' </summary>
        Private Sub ReadPovRateAG(key As String, DatTbl2 As IEnumerable(Of PovAgeSexCtry), sTblName As String,
                                      PovRateArr As Dictionary(Of String, Dictionary(Of Integer, Single?)),
                                      PopPovArr As Dictionary(Of String, Dictionary(Of Integer, Single?)),
                                      agStart As Integer(), agEnd As Integer(),
                                      PovRateAgeMult As Single?(),
                                      NatPovPcnt As Single?, Optional AGAgg As Boolean = True)

            ' Single throws when the table has no row or more than one row for the country.
            Dim row = DatTbl2.Where(Function(x) x.Country = key).Single


            Dim agIndexEU As Boolean = False
            ' sTblName must have at least two characters, or Substring throws.
            If sTblName.Substring(sTblName.Length - 2) = "EU" Then
                agIndexEU = True
            End If

            Dim AGMax As Integer = 18
            Dim Povval As Single?
            Dim asM2 As Single?
            Dim asF2 As Single?
            Dim aTS As Integer
            Dim ag As Integer
            Dim a As Integer


            If AGAgg = True Then

                ' ag 1 to 17 are the five-year groups from 0-4 to 80 and over, and 18 is all ages.
                ' ag - 1 is the zero-based index that is compared with agStart and agEnd and used
                ' in the cohort name.
                For ag = 1 To AGMax
                    Select Case ag
                        Case 1
                            Povval = row.a0_4
                        Case 2
                            Povval = row.a5_9
                        Case 3
                            Povval = row.a10_14
                        Case 4
                            Povval = row.a15_19
                        Case 5
                            Povval = row.a20_24
                        Case 6
                            Povval = row.a25_29
                        Case 7
                            Povval = row.a30_34
                        Case 8
                            Povval = row.a35_39
                        Case 9
                            Povval = row.a40_44
                        Case 10
                            Povval = row.a45_49
                        Case 11
                            Povval = row.a50_54
                        Case 12
                            Povval = row.a55_59
                        Case 13
                            Povval = row.a60_64
                        Case 14
                            Povval = row.a65_69
                        Case 15
                            Povval = row.a70_74
                        Case 16
                            Povval = row.a75_79
                        Case 17
                            Povval = row.a80andOver
                        Case 18
                            Povval = row.AllAges
                    End Select

                    ' The first slot whose range contains the group wins. Exit For sits outside
                    ' the null check, so each group feeds at most one slot even when its rate is
                    ' Nothing.
                    For aTS = 1 To 10

                        If ag - 1 >= agStart(aTS) And ag - 1 <= agEnd(aTS) Then
                            If Povval IsNot Nothing Then
                                ' A slot starts at 0 only once a group in its range has a rate, so
                                ' a slot with no rated groups stays Nothing.
                                If PovRateArr(key)(aTS) Is Nothing Then
                                    PovRateArr(key)(aTS) = 0
                                End If
                                ' The summed male and female cohort population is the group's
                                ' weight. Multiplying it by the rate over 100 gives a head count,
                                ' not a percentage.
                                asM2 = cagedstM(key)("Cohort" & (ag - 1).ToString)
                                asF2 = cagedstF(key)("Cohort" & (ag - 1).ToString)
                                Dim asB2 As Single? = asM2 + asF2

                                ' At ag = 17 (the 80 and over group) the population of all cohorts
                                ' from 17 up to NCohorts is added, so that group's rate is applied
                                ' to everyone older too.
                                If ag = AGMax - 1 Then
                                    For aC = ag To NCohorts
                                        asB2 = asB2 + cagedstM(key)("Cohort" & aC.ToString) + cagedstF(key)("Cohort" & aC.ToString)
                                    Next
                                End If

                                ' Example: a slot covering groups 0 and 1, with 1000 people at 10
                                ' and 500 at 20, accumulates 100 + 100 = 200.
                                PovRateArr(key)(aTS) += asB2 * Povval / 100

                                ' When the slot's last group is reached, or at the 80-and-over
                                ' group, the head count becomes a percentage of PopPovArr: in the
                                ' example, 100 * 200 / 1500 gives about 13.33. This sits inside
                                ' the non-null branch, so it runs only when the closing group has
                                ' a rate.
                                If ag - 1 = agEnd(aTS) Or ag = AGMax - 1 Then
                                    PovRateArr(key)(aTS) = CSng(100 * PovRateArr(key)(aTS) / AMAX(0.000001, PopPovArr(key)(aTS)))
                                End If
                            End If

                            Exit For
                        End If
                    Next
                Next
            Else
                ' Here a rises in step with ag, so group n goes to slot n. PovRateArr(key)
                ' therefore needs keys up to 18, and PovRateAgeMult needs indexes up to 18.
                a = 0
                For ag = 1 To AGMax
                    a += 1
                    Select Case ag
                        Case 1
                            Povval = row.a0_4
                        Case 2
                            Povval = row.a5_9
                        Case 3
                            Povval = row.a10_14
                        Case 4
                            Povval = row.a15_19
                        Case 5
                            Povval = row.a20_24
                        Case 6
                            Povval = row.a25_29
                        Case 7
                            Povval = row.a30_34
                        Case 8
                            Povval = row.a35_39
                        Case 9
                            Povval = row.a40_44
                        Case 10
                            Povval = row.a45_49
                        Case 11
                            Povval = row.a50_54
                        Case 12
                            Povval = row.a55_59
                        Case 13
                            Povval = row.a60_64
                        Case 14
                            Povval = row.a65_69
                        Case 15
                            Povval = row.a70_74
                        Case 16
                            Povval = row.a75_79
                        Case 17
                            Povval = row.a80andOver
                        Case 18
                            Povval = row.AllAges
                    End Select

                    PovRateArr(key)(a) = Povval

                    ' A missing rate, or the povagesexgeneric switch set to 1, replaces the table
                    ' value with the national rate scaled by the age multiplier: for example, 1.2
                    ' times 25 gives 30. Either operand being Nothing leaves the slot Nothing.
                    If PovRateArr(key)(a) Is Nothing Or DeclareVars.povagesexgeneric = 1 Then
                        PovRateArr(key)(a) = PovRateAgeMult(a) * NatPovPcnt
                    End If

                Next
            End If
        End Sub
#End Region

    End Class
End Module
