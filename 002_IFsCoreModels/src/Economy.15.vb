' Advances the bilateral (dyadic) part of the economic model by one year and writes the result to
' the dyadic SQLite work database. Each sector's bilateral exports come from an AnalFunc gravity
' equation, applied as the ratio of this year's to last year's gravity value, times last year's
' saved flow. Trade-cost shifts, partner rankings, military, FDI, aid, IGO, alliance and treaty
' links follow. S-prefixed arrays hold the saved prior-year values, and they are refreshed before
' the scenario multipliers are applied. For every year after the first, existing rows for the year
' are deleted, all arrays are bulk inserted, and ifsEcoDyadic1AllYears runs last.
Imports System.IO
Imports System.Data.Common
Imports IFs.Data
Imports Microsoft.EntityFrameworkCore
Imports NLog

Partial Public Module Economy

#Region "ifs Economic Dyadic Trade Module"

    ''' <summary>
    ''' Runs once per year after the first year; it reads and rewrites many module-level arrays, so
    ''' the order of the blocks below matters.
    ''' </summary>
    Public Sub ifsEcoDyadic1AllButFirstYear(context As IFs.Data.IForecastContext)
        Dim x As Object

        Dim RSD As Double
        Dim STAT As Double
        Dim TEMPF As Single
        Dim C As Single
        Dim e As Single
        Dim f As Boolean
        Dim contig1 As Integer
        Dim iGDPPCP As Single
        Dim iDEMOCPOLITY As Single

        ' Exits before any state changes when the dyadic work database file is absent or the
        ' bilateral switch is not positive; in that case the global fund is not reset either.
        If Not File.Exists(context.PutFdrvRun & "IFsForDyadicWork.db") OrElse Not DeclareVars.bilateralsw > 0 Then Exit Sub

        'Set global fund to accumulated value
        GLOBALFUND = GLOBALFUNDCUM
        ' GLOBALFUND starts from the amount accumulated since the last call, and the accumulator
        ' restarts at zero; tariff revenue is added to GLOBALFUND further down.
        GLOBALFUNDCUM = 0

        Dim i As Integer
        Dim ig As Integer
        Dim ir As Integer
        Dim iv As Integer
        Dim ic As Integer

        Dim cmd As Double
        Dim dkl As Double

        ' Set up Tariff and Trade Complement Arrays for T+1
        ReDim DYADTARIFFRATE(Commons.NR, Commons.NR, Commons.NSec)

        ' Tariff rate equals saved rate times scenario multiplier plus scenario addition; e.g. 10
        ' * 0.5 + 2 = 7. ReDim without Preserve clears the array first, so slot 0 starts at zero.
        For ir = 1 To Commons.NR
            For ig = 1 To Commons.NR
                For iv = 1 To Commons.NSec
                    DYADTARIFFRATE(ir, ig, iv) = SDYADTARIFFRATE(ir, ig, iv) * dyadtariffratem(ir, ig, iv)
                    DYADTARIFFRATE(ir, ig, iv) = DYADTARIFFRATE(ir, ig, iv) + dyadtariffrateadd(ir, ig, iv)
                Next
            Next
        Next

        ' Trade complementarity takes only a multiplier; it has no additive term.
        For ir = 1 To Commons.NR
            For ig = 1 To Commons.NR
                For iv = 1 To Commons.NSec
                    DYADTRADECOMPLEMENT(ir, ig, iv) = SDYADTRADECOMPLEMENT(ir, ig, iv) * dyadtradecomplementm(ir, ig, iv)
                Next
            Next
        Next

        ' Slot 0 of both arrays is the plain, unweighted mean of slots 1 to 6, whatever the sector
        ' flows are; e.g. six tariffs 2,4,6,8,10,12 give 7. The all-goods equation below uses
        ' these means.
        For ir = 1 To Commons.NR
            For ig = 1 To Commons.NR
                DYADTRADECOMPLEMENT(ir, ig, 0) = 0
                DYADTARIFFRATE(ir, ig, 0) = 0
                For i = 1 To 6
                    DYADTRADECOMPLEMENT(ir, ig, 0) = DYADTRADECOMPLEMENT(ir, ig, 0) + DYADTRADECOMPLEMENT(ir, ig, i)
                    DYADTARIFFRATE(ir, ig, 0) = DYADTARIFFRATE(ir, ig, 0) + DYADTARIFFRATE(ir, ig, i)
                Next
                DYADTRADECOMPLEMENT(ir, ig, 0) = DYADTRADECOMPLEMENT(ir, ig, 0) / 6
                DYADTARIFFRATE(ir, ig, 0) = DYADTARIFFRATE(ir, ig, 0) / 6
            Next
        Next

        ' TradeDeltaCum is reallocated at zero each year, so deltas from trade-cost shocks never
        ' carry over between years.
        ReDim TradeDeltaCum(Commons.NR, Commons.NR, Commons.NSec)
        TEMPF = 0
        e = 0

        ' ********************  Start Global Bilateral Exports Loop**********************************

        For ir = 1 To Commons.NR
            ' The diagonal (a country with itself) is skipped, so its own-trade cells are not
            ' recomputed by the gravity equations.
            For ig = 1 To Commons.NR
                If ir <> ig Then
                    'Calculate/adjust agricultural exports--------------------------------------------------------
                    Commons.AnalFunc("Log of Bilateral Agriculture Exports",
                          {SSVADD(ir, 1),
                          SGDP(ig),
                          DistanceBilat(ir, ig),
                          DYADTRADECOMPLEMENT(ir, ig, 1),
                          DYADTARIFFRATE(ir, ig, 1)},
                          TEMPF,
                          {"VADDAG_A",
                          "GDP_B",
                          "DISTANCE",
                          "TCIEXAIMBAGRI",
                          "TARIFFAGRI"}, context)

                    ' Growth factor is the new gravity level over last year's stored level; e.g.
                    ' stored 200, exp(TEMPF) 220 gives e = 1.1, and last year's flow of 50 becomes
                    ' 55. With no stored level yet, e = 1 and last year's flow is kept.
                    If SXDYADGravity(ir, ig, 1) <> 0 Then
                        e = Math.Exp(TEMPF) / SXDYADGravity(ir, ig, 1)
                    Else
                        e = 1
                    End If
                    ' The new gravity level is stored so that next year's ratio is measured
                    ' against this year.
                    SXDYADGravity(ir, ig, 1) = Math.Exp(TEMPF)
                    XDYAD(ir, ig, 1) = SXDYAD(ir, ig, 1) * e

                    'Calculate/adjust energy exports--------------------------------------------------------------
                    C = SENP(ir, 1) + SENP(ir, 2) + SENP(ir, 3) + SENP(ir, 4) + SENP(ir, 5) + SENP(ir, 6)
                    ' Energy production is summed over the six saved SENP slots; these hold last
                    ' year's values, because SENP is refreshed only after this loop. The
                    ' complementarity term is multiplied by zero, so it contributes nothing to the
                    ' energy equation.
                    Commons.AnalFunc("Log of Bilateral Energy Exports",
                          {C,
                          SGDP(ig),
                          DistanceBilat(ir, ig),
                          0 * DYADTRADECOMPLEMENT(ir, ig, 2),
                          DYADTARIFFRATE(ir, ig, 2)},
                          TEMPF,
                          {"ENP_A",
                          "GDP_B",
                          "DISTANCE",
                          "TCIEXAIMBENER",
                          "TARIFFENER"}, context)

                    If SXDYADGravity(ir, ig, 2) <> 0 Then
                        e = Math.Exp(TEMPF) / SXDYADGravity(ir, ig, 2)
                    Else
                        e = 1
                    End If
                    SXDYADGravity(ir, ig, 2) = Math.Exp(TEMPF)
                    XDYAD(ir, ig, 2) = SXDYAD(ir, ig, 2) * e

                    'Calculate/adjust materials exports-----------------------------------------------------------
                    Commons.AnalFunc("Log of Bilateral Materials Exports",
                          {SGDP(ir),
                          SGDP(ig),
                          DistanceBilat(ir, ig),
                          DYADTRADECOMPLEMENT(ir, ig, 3),
                          DYADTARIFFRATE(ir, ig, 3)},
                          TEMPF,
                          {"GDP_A",
                          "GDP_B",
                          "DISTANCE",
                          "TCIEXAIMBMATE",
                          "TARIFFMATE"}, context)

                    ' Materials use the exporter's GDP rather than a sector value added, with the
                    ' same ratio update into slot 3.
                    If SXDYADGravity(ir, ig, 3) <> 0 Then
                        e = Math.Exp(TEMPF) / SXDYADGravity(ir, ig, 3)
                    Else
                        e = 1
                    End If
                    SXDYADGravity(ir, ig, 3) = Math.Exp(TEMPF)
                    XDYAD(ir, ig, 3) = SXDYAD(ir, ig, 3) * e

                    'Calculate/adjust manufacturing exports-------------------------------------------------------
                    Commons.AnalFunc("Log of Bilateral Manufacturing Exports",
                          {SSVADD(ir, 4),
                          SGDP(ig),
                          DistanceBilat(ir, ig),
                          DYADTRADECOMPLEMENT(ir, ig, 4),
                          DYADTARIFFRATE(ir, ig, 4)},
                          TEMPF,
                          {"VADDMAN_A",
                          "GDP_B",
                          "DISTANCE",
                          "TCIEXAIMBMANU",
                          "TARIFFMANU"}, context)

                    ' Manufacturing uses the exporter's slot-4 value added as its size term.
                    If SXDYADGravity(ir, ig, 4) <> 0 Then
                        e = Math.Exp(TEMPF) / SXDYADGravity(ir, ig, 4)
                    Else
                        e = 1
                    End If
                    SXDYADGravity(ir, ig, 4) = Math.Exp(TEMPF)
                    XDYAD(ir, ig, 4) = SXDYAD(ir, ig, 4) * e

                    'Calculate/adjust ICT exports-----------------------------------------------------------------
                    Commons.AnalFunc("Log of Bilateral ICT Exports",
                          {SGDP(ir),
                          SGDP(ig),
                          DistanceBilat(ir, ig),
                          DYADTRADECOMPLEMENT(ir, ig, 6),
                          DYADTARIFFRATE(ir, ig, 6)},
                          TEMPF,
                          {"GDP_A",
                          "GDP_B",
                          "DISTANCE",
                          "TCIEXAIMBICT",
                          "TARIFFICT"}, context)

                    ' ICT is held in sector slot 6, not slot 5.
                    If SXDYADGravity(ir, ig, 6) <> 0 Then
                        e = Math.Exp(TEMPF) / SXDYADGravity(ir, ig, 6)
                    Else
                        e = 1
                    End If
                    SXDYADGravity(ir, ig, 6) = Math.Exp(TEMPF)
                    XDYAD(ir, ig, 6) = SXDYAD(ir, ig, 6) * e

                    'Calculate/adjust exports of all goods--------------------------------------------------------
                    Commons.AnalFunc("Log of Bilateral Exports",
                          {SGDP(ir),
                          SGDP(ig),
                          DistanceBilat(ir, ig),
                          DYADTRADECOMPLEMENT(ir, ig, 0),
                          DYADTARIFFRATE(ir, ig, 0)},
                          TEMPF,
                          {"GDP_A",
                          "GDP_B",
                          "DISTANCE",
                          "TCIEXAIMBALLGOODS",
                          "TARIFFALLGOODS"}, context)

                    ' The all-goods equation, fed with the slot-0 averages, drives sector slot 5.
                    If SXDYADGravity(ir, ig, 5) <> 0 Then
                        e = Math.Exp(TEMPF) / SXDYADGravity(ir, ig, 5)
                    Else
                        e = 1
                    End If
                    SXDYADGravity(ir, ig, 5) = Math.Exp(TEMPF)
                    XDYAD(ir, ig, 5) = SXDYAD(ir, ig, 5) * e

                    ' Slot 0 is rebuilt as the sum of sector slots 1 to NSec, so it reflects this
                    ' year's sector flows.
                    XDYAD(ir, ig, 0) = 0
                    For iv = 1 To Commons.NSec
                        XDYAD(ir, ig, 0) = XDYAD(ir, ig, 0) + XDYAD(ir, ig, iv)
                    Next

                    ' Trade cost changes shift exports to and from the other partners
                    ic = 1
                    ' Slot 0 is included, so a general cost shock on total trade yields a total
                    ' delta that is spread over sectors later.
                    For iv = 0 To Commons.NSec
                        If tradecostgeneral(ir, ig, iv) <> 1 Then
                            ' Worked example: flow 100, elasticity 0.5, cost factor 1.2 gives cmd
                            ' = 100 * 0.5 * 0.2 = 10; a factor of exactly 1 means no shock and is
                            ' skipped.
                            cmd = XDYAD(ir, ig, iv) * tradeelastpriceexportsdyad(ir, ig, iv) * (tradecostgeneral(ir, ig, iv) - 1)
                            ' Bounds a negative change at minus the current flow, so the shock
                            ' alone cannot push the flow below zero.
                            cmd = Commons.AMAX(cmd, -1 * XDYAD(ir, ig, iv))
                            TradeDeltaCum(ir, ig, iv) = TradeDeltaCum(ir, ig, iv) + cmd
                            dkl = 0
                            ' dkl is the exporter's total flow in this slot to every partner
                            ' except ig; the offsetting change is shared out in proportion to it.
                            For ic = 1 To Commons.NR
                                If ic <> ig Then dkl = dkl + XDYAD(ir, ic, iv)
                            Next
                            ' Guard against division by zero when the exporter has no other
                            ' partners with trade in this slot.
                            If dkl > 0 Then
                                For ic = 1 To Commons.NR
                                    If ic <> ig Then
                                        ' Each other partner gets its share of cmd scaled by its
                                        ' own elasticity; e.g. cmd 10, elasticity 0.5, partners
                                        ' with 300 and 100 of a 400 total receive 3.75 and 1.25.
                                        ' These sums add up across every shocked ig.
                                        TradeDeltaCum(ir, ic, iv) = TradeDeltaCum(ir, ic, iv) + tradeelastpriceexportsdyad(ir, ic, iv) * cmd * XDYAD(ir, ic, iv) / dkl
                                        TradeDeltaCum(ir, ic, iv) = Commons.AMAX(TradeDeltaCum(ir, ic, iv), -1 * XDYAD(ir, ic, iv))
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            Next
        Next
        ' ********************  End Global Bilateral Exports Loop **********************************

        f = False
        contig1 = 1
        iGDPPCP = 0
        iDEMOCPOLITY = 0

        ' Applies the accumulated deltas: sector deltas directly, then the total delta split
        ' across sectors.
        For ir = 1 To Commons.NR
            For ig = 1 To Commons.NR
                f = False
                For iv = 1 To Commons.NSec
                    ' A sector delta is added only where one was recorded, and f remembers that
                    ' the total needs rebuilding.
                    If TradeDeltaCum(ir, ig, iv) <> 0 Then
                        XDYAD(ir, ig, iv) = XDYAD(ir, ig, iv) + TradeDeltaCum(ir, ig, iv)
                        f = True
                    End If
                Next
                ' Keeps slot 0 equal to the sector sum before the total delta is spread by sector
                ' shares.
                If f = True Then
                    XDYAD(ir, ig, 0) = 0
                    For iv = 1 To Commons.NSec
                        XDYAD(ir, ig, 0) = XDYAD(ir, ig, 0) + XDYAD(ir, ig, iv)
                    Next
                End If

                ' Change to total export change because otherwise sector delta can be one sided
                If TradeDeltaCum(ir, ig, 0) <> 0 Then
                    ' There is a change in trade from ir to ig.  If initial value nonzero, adjust ratio with total change
                    If XDYAD(ir, ig, 0) <> 0 Then
                        ' Each sector keeps its share of the total; e.g. sectors 30 and 70, total
                        ' 100, delta 10 give 33 and 77.
                        For iv = 1 To Commons.NSec
                            XDYAD(ir, ig, iv) = XDYAD(ir, ig, iv) + TradeDeltaCum(ir, ig, 0) * XDYAD(ir, ig, iv) / XDYAD(ir, ig, 0)
                        Next
                    Else    ' Initial value is zero.  Just distribute total change to all sectors.
                        ' With no existing flow there are no shares, so the total delta is split
                        ' evenly by six.
                        For iv = 1 To Commons.NSec
                            XDYAD(ir, ig, iv) = XDYAD(ir, ig, iv) + TradeDeltaCum(ir, ig, 0) / 6
                        Next
                    End If
                    '  For all cases, update total with total change
                    XDYAD(ir, ig, 0) = XDYAD(ir, ig, 0) + TradeDeltaCum(ir, ig, 0)
                End If

            Next
        Next

        ' Update Monadic spread variables
        For ir = 1 To Commons.NR
            ' Refreshes saved monadic values; SENP is read by the energy equation above on the
            ' next call.
            For iv = 1 To 3
                SAGX(ir, iv) = AGX(ir, iv)
            Next
            For iv = 1 To 6
                SENP(ir, iv) = ENP(ir, iv)
                SXS(ir, iv) = XS(ir, iv)
            Next
        Next

        ' RANK(ir, k) will hold the partner index in position k for exporter ir, and it is used to
        ' distribute embassy changes.
        Dim RANK(,) As Integer
        ReDim RANK(Commons.NR, Commons.NR)

        'Rank the partners of each country by their lending attractiveness
        If IY > 2 Then
            ' Ranking and the embassy distribution later both run only when IY is greater than 2.
            For ir = 1 To Commons.NR
                Dim OXDYAD5 As New Dictionary(Of Integer, Double)
                For ig = 1 To Commons.NR
                    If ir = ig Then
                        STAT = 0
                    Else
                        ' Linear score for the slot-5 dyadic link, built from saved slot-5 values,
                        ' distance, power terms, last year's polity affinity (recomputed further
                        ' down) and logs of GDPPCP, which must be positive.
                        RSD = -6.610434 +
                              8.361949 * SXDYAD2(ir, ig, 5) +
                              -0.0001667 * DistanceBilat(ir, ig) +
                              10.11272 * SPOWER(ir) +
                              10.84424 * SPOWER(ig) +
                              0.0192345 * DYADPOLITYAFFINITY(ir, ig) +
                              0.2697322 * (SPOWER(ir) * DYADPOLITYAFFINITY(ir, ig)) +
                              0.1356601 * (SPOWER(ig) * DYADPOLITYAFFINITY(ir, ig)) +
                              0.0569043 * Math.Log(GDPPCP(ir)) +
                              0.2907447 * Math.Log(GDPPCP(ig))

                        ' The logistic transform maps RSD into the range 0 to 1 (RSD = 0 gives
                        ' 0.5); it is then scaled by the slot-5 scenario multiplier plus its
                        ' additive term. The self pair scores 0.
                        STAT = tradeexportdyadm2(ir, ig, 5) * (Math.Exp(RSD) / (1 + Math.Exp(RSD))) + loradd(ir, ig)
                    End If

                    ' Dictionary.Add throws on a duplicate key; each ig is added once per
                    ' exporter, so keys are unique.
                    OXDYAD5.Add(ig, STAT)
                Next

                ' Ascending order, so position 1 is the lowest score and position NR the highest;
                ' LINQ ordering is stable, so ties keep partner order.
                Dim rslt = From entry In OXDYAD5 Order By entry.Value Ascending Select entry
                Dim ctr As Integer = 0
                For Each item In rslt
                    ctr = ctr + 1
                    RANK(ir, ctr) = item.Key
                Next

            Next

        End If

        Dim EmbassyChange As Single
        Dim Shift As Single
        Dim RankPos As Integer
        Dim ip As Integer

        ' Second pass: political, military, FDI, aid, IGO, alliance and treaty links, then the
        ' saved values for each pair.
        For ir = 1 To Commons.NR
            ' Affinity is 20 minus the absolute polity gap; e.g. polities 18 and 6 give 8. It is
            ' written here, after the ranking above has used last year's value.
            For ig = 1 To Commons.NR
                ' calculate dyadic political affinity from differences of democracy polity
                DYADPOLITYAFFINITY(ir, ig) = 20 - Math.Abs(DEMOCPOLITY(ir) - DEMOCPOLITY(ig))

                'Military exports
                If ir <> ig AndAlso SXDYAD2(ir, ig, 1) <> 0 Then
                    ' The military equation runs only for pairs that already had a nonzero saved
                    ' flow; one of its inputs is the partner's energy exports to ir, and
                    ' contiguity becomes a 0/1 flag.
                    If contiguity(ir, ig) = 1 Then
                        contig1 = 1
                    Else
                        contig1 = 0
                    End If
                    Commons.AnalFunc("Log of Bilateral Military Exports",
                        {XDYAD(ig, ir, 2),
                        sgds(ir, 1),
                        sgds(ig, 1),
                        contig1,
                        DistanceBilat(ir, ig)},
                        TEMPF,
                        {"MDYADENE",
                        "GDSMIL_a",
                        "GDSMIL_p",
                        "contig1",
                        "DISTANCE"}, context)

                    ' Same ratio update as the trade sectors, with its own stored gravity array.
                    If SXDYADGravityMIL(ir, ig) <> 0 Then
                        e = Math.Exp(TEMPF) / SXDYADGravityMIL(ir, ig)
                    Else
                        e = 1
                    End If
                    SXDYADGravityMIL(ir, ig) = Math.Exp(TEMPF)
                    XDYAD2(ir, ig, 1) = SXDYAD2(ir, ig, 1) * e
                End If

                'Foreign direct investment
                If ir <> ig Then
                    ' FDI uses this year's total exports from ir to ig, after all trade-cost
                    ' adjustments above.
                    Commons.AnalFunc("Log of Bilateral FDI",
                        {SGDP(ir),
                        SGDP(ig),
                        DistanceBilat(ir, ig),
                        XDYAD(ir, ig, 0)},
                        TEMPF,
                        {"GDP_A",
                        "GDP_B",
                        "DISTANCE",
                        "XDYAD"}, context)

                    If SXDYADGravity2(ir, ig) <> 0 Then
                        e = Math.Exp(TEMPF) / SXDYADGravity2(ir, ig)
                    Else
                        e = 1
                    End If
                    SXDYADGravity2(ir, ig) = Math.Exp(TEMPF)
                    XDYAD2(ir, ig, 2) = SXDYAD2(ir, ig, 2) * e
                End If

                'Aid
                If ir <> ig Then
                    ' Aid uses saved GDP per capita and power scaled down by 100; the same ratio
                    ' update writes slot 3.
                    Commons.AnalFunc("Bilateral Aid Exports",
                        {sGDPPCP(ir),
                        sGDPPCP(ig),
                        SPOWER(ir) / 100,
                        SPOWER(ig) / 100},
                        TEMPF,
                        {"GDPPCP_A",
                        "GDPPCP_B",
                        "POWER_A",
                        "POWER_B"}, context)

                    If SXDYADGravity3(ir, ig) <> 0 Then
                        e = Math.Exp(TEMPF) / SXDYADGravity3(ir, ig)
                    Else
                        e = 1
                    End If
                    SXDYADGravity3(ir, ig) = Math.Exp(TEMPF)
                    XDYAD2(ir, ig, 3) = SXDYAD2(ir, ig, 3) * e
                End If

                ' Slot 5 is carried forward unchanged here; only the embassy distribution below
                ' changes it.
                XDYAD2(ir, ig, 5) = SXDYAD2(ir, ig, 5)

                'IGO membership
                If ir <> ig Then
                    ' Ratio of the higher to the lower value, with the divisor floored at 1e-6 to
                    ' avoid division by zero; e.g. 40 and 10 give 4 whichever country is larger.
                    If sGDPPCP(ir) > sGDPPCP(ig) Then
                        iGDPPCP = sGDPPCP(ir) / Commons.AMAX(sGDPPCP(ig), 0.000001)
                    Else
                        iGDPPCP = sGDPPCP(ig) / Commons.AMAX(sGDPPCP(ir), 0.000001)
                    End If
                    If SDEMOCPOLITY(ir) > SDEMOCPOLITY(ig) Then
                        iDEMOCPOLITY = SDEMOCPOLITY(ir) / Commons.AMAX(SDEMOCPOLITY(ig), 0.000001)
                    Else
                        iDEMOCPOLITY = SDEMOCPOLITY(ig) / Commons.AMAX(SDEMOCPOLITY(ir), 0.000001)
                    End If
                    Commons.AnalFunc("Log of Weighted IGO membership",
                        {SGDP(ir),
                        SGDP(ig),
                        DistanceBilat(ir, ig),
                        SWGDP,
                        iGDPPCP,
                        iDEMOCPOLITY,
                        XDYAD(ir, ig, 0) + XDYAD(ig, ir, 0)},
                        TEMPF,
                        {"GDP_a",
                        "GDP_p",
                        "DISTANCE",
                        "WGDP",
                        "GDPPCP_hl",
                        "DEMOCPOLITY_hl",
                        "XDYAD_MDYAD"}, context)
                    ' TEMPF now holds the level, not the log, for the IGO ratio below.
                    TEMPF = Math.Exp(TEMPF)

                    ' IGO grows with the gravity ratio only when a positive stored gravity exists;
                    ' this method updates that stored value only inside this branch.
                    If SDYADIGOGRAVITY(ir, ig) > 0 Then
                        IGO(ir, ig) = SIGO(ir, ig) * TEMPF / SDYADIGOGRAVITY(ir, ig)
                        SDYADIGOGRAVITY(ir, ig) = TEMPF
                        ' Capped by the IGO value of each country in the pair.
                        IGO(ir, ig) = Math.Min(Math.Min(IGO(ir, ig), SDIPLOIGO(ir)), SDIPLOIGO(ig))
                    Else
                        ' Without a stored gravity, last year's IGO is kept, under the same cap.
                        IGO(ir, ig) = SIGO(ir, ig)
                        IGO(ir, ig) = Math.Min(Math.Min(IGO(ir, ig), SDIPLOIGO(ir)), SDIPLOIGO(ig))
                    End If
                End If

                ' Alliances carry forward unchanged here; scenario multipliers and additions are
                ' applied later.
                ALLIANCE(ir, ig) = SALLIANCE(ir, ig)
                ' Treaties scale with the exporter's treaty growth; e.g. 12 now and 10 last year
                ' multiply by 1.2. With a zero prior, the value is kept.
                If SDIPLOTREATY2(ir) > 0 Then
                    TREATY(ir, ig) = STREATY(ir, ig) * SDIPLOTREATY(ir) / SDIPLOTREATY2(ir)
                Else
                    TREATY(ir, ig) = STREATY(ir, ig)
                End If

                ' Saved values are refreshed here, before the scenario multipliers further down,
                ' so those adjustments affect this year's output but not next year's growth base.
                For iv = 1 To 3
                    SXDYAD2(ir, ig, iv) = XDYAD2(ir, ig, iv)
                Next
                SXDYAD2(ir, ig, 5) = XDYAD2(ir, ig, 5)

                ' Slots 0 to NSec are all saved, including the totals.
                For iv = 0 To Commons.NSec
                    SXDYAD(ir, ig, iv) = XDYAD(ir, ig, iv)
                Next

                SIGO(ir, ig) = IGO(ir, ig)
                SALLIANCE(ir, ig) = ALLIANCE(ir, ig)
                STREATY(ir, ig) = TREATY(ir, ig)
            Next

            'Distribute the change in embassies over the ranked partners
            If IY > 2 Then
                ' Change in ir's embassy count since last year, to be spread over its ranked
                ' partners.
                EmbassyChange = SDIPLOEMBASSY(ir) - SDIPLOEMBASSY2(ir)
                If EmbassyChange > 0 Then
                    ' Increases start at the highest-ranked partner and move down; decreases start
                    ' at position 2 and move up.
                    RankPos = Commons.NR
                Else
                    RankPos = 2
                End If
                ' Stops when the change is used up or the ranks run out, so any remainder is
                ' dropped.
                Do While EmbassyChange <> 0 And RankPos > 0 And RankPos <= Commons.NR
                    If EmbassyChange > 0 Then
                        ip = RANK(ir, RankPos)
                        ' Each partner's slot-5 value rises to at most 1; e.g. change 1.5 and a
                        ' partner at 0.4 take 0.6, leaving 0.9 for the next partner.
                        Shift = Commons.Amin(1 - SXDYAD2(ir, ip, 5), EmbassyChange)
                        XDYAD2(ir, ip, 5) = SXDYAD2(ir, ip, 5) + Shift
                        EmbassyChange = EmbassyChange - Shift
                        RankPos = RankPos - 1
                    Else
                        ip = RANK(ir, RankPos)
                        ' A decrease removes at most the partner's current value, so no slot-5
                        ' value falls below 0.
                        Shift = Commons.Amin(SXDYAD2(ir, ip, 5), -1 * EmbassyChange)
                        XDYAD2(ir, ip, 5) = SXDYAD2(ir, ip, 5) - Shift
                        EmbassyChange = EmbassyChange + Shift
                        RankPos = RankPos + 1
                    End If
                    ' Keeps the saved value in step, so a partner reached again reads its updated
                    ' value.
                    SXDYAD2(ir, ip, 5) = XDYAD2(ir, ip, 5)
                Loop
            End If
        Next

        '  Save monadic values for next year
        For ir = 1 To Commons.NR
            ' These become the prior values next year; e.g. SDIPLOEMBASSY2 and SDIPLOTREATY2 feed
            ' the embassy and treaty growth above.
            SXFDIFOUT2(ir) = XFDIFOUT(ir)
            SXFDIFIN2(ir) = XFDIFIN(ir)
            SAID(ir) = AID(ir)
            SDIPLOEMBASSY2(ir) = SDIPLOEMBASSY(ir)
            SDIPLOIGO2(ir) = SDIPLOIGO(ir)
            SDIPLOTREATY2(ir) = SDIPLOTREATY(ir)
        Next

        ' Scenario export multipliers apply to sector flows, and the total is rebuilt only when
        ' some multiplier differs from 1.
        For ir = 1 To Commons.NR
            For ig = 1 To Commons.NR
                f = False   'Set f if changing any exports
                For iv = 1 To Commons.NSec
                    If tradeexportdyadm(ir, ig, iv) <> 1 Then
                        f = True
                        XDYAD(ir, ig, iv) = XDYAD(ir, ig, iv) * tradeexportdyadm(ir, ig, iv)
                    End If
                Next
                'Update XDyad(ir,ig,0)
                If f Then
                    XDYAD(ir, ig, 0) = 0
                    For iv = 1 To Commons.NSec
                        XDYAD(ir, ig, 0) = XDYAD(ir, ig, 0) + XDYAD(ir, ig, iv)
                    Next
                End If
            Next
        Next

        ' Multipliers and additions for the other dyadic links, the alliance, IGO and treaty
        ' values; none of these reach the saved S arrays.
        For ir = 1 To Commons.NR
            For ig = 1 To Commons.NR
                For iv = 1 To 3
                    XDYAD2(ir, ig, iv) = XDYAD2(ir, ig, iv) * tradeexportdyadm2(ir, ig, iv)
                Next
                XDYAD2(ir, ig, 1) = XDYAD2(ir, ig, 1) + dyadmilmstockadd(ir, ig)
                XDYAD2(ir, ig, 3) = XDYAD2(ir, ig, 3) + xdyadaidadd(ir, ig)
                ' Slot 5 gets its multiplier and addition here as well as in the ranking score
                ' above.
                XDYAD2(ir, ig, 5) = XDYAD2(ir, ig, 5) * tradeexportdyadm2(ir, ig, 5) + loradd(ir, ig)
                IGO(ir, ig) = IGO(ir, ig) * igom(ir, ig)
                ALLIANCE(ir, ig) = ALLIANCE(ir, ig) * alliancem(ir, ig) + allianceadd(ir, ig)
                TREATY(ir, ig) = TREATY(ir, ig) * treatym(ir, ig)
            Next
        Next

        'Modify monadic exports based on bilateral trade
        If bilateraltradeforwardlinksw <> 0 Then
            ' The switch value picks the direction: 0 runs only AdjustXDyadic, 1 runs only
            ' AdjustXSMS, and any other value runs both.
            AdjustXSMS()
        End If

        'Modify bilateral dyadic trade based on monadic trade
        If bilateraltradeforwardlinksw <> 1 Then
            AdjustXDyadic(context)
        End If

        ' Stores the post-adjustment flows separately from SXDYAD.
        For ir = 1 To Commons.NR
            For ig = 1 To Commons.NR
                For iv = 0 To Commons.NSec
                    SXDYAD_Norm(ir, ig, iv) = XDYAD(ir, ig, iv)
                Next
            Next
        Next

        ' Calculate tariff revenues and update the global fund
        For ir = 1 To Commons.NR
            ' Tariff revenue uses the full rate in percent; only the additive part of the rate
            ' goes to the global fund.
            For ig = 1 To Commons.NR
                For iv = 1 To Commons.NSec
                    DYADTARIFFREV(ir, ig, iv) = XDYAD(ir, ig, iv) * DYADTARIFFRATE(ir, ig, iv) / 100
                    ' Worked example: flow 2e9 with an added rate of 5 adds 2e9 * 5 / 100 / 1e9 =
                    ' 0.1 to the fund.
                    GLOBALFUND = GLOBALFUND + XDYAD(ir, ig, iv) * dyadtariffrateadd(ir, ig, iv) / 100 / 1000000000
                Next
            Next
        Next

        If bilateraltradeforwardlinksw <> 0 Then
            ' Runs only when the bilateral forward-link switch is nonzero, after tariff revenue is
            ' computed.
            ifsECO5AllbutFirstYear(context, 5)
        End If

        ' The condition reduces to IY <> 1, so the first simulated step writes nothing here.
        If FirstYear <> FirstYear + IY - 1 Then
            Using ifsmodeldbContext = New IFs.Data.IFsForDyadicContext
                ifsmodeldbContext.Enter()
                Dim conn = ifsmodeldbContext.Database.GetDbConnection()
                Using SQLcmd2 As DbCommand = conn.CreateCommand()

                    ' Removes any rows already stored for the current year (other than the base
                    ' year), so a rerun of the year does not duplicate rows before the bulk
                    ' insert.
                    Dim rst As String = "DELETE FROM XDYAD where Year <> " & CStr(FirstYear) & " And Year = " & CStr(FirstYear + IY - 1)
                    SQLcmd2.CommandText = rst
                    SQLcmd2.ExecuteNonQuery()

                    Dim arraylist = New String() _
                        {"MDYAD", "XDYADAGR", "MDYADAGR", "XDYADENE", "MDYADENE", "XDYADMAT", "MDYADMAT",
                         "XDYADMAN", "MDYADMAN", "XDYADSER", "MDYADSER", "XDYADICT", "MDYADICT",
                         "DYADTARIFFREVAGR", "DYADTARIFFREVENE", "DYADTARIFFREVMAT", "DYADTARIFFREVMAN", "DYADTARIFFREVSER",
                         "DYADTARIFFREVICT",
                         "DYADTRADECOMPLEMENTAGR", "DYADTRADECOMPLEMENTENE", "DYADTRADECOMPLEMENTMAT", "DYADTRADECOMPLEMENTMAN", "DYADTRADECOMPLEMENTSER",
                         "DYADTRADECOMPLEMENTICT", "DYADPOLITYAFFINITY"}

                    ' The same year-specific delete is repeated for each table name in the list.
                    For Each x In arraylist
                        rst = "DELETE FROM " & x & " where Year <> " & CStr(FirstYear) & " And Year = " & CStr(FirstYear + IY - 1)
                        SQLcmd2.CommandText = rst
                        SQLcmd2.ExecuteNonQuery()
                    Next
                End Using
                ifsmodeldbContext.Flush()
            End Using

            ' A second context is opened for the bulk writes after the deletes have been flushed.
            Using ifsmodeldbContext As New IFs.Data.IFsForDyadicContext
                ' Open the connection.
                Dim connEF = ifsmodeldbContext.Database.GetDbConnection()
                If connEF.State = ConnectionState.Closed Then connEF.Open()
                Using SQLcmd As DbCommand = connEF.CreateCommand()
                    With SQLcmd
                        .CommandText = "PRAGMA foreign_keys = OFF;
                        PRAGMA ignore_check_constraints = ON;
                        PRAGMA journal_mode = MEMORY;
                        PRAGMA synchronous = OFF;"
                        .ExecuteNonQuery()
                    End With
                End Using

                ' Entity Framework auto-transactions and change detection are off, since the bulk
                ' inserts write the arrays directly.
                ifsmodeldbContext.Database.AutoTransactionsEnabled = False
                ifsmodeldbContext.ChangeTracker.AutoDetectChangesEnabled = False
                ifsmodeldbContext.ChangeTracker.LazyLoadingEnabled = False

                ' Runs before any array of this year is written to the database.
                ifsEcoDyadicExo2MonadicAid(context)

                ' Each call is given the full array, the year as a Short and the region count; the
                ' sector and direction come from the method name.
                ifsmodeldbContext.BulkInsertXDYAD(XDYAD, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertMDYAD(XDYAD, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertXDYADAGR(XDYAD, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertMDYADAGR(XDYAD, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertXDYADENE(XDYAD, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertMDYADENE(XDYAD, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertXDYADMAT(XDYAD, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertMDYADMAT(XDYAD, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertXDYADMAN(XDYAD, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertMDYADMAN(XDYAD, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertXDYADSER(XDYAD, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertMDYADSER(XDYAD, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertXDYADICT(XDYAD, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertMDYADICT(XDYAD, CShort(FirstYear + IY - 1), NR)

                ' Tariff rate, tariff revenue and complementarity arrays are written for each
                ' sector.
                ifsmodeldbContext.BulkInsertDYADTARIFFRATEAGR(DYADTARIFFRATE, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADTARIFFREVAGR(DYADTARIFFREV, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADTARIFFRATEENE(DYADTARIFFRATE, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADTARIFFREVENE(DYADTARIFFREV, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADTARIFFRATEMAT(DYADTARIFFRATE, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADTARIFFREVMAT(DYADTARIFFREV, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADTARIFFRATEMAN(DYADTARIFFRATE, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADTARIFFREVMAN(DYADTARIFFREV, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADTARIFFRATESER(DYADTARIFFRATE, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADTARIFFREVSER(DYADTARIFFREV, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADTARIFFRATEICT(DYADTARIFFRATE, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADTARIFFREVICT(DYADTARIFFREV, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADTRADECOMPLEMENTAGR(DYADTRADECOMPLEMENT, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADTRADECOMPLEMENTENE(DYADTRADECOMPLEMENT, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADTRADECOMPLEMENTMAT(DYADTRADECOMPLEMENT, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADTRADECOMPLEMENTMAN(DYADTRADECOMPLEMENT, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADTRADECOMPLEMENTSER(DYADTRADECOMPLEMENT, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADTRADECOMPLEMENTICT(DYADTRADECOMPLEMENT, CShort(FirstYear + IY - 1), NR)
                ' XDYAD2 holds military, FDI, aid and slot-5 links in slots 1, 2, 3 and 5.
                ifsmodeldbContext.BulkInsertXDYADMIL(XDYAD2, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertMDYADMIL(XDYAD2, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertXDYADFDI(XDYAD2, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertMDYADFDI(XDYAD2, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertXDYADAID(XDYAD2, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertMDYADAID(XDYAD2, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertXDYADLOR(XDYAD2, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertMDYADLOR(XDYAD2, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADALLIANCE(ALLIANCE, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADIGO(IGO, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertDYADTREATY(TREATY, CShort(FirstYear + IY - 1), NR)

                'Another year has passed.
                For ir = 1 To Commons.NR
                    For ig = 1 To Commons.NR
                        ' The stock keeps 90% of its old value plus this year's military flow;
                        ' e.g. 100 and 20 give 110.
                        DYADMILMSTOCK(ir, ig) = 0.9F * DYADMILMSTOCK(ir, ig) + XDYAD2(ir, ig, 1)
                    Next
                Next
                ifsmodeldbContext.BulkInsertDYADMILMSTOCK(DYADMILMSTOCK, CShort(FirstYear + IY - 1), NR)
                ifsmodeldbContext.BulkInsertPOLITYAFFINITY(DYADPOLITYAFFINITY, CShort(FirstYear + IY - 1), NR)
            End Using
        End If

        ' Runs every call that gets past the early exit, whether or not the database write
        ' happened.
        ifsEcoDyadic1AllYears(context)

    End Sub

#End Region

End Module
