' Rebuilds per-region economic data held in shared tables keyed by region.
' CLABEMPSandCVADDReconciliation rescales sector labour (CLABEMPS, two columns per sector) so that
' each sector's value added (CVADD) per unit of labour stays within a factor of ten of the
' regional average, while keeping the regional labour total. EInvert fills an input-output matrix
' cell by cell through EIOMat, which chooses or interpolates a coefficient from
' GDP-per-capita-bracketed tables and passes it through TimeEnergyAdjust. EInvert then solves the
' system against final demand CPFD and writes the result to CZS. All sector arrays are used
' 1-based, so index 0 is never read.
Imports IFs.Data

Partial Public Module Economy
    Partial Public Class EconomicAggregator
        Inherits Commons.GdpWeightedAverageAggregator

        ''' <summary>
        ''' Sector 1 is left out of every sum and rescale. For example, with AV2 = 10 and WACC = 20,
        ''' DMP = 2, so sectors are pushed into the ratio band [0.2, 20].
        ''' </summary>
        Private Sub CLABEMPSandCVADDReconciliation(ByVal cntx As IRebuildFacade)
            Dim AV2 As Nullable(Of Single)
            Dim WACC As Nullable(Of Single)
            Dim DMP As Nullable(Of Single)
            Dim RATIOX As Nullable(Of Single)
            Dim RATIOB As Nullable(Of Single)
            Dim LP As Nullable(Of Single)
            Dim UP As Nullable(Of Single)
            Dim LABMX As Nullable(Of Single)
            Dim [SET] As Nullable(Of Boolean)

            For Each key In cntx.Regionalization.Keys

                AV2 = 0
                WACC = 0
                For NS = 2 To cntx.NSec
                    AV2 = AV2 + CLABEMPS(key)(NS, 1) + CLABEMPS(key)(NS, 2)
                    WACC = WACC + CVADD(key)(NS)
                Next NS
                ' The floors on AV2, LP and UP keep the divisions below from hitting zero when a
                ' region has no labour or no value added.
                AV2 = AMAX(0.0001, AV2)
                DMP = WACC / AV2
                UP = AMAX(0.0001, DMP * 10)
                LP = AMAX(0.0001, DMP / 10)
                LABMX = 0
                For NS = 2 To cntx.NSec
                    RATIOB = AMAX(0.00005, CLABEMPS(key)(NS, 1) + CLABEMPS(key)(NS, 2))
                    RATIOX = AMAX(0.00005, CVADD(key)(NS) / RATIOB)
                    [SET] = (RATIOX > UP)
                    If [SET] Then
                        ' Multiplying labour by RATIOX/UP moves the sector's ratio down to UP. For
                        ' example, value added 50 and labour 1 give RATIOX = 50, so labour becomes
                        ' 2.5 and the ratio becomes 20.
                        CLABEMPS(key)(NS, 1) = CLABEMPS(key)(NS, 1) * RATIOX / UP
                        CLABEMPS(key)(NS, 2) = CLABEMPS(key)(NS, 2) * RATIOX / UP
                    End If
                    [SET] = (RATIOX < LP)
                    If [SET] Then
                        ' RATIOX/LP is below 1 here, so labour shrinks and the ratio rises to LP.
                        CLABEMPS(key)(NS, 1) = CLABEMPS(key)(NS, 1) * RATIOX / LP
                        CLABEMPS(key)(NS, 2) = CLABEMPS(key)(NS, 2) * RATIOX / LP
                    End If
                    LABMX = LABMX + CLABEMPS(key)(NS, 1) + CLABEMPS(key)(NS, 2)
                Next NS
                LABMX = AMAX(0.0001, LABMX)
                For NS = 2 To cntx.NSec
                    ' Scaling by AV2/LABMX restores the regional labour total measured before
                    ' clipping. This can move individual ratios slightly back outside the band.
                    CLABEMPS(key)(NS, 1) = CLABEMPS(key)(NS, 1) * AV2 / LABMX
                    CLABEMPS(key)(NS, 2) = CLABEMPS(key)(NS, 2) * AV2 / LABMX
                Next
            Next
        End Sub


        ''' <summary>
        ''' Solves (I − M)·x = d for one region by Gauss-Jordan elimination with partial pivoting. M
        ''' comes from EIOMat and d from CPFD, and the solution x is stored in CZS(key).
        ''' </summary>
        Public Sub EInvert(ByVal key As String, ByVal cntx As IRebuildFacade)
            Dim s1, s2 As Integer
            Dim b As Nullable(Of Single)
            Dim cabs As Single
            Dim AMat(,) As Nullable(Of Single) = Nothing
            Dim BMat() As Nullable(Of Single) = Nothing
            Dim Scolumn As Integer
            Dim ScolStart As Integer
            Dim ScolEnd As Integer
            Dim ScolSt As Integer
            Dim nerr As Boolean
            Dim Mess As String

            s1 = cntx.NSec
            ReDim AMat(s1, s1)
            ReDim BMat(s1)

            For Scolumn = 1 To cntx.NSec
                For column = 1 To cntx.NSec
                    ' The diagonal gets 1 added to it, which forms I − M. A null coefficient
                    ' propagates through the Nullable arithmetic, so it is reported here before
                    ' elimination.
                    AMat(Scolumn, column) = -EIOMat(key, Scolumn, column, cntx)
                    If (Scolumn = column) Then
                        AMat(Scolumn, column) = 1 + AMat(Scolumn, column)
                    End If
                    If (AMat(Scolumn, column) Is Nothing) Then
                        Mess = "There is a null coeficient for country " + key
                        Mess = Mess + "," + Scolumn.ToString + "," + column.ToString
                        Debug.Print(Mess)
                        Debugger.Break()
                    End If
                Next
            Next

            For Scolumn = 1 To cntx.NSec
                BMat(Scolumn) = CPFD(key)(Scolumn)
            Next Scolumn

            nerr = True
            ' At step s1, column s1 is the pivot column. Its entries in other rows are never read
            ' again, so they are not zeroed, and AMat(s1, s1) is not set to 1.
            For s1 = 1 To cntx.NSec
                b = 0
                ' The pivot search covers rows s1 to NSec and picks the largest absolute value in
                ' column s1. A pivot at or below 1e-10 only prints and breaks, and elimination
                ' then continues.
                For s2 = s1 To cntx.NSec
                    cabs = Math.Abs(AMat(s2, s1).Value)
                    If (b < cabs) Then
                        b = Math.Abs(AMat(s2, s1).Value)
                        Scolumn = s2
                    End If
                Next
                If (b <= 0.0000000001) Then
                    Debug.Print("Fatal error in EInvert")
                    Debugger.Break()
                End If
                If (s1 <> Scolumn) Then
                    ' Only columns s1 and beyond are swapped, because earlier columns are no
                    ' longer used. BMat is swapped too, so the right-hand side stays aligned with
                    ' the rows.
                    For s2 = s1 To cntx.NSec
                        b = AMat(s1, s2)
                        AMat(s1, s2) = AMat(Scolumn, s2)
                        AMat(Scolumn, s2) = b
                        If (AMat(Scolumn, s2) Is Nothing) Then
                            Mess = "There is a null coeficient for country " + key
                            Mess = Mess + "," + Scolumn.ToString + "," + s2.ToString
                            Debug.Print(Mess)
                            Debugger.Break()
                        End If
                    Next
                    b = BMat(s1)
                    BMat(s1) = BMat(Scolumn)
                    BMat(Scolumn) = b
                End If
                ' Scolumn is reused here to mean the first column after the pivot.
                Scolumn = s1 + 1
                If (Scolumn <= cntx.NSec) Then
                    For ScolSt = Scolumn To cntx.NSec
                        If (AMat(s1, ScolSt) Is Nothing) Then
                            Mess = "There is a null coeficient for country " + key
                            Mess = Mess + "," + s1.ToString + "," + ScolSt.ToString
                            Debug.Print(Mess)
                            Debugger.Break()
                        End If
                        AMat(s1, ScolSt) = AMat(s1, ScolSt) / AMat(s1, s1)
                    Next
                End If
                BMat(s1) = BMat(s1) / AMat(s1, s1)
                ' The jumps skip work that is empty at the edges. Row 1 has no rows above it. On
                ' the last step there are no columns right of the pivot, but BMat above must still
                ' be updated.
                If (s1 <= 1) Then GoTo 200
                If (Scolumn > cntx.NSec) Then GoTo 190
                For ScolStart = 1 To (s1 - 1)
                    For ScolEnd = Scolumn To cntx.NSec
                        AMat(ScolStart, ScolEnd) = AMat(ScolStart, ScolEnd) - (AMat(s1, ScolEnd) * AMat(ScolStart, s1))
                        If (AMat(ScolStart, ScolEnd) Is Nothing) Then
                            Mess = "There is a null coeficient for country " + key
                            Mess = Mess + "," + ScolStart.ToString + "," + ScolEnd.ToString
                            Debug.Print(Mess)
                            Debugger.Break()
                        End If
                    Next
                Next
190:            For ScolStart = 1 To (s1 - 1)
                    BMat(ScolStart) = BMat(ScolStart) - (BMat(s1) * AMat(ScolStart, s1))
                Next
200:            If (s1 = cntx.NSec) Then GoTo 220
                ' This eliminates the pivot column from the rows below, using the normalized pivot
                ' row.
                For ScolStart = Scolumn To cntx.NSec
                    For ScolEnd = Scolumn To cntx.NSec
                        If (AMat(ScolStart, ScolEnd) Is Nothing) Then
                            Mess = "There is a null coeficient for country " + key
                            Mess = Mess + "," + ScolStart.ToString + "," + ScolEnd.ToString
                            Debug.Print(Mess)
                            Debugger.Break()
                        End If
                        AMat(ScolStart, ScolEnd) = AMat(ScolStart, ScolEnd) - (AMat(s1, ScolEnd) * AMat(ScolStart, s1))
                    Next
                    BMat(ScolStart) = BMat(ScolStart) - (BMat(s1) * AMat(ScolStart, s1))
                Next
220:
            Next
            ' After the last step, BMat holds the solution, because every row has been reduced
            ' against every pivot.
            For s1 = 1 To cntx.NSec
                CZS(key)(s1) = BMat(s1)
            Next
        End Sub

        ''' <summary>
        ''' Looks up the coefficient for cell (s1, s2) from table iotab, using CGDPPC × 1000 against
        ''' iothresh. The thresholds are read as ascending. At or above the highest threshold, the
        ''' last table is used, and at or below the first, table 1 is used.
        ''' </summary>
        Function EIOMat(ByVal key As String, ByVal s1 As Integer, ByVal s2 As Integer, ByVal cntx As IRebuildFacade) As Nullable(Of Single)
            Dim gdpfac As Nullable(Of Single)
            Dim GDPPCW As Nullable(Of Single)
            Dim g1 As Single
            Dim Exponase As Nullable(Of Single)

            GDPPCW = CGDPPC(key) * CType(1000.0, Single)
            g1 = iothresh(cntx.NIOMatrices)
            If (GDPPCW >= g1) Then
                Exponase = iotab(s1, s2, cntx.NIOMatrices)
                EIOMat = TimeEnergyAdjust(key, s1, s2, cntx, Exponase)
            Else
                GDPPCW = CGDPPC(key) * CType(1000.0, Single)
                g1 = iothresh(1)
                If (GDPPCW <= g1) Then
                    Exponase = iotab(s1, s2, 1)
                    EIOMat = TimeEnergyAdjust(key, s1, s2, cntx, Exponase)
                Else
                    ' This finds the bracket with iothresh(i) < g ≤ iothresh(i+1) and interpolates
                    ' linearly. For example, with thresholds 1000 and 5000 and g = 2000, the
                    ' weight is 0.25, so the value is 0.25·tab(i+1) + 0.75·tab(i). If no bracket
                    ' matches, for example when GDP is null, the function returns Nothing.
                    For iwaldo = 1 To cntx.NIOMatrices - 1
                        Dim p1 As Nullable(Of Boolean)
                        Dim p2 As Nullable(Of Boolean)
                        Dim wo1 As Single
                        GDPPCW = CGDPPC(key) * CType(1000.0, Single)
                        g1 = iothresh(iwaldo)
                        p1 = ((GDPPCW) > (g1))
                        GDPPCW = CGDPPC(key) * CType(1000.0, Single)
                        g1 = iothresh(iwaldo + 1)
                        p2 = (GDPPCW <= g1)
                        If (p1 AndAlso p2) Then
                            wo1 = CGDPPC(key) * CType(1000.0, Single)
                            wo1 = (wo1 - iothresh(iwaldo)) / _
                                  (iothresh(iwaldo + 1) - iothresh(iwaldo))
                            GDPPCW = wo1
                            gdpfac = GDPPCW
                            g1 = iotab(s1, s2, iwaldo + 1)
                            GDPPCW = gdpfac * g1
                            gdpfac = 1 - gdpfac
                            g1 = iotab(s1, s2, iwaldo)
                            Exponase = GDPPCW + (gdpfac * g1)
                            EIOMat = TimeEnergyAdjust(key, s1, s2, cntx, Exponase)
                            Exit For
                        End If
                    Next iwaldo
                End If
            End If
        End Function

        ''' <summary>
        ''' Blends the country coefficient AMatCountry with the table value EIOMatComp, then applies
        ''' a multiplier and caps the result at 0.5. EIOMatComp is ByRef and is overwritten with the
        ''' blend.
        ''' </summary>
        Function TimeEnergyAdjust(ByVal key As String, ByVal s1 As Integer, _
                       ByVal s2 As Integer, ByVal cntx As IRebuildFacade, ByRef EIOMatComp As Nullable(Of Single)) As Nullable(Of Single)
            Dim MSTIME As Integer
            Dim MWAIT As Integer
            Dim YRNOW As Integer
            Dim trans As Nullable(Of Single)
            Dim pro As Nullable(Of Single)
            Dim val As Nullable(Of Single)
            Dim f1 As Single
            Dim maxen As Integer
            Dim energyweight As Nullable(Of Single)
            Dim Mess As String

            ' Because YRNOW is 1, MWAIT = AMIN(0, 100) = 0. The blend (AMatCountry·100 +
            ' EIOMatComp·0)/100 therefore equals the country coefficient. A null table value still
            ' makes the result null through the zero-weighted term.
            MSTIME = 100
            YRNOW = 1
            MWAIT = AMIN(YRNOW - 1, MSTIME)

            trans = AMatCountry(key)(s1, s2)
            pro = trans * (MSTIME - MWAIT)
            trans = EIOMatComp
            val = trans * MWAIT
            trans = pro + val
            f1 = MSTIME
            trans = trans / f1
            EIOMatComp = trans
            If (EIOMatComp Is Nothing) Then
                Mess = "There is a null coeficient for country " + key
                Mess = Mess + "," + s1.ToString + "," + s2.ToString
                Debug.Print(Mess)
                Debugger.Break()
            End If
            ' Row 2 gets an energy multiplier, and every other row uses IOMatMul(key)(s1).
            If (s1 <> 2) Then GoTo 115
            maxen = 50
            ' With MWAIT = 0, energyweight = (EnMul·50 + 0)/50, which is just EnMul(key).
            MWAIT = AMIN(YRNOW - 1, maxen)
            pro = EnMul(key)
            val = pro * (maxen - MWAIT)
            pro = 1 * MWAIT
            trans = val + pro
            energyweight = trans / maxen
            ' A null blend is reported above, then treated as 0 here, so the row-2 result becomes
            ' 0 rather than null.
            If EIOMatComp Is Nothing Then
                EIOMatComp = 0
            End If
            f1 = 0.5
            TimeEnergyAdjust = AMIN(f1, EIOMatComp * energyweight)
            Exit Function
115:        f1 = 0.5
            ' Non-energy rows have no null guard, so a null blend is returned as null to EIOMat.
            TimeEnergyAdjust = AMIN(f1, EIOMatComp * IOMatMul(key)(s1))
        End Function

    End Class
End Module
