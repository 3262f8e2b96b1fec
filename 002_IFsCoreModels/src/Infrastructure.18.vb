' Builds per-region infrastructure indices from region series reached through the rebuild context
' and then stores a set of series back into that context. It works in five passes, each needing
' the one before. First it zeroes the shared mean and SD accumulators. Then, for each region, it
' fills log-transformed component arrays and sums them. Next it turns the sums into means, a
' second pass over the regions turns them into population standard deviations, and a last pass
' combines weighted z-scores into the transport, electricity, water-sanitation and ICT-z indices,
' plus a 0–100 ICT index. Results live in class-level arrays and dictionaries, not in locals or
' return values.
Partial Public Module Infrastructure

    'INFRA
    Partial Public Class INFRAAggregator
        Inherits DefaultSumAggregator


        ' --- pre-process drivers
        <ExportsAsset("cINFRAINVESTNEW"), ExportsAsset("cINFRAINVESTMAINT"), ExportsAsset("CInfraElecAccTotal"),
         ExportsAsset("cINFRAROADPAVEDCOST"), ExportsAsset("cINFRAROADUNPAVEDCOST"), ExportsAsset("cINFRAELECGENCOST"),
         ExportsAsset("cSANITATIONCOST"), ExportsAsset("cWATSAFECOST"), ExportsAsset("cINFRATELECOST"),
         ExportsAsset("cICTMOBILCOST"), ExportsAsset("cICTBROADCOST"), ExportsAsset("cICTBROADMOBILCOST"),
         ExportsAsset("cLANDIRCOST"), ExportsAsset("cWATWASTETREATCOST"), ExportsAsset("cSANITATIONIMPCOST"),
         ExportsAsset("cWATSAFEIMPCOST"), ExportsAsset("cINFRAELECACCRURALCOST"), ExportsAsset("cINFRAELECACCURBANCOST"),
         ExportsAsset("CSANITATION1"), ExportsAsset("CWATSAFE3")>
        Private Sub PreProcessInfraIndices(cntx As IFs.Data.IRebuildFacade)

            'infrastructure index components
            For i As Integer = 1 To cntx.NInfraIndexTradComp
                ' These mean and SD arrays are not local, so they are zeroed here; otherwise sums
                ' from an earlier call would be added to this one.
                INFRAINDTRADCOMPMEANI(i) = 0
                INFRAINDTRADCOMPSDI(i) = 0
            Next
            For i As Integer = 1 To cntx.NInfraIndexICTComp
                INFRAINDICTZCOMPMEANI(i) = 0
                INFRAINDICTZCOMPSDI(i) = 0
            Next
            For i As Integer = 1 To cntx.NInfraIndTranComp
                INFRAINDTRANCOMPMEANI(i) = 0
                INFRAINDTRANCOMPSDI(i) = 0
            Next
            For i As Integer = 1 To cntx.NInfraIndElecComp
                INFRAINDELECCOMPMEANI(i) = 0
                INFRAINDELECCOMPSDI(i) = 0
            Next
            For i As Integer = 1 To cntx.NInfraIndWatSanComp
                INFRAINDWATSANCOMPMEANI(i) = 0
                INFRAINDWATSANCOMPSDI(i) = 0
            Next

            ' for average mobile and fixed lines calculation
            Dim cbroad As Single = 0
            Dim ctele As Single = 0
            Dim cmobi As Single = 0
            For Each r As String In cntx.Regionalization.Keys
                ' A non-positive CPOP ends the method at once. Regions handled before it keep
                ' their added entries, no means or SDs are computed, and none of the Store calls
                ' at the end run.
                If CPOP.Item(r) <= 0 Then
                    Debug.Print("Population cannot be 0 or negative")
                    Return
                End If
                '1. TRANSPORT
                CInfraIndTranComp.Add(r, New Single?(4) {})
                ' Each component array is declared with upper bound 4, so slots 0 to 4 exist; only
                ' slots 1 to 4 are used because every loop is 1-based. NInfraIndTranComp must
                ' therefore be at most 4. Example: CRoadDens 0.5, CLandArea 1000, CPOP 50 gives
                ' 10, and ln 10 ≈ 2.30.
                CInfraIndTranComp.Item(r)(1) = Math.Log(CRoadDens.Item(r) * CLandArea.Item(r) / CPOP.Item(r))
                CInfraIndTranComp.Item(r)(2) = Math.Log(CRoadDens.Item(r))
                ' AMAX raises zero or negative inputs to 0.0001 so the log stays finite; a zero
                ' input becomes ln 0.0001 ≈ −9.21.
                CInfraIndTranComp.Item(r)(3) = Math.Log(AMAX(0.0001, CRoadRAI.Item(r)))
                CInfraIndTranComp.Item(r)(4) = Math.Log(AMAX(0.0001, cInfraRoadPavedPcnt.Item(r)))

                For j As Integer = 1 To cntx.NInfraIndTranComp
                    INFRAINDTRANCOMPMEANI(j) += CInfraIndTranComp.Item(r)(j)
                Next

                '1.1 ELECTRICITY
                CInfraIndElecComp.Add(r, New Single?(4) {})
                ' This slot and slot 4 have no 0.0001 floor, so CInfraElecGenCap and
                ' CEnElecShrEnDem must be positive for the log to be finite.
                CInfraIndElecComp.Item(r)(1) = Math.Log(CInfraElecGenCap.Item(r))
                CInfraIndElecComp.Item(r)(2) = Math.Log(AMAX(0.0001, CInfraElecAccTotal.Item(r)))
                ' The value 91 − CINFRAELECTRANLOSS is clamped into 1..88 before the log. A loss
                ' of 10 gives 81 (ln ≈ 4.39), a loss of 0 is capped at 88, and a loss of 95 is
                ' raised to 1, giving ln 1 = 0.
                CInfraIndElecComp.Item(r)(3) = Math.Log(Amin(88, AMAX(1, 91 - CINFRAELECTRANLOSS.Item(r))))
                CInfraIndElecComp.Item(r)(4) = Math.Log(CEnElecShrEnDem.Item(r))

                For j As Integer = 1 To cntx.NInfraIndElecComp
                    INFRAINDELECCOMPMEANI(j) += CInfraIndElecComp.Item(r)(j)
                Next

                '1.2 WATER&SANITATION
                CInfraIndWatSanComp.Add(r, New Single?(3) {})
                Dim cwater, csanit As Single?
                If watsafenewsw = 1 And watsafefwdsw = 1 Then
                    cwater = CWATERHH(5, 3).Item(r)
                    csanit = CSANITHH(5, 3).Item(r)
                Else
                    cwater = CWATSAFE3.Item(r)
                    csanit = CSANITATION3.Item(r)
                End If
                CInfraIndWatSanComp.Item(r)(1) = Math.Log(AMAX(0.0001, cwater))
                CInfraIndWatSanComp.Item(r)(2) = Math.Log(AMAX(0.0001, csanit))
                CInfraIndWatSanComp.Item(r)(3) = Math.Log(AMAX(0.0001, CWATWASTETREAT.Item(r)))
                For j As Integer = 1 To cntx.NInfraIndWatSanComp
                    INFRAINDWATSANCOMPMEANI(j) += CInfraIndWatSanComp.Item(r)(j)
                Next

                ' INFRASTRUCTURE FACTORS
                '3.1.1. tranportation and telecommunication component
                CLNCompPerPop.Add(r, New Single?(9) {})
                ' This is the same ratio as transport slot 1, divided by another 1000, so it is
                ' always ln 1000 ≈ 6.91 lower. With the numbers above, 10 / 1000 = 0.01 and ln
                ' 0.01 ≈ −4.61.
                CLNCompPerPop.Item(r)(1) = Math.Log((CRoadDens.Item(r) * CLandArea.Item(r)) / CPOP.Item(r) / 1000)           'A: paved roads in km (per 1 000 inhabitants)                           - IFs
                INFRAINDTRADCOMPMEANI(1) += CLNCompPerPop.Item(r)(1)

                ' This is the same value as electricity slot 1, so it also needs CInfraElecGenCap
                ' above zero.
                CLNCompPerPop.Item(r)(2) = Math.Log(CInfraElecGenCap.Item(r))                                                  '?                                                                      - WB
                INFRAINDTRADCOMPMEANI(2) += CLNCompPerPop.Item(r)(2)

                ' The floored percentage is divided by 100 before the log, so 50 becomes 0.5 and
                ' ln 0.5 ≈ −0.69. Any value up to 100 gives a log of zero or less.
                CLNCompPerPop.Item(r)(3) = Math.Log(AMAX(0.0001, CInfraElecAccTotal.Item(r)) / 100)                      'B: total electricity access (in % of total pop)                        - WB
                INFRAINDTRADCOMPMEANI(3) += CLNCompPerPop.Item(r)(3)

                'INFRA_IND_TRAD_COMP_i(4)
                If watsafenewsw = 1 And watsafefwdsw = 1 Then
                    CLNCompPerPop.Item(r)(4) = Math.Log(AMAX(0.0001, CWATERHH(5, 3).Item(r)) / 100)    'C: water safety norms by piped water (wSafeIFs) (in % of total pop)     - IFs
                    CLNCompPerPop.Item(r)(5) = Math.Log(AMAX(0.0001, CSANITHH(5, 3).Item(r)) / 100)    'D: sanitation level norms (sanitmod000) (in % of total pop)            - IFs
                Else
                    CLNCompPerPop.Item(r)(4) = Math.Log(AMAX(0.0001, CWATSAFE3.Item(r)) / 100)         'C: water safety norms by piped water (wSafeIFs) (in % of total pop)     - IFs
                    CLNCompPerPop.Item(r)(5) = Math.Log(AMAX(0.0001, CSANITATION3.Item(r)) / 100)      'D: sanitation level norms (sanitmod000) (in % of total pop)            - IFs
                End If
                ' Both branches fill slots 4 and 5, so these sums run once per region whichever
                ' source was chosen.
                INFRAINDTRADCOMPMEANI(4) += CLNCompPerPop.Item(r)(4)
                INFRAINDTRADCOMPMEANI(5) += CLNCompPerPop.Item(r)(5)

                'CLNCompPerPop.Item(r)(4) = Math.Log(AMAX(0.0001, CWATSAFE3.Item(r)) / 100)         '' 'C: water safety norms by piped water (wSafeIFs) (in % of total pop)     - IFs
                'INFRAINDTRADCOMPMEANI(4) += CLNCompPerPop.Item(r)(4)

                'CLNCompPerPop.Item(r)(5) = Math.Log(AMAX(0.0001, CSANITATION3.Item(r)) / 100)      '' 'D: sanitation level norms (sanitmod000) (in % of total pop)            - IFs
                'INFRAINDTRADCOMPMEANI(5) += CLNCompPerPop.Item(r)(5)

                'INFRA_IND_TRAD_COMP_i(6)
                CLNCompPerPop.Item(r)(6) = Math.Log(AMAX(0.0001, CTeleDens.Item(r)) / 100)          'E: teledensity (in % of population)                                    - ITU
                INFRAINDTRADCOMPMEANI(6) += CLNCompPerPop.Item(r)(6)

                '3.1.2. ict component
                CInfraIndICTZComp.Add(r, New Single?(4) {})

                CInfraIndICTZComp.Item(r)(1) = CLNCompPerPop.Item(r)(6) 'P8
                INFRAINDICTZCOMPMEANI(1) += CInfraIndICTZComp.Item(r)(1)

                ' Slot 7 feeds both ICT-z slot 2 and traditional mean 7. Slots 8 and 9 feed only
                ' the ICT-z means.
                CLNCompPerPop.Item(r)(7) = Math.Log(AMAX(0.0001, CBroadband.Item(r)) / 100)
                CInfraIndICTZComp.Item(r)(2) = CLNCompPerPop.Item(r)(7)
                INFRAINDICTZCOMPMEANI(2) += CInfraIndICTZComp.Item(r)(2)
                INFRAINDTRADCOMPMEANI(7) += CLNCompPerPop.Item(r)(7)

                ' CMobil is capped at 100 before the division, so any value of 100 or more gives
                ' ln 1 = 0.
                CLNCompPerPop.Item(r)(8) = Math.Log(AMAX(0.0001, Amin(CMobil.Item(r), 100)) / 100)
                CInfraIndICTZComp.Item(r)(3) = CLNCompPerPop.Item(r)(8) 'P9
                INFRAINDICTZCOMPMEANI(3) += CInfraIndICTZComp.Item(r)(3)
                CLNCompPerPop.Item(r)(9) = Math.Log(AMAX(0.0001, CBroadMobil.Item(r)) / 100) 'P10
                cbroad = cbroad + CBroadMobil.Item(r)
                ctele = ctele + CBroadband.Item(r)
                cmobi = cmobi + CMobil.Item(r)
                CInfraIndICTZComp.Item(r)(4) = CLNCompPerPop.Item(r)(9) 'P10
                INFRAINDICTZCOMPMEANI(4) += CInfraIndICTZComp.Item(r)(4)

                '3.2.3 Indicator (ict)
                CInfraICTIndComp.Add(r, New Single?(4) {})

                ' Each raw ICT indicator is clamped to 0..100 so all four share one scale.
                CInfraICTIndComp.Item(r)(1) = Amin(100, AMAX(0, CTeleDens.Item(r)))
                CInfraICTIndComp.Item(r)(2) = Amin(100, AMAX(0, CBroadband.Item(r)))
                ' The value is clamped to 0..150 and scaled by 2/3, which maps 150 to 100; 120
                ' becomes 80.
                CInfraICTIndComp.Item(r)(3) = Amin(150, AMAX(0, CMobil.Item(r))) * 2 / 3
                CInfraICTIndComp.Item(r)(4) = Amin(150, AMAX(0, CBroadMobil.Item(r))) * 2 / 3

            Next

            For i As Integer = 1 To cntx.NInfraIndexTradComp
                ' Dividing by the region count gives the plain mean. With no regions the sums are
                ' 0 and Single 0/0 gives NaN.
                INFRAINDTRADCOMPMEANI(i) = INFRAINDTRADCOMPMEANI(i) / cntx.Regionalization.Count
            Next
            For i As Integer = 1 To cntx.NInfraIndexICTComp
                INFRAINDICTZCOMPMEANI(i) = INFRAINDICTZCOMPMEANI(i) / cntx.Regionalization.Count
            Next
            For i As Integer = 1 To cntx.NInfraIndTranComp
                INFRAINDTRANCOMPMEANI(i) = INFRAINDTRANCOMPMEANI(i) / cntx.Regionalization.Count
            Next
            For i As Integer = 1 To cntx.NInfraIndElecComp
                INFRAINDELECCOMPMEANI(i) = INFRAINDELECCOMPMEANI(i) / cntx.Regionalization.Count
            Next
            For i As Integer = 1 To cntx.NInfraIndWatSanComp
                INFRAINDWATSANCOMPMEANI(i) = INFRAINDWATSANCOMPMEANI(i) / cntx.Regionalization.Count
            Next

            For Each r As String In cntx.Regionalization.Keys
                For i As Integer = 1 To cntx.NInfraIndexTradComp
                    ' This pass sums squared deviations from the finished means, so it must run
                    ' after the division loops above.
                    INFRAINDTRADCOMPSDI(i) += Math.Pow((CLNCompPerPop.Item(r)(i) - INFRAINDTRADCOMPMEANI(i)), 2)
                Next
                For i As Integer = 1 To cntx.NInfraIndexICTComp
                    INFRAINDICTZCOMPSDI(i) += Math.Pow((CInfraIndICTZComp.Item(r)(i) - INFRAINDICTZCOMPMEANI(i)), 2)
                Next
                ' When a raw total is zero, the matching ICT-z SD slot is reset after every
                ' region's addition, so it ends at 0. Pairs: cbroad with slot 4, ctele with slot
                ' 2, cmobi with slot 3.
                If cbroad = 0 Then INFRAINDICTZCOMPSDI(4) = 0
                If ctele = 0 Then INFRAINDICTZCOMPSDI(2) = 0
                If cmobi = 0 Then INFRAINDICTZCOMPSDI(3) = 0
                For i As Integer = 1 To cntx.NInfraIndTranComp
                    INFRAINDTRANCOMPSDI(i) += Math.Pow((CInfraIndTranComp.Item(r)(i) - INFRAINDTRANCOMPMEANI(i)), 2)
                Next
                For i As Integer = 1 To cntx.NInfraIndElecComp
                    INFRAINDELECCOMPSDI(i) += Math.Pow((CInfraIndElecComp.Item(r)(i) - INFRAINDELECCOMPMEANI(i)), 2)
                Next
                For i As Integer = 1 To cntx.NInfraIndWatSanComp
                    INFRAINDWATSANCOMPSDI(i) += Math.Pow((CInfraIndWatSanComp.Item(r)(i) - INFRAINDWATSANCOMPMEANI(i)), 2)
                Next
            Next

            For i As Integer = 1 To cntx.NInfraIndexTradComp
                ' The sum is divided by N, not N − 1, to give the population SD. For values 1 and
                ' 3 the mean is 2, the squared deviations add to 2, and sqrt(2/2) = 1.
                INFRAINDTRADCOMPSDI(i) = Math.Sqrt(INFRAINDTRADCOMPSDI(i) / cntx.Regionalization.Count)
            Next
            For i As Integer = 1 To cntx.NInfraIndexICTComp
                INFRAINDICTZCOMPSDI(i) = Math.Sqrt(INFRAINDICTZCOMPSDI(i) / cntx.Regionalization.Count)
            Next
            For i As Integer = 1 To cntx.NInfraIndTranComp
                INFRAINDTRANCOMPSDI(i) = Math.Sqrt(INFRAINDTRANCOMPSDI(i) / cntx.Regionalization.Count)
            Next
            For i As Integer = 1 To cntx.NInfraIndElecComp
                INFRAINDELECCOMPSDI(i) = Math.Sqrt(INFRAINDELECCOMPSDI(i) / cntx.Regionalization.Count)
            Next
            For i As Integer = 1 To cntx.NInfraIndWatSanComp
                INFRAINDWATSANCOMPSDI(i) = Math.Sqrt(INFRAINDWATSANCOMPSDI(i) / cntx.Regionalization.Count)
            Next

            ' weights for indexes
            Dim Tradweight, Ictweight, IctWeightz, Tranweight, Eleweight, WatSanweight As Single
            ' Each group weight is the reciprocal of the sum of its component weights. Multiplying
            ' a component weight by it normalizes the weights so they sum to 1: weights 1, 1, 2
            ' give 1/4, so the effective weights are 0.25, 0.25, 0.5. A zero sum makes the
            ' reciprocal +Infinity.
            Tradweight = 0
            For i As Integer = 1 To cntx.NInfraIndexTradComp
                Tradweight = Tradweight + infraindtradcompwt(i)
            Next
            Tradweight = 1 / Tradweight

            Ictweight = 0
            For i As Integer = 1 To cntx.NInfraIndexICTComp
                Ictweight = Ictweight + infraindictcompwt(i)
            Next
            Ictweight = 1 / Ictweight

            ' The ICT z-index uses its own weight array, infraindictzcompwt, and its own
            ' normalizer. The raw ICT index above uses infraindictcompwt, though both loop over
            ' NInfraIndexICTComp.
            IctWeightz = 0
            For i As Integer = 1 To cntx.NInfraIndexICTComp
                IctWeightz = IctWeightz + infraindictzcompwt(i)
            Next
            IctWeightz = 1 / IctWeightz

            Tranweight = 0
            For i As Integer = 1 To cntx.NInfraIndTranComp
                Tranweight = Tranweight + infraindtrancompwt(i)
            Next
            Tranweight = 1 / Tranweight

            Eleweight = 0
            For i As Integer = 1 To cntx.NInfraIndElecComp
                Eleweight = Eleweight + infraindeleccompwt(i)
            Next
            Eleweight = 1 / Eleweight

            WatSanweight = 0
            For i As Integer = 1 To cntx.NInfraIndWatSanComp
                WatSanweight = WatSanweight + infraindwatsancompwt(i)
            Next
            WatSanweight = 1 / WatSanweight

            Dim INFRAINDICT1 As Single?
            For Each r As String In cntx.Regionalization.Keys
                CINFRAINDICT.Add(r, 0)
                '3.2.3. ict index
                For i As Integer = 1 To cntx.NInfraIndexICTComp
                    ' This sums normalized weights times the 0–100 indicators, so with
                    ' non-negative weights the result is a weighted average within 0..100.
                    CINFRAINDICT.Item(r) = CINFRAINDICT.Item(r) +
                    Ictweight * infraindictcompwt(i) * CInfraICTIndComp.Item(r)(i)
                Next

                CINFRAINDICTZ.Item(r) = 0
                '3.2.3. ict z-index
                For i As Integer = 1 To cntx.NInfraIndexICTComp
                    If INFRAINDICTZCOMPSDI(i) = 0 Then
                        INFRAINDICT1 = 0
                    Else
                        ' This is a standard z-score: a value of −0.5 with mean −1 and SD 0.25
                        ' gives 2.
                        INFRAINDICT1 = (CInfraIndICTZComp.Item(r)(i) - INFRAINDICTZCOMPMEANI(i)) / INFRAINDICTZCOMPSDI(i)
                    End If
                    CINFRAINDICTZ.Item(r) = CINFRAINDICTZ.Item(r) + IctWeightz * infraindictzcompwt(i) * INFRAINDICT1
                Next

                CINFRAINDTRAN.Add(r, 0)
                '3.2.1. transportation index
                For i As Integer = 1 To cntx.NInfraIndTranComp
                    If INFRAINDTRANCOMPSDI(i) = 0 Then
                        INFRAINDICT1 = 0
                    Else
                        INFRAINDICT1 = (CInfraIndTranComp.Item(r)(i) - INFRAINDTRANCOMPMEANI(i)) / INFRAINDTRANCOMPSDI(i)
                    End If
                    CINFRAINDTRAN.Item(r) = CINFRAINDTRAN.Item(r) + Tranweight * infraindtrancompwt(i) * INFRAINDICT1
                Next


                CINFRAINDELEC.Add(r, 0)
                '3.2.2. electricity index
                For i As Integer = 1 To cntx.NInfraIndElecComp
                    If INFRAINDELECCOMPSDI(i) = 0 Then
                        INFRAINDICT1 = 0
                    Else
                        INFRAINDICT1 = (CInfraIndElecComp.Item(r)(i) - INFRAINDELECCOMPMEANI(i)) / INFRAINDELECCOMPSDI(i)
                    End If
                    CINFRAINDELEC.Item(r) = CINFRAINDELEC.Item(r) + Eleweight * infraindeleccompwt(i) * INFRAINDICT1
                Next

                CINFRAINDWATSAN.Add(r, 0)
                '3.2.4. water & sanitation index
                For i As Integer = 1 To cntx.NInfraIndWatSanComp
                    If INFRAINDWATSANCOMPSDI(i) = 0 Then
                        INFRAINDICT1 = 0
                    Else
                        INFRAINDICT1 = (CInfraIndWatSanComp.Item(r)(i) - INFRAINDWATSANCOMPMEANI(i)) / INFRAINDWATSANCOMPSDI(i)
                    End If
                    CINFRAINDWATSAN.Item(r) = CINFRAINDWATSAN.Item(r) + WatSanweight * infraindwatsancompwt(i) * INFRAINDICT1
                Next

                ' The combined value is the unweighted mean of the transport, electricity and
                ' water-sanitation z-indices only; neither ICT index is part of it.
                CINFRAINDTRAD.Item(r) = (CINFRAINDTRAN.Item(r) + CINFRAINDELEC.Item(r) + CINFRAINDWATSAN.Item(r)) / 3
            Next

            ' These Store calls run only when the region loop finished without the early return.
            ' Each stores a series under its own NameOf name; this method reads none of them.
            cntx.Store(NameOf(cINFRAINVESTNEW), cINFRAINVESTNEW)
            cntx.Store(NameOf(cINFRAINVESTMAINT), cINFRAINVESTMAINT)
            cntx.Store(NameOf(CInfraElecAccTotal), CInfraElecAccTotal)

            cntx.Store(NameOf(cINFRAROADPAVEDCOST), cINFRAROADPAVEDCOST)
            cntx.Store(NameOf(cINFRAROADUNPAVEDCOST), cINFRAROADUNPAVEDCOST)
            cntx.Store(NameOf(cINFRAELECGENCOST), cINFRAELECGENCOST)
            cntx.Store(NameOf(cSANITATIONCOST), cSANITATIONCOST)
            cntx.Store(NameOf(cWATSAFECOST), cWATSAFECOST)
            cntx.Store(NameOf(cINFRATELECOST), cINFRATELECOST)
            cntx.Store(NameOf(cICTMOBILCOST), cICTMOBILCOST)
            cntx.Store(NameOf(cICTBROADCOST), cICTBROADCOST)
            cntx.Store(NameOf(cICTBROADMOBILCOST), cICTBROADMOBILCOST)
            cntx.Store(NameOf(cLANDIRCOST), cLANDIRCOST)
            cntx.Store(NameOf(cWATWASTETREATCOST), cWATWASTETREATCOST)
            cntx.Store(NameOf(cSANITATIONIMPCOST), cSANITATIONIMPCOST)
            cntx.Store(NameOf(cWATSAFEIMPCOST), cWATSAFEIMPCOST)
            cntx.Store(NameOf(cINFRAELECACCRURALCOST), cINFRAELECACCRURALCOST)
            cntx.Store(NameOf(cINFRAELECACCURBANCOST), cINFRAELECACCURBANCOST)

            cntx.Store(NameOf(CSANITATION1), CSANITATION1)

            cntx.Store(NameOf(CLandIrAreaEquip), CLandIrAreaEquip)

            cntx.Store(NameOf(CWATSAFE3), CWATSAFE3)
        End Sub

    End Class


End Module
