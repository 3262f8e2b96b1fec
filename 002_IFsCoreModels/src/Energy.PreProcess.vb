Imports IFs.Data

Partial Public Module Energy

    Partial Public Class ENAggregator
        Inherits DefaultSumAggregator

        ''' <summary>
        ''' Reads, once per instance, the country tables every case of Regionalize uses, and stores
        ''' the country energy tables the economy, infrastructure, environment and vehicle rebuilds
        ''' fetch (CENM, CENX, ENPOIL ... ENPOthRen, AppConEn). Values are taken at the first year
        ''' in historic mode, else at the base year, from the closest year within HistDist.
        ''' Quantities are in the units of the series (IFs keeps energy in billion barrels of oil
        ''' equivalent); missing production, reserves, resources and trade count as zero.
        ''' </summary>
        <ExportsAsset("CENM")>
        <ExportsAsset("CENX")>
        <ExportsAsset("ENPOIL")>
        <ExportsAsset("ENPGAS")>
        <ExportsAsset("ENPCOAL")>
        <ExportsAsset("ENPHyd")>
        <ExportsAsset("ENPNUC")>
        <ExportsAsset("ENPOthRen")>
        <ExportsAsset("AppConEn")>
        Private Sub PreProcess(cntx As IRebuildFacade)
            If processed Then Return

            CGDP = cntx.Fetch(Of IDictionary(Of String, Single?))("CGDP")

            Dim yr As Short = If(cntx.HistoricMode, cntx.FirstYear, cntx.BaseYear)
            Dim countries = cntx.Regionalization.Keys.ToList

            ' GDPRPA from its own series; without data it starts equal to GDP, as the first
            ' forecast year sets it (Economy.2.vb).
            Dim gdprpa = HistoryAtYear(FirstSeriesHistory(cntx, "GDPRPA"), countries, yr, False)
            cachedGDPRPA = countries.ToDictionary(Function(c) c, Function(c) If(gdprpa(c), TableValue(CGDP, c)))

            ' Production by type: the first series holding data for a country is used.
            Dim hOil = FirstSeriesHistory(cntx, "ENPOIL", "ENPOILBP", "ENPOILIEA")
            Dim hGas = FirstSeriesHistory(cntx, "ENPGAS", "ENPGASBP", "ENPGASIEA")
            Dim hCoal = FirstSeriesHistory(cntx, "ENPCOAL", "ENPCOALBP", "ENPCOALIEA")
            Dim hHyd = FirstSeriesHistory(cntx, "ENPHYD", "ENPHYDBP")
            Dim hNuc = FirstSeriesHistory(cntx, "ENPNUC", "ENPNUCBP")
            Dim hGeo = FirstSeriesHistory(cntx, "ENPGEO", "ENPGEOIEA")
            ' Other renewables are geothermal, solar, wind and tide/wave/ocean together.
            Dim hOthRen = SumHistories(hGeo,
                                       FirstSeriesHistory(cntx, "ENPSOLAR", "ENPPHOTO", "ENPPHOTOIEA"),
                                       FirstSeriesHistory(cntx, "ENPWINDIEA", "ENPWIND"),
                                       FirstSeriesHistory(cntx, "ENPTIDEWAVE", "ENPTIDEWAVEIEA"))

            cachedENPOil = HistoryAtYear(hOil, countries, yr)
            cachedENPGas = HistoryAtYear(hGas, countries, yr)
            cachedENPCoal = HistoryAtYear(hCoal, countries, yr)
            cachedENPHYD = HistoryAtYear(hHyd, countries, yr)
            cachedENPNUC = HistoryAtYear(hNuc, countries, yr)
            cachedENPOTHREN = HistoryAtYear(hOthRen, countries, yr)
            cachedENPTOT = countries.ToDictionary(Function(c) c, Function(c) cachedENPOil(c) + cachedENPGas(c) + cachedENPCoal(c) +
                                                                             cachedENPHYD(c) + cachedENPNUC(c) + cachedENPOTHREN(c))

            ' Growth of production up to the year read; Regionalize bounds the GDP-weighted
            ' regional mean to -0.1 .. 0.5.
            cachedENPRROil = HistoryGrowthAtYear(hOil, countries, yr)
            cachedENPRRGas = HistoryGrowthAtYear(hGas, countries, yr)
            cachedENPRRCoal = HistoryGrowthAtYear(hCoal, countries, yr)
            cachedENPRRHyd = HistoryGrowthAtYear(hHyd, countries, yr)
            cachedENPRRNuc = HistoryGrowthAtYear(hNuc, countries, yr)
            cachedENPRRRen = HistoryGrowthAtYear(hOthRen, countries, yr)

            ' Proved reserves. Hydro "reserves" are the annual hydro potential.
            cachedRESOIL = HistoryAtYear(FirstSeriesHistory(cntx, "RESEROIL", "RESEROILBP", "RESEROILBGR"), countries, yr)
            cachedRESGAS = HistoryAtYear(FirstSeriesHistory(cntx, "RESERGAS", "RESERGASBP", "RESERGASBGR"), countries, yr)
            cachedRESCOAL = HistoryAtYear(FirstSeriesHistory(cntx, "RESERCOALBP"), countries, yr)
            cachedRESHYD = HistoryAtYear(FirstSeriesHistory(cntx, "RESERHYD"), countries, yr)

            ' Ultimate resources include the reserves: the forecast takes undiscovered resource
            ' as resor - cumulative production - reserves (Energy.3.vb), and the BGR and USGS
            ' resource series exclude reserves.
            Dim resOil = HistoryAtYear(FirstSeriesHistory(cntx, "RESOROILBGR", "RESOROIL"), countries, yr)
            Dim resGas = HistoryAtYear(FirstSeriesHistory(cntx, "RESORGASBGR", "RESORGAS"), countries, yr)
            Dim resCoal = HistoryAtYear(FirstSeriesHistory(cntx, "RESORCOAL"), countries, yr)
            cachedRESOROIL = countries.ToDictionary(Function(c) c, Function(c) cachedRESOIL(c) + resOil(c))
            cachedRESORGAS = countries.ToDictionary(Function(c) c, Function(c) cachedRESGAS(c) + resGas(c))
            cachedRESORCOAL = countries.ToDictionary(Function(c) c, Function(c) cachedRESCOAL(c) + resCoal(c))

            ' Unconventional oil: heavy oil, oil sands and shale oil; unconventional gas: shale gas,
            ' tight gas and coal-bed methane; reserves and resources of each.
            cachedRESOROILUN = HistoryAtYear(SumHistories(
                FirstSeriesHistory(cntx, "RESERHEAVYOIL"), FirstSeriesHistory(cntx, "RESORHEAVYOIL"),
                FirstSeriesHistory(cntx, "RESEROILSANDSBGR"), FirstSeriesHistory(cntx, "RESOROILSANDSBGR"),
                FirstSeriesHistory(cntx, "RESERSHALEOIL"), FirstSeriesHistory(cntx, "RESORSHALEOIL")), countries, yr)
            cachedRESORGASUN = HistoryAtYear(SumHistories(
                FirstSeriesHistory(cntx, "RESERSHALEGAS"), FirstSeriesHistory(cntx, "RESORSHALEGAS"),
                FirstSeriesHistory(cntx, "RESORTIGHTGAS"),
                FirstSeriesHistory(cntx, "RESERCBM"), FirstSeriesHistory(cntx, "RESORCBM")), countries, yr)

            ' Other renewables: resor is the annual production potential (Energy.3.vb).
            ResorRenew = HistoryAtYear(FirstSeriesHistory(cntx, "RESORRENEW"), countries, yr)

            ' Production caps (0 means no cap, Energy.2.vb) and the economic share of
            ' unconventional oil come from CountryParameters; without a row there is no cap and
            ' all unconventional oil counts.
            CENPOILMAX = countries.ToDictionary(Function(c) c, Function(c) CType(0, Single?))
            CENPGASMAX = countries.ToDictionary(Function(c) c, Function(c) CType(0, Single?))
            CENPCOALMAX = countries.ToDictionary(Function(c) c, Function(c) CType(0, Single?))
            CENRESUNCE = countries.ToDictionary(Function(c) c, Function(c) CType(1, Single?))
            QEHold = New Dictionary(Of Integer, Single?)
            Using db As New IFsContext
                For Each p In db.CountryParameters
                    If p.Country Is Nothing OrElse Not CENPOILMAX.ContainsKey(p.Country) Then Continue For
                    If p.ENPOILMAX.HasValue Then CENPOILMAX(p.Country) = p.ENPOILMAX
                    If p.ENPGASMAX.HasValue Then CENPGASMAX(p.Country) = p.ENPGASMAX
                    If p.ENPCOALMAX.HasValue Then CENPCOALMAX(p.Country) = p.ENPCOALMAX
                    If p.ENRESUNCE.HasValue Then CENRESUNCE(p.Country) = p.ENRESUNCE
                Next
                ' Initial capital/output ratios by type (1 oil ... 6 other renewables, 7
                ' unconventional oil) from GlobalParameters "qe"; a type without a row stays Nothing.
                For en As Integer = 1 To 7
                    QEHold(en) = Nothing
                Next
                For Each g In db.GlobalParameters.Where(Function(p) p.ParameterName.ToLower = "qe")
                    If g.Dimension >= 1 AndAlso g.Dimension <= 7 AndAlso g.Value.HasValue Then QEHold(g.Dimension) = CSng(g.Value.Value)
                Next
            End Using

            ' Regionalize adds to these while it derives prodtf_*.
            rdm_Oil = New Dictionary(Of Integer, Single?)
            rdm_Gas = New Dictionary(Of Integer, Single?)
            rdm_Coal = New Dictionary(Of Integer, Single?)
            rdm_Hyd = New Dictionary(Of Integer, Single?)

            ' Trade: IEA imports and exports.
            cachedENM = HistoryAtYear(FirstSeriesHistory(cntx, "ENM"), countries, yr)
            cachedENX = HistoryAtYear(FirstSeriesHistory(cntx, "ENX"), countries, yr)

            cntx.Store("CENM", cachedENM)
            cntx.Store("CENX", cachedENX)
            cntx.Store("ENPOIL", cachedENPOil)
            cntx.Store("ENPGAS", cachedENPGas)
            cntx.Store("ENPCOAL", cachedENPCoal)
            cntx.Store("ENPHyd", cachedENPHYD)
            cntx.Store("ENPNUC", cachedENPNUC)
            cntx.Store("ENPOthRen", cachedENPOTHREN)
            ' Apparent consumption: production plus imports minus exports.
            cntx.Store("AppConEn", countries.ToDictionary(Function(c) c, Function(c) cachedENPTOT(c) + cachedENM(c) - cachedENX(c)))

            processed = True
        End Sub

    End Class

End Module
