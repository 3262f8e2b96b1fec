' Turns a regional AIDS death total into per-cohort mortality ratios for each sex, and stores one
' cohort-keyed dictionary per region in maps the caller supplies. The total AIDSDTHS(N) is split
' by the region's MaleAIDSPortion. Each sex's share is spread across cohorts by an age profile,
' and each cohort's amount is divided by that cohort's entry in a per-region age distribution. The
' profile comes either from arrays that LoadAIDSDthbyAge or LoadAIDSDthbyAgeHeavy fill and
' normalize from a database row, or from a per-region table used by ComputeAIDsMortDistGBD.
' Cohorts run from 0 to cntx.NCohorts inclusive, so every array must hold NCohorts+1 entries.
Imports IFs.Data
Imports Commons

Partial Public Module HealthMod
    Partial Public Class HealthAggregator
        Inherits DefaultSumAggregator

        ''' <summary>
        ''' Class-level distributions. Inside both Compute methods, parameters with the same names
        ''' shadow these fields, so those methods read only what the caller passes in.
        ''' </summary>
        Dim agedstM As Dictionary(Of String, Dictionary(Of String, Single?))
        Dim agedstF As Dictionary(Of String, Dictionary(Of String, Single?))

        ''' <summary>
        ''' Writes AidsMortDistM/F(RegionName) with one value per key "Cohort0".."CohortN",
        ''' replacing any earlier entry. Each value is the sex share × aidsdeathsbyage(a) ÷
        ''' agedst(RegionName)(cohort), or 0 where the distribution entry is 0. Example:
        ''' AIDSDTHS(N)=100 and a male portion of 0.6 give 60 male deaths; with
        ''' aidsdeathsbyageM(a)=0.25 and an agedstM entry of 300, that cohort gets 60×0.25/300 =
        ''' 0.05.
        ''' </summary>
        Private Sub ComputeAIDsMortDist(ByVal N As Integer, ByVal RegionName As String, ByVal agedstM As Dictionary(Of String, Dictionary(Of String, Single?)), ByVal agedstF As Dictionary(Of String, Dictionary(Of String, Single?)),
                                        ByVal aidsdeathsbyageM() As Single?, ByVal aidsdeathsbyageF() As Single?,
                                        ByRef AidsMortDistM As Dictionary(Of String, Dictionary(Of String, Single?)), ByRef AidsMortDistF As Dictionary(Of String, Dictionary(Of String, Single?)),
                                        ByVal MaleAIDSPortion As SeriesEstimator, ByVal cntx As IRebuildFacade)

            Dim tempsum As Single, tempsumM As Single, tempsumF As Single
            Dim sumMortM As Single, sumMortF As Single
            Dim storedmortM As Dictionary(Of String, Single?), storedmortF As Dictionary(Of String, Single?)

            ' The female share uses the complement of the male portion, so the two shares add back
            ' to AIDSDTHS(N).
            Dim tempaidsM As Single? = AIDSDTHS(N) * MaleAIDSPortion(RegionName)
            sumMortM = tempaidsM
            Dim tempaidsF As Single? = AIDSDTHS(N) * (1 - MaleAIDSPortion(RegionName))
            sumMortF = tempaidsF

            storedmortM = New Dictionary(Of String, Single?)
            storedmortF = New Dictionary(Of String, Single?)

            ' One pass over cohorts handles both sexes; the inner j loop only picks which inputs
            ' and which dictionary to use.
            For a = 0 To cntx.NCohorts 'a is the index for Cohort
                For j = 1 To 2 'j=1 is male, j=2 is female

                    If j = 1 Then

                        'Male necessary mortality
                        If a = 0 Then storedmortM = New Dictionary(Of String, Single?)

                        tempsumM = sumMortM
                        'All local distributions are categorized by Region
                        If (agedstM(RegionName)("Cohort" + a.ToString).Value <> 0) Then
                            tempsum = tempsumM * aidsdeathsbyageM(a)
                            ' Dictionary.Add throws on a repeated key, so each cohort key can be
                            ' added only once per call; the fresh dictionary created at a = 0
                            ' makes that hold.
                            storedmortM.Add("Cohort" + a.ToString, tempsum / agedstM(RegionName)("Cohort" + a.ToString))
                        Else
                            ' A zero distribution entry would make the division infinite or NaN,
                            ' so the cohort is stored as 0 instead.
                            storedmortM.Add("Cohort" + a.ToString, 0)
                        End If

                    Else 'Female necessary mortality

                        If a = 0 Then storedmortF = New Dictionary(Of String, Single?)

                        tempsumF = sumMortF
                        If (agedstF(RegionName)("Cohort" + a.ToString).Value <> 0) Then
                            tempsum = tempsumF * aidsdeathsbyageF(a)
                            storedmortF.Add("Cohort" + a.ToString, tempsum / agedstF(RegionName)("Cohort" + a.ToString))
                        Else
                            storedmortF.Add("Cohort" + a.ToString, 0)
                        End If

                    End If
                Next
                ' Runs once, after the last cohort, so a region entry is published only when all
                ' NCohorts+1 keys are present. The map receives a reference to the dictionary just
                ' built.
                If a = cntx.NCohorts Then
                    If AidsMortDistM.ContainsKey(RegionName) Then
                        AidsMortDistM(RegionName) = storedmortM
                    Else
                        AidsMortDistM.Add(RegionName, storedmortM)
                    End If
                    If AidsMortDistF.ContainsKey(RegionName) Then
                        AidsMortDistF(RegionName) = storedmortF
                    Else
                        AidsMortDistF.Add(RegionName, storedmortF)
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Works like ComputeAIDsMortDist, but the age profile is looked up per region and cohort
        ''' in aidsdeathsbyageGBDM/F instead of a shared array. The running values are nullable, so
        ''' a Nothing in the product or the divisor gives a Nothing cohort value rather than a
        ''' number.
        ''' </summary>
        Private Sub ComputeAIDsMortDistGBD(ByVal N As Integer, ByVal RegionName As String, ByVal agedstM As Dictionary(Of String, Dictionary(Of String, Single?)), ByVal agedstF As Dictionary(Of String, Dictionary(Of String, Single?)),
                                        ByVal aidsdeathsbyageGBDM As Dictionary(Of String, Dictionary(Of String, Single?)), ByVal aidsdeathsbyageGBDF As Dictionary(Of String, Dictionary(Of String, Single?)),
                                        ByRef AidsMortDistM As Dictionary(Of String, Dictionary(Of String, Single?)), ByRef AidsMortDistF As Dictionary(Of String, Dictionary(Of String, Single?)),
                                        ByVal MaleAIDSPortion As SeriesEstimator, ByVal cntx As IRebuildFacade)
            Dim tempsumM As Single?, tempsumF As Single?
            Dim sumMortM As Single?, sumMortF As Single?
            Dim storedmortM As Dictionary(Of String, Single?), storedmortF As Dictionary(Of String, Single?)

            Dim tempaidsM As Single? = AIDSDTHS(N) * MaleAIDSPortion(RegionName)
            sumMortM = tempaidsM
            Dim tempaidsF As Single? = AIDSDTHS(N) * (1 - MaleAIDSPortion(RegionName))
            sumMortF = tempaidsF

            storedmortM = New Dictionary(Of String, Single?)
            storedmortF = New Dictionary(Of String, Single?)

            For a = 0 To cntx.NCohorts 'a is the index for Cohort
                For j = 1 To 2 'j=1 is male, j=2 is female

                    If j = 1 Then

                        'Male necessary mortality
                        If a = 0 Then storedmortM = New Dictionary(Of String, Single?)

                        tempsumM = sumMortM
                        If (agedstM(RegionName)("Cohort" + a.ToString).Value <> 0) Then
                            ' A region missing from the profile table gets 0, so each cohort with
                            ' a non-zero distribution stores 0 and the region is not skipped. A
                            ' region that is present must have every cohort key, or the lookup
                            ' throws KeyNotFoundException.
                            Dim tempgbdM As Single? = If(aidsdeathsbyageGBDM.ContainsKey(RegionName), aidsdeathsbyageGBDM(RegionName)("Cohort" + a.ToString), 0)
                            storedmortM.Add("Cohort" + a.ToString, (tempsumM * tempgbdM) / agedstM(RegionName)("Cohort" + a.ToString))
                        Else
                            storedmortM.Add("Cohort" + a.ToString, 0)
                        End If

                    Else 'Female necessary mortality

                        If a = 0 Then storedmortF = New Dictionary(Of String, Single?)

                        tempsumF = sumMortF
                        If (agedstF(RegionName)("Cohort" + a.ToString).Value <> 0) Then
                            Dim tempgbdF As Single? = If(aidsdeathsbyageGBDF.ContainsKey(RegionName), aidsdeathsbyageGBDF(RegionName)("Cohort" + a.ToString), 0)
                            storedmortF.Add("Cohort" + a.ToString, (tempsumF * tempgbdF) / agedstF(RegionName)("Cohort" + a.ToString))
                        Else
                            storedmortF.Add("Cohort" + a.ToString, 0)
                        End If

                    End If
                Next
                ' Publishes both dictionaries after the final cohort: the region is added on first
                ' use and replaced on later calls.
                If a = cntx.NCohorts Then
                    If AidsMortDistM.ContainsKey(RegionName) = False Then
                        AidsMortDistM.Add(RegionName, storedmortM)
                    Else
                        AidsMortDistM(RegionName) = storedmortM
                    End If
                    If AidsMortDistF.ContainsKey(RegionName) = False Then
                        AidsMortDistF.Add(RegionName, storedmortF)
                    Else
                        AidsMortDistF(RegionName) = storedmortF
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Fills the caller's arrays in place, so they must already hold at least NCohorts+1 slots.
        ''' Values come from the first PopCohortGlobal rows whose Variable is "AIDSDeathsByAgeM" and
        ''' "AIDSDeathsByAgeF". Each array is then divided by its total, so it becomes a share of
        ''' deaths by cohort; this is the form ComputeAIDsMortDist multiplies by each sex's death
        ''' total.
        ''' </summary>
        Public Sub LoadAIDSDthbyAge(ByRef aidsdeathsbyageM() As Single?, ByRef aidsdeathsbyageF() As Single?, ByVal cntx As IRebuildFacade)
            Dim dummyPopCohM As PopCohortGlobal
            Dim dummyPopCohF As PopCohortGlobal
            Using dbC As IFs2Context = New IFs2Context()
                ' The context is disposed right after these two reads, so later code works only
                ' with the row objects already loaded.
                dummyPopCohM = (From x As PopCohortGlobal In dbC.PopCohortGlobal Where x.Variable = "AIDSDeathsByAgeM").FirstOrDefault
                dummyPopCohF = (From x As PopCohortGlobal In dbC.PopCohortGlobal Where x.Variable = "AIDSDeathsByAgeF").FirstOrDefault

            End Using

            Dim TotalMaleAIDSD, TotalFemaleAIDSD As Single

            TotalMaleAIDSD = 0
            TotalFemaleAIDSD = 0

            For j = 0 To cntx.NCohorts
                ' Cohort columns "Cohort0" to "CohortN" are read by name through reflection, so
                ' the row type needs a property for every cohort index. Convert.ToSingle turns a
                ' Nothing column value into 0.
                aidsdeathsbyageM(j) = Convert.ToSingle(GetType(PopCohortGlobal).GetProperty("Cohort" + (j).ToString()).GetValue(dummyPopCohM, Nothing))
                If aidsdeathsbyageM(j).HasValue Then TotalMaleAIDSD += aidsdeathsbyageM(j)
                aidsdeathsbyageF(j) = Convert.ToSingle(GetType(PopCohortGlobal).GetProperty("Cohort" + (j).ToString()).GetValue(dummyPopCohF, Nothing))
                If aidsdeathsbyageM(j).HasValue Then TotalFemaleAIDSD += aidsdeathsbyageF(j)
            Next

            'Normalize by cohort. DeathsBy Age= Deaths by age / Total deaths
            For j = 0 To cntx.NCohorts
                ' Example: raw values 2, 6 and 2 give a total of 10 and shares of 0.2, 0.6 and
                ' 0.2. A total of 0 makes each entry 0/0, which is NaN for Single.
                aidsdeathsbyageM(j) /= TotalMaleAIDSD
                aidsdeathsbyageF(j) /= TotalFemaleAIDSD
            Next

        End Sub

        ''' <summary>
        ''' Same load and normalization as LoadAIDSDthbyAge, but from the rows whose Variable is
        ''' "AIDSDeathsByAgeMHeavy" and "AIDSDeathsByAgeFHeavy", so the caller picks the profile by
        ''' choosing which loader to run.
        ''' </summary>
        Public Sub LoadAIDSDthbyAgeHeavy(ByRef aidsdeathsbyageM() As Single?, ByRef aidsdeathsbyageF() As Single?, ByVal cntx As IRebuildFacade)
            Dim dummyPopCohM As PopCohortGlobal
            Dim dummyPopCohF As PopCohortGlobal
            Using dbC As IFs2Context = New IFs2Context()
                dummyPopCohM = (From x As PopCohortGlobal In dbC.PopCohortGlobal Where x.Variable = "AIDSDeathsByAgeMHeavy").FirstOrDefault
                dummyPopCohF = (From x As PopCohortGlobal In dbC.PopCohortGlobal Where x.Variable = "AIDSDeathsByAgeFHeavy").FirstOrDefault

            End Using

            Dim TotalMaleAIDSD, TotalFemaleAIDSD As Single

            TotalMaleAIDSD = 0
            TotalFemaleAIDSD = 0

            For j = 0 To cntx.NCohorts
                aidsdeathsbyageM(j) = Convert.ToSingle(GetType(PopCohortGlobal).GetProperty("Cohort" + (j).ToString()).GetValue(dummyPopCohM, Nothing))
                If aidsdeathsbyageM(j).HasValue Then TotalMaleAIDSD += aidsdeathsbyageM(j)
                aidsdeathsbyageF(j) = Convert.ToSingle(GetType(PopCohortGlobal).GetProperty("Cohort" + (j).ToString()).GetValue(dummyPopCohF, Nothing))
                If aidsdeathsbyageM(j).HasValue Then TotalFemaleAIDSD += aidsdeathsbyageF(j)
            Next

            'Normalize by cohort. DeathsBy Age= Deaths by age / Total deaths
            For j = 0 To cntx.NCohorts
                aidsdeathsbyageM(j) /= TotalMaleAIDSD
                aidsdeathsbyageF(j) /= TotalFemaleAIDSD
            Next

        End Sub
    End Class

End Module
