' Adds up per-region cohort values into fourteen named region groups, and searches for a mortality
' scaling factor whose life expectancy matches a target. BuildPopGroup looks up each group's
' member regions in the grouping tables. It adds their male and female cohort values into
' two-dimensional arrays whose first index is the group number. matchMortWLifeExp bisects a factor
' range by recursion, building an abridged life table at each midpoint. It can rewrite the cohort
' 0 and 1 rates in MortDist, storing them divided by the current midpoint.
Imports IFs.Data
Imports System.Reflection
Imports System.Resources

Partial Module HealthMod
    Partial Public Class HealthAggregator : Inherits Commons.DefaultSumAggregator

        ''' <summary>
        ''' Values are added to whatever the arrays already hold, with null counted as 0, so
        ''' repeated calls accumulate. The arrays need at least 15 rows and NCohorts + 1 columns.
        ''' WHOIndex.Add throws if the dictionary already holds keys 1 to 14.
        ''' </summary>
        Private Sub BuildPopGroup(agedstM As Dictionary(Of String, Dictionary(Of String, Single?)), agedstF As Dictionary(Of String, Dictionary(Of String, Single?)), ByRef agedstWHOM As Single?(,), ByRef agedstWHOF As Single?(,), ByRef WHOIndex As Dictionary(Of Integer, String), cntx As IRebuildFacade)
            Dim i As Integer
            ' Slot 0 stays unused so that each group number matches its array row.
            Dim lof(14) As String
            lof(1) = "WHO Afro D"
            lof(2) = "WHO Afro E"
            lof(3) = "WHO Amro A"
            lof(4) = "WHO Amro B"
            lof(5) = "WHO Amro D"
            lof(6) = "WHO Emro B"
            lof(7) = "WHO Emro D"
            lof(8) = "WHO Euro A"
            lof(9) = "WHO Euro B"
            lof(10) = "WHO Euro C"
            lof(11) = "WHO Searo B"
            lof(12) = "WHO Searo D"
            lof(13) = "WHO Wpro A"
            lof(14) = "WHO Wpro B"

            For iWHO = 1 To 14
                WHOIndex.Add(iWHO, lof(iWHO))
                Using cx = New IFsContext
                    ' Region names returned here are the keys into agedstM and agedstF. A listed
                    ' region missing from a dictionary adds 0.
                    Dim li = From GI In cx.GroupIDNewFull Join G In cx.GroupingFull On GI.GroupNum Equals G.GroupId Where GI.GroupName = lof(iWHO) Order By G.RegionId Select Key = G.RegionId, Value = G.RegionName
                    For Each w In li
                        For i = 0 To cntx.NCohorts
                            agedstWHOM(iWHO, i) = agedstWHOM(iWHO, i).GetValueOrDefault + If(agedstM.ContainsKey(w.Value), agedstM(w.Value).Item("Cohort" & CStr(i)).GetValueOrDefault, 0)
                            agedstWHOF(iWHO, i) = agedstWHOF(iWHO, i).GetValueOrDefault + If(agedstF.ContainsKey(w.Value), agedstF(w.Value).Item("Cohort" & CStr(i)).GetValueOrDefault, 0)
                        Next
                    Next
                End Using
            Next
        End Sub


        Public Function matchMortWLifeExp(ByRef MortDist As Dictionary(Of String, Dictionary(Of String, Single?)), RegionName As String, TargetLE As Single, mFactorMin As Single, mFactorMax As Single,
                                          ByRef bCancelMsg As Boolean, cntx As IRebuildFacade, Optional INFMORdata As Single = 0, Optional CHILDDTHRData As Single = 0)
            Dim mFactorMid As Single = (mFactorMax + mFactorMin) / 2
            ' The infant rate is stored divided by the midpoint so that scaling it back gives
            ' INFMORdata / 1000. For example, 30 with a midpoint of 1.5 stores 0.02, which scales
            ' back to 0.03. This line indexes MortDist directly, so RegionName must be present.
            If INFMORdata > 0 And mFactorMid > 0 Then MortDist(RegionName).Item("Cohort0") = INFMORdata / 1000.0F / mFactorMid
            Dim IMORegion = If(MortDist.ContainsKey(RegionName), MortDist(RegionName).Item("Cohort0").GetValueOrDefault() * mFactorMid, 0)
            Dim LifeExp As Single = 0
            Dim pAliveCurrentCohort As Single = 1
            Dim lle, mm0_1, m, p, aa, ax As Single
            Dim na, n As Integer

            ' Cohort 0 spans 1 year, cohort 1 spans 4 years, each later cohort spans 5 years, and
            ' the last cohort is open-ended.
            For i As Integer = 0 To cntx.NCohorts
                If i = 0 Then
                    n = 1
                ElseIf i = 1 Then
                    n = 4
                Else
                    n = 5
                End If

                m = If(MortDist.ContainsKey(RegionName), MortDist(RegionName).Item("Cohort" & i.ToString()).GetValueOrDefault() * mFactorMid, 0)
                If i = 0 Then
                    If m >= 0.107 Then
                        ax = 0.34
                    Else
                        ' ax is the average years lived by infants who die in the interval. For m
                        ' = 0.05 it gives 0.049 + 0.1371 = 0.1861.
                        ax = 0.049 + 2.742 * m
                    End If
                    aa = ax
                ElseIf i = 1 Then
                    If IMORegion >= 0.107 Then
                        ax = 1.356
                    Else
                        ax = 1.587 - 2.167 * IMORegion
                    End If

                    If CHILDDTHRData > 0 And mFactorMid > 0 Then
                        ' Survival to age 5 divided by survival past age 1 gives survival across
                        ' ages 1 to 4. Here m is the death probability for that span, which the
                        ' next lines turn into a rate using m = q / (4 - q(4 - ax)).
                        m = 1.0F - (1.0F - CHILDDTHRData / 1000.0F) / (1.0F - IMORegion / (1.0F + (1.0F - aa) * IMORegion))
                        mm0_1 = 4.0F - (1.0F - (1.0F - CHILDDTHRData / 1000.0F) / (1.0F - IMORegion / (1.0F + (1.0F - aa) * IMORegion))) * (4.0F - ax)
                        m /= mm0_1
                        If m < 0.0F Then m = 0.02 * IMORegion
                        MortDist(RegionName).Item("Cohort" & i.ToString()) = m / mFactorMid
                    End If
                Else
                    ax = 2.5
                End If

                If i = cntx.NCohorts Then
                    p = 1
                Else
                    ' This converts the rate into the probability of dying within the cohort,
                    ' capped at 1. In the last cohort everyone dies.
                    p = n * m / (1.0F + (n - ax) * m)
                    If p > 1.0F Then p = 1.0F
                End If

                If i < cntx.NCohorts Then
                    ' Survivors add n person-years each, and those who die add ax each.
                    LifeExp = LifeExp + pAliveCurrentCohort * (1.0F - p) * n + pAliveCurrentCohort * p * ax
                Else
                    ' The open-ended cohort adds survivors divided by its rate. It adds nothing
                    ' when the rate is 0.
                    If m > 0 Then LifeExp = LifeExp + pAliveCurrentCohort / m
                End If
                pAliveCurrentCohort *= 1.0F - p
            Next

            ' Check if adjusted LifeExp is either close to TargetLE or if adjustment factor is close to zero.
            Dim adjusted = (TargetLE - LifeExp) / LifeExp
            If Math.Abs(adjusted) < 0.001 Then
                Return mFactorMid
            ElseIf mFactorMin >= mFactorMax OrElse mFactorMid <= mFactorMin OrElse mFactorMid >= mFactorMax Then
                If Not bCancelMsg Then
                    Debug.WriteLine("Not possible to find matching factor between Mortality And Life Expectancy for " & RegionName & "- Matching Mort. And Lif. Exp.")
                    bCancelMsg = True
                End If
                If mFactorMin > mFactorMax Then Return 1 Else Return mFactorMid
            ElseIf adjusted > 0 Then
                ' Computed life expectancy is below target, so the search continues in the lower
                ' half of the factor range, which means less mortality.
                Return matchMortWLifeExp(MortDist, RegionName, TargetLE, mFactorMin, mFactorMid, bCancelMsg, cntx, INFMORdata, CHILDDTHRData)
            Else
                Return matchMortWLifeExp(MortDist, RegionName, TargetLE, mFactorMid, mFactorMax, bCancelMsg, cntx, INFMORdata, CHILDDTHRData)
            End If

        End Function

    End Class

End Module
