' Turns country-level cohort values into regional rows. For each region id from 1 to the region
' dimension's bucket count, the code finds the countries mapped to that region. It averages each
' cohort's value across those countries, weighted by the country populations fetched as "CPOP". It
' then adds one new row of type T to the supplied DbSet. RegDistributionWAvg covers cohorts 0
' through NCohorts and can also convert the averages into per-1000 rates between adjacent cohorts.
' RegDistributionFert covers cohorts 3 through LastCohortFert and has no conversion step.
#Region "Imports directives"
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports IFs.Core.CodeGen
Imports IFs.Data
Imports Microsoft.EntityFrameworkCore

#End Region

Partial Public Module Commons



    ''' <summary>
    ''' Builds one regional row per region from the country cohorts, optionally converting the
    ''' averages to per-1000 rates when bMortality is set; rows are only added to VarReg, and
    ''' SaveChanges is not called here.
    ''' </summary>
    Friend Sub RegDistributionWAvg(Of T As {New, CohortRegion, ICohortRegion})(
    ByVal VarCtry As IEnumerable(Of CohortCountry),
    ByVal cntx As IRebuildFacade,
    ByVal VarReg As DbSet(Of T),
    bMortality As Boolean)

        ' Population by country name; every country named in the regionalization must have an
        ' entry, and a null population makes that country's products and sums Nothing.
        Dim varPOP = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP")

        ' Code to Sum the regions 
        Dim CohortWgt As New Dictionary(Of String, Dictionary(Of String, Double?))

        Dim mTest As Double?
        Dim Tstc As String

        ' Copies each country's cohort values into CohortWgt, keyed by country name then cohort
        ' key; a duplicate country name makes Add throw.
        For Each ThisCntry In VarCtry
            CohortWgt.Add(ThisCntry.CountryName, New Dictionary(Of String, Double?))

            For Each kvp In ThisCntry.Cohorts
                mTest = kvp.Value

                CohortWgt(ThisCntry.CountryName).Add(kvp.Key, mTest)

                ' A missing value becomes a placeholder, 0.001 for Cohort5 and 0.0001 for every
                ' other cohort, so each cohort a country reports has a number when the weighted
                ' sums are formed.
                If Not CohortWgt(ThisCntry.CountryName)(kvp.Key).HasValue And kvp.Key = "Cohort5" Then
                    CohortWgt(ThisCntry.CountryName).Remove(kvp.Key)
                    CohortWgt(ThisCntry.CountryName).Add(kvp.Key, 0.001)
                ElseIf Not CohortWgt(ThisCntry.CountryName)(kvp.Key).HasValue Then
                    CohortWgt(ThisCntry.CountryName).Remove(kvp.Key)
                    CohortWgt(ThisCntry.CountryName).Add(kvp.Key, 0.0001)
                End If
            Next

        Next

        ' Region ids are taken to run 1 through the bucket count, and the same id is used as the
        ' Buckets key for the region name.
        Dim Max1 = cntx.GetDimension(DimensionType.Region).Buckets.Count
        Dim iReg As Integer = 1
        While iReg <= Max1
            Dim CohortTot As New Dictionary(Of String, Double?)
            Dim CohortSum As New Dictionary(Of String, Double?)
            Dim AveTot As New Dictionary(Of String, Double?)
            ' Regionalization pairs a country name with a region id; CohortWgt(pr.Key) needs that
            ' country to be present in VarCtry or the lookup throws.
            For Each pr In cntx.Regionalization.Where(Function(p) p.Value = iReg)
                For icht As Integer = 0 To cntx.NCohorts
                    Tstc = "Cohort" & icht.ToString
                    ' The first country to reach a cohort seeds its total and population sum;
                    ' later countries add weight*population and population. Example: A with weight
                    ' 2 and population 10, then B with weight 4 and population 30, gives total
                    ' 140, sum 40 and average 3.5.
                    If CohortTot.ContainsKey(Tstc) Then
                        If CohortWgt(pr.Key).ContainsKey(Tstc) Then
                            CohortTot(Tstc) = CohortTot(Tstc) + CohortWgt(pr.Key)(Tstc) * varPOP(pr.Key)
                            CohortSum(Tstc) = CohortSum(Tstc) + varPOP(pr.Key)
                        End If
                    Else
                        If CohortWgt(pr.Key).ContainsKey(Tstc) Then
                            CohortTot.Add(Tstc, CohortWgt(pr.Key)(Tstc) * varPOP(pr.Key))
                            CohortSum.Add(Tstc, varPOP(pr.Key))
                        Else
                            CohortTot.Add(Tstc, 0.001)
                            CohortSum.Add(Tstc, 1)
                        End If
                    End If
                Next

            Next pr

            ' A fresh row per region; its RegionName and RegionId come from the current iReg.
            Dim IfsType As T = Activator.CreateInstance(Of T)()
            IfsType.RegionName = cntx.GetDimension(DimensionType.Region).Buckets(CShort(iReg))
            IfsType.RegionId = iReg

            'Calculate Average
            For icht As Integer = 0 To cntx.NCohorts
                Tstc = "Cohort" & icht.ToString

                ' A region with no mapped countries leaves CohortSum without the key, so this
                ' lookup throws; a Nothing sum makes the comparison Nothing, which the If treats
                ' as false, so the average is Nothing.
                If CohortSum(Tstc) > 0 Then
                    AveTot.Add(Tstc, CohortTot(Tstc) / CohortSum(Tstc))
                Else
                    AveTot.Add(Tstc, Nothing)
                End If
            Next icht


            Dim sString As String
            If bMortality Then
                Dim ThisDeat As Double
                Dim NextDeat As Double
                ' Runs downward so that when cohort Yr_ is rewritten, cohort Yr_-1 still holds its
                ' raw average for NextDeat; cohort NCohorts is skipped here and handled after the
                ' loop.
                For Yr_ As Integer = cntx.NCohorts - 1 To 0 Step -1
                    Tstc = "Cohort" & Yr_.ToString
                    Dim VstcNext As String = "Cohort" & (Yr_ - 1).ToString

                    ' A null average only builds a message and breaks into an attached debugger;
                    ' the .Value read below then throws InvalidOperationException.
                    If Not AveTot(Tstc).HasValue Then
                        sString = "Fatal error:  No non-null members of Region "
                        sString = sString & cntx.GetDimension(DimensionType.Region).Buckets(CShort(iReg)) & " for population cohort "
                        sString = sString & Tstc & " - cannot compute mortality"
                        Debugger.Break()
                    End If

                    ThisDeat = AveTot(Tstc).Value

                    If Yr_ > 0 Then
                        NextDeat = AveTot(VstcNext).Value

                    End If

                    AveTot.Remove(Tstc)

                    ' Cohort 0 keeps its average in historic mode; otherwise it becomes (100000 -
                    ' x)/100000*1000, so an average of 99000 yields 10.
                    If Yr_ = 0 Then
                        If cntx.HistoricMode Then
                            'no change here
                            AveTot.Add(Tstc, ThisDeat)
                        Else
                            AveTot.Add(Tstc, ((100000 - ThisDeat) / 100000) * 1000)
                        End If

                    ElseIf Yr_ = 1 Then
                        ' Rate from the relative drop between cohort 0 and cohort 1, spread with a
                        ' 0.25 power; example: 99000 then 98000 gives kaa ≈ 0.0101 and about 2.54.
                        Dim kaa = (NextDeat - ThisDeat) / NextDeat
                        AveTot.Add(Tstc, ((1 - (1 - kaa) ^ 0.25) * 1000))
                    Else

                        ' Same relative drop with a 0.2 power; example: 98000 then 96000 gives kaa
                        ' ≈ 0.0204 and about 4.12.
                        Dim kaa = (NextDeat - ThisDeat) / NextDeat
                        AveTot.Add(Tstc, ((1 - (1 - kaa) ^ 0.2) * 1000))
                    End If
                Next
                'we know we are not dealing population of the 100 year olds so any number would cover the deaths of the 100 year olds
                'if it includes what is already dead. What this code does is account for those already dead
                Tstc = "Cohort" & cntx.NCohorts.ToString
                ' By now cohorts NCohorts-1 and NCohorts-2 already hold converted rates, and the
                ' top cohort's value is derived from them rather than from its own average.
                Dim pStrCh As String = "Cohort" & (cntx.NCohorts - 1).ToString
                Dim VStrPrev As String = "Cohort" & (cntx.NCohorts - 2).ToString
                ' The top cohort's raw average must be non-null, because .Value is read here.
                ThisDeat = AveTot(Tstc).Value
                NextDeat = AveTot(pStrCh).Value
                Dim PrevDeat = AveTot(VStrPrev).Value
                AveTot.Remove(Tstc)

                ' A zero rate in the cohort below sets the top cohort to 0; otherwise the value
                ' comes from Amin and AMAX applied to that rate, 1000, 45 and ten times the
                ' difference between the two highest converted rates.
                If AveTot(pStrCh) = 0 Then
                    AveTot.Add(Tstc, 0)    '** no more people
                Else
                    AveTot.Add(Tstc, Amin(NextDeat + AMAX(45, NextDeat - PrevDeat) * 10, 1000))
                End If
            End If

            For icht As Integer = 0 To cntx.NCohorts

                Tstc = "Cohort" & icht.ToString
                ' Maps cohort index to the matching property; an index above 41 matches no Case
                ' and is dropped without error.
                Select Case icht
                    Case 0
                        IfsType.Cohort0 = AveTot(Tstc)
                    Case 1
                        IfsType.Cohort1 = AveTot(Tstc)
                    Case 2
                        IfsType.Cohort2 = AveTot(Tstc)
                    Case 3
                        IfsType.Cohort3 = AveTot(Tstc)
                    Case 4
                        IfsType.Cohort4 = AveTot(Tstc)
                    Case 5
                        IfsType.Cohort5 = AveTot(Tstc)
                    Case 6
                        IfsType.Cohort6 = AveTot(Tstc)
                    Case 7
                        IfsType.Cohort7 = AveTot(Tstc)
                    Case 8
                        IfsType.Cohort8 = AveTot(Tstc)
                    Case 9
                        IfsType.Cohort9 = AveTot(Tstc)
                    Case 10
                        IfsType.Cohort10 = AveTot(Tstc)
                    Case 11
                        IfsType.Cohort11 = AveTot(Tstc)
                    Case 12
                        IfsType.Cohort12 = AveTot(Tstc)
                    Case 13
                        IfsType.Cohort13 = AveTot(Tstc)
                    Case 14
                        IfsType.Cohort14 = AveTot(Tstc)
                    Case 15
                        IfsType.Cohort15 = AveTot(Tstc)
                    Case 16
                        IfsType.Cohort16 = AveTot(Tstc)
                    Case 17
                        IfsType.Cohort17 = AveTot(Tstc)
                    Case 18
                        IfsType.Cohort18 = AveTot(Tstc)
                    Case 19
                        IfsType.Cohort19 = AveTot(Tstc)
                    Case 20
                        IfsType.Cohort20 = AveTot(Tstc)
                    Case 21
                        IfsType.Cohort21 = AveTot(Tstc)
                    Case 22
                        IfsType.Cohort22 = AveTot(Tstc)
                    Case 23
                        IfsType.Cohort23 = AveTot(Tstc)
                    Case 24
                        IfsType.Cohort24 = AveTot(Tstc)
                    Case 25
                        IfsType.Cohort25 = AveTot(Tstc)
                    Case 26
                        IfsType.Cohort26 = AveTot(Tstc)
                    Case 27
                        IfsType.Cohort27 = AveTot(Tstc)
                    Case 28
                        IfsType.Cohort28 = AveTot(Tstc)
                    Case 29
                        IfsType.Cohort29 = AveTot(Tstc)
                    Case 30
                        IfsType.Cohort30 = AveTot(Tstc)
                    Case 31
                        IfsType.Cohort31 = AveTot(Tstc)
                    Case 32
                        IfsType.Cohort32 = AveTot(Tstc)
                    Case 33
                        IfsType.Cohort33 = AveTot(Tstc)
                    Case 34
                        IfsType.Cohort34 = AveTot(Tstc)
                    Case 35
                        IfsType.Cohort35 = AveTot(Tstc)
                    Case 36
                        IfsType.Cohort36 = AveTot(Tstc)
                    Case 37
                        IfsType.Cohort37 = AveTot(Tstc)
                    Case 38
                        IfsType.Cohort38 = AveTot(Tstc)
                    Case 39
                        IfsType.Cohort39 = AveTot(Tstc)
                    Case 40
                        IfsType.Cohort40 = AveTot(Tstc)
                    Case 41
                        IfsType.Cohort41 = AveTot(Tstc)
                End Select
            Next icht
            ' The row is only tracked by the context as added; it reaches the database when the
            ' context is saved.
            VarReg.Add(IfsType)

            iReg += 1
        End While
    End Sub

    ''' <summary>
    ''' Same weighted regional averaging as RegDistributionWAvg, but only for cohorts 3 through
    ''' LastCohortFert and with no rate conversion.
    ''' </summary>
    Friend Sub RegDistributionFert(Of T As {New, CohortRegion4, ICohortRegion4})(
    ByVal VarCtry As IEnumerable(Of FertCohortCountry),
    ByVal cntx As IRebuildFacade,
    ByVal VarReg As DbSet(Of T))

        Dim varPOP = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP")

        ' Code to Sum the regions 
        Dim CohortWgt As New Dictionary(Of String, Dictionary(Of String, Double?))

        Dim mTest As Double?

        For Each ThisCntry In VarCtry
            CohortWgt.Add(ThisCntry.CountryName, New Dictionary(Of String, Double?))

            For Each kvp In ThisCntry.Cohorts
                mTest = kvp.Value

                ' The cohort number is parsed from the key, so "Cohort12" gives 12; a key that is
                ' not "Cohort" followed by an integer makes CInt throw.
                Dim I As Integer = CInt(kvp.Key.Replace("Cohort", ""))

                ' Only cohorts 3 through LastCohortFert get weights, and a null value becomes
                ' 0.001.
                If I > 2 And I <= cntx.LastCohortFert Then
                    CohortWgt(ThisCntry.CountryName).Add(kvp.Key, mTest.GetValueOrDefault(0.001))
                End If
            Next

        Next

        Dim max1 = cntx.GetDimension(DimensionType.Region).Buckets.Count
        Dim iReg As Integer = 1
        While iReg <= max1
            Dim CohortTot As New Dictionary(Of String, Double?)
            Dim CohortSum As New Dictionary(Of String, Double?)
            Dim AveTot As New Dictionary(Of String, Double?)
            ' Each country in the regionalization must exist in VarCtry and in the population
            ' dictionary, or the lookups below throw.
            For Each pr In cntx.Regionalization.Where(Function(p) p.Value = iReg)
                For icht As Integer = 3 To cntx.LastCohortFert
                    Dim Tstc As String = "Cohort" & icht.ToString
                    If CohortTot.ContainsKey(Tstc) Then
                        If CohortWgt(pr.Key).ContainsKey(Tstc) Then
                            CohortTot(Tstc) = CohortTot(Tstc) + CohortWgt(pr.Key)(Tstc) * varPOP(pr.Key)
                            CohortSum(Tstc) = CohortSum(Tstc) + varPOP(pr.Key)
                        End If
                    Else
                        If CohortWgt(pr.Key).ContainsKey(Tstc) Then
                            CohortTot.Add(Tstc, CohortWgt(pr.Key)(Tstc) * varPOP(pr.Key))
                            CohortSum.Add(Tstc, varPOP(pr.Key))
                        Else
                            ' As in RegDistributionWAvg, a missing cohort on the seeding country
                            ' becomes 0.001 over a sum of 1, and later countries add onto that
                            ' seed.
                            CohortTot.Add(Tstc, 0.001)
                            CohortSum.Add(Tstc, 1)
                        End If
                    End If
                Next

            Next pr

            Dim IfsType As T = Activator.CreateInstance(Of T)()
            IfsType.RegionName = cntx.GetDimension(DimensionType.Region).Buckets(CShort(iReg))
            IfsType.RegionId = iReg

            'Calculate Average
            For icht As Integer = 3 To cntx.LastCohortFert
                Dim Tstc As String = "Cohort" & icht.ToString

                ' A region with no mapped countries has no CohortSum entry, so this lookup throws;
                ' a Nothing sum gives a Nothing average.
                If CohortSum(Tstc) > 0 Then
                    AveTot.Add(Tstc, CohortTot(Tstc) / CohortSum(Tstc))
                Else
                    AveTot.Add(Tstc, Nothing)
                End If
            Next icht

            For icht As Integer = 3 To cntx.LastCohortFert
                Dim Tstc As String = "Cohort" & icht.ToString

                ' Only Cohort3 to Cohort41 are assigned; lower cohorts keep whatever the new
                ' instance holds, and indexes above 41 are dropped.
                Select Case icht
                    Case 3
                        IfsType.Cohort3 = AveTot(Tstc)
                    Case 4
                        IfsType.Cohort4 = AveTot(Tstc)
                    Case 5
                        IfsType.Cohort5 = AveTot(Tstc)
                    Case 6
                        IfsType.Cohort6 = AveTot(Tstc)
                    Case 7
                        IfsType.Cohort7 = AveTot(Tstc)
                    Case 8
                        IfsType.Cohort8 = AveTot(Tstc)
                    Case 9
                        IfsType.Cohort9 = AveTot(Tstc)
                    Case 10
                        IfsType.Cohort10 = AveTot(Tstc)
                    Case 11
                        IfsType.Cohort11 = AveTot(Tstc)
                    Case 12
                        IfsType.Cohort12 = AveTot(Tstc)
                    Case 13
                        IfsType.Cohort13 = AveTot(Tstc)
                    Case 14
                        IfsType.Cohort14 = AveTot(Tstc)
                    Case 15
                        IfsType.Cohort15 = AveTot(Tstc)
                    Case 16
                        IfsType.Cohort16 = AveTot(Tstc)
                    Case 17
                        IfsType.Cohort17 = AveTot(Tstc)
                    Case 18
                        IfsType.Cohort18 = AveTot(Tstc)
                    Case 19
                        IfsType.Cohort19 = AveTot(Tstc)
                    Case 20
                        IfsType.Cohort20 = AveTot(Tstc)
                    Case 21
                        IfsType.Cohort21 = AveTot(Tstc)
                    Case 22
                        IfsType.Cohort22 = AveTot(Tstc)
                    Case 23
                        IfsType.Cohort23 = AveTot(Tstc)
                    Case 24
                        IfsType.Cohort24 = AveTot(Tstc)
                    Case 25
                        IfsType.Cohort25 = AveTot(Tstc)
                    Case 26
                        IfsType.Cohort26 = AveTot(Tstc)
                    Case 27
                        IfsType.Cohort27 = AveTot(Tstc)
                    Case 28
                        IfsType.Cohort28 = AveTot(Tstc)
                    Case 29
                        IfsType.Cohort29 = AveTot(Tstc)
                    Case 30
                        IfsType.Cohort30 = AveTot(Tstc)
                    Case 31
                        IfsType.Cohort31 = AveTot(Tstc)
                    Case 32
                        IfsType.Cohort32 = AveTot(Tstc)
                    Case 33
                        IfsType.Cohort33 = AveTot(Tstc)
                    Case 34
                        IfsType.Cohort34 = AveTot(Tstc)
                    Case 35
                        IfsType.Cohort35 = AveTot(Tstc)
                    Case 36
                        IfsType.Cohort36 = AveTot(Tstc)
                    Case 37
                        IfsType.Cohort37 = AveTot(Tstc)
                    Case 38
                        IfsType.Cohort38 = AveTot(Tstc)
                    Case 39
                        IfsType.Cohort39 = AveTot(Tstc)
                    Case 40
                        IfsType.Cohort40 = AveTot(Tstc)
                    Case 41
                        IfsType.Cohort41 = AveTot(Tstc)

                End Select
            Next icht

            ' As with the other routine, the row is added to the DbSet but not saved here.
            VarReg.Add(IfsType)

            iReg += 1
        End While

    End Sub
End Module
