' Builds two lookups, male and female, from region name to a per-cohort table of database values
' divided by 1000, and fills the dictionaries the caller passes in. cntx.HistoricMode picks either
' the historical tables or the ordinary ones, and each branch runs the same loop over male rows
' and then over female rows. Each table query keeps one row per RegionName. For that row an inner
' loop walks i from 0 to cntx.NCohorts and stores field Cohort<i> under the key "Cohort" & i. Null
' fields are written through Debug.WriteLine and stored as Nothing, so they do not stop the load.
' Indexes above 41 add no entry, and all reads happen inside one Using block.
Option Strict On

Imports System.Runtime.InteropServices
Imports IFs.Data
Imports IFs.Core.Models.Commons
Imports Microsoft.EntityFrameworkCore

Partial Public Module HealthMod

    Partial Public Class HealthAggregator
        Inherits DefaultSumAggregator

        ''' <summary>
        ''' Fills BasMordstM and BasMordstF in place, so both must be existing instances, because
        ''' Add is called on them directly. The male dictionary is complete before any female row is
        ''' read. Every region dictionary holds Single? values keyed "Cohort0" upward. Nothing is
        ''' returned; failures such as duplicate region keys come back as exceptions from
        ''' Dictionary.Add.
        ''' </summary>
        Public Sub ReadMortCohortDist(ByRef BasMordstM As Dictionary(Of String, Dictionary(Of String, Single?)), ByRef BasMordstF As Dictionary(Of String, Dictionary(Of String, Single?)), cntx As IRebuildFacade)
            ' Tc is shared by every cohort, region and branch; it only carries the current field
            ' into the HasValue test. tMsg holds the last debug message, and the two CohortRegion
            ' variables are the loop rows.
            Dim tMsg As String = "", Tc As Double?, tempChildMale As CohortRegion, tempChildFemale As CohortRegion

            ' The context stays open until both dictionaries are filled, which matters because
            ' each For Each below runs its query lazily while it enumerates.
            Using Defs As New IFs2Context
                ' The flag decides which table family is read. Both branches write to the same two
                ' dictionaries with the same key scheme, so callers cannot tell from the result
                ' which family was used.
                If cntx.HistoricMode Then

                    ' AsQueryable only builds the query; nothing is fetched until the For Each
                    ' below enumerates q.
                    Dim dbSet = Defs.PopMortalityCohortRegionMaleHist.AsQueryable
                    Dim param = System.Linq.Expressions.Expression.Parameter(GetType(PopMortalityCohortRegionMaleHist), "p")
                    ' Grouping by RegionName and taking First keeps a single row per region, so
                    ' duplicate rows for a region are dropped. With no ordering applied, the
                    ' database decides which duplicate is kept.
                    Dim q = dbSet.GroupBy(Function(p) p.RegionName).Select(Function(grp) grp.First)

                    ' Enumeration executes the grouped query against the open context. Each row is
                    ' read through tempChildMale, which is declared as CohortRegion, so Cohort0 to
                    ' Cohort41 and RegionName are reached through that type.
                    For Each tempChildMale In q
                        ' A new dictionary for each region, because the outer dictionary keeps
                        ' this reference; sharing one would make every region show the same
                        ' values.
                        Dim BasMorDst As New Dictionary(Of String, Single?)
                        ' The bound is inclusive. A cntx.NCohorts of 5 visits indexes 0 to 5,
                        ' giving six keys. A negative value skips the loop and leaves the region
                        ' with an empty dictionary.
                        For i As Integer = 0 To cntx.NCohorts
                            ' Maps the running index to one named field, since the row exposes
                            ' separate properties rather than anything addressable by number.
                            Select Case i

                                ' Index 0 is visited whenever cntx.NCohorts is zero or more, so in
                                ' that case every region row gets at least a Cohort0 entry, either
                                ' a value or Nothing.
                                Case 0
                                    ' Tc is overwritten before each test, so the value of an
                                    ' earlier cohort or region cannot leak into this check; it is
                                    ' not read again after the If.
                                    Tc = tempChildMale.Cohort0
                                    ' A null field does not abort the load. The branch logs the
                                    ' problem and still adds the key, so each region dictionary
                                    ' keeps one entry for every index the loop visits.
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        ' Debug.WriteLine is conditional on the DEBUG symbol, so
                                        ' in a release build a missing value leaves no trace
                                        ' except the Nothing entry.
                                        Debug.WriteLine(tMsg)
                                        ' Storing Nothing instead of skipping keeps ContainsKey
                                        ' true for Cohort0, so consumers must test HasValue rather
                                        ' than rely on the key being present.
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        ' Worked case: a stored 25 becomes 0.025. The quotient is
                                        ' narrowed to Single?, so digits beyond single precision
                                        ' are lost.
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort0 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of at least 1. A row value of 4.2 yields
                                ' key Cohort1 holding 0.0042, and a null yields Cohort1 holding
                                ' Nothing after one debug line.
                                Case 1
                                    Tc = tempChildMale.Cohort1
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort1 / 1000, Single?))
                                    End If
                                ' When cntx.NCohorts equals 2 this is the last index visited,
                                ' giving three keys per region, Cohort0 to Cohort2. A stored 9
                                ' here becomes 0.009.
                                Case 2
                                    Tc = tempChildMale.Cohort2
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort2 / 1000, Single?))
                                    End If
                                ' A stored 1500 becomes 1.5 under Cohort3. Values are not clamped,
                                ' so results above 1 pass through unchanged, and so do results
                                ' below zero.
                                Case 3
                                    Tc = tempChildMale.Cohort3
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort3 / 1000, Single?))
                                    End If
                                ' Field Cohort4 follows the same rule: a present value is divided
                                ' by 1000, and a null one is logged with the region name and
                                ' stored as Nothing. A stored 130 gives 0.13.
                                Case 4
                                    Tc = tempChildMale.Cohort4
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort4 / 1000, Single?))
                                    End If
                                ' Reached when cntx.NCohorts is 5 or more. A field value of 0
                                ' stores 0 under Cohort5, which differs from the Nothing stored
                                ' for a null, so zero and missing stay distinguishable.
                                Case 5
                                    Tc = tempChildMale.Cohort5
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort5 / 1000, Single?))
                                    End If
                                ' A stored 7.25 becomes 0.00725 under Cohort6. A negative value is
                                ' divided the same way, since the code applies no sign check
                                ' before storing.
                                Case 6
                                    Tc = tempChildMale.Cohort6
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort6 / 1000, Single?))
                                    End If
                                ' If cntx.NCohorts is 7, the loop ends here and each male region
                                ' carries eight keys, Cohort0 through Cohort7. A stored 440 gives
                                ' 0.44.
                                Case 7
                                    Tc = tempChildMale.Cohort7
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort7 / 1000, Single?))
                                    End If
                                ' Field Cohort8 divided by 1000: 96 becomes 0.096. The key string
                                ' is built from i, so it always matches the case label that
                                ' produced the value.
                                Case 8
                                    Tc = tempChildMale.Cohort8
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort8 / 1000, Single?))
                                    End If
                                ' The key is Cohort9, with no zero padding, so lookups must use
                                ' the exact text Cohort9, not Cohort09. A stored 55 becomes 0.055.
                                Case 9
                                    Tc = tempChildMale.Cohort9
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort9 / 1000, Single?))
                                    End If
                                ' From this index on the key has two digits, Cohort10. A value of
                                ' 310 gives 0.31 after division; a null is logged with the region
                                ' and key and stored as Nothing.
                                Case 10
                                    Tc = tempChildMale.Cohort10
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort10 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 11 or more. When the field is null, the
                                ' debug line names the region and Cohort11 before Nothing is
                                ' stored under that key.
                                Case 11
                                    Tc = tempChildMale.Cohort11
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort11 / 1000, Single?))
                                    End If
                                ' A stored 48.6 becomes 0.0486 under Cohort12. The quotient is
                                ' converted to Single? before it is stored, so later arithmetic on
                                ' it works at single precision.
                                Case 12
                                    Tc = tempChildMale.Cohort12
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort12 / 1000, Single?))
                                    End If
                                ' With cntx.NCohorts set to 13, fourteen keys are produced per
                                ' region and this is the last case run. A stored 170 gives 0.17.
                                Case 13
                                    Tc = tempChildMale.Cohort13
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort13 / 1000, Single?))
                                    End If
                                ' A value of 2000 gives 2 under Cohort14. The division has no
                                ' upper or lower bound check, so out-of-range source data flows
                                ' straight into the dictionary.
                                Case 14
                                    Tc = tempChildMale.Cohort14
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort14 / 1000, Single?))
                                    End If
                                ' Field Cohort15 is read through tempChildMale. A stored 36
                                ' becomes 0.036, and Nothing is stored when the field is null.
                                Case 15
                                    Tc = tempChildMale.Cohort15
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort15 / 1000, Single?))
                                    End If
                                ' Reached for a cntx.NCohorts of 16 or above; a stored 12 becomes
                                ' 0.012 under Cohort16. When NCohorts is lower, this key and all
                                ' later ones are simply absent.
                                Case 16
                                    Tc = tempChildMale.Cohort16
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort16 / 1000, Single?))
                                    End If
                                ' A stored 340 gives 0.34 under Cohort17. If cntx.NCohorts is 17,
                                ' the dictionary for this region ends with this entry, giving
                                ' eighteen keys.
                                Case 17
                                    Tc = tempChildMale.Cohort17
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort17 / 1000, Single?))
                                    End If
                                ' For key Cohort18, a null field adds the entry as Nothing. The
                                ' number of keys per region therefore stays NCohorts plus one
                                ' whenever NCohorts is between 0 and 41.
                                Case 18
                                    Tc = tempChildMale.Cohort18
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort18 / 1000, Single?))
                                    End If
                                ' A stored 5.5 becomes 0.0055 under Cohort19. The same divisor of
                                ' 1000 applies to every index and both sexes, so cohorts stay on
                                ' one scale.
                                Case 19
                                    Tc = tempChildMale.Cohort19
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort19 / 1000, Single?))
                                    End If
                                ' With cntx.NCohorts equal to 20, twenty-one keys, Cohort0 through
                                ' Cohort20, are added for each region. A stored 610 gives 0.61.
                                Case 20
                                    Tc = tempChildMale.Cohort20
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort20 / 1000, Single?))
                                    End If
                                ' A value of 999 becomes 0.999 under Cohort21. Because Tc is
                                ' assigned just before the test, a null here is judged on this
                                ' field alone.
                                Case 21
                                    Tc = tempChildMale.Cohort21
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort21 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 22 or more. A null here writes a debug
                                ' line naming the region with Cohort22; a stored 84 becomes 0.084.
                                Case 22
                                    Tc = tempChildMale.Cohort22
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort22 / 1000, Single?))
                                    End If
                                ' A stored 77 becomes 0.077 under Cohort23. The key is added once
                                ' per region because the loop visits each index exactly once.
                                Case 23
                                    Tc = tempChildMale.Cohort23
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort23 / 1000, Single?))
                                    End If
                                ' If a region has nulls at several indexes, each writes its own
                                ' debug line, and the load continues through Cohort24 and beyond.
                                ' A stored 265 gives 0.265.
                                Case 24
                                    Tc = tempChildMale.Cohort24
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort24 / 1000, Single?))
                                    End If
                                ' A stored 150 becomes 0.15 under Cohort25. A duplicate key cannot
                                ' occur within one region dictionary, since i only moves upward.
                                Case 25
                                    Tc = tempChildMale.Cohort25
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort25 / 1000, Single?))
                                    End If
                                ' With cntx.NCohorts at 26, this is the final case run and each
                                ' region gets twenty-seven keys. A stored 19 gives 0.019.
                                Case 26
                                    Tc = tempChildMale.Cohort26
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort26 / 1000, Single?))
                                    End If
                                ' A value of 62.5 yields 0.0625 under Cohort27. A zero yields 0,
                                ' which is a real value, unlike the Nothing stored for a null.
                                Case 27
                                    Tc = tempChildMale.Cohort27
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort27 / 1000, Single?))
                                    End If
                                ' Reached only for a cntx.NCohorts of 28 or more. When it is
                                ' lower, Cohort28 and all later keys are absent, so Dictionary
                                ' indexer lookups of them throw KeyNotFoundException.
                                Case 28
                                    Tc = tempChildMale.Cohort28
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort28 / 1000, Single?))
                                    End If
                                ' A stored 420 becomes 0.42 under Cohort29. The conversion to
                                ' Single? keeps about seven significant digits of the quotient.
                                Case 29
                                    Tc = tempChildMale.Cohort29
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort29 / 1000, Single?))
                                    End If
                                ' With cntx.NCohorts equal to 30, thirty-one keys are produced per
                                ' region and this case closes the inner loop. A stored 91 gives
                                ' 0.091.
                                Case 30
                                    Tc = tempChildMale.Cohort30
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort30 / 1000, Single?))
                                    End If
                                ' A value of 18 gives 0.018 under Cohort31. A null logs the region
                                ' and key, then stores Nothing, and the loop moves on to index 32.
                                Case 31
                                    Tc = tempChildMale.Cohort31
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort31 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 32 or above; a stored 3300 becomes 3.3
                                ' under Cohort32, with no range check on the result.
                                Case 32
                                    Tc = tempChildMale.Cohort32
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort32 / 1000, Single?))
                                    End If
                                ' For key Cohort33, the debug text uses the same key string, so a
                                ' log line points directly to the dictionary entry that holds
                                ' Nothing.
                                Case 33
                                    Tc = tempChildMale.Cohort33
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort33 / 1000, Single?))
                                    End If
                                ' A stored 0.5 becomes 0.0005 under Cohort34. Very small results
                                ' keep their magnitude, though Single? holds fewer digits than
                                ' Double.
                                Case 34
                                    Tc = tempChildMale.Cohort34
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort34 / 1000, Single?))
                                    End If
                                ' If cntx.NCohorts is 35, the loop stops after this case and
                                ' leaves thirty-six keys per region. A stored 720 becomes 0.72.
                                Case 35
                                    Tc = tempChildMale.Cohort35
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort35 / 1000, Single?))
                                    End If
                                ' A value of 205 yields 0.205 under Cohort36. Only this case reads
                                ' field Cohort36, so a change to that field touches this branch
                                ' alone.
                                Case 36
                                    Tc = tempChildMale.Cohort36
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort36 / 1000, Single?))
                                    End If
                                ' Reached for a cntx.NCohorts of 37 or more. A null is stored as
                                ' Nothing rather than zero, so it stays distinguishable in later
                                ' calculations.
                                Case 37
                                    Tc = tempChildMale.Cohort37
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort37 / 1000, Single?))
                                    End If
                                ' A stored 88 becomes 0.088 under Cohort38. The conversion to
                                ' Single? happens after the division, so the division itself runs
                                ' on the source type.
                                Case 38
                                    Tc = tempChildMale.Cohort38
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort38 / 1000, Single?))
                                    End If
                                ' With cntx.NCohorts at 39, forty keys are added per region,
                                ' Cohort0 through Cohort39. A stored 505 gives 0.505.
                                Case 39
                                    Tc = tempChildMale.Cohort39
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort39 / 1000, Single?))
                                    End If
                                ' A value of 610 gives 0.61 under Cohort40. Only this case and
                                ' Cohort41 remain among the fields the select can read.
                                Case 40
                                    Tc = tempChildMale.Cohort40
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort40 / 1000, Single?))
                                    End If
                                ' This is the highest index with a field mapping. With a
                                ' cntx.NCohorts of 41 or more, each region carries exactly
                                ' forty-two keys, Cohort0 to Cohort41.
                                Case 41
                                    Tc = tempChildMale.Cohort41
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, male, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort41 / 1000, Single?))
                                    End If
                                ' Indexes from 42 upward add nothing, so a cntx.NCohorts of 50
                                ' still gives forty-two keys per region, and code that reads
                                ' Cohort42 or later finds no entry.
                                Case Else
                                    ' silently skip unknown cohorts, loaded lookup table are unlimited in length
                            End Select
                        Next

                        ' The entry is keyed by RegionName. Dictionary.Add throws
                        ' ArgumentException if the caller's dictionary already holds that region,
                        ' for example when the method runs twice on the same dictionaries, and
                        ' throws ArgumentNullException for a null name.
                        BasMordstM.Add(tempChildMale.RegionName, BasMorDst)

                    Next tempChildMale

                    ' Female historical rows come from their own table but follow the same path.
                    ' The male loop has already finished and filled BasMordstM before this query
                    ' runs.
                    Dim dbSetF = Defs.PopMortalityCohortRegionFemaleHist.AsQueryable
                    param = System.Linq.Expressions.Expression.Parameter(GetType(PopMortalityCohortRegionFemaleHist), "p")
                    ' Keeps one row per female region. This query is independent of the male one,
                    ' so a region can appear in one dictionary and not the other.
                    Dim qF = dbSetF.GroupBy(Function(p) p.RegionName).Select(Function(grp) grp.First)

                    ' Enumeration runs the grouped female query against the still open context.
                    ' Rows are read through tempChildFemale, which is declared as CohortRegion.
                    For Each tempChildFemale In qF
                        ' Each female region gets its own dictionary, because BasMordstF stores
                        ' the reference and later regions must not write into an earlier region's
                        ' table.
                        Dim BasMorDst As New Dictionary(Of String, Single?)
                        ' Uses the same inclusive bound as the male loop, so for a given
                        ' cntx.NCohorts both sexes get the same set of keys per region.
                        For i As Integer = 0 To cntx.NCohorts
                            ' Maps each index to its named field. The labels run from 0 to 41, and
                            ' anything higher falls through to Case Else.
                            Select Case i

                                ' Cohort0 for female rows: a stored 30 becomes 0.03. A null is
                                ' logged with the word female and the region name, then stored as
                                ' Nothing.
                                Case 0
                                    Tc = tempChildFemale.Cohort0
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort0 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 1 or more. A value of 11 gives 0.011
                                ' under Cohort1, and a missing value keeps the key with Nothing.
                                Case 1
                                    Tc = tempChildFemale.Cohort1
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort1 / 1000, Single?))
                                    End If
                                ' A stored 2.4 becomes 0.0024 under Cohort2. With cntx.NCohorts at
                                ' 2, each female region ends up with three keys.
                                Case 2
                                    Tc = tempChildFemale.Cohort2
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort2 / 1000, Single?))
                                    End If
                                ' A value of 800 gives 0.8 under Cohort3. No range check is
                                ' applied before storing, so any numeric source value is kept
                                ' after scaling.
                                Case 3
                                    Tc = tempChildFemale.Cohort3
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort3 / 1000, Single?))
                                    End If
                                ' Reached for a cntx.NCohorts of 4 or more. A null field adds
                                ' Cohort4 with Nothing after one debug line; a stored 67 gives
                                ' 0.067.
                                Case 4
                                    Tc = tempChildFemale.Cohort4
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort4 / 1000, Single?))
                                    End If
                                ' A stored 45 becomes 0.045 under Cohort5. If cntx.NCohorts is 5,
                                ' this closes the loop with six keys for each female region.
                                Case 5
                                    Tc = tempChildFemale.Cohort5
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort5 / 1000, Single?))
                                    End If
                                ' A value of 1.2 gives 0.0012 under Cohort6. Tc is assigned first,
                                ' so the null test sees this field, not the one read in the
                                ' previous case.
                                Case 6
                                    Tc = tempChildFemale.Cohort6
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort6 / 1000, Single?))
                                    End If
                                ' A stored 0 becomes 0 under Cohort7, which is distinct from the
                                ' Nothing a null would store. A stored 360 gives 0.36.
                                Case 7
                                    Tc = tempChildFemale.Cohort7
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort7 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 8 or above; a stored 125 divides to
                                ' 0.125 under Cohort8, and a null is stored as Nothing after a
                                ' debug line.
                                Case 8
                                    Tc = tempChildFemale.Cohort8
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort8 / 1000, Single?))
                                    End If
                                ' Cohort9 is the last single-digit key. A value of 66 gives 0.066,
                                ' and the next index switches to two-digit key text.
                                Case 9
                                    Tc = tempChildFemale.Cohort9
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort9 / 1000, Single?))
                                    End If
                                ' With cntx.NCohorts at 10, each female region ends with eleven
                                ' keys, the last being Cohort10. A stored 185 gives 0.185.
                                Case 10
                                    Tc = tempChildFemale.Cohort10
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort10 / 1000, Single?))
                                    End If
                                ' A stored 260 becomes 0.26 under Cohort11. A null writes a line
                                ' naming the female region before Nothing is added under the same
                                ' key.
                                Case 11
                                    Tc = tempChildFemale.Cohort11
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort11 / 1000, Single?))
                                    End If
                                ' Reached for a cntx.NCohorts of 12 or more; a stored 9.9 becomes
                                ' 0.0099 under Cohort12, narrowed to Single? when it is stored.
                                Case 12
                                    Tc = tempChildFemale.Cohort12
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort12 / 1000, Single?))
                                    End If
                                ' A value of 1200 gives 1.2 under Cohort13. Results above 1 are
                                ' stored as they are, since nothing caps the scaled value.
                                Case 13
                                    Tc = tempChildFemale.Cohort13
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort13 / 1000, Single?))
                                    End If
                                ' With cntx.NCohorts at 14, fifteen keys result per region. A null
                                ' here is logged and kept as Nothing, and a stored 42 gives 0.042.
                                Case 14
                                    Tc = tempChildFemale.Cohort14
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort14 / 1000, Single?))
                                    End If
                                ' A stored 53 becomes 0.053 under Cohort15. The loop reaches this
                                ' case only when cntx.NCohorts is 15 or more.
                                Case 15
                                    Tc = tempChildFemale.Cohort15
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort15 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 16 or more; a stored 410 gives 0.41
                                ' under Cohort16, and a null leaves the key mapped to Nothing.
                                Case 16
                                    Tc = tempChildFemale.Cohort16
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort16 / 1000, Single?))
                                    End If
                                ' A value of 3 gives 0.003 under Cohort17. The loop moves on to
                                ' index 18 whether or not this field was null.
                                Case 17
                                    Tc = tempChildFemale.Cohort17
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort17 / 1000, Single?))
                                    End If
                                ' With cntx.NCohorts at 18, each female region gets nineteen keys,
                                ' ending at Cohort18. A stored 275 gives 0.275.
                                Case 18
                                    Tc = tempChildFemale.Cohort18
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort18 / 1000, Single?))
                                    End If
                                ' A stored 720 becomes 0.72 under Cohort19. A null logs the female
                                ' region and Cohort19, then stores Nothing.
                                Case 19
                                    Tc = tempChildFemale.Cohort19
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort19 / 1000, Single?))
                                    End If
                                ' Reached for a cntx.NCohorts of 20 or above; a stored 14.5
                                ' divides to 0.0145 under Cohort20.
                                Case 20
                                    Tc = tempChildFemale.Cohort20
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort20 / 1000, Single?))
                                    End If
                                ' A value of 95 becomes 0.095 under Cohort21. A null adds the key
                                ' with Nothing, so the key count is unaffected by missing data.
                                Case 21
                                    Tc = tempChildFemale.Cohort21
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort21 / 1000, Single?))
                                    End If
                                ' With cntx.NCohorts at 22, twenty-three keys result per region
                                ' and this is the last case run. A stored 330 gives 0.33.
                                Case 22
                                    Tc = tempChildFemale.Cohort22
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort22 / 1000, Single?))
                                    End If
                                ' A stored 1800 becomes 1.8 under Cohort23. The scaled value is
                                ' kept even when it exceeds 1.
                                Case 23
                                    Tc = tempChildFemale.Cohort23
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort23 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 24 or more; a stored 37 becomes 0.037
                                ' under Cohort24, and a null is logged with the region name.
                                Case 24
                                    Tc = tempChildFemale.Cohort24
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort24 / 1000, Single?))
                                    End If
                                ' A value of 505 gives 0.505 under Cohort25. The Single?
                                ' conversion keeps this exactly enough for about seven significant
                                ' digits.
                                Case 25
                                    Tc = tempChildFemale.Cohort25
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort25 / 1000, Single?))
                                    End If
                                ' A stored 6 becomes 0.006 under Cohort26. A null produces a debug
                                ' line naming the female region and this key.
                                Case 26
                                    Tc = tempChildFemale.Cohort26
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort26 / 1000, Single?))
                                    End If
                                ' With cntx.NCohorts at 27, each region gets twenty-eight keys,
                                ' Cohort0 through Cohort27. A stored 118 gives 0.118.
                                Case 27
                                    Tc = tempChildFemale.Cohort27
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort27 / 1000, Single?))
                                    End If
                                ' A value of 230 gives 0.23 under Cohort28. When cntx.NCohorts is
                                ' below 28, this key is absent from every female region.
                                Case 28
                                    Tc = tempChildFemale.Cohort28
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort28 / 1000, Single?))
                                    End If
                                ' Reached for a cntx.NCohorts of 29 or above; a stored 71.2
                                ' divides to 0.0712 under Cohort29.
                                Case 29
                                    Tc = tempChildFemale.Cohort29
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort29 / 1000, Single?))
                                    End If
                                ' A stored 350 becomes 0.35 under Cohort30. A null keeps the key
                                ' with Nothing, so ContainsKey stays true for it.
                                Case 30
                                    Tc = tempChildFemale.Cohort30
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort30 / 1000, Single?))
                                    End If
                                ' With cntx.NCohorts at 31, the loop ends after this case with
                                ' thirty-two keys. A stored 24 gives 0.024 under Cohort31.
                                Case 31
                                    Tc = tempChildFemale.Cohort31
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort31 / 1000, Single?))
                                    End If
                                ' A value of 19 becomes 0.019 under Cohort32. Negative source
                                ' values would be divided the same way, with no sign check.
                                Case 32
                                    Tc = tempChildFemale.Cohort32
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort32 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 33 or more; a stored 4400 divides to
                                ' 4.4 under Cohort33, with no upper bound applied.
                                Case 33
                                    Tc = tempChildFemale.Cohort33
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort33 / 1000, Single?))
                                    End If
                                ' A stored 145 becomes 0.145 under Cohort34. A null writes one
                                ' debug line and stores Nothing.
                                Case 34
                                    Tc = tempChildFemale.Cohort34
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort34 / 1000, Single?))
                                    End If
                                ' A value of 8 gives 0.008 under Cohort35. A null logs the region
                                ' and key, and the loop continues to index 36.
                                Case 35
                                    Tc = tempChildFemale.Cohort35
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort35 / 1000, Single?))
                                    End If
                                ' With cntx.NCohorts at 36, the thirty-seven keys per region end
                                ' at Cohort36. A stored 590 gives 0.59.
                                Case 36
                                    Tc = tempChildFemale.Cohort36
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort36 / 1000, Single?))
                                    End If
                                ' A stored 660 becomes 0.66 under Cohort37. This case runs only
                                ' when cntx.NCohorts is at least 37.
                                Case 37
                                    Tc = tempChildFemale.Cohort37
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort37 / 1000, Single?))
                                    End If
                                ' Reached for a cntx.NCohorts of 38 or above; a stored 27.5
                                ' divides to 0.0275 under Cohort38.
                                Case 38
                                    Tc = tempChildFemale.Cohort38
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort38 / 1000, Single?))
                                    End If
                                ' A value of 880 gives 0.88 under Cohort39. A missing value leaves
                                ' Cohort39 mapped to Nothing.
                                Case 39
                                    Tc = tempChildFemale.Cohort39
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort39 / 1000, Single?))
                                    End If
                                ' With cntx.NCohorts at 40, each female region gets forty-one
                                ' keys, the last being Cohort40. A stored 47 gives 0.047.
                                Case 40
                                    Tc = tempChildFemale.Cohort40
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort40 / 1000, Single?))
                                    End If
                                ' This is the last mapped field. A stored 930 becomes 0.93 under
                                ' Cohort41, and no later index adds a key.
                                Case 41
                                    Tc = tempChildFemale.Cohort41
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort41 / 1000, Single?))
                                    End If
                                ' Any index past 41 falls here and adds nothing, so female
                                ' dictionaries also stop at Cohort41 however large cntx.NCohorts
                                ' is.
                                Case Else
                                    ' silently skip unknown cohorts, loaded lookup table are unlimited in length
                            End Select
                        Next

                        ' The entry is added under the female region name. Add throws
                        ' ArgumentException if BasMordstF already holds that name, which stops the
                        ' remaining female regions from loading.
                        BasMordstF.Add(tempChildFemale.RegionName, BasMorDst)

                    Next tempChildFemale

                Else

                    ' This branch runs when cntx.HistoricMode is False. The same steps run against
                    ' the non-historical tables and fill the same two caller dictionaries.
                    Dim dbSet = Defs.PopMortalityCohortRegionMale.AsQueryable
                    Dim param = System.Linq.Expressions.Expression.Parameter(GetType(PopMortalityCohortRegionMale), "p")
                    ' Keeps the first row of each RegionName group. Since no ordering is applied,
                    ' the database decides which duplicate is kept.
                    Dim q = dbSet.GroupBy(Function(p) p.RegionName).Select(Function(grp) grp.First)

                    ' Rows of the non-historical male table are read through tempChildMale, the
                    ' same CohortRegion variable the historical branch uses.
                    For Each tempChildMale In q
                        ' A fresh per-region dictionary is needed because BasMordstM keeps this
                        ' reference; reusing one would make every region share the same values.
                        Dim BasMorDst As New Dictionary(Of String, Single?)
                        ' The bound is inclusive: a cntx.NCohorts of 3 gives indexes 0 to 3, four
                        ' keys. A negative value adds the region with an empty dictionary.
                        For i As Integer = 0 To cntx.NCohorts
                            ' Selects the field that matches the running index. Labels 0 to 41
                            ' each read one property, and nothing else reads these fields.
                            Select Case i

                                ' This is the first index. A stored 16 becomes 0.016 under
                                ' Cohort0, and a null is logged and kept as Nothing.
                                Case 0
                                    Tc = tempChildMale.Cohort0
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort0 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 1 or more; a stored 205 becomes 0.205
                                ' under Cohort1.
                                Case 1
                                    Tc = tempChildMale.Cohort1
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort1 / 1000, Single?))
                                    End If
                                ' A value of 3.6 gives 0.0036 under Cohort2. With cntx.NCohorts at
                                ' 2, each region ends with three keys.
                                Case 2
                                    Tc = tempChildMale.Cohort2
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort2 / 1000, Single?))
                                    End If
                                ' A stored 740 becomes 0.74 under Cohort3. A null here adds the
                                ' key with Nothing after one debug line.
                                Case 3
                                    Tc = tempChildMale.Cohort3
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort3 / 1000, Single?))
                                    End If
                                ' Reached when cntx.NCohorts is 4 or above; a stored 52 divides to
                                ' 0.052 under Cohort4.
                                Case 4
                                    Tc = tempChildMale.Cohort4
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort4 / 1000, Single?))
                                    End If
                                ' A value of 1100 gives 1.1 under Cohort5. Nothing limits the
                                ' scaled value, so results above 1 are stored unchanged.
                                Case 5
                                    Tc = tempChildMale.Cohort5
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort5 / 1000, Single?))
                                    End If
                                ' A stored 9 becomes 0.009 under Cohort6. With cntx.NCohorts at 6,
                                ' this closes the loop with seven keys.
                                Case 6
                                    Tc = tempChildMale.Cohort6
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort6 / 1000, Single?))
                                    End If
                                ' A value of 318 gives 0.318 under Cohort7. Tc is reassigned
                                ' first, so this null test concerns only this field.
                                Case 7
                                    Tc = tempChildMale.Cohort7
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort7 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 8 or more; a stored 44.4 becomes 0.0444
                                ' under Cohort8.
                                Case 8
                                    Tc = tempChildMale.Cohort8
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort8 / 1000, Single?))
                                    End If
                                ' A stored 600 becomes 0.6 under Cohort9, the last single-digit
                                ' key. Lookups must use Cohort9, not a padded form.
                                Case 9
                                    Tc = tempChildMale.Cohort9
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort9 / 1000, Single?))
                                    End If
                                ' With cntx.NCohorts at 10, each region gets eleven keys, ending
                                ' with Cohort10. A stored 27 gives 0.027.
                                Case 10
                                    Tc = tempChildMale.Cohort10
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort10 / 1000, Single?))
                                    End If
                                ' A value of 1.75 gives 0.00175 under Cohort11. Very small results
                                ' keep their magnitude after the Single? conversion.
                                Case 11
                                    Tc = tempChildMale.Cohort11
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort11 / 1000, Single?))
                                    End If
                                ' Reached for a cntx.NCohorts of 12 or above; a stored 490 divides
                                ' to 0.49 under Cohort12.
                                Case 12
                                    Tc = tempChildMale.Cohort12
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort12 / 1000, Single?))
                                    End If
                                ' A stored 83 becomes 0.083 under Cohort13. A null is stored as
                                ' Nothing, so zero and missing remain distinct.
                                Case 13
                                    Tc = tempChildMale.Cohort13
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort13 / 1000, Single?))
                                    End If
                                ' A value of 2500 gives 2.5 under Cohort14. With cntx.NCohorts at
                                ' 14, fifteen keys result per region.
                                Case 14
                                    Tc = tempChildMale.Cohort14
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort14 / 1000, Single?))
                                    End If
                                ' A stored 13.2 becomes 0.0132 under Cohort15. This case runs only
                                ' while cntx.NCohorts is at least 15.
                                Case 15
                                    Tc = tempChildMale.Cohort15
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort15 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 16 or more; a stored 270 gives 0.27
                                ' under Cohort16.
                                Case 16
                                    Tc = tempChildMale.Cohort16
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort16 / 1000, Single?))
                                    End If
                                ' A value of 58 gives 0.058 under Cohort17. The loop continues to
                                ' index 18 regardless of whether this field was null.
                                Case 17
                                    Tc = tempChildMale.Cohort17
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort17 / 1000, Single?))
                                    End If
                                ' A stored 905 becomes 0.905 under Cohort18. With cntx.NCohorts at
                                ' 18, the loop stops here with nineteen keys.
                                Case 18
                                    Tc = tempChildMale.Cohort18
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort18 / 1000, Single?))
                                    End If
                                ' A value of 4 gives 0.004 under Cohort19. A null writes one debug
                                ' line with the region name and this key.
                                Case 19
                                    Tc = tempChildMale.Cohort19
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort19 / 1000, Single?))
                                    End If
                                ' Reached for a cntx.NCohorts of 20 or above; a stored 380 divides
                                ' to 0.38 under Cohort20.
                                Case 20
                                    Tc = tempChildMale.Cohort20
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort20 / 1000, Single?))
                                    End If
                                ' A stored 21.5 becomes 0.0215 under Cohort21. A null adds the key
                                ' with Nothing, so the key count per region is unchanged.
                                Case 21
                                    Tc = tempChildMale.Cohort21
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort21 / 1000, Single?))
                                    End If
                                ' With cntx.NCohorts at 22, twenty-three keys result and this is
                                ' the last case run. A stored 650 gives 0.65.
                                Case 22
                                    Tc = tempChildMale.Cohort22
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort22 / 1000, Single?))
                                    End If
                                ' A value of 99 gives 0.099 under Cohort23. Each key is added once
                                ' per region because i never repeats.
                                Case 23
                                    Tc = tempChildMale.Cohort23
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort23 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 24 or more; a stored 1400 becomes 1.4
                                ' under Cohort24, with no cap applied.
                                Case 24
                                    Tc = tempChildMale.Cohort24
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort24 / 1000, Single?))
                                    End If
                                ' A stored 7.7 becomes 0.0077 under Cohort25. The quotient is
                                ' narrowed to Single? when it is stored.
                                Case 25
                                    Tc = tempChildMale.Cohort25
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort25 / 1000, Single?))
                                    End If
                                ' A value of 215 gives 0.215 under Cohort26. With cntx.NCohorts at
                                ' 26, each region ends with twenty-seven keys.
                                Case 26
                                    Tc = tempChildMale.Cohort26
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort26 / 1000, Single?))
                                    End If
                                ' A stored 36 becomes 0.036 under Cohort27. A null logs the region
                                ' and key, then keeps the key with Nothing.
                                Case 27
                                    Tc = tempChildMale.Cohort27
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort27 / 1000, Single?))
                                    End If
                                ' Reached for a cntx.NCohorts of 28 or above; a stored 560 divides
                                ' to 0.56 under Cohort28.
                                Case 28
                                    Tc = tempChildMale.Cohort28
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort28 / 1000, Single?))
                                    End If
                                ' A value of 10.5 gives 0.0105 under Cohort29. When cntx.NCohorts
                                ' is below 29, this key is absent for every region.
                                Case 29
                                    Tc = tempChildMale.Cohort29
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort29 / 1000, Single?))
                                    End If
                                ' A stored 775 becomes 0.775 under Cohort30. With cntx.NCohorts at
                                ' 30, the loop ends here with thirty-one keys.
                                Case 30
                                    Tc = tempChildMale.Cohort30
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort30 / 1000, Single?))
                                    End If
                                ' A value of 64 gives 0.064 under Cohort31. A missing value leaves
                                ' the key mapped to Nothing.
                                Case 31
                                    Tc = tempChildMale.Cohort31
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort31 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 32 or more; a stored 3000 becomes 3
                                ' under Cohort32.
                                Case 32
                                    Tc = tempChildMale.Cohort32
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort32 / 1000, Single?))
                                    End If
                                ' A stored 0.8 becomes 0.0008 under Cohort33. The same divisor
                                ' applies here as in every other case.
                                Case 33
                                    Tc = tempChildMale.Cohort33
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort33 / 1000, Single?))
                                    End If
                                ' A value of 455 gives 0.455 under Cohort34. With cntx.NCohorts at
                                ' 34, thirty-five keys result per region.
                                Case 34
                                    Tc = tempChildMale.Cohort34
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort34 / 1000, Single?))
                                    End If
                                ' A stored 29 becomes 0.029 under Cohort35. A null writes a debug
                                ' line and stores Nothing, and the load goes on.
                                Case 35
                                    Tc = tempChildMale.Cohort35
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort35 / 1000, Single?))
                                    End If
                                ' Reached for a cntx.NCohorts of 36 or above; a stored 820 divides
                                ' to 0.82 under Cohort36.
                                Case 36
                                    Tc = tempChildMale.Cohort36
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort36 / 1000, Single?))
                                    End If
                                ' A value of 15.6 gives 0.0156 under Cohort37. With cntx.NCohorts
                                ' at 37, this is the final case run.
                                Case 37
                                    Tc = tempChildMale.Cohort37
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort37 / 1000, Single?))
                                    End If
                                ' A stored 690 becomes 0.69 under Cohort38. A null is stored as
                                ' Nothing rather than zero.
                                Case 38
                                    Tc = tempChildMale.Cohort38
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort38 / 1000, Single?))
                                    End If
                                ' A value of 47 gives 0.047 under Cohort39. With cntx.NCohorts at
                                ' 39, each region carries forty keys.
                                Case 39
                                    Tc = tempChildMale.Cohort39
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort39 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 40 or more; a stored 960 becomes 0.96
                                ' under Cohort40.
                                Case 40
                                    Tc = tempChildMale.Cohort40
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort40 / 1000, Single?))
                                    End If
                                ' This is the last mapped index. A stored 125.5 becomes 0.1255
                                ' under Cohort41, and at a cntx.NCohorts of 41 or more each region
                                ' has forty-two keys.
                                Case 41
                                    Tc = tempChildMale.Cohort41
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildMale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildMale.Cohort41 / 1000, Single?))
                                    End If
                                ' Indexes from 42 up match no case and add nothing, so a large
                                ' cntx.NCohorts only lengthens the loop without adding keys.
                                Case Else
                                    ' silently skip unknown cohorts, loaded lookup table are unlimited in length
                            End Select
                        Next

                        ' Adds the region to BasMordstM; a region name already present from an
                        ' earlier fill makes Add throw ArgumentException before the female rows
                        ' are read.
                        BasMordstM.Add(tempChildMale.RegionName, BasMorDst)

                    Next tempChildMale

                    ' Female rows of the non-historical table are read only after every male
                    ' region has been added to BasMordstM.
                    Dim dbSetF = Defs.PopMortalityCohortRegionFemale.AsQueryable
                    param = System.Linq.Expressions.Expression.Parameter(GetType(PopMortalityCohortRegionFemale), "p")
                    ' Keeps one row per female region. A region absent from this table gets no
                    ' entry in BasMordstF, even if it appears in BasMordstM.
                    Dim qF = dbSetF.GroupBy(Function(p) p.RegionName).Select(Function(grp) grp.First)

                    ' Enumerating qF runs the query inside the Using block. Each row is read
                    ' through tempChildFemale as a CohortRegion.
                    For Each tempChildFemale In qF
                        ' Each female region gets a new dictionary, because BasMordstF holds this
                        ' reference after the Add below.
                        Dim BasMorDst As New Dictionary(Of String, Single?)
                        ' Same inclusive bound as the other loops: a cntx.NCohorts of 9 gives ten
                        ' keys, Cohort0 to Cohort9, per region.
                        For i As Integer = 0 To cntx.NCohorts
                            ' Dispatches the index to one of forty-two named fields. Higher
                            ' indexes reach Case Else.
                            Select Case i

                                ' A stored 22 becomes 0.022 under Cohort0. Index 0 is visited
                                ' whenever cntx.NCohorts is zero or more.
                                Case 0
                                    Tc = tempChildFemale.Cohort0
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort0 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 1 or more; a stored 310 becomes 0.31
                                ' under Cohort1.
                                Case 1
                                    Tc = tempChildFemale.Cohort1
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort1 / 1000, Single?))
                                    End If
                                ' A value of 5.2 gives 0.0052 under Cohort2. With cntx.NCohorts at
                                ' 2, each female region has three keys.
                                Case 2
                                    Tc = tempChildFemale.Cohort2
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort2 / 1000, Single?))
                                    End If
                                ' A stored 680 becomes 0.68 under Cohort3. A null adds the key
                                ' with Nothing after a debug line naming the region.
                                Case 3
                                    Tc = tempChildFemale.Cohort3
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort3 / 1000, Single?))
                                    End If
                                ' Reached for a cntx.NCohorts of 4 or above; a stored 41 divides
                                ' to 0.041 under Cohort4.
                                Case 4
                                    Tc = tempChildFemale.Cohort4
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort4 / 1000, Single?))
                                    End If
                                ' A value of 1300 gives 1.3 under Cohort5. Scaled values above 1
                                ' are stored without change.
                                Case 5
                                    Tc = tempChildFemale.Cohort5
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort5 / 1000, Single?))
                                    End If
                                ' A stored 7.5 becomes 0.0075 under Cohort6. With cntx.NCohorts at
                                ' 6, this case ends the loop with seven keys.
                                Case 6
                                    Tc = tempChildFemale.Cohort6
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort6 / 1000, Single?))
                                    End If
                                ' A value of 290 gives 0.29 under Cohort7. Tc is set from this
                                ' field just before the null test.
                                Case 7
                                    Tc = tempChildFemale.Cohort7
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort7 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 8 or more; a stored 33 becomes 0.033
                                ' under Cohort8.
                                Case 8
                                    Tc = tempChildFemale.Cohort8
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort8 / 1000, Single?))
                                    End If
                                ' A stored 850 becomes 0.85 under Cohort9. The next index is the
                                ' first with a two-digit key.
                                Case 9
                                    Tc = tempChildFemale.Cohort9
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort9 / 1000, Single?))
                                    End If
                                ' With cntx.NCohorts at 10, each female region gets eleven keys,
                                ' ending with Cohort10. A stored 18.8 gives 0.0188.
                                Case 10
                                    Tc = tempChildFemale.Cohort10
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort10 / 1000, Single?))
                                    End If
                                ' A value of 430 gives 0.43 under Cohort11. A null writes one
                                ' debug line and stores Nothing.
                                Case 11
                                    Tc = tempChildFemale.Cohort11
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort11 / 1000, Single?))
                                    End If
                                ' Reached for a cntx.NCohorts of 12 or above; a stored 61 divides
                                ' to 0.061 under Cohort12.
                                Case 12
                                    Tc = tempChildFemale.Cohort12
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort12 / 1000, Single?))
                                    End If
                                ' A stored 2200 becomes 2.2 under Cohort13. There is no range
                                ' check on the scaled result.
                                Case 13
                                    Tc = tempChildFemale.Cohort13
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort13 / 1000, Single?))
                                    End If
                                ' A value of 2.5 gives 0.0025 under Cohort14. With cntx.NCohorts
                                ' at 14, fifteen keys result per region.
                                Case 14
                                    Tc = tempChildFemale.Cohort14
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort14 / 1000, Single?))
                                    End If
                                ' A stored 375 becomes 0.375 under Cohort15. A null keeps the key
                                ' with Nothing, so ContainsKey stays true.
                                Case 15
                                    Tc = tempChildFemale.Cohort15
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort15 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 16 or more; a stored 49 becomes 0.049
                                ' under Cohort16.
                                Case 16
                                    Tc = tempChildFemale.Cohort16
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort16 / 1000, Single?))
                                    End If
                                ' A value of 515 gives 0.515 under Cohort17. The loop goes on to
                                ' index 18 whether or not this field was null.
                                Case 17
                                    Tc = tempChildFemale.Cohort17
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort17 / 1000, Single?))
                                    End If
                                ' A stored 12.4 becomes 0.0124 under Cohort18. With cntx.NCohorts
                                ' at 18, nineteen keys result per region.
                                Case 18
                                    Tc = tempChildFemale.Cohort18
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort18 / 1000, Single?))
                                    End If
                                ' A value of 705 gives 0.705 under Cohort19. A null logs the
                                ' region and key before Nothing is stored.
                                Case 19
                                    Tc = tempChildFemale.Cohort19
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort19 / 1000, Single?))
                                    End If
                                ' Reached for a cntx.NCohorts of 20 or above; a stored 86 divides
                                ' to 0.086 under Cohort20.
                                Case 20
                                    Tc = tempChildFemale.Cohort20
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort20 / 1000, Single?))
                                    End If
                                ' A stored 1650 becomes 1.65 under Cohort21. The scaled value is
                                ' stored even though it exceeds 1.
                                Case 21
                                    Tc = tempChildFemale.Cohort21
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort21 / 1000, Single?))
                                    End If
                                ' A value of 3.3 gives 0.0033 under Cohort22. With cntx.NCohorts
                                ' at 22, this is the last case run.
                                Case 22
                                    Tc = tempChildFemale.Cohort22
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort22 / 1000, Single?))
                                    End If
                                ' A stored 245 becomes 0.245 under Cohort23. A missing value
                                ' leaves the key mapped to Nothing.
                                Case 23
                                    Tc = tempChildFemale.Cohort23
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort23 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 24 or more; a stored 57 becomes 0.057
                                ' under Cohort24.
                                Case 24
                                    Tc = tempChildFemale.Cohort24
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort24 / 1000, Single?))
                                    End If
                                ' A value of 630 gives 0.63 under Cohort25. The conversion to
                                ' Single? keeps about seven significant digits.
                                Case 25
                                    Tc = tempChildFemale.Cohort25
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort25 / 1000, Single?))
                                    End If
                                ' A stored 14 becomes 0.014 under Cohort26. With cntx.NCohorts at
                                ' 26, twenty-seven keys result per region.
                                Case 26
                                    Tc = tempChildFemale.Cohort26
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort26 / 1000, Single?))
                                    End If
                                ' A value of 480 gives 0.48 under Cohort27. A null writes a debug
                                ' line naming this female region.
                                Case 27
                                    Tc = tempChildFemale.Cohort27
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort27 / 1000, Single?))
                                    End If
                                ' Reached for a cntx.NCohorts of 28 or above; a stored 92.5
                                ' divides to 0.0925 under Cohort28.
                                Case 28
                                    Tc = tempChildFemale.Cohort28
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort28 / 1000, Single?))
                                    End If
                                ' A stored 810 becomes 0.81 under Cohort29. When cntx.NCohorts is
                                ' below 29, this key is absent for every region.
                                Case 29
                                    Tc = tempChildFemale.Cohort29
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort29 / 1000, Single?))
                                    End If
                                ' A value of 26 gives 0.026 under Cohort30. With cntx.NCohorts at
                                ' 30, thirty-one keys result and the loop ends here.
                                Case 30
                                    Tc = tempChildFemale.Cohort30
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort30 / 1000, Single?))
                                    End If
                                ' A stored 1950 becomes 1.95 under Cohort31. A null is stored as
                                ' Nothing rather than zero.
                                Case 31
                                    Tc = tempChildFemale.Cohort31
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort31 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 32 or more; a stored 6.6 becomes 0.0066
                                ' under Cohort32.
                                Case 32
                                    Tc = tempChildFemale.Cohort32
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort32 / 1000, Single?))
                                    End If
                                ' A value of 395 gives 0.395 under Cohort33. A null logs the
                                ' region and key, and the load continues.
                                Case 33
                                    Tc = tempChildFemale.Cohort33
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort33 / 1000, Single?))
                                    End If
                                ' A stored 73 becomes 0.073 under Cohort34. With cntx.NCohorts at
                                ' 34, each region ends with thirty-five keys.
                                Case 34
                                    Tc = tempChildFemale.Cohort34
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort34 / 1000, Single?))
                                    End If
                                ' A value of 540 gives 0.54 under Cohort35. This case runs only
                                ' when cntx.NCohorts is at least 35.
                                Case 35
                                    Tc = tempChildFemale.Cohort35
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort35 / 1000, Single?))
                                    End If
                                ' Reached for a cntx.NCohorts of 36 or above; a stored 17.5
                                ' divides to 0.0175 under Cohort36.
                                Case 36
                                    Tc = tempChildFemale.Cohort36
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort36 / 1000, Single?))
                                    End If
                                ' A stored 745 becomes 0.745 under Cohort37. A missing value adds
                                ' the key with Nothing after one debug line.
                                Case 37
                                    Tc = tempChildFemale.Cohort37
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort37 / 1000, Single?))
                                    End If
                                ' A value of 38 gives 0.038 under Cohort38. With cntx.NCohorts at
                                ' 38, thirty-nine keys result per region.
                                Case 38
                                    Tc = tempChildFemale.Cohort38
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort38 / 1000, Single?))
                                    End If
                                ' A stored 990 becomes 0.99 under Cohort39. The same divisor of
                                ' 1000 applies as in every other case.
                                Case 39
                                    Tc = tempChildFemale.Cohort39
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort39 / 1000, Single?))
                                    End If
                                ' Needs a cntx.NCohorts of 40 or more; a stored 112 becomes 0.112
                                ' under Cohort40.
                                Case 40
                                    Tc = tempChildFemale.Cohort40
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort40 / 1000, Single?))
                                    End If
                                ' This is the final mapped field. A stored 860 becomes 0.86 under
                                ' Cohort41, and with a cntx.NCohorts of 41 or more each female
                                ' region ends with forty-two keys.
                                Case 41
                                    Tc = tempChildFemale.Cohort41
                                    If Not (tc.HasValue) Then
                                        tMsg = "Fatal Error: BasMorDst, female, is null for " & tempChildFemale.RegionName & "," & "Cohort" & i.ToString
                                        Debug.WriteLine(tMsg)
                                        BasMorDst.Add("Cohort" & i.ToString, CType(Nothing, Single?))
                                    Else
                                        BasMorDst.Add("Cohort" & i.ToString, CType(tempChildFemale.Cohort41 / 1000, Single?))
                                    End If
                                ' Indexes above 41 add nothing here either, so every region
                                ' dictionary in both branches stops at Cohort41.
                                Case Else
                                    ' silently skip unknown cohorts, loaded lookup table are unlimited in length
                            End Select
                        Next

                        ' Adds the female region to BasMordstF; Add throws ArgumentException on a
                        ' name already present, which leaves later female regions unloaded.
                        BasMordstF.Add(tempChildFemale.RegionName, BasMorDst)

                    Next tempChildFemale

                End If
            End Using

        End Sub

    End Class

End Module
