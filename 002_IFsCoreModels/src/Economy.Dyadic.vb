Imports ifs.data


Partial Public Module Economy

#Region "Global/Common Variables"
    
#End Region

#Region "Dyadic variables"
    
#End Region

#Region "Dyadic Methods"

    'This procedure loads the default alliance and level of return migrants
    Public Sub LoadDefDyadPars()
        Dim i As Integer
        ' Every target array must already be allocated to at least NR+1 by NR+1 (and NSec+1 for
        ' sector arrays) before this runs, or the fills below go out of range.
        Using db As New IFsForDyadicContext
            Dim qryparamsdefault = db.ParametersDefault.ToList
            ' Each row sets one value across the whole country grid. A later row with the same
            ' name overwrites an earlier one, and names not listed are ignored, so arrays without
            ' a row keep whatever they held.
            For Each par In qryparamsdefault
                Select Case par.ParameterName
                    Case "tradeexportdyadm"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'exporter
                                ' Sector slot 0 is filled as well as sectors 1 to NSec.
                                For k = 0 To NSec
                                    tradeexportdyadm(i, j, k) = par.DefaultValue
                                Next
                            Next
                        Next
                    Case "tradecostgeneral"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'exporter
                                For k = 0 To NSec
                                    tradecostgeneral(i, j, k) = par.DefaultValue
                                Next
                            Next
                        Next
                    Case "tradeelastpriceexportsdyad"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'exporter
                                For k = 0 To NSec
                                    tradeelastpriceexportsdyad(i, j, k) = par.DefaultValue
                                Next
                            Next
                        Next
                    Case "dyadtariffratem"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'exporter
                                For k = 0 To NSec
                                    dyadtariffratem(i, j, k) = par.DefaultValue
                                Next
                            Next
                        Next
                    Case "dyadtariffrateadd"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'exporter
                                For k = 0 To NSec
                                    dyadtariffrateadd(i, j, k) = par.DefaultValue
                                Next
                            Next
                        Next
                    Case "dyadtradecomplementm"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'exporter
                                For k = 0 To NSec
                                    dyadtradecomplementm(i, j, k) = par.DefaultValue
                                Next
                            Next
                        Next
                    Case "xdyadmilm" 'Since these parameters use the formal databased name, they need to be uniquely identified before use
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'exporter
                                tradeexportdyadm2(i, j, DyadType.ddyadmil) = par.DefaultValue
                            Next
                        Next
                    Case "xdyadfdim"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'exporter
                                tradeexportdyadm2(i, j, DyadType.ddyadfdi) = par.DefaultValue
                            Next
                        Next
                    Case "xdyadaidm"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'exporter
                                tradeexportdyadm2(i, j, DyadType.ddyadaid) = par.DefaultValue
                            Next
                        Next
                    Case "xdyadmigrantm"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'exporter
                                tradeexportdyadm2(i, j, DyadType.ddyadmig) = par.DefaultValue
                            Next
                        Next
                    Case "xdyadlorm"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'exporter
                                tradeexportdyadm2(i, j, DyadType.ddyadlor) = par.DefaultValue
                            Next
                        Next
                    Case "dyadalliancem"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'exporter
                                alliancem(i, j) = par.DefaultValue
                            Next
                        Next
                    Case "dyadallianceadd"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'exporter
                                allianceadd(i, j) = par.DefaultValue
                            Next
                        Next
                    Case "dyadloradd"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'exporter
                                loradd(i, j) = par.DefaultValue
                            Next
                        Next
                    Case "dyadmilmstockadd"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'exporter
                                dyadmilmstockadd(i, j) = par.DefaultValue
                            Next
                        Next
                    Case "xdyadaidadd"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'exporter
                                xdyadaidadd(i, j) = par.DefaultValue
                            Next
                        Next
                    Case "dyadigom"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'exporter
                                igom(i, j) = par.DefaultValue
                            Next
                        Next
                    Case "dyadtreatym"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'exporter
                                treatym(i, j) = par.DefaultValue
                            Next
                        Next
                    Case "dyadtradeagreementindexadd"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'exporter
                                dyadtradeagreementindexadd(i, j) = par.DefaultValue
                            Next
                        Next
                    Case "migsharenativem"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'sourcecountry
                                migsharenativem(i, j) = par.DefaultValue
                            Next
                        Next
                    Case "migdeathratesw"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'sourcecountry
                                migdeathratesw(i, j) = par.DefaultValue
                            Next
                        Next
                    Case "limit4returningmigs"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'sourcecountry
                                limit4returningmigs(i, j) = par.DefaultValue
                            Next
                        Next
                    Case "migrantsmissingm"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'sourcecountry
                                migrantsmissingm(i, j) = par.DefaultValue
                            Next
                        Next
                    Case "dyadmigforcedreturnadd"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'sourcecountry
                                dyadmigforcedreturnadd(i, j) = par.DefaultValue
                            Next
                        Next
                    Case "dyadforcedreturnlimitm"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'sourcecountry
                                dyadforcedreturnlimitm(i, j) = par.DefaultValue
                            Next
                        Next
                    Case "dyadmigvoltargetsw"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'sourcecountry
                                dyadmigvoltargetsw(i, j) = par.DefaultValue
                            Next
                        Next
                    Case "dyadforcedreturnsignal"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'sourcecountry
                                dyadforcedreturnsignal(i, j) = par.DefaultValue
                            Next
                        Next
                    Case "dyadmigrantforcedm"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'sourcecountry
                                dyadmigrantforcedm(i, j) = par.DefaultValue
                            Next
                        Next
                    Case "dyadaidexoadd"
                        For i = 1 To NR ' importer
                            For j = 1 To NR 'recipient
                                dyadaidexoadd(i, j) = par.DefaultValue
                            Next
                        Next

                End Select
            Next
        End Using

    End Sub


    'This procedure adjusts dyadic trade values to take account of totals in sector trade (XS,MS)
    Private Sub AdjustXSMS()

        ' Bilateral flows are stored in raw units and XS and MS in billions, hence the division by
        ' 1000000000.
        Dim ExportTotal, ImportTotal As Single
        Dim r, s As Integer
        For r = 1 To NR
            ' Sector 0 is skipped here because it holds the cross-sector sum.
            For s = 1 To NSec
                ExportTotal = 0
                For II As Integer = 1 To NR
                    ExportTotal += XDYAD(r, II, s)
                Next
                ' A country with no bilateral exports keeps its own XS. Otherwise XS moves part
                ' way toward the bilateral sum. For example, with XS = 10, ExportTotal = 12e9 and
                ' a weight of 0.25, the new XS is 0.75*10 + 0.25*12 = 10.5.
                If ExportTotal > 0 Then
                    XS(r, s) = (1 - bilateraltradeforwardlinksw) * XS(r, s) + bilateraltradeforwardlinksw * ExportTotal / 1000000000 'We use bilateraltradeforwardlinksw to adjust only a proportion of the trade values 
                End If
            Next
        Next
        ' Imports of r are the column sum, so XDYAD's first index is the exporter here.
        For r = 1 To NR
            For s = 1 To NSec
                ImportTotal = 0
                For ii = 1 To NR
                    ImportTotal += XDYAD(ii, r, s)
                Next
                If ImportTotal > 0 Then
                    MS(r, s) = (1 - bilateraltradeforwardlinksw) * MS(r, s) + bilateraltradeforwardlinksw * ImportTotal / 1000000000 'We use bilateraltradeforwardlinksw to adjust only a proportion of the trade values 
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Runs the sector passes first, then FDI, arms and aid. After that it rebuilds sector 0 as the
    ''' all-sector total.
    ''' </summary>
    Private Sub AdjustXDyadic(cntx As IForecastContext)
        Dim iSector, iR, iiR As Integer
        For iSector = 1 To NSec    'Loop through sectors
            ' From the third year, the pass count recorded earlier is replayed without a
            ' convergence test. This keeps the amount of rescaling the same from year to year.
            If IY > 2 Then
                For iR = 1 To iSectorCounts(iSector)
                    AdjustXSecDyadicFix(iSector)
                Next
            Else
                ' The count must be reset before the recursive call, which increments it once per
                ' pass.
                iSectorCounts(iSector) = 0
                AdjustXSecDyadic(iSector, 3000, iSectorCounts(iSector))  'Make sure exports and imports sum to XS and MS
            End If
        Next
        ' FDI and arms are not counted, so they iterate to convergence every year.
        AdjustXDyadicFDI(3000)  'Make sure exports and imports sum to XFDIFOUT and XFDIFlIN
        AdjustXDyadicArms(3000)  'Make sure exports and imports sum to XARMS and MARMS
        AdjustXSDyadicAidFix() 'Make sure no country donates more than it receives via aid 
        For ii = 1 To NR
            For iiR = 1 To NR
                ' Diagonal pairs are skipped, so their sector 0 keeps its previous value.
                If ii <> iiR Then
                    For iSector = 1 To NSec
                        ' Zeroed at the first sector so the sum does not carry over from the last
                        ' call.
                        If iSector = 1 Then XDYAD(ii, iiR, 0) = 0
                        XDYAD(ii, iiR, 0) = XDYAD(ii, iiR, 0) + XDYAD(ii, iiR, iSector)
                    Next
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' One pass scales each exporter's row to XS, then each importer's column to MS. The column
    ''' step disturbs the row totals, so passes repeat while the gap between the average row factor
    ''' and the average column factor keeps shrinking. xmDiff is the previous gap, and the first
    ''' call passes 3000 so it always runs a second check.
    ''' </summary>
    Private Sub AdjustXSecDyadic(iSector As Integer, xmDiff As Single, ByRef iSectorCount As Integer)
        'Adjusts sector trade values in proportion so that total exports and imports are equal to satisfy the requirements of this sector 
        'These totals may already have been adjusted to be consistent with domestic trade values. If we adjust trade here we do not disturb the totals
        'This may be important to ensure that on passing imports only the output is only partially satisfying the trading sector
        Dim iR, iiR As Integer
        XTOT = New Single(NR) {}
        Dim MultM, MultX As Double
        Dim nrOld As Integer
        Dim Ntot As Integer
        nrOld = NR
        MultX = 0
        Ntot = 0
        For iiR = 1 To nrOld
            For iR = 1 To nrOld
                XTOT(iiR) = XTOT(iiR) + XDYAD(iiR, iR, iSector)
            Next
        Next
        For iiR = 1 To nrOld
            If XTOT(iiR) > 0 Then
                ' MultX averages the row factors, taken before scaling, over countries with
                ' positive exports. For example, XS = 5 with a row total of 4e9 gives a factor of
                ' 5*1e9/4e9 = 1.25.
                MultX += XS(iiR, iSector) * 1000000000 / XTOT(iiR)
                Ntot += 1
            End If
            For iR = 1 To nrOld
                ' Rows with a zero total stay at zero, because scaling cannot create flows.
                If XTOT(iiR) > 0 Then XDYAD(iiR, iR, iSector) = XDYAD(iiR, iR, iSector) * XS(iiR, iSector) * 1000000000 / XTOT(iiR)
            Next
        Next
        If Ntot = 0 Then Return
        MultX = MultX / Ntot
        MTot = New Single(NR) {}
        Dim nrold2 As Integer = nrOld
        Dim i, j As Integer
        For i = 1 To nrold2
            For j = 1 To nrold2
                MTot(j) = MTot(j) + XDYAD(i, j, iSector)
            Next
        Next
        MultM = 0
        Ntot = 0
        ' MultM is the same average, but over import columns, using the totals after the row step.
        For i = 1 To nrold2
            If MTot(i) > 0 Then
                MultM += MS(i, iSector) * 1000000000 / MTot(i)
                Ntot += 1
            End If
            For j = 1 To nrold2
                If MTot(j) > 0 Then XDYAD(i, j, iSector) = XDYAD(i, j, iSector) * MS(j, iSector) * 1000000000 / MTot(j) 'Check that this disproportionately gives
                'added exports to countries that demand imports and imports to those that supply exports. If that is indeed the case we may need to do an iterative process 
                'of dividing it by the current import demand and multiplying by the export supply and checking that they are the same or at least nearly so.
            Next
        Next
        MultM = MultM / Ntot

        ' Counted before the exit tests, so the count includes the final pass.
        iSectorCount += 1
        ' Stops when both average factors are within 1% of 1, meaning totals already match XS and
        ' MS.
        If ((MultX > 0.99 AndAlso MultX < 1.01) AndAlso (MultM > 0.99 AndAlso MultM < 1.01)) Then Return
        ' Stops when the gap did not narrow from the previous pass. Each further pass adds one
        ' level of recursion.
        If Math.Abs(MultX - MultM) >= xmDiff Then Return
        AdjustXSecDyadic(iSector, CSng(Math.Abs(MultX - MultM)), iSectorCount)
    End Sub
    ''' <summary>
    ''' One pass of the same row and then column scaling, with no convergence test. The caller
    ''' decides how many passes to run.
    ''' </summary>
    Private Sub AdjustXSecDyadicFix(iSector As Integer)
        'Adjusts sector trade values in proportion so that total exports and imports are equal to satisfy the requirements of this sector 
        'These totals may already have been adjusted to be consistent with domestic trade values. If we adjust trade here we do not disturb the totals
        'This may be important to ensure that on passing imports only the output is only partially satisfying the trading sector
        XTOT = New Single(NR) {}
        Dim nrold2 As Integer = NR
        For ii = 1 To nrold2
            For j = 1 To nrold2
                XTOT(ii) = XTOT(ii) + XDYAD(ii, j, iSector)
            Next
        Next
        For ii = 1 To nrold2
            For j = 1 To nrold2
                If XTOT(ii) > 0 Then XDYAD(ii, j, iSector) = XDYAD(ii, j, iSector) * XS(ii, iSector) * 1000000000 / XTOT(ii)
            Next
        Next
        MTot = New Single(NR) {}
        For ii = 1 To nrold2
            For j = 1 To nrold2
                MTot(j) = MTot(j) + XDYAD(ii, j, iSector)
            Next
        Next
        For ii = 1 To nrold2
            For j = 1 To nrold2
                If MTot(j) > 0 Then XDYAD(ii, j, iSector) = XDYAD(ii, j, iSector) * MS(j, iSector) * 1000000000 / MTot(j) 'Check that this disproportionately gives
            Next
        Next
    End Sub
    ''' <summary>
    ''' Same scheme as AdjustXSecDyadic, applied to the FDI slice of XDYAD2, with XFDIFOUT as the
    ''' row targets and XFDIFIN as the column targets.
    ''' </summary>
    Private Sub AdjustXDyadicFDI(xmDiff As Single)
        'Adjusts sector trade values in proportion so that total exports and imports are equal to satisfy the requirements of this sector 
        'These totals may already have been adjusted to be consistent with domestic trade values. If we adjust trade here we do not disturb the totals
        'This may be important to ensure that on passing imports only the output is only partially satisfying the trading sector
        Dim iR, iiR As Integer
        ' Reallocated here, so any sector totals from an earlier call are lost.
        XTOT = New Single(NR) {}
        Dim MultM, MultX As Double
        Dim nrOld As Integer
        Dim Ntot As Integer
        nrOld = NR
        MultX = 0
        Ntot = 0
        For iiR = 1 To nrOld
            For iR = 1 To nrOld
                XTOT(iiR) = XTOT(iiR) + XDYAD2(iiR, iR, DyadType.ddyadfdi)
            Next
        Next
        For iiR = 1 To nrOld
            If XTOT(iiR) > 0 Then
                MultX += XFDIFOUT(iiR) * 1000000000 / XTOT(iiR)
                Ntot += 1
            End If
            For iR = 1 To nrOld
                If XTOT(iiR) > 0 Then XDYAD2(iiR, iR, DyadType.ddyadfdi) = XDYAD2(iiR, iR, DyadType.ddyadfdi) * XFDIFOUT(iiR) * 1000000000 / XTOT(iiR)
            Next
        Next
        If Ntot = 0 Then Return
        MultX = MultX / Ntot
        MTot = New Single(NR) {}
        Dim nrold2 As Integer = nrOld
        Dim i, j As Integer
        For i = 1 To nrold2
            For j = 1 To nrold2
                MTot(j) = MTot(j) + XDYAD2(i, j, DyadType.ddyadfdi)
            Next
        Next
        MultM = 0
        Ntot = 0
        For i = 1 To nrold2
            If MTot(i) > 0 Then
                MultM += XFDIFIN(i) * 1000000000 / MTot(i)
                Ntot += 1
            End If
            For j = 1 To nrold2
                If MTot(j) > 0 Then XDYAD2(i, j, DyadType.ddyadfdi) = XDYAD2(i, j, DyadType.ddyadfdi) * XFDIFIN(j) * 1000000000 / MTot(j) 'Check that this disproportionately gives
                'added exports to countries that demand imports and imports to those that supply exports. If that is indeed the case we may need to do an iterative process 
                'of dividing it by the current import demand and multiplying by the export supply and checking that they are the same or at least nearly so.
            Next
        Next
        MultM = MultM / Ntot
        ' Also stops unless the gap shrank by more than 0.01. For example, a previous gap of 0.5
        ' and a new gap of 0.495 gives -0.005, which stops the passes.
        If ((MultX > 0.99 AndAlso MultX < 1.01 AndAlso MultM > 0.99 AndAlso MultM < 1.01) OrElse Math.Abs(MultX - MultM) - xmDiff >= -0.01) Then Return
        AdjustXDyadicFDI(CSng(Math.Abs(MultX - MultM)))
    End Sub
    ''' <summary>
    ''' Same scheme as AdjustXDyadicFDI, applied to the arms slice, with XARMS as the row targets
    ''' and MARMS as the column targets.
    ''' </summary>
    Private Sub AdjustXDyadicArms(xmDiff As Single)
        'Adjusts sector trade values in proportion so that total exports and imports are equal to satisfy the requirements of this sector 
        'These totals may already have been adjusted to be consistent with domestic trade values. If we adjust trade here we do not disturb the totals
        'This may be important to ensure that on passing imports only the output is only partially satisfying the trading sector
        Dim iR, iiR As Integer
        XTOT = New Single(NR) {}
        Dim MultM, MultX As Double
        Dim nrOld As Integer
        Dim Ntot As Integer
        nrOld = NR
        MultX = 0
        Ntot = 0
        For iiR = 1 To nrOld
            For iR = 1 To nrOld
                XTOT(iiR) = XTOT(iiR) + XDYAD2(iiR, iR, DyadType.ddyadmil)
            Next
        Next
        For iiR = 1 To nrOld
            If XTOT(iiR) > 0 Then
                MultX += XARMS(iiR) * 1000000000 / XTOT(iiR)
                Ntot += 1
            End If
            For iR = 1 To nrOld
                If XTOT(iiR) > 0 Then XDYAD2(iiR, iR, DyadType.ddyadmil) = XDYAD2(iiR, iR, DyadType.ddyadmil) * XARMS(iiR) * 1000000000 / XTOT(iiR)
            Next
        Next
        If Ntot = 0 Then Return
        MultX = MultX / Ntot
        MTot = New Single(NR) {}
        Dim nrold2 As Integer = nrOld
        Dim i, j As Integer
        For i = 1 To nrold2
            For j = 1 To nrold2
                MTot(j) = MTot(j) + XDYAD2(i, j, DyadType.ddyadmil)
            Next
        Next
        MultM = 0
        Ntot = 0
        For i = 1 To nrold2
            If MTot(i) > 0 Then
                MultM += MARMS(i) * 1000000000 / MTot(i)
                Ntot += 1
            End If
            For j = 1 To nrold2
                If MTot(j) > 0 Then XDYAD2(i, j, DyadType.ddyadmil) = XDYAD2(i, j, DyadType.ddyadmil) * MARMS(j) * 1000000000 / MTot(j) 'Check that this disproportionately gives
                'added exports to countries that demand imports and imports to those that supply exports. If that is indeed the case we may need to do an iterative process 
                'of dividing it by the current import demand and multiplying by the export supply and checking that they are the same or at least nearly so.
            Next
        Next
        MultM = MultM / Ntot
        ' Same exit rule as FDI: the gap must shrink by more than 0.01 for another pass to run.
        If ((MultX > 0.99 AndAlso MultX < 1.01 AndAlso MultM > 0.99 AndAlso MultM < 1.01) OrElse Math.Abs(MultX - MultM) - xmDiff >= -0.01) Then Return
        AdjustXDyadicArms(CSng(Math.Abs(MultX - MultM)))
    End Sub


#End Region

End Module
