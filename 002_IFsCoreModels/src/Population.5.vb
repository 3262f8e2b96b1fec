' Runs one simulated year of bilateral migration between NR regions, splitting each pair's flow
' into voluntary, forced and forced-return parts and rolling forward the matching foreign-born
' stocks. In the first year (IY = 1) it sizes every pair array, reads base-year flows, stocks and
' targets from the dyadic database, makes the parts consistent, stores baseline copies in the
' S-prefixed arrays and writes the corrected first-year rows back. In later years it turns those
' saved values into new flows through gravity-style shares, caps and targets. It then updates the
' stocks from the flows, deaths and returns and bulk inserts the year's rows. Both paths finish by
' summing pair values into per-region totals in millions and rates in percent of POP, so every
' later year depends on the arrays and saved values set in the first year.
Imports IFs.Core
Imports IFs.Data
Imports System.Data.Common
Imports System.Linq
Imports System.Linq.Expressions
Imports System.Math
Imports Microsoft.EntityFrameworkCore

Public Partial Module Population
    Private Sub MigrationDyadic(ByVal cntx As IForecastContext)
        ' Declared as Object so that one loop variable can walk rows of several different entity
        ' types; the member reads such as X.Actor and X.Val are therefore late-bound.
        Dim X As Object
        Try

            Dim bDyadicUpdates As Boolean
            bDyadicUpdates = False

            ' The whole routine does nothing unless the dyadic database file exists in the run
            ' folder and at least one of the two switches is positive; in that case none of the
            ' per-region totals at the end are refreshed either.
            If (IO.File.Exists(PutFdrvRun & "IFsForDyadicWork.db")) Then
                If (migratesw > 0 Or bilateralsw > 0) Then
                    bDyadicUpdates = True
                End If
            End If

            If (bDyadicUpdates = True) Then
                Dim i As Integer, j As Integer
                Dim dif As Single
                Dim cd As Single
                Dim contig As Single

                ' The ReDim statements clear every array, so this block may only run in the first
                ' year; running it again would wipe the saved S-prefixed values that the
                ' later-year path reads. Arrays are sized 0..NR, and the code uses indices 1..NR.
                If (IY = 1) Then

                    ReDim XDYADMIG(NR, NR)
                    ReDim SXDYADMIG(NR, NR)
                    ReDim tradeexportdyadm2(NR, NR, 5)
                    ReDim tradeexportdyadm(NR, NR, NSec)
                    ReDim tradecostgeneral(NR, NR, NSec)
                    ReDim tradeelastpriceexportsdyad(NR, NR, NSec)

                    ReDim GRAVITYDYADMIG(NR, NR)
                    ReDim SGRAVITYDYADMIG(NR, NR)
                    ReDim GRAVITYMIG(NR)

                    ReDim DYADPOPFOREIGN(NR, NR)
                    ReDim SDYADPOPFOREIGN(NR, NR)
                    ReDim bPOPFOREIGNUPDATE(NR, NR)
                    ReDim DistanceBilat(NR, NR)

                    ReDim migsharenativem(NR, NR)
                    ReDim migdeathratesw(NR, NR)


                    ReDim MIGIN(NR)
                    ReDim MIGOUT(NR)
                    ReDim limit4returningmigs(NR, NR)


                    ReDim igom(NR, NR)
                    ReDim alliancem(NR, NR)
                    ReDim allianceadd(NR, NR)
                    ReDim loradd(NR, NR)
                    ReDim treatym(NR, NR)
                    ReDim dyadtradeagreementindexadd(NR, NR)
                    ReDim dyadmilmstockadd(NR, NR)
                    ReDim xdyadaidadd(NR, NR)
                    ReDim dyadtariffratem(NR, NR, NSec)
                    ReDim dyadtariffrateadd(NR, NR, NSec)
                    ReDim dyadtradecomplementm(NR, NR, NSec)

                    ReDim migrantsmissingm(NR, NR)

                    ReDim DYADMIGFORCED(NR, NR)
                    ReDim SDYADMIGFORCED(NR, NR)

                    ReDim DYADMIGFORCEDRETURN(NR, NR)
                    ReDim SDYADMIGFORCEDRETURN(NR, NR)

                    ReDim DYADPOPFOREIGNFORCED(NR, NR)
                    ReDim SDYADPOPFOREIGNFORCED(NR, NR)

                    ReDim SDYADMIGFORECEDRETURNEST(NR)

                    ' The share matrices get an extra column, NR + 1, which holds each origin
                    ' row's running total of the shares.
                    ReDim SharesForced(NR + 1, NR + 1)
                    ReDim SSharesForced(NR + 1, NR + 1)
                    ReDim GravityDyadForced(NR, NR)
                    ReDim SGravityDyadForced(NR, NR)
                    ReDim GravityForced(NR)

                    ReDim SharesFlowForced(NR + 1, NR + 1)
                    ReDim SharesStockForced(NR + 1, NR + 1)
                    ReDim SSharesFlowForced(NR + 1, NR + 1)
                    ReDim SSharesStockForced(NR + 1, NR + 1)

                    ReDim DYADMIGVOL(NR, NR)
                    ReDim SDYADMIGVOL(NR, NR)

                    ReDim DYADPOPFOREIGNVOL(NR, NR)
                    ReDim SDYADPOPFOREIGNVOL(NR, NR)

                    ReDim dyadmigforcedreturnadd(NR, NR)
                    ReDim GRAVITYDYADMIGVAL(NR, NR)
                    ReDim SHIFTGRAVITYDYADMIG(NR, NR)


                    ReDim AdjustFstYr(NR)
                    ReDim AdjustBaseVal(NR)


                    ReDim SGRAVITYDYADMIGVAL(NR, NR)
                    ReDim DYADMIGFORRETLST0(NR, NR)
                    ReDim IDYADMIGFORCEDTARGETPCTPOP(NR, NR)
                    ReDim IDYADMIGVOLTARGETPCTPOP(NR, NR)
                    ReDim IDYADMIGFORCEDPCTPOP(NR, NR)
                    ReDim IDYADMIGVOLPCTPOP(NR, NR)
                    ReDim SPopForeignIn(NR)

                    ReDim dyadforcedreturnlimitm(NR, NR)

                    ReDim VolTarget(NR, NR)
                    ReDim dyadmigvoltargetsw(NR, NR)
                    ReDim dyadforcedreturnsignal(NR, NR)
                    ReDim dyadmigrantforcedm(NR, NR)
                    ReDim dyadaidexoadd(NR, NR)

                    ' All first-year inputs are read from this context, filtered to FirstYear,
                    ' before the flows are split and rebalanced.
                    Using cntX2D As New IFsForDyadicContext()
                        cntX2D.Enter()

                        'Read/Declare variables
                        Dim XD = From s In cntX2D.Distance
                                 Where s.Year = FirstYear
                        ' Distance is stored in both directions, so one database row per pair
                        ' fills the matrix symmetrically.
                        For Each X In XD.ToList()
                            DistanceBilat(X.Actor, X.Partner) = X.Val
                            DistanceBilat(X.Partner, X.Actor) = X.Val
                        Next

                        Dim XD1 = From s In cntX2D.XDYADMIGRANT
                                  Where s.Year = FirstYear
                        ' Besides the pair flow, each row is added to its origin's total outflow
                        ' and its destination's total inflow; these start at zero because of the
                        ' ReDim above.
                        For Each X In XD1.ToList()
                            XDYADMIG(X.Actor, X.Partner) = X.Val
                            MIGOUT(X.Actor) = MIGOUT(X.Actor) + X.Val
                            MIGIN(X.Partner) = MIGIN(X.Partner) + X.Val
                        Next

                        Dim XD2 = From s In cntX2D.DYADMIGRANTFORCED
                                  Where s.Year = FirstYear
                        ' Base-year forced flows are the starting raw shares. Column NR + 1
                        ' accumulates the row total, and the saved copies take that running total,
                        ' which is complete once the actor's last row has been read.
                        For Each X In XD2.ToList()
                            DYADMIGFORCED(X.Actor, X.Partner) = X.Val
                            SDYADMIGFORCED(X.Actor, X.Partner) = DYADMIGFORCED(X.Actor, X.Partner)

                            SharesForced(X.Actor, X.Partner) = DYADMIGFORCED(X.Actor, X.Partner)
                            SharesForced(X.Actor, NR + 1) = SharesForced(X.Actor, NR + 1) + SharesForced(X.Actor, X.Partner)


                            SSharesForced(X.Actor, X.Partner) = DYADMIGFORCED(X.Actor, X.Partner)
                            SSharesForced(X.Actor, NR + 1) = SharesForced(X.Actor, NR + 1)


                            SharesFlowForced(X.Actor, X.Partner) = DYADMIGFORCED(X.Actor, X.Partner)
                            SharesFlowForced(X.Actor, NR + 1) = SharesForced(X.Actor, NR + 1)

                            SSharesFlowForced(X.Actor, X.Partner) = DYADMIGFORCED(X.Actor, X.Partner)
                            SSharesFlowForced(X.Actor, NR + 1) = SharesForced(X.Actor, NR + 1)

                        Next

                        Dim XD3 = From s In cntX2D.DYADMIGRANTFORCEDRETURN
                                  Where s.Year = FirstYear
                        For Each X In XD3.ToList()
                            DYADMIGFORCEDRETURN(X.Actor, X.Partner) = X.Val
                            SDYADMIGFORCEDRETURN(X.Actor, X.Partner) = DYADMIGFORCEDRETURN(X.Actor, X.Partner)
                            ' A pair with no base-year forced return is stamped with 1, the first
                            ' year index; later years compare IY against this stamp to decide how
                            ' fast returns ramp up.
                            If DYADMIGFORCEDRETURN(X.Actor, X.Partner) = 0 Then
                                DYADMIGFORRETLST0(X.Actor, X.Partner) = 1
                            End If
                        Next

                        Dim XD4 = From s In cntX2D.DYADPOPFOREIGN
                                  Where s.Year = FirstYear
                        For Each X In XD4.ToList()
                            DYADPOPFOREIGN(X.Actor, X.Partner) = X.Val
                        Next

                        Dim XD5 = From s In cntX2D.DYADPOPFOREIGNFORCED
                                  Where s.Year = FirstYear
                        ' Forced foreign stocks seed the stock-based share matrix and its row
                        ' totals in the same way that forced flows seed the flow-based one.
                        For Each X In XD5.ToList()
                            DYADPOPFOREIGNFORCED(X.Actor, X.Partner) = X.Val
                            SDYADPOPFOREIGNFORCED(X.Actor, X.Partner) = DYADPOPFOREIGNFORCED(X.Actor, X.Partner)

                            SharesStockForced(X.Actor, X.Partner) = DYADPOPFOREIGNFORCED(X.Actor, X.Partner)
                            SharesStockForced(X.Actor, NR + 1) = SharesStockForced(X.Actor, NR + 1) + SharesStockForced(X.Actor, X.Partner)

                            SSharesStockForced(X.Actor, X.Partner) = DYADPOPFOREIGNFORCED(X.Actor, X.Partner)
                            SSharesStockForced(X.Actor, NR + 1) = SharesStockForced(X.Actor, NR + 1)
                        Next

                        ' Forces MIGIN minus MIGOUT to equal the region's net migrants, with
                        ' MIGRANTS converted from millions to persons. For example, MIGIN 5e5,
                        ' MIGOUT 8e5 and MIGRANTS 0.1 give a net of -3e5, which is below 1e5, so
                        ' MIGIN becomes 1e5 + 8e5 = 9e5. A net that is too high is fixed by
                        ' lowering MIGOUT instead.
                        For i = 1 To NR
                            If (MIGIN(i) - MIGOUT(i) < MIGRANTS(i) * 1000000.0!) Then
                                MIGIN(i) = MIGRANTS(i) * 1000000.0! + MIGOUT(i)
                            Else
                                If (MIGIN(i) - MIGOUT(i) > MIGRANTS(i) * 1000000.0!) Then
                                    MIGOUT(i) = MIGIN(i) - MIGRANTS(i) * 1000000.0!
                                End If
                            End If
                        Next i

                        ' The consistent in and out totals are passed to these calls in this order
                        ' before the target tables are read.
                        BuildSharesMatrix(MIGIN, MIGOUT)
                        BalanceMigrationFlowsInAndOut(MIGIN, MIGOUT, 0)
                        LoadDefDyadPars()

                        Dim XD6 = From s In cntX2D.DYADMIGFORCEDTARGETPCTPOP
                                  Where s.Year = FirstYear
                        For Each X In XD6.ToList()
                            IDYADMIGFORCEDTARGETPCTPOP(X.Actor, X.Partner) = X.Val
                        Next
                        Dim XD7 = From s In cntX2D.DYADMIGVOLTARGETPCTPOP
                                  Where s.Year = FirstYear
                        For Each X In XD7.ToList()
                            IDYADMIGVOLTARGETPCTPOP(X.Actor, X.Partner) = X.Val
                        Next

                        ' A raw connection is taken from the context so that corrected first-year
                        ' values can be written back with UPDATE statements while the pair loop
                        ' runs.
                        Using cmdX As DbConnection = cntX2D.Database.GetDbConnection()

                            For i = 1 To NR
                                For j = 1 To NR
                                    ' The voluntary flow is whatever remains of the total flow
                                    ' after forced flows and forced returns are taken out.
                                    DYADMIGVOL(i, j) = XDYADMIG(i, j) - DYADMIGFORCED(i, j) - DYADMIGFORCEDRETURN(i, j)
                                    ' When the parts exceed the total, the forced return is first
                                    ' capped at the total. What is left is then split 5% voluntary
                                    ' and 95% forced. For example, total 100, forced 120 and
                                    ' return 10 give voluntary -30; the return stays at 10,
                                    ' voluntary becomes 4.5 and forced becomes 85.5.
                                    If (DYADMIGVOL(i, j) < 0) Then
                                        'Don't hold onto forced migrants if forced returns occur that are comparable
                                        If (XDYADMIG(i, j) - DYADMIGFORCEDRETURN(i, j) < 0) Then
                                            ' The capped return is written back to the database so
                                            ' that the stored base year matches the in-memory
                                            ' value.
                                            DYADMIGFORCEDRETURN(i, j) = XDYADMIG(i, j)
                                            SDYADMIGFORCEDRETURN(i, j) = DYADMIGFORCEDRETURN(i, j)
                                            Using cmd8 As DbCommand = cmdX.CreateCommand()
                                                Dim sqlSelect8 As String = "UPDATE DYADMIGRANTFORCEDRETURN" & " " &
                                                                    "SET [Val] = @Val" & " " &
                                                                    "WHERE Actor = @Actor AND Partner = @Partner AND Year = @Year"
                                                cmd8.CommandText = sqlSelect8
                                                AddDyadicUpdateParameter(cmd8, "@Val", DYADMIGFORCEDRETURN(i, j))
                                                AddDyadicUpdateParameter(cmd8, "@Actor", i)
                                                AddDyadicUpdateParameter(cmd8, "@Partner", j)
                                                AddDyadicUpdateParameter(cmd8, "@Year", CInt(FirstYear))
                                                cmd8.ExecuteNonQuery()
                                            End Using
                                        End If
                                        DYADMIGVOL(i, j) = (XDYADMIG(i, j) - DYADMIGFORCEDRETURN(i, j)) * 0.05!
                                        DYADMIGFORCED(i, j) = (XDYADMIG(i, j) - DYADMIGFORCEDRETURN(i, j)) * 0.95!
                                        SDYADMIGFORCED(i, j) = DYADMIGFORCED(i, j)
                                        ' The re-split forced flow is also persisted for the base
                                        ' year.
                                        Using cmd7 As DbCommand = cmdX.CreateCommand()
                                            Dim sqlSelect7 As String = "UPDATE DYADMIGRANTFORCED" & " " &
                                                                    "SET [Val] = @Val" & " " &
                                                                    "WHERE Actor = @Actor AND Partner = @Partner AND Year = @Year"
                                            cmd7.CommandText = sqlSelect7
                                            AddDyadicUpdateParameter(cmd7, "@Val", DYADMIGFORCED(i, j))
                                            AddDyadicUpdateParameter(cmd7, "@Actor", i)
                                            AddDyadicUpdateParameter(cmd7, "@Partner", j)
                                            AddDyadicUpdateParameter(cmd7, "@Year", CInt(FirstYear))
                                            cmd7.ExecuteNonQuery()
                                        End Using

                                    End If

                                    ' The voluntary foreign stock is the total stock minus the
                                    ' forced stock. If that is negative, voluntary is set to zero,
                                    ' the total is raised to the forced stock, and the pair is
                                    ' flagged.
                                    DYADPOPFOREIGNVOL(i, j) = DYADPOPFOREIGN(i, j) - DYADPOPFOREIGNFORCED(i, j)
                                    If (DYADPOPFOREIGNVOL(i, j) < 0) Then
                                        DYADPOPFOREIGNVOL(i, j) = 0
                                        DYADPOPFOREIGN(i, j) = DYADPOPFOREIGNFORCED(i, j)
                                        SDYADPOPFOREIGN(i, j) = DYADPOPFOREIGN(i, j)
                                        bPOPFOREIGNUPDATE(i, j) = True
                                    End If

                                    SDYADPOPFOREIGNVOL(i, j) = DYADPOPFOREIGNVOL(i, j)
                                    ' Rebuilding the total from its parts keeps DYADPOPFOREIGN
                                    ' equal to voluntary plus forced for every pair.
                                    DYADPOPFOREIGN(i, j) = DYADPOPFOREIGNVOL(i, j) + DYADPOPFOREIGNFORCED(i, j)
                                    SDYADPOPFOREIGN(i, j) = DYADPOPFOREIGN(i, j)
                                Next
                            Next
                        End Using

                        For i = 1 To NR
                            For j = 1 To NR
                                ' A multiplier other than 1 scales the total flow. It is applied
                                ' after the voluntary split above, so DYADMIGVOL still reflects
                                ' the unscaled total.
                                If (migrantsmissingm(i, j) <> 1) Then
                                    XDYADMIG(i, j) = XDYADMIG(i, j) * migrantsmissingm(i, j)
                                End If
                            Next
                        Next

                        ' The forced-flow gravity term is evaluated only for off-diagonal pairs
                        ' that already hold a positive forced stock, which keeps the last
                        ' logarithm finite. Each origin's terms are summed for the normalisation
                        ' that follows.
                        For i = 1 To NR
                            GravityForced(i) = 0
                            For j = 1 To NR
                                If (i <> j And SDYADPOPFOREIGNFORCED(i, j) > 0) Then
                                    dif =
                                        0.8147626 -
                                        0.0578553 * Log(AMAX(DistanceBilat(i, j), 1)) +
                                    0.0997219 * Log(POP(i)) -
                                    0.1751769 * Log(C(i) / POP(i) / (C(j) / POP(j))) +
                                    0.2205637 * Log(GDPPCP(i) * 1000) +
                                    0.1618265 * Log(SDYADPOPFOREIGNFORCED(i, j) / (POP(j) * 1000000.0!))
                                    GravityDyadForced(i, j) = Exp(dif)
                                    GravityForced(i) = GravityForced(i) + GravityDyadForced(i, j)
                                End If
                            Next
                        Next
                        ' Dividing by the origin total turns each row into shares that add up to
                        ' 1. A row with no eligible pairs keeps its zeros. The saved copy is the
                        ' baseline that later years divide by.
                        For i = 1 To NR
                            For j = 1 To NR
                                If (i <> j) Then
                                    If (GravityForced(i) > 0) Then GravityDyadForced(i, j) = GravityDyadForced(i, j) / GravityForced(i)
                                    SGravityDyadForced(i, j) = GravityDyadForced(i, j)
                                End If
                            Next
                        Next

                        'Obtain Initial Bilateral Migration Levels (DYADMIGVOL) and Updated Bilat Pop Foreign (DYADPOPFOREIGN)
                        For i = 1 To NR
                            ' SPopForeignIn(i) adds up the stocks DYADPOPFOREIGN(j, i), meaning
                            ' people from every j living in i, in millions; the gravity terms
                            ' below use it for the destination.
                            SPopForeignIn(i) = 0
                            For j = 1 To NR
                                SDYADMIGVOL(i, j) = DYADMIGVOL(i, j)
                                SDYADPOPFOREIGN(i, j) = DYADPOPFOREIGN(i, j)
                                SXDYADMIG(i, j) = XDYADMIG(i, j)
                                SPopForeignIn(i) = SPopForeignIn(i) + DYADPOPFOREIGN(j, i) / 1000000.0!
                            Next
                        Next

                        ' These five tables are cleared here because the first-year rows for them
                        ' are bulk inserted again after this context is closed.
                        cntX2D.Clear(GetType(XDYADMIGRANT))
                        cntX2D.Clear(GetType(MDYADMIGRANT))
                        cntX2D.Clear(GetType(DYADMIGRANTVOL))
                        cntX2D.Clear(GetType(DYADPOPFOREIGNVOL))
                        cntX2D.Clear(GetType(DYADPOPFOREIGN))

                        ' The voluntary gravity prediction, in persons, is computed only for pairs
                        ' with a positive foreign stock. The shared-stock term is floored at
                        ' 0.0001 million so that its logarithm stays finite. Contiguity adds its
                        ' coefficient only when the flag equals 1.
                        For i = 1 To NR
                            GRAVITYMIG(i) = 0
                            For j = 1 To NR
                                If (i <> j And SDYADPOPFOREIGN(i, j) > 0) Then
                                    If (contiguity(i, j) = 1) Then
                                        contig = 1
                                    Else
                                        contig = 0
                                    End If
                                    dif =
                                    -4.744 -
                                0.36 * Log(AMAX(DistanceBilat(i, j), 1)) +
                                1.033 * contig +
                                0.318 * Log(POP(i)) +
                                0.546 * Log(POP(j)) -
                                0.364 * Log(C(i) / POP(i) / (C(j) / POP(j))) +
                                0.233 * Log(SDYADPOPFOREIGN(i, j) / (POP(j) * 1000000.0!)) -
                                0.255 * Log(100 * AMAX(SPopForeignIn(j), 0.0001) / POP(j))
                                    GRAVITYDYADMIG(i, j) = Exp(dif) * 1000000.0!
                                    GRAVITYMIG(i) = GRAVITYMIG(i) + GRAVITYDYADMIG(i, j)
                                    ' The ratio of observed voluntary flow to the prediction is
                                    ' kept. The unnormalised prediction is saved so that later
                                    ' years can scale voluntary flows by how much the prediction
                                    ' changes.
                                    SHIFTGRAVITYDYADMIG(i, j) = DYADMIGVOL(i, j) / GRAVITYDYADMIG(i, j)
                                    SGRAVITYDYADMIGVAL(i, j) = GRAVITYDYADMIG(i, j)
                                End If
                            Next
                        Next
                        ' As with the forced gravity, each origin row is normalised into shares,
                        ' leaving rows without predictions untouched.
                        For i = 1 To NR
                            For j = 1 To NR
                                If (i <> j) Then
                                    If (GRAVITYMIG(i) > 0) Then GRAVITYDYADMIG(i, j) = GRAVITYDYADMIG(i, j) / GRAVITYMIG(i)
                                    SGRAVITYDYADMIG(i, j) = GRAVITYDYADMIG(i, j)
                                End If
                            Next
                        Next

                        'Bring over Limits on Migration as % of Population
                        For i = 1 To NR
                            For j = 1 To NR
                                IDYADMIGFORCEDPCTPOP(i, j) = DYADMIGFORCED(i, j) / POP(i) / 10000.0!
                                IDYADMIGVOLPCTPOP(i, j) = DYADMIGVOL(i, j) / POP(i) / 10000.0!
                            Next
                        Next

                        cntX2D.Flush()
                    End Using

                    Using cntx2D2 As New IFsForDyadicContext()
                        Dim CNDyad = cntx2D2.Database.GetDbConnection()
                        If CNDyad.State = System.Data.ConnectionState.Closed Then CNDyad.Open()
                        Using cmd10 As DbCommand = CNDyad.CreateCommand()
                            cmd10.CommandText =
                            "PRAGMA foreign_keys = OFF;
                        PRAGMA ignore_check_constraints = ON;
                        PRAGMA journal_mode = MEMORY;
                        PRAGMA synchronous = OFF;"
                            cmd10.ExecuteNonQuery()
                        End Using
                        cntx2D2.Database.AutoTransactionsEnabled = False
                        cntx2D2.ChangeTracker.AutoDetectChangesEnabled = False
                        cntx2D2.ChangeTracker.LazyLoadingEnabled = False

                        cntx2D2.BulkInsertXDYADMIGRANT(XDYADMIG, FirstYear + 0, NR)
                        ' The M table receives the same total-flow matrix as the X table for the
                        ' base year.
                        cntx2D2.BulkInsertMDYADMIGRANT(XDYADMIG, FirstYear + 0, NR)
                        cntx2D2.BulkInsertDYADMIGRANTVOL(DYADMIGVOL, FirstYear + 0, NR)
                        cntx2D2.BulkInsertDYADPOPFOREIGNVOL(DYADPOPFOREIGNVOL, FirstYear + 0, NR)

                        ' In this branch IY is 1, so this year argument also equals FirstYear.
                        cntx2D2.BulkInsertDYADPOPFOREIGN(DYADPOPFOREIGN, FirstYear + IY - 1, NR)
                    End Using
                Else
                    ' From here on, every year after the first starts from the values saved in the
                    ' previous year.
                    Call LoadDetailedDyadPars()

                    ' This is the same voluntary gravity expression as in the first year, but with
                    ' the sc and sGDPPCP inputs. The raw prediction is kept in GRAVITYDYADMIGVAL
                    ' so it can be compared with last year's saved value further below.
                    For i = 1 To NR
                        GRAVITYMIG(i) = 0
                        For j = 1 To NR
                            If (i <> j And SDYADPOPFOREIGN(i, j) > 0) Then
                                If (contiguity(i, j) = 1) Then
                                    contig = 1
                                Else
                                    contig = 0
                                End If
                                dif =
                                    -4.744 -
                                0.36 * Log(AMAX(DistanceBilat(i, j), 1)) +
                                1.033 * contig +
                                0.318 * Log(POP(i)) +
                                0.546 * Log(POP(j)) -
                                0.364 * Log(sc(i) / POP(i) / (sc(j) / POP(j))) +
                                0.233 * Log(SDYADPOPFOREIGN(i, j) / (POP(j) * 1000000.0!)) -
                                0.255 * Log(100 * AMAX(SPopForeignIn(j), 0.0001) / POP(j))
                                GRAVITYDYADMIGVAL(i, j) = Exp(dif) * 1000000.0!
                                GRAVITYMIG(i) = GRAVITYMIG(i) + GRAVITYDYADMIGVAL(i, j)
                            End If
                        Next
                    Next
                    ' When an origin has no positive prediction, its normalised shares are left at
                    ' their previous values rather than being reset.
                    For i = 1 To NR
                        For j = 1 To NR
                            If (i <> j) Then
                                If (GRAVITYMIG(i) > 0) Then GRAVITYDYADMIG(i, j) = GRAVITYDYADMIGVAL(i, j) / GRAVITYMIG(i)
                            End If
                        Next
                    Next

                    ' Unlike the first-year pass, pairs that are not eligible are explicitly
                    ' zeroed here, so shares do not linger once a forced stock disappears.
                    For i = 1 To NR
                        GravityForced(i) = 0
                        For j = 1 To NR
                            If (i <> j And SDYADPOPFOREIGNFORCED(i, j) > 0) Then
                                dif =
                                    0.8147626 -
                                    0.0578553 * Log(AMAX(DistanceBilat(i, j), 1)) +
                                    0.0997219 * Log(POP(i)) -
                                    0.1751769 * Log(sc(i) / POP(i) / (sc(j) / POP(j))) +
                                    0.2205637 * Log(sGDPPCP(i) * 1000) +
                                    0.1618265 * Log(SDYADPOPFOREIGNFORCED(i, j) / (POP(j) * 1000000.0!))
                                GravityDyadForced(i, j) = Exp(dif)
                                GravityForced(i) = GravityForced(i) + GravityDyadForced(i, j)
                            Else
                                GravityDyadForced(i, j) = 0
                            End If
                        Next
                    Next
                    For i = 1 To NR
                        For j = 1 To NR
                            If (i <> j) Then
                                If (GravityForced(i) > 0) Then GravityDyadForced(i, j) = GravityDyadForced(i, j) / GravityForced(i)
                            End If
                        Next
                    Next

                    ' Row totals in column NR + 1 are rebuilt from zero. Flow and stock shares are
                    ' each scaled by the ratio of this year's gravity share to last year's. Pairs
                    ' whose previous gravity share was zero are skipped, which also avoids
                    ' dividing by zero.
                    For i = 1 To NR
                        SharesFlowForced(i, NR + 1) = 0
                        SharesStockForced(i, NR + 1) = 0
                        SharesForced(i, NR + 1) = 0
                        For j = 1 To NR
                            If (i <> j And SGravityDyadForced(i, j) > 0) Then
                                'YBAR
                                SharesFlowForced(i, j) = SSharesFlowForced(i, j) * GravityDyadForced(i, j) / SGravityDyadForced(i, j)
                                SharesFlowForced(i, NR + 1) = SharesFlowForced(i, NR + 1) + SharesFlowForced(i, j)

                                'ONE
                                SharesStockForced(i, j) = SSharesStockForced(i, j) * GravityDyadForced(i, j) / SGravityDyadForced(i, j)
                                SharesStockForced(i, NR + 1) = SharesStockForced(i, NR + 1) + SharesStockForced(i, j)

                                'ZERO
                                If (SharesFlowForced(i, j) = 0 And IY < 5) Then
                                    SharesForced(i, j) = ConvergeOverTime(SharesFlowForced(i, j), SharesStockForced(i, j) / (5 - IY), 50)
                                Else
                                    SharesForced(i, j) = ConvergeOverTime(SharesFlowForced(i, j), SharesStockForced(i, j), 50)
                                End If
                                SharesForced(i, NR + 1) = SharesForced(i, NR + 1) + SharesForced(i, j)
                            End If
                        Next
                    Next

                    ' The gravity shares are saved only after the share update above has used last
                    ' year's values as its denominators; moving this earlier would make every
                    ' ratio 1.
                    For i = 1 To NR
                        For j = 1 To NR
                            SGravityDyadForced(i, j) = GravityDyadForced(i, j)
                        Next
                    Next

                    'Second, allocate forced migrants with dyad shares (and gravity)
                    For i = 1 To NR
                        ' When a previous estimate exists, the new total forced outflow is last
                        ' year's dyadic total scaled by the new estimate cd over the old one. For
                        ' example, a dyadic total of 2e5, an old estimate of 4e5 and cd = 6e5 give
                        ' 3e5. That total is then spread in proportion to the pair shares.
                        If (SMIGFORCEDEST(i) > 0) Then
                            cd = Exp(3.469 - 12.8129 * SGOVINDSECUR(i)) * POP(i) / 100.0!
                            ' VB names are case-insensitive, so this is the same array as
                            ' MigrantsForcedOut; it holds persons here and is converted to
                            ' millions near the end.
                            MIGRANTSFORCEDOUT(i) = 0
                            For j = 1 To NR
                                MIGRANTSFORCEDOUT(i) = MIGRANTSFORCEDOUT(i) + SDYADMIGFORCED(i, j)
                            Next
                            MIGRANTSFORCEDOUT(i) = MIGRANTSFORCEDOUT(i) * cd / SMIGFORCEDEST(i)
                            SMIGFORCEDEST(i) = cd
                            For j = 1 To NR
                                ' When the origin has no shares, the pair flows keep last year's
                                ' values in this branch.
                                If (SharesForced(i, NR + 1) > 0) Then
                                    DYADMIGFORCED(i, j) = MIGRANTSFORCEDOUT(i) * SharesForced(i, j) / SharesForced(i, NR + 1)
                                    SDYADMIGFORCED(i, j) = DYADMIGFORCED(i, j)
                                End If
                            Next
                        Else
                            ' Without a previous estimate, a positive risk value sets the total
                            ' from a quadratic in that risk, floored at zero. Origins with no
                            ' shares then get zero flows.
                            If (SGOVRISK(i) > 0) Then
                                cd = AMAX((-0.076 + 1.103 * (SGOVRISK(i) ^ 2)) * POP(i), 0)
                                MIGRANTSFORCEDOUT(i) = cd
                                SMIGFORCEDEST(i) = cd
                                For j = 1 To NR
                                    If (SharesForced(i, NR + 1) = 0) Then
                                        DYADMIGFORCED(i, j) = 0
                                    Else
                                        DYADMIGFORCED(i, j) = MIGRANTSFORCEDOUT(i) * SharesForced(i, j) / SharesForced(i, NR + 1)
                                    End If
                                    SDYADMIGFORCED(i, j) = DYADMIGFORCED(i, j)
                                Next
                            End If
                        End If

                        ' The exogenous multipliers are applied, and the results are also saved,
                        ' so next year's baseline already includes them.
                        For j = 1 To NR
                            DYADMIGFORCED(i, j) = DYADMIGFORCED(i, j) * dyadmigrantforcedm(i, j)
                            DYADMIGFORCED(i, j) = DYADMIGFORCED(i, j) * migrateoutm(i)
                            DYADMIGFORCED(i, j) = DYADMIGFORCED(i, j) * migrateinm(j)
                            SDYADMIGFORCED(i, j) = DYADMIGFORCED(i, j)
                        Next j
                    Next i

                    ' The share matrices are saved as next year's starting point for the
                    ' gravity-ratio scaling.
                    For i = 1 To NR
                        For j = 1 To NR
                            SSharesFlowForced(i, j) = SharesFlowForced(i, j)
                            SSharesStockForced(i, j) = SharesStockForced(i, j)
                            SSharesForced(i, j) = SharesForced(i, j)
                        Next
                    Next

                    ' The voluntary target path is used only if four things hold: the forced flow
                    ' is still above its target (percent converted back to persons with POP ×
                    ' 10000), the voluntary target exceeds the base-year level, the forced base
                    ' and target differ (which keeps the division on the next line valid), and the
                    ' pair's switch is on.
                    For i = 1 To NR
                        For j = 1 To NR
                            If (DYADMIGFORCED(i, j) > IDYADMIGFORCEDTARGETPCTPOP(i, j) * POP(i) * 10000 And
                                IDYADMIGVOLTARGETPCTPOP(i, j) > IDYADMIGVOLPCTPOP(i, j) And
                                IDYADMIGFORCEDPCTPOP(i, j) - IDYADMIGFORCEDTARGETPCTPOP(i, j) <> 0 And
                            dyadmigvoltargetsw(i, j) > 0) Then
                                ' cd is the fraction of the way the forced flow has fallen from
                                ' its base-year percentage toward its target, floored at 0. For
                                ' example, base 2%, target 0.5% and current 1.25% give 1 -
                                ' 0.75/1.5 = 0.5, so the voluntary percentage moves halfway from
                                ' its base toward its target.
                                cd = AMAX(1 - (DYADMIGFORCED(i, j) / POP(i) / 10000 - IDYADMIGFORCEDTARGETPCTPOP(i, j)) / (IDYADMIGFORCEDPCTPOP(i, j) - IDYADMIGFORCEDTARGETPCTPOP(i, j)), 0)
                                DYADMIGVOL(i, j) = (IDYADMIGVOLPCTPOP(i, j) + cd * (IDYADMIGVOLTARGETPCTPOP(i, j) - IDYADMIGVOLPCTPOP(i, j))) * POP(i) * 10000
                                VolTarget(i, j) = DYADMIGVOL(i, j)
                                ' Growth over last year's voluntary flow is limited by the factor
                                ' from ConvergeOverTime. With no previous flow the factor is 0, so
                                ' the flow becomes 0.
                                If (SDYADMIGVOL(i, j) > 0) Then dif = ConvergeOverTime(DYADMIGVOL(i, j) / SDYADMIGVOL(i, j), 1.1, 6) Else dif = 0
                                DYADMIGVOL(i, j) = Amin(DYADMIGVOL(i, j), dif * SDYADMIGVOL(i, j))
                            Else
                                ' Otherwise the voluntary flow follows the change in the raw
                                ' gravity prediction, capped at doubling. For example, a
                                ' prediction rising from 1000 to 3000 gives a ratio of 3, capped
                                ' to 2.
                                If (SGRAVITYDYADMIGVAL(i, j) > 0) Then
                                    DYADMIGVOL(i, j) = SDYADMIGVOL(i, j) * Amin(GRAVITYDYADMIGVAL(i, j) / SGRAVITYDYADMIGVAL(i, j), 2.0!)
                                Else
                                    DYADMIGVOL(i, j) = SDYADMIGVOL(i, j)
                                End If
                            End If
                            ' The saved values are taken before the multipliers below, so the
                            ' multipliers do not compound from year to year.
                            SDYADMIGVOL(i, j) = DYADMIGVOL(i, j)
                            SGRAVITYDYADMIG(i, j) = GRAVITYDYADMIG(i, j)
                            SGRAVITYDYADMIGVAL(i, j) = GRAVITYDYADMIGVAL(i, j)


                            DYADMIGVOL(i, j) = DYADMIGVOL(i, j) * tradeexportdyadm2(i, j, 4)
                            DYADMIGVOL(i, j) = DYADMIGVOL(i, j) * migrateoutm(i)
                            DYADMIGVOL(i, j) = DYADMIGVOL(i, j) * migrateinm(j)

                            ' contig is reused here as the part of the flow that adds to the
                            ' origin's stock in the host. It is 0.5 when the forced flow
                            ' dominates; otherwise it is i's share of the pair's two-way voluntary
                            ' stocks. For example, 300 i-born in j and 100 j-born in i give 0.75.
                            If (DYADMIGFORCED(i, j) > DYADMIGVOL(i, j)) Then
                                contig = 0.5!
                            Else
                                If (SDYADPOPFOREIGNVOL(i, j) + SDYADPOPFOREIGNVOL(j, i) > 0) Then
                                    contig = SDYADPOPFOREIGNVOL(i, j) / (SDYADPOPFOREIGNVOL(i, j) + SDYADPOPFOREIGNVOL(j, i))
                                Else
                                    contig = 0
                                End If
                            End If

                            ' The ratio of the two directional multipliers tilts that share, which
                            ' is capped at 1. A zero reverse multiplier forces the share to 1.
                            contig = contig * migsharenativem(i, j)
                            If (migsharenativem(j, i) > 0) Then
                                contig = contig / migsharenativem(j, i)
                            Else
                                contig = 1
                            End If
                            If (contig > 1) Then contig = 1
                            ' The remaining part, 1 - contig, counts as j-born people returning
                            ' home, so the flow is capped to keep that part within their stock in
                            ' i. The guard avoids dividing by zero when contig is 1.
                            If (contig < 1) Then
                                DYADMIGVOL(i, j) = Amin(DYADMIGVOL(i, j), SDYADPOPFOREIGNVOL(j, i) / (1 - contig))
                            End If
                            ' A second cap keeps the returning part within the pair's limit
                            ' fraction of that stock. When contig is 1 the left side is zero and
                            ' the cap does not apply.
                            If (DYADMIGVOL(i, j) * (1 - contig) > limit4returningmigs(j, i) * SDYADPOPFOREIGNVOL(j, i)) Then
                                DYADMIGVOL(i, j) = limit4returningmigs(j, i) * SDYADPOPFOREIGNVOL(j, i) / (1 - contig)
                            End If
                        Next
                    Next

                    ' These local arrays start at zero on every call. They sum voluntary flows by
                    ' origin and by destination.
                    Dim DYADFORCEDOUT(NR) As Single, DYADFORCEDIN(NR) As Single
                    For i = 1 To NR
                        For j = 1 To NR
                            DYADFORCEDIN(j) = DYADFORCEDIN(j) + DYADMIGVOL(i, j)
                            DYADFORCEDOUT(i) = DYADFORCEDOUT(i) + DYADMIGVOL(i, j)
                        Next
                    Next
                    For i = 1 To NR
                        ' Total voluntary outflow is capped at 10% of the working-age population
                        ' in persons, times the native share, with the foreign share capped at
                        ' 0.99. For example, 10 million aged 15 to 65 with a 20% foreign share
                        ' give a cap of 8e5. An outflow of 1.6e6 then gets scaled by 0.5.
                        If (DYADFORCEDOUT(i) > 0.1 * sPOP15TO65(i) * 1000000 * (1 - Amin(SPopForeignIn(i) / POP(i), 0.99))) Then
                            dif = 0.1 * sPOP15TO65(i) * 1000000 * (1 - Amin(SPopForeignIn(i) / POP(i), 0.99)) / DYADFORCEDOUT(i)
                            For j = 1 To NR
                                DYADMIGVOL(i, j) = DYADMIGVOL(i, j) * dif
                                SDYADMIGVOL(i, j) = DYADMIGVOL(i, j)
                            Next
                            ' Inflows into the same region are rescaled as well: by the same
                            ' factor, or, when the balance switch is not 1 and there are inflows,
                            ' by a factor built from net migrants and the cap.
                            If (migratebalancesw <> 1 And DYADFORCEDIN(i) >= 0.000001) Then
                                dif = (MIGRANTS(i) + 0.1 * sPOP15TO65(i) * 1000000 * (1 - Amin(SPopForeignIn(i) / POP(i), 0.99))) / DYADFORCEDIN(i)
                            End If
                            For j = 1 To NR
                                DYADMIGVOL(j, i) = DYADMIGVOL(j, i) * dif
                                SDYADMIGVOL(j, i) = DYADMIGVOL(j, i)
                            Next
                        End If
                    Next

                    'Forced returns are flexible, so (if possible) they are not adjusted.  Also, they go back to basin of origin only.
                    For i = 1 To NR
                        For j = 1 To NR
                            If (i <> j) Then
                                If (SDYADPOPFOREIGNFORCED(i, j) > 0) Then
                                    If (SDYADMIGFORCED(i, j) * dyadforcedreturnsignal(i, j) < SDYADMIGVOL(i, j)) Then 'Any forced migrants left?
                                        If (SDYADMIGVOL(i, j) > SDYADPOPFOREIGNFORCED(i, j) / 5) Then
                                            DYADMIGFORCEDRETURN(j, i) = 0
                                        Else
                                            ' The return ramps with the years since returns were
                                            ' last zero: more than 2 years gives the full gap, 2
                                            ' years gives half, and fewer gives a quarter. For
                                            ' example, a stock of 1e5 and voluntary flow of 5e3
                                            ' give a gap of 1.5e4, or 3750 at a quarter.
                                            If (IY - DYADMIGFORRETLST0(j, i) > 2) Then
                                                DYADMIGFORCEDRETURN(j, i) = SDYADPOPFOREIGNFORCED(i, j) / 5 - DYADMIGVOL(i, j)
                                            Else
                                                If (IY - DYADMIGFORRETLST0(j, i) > 1) Then
                                                    DYADMIGFORCEDRETURN(j, i) = (SDYADPOPFOREIGNFORCED(i, j) / 5 - DYADMIGVOL(i, j)) / 2
                                                Else
                                                    DYADMIGFORCEDRETURN(j, i) = (SDYADPOPFOREIGNFORCED(i, j) / 5 - DYADMIGVOL(i, j)) / 4
                                                End If
                                            End If
                                            DYADMIGFORCEDRETURN(j, i) = AMAX(DYADMIGFORCEDRETURN(j, i), 0)
                                        End If
                                    ElseIf (SDYADMIGFORCEDRETURN(j, i) > 0 And IY < 6) Then
                                        DYADMIGFORCEDRETURN(j, i) = Amin(SDYADMIGFORCEDRETURN(j, i) / 2, SDYADPOPFOREIGNFORCED(i, j) / 5)
                                    Else
                                        DYADMIGFORCEDRETURN(j, i) = 0
                                    End If
                                Else
                                    DYADMIGFORCEDRETURN(j, i) = 0
                                End If
                                ' The return is capped by the limit fraction of last year's total
                                ' flow from i to j, then the exogenous addition is applied. Every
                                ' year with a zero return restarts the ramp counter.
                                DYADMIGFORCEDRETURN(j, i) = Amin(DYADMIGFORCEDRETURN(j, i), SXDYADMIG(i, j) * dyadforcedreturnlimitm(j, i))
                                DYADMIGFORCEDRETURN(j, i) = DYADMIGFORCEDRETURN(j, i) + dyadmigforcedreturnadd(j, i)
                                SDYADMIGFORCEDRETURN(j, i) = DYADMIGFORCEDRETURN(j, i)
                                If (DYADMIGFORCEDRETURN(j, i) = 0) Then DYADMIGFORRETLST0(j, i) = IY
                            End If
                        Next
                    Next
                    ' Each total flow is rebuilt as the sum of its three parts.
                    For i = 1 To NR
                        For j = 1 To NR
                            XDYADMIG(i, j) = DYADMIGVOL(i, j) + DYADMIGFORCED(i, j) + DYADMIGFORCEDRETURN(i, j)
                        Next
                    Next

                    If (migratebalancesw <> 0) Then Call AdjustNetMigration()

                    ' The year's change in net migrants, converted to persons, is spread over
                    ' inflow and outflow in proportion to their size. For example, in 6e5, out 4e5
                    ' and change +1e5 give in 6.6e5 and out 3.6e5, so net rises by exactly 1e5.
                    If (migratebalancesw <> 1) Then
                        For i = 1 To NR
                            dif = (MIGRANTS(i) - smigrants(i)) * 1000000
                            cd = MIGIN(i) + MIGOUT(i)
                            If (cd > 0) Then
                                MIGIN(i) = MIGIN(i) + dif * MIGIN(i) / cd
                                MIGOUT(i) = MIGOUT(i) - dif * MIGOUT(i) / cd
                            End If
                        Next
                        BuildSharesMatrix(MIGIN, MIGOUT)
                        BalanceMigrationFlowsInAndOut(MIGIN, MIGOUT, 0)

                        ' The parts are reconciled with the rebalanced totals in priority order.
                        ' Only the voluntary flow is rescaled if it alone can absorb the
                        ' difference. Otherwise voluntary and forced flows are rescaled together.
                        ' As a last resort all three parts are scaled, which is always possible
                        ' because their sum is positive.
                        For i = 1 To NR
                            For j = 1 To NR
                                If (i <> j And DYADMIGVOL(i, j) + DYADMIGFORCED(i, j) + DYADMIGFORCEDRETURN(i, j) > 0) Then
                                    If (XDYADMIG(i, j) > DYADMIGFORCEDRETURN(i, j) + DYADMIGFORCED(i, j) And DYADMIGVOL(i, j) >= 1.0E-06) Then
                                        dif = (XDYADMIG(i, j) - DYADMIGFORCEDRETURN(i, j) - DYADMIGFORCED(i, j)) / DYADMIGVOL(i, j)
                                        DYADMIGVOL(i, j) = DYADMIGVOL(i, j) * dif
                                        SDYADMIGVOL(i, j) = DYADMIGVOL(i, j)
                                    ElseIf (XDYADMIG(i, j) > DYADMIGFORCEDRETURN(i, j) And DYADMIGVOL(i, j) + DYADMIGFORCED(i, j) >= 0.000001) Then
                                        dif = (XDYADMIG(i, j) - DYADMIGFORCEDRETURN(i, j)) / (DYADMIGVOL(i, j) + DYADMIGFORCED(i, j))
                                        DYADMIGVOL(i, j) = DYADMIGVOL(i, j) * dif
                                        SDYADMIGVOL(i, j) = DYADMIGVOL(i, j)
                                        DYADMIGFORCED(i, j) = DYADMIGFORCED(i, j) * dif
                                        SDYADMIGFORCED(i, j) = DYADMIGFORCED(i, j)
                                    Else
                                        dif = XDYADMIG(i, j) / (DYADMIGVOL(i, j) + DYADMIGFORCED(i, j) + DYADMIGFORCEDRETURN(i, j))
                                        DYADMIGVOL(i, j) = DYADMIGVOL(i, j) * dif
                                        SDYADMIGVOL(i, j) = DYADMIGVOL(i, j)
                                        DYADMIGFORCED(i, j) = DYADMIGFORCED(i, j) * dif
                                        SDYADMIGFORCED(i, j) = DYADMIGFORCED(i, j)
                                        DYADMIGFORCEDRETURN(i, j) = DYADMIGFORCEDRETURN(i, j) * dif
                                        SDYADMIGFORCEDRETURN(i, j) = DYADMIGFORCEDRETURN(i, j)
                                    End If
                                End If

                            Next
                        Next
                    End If

                    ' Totals are saved before the missing-migrant multiplier, so next year's
                    ' return cap uses unscaled flows.
                    For i = 1 To NR
                        For j = 1 To NR
                            SXDYADMIG(i, j) = XDYADMIG(i, j)
                        Next
                    Next

                    ' The multiplier scales only the total and the voluntary flow; the forced
                    ' parts stay as computed.
                    For i = 1 To NR
                        For j = 1 To NR
                            If (migrantsmissingm(i, j) <> 1) Then
                                XDYADMIG(i, j) = XDYADMIG(i, j) * migrantsmissingm(i, j)
                                DYADMIGVOL(i, j) = DYADMIGVOL(i, j) * migrantsmissingm(i, j)
                            End If
                        Next
                    Next

                    'Calculate Volatile Foreign Population Now
                    For i = 1 To NR
                        For j = 1 To NR
                            If (i <> j) Then
                                'Contiguity of Migration into Host (country to country)

                                If (DYADMIGFORCED(i, j) > AMAX(DYADMIGVOL(i, j), VolTarget(i, j))) Then
                                    contig = 0.5!
                                Else
                                    If (SDYADPOPFOREIGNVOL(i, j) + SDYADPOPFOREIGNVOL(j, i) > 0) Then
                                        contig = SDYADPOPFOREIGNVOL(i, j) / (SDYADPOPFOREIGNVOL(i, j) + SDYADPOPFOREIGNVOL(j, i))
                                    Else
                                        contig = 0
                                    End If
                                End If
                                'New Code to Allow for Asymmetry on One Side or the Other
                                contig = contig * migsharenativem(i, j)
                                If (migsharenativem(j, i) > 0) Then
                                    contig = contig / migsharenativem(j, i)
                                Else
                                    contig = 1
                                End If
                                If (contig > 1) Then contig = 1

                                ' The death rate blends the host and origin rates using the pair's
                                ' weight; migdeathratesw = 1 uses only the host rate.
                                DYADPOPFOREIGNVOL(i, j) = AMAX(SDYADPOPFOREIGNVOL(i, j) + DYADMIGVOL(i, j) * contig + Amin(SDYADPOPFOREIGNFORCED(i, j), AMAX(DYADMIGVOL(i, j), VolTarget(i, j))) -
                            (SDEATHS(j) / POP(j) * migdeathratesw(i, j) + SDEATHS(i) / POP(i) * (1 - migdeathratesw(i, j))) * SDYADPOPFOREIGNVOL(i, j) - Amin(DYADMIGVOL(j, i) * contig, limit4returningmigs(i, j) * SDYADPOPFOREIGNVOL(i, j)), 0)
                                SDYADPOPFOREIGNVOL(i, j) = DYADPOPFOREIGNVOL(i, j)
                            End If
                        Next
                    Next

                    For i = 1 To NR
                        For j = 1 To NR
                            If (i <> j) Then
                                ' The forced stock subtracts the same transfer that was added to
                                ' the voluntary stock, so moving people between the two does not
                                ' change the pair total. It also loses deaths and returns, each
                                ' limited to the existing stock.
                                DYADPOPFOREIGNFORCED(i, j) = AMAX(SDYADPOPFOREIGNFORCED(i, j) + DYADMIGFORCED(i, j) - Amin(SDYADPOPFOREIGNFORCED(i, j), AMAX(DYADMIGVOL(i, j), VolTarget(i, j))) - (SDEATHS(j) / POP(j) * migdeathratesw(i, j) + SDEATHS(i) / POP(i) * (1 - migdeathratesw(i, j))) * SDYADPOPFOREIGNFORCED(i, j) - Amin(DYADMIGFORCEDRETURN(j, i), SDYADPOPFOREIGNFORCED(i, j)), 0)
                                SDYADPOPFOREIGNFORCED(i, j) = DYADPOPFOREIGNFORCED(i, j)
                            End If
                        Next
                    Next

                    For i = 1 To NR
                        For j = 1 To NR
                            If (i <> j) Then
                                ' The total stock is rebuilt as voluntary plus forced for every
                                ' off-diagonal pair.
                                DYADPOPFOREIGN(i, j) = DYADPOPFOREIGNVOL(i, j) + DYADPOPFOREIGNFORCED(i, j)
                                SDYADPOPFOREIGN(i, j) = DYADPOPFOREIGN(i, j)
                            End If
                        Next
                    Next

                    ' All eight pair tables for the current simulated year are written with the
                    ' same fast-insert settings used for the base year.
                    Using cntx2Dc As New IFsForDyadicContext()
                        Dim CN = cntx2Dc.Database.GetDbConnection()
                        If CN.State = System.Data.ConnectionState.Closed Then CN.Open()
                        Using cmd0 As DbCommand = CN.CreateCommand()
                            cmd0.CommandText =
                            "PRAGMA foreign_keys = OFF;
                                PRAGMA ignore_check_constraints = ON;
                                PRAGMA journal_mode = MEMORY;
                                PRAGMA synchronous = OFF;"
                            cmd0.ExecuteNonQuery()
                        End Using
                        cntx2Dc.Database.AutoTransactionsEnabled = False
                        cntx2Dc.ChangeTracker.AutoDetectChangesEnabled = False
                        cntx2Dc.ChangeTracker.LazyLoadingEnabled = False

                        cntx2Dc.BulkInsertXDYADMIGRANT(XDYADMIG, FirstYear + IY - 1, NR)
                        cntx2Dc.BulkInsertMDYADMIGRANT(XDYADMIG, FirstYear + IY - 1, NR)
                        cntx2Dc.BulkInsertDYADMIGRANTFORCED(DYADMIGFORCED, FirstYear + IY - 1, NR)
                        cntx2Dc.BulkInsertDYADMIGRANTFORCEDRETURN(DYADMIGFORCEDRETURN, FirstYear + IY - 1, NR)
                        cntx2Dc.BulkInsertDYADMIGRANTVOL(DYADMIGVOL, FirstYear + IY - 1, NR)

                        cntx2Dc.BulkInsertDYADPOPFOREIGN(DYADPOPFOREIGN, FirstYear + IY - 1, NR)
                        cntx2Dc.BulkInsertDYADPOPFOREIGNVOL(DYADPOPFOREIGNVOL, FirstYear + IY - 1, NR)
                        cntx2Dc.BulkInsertDYADPOPFOREIGNFORCED(DYADPOPFOREIGNFORCED, FirstYear + IY - 1, NR)

                    End Using

                End If

                For i = 1 To NR
                    MigrantsOut(i) = 0
                    MigrantsIn(i) = 0
                Next i
                ' Only positive total flows are summed, converted to millions, and then expressed
                ' as percent of POP. For example, 0.2 million out of 50 million gives 0.4%.
                For i = 1 To NR
                    For j = 1 To NR
                        If (XDYADMIG(i, j) > 0) Then
                            MigrantsOut(i) = MigrantsOut(i) + XDYADMIG(i, j) / 1000000.0!
                            MigrantsIn(j) = MigrantsIn(j) + XDYADMIG(i, j) / 1000000.0!
                        End If
                    Next
                Next
                For i = 1 To NR
                    MigrateOUT(i) = MigrantsOut(i) / POP(i) * 100.0!
                    MigrateIN(i) = MigrantsIn(i) / POP(i) * 100.0!
                Next

                ' In the base year, forced outflow totals are summed from the pair flows. In later
                ' years the allocation step has already filled them in persons.
                If (IY = 1) Then
                    For i = 1 To NR
                        MigrantsForcedOut(i) = 0
                        MigrantsForcedReturn(i) = 0
                        migrantsvolin(i) = 0
                        migrantsvolout(i) = 0
                        PopRefugee(i) = 0
                        PopForeignOut(i) = 0
                        PopForeignIn(i) = 0
                    Next
                    For i = 1 To NR
                        For j = 1 To NR
                            If (DYADMIGFORCED(i, j) > 0) Then
                                MigrantsForcedOut(i) = MigrantsForcedOut(i) + DYADMIGFORCED(i, j) / 1000000.0!
                            End If
                            If (DYADMIGFORCEDRETURN(i, j) > 0) Then
                                MigrantsForcedReturn(j) = MigrantsForcedReturn(j) + DYADMIGFORCEDRETURN(i, j) / 1000000.0!
                            End If
                            If (DYADMIGVOL(i, j) > 0) Then
                                migrantsvolin(j) = migrantsvolin(j) + DYADMIGVOL(i, j) / 1000000.0!
                                migrantsvolout(i) = migrantsvolout(i) + DYADMIGVOL(i, j) / 1000000.0!
                            End If
                            If (DYADPOPFOREIGNFORCED(i, j) > 0) Then
                                PopRefugee(j) = PopRefugee(j) + DYADPOPFOREIGNFORCED(i, j) / 1000000.0!
                            End If
                            PopForeignOut(i) = PopForeignOut(i) + DYADPOPFOREIGN(i, j) / 1000000.0!
                            PopForeignIn(j) = PopForeignIn(j) + DYADPOPFOREIGN(i, j) / 1000000.0!
                            ' The saved foreign-in totals feed next year's gravity terms through
                            ' SPopForeignIn.
                            SPopForeignIn(j) = PopForeignIn(j)
                        Next j
                    Next i
                Else
                    For i = 1 To NR
                        MigrantsForcedReturn(i) = 0
                        migrantsvolin(i) = 0
                        migrantsvolout(i) = 0
                        PopRefugee(i) = 0
                        PopForeignOut(i) = 0
                        PopForeignIn(i) = 0
                    Next
                    For i = 1 To NR
                        ' The forced outflow set during allocation is converted from persons to
                        ' millions here; it is the same array as MIGRANTSFORCEDOUT.
                        MigrantsForcedOut(i) = MigrantsForcedOut(i) / 1000000.0!
                        For j = 1 To NR
                            If (DYADMIGFORCEDRETURN(i, j) > 0) Then
                                MigrantsForcedReturn(j) = MigrantsForcedReturn(j) + DYADMIGFORCEDRETURN(i, j) / 1000000.0!
                            End If
                            If (DYADMIGVOL(i, j) > 0) Then
                                migrantsvolin(j) = migrantsvolin(j) + DYADMIGVOL(i, j) / 1000000.0!
                                migrantsvolout(i) = migrantsvolout(i) + DYADMIGVOL(i, j) / 1000000.0!
                            End If
                            If (DYADPOPFOREIGNFORCED(i, j) > 0) Then
                                PopRefugee(j) = PopRefugee(j) + DYADPOPFOREIGNFORCED(i, j) / 1000000.0!
                            End If
                            PopForeignOut(i) = PopForeignOut(i) + DYADPOPFOREIGN(i, j) / 1000000.0!
                            PopForeignIn(j) = PopForeignIn(j) + DYADPOPFOREIGN(i, j) / 1000000.0!
                            SPopForeignIn(j) = PopForeignIn(j)
                        Next
                    Next
                End If
            End If 'bDyadicUpdates
        Catch e As Exception
            ' Any exception ends the step and appends its message to the run's error file without
            ' being rethrown, so arrays updated before the failure keep their partial values.
            Dim sw As New IO.StreamWriter(PutFdrvRun & "ErrorSce.txt", True)
            sw.WriteLine(e.Message)
            sw.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Builds a provider-neutral parameter for the UPDATE statements. Passing the value as Object
    ''' leaves the choice of the database type to the provider.
    ''' </summary>
    Private Sub AddDyadicUpdateParameter(ByVal cmd As DbCommand, ByVal name As String, ByVal value As Object)
        Dim param As DbParameter = cmd.CreateParameter()
        param.ParameterName = name
        param.Value = value
        cmd.Parameters.Add(param)
    End Sub

End Module
