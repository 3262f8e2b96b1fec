' Builds one value per region from a country-keyed socio-political series by overriding
' Regionalize on SocPolAggregator. A Select Case on the series name picks the country dictionary,
' the weight dictionary (CPOP by default, CGDP for two series) and two flags, and writes the
' lowerBound and upperBound fields. One of four LINQ queries then joins countries to region ids
' through cntx.Regionalization and reduces each region's group to a single value. Most names end
' in a weighted average passed to BoundedWeightedAverage, while NPOW ends in a regional sum passed
' to BoundedTotal. GOVEMBED also stores a second aggregate, GOVEMBEDGR, before producing its own
' result.
Imports IFs.Data

Partial Public Module SocioPol

    Partial Public Class SocPolAggregator
        Inherits Commons.DefaultSumAggregator

        ''' <summary>
        ''' Turns a country-keyed series into one value per region id. The series name picks the
        ''' country values, the weight dictionary and the bounds lowerBound and upperBound. Unknown names
        ''' still return an entry for every region in cntx.Regionalization.
        ''' </summary>
        Public Overrides Function Regionalize(ByVal seriesName As String, ByVal cntx As IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Int32, Single?))
            ' Runs before the Select Case, so its work comes before any series or weight
            ' dictionary is read below.
            PreProcess(cntx)

            ' Exactly one of the four queries after End Select assigns this, chosen by the two
            ' flags.
            Dim pqlrg As IEnumerable(Of KeyValuePair(Of Int32, Single?))

            ' Every Case branch replaces this empty dictionary, so it only holds a value until the
            ' series name is matched.
            Dim seriesCPop As IDictionary(Of String, Single?) = New Dictionary(Of String, Single?)()
            ' Weights default to CPOP. Only cpowf and nmilf switch to CGDP, and the NPOW path
            ' never joins against this dictionary.
            Dim seriesCInvariant As IDictionary(Of String, Single?) = CPOP
            ' ApplyQual selects the bounded helpers, and ApplyQualNat selects summing country
            ' values instead of weighting them. NPOW is the only case that sets ApplyQualNat, and
            ' it also sets ApplyQual, so NPOW reaches BoundedTotal.
            Dim ApplyQual As Boolean = False
            Dim ApplyQualNat As Boolean = False

            ' GOVEMBED and Case Else do not assign lowerBound and upperBound, so those keep whatever values
            ' they held before this call.
            Select Case seriesName
                ' Names are matched as Select Case string comparisons, so the lower-case names
                ' here (ethnic1, eumembsw, cpowf, nmilf) must be passed exactly as written unless
                ' Option Compare Text is in effect.
                Case "FREEDOM"
                    ApplyQual = True
                    lowerBound = 2
                    upperBound = 14
                    seriesCPop = CFreedom
                    seriesCInvariant = CPOP
                Case "ECONFREE"
                    ApplyQual = True
                    lowerBound = 2
                    upperBound = 14
                    seriesCPop = CEconFree
                    seriesCInvariant = CPOP
                Case "GOVEFFECT"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 5
                    seriesCPop = CGovEffect
                    seriesCInvariant = CPOP
                Case "GOVCORRUPT"
                    ApplyQual = True
                    lowerBound = 1
                    upperBound = 10
                    seriesCPop = CGovCorrupt
                    seriesCInvariant = CPOP
                Case "GOVBUSCOST"
                    ApplyQual = True
                    lowerBound = 1
                    upperBound = 300
                    seriesCPop = CGovBusCost
                    seriesCInvariant = CPOP
                Case "GOVBUSREGIND"
                    ApplyQual = True
                    lowerBound = 0.01
                    upperBound = 10
                    seriesCPop = CGovBusRegInd
                    seriesCInvariant = CPOP
                Case "GOVREGQUAL"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 5
                    seriesCPop = CGovRegQual
                    seriesCInvariant = CPOP
                Case "DEMOCPOLITY"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 20
                    seriesCPop = CDemocPolity
                    seriesCInvariant = CPOP
                Case "DEMOCPOLYARCHY"
                    ' The bounds are still written to the fields, but with ApplyQual False the
                    ' result comes from the unbounded weighted average.
                    ApplyQual = False
                    lowerBound = 0
                    upperBound = 1

                    seriesCPop = CDemocPolyarchy
                    seriesCInvariant = CPOP
                Case "ethnic1"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 100

                    seriesCPop = CEthnic1
                    seriesCInvariant = CPOP
                Case "ethnic2"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 100

                    seriesCPop = CEthnic2
                    seriesCInvariant = CPOP
                Case "NUMNWP"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 10000

                    seriesCPop = CNumNWP
                    seriesCInvariant = CPOP
                Case "NUMNWPGR"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 1000

                    seriesCPop = CNumNWPGR
                    seriesCInvariant = CPOP
                Case "GEM"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 1

                    seriesCPop = CGEM
                    seriesCInvariant = CPOP
                Case "GII"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 1

                    seriesCPop = CGII
                    seriesCInvariant = CPOP
                Case "DRUGUSEAMPHETAMINE"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 100

                    seriesCPop = CDRUGUSEAMPHETAMINE
                    seriesCInvariant = CPOP
                Case "DRUGUSECOCAINE"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 100

                    seriesCPop = CDRUGUSECOCAINE
                    seriesCInvariant = CPOP
                Case "DRUGUSEOPIATES"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 100

                    seriesCPop = CDRUGUSEOPIATES
                    seriesCInvariant = CPOP
                Case "DRUGUSEPRESCRIPTOPIOID"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 100

                    seriesCPop = CDRUGUSEPRESCRIPTOPIOID
                    seriesCInvariant = CPOP
                Case "SVDTHSSELFHARM"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 1000

                    seriesCPop = CSVDTHSSELFHARM
                    seriesCInvariant = CPOP
                Case "SVDTHSCONFLICT"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 1000

                    seriesCPop = CSVDTHSCONFLICT
                    seriesCInvariant = CPOP
                Case "SVDTHSPOLICS"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 1000

                    seriesCPop = CSVDTHSPOLICS
                    seriesCInvariant = CPOP
                Case "SVDTHSWOMENCHILDREN"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 1000

                    seriesCPop = CSVDTHSWOMENCHILDREN
                    seriesCInvariant = CPOP
                Case "SVDTHSOTHERINTERPERSON"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 1000

                    seriesCPop = CSVDTHSOTHERINTERPERSON
                    seriesCInvariant = CPOP
                Case "SOCIETALVIOLENCEDEATHS"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 1000

                    seriesCPop = CSOCIETALVIOLENCEDEATHS
                    seriesCInvariant = CPOP
                Case "SOCIETALVIOLENCEMEASURE"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 1000

                    seriesCPop = CSOCIETALVIOLENCEMEASURE
                    seriesCInvariant = CPOP
                Case "SVDTHSWOMEN"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 1000

                    seriesCPop = CSVDTHSWOMEN
                    seriesCInvariant = CPOP
                Case "SVDTHSCHIL"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 1000

                    seriesCPop = CSVDTHSCHIL
                    seriesCInvariant = CPOP
                Case "eumembsw"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 1

                    seriesCPop = CEUMembSw
                    seriesCInvariant = CPOP
                Case "cpowf"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 10

                    ' Weighted by CGDP rather than population, as nmilf is below.
                    seriesCPop = CCPowF
                    seriesCInvariant = CGDP
                Case "nmilf"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 1

                    seriesCPop = CNMilF
                    seriesCInvariant = CGDP
                Case "NPOW"
                    ApplyQual = True
                    lowerBound = 0
                    upperBound = 100000

                    seriesCPop = CNPow
                    ' Routes NPOW to the summing query. seriesCInvariant keeps CPOP but is not
                    ' joined on that path.
                    ApplyQualNat = True
                Case "GOVEMBED"
                    'GOVEMBED
                    'code also for GOVEMBEDGR
                    seriesCPop = CEmbeddednessGR

                    ' seriesCInvariant still holds its CPOP default here, so this is a
                    ' population-weighted average of the growth series. For example, values 4 and
                    ' 10 with weights 1 and 3 give (4*1 + 10*3) / 4 = 8.5.
                    Dim embedGR =
                        From rgs In (From s In seriesCPop
                                     Join r In cntx.Regionalization
                                     On s.Key Equals r.Key)
                        Join w In seriesCInvariant
                        On rgs.s.Key Equals w.Key
                        Group Value = rgs.s.Value, Weight = w.Value By RegionId = rgs.r.Value
                        Into Data = Group, TotalWeight = Sum(Weight)

                    ' Stores the growth aggregate under GOVEMBEDGR as a side effect of
                    ' regionalizing GOVEMBED. Group By yields one group per region id, so
                    ' ToDictionary never meets a duplicate key.
                    Commons.BasePutAnnualGrowthOneDim("GOVEMBEDGR", embedGR.ToDictionary(Function(grp) grp.RegionId, Function(grp) grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight), cntx)

                    ' Swaps to the level series, so the code after End Select regionalizes
                    ' CEmbeddedness as the GOVEMBED result. ApplyQual stays False, so that result
                    ' is unbounded.
                    seriesCPop = CEmbeddedness
                Case Else
                    ' Every country key of cntx.Regionalization gets a Nothing value, so the later
                    ' joins keep each mapped country that also has a CPOP weight, but none of them
                    ' carries data.
                    seriesCPop = New Dictionary(Of String, Single?)
                    For Each reg As String In cntx.Regionalization.Keys
                        ' Add cannot meet a duplicate here, because the keys come from a
                        ' dictionary.
                        seriesCPop.Add(reg, Nothing)
                    Next
            End Select

            ' All four queries build their groups from inner joins. A country missing from
            ' cntx.Regionalization is dropped, and so is one missing from seriesCInvariant on the
            ' weighted paths. A region with no surviving country gets no entry at all.
            If ApplyQual Then
                If ApplyQualNat Then
                    ' Sum skips Nothing values, so a region whose countries hold 3, Nothing and 7
                    ' gets a TotalVal of 10. BoundedTotal receives the whole group, not only
                    ' TotalVal.
                    pqlrg =
                        (From s In seriesCPop
                         Join r In cntx.Regionalization
                         On s.Key Equals r.Key
                         Group s.Value By RegionId = r.Value
                         Into Data = Group, TotalVal = Sum(Value)).ToDictionary(Function(grp) grp.RegionId, Function(grp) BoundedTotal(grp))
                Else
                    ' Each group carries the value and weight pairs together with TotalWeight, and
                    ' BoundedWeightedAverage receives the whole group. A country whose value is
                    ' Nothing still adds its weight to TotalWeight.
                    pqlrg =
                        (From rgs In (From s In seriesCPop
                                      Join r In cntx.Regionalization
                                      On s.Key Equals r.Key)
                         Join w In seriesCInvariant
                         On rgs.s.Key Equals w.Key
                         Group Value = rgs.s.Value, Weight = w.Value By RegionId = rgs.r.Value
                         Into Data = Group, TotalWeight = Sum(Weight)).ToDictionary(Function(grp) grp.RegionId, Function(grp) BoundedWeightedAverage(grp))
                End If
            Else
                ' This branch sums values like the NPOW query but stores TotalVal without passing
                ' it to BoundedTotal.
                If ApplyQualNat Then
                    ' Regions are keyed by r.Value, the region id that cntx.Regionalization maps
                    ' each country key to.
                    pqlrg =
                        (From s In seriesCPop
                         Join r In cntx.Regionalization
                         On s.Key Equals r.Key
                         Group s.Value By RegionId = r.Value
                         Into Data = Group, TotalVal = Sum(Value)).ToDictionary(Function(grp) grp.RegionId, Function(grp) grp.TotalVal)
                Else
                    ' Plain weighted average, where the ApplyQual branch hands the same
                    ' grouping to BoundedWeightedAverage instead. DEMOCPOLYARCHY, GOVEMBED and unknown names take
                    ' this path.
                    pqlrg =
                        (From rgs In (From s In seriesCPop
                                      Join r In cntx.Regionalization
                                      On s.Key Equals r.Key)
                         Join w In seriesCInvariant
                         On rgs.s.Key Equals w.Key
                         Group Value = rgs.s.Value, Weight = w.Value By RegionId = rgs.r.Value
                         Into Data = Group, TotalWeight = Sum(Weight)).ToDictionary(Function(grp) grp.RegionId, Function(grp) grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight)
                End If
            End If

            ' The result maps each region id to its value, with one entry for each region that
            ' kept at least one country after the joins. Because the division is in floating
            ' point, a region whose weights sum to zero yields NaN or infinity rather than an
            ' exception.
            Return pqlrg
        End Function
    End Class
End Module
