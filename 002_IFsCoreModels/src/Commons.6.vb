' Builds one regional cohort record per region as a weighted average of its member countries'
' cohort values. Country values are first copied into a per-country map with null cohorts replaced
' by small placeholders, and Kosovo's entries are then overwritten with Serbia's. For each region
' id, every country mapped to it through cntx.Regionalization adds its value times its
' CWeightByAge weight to a numerator and the weight to a denominator, per cohort. The ratios fill
' Cohort4 to Cohort21 of a new T, which is added to VarReg.
Imports IFs.Data
Imports Microsoft.EntityFrameworkCore
Imports Microsoft.VisualBasic.CompilerServices

Partial Public Module Commons


    ''' <summary>
    ''' Aggregates country cohort values into regional values, weighted by age, for every region.
    ''' </summary>
    Friend Sub RegionalizeAgegroupWgt(Of T As {IEduCohortRegion, EduCohortRegion, New})(ByVal VarCtry As IEnumerable(Of EduCohortCountry), ByVal cntx As IRebuildFacade, ByVal VarReg As DbSet(Of T), ByVal CWeightByAge As Dictionary(Of String, Dictionary(Of String, Single?)))
        ' Declared as Object, so c.Key and c.Value are bound at run time; the variable is reused
        ' for the country cohort pairs and for the Serbia map entries.
        Dim c As Object
        Dim i As Integer

        Dim CohortsByRegion As New Dictionary(Of String, Dictionary(Of String, Double?))
        Dim cn As Double?
        Dim Wgt As Integer
        Dim TNum, TDen As Dictionary(Of String, Double?)
        Dim cohort As String
        For Each ctry In VarCtry
            ' Add throws on a repeated country name, so each country may appear only once in
            ' VarCtry.
            CohortsByRegion.Add(ctry.CountryName, New Dictionary(Of String, Double?))
            For Each c In ctry.Cohorts
                cn = c.Value
                CohortsByRegion(ctry.CountryName).Add(c.Key, cn)
                ' A null Cohort5 becomes 0.001 and any other null cohort becomes 0.0001, so every
                ' copied cohort has a value before weighting.
                If Not CohortsByRegion(ctry.CountryName)(c.Key).HasValue And c.Key = "Cohort5" Then
                    CohortsByRegion(ctry.CountryName).Remove(c.Key)
                    CohortsByRegion(ctry.CountryName).Add(c.Key, 0.001)
                ElseIf Not CohortsByRegion(ctry.CountryName)(c.Key).HasValue Then
                    CohortsByRegion(ctry.CountryName).Remove(c.Key)
                    CohortsByRegion(ctry.CountryName).Add(c.Key, 0.0001)
                End If
            Next
        Next

        ' Serbia and Kosovo must both be present or these lookups throw; each Serbia cohort
        ' replaces or adds the matching Kosovo entry.
        For Each c In CohortsByRegion("Serbia")
            CohortsByRegion("Kosovo")(c.Key) = c.Value
        Next


        ' Region ids run from 1 to the bucket count, and a country belongs to region Wgt when its
        ' Regionalization value equals Wgt.
        For Wgt = 1 To cntx.GetDimension(DimensionType.Region).Buckets.Count
            TNum = New Dictionary(Of String, Double?)
            TDen = New Dictionary(Of String, Double?)
            Dim NewValues = New Dictionary(Of String, Double?)
            Dim Seeded As New HashSet(Of String)
            For Each ct In cntx.Regionalization.Where(Function(key) key.Value = Wgt)
                For i = 0 To cntx.NCohorts
                    cohort = "Cohort" & i.ToString
                    If TNum.ContainsKey(cohort) Then
                        If CohortsByRegion(ct.Key).ContainsKey(cohort) Then
                            ' The first country that has a seeded cohort clears the placeholder
                            ' sums, so the seed is never mixed with real values.
                            If Seeded.Remove(cohort) Then
                                TNum(cohort) = 0
                                TDen(cohort) = 0
                            End If
                            ' Example: values 10 at weight 2 and 4 at weight 1 give TNum 24 and
                            ' TDen 3, so the region gets 8. A null weight makes both sums null.
                            TNum(cohort) += CohortsByRegion(ct.Key)(cohort) * CWeightByAge(ct.Key)(cohort)
                            TDen(cohort) += CWeightByAge(ct.Key)(cohort)
                        End If
                    Else
                        If CohortsByRegion(ct.Key).ContainsKey(cohort) Then
                            TNum.Add(cohort, CohortsByRegion(ct.Key)(cohort) * CWeightByAge(ct.Key)(cohort))
                            TDen.Add(cohort, CWeightByAge(ct.Key)(cohort))
                        Else
                            ' The first country without this cohort seeds 0.001 over 1, which stays
                            ' only if no country in the region has this cohort. Example: the seed
                            ' then value 2 at weight 3 gives 6/3 = 2.
                            TNum.Add(cohort, 0.001)
                            TDen.Add(cohort, 1)
                            Seeded.Add(cohort)
                        End If
                    End If
                Next
            Next

            Dim Var As New T
            ' Buckets is indexed by a Short key, so the region id is converted before the lookup.
            Var.RegionName = cntx.GetDimension(DimensionType.Region).Buckets(CShort(Wgt))
            Var.RegionId = Wgt

            For i = 0 To cntx.NCohorts
                cohort = "Cohort" & i.ToString
                ' A null TDen compares as not greater than zero, so a null or zero total weight
                ' leaves the cohort as Nothing.
                If TDen(cohort) > 0 Then
                    NewValues.Add(cohort, TNum(cohort) / TDen(cohort))
                Else
                    NewValues.Add(cohort, Nothing)
                End If
            Next

            ' Only cohorts 4 through 21 are stored; lower or higher indices computed above are
            ' dropped.
            For i = 0 To cntx.NCohorts
                cohort = "Cohort" & i.ToString
                Select Case i
                    Case 4
                        Var.Cohort4 = NewValues(cohort)
                    Case 5
                        Var.Cohort5 = NewValues(cohort)
                    Case 6
                        Var.Cohort6 = NewValues(cohort)
                    Case 7
                        Var.Cohort7 = NewValues(cohort)
                    Case 8
                        Var.Cohort8 = NewValues(cohort)
                    Case 9
                        Var.Cohort9 = NewValues(cohort)
                    Case 10
                        Var.Cohort10 = NewValues(cohort)
                    Case 11
                        Var.Cohort11 = NewValues(cohort)
                    Case 12
                        Var.Cohort12 = NewValues(cohort)
                    Case 13
                        Var.Cohort13 = NewValues(cohort)
                    Case 14
                        Var.Cohort14 = NewValues(cohort)
                    Case 15
                        Var.Cohort15 = NewValues(cohort)
                    Case 16
                        Var.Cohort16 = NewValues(cohort)
                    Case 17
                        Var.Cohort17 = NewValues(cohort)
                    Case 18
                        Var.Cohort18 = NewValues(cohort)
                    Case 19
                        Var.Cohort19 = NewValues(cohort)
                    Case 20
                        Var.Cohort20 = NewValues(cohort)
                    Case 21
                        Var.Cohort21 = NewValues(cohort)
                End Select
            Next
            ' The record is only added to the set here; nothing is saved in this method.
            VarReg.Add(Var)

        Next

    End Sub

End Module
