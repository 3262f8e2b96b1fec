' Fits a sector's region-to-region trade matrix to two sets of targets, row totals to CXS and
' column totals to CMS. It does this by scaling rows, then columns, in alternating passes. It
' calls itself again until both mean scaling factors are near 1 or stop converging.
Imports IFs.Data

Partial Public Module Economy

    Partial Public Class EconomicAggregator : Inherits Commons.GdpWeightedAverageAggregator
        ''' <summary>
        ''' myDYAD is scaled in place, with the outer key as the row region and the inner key as the
        ''' column region. xmDiff is the previous pass's gap between the mean row and column
        ''' factors.
        ''' </summary>
        Private Sub AdjustXSecDyadic(cntx As IRebuildFacade, iSector As Integer, xmDiff As Single, myDYAD As Dictionary(Of String, Dictionary(Of String, Single?)))

            ' These are mean scaling factors, and each denominator counts only regions with a
            ' positive total.
            Dim NewWfa As Single? = 0.0
            Dim WfaDenom As Integer = 0

            Dim NewWexp As Single? = 0.0
            Dim WexpDenom As Integer = 0

            'calculate new wfahat
            Dim x1 As New Dictionary(Of String, Single?)
            ' x1 holds each row's total, and regions missing from myDYAD stay at 0 and are later
            ' skipped.
            For Each r As String In cntx.Regionalization.Keys
                x1.Add(r, 0.0!)

                If myDYAD.ContainsKey(r) Then
                    For Each ky As String In myDYAD(r).Keys
                        x1(r) += myDYAD(r)(ky).GetValueOrDefault()
                    Next
                End If
            Next

            For Each r As String In cntx.Regionalization.Keys
                If x1.ContainsKey(r) Then
                    If x1(r) > 0.0! Then
                        ' The row factor is CXS×1e9 divided by the row total. For example, a
                        ' target of 100 against a total of 50 gives 2, doubling every entry in
                        ' that row.
                        NewWfa += CXS(r)(iSector) * 1.0E+9F / x1(r)
                        WfaDenom += 1
                    End If
                End If

                If myDYAD.ContainsKey(r) Then
                    ' ToList snapshots the keys, so reassigning values does not disturb the
                    ' enumeration.
                    For Each ky As String In myDYAD(r).Keys.ToList
                        If x1(r) > 0.0! Then myDYAD(r)(ky) = myDYAD(r)(ky).GetValueOrDefault() * CXS(r)(iSector) * 1.0E+9F / x1(r)
                    Next
                End If
            Next

            NewWfa /= WfaDenom

            'calculate new wexphat
            Dim x2 As New Dictionary(Of String, Single?)
            ' Column totals are taken after row scaling, so they reflect the updated entries.
            For Each r As String In cntx.Regionalization.Keys
                If myDYAD.ContainsKey(r) Then
                    For Each ky As String In myDYAD(r).Keys
                        If Not x2.ContainsKey(ky) Then x2.Add(ky, 0.0!)
                        x2(ky) += myDYAD(r)(ky).GetValueOrDefault()
                    Next
                End If
            Next

            For Each r As String In cntx.Regionalization.Keys
                If x2.ContainsKey(r) Then
                    If x2(r) > 0.0! Then
                        NewWexp += CMS(r)(iSector) * 1.0E+9F / x2(r)
                        WexpDenom += 1
                    End If
                End If

                If myDYAD.ContainsKey(r) Then
                    For Each ky As String In myDYAD(r).Keys.ToList
                        ' Column scaling partly undoes the row fit, which is why passes repeat.
                        If x2(ky) > 0.0! Then myDYAD(r)(ky) = myDYAD(r)(ky).GetValueOrDefault() * CMS(ky)(iSector) * 1.0E+9F / x2(ky)
                    Next
                End If
            Next

            NewWexp /= WexpDenom

            ' if the new adjustment is small (less than 1%) then do not proceed
            If (NewWfa > 0.99 AndAlso NewWfa < 1.01 AndAlso NewWexp > 0.99 AndAlso NewWexp < 1.01) Or Math.Abs((NewWfa - NewWexp).Value) >= xmDiff Then Exit Sub

            ' The new gap becomes the threshold for the next pass.
            AdjustXSecDyadic(cntx, iSector, Math.Abs((NewWfa - NewWexp).Value), myDYAD)

        End Sub

    End Class

End Module
