' Builds, for each region and sex, a table of shares by age cohort from the detailed-deaths rows
' whose CauseID is 11, and stores it in the male or female output dictionary keyed by region name.
' Each row's per-cohort rates are multiplied by that region's cohort population from agedstM or
' agedstF and scaled by 1/1000. The two youngest cohorts, and the cohorts from 18 up, are then
' re-split using the standard or heavy age pattern that HIVRATE selects for the region. Finally
' the cohort values are divided by their total to form a distribution; when that total is not
' positive, the chosen age pattern is copied in instead.
Imports IFs.Data

Partial Public Module HealthMod
    Partial Public Class HealthAggregator
        Inherits Commons.DefaultSumAggregator

        ''' <summary>
        ''' Only aidsdeathsbyageGBDM and aidsdeathsbyageGBDF are filled; the four pattern arrays are
        ''' only read, and each needs at least NCohorts+1 entries because every cohort index up to
        ''' NCohorts is read. An agedst entry for a region must hold every "CohortN" key this method
        ''' reads, or Item throws.
        ''' </summary>
        Sub LoadAIDSDthbyAgeGBD(ByRef aidsdeathsbyageGBDM As Dictionary(Of String, Dictionary(Of String, Single?)), ByRef aidsdeathsbyageGBDF As Dictionary(Of String, Dictionary(Of String, Single?)), aidsdeathsbyageM() As Single?, aidsdeathsbyageF() As Single?, ByRef aidsdeathsbyageHeavyM() As Single?, ByRef aidsdeathsbyageHeavyF() As Single?, agedstM As Dictionary(Of String, Dictionary(Of String, Single?)), agedstF As Dictionary(Of String, Dictionary(Of String, Single?)), cntx As IRebuildFacade)
            Using uow As New IFs2Context
                ' Each matching row produces exactly one region-sex table, and every local below
                ' is reset per row.
                For Each hddReg In uow.HealthDetailedDeathsRegs.Where(Function(x) x.CauseID = 11)
                    Dim sex As Integer = hddReg.sex
                    Dim regnum As Integer = hddReg.RegNum
                    Dim regname As String = hddReg.RegName
                    ' rtot sums every computed cohort value, while wrthiv0to5 collects only
                    ' cohorts 18 and up; the two Max5plus sums total the standard and heavy
                    ' patterns over those same cohorts.
                    Dim rtot, wrthiv0to5 As Single
                    rtot = 0
                    wrthiv0to5 = 0
                    Dim AIDSHIVByAgeMax5plus As Single = 0
                    Dim AIDSHIVByAgeHeavyMax5plus As Single = 0
                    ' Sex 1 takes the male branch, and any other value is treated as female.
                    If sex = 1 Then '!!! MALES !!!
                        Dim AIDShivbyage As New Dictionary(Of String, Single?)
                        ' Every cohort key starts as Nothing, so a cohort that no later step
                        ' assigns stays Nothing in the stored table.
                        For i As Integer = 0 To cntx.NCohorts
                            AIDShivbyage.Add("Cohort" + i.ToString, New Single?)
                        Next
                        'compute the table for the first 5 years
                        AIDShivbyage.Item("Cohort0") = (CSng(hddReg.R0) * If(agedstM.ContainsKey(regname), agedstM.Item(regname).Item("Cohort0"), 0)) / 1000
                        rtot += AIDShivbyage.Item("Cohort0").Value
                        AIDShivbyage.Item("Cohort1") = (CSng(hddReg.R1) * If(agedstM.ContainsKey(regname), agedstM.Item(regname).Item("Cohort1"), 0)) / 1000
                        rtot += AIDShivbyage.Item("Cohort1").Value
                        ' With a HIVRATE entry, the two-cohort total so far is re-split by the
                        ' pattern's ratio for cohorts 0 and 1, which leaves rtot unchanged; for
                        ' example, rtot 2 with pattern values 3 and 1 gives 1.5 and 0.5. Without
                        ' an entry, the raw values stay.
                        If HIVRATE.ContainsKey(regnum) AndAlso HIVRATE.Item(regnum) IsNot Nothing Then
                            ' A rate below 10 selects the standard pattern and 10 or more selects
                            ' the heavy one; the same test picks the pattern in every later step
                            ' for this row.
                            If HIVRATE.Item(regnum) < 10 Then
                                AIDShivbyage.Item("Cohort0") = rtot * aidsdeathsbyageM(0) / (aidsdeathsbyageM(0) + aidsdeathsbyageM(1))
                                AIDShivbyage.Item("Cohort1") = rtot * aidsdeathsbyageM(1) / (aidsdeathsbyageM(0) + aidsdeathsbyageM(1))
                            Else
                                AIDShivbyage.Item("Cohort0") = rtot * aidsdeathsbyageHeavyM(0) / (aidsdeathsbyageHeavyM(0) + aidsdeathsbyageHeavyM(1))
                                AIDShivbyage.Item("Cohort1") = rtot * aidsdeathsbyageHeavyM(1) / (aidsdeathsbyageHeavyM(0) + aidsdeathsbyageHeavyM(1))
                            End If
                        End If
                        ' Cohort co reads property R(co+1) by reflection, so cohort 2 uses R3 and
                        ' cohort 17 uses R18; if a property name is absent, GetProperty returns
                        ' Nothing and GetValue fails.
                        For co As Integer = 2 To 17
                            Dim rtocounts As Single = CSng(GetType(HealthDetailedDeathsRegs).GetProperty("R" & (co + 1).ToString).GetValue(hddReg, Nothing))
                            AIDShivbyage.Item("Cohort" & co.ToString) = (rtocounts * If(agedstM.ContainsKey(regname), agedstM.Item(regname).Item("Cohort" & co.ToString), 0)) / 1000
                            rtot += AIDShivbyage.Item("Cohort" & co.ToString).Value
                        Next
                        ' Cohorts 18 through NCohorts all share rate R19, and only those where at
                        ' least one pattern has a value are computed; the rest keep Nothing.
                        For i As Integer = 18 To cntx.NCohorts
                            If aidsdeathsbyageM(i) IsNot Nothing OrElse aidsdeathsbyageHeavyM(i) IsNot Nothing Then
                                Dim rtocounts As Single = CSng(GetType(HealthDetailedDeathsRegs).GetProperty("R19").GetValue(hddReg, Nothing))
                                AIDShivbyage.Item("Cohort" & i.ToString) = (rtocounts * If(agedstM.ContainsKey(regname), agedstM.Item(regname).Item("Cohort" & i.ToString), 0)) / 1000
                                rtot += AIDShivbyage.Item("Cohort" & i.ToString).Value
                                wrthiv0to5 += AIDShivbyage.Item("Cohort" & i.ToString).Value
                            End If
                            ' The pattern sums count every non-null entry from 18 up, whether or
                            ' not that cohort was computed above.
                            If aidsdeathsbyageM(i) IsNot Nothing Then
                                AIDSHIVByAgeMax5plus += aidsdeathsbyageM(i)
                            End If
                            If aidsdeathsbyageHeavyM(i) IsNot Nothing Then
                                AIDSHIVByAgeHeavyMax5plus += aidsdeathsbyageHeavyM(i)
                            End If
                        Next
                        ' A positive total for cohorts 18 and up is spread across them in
                        ' proportion to the chosen pattern, which keeps their sum; for example, a
                        ' total of 4 with pattern values 1 and 3 gives 1 and 3. A cohort whose
                        ' pattern entry is Nothing becomes Nothing.
                        If wrthiv0to5 > 0 Then
                            If HIVRATE.ContainsKey(regnum) AndAlso HIVRATE.Item(regnum) IsNot Nothing Then
                                If HIVRATE.Item(regnum) < 10 Then
                                    If AIDSHIVByAgeMax5plus > 0 Then
                                        For i As Integer = 18 To cntx.NCohorts
                                            AIDShivbyage.Item("Cohort" & i.ToString) = wrthiv0to5 * aidsdeathsbyageM(i) / AIDSHIVByAgeMax5plus
                                        Next
                                    End If
                                Else
                                    ' The Single is converted to Boolean here, so any nonzero
                                    ' heavy sum, even a negative one, enters the loop.
                                    If AIDSHIVByAgeHeavyMax5plus Then
                                        For i As Integer = 18 To cntx.NCohorts
                                            AIDShivbyage.Item("Cohort" & i.ToString) = wrthiv0to5 * aidsdeathsbyageHeavyM(i) / AIDSHIVByAgeHeavyMax5plus
                                        Next
                                    End If
                                End If
                            End If
                        End If

                        ' Dividing by rtot turns the values into shares of the row total; Nothing
                        ' cohorts stay Nothing, since nullable arithmetic propagates it.
                        If rtot > 0 Then
                            For i As Integer = 0 To cntx.NCohorts
                                AIDShivbyage.Item("Cohort" & i.ToString) = AIDShivbyage.Item("Cohort" & i.ToString) / rtot 'this is the distribution by cohorts
                            Next
                        Else
                            ' When the total is zero or negative, the chosen pattern is copied
                            ' as-is; if the region has no HIVRATE entry, the unnormalized values
                            ' are kept.
                            If HIVRATE.ContainsKey(regnum) AndAlso HIVRATE.Item(regnum) IsNot Nothing Then
                                If HIVRATE.Item(regnum) < 10 Then
                                    For i As Integer = 0 To cntx.NCohorts
                                        AIDShivbyage.Item("Cohort" & i.ToString) = aidsdeathsbyageM(i)
                                    Next
                                Else
                                    For i As Integer = 0 To cntx.NCohorts
                                        AIDShivbyage.Item("Cohort" & i.ToString) = aidsdeathsbyageHeavyM(i)
                                    Next
                                End If
                            End If
                        End If
                        ' Dictionary.Add throws if a male table for this region name was already
                        ' stored.
                        aidsdeathsbyageGBDM.Add(regname, AIDShivbyage)
                    Else '!!! FEMALES !!!
                        ' Female branch: the same steps as the male branch, using agedstF and the
                        ' F pattern arrays.
                        Dim AIDShivbyage As New Dictionary(Of String, Single?)
                        For i As Integer = 0 To cntx.NCohorts
                            AIDShivbyage.Add("Cohort" & i.ToString, New Single?)
                        Next
                        'compute the table for the first 5 years
                        AIDShivbyage.Item("Cohort0") = (CSng(hddReg.R0) * If(agedstF.ContainsKey(regname), agedstF.Item(regname).Item("Cohort0"), 0)) / 1000
                        rtot += AIDShivbyage.Item("Cohort0").Value
                        AIDShivbyage.Item("Cohort1") = (CSng(hddReg.R1) * If(agedstF.ContainsKey(regname), agedstF.Item(regname).Item("Cohort1"), 0)) / 1000
                        rtot += AIDShivbyage.Item("Cohort1").Value
                        ' Same first-two-cohort re-split as for males, with the female patterns.
                        If HIVRATE.ContainsKey(regnum) AndAlso HIVRATE.Item(regnum) IsNot Nothing Then
                            If HIVRATE.Item(regnum) < 10 Then
                                AIDShivbyage.Item("Cohort0") = rtot * aidsdeathsbyageF(0) / (aidsdeathsbyageF(0) + aidsdeathsbyageF(1))
                                AIDShivbyage.Item("Cohort1") = rtot * aidsdeathsbyageF(1) / (aidsdeathsbyageF(0) + aidsdeathsbyageF(1))
                            Else
                                AIDShivbyage.Item("Cohort0") = rtot * aidsdeathsbyageHeavyF(0) / (aidsdeathsbyageHeavyF(0) + aidsdeathsbyageHeavyF(1))
                                AIDShivbyage.Item("Cohort1") = rtot * aidsdeathsbyageHeavyF(1) / (aidsdeathsbyageHeavyF(0) + aidsdeathsbyageHeavyF(1))
                            End If
                        End If

                        ' Same R(co+1) mapping as for males: cohort 2 reads R3 and cohort 17 reads
                        ' R18.
                        For co As Integer = 2 To 17
                            Dim rtocounts As Single = CSng(GetType(HealthDetailedDeathsRegs).GetProperty("R" & (co + 1).ToString).GetValue(hddReg, Nothing))
                            AIDShivbyage.Item("Cohort" & co.ToString) = (rtocounts * If(agedstF.ContainsKey(regname), agedstF.Item(regname).Item("Cohort" & co.ToString), 0)) / 1000
                            rtot += AIDShivbyage.Item("Cohort" & co.ToString).Value
                        Next
                        ' Cohorts 18 and up use R19, and only where a female pattern has a value.
                        For i As Integer = 18 To cntx.NCohorts
                            If aidsdeathsbyageF(i) IsNot Nothing OrElse aidsdeathsbyageHeavyF(i) IsNot Nothing Then
                                Dim rtocounts As Single = CSng(GetType(HealthDetailedDeathsRegs).GetProperty("R19").GetValue(hddReg, Nothing))
                                AIDShivbyage.Item("Cohort" & i.ToString) = (rtocounts * If(agedstF.ContainsKey(regname), agedstF.Item(regname).Item("Cohort" & i.ToString), 0)) / 1000
                                rtot += AIDShivbyage.Item("Cohort" & i.ToString).Value
                                wrthiv0to5 += AIDShivbyage.Item("Cohort" & i.ToString).Value
                            End If
                            If aidsdeathsbyageF(i) IsNot Nothing Then
                                AIDSHIVByAgeMax5plus += aidsdeathsbyageF(i)
                            End If
                            If aidsdeathsbyageHeavyF(i) IsNot Nothing Then
                                AIDSHIVByAgeHeavyMax5plus += aidsdeathsbyageHeavyF(i)
                            End If
                        Next

                        ' Re-spreads the 18-and-up total by the female pattern, keeping its sum.
                        If wrthiv0to5 > 0 Then
                            If HIVRATE.ContainsKey(regnum) AndAlso HIVRATE.Item(regnum) IsNot Nothing Then
                                If HIVRATE.Item(regnum) < 10 Then
                                    If AIDSHIVByAgeMax5plus > 0 Then
                                        For i As Integer = 18 To cntx.NCohorts
                                            AIDShivbyage.Item("Cohort" & i.ToString) = wrthiv0to5 * aidsdeathsbyageF(i) / AIDSHIVByAgeMax5plus
                                        Next
                                    End If
                                Else
                                    ' Any nonzero heavy sum counts as True here.
                                    If AIDSHIVByAgeHeavyMax5plus Then
                                        For i As Integer = 18 To cntx.NCohorts
                                            AIDShivbyage.Item("Cohort" & i.ToString) = wrthiv0to5 * aidsdeathsbyageHeavyF(i) / AIDSHIVByAgeHeavyMax5plus
                                        Next
                                    End If
                                End If
                            End If
                        End If

                        ' Turns the female values into shares of rtot.
                        If rtot > 0 Then
                            For i As Integer = 0 To cntx.NCohorts
                                AIDShivbyage.Item("Cohort" & i.ToString) = AIDShivbyage.Item("Cohort" & i.ToString) / rtot
                            Next
                        Else
                            ' The non-positive total falls back to the chosen female pattern.
                            If HIVRATE.ContainsKey(regnum) AndAlso HIVRATE.Item(regnum) IsNot Nothing Then
                                If HIVRATE.Item(regnum) < 10 Then
                                    For i As Integer = 0 To cntx.NCohorts
                                        AIDShivbyage.Item("Cohort" & i.ToString) = aidsdeathsbyageF(i)
                                    Next
                                Else
                                    For i As Integer = 0 To cntx.NCohorts
                                        AIDShivbyage.Item("Cohort" & i.ToString) = aidsdeathsbyageHeavyF(i)
                                    Next
                                End If
                            End If
                        End If
                        ' Add throws if a female table for this region name was already stored.
                        aidsdeathsbyageGBDF.Add(regname, AIDShivbyage)
                    End If
                Next
            End Using
        End Sub
    End Class
End Module
