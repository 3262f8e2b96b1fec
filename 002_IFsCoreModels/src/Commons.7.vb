Imports IFs.Data

Partial Public Module Commons

    ''' <summary>
    ''' Fills BasMordst(cohort, region, sex) with death rates as fractions, using sex slot 1 for
    ''' men and 2 for women; slot 0 of the third dimension is never written. The caller must
    ''' size the array beforehand: the first bound must cover the highest cohort read, the
    ''' second the largest RegionId in the tables, and the third at least 2. Only elements are
    ''' assigned and the array reference is never replaced.
    ''' </summary>
    Friend Sub ReadMortCohortDist(ByRef BasMordst(,,) As Single, cntx As IForecastContext)

        ' Holds only the most recent message, because each null overwrites it. It is local and
        ' not returned, so the debug output is the only place a missing value is reported.
        Dim errmsg = ""

        ' Every query below is enumerated inside this block, so the context is still open
        ' while rows are read. Moving an enumeration past End Using would read from a disposed
        ' context.
        Using cxR As New IFs2Context

            ' Both branches write the same array slots with the same scaling, so this flag
            ' decides only which pair of tables is read, historical or forecast.
            If cntx.HistoricMode = True Then

                'Male Data
                Dim qry = DataExtensions.DistinctBy(cxR.PopMortalityCohortRegionMaleHist.AsEnumerable(), Function(p) p.RegionId)
                ' AsEnumerable makes the whole table load before DataExtensions.DistinctBy
                ' runs, so the distinct step works on rows in memory, not in the database.
                ' This read keys on RegionId, while the three other reads key on RegionName.
                Dim ms As IEnumerable(Of PopMortalityCohortRegionMaleHist) = qry
                ' Each row writes only its own RegionId column of the array. If two rows with
                ' the same RegionId get through, the one enumerated last wins for every cohort
                ' they both fill.
                For Each m As PopMortalityCohortRegionMaleHist In ms
                    ' A new dictionary is built for each row, so nothing placed in it can carry
                    ' over from one region's row to the next; the rates themselves go straight
                    ' into BasMordst below.
                    Dim colsmale As Dictionary(Of String, Single?) = New Dictionary(Of String, Single?)
                    ' The bound is inclusive, so there are NCohorts + 1 passes. For example,
                    ' NCohorts = 20 reads Cohort0 through Cohort20 (21 columns), and Cohort21
                    ' through Cohort41 are not read at all.
                    For k = 0 To cntx.NCohorts

                        ' Each cohort is a separate property, so this Select maps k to its
                        ' column. In every case the case number, the property suffix and the
                        ' first array index must be the same number, or a rate lands in the
                        ' wrong age group.
                        Select Case k

                            ' The case numbers match the cohort columns one for one, from
                            ' Cohort0 up to Cohort41.
                            Case 0
                                ' A null leaves the slot as it was: zero in a newly allocated
                                ' Single array, or a value left by an earlier call or another
                                ' row. No default is filled in.
                                If m.Cohort0 IsNot Nothing Then
                                    ' Converts per thousand to a fraction, e.g. 8.5 becomes
                                    ' 0.0085. The division produces a Double, which is
                                    ' narrowed to Single when stored.
                                    BasMordst(0, m.RegionId, 1) = m.Cohort0 / 1000.0
                                Else
                                    ' Despite the "Fatal Error" wording, nothing is thrown.
                                    ' The loop goes on to the next cohort and region, and the
                                    ' rest of the load still runs.
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    ' Debug.WriteLine is compiled only into DEBUG builds, so
                                    ' in a release build a null is skipped with no output at
                                    ' all.
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached on every row when NCohorts is 1 or more. With NCohorts = 0
                            ' the loop ends after Case 0, and cohort 1 keeps whatever the slot
                            ' held before.
                            Case 1
                                ' A present 0 is stored as 0, which looks the same as a slot that
                                ' a newly allocated array never had filled.
                                If m.Cohort1 IsNot Nothing Then
                                    ' Same pattern as Case 0: cohort 1 goes to first index 1,
                                    ' male slot 1.
                                    BasMordst(1, m.RegionId, 1) = m.Cohort1 / 1000.0
                                Else
                                    ' The cohort number comes from k, which is 1 here, so the text
                                    ' ends in ",Cohort1". A RegionName of Nothing is joined by &
                                    ' as an empty string, so building the message does not fail.
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    ' Each null gives its own line. A region with every column
                                    ' null, with NCohorts of 41 or more, gives 42 lines in a DEBUG
                                    ' run.
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached when NCohorts is at least 2. A stored 1.2 becomes about
                            ' 0.0012 in BasMordst(2, RegionId, 1).
                            Case 2
                                If m.Cohort2 IsNot Nothing Then
                                    BasMordst(2, m.RegionId, 1) = m.Cohort2 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' For a row with RegionId 5 and Cohort3 = 0.9, this writes about
                            ' 0.0009 to BasMordst(3, 5, 1). It needs NCohorts of 3 or more.
                            Case 3
                                If m.Cohort3 IsNot Nothing Then
                                    BasMordst(3, m.RegionId, 1) = m.Cohort3 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 4. No range check is made on the stored
                            ' number, so a negative value such as -0.4 is written as -0.0004.
                            Case 4
                                If m.Cohort4 IsNot Nothing Then
                                    BasMordst(4, m.RegionId, 1) = m.Cohort4 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Cohort 5 is read only when NCohorts is 5 or more. With NCohorts = 4
                            ' the loop stops at Case 4 and BasMordst(5, RegionId, 1) is not
                            ' touched.
                            Case 5
                                If m.Cohort5 IsNot Nothing Then
                                    BasMordst(5, m.RegionId, 1) = m.Cohort5 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 6. Nothing caps the result at 1, so a
                            ' stored 1500 would become 1.5.
                            Case 6
                                If m.Cohort6 IsNot Nothing Then
                                    BasMordst(6, m.RegionId, 1) = m.Cohort6 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 7. Cohort7 = 2.0 for RegionId 3 gives
                            ' 0.002 at BasMordst(7, 3, 1).
                            Case 7
                                If m.Cohort7 IsNot Nothing Then
                                    BasMordst(7, m.RegionId, 1) = m.Cohort7 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached once per row when NCohorts is 8 or more, because k restarts
                            ' at 0 for each row.
                            Case 8
                                If m.Cohort8 IsNot Nothing Then
                                    BasMordst(8, m.RegionId, 1) = m.Cohort8 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 9. A null here writes a message ending
                            ' ",Cohort9" and moves on to k = 10.
                            Case 9
                                If m.Cohort9 IsNot Nothing Then
                                    BasMordst(9, m.RegionId, 1) = m.Cohort9 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 10. Cohort10 = 1.75 becomes about
                            ' 0.00175, held as the nearest Single value.
                            Case 10
                                If m.Cohort10 IsNot Nothing Then
                                    BasMordst(10, m.RegionId, 1) = m.Cohort10 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 11. If RegionId is 0, the write goes to
                            ' column 0 of the second dimension, which is a valid index.
                            Case 11
                                If m.Cohort11 IsNot Nothing Then
                                    BasMordst(11, m.RegionId, 1) = m.Cohort11 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached when NCohorts is 12 or more. A stored 0 writes 0 and
                            ' overwrites any value an earlier call left in this slot.
                            Case 12
                                If m.Cohort12 IsNot Nothing Then
                                    BasMordst(12, m.RegionId, 1) = m.Cohort12 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 13. Cohort13 = 3.1 for RegionId 8 gives
                            ' about 0.0031 at BasMordst(13, 8, 1).
                            Case 13
                                If m.Cohort13 IsNot Nothing Then
                                    BasMordst(13, m.RegionId, 1) = m.Cohort13 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 14. If two rows share a RegionId and both
                            ' hold Cohort14, only the value from the row enumerated later stays.
                            Case 14
                                If m.Cohort14 IsNot Nothing Then
                                    BasMordst(14, m.RegionId, 1) = m.Cohort14 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Cohort 15 needs NCohorts of 15 or more. A negative RegionId here, as
                            ' anywhere in this method, throws IndexOutOfRangeException.
                            Case 15
                                If m.Cohort15 IsNot Nothing Then
                                    BasMordst(15, m.RegionId, 1) = m.Cohort15 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 16. A stored 4.4 becomes about 0.0044.
                            Case 16
                                If m.Cohort16 IsNot Nothing Then
                                    BasMordst(16, m.RegionId, 1) = m.Cohort16 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached when NCohorts is 17 or more. With NCohorts = 16 this slot
                            ' and all higher cohorts keep their previous contents.
                            Case 17
                                If m.Cohort17 IsNot Nothing Then
                                    BasMordst(17, m.RegionId, 1) = m.Cohort17 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 18. Cohort18 = 6.0 for RegionId 2 gives
                            ' 0.006 at BasMordst(18, 2, 1).
                            Case 18
                                If m.Cohort18 IsNot Nothing Then
                                    BasMordst(18, m.RegionId, 1) = m.Cohort18 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 19. Very small stored values shrink
                            ' further; 0.01 becomes about 0.00001.
                            Case 19
                                If m.Cohort19 IsNot Nothing Then
                                    BasMordst(19, m.RegionId, 1) = m.Cohort19 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 20. This is the last case reached when
                            ' NCohorts is exactly 20, as in the loop example above.
                            Case 20
                                If m.Cohort20 IsNot Nothing Then
                                    BasMordst(20, m.RegionId, 1) = m.Cohort20 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached only when NCohorts is 21 or more. It is the first case
                            ' skipped under NCohorts = 20.
                            Case 21
                                If m.Cohort21 IsNot Nothing Then
                                    BasMordst(21, m.RegionId, 1) = m.Cohort21 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 22. Cohort22 = 9.5 becomes 0.0095.
                            Case 22
                                If m.Cohort22 IsNot Nothing Then
                                    BasMordst(22, m.RegionId, 1) = m.Cohort22 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 23. A null is reported as ",Cohort23",
                            ' and the slot keeps its earlier value.
                            Case 23
                                If m.Cohort23 IsNot Nothing Then
                                    BasMordst(23, m.RegionId, 1) = m.Cohort23 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 24. Cohort24 = 12.0 for RegionId 4 gives
                            ' 0.012 at BasMordst(24, 4, 1).
                            Case 24
                                If m.Cohort24 IsNot Nothing Then
                                    BasMordst(24, m.RegionId, 1) = m.Cohort24 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 25. The first bound of the array must
                            ' reach 25 for this write to succeed.
                            Case 25
                                If m.Cohort25 IsNot Nothing Then
                                    BasMordst(25, m.RegionId, 1) = m.Cohort25 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 26. A stored 15.5 becomes 0.0155.
                            Case 26
                                If m.Cohort26 IsNot Nothing Then
                                    BasMordst(26, m.RegionId, 1) = m.Cohort26 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached when NCohorts is 27 or more. Stored values above 1000 give
                            ' fractions above 1, since no limit is applied.
                            Case 27
                                If m.Cohort27 IsNot Nothing Then
                                    BasMordst(27, m.RegionId, 1) = m.Cohort27 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 28. Cohort28 = 20.0 for RegionId 6 gives
                            ' 0.02 at BasMordst(28, 6, 1).
                            Case 28
                                If m.Cohort28 IsNot Nothing Then
                                    BasMordst(28, m.RegionId, 1) = m.Cohort28 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 29. A null leaves the slot as it was and
                            ' is reported only in a DEBUG build.
                            Case 29
                                If m.Cohort29 IsNot Nothing Then
                                    BasMordst(29, m.RegionId, 1) = m.Cohort29 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 30. A stored 28.0 becomes 0.028.
                            Case 30
                                If m.Cohort30 IsNot Nothing Then
                                    BasMordst(30, m.RegionId, 1) = m.Cohort30 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 31. A RegionId at or above the second
                            ' bound stops the whole load at this write.
                            Case 31
                                If m.Cohort31 IsNot Nothing Then
                                    BasMordst(31, m.RegionId, 1) = m.Cohort31 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 32. Cohort32 = 40.0 for RegionId 1 gives
                            ' 0.04 at BasMordst(32, 1, 1).
                            Case 32
                                If m.Cohort32 IsNot Nothing Then
                                    BasMordst(32, m.RegionId, 1) = m.Cohort32 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 33. A stored 55.0 becomes 0.055.
                            Case 33
                                If m.Cohort33 IsNot Nothing Then
                                    BasMordst(33, m.RegionId, 1) = m.Cohort33 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached when NCohorts is 34 or more. With duplicate RegionId rows,
                            ' the later row's non-null value replaces the earlier one.
                            Case 34
                                If m.Cohort34 IsNot Nothing Then
                                    BasMordst(34, m.RegionId, 1) = m.Cohort34 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 35. Cohort35 = 75.0 becomes 0.075.
                            Case 35
                                If m.Cohort35 IsNot Nothing Then
                                    BasMordst(35, m.RegionId, 1) = m.Cohort35 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 36. A null here prints ",Cohort36" after
                            ' the region name.
                            Case 36
                                If m.Cohort36 IsNot Nothing Then
                                    BasMordst(36, m.RegionId, 1) = m.Cohort36 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 37. Cohort37 = 100.0 for RegionId 9 gives
                            ' 0.1 at BasMordst(37, 9, 1).
                            Case 37
                                If m.Cohort37 IsNot Nothing Then
                                    BasMordst(37, m.RegionId, 1) = m.Cohort37 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 38. A stored 130.0 becomes 0.13.
                            Case 38
                                If m.Cohort38 IsNot Nothing Then
                                    BasMordst(38, m.RegionId, 1) = m.Cohort38 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 39. The first bound of the array must
                            ' reach 39 for this write to succeed.
                            Case 39
                                If m.Cohort39 IsNot Nothing Then
                                    BasMordst(39, m.RegionId, 1) = m.Cohort39 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached when NCohorts is 40 or more. With NCohorts = 40, Case 41
                            ' never runs.
                            Case 40
                                If m.Cohort40 IsNot Nothing Then
                                    BasMordst(40, m.RegionId, 1) = m.Cohort40 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Cohort41 is the highest column this read knows. Any cohort index
                            ' above 41 has no column and reaches Case Else.
                            Case 41
                                ' This is the last cohort this read can fill. When NCohorts is
                                ' 41 or more, it is reached on every row.
                                If m.Cohort41 IsNot Nothing Then
                                    ' For example, Cohort41 = 250.0 for RegionId 7 gives 0.25 at
                                    ' BasMordst(41, 7, 1). The first bound must be at least 41.
                                    BasMordst(41, m.RegionId, 1) = m.Cohort41 / 1000.0
                                Else
                                    ' The same text is used for the historical and the forecast
                                    ' male tables, so the message alone does not show which table
                                    ' had the gap.
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    ' This is the last male message this branch can write; k
                                    ' values above 41 give none.
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached only when NCohorts exceeds 41. Those indexes are skipped
                            ' without a message, so their slots keep their previous contents.
                            Case Else

                        End Select

                    Next
                Next

                'Female Data
                Dim query = DataExtensions.DistinctBy(cxR.PopMortalityCohortRegionFemaleHist.AsEnumerable(), Function(p) p.RegionName)
                ' Rows from the female historical table; same load-then-dedupe order as the
                ' male read, but keyed on RegionName.
                Dim fms As IEnumerable(Of PopMortalityCohortRegionFemaleHist) = query
                ' Women always go to sex slot 2, so this pass cannot overwrite the male values
                ' written above. The order of the two passes does not change the result.
                For Each f As PopMortalityCohortRegionFemaleHist In fms
                    ' As in the male pass, this dictionary is made again for each female row and
                    ' is dropped at the end of that row.
                    Dim colfemale As Dictionary(Of String, Single?) = New Dictionary(Of String, Single?)
                    ' Same inclusive range as the male pass: NCohorts + 1 passes, and at most
                    ' Cohort41 is read.
                    For k = 0 To cntx.NCohorts

                        ' The case number, the Cohort suffix and the first index must stay
                        ' equal here as well, and the third index must stay 2.
                        Select Case k

                            ' Reached on every female row whenever the loop runs at all. With a
                            ' negative NCohorts the loop runs zero times and no female slot is
                            ' written.
                            Case 0
                                ' A null leaves the female slot unchanged. It is neither
                                ' zeroed nor copied from the male value.
                                If f.Cohort0 IsNot Nothing Then
                                    ' Per thousand to a fraction, e.g. 12.0 becomes 0.012,
                                    ' narrowed to Single. The second index comes straight from
                                    ' f.RegionId, so an id outside the array bounds throws
                                    ' IndexOutOfRangeException and ends the whole load.
                                    BasMordst(0, f.RegionId, 2) = f.Cohort0 / 1000.0
                                Else
                                    ' Only a message is written; the loop continues with the
                                    ' next cohort.
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    ' This produces no output in a non-DEBUG build.
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 1. This mirrors male Case 1 but with
                            ' third index 2.
                            Case 1
                                If f.Cohort1 IsNot Nothing Then
                                    ' Cohort1 = 2.5 for RegionId 3 gives 0.0025 at BasMordst(1, 3,
                                    ' 2). BasMordst(1, 3, 1) is left alone.
                                    BasMordst(1, f.RegionId, 2) = f.Cohort1 / 1000.0
                                Else
                                    ' The word "female" in the text is all that separates this
                                    ' message from the male one for the same region and cohort.
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    ' Each null female cohort adds one output line, on its own, in
                                    ' DEBUG builds.
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 2
                                If f.Cohort2 IsNot Nothing Then
                                    ' Cohort2 = 0.8 becomes about 0.0008. This needs NCohorts of 2
                                    ' or more.
                                    BasMordst(2, f.RegionId, 2) = f.Cohort2 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 3
                                If f.Cohort3 IsNot Nothing Then
                                    ' Needs NCohorts of at least 3. A stored 0 is written as 0 and
                                    ' replaces any earlier value.
                                    BasMordst(3, f.RegionId, 2) = f.Cohort3 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 4
                                If f.Cohort4 IsNot Nothing Then
                                    ' Cohort4 = 0.6 for RegionId 10 gives about 0.0006 at
                                    ' BasMordst(4, 10, 2).
                                    BasMordst(4, f.RegionId, 2) = f.Cohort4 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 5
                                If f.Cohort5 IsNot Nothing Then
                                    ' Needs NCohorts of at least 5. No range check is made, so a
                                    ' negative stored value stays negative after the division.
                                    BasMordst(5, f.RegionId, 2) = f.Cohort5 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 6
                                If f.Cohort6 IsNot Nothing Then
                                    ' Cohort6 = 0.5 becomes 0.0005. This is reached only with
                                    ' NCohorts of 6 or more.
                                    BasMordst(6, f.RegionId, 2) = f.Cohort6 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 7
                                If f.Cohort7 IsNot Nothing Then
                                    ' Needs NCohorts of at least 7. The female historical rows
                                    ' were made distinct by RegionName, so two names with the same
                                    ' RegionId both land in this column.
                                    BasMordst(7, f.RegionId, 2) = f.Cohort7 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 8
                                If f.Cohort8 IsNot Nothing Then
                                    ' Cohort8 = 0.4 for RegionId 2 gives about 0.0004 at
                                    ' BasMordst(8, 2, 2).
                                    BasMordst(8, f.RegionId, 2) = f.Cohort8 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 9
                                If f.Cohort9 IsNot Nothing Then
                                    ' Needs NCohorts of at least 9. Stored values above 1000
                                    ' become fractions above 1.
                                    BasMordst(9, f.RegionId, 2) = f.Cohort9 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 10
                                If f.Cohort10 IsNot Nothing Then
                                    ' Cohort10 = 0.5 becomes 0.0005. This needs NCohorts of 10 or
                                    ' more.
                                    BasMordst(10, f.RegionId, 2) = f.Cohort10 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 11
                                If f.Cohort11 IsNot Nothing Then
                                    ' Needs NCohorts of at least 11. A RegionId outside the second
                                    ' bound throws here and the remaining rows are not read.
                                    BasMordst(11, f.RegionId, 2) = f.Cohort11 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 12
                                If f.Cohort12 IsNot Nothing Then
                                    ' Cohort12 = 0.7 for RegionId 5 gives about 0.0007 at
                                    ' BasMordst(12, 5, 2).
                                    BasMordst(12, f.RegionId, 2) = f.Cohort12 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 13
                                If f.Cohort13 IsNot Nothing Then
                                    ' Needs NCohorts of at least 13. A null leaves the previous
                                    ' female value in this slot.
                                    BasMordst(13, f.RegionId, 2) = f.Cohort13 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 14
                                If f.Cohort14 IsNot Nothing Then
                                    ' Cohort14 = 1.0 becomes 0.001. This needs NCohorts of 14 or
                                    ' more.
                                    BasMordst(14, f.RegionId, 2) = f.Cohort14 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 15
                                If f.Cohort15 IsNot Nothing Then
                                    ' Needs NCohorts of at least 15. The sex index 2 here and 1 in
                                    ' the male pass keep the two passes from overwriting each
                                    ' other.
                                    BasMordst(15, f.RegionId, 2) = f.Cohort15 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 16
                                If f.Cohort16 IsNot Nothing Then
                                    ' Cohort16 = 1.3 for RegionId 4 gives about 0.0013 at
                                    ' BasMordst(16, 4, 2).
                                    BasMordst(16, f.RegionId, 2) = f.Cohort16 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 17
                                If f.Cohort17 IsNot Nothing Then
                                    ' Needs NCohorts of at least 17. A stored 0 cannot be told
                                    ' apart from an untouched slot in a new array.
                                    BasMordst(17, f.RegionId, 2) = f.Cohort17 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 18
                                If f.Cohort18 IsNot Nothing Then
                                    ' Cohort18 = 1.6 becomes about 0.0016. This needs NCohorts of
                                    ' 18 or more.
                                    BasMordst(18, f.RegionId, 2) = f.Cohort18 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 19
                                If f.Cohort19 IsNot Nothing Then
                                    ' Needs NCohorts of at least 19. When the later of two
                                    ' same-RegionId rows holds a null here, the earlier row's
                                    ' value stays.
                                    BasMordst(19, f.RegionId, 2) = f.Cohort19 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 20
                                If f.Cohort20 IsNot Nothing Then
                                    ' Cohort20 = 2.0 for RegionId 1 gives 0.002 at BasMordst(20,
                                    ' 1, 2). This is the last female cohort filled when NCohorts =
                                    ' 20.
                                    BasMordst(20, f.RegionId, 2) = f.Cohort20 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 21
                                If f.Cohort21 IsNot Nothing Then
                                    ' Reached only when NCohorts is 21 or more. Cohort21 = 2.4
                                    ' becomes about 0.0024.
                                    BasMordst(21, f.RegionId, 2) = f.Cohort21 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 22
                                If f.Cohort22 IsNot Nothing Then
                                    ' Needs NCohorts of at least 22. The first bound must reach 22
                                    ' for this write to succeed.
                                    BasMordst(22, f.RegionId, 2) = f.Cohort22 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 23
                                If f.Cohort23 IsNot Nothing Then
                                    ' Cohort23 = 3.0 for RegionId 6 gives 0.003 at BasMordst(23,
                                    ' 6, 2).
                                    BasMordst(23, f.RegionId, 2) = f.Cohort23 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 24
                                If f.Cohort24 IsNot Nothing Then
                                    ' Needs NCohorts of at least 24. A stored 3.8 becomes about
                                    ' 0.0038.
                                    BasMordst(24, f.RegionId, 2) = f.Cohort24 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 25
                                If f.Cohort25 IsNot Nothing Then
                                    ' Cohort25 = 4.5 becomes 0.0045. This needs NCohorts of 25 or
                                    ' more.
                                    BasMordst(25, f.RegionId, 2) = f.Cohort25 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 26
                                If f.Cohort26 IsNot Nothing Then
                                    ' Needs NCohorts of at least 26. Cohort26 = 5.6 for RegionId 8
                                    ' gives about 0.0056 at BasMordst(26, 8, 2).
                                    BasMordst(26, f.RegionId, 2) = f.Cohort26 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 27
                                If f.Cohort27 IsNot Nothing Then
                                    ' Cohort27 = 7.0 becomes 0.007. A null instead leaves the slot
                                    ' and writes ",Cohort27" to debug output.
                                    BasMordst(27, f.RegionId, 2) = f.Cohort27 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 28
                                If f.Cohort28 IsNot Nothing Then
                                    ' Needs NCohorts of at least 28. Cohort28 = 9.0 for RegionId 2
                                    ' gives 0.009 at BasMordst(28, 2, 2).
                                    BasMordst(28, f.RegionId, 2) = f.Cohort28 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 29
                                If f.Cohort29 IsNot Nothing Then
                                    ' Cohort29 = 11.5 becomes 0.0115. This needs NCohorts of 29 or
                                    ' more.
                                    BasMordst(29, f.RegionId, 2) = f.Cohort29 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 30
                                If f.Cohort30 IsNot Nothing Then
                                    ' Needs NCohorts of at least 30. Cohort30 = 15.0 for RegionId
                                    ' 3 gives 0.015 at BasMordst(30, 3, 2).
                                    BasMordst(30, f.RegionId, 2) = f.Cohort30 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 31
                                If f.Cohort31 IsNot Nothing Then
                                    ' Cohort31 = 19.0 becomes 0.019. A negative RegionId throws
                                    ' and ends the load here.
                                    BasMordst(31, f.RegionId, 2) = f.Cohort31 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 32
                                If f.Cohort32 IsNot Nothing Then
                                    ' Needs NCohorts of at least 32. Cohort32 = 25.0 gives 0.025.
                                    BasMordst(32, f.RegionId, 2) = f.Cohort32 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 33
                                If f.Cohort33 IsNot Nothing Then
                                    ' Cohort33 = 33.0 for RegionId 7 gives 0.033 at BasMordst(33,
                                    ' 7, 2).
                                    BasMordst(33, f.RegionId, 2) = f.Cohort33 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 34
                                If f.Cohort34 IsNot Nothing Then
                                    ' Needs NCohorts of at least 34. A stored 44.0 becomes 0.044.
                                    BasMordst(34, f.RegionId, 2) = f.Cohort34 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 35
                                If f.Cohort35 IsNot Nothing Then
                                    ' Cohort35 = 60.0 becomes 0.06. This needs NCohorts of 35 or
                                    ' more.
                                    BasMordst(35, f.RegionId, 2) = f.Cohort35 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 36
                                If f.Cohort36 IsNot Nothing Then
                                    ' Needs NCohorts of at least 36. Cohort36 = 80.0 for RegionId
                                    ' 9 gives 0.08 at BasMordst(36, 9, 2).
                                    BasMordst(36, f.RegionId, 2) = f.Cohort36 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 37
                                If f.Cohort37 IsNot Nothing Then
                                    ' Cohort37 = 105.0 becomes 0.105. The first bound must reach
                                    ' 37.
                                    BasMordst(37, f.RegionId, 2) = f.Cohort37 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 38
                                If f.Cohort38 IsNot Nothing Then
                                    ' Needs NCohorts of at least 38. Cohort38 = 140.0 gives 0.14.
                                    BasMordst(38, f.RegionId, 2) = f.Cohort38 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 39
                                If f.Cohort39 IsNot Nothing Then
                                    ' Cohort39 = 180.0 for RegionId 4 gives 0.18 at BasMordst(39,
                                    ' 4, 2).
                                    BasMordst(39, f.RegionId, 2) = f.Cohort39 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 40
                                If f.Cohort40 IsNot Nothing Then
                                    ' Needs NCohorts of at least 40. Cohort40 = 220.0 becomes
                                    ' 0.22.
                                    BasMordst(40, f.RegionId, 2) = f.Cohort40 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Last female column read; cohorts above 41 fall to Case Else.
                            Case 41
                                ' Checked only when NCohorts is 41 or more; with NCohorts = 40 the
                                ' female loop ends at Case 40.
                                If f.Cohort41 IsNot Nothing Then
                                    ' Cohort41 = 300.0 for RegionId 5 gives 0.3 at BasMordst(41,
                                    ' 5, 2). This is the highest first index the historical branch
                                    ' writes.
                                    BasMordst(41, f.RegionId, 2) = f.Cohort41 / 1000.0
                                Else
                                    ' This text is the same as in the forecast female pass, so it
                                    ' does not say which table had the null.
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    ' This is the last output the historical branch can produce
                                    ' before the Using block closes the context.
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Cohort indexes above 41 are ignored silently, as in the male
                            ' pass.
                            Case Else

                        End Select
                    Next
                Next
            Else

                ' Forecast tables: the whole table loads through AsEnumerable, then
                ' DataExtensions.DistinctBy runs in memory, keyed on RegionName.
                Dim qry = DataExtensions.DistinctBy(cxR.PopMortalityCohortRegionMale.AsEnumerable(), Function(p) p.RegionName)
                ' The rows still index the array by RegionId, not by the name used as the
                ' distinct key. Two rows with different names but the same RegionId both write
                ' to the same column, and the later one wins.
                Dim ms As IEnumerable(Of PopMortalityCohortRegionMale) = qry
                ' Writes go to sex slot 1, the same slots the historical male read uses, so a
                ' call in either mode replaces the male values wherever the row holds non-null
                ' numbers.
                For Each m As PopMortalityCohortRegionMale In ms
                    ' This dictionary is again scoped to one forecast row and made afresh for the
                    ' next one.
                    Dim colsmale As Dictionary(Of String, Single?) = New Dictionary(Of String, Single?)
                    ' Inclusive bound: NCohorts + 1 passes, with Cohort41 as the last column
                    ' that exists.
                    For k = 0 To cntx.NCohorts

                        ' The case number, column suffix and first index must match; the third
                        ' index stays 1 for men.
                        Select Case k

                            ' Reached on each forecast male row if the loop runs; with a negative
                            ' NCohorts no male slot is written in this mode.
                            Case 0
                                ' A null leaves the slot with whatever it held before, which
                                ' may be a value loaded by an earlier call in the other mode.
                                If m.Cohort0 IsNot Nothing Then
                                    ' E.g. a stored 3.25 becomes 0.00325. The Double quotient
                                    ' is narrowed to Single.
                                    BasMordst(0, m.RegionId, 1) = m.Cohort0 / 1000.0
                                Else
                                    ' No exception is raised; the load goes on past the
                                    ' missing cohort.
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    ' This is emitted only in DEBUG builds.
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 1. If a historical call ran first, a
                            ' non-null forecast Cohort1 replaces that value, and a null keeps it.
                            Case 1
                                If m.Cohort1 IsNot Nothing Then
                                    BasMordst(1, m.RegionId, 1) = m.Cohort1 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 2. For example, a historical 0.0012 in
                            ' BasMordst(2, 4, 1) becomes 0.0015 if the forecast row for RegionId 4
                            ' holds 1.5.
                            Case 2
                                If m.Cohort2 IsNot Nothing Then
                                    BasMordst(2, m.RegionId, 1) = m.Cohort2 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 3. Cohort3 = 0.9 gives about 0.0009.
                            Case 3
                                If m.Cohort3 IsNot Nothing Then
                                    BasMordst(3, m.RegionId, 1) = m.Cohort3 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached when NCohorts is 4 or more. A stored 0 overwrites any
                            ' earlier value with 0.
                            Case 4
                                If m.Cohort4 IsNot Nothing Then
                                    BasMordst(4, m.RegionId, 1) = m.Cohort4 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 5. Cohort5 = 0.7 for RegionId 2 gives
                            ' about 0.0007 at BasMordst(5, 2, 1).
                            Case 5
                                If m.Cohort5 IsNot Nothing Then
                                    BasMordst(5, m.RegionId, 1) = m.Cohort5 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 6. No range check is made, so a negative
                            ' stored value stays negative.
                            Case 6
                                If m.Cohort6 IsNot Nothing Then
                                    BasMordst(6, m.RegionId, 1) = m.Cohort6 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 7. Cohort7 = 0.5 gives 0.0005.
                            Case 7
                                If m.Cohort7 IsNot Nothing Then
                                    BasMordst(7, m.RegionId, 1) = m.Cohort7 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 8. Two forecast rows with different
                            ' RegionName but the same RegionId both write here; the later non-null
                            ' value stays.
                            Case 8
                                If m.Cohort8 IsNot Nothing Then
                                    BasMordst(8, m.RegionId, 1) = m.Cohort8 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 9. Cohort9 = 0.6 for RegionId 6 gives
                            ' about 0.0006 at BasMordst(9, 6, 1).
                            Case 9
                                If m.Cohort9 IsNot Nothing Then
                                    BasMordst(9, m.RegionId, 1) = m.Cohort9 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 10. Values above 1000 become fractions
                            ' above 1.
                            Case 10
                                If m.Cohort10 IsNot Nothing Then
                                    BasMordst(10, m.RegionId, 1) = m.Cohort10 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 11. Cohort11 = 0.9 gives about 0.0009.
                            Case 11
                                If m.Cohort11 IsNot Nothing Then
                                    BasMordst(11, m.RegionId, 1) = m.Cohort11 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 12. A RegionId outside the second bound
                            ' throws here and stops the forecast load.
                            Case 12
                                If m.Cohort12 IsNot Nothing Then
                                    BasMordst(12, m.RegionId, 1) = m.Cohort12 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 13. Cohort13 = 1.4 for RegionId 1 gives
                            ' about 0.0014 at BasMordst(13, 1, 1).
                            Case 13
                                If m.Cohort13 IsNot Nothing Then
                                    BasMordst(13, m.RegionId, 1) = m.Cohort13 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 14. A null is reported as ",Cohort14" and
                            ' the slot is left as it was.
                            Case 14
                                If m.Cohort14 IsNot Nothing Then
                                    BasMordst(14, m.RegionId, 1) = m.Cohort14 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 15. Cohort15 = 1.8 gives about 0.0018.
                            Case 15
                                If m.Cohort15 IsNot Nothing Then
                                    BasMordst(15, m.RegionId, 1) = m.Cohort15 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 16. The first bound must reach 16 for
                            ' this write to succeed.
                            Case 16
                                If m.Cohort16 IsNot Nothing Then
                                    BasMordst(16, m.RegionId, 1) = m.Cohort16 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 17. Cohort17 = 2.2 for RegionId 3 gives
                            ' about 0.0022 at BasMordst(17, 3, 1).
                            Case 17
                                If m.Cohort17 IsNot Nothing Then
                                    BasMordst(17, m.RegionId, 1) = m.Cohort17 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 18. A stored 0 here is stored as 0, not
                            ' treated as missing.
                            Case 18
                                If m.Cohort18 IsNot Nothing Then
                                    BasMordst(18, m.RegionId, 1) = m.Cohort18 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 19. Cohort19 = 2.7 gives about 0.0027.
                            Case 19
                                If m.Cohort19 IsNot Nothing Then
                                    BasMordst(19, m.RegionId, 1) = m.Cohort19 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 20. This is the last male cohort filled
                            ' in forecast mode when NCohorts = 20.
                            Case 20
                                If m.Cohort20 IsNot Nothing Then
                                    BasMordst(20, m.RegionId, 1) = m.Cohort20 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached only when NCohorts is 21 or more. Cohort21 = 3.3 gives about
                            ' 0.0033.
                            Case 21
                                If m.Cohort21 IsNot Nothing Then
                                    BasMordst(21, m.RegionId, 1) = m.Cohort21 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 22. Cohort22 = 4.0 for RegionId 8 gives
                            ' 0.004 at BasMordst(22, 8, 1).
                            Case 22
                                If m.Cohort22 IsNot Nothing Then
                                    BasMordst(22, m.RegionId, 1) = m.Cohort22 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 23. A null keeps the earlier value, which
                            ' may come from a historical call.
                            Case 23
                                If m.Cohort23 IsNot Nothing Then
                                    BasMordst(23, m.RegionId, 1) = m.Cohort23 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 24. Cohort24 = 5.8 gives about 0.0058.
                            Case 24
                                If m.Cohort24 IsNot Nothing Then
                                    BasMordst(24, m.RegionId, 1) = m.Cohort24 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 25. Cohort25 = 7.0 for RegionId 5 gives
                            ' 0.007 at BasMordst(25, 5, 1).
                            Case 25
                                If m.Cohort25 IsNot Nothing Then
                                    BasMordst(25, m.RegionId, 1) = m.Cohort25 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 26. A negative RegionId throws
                            ' IndexOutOfRangeException here.
                            Case 26
                                If m.Cohort26 IsNot Nothing Then
                                    BasMordst(26, m.RegionId, 1) = m.Cohort26 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 27. Cohort27 = 10.5 gives 0.0105.
                            Case 27
                                If m.Cohort27 IsNot Nothing Then
                                    BasMordst(27, m.RegionId, 1) = m.Cohort27 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 28. Cohort28 = 13.0 for RegionId 2 gives
                            ' 0.013 at BasMordst(28, 2, 1).
                            Case 28
                                If m.Cohort28 IsNot Nothing Then
                                    BasMordst(28, m.RegionId, 1) = m.Cohort28 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 29. A null adds one ",Cohort29" line in
                            ' DEBUG output.
                            Case 29
                                If m.Cohort29 IsNot Nothing Then
                                    BasMordst(29, m.RegionId, 1) = m.Cohort29 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 30. Cohort30 = 21.0 gives 0.021.
                            Case 30
                                If m.Cohort30 IsNot Nothing Then
                                    BasMordst(30, m.RegionId, 1) = m.Cohort30 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 31. Cohort31 = 26.0 for RegionId 7 gives
                            ' 0.026 at BasMordst(31, 7, 1).
                            Case 31
                                If m.Cohort31 IsNot Nothing Then
                                    BasMordst(31, m.RegionId, 1) = m.Cohort31 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 32. The first bound must reach 32.
                            Case 32
                                If m.Cohort32 IsNot Nothing Then
                                    BasMordst(32, m.RegionId, 1) = m.Cohort32 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 33. Cohort33 = 42.0 gives 0.042.
                            Case 33
                                If m.Cohort33 IsNot Nothing Then
                                    BasMordst(33, m.RegionId, 1) = m.Cohort33 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 34. Cohort34 = 52.0 for RegionId 4 gives
                            ' 0.052 at BasMordst(34, 4, 1).
                            Case 34
                                If m.Cohort34 IsNot Nothing Then
                                    BasMordst(34, m.RegionId, 1) = m.Cohort34 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 35. A stored 0 overwrites the earlier
                            ' value with 0.
                            Case 35
                                If m.Cohort35 IsNot Nothing Then
                                    BasMordst(35, m.RegionId, 1) = m.Cohort35 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 36. Cohort36 = 85.0 gives 0.085.
                            Case 36
                                If m.Cohort36 IsNot Nothing Then
                                    BasMordst(36, m.RegionId, 1) = m.Cohort36 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 37. Cohort37 = 110.0 for RegionId 6 gives
                            ' 0.11 at BasMordst(37, 6, 1).
                            Case 37
                                If m.Cohort37 IsNot Nothing Then
                                    BasMordst(37, m.RegionId, 1) = m.Cohort37 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 38. Cohort38 = 145.0 gives 0.145.
                            Case 38
                                If m.Cohort38 IsNot Nothing Then
                                    BasMordst(38, m.RegionId, 1) = m.Cohort38 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 39. Cohort39 = 190.0 for RegionId 9 gives
                            ' 0.19 at BasMordst(39, 9, 1).
                            Case 39
                                If m.Cohort39 IsNot Nothing Then
                                    BasMordst(39, m.RegionId, 1) = m.Cohort39 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached when NCohorts is 40 or more. With NCohorts = 40, Case 41 is
                            ' never reached and cohort 41 keeps its old value.
                            Case 40
                                If m.Cohort40 IsNot Nothing Then
                                    BasMordst(40, m.RegionId, 1) = m.Cohort40 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' The highest cohort the forecast male read can fill.
                            Case 41
                                ' Checked only when NCohorts is 41 or more.
                                If m.Cohort41 IsNot Nothing Then
                                    ' Cohort41 = 280.0 for RegionId 3 gives 0.28 at BasMordst(41,
                                    ' 3, 1), replacing any historical value in that slot.
                                    BasMordst(41, m.RegionId, 1) = m.Cohort41 / 1000.0
                                Else
                                    ' The message is identical to the historical male one for the
                                    ' same region and cohort.
                                    errmsg = "Fatal Error: BasMorDst, male, is null for " & m.RegionName & ",Cohort" & k.ToString
                                    ' Last male message this branch can write; higher k values
                                    ' print nothing.
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Indexes above 41 are passed over without a write or a message.
                            Case Else

                        End Select

                    Next
                Next

                'Female Data
                Dim query = DataExtensions.DistinctBy(cxR.PopMortalityCohortRegionFemale.AsEnumerable(), Function(p) p.RegionName)
                ' Female forecast rows, loaded whole and made distinct in memory by
                ' RegionName, like the male forecast read.
                Dim fms As IEnumerable(Of PopMortalityCohortRegionFemale) = query
                ' Always writes to sex slot 2. Running after the male pass has no effect on
                ' the male slots.
                For Each f As PopMortalityCohortRegionFemale In fms
                    ' This dictionary is made again for each female forecast row, like the three
                    ' others.
                    Dim colFemale As Dictionary(Of String, Single?) = New Dictionary(Of String, Single?)
                    ' Same NCohorts + 1 passes; columns beyond Cohort41 do not exist here
                    ' either.
                    For k = 0 To cntx.NCohorts

                        ' The case number, column suffix and first index must match; the third
                        ' index stays 2 for women.
                        Select Case k

                            ' Reached on each female forecast row if the loop runs at all; a
                            ' negative NCohorts skips every female write.
                            Case 0
                                ' A null leaves the previous slot value in place, so an
                                ' earlier load can show through for that cohort.
                                If f.Cohort0 IsNot Nothing Then
                                    ' Per thousand to a fraction, e.g. 0.5 becomes 0.0005,
                                    ' stored as Single. A RegionId outside the array bounds
                                    ' throws and stops the rest of the load.
                                    BasMordst(0, f.RegionId, 2) = f.Cohort0 / 1000.0
                                Else
                                    ' Only reports the gap; it does not stop the loop or mark
                                    ' the slot.
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    ' This is compiled only into DEBUG builds.
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 1
                                ' Needs NCohorts of at least 1. A non-null value replaces whatever
                                ' an earlier call left at BasMordst(1, RegionId, 2).
                                If f.Cohort1 IsNot Nothing Then
                                    BasMordst(1, f.RegionId, 2) = f.Cohort1 / 1000.0
                                Else
                                    ' For a null at k = 1 the text ends ",Cohort1"; a RegionName
                                    ' of Nothing leaves the name part empty.
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 2
                                ' Needs NCohorts of at least 2. Cohort2 = 0.6 gives about 0.0006.
                                If f.Cohort2 IsNot Nothing Then
                                    BasMordst(2, f.RegionId, 2) = f.Cohort2 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 3
                                ' Needs NCohorts of at least 3. A stored 0 writes 0 and is not
                                ' treated as missing.
                                If f.Cohort3 IsNot Nothing Then
                                    BasMordst(3, f.RegionId, 2) = f.Cohort3 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Cohort4 = 0.4 for RegionId 2 gives about 0.0004 at BasMordst(4, 2,
                            ' 2). This needs NCohorts of 4 or more.
                            Case 4
                                If f.Cohort4 IsNot Nothing Then
                                    BasMordst(4, f.RegionId, 2) = f.Cohort4 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 5
                                ' Needs NCohorts of at least 5. A negative stored value passes
                                ' through the division with its sign kept.
                                If f.Cohort5 IsNot Nothing Then
                                    BasMordst(5, f.RegionId, 2) = f.Cohort5 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 6
                                If f.Cohort6 IsNot Nothing Then
                                    BasMordst(6, f.RegionId, 2) = f.Cohort6 / 1000.0
                                Else
                                    ' The text matches the historical female message, so the two
                                    ' modes cannot be told apart in the output.
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 7
                                ' Needs NCohorts of at least 7. Cohort7 = 0.35 gives about
                                ' 0.00035.
                                If f.Cohort7 IsNot Nothing Then
                                    BasMordst(7, f.RegionId, 2) = f.Cohort7 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached when NCohorts is 8 or more. Female rows with different names
                            ' but one RegionId both write here, and the later non-null value
                            ' stays.
                            Case 8
                                If f.Cohort8 IsNot Nothing Then
                                    BasMordst(8, f.RegionId, 2) = f.Cohort8 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 9
                                ' Needs NCohorts of at least 9. Cohort9 = 0.4 for RegionId 5 gives
                                ' about 0.0004 at BasMordst(9, 5, 2).
                                If f.Cohort9 IsNot Nothing Then
                                    BasMordst(9, f.RegionId, 2) = f.Cohort9 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 10. Values above 1000 become fractions
                            ' above 1.
                            Case 10
                                If f.Cohort10 IsNot Nothing Then
                                    BasMordst(10, f.RegionId, 2) = f.Cohort10 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 11
                                ' Needs NCohorts of at least 11. Cohort11 = 0.6 gives about
                                ' 0.0006.
                                If f.Cohort11 IsNot Nothing Then
                                    BasMordst(11, f.RegionId, 2) = f.Cohort11 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 12
                                If f.Cohort12 IsNot Nothing Then
                                    BasMordst(12, f.RegionId, 2) = f.Cohort12 / 1000.0
                                Else
                                    ' A null at k = 12 writes a message ending ",Cohort12" and
                                    ' leaves the slot unchanged.
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 13
                                ' Needs NCohorts of at least 13. Cohort13 = 0.9 for RegionId 1
                                ' gives about 0.0009 at BasMordst(13, 1, 2).
                                If f.Cohort13 IsNot Nothing Then
                                    BasMordst(13, f.RegionId, 2) = f.Cohort13 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 14. A RegionId outside the second bound
                            ' throws here and stops the rest of the load.
                            Case 14
                                If f.Cohort14 IsNot Nothing Then
                                    BasMordst(14, f.RegionId, 2) = f.Cohort14 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 15
                                ' Needs NCohorts of at least 15. Cohort15 = 1.1 gives about
                                ' 0.0011.
                                If f.Cohort15 IsNot Nothing Then
                                    BasMordst(15, f.RegionId, 2) = f.Cohort15 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached when NCohorts is 16 or more. The first bound must reach 16.
                            Case 16
                                If f.Cohort16 IsNot Nothing Then
                                    BasMordst(16, f.RegionId, 2) = f.Cohort16 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 17
                                ' Needs NCohorts of at least 17. Cohort17 = 1.5 for RegionId 3
                                ' gives 0.0015 at BasMordst(17, 3, 2).
                                If f.Cohort17 IsNot Nothing Then
                                    BasMordst(17, f.RegionId, 2) = f.Cohort17 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 18
                                If f.Cohort18 IsNot Nothing Then
                                    ' Needs NCohorts of at least 18. A stored 0 cannot be told
                                    ' apart from a never-filled slot in a new array.
                                    BasMordst(18, f.RegionId, 2) = f.Cohort18 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 19
                                ' Needs NCohorts of at least 19. Cohort19 = 2.1 gives about
                                ' 0.0021.
                                If f.Cohort19 IsNot Nothing Then
                                    BasMordst(19, f.RegionId, 2) = f.Cohort19 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached when NCohorts is 20 or more. This is the last female
                            ' forecast cohort filled when NCohorts = 20.
                            Case 20
                                If f.Cohort20 IsNot Nothing Then
                                    BasMordst(20, f.RegionId, 2) = f.Cohort20 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 21
                                ' Needs NCohorts of 21 or more. Cohort21 = 2.9 for RegionId 8
                                ' gives about 0.0029 at BasMordst(21, 8, 2).
                                If f.Cohort21 IsNot Nothing Then
                                    BasMordst(21, f.RegionId, 2) = f.Cohort21 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 22
                                If f.Cohort22 IsNot Nothing Then
                                    BasMordst(22, f.RegionId, 2) = f.Cohort22 / 1000.0
                                Else
                                    ' A null at k = 22 is reported as ",Cohort22", and the earlier
                                    ' value, possibly historical, stays.
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 23
                                ' Needs NCohorts of at least 23. Cohort23 = 3.6 gives about
                                ' 0.0036.
                                If f.Cohort23 IsNot Nothing Then
                                    BasMordst(23, f.RegionId, 2) = f.Cohort23 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached when NCohorts is 24 or more. A negative RegionId throws
                            ' here.
                            Case 24
                                If f.Cohort24 IsNot Nothing Then
                                    BasMordst(24, f.RegionId, 2) = f.Cohort24 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 25
                                ' Needs NCohorts of at least 25. Cohort25 = 4.8 for RegionId 6
                                ' gives about 0.0048 at BasMordst(25, 6, 2).
                                If f.Cohort25 IsNot Nothing Then
                                    BasMordst(25, f.RegionId, 2) = f.Cohort25 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Needs NCohorts of at least 26. The sex index 2 keeps this write
                            ' clear of the male slots.
                            Case 26
                                If f.Cohort26 IsNot Nothing Then
                                    BasMordst(26, f.RegionId, 2) = f.Cohort26 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 27
                                ' Needs NCohorts of at least 27. Cohort27 = 7.5 gives 0.0075.
                                If f.Cohort27 IsNot Nothing Then
                                    BasMordst(27, f.RegionId, 2) = f.Cohort27 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 28
                                If f.Cohort28 IsNot Nothing Then
                                    BasMordst(28, f.RegionId, 2) = f.Cohort28 / 1000.0
                                Else
                                    ' A null at k = 28 prints ",Cohort28" after the region name,
                                    ' only in DEBUG builds.
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 29
                                ' Needs NCohorts of at least 29. Cohort29 = 10.0 for RegionId 4
                                ' gives 0.01 at BasMordst(29, 4, 2).
                                If f.Cohort29 IsNot Nothing Then
                                    BasMordst(29, f.RegionId, 2) = f.Cohort29 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached when NCohorts is 30 or more. A stored 0 replaces the earlier
                            ' value with 0.
                            Case 30
                                If f.Cohort30 IsNot Nothing Then
                                    BasMordst(30, f.RegionId, 2) = f.Cohort30 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 31
                                ' Needs NCohorts of at least 31. Cohort31 = 16.0 gives 0.016.
                                If f.Cohort31 IsNot Nothing Then
                                    BasMordst(31, f.RegionId, 2) = f.Cohort31 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached when NCohorts is 32 or more. The first bound must reach 32.
                            Case 32
                                If f.Cohort32 IsNot Nothing Then
                                    BasMordst(32, f.RegionId, 2) = f.Cohort32 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 33
                                ' Needs NCohorts of at least 33. Cohort33 = 27.0 for RegionId 2
                                ' gives 0.027 at BasMordst(33, 2, 2).
                                If f.Cohort33 IsNot Nothing Then
                                    BasMordst(33, f.RegionId, 2) = f.Cohort33 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 34
                                If f.Cohort34 IsNot Nothing Then
                                    BasMordst(34, f.RegionId, 2) = f.Cohort34 / 1000.0
                                Else
                                    ' A null at k = 34 writes a message ending ",Cohort34", and
                                    ' the slot keeps its previous content.
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 35
                                ' Needs NCohorts of at least 35. Cohort35 = 48.0 gives 0.048.
                                If f.Cohort35 IsNot Nothing Then
                                    BasMordst(35, f.RegionId, 2) = f.Cohort35 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached when NCohorts is 36 or more. Values above 1000 would give
                            ' fractions above 1.
                            Case 36
                                If f.Cohort36 IsNot Nothing Then
                                    BasMordst(36, f.RegionId, 2) = f.Cohort36 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 37
                                ' Needs NCohorts of at least 37. Cohort37 = 90.0 for RegionId 7
                                ' gives 0.09 at BasMordst(37, 7, 2).
                                If f.Cohort37 IsNot Nothing Then
                                    BasMordst(37, f.RegionId, 2) = f.Cohort37 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached when NCohorts is 38 or more. A RegionId outside the array
                            ' bounds throws and ends the load.
                            Case 38
                                If f.Cohort38 IsNot Nothing Then
                                    BasMordst(38, f.RegionId, 2) = f.Cohort38 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            Case 39
                                ' Needs NCohorts of at least 39. Cohort39 = 160.0 gives 0.16.
                                If f.Cohort39 IsNot Nothing Then
                                    BasMordst(39, f.RegionId, 2) = f.Cohort39 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' Reached when NCohorts is 40 or more. With NCohorts = 40 the loop
                            ' ends here, and cohort 41 keeps its old value.
                            Case 40
                                If f.Cohort40 IsNot Nothing Then
                                    BasMordst(40, f.RegionId, 2) = f.Cohort40 / 1000.0
                                Else
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    Debug.WriteLine(errmsg)
                                End If
                            ' The last column read for women.
                            Case 41
                                ' Checked only when NCohorts is 41 or more; it is the final write
                                ' this method can make.
                                If f.Cohort41 IsNot Nothing Then
                                    ' Cohort41 = 320.0 for RegionId 9 gives 0.32 at BasMordst(41,
                                    ' 9, 2), replacing any value from a historical call.
                                    BasMordst(41, f.RegionId, 2) = f.Cohort41 / 1000.0
                                Else
                                    ' Same text as the historical female message; the method does
                                    ' not record which mode produced it.
                                    errmsg = "Fatal Error: BasMorDst, female, is null for " & f.RegionName & ",Cohort" & k.ToString
                                    ' After this last possible output, the loops end and End Using
                                    ' disposes the context.
                                    Debug.WriteLine(errmsg)
                                End If
                            ' For k above 41 there is no column, so the slot is left untouched
                            ' without a message.
                            Case Else

                        End Select
                    Next
                Next
            End If

        End Using

    End Sub

End Module
