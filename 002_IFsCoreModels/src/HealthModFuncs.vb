' Builds a per-age, per-type, per-sex table of Swedish mortality rates per thousand from the
' database. It then uses the cohort-to-cohort growth of that table to reshape each region's
' detailed mortality curve in modmordstdet, and separately derives smoking shift factors from
' GDP-based functions. Load5yrDistributions must fill LowMortLimit before AdjustJcurveShape reads
' it. AdjustJcurveShape changes modmordstdet in place, region by region, and hands a region to
' ReAdjustRegJcurveShape for a simpler second pass when any of its steps is rejected or wraps
' around. Every reshaping step moves an amount between one type column and the dominant column at
' a cohort, so that cohort's column total is unchanged, and the counter-move at the neighbouring
' cohort is scaled by a ratio of agedst values.
Imports ifs.data
Imports Microsoft.EntityFrameworkCore

Partial Public Module HealthMod

#Region "Shaping"

    ''' <summary>
    ''' Fills LowMortLimit(cohort, type, sex) with Swedish rates per thousand (deaths divided by
    ''' population times 1000) and keeps a running sum over types in type slot 15. The array is
    ''' taken ByRef because ReDim replaces it with a fresh zeroed array, and cells whose source
    ''' population is not positive stay 0.
    ''' </summary>
    Private Sub Load5yrDistributions(ByRef LowMortLimit(,,) As Double, context As IForecastContext)

        ' Dimensions run 0..NCohorts, 0..15 and 0..2; slot 15 of the second dimension collects the
        ' per-cohort sum over types.
        ReDim LowMortLimit(NCohorts, 15, 2)

        ' Key of the bucket labelled Sweden in dimension 1, used below to index
        ' Population.modmordst; Single throws if that label is absent or appears more than once.
        Dim regionId As Integer = context.GetDimension(1).Buckets.Where(Function(m) m.Value = "Sweden").Select(Function(R) R).Single().Key

        ' The database context is disposed when the Using block ends, so all rows are read inside
        ' it.
        Using IFsContext As New IFsContext

            ' Each row carries one type and one sex; several rows for the same pair would
            ' overwrite the per-cohort cells but add twice into slot 15.
            For Each row In IFsContext.HealthDetailed5YearsDeathsRegs.Where(Function(m) m.RegionName = "Sweden")

                Dim gender As Integer = row.Sex
                Dim typeId = row.TypeId

                ' Cohorts 0 and 1 come from dedicated columns, e.g. 12 deaths over 4000 people
                ' gives 3 per thousand; CSng rounds the rate to single precision before it is
                ' stored.
                LowMortLimit(0, typeId, gender) = CSng(row.Deaths2 / row.Pop2 * 1000)
                LowMortLimit(1, typeId, gender) = CSng(row.Deaths3 / row.Pop3 * 1000)

                ' Stops at NCohorts-1; the top cohort has no source column and is filled from the
                ' Population profile below.
                For h = 2 To NCohorts - 1
                    ' DeathPop(h + 5) yields a pair whose Key is read as deaths and Value as
                    ' population, so cohort 2 uses offset 7; a population of zero or less leaves
                    ' the cell at 0.
                    Dim deathsPop = row.DeathPop(h + 5)
                    If deathsPop.Value > 0 Then
                        LowMortLimit(h, typeId, gender) = CSng(deathsPop.Key / deathsPop.Value * 1000)
                    End If
                Next

                ' Extrapolates the top cohort from cohort NCohorts-1 using the step in the Swedish
                ' modmordst profile, e.g. 80 × 150 / 100 = 120 when modmordst goes from 100 to
                ' 150; a zero denominator leaves it 0.
                If Population.modmordst(NCohorts - 1, regionId, gender) > 0 Then
                    LowMortLimit(NCohorts, typeId, gender) = LowMortLimit(NCohorts - 1, typeId, gender) * Population.modmordst(NCohorts, regionId, gender) / Population.modmordst(NCohorts - 1, regionId, gender)
                End If

                ' The sum into slot 15 covers cohorts 0..NCohorts-1 only, so the extrapolated top
                ' cohort is not part of the total.
                For h = 0 To NCohorts - 1
                    LowMortLimit(h, 15, gender) += LowMortLimit(h, typeId, gender)
                Next

            Next

        End Using

    End Sub

    ''' <summary>
    ''' For each region, picks the dominant column for this sex and turns the Swedish limits into
    ''' per-type proxy growth rates. It then walks up from age index 10, steepening any type column
    ''' whose rise into the next cohort is flatter than its proxy by moving rate to and from the
    ''' dominant column. modmordstdet is changed in place; this sex's columns are gender, gender+2,
    ''' ..., and each maps to a type by the halving used for nFDy.
    ''' </summary>
    Private Sub AdjustJcurveShape(modmordstdet As Double(,,), LowMortLimit(,,) As Double, Ntypes As Integer, gender As Integer, agedst As Double(,,))
        'This subroutine adjusts the J-Curve of mortality rates
        Dim nF As Integer
        Dim regmortInc As Single
        Dim ProxyGrowth(,) As Single
        Dim totglobjinc() As Single
        Dim regmortinc2 As Single
        Dim mresolvedjcurv As Single
        Dim nMDy As Integer
        Dim nFDy As Integer

        ' First age index the main pass examines; proxy growth starts one cohort below it, and the
        ' wrap-around step returns compensation to this cohort.
        Dim mMaxAge As Integer = 10
        ' Set when any step for the region is rejected or wraps, and triggers
        ' ReAdjustRegJcurveShape for that region.
        Dim jcadjoff As Boolean
        Dim jcadjoffaft As Boolean
        ' Per type, the lowest cohort at which the proposed value was chosen, with 0 meaning none
        ' yet; a value from 1 to 11 switches the second adjustment to the forward path.
        Dim mreglowest As Integer()
        Dim totjinc As Single()
        Dim mresolvedjcurvinc1 As Single
        Dim proposedjcurv As Single
        Dim addonadj As Single
        Dim nFAge As Integer
        Dim ActualRegFemaleChange As Single
        Dim ActualRegMaleChangeBfRegAdjmt As Single
        Dim ActualRegMaleChangeAfterRegAdj As Single
        Dim jcadjnext As Boolean

        For R As Integer = 1 To NR

            ' Per-region state is reset here, so limits found for one region never carry into the
            ' next.
            jcadjoff = False
            mreglowest = New Integer(14) {}
            totjinc = New Single(NCohorts) {}
            totglobjinc = New Single(NCohorts) {}
            ProxyGrowth = New Single(NCohorts, 14) {}
            ' Starts with column gender+18 and scans columns gender+2..12 at the top cohort; the
            ' largest value wins, and ties keep the earlier column, e.g. for gender 1 the
            ' candidates are 19, 3, 5, 7, 9, 11.
            regmortinc2 = CSng(modmordstdet(NCohorts, R, gender + 18))
            nMDy = gender + 18
            For nF = gender + 2 To 12 Step 2
                If regmortinc2 < modmordstdet(NCohorts, R, nF) Then
                    regmortinc2 = CSng(modmordstdet(NCohorts, R, nF))
                    nMDy = nF
                End If
            Next
            ' Converts the dominant column into its type index (column 2k gives k for gender 2,
            ' column 2k-1 gives k for gender 1), e.g. 19 gives 10; both divisions are exact, and
            ' nFDy indexes ProxyGrowth for the dominant column.
            If gender = 2 Then
                nFDy = CInt(nMDy / 2)
            Else
                nFDy = CInt((nMDy + 1) / 2)
            End If
            ' Runs one cohort wider than the main pass on each side: H1 = 9 builds growth for
            ' cohort 8, and H1 = NCohorts builds growth for NCohorts-1. All of this uses the
            ' region's values before any adjustment.
            For H1 = mMaxAge - 1 To NCohorts
                For nF = gender To Ntypes - 2 Step 2
                    ' totjinc(H1) sums every type column of this sex at the cohort, covering
                    ' columns gender up to Ntypes-2.
                    totjinc(H1) += CSng(modmordstdet(H1, R, nF))
                    If gender = 2 Then
                        nFAge = CInt(nF / 2)
                    Else
                        nFAge = CInt((nF + 1) / 2)
                    End If
                    ' ProxyGrowth(H1-1, type) is the Swedish relative rise from H1-1 to H1, e.g. 4
                    ' to 5 per thousand gives 0.25; a zero base sets 1000000 before the cap below.
                    If LowMortLimit(H1 - 1, nFAge, gender) > 0 Then
                        ProxyGrowth(H1 - 1, nFAge) = CSng((LowMortLimit(H1, nFAge, gender) - LowMortLimit(H1 - 1, nFAge, gender)) / LowMortLimit(H1 - 1, nFAge, gender))
                    Else
                        ProxyGrowth(H1 - 1, nFAge) = 1000000
                    End If

                Next nF
                ' Caps each type's proxy at a quarter of the region's total growth across types,
                ' e.g. totals of 10 then 12 give 0.2 and a cap of 0.05. Cohort 8 is never capped
                ' because this block skips H1 = 9.
                If H1 > mMaxAge - 1 Then
                    ' Both totals zero means no growth; a zero base with a nonzero next total
                    ' gives 1000000, so the cap becomes 250000.
                    If totjinc(H1 - 1) = 0 And totjinc(H1) = 0 Then
                        totglobjinc(H1 - 1) = 0
                    ElseIf totjinc(H1 - 1) = 0 Then
                        totglobjinc(H1 - 1) = 1000000
                    Else
                        totglobjinc(H1 - 1) = (totjinc(H1) - totjinc(H1 - 1)) / totjinc(H1 - 1)
                    End If
                    ' Only types 1 to 14 are capped; a negative total growth gives a negative cap.
                    For nFAge = 1 To 15 - 1
                        If ProxyGrowth(H1 - 1, nFAge) > 0.25 * totglobjinc(H1 - 1) Then
                            ProxyGrowth(H1 - 1, nFAge) = 0.25 * totglobjinc(H1 - 1)
                        End If
                    Next
                End If
            Next
            ' Main pass from age index 10 to NCohorts-1; it reads H1+1 and, for early ages, H1+2
            ' and H1+3.
            For H1 = mMaxAge To NCohorts - 1
                ' Visits this sex's columns up to 20 but skips the dominant column and columns 13
                ' to 18, e.g. for gender 2: 4, 6, 8, 10, 12 and 20, minus nMDy.
                For nF = gender + 2 To 20 Step 2
                    If nF <> nMDy And Not (nF > 12 And nF < 19) Then
                        If gender = 2 Then
                            nFAge = CInt(nF / 2)
                        Else
                            nFAge = CInt((nF + 1) / 2)
                        End If
                        ' All three values must be positive so the ratios below, regmortInc among
                        ' them, never divide by zero.
                        If (modmordstdet(H1, R, nF) > 0.000000001) And (LowMortLimit(H1, nFAge, gender) > 0.000000001) And (modmordstdet(H1, R, nMDy) > 0.000000001) Then
                            'TO GUARD AGAINST DIV BY ZERO
                            regmortInc = CSng(((modmordstdet(H1 + 1, R, nF) - modmordstdet(H1, R, nF)) / modmordstdet(H1, R, nF)))
                            ' The column is too flat when its rise into H1+1 is below the proxy;
                            ' agedst(H1+1) must be positive because it divides the compensation at
                            ' H1+1.
                            If (regmortInc < ProxyGrowth(H1, nFAge)) And (agedst(H1 + 1, R, gender) > 0) Then
                                ' IF REGMORTINC IS BELOW THE THRESHOLD TEST IF PREVIOUS REGIONAL INCREASE TESTS POSITIVE.
                                mresolvedjcurvinc1 = CSng(modmordstdet(H1 - 1, R, nF) * (1.0! + ProxyGrowth(H1 - 1, nFAge)))
                                ' proposedjcurv solves x(1+p+a) = old(H1+1) + old(H1)·a with a =
                                ' agedst(H1)/agedst(H1+1). Lowering H1 to x and adding the removed
                                ' amount times a at H1+1 makes the step into H1+1 exactly p, and
                                ' the agedst-weighted sum of the two cohorts stays fixed. E.g. old
                                ' values 10 and 11 with p 0.2 and a 1 give x ≈ 9.55 and H1+1 ≈
                                ' 11.45. mresolvedjcurvinc1 is the value that rises from H1-1 at
                                ' exactly the earlier proxy.
                                proposedjcurv = CSng((modmordstdet(H1 + 1, R, nF) + modmordstdet(H1, R, nF) * agedst(H1, R, gender) / agedst(H1 + 1, R, gender)) / (1.0! + ProxyGrowth(H1, nFAge) + (agedst(H1, R, gender) / agedst(H1 + 1, R, gender))))
                                ' If the previous-proxy value is not above the proposal, the
                                ' proposal keeps the step from H1-1 at least at its proxy; the
                                ' first cohort where this happens is remembered per type.
                                If mresolvedjcurvinc1 <= proposedjcurv Then
                                    'COMPARE INCREASES. WE HAVE GOT TO GO FUTHER DOWN IN THE AGE RANGE
                                    mresolvedjcurv = proposedjcurv
                                    If mreglowest(nFAge) = 0 Then
                                        mreglowest(nFAge) = H1
                                    End If
                                Else
                                    ' Otherwise the proposal would flatten the step from H1-1.
                                    ' Above age index 11, with no remembered cohort at or below
                                    ' 11, the proposal is still taken; otherwise the value is held
                                    ' at mresolvedjcurvinc1 and the second adjustment handles the
                                    ' remainder.
                                    If ((mreglowest(nFAge) > 11) Or (mreglowest(nFAge) = 0)) And (H1 > 11) Then
                                        mresolvedjcurv = proposedjcurv
                                    Else
                                        mresolvedjcurv = mresolvedjcurvinc1
                                    End If
                                End If
                                ' addonadj is the amount removed from column nF at H1 (negative
                                ' means added); the dominant column gains it at H1 and loses it at
                                ' H1+1, scaled by the agedst ratio.
                                addonadj = CSng(modmordstdet(H1, R, nF) - mresolvedjcurv)
                                ' Relative rise of the dominant column from H1 to H1+1 after the
                                ' move; it is tested below against the dominant type's proxy so
                                ' the move does not flatten that column.
                                ActualRegFemaleChange = CSng(((modmordstdet(H1 + 1, R, nMDy) - addonadj * agedst(H1, R, gender) / agedst(H1 + 1, R, gender)) - (modmordstdet(H1, R, nMDy) + addonadj)) / (modmordstdet(H1, R, nMDy) + addonadj))
                                ' Beyond age index 19 the look-ahead to H1+2 is skipped.
                                jcadjoffaft = (H1 > 19)
                                If jcadjoffaft = False Then
                                    ' The raised H1+1 value must stay at or below the H1+2 value
                                    ' divided by a growth factor built through Amin and AMAX from
                                    ' regmortInc and the H1+1 proxy, so the curve does not dip
                                    ' into H1+2.
                                    jcadjoffaft = CBool(((modmordstdet(H1 + 1, R, nF) + addonadj * agedst(H1, R, gender) / agedst(H1 + 1, R, gender)) <= modmordstdet(H1 + 2, R, nF) / AMAX(1.0! + Amin(regmortInc, ProxyGrowth(H1 + 1, nFAge)), 0.000001)))
                                End If
                                ' Accepts only if every bound holds: the dominant column still
                                ' rises at least its proxy, and all touched values lie between 0
                                ' and 750. The step into H1+1 must also be at least regmortInc,
                                ' and the step from H1-1 at least the Amin of regmortInc and the
                                ' earlier proxy.
                                If (ActualRegFemaleChange >= ProxyGrowth(H1, nFDy) And mresolvedjcurv <= 750 And (modmordstdet(H1 + 1, R, nF) + addonadj * agedst(H1, R, gender) / agedst(H1 + 1, R, gender)) <= 750 And jcadjoffaft And (modmordstdet(H1 + 1, R, nF) + addonadj * agedst(H1, R, gender) / agedst(H1 + 1, R, gender)) >= 0 And (modmordstdet(H1 + 1, R, nF) + addonadj * agedst(H1, R, gender) / agedst(H1 + 1, R, gender)) >= mresolvedjcurv * (1 + regmortInc) And mresolvedjcurv >= 0 And mresolvedjcurv >= modmordstdet(H1 - 1, R, nF) * (1 + Amin(regmortInc, ProxyGrowth(H1 - 1, nFAge)))) And ((modmordstdet(H1, R, nMDy) + addonadj) <= 750) Then
                                    'MEANS MALE CHANGE IS NOT TOO BIG AT AGE AND ALSO THAT FEMALE CHANGE IS NOT TOO BIG AT AGE
                                    modmordstdet(H1, R, nF) = mresolvedjcurv ' This is the adjustment
                                    ' Compensation is scaled by agedst(H1)/agedst(H1+1) so the
                                    ' agedst-weighted total of column nF over the two cohorts is
                                    ' unchanged.
                                    modmordstdet(H1 + 1, R, nF) += addonadj * agedst(H1, R, gender) / agedst(H1 + 1, R, gender)
                                    ' The dominant column gets the mirror image of both moves,
                                    ' keeping each cohort's column total unchanged.
                                    modmordstdet(H1, R, nMDy) += addonadj
                                    ' below we are correcting the error earlier when we were adding to next y (female) instead of subtracting
                                    modmordstdet(H1 + 1, R, nMDy) -= addonadj * agedst(H1, R, gender) / agedst(H1 + 1, R, gender)
                                    'CODE FROM HERE ON IN THIS SUBROUTINE IS A 2ND ADJUSTMENT THAT HAPPENS ONLY WHEN IT NEEDS TO HAPPEN
                                    If (mresolvedjcurvinc1 > proposedjcurv) Then
                                        ' Forward path: when the type's lowest remembered cohort
                                        ' is 1 to 11, or H1 is at most 11, the second move raises
                                        ' the value at H1+1 instead of searching back in age.
                                        If (((mreglowest(nFAge) <= 11) And (mreglowest(nFAge) > 0)) Or (H1 <= 11)) Then 'MEANS NO MORE CHECKS OF PROXYGROWTH NEEDED. THE JCURVE ADJUSTMENTS NEED TO GO ALL THE WAY DOWN
                                            ' CHECK IF WE GO FURTHER UP THE AGE RANGE WITH A 2ND ADJUSTMENT
                                            regmortInc = CSng(((modmordstdet(H1 + 1, R, nF) - modmordstdet(H1, R, nF)) / modmordstdet(H1, R, nF)))
                                            ' Recomputed from the adjusted values; if the column
                                            ' is still too flat into H1+1, H1+1 is set to the
                                            ' adjusted H1 value times one plus the proxy.
                                            If regmortInc < ProxyGrowth(H1, nFAge) Then
                                                mresolvedjcurv = CSng(modmordstdet(H1, R, nF) * (1.0! + ProxyGrowth(H1, nFAge)))
                                                ' Here addonadj is added to column nF at H1+1 and
                                                ' taken from the dominant column; its counter-move
                                                ' goes to H1+2, or to cohort mMaxAge when H1 is 20
                                                ' or more.
                                                addonadj = CSng(mresolvedjcurv - modmordstdet(H1 + 1, R, nF))
                                                ActualRegFemaleChange = CSng(((modmordstdet(H1 + 1, R, nMDy) - addonadj - modmordstdet(H1, R, nMDy)) / modmordstdet(H1, R, nMDy)))
                                                ' Below age index 20 the checks use H1+2 and, below
                                                ' 19, H1+3; agedst(H1+2) must be positive because it
                                                ' divides the compensation, otherwise the step is
                                                ' rejected.
                                                If H1 < 20 Then
                                                    jcadjnext = (agedst(H1 + 2, R, gender) > 0)
                                                    If jcadjnext = True Then
                                                        jcadjoffaft = CBool((modmordstdet(H1 + 2, R, nMDy) + addonadj * agedst(H1 + 1, R, gender) / agedst(H1 + 2, R, gender)) <= 750)
                                                        If jcadjoffaft = True Then
                                                            If H1 < 19 Then
                                                                jcadjoffaft = CBool((modmordstdet(H1 + 2, R, nMDy) + addonadj * agedst(H1 + 1, R, gender) / agedst(H1 + 2, R, gender)) <= modmordstdet(H1 + 3, R, nMDy) / AMAX(1.0! + ProxyGrowth(H1 + 2, nFDy), 0.000001))
                                                            End If
                                                            If jcadjoffaft = True Then
                                                                ' The lowered H1+2 value of column nF must stay
                                                                ' non-negative and keep rising from H1+1 by at least
                                                                ' the Amin of regmortInc and the H1+1 proxy.
                                                                jcadjoffaft = CBool(((modmordstdet(H1 + 2, R, nF) - addonadj * agedst(H1 + 1, R, gender) / agedst(H1 + 2, R, gender)) >= 0))
                                                                If jcadjoffaft = True Then
                                                                    jcadjoffaft = CBool(((modmordstdet(H1 + 2, R, nF) - addonadj * agedst(H1 + 1, R, gender) / agedst(H1 + 2, R, gender)) >= modmordstdet(H1 + 1, R, nF) * (1.0! + Amin(regmortInc, ProxyGrowth(H1 + 1, nFAge)))))
                                                                End If
                                                            End If
                                                        End If
                                                    Else
                                                        jcadjoffaft = False
                                                    End If
                                                Else
                                                    ' From age index 20 the counter-move wraps back to
                                                    ' cohort mMaxAge (10), so the checks use cohorts
                                                    ' mMaxAge+1 and mMaxAge-1 instead of H1+2; jcadjnext
                                                    ' is forced on because no agedst test applies here.
                                                    jcadjnext = True
                                                    jcadjoffaft = CBool((modmordstdet(mMaxAge, R, nMDy) + addonadj * agedst(H1 + 1, R, gender) / agedst(mMaxAge, R, gender) <= 750))
                                                    If jcadjoffaft = True Then
                                                        jcadjoffaft = (((modmordstdet(mMaxAge, R, nMDy) + addonadj * agedst(H1 + 1, R, gender) / agedst(mMaxAge, R, gender) <= modmordstdet(mMaxAge + 1, R, nMDy) / AMAX(1.0! + ProxyGrowth(mMaxAge, nFDy), 0.000001))))
                                                        If jcadjoffaft = True Then
                                                            jcadjoffaft = CBool((((modmordstdet(mMaxAge, R, nF) - addonadj * agedst(H1 + 1, R, gender) / agedst(mMaxAge, R, gender)) >= 0)))
                                                            If jcadjoffaft = True Then
                                                                jcadjoffaft = (((modmordstdet(mMaxAge, R, nF) - addonadj * agedst(H1 + 1, R, gender) / agedst(mMaxAge, R, gender)) >= (modmordstdet(mMaxAge - 1, R, nF) * (1.0! + Amin(regmortInc, 0)))))
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                                ' Accepted only if the dominant column's rise still
                                                ' meets its proxy, the new value is at most 750 and
                                                ' the neighbour checks passed; any failure flags the
                                                ' region for ReAdjustRegJcurveShape.
                                                If ActualRegFemaleChange >= ProxyGrowth(H1, nFDy) And jcadjnext = True And mresolvedjcurv <= 750 And jcadjoffaft = True Then
                                                    'MEANS MALE CHANGE IS NOT TOO BIG AT AGE AND ALSO THAT FEMALE CHANGE IS NOT TOO BIG AT AGE
                                                    modmordstdet(H1 + 1, R, nF) = mresolvedjcurv ' This is the adjustment
                                                    If H1 < 20 Then
                                                        modmordstdet(H1 + 2, R, nF) -= addonadj * agedst(H1 + 1, R, gender) / agedst(H1 + 2, R, gender)
                                                    Else
                                                        modmordstdet(mMaxAge, R, nF) -= addonadj * agedst(H1 + 1, R, gender) / agedst(mMaxAge, R, gender)
                                                        ' A wrapped move also flags the region, so
                                                        ' ReAdjustRegJcurveShape revisits cohorts from 10
                                                        ' upward, including the one just changed.
                                                        jcadjoff = True
                                                    End If
                                                    modmordstdet(H1 + 1, R, nMDy) -= addonadj
                                                    If H1 < 20 Then
                                                        modmordstdet(H1 + 2, R, nMDy) += addonadj * agedst(H1 + 1, R, gender) / agedst(H1 + 2, R, gender)
                                                    Else
                                                        modmordstdet(mMaxAge, R, nMDy) += addonadj * agedst(H1 + 1, R, gender) / agedst(mMaxAge, R, gender)
                                                    End If
                                                Else
                                                    jcadjoff = True
                                                End If
                                            End If

                                        Else ' MEANS TEST PROXYGROWTH BY SEARCHING BACK IN AGE AFTER THE INITIAL 2ND ADJUSTMENT
                                            ' Backward path: walks down from H1-1 to 11, lowering
                                            ' column nF at H2 to exactly proxy growth into H2+1
                                            ' and moving the excess to H2-1. It stops when a step
                                            ' is rejected, when a cohort already rises at its
                                            ' proxy, or when H2-1 needs no further change.
                                            For H2 = H1 - 1 To 11 Step -1
                                                regmortInc = CSng(((modmordstdet(H2 + 1, R, nF) - modmordstdet(H2, R, nF)) / modmordstdet(H2, R, nF)))
                                                ' agedst(H2-1) divides the compensation, so it must
                                                ' be positive; a cohort that already rises at its
                                                ' proxy ends the search.
                                                If (regmortInc < ProxyGrowth(H2, nFAge) And agedst(H2 - 1, R, gender) > 0) Then
                                                    ' mresolvedjcurvinc1 solves x(1/(1+q) + b) =
                                                    ' old(H2-1) + old(H2)·b with b =
                                                    ' agedst(H2)/agedst(H2-1) and q the H2-1 proxy; it
                                                    ' is the H2 value at which moving the excess to H2-1
                                                    ' leaves the step from H2-1 exactly q. proposedjcurv
                                                    ' is old(H2+1)/(1+p), e.g. 12/1.2 = 10 for p 0.2.
                                                    mresolvedjcurvinc1 = CSng((modmordstdet(H2 - 1, R, nF) + modmordstdet(H2, R, nF) * agedst(H2, R, gender) / agedst(H2 - 1, R, gender)) / (1.0! / (1.0! + ProxyGrowth(H2 - 1, nFAge)) + (agedst(H2, R, gender) / agedst(H2 - 1, R, gender))))
                                                    proposedjcurv = CSng(modmordstdet(H2 + 1, R, nF) / (1.0! + ProxyGrowth(H2, nFAge)))
                                                    mresolvedjcurv = proposedjcurv
                                                    ' When the proposal is not below that value, H2 is
                                                    ' recorded as the type's lowest cohort if it is
                                                    ' lower than any earlier one.
                                                    If (mresolvedjcurv >= mresolvedjcurvinc1) Then
                                                        ' THIS MEANS THAT WE SHOULD NOT ADJUST AFTER mresolvedjcurvinc1
                                                        If (mreglowest(nFAge) = 0) Or (mreglowest(nFAge) > H2) Then
                                                            mreglowest(nFAge) = H2
                                                        End If
                                                    End If
                                                    addonadj = CSng(modmordstdet(H2, R, nF) - mresolvedjcurv)
                                                    ' Each of the three rises has a zero-denominator
                                                    ' fallback of +100 or -100 by the sign of the
                                                    ' numerator, so the test against the proxy is still
                                                    ' decided by direction.
                                                    If ((modmordstdet(H2, R, nMDy) + addonadj) <> 0) Then
                                                        ActualRegFemaleChange = CSng(((modmordstdet(H2 + 1, R, nMDy) - (modmordstdet(H2, R, nMDy) + addonadj)) / (modmordstdet(H2, R, nMDy) + addonadj)))
                                                    Else
                                                        If ((modmordstdet(H2 + 1, R, nMDy) > (modmordstdet(H2, R, nMDy) + addonadj))) Then
                                                            ActualRegFemaleChange = 100
                                                        Else
                                                            ActualRegFemaleChange = -100
                                                        End If
                                                    End If
                                                    ' Dominant-column rise from the lowered H2-1 value
                                                    ' to the raised H2 value.
                                                    If ((modmordstdet(H2 - 1, R, nMDy) - addonadj * agedst(H2, R, gender) / agedst(H2 - 1, R, gender)) <> 0) Then ' This is before any change have been made to rates
                                                        ActualRegMaleChangeBfRegAdjmt = CSng(((modmordstdet(H2, R, nMDy) + addonadj) - (modmordstdet(H2 - 1, R, nMDy) - addonadj * agedst(H2, R, gender) / agedst(H2 - 1, R, gender))) / (modmordstdet(H2 - 1, R, nMDy) - addonadj * agedst(H2, R, gender) / agedst(H2 - 1, R, gender)))
                                                    Else
                                                        If (((modmordstdet(H2, R, nMDy) + addonadj) - (modmordstdet(H2 - 1, R, nMDy) - addonadj * agedst(H2, R, gender) / agedst(H2 - 1, R, gender))) > 0) Then
                                                            ActualRegMaleChangeBfRegAdjmt = 100
                                                        Else
                                                            ActualRegMaleChangeBfRegAdjmt = -100
                                                        End If
                                                    End If
                                                    ' Dominant-column rise from H2-2 into the lowered
                                                    ' H2-1 value; H2 is at least 11, so H2-2 is never
                                                    ' below 9.
                                                    If (modmordstdet(H2 - 2, R, nMDy) <> 0) Then
                                                        ActualRegMaleChangeAfterRegAdj = CSng((((modmordstdet(H2 - 1, R, nMDy) - addonadj * agedst(H2, R, gender) / agedst(H2 - 1, R, gender)) - modmordstdet(H2 - 2, R, nMDy)) / modmordstdet(H2 - 2, R, nMDy)))
                                                    Else
                                                        If ((modmordstdet(H2 - 1, R, nMDy) - addonadj * agedst(H2, R, gender) / agedst(H2 - 1, R, gender) - (modmordstdet(H2 - 2, R, nMDy))) > 0) Then
                                                            ActualRegMaleChangeAfterRegAdj = 100
                                                        Else
                                                            ActualRegMaleChangeAfterRegAdj = -100
                                                        End If
                                                    End If
                                                    ' THE ABOVE LINES TEST ACTUALREGMALECHANGEBFREGADJ AND ACTUALREGMALECHANGEAFTERREGADJ
                                                    If (ActualRegFemaleChange >= ProxyGrowth(H2, nFDy) And ActualRegMaleChangeBfRegAdjmt >= ProxyGrowth(H2 - 1, nFDy) And ActualRegMaleChangeAfterRegAdj >= ProxyGrowth(H2 - 2, nFDy) And mresolvedjcurv <= 750 And modmordstdet(H2 - 1, R, nMDy) - addonadj * agedst(H2, R, gender) / agedst(H2 - 1, R, gender) >= 0 And modmordstdet(H2, R, nMDy) + addonadj <= 750 And modmordstdet(H2 - 1, R, nF) + addonadj * agedst(H2, R, gender) / agedst(H2 - 1, R, gender) <= 750 And (modmordstdet(H2, R, nF) - addonadj - (modmordstdet(H2 - 1, R, nF) + addonadj * agedst(H2, R, gender) / agedst(H2 - 1, R, gender))) / (modmordstdet(H2 - 1, R, nF) + addonadj * agedst(H2, R, gender) / agedst(H2 - 1, R, gender)) > ProxyGrowth(H2 - 1, nFAge)) Then
                                                        ' Same four-cell move as the main step, with the
                                                        ' counter-move at H2-1: column nF loses addonadj at
                                                        ' H2 and gains it at H2-1 scaled by
                                                        ' agedst(H2)/agedst(H2-1), and the dominant column
                                                        ' is mirrored.
                                                        modmordstdet(H2, R, nF) = mresolvedjcurv ' This is the adjustment
                                                        modmordstdet(H2 - 1, R, nF) += addonadj * agedst(H2, R, gender) / agedst(H2 - 1, R, gender)
                                                        modmordstdet(H2, R, nMDy) += addonadj
                                                        modmordstdet(H2 - 1, R, nMDy) -= addonadj * agedst(H2, R, gender) / agedst(H2 - 1, R, gender)
                                                        ' The step from H2-1 into H2 now meets its proxy, so
                                                        ' lower cohorts are left alone.
                                                        If (mresolvedjcurvinc1 <= mresolvedjcurv) Then
                                                            Exit For
                                                        End If
                                                    Else
                                                        ' A rejected step flags the region and ends the
                                                        ' search.
                                                        jcadjoff = True
                                                        Exit For
                                                    End If
                                                Else
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    End If
                                Else
                                    ' First adjustment rejected: flag the region.
                                    jcadjoff = True
                                End If
                            Else
                                ' Reached when the rise already meets the proxy or agedst(H1+1) is
                                ' not positive; only the latter case, a column still too flat,
                                ' flags the region.
                                If regmortInc < ProxyGrowth(H1, nFAge) Then jcadjoff = True
                            End If
                        End If
                    End If
                Next nF
            Next H1

            ' nMDy is passed as the parameter named H1 of ReAdjustRegJcurveShape, where it serves
            ' as the dominant column, together with this region's capped ProxyGrowth.
            If jcadjoff Then ReAdjustRegJcurveShape(modmordstdet, LowMortLimit, Ntypes, gender, agedst, R, nMDy, ProxyGrowth)
        Next R
        Return
    End Sub

    ''' <summary>
    ''' Simpler second pass over one region flagged by AdjustJcurveShape; H1 here is the dominant
    ''' column, not an age. From age index 10 it repeats the first step, always taking the larger of
    ''' the previous-proxy value and the proposal and accepting only moves that lower column nF. It
    ''' then makes at most one forward push into H2+1, without the wrap to cohort 10 or the backward
    ''' search.
    ''' </summary>
    Private Sub ReAdjustRegJcurveShape(modmordstdet(,,) As Double, LowMortLimit(,,) As Double, Ntypes As Integer, gender As Integer, agedst(,,) As Double, R As Integer, H1 As Integer, ProxyGrowth(,) As Single)
        Dim nF As Integer
        Dim regmortInc As Single
        Dim nFAge As Integer
        Dim nFDy As Integer
        Dim proposedregmort As Single
        Dim addonadj As Single
        Dim ActualRegFemaleChange As Single
        Dim mordstTestSame As Boolean
        Dim adjustincrease As Single
        Dim deltancoeff As Single
        Dim prmodmordstdet As Single
        Dim chnmodmordstdet As Single
        Dim pstmodmordstdet As Single

        ' Type index of the dominant column, mapped as in AdjustJcurveShape.
        If gender = 2 Then
            nFDy = CInt(H1 / 2)
        Else
            nFDy = CInt((H1 + 1) / 2)
        End If
        ' H2 starts at 10, so the sums read cohort 9 as the previous cohort.
        For H2 = 10 To NCohorts - 1
            prmodmordstdet = 0
            chnmodmordstdet = 0
            pstmodmordstdet = 0
            For nF = gender To Ntypes - 2 Step 2
                prmodmordstdet += CSng(modmordstdet(H2, R, nF))
                chnmodmordstdet += CSng(modmordstdet(H2 + 1, R, nF))
                pstmodmordstdet += CSng(modmordstdet(H2 - 1, R, nF))
            Next nF
            ' A cohort whose type columns sum to zero ends the whole pass for this region, not
            ' just this age.
            If prmodmordstdet = 0 Then Exit Sub
            adjustincrease = (chnmodmordstdet - prmodmordstdet) / prmodmordstdet
            deltancoeff = (prmodmordstdet - pstmodmordstdet) / pstmodmordstdet
            For nF = gender + 2 To 20 Step 2
                If nF <> H1 And Not (nF > 12 And nF < 19) Then
                    If gender = 2 Then
                        nFAge = CInt(nF / 2)
                    Else
                        nFAge = CInt((nF + 1) / 2)
                    End If
                    ' Same positivity guard as the first pass, with H1 standing for the dominant
                    ' column.
                    If (modmordstdet(H2, R, nF) > 0.000000001) And (LowMortLimit(H2, nFAge, gender) > 0.000000001) And (modmordstdet(H2, R, H1) > 0.000000001) Then
                        'TO GUARD AGAINST DIV BY ZERO
                        regmortInc = CSng(((modmordstdet(H2 + 1, R, nF) - modmordstdet(H2, R, nF)) / modmordstdet(H2, R, nF)))
                        If regmortInc < ProxyGrowth(H2, nFAge) And agedst(H2 + 1, R, gender) > 0 Then
                            ' IF REGMORTINC IS BELOW THE THRESHOLD TEST IF PREVIOUS REGIONAL INCREASE TESTS POSITIVE.
                            deltancoeff = CSng(modmordstdet(H2 - 1, R, nF) * (1.0! + ProxyGrowth(H2 - 1, nFAge)))
                            ' Same proposal as proposedjcurv; deltancoeff now holds the
                            ' previous-proxy value, and the larger of the two becomes the target.
                            proposedregmort = CSng((modmordstdet(H2 + 1, R, nF) + modmordstdet(H2, R, nF) * agedst(H2, R, gender) / agedst(H2 + 1, R, gender)) / (1.0! + ProxyGrowth(H2, nFAge) + agedst(H2, R, gender) / agedst(H2 + 1, R, gender)))
                            If deltancoeff < proposedregmort Then
                                adjustincrease = proposedregmort
                            Else
                                adjustincrease = deltancoeff
                            End If
                            addonadj = CSng(modmordstdet(H2, R, nF) - adjustincrease)
                            ActualRegFemaleChange = CSng(((modmordstdet(H2 + 1, R, H1) - addonadj * agedst(H2, R, gender) / agedst(H2 + 1, R, gender)) - (modmordstdet(H2, R, H1) + addonadj)) / (modmordstdet(H2, R, H1) + addonadj))
                            ' Look-ahead to H2+2 only below age index 20; the following addonadj >
                            ' 0 requirement means only reductions of column nF at H2 are accepted.
                            mordstTestSame = (H2 > 19)
                            If mordstTestSame = False Then
                                mordstTestSame = CBool(((modmordstdet(H2 + 1, R, nF) + addonadj * agedst(H2, R, gender) / agedst(H2 + 1, R, gender)) <= modmordstdet(H2 + 2, R, nF) / AMAX(1.0! + Amin(regmortInc, ProxyGrowth(H2 + 1, nFAge)), 1.0E-06)))
                            End If
                            mordstTestSame = mordstTestSame And addonadj > 0
                            ' Same bounds as the first pass's acceptance, without its lower-bound
                            ' checks against regmortInc and the previous cohort.
                            If ActualRegFemaleChange >= ProxyGrowth(H2, nFDy) And adjustincrease <= 750 And (modmordstdet(H2 + 1, R, nF) + addonadj * agedst(H2, R, gender) / agedst(H2 + 1, R, gender)) <= 750 And mordstTestSame = True And (modmordstdet(H2 + 1, R, nF) + addonadj * agedst(H2, R, gender) / agedst(H2 + 1, R, gender)) >= 0 And (modmordstdet(H2, R, H1) + addonadj) <= 750 Then
                                modmordstdet(H2, R, nF) = adjustincrease ' This is the adjustment
                                modmordstdet(H2 + 1, R, nF) = modmordstdet(H2 + 1, R, nF) + addonadj * agedst(H2, R, gender) / agedst(H2 + 1, R, gender)
                                modmordstdet(H2, R, H1) = modmordstdet(H2, R, H1) + addonadj
                                ' below we are correcting the error earlier when we were adding to next y (female) instead of subtracting
                                modmordstdet(H2 + 1, R, H1) = modmordstdet(H2 + 1, R, H1) - addonadj * agedst(H2, R, gender) / agedst(H2 + 1, R, gender)
                                ' Forward push only when the previous-proxy value was chosen,
                                ' since the step into H2+1 may then be flatter than the proxy.
                                If deltancoeff > proposedregmort Then
                                    regmortInc = CSng(((modmordstdet(H2 + 1, R, nF) - modmordstdet(H2, R, nF)) / modmordstdet(H2, R, nF)))
                                    If regmortInc < ProxyGrowth(H2, nFAge) Then
                                        ' No wrap to cohort 10 here: from age index 20 upward
                                        ' nothing is pushed forward.
                                        If H2 < 20 Then
                                            adjustincrease = CSng(modmordstdet(H2, R, nF) * (1.0! + ProxyGrowth(H2, nFAge)))
                                            addonadj = CSng(adjustincrease - modmordstdet(H2 + 1, R, nF))
                                            ActualRegFemaleChange = CSng((modmordstdet(H2 + 1, R, H1) - addonadj - modmordstdet(H2, R, H1)) / modmordstdet(H2, R, H1))
                                            ' agedst(H2+2) must be positive; then column nF at
                                            ' H2+2 after the counter-move must be non-negative and
                                            ' still rise from H2+1 by at least the Amin of
                                            ' regmortInc and the H2+1 proxy.
                                            mordstTestSame = (agedst(H2 + 2, R, gender) > 0)
                                            If mordstTestSame = True Then
                                                mordstTestSame = CBool((modmordstdet(H2 + 2, R, nF) - addonadj * agedst(H2 + 1, R, gender) / agedst(H2 + 2, R, gender)) >= 0)
                                                If mordstTestSame = True Then
                                                    mordstTestSame = CBool((modmordstdet(H2 + 2, R, nF) - addonadj * agedst(H2 + 1, R, gender) / agedst(H2 + 2, R, gender)) >= modmordstdet(H2 + 1, R, nF) * (1.0! + Amin(regmortInc, ProxyGrowth(H2 + 1, nFAge))))
                                                End If
                                            End If
                                            If ActualRegFemaleChange >= ProxyGrowth(H2, nFDy) And mordstTestSame = True And adjustincrease <= 750 Then
                                                ' The H2+3 look-ahead on the dominant column applies
                                                ' only up to age index 18; together with the 750
                                                ' ceiling at H2+2 it decides the forward push.
                                                mordstTestSame = (H2 > 18)
                                                If mordstTestSame = False Then
                                                    mordstTestSame = CBool((modmordstdet(H2 + 2, R, H1) + addonadj * agedst(H2 + 1, R, gender) / agedst(H2 + 2, R, gender)) <= modmordstdet(H2 + 3, R, H1) / AMAX(1.0! + ProxyGrowth(H2 + 2, nFDy), 1.0E-06))
                                                End If
                                                If (modmordstdet(H2 + 2, R, H1) + addonadj * agedst(H2 + 1, R, gender) / agedst(H2 + 2, R, gender)) <= 750 And mordstTestSame = True Then
                                                    ' Four-cell move: column nF rises at H2+1 and falls
                                                    ' at H2+2 by the agedst-scaled amount, and the
                                                    ' dominant column is mirrored.
                                                    modmordstdet(H2 + 1, R, nF) = adjustincrease ' This is the adjustment
                                                    modmordstdet(H2 + 2, R, nF) = modmordstdet(H2 + 2, R, nF) - addonadj * agedst(H2 + 1, R, gender) / agedst(H2 + 2, R, gender)
                                                    modmordstdet(H2 + 1, R, H1) = modmordstdet(H2 + 1, R, H1) - addonadj
                                                    modmordstdet(H2 + 2, R, H1) = modmordstdet(H2 + 2, R, H1) + addonadj * agedst(H2 + 1, R, gender) / agedst(H2 + 2, R, gender)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sets SmokingFactors(R, 1) and (R, 2) for each region to HLSMOKING minus the value the named
    ''' GDP function gives for that region; the caller's array is filled in place because arrays are
    ''' references even when passed ByVal.
    ''' </summary>
    Private Sub LoadSmkingShiftFctrs(SmokingFactors(,) As Single, context As IForecastContext)
        Dim shift As Single
        Dim errortaketnvrbl As String

        ' The name embeds BaseYear and is passed with BaseYear to getFunctionNameYrOrMstRct, whose
        ' result replaces it before the lookup.
        errortaketnvrbl = "GDP/Capita (PPP 2000) Versus Male Smoking Rate (" & BaseYear & ") Quadratic"
        errortaketnvrbl = getFunctionNameYrOrMstRct(errortaketnvrbl, BaseYear, context)
        ' XYTABL is given GDPPCP(R) through Amin against 50 and leaves its value in shift, which
        ' the next line reads.
        For R As Integer = 1 To NR
            ' The calibration predicted by the function is subtracted from over 20 HLSMOKING
            XYTABL(errortaketnvrbl, Amin(CSng(GDPPCP(R)), 50), shift, context)
            ' Column 1 holds the male residual, e.g. a rate of 30 with a function value of 24
            ' gives 6.
            SmokingFactors(R, 1) = HLSMOKING(R, 1) - shift
        Next
        ' The female curve uses its own function name and applies Amin against 30 rather than 50;
        ' its residual goes to column 2.
        errortaketnvrbl = "GDP/Capita (PPP 2000) Versus Female Smoking Rate (" & BaseYear & ") Quadratic"
        errortaketnvrbl = getFunctionNameYrOrMstRct(errortaketnvrbl, BaseYear, context)
        For R As Integer = 1 To NR
            ' The calibration predicted by the function is subtracted from over 20 HLSMOKING
            XYTABL(errortaketnvrbl, Amin(CSng(GDPPCP(R)), 30), shift, context)
            SmokingFactors(R, 2) = HLSMOKING(R, 2) - shift
        Next
    End Sub
#End Region
End Module
