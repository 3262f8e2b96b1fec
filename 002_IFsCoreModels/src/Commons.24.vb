' Reads a comma-separated scenario or supplemental data file line by line and writes the values it
' names into per-variable dataframes in IFsResults. For an entry that names a model variable, it
' makes sure a dataframe exists, seeded with first-year rows from IFsPreResults. It then resolves
' region and category names to bucket indexes and takes the start value and later-year values
' through ParseLine. Finally it writes one cell, fans a Total out, or scales or shifts every
' member of a country group. Entries naming a dyadic parameter with a default are written through
' IFsForDyadicContext instead. Any exception ends the read and appends its message to
' ErrorSce.txt.
Imports IFs.Data
Imports System.IO
Imports NLog
Imports Microsoft.EntityFrameworkCore

Partial Public Module Commons

    ''' <summary>
    ''' StartYear is a 1-based year index counted from FirstYear. Most year loops begin there,
    ''' shifted by the scenario base-year offset, and run to the last run year. IFsPreResults
    ''' supplies data loaded earlier and the weighting frames used for group aggregation. IFsResults
    ''' gets one frame per variable named in the input, created on its first mention and updated by
    ''' later entries for the same variable. Both dictionaries are changed in place.
    ''' </summary>
    Public Sub ProcessTimeSeriesNew(ByVal SensitivityNumber As Short, ByVal StartYear As Short, ByVal context As IFs.Data.IContext, ByRef IFsPreResults As Dictionary(Of String, IFs.Data.IDataframe), ByRef IFsResults As Dictionary(Of String, IFs.Data.Dataframe))

        ' Filled from the ParametersDefault table. It maps a dyadic parameter name to the
        ' dimension id of its third dimension, and only when Dim3 is positive. A parameter missing
        ' here is handled further down as a plain region-by-region array.
        Dim dParameterDims3 As Dictionary(Of String, Integer)

        ' Cache of base-run dataframes read from IFsBase.run.db, keyed by variable name. Each
        ' variable is loaded at most once per call, and only when a common-target group entry
        ' needs its values.
        Dim IFsHistoricResults As Dictionary(Of String, IFs.Data.IDataframe)

        Dim line As String, words() As String, nv As Integer
        Dim varname As String = "", tempstr As String = ""
        Dim x0 As Single, xTt As Single
        ' Filled by FindCommonTargetVars from the entry text. The code uses targetyear as the
        ' first year index of the move toward TargetValue. From CommonGoal onward it writes the
        ' entry's own value instead.
        Dim targetyear As Integer, CommonGoal As Integer, TargetValue As Single

        Dim gname As String, grpname As String
        Dim secname As String, thirddimname As String
        Dim flag As Boolean
        Dim agg As String, agg3 As String, agg4 As String
        ' prev_val is the current group aggregate for a 2-D entry, and e is the factor or offset
        ' that moves the group to the entry value. TgpYRSUMs/e3 and TgpYRSUM/e4 play the same
        ' roles for 3-D and 4-D entries and for dyadic defaults.
        Dim prev_val As Single, e As Single
        Dim TgpYRSUMs As Single, e3 As Single
        Dim TgpYRSUM As Single, e4 As Single
        ' One base-run value per group member for the current year. It is sized gGroupTot + 1 so
        ' that slots 1 to gGroupTot line up with gCountryGroupIdx; slot 0 is not written.
        Dim RatioAtYrT() As Single
        Dim CommonTarget As Boolean, curr_var As Single
        Dim templine As String
        Dim g1 As String
        ' start is the index in words of the next field not yet consumed. It is 2 on scenario
        ' lines, whose first two fields are a kind word and the name, and 1 on data-file lines.
        ' Every name found to span two fields moves it one further.
        Dim start As Integer, g As Integer
        Dim kxTot As Integer, mxTot As Integer, rxTot As Integer
        ' c1 runs over the remaining buckets when a Total entry is copied out. iIdxAggCtry holds
        ' the region index of the group member being updated.
        Dim c1 As Integer, iIdxAggCtry As Integer

        ' KX and MX hold the bucket counts of the variable's second and third dimensions, and PR
        ' the fourth's in the seeding step. Each count is passed beside its index to
        ' getDataFrameIdxFromDims, with index 0 and count 1 passed for a dimension the variable
        ' does not have.
        Dim KX As Short, MX As Short, PR As Short

        'To be used with VariableObj properties 
        Dim pc As IFs.Data.IVariable
        ' Weighting dataframe for group aggregation, picked per entry from the variable's
        ' aggregation rule. It is Nothing when no matching frame exists.
        Dim idf As IFs.Data.IDataframe = Nothing

        ' Everything, the reading loop included, sits in one Try. The first exception from a
        ' malformed line, a missing key or a failed conversion stops the whole input, and lines
        ' already applied stay applied.
        Try
            Dim idx As Integer
            Dim RX As Short
            Dim secdim As String, thirddim As String
            Dim sec As Integer, trd As Integer
            Dim dimTot As Integer
            Dim Xresult_Idx As Integer

            ' Number of years in the run. Year loops index them from 1, where 1 is FirstYear. For
            ' example, if LastYear is FirstYear + 80, numyears is 81 and loop index 81 maps to
            ' LastYear.
            Dim numyears As Short = context.LastYear - context.FirstYear + 1
            Dim outpath As String

            If Not Scenarioflag Then
                outpath = PutFdrvRun & context.ActiveBase
            Else
                outpath = PutFdrvRun & "working.run"
            End If

            'here we load the default values of the parameters and the parameters that have one more dimension
            'the second dictionary contains the name of the parameters and the dimension of the extra dimension

            Dim DefaultVals As New Dictionary(Of String, Single)
            dParameterDims3 = New Dictionary(Of String, Integer)
            ' Defaults are read only when the dyadic working database exists. Without it
            ' DefaultVals stays empty, and every entry that is not a model variable falls through
            ' the final branch and is ignored.
            If File.Exists(PutFdrvRun & "IFsForDyadicWork.db") Then
                Using ParameterDB As New IFsForDyadicContext()
                    Dim Connection As System.Data.Common.DbConnection = ParameterDB.Database.GetDbConnection
                    If Connection.State = System.Data.ConnectionState.Closed Then Connection.Open()
                    Using command = Connection.CreateCommand

                        command.CommandText = "PRAGMA foreign_keys = OFF;" & vbCrLf &
                            "                        PRAGMA ignore_check_constraints = ON;" & vbCrLf &
                            "                        PRAGMA journal_mode = MEMORY;" & vbCrLf &
                            "                        PRAGMA synchronous = OFF;"

                        command.ExecuteNonQuery()

                    End Using
                    ' The defaults are only read once, so automatic transactions, change detection
                    ' and lazy loading are switched off to keep the enumeration of
                    ' ParametersDefault light.
                    ParameterDB.Database.AutoTransactionsEnabled = False
                    ParameterDB.ChangeTracker.AutoDetectChangesEnabled = False
                    ParameterDB.ChangeTracker.LazyLoadingEnabled = False
                    For Each pd As IFs.Data.ParametersDefault In ParameterDB.ParametersDefault
                        ' Dictionary.Add throws on a repeated ParameterName. That exception
                        ' reaches the outer Catch, so no line of the input would be processed.
                        DefaultVals.Add(pd.ParameterName, pd.DefaultValue)
                        ' Dim3 is nullable. Nothing, and values of 0 or below, both mean the
                        ' parameter has only its two region dimensions.
                        If Not pd.Dim3 Is Nothing Then
                            If pd.Dim3 > 0 Then
                                dParameterDims3.Add(pd.ParameterName, CInt(pd.Dim3))
                            End If
                        End If
                    Next
                End Using
            End If

            IFsHistoricResults = New Dictionary(Of String, IFs.Data.IDataframe)
            ' The base-run store is opened once here and disposed by the Using around the read
            ' loop. It is only read, through LoadDataframe, for common-target group entries.
            Dim s As IFs.Data.IStorageService = New IFs.Data.StorageService(Nothing, "IFsBase.run.db")
            Dim storage As IFs.Data.IStorage = s.Open(False, Nothing)

            ' Picks the input: the working scenario file when Scenarioflag is set, otherwise the
            ' supplemental file for historic or normal mode. line holds the path only until the
            ' reader opens it; from then on it holds the current text line.
            If Scenarioflag Then
                line = ScenarioFileDir & "Working.sce"
            Else
                If context.HistoricMode Then
                    line = context.DataFileDir & SupplementalHistoricDataFile
                Else
                    line = context.DataFileDir & SupplementalDataFile
                End If
            End If

            Dim currentParameter = ""  'has the name of the current parameter (ie Potgfor, GDP) even if the entry has more than 2 dimensions
            ' A BASEYEAR row in a scenario file replaces historicBaseYear and sets
            ' groupingReference to the offset from BaseYear. For example, a file base year five
            ' before BaseYear gives -5. Start values are then read five fields later, and year
            ' loops start at StartYear + 5. Each loop index yr writes model year yr - 5, so file
            ' column yr lands five years earlier.
            Dim historicBaseYear As Integer = BaseYear
            Dim groupingReference As Short = 0

            ' The base run is released when the file is done, so its connection closes and
            ' leaves no write-ahead log beside IFsBase.run.db.
            Using storage
            ' The reader and the storage are both closed when the loop ends or when an exception
            ' leaves it.
            Using [with] = New StreamReader(line)

                line = [with].ReadLine

                ' In Visual Basic, = Nothing on a string is true both for Nothing and for an empty
                ' string. Reading therefore stops at end of file and also at the first blank line.
                Do Until line = Nothing

                    If Scenarioflag Then
                        'is a scenario file
                        words = line.Split(",")
                        ' Scenario lines carry a kind word in field 0 and the name in field 1.
                        ' Split does not honour quotes, so a quoted name containing a comma
                        ' arrives as two fields; the dimension parsing below rejoins them.
                        varname = words(1).Replace("""", "")
                        start = 2
                        ' A START name ends the scenario read. The BASEYEAR row carries the year
                        ' in field 1, which is why varname is converted to a number here.
                        If varname = "START" Then
                            Exit Do
                        ElseIf words(0).ToUpper = "BASEYEAR" Then
                            historicBaseYear = CInt(varname)
                            groupingReference = CShort(historicBaseYear - BaseYear)
                        End If
                    Else
                        'is a modified (baseyear) data file
                        words = line.Split(",")
                        ' Data-file lines put the name in field 0, and an empty first field is
                        ' taken as the end of the data.
                        varname = words(0).Replace("""", "")
                        start = 1

                        If varname = "" Then Exit Do
                        ' COMMENT lines are skipped here without going back to the outer loop, so
                        ' the next non-comment line is handled in this same pass.
                        Do While varname.ToUpper = "COMMENT"
                            line = [with].ReadLine
                            words = line.Split(",")
                            varname = words(0).Replace("""", "")
                        Loop
                    End If

                    ' The name is accepted as written, upper-cased or lower-cased. Anything else
                    ' goes to the dyadic branch at the bottom.
                    If context.VariableNames.Contains(varname) _
                        Or context.VariableNames.Contains(varname.ToUpper) _
                        Or context.VariableNames.Contains(varname.ToLower) Then
                        'the variable is in the list then will process the entry

                        Dim W1 = line.IndexOf(varname)
                        ' Cuts line so it starts at the name, then deletes the name and the
                        ' scenario kind tokens. What is left begins with the dimension fields and
                        ' the values. Replace removes every occurrence of each token in the line,
                        ' not only the first.
                        line = line.Substring(W1)
                        line = line.Replace(varname & ",", "")      'getting rid of the varname
                        line = line.Replace("CUSTOM,", "")
                        line = line.Replace("MEDIUM,", "")
                        line = line.Replace("HIGH0010,", "")
                        line = line.Replace("LOW0010,", "")
                        line = line.Replace("LOW0020,", "")

                        ' Brings varname to the casing stored in VariableNames, in the same order
                        ' as the test above: exact first, then upper, then lower. GetVariable and
                        ' the dictionary keys below use this form.
                        If Not context.VariableNames.Contains(varname) Then varname = varname.ToUpper
                        If Not context.VariableNames.Contains(varname) Then varname = varname.ToLower
                        pc = context.GetVariable(varname)

                        ' GDP and POP take the frame of that name directly, which throws if
                        ' IFsPreResults lacks it. Any other rule is looked up through IFsAggRules
                        ' and used only if the mapped variable is present.
                        If pc.Aggregation Is Nothing Then
                            idf = Nothing
                        Else
                            Select Case pc.Aggregation
                                Case "GDP"
                                    idf = IFsPreResults.Item("GDP")
                                Case "POP"
                                    idf = IFsPreResults.Item("POP")
                                Case Else
                                    If IFsAggRules.ContainsKey(pc.Aggregation) AndAlso IFsPreResults.ContainsKey(IFsAggRules(pc.Aggregation)) Then
                                        idf = IFsPreResults.Item(IFsAggRules(pc.Aggregation))
                                    Else
                                        idf = Nothing
                                    End If
                            End Select
                        End If

                        ' A frame is built only on the first entry for a variable in this call.
                        ' Later entries for the same variable update the frame already in
                        ' IFsResults.
                        If Not IFsResults.ContainsKey(varname) Then
                            If IFsPreResults.ContainsKey(varname) Then
                                'the variable is present in the data store. We will create a new dataframe and set the value for the first year

                                Dim max As Integer = 1      'This will calculate the maximum size. Allows to deal with an error.
                                ' max is the product of the bucket counts of the dimensions after
                                ' the first; for example, 186 buckets by 2 gives 372. A pre-result
                                ' frame with more rows than that is put into IFsResults unchanged
                                ' instead of being rebuilt.
                                Dim nd As Integer = pc.Dimensions.Count
                                If nd >= 2 Then
                                    KX = context.GetDimension(pc.Dimensions(1)).Buckets.Count
                                    max *= KX
                                End If
                                If nd >= 3 Then
                                    MX = context.GetDimension(pc.Dimensions(2)).Buckets.Count
                                    max *= MX
                                End If
                                If nd >= 4 Then
                                    PR = context.GetDimension(pc.Dimensions(3)).Buckets.Count
                                    max *= PR
                                End If

                                If IFsPreResults(varname).RowCount > max Then
                                    'this is for the cases that came with duplicates, so that the actual size of the variable is larger than it should be. Just copy it
                                    IFsResults.Add(varname, DirectCast(IFsPreResults.Item(varname), IFs.Data.Dataframe))
                                Else        ' this is the normal case
                                    ' Normal case: a new frame spanning FirstYear to LastYear,
                                    ' filled with 0. Only the FirstYear rows of the pre-result are
                                    ' copied into it, so later years stay 0 until the entry fills
                                    ' them.
                                    IFsResults.Add(varname, IFs.Data.Dataframe.Create(varname, context, context.FirstYear, context.LastYear, 0))
                                    Dim rowIdx As Integer
                                    ' An empty pre-result leaves the new frame all zero.
                                    If IFsPreResults(varname).RowCount > 0 Then

                                        Select Case nd
                                            Case 1
                                                ' The same row index is used to read the pre-result
                                                ' and to write the new frame, so both are indexed
                                                ' with one layout. Index 0 with count 1 marks a
                                                ' dimension the variable does not have.
                                                rowIdx = getDataFrameIdxFromDims(FirstYear, FirstYear, 0, 1, 0, 1, 0, 1)
                                                IFsResults(varname)(rowIdx) = IFsPreResults(varname)(rowIdx)
                                            Case 2
                                                ' Copies the FirstYear row of every bucket of the
                                                ' first dimension. The 3-D and 4-D cases nest the
                                                ' same loop over MX and PR.
                                                For k As Short = 1 To KX
                                                    rowIdx = getDataFrameIdxFromDims(FirstYear, FirstYear, k, KX, 0, 1, 0, 1)
                                                    IFsResults(varname)(rowIdx) = IFsPreResults(varname)(rowIdx)
                                                Next
                                            Case 3
                                                For k As Short = 1 To KX
                                                    For m As Short = 1 To MX
                                                        rowIdx = getDataFrameIdxFromDims(FirstYear, FirstYear, k, KX, m, MX, 0, 1)
                                                        IFsResults(varname)(rowIdx) = IFsPreResults(varname)(rowIdx)
                                                    Next
                                                Next
                                            Case 4
                                                For k As Short = 1 To KX
                                                    For m As Short = 1 To MX
                                                        For p As Short = 1 To PR
                                                            rowIdx = getDataFrameIdxFromDims(FirstYear, FirstYear, k, KX, m, MX, p, PR)
                                                            IFsResults(varname)(rowIdx) = IFsPreResults(varname)(rowIdx)
                                                        Next
                                                    Next
                                                Next
                                        End Select
                                    End If

                                End If
                            Else
                                ' A variable with no pre-results starts as an all-zero frame.
                                IFsResults.Add(varname, IFs.Data.Dataframe.Create(varname, context, context.FirstYear, context.LastYear, 0))
                            End If
                        End If

                        'start processing the entry
                        If pc.Dimensions.Count = 1 Then
                            'getting the starting point for the variable. It follows the format  value: var1, 1.2, var2:1.5
                            If words(start).Replace("""", "").Contains(":") Then
                                ' Start value. The field may read value:extra, and then only the
                                ' text before the colon is converted, so 2.5:x gives 2.5. CSng
                                ' uses the current culture and throws on text it cannot read,
                                ' which ends the whole input through the Catch.
                                x0 = CSng(words(start).Replace("""", "").Substring(0, words(start).Replace("""", "").IndexOf(":")))
                            Else
                                If groupingReference < 0 Then
                                    ' A negative offset skips the fields for years before the
                                    ' model base year; for example, -3 reads words(start + 3).
                                    x0 = CSng(words(start - groupingReference).Replace("""", ""))
                                Else
                                    x0 = CSng(words(start).Replace("""", ""))
                                End If
                            End If

                            'set the initial value
                            IFsResults(varname)(getDataFrameIdxFromDims(FirstYear, FirstYear, 0, 1, 0, 1, 0, 1)) = x0
                            ' Only Type 3 variables get per-year values; others keep x0 in
                            ' FirstYear alone. This loop starts one index after StartYear and
                            ' skips index 1, which already holds x0. It writes to year index yr
                            ' itself, without the groupingReference shift used by the other
                            ' shapes.
                            If pc.Type = 3 Then
                                'setting time dependant variables
                                For yr As Integer = StartYear + 1 - groupingReference To numyears  'when processing the .sce file this variable can start before the baseyear
                                    If yr > 1 Then
                                        ' ParseLine puts the value for year index yr into x0,
                                        ' which is then stored in that year's row.
                                        ParseLine(line, yr, numyears, x0)
                                        IFsResults(varname)(getDataFrameIdxFromDims(yr + FirstYear - 1, FirstYear, 0, 1, 0, 1, 0, 1)) = x0
                                    End If
                                Next
                            End If
                        ElseIf pc.Dimensions.Count = 2 Then
                            ' 2-D entry. The first field after the name is a bucket of the first
                            ' dimension, given either by name or by number.
                            KX = context.GetDimension(pc.Dimensions.Item(1)).Buckets.Count

                            g1 = words(start).Replace("""", "").Trim
                            start += 1

                            ' flag stays True unless the name resolves neither to a bucket nor to
                            ' a country group. A False flag skips every write for this entry.
                            flag = True
                            If Not Integer.TryParse(g1, g) Then
                                ' A line that starts with a quote holds a quoted name, and qlen is
                                ' its length up to the closing quote. "Korea, Dem. People's
                                ' Rep.",1.5 is therefore taken whole, and because the name
                                ' contains a comma, start moves past the second half that Split
                                ' produced.
                                If line.Substring(0, 1) = """" Then
                                    'this will handle the case when the region is written as "Korea, Dem. People's Rep." or "Congo, Dem. Republic of the". In these cases the comma is in the region's name, not a separator
                                    Dim qlen As Integer = line.IndexOf("""", 1) - 1
                                    g1 = line.Substring(1, qlen)
                                    If g1.IndexOf(",") >= 0 Then
                                        start += 1
                                    End If
                                ElseIf line.IndexOf("Congo, Dem. Republic of the") = 0 Then
                                    g1 = "Congo, Dem. Republic of the"
                                    start += 1
                                End If

                                ' Removes the name, whether quoted, bare or followed by a space,
                                ' so that line starts at the values ParseLine will read.
                                line = line.Replace("""" & g1 & """,", "")
                                line = line.Replace(g1 & ",", "")
                                line = line.Replace(g1 & " ,", "")

                                ' nv is the dimension id of the variable's first non-year
                                ' dimension. GRPS(nv, i) is compared with the name for each bucket
                                ' i.
                                nv = pc.Dimensions(1)
                                kxTot = context.GetDimension(nv).Buckets.Count

                                gname = g1

                                ' Search order for each bucket: first, a Total request maps to
                                ' bucket 1 when the last bucket is not named Total. Then comes a
                                ' case-insensitive exact match. Last, for bucket names that
                                ' contain a comma, the part before the comma is compared; a match
                                ' pulls in the next field and retries with the joined name.
                                For gi As Integer = 1 To kxTot
                                    If gname = "Total" And GRPS(nv, kxTot) <> "Total" Then
                                        'if the region is called Total but the last region's name is not Total then
                                        'use the first group and quit. 
                                        g = 1
                                        Exit For

                                    ElseIf gname.ToUpper = GRPS(nv, gi).ToUpper Then
                                        g = gi
                                        Exit For

                                    ElseIf GRPS(nv, gi).Contains(",") Then
                                        ' Only the text before the bucket's comma matched, so the
                                        ' next field is tried as the rest of the name. On a full
                                        ' match that field is also deleted from line. Otherwise
                                        ' the join and the start step are undone before the next
                                        ' bucket is tested.
                                        If gname.ToUpper = GRPS(nv, gi).Substring(0, GRPS(nv, gi).IndexOf(",")).ToUpper Then

                                            g1 = words(start).Replace("""", "").Trim   'Country is in countryname format with comma embedded, so parse the second part of the name
                                            start += 1
                                            gname = gname & ", " & g1
                                            If gname.ToUpper = GRPS(nv, gi).ToUpper Then
                                                'if the complete name is found among the groups' lists then set the index of the group and remove it from the line
                                                line = line.Replace("""" & gname & """,", "")
                                                line = line.Replace(""" " & g1 & """,", "")
                                                line = line.Replace(g1 & ",", "")
                                                g = gi
                                                Exit For
                                            End If

                                            gname = gname.Replace(", " & g1, "")
                                            start -= 1
                                        End If

                                    End If

                                    ' Reached on the last bucket without a match, so the name is
                                    ' tried as a country group. When gLoadCountries leaves
                                    ' gGroupTot positive, g becomes the first member's index, and
                                    ' the group path below spreads the value over all members.
                                    If gi >= kxTot Then
                                        gLoadCountries(gname)
                                        If gGroupTot > 0 Then
                                            'this is the case of a custom group or anyway a group of countries
                                            g = gCountryGroupIdx(1)
                                            g1 = g.ToString
                                        End If
                                        ' g1 is still the unresolved name only when no bucket or
                                        ' group matched. The entry is then skipped, with a message
                                        ' only when bShowMsg is set.
                                        If Not Integer.TryParse(g1, g) Then
                                            tempstr = gname & " not found among valid dimensions."

                                            tempstr &= "  Will skip .dat entry but continue processing file."
                                            flag = False
                                            If bShowMsg Then Debug.Print(tempstr)
                                        End If
                                    End If
                                Next
                            Else
                                ' Numeric bucket: leading spaces are dropped, then the number and
                                ' its comma, leaving line at the values. For example, " 12,3.5"
                                ' becomes "3.5".
                                Do While line.Substring(0, 1) = " "
                                    line = line.Substring(1)
                                Loop
                                line = line.Substring(g1.Length + 1)
                            End If

                            If flag Then
                                'getting the starting point for the variable. It follows the format  value: var1, 1.2, var2:1.5
                                If words(start).Replace("""", "").Contains(":") Then
                                    x0 = CSng(words(start).Replace("""", "").Substring(0, words(start).Replace("""", "").IndexOf(":")))
                                Else
                                    If groupingReference < 0 Then
                                        x0 = CSng(words(start - groupingReference).Replace("""", ""))
                                    Else
                                        x0 = CSng(words(start).Replace("""", ""))
                                    End If
                                End If

                                ' Group path; gGroupTot was set by gLoadCountries above. A
                                ' common-target variable moves each member from its base-run value
                                ' toward one shared target. Any other variable has the whole group
                                ' shifted or scaled so that its aggregate equals the entry value.
                                If gGroupTot > 0 Then
                                    CommonTarget = pc.CommonTarget.GetValueOrDefault

                                    If CommonTarget Then
                                        curr_var = 1

                                        If pc.Currency <> Nothing Then
                                            If pc.Currency.ToUpper = "TRUE" Then curr_var = CurrencyVal
                                        End If

                                        ' The target year, goal year and target value come from
                                        ' the remaining value text. The base-run frame is loaded
                                        ' once and kept in IFsHistoricResults for the
                                        ' interpolation.
                                        FindCommonTargetVars(CommonGoal, TargetValue, targetyear, line)

                                        If Not IFsHistoricResults.ContainsKey(varname) Then
                                            IFsHistoricResults.Add(varname, storage.LoadDataframe(varname))
                                        End If

                                    End If

                                    ' yr runs over file year indexes. The row written is
                                    ' Math.Max(yr + groupingReference, 1), so it never falls below
                                    ' the first year.
                                    For yr = CInt(StartYear - groupingReference) To numyears

                                        If CommonTarget Then
                                            ' From the target year until just before the goal
                                            ' year, each member's base-run value for this same
                                            ' year is captured as the starting point of its linear
                                            ' move.
                                            If yr >= targetyear And yr < CommonGoal Then
                                                'set data up to current year

                                                ReDim RatioAtYrT(gGroupTot)
                                                For gr = 1 To gGroupTot
                                                    RatioAtYrT(gr) = getSingleValue(pc, IFsHistoricResults(varname), yr + FirstYear - 1, context,
                                                        gCountryGroupIdx(gr), 0, 0)
                                                Next
                                            End If
                                        End If

                                        ' x0 becomes the entry value for year yr; year 1 keeps the
                                        ' start value.
                                        If yr > 1 Then
                                            ParseLine(line, yr, numyears, x0)
                                        End If

                                        If Not CommonTarget Then
                                            ' prev_val is the group's current aggregate in
                                            ' IFsResults for the year being written, weighted by
                                            ' idf. A variable with no pre-results counts as 0.
                                            If IFsPreResults.ContainsKey(varname) Then
                                                ' Warns once per entry, on the first loop year, when
                                                ' the variable's aggregation rule is NONE or empty.
                                                If (pc.Aggregation.ToUpper = "NONE" Or pc.Aggregation = "") And yr = StartYear Then
                                                    Debug.Print("The aggregation rule for " & pc.Name & " is """ & pc.Aggregation & """. There could be problems setting parameters for groups.")
                                                End If

                                                prev_val = getGroupValue(pc, IFsResults(varname), Math.Max(yr + groupingReference, 1) + FirstYear - 1, context, idf, 0, 0)
                                            Else
                                                prev_val = 0
                                            End If

                                            agg = pc.Aggregation
                                            ' SUM variables move by a factor, others by an offset.
                                            ' Members summing to 40 with an entry of 50 give e =
                                            ' 1.25, and each member is multiplied by it. A mean of
                                            ' 10 with an entry of 12 gives e = 2, which is added
                                            ' to each member. A SUM group totalling 0 instead gets
                                            ' x0 / gGroupTot added, so an entry of 30 over three
                                            ' members adds 10 to each.
                                            If agg = "SUM" Then
                                                If prev_val = 0 Then
                                                    e = x0 / gGroupTot
                                                Else
                                                    e = x0 / prev_val
                                                End If
                                            Else
                                                e = x0 - prev_val
                                            End If

                                        End If

                                        ' Every member of the group is updated for the same year.
                                        ' iIdxAggCtry is the member's first-dimension index.
                                        For gg = 1 To gGroupTot
                                            iIdxAggCtry = gCountryGroupIdx(gg)
                                            idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, iIdxAggCtry, KX, 0, 1, 0, 1)

                                            If CommonTarget Then
                                                'between target year and goal year move toward the common value, after the goal year keep the entry value
                                                If yr < CommonGoal Then
                                                    If yr >= targetyear Then
                                                        ' Linear move from the member's base-run value R
                                                        ' toward TargetValue: R + (TargetValue - R) /
                                                        ' (CommonGoal - targetyear + 1) * (yr - targetyear +
                                                        ' 1). With targetyear 5, CommonGoal 9, R staying 2
                                                        ' and TargetValue 7, year 5 gets 3 and year 8 gets
                                                        ' 6. From year 9 on, x0 is written, and years before
                                                        ' 5 are left as they are.
                                                        IFsResults(varname)(idx) = RatioAtYrT(gg) + (TargetValue - RatioAtYrT(gg)) / (CommonGoal - targetyear + 1) * (yr - targetyear + 1)
                                                    End If
                                                Else
                                                    IFsResults(varname)(idx) = x0
                                                End If

                                            Else
                                                ' An entry of -100 for gdprext is written as -100 to
                                                ' every member, bypassing both the scaling and the
                                                ' Min/Max clamp.
                                                If varname = "gdprext" And x0 = -100 Then
                                                    'if the export dependency country is set -100 that means that the two regions need their own trade partners. 
                                                    IFsResults(varname)(idx) = -100
                                                ElseIf agg = "SUM" And prev_val <> 0 Then
                                                    IFsResults(varname)(idx) = IFsResults(varname)(idx) * e
                                                Else
                                                    IFsResults(varname)(idx) = IFsResults(varname)(idx) + e
                                                End If

                                                ' Each shifted or scaled value is clamped into the
                                                ' variable's Min..Max range. The common-target
                                                ' values above are not clamped.
                                                If IFsResults(varname)(idx) > pc.Max Then
                                                    IFsResults(varname)(idx) = CSng(pc.Max)
                                                ElseIf IFsResults(varname)(idx) < pc.Min Then
                                                    IFsResults(varname)(idx) = CSng(pc.Min)
                                                End If

                                            End If

                                        Next
                                    Next

                                End If


                                ' Second pass, for entries that are not groups or that name the
                                ' Total bucket. For a group entry gGroupTot is still positive
                                ' here, so only the g = Total branch can write.
                                For yr = CInt(StartYear - groupingReference) To numyears
                                    If pc.Type = 3 And yr > 1 Then
                                        ' The group pass already advanced x0 for every year, so x0
                                        ' is only advanced here, for Type 3 variables, when there
                                        ' is no group.
                                        If gGroupTot = 0 Then
                                            'ParseLine returns the value of the variable for a given year when the variable is time dependant
                                            ParseLine(line, yr, numyears, x0)
                                        End If
                                    End If

                                    ' KX + 1 is the index meaning Total for this dimension. With
                                    ' 186 buckets, an entry resolved to 187 writes x0 to buckets 1
                                    ' to 186.
                                    kxTot = KX + 1
                                    If g = kxTot Then
                                        'the entry is for the total, so the value goes to every region
                                        For gi As Integer = 1 To kxTot - 1
                                            idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, gi, KX, 0, 1, 0, 1)
                                            IFsResults(varname)(idx) = x0
                                        Next
                                    Else
                                        If gGroupTot = 0 Then
                                            idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, g, KX, 0, 1, 0, 1)
                                            IFsResults(varname)(idx) = x0

                                            'this will deal with the case when you set VarX Total: 1,2,3,4,5... by sex
                                            If g = 1 And gname = "Total" Then
                                                ' A Total name mapped to bucket 1, because the last
                                                ' bucket is not named Total, is also copied to
                                                ' buckets 2 to KX, so every bucket gets x0.
                                                For c1 = 2 To kxTot - 1
                                                    idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, c1, KX, 0, 1, 0, 1)
                                                    IFsResults(varname)(idx) = x0
                                                Next
                                            End If
                                        End If
                                    End If
                                Next

                                ' gGroupTot is module state that the next entry's checks read, so
                                ' it is cleared once this entry is done. An entry that never calls
                                ' gLoadCountries relies on this reset.
                                gGroupTot = 0

                            End If
                        ElseIf pc.Dimensions.Count = 3 Then
                            'setting variables that are a function of two dimensions

                            KX = context.GetDimension(pc.Dimensions.Item(1)).Buckets.Count
                            ' 3-D entry. A first-dimension bucket, a second-dimension bucket and
                            ' then the value follow the name. MX counts the second dimension's
                            ' buckets.
                            MX = context.GetDimension(pc.Dimensions.Item(2)).Buckets.Count
                            PR = KX

                            g1 = words(start).Replace("""", "").Trim
                            start += 1
                            secdim = words(start).Replace("""", "").Trim
                            start += 1
                            ' Split cut Congo's name at its comma, so the two halves are rejoined
                            ' and the real second field is read one place further on.
                            If g1 = "Congo" And secdim = "Dem. Republic of the" Then
                                'This is a special case since Congo has a comma but it is not a delimiter.
                                g1 = "Congo, Dem. Republic of the"
                                secdim = words(start).Replace("""", "").Trim
                                start += 1
                            End If

                            ' Named first dimension: the name is removed from line and resolved
                            ' against GRPS in the same order as the 2-D case. That order is the
                            ' Total fallback, an exact match, a comma prefix, and then a country
                            ' group.
                            If Not Integer.TryParse(g1, g) Then
                                line = ReplaceFirst(line, """" & g1 & """,", "")
                                line = ReplaceFirst(line, g1 & ",", "")
                                grpname = g1

                                For gi As Integer = 1 To KX
                                    If grpname = "Total" And GRPS(pc.Dimensions.Item(1), KX) <> "Total" Then
                                        g1 = "1"
                                        g = 1
                                        Exit For
                                    ElseIf grpname.ToUpper = GRPS(pc.Dimensions.Item(1), gi).ToUpper Then
                                        g1 = gi.ToString
                                        g = gi
                                        Exit For
                                    ElseIf GRPS(pc.Dimensions.Item(1), gi).Contains(",") Then
                                        'this is the case when you write something like "Korea, Dem. People's Rep." instead of using only the first part of the name
                                        If grpname.ToUpper = GRPS(pc.Dimensions.Item(1), gi).Substring(0, GRPS(pc.Dimensions.Item(1), gi).IndexOf(",")).ToUpper Then

                                            ' The next unread field goes into g1 for now. If the
                                            ' joined name "grpname, secdim" matches, secdim was
                                            ' really the second half of the region name, and g1
                                            ' becomes the second-dimension field.
                                            g1 = words(start).Replace("""", "").Trim
                                            start += 1
                                            Do While line.Substring(0, 1) = " "      'getting rid of any spaces between the group's name and the variable name.  
                                                line = line.Substring(1)
                                            Loop

                                            grpname = grpname & ", " & secdim
                                            If grpname.ToUpper = GRPS(pc.Dimensions.Item(1), gi).ToUpper Then
                                                line = line.Replace(secdim & ",", "")
                                                line = line.Replace(""" " & secdim & """,", "")
                                                secdim = g1
                                                g1 = gi.ToString
                                                g = gi
                                                line = line.Replace("""" & grpname & """,", "")
                                                Exit For
                                            End If

                                            grpname = grpname.Replace(", " & secdim, "")
                                            start -= 1
                                        End If

                                    End If

                                    ' No bucket matched, so the name is tried as a group. If that
                                    ' fails, the name is assumed to span two fields: the following
                                    ' field moves into secdim and the joined name is tried as a
                                    ' group. When both fail, g1 keeps the name, TryParse leaves g
                                    ' at 0 and a message is printed. No flag is cleared here, and
                                    ' processing of the entry continues.
                                    If gi >= KX Then
                                        gLoadCountries(grpname)
                                        If gGroupTot > 0 Then
                                            g = gCountryGroupIdx(1)
                                            g1 = g.ToString
                                        Else
                                            g1 = words(start).Replace("""", "").Trim
                                            start += 1
                                            Do While line.Substring(0, 1) = " "
                                                line = line.Substring(1)
                                            Loop
                                            ' Drops the shifted field and its comma from line.
                                            line = line.Substring(g1.Length + 1)
                                            grpname = grpname & ", " & secdim
                                            secdim = g1
                                            gLoadCountries(grpname)

                                            If gGroupTot > 0 Then
                                                g = gCountryGroupIdx(1)
                                                g1 = g.ToString
                                            Else
                                                g1 = grpname
                                            End If
                                        End If

                                        If Not Integer.TryParse(g1, g) Then
                                            tempstr = grpname & " not found among valid dimensions."

                                            tempstr &= "  Will skip .dat entry."
                                            If bShowMsg Then Debug.Print(tempstr)
                                        End If
                                    End If
                                Next
                            Else
                                'this is the case when group's name is written as a number.
                                Do While line.Substring(0, 1) = " "
                                    line = line.Substring(1)
                                Loop
                                line = line.Substring(g1.Length + 1)
                            End If

                            ' dimTot is MX + 1, the second dimension's Total index.
                            dimTot = MX + 1
                            Do While line.Substring(0, 1) = " "   'getting rid of any spaces between the group's name and the variable name.  
                                line = line.Substring(1)
                            Loop

                            ' Removes the second-dimension field and the comma after it, leaving
                            ' line at the values.
                            line = line.Substring(secdim.Length + 1)
                            ' Resolves a named second dimension in the same order as the first.
                            ' Xresult_Idx is set to the second dimension's id on every bucket that
                            ' did not match, before the comma test uses it.
                            If Not Integer.TryParse(secdim, sec) Then
                                secname = secdim
                                For si As Integer = 1 To MX
                                    If secname = "Total" And GRPS(pc.Dimensions.Item(2), MX) <> "Total" Then
                                        sec = 1
                                        secdim = "1"
                                        Exit For
                                    ElseIf secname.ToUpper = GRPS(pc.Dimensions.Item(2), si).ToUpper Then
                                        sec = si
                                        secdim = sec.ToString
                                        Exit For
                                    Else
                                        Xresult_Idx = pc.Dimensions.Item(2)
                                    End If
                                    If GRPS(Xresult_Idx, si).Contains(",") Then
                                        If secname.ToUpper = GRPS(Xresult_Idx, si).Substring(0, GRPS(Xresult_Idx, si).IndexOf(",")).ToUpper Then
                                            secdim = words(start).Replace("""", "").Trim
                                            start += 1

                                            secname = secname & ", " & secdim
                                            If secname.ToUpper = GRPS(Xresult_Idx, si).ToUpper Then

                                                sec = si
                                                secdim = sec.ToString

                                                line = line.Replace("""" & secname & """,", "")

                                                Exit For
                                            End If

                                            secname = secname.Replace(", " & secdim, "")
                                            start -= 1
                                        End If
                                    End If

                                    ' On the last bucket without a match, the name is tried as a
                                    ' country group and sec becomes the first member's index.
                                    ' Otherwise only a message is printed.
                                    If si >= MX Then
                                        gLoadCountries(secname)

                                        If gGroupTot > 0 Then
                                            sec = gCountryGroupIdx(1)
                                            secdim = sec.ToString
                                        Else
                                            tempstr = secname & " not found among valid dimensions."

                                            tempstr &= "  Will skip .dat entry but continue processing file."
                                            If bShowMsg Then Debug.Print(tempstr)
                                        End If
                                    End If

                                Next
                            Else
                                ' Numeric second field: its name is looked up so that the Total
                                ' checks and getGroupXGroupValue can use it.
                                sec = CInt(secdim)
                                secname = GRPS(pc.Dimensions.Item(2), sec)      'secname must be the name of the category or the group
                            End If

                            'getting the starting point for the variable. It follows the format  value: var1, 1.2, var2:1.5
                            If words(start).Replace("""", "").Contains(":") Then
                                x0 = CSng(words(start).Replace("""", "").Substring(0, words(start).Replace("""", "").IndexOf(":")))
                            Else
                                If groupingReference < 0 Then
                                    x0 = CSng(words(start - groupingReference).Replace("""", ""))
                                Else
                                    x0 = CSng(words(start).Replace("""", ""))
                                End If
                            End If

                            ' Keeps the value text as it is before the year loop, so
                            ' FindCommonTargetVars reads the same text every year.
                            templine = line

                            ' Each year: advance x0, update a group if there is one, then write
                            ' the totals or the single cell.
                            For yr = CInt(StartYear - groupingReference) To numyears

                                If pc.Type = 3 And yr > 1 Then
                                    ParseLine(line, yr, numyears, x0)
                                End If

                                ' gGroupTot is positive when gLoadCountries found a group while
                                ' any of the names above was resolved.
                                If gGroupTot > 0 Then
                                    CommonTarget = pc.CommonTarget.GetValueOrDefault

                                    If CommonTarget Then
                                        curr_var = 1

                                        If pc.Currency <> Nothing AndAlso pc.Currency.ToUpper = "TRUE" Then curr_var = CurrencyVal

                                        FindCommonTargetVars(CommonGoal, TargetValue, targetyear, templine)
                                        ' The base-run frame is loaded on the target year itself.
                                        ' Each member's base-run value for the current year and
                                        ' bucket sec is then captured for the linear move below.
                                        If yr >= targetyear And yr < CommonGoal Then
                                            'set data up to current year

                                            If yr = targetyear AndAlso Not IFsHistoricResults.ContainsKey(varname) Then
                                                IFsHistoricResults.Add(varname, storage.LoadDataframe(varname))
                                            End If

                                            ReDim RatioAtYrT(gGroupTot)
                                            For gr = 1 To gGroupTot
                                                RatioAtYrT(gr) = getSingleValue(pc, IFsHistoricResults(varname), yr + FirstYear - 1, context,
                                                    gCountryGroupIdx(gr), sec, 0)
                                            Next
                                        End If
                                    Else
                                        ' When the second dimension is dimension id 1 as well, the
                                        ' aggregate is taken over group-by-group pairs named by
                                        ' grpname and secname. Otherwise it is taken over the
                                        ' group for bucket sec, weighted by idf.
                                        If pc.Dimensions.Item(2) = 1 Then
                                            TgpYRSUMs = getGroupXGroupValue(pc, IFsResults(varname), Math.Max(yr + groupingReference, 1) + FirstYear - 1, context, idf, grpname, secname, 0)
                                        Else
                                            If (pc.Aggregation.ToUpper = "NONE" Or pc.Aggregation = "") And yr = StartYear Then
                                                Debug.Print("The aggregation rule for " & pc.Name & " is """ & pc.Aggregation & """. There could be problems setting parameters for groups.")
                                            End If

                                            TgpYRSUMs = getGroupValue(pc, IFsResults(varname), Math.Max(yr + groupingReference, 1) + FirstYear - 1, context, idf, sec, 0)
                                        End If
                                    End If

                                    ' x0 is set to the value for year yr before the group is
                                    ' moved.
                                    If yr > 1 Then
                                        ParseLine(line, yr, numyears, x0)
                                    End If

                                    ' The same linear move as in the 2-D case, applied to bucket
                                    ' sec of every member.
                                    If CommonTarget Then
                                        For gg = 1 To gGroupTot
                                            iIdxAggCtry = gCountryGroupIdx(gg)
                                            idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, iIdxAggCtry, KX, sec, MX, 0, 1)

                                            If yr < CommonGoal Then
                                                If yr >= targetyear Then
                                                    IFsResults(varname)(idx) = RatioAtYrT(gg) + (TargetValue - RatioAtYrT(gg)) / (CommonGoal - targetyear + 1) * (yr - targetyear + 1)
                                                End If
                                            Else
                                                IFsResults(varname)(idx) = x0
                                            End If

                                        Next
                                    Else
                                        ' SUM rules divide and others subtract, as in the 2-D
                                        ' case. A zero group sum gives each member x0 / gGroupTot.
                                        agg3 = pc.Aggregation
                                        If agg3 = "SUM" Then
                                            If TgpYRSUMs = 0 Then
                                                e3 = x0 / gGroupTot
                                            Else
                                                e3 = x0 / TgpYRSUMs
                                            End If

                                        Else
                                            e3 = x0 - TgpYRSUMs
                                        End If
                                        ' Nothing is changed when the entry names the second
                                        ' dimension's Total or when the factor or offset is
                                        ' exactly 0. A SUM entry of 0 therefore leaves the group
                                        ' untouched as well.
                                        If sec <> dimTot And e3 <> 0 Then
                                            If pc.Dimensions.Item(2) = 1 Then
                                                ' Region-by-region variables hand the change to
                                                ' UpdateGroupbyGroup together with both names.
                                                UpdateGroupbyGroup(pc, IFsResults(varname), Math.Max(yr + groupingReference, 1) + FirstYear - 1, context, grpname, secname, 0, e3)

                                            Else
                                                For gg = 1 To gGroupTot
                                                    iIdxAggCtry = gCountryGroupIdx(gg)
                                                    idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, iIdxAggCtry, KX, sec, MX, 0, 1)
                                                    ' SUM: multiply by the factor, or, when the group
                                                    ' sum was 0, set each member to the equal share.
                                                    If agg3 = "SUM" Then
                                                        If TgpYRSUMs <> 0 Then
                                                            IFsResults(varname)(idx) = IFsResults(varname)(idx) * e3
                                                        Else
                                                            IFsResults(varname)(idx) = e3
                                                        End If
                                                    Else
                                                        IFsResults(varname)(idx) = IFsResults(varname)(idx) + e3

                                                        'this will deal with the case when you set VarX Total: 1,2,3,4,5... by sex
                                                        If sec = 1 And secname = "Total" Then
                                                            ' dimTot is MX + 1 at this point, so buckets 2 to MX
                                                            ' get the same offset as bucket 1.
                                                            For c1 = 2 To dimTot - 1
                                                                idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, iIdxAggCtry, KX, c1, MX, 0, 1)
                                                                IFsResults(varname)(idx) = IFsResults(varname)(idx) + e3
                                                            Next
                                                        End If
                                                    End If

                                                Next
                                            End If

                                        End If
                                    End If
                                End If

                                ' Total writes. g equal to KX + 1 writes x0 into bucket sec of
                                ' every region. sec equal to MX + 1 writes every second-dimension
                                ' bucket of region g.
                                kxTot = KX + 1    'this is the index of region Total
                                mxTot = MX + 1    'this is the index of the total of the second dimension
                                If g = kxTot Then
                                    For gi As Integer = 1 To kxTot - 1
                                        idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, gi, KX, sec, MX, 0, 1)
                                        IFsResults(varname)(idx) = x0
                                    Next
                                ElseIf sec = mxTot Then
                                    For si As Integer = 1 To mxTot - 1
                                        idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, g, KX, si, MX, 0, 1)
                                        ' Without a group, the second dimension's Total is x0 in
                                        ' each bucket. With a group, member g gets the group's
                                        ' factor or offset in each bucket, and the loop below does
                                        ' the same for members 2 onward.
                                        If gGroupTot = 0 Then
                                            IFsResults(varname)(idx) = x0
                                        Else
                                            If agg3 = "SUM" Then
                                                IFsResults(varname)(idx) = IFsResults(varname)(idx) * e3
                                            Else
                                                IFsResults(varname)(idx) = IFsResults(varname)(idx) + e3
                                            End If
                                        End If
                                    Next
                                    If e3 <> 0 Then
                                        For gg = 2 To gGroupTot
                                            iIdxAggCtry = gCountryGroupIdx(gg)
                                            For si As Integer = 1 To mxTot - 1
                                                idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, iIdxAggCtry, KX, si, MX, 0, 1)
                                                If agg3 = "SUM" Then
                                                    IFsResults(varname)(idx) = IFsResults(varname)(idx) * e3
                                                Else
                                                    IFsResults(varname)(idx) = IFsResults(varname)(idx) + e3
                                                End If
                                            Next
                                        Next
                                    End If
                                Else
                                    ' Single cell for (g, sec). A Total name resolved to bucket 1
                                    ' in either dimension is then copied to the remaining buckets
                                    ' of that dimension.
                                    If gGroupTot = 0 Then
                                        idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, g, KX, sec, MX, 0, 1)
                                        IFsResults(varname)(idx) = x0

                                        If sec = 1 And secname = "Total" Then
                                            For c1 = 2 To dimTot - 1
                                                idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, g, KX, c1, MX, 0, 1)
                                                IFsResults(varname)(idx) = x0
                                            Next
                                        End If

                                        If g = 1 And grpname = "Total" Then
                                            For gi As Integer = 2 To kxTot - 1
                                                idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, gi, KX, sec, MX, 0, 1)
                                                IFsResults(varname)(idx) = x0
                                            Next
                                        End If
                                    End If
                                End If

                            Next

                            ' Cleared for the next entry, as in the 2-D case.
                            gGroupTot = 0

                        ElseIf pc.Dimensions.Count = 4 Then

                            KX = context.GetDimension(pc.Dimensions.Item(1)).Buckets.Count      'first dimension is the region
                            MX = context.GetDimension(pc.Dimensions.Item(2)).Buckets.Count
                            ' 4-D entry. Region, second-dimension and third-dimension fields come
                            ' before the value. RX counts the third dimension's buckets.
                            RX = context.GetDimension(pc.Dimensions.Item(3)).Buckets.Count
                            PR = KX

                            g1 = words(start).Replace("""", "").Trim
                            start += 1
                            secdim = words(start).Replace("""", "").Trim
                            start += 1
                            thirddim = words(start).Replace("""", "").Trim
                            start += 1

                            ' Total indexes: one past the last bucket of each dimension.
                            kxTot = KX + 1    'this is the index of region Total
                            mxTot = MX + 1
                            rxTot = RX + 1

                            If Not Integer.TryParse(g1, g) Then
                                ' Congo's name was split at its comma, so each following field
                                ' moves one place. The real second field was read as thirddim, and
                                ' one more field is read for the third.
                                If g1 = "Congo" And secdim = "Dem. Republic of the" Then
                                    'This is a special case since Congo has a comma but it is not a delimiter.
                                    g1 = "Congo, Dem. Republic of the"
                                    secdim = thirddim
                                    thirddim = words(start).Replace("""", "").Trim
                                    start += 1
                                End If
                                line = line.Replace("""" & g1 & """,", "")
                                line = line.Replace(g1 & ",", "")
                                dimTot = KX + 1
                                Xresult_Idx = pc.Dimensions.Item(1)
                                grpname = g1

                                ' The same search as in the 3-D case, over the KX buckets of
                                ' dimension id Xresult_Idx, but without the Total fallback.
                                For gi As Integer = 1 To dimTot - 1
                                    If grpname.ToUpper = GRPS(Xresult_Idx, gi).ToUpper Then
                                        g = gi
                                        g1 = g.ToString
                                        Exit For
                                    ElseIf GRPS(Xresult_Idx, gi).Contains(",") Then
                                        'to deal with names with commas, ie Korea, Dem. People's Rep or Congo, Dem. Republic of the

                                        If grpname.ToUpper = GRPS(Xresult_Idx, gi).Substring(0, GRPS(Xresult_Idx, gi).IndexOf(",")).ToUpper Then

                                            ' The next field is read to complete a name that only
                                            ' matched before its comma. On a full match secdim
                                            ' takes thirddim's text. Otherwise the join and the
                                            ' start step are undone.
                                            g1 = words(start).Replace("""", "").Trim
                                            start += 1
                                            Do While line.Substring(0, 1) = " "      'getting rid of any spaces between the group's name and the variable name.  
                                                line = line.Substring(1)
                                            Loop
                                            line = line.Substring(g1.Length + 1)

                                            grpname = grpname & ", " & secdim
                                            If grpname.ToUpper = GRPS(Xresult_Idx, gi).ToUpper Then
                                                g = gi
                                                g1 = g.ToString
                                                line = line.Replace("""" & grpname & """,", "")
                                                secdim = thirddim
                                                thirddim = g1
                                                Exit For
                                            End If

                                            grpname = grpname.Replace(", " & secdim, "")
                                            start -= 1
                                        End If

                                    End If

                                    ' Last region bucket without a match, so the name is tried as
                                    ' a country group, whose first member becomes g.
                                    If gi >= dimTot - 1 Then
                                        gLoadCountries(grpname)
                                        If gGroupTot > 0 Then
                                            'this is the case of a custom group or anyway a group of countries
                                            g = gCountryGroupIdx(1)
                                            g1 = g.ToString
                                        End If

                                        If Not Integer.TryParse(g1, g) Then
                                            tempstr = grpname & " not found among valid dimensions."

                                            tempstr &= "  Will skip .dat entry."
                                            If bShowMsg Then Debug.Print(tempstr)
                                        End If
                                    End If
                                Next
                            Else
                                Do While line.Substring(0, 1) = " "
                                    line = line.Substring(1)
                                Loop
                                line = line.Substring(g1.Length + 1)
                            End If

                            Do While line.Substring(0, 1) = " "   'getting rid of any spaces between the group's name and the variable name.  
                                line = line.Substring(1)
                            Loop

                            ' Drops the second-dimension field and its comma from line.
                            line = line.Substring(secdim.Length + 1)

                            If Not Integer.TryParse(secdim, sec) Then
                                'this is the part of the code that handles names with commas
                                dimTot = MX + 1
                                Xresult_Idx = pc.Dimensions.Item(2)
                                secname = secdim
                                ' This loop runs to MX + 1. A Total request when bucket MX is not
                                ' named Total maps to bucket 1.
                                For si As Integer = 1 To dimTot
                                    If secname = "Total" And GRPS(Xresult_Idx, dimTot - 1) <> "Total" Then
                                        ' If the file requests the "Total" but the "Total" is not among the allowed subgroups then use the first one. 
                                        sec = 1
                                        secdim = sec.ToString
                                        Exit For
                                    ElseIf secname.ToUpper = GRPS(Xresult_Idx, si).ToUpper Then
                                        sec = si
                                        secdim = sec.ToString
                                        Exit For
                                    ElseIf GRPS(Xresult_Idx, si).Contains(",") Then
                                        If secname.ToUpper = GRPS(Xresult_Idx, si).Substring(0, GRPS(Xresult_Idx, si).IndexOf(",")).ToUpper Then
                                            secdim = words(start).Replace("""", "").Trim
                                            start += 1
                                            Do While line.Substring(0, 1) = " "
                                                line = line.Substring(1)
                                            Loop
                                            line = line.Substring(secdim.Length + 1)

                                            ' After Split, a second-dimension name with a comma
                                            ' has its second half in thirddim. The joined name is
                                            ' tested, and the real third field is read from
                                            ' words(start).
                                            secname = secname & ", " & thirddim
                                            If secname.ToUpper = GRPS(Xresult_Idx, si).ToUpper Then
                                                sec = si
                                                secdim = sec.ToString
                                                line = line.Replace("""" & secname & """,", "")
                                                thirddim = secdim
                                                Exit For
                                            End If

                                            secname = secname.Replace(", " & thirddim, "")
                                            start -= 1
                                        End If
                                    End If

                                    ' si reaches MX + 1 only on the last pass, where the name is
                                    ' tried as a group.
                                    If si >= dimTot Then
                                        gLoadCountries(secname)

                                        If gGroupTot > 0 Then
                                            sec = gCountryGroupIdx(1)
                                            secdim = sec.ToString
                                        Else
                                            tempstr = secname & " not found among valid dimensions."

                                            tempstr &= "  Will skip .dat entry but continue processing file."
                                            If bShowMsg Then Debug.Print(tempstr)
                                        End If
                                    End If

                                Next
                            Else
                                secname = GRPS(pc.Dimensions.Item(2), sec)
                            End If

                            Do While line.Substring(0, 1) = " "
                                line = line.Substring(1)
                            Loop

                            ' Drops the third-dimension field and its comma, leaving line at the
                            ' values.
                            line = line.Substring(thirddim.Length + 1)

                            ' The third dimension is resolved like the second, over RX + 1 buckets
                            ' of its own dimension id.
                            If Not Integer.TryParse(thirddim, trd) Then
                                dimTot = RX + 1
                                Xresult_Idx = pc.Dimensions.Item(3)
                                thirddimname = thirddim

                                For ti As Integer = 1 To dimTot
                                    If thirddimname.ToUpper = GRPS(Xresult_Idx, ti).ToUpper Then
                                        trd = ti
                                        thirddim = trd.ToString
                                        Exit For
                                    ElseIf GRPS(Xresult_Idx, ti).Contains(",") Then
                                        If thirddimname.ToUpper = GRPS(Xresult_Idx, ti).Substring(0, GRPS(Xresult_Idx, ti).IndexOf(",")).ToUpper Then
                                            thirddim = words(start).Replace("""", "").Trim
                                            start += 1

                                            thirddimname = thirddimname & ", " & thirddim
                                            If thirddimname.ToUpper = GRPS(Xresult_Idx, ti).ToUpper Then
                                                trd = ti
                                                thirddim = trd.ToString
                                                line = line.Replace("""" & secname & """,", "")
                                                Exit For
                                            End If

                                            thirddimname = thirddimname.Replace(", " & thirddim, "")
                                            start -= 1
                                        End If
                                    End If

                                    If ti >= dimTot Then
                                        gLoadCountries(thirddimname)

                                        If gGroupTot > 0 Then
                                            trd = gCountryGroupIdx(1)
                                            thirddim = trd.ToString
                                        Else
                                            tempstr = thirddimname & " not found among valid dimensions."

                                            tempstr &= "  Will skip .dat entry but continue processing file."
                                            If bShowMsg Then Debug.Print(tempstr)
                                        End If
                                    End If

                                Next
                            Else
                                thirddimname = GRPS(pc.Dimensions.Item(3), trd)
                            End If

                            'getting the starting point for the variable. It follows the format  value: var1, 1.2, var2:1.5
                            If words(start).Replace("""", "").Contains(":") Then
                                x0 = CSng(words(start).Replace("""", "").Substring(0, words(start).Replace("""", "").IndexOf(":")))
                            Else
                                If groupingReference < 0 Then
                                    x0 = CSng(words(start - groupingReference).Replace("""", ""))
                                Else
                                    x0 = CSng(words(start).Replace("""", ""))
                                End If
                            End If

                            ' Value text kept for FindCommonTargetVars, as in the 3-D case.
                            templine = line

                            For yr = CInt(StartYear - groupingReference) To numyears
                                If pc.Type = 3 And yr > 1 Then
                                    ParseLine(line, yr, numyears, x0)
                                End If

                                If gGroupTot > 0 Then
                                    CommonTarget = pc.CommonTarget.GetValueOrDefault

                                    If CommonTarget Then
                                        curr_var = 1
                                        If pc.Currency <> Nothing AndAlso pc.Currency.ToUpper = "TRUE" Then curr_var = CurrencyVal

                                        FindCommonTargetVars(CommonGoal, TargetValue, targetyear, templine)

                                        If yr >= targetyear And yr < CommonGoal Then
                                            'set data up to current year
                                            If yr = targetyear AndAlso Not IFsHistoricResults.ContainsKey(varname) Then
                                                IFsHistoricResults.Add(varname, storage.LoadDataframe(varname))
                                            End If

                                            ReDim RatioAtYrT(gGroupTot)
                                            For gr = 1 To gGroupTot
                                                RatioAtYrT(gr) = getSingleValue(pc, IFsHistoricResults(varname), yr + FirstYear - 1, context,
                                                    gCountryGroupIdx(gr), sec, trd)
                                            Next

                                        End If
                                    Else
                                        If (pc.Aggregation.ToUpper = "NONE" Or pc.Aggregation = "") And yr = StartYear Then
                                            Debug.Print("The aggregation rule for " & pc.Name & " is """ & pc.Aggregation & """. There could be problems setting parameters for groups.")
                                        End If

                                        ' The aggregate for buckets sec and trd is read at year
                                        ' index yr + FirstYear - 1 itself. The writes below use
                                        ' the row shifted by groupingReference.
                                        TgpYRSUM = getGroupValue(pc, IFsResults(varname), yr + FirstYear - 1, context, idf, sec, trd)
                                    End If

                                    If yr > 1 Then
                                        ParseLine(line, yr, numyears, x0)
                                    End If

                                    ' The same linear move toward TargetValue, applied to cell
                                    ' (member, sec, trd).
                                    If CommonTarget Then
                                        For gg = 1 To gGroupTot
                                            iIdxAggCtry = gCountryGroupIdx(gg)
                                            idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, iIdxAggCtry, KX, sec, MX, trd, RX)

                                            If yr < CommonGoal Then
                                                If yr >= targetyear Then
                                                    IFsResults(varname)(idx) = RatioAtYrT(gg) + (TargetValue - RatioAtYrT(gg)) / (CommonGoal - targetyear + 1) * (yr - targetyear + 1)
                                                End If
                                            Else
                                                'once the common goal is achieved, keep the entry value for all years after.
                                                IFsResults(varname)(idx) = x0
                                            End If

                                        Next
                                    Else
                                        ' Factor or offset as in the 2-D case. For example, a
                                        ' group summing to 8 with an entry of 10 gives e4 = 1.25.
                                        agg4 = pc.Aggregation
                                        If agg4 = "SUM" Then
                                            'TgpYRSUM is the sum of all the values of the group
                                            If TgpYRSUM = 0 Then
                                                e4 = x0 / gGroupTot
                                            Else
                                                e4 = x0 / TgpYRSUM
                                            End If

                                        Else
                                            e4 = x0 - TgpYRSUM
                                        End If
                                        ' Skipped when the entry names the second dimension's
                                        ' Total, which is written below, or when e4 is 0.
                                        If sec <> mxTot And e4 <> 0 Then
                                            For gg = 1 To gGroupTot
                                                iIdxAggCtry = gCountryGroupIdx(gg)
                                                idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, iIdxAggCtry, KX, sec, MX, trd, RX)

                                                If agg4 = "SUM" Then
                                                    IFsResults(varname)(idx) = IFsResults(varname)(idx) * e4

                                                    ' A Total name mapped to bucket 1 is scaled in the
                                                    ' other second-dimension buckets too, so the change
                                                    ' reaches every category of the member.
                                                    If sec = 1 And secname = "Total" Then
                                                        'if the value is a fraction of the total we need to update all the categories.
                                                        For c1 = 2 To dimTot - 1
                                                            idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, iIdxAggCtry, KX, c1, MX, trd, RX)
                                                            IFsResults(varname)(idx) = IFsResults(varname)(idx) * e4
                                                        Next
                                                    End If

                                                Else
                                                    IFsResults(varname)(idx) = IFsResults(varname)(idx) + e4

                                                    'this will deal with the case when you set VarX Total: 1,2,3,4,5... by sex
                                                    If sec = 1 And secname = "Total" Then
                                                        For c1 = 2 To dimTot - 1
                                                            idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, iIdxAggCtry, KX, c1, MX, trd, RX)
                                                            IFsResults(varname)(idx) = IFsResults(varname)(idx) + e4
                                                        Next
                                                    End If
                                                End If

                                            Next
                                        End If
                                    End If
                                End If

                                kxTot = KX + 1
                                mxTot = MX + 1
                                rxTot = RX + 1

                                ' Totals. Region Total writes x0 for (sec, trd) in every region,
                                ' second-dimension Total writes every sec of region g, and
                                ' third-dimension Total writes every trd. With a group, the factor
                                ' or offset is applied to member g inside these loops and to
                                ' members 2 onward after them.
                                If g = kxTot Then
                                    For gi As Integer = 1 To kxTot - 1
                                        idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, gi, KX, sec, MX, trd, RX)
                                        IFsResults(varname)(idx) = x0
                                    Next
                                ElseIf sec = mxTot Then
                                    For si As Integer = 1 To mxTot - 1
                                        idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, g, KX, si, MX, trd, RX)
                                        If gGroupTot = 0 Then
                                            IFsResults(varname)(idx) = x0
                                        Else
                                            If agg4 = "SUM" Then
                                                IFsResults(varname)(idx) = IFsResults(varname)(idx) * e4
                                            Else
                                                IFsResults(varname)(idx) = IFsResults(varname)(idx) + e4
                                            End If
                                        End If
                                    Next
                                    If e4 <> 0 Then
                                        For gg = 2 To gGroupTot
                                            iIdxAggCtry = gCountryGroupIdx(gg)
                                            For si As Integer = 1 To mxTot - 1
                                                idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, iIdxAggCtry, KX, si, MX, trd, RX)
                                                If agg4 = "SUM" Then
                                                    IFsResults(varname)(idx) = IFsResults(varname)(idx) * e4
                                                Else
                                                    IFsResults(varname)(idx) = IFsResults(varname)(idx) + e4
                                                End If
                                            Next
                                        Next
                                    End If
                                ElseIf trd = rxTot Then
                                    For ti As Integer = 1 To rxTot - 1
                                        idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, g, KX, sec, MX, ti, RX)
                                        If gGroupTot = 0 Then
                                            IFsResults(varname)(idx) = x0
                                        Else
                                            If agg4 = "SUM" Then
                                                IFsResults(varname)(idx) = IFsResults(varname)(idx) * e4
                                            Else
                                                IFsResults(varname)(idx) = IFsResults(varname)(idx) + e4
                                            End If
                                        End If
                                    Next
                                    If e4 <> 0 Then
                                        For gg = 2 To gGroupTot
                                            iIdxAggCtry = gCountryGroupIdx(gg)
                                            For ti As Integer = 1 To rxTot - 1
                                                idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, iIdxAggCtry, KX, sec, MX, ti, RX)
                                                If agg4 = "SUM" Then
                                                    IFsResults(varname)(idx) = IFsResults(varname)(idx) * e4
                                                Else
                                                    IFsResults(varname)(idx) = IFsResults(varname)(idx) + e4
                                                End If
                                            Next
                                        Next
                                    End If
                                Else
                                    ' Single cell, and only when there is no group.
                                    If gGroupTot = 0 Then
                                        idx = getDataFrameIdxFromDims(Math.Max(yr + groupingReference, 1) + FirstYear - 1, FirstYear, g, KX, sec, MX, trd, RX)
                                        IFsResults(varname)(idx) = x0
                                    End If
                                End If

                            Next

                            ' Cleared for the next entry.
                            gGroupTot = 0

                        End If

                        currentParameter = varname
                    Else
                        'Handling bilateral (dyadic) parameters
                        If DefaultVals.ContainsKey(varname) Then

                            ' A name that is not a model variable is treated as a dyadic parameter
                            ' only when the defaults table has it; anything else is ignored
                            ' without a message. The name and scenario kind tokens are trimmed
                            ' from line as for model variables.
                            Dim W1 = line.IndexOf(varname)
                            line = line.Substring(W1)
                            line = line.Replace(varname & ",", "")
                            line = line.Replace("CUSTOM,", "")
                            line = line.Replace("MEDIUM,", "")
                            line = line.Replace("HIGH0010,", "")
                            line = line.Replace("LOW0010,", "")
                            line = line.Replace("LOW0020,", "")

                            ' No third dimension is recorded, so both region fields use NR as
                            ' their count and are resolved against dimension id 1.
                            If Not dParameterDims3.ContainsKey(varname) Then
                                'a dyadic 2D array
                                KX = NR
                                MX = NR
                                PR = KX

                                g1 = words(start).Replace("""", "").Trim

                                'the first region may be written in quotes with a comma in its name, as Korea, Dem. People's Rep. or Congo, Dem. Republic of the
                                If line.Substring(0, 1) = """" Then
                                    ' word1 is the first comma in line, and word2 is the closing
                                    ' quote's position in the text after the opening quote. A
                                    ' comma before that quote lies inside the quoted name, so the
                                    ' next field is appended. For "Korea, Dem. People's Rep.", the
                                    ' comma at 6 comes before the quote at 25.
                                    Dim word1 = line.IndexOf(",")
                                    Dim word2 = line.Substring(1).IndexOf("""")
                                    If word1 < word2 Then
                                        start += 1
                                        g1 &= ", " & words(start).Replace("""", "").Trim
                                    End If
                                End If

                                start += 1  'the second column

                                secdim = words(start).Replace("""", "").Trim
                                ' A second field that opens a quote but has no closing quote
                                ' within itself was split at a comma, so the next field is
                                ' appended to it.
                                If words(start).Substring(0, 1) = """" Then
                                    Dim word1 = words(start).Substring(1).IndexOf("""")
                                    If word1 = -1 Then
                                        start += 1
                                        secdim &= ", " & words(start).Replace("""", "").Trim
                                    End If
                                End If

                                start += 1

                                ' The first region is resolved by name against dimension id 1, in
                                ' the same order as for model variables. That includes the
                                ' two-field fallback and the group lookup.
                                If Not Integer.TryParse(g1, g) Then
                                    line = ReplaceFirst(line, """" & g1 & """,", "")
                                    line = ReplaceFirst(line, g1 & ",", "")
                                    grpname = g1        'grpname contains the current group's name
                                    For gi As Integer = 1 To KX
                                        If grpname = "Total" And GRPS(1, KX) <> "Total" Then
                                            g1 = "1"
                                            g = 1
                                            Exit For
                                        ElseIf grpname.ToUpper = GRPS(1, gi).ToUpper Then
                                            g1 = gi.ToString
                                            g = gi
                                            Exit For
                                        ElseIf GRPS(1, gi).Contains(",") Then
                                            'this is the case when you write something like "Korea, Dem. People's Rep." instead of using only the first part of the name
                                            If grpname.ToUpper = GRPS(1, gi).Substring(0, GRPS(1, gi).IndexOf(",")).ToUpper Then

                                                g1 = words(start).Replace("""", "").Trim
                                                start += 1
                                                Do While line.Substring(0, 1) = " "      'getting rid of any spaces between the group's name and the variable name.  
                                                    line = line.Substring(1)
                                                Loop

                                                line = line.Substring(g1.Length + 1)
                                                grpname = grpname & ", " & secdim

                                                If grpname.ToUpper = GRPS(1, gi).ToUpper Then
                                                    secdim = g1
                                                    g1 = gi.ToString
                                                    g = gi
                                                    line = line.Replace("""" & grpname & """,", "")
                                                    line = line.Replace(grpname & ",", "")
                                                    Exit For
                                                End If

                                                grpname = grpname.Replace(", " & secdim, "")
                                                start -= 1
                                            End If

                                        End If

                                        If gi >= KX Then
                                            gLoadCountries(grpname)
                                            If gGroupTot > 0 Then
                                                g = gCountryGroupIdx(1)
                                                g1 = g.ToString
                                            Else
                                                g1 = words(start).Replace("""", "").Trim
                                                start += 1
                                                Do While line.Substring(0, 1) = " "
                                                    line = line.Substring(1)
                                                Loop

                                                line = line.Substring(g1.Length + 1)
                                                grpname = grpname & ", " & secdim
                                                secdim = g1
                                                gLoadCountries(grpname)
                                                If gGroupTot > 0 Then
                                                    g = gCountryGroupIdx(1)
                                                    g1 = g.ToString
                                                Else
                                                    g1 = grpname
                                                End If
                                            End If

                                            If Not Integer.TryParse(g1, g) Then
                                                tempstr = grpname & " not found among valid dimensions."

                                                tempstr &= "  Will skip .dat entry."
                                                If bShowMsg Then Debug.Print(tempstr)
                                            End If
                                        End If
                                    Next

                                Else
                                    Do While line.Substring(0, 1) = " "
                                        line = line.Substring(1)
                                    Loop
                                    line = line.Substring(g1.Length + 1)
                                End If

                                ' dimTot is MX + 1, the index the group branch below treats as
                                ' Total for the second region.
                                dimTot = MX + 1
                                Do While line.Substring(0, 1) = " "   'getting rid of any spaces between the group's name and the next name
                                    line = line.Substring(1)
                                Loop
                                line = line.Substring(secdim.Length + 1)

                                ' The second region is resolved the same way; a name still
                                ' unmatched on the last bucket is tried as a group.
                                If Not Integer.TryParse(secdim, sec) Then
                                    secname = secdim
                                    For si As Integer = 1 To MX
                                        If secname = "Total" And GRPS(1, MX) <> "Total" Then
                                            sec = 1
                                            secdim = "1"
                                            Exit For
                                        ElseIf secname.ToUpper = GRPS(1, si).ToUpper Then
                                            sec = si
                                            secdim = sec.ToString
                                            Exit For
                                        Else
                                            Xresult_Idx = 1
                                        End If

                                        If GRPS(Xresult_Idx, si).Contains(",") Then
                                            If secname.ToUpper = GRPS(Xresult_Idx, si).Substring(0, GRPS(Xresult_Idx, si).IndexOf(",")).ToUpper Then
                                                secdim = words(start).Replace("""", "").Trim
                                                start += 1

                                                secname = secname & ", " & secdim

                                                If secname.ToUpper = GRPS(Xresult_Idx, si).ToUpper Then
                                                    sec = si
                                                    secdim = sec.ToString
                                                    line = line.Replace("""" & secname & """,", "")
                                                    line = line.Replace(secname & ",", "")
                                                    Exit For
                                                End If

                                                secname = secname.Replace(", " & secdim, "")
                                                start -= 1
                                            End If
                                        End If

                                        If si >= MX Then
                                            gLoadCountries(secname)
                                            If gGroupTot > 0 Then
                                                sec = gCountryGroupIdx(1)
                                                secdim = sec.ToString
                                            Else
                                                tempstr = secname & " not found among valid dimensions."

                                                tempstr &= "  Will skip .dat entry but continue processing file."
                                                If bShowMsg Then Debug.Print(tempstr)
                                            End If
                                        End If
                                    Next

                                Else
                                    ' Numeric second region: its name is looked up so that
                                    ' setGroupValueBilateral can receive both names.
                                    sec = CInt(secdim)
                                    secname = GRPS(1, sec)    'secname must be the name of the region or the group
                                End If

                                'getting the starting point for the variable. It follows the format  value: var1, 1.2, var2:1.5
                                If words(start).Replace("""", "").Contains(":") Then
                                    x0 = CSng(words(start).Replace("""", "").Substring(0, words(start).Replace("""", "").IndexOf(":")))
                                Else
                                    If groupingReference < 0 Then
                                        x0 = CSng(words(start - groupingReference).Replace("""", ""))
                                    Else
                                        x0 = CSng(words(start).Replace("""", ""))
                                    End If
                                End If

                                ' templine keeps the value text, so each year can be parsed from
                                ' the same starting text.
                                templine = line

                                For yr = CInt(StartYear - groupingReference) To numyears

                                    ' x0 gets year yr's value and xTt the previous year's, with
                                    ' line restored between the two calls. Year 2 is compared with
                                    ' -9999, and later years are written only when the value
                                    ' changes. For example, values 5, 5, 7 for years 2 to 4 write
                                    ' years 2 and 4; year 1 is never written.
                                    If yr > 1 Then
                                        'the current and the previous value of the parameter

                                        ParseLine(line, yr, numyears, x0)
                                        line = templine
                                        If yr = 2 Then
                                            xTt = -9999
                                        Else
                                            ParseLine(line, yr - 1, numyears, xTt)
                                        End If
                                    End If

                                    ' Group entry: the change is the distance from the parameter's
                                    ' default. For example, a default of 1 and an entry of 1.5
                                    ' give 0.5, which setGroupValueBilateral applies to the group
                                    ' pair for this year.
                                    If gGroupTot > 0 Then

                                        TgpYRSUMs = DefaultVals(varname)

                                        If yr > 1 Then
                                            ParseLine(line, yr, numyears, x0)
                                        End If

                                        agg3 = "GDP"
                                        e3 = x0 - TgpYRSUMs
                                        'here we calculate the adding factor we will need. 

                                        If sec <> dimTot And e3 <> 0 Then
                                            ' Skipped when the second region is the Total index,
                                            ' when the entry equals the default, or when the value
                                            ' has not changed since the previous year.
                                            If yr > 1 And x0 <> xTt Then
                                                setGroupValueBilateral(varname, grpname, secname, 0, e3, yr, context, DefaultVals(varname))
                                            End If
                                        End If
                                    End If

                                    kxTot = KX + 1
                                    mxTot = MX + 1

                                    If gGroupTot = 0 Then
                                        If yr > 1 And x0 <> xTt Then
                                            Using ParameterDB As New IFsForDyadicContext()
                                                Dim Connection As System.Data.Common.DbConnection = ParameterDB.Database.GetDbConnection
                                                If Connection.State = System.Data.ConnectionState.Closed Then Connection.Open()
                                                Using command = Connection.CreateCommand
                                                    command.CommandText = "PRAGMA foreign_keys = OFF;" & vbCrLf &
                                                        "                                                        PRAGMA ignore_check_constraints = ON;" & vbCrLf &
                                                        "                                                        PRAGMA journal_mode = MEMORY;" & vbCrLf &
                                                        "                                                        PRAGMA synchronous = OFF;"
                                                    command.ExecuteNonQuery()
                                                End Using
                                                ParameterDB.Database.AutoTransactionsEnabled = False
                                                ParameterDB.ChangeTracker.AutoDetectChangesEnabled = False
                                                ParameterDB.ChangeTracker.LazyLoadingEnabled = False
                                                ' The year written is Math.Max(yr +
                                                ' groupingReference, 1) + FirstYear - 1, the same
                                                ' shift used for model variables.
                                                ParameterDB.SingleInsertParametersDetail(x0, g, sec, Math.Max(yr + groupingReference, 1) + FirstYear - 1, varname, 0)
                                            End Using
                                        End If
                                    End If
                                Next

                                gGroupTot = 0

                            Else
                                'a dyadic 3D array with categories as third dimension
                                KX = NR
                                MX = NR
                                ' With a recorded third dimension, RX counts the buckets of the
                                ' dimension id stored in dParameterDims3.
                                RX = context.GetDimension(dParameterDims3(varname)).Buckets.Count

                                PR = KX

                                g1 = words(start).Replace("""", "").Trim

                                'the first region may be written in quotes with a comma in its name, as Korea, Dem. People's Rep. or Congo, Dem. Republic of the
                                If line.Substring(0, 1) = """" Then
                                    Dim word1 = line.IndexOf(",")
                                    Dim word2 = line.Substring(1).IndexOf("""")
                                    If word1 < word2 Then
                                        start += 1
                                        g1 &= ", " & words(start).Replace("""", "").Trim
                                    End If
                                End If

                                start += 1  'the second column

                                secdim = words(start).Replace("""", "").Trim
                                If words(start).Substring(0, 1) = """" Then
                                    Dim word1 = words(start).Substring(1).IndexOf("""")
                                    If word1 = -1 Then
                                        start += 1
                                        secdim &= ", " & words(start).Replace("""", "").Trim
                                    End If
                                End If

                                start += 1

                                thirddim = words(start).Replace("""", "").Trim
                                start += 1

                                kxTot = KX + 1
                                mxTot = MX + 1
                                rxTot = RX + 1

                                Dim ik As Integer

                                ' The pair may name the same region twice, and Replace removes
                                ' every copy. When the quoted or bare name appears twice in a row,
                                ' one copy is put back at the front; otherwise a leading bare name
                                ' is cut off. For example, "A","A",2 becomes "A",2.
                                If Not Integer.TryParse(g1, g) Then
                                    Dim flagExt As Boolean = False
                                    flagExt = line.Contains("""" & g1 & """,""" & g1 & """,")
                                    line = line.Replace("""" & g1 & """,", "")
                                    'if the name is duplicated in the line, then put one back
                                    If flagExt Then
                                        line = """" & g1 & """," & line
                                    End If
                                    flagExt = line.Contains(g1 & "," & g1 & ",")
                                    If flagExt Then
                                        line = line.Replace(g1 & ",", "")
                                        line = g1 & "," & line
                                    Else
                                        If g1 = line.Substring(0, g1.Length) Then
                                            line = line.Substring(g1.Length + 1)
                                        End If
                                    End If

                                    dimTot = KX + 1
                                    Xresult_Idx = 1
                                    grpname = g1
                                    ' Region search over dimension id 1, as for 2-D dyadic entries
                                    ' but without the Total fallback.
                                    For ik = 1 To KX
                                        If grpname.ToUpper = GRPS(Xresult_Idx, ik).ToUpper Then
                                            g = ik
                                            g1 = g.ToString
                                            Exit For
                                        ElseIf GRPS(Xresult_Idx, ik).Contains(",") Then
                                            'this is the case when you write something like "Korea, Dem. People's Rep." instead of using only the first part of the name
                                            If grpname.ToUpper = GRPS(Xresult_Idx, ik).Substring(0, GRPS(Xresult_Idx, ik).IndexOf(",")).ToUpper Then

                                                g1 = words(start).Replace("""", "").Trim
                                                start += 1
                                                Do While line.Substring(0, 1) = " "
                                                    line = line.Substring(1)
                                                Loop

                                                line = line.Substring(secdim.Length + 1)
                                                grpname = grpname & ", " & secdim

                                                If grpname.ToUpper = GRPS(Xresult_Idx, ik).ToUpper Then
                                                    line = line.Replace("""" & grpname & """,", "")
                                                    secdim = thirddim
                                                    thirddim = g1
                                                    g = ik
                                                    g1 = g.ToString
                                                    Exit For
                                                End If

                                                grpname = grpname.Replace(", " & secdim, "")
                                                start -= 1
                                            End If

                                        End If
                                    Next

                                    ' Without a match the loop counter ends at KX + 1, so this
                                    ' block tries the name as a group.
                                    If ik >= KX Then
                                        gLoadCountries(grpname)
                                        If gGroupTot > 0 Then g = gCountryGroupIdx(1)
                                        g1 = g.ToString

                                        If Not Integer.TryParse(g1, g) Then
                                            tempstr = grpname & " not found among valid dimensions."

                                            tempstr &= "  Will skip .dat entry."
                                            If bShowMsg Then Debug.Print(tempstr)
                                        End If
                                    End If
                                Else
                                    Do While line.Substring(0, 1) = " "
                                        line = line.Substring(1)
                                    Loop
                                    line = line.Substring(g1.Length + 1)
                                End If

                                Do While line.Substring(0, 1) = " "
                                    line = line.Substring(1)
                                Loop
                                line = line.Substring(secdim.Length + 1)

                                ' The second region is resolved over MX buckets, and a split name
                                ' is joined with the following field held in thirddim.
                                If Not Integer.TryParse(secdim, sec) Then
                                    dimTot = MX + 1
                                    Xresult_Idx = 1
                                    secname = secdim
                                    For ik = 1 To MX
                                        If secname = "Total" And GRPS(Xresult_Idx, dimTot - 1) <> "Total" Then
                                            sec = 1
                                            secdim = sec.ToString
                                            Exit For
                                        ElseIf secname.ToUpper = GRPS(Xresult_Idx, ik).ToUpper Then
                                            sec = ik
                                            secdim = sec.ToString
                                            Exit For
                                        ElseIf GRPS(Xresult_Idx, ik).Contains(",") Then
                                            If secname.ToUpper = GRPS(Xresult_Idx, ik).Substring(0, GRPS(Xresult_Idx, ik).IndexOf(",")).ToUpper Then
                                                secdim = words(start).Replace("""", "").Trim
                                                start += 1
                                                Do While line.Substring(0, 1) = " "
                                                    line = line.Substring(1)
                                                Loop
                                                line = line.Substring(secdim.Length + 1)

                                                secname = secname & ", " & thirddim

                                                If secname.ToUpper = GRPS(Xresult_Idx, ik).ToUpper Then
                                                    sec = ik
                                                    secdim = sec.ToString
                                                    line = line.Replace("""" & secname & """,", "")
                                                    thirddim = secdim
                                                    Exit For
                                                End If

                                                secname = secname.Replace(", " & thirddim, "")
                                                start -= 1
                                            End If
                                        End If
                                    Next

                                    If ik >= MX Then
                                        gLoadCountries(secname)
                                        If gGroupTot > 0 Then
                                            sec = gCountryGroupIdx(1)
                                            secdim = sec.ToString
                                        Else
                                            tempstr = secname & " not found among valid dimensions."

                                            tempstr &= "  Will skip .dat entry but continue processing file."
                                            If bShowMsg Then Debug.Print(tempstr)
                                        End If
                                    End If
                                Else
                                    secname = GRPS(1, sec)    'secname must be the name of the region or the group
                                End If

                                Do While line.Substring(0, 1) = " "
                                    line = line.Substring(1)
                                Loop
                                line = line.Substring(thirddim.Length + 1)

                                ' The third dimension is resolved against the dimension id
                                ' recorded for this parameter.
                                If Not Integer.TryParse(thirddim, trd) Then
                                    dimTot = RX + 1
                                    Xresult_Idx = dParameterDims3(varname)
                                    thirddimname = thirddim
                                    For ik = 1 To dimTot
                                        If thirddimname.ToUpper = GRPS(Xresult_Idx, ik).ToUpper Then
                                            trd = ik
                                            thirddim = trd.ToString
                                            Exit For
                                        ElseIf GRPS(Xresult_Idx, ik).Contains(",") Then
                                            If thirddimname.ToUpper = GRPS(Xresult_Idx, ik).Substring(0, GRPS(Xresult_Idx, ik).IndexOf(",")).ToUpper Then
                                                thirddim = words(start).Replace("""", "").Trim
                                                start += 1

                                                thirddimname = thirddimname & ", " & thirddim
                                                If thirddimname.ToUpper = GRPS(Xresult_Idx, ik).ToUpper Then
                                                    trd = ik
                                                    thirddim = trd.ToString
                                                    line = line.Replace("""" & secname & """,", "")
                                                    Exit For
                                                End If

                                                thirddimname = thirddimname.Replace(", " & thirddim, "")
                                                start -= 1
                                            End If
                                        End If

                                        If ik >= dimTot Then
                                            gLoadCountries(thirddimname)
                                            If gGroupTot > 0 Then
                                                trd = gCountryGroupIdx(1)
                                                thirddim = trd.ToString
                                            Else
                                                tempstr = thirddimname & " not found among valid dimensions."

                                                tempstr &= "  Will skip .dat entry but continue processing file."
                                                If bShowMsg Then Debug.Print(tempstr)
                                            End If
                                        End If
                                    Next
                                Else
                                    thirddimname = GRPS(dParameterDims3(varname), trd)
                                End If

                                'getting the starting point for the variable. It follows the format  value: var1, 1.2, var2:1.5
                                If words(start).Replace("""", "").Contains(":") Then
                                    x0 = CSng(words(start).Replace("""", "").Substring(0, words(start).Replace("""", "").IndexOf(":")))
                                Else
                                    If groupingReference < 0 Then
                                        x0 = CSng(words(start - groupingReference).Replace("""", ""))
                                    Else
                                        x0 = CSng(words(start).Replace("""", ""))
                                    End If
                                End If

                                templine = line

                                ' The same year loop as in the 2-D dyadic case: only changed years
                                ' are written, with trd as the third index.
                                For yr = CInt(StartYear - groupingReference) To numyears

                                    If yr > 1 Then
                                        'the current and the previous value of the parameter

                                        ParseLine(line, yr, numyears, x0)
                                        line = templine
                                        If yr = 2 Then
                                            xTt = -9999
                                        Else
                                            ParseLine(line, yr - 1, numyears, xTt)
                                        End If
                                    End If

                                    ' The group change is the distance from the default, passed
                                    ' with trd to setGroupValueBilateral.
                                    If gGroupTot > 0 Then
                                        TgpYRSUM = DefaultVals(varname)

                                        If yr > 1 Then
                                            ParseLine(line, yr, numyears, x0)
                                        End If

                                        agg4 = "GDP"
                                        e4 = x0 - TgpYRSUM
                                        'here we calculate the adding factor we will need. 

                                        If sec <> mxTot And e4 <> 0 Then
                                            If yr > 1 And x0 <> xTt Then
                                                setGroupValueBilateral(varname, grpname, secname, trd, e4, yr, context, DefaultVals(varname))
                                            End If
                                        End If
                                    End If

                                    kxTot = KX + 1
                                    mxTot = MX + 1
                                    rxTot = RX + 1

                                    If gGroupTot = 0 Then
                                        If yr > 1 And x0 <> xTt Then
                                            Using ParameterDB As New IFsForDyadicContext()
                                                Dim Connection As System.Data.Common.DbConnection = ParameterDB.Database.GetDbConnection
                                                If Connection.State = System.Data.ConnectionState.Closed Then Connection.Open()
                                                ParameterDB.SingleInsertParametersDetail(x0, g, sec, Math.Max(yr + groupingReference, 1) + FirstYear - 1, varname, trd)
                                            End Using
                                        End If
                                    End If
                                Next

                                gGroupTot = 0

                            End If
                        End If
                    End If

                    ' Advances to the next line. Every branch above ends here, skipped and ignored
                    ' entries included.
                    line = [with].ReadLine

                Loop

            End Using
            End Using


        Catch ex As Exception
            ' A failure ends the read. Only the message is appended to ErrorSce.txt in the run
            ' folder, with no line text or variable name.
            Dim sw As StreamWriter = New StreamWriter(PutFdrvRun & "ErrorSce.txt", True)

            sw.WriteLine(ex.Message)

            sw.Close()
        End Try

    End Sub


End Module
