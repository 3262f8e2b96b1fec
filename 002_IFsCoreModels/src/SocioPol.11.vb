' Builds the starting per-region values for governance, freedom, democracy, ethnic shares,
' internet use, embeddedness, drug-use prevalence, violent deaths and power, and keeps them in
' dictionaries held by the class. Each input series is read in one of two ways. In historic mode
' the value nearest FirstYear is taken for every region key. Otherwise a slice is taken at the
' base year, "2000" or "MostRecent", and it covers only the regions present in that slice. Gaps
' are mostly filled from regressions on GDP per capita or other derived inputs, and results are
' clamped to fixed ranges. The order of the blocks matters: democracy before autocracy,
' amphetamines (which fill druginitsw) before the other drugs, and opiates before prescription
' opioids. The run ends by storing CGovCorrupt in the context and setting processed.
Imports IFs.Data
Imports NLog
Imports Microsoft.EntityFrameworkCore

Partial Public Module SocioPol
    Partial Public Class SocPolAggregator
        Inherits Commons.DefaultSumAggregator

        ''' <summary>
        ''' The asset name is the same as the single key passed to cntx.Store at the end; every
        ''' other dictionary filled here stays only in the class's shared members.
        ''' </summary>
        <ExportsAsset("CGovCorrupt")>
        Private Sub PreProcess(cntx As IRebuildFacade)
            ' The processed flag is set only after the final Store, so the body runs once per
            ' successful pass. A call that throws partway leaves it False, and the next call
            ' rebuilds every dictionary from scratch.
            If processed = True Then
                Return
            End If

            ' The progress file is opened in append mode and its path is built by plain string
            ' concatenation, so PutFdrvRun must already end with a path separator for the file to
            ' land inside that folder.
            Dim writeprogress = New System.IO.StreamWriter(cntx.PutFdrvRun & "progress.txt", True)
            writeprogress.WriteLine("Processing Data on Socio-Political Systems - Please Wait")
            writeprogress.Close()
            ' Every output dictionary is recreated before anything is filled, because all later
            ' steps use Add, which throws on a key already present; fresh instances make a rerun
            ' after a failure start empty.
            CFreedom = New Dictionary(Of String, Single?)
            CEconFree = New Dictionary(Of String, Single?)
            CGovEffect = New Dictionary(Of String, Single?)
            CGovRegQual = New Dictionary(Of String, Single?)
            CGovCorrupt = New Dictionary(Of String, Single?)
            CGovBusCost = New Dictionary(Of String, Single?)
            CGovBusRegInd = New Dictionary(Of String, Single?)
            CEthnic1 = New Dictionary(Of String, Single?)
            CEthnic2 = New Dictionary(Of String, Single?)
            CDemoc = New Dictionary(Of String, Single?)
            CAutoc = New Dictionary(Of String, Single?)
            CDemocPolity = New Dictionary(Of String, Single?)
            CDemocPolyarchy = New Dictionary(Of String, Single?)
            CGEM = New Dictionary(Of String, Single?)
            CGII = New Dictionary(Of String, Single?)
            CDRUGUSEAMPHETAMINE = New Dictionary(Of String, Single?) ' CDrugUseAmphetamine(r, y)
            CDRUGUSECOCAINE = New Dictionary(Of String, Single?)
            CDRUGUSEOPIATES = New Dictionary(Of String, Single?)
            CDRUGUSEPRESCRIPTOPIOID = New Dictionary(Of String, Single?)
            Ythblgtemp = New Dictionary(Of String, Single?)
            Healthexptemp = New Dictionary(Of String, Single?) 'Health Expenditure temporary dictionary
            ConsumptionperCapitatemp = New Dictionary(Of String, Single?)
            AmphetamineIHME = New Dictionary(Of String, Single?)
            CocaineIHME = New Dictionary(Of String, Single?)
            OpioidIHME = New Dictionary(Of String, Single?)
            Amph3 = New Dictionary(Of String, Single?)
            Cocaine3 = New Dictionary(Of String, Single?)
            Opiate3 = New Dictionary(Of String, Single?)
            PresOp3 = New Dictionary(Of String, Single?)
            CSVDTHSSELFHARM = New Dictionary(Of String, Single?) ' CSVDTHSSELFHARM(r, y)
            CSVDTHSCONFLICT = New Dictionary(Of String, Single?) ' CSVDTHSCONFLICT(r, y)
            CSVDTHSPOLICS = New Dictionary(Of String, Single?) ' CSVDTHSPOLICS(r, y)
            CSVDTHSWOMENCHILDREN = New Dictionary(Of String, Single?) ' CSVDTHSWOMENCHILDREN(r, y)
            CSVDTHSOTHERINTERPERSON = New Dictionary(Of String, Single?) ' CSVDTHSOTHERINTERPERSON(r, y)
            CSOCIETALVIOLENCEDEATHS = New Dictionary(Of String, Single?) ' CSOCIETALVIOLENCEDEATHS(r, y)
            CSOCIETALVIOLENCEMEASURE = New Dictionary(Of String, Single?) ' CSOCIETALVIOLENCEMEASURE(r, y)
            CSVDTHSWOMEN = New Dictionary(Of String, Single?) ' CSVDTHSWOMEN(r, y)
            CSVDTHSCHIL = New Dictionary(Of String, Single?) ' CSVDTHSCHIL(r, y)
            CNPow = New Dictionary(Of String, Single?)
            CNMilF = New Dictionary(Of String, Single?)
            CEmbeddedness = New Dictionary(Of String, Single?)
            CEmbeddednessGR = New Dictionary(Of String, Single?)
            druginitsw = New Dictionary(Of String, Single?)
            CCPowF = New Dictionary(Of String, Single?)
            CNumNWP = New Dictionary(Of String, Single?)
            CNumNWPGR = New Dictionary(Of String, Single?)
            CEUMembSw = New Dictionary(Of String, Single?)
            PopOver65 = New Dictionary(Of String, Single?) '' dict containing population over 65

            ''### Socio-Politically Driven Processes

            CGDPPCP = cntx.Fetch(Of IDictionary(Of String, Single?))("CGDPPCP")
            CGINIDOM = cntx.Fetch(Of IDictionary(Of String, Single?))("CGINIDOM")
            CGDP = cntx.Fetch(Of IDictionary(Of String, Single?))("CGDP")
            CPOP = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP")
            CPOPURBAN = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOPURBAN")
            CINCOMELTMID = cntx.Fetch(Of IDictionary(Of String, Single?))("CINCOMELTMID")
            CGCon = cntx.Fetch(Of IDictionary(Of String, Single?))("CGCon")
            GExpDef = cntx.Fetch(Of IDictionary(Of String, Single?))("GExpDef")


            ''###---------------New Section #1----------------------------------------------------------------------------------------
            Dim h As Single?

            ' y1 is the year label for most series: "Earliest" in historic mode, otherwise the
            ' base year as text. qy1 starts with the same value but is reassigned before several
            ' later groups of series.
            Dim y1 As String = If(cntx.HistoricMode, "Earliest", CStr(cntx.BaseYear))
            Dim qy1 = CStr(y1)
            Dim fs1 = ""
            ' The Null coalesce policy accompanies every slice requested by a numeric year, so
            ' years without data come back as Nothing rather than being filled in by GetSlice.
            Dim cp1 As CoalescePolicy = CoalescePolicy.Null

            ' Outside historic mode y2 is "MostRecent". In historic mode it equals y1 but is not
            ' read, because only the non-historic branch below uses it.
            Dim y2 As String = If(Not cntx.HistoricMode, "MostRecent", y1)

            fs1 = "SeriesPopulation65PlusMill"
            ' The historic pattern, repeated for most series: read all years in ascending order,
            ' dice them per region, and let getClosestYrVal pick the value near FirstYear within
            ' HistDist. The loop covers every region key, so each region gets an entry even when
            ' that entry is Nothing.
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each rr In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, rr, cntx.FirstYear, HistDist, 0)
                    PopOver65.Add(rr, h)

                Next
            Else

                ' The non-historic pattern: only regions present in the slice get an entry.
                ' IsShort decides whether the label goes to GetSlice as a Short year together with
                ' cp1, or as a text label such as "MostRecent".
                For Each s In If(IsShort(y2, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y2, Short), cp1), cntx.GetSlice(fs1, y2))
                    PopOver65.Add(s.Key, s.Value)
                Next

            End If


            ' Two gap-filling estimators on GDP per capita: the Earliest fit serves historic mode
            ' and the 2005 fit serves the base-year branch. ToEstimator turns each regression into
            ' a function from region key to estimate.
            Dim estimator = cntx.GetRegression("GDP/Capita (PPP) Versus Freedom -Logged and Inverted (Earliest)").ToEstimator(CGDPPCP)
            Dim es2 = cntx.GetRegression("GDP/Capita (PPP) Versus Freedom -Logged and Inverted (2005)").ToEstimator(CGDPPCP)

            fs1 = "SeriesFreedom"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    ' Values below 0.01 count as missing along with Nothing, so a stored zero is
                    ' also replaced by the regression estimate.
                    If h Is Nothing OrElse h < 0.01 Then
                        h = estimator(r)

                    End If
                    ' The score is inverted and then bounded to 2..14. Example: a raw 3 gives 16 −
                    ' 3 = 13; a raw 1 gives 15, cut to 14; an estimate of 15 gives 1, raised to 2.
                    h = 16 - h
                    h = AMAX(2, Amin(h, 14))
                    CFreedom.Add(r, h)

                Next
            Else

                ' The base-year branch applies the same missing-value rule, inversion and clamp,
                ' but fills gaps from es2, the 2005 fit.
                For Each s In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    h = s.Value
                    If h Is Nothing OrElse h < 0.01 Then
                        h = es2(s.Key)

                    End If
                    h = 16 - h
                    h = AMAX(2, Amin(h, 14))
                    CFreedom.Add(s.Key, h)
                Next

            End If


            ' estimator and es2 are reassigned here, so the freedom estimators above are no longer
            ' reachable from this point on.
            estimator = cntx.GetRegression("GDP/Capita (PPP) Versus Economic Freedom (1970)").ToEstimator(CGDPPCP)
            Dim o As Dictionary(Of String, Single?) = New Dictionary(Of String, Single?)
            For Each a In CGDPPCP
                ' es2 evaluates the same 1970 regression as estimator, but on GDP per capita multiplied
                ' by this factor. The historic branch uses only the ratio es2/estimator.
                o.Add(a.Key, CType(a.Value * 1.3439163793441222, Single?))
            Next
            es2 = cntx.GetRegression("GDP/Capita (PPP) Versus Economic Freedom (1970)").ToEstimator(o)
            ' getFunctionNameYrOrMstRct turns the base-year regression name into the name actually
            ' requested from the context. This log fit fills gaps only in the base-year branch.
            Dim econFreeEstimator = cntx.GetRegression(getFunctionNameYrOrMstRct("GDP/Capita (PPP) Versus Economic Freedom (" & cntx.BaseYear & ") Log", cntx.BaseYear, cntx)).ToEstimator(CGDPPCP)

            fs1 = "SeriesFreedomEcon"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    Dim h1 As Single?
                    If h Is Nothing OrElse h < 0.01 Then
                        h = estimator(r)

                    Else
                        ' When data are present, the value is divided by the ratio es2/estimator,
                        ' with each side floored at 0.01. Example: data 6, estimator 5 and es2 6
                        ' give a ratio of 1.2, so 6 / 1.2 = 5 before the 2..14 clamp.
                        h1 = estimator(r)

                        Dim h2 = es2(r)

                        h = CType(h / AMAX(0.01, h2 / AMAX(0.01, CType(h1, Double?))), Single?)

                    End If
                    CEconFree.Add(r, AMAX(2, Amin(h, 14)))
                Next
            Else

                For Each s In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    h = s.Value
                    ' The base-year branch uses the log fit directly for missing or near-zero
                    ' values, with no rescaling, and then applies the same 2..14 clamp.
                    If h Is Nothing OrElse h < 0.01 Then
                        h = econFreeEstimator(s.Key)
                    End If
                    CEconFree.Add(s.Key, AMAX(2, Amin(h, 14)))
                Next
            End If


            ' The 2002 linear fit fills gaps for this governance score in both modes.
            estimator = cntx.GetRegression("GDP/Capita (PPP 2000) Versus Governance Effectiveness (2002) Linear").ToEstimator(CGDPPCP)


            fs1 = "SeriesGovernanceEffect"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    ' The two-argument If replaces only Nothing, so a real zero or negative score
                    ' is kept. The value is shifted by 2.5 and bounded to 0..5. Example: −1.2
                    ' becomes 1.3; 3 becomes 5.5 and is cut to 5.
                    CGovEffect.Add(r, ApplyLimits((If(h, estimator(r))) + 2.5, 0, 5))
                Next
            Else

                For Each s In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    CGovEffect.Add(s.Key, ApplyLimits((If(s.Value, estimator(s.Key))) + 2.5, 0, 5))
                Next

            End If


            ' Regulatory quality fills gaps from the 2002 fit in historic mode and from the 2006
            ' fit (regQualEstimator) in the base-year branch. The shift and bounds are the same as
            ' for the score above.
            estimator = cntx.GetRegression("GDP/Capita (PPP 2000) Versus Governance Reg Quality (2002) Linear").ToEstimator(CGDPPCP)
            Dim regQualEstimator = cntx.GetRegression("GDP/Capita (PPP 2000) Versus Governance Reg Quality (2006) Linear").ToEstimator(CGDPPCP)

            fs1 = "SeriesGovernanceRegQual"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    CGovRegQual.Add(r, ApplyLimits((If(h, estimator(r))) + 2.5, 0, 5))
                Next
            Else

                For Each s In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    CGovRegQual.Add(s.Key, ApplyLimits((If(s.Value, regQualEstimator(s.Key))) + 2.5, 0, 5))
                Next

            End If


            ' The corruption regression name embeds the base year and is resolved through
            ' getFunctionNameYrOrMstRct before the lookup.
            Dim u1 As String = "GDP/Capita (PPP 2000) Versus TI Corruption Perception (" & cntx.BaseYear & ") Linear"


            Dim u1l = getFunctionNameYrOrMstRct(u1, cntx.BaseYear, cntx)

            estimator = cntx.GetRegression(u1l).ToEstimator(CGDPPCP)

            fs1 = "SeriesCorruptionCPINew"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    ' Dividing Nothing by 10 still gives Nothing, so the fallback on the next line
                    ' still fires. Series data are divided by 10 but the estimate is used as is.
                    ' Example: 45 becomes 4.5; 5 becomes 0.5 and is raised to the floor of 1.
                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0) / 10

                    CGovCorrupt.Add(r, ApplyLimits(If(h, estimator(r)), 1, 10))

                Next
            Else

                For Each s In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    ' Same rule as the historic branch: the series is scaled by 1/10, the estimate
                    ' is not, and the result is bounded to 1..10.
                    CGovCorrupt.Add(s.Key, ApplyLimits(If(CType(s.Value, Single?) / 10, estimator(s.Key)), 1, 10))
                Next

            End If

            ' The cost-of-starting-business series fills only Nothing values from this base-year
            ' log fit on GDP per capita, and every result is bounded to 1..300.
            estimator = cntx.GetRegression(getFunctionNameYrOrMstRct("GDP/Capita (PPP 2011) Versus Cost of Starting Business (" & cntx.BaseYear & ") Log", cntx.BaseYear, cntx)).ToEstimator(CGDPPCP)

            fs1 = "SeriesGovWBDoingBusinessCostofStarting"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)

                    CGovBusCost.Add(r, ApplyLimits(If(h, estimator(r)), 1, 300))

                Next
            Else

                For Each s In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    CGovBusCost.Add(s.Key, ApplyLimits(If(s.Value, estimator(s.Key)), 1, 300))
                Next

            End If

            ' The business regulation index follows the same pattern with its own log fit, bounded
            ' to 0.01..10.
            estimator = cntx.GetRegression(getFunctionNameYrOrMstRct("GDP/Capita (PPP 2011) Versus Business Regulation Index (" & cntx.BaseYear & ") Log", cntx.BaseYear, cntx)).ToEstimator(CGDPPCP)

            fs1 = "SeriesGovBusinessRegulationIndex"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    CGovBusRegInd.Add(r, ApplyLimits(If(h, estimator(r)), 0.01, 10))
                Next
            Else

                For Each s In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    CGovBusRegInd.Add(s.Key, ApplyLimits(If(s.Value, estimator(s.Key)), 0.01, 10))
                Next

            End If

            ''###---------------New Section #2----------------------------------------------------------------------------------------
            qy1 = If(cntx.HistoricMode, "1960", CStr(cntx.BaseYear))

            ' The 1980 fits fill democracy and autocracy gaps in historic mode and the 1999 fits
            ' fill them in the base-year branch. qy1 was just set to the base year for that
            ' branch; the historic value "1960" is not read below.
            Dim democHistEstimator = cntx.GetRegression("GDP/Capita (PPP) Versus Democracy, Polity measure (1980)").ToEstimator(CGDPPCP)
            Dim democEstimator = cntx.GetRegression("GDP/Capita (PPP) Versus Democracy, Polity measure (1999)").ToEstimator(CGDPPCP)

            fs1 = "SeriesPolityDemoc"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    ' Negative values count as missing here along with Nothing, so they are
                    ' replaced by the estimate. Both democracy and autocracy are then bounded to
                    ' 0..10.
                    If h Is Nothing OrElse h < 0 Then
                        h = democHistEstimator(r)
                    End If
                    CDemoc.Add(r, AMAX(0, Amin(h, 10)))
                Next
            Else

                For Each s In If(IsShort(qy1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(qy1, Short), cp1), cntx.GetSlice(fs1, qy1))
                    h = s.Value
                    If h Is Nothing OrElse h < 0 Then
                        h = democEstimator(s.Key)
                    End If
                    CDemoc.Add(s.Key, AMAX(0, Amin(h, 10)))
                Next
            End If

            fs1 = "SeriesPolityAutoc"
            If cntx.HistoricMode Then
                Dim autocHistEstimator = cntx.GetRegression("GDP/Capita (PPP) Versus Autocracy, Polity measure (1980)").ToEstimator(CGDPPCP)
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    If h Is Nothing OrElse h < 0 Then
                        h = autocHistEstimator(r)
                    End If
                    CAutoc.Add(r, AMAX(0, Amin(h, 10)))

                    ' CDemocPolity is democracy minus autocracy plus 10, floored at 1. Example: 8
                    ' and 2 give 16; 0 and 10 give 0, raised to 1. CDemoc must already hold the
                    ' region, so the democracy block has to run before this one.
                    CDemocPolity.Add(r, AMAX(1, (CDemoc(r) - CAutoc(r)) + 10))
                Next

            Else
                Dim autocEstimator = cntx.GetRegression("GDP/Capita (PPP) Versus Autocracy, Polity measure (1999)").ToEstimator(CGDPPCP)
                For Each s In If(IsShort(qy1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(qy1, Short), cp1), cntx.GetSlice(fs1, qy1))
                    h = s.Value
                    If h Is Nothing OrElse h < 0 Then
                        h = autocEstimator(s.Key)
                    End If

                    CAutoc.Add(s.Key, AMAX(0, Amin(h, 10)))
                    ' In the base-year branch, CDemoc(s.Key) throws if the autocracy slice
                    ' contains a region the democracy slice lacked.
                    CDemocPolity.Add(s.Key, AMAX(1, CDemoc(s.Key) - CAutoc(s.Key) + 10))
                Next
            End If

            ' Polyarchy is read at FirstYear in both modes with no estimate. A missing value is
            ' stored as −9999 rather than Nothing.
            For Each s In cntx.GetSlice("SeriesPolyarchy", cntx.FirstYear, CoalescePolicy.Null)
                CDemocPolyarchy.Add(s.Key, s.Value.GetValueOrDefault(-9999))
            Next

            ' gemEstimator is fed GDP per capita as is, while giiEstimator below is fed GDP per
            ' capita multiplied by 1000.
            Dim gemEstimator = cntx.GetRegression("GDP/Capita Versus Global Empowerment Measure").ToEstimator(CGDPPCP)

            fs1 = "SeriesGEM"
            Dim x As New Dictionary(Of String, Single?)
            For Each r In cntx.Regionalization.Keys
                ' This loop reads CGDPPCP for every region key in both modes, so a region missing
                ' from the fetched GDP series throws here.
                x.Add(r, CGDPPCP(r) * 1000)
            Next

            Dim giiEstimator = cntx.GetRegression("GDP/Capita (PPP) Versus Gender Inequality Index").ToEstimator(x)



            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    If h Is Nothing OrElse h < 0.01 Then
                        h = gemEstimator(r)
                    End If
                    ' GEM values below 0.01 or missing are replaced by the estimate and bounded to
                    ' 0..1.5. The GII loop that follows uses the same rule with bounds 0..1.
                    CGEM.Add(r, AMAX(0, Amin(h, 1.5)))
                Next

                Dim giiYears = cntx.GetYears("SeriesGenIneqInd").OrderBy(Function(y) y).ToArray()
                Dim unnorm2 = cntx.GetDice("SeriesGenIneqInd", giiYears)

                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm2, giiYears, r, cntx.FirstYear, HistDist, 0)
                    If h Is Nothing OrElse h < 0.01 Then
                        h = giiEstimator(r)
                    End If
                    CGII.Add(r, AMAX(0, Amin(h, 1)))


                Next


            Else


                For Each s In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    h = s.Value
                    If h Is Nothing OrElse h < 0.01 Then
                        h = gemEstimator(s.Key)
                    End If
                    CGEM.Add(s.Key, AMAX(0, Amin(h, 1.5)))
                Next

                ' The base-year branch reads the gender inequality series at BaseYear directly,
                ' not through the y1 label.
                For Each s In cntx.GetSlice("SeriesGenIneqInd", cntx.BaseYear)
                    h = s.Value
                    If h Is Nothing OrElse h < 0.01 Then
                        h = giiEstimator(s.Key)
                    End If
                    CGII.Add(s.Key, AMAX(0, Amin(h, 1)))
                Next
            End If

            ' Ethnic shares are read at the base year in both modes. A missing or near-zero first
            ' share is taken as 100, and anything above 100 is cut to 100.
            For Each s In cntx.GetSlice("SeriesEthnic1", cntx.BaseYear)

                Dim x3 As Single = s.Value.GetValueOrDefault()
                If x3 < 0.01 Then
                    x3 = 100
                End If
                If x3 > 100 Then
                    x3 = 100
                End If
                CEthnic1.Add(s.Key, x3)
            Next

            For Each s In cntx.GetSlice("SeriesEthnic2", cntx.BaseYear)

                Dim xx As Single

                xx = s.Value.GetValueOrDefault()
                If xx < 0.01 Then
                    ' A missing second share becomes the remainder, and the two shares together
                    ' are capped at 100. Example: first 60 and second 50 give 40; first 100 with
                    ' the second missing gives 0. CEthnic1 must hold every key of this slice.
                    xx = 100 - CEthnic1(s.Key)
                End If
                If CEthnic1(s.Key) + xx > 100 Then
                    xx = 100 - CEthnic1(s.Key)
                End If
                CEthnic2.Add(s.Key, xx)

            Next

            ' ln1 is reused near the end to hold the CPOWLDCF parameter.
            Dim ln1 As Single? = 0
            Dim internetYears As Short() = Nothing
            Dim unnorm3 As IDictionary(Of String, Single?()) = Nothing
            ' The internet series is diced over all of its years only outside historic mode,
            ' because only that branch computes a growth rate.
            If Not cntx.HistoricMode Then

                internetYears = cntx.GetYears("SeriesICTInternetPop").OrderBy(Function(y) y).ToArray()
                unnorm3 = cntx.GetDice("SeriesICTInternetPop", internetYears)
            End If


            Dim cappedGdppcp As New Dictionary(Of String, Single?)
            For Each r In cntx.Regionalization.Keys
                ' GDP per capita is capped at 40 before it feeds the internet regression, so every
                ' region above 40 gets the same estimate as one at 40.
                cappedGdppcp.Add(r, Amin(CGDPPCP(r), 40))
            Next

            Dim internetEstimator = cntx.GetRegression(getFunctionNameYrOrMstRct("GDP/Capita (PPP) Versus Internet Percent Use (" & cntx.BaseYear & ")", cntx.BaseYear, cntx)).ToEstimator(cappedGdppcp)

            ' The internet series is always sliced at BaseYear. In historic mode the slice only
            ' supplies the region keys.
            For Each s In cntx.GetSlice("SeriesICTInternetPop", cntx.BaseYear)
                If cntx.HistoricMode Then
                    ' In historic mode the internet stock and growth are zero, and unnorm3 and
                    ' internetYears stay Nothing because they are never used here.
                    CNumNWP.Add(s.Key, 0)
                    CNumNWPGR.Add(s.Key, 0)
                Else
                    ' Only Nothing triggers the estimate; a reported zero share is kept.
                    ln1 = s.Value
                    If ln1 Is Nothing Then
                        ln1 = internetEstimator(s.Key)
                    End If

                    ' The usage share is a percentage of population. Example: CPOP 50 and a share
                    ' of 30 give 15.
                    CNumNWP.Add(s.Key, CPOP(s.Key) * ln1 / 100)
                    ' The growth rate is derived from the diced internet years up to BaseYear. Its
                    ' numeric arguments are passed as they stand, and False is the final flag.
                    CNumNWPGR.Add(s.Key, getAnnualGrowthRate(unnorm3, internetYears, s.Key, cntx.BaseYear, 0.5, 0.05, 4, 5, 10, 10, False))

                    If Not CNumNWPGR(s.Key) Is Nothing Then
                        ' A rate that exists is multiplied by 100; a missing one defaults to 10.
                        ' The result is then bounded to 5..50. Example: 0.12 becomes 12; 0.8
                        ' becomes 80 and is cut to 50.
                        CNumNWPGR(s.Key) = CNumNWPGR(s.Key) * 100
                    Else
                        CNumNWPGR(s.Key) = 10
                    End If
                    CNumNWPGR(s.Key) = AMAX(5, Amin(50, CNumNWPGR(s.Key)))
                End If
            Next

            ' For embeddedness, qy1 is "2000" outside historic mode. In historic mode it is the
            ' base-year text, which the historic branch does not read.
            qy1 = If(cntx.HistoricMode, CStr(cntx.BaseYear), "2000")

            Dim embedYears As Short() = Nothing
            Dim unnorm4 As IDictionary(Of String, Single?()) = Nothing
            ' for political embeddedness , that is the score based on treaty collaboration
            If Not cntx.HistoricMode Then

                embedYears = cntx.GetYears("SeriesPoliticalEmbeddCOWJDM").OrderBy(Function(y) y).ToArray()
                unnorm4 = cntx.GetDice("SeriesPoliticalEmbeddCOWJDM", embedYears)
            End If

            fs1 = "SeriesPoliticalEmbeddCOWJDM"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    ' In historic mode a missing value becomes 0 and the growth rate is 0, so
                    ' nothing is compounded.
                    CEmbeddedness.Add(r, h.GetValueOrDefault())
                    CEmbeddednessGR.Add(r, CType(0, Single?))
                Next
            Else

                For Each s In If(IsShort(qy1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(qy1, Short), cp1), cntx.GetSlice(fs1, qy1))
                    CEmbeddedness.Add(s.Key, s.Value.GetValueOrDefault())
                    CEmbeddednessGR.Add(s.Key, getAnnualGrowthRate(unnorm4, embedYears, s.Key, cntx.BaseYear, 0.5, 0.05, 4, 5, 10, 10, False))
                    If CEmbeddednessGR(s.Key) Is Nothing Then
                        ' When no growth rate can be computed, −9999 is stored as the rate and the
                        ' year-2000 value is kept uncompounded.
                        CEmbeddednessGR(s.Key) = CType(-9999, Single?)
                    Else
                        ' Outside historic mode, qy1 is 2000, and the value is compounded
                        ' by the growth rate over BaseYear − 2000 years. Example: base year 2019,
                        ' value 10 and rate 0.01 give 10·1.01^19 ≈ 12.08.
                        CEmbeddedness(s.Key) = CType(CEmbeddedness(s.Key) * (1 + CEmbeddednessGR(s.Key)) ^ (CType(cntx.BaseYear - 2000, Double)), Single?)

                    End If
                Next

            End If

            ' From here qy1 is "MostRecent" outside historic mode. In historic mode it is
            ' "Earliest", which the historic branches do not read.
            qy1 = If(Not cntx.HistoricMode, "MostRecent", y1)
            fs1 = "SeriesHealthExpendofGDPForDM"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    ' Health expenditure, youth bulge and the IHME series keep Nothing for missing
                    ' values in both modes. They are later used as estimator inputs and as
                    ' method-1 drug fallbacks.
                    Healthexptemp.Add(r, h)
                Next
            Else


                For Each s In If(IsShort(qy1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(qy1, Short), cp1), cntx.GetSlice(fs1, qy1))
                    Healthexptemp.Add(s.Key, s.Value)
                Next

            End If

            fs1 = "SeriesPopYouthBulgeBy15"

            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    Ythblgtemp.Add(r, h)
                Next
            Else


                For Each s In If(IsShort(qy1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(qy1, Short), cp1), cntx.GetSlice(fs1, qy1))
                    Ythblgtemp.Add(s.Key, s.Value)
                Next

            End If

            fs1 = "SeriesConsumptionperCapitaDM"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    ' Missing consumption per capita is stored as 1E-06 rather than Nothing, so
                    ' cocaineEstimator and presOpInitEstimator always receive a value for each key
                    ' here.
                    ConsumptionperCapitatemp.Add(r, CSng(If(h, 1E-06)))
                Next
            Else


                For Each s In If(IsShort(qy1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(qy1, Short), cp1), cntx.GetSlice(fs1, qy1))
                    ConsumptionperCapitatemp.Add(s.Key, CSng(If(s.Value, 1E-06)))
                Next

            End If


            fs1 = "SeriesDrugPrevalenceAmphetaminesIHME"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    AmphetamineIHME.Add(r, h)
                Next
            Else


                For Each s In If(IsShort(qy1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(qy1, Short), cp1), cntx.GetSlice(fs1, qy1))
                    AmphetamineIHME.Add(s.Key, s.Value)
                Next

            End If

            fs1 = "SeriesDrugPrevalenceCocaineIHME"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    CocaineIHME.Add(r, h)
                Next
            Else


                For Each s In If(IsShort(qy1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(qy1, Short), cp1), cntx.GetSlice(fs1, qy1))
                    CocaineIHME.Add(s.Key, s.Value)
                Next

            End If

            fs1 = "SeriesDrOpiodPrevIHME"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    OpioidIHME.Add(r, h)
                Next
            Else


                For Each s In If(IsShort(qy1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(qy1, Short), cp1), cntx.GetSlice(fs1, qy1))
                    OpioidIHME.Add(s.Key, s.Value)
                Next

            End If

            fs1 = "SeriesDrugPrevAmphetamineRegAvg"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    ' The regional-average series keep Nothing in historic mode but become 0 in
                    ' the base-year branch through GetValueOrDefault. Method 3 below copies them
                    ' with no clamp.
                    Amph3.Add(r, h)
                Next
            Else


                For Each s In If(IsShort(qy1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(qy1, Short), cp1), cntx.GetSlice(fs1, qy1))
                    Amph3.Add(s.Key, s.Value.GetValueOrDefault())
                Next

            End If

            fs1 = "SeriesDrugPrevCocaineRegAvg"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    Cocaine3.Add(r, h)
                Next
            Else


                For Each s In If(IsShort(qy1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(qy1, Short), cp1), cntx.GetSlice(fs1, qy1))
                    Cocaine3.Add(s.Key, s.Value.GetValueOrDefault())
                Next

            End If

            fs1 = "SeriesDrugPrevOpiateRegAvg"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    Opiate3.Add(r, h)
                Next
            Else


                For Each s In If(IsShort(qy1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(qy1, Short), cp1), cntx.GetSlice(fs1, qy1))
                    Opiate3.Add(s.Key, s.Value.GetValueOrDefault())
                Next

            End If

            fs1 = "SeriesDrugPrevPresOpRegAvg"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    PresOp3.Add(r, h)
                Next
            Else


                For Each s In If(IsShort(qy1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(qy1, Short), cp1), cntx.GetSlice(fs1, qy1))
                    PresOp3.Add(s.Key, s.Value.GetValueOrDefault())
                Next

            End If

            ' Youth bulge is divided by 100, and Nothing stays Nothing. Example: 35 becomes 0.35.
            Dim youthBulga As New Dictionary(Of String, Single?)
            For Each a In Ythblgtemp
                youthBulga.Add(a.Key, a.Value / 100)
            Next

            ''### Drug Use Prevalence for Amphetamine
            Dim amphetamineEstimator = cntx.GetRegression("Amphetmanine Drug prevalence versus youth bulge and GEM").Normalize("Youthbulge", "GEM").ToEstimator(youthBulga, CGEM)


            ' The amphetamine regression was normalized on the names Youthbulge and GEM, and it
            ' receives youthBulga and CGEM in that order.
            fs1 = "SeriesDrugPrevalenceRateAmphetamines"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    CDRUGUSEAMPHETAMINE.Add(r, h)
                    Dim dr1 As IFs.Data.GlobalParameters
                    Using ctx = New IFs.Data.IFsContext
                        ' The druginitsw parameter is queried once per region. Single throws
                        ' unless exactly one row has that name, so every region gets the same
                        ' switch value. This block alone fills druginitsw, so it must run before
                        ' the cocaine, opiate and prescription blocks, which read it.
                        dr1 = ctx.GlobalParameters.Single(Function(g) g.ParameterName = "druginitsw")
                        druginitsw.Add(r, CSng(dr1.Value))
                    End Using

                    ' A regional value is estimated only when the data series has none. Switch 1
                    ' uses the IHME linear regression, 2 the logistic of amphetamineEstimator, and 3 the regional
                    ' average. Any other switch value leaves the entry Nothing.
                    If CDRUGUSEAMPHETAMINE(r) Is Nothing AndAlso druginitsw(r) = 1 Then
                        ' For method 1, the linear regression from the IHME prevalence is built
                        ' inside the loop, and only for regions with no value. Its result is
                        ' bounded to 0.0001..2.3.
                        Dim k = cntx.GetRegression("DrugPrevalenceAmphetaminesIHME(MOSTRECENT) Versus DrPrevRateAmphetamines Linear").ToEstimator(AmphetamineIHME)
                        CDRUGUSEAMPHETAMINE(r) = ApplyLimits(k(r), 0.0001, 2.3)
                    Else
                        If CDRUGUSEAMPHETAMINE(r) Is Nothing AndAlso druginitsw(r) = 2 Then

                            ' This is the logistic transform 100·e^x/(1+e^x), read as a
                            ' percentage. Example: amphetamineEstimator = -4 gives 100·0.0183/1.0183 ≈ 1.8. amphetamineEstimator = 0
                            ' gives 50, which the 2.3 cap cuts down.
                            Dim amprate = Math.E ^ amphetamineEstimator(r)
                            Dim amprate1 = 1 + Math.E ^ amphetamineEstimator(r)
                            Dim rt As Single = 100 * (amprate / amprate1)
                            CDRUGUSEAMPHETAMINE(r) = AMAX(0.0001, Amin(rt, 2.3))

                        Else
                            If CDRUGUSEAMPHETAMINE(r) Is Nothing AndAlso druginitsw(r) = 3 Then
                                ' Method 3 copies the regional average with no clamp, so it may be
                                ' Nothing in historic mode.
                                CDRUGUSEAMPHETAMINE(r) = Amph3(r)
                            End If
                        End If
                    End If

                Next
            Else

                ' In the base-year branch, druginitsw gets keys only for regions in the
                ' amphetamine slice. Later blocks that look up druginitsw for any other region
                ' throw.
                For Each r In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    CDRUGUSEAMPHETAMINE.Add(r.Key, r.Value)
                    Dim dr1 As IFs.Data.GlobalParameters
                    Using ctx = New IFs.Data.IFsContext
                        dr1 = ctx.GlobalParameters.Single(Function(g) g.ParameterName = "druginitsw")
                        druginitsw.Add(r.Key, CSng(dr1.Value))
                    End Using

                    If CDRUGUSEAMPHETAMINE(r.Key) Is Nothing AndAlso druginitsw(r.Key) = 1 Then
                        Dim k = cntx.GetRegression("DrugPrevalenceAmphetaminesIHME(MOSTRECENT) Versus DrPrevRateAmphetamines Linear").ToEstimator(AmphetamineIHME)
                        CDRUGUSEAMPHETAMINE(r.Key) = ApplyLimits(k(r.Key), 0.0001, 2.3)
                    Else
                        If CDRUGUSEAMPHETAMINE(r.Key) Is Nothing AndAlso druginitsw(r.Key) = 2 Then

                            ' This is the same logistic transform and 0.0001..2.3 clamp as in the
                            ' historic branch.
                            Dim amprate = Math.E ^ amphetamineEstimator(r.Key)
                            Dim amprate1 = 1 + Math.E ^ amphetamineEstimator(r.Key)
                            Dim rt As Single = 100 * (amprate / amprate1)
                            CDRUGUSEAMPHETAMINE(r.Key) = AMAX(0.0001, Amin(rt, 2.3))
                        Else
                            If CDRUGUSEAMPHETAMINE(r.Key) Is Nothing AndAlso druginitsw(r.Key) = 3 Then
                                CDRUGUSEAMPHETAMINE(r.Key) = Amph3(r.Key)
                            End If
                        End If
                    End If
                Next
            End If

            '### Drug Use Prevalence for cocaine
            Dim cocaineEstimator = cntx.GetRegression("Cocaine Drug prevalence versus consumption per person, GEM and GINI").Normalize("C/POP", "GEM", "GINIDOM").ToEstimator(ConsumptionperCapitatemp, CGEM, CGINIDOM)



            ' The cocaine fallback was normalized on C/POP, GEM and GINIDOM, and it receives
            ' consumption per capita, CGEM and CGINIDOM in that order. The lower clamp here is 0,
            ' not 0.0001.
            fs1 = "SeriesDrugPrevalenceRateCocaine"

            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    CDRUGUSECOCAINE.Add(r, h)

                    ' druginitsw(r) throws if the amphetamine block gave this region no switch
                    ' value.
                    If CDRUGUSECOCAINE(r) Is Nothing AndAlso druginitsw(r) = 1 Then
                        Dim k = cntx.GetRegression("DrugPrevalenceCocaineIHME(MOSTRECENT) Versus DrugPrevRateCocaine(MOSTRECENT) Linear").ToEstimator(CocaineIHME)

                        ' For method 1, the IHME cocaine prevalence feeds a linear regression
                        ' built on demand, and the result is bounded to 0..2.3.
                        CDRUGUSECOCAINE(r) = ApplyLimits(k(r), 0, 2.3)

                    Else
                        If CDRUGUSECOCAINE(r) Is Nothing AndAlso druginitsw(r) = 2 Then

                            Dim cocrate = Math.E ^ cocaineEstimator(r)
                            Dim cocrate1 = 1 + Math.E ^ cocaineEstimator(r)
                            ' This uses the same logistic as the amphetamine branch. Example: an
                            ' estimate of −5 gives 100·0.0067/1.0067 ≈ 0.67, which is inside the
                            ' 0..2.3 range.
                            Dim rt As Single = 100 * (cocrate / cocrate1)
                            CDRUGUSECOCAINE(r) = AMAX(0, Amin(rt, 2.3))
                        Else
                            If CDRUGUSECOCAINE(r) Is Nothing AndAlso druginitsw(r) = 3 Then
                                ' Method 3 copies the regional average directly.
                                CDRUGUSECOCAINE(r) = Cocaine3(r)
                            End If

                        End If
                    End If

                Next
            Else

                For Each r In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    CDRUGUSECOCAINE.Add(r.Key, r.Value)

                    If CDRUGUSECOCAINE(r.Key) Is Nothing AndAlso druginitsw(r.Key) = 1 Then
                        Dim k = cntx.GetRegression("DrugPrevalenceCocaineIHME(MOSTRECENT) Versus DrugPrevRateCocaine(MOSTRECENT) Linear").ToEstimator(CocaineIHME)

                        CDRUGUSECOCAINE(r.Key) = ApplyLimits(k(r.Key), 0, 2.3)

                    Else
                        If CDRUGUSECOCAINE(r.Key) Is Nothing AndAlso druginitsw(r.Key) = 2 Then

                            Dim cocrate = Math.E ^ cocaineEstimator(r.Key)
                            Dim cocrate1 = 1 + Math.E ^ cocaineEstimator(r.Key)
                            Dim rt As Single = 100 * (cocrate / cocrate1)
                            CDRUGUSECOCAINE(r.Key) = AMAX(0, Amin(rt, 2.3))
                        Else
                            If CDRUGUSECOCAINE(r.Key) Is Nothing AndAlso druginitsw(r.Key) = 3 Then
                                CDRUGUSECOCAINE(r.Key) = Cocaine3(r.Key)
                            End If
                        End If
                    End If
                Next
            End If
            ' These are the three opiate-regression inputs, derived for each key of CPOP.
            ' PopOver65, CPOPURBAN and CINCOMELTMID must hold the same keys or the lookup throws.
            ' Example: CPOP 50 and urban 30 give 60; 5 over 65 gives 10.
            Dim urbanShare As New Dictionary(Of String, Single?) ' urban population
            Dim over65Share As New Dictionary(Of String, Single?)
            Dim povertyInput As New Dictionary(Of String, Single?)
            For Each r In CPOP
                urbanShare.Add(r.Key, 100 * CPOPURBAN(r.Key) / CPOP(r.Key))
                over65Share.Add(r.Key, PopOver65(r.Key) / CPOP(r.Key) * 100)
                ' The poverty input multiplies PopOver65/100 by CINCOMELTMID per head. Example: 5
                ' over 65, CINCOMELTMID 10 and CPOP 50 give 0.05·0.2 = 0.01.
                povertyInput.Add(r.Key, PopOver65(r.Key) / 100 * (CINCOMELTMID(r.Key) / CPOP(r.Key)))
            Next
            ' The normalized names Urbanpopulation, POP over the age of 65 and Poverty are matched
            ' to urbanShare, over65Share and povertyInput in that order.
            Dim opiateEstimator = cntx.GetRegression("Opiate Drug prevalence").Normalize("Urbanpopulation", "POP over the age of 65", "Poverty").ToEstimator(urbanShare, over65Share, povertyInput)

            fs1 = "SeriesDrugPrevalenceRateOpiates"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    CDRUGUSEOPIATES.Add(r, h)

                    If CDRUGUSEOPIATES(r) Is Nothing AndAlso druginitsw(r) = 1 Then
                        Dim k = cntx.GetRegression("DrOpioidPrevIHME(MOSTRECENT) Versus DrugPrevRateOpiates Linear").ToEstimator(OpioidIHME)
                        ' Method 1 for opiates uses the IHME opioid prevalence through a linear
                        ' fit, bounded to 0.0001..2.3.
                        CDRUGUSEOPIATES(r) = ApplyLimits(k(r), 0.0001, 2.3)

                    Else
                        If CDRUGUSEOPIATES(r) Is Nothing AndAlso druginitsw(r) = 2 Then

                            Dim opiaterate = Math.E ^ opiateEstimator(r)
                            Dim opiaterate1 = 1 + Math.E ^ opiateEstimator(r)
                            Dim rt As Single = 100 * (opiaterate / opiaterate1)
                            ' Method 2 applies the logistic to the opiate estimate with the same
                            ' 0.0001..2.3 bounds.
                            CDRUGUSEOPIATES(r) = AMAX(0.0001, Amin(rt, 2.3))

                        Else
                            If CDRUGUSEOPIATES(r) Is Nothing AndAlso druginitsw(r) = 3 Then
                                ' Method 3 copies the regional average.
                                CDRUGUSEOPIATES(r) = Opiate3(r)
                            End If
                        End If
                    End If

                Next

            Else

                For Each r In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    CDRUGUSEOPIATES.Add(r.Key, r.Value)

                    If CDRUGUSEOPIATES(r.Key) Is Nothing AndAlso druginitsw(r.Key) = 1 Then
                        Dim k = cntx.GetRegression("DrOpioidPrevIHME(MOSTRECENT) Versus DrugPrevRateOpiates Linear").ToEstimator(OpioidIHME)
                        CDRUGUSEOPIATES(r.Key) = ApplyLimits(k(r.Key), 0.0001, 2.3)

                    Else
                        If CDRUGUSEOPIATES(r.Key) Is Nothing AndAlso druginitsw(r.Key) = 2 Then

                            Dim opiaterate = Math.E ^ opiateEstimator(r.Key)
                            Dim opiaterate1 = 1 + Math.E ^ opiateEstimator(r.Key)
                            Dim rt As Single = 100 * (opiaterate / opiaterate1)
                            CDRUGUSEOPIATES(r.Key) = AMAX(0.0001, Amin(rt, 2.3))
                        Else
                            If CDRUGUSEOPIATES(r.Key) Is Nothing AndAlso druginitsw(r.Key) = 3 Then
                                CDRUGUSEOPIATES(r.Key) = Opiate3(r.Key)
                            End If
                        End If
                    End If

                Next
            End If
            Dim giniPercent As New Dictionary(Of String, Single?)
            For Each r In CGINIDOM
                ' CGINIDOM is multiplied by 100 before it feeds the prescription regression.
                ' Example: 0.35 becomes 35.
                giniPercent.Add(r.Key, 100 * r.Value)
            Next

            ' There are two prescription fallbacks. Method 1 uses presOpInitEstimator on Gini
            ' percent and consumption per capita. Method 2 uses presOpHealthEstimator on health
            ' expenditure.
            Dim presOpInitEstimator = cntx.GetRegression("Prescription opioids initialization").Normalize("CGINIDOM", "Consumption per capita").ToEstimator(giniPercent, ConsumptionperCapitatemp)

            Dim presOpHealthEstimator = cntx.GetRegression("Prescription Drug Use prevalence versus health expenditure").Normalize("Healthexpenditure").ToEstimator(Healthexptemp)

            fs1 = "SeriesDrugPrevalenceRatePrescriptionOpioids"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    CDRUGUSEPRESCRIPTOPIOID.Add(r, h)

                    If CDRUGUSEPRESCRIPTOPIOID(r) Is Nothing AndAlso druginitsw(r) = 1 Then
                        ' Method 1 scales the opiate rate already set above by e^presOpInitEstimator, so the
                        ' opiate block must run before this one. Example: opiates 0.5 and presOpInitEstimator =
                        ' ln 2 give 1.0, then clamped to 0..5.5.
                        CDRUGUSEPRESCRIPTOPIOID(r) = ApplyLimits(CDRUGUSEOPIATES(r) *
                                Math.E ^ presOpInitEstimator(r), 0, 5.5)


                    Else
                        If CDRUGUSEPRESCRIPTOPIOID(r) Is Nothing AndAlso druginitsw(r) = 2 Then
                            ' Health expenditure based initialisation

                            Dim presoprate = Math.E ^ presOpHealthEstimator(r)
                            Dim presoprate1 = 1 + Math.E ^ presOpHealthEstimator(r)
                            Dim rt = 100 * (presoprate / presoprate1)
                            ' The logistic of the health-expenditure estimate is bounded to
                            ' 0..5.5. Example: −3 gives 100·0.0498/1.0498 ≈ 4.74; 0 gives 50, cut
                            ' to 5.5.
                            CDRUGUSEPRESCRIPTOPIOID(r) = ApplyLimits(rt, 0, 5.5)

                        Else
                            If CDRUGUSEPRESCRIPTOPIOID(r) Is Nothing AndAlso druginitsw(r) = 3 Then
                                ' Method 3 copies the regional average.
                                CDRUGUSEPRESCRIPTOPIOID(r) = PresOp3(r)
                            End If
                        End If
                    End If
                Next
            Else
                For Each r In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    CDRUGUSEPRESCRIPTOPIOID.Add(r.Key, r.Value)

                    If CDRUGUSEPRESCRIPTOPIOID(r.Key) Is Nothing AndAlso druginitsw(r.Key) = 1 Then
                        ' CDRUGUSEOPIATES(r.Key) throws if the opiate slice lacked this region, so
                        ' both slices need the same keys.
                        CDRUGUSEPRESCRIPTOPIOID(r.Key) = ApplyLimits(CDRUGUSEOPIATES(r.Key) * Math.E ^ presOpInitEstimator(r.Key), 0, 5.5)


                    Else
                        If CDRUGUSEPRESCRIPTOPIOID(r.Key) Is Nothing AndAlso druginitsw(r.Key) = 2 Then
                            ' Health expenditure based initialisation

                            Dim presoprate = Math.E ^ presOpHealthEstimator(r.Key)
                            Dim presoprate1 = 1 + Math.E ^ presOpHealthEstimator(r.Key)
                            Dim rt = 100 * (presoprate / presoprate1)
                            CDRUGUSEPRESCRIPTOPIOID(r.Key) = ApplyLimits(rt, 0, 5.5)

                        Else
                            If CDRUGUSEPRESCRIPTOPIOID(r.Key) Is Nothing AndAlso druginitsw(r.Key) = 3 Then
                                CDRUGUSEPRESCRIPTOPIOID(r.Key) = PresOp3(r.Key)
                            End If
                        End If
                    End If
                Next
            End If

            ''########################################################################################################################################
            ''###### Violence for violent Deaths
            fs1 = "SeriesViolenceSelfHarm"
            ' The violent-death series keep Nothing for missing values in historic mode. The
            ' base-year branch stores 0 through GetValueOrDefault.
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    CSVDTHSSELFHARM.Add(r, h)
                Next
            Else

                For Each s In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    CSVDTHSSELFHARM.Add(s.Key, s.Value.GetValueOrDefault())
                Next

            End If


            fs1 = "SeriesViolencePoliticalPoliceExecution"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    CSVDTHSPOLICS.Add(r, h)
                Next
            Else

                For Each s In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    CSVDTHSPOLICS.Add(s.Key, s.Value.GetValueOrDefault())
                Next

            End If

            fs1 = "SeriesViolenceInterpersonWomenChild"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    CSVDTHSWOMENCHILDREN.Add(r, h)
                Next
            Else

                For Each s In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    CSVDTHSWOMENCHILDREN.Add(s.Key, s.Value.GetValueOrDefault())
                Next
            End If

            fs1 = "SeriesViolenceInterpersonOther"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    CSVDTHSOTHERINTERPERSON.Add(r, h)
                Next
            Else

                For Each s In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    CSVDTHSOTHERINTERPERSON.Add(s.Key, s.Value.GetValueOrDefault())
                Next

            End If

            fs1 = "SeriesViolenceInterpersonWomenAdult"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    CSVDTHSWOMEN.Add(r, h)
                Next
            Else

                For Each s In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    CSVDTHSWOMEN.Add(s.Key, s.Value.GetValueOrDefault())
                Next
            End If

            fs1 = "SeriesViolenceInterpersonChild"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    CSVDTHSCHIL.Add(r, h)
                Next
            Else

                For Each s In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    CSVDTHSCHIL.Add(s.Key, s.Value.GetValueOrDefault())
                Next

            End If

            fs1 = "SeriesSocietalViolenceDeathsTotal"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    ' Total societal violence deaths seed both the death count and the measure
                    ' with the same value. A missing value becomes 0 in both modes.
                    CSOCIETALVIOLENCEDEATHS.Add(r, h.GetValueOrDefault())
                    CSOCIETALVIOLENCEMEASURE.Add(r, h.GetValueOrDefault())
                Next
            Else

                For Each s In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    CSOCIETALVIOLENCEDEATHS.Add(s.Key, s.Value.GetValueOrDefault())
                    CSOCIETALVIOLENCEMEASURE.Add(s.Key, s.Value.GetValueOrDefault())
                Next

            End If

            ' Conflict deaths use the nearest-year rule in historic mode. The base-year branch
            ' uses a weighted average of recent years instead.
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears("SeriesViolencePoliticalConflictTerror").OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice("SeriesViolencePoliticalConflictTerror", years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    CSVDTHSCONFLICT.Add(r, h)
                Next
            Else

                ' Only years 2005 to 2015 are kept, and unnorm arrays are indexed by position in
                ' this filtered list.
                Dim years = cntx.GetYears("SeriesViolencePoliticalConflictTerror").Where(Function(y) y >= 2005 AndAlso y <= 2015).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice("SeriesViolencePoliticalConflictTerror", years)

                For Each s In cntx.GetSlice("SeriesViolencePoliticalConflictTerror", "MostRecent")
                    Dim p1 As Short = getYearIdx(years, 2015)
                    ' Each year is floored at 0 before weighting. getYearIdx looks up positions in
                    ' years, which holds only 2005–2015.
                    Dim a As Single = AMAX(unnorm(s.Key)(getYearIdx(years, 2015)), 0)

                    Dim b As Single = AMAX(unnorm(s.Key)(getYearIdx(years, 2014)), 0)

                    Dim c As Single = AMAX(unnorm(s.Key)(getYearIdx(years, 2013)), 0)

                    Dim d As Single = AMAX(unnorm(s.Key)(getYearIdx(years, 2012)), 0)

                    Dim e As Single = AMAX(unnorm(s.Key)(getYearIdx(years, 2011)), 0)

                    Dim f As Single = AMAX(unnorm(s.Key)(getYearIdx(years, 2010)), 0)

                    Dim g As Single = AMAX(unnorm(s.Key)(getYearIdx(years, 2009)), 0)

                    Dim hs As Single = AMAX(unnorm(s.Key)(getYearIdx(years, 2008)), 0)

                    Dim i As Single = AMAX(unnorm(s.Key)(getYearIdx(years, 2007)), 0)

                    Dim j As Single = AMAX(unnorm(s.Key)(getYearIdx(years, 2006)), 0)

                    Dim k6 As Single = AMAX(unnorm(s.Key)(getYearIdx(years, 2005)), 0)
                    Dim k7 As Single


                    ' The weights run from 10 for 2015 down to 1 for 2006, 2005 also gets 1, and
                    ' the sum is divided by 55. Example: 550 in 2015 and 0 in every other year
                    ' give 5500/55 = 100.
                    k7 = (a * 10 + b * 9 + c * 8 + d * 7 + e * 6 + f * 5 + g * 4 + hs * 3 + i * 2 + j * 1 + k6 * 1) / 55

                    ' Half of the weighted figure is kept, capped by the most recent value.
                    ' Example: a weighted 100 and a most recent 30 give min(50, 30) = 30.
                    CSVDTHSCONFLICT.Add(s.Key, Amin(k7 / 2, s.Value))

                Next

            End If

            ln1 = 0
            Using pctx = New IFs.Data.IFsContext
                ' CPOWLDCF is read once into ln1, and Single throws unless exactly one parameter
                ' row has that name.
                Dim cpowParam As IFs.Data.GlobalParameters = pctx.GlobalParameters.Single(Function(g) g.ParameterName = "CPOWLDCF")
                ln1 = CSng(cpowParam.Value)
            End Using

            fs1 = "SeriesNPOW"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)

                    ' GDP per head comes from CGDP/CPOP.
                    Dim h1 As Single? = CGDP(r) / CPOP(r)

                    ' CCPowF falls linearly from the parameter value at zero GDP per head to 1 at
                    ' 10 and above. Example: a parameter of 3 and a GDP per head of 5 give 3 −
                    ' 2·0.5 = 2; 12 gives 1.
                    CCPowF.Add(r, ln1 - (ln1 - 1) * Amin(10, h1) / 10)

                    CNPow.Add(r, h)
                    ' A missing NPow becomes 0, which makes CNMilF 0 as well.
                    If CNPow(r) Is Nothing Then
                        CNPow(r) = 0
                    End If
                    Dim dx = CNPow(r) * 0.002

                    ' CNMilF is NPow·0.002 divided by CGCon·GExpDef/100, capped at 0.15. Example:
                    ' NPow 100, CGCon 20 and GExpDef 5 give 0.2 / 1 = 0.2, cut to 0.15.
                    Dim rt = CGCon(r) * GExpDef(r) / 100

                    dx = dx / rt
                    If dx > 0.15 Then
                        dx = 0.15
                    End If
                    CNMilF.Add(r, CType(dx, Single?))

                Next
            Else

                For Each s In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    Dim h1 As Single? = CGDP(s.Key) / CPOP(s.Key)

                    ' The base-year branch uses the same CCPowF and CNMilF formulas. Both formulas
                    ' need CGDP, CPOP, CGCon and GExpDef to hold every slice key.
                    CCPowF.Add(s.Key, ln1 - (ln1 - 1) * Amin(10, h1) / 10)

                    CNPow.Add(s.Key, s.Value)
                    If CNPow(s.Key) Is Nothing Then
                        CNPow(s.Key) = 0
                    End If

                    Dim dx = CNPow(s.Key) * 0.002

                    Dim rt = CGCon(s.Key) * GExpDef(s.Key) / 100

                    dx = dx / rt
                    If dx > 0.15 Then
                        dx = 0.15
                    End If
                    CNMilF.Add(s.Key, CType(dx, Single?))

                Next
            End If

            ' EU membership is copied as is, and Nothing stays Nothing in both modes.
            fs1 = "SeriesEUMembership"
            If cntx.HistoricMode Then
                Dim years = cntx.GetYears(fs1).OrderBy(Function(y) y).ToArray()
                Dim unnorm = cntx.GetDice(fs1, years)
                For Each r In cntx.Regionalization.Keys

                    h = getClosestYrVal(unnorm, years, r, cntx.FirstYear, HistDist, 0)
                    CEUMembSw.Add(r, h)
                Next
            Else

                For Each s In If(IsShort(y1, cntx.BaseYear, cp1), cntx.GetSlice(fs1, CType(y1, Short), cp1), cntx.GetSlice(fs1, y1))
                    CEUMembSw.Add(s.Key, s.Value)

                Next

            End If

            ''## Store Key
            cntx.Store("CGovCorrupt", CGovCorrupt)
            ' The flag is set only after the store, so an exception anywhere above leaves it
            ' False.
            processed = True

        End Sub


    End Class
End Module
