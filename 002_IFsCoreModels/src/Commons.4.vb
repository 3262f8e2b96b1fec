' Loads age-cohort population values by sex and region from the database, rescales cohort splits
' so they add up to a target population, and builds regional cohort rows by summing the country
' rows assigned to each region. ReadPopCohortDist fills a cohort × region × sex array (sex 1 male,
' 2 female) and per-region male and female totals from either the historic or the current tables.
' The AdjustCohPop overloads take such splits, keyed by country name, by region id or by array
' index, and scale every male and female cohort by one shared factor. RegDistribution reads
' country cohort rows and stages one new regional row per region in an EF Core DbSet.
Imports IFs.Data
Imports Microsoft.EntityFrameworkCore

Imports NLog

Partial Public Module Commons

#Region "Population Subroutines"

    ''' <summary>
    ''' Turns each stored cohort value into thousands (value / 1000, narrowed to Single, rounded to
    ''' six places) and adds those same rounded values into the region's total, so POPMale(r) and
    ''' POPFemale(r) equal the sum of the array entries just written. For example, cohorts of 1500
    ''' and 2500 give 1.5 and 2.5 and a total of 4. Regions or cohorts with no row keep whatever the
    ''' arrays already held.
    ''' </summary>
    Friend Sub ReadPopCohortDist(ByRef agedst(,,) As Double, ByRef cntx As IForecastContext, ByRef db As IFs2Context, ByRef POPMale() As Double, ByRef POPFemale() As Double)

        Dim VarTmp As Double?
        Dim i As Integer ' Cohort ID
        Dim r As Integer ' REGObj ID

        ' Declared variables
        Dim CohtPop As Double ' The total pop of varReg for the Male side


        If cntx.HistoricMode Then
            For Each item In db.PopAgeCohortRegionMaleHist
                CohtPop = 0
                r = item.RegionId
                For Each dd In item.Cohorts
                    VarTmp = dd.Value
                    ' A missing value becomes 0.001 before the division, so it is stored as
                    ' 0.000001, not zero.
                    If VarTmp Is Nothing Then VarTmp = 0.001
                    ' The cohort index is the key text after removing "Cohort", so "Cohort7"
                    ' writes agedst(7, r, 1); the remainder must parse as an integer or CInt
                    ' throws.
                    i = CInt(dd.Key.Replace("Cohort", ""))
                    ' Only the historic rows skip cohort keys above NCohorts.
                    If i > NCohorts Then
                        Continue For
                    Else
                        agedst(i, r, 1) = Math.Round(CSng(VarTmp / 1000), 6)
                        CohtPop = CohtPop + agedst(i, r, 1)
                    End If
                Next

                ' The total is reset for each row, so a region that appears in two rows keeps only
                ' the later row's total.
                POPMale(r) = CohtPop
            Next

            For Each item In db.PopAgeCohortRegionFemaleHist
                CohtPop = 0
                r = item.RegionId
                For Each dd In item.Cohorts
                    VarTmp = dd.Value
                    If VarTmp Is Nothing Then VarTmp = 0.001
                    i = CInt(dd.Key.Replace("Cohort", ""))
                    If i > NCohorts Then
                        Continue For
                    Else
                        agedst(i, r, 2) = Math.Round(CSng(VarTmp / 1000), 6)
                        CohtPop = CohtPop + agedst(i, r, 2)
                    End If
                Next

                POPFemale(r) = CohtPop
            Next
        Else
            ' Unlike the historic branch, the current tables do not filter cohort keys, so every
            ' parsed index is written and must lie within the first dimension of agedst.
            For Each item In db.PopAgeCohortRegionMale
                CohtPop = 0
                r = item.RegionId
                For Each dd In item.Cohorts

                    VarTmp = dd.Value
                    If VarTmp Is Nothing Then VarTmp = 0.001
                    i = CInt(dd.Key.Replace("Cohort", ""))
                    agedst(i, r, 1) = Math.Round(CSng(VarTmp / 1000), 6)
                    CohtPop = CohtPop + agedst(i, r, 1)
                Next

                POPMale(r) = CohtPop
            Next

            For Each item In db.PopAgeCohortRegionFemale
                CohtPop = 0
                r = item.RegionId
                For Each dd In item.Cohorts

                    VarTmp = dd.Value
                    If VarTmp Is Nothing Then VarTmp = 0.001
                    i = CInt(dd.Key.Replace("Cohort", ""))
                    agedst(i, r, 2) = Math.Round(CSng(VarTmp / 1000), 6)
                    CohtPop = CohtPop + agedst(i, r, 2)
                Next

                POPFemale(r) = CohtPop
            Next
        End If

    End Sub

    ''' <summary>
    ''' Scales one country's male and female cohorts by CPOP(sCtry) divided by the sum over both
    ''' sexes, so their combined total becomes the target while the shares are kept. For example,
    ''' male 2 and 3 and female 5 sum to 10; with a target of 20 each value doubles to 4, 6 and 10.
    ''' Both sums are taken before any value changes, so both sexes use the same factor.
    ''' </summary>
    Friend Sub AdjustCohPop(ByRef cagedstM As Dictionary(Of String, Dictionary(Of String, Single?)), ByRef cagedstF As Dictionary(Of String, Dictionary(Of String, Single?)), ByRef CPOP As IDictionary(Of String, Single?), ByVal sCtry As String, ByRef cntx As IRebuildFacade)

        Dim PopTot As Single = 0.0 ' The total pop of varReg
        Dim TmpPop As Single ' Temp variable for the population
        Dim item As KeyValuePair(Of String, Single?)
        Dim tmpID As Integer

        For Each item In cagedstM.Item(sCtry)
            PopTot = PopTot + CSng(item.Value)
        Next

        For Each item In cagedstF.Item(sCtry)
            PopTot = PopTot + CSng(item.Value)
        Next

        ' The index-based loop writes back through the key, so the dictionary is not changed while
        ' a For Each enumerator over it is open.
        For tmpID = 0 To cagedstM.Item(sCtry).Count - 1
            item = cagedstM.Item(sCtry).ElementAt(tmpID)
            TmpPop = CSng(item.Value)
            ' CPOP holds Single?, so a missing target makes the lifted arithmetic store Nothing
            ' for each cohort.
            cagedstM.Item(sCtry).Item(item.Key) = TmpPop * CPOP(sCtry) / PopTot
        Next


        For tmpID = 0 To cagedstF.Item(sCtry).Count - 1
            item = cagedstF.Item(sCtry).ElementAt(tmpID)
            TmpPop = CSng(item.Value)
            cagedstF.Item(sCtry).Item(item.Key) = TmpPop * CPOP(sCtry) / PopTot
        Next

    End Sub
    ''' <summary>
    ''' Same rescaling as the country overload, but the region id R is turned into the country-name
    ''' key through the dimension-1 bucket list and the target comes from POP(R); that name must be
    ''' a key in both dictionaries.
    ''' </summary>
    Friend Sub AdjustCohPop(ByRef agedstM As Dictionary(Of String, Dictionary(Of String, Single?)), ByRef agedstF As Dictionary(Of String, Dictionary(Of String, Single?)), ByRef POP As IDictionary(Of Integer, Single?), ByVal R As Integer, ByRef cntx As IRebuildFacade)

        Dim sCtrNm As String = cntx.GetDimension(1).Buckets(CShort(R))
        Dim PopTot As Single = 0.0 ' The total pop of varReg
        Dim TmpPop As Single ' Temp variable for the population
        Dim item As KeyValuePair(Of String, Single?)
        Dim tmpID As Integer

        For Each item In agedstM.Item(sCtrNm)
            PopTot = PopTot + CSng(item.Value)
        Next

        For Each item In agedstF.Item(sCtrNm)
            PopTot = PopTot + CSng(item.Value)
        Next

        For tmpID = 0 To agedstM.Item(sCtrNm).Count - 1
            item = agedstM.Item(sCtrNm).ElementAt(tmpID)
            TmpPop = CSng(item.Value)
            agedstM.Item(sCtrNm).Item(item.Key) = TmpPop * POP(R) / PopTot
        Next

        For tmpID = 0 To agedstF.Item(sCtrNm).Count - 1
            item = agedstF.Item(sCtrNm).ElementAt(tmpID)
            TmpPop = CSng(item.Value)
            agedstF.Item(sCtrNm).Item(item.Key) = TmpPop * POP(R) / PopTot
        Next

    End Sub

    ''' <summary>
    ''' Array form of the rescaling in double precision: sums both sexes of region R over cohorts 1
    ''' to NCohorts and multiplies each by POP(R) / total. Index 0 of the first dimension is neither
    ''' counted nor scaled. A zero total makes the Double division yield infinity or NaN rather than
    ''' throw.
    ''' </summary>
    Friend Sub AdjustCohPop(ByRef agedst(,,) As Double, ByRef POP() As Single, ByVal R As Integer)

        Dim PopTot As Double = 0.0 ' The total pop of varReg
        Dim TmpPop As Double ' Temp variable for the population

        For i As Integer = 1 To NCohorts
            PopTot = PopTot + agedst(i, R, 1) + agedst(i, R, 2)
        Next

        For i As Integer = 1 To NCohorts
            TmpPop = agedst(i, R, 1)
            agedst(i, R, 1) = TmpPop * POP(R) / PopTot
            TmpPop = agedst(i, R, 2)
            agedst(i, R, 2) = TmpPop * POP(R) / PopTot
        Next

    End Sub


#End Region

#Region "Regions"
    ' Determines the Cohort distribution for each of the regions based on country
    ' cohort distribution.  As more data becomes available, this is likely to be
    ' revised and each region will have their own cohort distribution.
    Friend Sub RegDistribution(Of T As {ICohortRegion, CohortRegion, New})(ByVal VarCtry As IEnumerable(Of CohortCountry), ByVal cntx As IRebuildFacade, ByVal VarReg As DbSet(Of T))

        'http://stackoverflow.com/questions/10245999/ienumerable-to-dictionary-with-linq
        'some of the cohort countries have values of zero.  We may need to revisit that
        Dim TmpCohorts As Dictionary(Of String, Dictionary(Of String, Double?)) = New Dictionary(Of String, Dictionary(Of String, Double?))
        Dim VarTmp As Double?
        Dim tmpDct As Dictionary(Of String, Double?)
        Dim CohortKey As String ' Cohort key
        Dim i As Integer ' Cohort ID
        Dim r As Integer ' REGObj ID
        Dim part As T


        ' Builds a lookup from country name to its cohort values; a missing value becomes 0.001
        ' and every value passes through AMAX with 0.001. A country name appearing twice makes
        ' Dictionary.Add throw.
        For Each item In VarCtry
            TmpCohorts.Add(item.CountryName, New Dictionary(Of String, Double?))
            For Each dd In item.Cohorts
                VarTmp = dd.Value
                If VarTmp Is Nothing Then VarTmp = 0.001
                TmpCohorts(item.CountryName).Add(dd.Key, AMAX(VarTmp, 0.001F))
            Next
        Next

        ' Region ids run from 1 to the dimension-1 bucket count; every country whose
        ' Regionalization value equals r contributes, and each such country must be in VarCtry or
        ' the TmpCohorts lookup throws.
        For r = 1 To cntx.GetDimension(1).Buckets.Count
            tmpDct = New Dictionary(Of String, Double?)
            ' Adds up all of the cohorts
            For Each zz In (From z In cntx.Regionalization Where z.Value = r)
                For i = 0 To cntx.NCohorts
                    CohortKey = "Cohort" & i.ToString
                    ' The first country to reach a key seeds it (0.001 when that country lacks the
                    ' key); later countries add only when they have it. For example, with
                    ' countries A and B in one region, A lacking Cohort3 and B having 4 gives
                    ' 4.001, while A having 4 and B lacking it gives 4.
                    If tmpDct.ContainsKey(CohortKey) Then
                        If Not TmpCohorts(zz.Key).ContainsKey(CohortKey) Then
                            Continue For
                        End If
                        tmpDct(CohortKey) = tmpDct(CohortKey) + TmpCohorts(zz.Key)(CohortKey)
                    Else
                        If Not TmpCohorts(zz.Key).ContainsKey(CohortKey) Then
                            tmpDct.Add(CohortKey, 0.0010)
                        Else
                            tmpDct.Add(CohortKey, TmpCohorts(zz.Key)(CohortKey))
                        End If
                    End If
                Next
            Next
            ' A region with no assigned country leaves tmpDct empty, so the key lookups below need
            ' at least one country per region.
            part = New T
            part.RegionName = cntx.GetDimension(1).Buckets(CShort(r))
            part.RegionId = r

            ' Each cohort index is copied onto the matching CohortN property; an index above 41
            ' matches no Case and is dropped.
            For i = 0 To cntx.NCohorts
                CohortKey = "Cohort" & i.ToString
                Select Case i
                    Case 0
                        part.Cohort0 = tmpDct(CohortKey)
                    Case 1
                        part.Cohort1 = tmpDct(CohortKey)
                    Case 2
                        part.Cohort2 = tmpDct(CohortKey)
                    Case 3
                        part.Cohort3 = tmpDct(CohortKey)
                    Case 4
                        part.Cohort4 = tmpDct(CohortKey)
                    Case 5
                        part.Cohort5 = tmpDct(CohortKey)
                    Case 6
                        part.Cohort6 = tmpDct(CohortKey)
                    Case 7
                        part.Cohort7 = tmpDct(CohortKey)
                    Case 8
                        part.Cohort8 = tmpDct(CohortKey)
                    Case 9
                        part.Cohort9 = tmpDct(CohortKey)
                    Case 10
                        part.Cohort10 = tmpDct(CohortKey)
                    Case 11
                        part.Cohort11 = tmpDct(CohortKey)
                    Case 12
                        part.Cohort12 = tmpDct(CohortKey)
                    Case 13
                        part.Cohort13 = tmpDct(CohortKey)
                    Case 14
                        part.Cohort14 = tmpDct(CohortKey)
                    Case 15
                        part.Cohort15 = tmpDct(CohortKey)
                    Case 16
                        part.Cohort16 = tmpDct(CohortKey)
                    Case 17
                        part.Cohort17 = tmpDct(CohortKey)
                    Case 18
                        part.Cohort18 = tmpDct(CohortKey)
                    Case 19
                        part.Cohort19 = tmpDct(CohortKey)
                    Case 20
                        part.Cohort20 = tmpDct(CohortKey)
                    Case 21
                        part.Cohort21 = tmpDct(CohortKey)
                    Case 22
                        part.Cohort22 = tmpDct(CohortKey)
                    Case 23
                        part.Cohort23 = tmpDct(CohortKey)
                    Case 24
                        part.Cohort24 = tmpDct(CohortKey)
                    Case 25
                        part.Cohort25 = tmpDct(CohortKey)
                    Case 26
                        part.Cohort26 = tmpDct(CohortKey)
                    Case 27
                        part.Cohort27 = tmpDct(CohortKey)
                    Case 28
                        part.Cohort28 = tmpDct(CohortKey)
                    Case 29
                        part.Cohort29 = tmpDct(CohortKey)
                    Case 30
                        part.Cohort30 = tmpDct(CohortKey)
                    Case 31
                        part.Cohort31 = tmpDct(CohortKey)
                    Case 32
                        part.Cohort32 = tmpDct(CohortKey)
                    Case 33
                        part.Cohort33 = tmpDct(CohortKey)
                    Case 34
                        part.Cohort34 = tmpDct(CohortKey)
                    Case 35
                        part.Cohort35 = tmpDct(CohortKey)
                    Case 36
                        part.Cohort36 = tmpDct(CohortKey)
                    Case 37
                        part.Cohort37 = tmpDct(CohortKey)
                    Case 38
                        part.Cohort38 = tmpDct(CohortKey)
                    Case 39
                        part.Cohort39 = tmpDct(CohortKey)
                    Case 40
                        part.Cohort40 = tmpDct(CohortKey)
                    Case 41
                        part.Cohort41 = tmpDct(CohortKey)

                End Select
            Next

            ' Add only stages the new row in the DbSet's context; it is written to the database
            ' only when that context's changes are saved.
            VarReg.Add(part)
        Next

    End Sub
#End Region

End Module
