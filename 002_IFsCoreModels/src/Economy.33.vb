' Keeps the total dyadic table CXDYAD of the EconomicAggregator consistent with six per-sector
' dyadic tables (CXDYADAGR, CXDYADENE, CXDYADMAN, CXDYADMAT, CXDYADSER, CXDYADICT). Each table is
' a nested dictionary keyed first by origin region, then by destination region, with the region
' keys taken from cntx.Regionalization. AdjustXSecHoles walks every ordered pair of distinct
' regions and sums the sector entries that exist. It writes that sum into the total when the total
' is absent or zero, and it has a path that creates missing sector entries from the total.
' AdjustXDyadic runs AdjustXSecDyadic on each sector table, then rebuilds every total as the plain
' sum of the sector values. Both methods change the shared class fields in place.
Imports IFs.Data


Partial Public Module Economy

    Partial Public Class EconomicAggregator

        Inherits Commons.GdpWeightedAverageAggregator

        ''' <summary>
        ''' For each pair, this sums the six sector tables and counts how many of them lack an
        ''' entry. A sector key that exists but holds Nothing adds zero to the sum and is not
        ''' counted as a hole, so only a missing key counts. A region paired with itself is skipped
        ''' throughout.
        ''' </summary>
        Private Sub AdjustXSecHoles(ByVal cntx As IRebuildFacade)

            For Each orig In cntx.Regionalization.Keys

                For Each dest In cntx.Regionalization.Keys

                    If orig <> dest Then

                        Dim holes As Integer = 0
                        ' Starts at 0 rather than Nothing, so the additions below keep it non-null
                        ' and the later > 0 test is an ordinary numeric comparison.
                        Dim sumCXDY As Single? = 0

                        ' All six blocks follow the same pattern: add the value if both the origin
                        ' and destination keys exist, otherwise count one hole. For example,
                        ' entries of 5 and 7 in only the first two tables give sumCXDY 12 and
                        ' holes 4.
                        If CXDYADAGR.ContainsKey(orig) AndAlso CXDYADAGR(orig).ContainsKey(dest) Then
                            sumCXDY += CXDYADAGR(orig)(dest).GetValueOrDefault()
                        Else
                            holes += 1
                        End If

                        If CXDYADENE.ContainsKey(orig) AndAlso CXDYADENE(orig).ContainsKey(dest) Then
                            sumCXDY += CXDYADENE(orig)(dest).GetValueOrDefault()
                        Else
                            holes += 1
                        End If

                        If CXDYADMAN.ContainsKey(orig) AndAlso CXDYADMAN(orig).ContainsKey(dest) Then
                            sumCXDY += CXDYADMAN(orig)(dest).GetValueOrDefault()
                        Else
                            holes += 1
                        End If

                        If CXDYADMAT.ContainsKey(orig) AndAlso CXDYADMAT(orig).ContainsKey(dest) Then
                            sumCXDY += CXDYADMAT(orig)(dest).GetValueOrDefault()
                        Else
                            holes += 1
                        End If


                        If CXDYADSER.ContainsKey(orig) AndAlso CXDYADSER(orig).ContainsKey(dest) Then
                            sumCXDY += CXDYADSER(orig)(dest).GetValueOrDefault()
                        Else
                            holes += 1
                        End If

                        If CXDYADICT.ContainsKey(orig) AndAlso CXDYADICT(orig).ContainsKey(dest) Then
                            sumCXDY += CXDYADICT(orig)(dest).GetValueOrDefault()
                        Else
                            holes += 1
                        End If

                        holes = 0

                        ' If the sectors sum to zero or less, the total is left alone and is not
                        ' even created.
                        If sumCXDY > 0 Then

                            ' The inner dictionary must exist before the pair is indexed, because
                            ' reading a missing key would throw.
                            If Not CXDYAD.ContainsKey(orig) Then CXDYAD.Add(orig, New Dictionary(Of String, Single?))

                            ' The total is written only when it is absent or exactly zero, so an
                            ' existing nonzero total is kept over the sector sum. The value
                            ' written is the sum times 6 divided by the number of sectors present
                            ' (6 - holes).
                            If Not CXDYAD(orig).ContainsKey(dest) Then
                                CXDYAD(orig).Add(dest, 0)
                                CXDYAD(orig)(dest) = (sumCXDY * 6) / (6 - holes)
                            Else
                                If CXDYAD(orig)(dest) = 0 Then
                                    CXDYAD(orig)(dest) = (sumCXDY * 6) / (6 - holes)
                                End If
                            End If
                        End If


                        ' When holes is positive and a total exists for the pair, each missing
                        ' sector entry is created from the total. Sector entries that already
                        ' exist are never overwritten.
                        If holes > 0 Then
                            If CXDYAD.ContainsKey(orig) Then
                                If CXDYAD(orig).ContainsKey(dest) Then

                                    If Not CXDYADAGR.ContainsKey(orig) Then CXDYADAGR.Add(orig, New Dictionary(Of String, Single?))

                                    If Not CXDYADAGR(orig).ContainsKey(dest) Then

                                        CXDYADAGR(orig).Add(dest, 0)

                                        ' If the total exceeds the sector sum, the gap is split
                                        ' evenly over the missing sectors; for example, a total of
                                        ' 30 with a sum of 12 and 3 holes gives 6 each. Otherwise
                                        ' each missing sector gets 1% of the total, which is 0.3
                                        ' for a total of 30.
                                        If CXDYAD(orig)(dest) > sumCXDY Then
                                            CXDYADAGR(orig)(dest) = (CXDYAD(orig)(dest) - sumCXDY) / holes
                                        Else
                                            CXDYADAGR(orig)(dest) = 0.01 * CSng(CXDYAD(orig)(dest))
                                        End If
                                    End If

                                    ' This is the same fill for the next sector table. The order
                                    ' of the six fills does not matter, because each reads only
                                    ' the total and sumCXDY, never another sector table.
                                    If Not CXDYADENE.ContainsKey(orig) Then CXDYADENE.Add(orig, New Dictionary(Of String, Single?))

                                    If Not CXDYADENE(orig).ContainsKey(dest) Then

                                        CXDYADENE(orig).Add(dest, 0)

                                        If CXDYAD(orig)(dest) > sumCXDY Then
                                            CXDYADENE(orig)(dest) = (CXDYAD(orig)(dest) - sumCXDY) / holes
                                        Else
                                            CXDYADENE(orig)(dest) = 0.01 * CSng(CXDYAD(orig)(dest))
                                        End If
                                    End If

                                    If Not CXDYADMAT.ContainsKey(orig) Then CXDYADMAT.Add(orig, New Dictionary(Of String, Single?))

                                    If Not CXDYADMAT(orig).ContainsKey(dest) Then

                                        CXDYADMAT(orig).Add(dest, 0)

                                        If CXDYAD(orig)(dest) > sumCXDY Then
                                            CXDYADMAT(orig)(dest) = (CXDYAD(orig)(dest) - sumCXDY) / holes
                                        Else
                                            CXDYADMAT(orig)(dest) = 0.01 * CSng(CXDYAD(orig)(dest))
                                        End If
                                    End If

                                    If Not CXDYADMAN.ContainsKey(orig) Then CXDYADMAN.Add(orig, New Dictionary(Of String, Single?))

                                    If Not CXDYADMAN(orig).ContainsKey(dest) Then

                                        CXDYADMAN(orig).Add(dest, 0)

                                        If CXDYAD(orig)(dest) > sumCXDY Then
                                            CXDYADMAN(orig)(dest) = (CXDYAD(orig)(dest) - sumCXDY) / holes
                                        Else
                                            CXDYADMAN(orig)(dest) = 0.01 * CSng(CXDYAD(orig)(dest))
                                        End If

                                    End If

                                    If Not CXDYADSER.ContainsKey(orig) Then CXDYADSER.Add(orig, New Dictionary(Of String, Single?))

                                    If Not CXDYADSER(orig).ContainsKey(dest) Then

                                        CXDYADSER(orig).Add(dest, 0)

                                        If CXDYAD(orig)(dest) > sumCXDY Then
                                            CXDYADSER(orig)(dest) = (CXDYAD(orig)(dest) - sumCXDY) / holes
                                        Else
                                            CXDYADSER(orig)(dest) = 0.01 * CSng(CXDYAD(orig)(dest))
                                        End If

                                    End If

                                    If Not CXDYADICT.ContainsKey(orig) Then CXDYADICT.Add(orig, New Dictionary(Of String, Single?))

                                    If Not CXDYADICT(orig).ContainsKey(dest) Then

                                        CXDYADICT(orig).Add(dest, 0)

                                        If CXDYAD(orig)(dest) > sumCXDY Then
                                            CXDYADICT(orig)(dest) = (CXDYAD(orig)(dest) - sumCXDY) / holes
                                        Else
                                            CXDYADICT(orig)(dest) = 0.01 * CSng(CXDYAD(orig)(dest))
                                        End If

                                    End If

                                End If
                            End If
                        End If
                    End If

                Next
            Next

        End Sub

        ''' <summary>
        ''' Makes the totals follow the sector tables. The reverse direction is handled by
        ''' AdjustXSecHoles.
        ''' </summary>
        Private Sub AdjustXDyadic(ByVal cntx As IRebuildFacade, ByVal xmDiff As Single)

            ' Each sector table is passed with its own index from 1 to 6 and the same 3000. These
            ' calls come before the summing loop, so any change they make to a sector table is
            ' reflected in the totals.
            AdjustXSecDyadic(cntx, 1, 3000, CXDYADAGR)
            AdjustXSecDyadic(cntx, 2, 3000, CXDYADENE)
            AdjustXSecDyadic(cntx, 3, 3000, CXDYADMAT)
            AdjustXSecDyadic(cntx, 4, 3000, CXDYADMAN)
            AdjustXSecDyadic(cntx, 5, 3000, CXDYADSER)
            AdjustXSecDyadic(cntx, 6, 3000, CXDYADICT)

            ' Every origin gets an inner dictionary, even one that ends up with no destinations.
            For Each orig In cntx.Regionalization.Keys
                If Not CXDYAD.ContainsKey(orig) Then CXDYAD.Add(orig, New Dictionary(Of String, Single?))
                For Each dest In cntx.Regionalization.Keys
                    If orig <> dest Then

                        ' Setting the total to 0 rather than adding to the old value makes it a
                        ' fresh sum on each call, so repeated calls do not accumulate.
                        If Not CXDYAD(orig).ContainsKey(dest) Then
                            CXDYAD(orig).Add(dest, 0)
                        Else
                            CXDYAD(orig)(dest) = 0
                        End If

                        ' Entries holding Nothing are skipped, so a null sector value neither adds
                        ' anything nor turns the total into Nothing. For example, sector values 4,
                        ' Nothing and 6, with the rest missing, give a total of 10.
                        If CXDYADAGR.ContainsKey(orig) AndAlso CXDYADAGR(orig).ContainsKey(dest) AndAlso CXDYADAGR(orig)(dest) IsNot Nothing Then
                            CXDYAD(orig)(dest) = CXDYAD(orig)(dest) + CXDYADAGR(orig)(dest)
                        End If

                        If CXDYADENE.ContainsKey(orig) AndAlso CXDYADENE(orig).ContainsKey(dest) AndAlso CXDYADENE(orig)(dest) IsNot Nothing Then
                            CXDYAD(orig)(dest) = CXDYAD(orig)(dest) + CXDYADENE(orig)(dest)
                        End If

                        ' The summing order AGR, ENE, MAT, MAN, SER, ICT matches the indices 1 to
                        ' 6 passed above. The sum is the same in any order.
                        If CXDYADMAT.ContainsKey(orig) AndAlso CXDYADMAT(orig).ContainsKey(dest) AndAlso CXDYADMAT(orig)(dest) IsNot Nothing Then
                            CXDYAD(orig)(dest) = CXDYAD(orig)(dest) + CXDYADMAT(orig)(dest)
                        End If

                        If CXDYADMAN.ContainsKey(orig) AndAlso CXDYADMAN(orig).ContainsKey(dest) AndAlso CXDYADMAN(orig)(dest) IsNot Nothing Then
                            CXDYAD(orig)(dest) = CXDYAD(orig)(dest) + CXDYADMAN(orig)(dest)
                        End If

                        If CXDYADSER.ContainsKey(orig) AndAlso CXDYADSER(orig).ContainsKey(dest) AndAlso CXDYADSER(orig)(dest) IsNot Nothing Then
                            CXDYAD(orig)(dest) = CXDYAD(orig)(dest) + CXDYADSER(orig)(dest)
                        End If

                        If CXDYADICT.ContainsKey(orig) AndAlso CXDYADICT(orig).ContainsKey(dest) AndAlso CXDYADICT(orig)(dest) IsNot Nothing Then
                            CXDYAD(orig)(dest) = CXDYAD(orig)(dest) + CXDYADICT(orig)(dest)
                        End If

                    End If
                Next
            Next

        End Sub

    End Class

End Module
