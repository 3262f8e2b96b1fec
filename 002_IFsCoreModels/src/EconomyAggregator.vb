' Rebuilds the region-pair tables that the rest of the aggregator reads. Each table is a nested
' Dictionary keyed first by one region and then by the other. In historic mode every ordered pair
' of regionalization keys is filled from the full year series; otherwise only the pairs present in
' the base-year slice are filled. Sector export tables are then reconciled against the per-region
' sector totals in CXS, using a gravity estimate from AnalFunc for partners with no observation
' and a residual spread that lifts or trims each row toward its total. Military, FDI, aid,
' migration, diplomatic, bandwidth, dependence, influence, conflict-window and arms-stock tables
' follow, with helper calls placed after the data they rely on. CGDP, CXS and CMS are read but not
' built here, so they must hold values for every region before the call.
Imports IFs.Data

Partial Public Module Economy
  Partial Public Class EconomicAggregator
    Inherits Commons.GdpWeightedAverageAggregator

    ''' <summary>
    ''' Runs as one fixed sequence. First come the six trade sectors, the services gap fill, tariffs
    ''' and complementarity, then the averages, distance, gravity weights, residual reconciliation
    ''' and totals. The non-trade tables and their adjust helpers come last. Later steps read
    ''' earlier tables through the Dictionary indexer, which throws KeyNotFoundException on a
    ''' missing key, so moving a block ahead of the tables it reads can break the run. Each table
    ''' this method assigns starts as a new Dictionary, so no values from an earlier call carry
    ''' over.
    ''' </summary>
    Private Sub RecomputeEcDyadicOutput(cntx As IRebuildFacade)
      Dim i As Integer
      ' The two paths are built by plain string concatenation with no separator added, so
      ' DataFileDir and PutFdrvRun must already end with one.
      Dim source As String = cntx.DataFileDir + "IFsForDyadic.db"
      Dim dest As String = cntx.PutFdrvRun + "IFsForDyadicWork.db"
      ' The dyadic database is copied to a working file in the run folder before any series is
      ' requested from cntx.
      Commons.FileCopyCheck(source, dest)
      Dim r, c As String

      ' CXDYAD starts empty here and is filled near the end as the sum of the six reconciled
      ' sector tables, so every sector step must finish before that sum runs.
      CXDYAD = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      CMDYAD = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))

      ' Each trade sector keeps two views of the same numbers: the CX table indexed
      ' (first)(second) and the CM table indexed (second)(first), so either region of a pair can
      ' be looked up without a scan. Both views are written in the same step and agree at load
      ' time. The reconciliation further down writes only the CX views, so after it the CM views
      ' still hold the loaded values.
      CXDYADAGR = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      CMDYADAGR = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      ' In historic mode every ordered pair of regionalization keys gets a cell, the diagonal
      ' included, even when the lookup finds nothing.
      If cntx.HistoricMode Then
        ' The year list is sorted ascending, and that same array is passed both to GetDiceDyad and
        ' to every getYearOrEarliestWithinRange call, so both calls see one year order.
        Dim yrs = cntx.GetYearsDyad("SeriesExportsAg").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesExportsAg", yrs)

        For Each r In cntx.Regionalization.Keys
          CXDYADAGR.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            ' The lookup key is the first region, a semicolon, then the second region. FirstYear
            ' and a range of 20 are passed to Commons.getYearOrEarliestWithinRange, and its
            ' Single? result is stored as returned, with no default put in its place.
            CXDYADAGR(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
            ' The transposed row for the second region is created the first time that region
            ' appears as a partner. With N regionalization keys, both views end with N rows of N
            ' cells.
            If Not CMDYADAGR.ContainsKey(c) Then
              CMDYADAGR.Add(c, New Generic.Dictionary(Of String, Single?))
            End If
            ' The CM cell copies the CX cell just written, so the two views start out identical.
            CMDYADAGR(c).Add(r, CXDYADAGR(r)(c))
          Next
        Next

      Else
        ' Otherwise only the pairs that the base-year slice returns get entries, using MostRecent
        ' coalescing. Keys must be "exporter;importer", and Dictionary.Add throws on a repeated
        ' pair.
        For Each s In cntx.GetSliceDyad("SeriesExportsAg", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          ' Index 0 of the split key selects the CX row, and the row is created on the first pair
          ' seen for that region. Regions absent from the slice therefore get no row at all here,
          ' unlike in historic mode.
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CXDYADAGR.ContainsKey(r) Then
            CXDYADAGR.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          ' Index 1 of the split key is the partner region. A key with no semicolon makes this
          ' indexing throw IndexOutOfRangeException.
          c = s.Key.Split(";".ToCharArray())(1)
          ' s.Value is stored unchanged in both views, so later steps that test HasValue see the
          ' same Nothing cells in CX and CM.
          CXDYADAGR(r).Add(c, s.Value)
          If Not CMDYADAGR.ContainsKey(c) Then
            CMDYADAGR.Add(c, New Generic.Dictionary(Of String, Single?))
          End If
          CMDYADAGR(c).Add(r, s.Value)
        Next
      End If
      ' The CXDYADENE, CXDYADICT, CXDYADMAN, CXDYADMAT and CXDYADSER blocks repeat the CXDYADAGR
      ' block line for line. They differ only in series name and target tables, so one block's
      ' behaviour describes all six.
      CXDYADENE = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      CMDYADENE = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesExportsEn").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesExportsEn", yrs)

        For Each r In cntx.Regionalization.Keys
          CXDYADENE.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CXDYADENE(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
            If Not CMDYADENE.ContainsKey(c) Then
              CMDYADENE.Add(c, New Generic.Dictionary(Of String, Single?))
            End If
            CMDYADENE(c).Add(r, CXDYADENE(r)(c))
          Next
        Next

      Else
        For Each s In cntx.GetSliceDyad("SeriesExportsEn", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CXDYADENE.ContainsKey(r) Then
            CXDYADENE.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CXDYADENE(r).Add(c, s.Value)
          If Not CMDYADENE.ContainsKey(c) Then
            CMDYADENE.Add(c, New Generic.Dictionary(Of String, Single?))
          End If
          CMDYADENE(c).Add(r, s.Value)
        Next
      End If
      ' Same two-view load as the blocks above, for the ICT series.
      CXDYADICT = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      CMDYADICT = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))

      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesExportsICT").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesExportsICT", yrs)

        For Each r In cntx.Regionalization.Keys
          CXDYADICT.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CXDYADICT(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
            If Not CMDYADICT.ContainsKey(c) Then
              CMDYADICT.Add(c, New Generic.Dictionary(Of String, Single?))
            End If
            CMDYADICT(c).Add(r, CXDYADICT(r)(c))
          Next
        Next

      Else
        For Each s In cntx.GetSliceDyad("SeriesExportsICT", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CXDYADICT.ContainsKey(r) Then
            CXDYADICT.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CXDYADICT(r).Add(c, s.Value)
          If Not CMDYADICT.ContainsKey(c) Then
            CMDYADICT.Add(c, New Generic.Dictionary(Of String, Single?))
          End If
          CMDYADICT(c).Add(r, s.Value)
        Next
      End If

      ' Same two-view load as the blocks above, for the manufacturing series.
      CXDYADMAN = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      CMDYADMAN = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesExportsMan").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesExportsMan", yrs)

        For Each r In cntx.Regionalization.Keys
          CXDYADMAN.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CXDYADMAN(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
            If Not CMDYADMAN.ContainsKey(c) Then
              CMDYADMAN.Add(c, New Generic.Dictionary(Of String, Single?))
            End If
            CMDYADMAN(c).Add(r, CXDYADMAN(r)(c))
          Next
        Next

      Else
        For Each s In cntx.GetSliceDyad("SeriesExportsMan", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CXDYADMAN.ContainsKey(r) Then
            CXDYADMAN.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CXDYADMAN(r).Add(c, s.Value)
          If Not CMDYADMAN.ContainsKey(c) Then
            CMDYADMAN.Add(c, New Generic.Dictionary(Of String, Single?))
          End If
          CMDYADMAN(c).Add(r, s.Value)
        Next
      End If

      ' Same two-view load as the blocks above, for the materials series.
      CXDYADMAT = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      CMDYADMAT = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesExportsMat").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesExportsMat", yrs)

        For Each r In cntx.Regionalization.Keys
          CXDYADMAT.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CXDYADMAT(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
            If Not CMDYADMAT.ContainsKey(c) Then
              CMDYADMAT.Add(c, New Generic.Dictionary(Of String, Single?))
            End If
            CMDYADMAT(c).Add(r, CXDYADMAT(r)(c))
          Next
        Next
      Else
        For Each s In cntx.GetSliceDyad("SeriesExportsMat", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CXDYADMAT.ContainsKey(r) Then
            CXDYADMAT.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CXDYADMAT(r).Add(c, s.Value)
          If Not CMDYADMAT.ContainsKey(c) Then
            CMDYADMAT.Add(c, New Generic.Dictionary(Of String, Single?))
          End If
          CMDYADMAT(c).Add(r, s.Value)
        Next
      End If

      ' The services tables load the same way. Pairs left with no services value can still be set
      ' to zero by the goods check that follows.
      CXDYADSER = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      CMDYADSER = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))

      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesExportsServ").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesExportsServ", yrs)

        For Each r In cntx.Regionalization.Keys
          CXDYADSER.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CXDYADSER(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
            If Not CMDYADSER.ContainsKey(c) Then
              CMDYADSER.Add(c, New Generic.Dictionary(Of String, Single?))
            End If
            CMDYADSER(c).Add(r, CXDYADSER(r)(c))
          Next
        Next
      Else
        For Each s In cntx.GetSliceDyad("SeriesExportsServ", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CXDYADSER.ContainsKey(r) Then
            CXDYADSER.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CXDYADSER(r).Add(c, s.Value)
          If Not CMDYADSER.ContainsKey(c) Then
            CMDYADSER.Add(c, New Generic.Dictionary(Of String, Single?))
          End If
          CMDYADSER(c).Add(r, s.Value)
        Next
      End If

      ' Deal with possible missing services trade data
      For Each s In cntx.GetSliceDyad("SeriesExportsGoods", cntx.BaseYear, CoalescePolicy.Null).Select(Function(kv) New With {kv.Key, kv.Value}).Where(Function(v) If(v.Value = 0, False))
        ' The goods slice uses CoalescePolicy.Null instead of MostRecent. The filter If(v.Value =
        ' 0, False) keeps only pairs whose goods value is exactly zero: comparing Nothing with 0
        ' yields Nothing, and the If operator turns that into False. For each kept pair the key is
        ' split into its two regions, as in the loads above.
        r = s.Key.Split(";".ToCharArray())(0)
        c = s.Key.Split(";".ToCharArray())(1)
        ' Off the diagonal, a pair with zero goods and no services value gets services 0 in both
        ' views. CXDYADSER(r) and CMDYADSER(c) are read through the indexer, so both rows must
        ' already exist; in non-historic mode a row exists only if the services slice returned a
        ' pair for that region.
        If r <> c AndAlso Not CXDYADSER(r)(c).HasValue Then
          CXDYADSER(r)(c) = 0
          CMDYADSER(c)(r) = 0
        End If
      Next
      'Base year tariff rates
      CDYADTARIFFRATEAGR = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      ' Tariff tables keep only the (first)(second) view. Because non-historic loads can leave
      ' rows or cells absent, they are later read only behind ContainsKey guards.
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesWtTariffAgri").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesWtTariffAgri", yrs)

        For Each r In cntx.Regionalization.Keys
          CDYADTARIFFRATEAGR.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CDYADTARIFFRATEAGR(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
          Next
        Next
      Else
        ' Non-historic tariff loads fill only the pairs in the base-year slice, stored unchanged,
        ' so Nothing values and absent cells both reach the averaging step.
        For Each s In cntx.GetSliceDyad("SeriesWtTariffAgri", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CDYADTARIFFRATEAGR.ContainsKey(r) Then
            CDYADTARIFFRATEAGR.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CDYADTARIFFRATEAGR(r).Add(c, s.Value)
        Next
      End If

      CDYADTARIFFRATEENE = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesWtTariffEner").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesWtTariffEner", yrs)

        For Each r In cntx.Regionalization.Keys
          CDYADTARIFFRATEENE.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CDYADTARIFFRATEENE(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
          Next
        Next
      Else
        For Each s In cntx.GetSliceDyad("SeriesWtTariffEner", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CDYADTARIFFRATEENE.ContainsKey(r) Then
            CDYADTARIFFRATEENE.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CDYADTARIFFRATEENE(r).Add(c, s.Value)
        Next
      End If

      CDYADTARIFFRATEICT = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesWtTariffICT").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesWtTariffICT", yrs)

        For Each r In cntx.Regionalization.Keys
          CDYADTARIFFRATEICT.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CDYADTARIFFRATEICT(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
          Next
        Next
      Else
        For Each s In cntx.GetSliceDyad("SeriesWtTariffICT", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CDYADTARIFFRATEICT.ContainsKey(r) Then
            CDYADTARIFFRATEICT.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CDYADTARIFFRATEICT(r).Add(c, s.Value)
        Next
      End If

      CDYADTARIFFRATEMAN = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesWtTariffManu").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesWtTariffManu", yrs)

        For Each r In cntx.Regionalization.Keys
          CDYADTARIFFRATEMAN.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CDYADTARIFFRATEMAN(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
          Next
        Next
      Else
        For Each s In cntx.GetSliceDyad("SeriesWtTariffManu", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CDYADTARIFFRATEMAN.ContainsKey(r) Then
            CDYADTARIFFRATEMAN.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CDYADTARIFFRATEMAN(r).Add(c, s.Value)
        Next
      End If

      CDYADTARIFFRATEMAT = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesWtTariffMate").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesWtTariffMate", yrs)

        For Each r In cntx.Regionalization.Keys
          CDYADTARIFFRATEMAT.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CDYADTARIFFRATEMAT(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
          Next
        Next
      Else
        For Each s In cntx.GetSliceDyad("SeriesWtTariffMate", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CDYADTARIFFRATEMAT.ContainsKey(r) Then
            CDYADTARIFFRATEMAT.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CDYADTARIFFRATEMAT(r).Add(c, s.Value)
        Next
      End If
      ' Complementarity tables pass a range of 40 to the lookup instead of the 20 used for exports
      ' and tariffs; the trade agreement index below also uses 40.
      CDYADTRADECOMPLEMENTAGR = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesTCIAgri").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesTCIAgri", yrs)

        For Each r In cntx.Regionalization.Keys
          CDYADTRADECOMPLEMENTAGR.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CDYADTRADECOMPLEMENTAGR(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 40))
          Next
        Next
      Else
        ' As with tariffs, the non-historic branch creates rows and cells only for the pairs the
        ' slice returns.
        For Each s In cntx.GetSliceDyad("SeriesTCIAgri", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CDYADTRADECOMPLEMENTAGR.ContainsKey(r) Then
            CDYADTRADECOMPLEMENTAGR.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CDYADTRADECOMPLEMENTAGR(r).Add(c, s.Value)
        Next
      End If

      CDYADTRADECOMPLEMENTENE = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesTCIEner").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesTCIEner", yrs)

        For Each r In cntx.Regionalization.Keys
          CDYADTRADECOMPLEMENTENE.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CDYADTRADECOMPLEMENTENE(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 40))
          Next
        Next
      Else
        For Each s In cntx.GetSliceDyad("SeriesTCIEner", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CDYADTRADECOMPLEMENTENE.ContainsKey(r) Then
            CDYADTRADECOMPLEMENTENE.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CDYADTRADECOMPLEMENTENE(r).Add(c, s.Value)
        Next
      End If

      CDYADTRADECOMPLEMENTICT = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesTCIICT").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesTCIICT", yrs)

        For Each r In cntx.Regionalization.Keys
          CDYADTRADECOMPLEMENTICT.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CDYADTRADECOMPLEMENTICT(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 40))
          Next
        Next
      Else
        For Each s In cntx.GetSliceDyad("SeriesTCIICT", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CDYADTRADECOMPLEMENTICT.ContainsKey(r) Then
            CDYADTRADECOMPLEMENTICT.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CDYADTRADECOMPLEMENTICT(r).Add(c, s.Value)
        Next
      End If

      CDYADTRADECOMPLEMENTMAN = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesTCIManu").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesTCIManu", yrs)

        For Each r In cntx.Regionalization.Keys
          CDYADTRADECOMPLEMENTMAN.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CDYADTRADECOMPLEMENTMAN(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 40))
          Next
        Next
      Else
        For Each s In cntx.GetSliceDyad("SeriesTCIManu", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CDYADTRADECOMPLEMENTMAN.ContainsKey(r) Then
            CDYADTRADECOMPLEMENTMAN.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CDYADTRADECOMPLEMENTMAN(r).Add(c, s.Value)
        Next
      End If

      CDYADTRADECOMPLEMENTMAT = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesTCIMate").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesTCIMate", yrs)

        For Each r In cntx.Regionalization.Keys
          CDYADTRADECOMPLEMENTMAT.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CDYADTRADECOMPLEMENTMAT(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 40))
          Next
        Next
      Else
        For Each s In cntx.GetSliceDyad("SeriesTCIMate", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CDYADTRADECOMPLEMENTMAT.ContainsKey(r) Then
            CDYADTRADECOMPLEMENTMAT.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CDYADTRADECOMPLEMENTMAT(r).Add(c, s.Value)
        Next
      End If

      ' The services complementarity table starts empty, and the next call receives cntx after all
      ' five loaded complementarity tables exist. The average below reads this table by indexer
      ' for every off-diagonal pair with no guard, so by then it needs a cell for each such pair.
      CDYADTRADECOMPLEMENTSER = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      '** No series, filled below
      FillHoles4ComplementarityIndex(cntx)

      ' Both averaged tables get a cell for every off-diagonal pair and none on the diagonal;
      ' later steps read them only where r <> c.
      CDYADTRADECOMPLEMENTTOT = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      CDYADTARIFFRATETOT = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))

      For Each r In cntx.Regionalization.Keys
        CDYADTRADECOMPLEMENTTOT.Add(r, New Generic.Dictionary(Of String, Single?))
        CDYADTARIFFRATETOT.Add(r, New Generic.Dictionary(Of String, Single?))
        For Each c In cntx.Regionalization.Keys
          If r <> c Then
            ' Cells are added as 0 first, so the indexer assignments that follow replace a value
            ' rather than insert one.
            CDYADTRADECOMPLEMENTTOT(r).Add(c, 0)
            CDYADTARIFFRATETOT(r).Add(c, 0)
            ' The six complementarity cells are added as Single? values with no ContainsKey guard,
            ' so every sector table must hold the pair. A Nothing in any sector makes the sum
            ' Nothing, and dividing by 6 keeps it Nothing. Example: 0.2, 0.4, 0.1, 0.3, 0.5 and
            ' 0.3 sum to 1.8, giving an average of 0.3.
            CDYADTRADECOMPLEMENTTOT(r)(c) = CDYADTRADECOMPLEMENTAGR(r)(c) + CDYADTRADECOMPLEMENTENE(r)(c) + _
              CDYADTRADECOMPLEMENTMAT(r)(c) + CDYADTRADECOMPLEMENTMAN(r)(c) + _
              CDYADTRADECOMPLEMENTSER(r)(c) + CDYADTRADECOMPLEMENTICT(r)(c)
            ' Tariffs are summed behind guards instead: an absent row or cell adds nothing, and
            ' Nothing counts as 0 through If(…, 0). This first sector overwrites the 0 placeholder
            ' instead of adding to it.
            If CDYADTARIFFRATEAGR.ContainsKey(r) AndAlso CDYADTARIFFRATEAGR(r).ContainsKey(c) Then CDYADTARIFFRATETOT(r)(c) = If(CDYADTARIFFRATEAGR(r)(c), 0)
            If CDYADTARIFFRATEENE.ContainsKey(r) AndAlso CDYADTARIFFRATEENE(r).ContainsKey(c) Then CDYADTARIFFRATETOT(r)(c) = CDYADTARIFFRATETOT(r)(c) + If(CDYADTARIFFRATEENE(r)(c), 0)
            If CDYADTARIFFRATEMAT.ContainsKey(r) AndAlso CDYADTARIFFRATEMAT(r).ContainsKey(c) Then CDYADTARIFFRATETOT(r)(c) = CDYADTARIFFRATETOT(r)(c) + If(CDYADTARIFFRATEMAT(r)(c), 0)
            If CDYADTARIFFRATEMAN.ContainsKey(r) AndAlso CDYADTARIFFRATEMAN(r).ContainsKey(c) Then CDYADTARIFFRATETOT(r)(c) = CDYADTARIFFRATETOT(r)(c) + If(CDYADTARIFFRATEMAN(r)(c), 0)
            If CDYADTARIFFRATEICT.ContainsKey(r) AndAlso CDYADTARIFFRATEICT(r).ContainsKey(c) Then CDYADTARIFFRATETOT(r)(c) = CDYADTARIFFRATETOT(r)(c) + If(CDYADTARIFFRATEICT(r)(c), 0)
            ' Both sums are divided by 6. Example: tariff cells 5, 3, Nothing, 4 and 2 sum to 14,
            ' which is stored as 14 / 6 ≈ 2.33.
            CDYADTRADECOMPLEMENTTOT(r)(c) = CDYADTRADECOMPLEMENTTOT(r)(c) / 6
            CDYADTARIFFRATETOT(r)(c) = CDYADTARIFFRATETOT(r)(c) / 6
          End If
        Next
      Next

      ' The trade agreement index loads with a range of 40 and a single view. It is not used by
      ' the gravity step below.
      CDYADTRADEAGREEMENTINDEX = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesTradeIndex").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesTradeIndex", yrs)

        For Each r In cntx.Regionalization.Keys
          CDYADTRADEAGREEMENTINDEX.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CDYADTRADEAGREEMENTINDEX(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 40))
          Next
        Next
      Else
        For Each s In cntx.GetSliceDyad("SeriesTradeIndex", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CDYADTRADEAGREEMENTINDEX.ContainsKey(r) Then
            CDYADTRADEAGREEMENTINDEX.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CDYADTRADEAGREEMENTINDEX(r).Add(c, s.Value)
        Next
      End If
      'Fill up distance data
      CDistance = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      ' Distance is kept symmetric. Only pairs whose first region sorts before the second under VB
      ' string comparison are read, and each value is written to both (r)(c) and (c)(r). In
      ' historic mode only the key with the lower-sorting region first is looked up, so data
      ' stored under the reverse order is not used.
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesDistanceCEPII").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesDistanceCEPII", yrs)

        For Each r In cntx.Regionalization.Keys
          If Not CDistance.ContainsKey(r) Then CDistance.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            If r < c Then
              If Not CDistance.ContainsKey(c) Then CDistance.Add(c, New Generic.Dictionary(Of String, Single?))
              CDistance(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
              CDistance(c).Add(r, CDistance(r)(c))
            End If
          Next
        Next
      Else
        ' Both regions of every slice key get a row even when the pair is skipped. A key whose
        ' first region sorts after its second is ignored, so each unordered pair comes only from
        ' its sorted-order key and the two Add calls cannot collide.
        For Each s In cntx.GetSliceDyad("SeriesDistanceCEPII", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CDistance.ContainsKey(r) Then
            CDistance.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          If Not CDistance.ContainsKey(c) Then
            CDistance.Add(c, New Generic.Dictionary(Of String, Single?))
          End If
          If r < c Then
            CDistance(r).Add(c, s.Value)
            CDistance(c).Add(r, s.Value)
          End If
        Next
      End If

      ' Every off-diagonal pair ends with a distance: absent rows, absent cells and Nothing values
      ' all become 20000. This lets the gravity step read CDistance(r)(c) for any pair; the
      ' diagonal is left as loaded or absent.
      For Each r In cntx.Regionalization.Keys
        For Each c In cntx.Regionalization.Keys
          If r <> c Then
            If CDistance.ContainsKey(r) Then
              If CDistance(r).ContainsKey(c) Then
                If Not CDistance(r)(c).HasValue Then CDistance(r)(c) = 20000
              Else
                CDistance(r).Add(c, 20000)
              End If
            Else
              CDistance.Add(r, New Generic.Dictionary(Of String, Single?))
              CDistance(r).Add(c, 20000)
            End If
          End If
        Next
      Next

      ' nancool marks, per off-diagonal pair and sector slot, whether the observed export is known
      ' to be exactly zero. A marked slot gives the pair zero gravity weight in that sector.
      Dim nancool As New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Boolean()))
      For Each r In cntx.Regionalization.Keys
        nancool.Add(r, New Generic.Dictionary(Of String, Boolean()))
        For Each c In cntx.Regionalization.Keys
          If r <> c Then
            ' nn(6) has indexes 0 to 6, and index 0 is unused. The slots are 1 CXDYADAGR, 2
            ' CXDYADENE, 3 CXDYADMAT, 4 CXDYADMAN, 5 CXDYADSER and 6 CXDYADICT; every Select Case
            ' on i below follows this order.
            Dim nn(6) As Boolean
            nancool(r).Add(c, nn)
            If CXDYADAGR.ContainsKey(r) AndAlso CXDYADAGR(r).ContainsKey(c) Then
              ' An absent cell or a Nothing value leaves the flag False, so only a stored zero
              ' keeps the pair out of the gravity estimate.
              nancool(r)(c)(1) = CXDYADAGR(r)(c).HasValue AndAlso CXDYADAGR(r)(c) = 0
            End If
            If CXDYADENE.ContainsKey(r) AndAlso CXDYADENE(r).ContainsKey(c) Then
              nancool(r)(c)(2) = CXDYADENE(r)(c).HasValue AndAlso CXDYADENE(r)(c) = 0
            End If
            If CXDYADMAT.ContainsKey(r) AndAlso CXDYADMAT(r).ContainsKey(c) Then
              nancool(r)(c)(3) = CXDYADMAT(r)(c).HasValue AndAlso CXDYADMAT(r)(c) = 0
            End If
            If CXDYADMAN.ContainsKey(r) AndAlso CXDYADMAN(r).ContainsKey(c) Then
              nancool(r)(c)(4) = CXDYADMAN(r)(c).HasValue AndAlso CXDYADMAN(r)(c) = 0
            End If
            If CXDYADICT.ContainsKey(r) AndAlso CXDYADICT(r).ContainsKey(c) Then
              nancool(r)(c)(6) = CXDYADICT(r)(c).HasValue AndAlso CXDYADICT(r)(c) = 0
            End If
            If CXDYADSER.ContainsKey(r) AndAlso CXDYADSER(r).ContainsKey(c) Then
              nancool(r)(c)(5) = CXDYADSER(r)(c).HasValue AndAlso CXDYADSER(r)(c) = 0
            End If
          End If
        Next
      Next

      ' shares holds the unnormalised gravity weight of each partner for sectors 1 to
      ' Commons.NSec. The i loop also runs on the diagonal but writes nothing there, so shares(r)
      ' has no cell for r itself.
      Dim shares As New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single()))
      Dim yv As Single
      For Each r In cntx.Regionalization.Keys
        shares.Add(r, New Generic.Dictionary(Of String, Single()))
        For Each c In cntx.Regionalization.Keys
          For i = 1 To Commons.NSec
            If r <> c Then
              ' A pair marked in nancool resets yv to 0, so it gets zero weight in every later
              ' share for that sector. The guarded adds below only make sure the sector cell
              ' exists.
              If nancool.ContainsKey(r) AndAlso nancool(r).ContainsKey(c) AndAlso nancool(r)(c)(i) Then
                yv = 0
                Select Case i
                  Case 1
                    If Not CXDYADAGR.ContainsKey(r) Then CXDYADAGR.Add(r, New Generic.Dictionary(Of String, Single?))
                    If Not CXDYADAGR(r).ContainsKey(c) Then CXDYADAGR(r).Add(c, 0)
                  Case 2
                    If Not CXDYADENE.ContainsKey(r) Then CXDYADENE.Add(r, New Generic.Dictionary(Of String, Single?))
                    If Not CXDYADENE(r).ContainsKey(c) Then CXDYADENE(r).Add(c, 0)
                  Case 3
                    If Not CXDYADMAT.ContainsKey(r) Then CXDYADMAT.Add(r, New Generic.Dictionary(Of String, Single?))
                    If Not CXDYADMAT(r).ContainsKey(c) Then CXDYADMAT(r).Add(c, 0)
                  Case 4
                    If Not CXDYADMAN.ContainsKey(r) Then CXDYADMAN.Add(r, New Generic.Dictionary(Of String, Single?))
                    If Not CXDYADMAN(r).ContainsKey(c) Then CXDYADMAN(r).Add(c, 0)
                  Case 5
                    If Not CXDYADSER.ContainsKey(r) Then CXDYADSER.Add(r, New Generic.Dictionary(Of String, Single?))
                    If Not CXDYADSER(r).ContainsKey(c) Then CXDYADSER(r).Add(c, 0)
                  Case 6
                    If Not CXDYADICT.ContainsKey(r) Then CXDYADICT.Add(r, New Generic.Dictionary(Of String, Single?))
                    If Not CXDYADICT(r).ContainsKey(c) Then CXDYADICT(r).Add(c, 0)
                End Select
              Else
                ' Every other pair gets its weight from AnalFunc, with inputs in this order: CGDP
                ' of each region, the filled distance, then the averaged complementarity and
                ' tariff values. The names array gives the matching labels in the same order. All
                ' five inputs are stored into a Single array, so each needs a value; this is why
                ' distance was given the 20000 default.
                Dim args(4) As Single
                args(0) = CGDP(r)
                args(1) = CGDP(c)
                args(2) = CDistance(r)(c)
                args(3) = CDYADTRADECOMPLEMENTTOT(r)(c)
                args(4) = CDYADTARIFFRATETOT(r)(c)
                Commons.AnalFunc("Log of Bilateral Exports", args, yv, {"GDP_A", "GDP_B", "DISTANCE", "TCIEXAIMBALLGOODS", "TARIFFALLGOODS"}, cntx)
                ' The function's output is treated as a logarithm. yv is passed through
                ' Commons.Amin with 709 before Math.Exp; 709 is the largest whole number whose
                ' Math.Exp stays finite in Double. The result is then narrowed to Single. Example:
                ' yv = 2 gives a weight of about 7.389.
                yv = CSng(Math.Exp(Commons.Amin(yv, 709)))
              End If
              ' Sector arrays are sized Commons.NSec + 1 so that sector i uses index i directly;
              ' index 0 stays 0.
              If Not shares(r).ContainsKey(c) Then shares(r).Add(c, New Single(Commons.NSec) {})
              shares(r)(c)(i) = yv
            End If
          Next
        Next
      Next

      ' shrs normalises each sector's gravity weights over one region's partners. Example: weights
      ' 2 and 6 become 0.25 and 0.75. When every weight in the row is 0, the shares stay 0 and no
      ' division by zero happens.
      Dim shrs As New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single()))
      For Each r In cntx.Regionalization.Keys
        shrs.Add(r, New Generic.Dictionary(Of String, Single()))
        For i = 1 To Commons.NSec
          Dim ss As Single = 0
          ' The shrs arrays are created inside the summing loop, so each partner gets an array
          ' even when its row sum is zero.
          For Each c In shares(r).Keys
            ss = ss + shares(r)(c)(i)
            If Not shrs(r).ContainsKey(c) Then
              shrs(r).Add(c, New Single(Commons.NSec) {})
            End If
          Next
          If ss > 0 Then
            For Each c In shares(r).Keys
              shrs(r)(c)(i) = shares(r)(c)(i) / ss
            Next
          End If
        Next
      Next

      ' shv holds each partner's share of the observed row total and shres holds that total, both
      ' per sector. They are the observed side that is compared with CXS next.
      Dim shv As New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single()))
      Dim shres As New Generic.Dictionary(Of String, Single())

      For Each r In cntx.Regionalization.Keys
        shv.Add(r, New Generic.Dictionary(Of String, Single()))
        shres.Add(r, New Single(Commons.NSec) {})
        For i = 1 To Commons.NSec
          Dim ss As Single = 0

          Select Case i
            Case 1
              ' Only the i = 1 branch creates shv(r) arrays, one per regionalization key, so the
              ' sector loop must start at 1 before the other cases write into them.
              For Each c In cntx.Regionalization.Keys
                shv(r).Add(c, New Single(Commons.NSec) {})
              Next
              ' The sum covers every cell of the row, with Nothing counted as 0; it includes the
              ' diagonal when historic loading created one. Every partner in the row must be a
              ' regionalization key, since shv(r) has no others. Example: observed 3e9 and 1e9
              ' give shares 0.75 and 0.25 and a total of 4e9.
              If CXDYADAGR.ContainsKey(r) Then
                For Each c In CXDYADAGR(r).Keys
                  ss = ss + If(CXDYADAGR(r)(c), 0)
                Next
                If ss > 0 Then
                  For Each c In CXDYADAGR(r).Keys
                    If CXDYADAGR(r)(c).HasValue Then shv(r)(c)(i) = CXDYADAGR(r)(c) / ss
                  Next
                End If
              End If

            Case 2
              If CXDYADENE.ContainsKey(r) Then
                For Each c In CXDYADENE(r).Keys
                  ss = ss + If(CXDYADENE(r)(c), 0)
                Next
                If ss > 0 Then
                  For Each c In CXDYADENE(r).Keys
                    If CXDYADENE(r)(c).HasValue Then shv(r)(c)(i) = CXDYADENE(r)(c) / ss
                  Next
                End If
              End If
            Case 3
              If CXDYADMAT.ContainsKey(r) Then
                For Each c In CXDYADMAT(r).Keys
                  ss = ss + If(CXDYADMAT(r)(c), 0)
                Next
                If ss > 0 Then
                  For Each c In CXDYADMAT(r).Keys
                    If CXDYADMAT(r)(c).HasValue Then shv(r)(c)(i) = CXDYADMAT(r)(c) / ss
                  Next
                End If
              End If
            Case 4
              If CXDYADMAN.ContainsKey(r) Then
                For Each c In CXDYADMAN(r).Keys
                  ss = ss + If(CXDYADMAN(r)(c), 0)
                Next
                If ss > 0 Then
                  For Each c In CXDYADMAN(r).Keys
                    If CXDYADMAN(r)(c).HasValue Then shv(r)(c)(i) = CXDYADMAN(r)(c) / ss
                  Next
                End If
              End If
            Case 5
              If CXDYADSER.ContainsKey(r) Then
                For Each c In CXDYADSER(r).Keys
                  ss = ss + If(CXDYADSER(r)(c), 0)
                Next
                If ss > 0 Then
                  For Each c In CXDYADSER(r).Keys
                    If CXDYADSER(r)(c).HasValue Then shv(r)(c)(i) = CXDYADSER(r)(c) / ss
                  Next
                End If
              End If
            Case 6
              If CXDYADICT.ContainsKey(r) Then
                For Each c In CXDYADICT(r).Keys
                  ss = ss + If(CXDYADICT(r)(c), 0)
                Next
                If ss > 0 Then
                  For Each c In CXDYADICT(r).Keys
                    If CXDYADICT(r)(c).HasValue Then shv(r)(c)(i) = CXDYADICT(r)(c) / ss
                  Next
                End If
              End If
          End Select
          ' shres is written even when the sector has no row, in which case the observed total is
          ' 0.
          shres(r)(i) = ss
        Next
      Next

      Dim resid As New Generic.Dictionary(Of String, Single())
      For Each r In cntx.Regionalization.Keys
        resid.Add(r, New Single(Commons.NSec) {})
        For i = 1 To Commons.NSec
          ' The residual compares the sector total CXS(r)(i), multiplied by 1e9, with the observed
          ' row total. Example: CXS 2.5 and observed 2.0e9 give a residual of 0.5e9, while
          ' observed 3.0e9 gives -0.5e9.
          resid(r)(i) = CXS(r)(i) * 1000000000.0F - shres(r)(i)
        Next
      Next

      Dim residShr As New Generic.Dictionary(Of String, Single())
      For Each r In cntx.Regionalization.Keys
        residShr.Add(r, New Single(Commons.NSec) {})
        For i = 1 To Commons.NSec
          ' residShr expresses the residual as a fraction of the scaled total; when CXS(r)(i) is
          ' not positive it stays 0. Example: 0.5e9 out of 2.5e9 gives 0.2.
          If CXS(r)(i) > 0 Then
            residShr(r)(i) = resid(r)(i) / (CXS(r)(i) * 1000000000.0F)
          End If
        Next
      Next

      Dim missShr As New Generic.Dictionary(Of String, Single())
      For Each r In cntx.Regionalization.Keys
        missShr.Add(r, New Single(Commons.NSec) {})
        For i = 1 To Commons.NSec
          ' A negative residual means the observed flows exceed the total. Each partner's cell is
          ' lowered by its observed share times the residual, then passed through Commons.AMAX
          ' with 0. Example: a residual of -0.5e9 and a partner holding 1.2e9 with share 0.4 leave
          ' 1.0e9. Absent partner cells are added as 0 first, but the sector row itself must
          ' already exist.
          If resid(r)(i) < 0 Then
            Select Case i
              Case 1
                For Each c In cntx.Regionalization.Keys
                  If Not CXDYADAGR(r).ContainsKey(c) Then CXDYADAGR(r).Add(c, 0)
                  CXDYADAGR(r)(c) = Commons.AMAX(CXDYADAGR(r)(c) + shv(r)(c)(i) * resid(r)(i), 0)
                Next
              Case 2
                For Each c In cntx.Regionalization.Keys
                  If Not CXDYADENE(r).ContainsKey(c) Then CXDYADENE(r).Add(c, 0)
                  CXDYADENE(r)(c) = Commons.AMAX(CXDYADENE(r)(c) + shv(r)(c)(i) * resid(r)(i), 0)
                Next
              Case 3
                For Each c In cntx.Regionalization.Keys
                  If Not CXDYADMAT(r).ContainsKey(c) Then CXDYADMAT(r).Add(c, 0)
                  CXDYADMAT(r)(c) = Commons.AMAX(CXDYADMAT(r)(c) + shv(r)(c)(i) * resid(r)(i), 0)
                Next
              Case 4
                For Each c In cntx.Regionalization.Keys
                  If Not CXDYADMAN(r).ContainsKey(c) Then CXDYADMAN(r).Add(c, 0)
                  CXDYADMAN(r)(c) = Commons.AMAX(CXDYADMAN(r)(c) + shv(r)(c)(i) * resid(r)(i), 0)
                Next
              Case 5
                For Each c In cntx.Regionalization.Keys
                  If Not CXDYADSER(r).ContainsKey(c) Then CXDYADSER(r).Add(c, 0)
                  CXDYADSER(r)(c) = Commons.AMAX(CXDYADSER(r)(c) + shv(r)(c)(i) * resid(r)(i), 0)
                Next
              Case 6
                For Each c In cntx.Regionalization.Keys
                  If Not CXDYADICT(r).ContainsKey(c) Then CXDYADICT(r).Add(c, 0)
                  CXDYADICT(r)(c) = Commons.AMAX(CXDYADICT(r)(c) + shv(r)(c)(i) * resid(r)(i), 0)
                Next
            End Select
          ElseIf resid(r)(i) > 0 Then
            ' A positive residual is weighed against missShr, the summed gravity share of partners
            ' with no observed value. Which branch runs depends on whether missShr exceeds
            ' residShr; a residual of exactly 0 changes nothing.
            Dim ss As Single = 0
            Select Case i
              Case 1
                For Each c In shrs(r).Keys
                  ' A partner counts as missing when the row, the cell or its value is absent.
                  ' shrs(r) covers every regionalization key except r.
                  If Not CXDYADAGR.ContainsKey(r) OrElse Not CXDYADAGR(r).ContainsKey(c) OrElse Not CXDYADAGR(r)(c).HasValue Then missShr(r)(i) = missShr(r)(i) + shrs(r)(c)(i)
                Next
                ' When the missing partners' gravity share exceeds the residual share, the whole
                ' residual goes to them in proportion to their gravity shares, and observed cells
                ' are left alone. Example: residual 0.5e9, residShr 0.2 and missing shares 0.3 and
                ' 0.1 give missShr 0.4, so those cells get 0.375e9 and 0.125e9, which add up to
                ' the residual.
                If missShr(r)(i) > residShr(r)(i) Then
                  For Each c In shrs(r).Keys
                    If Not CXDYADAGR.ContainsKey(r) Then CXDYADAGR.Add(r, New Generic.Dictionary(Of String, Single?))
                    If Not CXDYADAGR(r).ContainsKey(c) OrElse Not CXDYADAGR(r)(c).HasValue Then CXDYADAGR(r)(c) = resid(r)(i) * shrs(r)(c)(i) / missShr(r)(i)
                  Next
                Else
                  ' Otherwise each missing partner gets residual × missShr × its gravity share.
                  ' The observed shares are then recomputed over the updated row, and residual ×
                  ' (1 − missShr) is spread by them. Example: residual 1e9, missShr 0.1 and a
                  ' missing share of 0.06 give that cell 6e6; the remaining 9e8 is then spread by
                  ' the refreshed shv.
                  For Each c In shrs(r).Keys
                    If Not CXDYADAGR.ContainsKey(r) Then CXDYADAGR.Add(r, New Generic.Dictionary(Of String, Single?))
                    If Not CXDYADAGR(r).ContainsKey(c) OrElse Not CXDYADAGR(r)(c).HasValue Then CXDYADAGR(r)(c) = resid(r)(i) * missShr(r)(i) * shrs(r)(c)(i)
                  Next
                  For Each c In CXDYADAGR(r).Keys
                    ss = ss + If(CXDYADAGR(r)(c), 0)
                  Next
                  If ss > 0 Then
                    For Each c In CXDYADAGR(r).Keys
                      If CXDYADAGR(r)(c).HasValue Then shv(r)(c)(i) = CXDYADAGR(r)(c) / ss
                    Next
                  End If
                  ' This loop runs over every key in shv(r), which includes r itself. Any absent
                  ' cell, the diagonal included, is added as 0 before its share of the residual is
                  ' added.
                  For Each c In shv(r).Keys
                    If Not CXDYADAGR(r).ContainsKey(c) Then CXDYADAGR(r).Add(c, 0)
                    CXDYADAGR(r)(c) = CXDYADAGR(r)(c) + resid(r)(i) * (1 - missShr(r)(i)) * shv(r)(c)(i)
                  Next
                End If
              ' Cases 2 to 6 repeat case 1 for the other sector tables, in nancool's slot order.
              ' ss belongs to the single case that runs for this i, so it never mixes sectors.
              Case 2
                For Each c In shrs(r).Keys
                  If Not CXDYADENE.ContainsKey(r) OrElse Not CXDYADENE(r).ContainsKey(c) OrElse Not CXDYADENE(r)(c).HasValue Then missShr(r)(i) = missShr(r)(i) + shrs(r)(c)(i)
                Next
                If missShr(r)(i) > residShr(r)(i) Then
                  For Each c In shrs(r).Keys
                    If Not CXDYADENE.ContainsKey(r) Then CXDYADENE.Add(r, New Generic.Dictionary(Of String, Single?))
                    If Not CXDYADENE(r).ContainsKey(c) OrElse Not CXDYADENE(r)(c).HasValue Then CXDYADENE(r)(c) = resid(r)(i) * shrs(r)(c)(i) / missShr(r)(i)
                  Next
                Else
                  For Each c In shrs(r).Keys
                    If Not CXDYADENE.ContainsKey(r) Then CXDYADENE.Add(r, New Generic.Dictionary(Of String, Single?))
                    If Not CXDYADENE(r).ContainsKey(c) OrElse Not CXDYADENE(r)(c).HasValue Then CXDYADENE(r)(c) = resid(r)(i) * missShr(r)(i) * shrs(r)(c)(i)
                  Next
                  For Each c In CXDYADENE(r).Keys
                    ss = ss + If(CXDYADENE(r)(c), 0)
                  Next
                  If ss > 0 Then
                    For Each c In CXDYADENE(r).Keys
                      If CXDYADENE(r)(c).HasValue Then shv(r)(c)(i) = CXDYADENE(r)(c) / ss
                    Next
                  End If
                  For Each c In shv(r).Keys
                    If Not CXDYADENE(r).ContainsKey(c) Then CXDYADENE(r).Add(c, 0)
                    CXDYADENE(r)(c) = CXDYADENE(r)(c) + resid(r)(i) * (1 - missShr(r)(i)) * shv(r)(c)(i)
                  Next
                End If
              Case 3
                For Each c In shrs(r).Keys
                  If Not CXDYADMAT.ContainsKey(r) OrElse Not CXDYADMAT(r).ContainsKey(c) OrElse Not CXDYADMAT(r)(c).HasValue Then missShr(r)(i) = missShr(r)(i) + shrs(r)(c)(i)
                Next
                If missShr(r)(i) > residShr(r)(i) Then
                  For Each c In shrs(r).Keys
                    If Not CXDYADMAT.ContainsKey(r) Then CXDYADMAT.Add(r, New Generic.Dictionary(Of String, Single?))
                    If Not CXDYADMAT(r).ContainsKey(c) OrElse Not CXDYADMAT(r)(c).HasValue Then CXDYADMAT(r)(c) = resid(r)(i) * shrs(r)(c)(i) / missShr(r)(i)
                  Next
                Else
                  For Each c In shrs(r).Keys
                    If Not CXDYADMAT.ContainsKey(r) Then CXDYADMAT.Add(r, New Generic.Dictionary(Of String, Single?))
                    If Not CXDYADMAT(r).ContainsKey(c) OrElse Not CXDYADMAT(r)(c).HasValue Then CXDYADMAT(r)(c) = resid(r)(i) * missShr(r)(i) * shrs(r)(c)(i)
                  Next
                  For Each c In CXDYADMAT(r).Keys
                    ss = ss + If(CXDYADMAT(r)(c), 0)
                  Next
                  If ss > 0 Then
                    For Each c In CXDYADMAT(r).Keys
                      If CXDYADMAT(r)(c).HasValue Then shv(r)(c)(i) = CXDYADMAT(r)(c) / ss
                    Next
                  End If
                  For Each c In shv(r).Keys
                    If Not CXDYADMAT(r).ContainsKey(c) Then CXDYADMAT(r).Add(c, 0)
                    CXDYADMAT(r)(c) = CXDYADMAT(r)(c) + resid(r)(i) * (1 - missShr(r)(i)) * shv(r)(c)(i)
                  Next
                End If
              Case 4
                For Each c In shrs(r).Keys
                  If Not CXDYADMAN.ContainsKey(r) OrElse Not CXDYADMAN(r).ContainsKey(c) OrElse Not CXDYADMAN(r)(c).HasValue Then missShr(r)(i) = missShr(r)(i) + shrs(r)(c)(i)
                Next
                If missShr(r)(i) > residShr(r)(i) Then
                  For Each c In shrs(r).Keys
                    If Not CXDYADMAN.ContainsKey(r) Then CXDYADMAN.Add(r, New Generic.Dictionary(Of String, Single?))
                    If Not CXDYADMAN(r).ContainsKey(c) OrElse Not CXDYADMAN(r)(c).HasValue Then CXDYADMAN(r)(c) = resid(r)(i) * shrs(r)(c)(i) / missShr(r)(i)
                  Next
                Else
                  For Each c In shrs(r).Keys
                    If Not CXDYADMAN.ContainsKey(r) Then CXDYADMAN.Add(r, New Generic.Dictionary(Of String, Single?))
                    If Not CXDYADMAN(r).ContainsKey(c) OrElse Not CXDYADMAN(r)(c).HasValue Then CXDYADMAN(r)(c) = resid(r)(i) * missShr(r)(i) * shrs(r)(c)(i)
                  Next
                  For Each c In CXDYADMAN(r).Keys
                    ss = ss + If(CXDYADMAN(r)(c), 0)
                  Next
                  If ss > 0 Then
                    For Each c In CXDYADMAN(r).Keys
                      If CXDYADMAN(r)(c).HasValue Then shv(r)(c)(i) = CXDYADMAN(r)(c) / ss
                    Next
                  End If
                  For Each c In shv(r).Keys
                    If Not CXDYADMAN(r).ContainsKey(c) Then CXDYADMAN(r).Add(c, 0)
                    CXDYADMAN(r)(c) = CXDYADMAN(r)(c) + resid(r)(i) * (1 - missShr(r)(i)) * shv(r)(c)(i)
                  Next
                End If
              ' Services is slot 5, so its residual is checked against CXS(r)(5) and filled from
              ' shrs and shv column 5.
              Case 5
                For Each c In shrs(r).Keys
                  If Not CXDYADSER.ContainsKey(r) OrElse Not CXDYADSER(r).ContainsKey(c) OrElse Not CXDYADSER(r)(c).HasValue Then missShr(r)(i) = missShr(r)(i) + shrs(r)(c)(i)
                Next
                If missShr(r)(i) > residShr(r)(i) Then
                  For Each c In shrs(r).Keys
                    If Not CXDYADSER.ContainsKey(r) Then CXDYADSER.Add(r, New Generic.Dictionary(Of String, Single?))
                    If Not CXDYADSER(r).ContainsKey(c) OrElse Not CXDYADSER(r)(c).HasValue Then CXDYADSER(r)(c) = resid(r)(i) * shrs(r)(c)(i) / missShr(r)(i)
                  Next
                Else
                  For Each c In shrs(r).Keys
                    If Not CXDYADSER.ContainsKey(r) Then CXDYADSER.Add(r, New Generic.Dictionary(Of String, Single?))
                    If Not CXDYADSER(r).ContainsKey(c) OrElse Not CXDYADSER(r)(c).HasValue Then CXDYADSER(r)(c) = resid(r)(i) * missShr(r)(i) * shrs(r)(c)(i)
                  Next
                  For Each c In CXDYADSER(r).Keys
                    ss = ss + If(CXDYADSER(r)(c), 0)
                  Next
                  If ss > 0 Then
                    For Each c In CXDYADSER(r).Keys
                      If CXDYADSER(r)(c).HasValue Then shv(r)(c)(i) = CXDYADSER(r)(c) / ss
                    Next
                  End If
                  For Each c In shv(r).Keys
                    If Not CXDYADSER(r).ContainsKey(c) Then CXDYADSER(r).Add(c, 0)
                    CXDYADSER(r)(c) = CXDYADSER(r)(c) + resid(r)(i) * (1 - missShr(r)(i)) * shv(r)(c)(i)
                  Next
                End If
              ' ICT is slot 6, after services, matching the nancool slot order and the case order
              ' in the observed-share step.
              Case 6
                For Each c In shrs(r).Keys
                  If Not CXDYADICT.ContainsKey(r) OrElse Not CXDYADICT(r).ContainsKey(c) OrElse Not CXDYADICT(r)(c).HasValue Then missShr(r)(i) = missShr(r)(i) + shrs(r)(c)(i)
                Next
                If missShr(r)(i) > residShr(r)(i) Then
                  For Each c In shrs(r).Keys
                    If Not CXDYADICT.ContainsKey(r) Then CXDYADICT.Add(r, New Generic.Dictionary(Of String, Single?))
                    If Not CXDYADICT(r).ContainsKey(c) OrElse Not CXDYADICT(r)(c).HasValue Then CXDYADICT(r)(c) = resid(r)(i) * shrs(r)(c)(i) / missShr(r)(i)
                  Next
                Else
                  For Each c In shrs(r).Keys
                    If Not CXDYADICT.ContainsKey(r) Then CXDYADICT.Add(r, New Generic.Dictionary(Of String, Single?))
                    If Not CXDYADICT(r).ContainsKey(c) OrElse Not CXDYADICT(r)(c).HasValue Then CXDYADICT(r)(c) = resid(r)(i) * missShr(r)(i) * shrs(r)(c)(i)
                  Next
                  For Each c In CXDYADICT(r).Keys
                    ss = ss + If(CXDYADICT(r)(c), 0)
                  Next
                  If ss > 0 Then
                    For Each c In CXDYADICT(r).Keys
                      If CXDYADICT(r)(c).HasValue Then shv(r)(c)(i) = CXDYADICT(r)(c) / ss
                    Next
                  End If
                  For Each c In shv(r).Keys
                    If Not CXDYADICT(r).ContainsKey(c) Then CXDYADICT(r).Add(c, 0)
                    CXDYADICT(r)(c) = CXDYADICT(r)(c) + resid(r)(i) * (1 - missShr(r)(i)) * shv(r)(c)(i)
                  Next
                End If
            End Select
          End If
        Next
      Next

      ' For each off-diagonal pair, the total adds up the six reconciled sector cells and skips
      ' absent or Nothing cells, so every cell holds a number. Example: 1e9, Nothing, 2e8, 3e8, 0
      ' and 5e7 give 1.55e9.
      For Each r In cntx.Regionalization.Keys
        CXDYAD.Add(r, New Generic.Dictionary(Of String, Single?))
        For Each c In cntx.Regionalization.Keys
          If r <> c Then
            CXDYAD(r).Add(c, 0)
            If CXDYADAGR.ContainsKey(r) AndAlso CXDYADAGR(r).ContainsKey(c) AndAlso CXDYADAGR(r)(c).HasValue Then CXDYAD(r)(c) = CXDYAD(r)(c) + CXDYADAGR(r)(c)
            If CXDYADENE.ContainsKey(r) AndAlso CXDYADENE(r).ContainsKey(c) AndAlso CXDYADENE(r)(c).HasValue Then CXDYAD(r)(c) = CXDYAD(r)(c) + CXDYADENE(r)(c)
            If CXDYADMAT.ContainsKey(r) AndAlso CXDYADMAT(r).ContainsKey(c) AndAlso CXDYADMAT(r)(c).HasValue Then CXDYAD(r)(c) = CXDYAD(r)(c) + CXDYADMAT(r)(c)
            If CXDYADMAN.ContainsKey(r) AndAlso CXDYADMAN(r).ContainsKey(c) AndAlso CXDYADMAN(r)(c).HasValue Then CXDYAD(r)(c) = CXDYAD(r)(c) + CXDYADMAN(r)(c)
            If CXDYADSER.ContainsKey(r) AndAlso CXDYADSER(r).ContainsKey(c) AndAlso CXDYADSER(r)(c).HasValue Then CXDYAD(r)(c) = CXDYAD(r)(c) + CXDYADSER(r)(c)
            If CXDYADICT.ContainsKey(r) AndAlso CXDYADICT(r).ContainsKey(c) AndAlso CXDYADICT(r)(c).HasValue Then CXDYAD(r)(c) = CXDYAD(r)(c) + CXDYADICT(r)(c)
          End If
        Next
      Next
      CX = New Generic.Dictionary(Of String, Single?)
      CM = New Generic.Dictionary(Of String, Single?)

      ' CX and CM are the per-region sums of CXS and CMS over sectors 1 to cntx.NSec. They stay in
      ' CXS units, without the 1e9 factor used in the reconciliation.
      For Each r In cntx.Regionalization.Keys
        CX.Add(r, 0)
        CM.Add(r, 0)
        For i = 1 To cntx.NSec
          CX(r) = CX(r) + CXS(r)(i)
          CM(r) = CM(r) + CMS(r)(i)
        Next
      Next

      ' AdjustXDyadic is given cntx and 10, and is called only after the reconciled sector tables,
      ' CXDYAD, CX and CM all exist.
      AdjustXDyadic(cntx, 10)


      CXDYADMIL = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      CMDYADMIL = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))

      ' Unlike the trade sectors, the historic branch here stores only pairs that have a value.
      ' Rows can therefore be sparse, and the CM view gets a row only for regions that appear as a
      ' partner with a value.
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesMilitaryExportsTotal").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesMilitaryExportsTotal", yrs)
        Dim val As Single?

        For Each r In cntx.Regionalization.Keys
          CXDYADMIL.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            val = Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20)
            If val.HasValue Then
              CXDYADMIL(r).Add(c, val)
              If Not CMDYADMIL.ContainsKey(c) Then
                CMDYADMIL.Add(c, New Generic.Dictionary(Of String, Single?))
              End If
              CMDYADMIL(c).Add(r, CXDYADMIL(r)(c))
            End If
          Next
        Next
      Else
        For Each s In cntx.GetSliceDyad("SeriesMilitaryExportsTotal", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CXDYADMIL.ContainsKey(r) Then
            CXDYADMIL.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CXDYADMIL(r).Add(c, s.Value)
          If Not CMDYADMIL.ContainsKey(c) Then
            CMDYADMIL.Add(c, New Generic.Dictionary(Of String, Single?))
          End If
          CMDYADMIL(c).Add(r, s.Value)
        Next
      End If


      CXDYADFDI = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      CMDYADFDI = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesFDISent").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesFDISent", yrs)

        For Each r In cntx.Regionalization.Keys
          CXDYADFDI.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CXDYADFDI(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
            If Not CMDYADFDI.ContainsKey(c) Then
              CMDYADFDI.Add(c, New Generic.Dictionary(Of String, Single?))
            End If
            ' In both modes the FDI value is passed through Commons.AMAX with 0 before it is
            ' stored. In historic mode the CX cell is adjusted first and the CM view copies the
            ' adjusted value.
            CXDYADFDI(r)(c) = Commons.AMAX(CXDYADFDI(r)(c), 0)
            CMDYADFDI(c).Add(r, CXDYADFDI(r)(c))
          Next
        Next
      Else
        For Each s In cntx.GetSliceDyad("SeriesFDISent", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CXDYADFDI.ContainsKey(r) Then
            CXDYADFDI.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CXDYADFDI(r).Add(c, Commons.AMAX(s.Value, 0))
          If Not CMDYADFDI.ContainsKey(c) Then
            CMDYADFDI.Add(c, New Generic.Dictionary(Of String, Single?))
          End If
          CMDYADFDI(c).Add(r, Commons.AMAX(s.Value, 0))
        Next
      End If


      CXDYADAID = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      CMDYADAID = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))

      ' Initialize dyadic aid
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesAIDSent").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesAIDSent", yrs)

        For Each r In cntx.Regionalization.Keys
          CXDYADAID.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CXDYADAID(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
            If Not CMDYADAID.ContainsKey(c) Then
              CMDYADAID.Add(c, New Generic.Dictionary(Of String, Single?))
            End If
            CMDYADAID(c).Add(r, CXDYADAID(r)(c))
          Next
        Next
      Else
        For Each s In cntx.GetSliceDyad("SeriesAIDSent", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CXDYADAID.ContainsKey(r) Then
            CXDYADAID.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CXDYADAID(r).Add(c, s.Value)
          If Not CMDYADAID.ContainsKey(c) Then
            CMDYADAID.Add(c, New Generic.Dictionary(Of String, Single?))
          End If
          CMDYADAID(c).Add(r, s.Value)
        Next
      End If

      ' AdjustXDyadicAID runs with 3000 once both aid views exist. MigrantFlowInitialization
      ' follows, taking only cntx.
      AdjustXDyadicAID(cntx, 3000)

      MigrantFlowInitialization(cntx)

      ' The foreign-population table has a single view and is loaded before the migrant-based fill
      ' below.
      CDYADPOPFOREIGN = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))

      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesMigTotal").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesMigTotal", yrs)

        For Each r In cntx.Regionalization.Keys
          CDYADPOPFOREIGN.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CDYADPOPFOREIGN(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
          Next
        Next
      Else
        For Each s In cntx.GetSliceDyad("SeriesMigTotal", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CDYADPOPFOREIGN.ContainsKey(r) Then
            CDYADPOPFOREIGN.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CDYADPOPFOREIGN(r).Add(c, s.Value)
        Next
      End If

      ' CXDYADMIGRANT is read right after MigrantFlowInitialization, so it must exist by then. Its
      ' pairs decide which foreign-population cells may be filled, and any row or cell this table
      ' lacks is added as 0 first.
      For Each r In CXDYADMIGRANT.Keys
        If Not CDYADPOPFOREIGN.ContainsKey(r) Then CDYADPOPFOREIGN.Add(r, New Generic.Dictionary(Of String, Single?))
        For Each c In CXDYADMIGRANT(r).Keys
          If Not CDYADPOPFOREIGN(r).ContainsKey(c) Then CDYADPOPFOREIGN(r).Add(c, 0)
          ' A cell that is 0 or Nothing takes 20 times a positive migrant flow; a nonzero stock is
          ' kept. Comparisons on Single? yield Nothing for a Nothing operand, so a Nothing migrant
          ' flow never triggers the fill, while a Nothing stock still counts as empty through Or.
          ' Example: no stock and a flow of 1500 give 30000.
          If (CDYADPOPFOREIGN(r)(c) = 0 Or Not CDYADPOPFOREIGN(r)(c).HasValue) And (CXDYADMIGRANT(r)(c) > 0) Then
            CDYADPOPFOREIGN(r)(c) = CXDYADMIGRANT(r)(c) * 20
          End If
        Next
      Next

      CXDYADLOR = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      CMDYADLOR = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      ' Both views are filled. In non-historic mode the CM cell is copied from the CX cell just
      ' written, which equals s.Value.
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesDiploEmbassyOutDyad").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesDiploEmbassyOutDyad", yrs)

        For Each r In cntx.Regionalization.Keys
          CXDYADLOR.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CXDYADLOR(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
            If Not CMDYADLOR.ContainsKey(c) Then
              CMDYADLOR.Add(c, New Generic.Dictionary(Of String, Single?))
            End If
            CMDYADLOR(c).Add(r, CXDYADLOR(r)(c))
          Next
        Next

      Else
        For Each s In cntx.GetSliceDyad("SeriesDiploEmbassyOutDyad", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CXDYADLOR.ContainsKey(r) Then
            CXDYADLOR.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CXDYADLOR(r).Add(c, s.Value)
          If Not CMDYADLOR.ContainsKey(c) Then
            CMDYADLOR.Add(c, New Generic.Dictionary(Of String, Single?))
          End If
          CMDYADLOR(c).Add(r, CXDYADLOR(r)(c))
        Next
      End If

      ' The IGO, treaty and alliance tables each keep a single view and get no fill step, so in
      ' non-historic mode they hold only the pairs the slice returned.
      CDYADIGO = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesDiploIGOSharedWeighted").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesDiploIGOSharedWeighted", yrs)

        For Each r In cntx.Regionalization.Keys
          CDYADIGO.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CDYADIGO(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
          Next
        Next

      Else
        For Each s In cntx.GetSliceDyad("SeriesDiploIGOSharedWeighted", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CDYADIGO.ContainsKey(r) Then
            CDYADIGO.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CDYADIGO(r).Add(c, s.Value)
        Next
      End If

      CDYADTREATY = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesDiploTreatySharedWeighted").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesDiploTreatySharedWeighted", yrs)

        For Each r In cntx.Regionalization.Keys
          CDYADTREATY.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CDYADTREATY(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
          Next
        Next

      Else

        For Each s In cntx.GetSliceDyad("SeriesDiploTreatySharedWeighted", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CDYADTREATY.ContainsKey(r) Then
            CDYADTREATY.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CDYADTREATY(r).Add(c, s.Value)
        Next

      End If

      CDYADALLIANCE = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesDiploAllianceSharedWeighted_ATOP").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesDiploAllianceSharedWeighted_ATOP", yrs)

        For Each r In cntx.Regionalization.Keys
          CDYADALLIANCE.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CDYADALLIANCE(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
          Next
        Next

      Else
        For Each s In cntx.GetSliceDyad("SeriesDiploAllianceSharedWeighted_ATOP", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CDYADALLIANCE.ContainsKey(r) Then
            CDYADALLIANCE.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CDYADALLIANCE(r).Add(c, s.Value)
        Next
      End If

      ' The FDI and arms adjustments run after the aid, migration, diplomatic and alliance tables
      ' exist; each gets 3000 as its second argument.
      AdjustXDyadicFDI(cntx, 3000)
      AdjustXDyadicArms(cntx, 3000)

      CBANDWIDTH = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesBandwidth").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesBandwidth", yrs)

        For Each r In cntx.Regionalization.Keys
          CBANDWIDTH.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CBANDWIDTH(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
          Next
        Next

      Else
        For Each s In cntx.GetSliceDyad("SeriesBandwidth", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CBANDWIDTH.ContainsKey(r) Then
            CBANDWIDTH.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CBANDWIDTH(r).Add(c, s.Value)
        Next
      End If
      ' Bandwidth is made dense: every ordered pair of regionalization keys, the diagonal
      ' included, ends with a number, because absent rows, absent cells and Nothing all become 0.
      For Each r In cntx.Regionalization.Keys
        If Not CBANDWIDTH.ContainsKey(r) Then
          CBANDWIDTH.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CBANDWIDTH(r).Add(c, 0)
          Next
        Else
          For Each c In cntx.Regionalization.Keys
            If Not CBANDWIDTH(r).ContainsKey(c) Then
              CBANDWIDTH(r).Add(c, 0)
            Else
              CBANDWIDTH(r)(c) = If(CBANDWIDTH(r)(c), 0)
            End If
          Next
        End If
      Next

      CDEPENDENCE = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesDependence").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesDependence", yrs)

        For Each r In cntx.Regionalization.Keys
          CDEPENDENCE.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CDEPENDENCE(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
          Next
        Next
      Else
        For Each s In cntx.GetSliceDyad("SeriesDependence", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CDEPENDENCE.ContainsKey(r) Then
            CDEPENDENCE.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CDEPENDENCE(r).Add(c, s.Value)
        Next
      End If

      ' Dependence gets the same fill as bandwidth, so every ordered pair, the diagonal included,
      ' holds a number, with 0 where data was absent or Nothing.
      For Each r In cntx.Regionalization.Keys
        If Not CDEPENDENCE.ContainsKey(r) Then
          CDEPENDENCE.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CDEPENDENCE(r).Add(c, 0)
          Next
        Else
          For Each c In cntx.Regionalization.Keys
            If Not CDEPENDENCE(r).ContainsKey(c) Then
              CDEPENDENCE(r).Add(c, 0)
            Else
              CDEPENDENCE(r)(c) = If(CDEPENDENCE(r)(c), 0)
            End If
          Next
        End If
      Next

      CINFLUENCE = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs = cntx.GetYearsDyad("SeriesInfluence").OrderBy(Function(y) y).ToArray
        Dim dta = cntx.GetDiceDyad("SeriesInfluence", yrs)

        For Each r In cntx.Regionalization.Keys
          CINFLUENCE.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CINFLUENCE(r).Add(c, Commons.getYearOrEarliestWithinRange(dta, yrs, r + ";" + c, cntx.FirstYear, 20))
          Next
        Next

      Else
        For Each s In cntx.GetSliceDyad("SeriesInfluence", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CINFLUENCE.ContainsKey(r) Then
            CINFLUENCE.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CINFLUENCE(r).Add(c, s.Value)
        Next
      End If
      ' Influence gets the same fill as bandwidth and dependence.
      For Each r In cntx.Regionalization.Keys
        If Not CINFLUENCE.ContainsKey(r) Then
          CINFLUENCE.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CINFLUENCE(r).Add(c, 0)
          Next
        Else
          For Each c In cntx.Regionalization.Keys
            If Not CINFLUENCE(r).ContainsKey(c) Then
              CINFLUENCE(r).Add(c, 0)
            Else
              CINFLUENCE(r)(c) = If(CINFLUENCE(r)(c), 0)
            End If
          Next
        End If
      Next

      ' The conflict-event tables are read from the full series in both modes. For each pair,
      ' CMIDBINYrs keeps a yearly value from 1950 up to the base year, and CMIDBIN keeps one
      ' chosen entry of that array.
      CMIDBIN = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      CMIDBINYrs = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?()))
      Dim midYrs As Short() = cntx.GetYearsDyad("SeriesMIDsEventBinary").OrderBy(Function(y) y).ToArray
      Dim midDta As IDictionary(Of String, Single?()) = cntx.GetDiceDyad("SeriesMIDsEventBinary", midYrs)
      Dim x As Single?
      Dim z As Integer
      Dim indbase As Short
      ' indbase is used as the array position of 1950. Later reads go up to 19 positions before it
      ' and treat each position as one year, so the series must reach back to 1931 with one slot
      ' per consecutive year.
      indbase = Commons.getYearIdx(midYrs, 1950)

      For Each s In midDta
        r = s.Key.Split(";".ToCharArray())(0)
        If Not CMIDBIN.ContainsKey(r) Then CMIDBIN.Add(r, New Generic.Dictionary(Of String, Single?))
        If Not CMIDBINYrs.ContainsKey(r) Then CMIDBINYrs.Add(r, New Generic.Dictionary(Of String, Single?()))
        c = s.Key.Split(";".ToCharArray())(1)
        x = 0
        ' x is a trailing 20-year sum of event values. The 1950 step adds 1931 through 1950, and
        ' each later year adds year nt and subtracts year nt − 20. Nothing values are skipped on
        ' both sides, so a missing year neither adds nor removes anything.
        For nt = 1950 To midYrs(midYrs.Count - 1)
          If nt = 1950 Then
            For z = 1931 To 1950
              If midDta(s.Key)(indbase + z - 1950).HasValue Then x = x + midDta(s.Key)(indbase + z - 1950)
            Next z
          Else
            ' Years after Commons.BaseYear end the loop, so the stored series stops at the base
            ' year even if the data runs longer. The check is not made for 1950 itself.
            If nt > Commons.BaseYear Then Exit For
            If midDta(s.Key)(indbase + nt - 1950).HasValue Then x = x + midDta(s.Key)(indbase + nt - 1950)
            If midDta(s.Key)(indbase + nt - 1950 - 20).HasValue Then x = x - midDta(s.Key)(indbase + nt - 1950 - 20)
          End If
          ' A fresh array is made every year, but only the first one is kept for the pair. It has
          ' indexes 0 to BaseYear − 1950 + 1, with year nt at index nt − 1950 + 1, so 1950 is
          ' index 1 and index 0 stays Nothing.
          Dim arr(cntx.BaseYear - 1950 + 1) As Single?
          If Not CMIDBINYrs(r).ContainsKey(c) Then CMIDBINYrs(r).Add(c, arr)
          ' The window sum is multiplied by 5 and rounded to five decimals. Example: events in 4
          ' of the 20 years give 20, and events in all 20 years give 100.
          CMIDBINYrs(r)(c)(nt - 1950 + 1) = Math.Round(CSng(x * 5), 5)
        Next nt
        ' Outside historic mode the pair takes the entry for the earlier of the last data year and
        ' Commons.BaseYear. In historic mode it takes index 11, which holds year 1960.
        If Not cntx.HistoricMode Then
          CMIDBIN(r).Add(c, CMIDBINYrs(r)(c)(Commons.Amin(CInt(midYrs(midYrs.Count - 1)), CInt(Commons.BaseYear)) - 1950 + 1))
        Else
          CMIDBIN(r).Add(c, CMIDBINYrs(r)(c)(11))
        End If
      Next

      ' Arms stocks load like the other single-view tables, using the separate names yrs2 and
      ' dta2. There is no fill step, so in non-historic mode rows and cells may be absent.
      CDYADMILMSTOCK = New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Single?))
      If cntx.HistoricMode Then
        Dim yrs2 = cntx.GetYearsDyad("SeriesArmsExportsAtoBStock").OrderBy(Function(y) y).ToArray
        Dim dta2 = cntx.GetDiceDyad("SeriesArmsExportsAtoBStock", yrs2)

        For Each r In cntx.Regionalization.Keys
          CDYADMILMSTOCK.Add(r, New Generic.Dictionary(Of String, Single?))
          For Each c In cntx.Regionalization.Keys
            CDYADMILMSTOCK(r).Add(c, Commons.getYearOrEarliestWithinRange(dta2, yrs2, r + ";" + c, cntx.FirstYear, 20))
          Next
        Next
      Else
        For Each s In cntx.GetSliceDyad("SeriesArmsExportsAtoBStock", cntx.BaseYear, CoalescePolicy.MostRecent).Select(Function(kv) New With {kv.Key, kv.Value})
          r = s.Key.Split(";".ToCharArray())(0)
          If Not CDYADMILMSTOCK.ContainsKey(r) Then
            CDYADMILMSTOCK.Add(r, New Generic.Dictionary(Of String, Single?))
          End If
          c = s.Key.Split(";".ToCharArray())(1)
          CDYADMILMSTOCK(r).Add(c, s.Value)
        Next
      End If
    End Sub
  End Class
End Module
