' Rescales the aid slice of XDYAD2 so each donor row totals AIDDONATE times 1e9, then each
' recipient column totals AIDRECEIPT times 1e9. Each pass rebuilds the shared XTOT and MTot arrays
' first. AdjustXDyadicAID repeats the pair of passes recursively, and AdjustXSDyadicAidFix runs it
' once.
Imports IFs.Data

Partial Public Module Economy

    Private Sub AdjustXDyadicAID(xmDiff As Single)
        ReDim XTOT(NR)
        Dim tmp, i, r, s As Integer
        Dim sum, sum1 As Double

        For r = 1 To NR
            For s = 1 To NR : XTOT(r) += XDYAD2(r, s, 3) : Next
        Next
        For r = 1 To NR
            ' The factor is target over current total. For example, AIDDONATE 1 with XTOT 2e9
            ' gives 0.5, halving that row, and sum averages these factors.
            If XTOT(r) > 0 Then sum += AIDDONATE(r) * 1.0E+9F / XTOT(r) : tmp += 1
            For s = 1 To NR
                If XTOT(r) > 0 Then XDYAD2(r, s, 3) = XDYAD2(r, s, 3) * AIDDONATE(r) * 1.0E+9F / XTOT(r)
            Next
        Next
        sum /= tmp

        ReDim MTot(NR)
        For r = 1 To NR
            For s = 1 To NR : MTot(s) += XDYAD2(r, s, 3) : Next
        Next
        For s = 1 To NR
            If MTot(s) > 0 Then sum1 += AIDRECEIPT(s) * 1.0E+9F / MTot(s) : i += 1
            For r = 1 To NR
                If MTot(s) > 0 Then XDYAD2(r, s, 3) = XDYAD2(r, s, 3) * AIDRECEIPT(s) * 1.0E+9F / MTot(s)
            Next
        Next
        ' With no positive donor or recipient total, the averages are undefined, so scaling stops
        ' here.
        If tmp = 0 OrElse i = 0 Then Exit Sub
        sum1 /= i

        ' Repeat while the gap between donation and receipt keeps shrinking by more than 0.01
        If sum > 0.99 AndAlso sum < 1.01 AndAlso sum1 > 0.99 AndAlso sum1 < 1.01 Then Exit Sub
        If Math.Abs(sum - sum1) - xmDiff >= -0.01 Then Exit Sub
        ' The current gap becomes the baseline that the next pass must beat.
        AdjustXDyadicAID(CSng(Math.Abs(sum - sum1)))
    End Sub

    ''' <summary>
    ''' After the column pass, column totals match their targets, but row totals may drift again.
    ''' </summary>
    Private Sub AdjustXSDyadicAidFix()
        ReDim XTOT(NR)
        Dim r, s As Integer

        For r = 1 To NR
            For s = 1 To NR : XTOT(r) += XDYAD2(r, s, 3) : Next
        Next
        For r = 1 To NR
            For s = 1 To NR
                If XTOT(r) > 0 Then XDYAD2(r, s, 3) = XDYAD2(r, s, 3) * AIDDONATE(r) * 1.0E+9F / XTOT(r)
            Next
        Next

        ReDim MTot(NR)
        For r = 1 To NR
            For s = 1 To NR : MTot(s) += XDYAD2(r, s, 3) : Next
        Next
        For s = 1 To NR
            For r = 1 To NR
                If MTot(s) > 0 Then XDYAD2(r, s, 3) = XDYAD2(r, s, 3) * AIDRECEIPT(s) * 1.0E+9F / MTot(s)
            Next
        Next
    End Sub
End Module
