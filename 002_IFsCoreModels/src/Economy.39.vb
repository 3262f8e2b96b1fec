' Fills gaps in six pairwise trade-complementarity tables (AGR, ENE, MAT, MAN, SER, ICT), each
' keyed first by a region and then by a partner region, for every ordered pair of distinct regions
' in the context's regionalization. If none of AGR, ENE, MAT, MAN or ICT has a value for a pair,
' all six tables get 0.02 for that pair. Otherwise each missing or null entry gets the mean of
' that pair's known values. Present values are kept, except SER in the 0.02 case, and entries
' where a region meets itself are never touched.
Imports System.Runtime.CompilerServices
Imports System.Text.Json.Serialization
Imports IFs.Data
Imports Microsoft.EntityFrameworkCore.ChangeTracking
Imports Microsoft.EntityFrameworkCore.Infrastructure
Imports Microsoft.VisualBasic.FileIO

Partial Public Module Economy

    Partial Public Class EconomicAggregator
        Inherits Commons.GdpWeightedAverageAggregator

        ''' <summary>
        ''' Works in place on the class's six dictionaries, so values loaded before the call survive
        ''' and only gaps are written.
        ''' </summary>
        Private Sub FillHoles4ComplementarityIndex(ByVal cntx As IRebuildFacade)
            For Each reg In cntx.Regionalization.Keys
                ' Creating the inner dictionary for every region first lets the later lookups by
                ' reg run without a KeyNotFoundException.
                If Not CDYADTRADECOMPLEMENTAGR.ContainsKey(reg) Then CDYADTRADECOMPLEMENTAGR.Add(reg, New Dictionary(Of String, Single?))
                If Not CDYADTRADECOMPLEMENTENE.ContainsKey(reg) Then CDYADTRADECOMPLEMENTENE.Add(reg, New Dictionary(Of String, Single?))
                If Not CDYADTRADECOMPLEMENTMAT.ContainsKey(reg) Then CDYADTRADECOMPLEMENTMAT.Add(reg, New Dictionary(Of String, Single?))
                If Not CDYADTRADECOMPLEMENTMAN.ContainsKey(reg) Then CDYADTRADECOMPLEMENTMAN.Add(reg, New Dictionary(Of String, Single?))
                If Not CDYADTRADECOMPLEMENTSER.ContainsKey(reg) Then CDYADTRADECOMPLEMENTSER.Add(reg, New Dictionary(Of String, Single?))
                If Not CDYADTRADECOMPLEMENTICT.ContainsKey(reg) Then CDYADTRADECOMPLEMENTICT.Add(reg, New Dictionary(Of String, Single?))

                For Each reg2 In cntx.Regionalization.Keys
                    ' Both counters restart for each partner. somma starts at 0 rather than
                    ' Nothing, and only values that have one are added, so the nullable sum always
                    ' keeps a value.
                    Dim nanCount As Integer = 0
                    Dim somma As Single? = 0
                    If reg <> reg2 Then

                        ' An absent key and a key holding Nothing are counted alike as one missing
                        ' sector.
                        If CDYADTRADECOMPLEMENTAGR(reg).ContainsKey(reg2) = False OrElse Not CDYADTRADECOMPLEMENTAGR(reg)(reg2).HasValue Then
                            nanCount += 1
                        Else
                            somma += CDYADTRADECOMPLEMENTAGR(reg)(reg2)
                        End If

                        If CDYADTRADECOMPLEMENTENE(reg).ContainsKey(reg2) = False OrElse Not CDYADTRADECOMPLEMENTENE(reg)(reg2).HasValue Then
                            nanCount += 1
                        Else
                            somma += CDYADTRADECOMPLEMENTENE(reg)(reg2)
                        End If

                        If CDYADTRADECOMPLEMENTMAT(reg).ContainsKey(reg2) = False OrElse Not CDYADTRADECOMPLEMENTMAT(reg)(reg2).HasValue Then
                            nanCount += 1
                        Else
                            somma += CDYADTRADECOMPLEMENTMAT(reg)(reg2)
                        End If

                        If CDYADTRADECOMPLEMENTMAN(reg).ContainsKey(reg2) = False OrElse Not CDYADTRADECOMPLEMENTMAN(reg)(reg2).HasValue Then
                            nanCount += 1
                        Else
                            somma += CDYADTRADECOMPLEMENTMAN(reg)(reg2)
                        End If

                        If CDYADTRADECOMPLEMENTICT(reg).ContainsKey(reg2) = False OrElse Not CDYADTRADECOMPLEMENTICT(reg)(reg2).HasValue Then
                            nanCount += 1
                        Else
                            somma += CDYADTRADECOMPLEMENTICT(reg)(reg2)
                        End If

                        ' SER is never read into somma, and this unconditional increment counts it
                        ' as one more gap. So nanCount runs from 1 to 6, and the number of known
                        ' values runs from 5 down to 0.
                        nanCount += 1

                        ' A count of 6 means no sector had a value and the divisor would be zero,
                        ' so a fixed 0.02 is used instead. The indexer adds the partner key when
                        ' it is absent, and it overwrites SER even if SER already held a value.
                        If nanCount = 6 Then
                            CDYADTRADECOMPLEMENTAGR(reg)(reg2) = 0.02F
                            CDYADTRADECOMPLEMENTENE(reg)(reg2) = 0.02F
                            CDYADTRADECOMPLEMENTMAT(reg)(reg2) = 0.02F
                            CDYADTRADECOMPLEMENTMAN(reg)(reg2) = 0.02F
                            CDYADTRADECOMPLEMENTICT(reg)(reg2) = 0.02F
                            CDYADTRADECOMPLEMENTSER(reg)(reg2) = 0.02F
                        Else
                            ' Example: AGR 0.3 and ENE 0.5 known, and MAT, MAN and ICT missing.
                            ' That gives somma 0.8 and nanCount 3+1=4, so each gap gets 0.8/2=0.4. The
                            ' divisor is the known count, 6 - nanCount.
                            If Not CDYADTRADECOMPLEMENTAGR(reg).ContainsKey(reg2) Then
                                ' Add is used when the key is absent, and the indexer is used when
                                ' the key holds Nothing. An entry that already has a value is left
                                ' alone.
                                CDYADTRADECOMPLEMENTAGR(reg).Add(reg2, somma / (6 - nanCount))
                            ElseIf Not CDYADTRADECOMPLEMENTAGR(reg)(reg2).HasValue Then
                                CDYADTRADECOMPLEMENTAGR(reg)(reg2) = somma / (6 - nanCount)
                            End If

                            If Not CDYADTRADECOMPLEMENTENE(reg).ContainsKey(reg2) Then
                                CDYADTRADECOMPLEMENTENE(reg).Add(reg2, somma / (6 - nanCount))
                            ElseIf Not CDYADTRADECOMPLEMENTENE(reg)(reg2).HasValue Then
                                CDYADTRADECOMPLEMENTENE(reg)(reg2) = somma / (6 - nanCount)
                            End If

                            If Not CDYADTRADECOMPLEMENTMAT(reg).ContainsKey(reg2) Then
                                CDYADTRADECOMPLEMENTMAT(reg).Add(reg2, somma / (6 - nanCount))
                            ElseIf Not CDYADTRADECOMPLEMENTMAT(reg)(reg2).HasValue Then
                                CDYADTRADECOMPLEMENTMAT(reg)(reg2) = somma / (6 - nanCount)
                            End If

                            If Not CDYADTRADECOMPLEMENTMAN(reg).ContainsKey(reg2) Then
                                CDYADTRADECOMPLEMENTMAN(reg).Add(reg2, somma / (6 - nanCount))
                            ElseIf Not CDYADTRADECOMPLEMENTMAN(reg)(reg2).HasValue Then
                                CDYADTRADECOMPLEMENTMAN(reg)(reg2) = somma / (6 - nanCount)
                            End If

                            If Not CDYADTRADECOMPLEMENTICT(reg).ContainsKey(reg2) Then
                                CDYADTRADECOMPLEMENTICT(reg).Add(reg2, somma / (6 - nanCount))
                            ElseIf Not CDYADTRADECOMPLEMENTICT(reg)(reg2).HasValue Then
                                CDYADTRADECOMPLEMENTICT(reg)(reg2) = somma / (6 - nanCount)
                            End If

                            ' SER is filled from the mean of the other five sectors, because its
                            ' own value never enters somma. An existing SER value is kept.
                            If Not CDYADTRADECOMPLEMENTSER(reg).ContainsKey(reg2) Then
                                CDYADTRADECOMPLEMENTSER(reg).Add(reg2, somma / (6 - nanCount))
                            ElseIf Not CDYADTRADECOMPLEMENTSER(reg)(reg2).HasValue Then
                                CDYADTRADECOMPLEMENTSER(reg)(reg2) = somma / (6 - nanCount)
                            End If
                        End If
                    End If
                Next reg2
            Next reg
        End Sub
    End Class

    End Module
