' Rebuilds the base-year dyadic tables, which hold one value for each ordered pair of regions.
' Each dyadic input series is aggregated into an NR-by-NR array. The existing dyadic tables are
' then cleared, and the arrays are bulk-inserted for FirstYear through a SQLite-backed context.
' Two helpers do the aggregation: one sums, the other averages using CPOP or CGDP as weights, and
' both are called once per key of cntx.Regionalization. The order is fixed: fill every array,
' clear the tables in one context, insert in a second context, then reduce the migration arrays to
' per-region totals and rates kept in DeclareVars.
Imports ifs.data

Imports IFs.Commons.Metadata
Imports Microsoft.EntityFrameworkCore
Imports Microsoft.Data.Sqlite
Imports System.Data.Common
Imports Microsoft.EntityFrameworkCore.Infrastructure

Partial Public Module Economy

    Partial Public Class EconomicAggregator
        Inherits Commons.GdpWeightedAverageAggregator

        ''' <summary>
        ''' Redetermine dyadic variables base model, based on observed data prvided ny the user
        ''' </summary>
        Private Sub RedetermineEcDyadicBase(cntx As IFs.Data.IRebuildFacade)
            ' Nullable Single arrays sized 0..NR in both dimensions; the loops below only read
            ' indices 1..NR. A cell left as Nothing means no aggregated value reached that pair.
            ' Each array is filled by exactly one helper call in the loop and later handed to one
            ' or more BulkInsert calls.
            Dim XDYADVol(NR, NR), XDYADDist(NR, NR), XDYADAgrVol(NR, NR), XDYADEneVol(NR, NR), XDYADIctVol(NR, NR),
                    XDYADManVol(NR, NR), XDYADMatVol(NR, NR), XDYADSerVol(NR, NR), XDYADMilVol(NR, NR), XDYADFdiVol(NR, NR),
                    XDYADAidVol(NR, NR), XDYADMigrantVol(NR, NR), XDYADLorVol(NR, NR), XDYADPopForeign(NR, NR),
                    XDYADMigrantVolForced(NR, NR), XDYADMigrantVolForcedReturn(NR, NR),
                    XDYADPopForeignForced(NR, NR), XDYADAllianceVol(NR, NR), XDYADIGOVol(NR, NR), XDYADTreatyVol(NR, NR),
                    XDYADMilMoblizationBandwidth(NR, NR), XDYADInfTradeCPC(NR, NR), XDYADInfMilstrat(NR, NR),
                    XDYADInfMilmstock(NR, NR), XDYADForcedMigPctAvg(NR, NR), XDYADVolMigPctAvg(NR, NR) As Single?

            ' ReDim gives THREAT a fresh array for the current NR. It is filled by the CMIDBIN
            ' call in the loop and stays in memory, because no insert below writes it.
            ReDim DeclareVars.THREAT(NR, NR)

            ' ReDim zeroes these per-region accumulators, so the forced-migration sums below start
            ' from 0 on every call.
            ReDim DeclareVars.MIGRANTSOUT(NR)
            ReDim DeclareVars.MIGRANTSIN(NR)
            ReDim DeclareVars.MIGRANTSFORCEDOUT(NR)
            ReDim DeclareVars.MIGRANTSFORCEDRETURN(NR)
            ReDim DeclareVars.MIGRATEOUT(NR)
            ReDim DeclareVars.MIGRATEIN(NR)

            ' Tariff, trade-complement and trade-agreement arrays; the loop fills them by
            ' GDP-weighted averaging.
            Dim XDYADTARIFFRATEAGR(NR, NR), XDYADTARIFFRATEENE(NR, NR), XDYADTARIFFRATEICT(NR, NR),
                XDYADTARIFFRATEMAN(NR, NR), XDYADTARIFFRATEMAT(NR, NR), XDYADTARIFFRATESER(NR, NR),
                XDYADTRADECOMPLEMENTAGR(NR, NR), XDYADTRADECOMPLEMENTENE(NR, NR), XDYADTRADECOMPLEMENTICT(NR, NR),
                XDYADTRADECOMPLEMENTMAN(NR, NR), XDYADTRADECOMPLEMENTMAT(NR, NR), XDYADTRADECOMPLEMENTSER(NR, NR),
                XDYADTRADEAGREEMENTINDEX(NR, NR) As Single?

            ' The three flags are passed as the fifth-from-last argument of each helper call. Only
            ' the value True or False reaches the helper, so a call's behaviour follows the value
            ' passed, not the flag's name.
            Dim OVERWRITE As Boolean = False, OVERWRITEWITHZERO As Boolean = False, OVERWRITEWITHNONNULL As Boolean = True

            ' Each helper call receives the current key sReg and the same target array on every
            ' pass. The arrays therefore accumulate across all keys, and none is complete until
            ' the loop ends.
            For Each sReg As String In cntx.Regionalization.Keys
                ' Sum helpers take the source series, the target array, the key, the series name
                ' as a string and the flag; they have no weighting series.
                Call RegXRegSUMTwoDimInMem(CXDYAD, XDYADVol, sReg, "CXDYAD", OVERWRITEWITHNONNULL, cntx)
                ' Average helpers take a second series as weights: CPOP here and for the
                ' migration-percentage averages, CGDP for the others. Distance is averaged with
                ' the False flag, unlike most series.
                Call RegXRegAvgTwoDimInMem(CDistance, CPOP, XDYADDist, sReg, "CDistance", OVERWRITEWITHZERO, cntx)
                Call RegXRegSUMTwoDimInMem(CXDYADAGR, XDYADAgrVol, sReg, "CXDYADAGR", OVERWRITEWITHNONNULL, cntx)
                Call RegXRegSUMTwoDimInMem(CXDYADENE, XDYADEneVol, sReg, "CXDYADENE", OVERWRITEWITHNONNULL, cntx)
                Call RegXRegSUMTwoDimInMem(CXDYADICT, XDYADIctVol, sReg, "CXDYADICT", OVERWRITEWITHNONNULL, cntx)
                Call RegXRegSUMTwoDimInMem(CXDYADMAN, XDYADManVol, sReg, "CXDYADMAN", OVERWRITEWITHNONNULL, cntx)
                Call RegXRegSUMTwoDimInMem(CXDYADMAT, XDYADMatVol, sReg, "CXDYADMAT", OVERWRITEWITHNONNULL, cntx)
                Call RegXRegSUMTwoDimInMem(CXDYADSER, XDYADSerVol, sReg, "CXDYADSER", OVERWRITEWITHNONNULL, cntx)
                Call RegXRegSUMTwoDimInMem(CXDYADMIL, XDYADMilVol, sReg, "CXDYADMIL", OVERWRITEWITHNONNULL, cntx)
                Call RegXRegSUMTwoDimInMem(CXDYADFDI, XDYADFdiVol, sReg, "CXDYADFDI", OVERWRITEWITHNONNULL, cntx)
                Call RegXRegSUMTwoDimInMem(CXDYADAID, XDYADAidVol, sReg, "CXDYADAID", OVERWRITEWITHNONNULL, cntx)
                Call RegXRegSUMTwoDimInMem(
                    CXDYADMIGRANT, XDYADMigrantVol, sReg, "CXDYADMIGRANT", OVERWRITEWITHNONNULL, cntx)
                Call RegXRegAvgTwoDimInMem(CXDYADLOR, CGDP, XDYADLorVol, sReg, "CXDYADLOR", OVERWRITEWITHNONNULL, cntx)
                Call RegXRegAvgTwoDimInMem(
                    CDYADALLIANCE, CGDP, XDYADAllianceVol, sReg, "CDYADALLIANCE", OVERWRITEWITHNONNULL, cntx)
                Call RegXRegAvgTwoDimInMem(CDYADIGO, CGDP, XDYADIGOVol, sReg, "CDYADIGO", OVERWRITEWITHNONNULL, cntx)
                Call RegXRegAvgTwoDimInMem(
                    CDYADTREATY, CGDP, XDYADTreatyVol, sReg, "CDYADTREATY", OVERWRITEWITHNONNULL, cntx)
                Call RegXRegSUMTwoDimInMem(
                    CDYADPOPFOREIGN, XDYADPopForeign, sReg, "CDYADPOPFOREIGN", OVERWRITEWITHNONNULL, cntx)
                ' Bandwidth is the only series passed OVERWRITE, which is False.
                Call RegXRegSUMTwoDimInMem(
                    CBANDWIDTH, XDYADMilMoblizationBandwidth, sReg, "CBANDWIDTH", OVERWRITE, cntx)
                ' Dependence and influence, like distance, receive the False value held in
                ' OVERWRITEWITHZERO.
                Call RegXRegSUMTwoDimInMem(
                    CDEPENDENCE, XDYADInfTradeCPC, sReg, "CDEPENDENCE", OVERWRITEWITHZERO, cntx)
                Call RegXRegSUMTwoDimInMem(CINFLUENCE, XDYADInfMilstrat, sReg, "CINFLUENCE", OVERWRITEWITHZERO, cntx)
                Call RegXRegSUMTwoDimInMem(
                    CDYADMIGRANTFORCED, XDYADMigrantVolForced, sReg, "CDYADMIGRANTFORCED", OVERWRITEWITHNONNULL, cntx)
                Call RegXRegSUMTwoDimInMem(
                    CDYADMIGRANTFORCEDRETURN, XDYADMigrantVolForcedReturn, sReg, "CDYADMIGRANTFORCEDRETURN",
                    OVERWRITEWITHNONNULL, cntx)
                Call RegXRegSUMTwoDimInMem(
                    CDYADPOPFOREIGNFORCED, XDYADPopForeignForced, sReg, "CDYADPOPFOREIGNFORCED", OVERWRITEWITHNONNULL,
                    cntx)
                Call RegXRegAvgTwoDimInMem(
                    CDyadPreForcedMigPctAvg, CPOP, XDYADForcedMigPctAvg, sReg, "CDyadPreForcedMigPctAvg",
                    OVERWRITEWITHNONNULL, cntx)
                Call RegXRegAvgTwoDimInMem(
                    CDyadPreVolMigPctAvg, CPOP, XDYADVolMigPctAvg, sReg, "CDyadPreVolMigPctAvg", OVERWRITEWITHNONNULL,
                    cntx)
                ' THREAT is the only target here that is a shared DeclareVars array rather than a
                ' local one, so later code can read it without a database round trip.
                Call RegXRegAvgTwoDimInMem(CMIDBIN, CGDP, DeclareVars.THREAT, sReg, "CMIDBIN", OVERWRITEWITHNONNULL,
                                           cntx)

                Call RegXRegSUMTwoDimInMem(
                    CDYADMILMSTOCK, XDYADInfMilmstock, sReg, "CDYADMILMSTOCK", OVERWRITEWITHNONNULL, cntx)
                Call RegXRegAvgTwoDimInMem(
                    CDYADTARIFFRATEAGR, CGDP, XDYADTARIFFRATEAGR, sReg, "CDYADTARIFFRATEAGR", OVERWRITEWITHNONNULL,
                    cntx)
                Call RegXRegAvgTwoDimInMem(
                    CDYADTARIFFRATEENE, CGDP, XDYADTARIFFRATEENE, sReg, "CDYADTARIFFRATEENE", OVERWRITEWITHNONNULL,
                    cntx)
                Call RegXRegAvgTwoDimInMem(
                    CDYADTARIFFRATEICT, CGDP, XDYADTARIFFRATEICT, sReg, "CDYADTARIFFRATEICT", OVERWRITEWITHNONNULL,
                    cntx)
                Call RegXRegAvgTwoDimInMem(
                    CDYADTARIFFRATEMAN, CGDP, XDYADTARIFFRATEMAN, sReg, "CDYADTARIFFRATEMAN", OVERWRITEWITHNONNULL,
                    cntx)
                Call RegXRegAvgTwoDimInMem(
                    CDYADTARIFFRATEMAT, CGDP, XDYADTARIFFRATEMAT, sReg, "CDYADTARIFFRATEMAT", OVERWRITEWITHNONNULL,
                    cntx)

                Call RegXRegAvgTwoDimInMem(
                    CDYADTRADECOMPLEMENTAGR, CGDP, XDYADTRADECOMPLEMENTAGR, sReg, "CDYADTRADECOMPLEMENTAGR",
                    OVERWRITEWITHNONNULL, cntx)
                Call RegXRegAvgTwoDimInMem(
                    CDYADTRADECOMPLEMENTENE, CGDP, XDYADTRADECOMPLEMENTENE, sReg, "CDYADTRADECOMPLEMENTENE",
                    OVERWRITEWITHNONNULL, cntx)
                Call RegXRegAvgTwoDimInMem(
                    CDYADTRADECOMPLEMENTICT, CGDP, XDYADTRADECOMPLEMENTICT, sReg, "CDYADTRADECOMPLEMENTICT",
                    OVERWRITEWITHNONNULL, cntx)
                Call RegXRegAvgTwoDimInMem(
                    CDYADTRADECOMPLEMENTMAN, CGDP, XDYADTRADECOMPLEMENTMAN, sReg, "CDYADTRADECOMPLEMENTMAN",
                    OVERWRITEWITHNONNULL, cntx)
                Call RegXRegAvgTwoDimInMem(
                    CDYADTRADECOMPLEMENTMAT, CGDP, XDYADTRADECOMPLEMENTMAT, sReg, "CDYADTRADECOMPLEMENTMAT",
                    OVERWRITEWITHNONNULL, cntx)
                Call RegXRegAvgTwoDimInMem(
                    CDYADTRADECOMPLEMENTSER, CGDP, XDYADTRADECOMPLEMENTSER, sReg, "CDYADTRADECOMPLEMENTSER",
                    OVERWRITEWITHNONNULL, cntx)
                Call RegXRegAvgTwoDimInMem(
                    CDYADTRADEAGREEMENTINDEX, CGDP, XDYADTRADEAGREEMENTINDEX, sReg, "CDYADTRADEAGREEMENTINDEX",
                    OVERWRITEWITHNONNULL, cntx)
            Next

            ' Clearing runs in its own context, wrapped in Enter and Flush/Exit, and ends before
            ' the insert context opens, so the inserts below land in emptied tables.
            Using dyadicCntx = New IFs.Data.IFsForDyadicContext()
                dyadicCntx.Enter()
                dyadicCntx.Clear(GetType(IFs.Data.XDYAD))
                dyadicCntx.Clear(GetType(IFs.Data.XDYADAGR))
                dyadicCntx.Clear(GetType(IFs.Data.XDYADENE))
                dyadicCntx.Clear(GetType(IFs.Data.XDYADICT))
                dyadicCntx.Clear(GetType(IFs.Data.XDYADMAN))
                dyadicCntx.Clear(GetType(IFs.Data.XDYADMAT))
                dyadicCntx.Clear(GetType(IFs.Data.XDYADSER))
                dyadicCntx.Clear(GetType(IFs.Data.XDYADMIL))
                dyadicCntx.Clear(GetType(IFs.Data.XDYADFDI))
                dyadicCntx.Clear(GetType(IFs.Data.XDYADAID))
                dyadicCntx.Clear(GetType(IFs.Data.XDYADMIGRANT))
                dyadicCntx.Clear(GetType(IFs.Data.XDYADLOR))

                dyadicCntx.Clear(GetType(IFs.Data.DYADMIGRANTFORCED))
                dyadicCntx.Clear(GetType(IFs.Data.DYADMIGRANTFORCEDRETURN))
                dyadicCntx.Clear(GetType(IFs.Data.DYADPOPFOREIGNFORCED))
                dyadicCntx.Clear(GetType(IFs.Data.DYADMIGFORCEDTARGETPCTPOP))
                dyadicCntx.Clear(GetType(IFs.Data.DYADMIGVOLTARGETPCTPOP))

                ' The M-prefixed tables are cleared along with the X-prefixed ones because both
                ' are refilled from the same arrays further down.
                dyadicCntx.Clear(GetType(IFs.Data.MDYAD))
                dyadicCntx.Clear(GetType(IFs.Data.MDYADAGR))
                dyadicCntx.Clear(GetType(IFs.Data.MDYADENE))
                dyadicCntx.Clear(GetType(IFs.Data.MDYADICT))
                dyadicCntx.Clear(GetType(IFs.Data.MDYADMAN))
                dyadicCntx.Clear(GetType(IFs.Data.MDYADMAT))
                dyadicCntx.Clear(GetType(IFs.Data.MDYADSER))
                dyadicCntx.Clear(GetType(IFs.Data.MDYADMIL))
                dyadicCntx.Clear(GetType(IFs.Data.MDYADFDI))
                dyadicCntx.Clear(GetType(IFs.Data.MDYADAID))
                dyadicCntx.Clear(GetType(IFs.Data.MDYADMIGRANT))
                dyadicCntx.Clear(GetType(IFs.Data.MDYADLOR))

                dyadicCntx.Clear(GetType(IFs.Data.Distance))
                dyadicCntx.Clear(GetType(IFs.Data.DYADALLIANCE))
                dyadicCntx.Clear(GetType(IFs.Data.DYADIGO))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTREATY))

                dyadicCntx.Clear(GetType(IFs.Data.DYADBANDWIDTH))
                dyadicCntx.Clear(GetType(IFs.Data.DYADDEPENDENCE))
                dyadicCntx.Clear(GetType(IFs.Data.DYADINFLUENCE))
                dyadicCntx.Clear(GetType(IFs.Data.DYADPOPFOREIGN))
                dyadicCntx.Clear(GetType(IFs.Data.DYADMILMSTOCK))
                ' The DYADINF_ and DYADTARIFFREV tables are cleared here but receive no rows from
                ' this method.
                dyadicCntx.Clear(GetType(IFs.Data.DYADINF_AID_PCTGDP))
                dyadicCntx.Clear(GetType(IFs.Data.DYADINF_AID_PCTTOTALAID))
                dyadicCntx.Clear(GetType(IFs.Data.DYADINF_ARMS_PCTGDSMIL))
                dyadicCntx.Clear(GetType(IFs.Data.DYADINF_ARMS_PCTMONADICARMS))
                dyadicCntx.Clear(GetType(IFs.Data.DYADINF_ARMSBANDWIDTH))
                dyadicCntx.Clear(GetType(IFs.Data.DYADINF_LOR_AVG))
                dyadicCntx.Clear(GetType(IFs.Data.DYADINF_TOTALTRADE_PCTGDP))
                dyadicCntx.Clear(GetType(IFs.Data.DYADINF_TOTALTRADE_PCTMONADICTRADE))
                dyadicCntx.Clear(GetType(IFs.Data.DYADINF_TRADEBANDWIDTH))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTARIFFRATEAGR))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTARIFFRATEENE))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTARIFFRATEICT))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTARIFFRATEMAN))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTARIFFRATEMAT))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTARIFFRATESER))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTARIFFREVAGR))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTARIFFREVENE))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTARIFFREVICT))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTARIFFREVMAN))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTARIFFREVMAT))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTARIFFREVSER))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTRADECOMPLEMENTAGR))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTRADECOMPLEMENTENE))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTRADECOMPLEMENTICT))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTRADECOMPLEMENTMAN))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTRADECOMPLEMENTMAT))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTRADECOMPLEMENTSER))
                dyadicCntx.Clear(GetType(IFs.Data.DYADTRADEAGREEMENTINDEX))

                ' Flush comes before Exit, so the clears are pushed out while the context is still
                ' entered; the Using block then disposes the context.
                dyadicCntx.Flush()
                dyadicCntx.Exit()
            End Using

            Using cnx = New IFs.Data.IFsForDyadicContext()
                Dim dbConn As DbConnection = cnx.Database.GetDbConnection()
                ' The connection is opened only when it is Closed, so a connection already opened
                ' by the context is reused.
                If dbConn.State = ConnectionState.Closed Then
                    dbConn.Open()
                End If
                Using sqlCommand = dbConn.CreateCommand()
                    sqlCommand.CommandText = "PRAGMA foreign_keys = OFF;
                        PRAGMA ignore_check_constraints = ON;
                        PRAGMA journal_mode = MEMORY;
                        PRAGMA synchronous = OFF;"
                    sqlCommand.ExecuteNonQuery()
                End Using

                ' With automatic transactions and change detection off, EF Core neither wraps each
                ' save in a transaction nor scans tracked entities before saving. Lazy loading is
                ' off as well.
                cnx.Database.AutoTransactionsEnabled = False
                cnx.ChangeTracker.AutoDetectChangesEnabled = False
                cnx.ChangeTracker.LazyLoadingEnabled = False
                ' Each BulkInsert takes an NR-by-NR array, the year FirstYear to stamp the rows
                ' with, and NR as the region count.
                Call cnx.BulkInsertXDYAD(XDYADVol, FirstYear, NR)
                Call cnx.BulkInsertXDYADAGR(XDYADAgrVol, FirstYear, NR)
                Call cnx.BulkInsertXDYADENE(XDYADEneVol, FirstYear, NR)
                Call cnx.BulkInsertXDYADMAT(XDYADMatVol, FirstYear, NR)
                Call cnx.BulkInsertXDYADMAN(XDYADManVol, FirstYear, NR)
                Call cnx.BulkInsertXDYADSER(XDYADSerVol, FirstYear, NR)
                Call cnx.BulkInsertXDYADICT(XDYADIctVol, FirstYear, NR)
                Call cnx.BulkInsertXDYADMIL(XDYADMilVol, FirstYear, NR)
                Call cnx.BulkInsertXDYADFDI(XDYADFdiVol, FirstYear, NR)
                Call cnx.BulkInsertXDYADAID(XDYADAidVol, FirstYear, NR)
                Call cnx.BulkInsertXDYADMIGRANT(XDYADMigrantVol, FirstYear, NR)
                Call cnx.BulkInsertXDYADLOR(XDYADLorVol, FirstYear, NR)

                ' The population-foreign array is stored only in DYADPOPFOREIGN, with no
                ' M-prefixed twin.
                Call cnx.BulkInsertDYADPOPFOREIGN(XDYADPopForeign, FirstYear, NR)

                Call cnx.BulkInsertDYADMIGRANTFORCED(XDYADMigrantVolForced, FirstYear, NR)
                Call cnx.BulkInsertDYADMIGRANTFORCEDRETURN(XDYADMigrantVolForcedReturn, FirstYear, NR)
                Call cnx.BulkInsertDYADPOPFOREIGNFORCED(XDYADPopForeignForced, FirstYear, NR)
                ' The population-weighted migration percentage averages are stored as the forced
                ' and voluntary migration target-percentage tables.
                Call cnx.BulkInsertDYADMIGFORCEDTARGETPCTPOP(XDYADForcedMigPctAvg, FirstYear, NR)
                Call cnx.BulkInsertDYADMIGVOLTARGETPCTPOP(XDYADVolMigPctAvg, FirstYear, NR)

                Call cnx.BulkInsertDYADMILMSTOCK(XDYADInfMilmstock, FirstYear, NR)
                Call cnx.BulkInsertDYADTARIFFRATEAGR(XDYADTARIFFRATEAGR, FirstYear, NR)
                Call cnx.BulkInsertDYADTARIFFRATEENE(XDYADTARIFFRATEENE, FirstYear, NR)
                Call cnx.BulkInsertDYADTARIFFRATEICT(XDYADTARIFFRATEICT, FirstYear, NR)
                Call cnx.BulkInsertDYADTARIFFRATEMAN(XDYADTARIFFRATEMAN, FirstYear, NR)
                Call cnx.BulkInsertDYADTARIFFRATEMAT(XDYADTARIFFRATEMAT, FirstYear, NR)
                Call cnx.BulkInsertDYADTARIFFRATESER(XDYADTARIFFRATESER, FirstYear, NR)

                Call cnx.BulkInsertDYADTRADECOMPLEMENTAGR(XDYADTRADECOMPLEMENTAGR, FirstYear, NR)
                Call cnx.BulkInsertDYADTRADECOMPLEMENTENE(XDYADTRADECOMPLEMENTENE, FirstYear, NR)
                Call cnx.BulkInsertDYADTRADECOMPLEMENTICT(XDYADTRADECOMPLEMENTICT, FirstYear, NR)
                Call cnx.BulkInsertDYADTRADECOMPLEMENTMAN(XDYADTRADECOMPLEMENTMAN, FirstYear, NR)
                Call cnx.BulkInsertDYADTRADECOMPLEMENTMAT(XDYADTRADECOMPLEMENTMAT, FirstYear, NR)
                Call cnx.BulkInsertDYADTRADECOMPLEMENTSER(XDYADTRADECOMPLEMENTSER, FirstYear, NR)
                Call cnx.BulkInsertDYADTRADEAGREEMENTINDEX(XDYADTRADEAGREEMENTINDEX, FirstYear, NR)

                ' The M-prefixed tables get the very same arrays as the X-prefixed ones, so for
                ' FirstYear each M table starts equal to its X counterpart.
                Call cnx.BulkInsertMDYAD(XDYADVol, FirstYear, NR)
                Call cnx.BulkInsertMDYADAGR(XDYADAgrVol, FirstYear, NR)
                Call cnx.BulkInsertMDYADENE(XDYADEneVol, FirstYear, NR)
                Call cnx.BulkInsertMDYADMAT(XDYADMatVol, FirstYear, NR)
                Call cnx.BulkInsertMDYADMAN(XDYADManVol, FirstYear, NR)
                Call cnx.BulkInsertMDYADSER(XDYADSerVol, FirstYear, NR)
                Call cnx.BulkInsertMDYADICT(XDYADIctVol, FirstYear, NR)
                Call cnx.BulkInsertMDYADMIL(XDYADMilVol, FirstYear, NR)
                Call cnx.BulkInsertMDYADFDI(XDYADFdiVol, FirstYear, NR)
                Call cnx.BulkInsertMDYADAID(XDYADAidVol, FirstYear, NR)
                Call cnx.BulkInsertMDYADMIGRANT(XDYADMigrantVol, FirstYear, NR)
                Call cnx.BulkInsertMDYADLOR(XDYADLorVol, FirstYear, NR)

                ' Distance, alliance, IGO, treaty, bandwidth, dependence and influence are written
                ' last. Their arrays came from the averaging or False-flag calls in the loop.
                Call cnx.BulkInsertDistance(XDYADDist, FirstYear, NR)
                Call cnx.BulkInsertDYADALLIANCE(XDYADAllianceVol, FirstYear, NR)
                Call cnx.BulkInsertDYADIGO(XDYADIGOVol, FirstYear, NR)
                Call cnx.BulkInsertDYADTREATY(XDYADTreatyVol, FirstYear, NR)
                Call cnx.BulkInsertDYADBANDWIDTH(XDYADMilMoblizationBandwidth, FirstYear, NR)
                Call cnx.BulkInsertDYADDEPENDENCE(XDYADInfTradeCPC, FirstYear, NR)
                Call cnx.BulkInsertDYADINFLUENCE(XDYADInfMilstrat, FirstYear, NR)
            End Using

            ' Resets the voluntary-migration totals, which the ReDim above has already zeroed, so
            ' the sums below start from 0.
            For iOrg = 1 To NR
                DeclareVars.MIGRANTSOUT(iOrg) = 0
                DeclareVars.MIGRANTSIN(iOrg) = 0
            Next
            ' Both loops run over 1..NR, so row and column 0 of every array are skipped.
            For iOrg = 1 To NR
                For iDest = 1 To NR
                    ' Comparing a Nothing cell with 0 yields Nothing, which If treats as False.
                    ' Empty pairs, zeros and negative values are therefore all skipped. For
                    ' example, XDYADMigrantVol(2,5) = 250000 adds 0.25 to both MIGRANTSOUT(2) and
                    ' MIGRANTSIN(5).
                    If XDYADMigrantVol(iOrg, iDest) > 0 Then
                        DeclareVars.MIGRANTSOUT(iOrg) += XDYADMigrantVol(iOrg, iDest) / 1000000.0F
                        DeclareVars.MIGRANTSIN(iDest) += XDYADMigrantVol(iOrg, iDest) / 1000000.0F
                    End If

                    ' Forced flows and forced returns are summed by origin only, scaled the same
                    ' way, with no matching inbound total.
                    If XDYADMigrantVolForced(iOrg, iDest) > 0 Then _
                        DeclareVars.MIGRANTSFORCEDOUT(iOrg) += XDYADMigrantVolForced(iOrg, iDest) / 1000000.0F
                    If XDYADMigrantVolForcedReturn(iOrg, iDest) > 0 Then _
                        DeclareVars.MIGRANTSFORCEDRETURN(iOrg) += XDYADMigrantVolForcedReturn(iOrg, iDest) / 1000000.0F
                Next
            Next

            ' Builds region totals of CPOP keyed by region id. The loops below index POP by iOrg,
            ' so every id from 1 to NR must be present or the lookup throws KeyNotFoundException.
            Dim POP As Dictionary(Of Integer, Single) = New Dictionary(Of Integer, Single)()
            ' Joins CPOP to Regionalization on their shared key and groups the population values
            ' by the region id stored as the Regionalization value. Each group is summed, so a
            ' region with entries of 10 and 15 gets a TotalVal of 25.
            For Each regPop In (From s In CPOP Join r In cntx.Regionalization On s.Key Equals r.Key).
                            GroupBy(Function(c) c.r.Value,
                                     Function(c) c.s.Value,
                                     Function(RegionId, c) New With {.RegionId = RegionId, .Data = c, .TotalVal = Aggregate Value In c Into Sum(Value)}
                                   ).
                            ToDictionary(Function(grp) grp.RegionId, Function(grp) grp.TotalVal)
                ' ToDictionary has already made the region ids unique, so Add cannot hit a
                ' duplicate key here.
                POP.Add(regPop.Key, regPop.Value)   'we eliminate nulls !!
            Next
            ' Rates are totals divided by regional population, times 100. For example, MIGRANTSOUT
            ' 0.5 against POP 25 gives a MIGRATEOUT of 2. A POP of 0 raises no exception in Single
            ' division; it produces Infinity or NaN instead.
            For iOrg = 1 To NR
                DeclareVars.MIGRATEOUT(iOrg) = DeclareVars.MIGRANTSOUT(iOrg) / POP(iOrg) * 100
                DeclareVars.MIGRATEIN(iOrg) = DeclareVars.MIGRANTSIN(iOrg) / POP(iOrg) * 100
            Next
        End Sub 'RedetermineEcDyadicBase

    End Class

End Module
