' Builds one cached table of country-level PM2.5 values and turns it into population-weighted
' regional averages. The first Regionalize call runs PreProcess, which fetches population, GDP per
' capita and education series and fills CENVPM2PT5 from the WDI slice. Outside historic mode,
' countries missing that value get a modelled estimate scaled by a per-country factor. Later calls
' reuse the cached dictionaries, and every series other than ENVPM2PT5 regionalizes from all-null
' data.
Imports IFs.Data

Friend Class CENVPM2PT5Aggregator
    Inherits Commons.DefaultSumAggregator

    ''' <summary>
    ''' Set once PreProcess has finished, so the fetches and estimation run only once per aggregator
    ''' instance.
    ''' </summary>
    Private Property processed As Boolean
    Private Property weightSeries As IDictionary(Of String, Single?)
    Private Property GDPPCP As IDictionary(Of String, Single?)
    Private Property EDYRSAGE25T As IDictionary(Of String, Single?)
    Private Property CENVPM2PT5 As IDictionary(Of String, Single?)


    Private Sub PreProcess(ByVal cntx As IRebuildFacade)
        If (processed) Then Return
        ' Opens the progress file in append mode, adding one line per run without overwriting
        ' earlier messages.
        Dim writer As New IO.StreamWriter(cntx.PutFdrvRun & "progress.txt", True)
        writer.WriteLine("Processing Data on Environment - Please Wait")
        writer.Close()

        weightSeries = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP")
        GDPPCP = cntx.Fetch(Of IDictionary(Of String, Single?))("CGDPPCP")
        EDYRSAGE25T = cntx.Fetch(Of IDictionary(Of String, Single?))("CEDYRSAGE25T")
        CENVPM2PT5 = New Dictionary(Of String, Single?)

        ' Per-country multiplier for estimated values: 0.5 for "WB Developing Economies" members,
        ' 0.73 for "Europe" members, and 0.65 for every other regionalized country.
        Dim hidden As New Dictionary(Of String, Single)
        Dim e As Single?

        Dim wbde As GroupIDNewFull
        Dim subSaharanAfricaData As GroupIDNewFull

        Using Context As New IFsContext
            wbde = (From g As GroupIDNewFull In Context.GroupIDNewFull Where g.GroupName = "WB Developing Economies").Single()
            Context.Entry(wbde).Collection(Of GroupingFull)(Function(g As GroupIDNewFull) g.Regions).Load()
            subSaharanAfricaData = (From g As GroupIDNewFull In Context.GroupIDNewFull Where g.GroupName = "Europe").Single()
            Context.Entry(subSaharanAfricaData).Collection(Of GroupingFull)(Function(g As GroupIDNewFull) g.Regions).Load()

            For Each g In wbde.Regions
                For Each r In (From s In cntx.Regionalization Where s.Value = g.RegionId)
                    hidden.Add(r.Key, 0.5)
                Next
            Next

            ' Runs after the developing-economies loop, so 0.73 replaces 0.5 for a country in both
            ' groups.
            For Each g In subSaharanAfricaData.Regions
                For Each r In (From s In cntx.Regionalization Where s.Value = g.RegionId)
                    If Not hidden.ContainsKey(r.Key) Then
                        hidden.Add(r.Key, 0.73)
                    Else
                        hidden(r.Key) = 0.73
                    End If
                Next
            Next

            For Each k In cntx.Regionalization.Keys
                If Not hidden.ContainsKey(k) Then
                    hidden.Add(k, 0.65)
                End If
            Next
        End Using

        If cntx.HistoricMode Then
            ' In historic mode nothing is estimated, and GetValueOrDefault turns missing values
            ' into 0.
            For Each b In (From s In cntx.GetSlice("SeriesEnvPMWDI", cntx.FirstYear, Policy)
                           Select s.Key, Value = s.Value.GetValueOrDefault())
                CENVPM2PT5.Add(b.Key, b.Value)
            Next
        Else

            For Each b In (From s In cntx.GetSlice("SeriesEnvPMWDI", cntx.FirstYear, Policy)
                           Select s.Key, s.Value)
                CENVPM2PT5.Add(b.Key, b.Value)
            Next

            ' Each regionalization key is looked up in CENVPM2PT5, so the slice must contain every
            ' one of them.
            For Each pc In cntx.Regionalization.Keys
                If CENVPM2PT5(pc) Is Nothing Then
                    Dim geoMean As Double = 4.8929
                    Dim coefGDP As Double = 0.2145
                    Dim gdp As Double = geoMean + coefGDP * Math.Log(GDPPCP(pc))
                    Dim coefGDPSq As Double = 0.0995
                    Dim diff As Double = gdp - (coefGDPSq * Math.Log(GDPPCP(pc)) ^ 2)
                    Dim educt As Double = 0.451
                    Const time As Double = 0.0181
                    ' e = exp(4.8929 + 0.2145·ln g − 0.0995·(ln g)² − 0.451·ln edu −
                    ' 0.0181·(FirstYear − 1989)), where ^ binds before *. With g = 1, edu = 1 and
                    ' FirstYear 1989 this gives about 133.3, or about 86.7 after the 0.65 factor.
                    e = Math.Exp(diff - educt * Math.Log(EDYRSAGE25T(pc)) - time * (cntx.FirstYear - 1989))
                    CENVPM2PT5(pc) = e * hidden(pc)
                End If

            Next
        End If


        processed = True

        Return
    End Sub

    Public Overrides Function Regionalize(ByVal seriesName As String, ByVal cntx As IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Integer, Single?))
        PreProcess(cntx)

        Dim estimator = cntx.GetEstimator(seriesName)
        Dim data As IDictionary(Of String, Single?)

        Select Case seriesName
            Case "ENVPM2PT5"
                data = CENVPM2PT5
            Case Else
                data = New Dictionary(Of String, Single?)
                For Each pc In cntx.Regionalization.Keys
                    data.Add(pc, Nothing)
                Next
        End Select

        ' Inner joins drop countries missing from the regionalization or the CPOP weights.
        Dim regionedData = From s In data
                           Join r In cntx.Regionalization On s.Key Equals r.Key
                           Join w In weightSeries On s.Key Equals w.Key
                           Group Value = s.Value, Weight = w.Value By RegionId = r.Value
                           Into Entries = Group, TotalWeight = Sum(Weight)


        ' Nulls are skipped in the numerator but their weights stay in TotalWeight. With A = null
        ' (weight 2) and B = 20 (weight 1), the result is 20/3. When every value is null the sum
        ' is 0, so the region gets 0.
        Dim result =
            (regionedData.ToDictionary(Function(grp) grp.RegionId, Function(grp) grp.Entries.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight))

        Return result
    End Function
End Class
