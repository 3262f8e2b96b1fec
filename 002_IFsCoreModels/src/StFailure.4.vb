Imports IFs.Data
Partial Public Module StFailure
    Partial Public Class StFailAggregator
        Inherits Commons.DefaultSumAggregator
        ''' <summary>
        ''' Rebuilds the region-level colony table from country-level colony records. The existing
        ''' rows are cleared, then each region-to-country pair from the rebuild facade is joined to
        ''' that country's colony record. The records are grouped by region, and one row per region
        ''' is added, taking the highest value of every colony column across its countries.
        ''' </summary>
        Private Sub RegionalizeColony(cntx As IRebuildFacade)
            Using ifs1 As New IFsContext,
              ifs2 As New IFs2Context
                ' Clearing first leaves only this run's rows, so rerunning does not duplicate
                ' regions.
                ifs2.Clear(GetType(RegionWasColonyOf))
                Dim par = From r In cntx.Regionalization
                          Join s In ifs1.CountryWasColonyOf On r.Key Equals s.Country
                          Group UKcol = s.ukcol, Fracol = s.fracol, Gercol = s.gercol, PorCol = s.porcol, SpaCol = s.spacol, NetCol = s.netcol, RusCol = s.ruscol
                          ' The join is an inner join, so countries without a colony record are
                          ' dropped, and a region with no matched country gets no row.
                          By RegionId = r.Value
                          Into Data = Group,
                              MaxUKcol = Max(UKcol),
                              MaxFracol = Max(Fracol),
                              MaxGercol = Max(Gercol),
                              MaxPorCol = Max(PorCol),
                              MaxSpaCol = Max(SpaCol),
                              MaxNetCol = Max(NetCol),
                              MaxRusCol = Max(RusCol)
                For Each rec In par
                    ' If a region has countries with ukcol 0 and 1, its ukcol is 1.
                    Dim newColon = New RegionWasColonyOf With {
                                                    .RegionId = rec.RegionId,
                                                    .ukcol = rec.MaxUKcol,
                                                    .fracol = rec.MaxFracol,
                                                    .gercol = rec.MaxGercol,
                                                    .porcol = rec.MaxPorCol,
                                                    .spacol = rec.MaxSpaCol,
                                                    .netcol = rec.MaxNetCol,
                                                    .ruscol = rec.MaxRusCol
                                                }
                    ifs2.RegionWasColonyOf.Add(newColon)
                Next
                ' Runs after every region is added and while ifs2 is still open inside the Using
                ' block.
                ifs2.Flush()
            End Using
        End Sub
    End Class
End Module
