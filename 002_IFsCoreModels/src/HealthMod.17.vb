' Builds, once per aggregator, the per-country health inputs: malaria and HIV counts, bed-net, ART
' and condom coverage, stunting, smoking, obesity, BMI, glucose intolerance, diabetes, cohort
' arrays of smoking impact and diabetes relative risk, severe wasting, SAM aversion and under-5
' mortality. Historic mode takes each series' value nearest FirstYear, and otherwise the BaseYear
' slice is used. Gaps are filled from regression estimators or from fixed defaults. RegAvgCohorts
' collapses the cohort arrays into region arrays, which then fill the age-group tables
' HLSMOKINGIMP and HLDIABETESRR. WHO low-GDP codes are also rewritten in a database context. The
' steps must run in order, because the fetched dictionaries and the BMI results feed later
' fallbacks.
Imports System.IO
Imports IFs.Data

Partial Public Module HealthMod

    Partial Public Class HealthAggregator
        Inherits Commons.DefaultSumAggregator

        ''' <summary>
        ''' Fills every health field this partial class uses, reading from the rebuild facade. The
        ''' processed flag is set only on the last line. So a call that throws part-way leaves it
        ''' False, and the next call repeats the whole pass on freshly created dictionaries instead
        ''' of adding to half-filled ones.
        ''' </summary>
        Private Sub PreProcess(ByVal cntx As IRebuildFacade)

            ' Returns at once after one complete pass. This method never resets processed itself,
            ' so later changes to the facade's data are not picked up by this instance.
            If (processed = True) Then Exit Sub
            ' Appends one line to progress.txt (the second argument True opens the file for
            ' append). The file name is joined straight onto PutFdrvRun with no separator, so that
            ' value must already end in a directory separator.
            Dim sw = New StreamWriter(cntx.PutFdrvRun & "progress.txt", True)
            sw.WriteLine("Processing Data on Health - Please Wait")
            sw.Close()

            ' These dictionaries are keyed by country name and shared through the facade. Later
            ' steps index them by country, and a few read .Value. A country missing from one of
            ' them, or holding Nothing where .Value is read, therefore throws mid-pass, and
            ' processed stays False.
            CPOP = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP")
            CGDPPCP = cntx.Fetch(Of IDictionary(Of String, Single?))("CGDPPCP")
            FillSmokingRateHistCP(cntx)
            CCLPC_Tot = cntx.Fetch(Of IDictionary(Of String, Single?))("CCLPC_Tot")
            CMALNCHP = cntx.Fetch(Of IDictionary(Of String, Single?))("CMALNCHP")
            CSANITATION1 = cntx.Fetch(Of IDictionary(Of String, Single?))("CSANITATION1")
            CEDYRSAGE25T = cntx.Fetch(Of IDictionary(Of String, Single?))("CEDYRSAGE25T")
            CGovCorrupt = cntx.Fetch(Of IDictionary(Of String, Single?))("CGovCorrupt")
            CSFINTLWARMAG = cntx.Fetch(Of IDictionary(Of String, Single?))("CSFINTLWARMAG")
            CCBR = cntx.Fetch(Of IDictionary(Of String, Single?))("CCBR")
            CEDSECPERF = cntx.Fetch(Of IDictionary(Of String, Single?))("CEDSECPERF")
            LIFEXP_Male = cntx.Fetch(Of IDictionary(Of Integer, Single?))("LIFEXP_Male")
            LIFEXP_Female = cntx.Fetch(Of IDictionary(Of Integer, Single?))("LIFEXP_Female")
            POP = cntx.Fetch(Of IDictionary(Of Integer, Single?))("POP")
            CBR = cntx.Fetch(Of IDictionary(Of Integer, Single?))("CBR")

            ' AIDSDTHS is filled from the facade key AIDSDTHStmp, so the field name and the fetch
            ' key differ.
            AIDSDTHS = cntx.Fetch(Of IDictionary(Of Integer, Single?))("AIDSDTHStmp")
            HIVRATE = cntx.Fetch(Of IDictionary(Of Integer, Single?))("HIVRATE")
            VEHICFLPC = cntx.Fetch(Of IDictionary(Of Integer, Single?))("VEHICFLPC")
            INFMOR = cntx.Fetch(Of IDictionary(Of Integer, Single?))("INFMOR")

            ' Initialize dictionaries 
            CHLSMOKINGFEM = New Dictionary(Of String, Single?)
            CHLSMOKINGMALE = New Dictionary(Of String, Single?)
            CHLOBESITYFEM = New Dictionary(Of String, Single?)
            CHLOBESITYMALE = New Dictionary(Of String, Single?)
            ' These dictionaries hold an array for each country, with one entry per cohort index.
            ' The arrays themselves are created later, once the smoking-impact regressions are
            ' built, with upper bound NCohorts.
            CHLSMOKINGIMPFEM = New Dictionary(Of String, Single?())
            CHLSMOKINGIMPMALE = New Dictionary(Of String, Single?())
            CHLDIABETESRRFEM = New Dictionary(Of String, Single?())
            CHLDIABETESRRMALE = New Dictionary(Of String, Single?())
            CHLSMOKINGIMPFEMI = New Dictionary(Of String, Single?())
            CHLSMOKINGIMPMALEI = New Dictionary(Of String, Single?())
            CHLDIABIGT = New Dictionary(Of String, Single?)
            CHLDIABPREV = New Dictionary(Of String, Single?)
            CHLSTUNT = New Dictionary(Of String, Single?)
            CBMIF = New Dictionary(Of String, Single?)
            CBMIM = New Dictionary(Of String, Single?)
            CCHILDTHR = New Dictionary(Of String, Single?)
            CHILDDTHR = New Dictionary(Of Integer, Single?)
            CTCS = New Dictionary(Of String, Single?)
            CMALNCHPSAM = New Dictionary(Of String, Single?)
            CSAMADMISSION = New Dictionary(Of String, Single?)
            CSAMAVERTED = New Dictionary(Of String, Single?)
            CHLMALARIAINC = New Dictionary(Of String, Single?)
            CHLMALARIAPREV = New Dictionary(Of String, Single?)
            CHLMALARIAMORT = New Dictionary(Of String, Single?)
            CHLHIVINC = New Dictionary(Of String, Single?)
            CHLHIVPREV = New Dictionary(Of String, Single?)
            CHLHIVMORT = New Dictionary(Of String, Single?)
            CHLBEDNETS = New Dictionary(Of String, Single?)
            CHLHIVART = New Dictionary(Of String, Single?)
            CHLCONDOMUSE = New Dictionary(Of String, Single?)
            CHLSTUNTCHL = New Dictionary(Of String, Single?)

            ' top carries the value being stored for the current country in every block below. It
            ' is the data value, the regression fallback, or a fixed default.
            Dim top As Single?
            Dim newSeries As String = ""
            Dim years() As Short
            Dim vals As IDictionary(Of String, Single?())
            ' Null is only the starting policy. It is replaced by MostRecent before any base-year
            ' slice reads it, so no GetSlice call here passes Null.
            Dim policy As CoalescePolicy = CoalescePolicy.Null
            Dim offset As String
            ' Base-year branches below read the slice at BaseYear with MostRecent coalescing.
            ' Historic branches search the years instead and do not read offset or policy.
            If (cntx.HistoricMode) Then
                offset = "Earliest"
            Else
                ' BaseYear is kept as text here and turned back into a number with CShort in every
                ' base-year GetSlice call. It must therefore convert to a year that fits in a
                ' Short, that is 32767 or less.
                offset = cntx.BaseYear
                policy = CoalescePolicy.MostRecent
            End If

            Dim mstr As String
            Dim d1 As Dictionary(Of String, Single?)
            Dim d2 As Dictionary(Of String, Single?)
            Dim regProj As SeriesEstimator
            Dim regProj1 As SeriesEstimator
            Dim series As String
            Dim regprojage25to44, regprojage45to59, regprojage60to69 As SeriesEstimator
            Dim regprojage70to100 As SeriesEstimator
            Dim bmif As SeriesEstimator
            Dim historic As IDictionary(Of String, Single?)
            Dim known As IDictionary(Of String, Single?)
            Dim stuntVal As Single
            If (cntx.HistoricMode) Then
                ' Historic pattern used by most blocks. The series' years are sorted ascending,
                ' and the same array is passed to GetDice and to getClosestYrVal, so both see the
                ' years in one order. Each country's value near FirstYear is then looked up with
                ' Commons.HistDist as the distance, and a Nothing result counts as no data.
                newSeries = "SeriesIHMEInciMalariaNumber"
                years = (From y In cntx.GetYears(newSeries) Select y Order By y).ToArray
                vals = cntx.GetDice(newSeries, years)

                ' Historic mode adds a row for every Regionalization key. Base mode adds only the
                ' keys the slice returns, so the two modes can produce different key sets in the
                ' same dictionary.
                For Each ss In cntx.Regionalization.Keys
                    top = getClosestYrVal(vals, years, ss, cntx.FirstYear, Commons.HistDist)
                    ' Counts are stored in millions, and Nothing becomes 0. For example, 2,500,000
                    ' cases is stored as 2.5.
                    CHLMALARIAINC.Add(ss, If(top Is Nothing, 0, top / 1000000))
                Next

            Else
                ' Base pattern: GetSlice returns each country's value at BaseYear under MostRecent
                ' coalescing, and the query only projects each pair to Key and Value. A Nothing
                ' value stays Nothing after the division, and GetValueOrDefault turns it into 0.
                For Each [global] In (From s In cntx.GetSlice("SeriesIHMEInciMalariaNumber", CShort(offset), policy) Select s.Key, s.Value)
                    CHLMALARIAINC.Add([global].Key, ([global].Value / 1000000).GetValueOrDefault())
                Next
            End If


            ' second parameter
            If (cntx.HistoricMode) Then
                newSeries = "SeriesIHMEPrevMalariaNumber"
                years = (From yr In cntx.GetYears(newSeries) Select yr Order By yr).ToArray
                vals = cntx.GetDice(newSeries, years)

                For Each reg In cntx.Regionalization.Keys
                    top = getClosestYrVal(vals, years, reg, cntx.FirstYear, Commons.HistDist)
                    CHLMALARIAPREV.Add(reg, If(top Is Nothing, 0, top / 1000000))
                Next

            Else
                For Each [global] In (From s In cntx.GetSlice("SeriesIHMEPrevMalariaNumber", CShort(offset), policy) Select s.Key, s.Value)
                    CHLMALARIAPREV.Add([global].Key, ([global].Value / 1000000).GetValueOrDefault())
                Next
            End If

            ' third parameter
            If (cntx.HistoricMode) Then
                newSeries = "SeriesIHMEDthsMalar"
                years = (From yr In cntx.GetYears(newSeries) Select yr Order By yr).ToArray
                vals = cntx.GetDice(newSeries, years)

                For Each reg In cntx.Regionalization.Keys
                    top = getClosestYrVal(vals, years, reg, cntx.FirstYear, Commons.HistDist)
                    ' Deaths are kept as raw counts, unlike incidence and prevalence, which are
                    ' divided by one million. If(top, 0) stores 0 when no year qualifies.
                    CHLMALARIAMORT.Add(reg, If(top, 0))
                Next
            Else
                For Each [global] In (From s In cntx.GetSlice("SeriesIHMEDthsMalar", CShort(offset), policy) Select s.Key, s.Value)
                    CHLMALARIAMORT.Add([global].Key, [global].Value.GetValueOrDefault())
                Next
            End If
            'additional parameters for IHME and HIV
            'first parameter
            If (cntx.HistoricMode) Then
                newSeries = "SeriesIHMEInciHIVNumber"
                years = (From yr In cntx.GetYears(newSeries) Select yr Order By yr).ToArray
                vals = cntx.GetDice(newSeries, years)

                For Each reg In cntx.Regionalization.Keys
                    top = getClosestYrVal(vals, years, reg, cntx.FirstYear, Commons.HistDist)
                    CHLHIVINC.Add(reg, If(top Is Nothing, 0, top / 1000000))
                Next
            Else
                For Each [global] In (From s In cntx.GetSlice("SeriesIHMEInciHIVNumber", CShort(offset), policy) Select s.Key, s.Value)
                    CHLHIVINC.Add([global].Key, ([global].Value / 1000000).GetValueOrDefault())
                Next
            End If
            ' second parameter
            If (cntx.HistoricMode) Then
                newSeries = "SeriesIHMEPrevHIVNumber"
                years = (From yr In cntx.GetYears(newSeries) Select yr Order By yr).ToArray
                vals = cntx.GetDice(newSeries, years)

                For Each reg In cntx.Regionalization.Keys
                    top = getClosestYrVal(vals, years, reg, cntx.FirstYear, Commons.HistDist)
                    CHLHIVPREV.Add(reg, If(top Is Nothing, 0, top / 1000000))
                Next
            Else
                ' c is declared with an anonymous type shaped like the query's Key and Value row,
                ' so the For Each below can reuse it as its loop variable. Its initial values are
                ' replaced on the first iteration.
                Dim c = New With {Key .Key = "", Key .Value = New Single?} ' row of the query below
                For Each c In (From g In cntx.GetSlice("SeriesIHMEPrevHIVNumber", CShort(offset), policy) Select g.Key, g.Value)
                    CHLHIVPREV.Add(c.Key, (c.Value / 1000000).GetValueOrDefault())
                Next
            End If

            'third parameter
            If (cntx.HistoricMode) Then
                newSeries = "SeriesIHMEDthsHIV"
                years = (From yr In cntx.GetYears(newSeries) Select yr Order By yr).ToArray
                vals = cntx.GetDice(newSeries, years)

                For Each k81 In cntx.Regionalization.Keys
                    top = getClosestYrVal(vals, years, k81, cntx.FirstYear, Commons.HistDist)
                    CHLHIVMORT.Add(k81, If(top, 0))
                Next
            Else
                ' HIV deaths, like malaria deaths, stay as raw counts, and missing values are
                ' stored as 0.
                For Each b In (From i In cntx.GetSlice("SeriesIHMEDthsHIV", CShort(offset), policy) Select i.Key, i.Value)
                    CHLHIVMORT.Add(b.Key, b.Value.GetValueOrDefault())
                Next
            End If
            ' Bed Nets Use
            If (cntx.HistoricMode) Then
                newSeries = "SeriesHealthMalarBedNetsWDI"
                years = (From w In cntx.GetYears(newSeries) Select w Order By w).ToArray
                vals = cntx.GetDice(newSeries, years)

                For Each w1 In cntx.Regionalization.Keys
                    top = getClosestYrVal(vals, years, w1, cntx.FirstYear, Commons.HistDist)
                    ' Bed-net use is stored as found in both modes, with no scaling, and missing
                    ' values become 0.
                    CHLBEDNETS.Add(w1, If(top, 0))
                Next
            Else
                For Each p In (From u In cntx.GetSlice("SeriesHealthMalarBedNetsWDI", CShort(offset), policy) Select u.Key, u.Value)
                    CHLBEDNETS.Add(p.Key, p.Value.GetValueOrDefault())
                Next
            End If


            ' ART Coverage as function of GDP
            d1 = New Dictionary(Of String, Single?)
            ' The ART regression is evaluated on d1 rather than on CGDPPCP itself. d1 is a copy of
            ' CGDPPCP with each value passed through Amin with 120. The smoking blocks later build
            ' their own copies with 30 and 50.
            For Each k In CGDPPCP
                d1.Add(k.Key, Amin(k.Value, 120))
            Next k

            mstr = "GDP/Capita (PPP 2011) Versus Percentage ART Coverage (" & cntx.BaseYear & ") Log"

            ' The title built with BaseYear goes through getFunctionNameYrOrMstRct before
            ' GetRegression looks it up. The glucose-intolerance and diabetes-prevalence titles
            ' further down skip this step and are looked up exactly as written.
            mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
            ' ToEstimator binds the fitted regression to d1. Indexing the estimator with a country
            ' key gives that country's fitted value. regProj is replaced again by each later
            ' block, so it must be read before the next block reassigns it.
            regProj = cntx.GetRegression(mstr).ToEstimator(d1)

            If (cntx.HistoricMode) Then
                newSeries = "SeriesHealthUNAIDSARTCoverMidEst"
                years = (From t1 In cntx.GetYears(newSeries) Select t1 Order By t1).ToArray
                vals = cntx.GetDice(newSeries, years)

                For Each reg In cntx.Regionalization.Keys
                    top = getClosestYrVal(vals, years, reg, cntx.FirstYear, Commons.HistDist)
                    ' Both the observed value and the regression fallback are multiplied by 100,
                    ' then passed to ApplyBounds with 0 and 100; for example, an observed 0.45
                    ' becomes 45. The If operator evaluates regProj(reg) only when top is Nothing,
                    ' so the estimator is consulted only for countries without data.
                    CHLHIVART.Add(reg, If(top, regProj(reg)) * 100)
                    CHLHIVART(reg) = ApplyBounds(CHLHIVART(reg), 0, 100)
                Next
            Else
                For Each k In (From s In cntx.GetSlice("SeriesHealthUNAIDSARTCoverMidEst", CShort(offset), policy) Select s.Key, s.Value)
                    ' Base mode applies the same scaling and bounds, but only to countries present
                    ' in the BaseYear slice.
                    CHLHIVART.Add(k.Key, If(k.Value, regProj(k.Key)) * 100)
                    CHLHIVART(k.Key) = ApplyBounds(CHLHIVART(k.Key), 0, 100)
                Next
            End If


            ' Condom Use propensity as function of Education years
            d2 = New Dictionary(Of String, Single?)
            ' Condom use regresses on adult education years from CEDYRSAGE25T, each value first
            ' passed through Amin with 120, in the same way the GDP input was prepared for ART.
            For Each s2 In CEDYRSAGE25T
                d2.Add(s2.Key, Amin(s2.Value, 120))
            Next s2

            mstr = "Education Years (15+) Versus Condom Use (" & cntx.BaseYear & ") Log"

            mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
            regProj = cntx.GetRegression(mstr).ToEstimator(d2)

            If (cntx.HistoricMode) Then
                newSeries = "SeriesHealthHIVMenCondUse"
                years = (From t1 In cntx.GetYears(newSeries) Select t1 Order By t1).ToArray
                vals = cntx.GetDice(newSeries, years)

                For Each reg In cntx.Regionalization.Keys
                    top = getClosestYrVal(vals, years, reg, cntx.FirstYear, Commons.HistDist)
                    ' Unlike ART coverage, neither the data value nor the fallback is multiplied
                    ' by 100 before ApplyBounds with 0 and 100. The series and the regression are
                    ' therefore taken to share the same scale.
                    CHLCONDOMUSE.Add(reg, If(top, regProj(reg)))
                    CHLCONDOMUSE(reg) = ApplyBounds(CHLCONDOMUSE(reg), 0, 100)
                Next
            Else
                For Each k In (From s In cntx.GetSlice("SeriesHealthHIVMenCondUse", CShort(offset), policy) Select s.Key, s.Value)
                    CHLCONDOMUSE.Add(k.Key, If(k.Value, regProj(k.Key)))
                    CHLCONDOMUSE(k.Key) = ApplyBounds(CHLCONDOMUSE(k.Key), 0, 100)
                Next
            End If


            ' Child Stunting is a function of child malnutrition and Adult Female Education
            mstr = "Child Stunting vs Child Malnutrition and Adult Female Sec. Completion"
            ' Both modes read this stunting series through the text overload with "MostRecent",
            ' not at BaseYear or near FirstYear. So CHLSTUNTCHL comes from the same slice in
            ' either mode.
            For Each k In (From s In cntx.GetSlice("SeriesChildStuntingPercentWDI", "MostRecent") Select s.Key, s.Value)
                CHLSTUNTCHL.Add(k.Key, k.Value)
                If Not CHLSTUNTCHL(k.Key).HasValue Then
                    ' Missing stunting is computed by AnalFunc from the country's child
                    ' malnutrition and female secondary completion, and stuntVal receives the
                    ' result. .Value throws when either input is Nothing, so both dictionaries
                    ' need a value for every country that lacks stunting data.
                    AnalFunc(mstr, {CMALNCHP(k.Key).Value, CEDSECPERF(k.Key).Value}, stuntVal, {"MALNCHP", "EDSECPER(Female)"}, cntx)
                    ' A non-positive result falls back to the malnutrition rate itself. For
                    ' example, AnalFunc giving -2 with CMALNCHP 18 stores 18.
                    If (stuntVal <= 0) Then stuntVal = CMALNCHP(k.Key).Value
                    CHLSTUNTCHL(k.Key) = stuntVal
                End If
            Next

            ' CHLSTUNT searches much further back: the year nearest FirstYear - 30, with 10 in
            ' place of Commons.HistDist. For example, FirstYear 2015 targets 1985.
            Dim years2() As Short = (From h In cntx.GetYears("SeriesChildStuntingPercentWDI") Select h Order By h).ToArray
            vals = cntx.GetDice("SeriesChildStuntingPercentWDI", years2)

            For Each r In cntx.Regionalization.Keys
                CHLSTUNT.Add(r, Nothing)
                CHLSTUNT(r) = getClosestYrVal(vals, years2, r, cntx.FirstYear - 30, 10)
                ' Without an old value, the most recent stunting value is scaled by 1.5, so 20
                ' becomes 30. CHLSTUNTCHL(r) throws when r was absent from that slice. A Nothing
                ' there stays Nothing after the multiplication.
                If Not CHLSTUNT(r).HasValue Then CHLSTUNT(r) = CHLSTUNTCHL(r) * 1.5
            Next


            ' Smoking 
            d1 = New Dictionary(Of String, Single?)
            ' Female smoking uses GDP per capita through Amin with 30, and male smoking below uses
            ' 50. Each block builds a fresh d1, so the limits never mix.
            For Each k In CGDPPCP
                d1.Add(k.Key, Amin(k.Value, 30))
            Next k

            mstr = "GDP/Capita (PPP 2000) Versus Female Smoking Rate (" & cntx.BaseYear & ") Quadratic"

            mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
            regProj = cntx.GetRegression(mstr).ToEstimator(d1)

            If (cntx.HistoricMode) Then
                newSeries = "SeriesHealthSmokingFemalesSI"
                years = (From t1 In cntx.GetYears(newSeries) Select t1 Order By t1).ToArray
                vals = cntx.GetDice(newSeries, years)

                For Each reg In cntx.Regionalization.Keys
                    top = getClosestYrVal(vals, years, reg, cntx.FirstYear, Commons.HistDist)
                    CHLSMOKINGFEM.Add(reg, If(top, regProj(reg)))
                Next
            Else
                For Each k In (From s In cntx.GetSlice("SeriesHealthSmokingFemalesSI", CShort(offset), policy) Select s.Key, s.Value)
                    ' A missing base-year value falls back to the fitted female smoking rate for
                    ' that country. No bounds are applied afterwards, unlike ART and condom use,
                    ' so the stored value is whatever the quadratic fit yields.
                    top = k.Value
                    If (Not top.HasValue) Then top = regProj(k.Key)
                    CHLSMOKINGFEM.Add(k.Key, top)
                Next
            End If

            d1 = New Dictionary(Of String, Single?)
            For Each k In CGDPPCP
                d1.Add(k.Key, Amin(k.Value, 50))
            Next k

            ' The male title differs from the female one only in sex, but it resolves to a
            ' separate regression evaluated on the d1 built with 50.
            mstr = "GDP/Capita (PPP 2000) Versus Male Smoking Rate (" & cntx.BaseYear & ") Quadratic"

            mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
            regProj = cntx.GetRegression(mstr).ToEstimator(d1)

            If (cntx.HistoricMode) Then
                newSeries = "SeriesHealthSmokingMalesSI"
                years = (From t1 In cntx.GetYears(newSeries) Select t1 Order By t1).ToArray
                vals = cntx.GetDice(newSeries, years)

                For Each reg In cntx.Regionalization.Keys
                    top = getClosestYrVal(vals, years, reg, cntx.FirstYear, Commons.HistDist)
                    CHLSMOKINGMALE.Add(reg, If(top, regProj(reg)))
                Next

            Else
                For Each k In (From s In cntx.GetSlice("SeriesHealthSmokingMalesSI", CShort(offset), policy) Select s.Key, s.Value)
                    top = k.Value
                    If (Not top.HasValue) Then top = regProj(k.Key)
                    CHLSMOKINGMALE.Add(k.Key, top)
                Next
            End If


            ' Tobacco Consumption (Ciggarettes CPC)

            If (cntx.HistoricMode) Then
                ' Tobacco consumption has no regression fallback. Missing values are 0 in both
                ' modes.
                newSeries = "SeriesHealthSmokingTCS"
                years = (From yr In cntx.GetYears(newSeries) Select yr Order By yr).ToArray
                vals = cntx.GetDice(newSeries, years)

                For Each reg In cntx.Regionalization.Keys
                    top = getClosestYrVal(vals, years, reg, cntx.FirstYear, Commons.HistDist)
                    CTCS.Add(reg, If(top, 0))
                Next
            Else
                For Each g In (From e In cntx.GetSlice("SeriesHealthSmokingTCS", CShort(offset), policy) Select e.Key, e.Value)
                    CTCS.Add(g.Key, g.Value.GetValueOrDefault())
                Next
            End If


            Dim yearss() As Short

            ' CHILD STUNTING HISTORICALS are decoupled


            ' Obesity rate at BaseYr as a function of calories per capita 
            ' This is a json multi-dimensional table with dimensions years
            series = "SeriesHealthObesityFemales30Est"


            ' Obesity and BMI regress on CCLPC_Tot directly, with no Amin step, so each fitted
            ' value uses the country's calories per capita exactly as fetched.
            mstr = "Calories per Capita Versus Obesity Rate Adult Females (" & cntx.BaseYear & ") Linear"

            mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
            regProj = cntx.GetRegression(mstr).ToEstimator(CCLPC_Tot)

            If (cntx.HistoricMode) Then
                ' Obesity rate at BaseYr as a function of calories per capita 
                ' This is a json multi-dimensional table with dimensions years
                yearss = (From v In cntx.GetYears(series) Select v Order By v).ToArray
                vals = cntx.GetDice(series, yearss)

                For Each reg In cntx.Regionalization.Keys
                    top = getClosestYrVal(vals, yearss, reg, cntx.FirstYear, Commons.HistDist)
                    CHLOBESITYFEM.Add(reg, If(top, regProj(reg)))
                Next
            Else
                ' endogenize value of obesity rate in past given a user-selected slice of past obesity rates
                For Each k In (From s In cntx.GetSlice(series, CShort(offset), policy) Select s.Key, s.Value)
                    top = k.Value
                    If (Not top.HasValue) Then top = regProj(k.Key)
                    CHLOBESITYFEM.Add(k.Key, top)
                Next
            End If


            ' series is reused for each indicator and must be reassigned before each block,
            ' because GetYears, GetDice and GetSlice all read it.
            series = "SeriesHealthObesityMales30Est"


            mstr = "Calories per Capita Versus Obesity Rate Adult Males (" & cntx.BaseYear & ") Linear"

            mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
            regProj = cntx.GetRegression(mstr).ToEstimator(CCLPC_Tot)

            If (cntx.HistoricMode) Then
                ' Obesity rate at BaseYr as a function of calories per capita 
                ' This is a json multi-dimensional table with dimensions years
                yearss = (From v In cntx.GetYears(series) Select v Order By v).ToArray
                vals = cntx.GetDice(series, yearss)

                For Each reg In cntx.Regionalization.Keys
                    top = getClosestYrVal(vals, yearss, reg, cntx.FirstYear, Commons.HistDist)
                    CHLOBESITYMALE.Add(reg, If(top, regProj(reg)))
                Next
            Else
                ' endogenize value of obesity rate in past given a user-selected slice of past obesity rates
                For Each k In (From s In cntx.GetSlice(series, CShort(offset), policy) Select s.Key, s.Value)
                    top = k.Value
                    If (Not top.HasValue) Then top = regProj(k.Key)
                    CHLOBESITYMALE.Add(k.Key, top)
                Next
            End If


            ' BMI is a function of calories per capita
            ' This is a json multi-dimensional table with dimensions years
            series = "SeriesHealthBMIFemales30EstMean"
            mstr = "Calories per Capita Versus Female BMI (" & cntx.BaseYear & ") Linear"
            mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
            ' bmif holds the BMI estimators here. In base mode the same variable is reused later
            ' for the diabetes relative-risk fits.
            bmif = cntx.GetRegression(mstr).ToEstimator(CCLPC_Tot)

            If (cntx.HistoricMode) Then
                ' This is a json multi-dimensional table with dimensions years
                yearss = (From yr In cntx.GetYears(series) Select yr Order By yr).ToArray
                vals = cntx.GetDice(series, yearss)

                For Each reg In cntx.Regionalization.Keys
                    top = getClosestYrVal(vals, yearss, reg, cntx.FirstYear, Commons.HistDist)
                    ' CBMIF and CBMIM must be complete at this point. The base-mode diabetes
                    ' relative-risk regressions are evaluated on these dictionaries, and moving
                    ' this block after them would feed them empty inputs.
                    CBMIF.Add(reg, If(top, bmif(reg)))
                Next
            Else
                ' endogenize value of BMI in the past given a user-selected slice of past BMI
                For Each k In (From s In cntx.GetSlice(series, CShort(offset), policy) Select s.Key, s.Value)
                    top = k.Value
                    If (Not top.HasValue) Then top = bmif(k.Key)
                    CBMIF.Add(k.Key, top)
                Next
            End If


            series = "SeriesHealthBMIMales30EstMean"
            mstr = "Calories per Capita Versus Male BMI (" & cntx.BaseYear & ") Linear"
            mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
            bmif = cntx.GetRegression(mstr).ToEstimator(CCLPC_Tot)

            If (cntx.HistoricMode) Then
                ' This is a json multi-dimensional table with dimensions years
                yearss = (From yr In cntx.GetYears(series) Select yr Order By yr).ToArray
                vals = cntx.GetDice(series, yearss)

                For Each reg In cntx.Regionalization.Keys
                    top = getClosestYrVal(vals, yearss, reg, cntx.FirstYear, Commons.HistDist)
                    CBMIM.Add(reg, If(top, bmif(reg)))
                Next
            Else
                ' endogenize value of BMI in the past given a user-selected slice of past BMIs
                For Each k In (From s In cntx.GetSlice(series, CShort(offset), policy) Select s.Key, s.Value)
                    top = k.Value
                    If (Not top.HasValue) Then top = bmif(k.Key)
                    CBMIM.Add(k.Key, top)
                Next
            End If


            ' Impaired Glucose Tolerance 

            ' Diabetes Macro

            series = "SeriesHealthIGTPrev"
            ' Impaired Glucose Tolerance Prevalence (percent) as function of GDP (GDPCP)
            ' This is a json multi-dimensional table with dimensions years
            mstr = "GDP/Capita (PPP 2000) Versus Impaired Glucose Tolerance (2003) Log"
            ' This regression is looked up by its literal title with 2003 built in, not through
            ' getFunctionNameYrOrMstRct with BaseYear. It also runs on raw CGDPPCP, with no Amin
            ' step.
            regProj = cntx.GetRegression(mstr).ToEstimator(CGDPPCP)

            If (cntx.HistoricMode) Then
                ' Impaired Glucose Tolerance Prevalence (percent) at year = Baseyear as function of GDP (GDPCP)
                ' This is a json multi-dimensional table with dimensions years
                yearss = (From yc In cntx.GetYears(series) Select yc Order By yc).ToArray
                vals = cntx.GetDice(series, yearss)

                For Each cr In cntx.Regionalization.Keys
                    top = getClosestYrVal(vals, yearss, cr, cntx.FirstYear, Commons.HistDist)
                    CHLDIABIGT.Add(cr, If(top, regProj(cr)))
                Next
            Else
                ' endogenize value of IGT rate in past given a user-selected slice of past IGT rates
                For Each k In (From s In cntx.GetSlice(series, CShort(offset), policy) Select s.Key, s.Value)
                    top = k.Value
                    If (Not top.HasValue) Then top = regProj(k.Key)
                    CHLDIABIGT.Add(k.Key, top)
                Next
            End If


            series = "SeriesHealthDiabetesPrev"
            ' Diabetes Prevalence (percent) as function of GDP (GDPCP)
            ' This is a json multi-dimensional table with dimensions years
            mstr = "GDP/Capita (PPP 2000) Versus Diabetes Prevalence (2003) Log"
            ' Diabetes prevalence follows the glucose-intolerance pattern exactly, including the
            ' literal-title lookup and the use of raw CGDPPCP.
            regProj = cntx.GetRegression(mstr).ToEstimator(CGDPPCP)

            If (cntx.HistoricMode) Then
                ' Diabetes Prevalence (percent) at year = Baseyear as function of GDP (GDPCP)
                ' This is a json multi-dimensional table with dimensions years
                yearss = (From yc In cntx.GetYears(series) Select yc Order By yc).ToArray
                vals = cntx.GetDice(series, yearss)

                For Each cr In cntx.Regionalization.Keys
                    top = getClosestYrVal(vals, yearss, cr, cntx.FirstYear, Commons.HistDist)
                    CHLDIABPREV.Add(cr, If(top, regProj(cr)))
                Next
            Else
                ' endogenize value of Diabetes prevalence rate in the past given a user-selected slice of past Diabetes prevalence rates
                For Each k In (From s In cntx.GetSlice(series, CShort(offset), policy) Select s.Key, s.Value)
                    top = k.Value
                    If (Not top.HasValue) Then top = regProj(k.Key)
                    CHLDIABPREV.Add(k.Key, top)
                Next
            End If


            ' Smoking Impact on disease in addition to Diabetes Macro
            mstr = "GDP/Capita (PPP 2000) Versus Smoking Impact Male 30 to 44 (" & cntx.BaseYear & ") Log"

            mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
            ' Four male smoking-impact estimators are built here, one per age band. The historic
            ' cohort loop chooses among them by cohort index, and the base branch builds them
            ' again itself.
            regprojage25to44 = cntx.GetRegression(mstr).ToEstimator(CGDPPCP)

            mstr = "GDP/Capita (PPP 2000) Versus Smoking Impact Male 45 to 59 (" & cntx.BaseYear & ") Log"

            mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
            regprojage45to59 = cntx.GetRegression(mstr).ToEstimator(CGDPPCP)


            mstr = "GDP/Capita (PPP 2000) Versus Smoking Impact Male 60 to 69 (" & cntx.BaseYear & ") Log"

            mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
            regprojage60to69 = cntx.GetRegression(mstr).ToEstimator(CGDPPCP)


            mstr = "GDP/Capita (PPP 2000) Versus Smoking Impact Male 70+ (" & cntx.BaseYear & ") Log"

            mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
            regprojage70to100 = cntx.GetRegression(mstr).ToEstimator(CGDPPCP)

            For Each r In cntx.Regionalization.Keys
                ' Each country gets fresh cohort arrays with upper bound NCohorts, so indices 0
                ' through NCohorts are valid and every entry starts as Nothing. The blocks below
                ' fill only some of them.
                CHLSMOKINGIMPMALE.Add(r, New Single?(cntx.NCohorts) {})
                CHLSMOKINGIMPMALEI.Add(r, New Single?(cntx.NCohorts) {})
                CHLSMOKINGIMPFEM.Add(r, New Single?(cntx.NCohorts) {})
                CHLSMOKINGIMPFEMI.Add(r, New Single?(cntx.NCohorts) {})

                CHLDIABETESRRMALE.Add(r, New Single?(cntx.NCohorts) {})
                CHLDIABETESRRFEM.Add(r, New Single?(cntx.NCohorts) {})
            Next


            ' ReDim discards any earlier contents and sizes the region-by-cohort arrays with upper
            ' bounds NR and NCohorts. The table-copy loops near the end read regions 1 to NR.
            ReDim HLSMOKINGIMPMALE(Commons.NR, cntx.NCohorts)
            ReDim HLSMOKINGIMPFEMALE(Commons.NR, cntx.NCohorts)
            ReDim HLDIABETESRRMALE(Commons.NR, cntx.NCohorts)
            ReDim HLDIABETESRRFEMALE(Commons.NR, cntx.NCohorts)


            If (cntx.HistoricMode) Then
                ' Historic male smoking impact walks every cohort. series starts at the 30-to-44
                ' table and switches at cohorts 10, 13 and 15, so cohorts 0 to 9 all read the
                ' 30-to-44 data. GetYears and GetDice run again for each cohort, even when series
                ' has not changed.
                series = "SeriesHealthSmokingImpactMales30to44"
                For k = 0 To cntx.NCohorts
                    Select Case k
                        Case 10
                            series = "SeriesHealthSmokingImpactMales45to59"
                        Case 13
                            series = "SeriesHealthSmokingImpactMales60to69"
                        Case 15
                            series = "SeriesHealthSmokingImpactMales70to100"
                    End Select


                    yearss = (From y As Short In cntx.GetYears(series) Select y Order By y).ToArray
                    vals = cntx.GetDice(series, yearss)

                    For Each r In cntx.Regionalization.Keys
                        top = getClosestYrVal(vals, yearss, r, cntx.FirstYear, Commons.HistDist)

                        ' Missing values depend on the cohort. Below 7 they are 0; 7 to 9 use the
                        ' 30-to-44 fit; 10 to 12 the 45-to-59 fit; 13 and 14 the 60-to-69 fit; 15
                        ' and above the 70+ fit. Each fit is passed through AMAX with 0. For
                        ' example, cohort 11 with no data takes AMAX(regprojage45to59(r), 0).
                        If (top Is Nothing) Then
                            If (k < 7) Then
                                top = 0.0
                            ElseIf (k < 10) Then
                                top = AMAX(regprojage25to44(r), 0)
                            ElseIf (k < 13) Then
                                top = AMAX(regprojage45to59(r), 0)
                            ElseIf (k < 15) Then
                                top = AMAX(regprojage60to69(r), 0)
                            Else
                                top = AMAX(regprojage70to100(r), 0)
                            End If
                        End If
                        CHLSMOKINGIMPMALE(r)(k) = top
                    Next
                Next

                ' The same estimator variables are reused for the female bands, now with Linear
                ' fits. The male values must already be stored in CHLSMOKINGIMPMALE before this
                ' point, and they are.
                mstr = "GDP/Capita (PPP 2000) Versus Smoking Impact Female 30 to 44 (" & cntx.BaseYear & ") Linear"

                mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                regprojage25to44 = cntx.GetRegression(mstr).ToEstimator(CGDPPCP)


                mstr = "GDP/Capita (PPP 2000) Versus Smoking Impact Female 45 to 59 (" & cntx.BaseYear & ") Linear"

                mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                regprojage45to59 = cntx.GetRegression(mstr).ToEstimator(CGDPPCP)


                mstr = "GDP/Capita (PPP 2000) Versus Smoking Impact Female 60 to 69 (" & cntx.BaseYear & ") Linear"

                mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                regprojage60to69 = cntx.GetRegression(mstr).ToEstimator(CGDPPCP)


                mstr = "GDP/Capita (PPP 2000) Versus Smoking Impact Female 70+ (" & cntx.BaseYear & ") Linear"

                mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                regprojage70to100 = cntx.GetRegression(mstr).ToEstimator(CGDPPCP)


                ' This is a json multi-dimensional table with dimensions cohorts
                series = "SeriesHealthSmokingImpactFemales30to44"
                For k = 0 To cntx.NCohorts
                    Select Case k
                        Case 10
                            series = "SeriesHealthSmokingImpactFemales45to59"
                        Case 13
                            series = "SeriesHealthSmokingImpactFemales60to69"
                        Case 15
                            series = "SeriesHealthSmokingImpactFemales70to100"
                    End Select


                    yearss = (From y In cntx.GetYears(series) Select y Order By y).ToArray
                    vals = cntx.GetDice(series, yearss)

                    For Each r In cntx.Regionalization.Keys
                        top = getClosestYrVal(vals, yearss, r, cntx.FirstYear, Commons.HistDist)

                        If (top Is Nothing) Then
                            If (k < 7) Then
                                top = 0.0
                            ElseIf (k < 10) Then
                                top = AMAX(regprojage25to44(r), 0)
                            ElseIf (k < 13) Then
                                top = AMAX(regprojage45to59(r), 0)
                            ElseIf (k < 15) Then
                                top = AMAX(regprojage60to69(r), 0)
                            Else
                                top = AMAX(regprojage70to100(r), 0)
                            End If
                        End If
                        CHLSMOKINGIMPFEM(r)(k) = top
                    Next
                Next

                ' total population cohort weighted average value of smoking impact by region (male and female)
                RegAvgCohorts(CHLSMOKINGIMPMALE, HLSMOKINGIMPMALE, CPOP, "SMOKINGIMPACTMALE", False, cntx)
                ' Both RegAvgCohorts calls run only after every cohort of every country has been
                ' filled. Each receives the country arrays, the target region array, CPOP as
                ' weights, a label and False.
                RegAvgCohorts(CHLSMOKINGIMPFEM, HLSMOKINGIMPFEMALE, CPOP, "SMOKINGIMPACTFEMALE", False, cntx)

                ' Diabetes Relative Risks Male
                series = "SeriesHealthDiabetesRRMales15to29"

                ' relative risk for males age 15 to 29

                For k = 0 To cntx.NCohorts
                    ' Historic diabetes relative risks read a fixed "2000" slice rather than data
                    ' near FirstYear. series switches at cohorts 7, 10, 13, 15 and 17, and the
                    ' Case 14 and Case 16 arms leave it unchanged.
                    Select Case k
                        Case 7
                            series = "SeriesHealthDiabetesRRMales30to44"
                        Case 10
                            series = "SeriesHealthDiabetesRRMales45to59"
                        Case 13
                            series = "SeriesHealthDiabetesRRMales60to69"
                        Case 15
                            series = "SeriesHealthDiabetesRRMales70to79"
                        Case 17
                            series = "SeriesHealthDiabetesRRMales80to100"
                        Case 14
                            ' no change 
                        Case 16
                            ' no change 
                    End Select

                    ' The slice is fetched again for every cohort, even when series is the same as
                    ' for the previous cohort.
                    For Each rr In (From s In cntx.GetSlice(series, "2000") Select s.Key, s.Value)
                        top = rr.Value
                        ' A missing relative risk is 0 for cohorts below 4, and 1 from cohort 4
                        ' on.
                        If Not top.HasValue Then
                            If (k < 4) Then
                                top = 0.0
                            Else
                                top = 1
                            End If
                        End If
                        ' rr.Key comes from the slice, not from Regionalization. A country present
                        ' in the slice but without a cohort array makes this indexer throw.
                        CHLDIABETESRRMALE(rr.Key)(k) = top
                    Next
                Next

                ' diabetes Relative Risks Female

                ' relative risk for females age 15 to 29
                series = "SeriesHealthDiabetesRRFemales15to29"

                For k = 0 To cntx.NCohorts
                    Select Case k
                        Case 7
                            series = "SeriesHealthDiabetesRRFemales30to44"
                        Case 10
                            series = "SeriesHealthDiabetesRRFemales45to59"
                        Case 13
                            series = "SeriesHealthDiabetesRRFemales60to69"
                        Case 15
                            series = "SeriesHealthDiabetesRRFemales70to79"
                        Case 17
                            series = "SeriesHealthDiabetesRRFemales80to100"
                        Case 14
                            ' no change 
                        Case 16
                            ' no change 
                    End Select

                    For Each rr In (From s In cntx.GetSlice(series, "2000") Select s.Key, s.Value)
                        top = rr.Value
                        If Not top.HasValue Then
                            If (k < 4) Then
                                top = 0.0
                            Else
                                top = 1
                            End If
                        End If
                        CHLDIABETESRRFEM(rr.Key)(k) = top
                    Next
                Next

                ' total population cohort weighted average value of diabetes relative risk by region (Male)
                RegAvgCohorts(CHLDIABETESRRMALE, HLDIABETESRRMALE, CPOP, "DIABETESRRMALE", False, cntx)

                ' total population cohort weighted average value of diabetes relative risk by region (female)
                RegAvgCohorts(CHLDIABETESRRFEM, HLDIABETESRRFEMALE, CPOP, "DIABETESRRFEMALE", False, cntx)


                ' HLDIABETESRR is indexed by region, age group and sex column. Groups 1 to 6 take
                ' cohorts 4, 7, 10, 13, 15 and 17; column 1 is male, column 2 female, and column 3
                ' is set to 0. The loop after the If rewrites groups 1 to 6 in both modes, so
                ' clearing group 7 is what only historic mode adds.
                For i As Integer = 1 To Commons.NR
                    HLDIABETESRR(i, 7, 1) = 0.0
                    HLDIABETESRR(i, 7, 2) = 0.0
                    HLDIABETESRR(i, 7, 3) = 0.0
                    For ij = 0 To cntx.NCohorts
                        Select Case ij
                            Case 4
                                HLDIABETESRR(i, 1, 1) = HLDIABETESRRMALE(i, ij)
                                HLDIABETESRR(i, 1, 2) = HLDIABETESRRFEMALE(i, ij)
                                HLDIABETESRR(i, 1, 3) = 0.0
                            Case 7
                                HLDIABETESRR(i, 2, 1) = HLDIABETESRRMALE(i, ij)
                                HLDIABETESRR(i, 2, 2) = HLDIABETESRRFEMALE(i, ij)
                                HLDIABETESRR(i, 2, 3) = 0.0
                            Case 10
                                HLDIABETESRR(i, 3, 1) = HLDIABETESRRMALE(i, ij)
                                HLDIABETESRR(i, 3, 2) = HLDIABETESRRFEMALE(i, ij)
                                HLDIABETESRR(i, 3, 3) = 0.0
                            Case 13
                                HLDIABETESRR(i, 4, 1) = HLDIABETESRRMALE(i, ij)
                                HLDIABETESRR(i, 4, 2) = HLDIABETESRRFEMALE(i, ij)
                                HLDIABETESRR(i, 4, 3) = 0.0
                            Case 15
                                HLDIABETESRR(i, 5, 1) = HLDIABETESRRMALE(i, ij)
                                HLDIABETESRR(i, 5, 2) = HLDIABETESRRFEMALE(i, ij)
                                HLDIABETESRR(i, 5, 3) = 0.0
                            Case 17
                                HLDIABETESRR(i, 6, 1) = HLDIABETESRRMALE(i, ij)
                                HLDIABETESRR(i, 6, 2) = HLDIABETESRRFEMALE(i, ij)
                                HLDIABETESRR(i, 6, 3) = 0.0
                        End Select
                    Next
                Next

            Else
                ' begin to run future years as extension of historical episodes
                'Get typical value from BASEYR as extensions forward
                ' also takes into account of the user's BaseYear 

                Dim mrec As Integer
                ' mrec clamps BaseYear into 2000 to 2030. For example, 2035 gives 2030, 1995 gives
                ' 2000, and 2019 stays 2019.
                If cntx.BaseYear > 2030 Then
                    mrec = 2030
                ElseIf cntx.BaseYear < 2000 Then
                    mrec = 2000
                Else
                    mrec = cntx.BaseYear
                End If

                ' The loop runs exactly once, with yr equal to mrec.
                For yr = mrec To mrec

                    Dim mrec2 As Integer
                    Dim impMale3044, impMale4559, impMale6069, impMale70 As Single?
                    Dim impFem3044, impFem4559, impFem6069, impFem70 As Single?

                    ' mrec2 raises yr to at least 2002 for the slice year. For example, BaseYear
                    ' 1998 gives mrec 2000 and mrec2 2002.
                    If yr < 2002 Then
                        mrec2 = 2002
                    Else
                        mrec2 = yr
                    End If

                    ' These titles match the ones built before the If, so in base mode they yield
                    ' the same male estimators again.
                    mstr = "GDP/Capita (PPP 2000) Versus Smoking Impact Male 30 to 44 (" & cntx.BaseYear & ") Log"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    regprojage25to44 = cntx.GetRegression(mstr).ToEstimator(CGDPPCP)


                    mstr = "GDP/Capita (PPP 2000) Versus Smoking Impact Male 45 to 59 (" & cntx.BaseYear & ") Log"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    regprojage45to59 = cntx.GetRegression(mstr).ToEstimator(CGDPPCP)


                    mstr = "GDP/Capita (PPP 2000) Versus Smoking Impact Male 60 to 69 (" & cntx.BaseYear & ") Log"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    regprojage60to69 = cntx.GetRegression(mstr).ToEstimator(CGDPPCP)

                    mstr = "GDP/Capita (PPP 2000) Versus Smoking Impact Male 70+ (" & cntx.BaseYear & ") Log"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    regprojage70to100 = cntx.GetRegression(mstr).ToEstimator(CGDPPCP)


                    ' This is a json multi-dimensional table with dimensions cohorts 
                    series = "SeriesHealthSmokingImpactMales30to44"
                    ' Each band reads its slice at year mrec2 and writes cohorts 7 to 9 here, then
                    ' 10 to 12, then 13 and 14, then 15 to NCohorts. Cohorts 0 to 6 keep the
                    ' Nothing the arrays started with.
                    For Each j1 In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = j1.Value
                        If Not top.HasValue Then
                            ' The regression fallback is passed through AMAX with 0.1, rather than
                            ' 0 as in historic mode. It is taken only when yr equals BaseYear,
                            ' that is, when the clamp left BaseYear unchanged.
                            If (yr = cntx.BaseYear) Then
                                top = AMAX(regprojage25to44(j1.Key), 0.1)
                                impMale3044 = top
                            Else
                                top = impMale3044
                            End If
                        End If
                        For i1 = 7 To 9
                            CHLSMOKINGIMPMALE(j1.Key)(i1) = top
                            ' CHLSMOKINGIMPMALEI receives the stored regression value, not the
                            ' data value, alongside the main array.
                            CHLSMOKINGIMPMALEI(j1.Key)(i1) = impMale3044
                        Next
                    Next

                    ' This is a json multi-dimensional table with dimensions cohorts 
                    series = "SeriesHealthSmokingImpactMales45to59"
                    For Each j1 In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = j1.Value
                        If Not top.HasValue Then
                            If (yr = cntx.BaseYear) Then
                                top = AMAX(regprojage45to59(j1.Key), 0.1)
                                impMale4559 = top
                            Else
                                top = impMale4559
                            End If
                        End If
                        For i1 = 10 To 12
                            CHLSMOKINGIMPMALE(j1.Key)(i1) = top
                            CHLSMOKINGIMPMALEI(j1.Key)(i1) = impMale4559
                        Next
                    Next

                    ' This is a json multi-dimensional table with dimensions cohorts
                    series = "SeriesHealthSmokingImpactMales60to69"
                    For Each j1 In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = j1.Value
                        If Not top.HasValue Then
                            If (yr = cntx.BaseYear) Then
                                top = AMAX(regprojage60to69(j1.Key), 0.1)
                                impMale6069 = top
                            Else
                                top = impMale6069
                            End If
                        End If
                        For i1 = 13 To 14
                            CHLSMOKINGIMPMALE(j1.Key)(i1) = top
                            CHLSMOKINGIMPMALEI(j1.Key)(i1) = impMale6069
                        Next
                    Next

                    ' This is a json multi-dimensional table with dimensions cohorts
                    series = "SeriesHealthSmokingImpactMales70to100"
                    For Each j1 In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = j1.Value
                        If Not top.HasValue Then
                            If (yr = cntx.BaseYear) Then
                                top = AMAX(regprojage70to100(j1.Key), 0.1)
                                impMale70 = top
                            Else
                                top = impMale70
                            End If
                        End If
                        ' If NCohorts is below 15, this loop runs zero times and the oldest band
                        ' writes nothing.
                        For i1 = 15 To cntx.NCohorts
                            CHLSMOKINGIMPMALE(j1.Key)(i1) = top
                            CHLSMOKINGIMPMALEI(j1.Key)(i1) = impMale70
                        Next
                    Next


                    mstr = "GDP/Capita (PPP 2000) Versus Smoking Impact Female 30 to 44 (" & cntx.BaseYear & ") Linear"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    regprojage25to44 = cntx.GetRegression(mstr).ToEstimator(CGDPPCP)


                    mstr = "GDP/Capita (PPP 2000) Versus Smoking Impact Female 45 to 59 (" & cntx.BaseYear & ") Linear"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    regprojage45to59 = cntx.GetRegression(mstr).ToEstimator(CGDPPCP)


                    mstr = "GDP/Capita (PPP 2000) Versus Smoking Impact Female 60 to 69 (" & cntx.BaseYear & ") Linear"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    regprojage60to69 = cntx.GetRegression(mstr).ToEstimator(CGDPPCP)


                    mstr = "GDP/Capita (PPP 2000) Versus Smoking Impact Female 70+ (" & cntx.BaseYear & ") Linear"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    regprojage70to100 = cntx.GetRegression(mstr).ToEstimator(CGDPPCP)


                    ' This is a json multi-dimensional table with dimensions cohorts
                    series = "SeriesHealthSmokingImpactFemales30to44"
                    For Each j1 In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = j1.Value
                        If Not top.HasValue Then
                            If (yr = cntx.BaseYear) Then
                                top = AMAX(regprojage25to44(j1.Key), 0.1)
                                impFem3044 = top
                            Else
                                top = impFem3044
                            End If
                        End If
                        For i1 = 7 To 9
                            CHLSMOKINGIMPFEM(j1.Key)(i1) = top
                            CHLSMOKINGIMPFEMI(j1.Key)(i1) = impFem3044
                        Next
                    Next

                    ' This is a json multi-dimensional table with dimensions cohorts 
                    series = "SeriesHealthSmokingImpactFemales45to59"
                    For Each j1 In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = j1.Value
                        If Not top.HasValue Then
                            If (yr = cntx.BaseYear) Then
                                top = AMAX(regprojage45to59(j1.Key), 0.1)
                                impFem4559 = top
                            Else
                                top = impFem4559
                            End If
                        End If
                        For i1 = 10 To 12
                            CHLSMOKINGIMPFEM(j1.Key)(i1) = top
                            CHLSMOKINGIMPFEMI(j1.Key)(i1) = impFem4559
                        Next
                    Next

                    ' This is a json multi-dimensional table with dimensions cohorts 
                    series = "SeriesHealthSmokingImpactFemales60to69"
                    For Each j1 In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = j1.Value
                        If Not top.HasValue Then
                            If (yr = cntx.BaseYear) Then
                                top = AMAX(regprojage60to69(j1.Key), 0.1)
                                impFem6069 = top
                            Else
                                top = impFem6069
                            End If
                        End If
                        For i1 = 13 To 14
                            CHLSMOKINGIMPFEM(j1.Key)(i1) = top
                            CHLSMOKINGIMPFEMI(j1.Key)(i1) = impFem6069
                        Next
                    Next

                    series = "SeriesHealthSmokingImpactFemales70to100"
                    For Each j1 In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = j1.Value
                        If Not top.HasValue Then
                            If (yr = cntx.BaseYear) Then
                                top = AMAX(regprojage70to100(j1.Key), 0.1)
                                impFem70 = top
                            Else
                                top = impFem70
                            End If
                        End If
                        For i1 = 15 To cntx.NCohorts
                            CHLSMOKINGIMPFEM(j1.Key)(i1) = top
                            CHLSMOKINGIMPFEMI(j1.Key)(i1) = impFem70
                        Next
                    Next

                    ' total population cohort weighted average value of smoking impact by region (male)
                    RegAvgCohorts(CHLSMOKINGIMPMALE, HLSMOKINGIMPMALE, CPOP, "SMOKINGIMPACTMALE", False, cntx)


                    ' total population cohort weighted average value of smoking impact by region (female)
                    RegAvgCohorts(CHLSMOKINGIMPFEM, HLSMOKINGIMPFEMALE, CPOP, "SMOKINGIMPACTFEMALE", False, cntx)


                    ' Base-mode diabetes relative risks come from the slice at mrec2, with cubic
                    ' BMI fits as the fallback. Males regress on CBMIM and females on CBMIF, and
                    ' each fitted value is passed through AMAX with 1.
                    mstr = "BMI(2005) vs Diabetes RR[2005] Males 15 to 29 Cubic"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    bmif = cntx.GetRegression(mstr).ToEstimator(CBMIM)

                    series = "SeriesHealthDiabetesRRMales15to29"
                    For Each rr In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = rr.Value
                        If Not top.HasValue Then top = AMAX(bmif(rr.Key), 1)
                        ' The 15-to-29 band fills cohorts 4 to 6. Later bands fill 7 to 9, 10 to
                        ' 12, 13 and 14, 15 and 16, and 17 to NCohorts. In base mode, cohorts 0 to
                        ' 3 are left as Nothing.
                        For ij = 4 To 6
                            CHLDIABETESRRMALE(rr.Key)(ij) = top
                        Next
                    Next


                    mstr = "BMI(2005) vs Diabetes RR[2005] Males 30 to 44 Cubic"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    bmif = cntx.GetRegression(mstr).ToEstimator(CBMIM)

                    series = "SeriesHealthDiabetesRRMales30to44"
                    For Each rr In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = rr.Value
                        If Not top.HasValue Then top = AMAX(bmif(rr.Key), 1)
                        For ij = 7 To 9
                            CHLDIABETESRRMALE(rr.Key)(ij) = top
                        Next
                    Next

                    mstr = "BMI(2005) vs Diabetes RR[2005] Males 45 to 59 Cubic"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    bmif = cntx.GetRegression(mstr).ToEstimator(CBMIM)

                    series = "SeriesHealthDiabetesRRMales45to59"
                    For Each rr In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = rr.Value
                        If Not top.HasValue Then top = AMAX(bmif(rr.Key), 1)
                        For ij = 10 To 12
                            CHLDIABETESRRMALE(rr.Key)(ij) = top
                        Next
                    Next

                    mstr = "BMI(2005) vs Diabetes RR[2005] Males 60 to 69 Cubic"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    bmif = cntx.GetRegression(mstr).ToEstimator(CBMIM)

                    series = "SeriesHealthDiabetesRRMales60to69"
                    For Each rr In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = rr.Value
                        If Not top.HasValue Then top = AMAX(bmif(rr.Key), 1)
                        For ij = 13 To 14
                            CHLDIABETESRRMALE(rr.Key)(ij) = top
                        Next
                    Next

                    mstr = "BMI(2005) vs Diabetes RR[2005] Males 70 to 79 Cubic"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    bmif = cntx.GetRegression(mstr).ToEstimator(CBMIM)

                    series = "SeriesHealthDiabetesRRMales70to79"
                    For Each rr In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = rr.Value
                        If Not top.HasValue Then top = AMAX(bmif(rr.Key), 1)
                        For ij = 15 To 16
                            CHLDIABETESRRMALE(rr.Key)(ij) = top
                        Next
                    Next

                    mstr = "BMI(2005) vs Diabetes RR[2005] Males 80+ Cubic"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    bmif = cntx.GetRegression(mstr).ToEstimator(CBMIM)

                    series = "SeriesHealthDiabetesRRMales80to100"
                    For Each rr In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = rr.Value
                        If Not top.HasValue Then top = AMAX(bmif(rr.Key), 1)
                        ' If NCohorts is below 17, this range is empty and the 80+ value is never
                        ' stored.
                        For ij = 17 To cntx.NCohorts
                            CHLDIABETESRRMALE(rr.Key)(ij) = top
                        Next
                    Next

                    mstr = "BMI(2005) vs Diabetes RR[2005] Females 15 to 29 Cubic"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    bmif = cntx.GetRegression(mstr).ToEstimator(CBMIF)

                    series = "SeriesHealthDiabetesRRFemales15to29"
                    For Each rr In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = rr.Value
                        If Not top.HasValue Then top = AMAX(bmif(rr.Key), 1)
                        For ij = 4 To 6
                            CHLDIABETESRRFEM(rr.Key)(ij) = top
                        Next
                    Next

                    mstr = "BMI(2005) vs Diabetes RR[2005] Females 30 to 44 Cubic"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    bmif = cntx.GetRegression(mstr).ToEstimator(CBMIF)

                    series = "SeriesHealthDiabetesRRFemales30to44"
                    For Each rr In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = rr.Value
                        If Not top.HasValue Then top = AMAX(bmif(rr.Key), 1)
                        For ij = 7 To 9
                            CHLDIABETESRRFEM(rr.Key)(ij) = top
                        Next
                    Next

                    mstr = "BMI(2005) vs Diabetes RR[2005] Females 45 to 59 Cubic"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    bmif = cntx.GetRegression(mstr).ToEstimator(CBMIF)

                    series = "SeriesHealthDiabetesRRFemales45to59"
                    For Each rr In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = rr.Value
                        If Not top.HasValue Then top = AMAX(bmif(rr.Key), 1)
                        For ij = 10 To 12
                            CHLDIABETESRRFEM(rr.Key)(ij) = top
                        Next
                    Next

                    mstr = "BMI(2005) vs Diabetes RR[2005] Females 60 to 69 Cubic"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    bmif = cntx.GetRegression(mstr).ToEstimator(CBMIF)

                    series = "SeriesHealthDiabetesRRFemales60to69"
                    For Each rr In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = rr.Value
                        If Not top.HasValue Then top = AMAX(bmif(rr.Key), 1)
                        For ij = 13 To 14
                            CHLDIABETESRRFEM(rr.Key)(ij) = top
                        Next
                    Next

                    mstr = "BMI(2005) vs Diabetes RR[2005] Females 70 to 79 Cubic"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    bmif = cntx.GetRegression(mstr).ToEstimator(CBMIF)

                    series = "SeriesHealthDiabetesRRFemales70to79"
                    For Each rr In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = rr.Value
                        If Not top.HasValue Then top = AMAX(bmif(rr.Key), 1)
                        For ij = 15 To 16
                            CHLDIABETESRRFEM(rr.Key)(ij) = top
                        Next
                    Next

                    mstr = "BMI(2005) vs Diabetes RR[2005] Females 80+ Cubic"

                    mstr = getFunctionNameYrOrMstRct(mstr, cntx.BaseYear, cntx)
                    bmif = cntx.GetRegression(mstr).ToEstimator(CBMIF)

                    series = "SeriesHealthDiabetesRRFemales80to100"
                    For Each rr In (From s In cntx.GetSlice(series, CStr(mrec2)) Select s.Key, s.Value)
                        top = rr.Value
                        If Not top.HasValue Then top = AMAX(bmif(rr.Key), 1)
                        For ij = 17 To cntx.NCohorts
                            CHLDIABETESRRFEM(rr.Key)(ij) = top
                        Next
                    Next

                    ' total population cohort weighted average value of diabetes relative risk by region (Male)
                    RegAvgCohorts(CHLDIABETESRRMALE, HLDIABETESRRMALE, CPOP, "DIABETESRRMALE", False, cntx)

                    ' total population cohort weighted average value of diabetes relative risk by region (female)
                    RegAvgCohorts(CHLDIABETESRRFEM, HLDIABETESRRFEMALE, CPOP, "DIABETESRRFEMALE", False, cntx)


                    ' end of base year range of loop
                Next


            End If

            ' Both modes then copy smoking impact into HLSMOKINGIMP by region, age group and sex.
            ' Groups 1 to 4 take cohorts 7, 10, 13 and 15, and group 5 and column 3 are set to 0.
            ' Only the first cohort of each band is read.
            For r = 1 To Commons.NR
                HLSMOKINGIMP(r, 5, 1) = 0.0
                HLSMOKINGIMP(r, 5, 2) = 0.0
                HLSMOKINGIMP(r, 5, 3) = 0.0
                ' Only the listed Case values act; the other cohorts between 7 and 15 pass
                ' through. Cohort 15 is read from arrays whose upper bound is NCohorts, so
                ' NCohorts must be at least 15.
                For k = 7 To 15
                    Select Case k
                        Case 7
                            HLSMOKINGIMP(r, 1, 1) = HLSMOKINGIMPMALE(r, k)
                            HLSMOKINGIMP(r, 1, 2) = HLSMOKINGIMPFEMALE(r, k)
                            HLSMOKINGIMP(r, 1, 3) = 0.0
                        Case 10
                            HLSMOKINGIMP(r, 2, 1) = HLSMOKINGIMPMALE(r, k)
                            HLSMOKINGIMP(r, 2, 2) = HLSMOKINGIMPFEMALE(r, k)
                            HLSMOKINGIMP(r, 2, 3) = 0.0
                        Case 13
                            HLSMOKINGIMP(r, 3, 1) = HLSMOKINGIMPMALE(r, k)
                            HLSMOKINGIMP(r, 3, 2) = HLSMOKINGIMPFEMALE(r, k)
                            HLSMOKINGIMP(r, 3, 3) = 0.0
                        Case 15
                            HLSMOKINGIMP(r, 4, 1) = HLSMOKINGIMPMALE(r, k)
                            HLSMOKINGIMP(r, 4, 2) = HLSMOKINGIMPFEMALE(r, k)
                            HLSMOKINGIMP(r, 4, 3) = 0.0
                    End Select
                Next
            Next
            ' The same copy is made for diabetes relative risk: groups 1 to 6 come from cohorts 4,
            ' 7, 10, 13, 15 and 17. Group 6 is set to 0 first and is then overwritten by cohort
            ' 17.
            For r = 1 To Commons.NR
                HLDIABETESRR(r, 6, 1) = 0.0
                HLDIABETESRR(r, 6, 2) = 0.0
                HLDIABETESRR(r, 6, 3) = 0.0
                ' The loop ends at 17 whatever NCohorts is, so the region arrays need NCohorts of
                ' at least 17 for the Case 17 read to stay in bounds.
                For k = 4 To 17
                    Select Case k
                        Case 4
                            HLDIABETESRR(r, 1, 1) = HLDIABETESRRMALE(r, k)
                            HLDIABETESRR(r, 1, 2) = HLDIABETESRRFEMALE(r, k)
                            HLDIABETESRR(r, 1, 3) = 0.0
                        Case 7
                            HLDIABETESRR(r, 2, 1) = HLDIABETESRRMALE(r, k)
                            HLDIABETESRR(r, 2, 2) = HLDIABETESRRFEMALE(r, k)
                            HLDIABETESRR(r, 2, 3) = 0.0
                        Case 10
                            HLDIABETESRR(r, 3, 1) = HLDIABETESRRMALE(r, k)
                            HLDIABETESRR(r, 3, 2) = HLDIABETESRRFEMALE(r, k)
                            HLDIABETESRR(r, 3, 3) = 0.0
                        Case 13
                            HLDIABETESRR(r, 4, 1) = HLDIABETESRRMALE(r, k)
                            HLDIABETESRR(r, 4, 2) = HLDIABETESRRFEMALE(r, k)
                            HLDIABETESRR(r, 4, 3) = 0.0
                        Case 15
                            HLDIABETESRR(r, 5, 1) = HLDIABETESRRMALE(r, k)
                            HLDIABETESRR(r, 5, 2) = HLDIABETESRRFEMALE(r, k)
                            HLDIABETESRR(r, 5, 3) = 0.0
                        Case 17
                            HLDIABETESRR(r, 6, 1) = HLDIABETESRRMALE(r, k)
                            HLDIABETESRR(r, 6, 2) = HLDIABETESRRFEMALE(r, k)
                            HLDIABETESRR(r, 6, 3) = 0.0
                    End Select
                Next

            Next


            ' calculate GDP per capita

            ' WHO indicator for low GDP - independent of time frame - use "2002"
            ' This is a json multi-dimensional table with dimensions regions
            Dim gdpCP2000 As IDictionary(Of String, Single?) = cntx.GetSlice("SeriesGDP" & Commons.ConstantDollarsYear.ToString & "PCPPP", "2002")
            ' The low-GDP test uses "2002" slices whatever the run year. The GDP series names are
            ' built from Commons.ConstantDollarsYear, so that setting decides which series are
            ' read.
            Dim gdp2000 = cntx.GetSlice("SeriesGDP" & Commons.ConstantDollarsYear.ToString, "2002")
            Dim pop2000 = cntx.GetSlice("SeriesPopulation", "2002")
            Dim gdpPerCap2000 = New Dictionary(Of String, Single?)
            For Each k In gdp2000
                ' Per-capita GDP is each country's GDP divided by its population. pop2000 must
                ' contain every GDP key, or the indexer throws. A Nothing on either side gives
                ' Nothing.
                gdpPerCap2000.Add(k.Key, (k.Value / pop2000(k.Key)))
            Next


            ' The GDPCP converter

            mstr = "GDP/Capita Versus GDP/Capita at Purchasing Power Parity (2000) Power Function"
            ' regProj1 maps nominal GDP per capita onto a PPP-scale estimate. It is used only for
            ' countries with no PPP figure in gdpCP2000.
            regProj1 = cntx.GetRegression(mstr).ToEstimator(gdpPerCap2000)
            Dim cc As String
            Using fts As IFsContext = New IFsContext()
                For Each h In fts.HealthWHOLowGDPModel
                    ' The scan ends at the first row that equals DBNull.Value.
                    If (h Is DBNull.Value) Then Exit For

                    cc = h.Country
                    ' Null codes become -1 first. Rows already coded 1 keep that code, and every
                    ' other row is recoded below.
                    If Not h.Code.HasValue Then h.Code = -1
                    If Not (h.Code = 1) Then
                        If (gdpCP2000.ContainsKey(cc) AndAlso gdpCP2000(cc).HasValue) Then
                            ' With a PPP figure, a value below 3000 gives code 2 and anything else
                            ' gives 0. For example, 2500 gives 2 and 4000 gives 0.
                            If (gdpCP2000(cc) < 3000) Then
                                h.Code = 2
                            Else
                                h.Code = 0
                            End If
                        ElseIf (gdp2000.ContainsKey(cc) AndAlso gdp2000(cc).HasValue AndAlso pop2000(cc).HasValue) Then
                            'Convert cc's GDP/Capita to GDP/Capita at PPP
                            If (regProj1(cc) < 3) Then
                                ' The converted estimate is compared with 3, not 3000. When a
                                ' country has neither a PPP nor a nominal figure, its code becomes
                                ' -1.
                                h.Code = 2
                            Else
                                h.Code = 0
                            End If
                        Else
                            h.Code = -1
                        End If
                    End If
                Next
                ' All code changes are written back in a single save after the scan, before the
                ' context is disposed.
                fts.SaveChanges(True)
            End Using

            ' Severe wasting (SAM share of child malnutrition)
            historic = cntx.GetSlice("SeriesSevereWasting", "Earliest")
            ' known is the BaseYear slice with MostRecent coalescing. Base mode indexes it for
            ' every Regionalization key with no ContainsKey check, so it must contain each one.
            known = cntx.GetSlice("SeriesSevereWasting", cntx.BaseYear, CoalescePolicy.MostRecent)
            newSeries = "SeriesSevereWasting"
            years = (From i1 In cntx.GetYears(newSeries) Select i1 Order By i1).ToArray
            vals = cntx.GetDice(newSeries, years)


            ' Severe wasting is stored for every region in both modes. The fallback below applies
            ' whenever neither the year search nor the slice gives a value.
            For Each r In cntx.Regionalization.Keys
                Dim val As Single?
                If cntx.HistoricMode Then
                    val = getClosestYrVal(vals, years, r, cntx.FirstYear, Commons.HistDist)
                Else
                    val = known(r)
                End If
                If Not val.HasValue Then
                    ' Without data, poor sanitation (below 0.5) gives a flat 0.01. Otherwise a
                    ' logistic curve on education, corruption and war magnitude is used.
                    If CSANITATION1(r) < 0.5 Then
                        val = 0.01
                    Else
                        ' Amin with 709 keeps the exponent at or below 709, the largest whole
                        ' number Math.Exp can take without overflowing to infinity. Example:
                        ' education 8, corruption 3 and war 0 give expo = -2.455 - 0.824 - 0.918 =
                        ' -4.197, e^expo ≈ 0.01504, and val ≈ 100 × 0.01504 / 1.01504 ≈ 1.48.
                        Dim expo As Double? = Amin((-2.455 - 0.103 * CEDYRSAGE25T(r)) - (0.306 * CGovCorrupt(r)) + (0.114 * CSFINTLWARMAG(r)), 709)
                        val = (100 * Math.Exp(expo) / (1 + (Math.Exp(expo))))
                    End If
                End If

                ' Severe wasting is capped at 91% of child malnutrition. For example, CMALNCHP 1.2
                ' caps 1.48 at 1.092. If CMALNCHP is Nothing, the comparison yields Nothing and no
                ' cap is applied.
                If (val > CMALNCHP(r) * 0.91) Then val = CMALNCHP(r) * 0.91

                ' Negative values are raised to 0, so the stored share is never below zero.
                If (val < 0) Then val = 0.0

                CMALNCHPSAM.Add(r, val)
            Next r

            ' share of SAM cases averted
            historic = cntx.GetSlice("SeriesMalnChilSAMCuredAdmission", "Earliest")
            known = cntx.GetSlice("SeriesMalnChilSAMCuredAdmission", cntx.BaseYear, CoalescePolicy.MostRecent)
            newSeries = "SeriesMalnChilSAMCuredAdmission"
            years = (From yr In cntx.GetYears(newSeries) Select yr Order By yr).ToArray
            vals = cntx.GetDice(newSeries, years)


            For Each r In cntx.Regionalization.Keys
                Dim val As Single?
                If cntx.HistoricMode Then
                    ' Historic mode first checks that the Earliest slice has the country, and only
                    ' then searches the years. Base mode checks known with ContainsKey, so absent
                    ' countries fall to the default instead of throwing.
                    val = If(historic.ContainsKey(r), getClosestYrVal(vals, years, r, cntx.FirstYear, Commons.HistDist), Nothing)
                Else
                    val = If(known.ContainsKey(r), known(r), Nothing)
                End If
                ' A missing share defaults to 67, then is kept within 0 to 100. For example, 120
                ' becomes 100 and -5 becomes 0.
                If (Not val.HasValue) Then val = 67.0
                If (val > 100) Then val = 100.0
                If (val < 0) Then val = 0.0
                CSAMAVERTED.Add(r, val)
            Next r


            ' Child mortality from the under-5 mortality rate
            ' an under-5 mortality rate per 1000 ... defined as number of under 5 deaths per population under 5 
            ' The series was renamed from SeriesCHILDDTHR to SeriesChildMortalityNumber

            ' This is a json multi-dimensional table with dimensions years
            historic = cntx.GetSlice("SeriesUnder5MortRateIHME", "Earliest")
            known = cntx.GetSlice("SeriesUnder5MortRateIHME", cntx.BaseYear, CoalescePolicy.MostRecent)
            newSeries = "SeriesUnder5MortRateIHME"
            years = (From yr In cntx.GetYears(newSeries) Select yr Order By yr).ToArray
            vals = cntx.GetDice(newSeries, years)

            For Each r In cntx.Regionalization.Keys
                Dim val As Single?
                If (cntx.HistoricMode) Then
                    val = If(historic.ContainsKey(r), getClosestYrVal(vals, years, r, cntx.FirstYear, Commons.HistDist), Nothing)
                Else
                    val = If(known.ContainsKey(r), known(r), Nothing)
                End If
                ' Missing under-5 mortality becomes 0. Results go to CCHILDTHR; CHILDDTHR, created
                ' above, is not written in this method.
                If (Not val.HasValue) Then val = 0.0
                CCHILDTHR.Add(r, val)
            Next
            ' Set only after every step has succeeded, which is what lets the guard at the top
            ' skip later calls.
            processed = True


        End Sub
    End Class

End Module
