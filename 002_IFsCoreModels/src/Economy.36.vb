' Rescales origin-destination tables so that each row total and each column total moves toward a
' target total: one method works on migration at year slot k, the other on FDI. Each pass first
' sums every source's row and scales that row by target over sum. It then sums each destination's
' column from the already row-scaled table and scales the columns the same way. While doing this,
' it averages the target-over-sum ratios of both passes. The method calls itself again with the
' gap between the two averages until the averages are near 1 or the gap stops shrinking enough.
Imports ifs.data
Imports ifs.Core.Models.Commons

Partial Public Module Economy

    Partial Public Class EconomicAggregator
        Inherits GdpWeightedAverageAggregator

        ''' <summary>
        ''' Works on year slot k of CXDYADMIGRANTYRS, keyed source then destination; xmDiff is the
        ''' out/in average gap from the previous pass.
        ''' </summary>
        Private Sub BalanceMigrationFlowsInAndOutYrs(ByVal cntx As IRebuildFacade, ByRef AbelGrossIn As Dictionary(Of String, Single()),
                                   ByRef AbelGrossOut As Dictionary(Of String, Single()), ByVal k As Integer, xmDiff As Single)
            Dim cs As String
            ' Every region gets a zero entry, so regions absent from CXDYADMIGRANTYRS or with only
            ' empty values keep a zero total and are skipped below.
            Dim MigrationOutFlows As New Dictionary(Of String, Single?)
            Dim sumOutZeroRem As Single? = 0
            Dim removeCount As Integer = 0

            For Each cs In cntx.Regionalization.Keys
                MigrationOutFlows.Add(cs, 0)
                If CXDYADMIGRANTYRS.ContainsKey(cs) Then
                    For Each cr In CXDYADMIGRANTYRS(cs).Keys
                        If CXDYADMIGRANTYRS(cs)(cr)(k).HasValue Then MigrationOutFlows(cs) += CXDYADMIGRANTYRS(cs)(cr)(k)
                    Next
                End If
            Next

            For Each cs In cntx.Regionalization.Keys
                If MigrationOutFlows(cs) > 0 Then
                    ' The full ratio feeds the average, even though the cell factor below passes
                    ' it through AMAX with 0.9 and Amin with 1.1 first.
                    sumOutZeroRem += AbelGrossOut(cs)(k) / MigrationOutFlows(cs)
                    removeCount += 1
                End If

                If CXDYADMIGRANTYRS.ContainsKey(cs) Then
                    For Each cr In CXDYADMIGRANTYRS(cs).Keys.ToList
                        If MigrationOutFlows(cs) > 0 Then
                            CXDYADMIGRANTYRS(cs)(cr)(k) *= Amin(AMAX(AbelGrossOut(cs)(k) / MigrationOutFlows(cs), 0.9), 1.1)
                        End If
                    Next
                End If
            Next

            sumOutZeroRem /= removeCount

            ' Unlike outflows, only destinations that receive at least one valued entry get a key,
            ' hence the ContainsKey checks below.
            Dim MigrationInFlows As New Dictionary(Of String, Single?)
            Dim sumInZeroRem As Single? = 0
            removeCount = 0

            ' Inflows are summed after the row scaling, so this column pass can disturb row totals
            ' again, which is why the method repeats.
            For Each cr In cntx.Regionalization.Keys
                If CXDYADMIGRANTYRS.ContainsKey(cr) Then
                    For Each cs In cntx.Regionalization.Keys
                        If CXDYADMIGRANTYRS(cr).ContainsKey(cs) AndAlso CXDYADMIGRANTYRS(cr)(cs)(k).HasValue Then
                            If Not MigrationInFlows.ContainsKey(cs) Then MigrationInFlows.Add(cs, 0)
                            MigrationInFlows(cs) += CXDYADMIGRANTYRS(cr)(cs)(k)
                        End If
                    Next
                End If
            Next

            For Each cs In cntx.Regionalization.Keys
                If MigrationInFlows.ContainsKey(cs) Then
                    If MigrationInFlows(cs) > 0 Then
                        sumInZeroRem += AbelGrossIn(cs)(k) / MigrationInFlows(cs)
                        removeCount += 1
                    End If
                End If

                If CXDYADMIGRANTYRS.ContainsKey(cs) Then
                    For Each cr In CXDYADMIGRANTYRS(cs).Keys.ToList
                        If MigrationInFlows.ContainsKey(cr) Then
                            If MigrationInFlows(cr) > 0 Then
                                CXDYADMIGRANTYRS(cs)(cr)(k) *= Amin(AMAX(AbelGrossIn(cr)(k) / MigrationInFlows(cr), 0.9), 1.1)
                            End If
                        End If
                    Next
                End If

            Next

            sumInZeroRem /= removeCount

            ' Stops when both averages lie within 0.001 of 1, when the new gap is not below
            ' xmDiff, or when it shrank by less than 0.01. For example, with xmDiff 0.5 and a new
            ' gap of 0.2, the drop is 0.3, so it recurses with 0.2.
            If (sumOutZeroRem > 0.999 AndAlso sumOutZeroRem < 1.001 AndAlso sumInZeroRem > 0.999 AndAlso sumInZeroRem < 1.001) OrElse Math.Abs(CSng(sumOutZeroRem - sumInZeroRem)) >= xmDiff OrElse xmDiff - Math.Abs(CSng(sumOutZeroRem - sumInZeroRem)) < 0.01 Then
                Exit Sub
            Else
                BalanceMigrationFlowsInAndOutYrs(cntx, AbelGrossIn, AbelGrossOut, k, Math.Abs(CSng(sumOutZeroRem - sumInZeroRem)))
            End If
        End Sub

        ''' <summary>
        ''' Same row-then-column scheme for CXDYADFDI against CXFDIFOUT and CXFDIFIN, without any
        ''' AMAX or Amin step on the factor.
        ''' </summary>
        Private Sub AdjustXDyadicFDI(cntx As IRebuildFacade, xmDiff As Single)

            Dim fdiOutflows As New Dictionary(Of String, Single?)
            Dim sumOutZeroRem As Single? = 0
            Dim removeCount As Integer = 0

            For Each lpr As String In CXDYADFDI.Keys
                fdiOutflows.Add(lpr, 0)
                For Each lpw As String In CXDYADFDI(lpr).Keys
                    fdiOutflows(lpr) += CXDYADFDI(lpr)(lpw)
                Next
            Next

            For Each lpr As String In fdiOutflows.Keys
                If fdiOutflows(lpr) > 0 Then
                    ' Targets are multiplied by 1_000_000_000 before being compared with dyadic
                    ' sums. For example, a target of 2 and a row sum of 1.6e9 give a factor of
                    ' 1.25, bringing the row to 2e9.
                    sumOutZeroRem += CXFDIFOUT(lpr) * 1_000_000_000 / fdiOutflows(lpr)
                    removeCount += 1
                End If

                ' ToList takes a snapshot of the keys, so assigning into the same inner dictionary
                ' does not disturb the loop.
                For Each lpw As String In CXDYADFDI(lpr).Keys.ToList
                    If fdiOutflows(lpr) > 0 Then
                        CXDYADFDI(lpr)(lpw) = CXDYADFDI(lpr)(lpw) * CXFDIFOUT(lpr) * 1_000_000_000 / fdiOutflows(lpr)
                    End If
                Next
            Next

            sumOutZeroRem /= removeCount

            Dim fdiInflows As New Dictionary(Of String, Single?)
            Dim sumInZeroRem As Single? = 0
            removeCount = 0

            ' Here the outer key is the source and the inner key is the destination, so each
            ' column total collects every source's entry for that destination.
            For Each lpw In CXDYADFDI.Keys
                For Each lpr In CXDYADFDI(lpw).Keys
                    If Not fdiInflows.ContainsKey(lpr) Then fdiInflows.Add(lpr, 0)
                    fdiInflows(lpr) += CXDYADFDI(lpw)(lpr)
                Next
            Next

            For Each lpr In fdiInflows.Keys
                If fdiInflows(lpr) > 0 Then
                    sumInZeroRem += CXFDIFIN(lpr) * 1_000_000_000 / fdiInflows(lpr)
                    removeCount += 1
                End If

                If CXDYADFDI.ContainsKey(lpr) Then
                    For Each lpw In CXDYADFDI(lpr).Keys.ToList
                        ' Every column key was added to fdiInflows above, so this lookup always
                        ' finds an entry.
                        If fdiInflows(lpw) > 0 Then
                            CXDYADFDI(lpr)(lpw) = CXDYADFDI(lpr)(lpw) * CXFDIFIN(lpw) * 1_000_000_000 / fdiInflows(lpw)
                        End If
                    Next
                End If
            Next

            sumInZeroRem /= removeCount

            ' Uses a looser band of 0.01 around 1 than the migration method, and stops unless the
            ' gap fell by more than 0.01 since the previous pass.
            If (sumOutZeroRem > 0.99 AndAlso sumOutZeroRem < 1.01 AndAlso sumInZeroRem > 0.99 AndAlso sumInZeroRem < 1.01) OrElse Math.Abs(CSng(sumOutZeroRem - sumInZeroRem)) - xmDiff >= -0.01 Then
                Exit Sub
            Else
                AdjustXDyadicFDI(cntx, Math.Abs(CSng(sumOutZeroRem - sumInZeroRem)))
            End If
        End Sub
    End Class

End Module
