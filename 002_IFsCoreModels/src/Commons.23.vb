' Overlays time-series values from the working scenario file or a supplemental data file onto
' per-variable dataframes in IFsResults. It also writes bilateral values for default-valued
' parameters into the dyadic SQLite database. The file is scanned once per step from StartYear to
' TMax. Each line names a variable, gives one to three dimension items (as positions, list names,
' two-field names or groups found through gLoadCountries), then its values. Group lines are split
' over members by the aggregation rule or interpolated toward a common target from base-run frames
' loaded lazily. Module state gGroupTot carries a found group into that line's writes, and the
' code zeroes it again after them.
Imports System.Data.Common
Imports System.IO
Imports Microsoft.EntityFrameworkCore
Imports IFs.Data

Partial Public Module Commons

    ''' <summary>
    ''' Reads pre-results from IFsPreResults, including GDP, POP and any frame named through
    ''' IFsAggRules, and adds or updates one frame per matched variable in IFsResults. Steps run
    ''' from StartYear to TMax, and step k stands for calendar year k + FirstYear - 1. Parameters
    ''' found only in the dyadic default table never enter IFsResults; their values go to that
    ''' database instead.
    ''' </summary>
    Public Sub ProcessTimeSeries(ByVal SensitivityNumber As Short, ByVal StartYear As Short, ByVal context As IContext, ByRef IFsPreResults As Dictionary(Of String, IDataframe), ByRef IFsResults As Dictionary(Of String, Dataframe))

        ' FindCommonTargetVars fills lcongrpidx, lcongrpval and sYr. The group code then uses them
        ' as the step at which the target is reached, the target value, and the first step of the
        ' interpolation window.
        Dim lcongrpidx As Integer
        Dim lcongrpval As Single
        Dim sYr As Integer
        Dim tempfirstcountry As String
        Dim firstcountry As String
        Dim lastval As Single
        Dim bOKCty As Boolean
        Dim aggRule As String
        Dim grpVal As Single
        Dim gdp As Single
        Dim dim2dim3totidx As Integer
        Dim grpVal2 As Single
        Dim gdp2 As Single
        Dim aggRule2 As String
        Dim grpVal3 As Single
        Dim gdp3 As Single
        Dim aggType As String
        ' geometricVals is resized to gGroupTot on each window step and filled from index 1, one
        ' base-run value per group member in gCountryGroupIdx order; index 0 is not filled.
        Dim geometricVals As Single()
        Dim pDim1 As Short
        Dim pDim2 As Short
        Dim pDim3 As Short
        Dim bCommonTarget As Boolean
        Dim currencyconv As Single
        Dim savestr As String
        Dim lconidx As Integer
        Dim msg As String
        Dim aline As String
        Dim datVarName As String
        Dim fields As String()
        Dim cntry As String
        Dim tempsecondcountry As String
        Dim tempthirdcountry As String
        Dim lineStartIdx As Integer
        Dim cntryIdx As Integer
        Dim firstyr As Integer
        Dim dim2Diff As Integer
        Dim dim3Diff As Integer
        Dim dim4Diff As Integer
        Dim procval As Single
        Dim variable As IVariable
        ' gf holds the pre-result frame chosen by the variable's aggregation rule and is handed to
        ' getGroupValue and getGroupXGroupValue. It stays Nothing when the rule is missing or maps
        ' to no pre-result.
        Dim gf As IDataframe = Nothing

        ' Any failure inside, from non-numeric text in CSng to a missing dictionary key or file,
        ' jumps to the Catch at the end, which logs the message and returns. Frames already
        ' written stay in IFsResults, so a partial overlay is possible.
        Try
            ' Process Time Series (.dat) files if present. This will overwrite any sector data loaded from .sce or .scf files

            Dim idx As Integer
            Dim idx1 As Integer
            Dim dim2 As Short
            Dim dim3 As Short
            Dim dim4 As Short
            Dim dim1endidx As Short
            Dim cntry12 As String
            Dim cntryIdx2 As Integer
            Dim pcountry As String
            Dim cntryIdx3 As Integer
            Dim dimId As Integer
            Dim grpLoop As Integer
            Dim TMax As Short
            Dim filename As String
            ' ddoc maps each default-valued parameter name to its default. A name found here but
            ' not in context.VariableNames takes the dyadic branch, and group lines there measure
            ' their deviation from this default.
            Dim ddoc As Dictionary(Of String, Single)
            ' thirdDimIds records the dimension id of the third index for parameters whose Dim3 is
            ' positive. Parameters absent from it are read with two identifiers, the others with
            ' three.
            Dim thirdDimIds As Dictionary(Of String, Integer)
            ' dframes caches one base-run frame per variable name, so common-target lines read
            ' IFsBase.run.db only on a window's first step and reuse the frame on later steps and
            ' lines.
            Dim dframes As Dictionary(Of String, IDataframe)
            Dim svc As IStorageService
            Dim store As IStorage
            Dim previousDatavarname As String
            Dim bPV As Boolean = False

            ' TMax counts the years from the context's first to last year inclusive. With
            ' FirstYear 10 and LastYear 19 it is 10, and step 3 maps to calendar year 12 through
            ' year + FirstYear - 1.
            TMax = CShort(context.LastYear - context.FirstYear + 1)

            If Scenarioflag Then
                filename = PutFdrvRun & "working.run"
            Else
                filename = PutFdrvRun & context.ActiveBase
            End If

            ddoc = New Dictionary(Of String, Single)
            thirdDimIds = New Dictionary(Of String, Integer)

            Dim ifs_sqlite_conn As DbConnection

            ' Read all default values and populate the code dictionary for them. These will not be setable via dyadic querying.
            '
            If File.Exists(PutFdrvRun & "IFsForDyadicWork.db") Then
                ' The default-parameter table is read only when the dyadic work database exists in
                ' the run folder. Without it, ddoc and thirdDimIds stay empty and no line takes
                ' the dyadic branch.
                Using db As New IFsForDyadicContext()
                    ifs_sqlite_conn = db.Database.GetDbConnection()
                    If ifs_sqlite_conn.State = ConnectionState.Closed Then ifs_sqlite_conn.Open()
                    Using cmd As DbCommand = ifs_sqlite_conn.CreateCommand()
                        cmd.CommandText = "PRAGMA foreign_keys = OFF;" & vbCrLf &
                            "                        PRAGMA ignore_check_constraints = ON;" & vbCrLf &
                            "                        PRAGMA journal_mode = MEMORY;" & vbCrLf &
                            "                        PRAGMA synchronous = OFF;"
                        cmd.ExecuteNonQuery()
                    End Using
                    ' With automatic transactions, automatic change detection and lazy loading
                    ' off, the rows enumerated below come back without EF scanning them for
                    ' changes or loading navigation properties on access.
                    db.Database.AutoTransactionsEnabled = False
                    db.ChangeTracker.AutoDetectChangesEnabled = False
                    db.ChangeTracker.LazyLoadingEnabled = False

                    ' Each ParameterName is added once. A duplicate name makes Dictionary.Add
                    ' throw, which jumps to the Catch and ends the whole method before any time
                    ' series is read.
                    For Each pd As ParametersDefault In db.ParametersDefault
                        ddoc.Add(pd.ParameterName, pd.DefaultValue)
                        ' Only a Dim3 that is present and above zero marks a three-index
                        ' parameter; null or zero leaves the parameter on the two-index path.
                        If pd.Dim3.HasValue Then
                            If pd.Dim3 > 0 Then
                                thirdDimIds.Add(pd.ParameterName, CInt(pd.Dim3))
                            End If
                        End If
                    Next
                End Using
            End If

            ' Need dictionary of dataframes for lazily loading dyadic variables/dataframes
            '
            dframes = New Dictionary(Of String, IDataframe)

            ' Create a storage object for lazy loading the dyadic data when needed.
            ' It will only read a variable once and then cache it in the dictionary.
            '
            svc = New StorageService(Nothing, "IFsBase.run.db")
            ' The base-run store is opened once before the step loop, so LoadDataframe calls from
            ' any step and any line go through the same open store.
            store = svc.Open(False, Nothing)
            ' The base run is released after the last step, so its connection closes and
            ' leaves no write-ahead log beside IFsBase.run.db.
            Using store

            ' One full pass over the input file is made per step. Each pass writes only the cells
            ' of its own calendar year, except that the StartYear pass also creates or seeds the
            ' frames that later passes write into.
            For year As Integer = StartYear To TMax

                Dim bPercentage As Boolean = False

                ' Scenario runs read Working.sce from ScenarioFileDir. Base runs read the
                ' supplemental file from the context's data directory, and choose the historic one
                ' in HistoricMode.
                If Scenarioflag Then
                    filename = ScenarioFileDir & "Working.sce"
                Else
                    If context.HistoricMode Then
                        filename = context.DataFileDir & SupplementalHistoricDataFile
                    Else
                        filename = context.DataFileDir & SupplementalDataFile
                    End If
                End If

                previousDatavarname = ""

                ' The reader is recreated for every step, so each step parses the whole file from
                ' its first line. The Using block closes it even when an exception leaves the
                ' pass.
                Using reader As StreamReader = New StreamReader(filename)

                    ' ReadLine returns Nothing at the end of the stream. The loop test compares
                    ' with =, which for VB strings treats an empty line as equal to Nothing, so
                    ' the first blank line ends the pass just as the end of the file does.
                    aline = reader.ReadLine

                    ' Read across records. Look for the beginning of the next sector (time series name) or
                    ' a blank line to signal the end of the file.
                    '
                    Do Until aline = Nothing

                        Dim isLastLine As Boolean = False

                        ' The two layouts differ. Scenario lines carry the variable name in the
                        ' second field and values from the third. Supplemental lines carry the
                        ' name in the first field and values from the second. lineStartIdx records
                        ' the first field after the name.
                        If Scenarioflag Then
                            fields = aline.Split(CChar(","))
                            datVarName = fields(1).Replace("""", "")
                            lineStartIdx = 2
                            ' A START name ends the scenario pass, so records after it are never
                            ' read.
                            If datVarName = "START" Then Exit Do
                        Else
                            fields = aline.Split(CChar(","))
                            datVarName = fields(0).Replace("""", "")
                            lineStartIdx = 1
                            ' An empty first field, such as a line of bare commas, also ends the
                            ' pass in supplemental mode.
                            If datVarName = "" Then
                                Exit Do
                            End If

                            ' Lines named COMMENT in any letter case are skipped. For each
                            ' following line the name is taken from its second field, and the loop
                            ' stops at the first name that is not COMMENT; lineStartIdx stays at 1
                            ' for that line.
                            Do Until datVarName.ToUpper <> "COMMENT"
                                aline = reader.ReadLine
                                fields = aline.Split(CChar(","))
                                datVarName = fields(1).Replace("""", "")
                            Loop

                        End If

                        ' A name matches if the variable list holds it exactly, in upper case or
                        ' in lower case. Any other name either goes to the default-parameter
                        ' branch or matches neither, and its line is passed over.
                        If context.VariableNames.Contains(datVarName) _
                            Or context.VariableNames.Contains(datVarName.ToUpper) _
                            Or context.VariableNames.Contains(datVarName.ToLower) Then

                            ' =====================================  Start of Time Series Processing  =====================================

                            idx = aline.IndexOf(datVarName)
                            ' Text before the name is cut off and the name field removed, so aline
                            ' starts at the identifier fields. From here fields stays as split
                            ' from the original line and lineStartIdx walks it, while aline loses
                            ' each identifier as it is consumed. The remainder then starts at the
                            ' value fields that ParseLine and FindCommonTargetVars are given.
                            aline = aline.Substring(idx)

                            aline = aline.Replace(datVarName & ",", "")
                            ' These literal tag tokens are removed wherever they occur in the
                            ' remainder; fields is not affected, so lineStartIdx positions are
                            ' unchanged.
                            aline = aline.Replace("CUSTOM,", "")
                            aline = aline.Replace("MEDIUM,", "")
                            aline = aline.Replace("HIGH0010,", "")
                            aline = aline.Replace("LOW0010,", "")
                            aline = aline.Replace("LOW0020,", "")

                            ' The name is normalised to the form present in VariableNames: kept if
                            ' exact, else upper case, else lower case. GetVariable and the
                            ' IFsResults key then use that form.
                            If context.VariableNames.Contains(datVarName) = False Then datVarName = datVarName.ToUpper
                            If context.VariableNames.Contains(datVarName) = False Then datVarName = datVarName.ToLower
                            variable = context.GetVariable(datVarName)

                            ' The aggregation rule picks the frame used for group values. GDP and
                            ' POP index IFsPreResults directly, so a missing GDP or POP pre-result
                            ' raises KeyNotFoundException and ends processing. Other rules are
                            ' looked up in IFsAggRules and used only when the mapped name exists
                            ' in IFsPreResults.
                            If variable.Aggregation Is Nothing Then
                                gf = Nothing
                            Else
                                Select Case variable.Aggregation
                                    Case "GDP"
                                        gf = IFsPreResults("GDP")

                                    Case "POP"
                                        gf = IFsPreResults("POP")

                                    Case Else
                                        If IFsAggRules.ContainsKey(variable.Aggregation) AndAlso
                                            IFsPreResults.ContainsKey(IFsAggRules(variable.Aggregation)) Then

                                            gf = IFsPreResults(IFsAggRules(variable.Aggregation))

                                        Else
                                            gf = Nothing
                                        End If

                                End Select
                            End If

                            ' The result frame is set up only on the StartYear pass and only if no
                            ' earlier call or line created it. Since the same file is reread on
                            ' each pass, every variable met later already has its frame. A name
                            ' listed twice keeps the frame from its first entry, and the second
                            ' entry's values overwrite its cells.
                            If year = StartYear And Not IFsResults.ContainsKey(datVarName) Then

                                If IFsPreResults.ContainsKey(datVarName) Then
                                    ' numOfIdxs is the product of the bucket counts of the
                                    ' variable's second to fourth dimensions, the number of cells
                                    ' in one year. With dimensions of 5 and 3 buckets it is 15.
                                    Dim numOfIdxs As Integer = 1
                                    Dim numOfDims As Integer = variable.Dimensions.Count

                                    If numOfDims >= 2 Then
                                        pDim1 = CShort(context.GetDimension(variable.Dimensions(1)).Buckets.Count)
                                        numOfIdxs *= pDim1
                                    End If

                                    If numOfDims >= 3 Then
                                        pDim2 = CShort(context.GetDimension(variable.Dimensions(2)).Buckets.Count)
                                        numOfIdxs *= pDim2
                                    End If

                                    If numOfDims >= 4 Then
                                        pDim3 = CShort(context.GetDimension(variable.Dimensions(3)).Buckets.Count)
                                        numOfIdxs *= pDim3
                                    End If

                                    ' A pre-result with more rows than one year's cells is taken
                                    ' over as the result frame; DirectCast throws if it is not a
                                    ' Dataframe, and the Catch then ends processing. Otherwise a
                                    ' fresh frame covering context.FirstYear to context.LastYear
                                    ' is built with 0.0F and only the first-year cells are copied
                                    ' over.
                                    If IFsPreResults(datVarName).RowCount > numOfIdxs Then
                                        IFsResults.Add(datVarName, DirectCast(IFsPreResults(datVarName), Dataframe))
                                    Else
                                        IFsResults.Add(datVarName, Dataframe.Create(datVarName, context, context.FirstYear, context.LastYear, 0.0F))

                                        ' An empty pre-result leaves the fresh frame exactly as
                                        ' created.
                                        If IFsPreResults(datVarName).RowCount > 0 Then

                                            Dim idx_ As Integer

                                            Select Case numOfDims
                                                Case 1

                                                    ' Each copy addresses calendar year FirstYear, with
                                                    ' position 0 and size 1 passed for dimensions the
                                                    ' variable lacks. The nested loops visit every
                                                    ' combination of positions from 1 to each bucket
                                                    ' count.
                                                    idx_ = getDataFrameIdxFromDims(FirstYear, FirstYear, 0, 1, 0, 1, 0, 1)
                                                    IFsResults(datVarName)(idx_) = IFsPreResults(datVarName)(idx_)

                                                Case 2
                                                    For i1 As Short = 1 To pDim1
                                                        idx_ = getDataFrameIdxFromDims(FirstYear, FirstYear, i1, pDim1, 0, 1, 0, 1)
                                                        IFsResults(datVarName)(idx_) = IFsPreResults(datVarName)(idx_)
                                                    Next

                                                Case 3
                                                    For i1 As Short = 1 To pDim1
                                                        For i2 As Short = 1 To pDim2
                                                            idx_ = getDataFrameIdxFromDims(FirstYear, FirstYear, i1, pDim1, i2, pDim2, 0, 1)
                                                            IFsResults(datVarName)(idx_) = IFsPreResults(datVarName)(idx_)
                                                        Next
                                                    Next

                                                Case 4
                                                    For i1 As Short = 1 To pDim1
                                                        For i2 As Short = 1 To pDim2
                                                            For i3 As Short = 1 To pDim3
                                                                idx_ = getDataFrameIdxFromDims(FirstYear, FirstYear, i1, pDim1, i2, pDim2, i3, pDim3)
                                                                IFsResults(datVarName)(idx_) = IFsPreResults(datVarName)(idx_)
                                                            Next
                                                        Next
                                                    Next

                                            End Select

                                        End If
                                    End If

                                Else
                                    IFsResults.Add(datVarName, Dataframe.Create(datVarName, context, context.FirstYear, context.LastYear, 0.0F))
                                End If

                            End If

                            ' #0. One-dimensional variables. e.g. MEDT
                            ' =======================================
                            If variable.Dimensions.Count = 1 Then

                                ' The value field may carry a suffix after a colon, and only the
                                ' part before it is converted, so "3.5:2" gives 3.5. CSng follows
                                ' the current culture and throws on non-numeric text, which ends
                                ' processing through the Catch.
                                If fields(lineStartIdx).Replace("""", "").Contains(":") Then
                                    procval = CSng(fields(lineStartIdx).Replace("""", "").
                                                    Substring(0, fields(lineStartIdx).
                                                    Replace("""", "").IndexOf(":")))
                                Else
                                    procval = CSng(fields(lineStartIdx).Replace("""", ""))
                                End If

                                ' For investment variables after step 1, ParseLine is handed the
                                ' remainder, the step and TMax along with procval, and the cell
                                ' gets whatever procval holds afterwards. Other one-dimensional
                                ' variables write the first value field on every step.
                                If variable.Type = VariableType.Investment And year > 1 Then
                                    ParseLine(aline, year, TMax, procval)
                                End If

                                ' A one-dimensional frame has a single cell per year, addressed by
                                ' the step's calendar year alone.
                                IFsResults(datVarName)(getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, 0, 1, 0, 1, 0, 1)) = procval

                            ElseIf variable.Dimensions.Count = 2 Then

                                ' #1. Two-dimensional variables
                                ' =============================
                                dim2 = CShort(context.GetDimension(variable.Dimensions(1)).Buckets.Count)

                                ' The first dimension may be on the same or following line as the variable name.
                                cntry = fields(lineStartIdx).Replace("""", "").Trim()
                                ' lineStartIdx now points past the first identifier, at the value
                                ' field unless the name turns out to span two fields.
                                lineStartIdx += 1

                                ' A non-numeric first identifier is a name to resolve against the
                                ' list of the variable's second dimension. A numeric one is used
                                ' as the position directly.
                                If Int32.TryParse(cntry, cntryIdx) = False Then

                                    ' An item that begins with a quote sign had a comma in its name and was enclosed in quotes.
                                    If aline.Substring(0, 1) = """" Then
                                        ' A quoted name may hold a comma that Split cut into two
                                        ' fields. The closing quote is searched from position 1,
                                        ' so idx1 is the name's length. For the text "A, B",7 the
                                        ' closing quote is at 5, idx1 is 4 and cntry becomes A, B.
                                        ' The extra increment skips the name's second half, so
                                        ' lineStartIdx lands on 7.
                                        idx1 = aline.IndexOf("""", 1) - 1
                                        cntry = aline.Substring(1, idx1)
                                        If cntry.IndexOf(",") >= 0 Then
                                            lineStartIdx += 1
                                        End If
                                    ElseIf aline.IndexOf("Congo, Dem. Republic of the") = 0 Then
                                        cntry = "Congo, Dem. Republic of the"
                                        lineStartIdx += 1
                                    End If
                                    ' The name followed by a comma is removed in three spellings:
                                    ' quoted, plain, and with a space before the comma.
                                    aline = aline.Replace("""" & cntry & """,", "")
                                    aline = aline.Replace(cntry & ",", "")
                                    aline = aline.Replace(cntry & " ,", "")

                                    ' firstyr holds the dimension id of the second dimension, used
                                    ' as the first GRPS index, and dim2Diff holds its bucket
                                    ' count, which bounds the name search.
                                    firstyr = variable.Dimensions(1)
                                    dim2Diff = context.GetDimension(firstyr).Buckets.Count
                                    tempfirstcountry = cntry

                                    bOKCty = True

                                    ' Names are compared without regard to letter case against
                                    ' GRPS entries from 1 to the bucket count, and the first match
                                    ' gives the position.
                                    For grpIdx As Integer = 1 To dim2Diff
                                        ' Process Total here first.
                                        If tempfirstcountry = "Total" And Not GRPS(firstyr, dim2Diff) = "Total" Then
                                            cntryIdx = 1
                                            Exit For
                                        ElseIf tempfirstcountry.ToUpper() = GRPS(firstyr, grpIdx).ToUpper() Then
                                            cntryIdx = grpIdx
                                            Exit For
                                        Else
                                            ' A list entry containing a comma is tried by its part
                                            ' before the comma. On a match, the next field is
                                            ' joined with a comma and space and compared in full.
                                            ' If the full name does not match, the join is undone
                                            ' and lineStartIdx stepped back, so that field is
                                            ' still read as the value.
                                            If GRPS(firstyr, grpIdx).Contains(",") Then
                                                If tempfirstcountry.ToUpper = GRPS(firstyr, grpIdx).Substring(
                                                            0, GRPS(firstyr, grpIdx).IndexOf(",")).ToUpper Then

                                                    cntry = fields(lineStartIdx).Replace("""", "").Trim()
                                                    lineStartIdx += 1
                                                    tempfirstcountry = tempfirstcountry & ", " & cntry

                                                    If tempfirstcountry.ToUpper = GRPS(firstyr, grpIdx).ToUpper Then
                                                        aline = aline.Replace("""" & tempfirstcountry & """,", "")
                                                        aline = aline.Replace(""" " & cntry & """,", "")
                                                        aline = aline.Replace(cntry & ",", "")
                                                        cntryIdx = grpIdx
                                                        Exit For
                                                    Else
                                                        tempfirstcountry = tempfirstcountry.Replace(", " & cntry, "")
                                                        lineStartIdx -= 1
                                                    End If
                                                End If

                                            End If

                                        End If

                                        ' Reaching the last entry without a match hands the name
                                        ' to gLoadCountries. When a group comes back, cntryIdx is
                                        ' set to its first member and its text form put in cntry,
                                        ' so the parse check below succeeds.
                                        If grpIdx >= dim2Diff Then

                                            gLoadCountries(tempfirstcountry)

                                            ' The input name is a group in IFs if gGroupTot > 0
                                            If gGroupTot > 0 Then
                                                ' The IFs Group country list is stored in gCountryGroupIdx after gLoadCountries is called.
                                                cntryIdx = gCountryGroupIdx(1)
                                                cntry = cntryIdx.ToString
                                            End If

                                            ' When neither a position nor a group came out, cntry
                                            ' still holds the name and fails to parse. bOKCty is
                                            ' then cleared, and this line writes nothing. The
                                            ' message is printed only on step 1 with bShowMsg set.
                                            If Not Integer.TryParse(cntry, cntryIdx) Then
                                                msg = tempfirstcountry & " not found among valid dimensions."
                                                msg = msg & "  Will skip .dat entry but continue processing file."
                                                bOKCty = False
                                                If year = 1 And bShowMsg Then Debug.Print(msg)
                                            End If
                                        End If
                                    Next

                                Else
                                    ' A numeric position is taken as given. Leading blanks are
                                    ' removed from the remainder, then the index and its comma, so
                                    ' "  12,3.5" becomes "12,3.5" and then "3.5".
                                    bOKCty = True
                                    tempfirstcountry = cntry
                                    ' Remove the leading blanks and the index from the line.
                                    Do Until aline.Substring(0, 1) <> " "
                                        aline = aline.Substring(1)
                                    Loop
                                    aline = aline.Substring(cntry.Length + 1)
                                End If

                                If bOKCty = True Then

                                    ' procval starts as the first value field, with any colon
                                    ' suffix dropped as in the one-dimensional case.
                                    If fields(lineStartIdx).Replace("""", "").Contains(":") Then
                                        procval = CSng(fields(lineStartIdx).Replace("""", "").
                                                       Substring(0, fields(lineStartIdx).
                                                       Replace("""", "").IndexOf(":")))
                                    Else
                                        procval = CSng(fields(lineStartIdx).Replace("""", ""))
                                    End If

                                    ' Group dimension processing: the group value read from the file is allocated back
                                    ' to the countries of the group.
                                    If gGroupTot > 0 Then
                                        ' A common-target variable spreads a group line by moving
                                        ' each member from its base-run value toward the file
                                        ' value over a window of steps, instead of scaling or
                                        ' shifting the current results.
                                        bCommonTarget = variable.CommonTarget.GetValueOrDefault()
                                        If bCommonTarget Then
                                            currencyconv = 1.0F
                                            If variable.Currency <> Nothing Then
                                                If variable.Currency.ToUpper = "TRUE" Then currencyconv = CurrencyVal
                                            End If

                                            ' FindCommonTargetVars is given the remainder after
                                            ' the identifiers and fills the target step, the
                                            ' target value and the start step.
                                            FindCommonTargetVars(lcongrpidx, lcongrpval, sYr, aline)

                                            ' Interpolation applies only on steps from sYr up to,
                                            ' but not including, lcongrpidx. The base-run frame is
                                            ' loaded at the window's first step and cached. On
                                            ' each window step, every member's base value for that
                                            ' calendar year is read from it again.
                                            If year >= sYr And year < lcongrpidx Then
                                                If year = sYr Then
                                                    If Not dframes.ContainsKey(datVarName) Then
                                                        dframes.Add(datVarName, store.LoadDataframe(datVarName))
                                                    End If
                                                End If

                                                ReDim geometricVals(gGroupTot)
                                                For countryGroupIdx As Integer = 1 To gGroupTot
                                                    geometricVals(countryGroupIdx) = getSingleValue(variable, dframes(datVarName), CShort(year + FirstYear - 1),
                                                                    context, CShort(gCountryGroupIdx(countryGroupIdx)), 0, 0)
                                                Next
                                            End If
                                        End If

                                        ' For a group line, ParseLine runs after step 1 whatever
                                        ' the variable type, replacing procval before the value is
                                        ' split among members.
                                        If year > 1 Then
                                            ParseLine(aline, year, TMax, procval)
                                        End If

                                        If Not bCommonTarget Then

                                            ' grpVal is the group's current value in the results,
                                            ' obtained from getGroupValue with the aggregation
                                            ' frame gf. It is 0 when the variable had no
                                            ' pre-result. A NONE or empty rule only prints a
                                            ' warning on the StartYear pass.
                                            If IFsPreResults.ContainsKey(datVarName) Then
                                                If (UCase(variable.Aggregation) = "NONE" Or variable.Aggregation = "") And year = StartYear Then Debug.Print("The aggregation rule for " & variable.Name & " is """ & variable.Aggregation & """. There could be problems setting parameters for groups.")
                                                grpVal = getGroupValue(variable, IFsResults(datVarName), CShort(year + FirstYear - 1), context, gf, 0, 0)
                                            Else
                                                grpVal = 0
                                            End If

                                            aggRule = variable.Aggregation

                                            ' Under SUM, gdp is a factor: procval 120 over grpVal
                                            ' 80 gives 1.5, and each member is multiplied by it,
                                            ' keeping members' shares. With grpVal 0 it is an even
                                            ' share: 120 over 4 members gives 30, added to each.
                                            ' Under any other rule gdp is a shift: procval 50
                                            ' minus grpVal 40 adds 10 to every member.
                                            If aggRule = "SUM" Then
                                                If grpVal = 0.0 Then
                                                    gdp = procval / gGroupTot
                                                Else
                                                    gdp = procval / grpVal
                                                End If
                                            Else
                                                gdp = procval - grpVal
                                            End If
                                        End If

                                        ' Each member's cell is addressed by putting its position
                                        ' from gCountryGroupIdx in the first dimension, for the
                                        ' step's calendar year.
                                        For countryGroupIdx As Integer = 1 To gGroupTot
                                            lconidx = gCountryGroupIdx(countryGroupIdx)
                                            idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(lconidx), dim2, 0, 1, 0, 1)
                                            If bCommonTarget Then
                                                If year < lcongrpidx Then
                                                    ' Worked example: sYr 5, lcongrpidx 10, base value
                                                    ' 2, target 12. The divisor is 6, so step 5 writes 2
                                                    ' + 10/6 = 3.67 and step 9 writes 2 + 50/6 = 10.33.
                                                    ' Steps before 5 keep their values.
                                                    If year >= sYr Then
                                                        ' (targetValue - baseValue) / number of steps to the target * actual step number
                                                        IFsResults(datVarName).Item(idx) = geometricVals(countryGroupIdx) +
                                                                         (lcongrpval - geometricVals(countryGroupIdx)) / (lcongrpidx - sYr + 1) * (year - sYr + 1)
                                                    End If
                                                Else
                                                    ' From the target step on, every member gets the
                                                    ' file value unchanged.
                                                    IFsResults(datVarName).Item(idx) = procval
                                                End If
                                            Else
                                                If datVarName = "gdprext" And procval = -100.0F Then     ' preserve missing data marker
                                                    IFsResults(datVarName).Item(idx) = -100.0F
                                                ElseIf aggRule = "SUM" And grpVal <> 0 Then
                                                    IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) * gdp
                                                Else
                                                    IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) + gdp
                                                End If

                                                ' The adjusted member value is held within the
                                                ' variable's Max and Min.
                                                If IFsResults(datVarName).Item(idx) > variable.Max Then
                                                    IFsResults(datVarName).Item(idx) = CSng(variable.Max)
                                                ElseIf IFsResults(datVarName).Item(idx) < variable.Min Then
                                                    IFsResults(datVarName).Item(idx) = CSng(variable.Min)
                                                End If
                                            End If

                                        Next

                                    End If

                                    ' Investment variables on a single position read the step's
                                    ' value here. Group lines already called ParseLine above, so
                                    ' this call is limited to gGroupTot 0.
                                    If variable.Type = VariableType.Investment And year > 1 Then
                                        If gGroupTot = 0 Then
                                            ParseLine(aline, year, TMax, procval)
                                        End If
                                    End If

                                    ' There will always be a "total" dimension and it is not represented in the data file
                                    dim2Diff = dim2 + 1

                                    ' Position dim2 + 1 is the total position, and its value is
                                    ' copied to every real position for the step. With 3 buckets,
                                    ' index 4 writes positions 1, 2 and 3.
                                    If cntryIdx = dim2Diff Then

                                        For kk As Integer = 1 To dim2Diff - 1
                                            idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(kk), dim2, 0, 1, 0, 1)
                                            IFsResults(datVarName).Item(idx) = procval
                                        Next

                                    Else
                                        ' A single position is written only when no group was
                                        ' resolved. Group members were already set in the member
                                        ' loop above.
                                        If gGroupTot = 0 Then

                                            idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(cntryIdx), dim2, 0, 1, 0, 1)

                                            IFsResults(datVarName).Item(idx) = procval

                                            ' A Total name resolved to position 1 also copies the
                                            ' value to positions 2 through the bucket count.
                                            If cntryIdx = 1 And tempfirstcountry = "Total" Then
                                                For stridx As Integer = 2 To dim2Diff - 1
                                                    idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(stridx), dim2, 0, 1, 0, 1)
                                                    IFsResults(datVarName).Item(idx) = procval
                                                Next
                                            End If
                                        End If

                                        ' gGroupTot is module-level state that the next line
                                        ' tests, so it is cleared once this line is written.
                                        gGroupTot = 0

                                    End If
                                End If

                            ElseIf variable.Dimensions.Count = 3 Then

                                ' #2. Three-dimensional variables. e.g. MEDE
                                ' ===========================================
                                dim2 = CShort(context.GetDimension(variable.Dimensions(1)).Buckets.Count)
                                ' Three-dimensional variables read two identifiers. The first is
                                ' matched against the list of the second dimension, sized dim2.
                                ' The second is matched against the list of the third dimension,
                                ' sized dim3.
                                dim3 = CShort(context.GetDimension(variable.Dimensions(2)).Buckets.Count)

                                dim1endidx = dim2

                                ' Both identifiers are read up front. lineStartIdx then points at
                                ' the value field unless a name turns out to span two fields.
                                cntry = fields(lineStartIdx).Replace("""", "").Trim()
                                lineStartIdx += 1
                                cntry12 = fields(lineStartIdx).Replace("""", "").Trim()
                                lineStartIdx += 1

                                ' The two halves of Congo, Dem. Republic of the are rejoined, and
                                ' the following field becomes the second identifier.
                                If cntry = "Congo" And cntry12 = "Dem. Republic of the" Then
                                    cntry = "Congo, Dem. Republic of the"
                                    cntry12 = fields(lineStartIdx).Replace("""", "").Trim()
                                    lineStartIdx += 1
                                End If

                                ' A named first identifier is passed to ReplaceFirst in its quoted
                                ' and then its plain form, each followed by a comma, before the
                                ' lookup.
                                If Int32.TryParse(cntry, cntryIdx) = False Then
                                    aline = ReplaceFirst(aline, """" & cntry & """,", "")
                                    aline = ReplaceFirst(aline, cntry & ",", "")
                                    firstcountry = cntry

                                    ' If the text in the column isn't the index number then
                                    ' 1. Compare the name to the country list names.
                                    ' 2. If the name is a match the index number is the row index number of the matching name.
                                    ' 3. If the name is for a pair of countries and the first of the pair matches, compare a combined name
                                    '    to the list.
                                    ' 4. If still not found it may be a group.
                                    For grpIdx As Integer = 1 To dim2
                                        ' A Total first identifier maps to position 1 when the
                                        ' list has no Total entry of its own, and is spread across
                                        ' the dimension later.
                                        If firstcountry = "Total" And Not GRPS(variable.Dimensions(1), dim2) = "Total" Then
                                            cntry = "1"
                                            cntryIdx = 1
                                            Exit For
                                        ElseIf firstcountry.ToUpper() = GRPS(variable.Dimensions(1), grpIdx).ToUpper() Then
                                            cntry = grpIdx.ToString
                                            cntryIdx = grpIdx
                                            Exit For
                                        Else
                                            If GRPS(variable.Dimensions(1), grpIdx).Contains(",") Then
                                                If firstcountry.ToUpper = GRPS(variable.Dimensions(1), grpIdx).Substring(
                                                        0, GRPS(variable.Dimensions(1), grpIdx).IndexOf(",")).ToUpper Then

                                                    ' If the first identifier equals the part before a
                                                    ' comma in a list entry, the second field is joined
                                                    ' to it and the third field is read as a candidate
                                                    ' second identifier. For fields A, B, C and the
                                                    ' entry A, B, a full match gives the position of A,
                                                    ' B and second identifier C. Otherwise the join is
                                                    ' undone and lineStartIdx stepped back.
                                                    cntry = fields(lineStartIdx).Replace("""", "").Trim()
                                                    lineStartIdx += 1
                                                    Do Until aline.Substring(0, 1) <> " "
                                                        aline = aline.Substring(1)
                                                    Loop

                                                    firstcountry = firstcountry & ", " & cntry12

                                                    If firstcountry.ToUpper = GRPS(variable.Dimensions(1), grpIdx).ToUpper Then
                                                        aline = aline.Replace(cntry12 & ",", "")
                                                        aline = aline.Replace(""" " & cntry12 & """,", "")
                                                        cntry12 = cntry
                                                        cntry = grpIdx.ToString
                                                        cntryIdx = grpIdx
                                                        aline = aline.Replace("""" & firstcountry & """,", "")
                                                        Exit For
                                                    Else
                                                        firstcountry = firstcountry.Replace(", " & cntry12, "")
                                                        lineStartIdx -= 1
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' If still not found by end of the list, it may be a group - e.g., WORLD or Africa, etc.
                                        If grpIdx >= dim2 Then
                                            ' At the last entry the name is tried as a group. If
                                            ' it is none, the first two fields are joined and
                                            ' tried as a group, with the third field taking over
                                            ' as second identifier. A hit gives the first member's
                                            ' position; a miss leaves the joined name in cntry.
                                            gLoadCountries(firstcountry)

                                            If gGroupTot > 0 Then
                                                cntryIdx = gCountryGroupIdx(1)
                                                cntry = cntryIdx.ToString
                                            Else
                                                cntry = fields(lineStartIdx).Replace("""", "").Trim()
                                                lineStartIdx += 1
                                                Do Until aline.Substring(0, 1) <> " "
                                                    aline = aline.Substring(1)
                                                Loop
                                                aline = aline.Substring(cntry.Length + 1)
                                                firstcountry = firstcountry & ", " & cntry12
                                                cntry12 = cntry
                                                gLoadCountries(firstcountry)
                                                If gGroupTot > 0 Then
                                                    cntryIdx = gCountryGroupIdx(1)
                                                    cntry = cntryIdx.ToString
                                                Else
                                                    cntry = firstcountry
                                                End If
                                            End If

                                            ' A name that ends up neither a position nor a group
                                            ' is only reported, and only with bShowMsg set.
                                            If Not Integer.TryParse(cntry, cntryIdx) Then
                                                msg = firstcountry & " not found among valid dimensions."
                                                msg = msg & "  Will skip .dat entry."
                                                If bShowMsg Then Debug.Print(msg)
                                            End If

                                        End If

                                    Next

                                Else
                                    ' A numeric first identifier is used as the position and cut,
                                    ' after its leading blanks, from the front of the remainder.
                                    firstcountry = cntry
                                    Do Until aline.Substring(0, 1) <> " "
                                        aline = aline.Substring(1)
                                    Loop
                                    aline = aline.Substring(cntry.Length + 1)
                                End If

                                ' The second dimension. cntry12 contains the name or index for the second dimension.
                                dim2dim3totidx = dim3 + 1
                                ' The second identifier's text and comma are cut from the front of
                                ' the remainder. dim2dim3totidx now marks its total position, dim3
                                ' + 1.
                                Do Until aline.Substring(0, 1) <> " "
                                    aline = aline.Substring(1)
                                Loop
                                aline = aline.Substring(cntry12.Length + 1)

                                ' A named second identifier is resolved like the first: Total
                                ' rule, exact match, two-field names, then groups. A group hit
                                ' sets cntryIdx2 to its first member, while the member writes
                                ' below still vary the first dimension.
                                If Int32.TryParse(cntry12, cntryIdx2) = False Then

                                    tempsecondcountry = cntry12
                                    For grpIdx As Integer = 1 To dim3
                                        If tempsecondcountry = "Total" And Not GRPS(variable.Dimensions(2), dim3) = "Total" Then
                                            cntryIdx2 = 1
                                            cntry12 = "1"
                                            Exit For
                                        ElseIf tempsecondcountry.ToUpper() = GRPS(variable.Dimensions(2), grpIdx).ToUpper() Then
                                            cntryIdx2 = grpIdx
                                            cntry12 = cntryIdx2.ToString
                                            Exit For
                                        Else
                                            dimId = variable.Dimensions(2)
                                            ' Take two-name entries into account
                                            If GRPS(dimId, grpIdx).Contains(",") Then
                                                If tempsecondcountry.ToUpper = GRPS(dimId, grpIdx).Substring(
                                                        0, GRPS(dimId, grpIdx).IndexOf(",")).ToUpper Then

                                                    cntry12 = fields(lineStartIdx).Replace("""", "").Trim()
                                                    lineStartIdx += 1

                                                    tempsecondcountry = tempsecondcountry & ", " & cntry12

                                                    If tempsecondcountry.ToUpper = GRPS(dimId, grpIdx).ToUpper Then
                                                        cntryIdx2 = grpIdx
                                                        cntry12 = cntryIdx2.ToString
                                                        aline = aline.Replace("""" & tempsecondcountry & """,", "")
                                                        Exit For
                                                    Else
                                                        tempsecondcountry = tempsecondcountry.Replace(", " & cntry12, "")
                                                        lineStartIdx -= 1
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' Not found either. Must be a group.
                                        If grpIdx >= dim3 Then
                                            gLoadCountries(tempsecondcountry)

                                            If gGroupTot > 0 Then
                                                cntryIdx2 = gCountryGroupIdx(1)
                                                cntry12 = cntryIdx2.ToString
                                            Else
                                                msg = tempsecondcountry & " not found among valid dimensions."
                                                msg = msg & "  Will skip .dat entry but continue processing file."
                                                If bShowMsg Then Debug.Print(msg)
                                            End If
                                        End If
                                    Next

                                Else
                                    ' A numeric second identifier is turned back into its list
                                    ' name, so the Total checks and getGroupXGroupValue can
                                    ' compare names.
                                    cntryIdx2 = CInt(cntry12)
                                    tempsecondcountry = GRPS(variable.Dimensions(2), cntryIdx2)
                                End If

                                ' procval is again the first value field, with any colon suffix
                                ' dropped.
                                If fields(lineStartIdx).Replace("""", "").Contains(":") Then
                                    procval = CSng(fields(lineStartIdx).Replace("""", "").
                                                        Substring(0, fields(lineStartIdx).
                                                        Replace("""", "").IndexOf(":")))
                                Else
                                    procval = CSng(fields(lineStartIdx).Replace("""", ""))
                                End If

                                ' Saved for later use
                                savestr = aline

                                ' Investment variables read the step's value before any group
                                ' handling, and group lines call ParseLine again below.
                                If variable.Type = VariableType.Investment And year > 1 Then
                                    ParseLine(aline, year, TMax, procval)
                                End If

                                ' gGroupTot and gCountryGroupIdx hold what the last gLoadCountries
                                ' call on this line found, whether that call came from the first
                                ' or the second identifier.
                                If gGroupTot > 0 Then

                                    bCommonTarget = variable.CommonTarget.GetValueOrDefault()
                                    If bCommonTarget Then
                                        currencyconv = 1.0F
                                        If variable.Currency.ToUpper = "TRUE" Then currencyconv = CurrencyVal

                                        ' FindCommonTargetVars reads the saved remainder, the text
                                        ' after both identifiers.
                                        FindCommonTargetVars(lcongrpidx, lcongrpval, sYr, savestr)

                                        ' The window rule matches the two-dimensional case, but
                                        ' each member's base value is read at cntryIdx2 as well.
                                        If year >= sYr And year < lcongrpidx Then
                                            If year = sYr Then  ' get from the actual input file the geometric value
                                                If Not dframes.ContainsKey(datVarName) Then
                                                    dframes.Add(datVarName, store.LoadDataframe(datVarName))
                                                End If
                                            End If

                                            ReDim geometricVals(gGroupTot)
                                            For countryGroupIdx As Integer = 1 To gGroupTot
                                                geometricVals(countryGroupIdx) = getSingleValue(variable, dframes(datVarName), CShort(year + FirstYear - 1),
                                                                context, CShort(gCountryGroupIdx(countryGroupIdx)), CShort(cntryIdx2), 0)
                                            Next
                                        End If
                                    Else

                                        ' When the second dimension's id is 1, the same id the
                                        ' default-parameter branch passes to GRPS, both names go
                                        ' to getGroupXGroupValue. Otherwise the group value is
                                        ' taken at cntryIdx2 alone.
                                        If variable.Dimensions(2) = 1 Then
                                            grpVal2 = getGroupXGroupValue(variable, IFsResults(datVarName), CShort(year + FirstYear - 1), context, gf, firstcountry, tempsecondcountry, 0)
                                        Else
                                            If (UCase(variable.Aggregation) = "NONE" Or variable.Aggregation = "") And year = StartYear Then Debug.Print("The aggregation rule for " & variable.Name & " is """ & variable.Aggregation & """. There could be problems setting parameters for groups.")
                                            grpVal2 = getGroupValue(variable, IFsResults(datVarName), CShort(year + FirstYear - 1), context, gf, CShort(cntryIdx2), 0)
                                        End If
                                    End If

                                    ' After step 1, procval is replaced by the step's value before
                                    ' it is split over the group.
                                    If year > 1 Then ParseLine(aline, year, TMax, procval)

                                    If bCommonTarget Then
                                        ' Each member is written at its own first-dimension
                                        ' position and at cntryIdx2, under the same window rule as
                                        ' the two-dimensional case.
                                        For kk As Integer = 1 To gGroupTot
                                            lconidx = gCountryGroupIdx(kk)
                                            idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(lconidx), dim2, CShort(cntryIdx2), dim3, 0, 1)

                                            If year < lcongrpidx Then
                                                If year >= sYr Then         ' only for years in the window, not before sYr
                                                    IFsResults(datVarName).Item(idx) = geometricVals(kk) + (lcongrpval - geometricVals(kk)) /
                                                            (lcongrpidx - sYr + 1) * (year - sYr + 1)
                                                End If
                                            Else
                                                IFsResults(datVarName).Item(idx) = procval
                                            End If
                                        Next

                                    Else
                                        ' gdp2 follows the same rule as gdp: a factor under SUM,
                                        ' an even share when the group value is 0, and a shift
                                        ' otherwise.
                                        aggRule2 = variable.Aggregation
                                        If aggRule2 = "SUM" Then
                                            If grpVal2 = 0.0 Then
                                                gdp2 = procval / gGroupTot
                                            Else
                                                gdp2 = procval / grpVal2
                                            End If
                                        Else
                                            gdp2 = procval - grpVal2
                                        End If

                                        ' Nothing is adjusted here when the second identifier is
                                        ' the total position, which is handled further down, or
                                        ' when the adjustment is 0.
                                        If cntryIdx2 <> dim2dim3totidx And gdp2 <> 0 Then
                                            If variable.Dimensions(2) = 1 Then
                                                ' With the shared list id, both names and the
                                                ' adjustment go to UpdateGroupbyGroup, and the
                                                ' member loop is not used.
                                                UpdateGroupbyGroup(variable, IFsResults(datVarName),
                                                    CShort(year + FirstYear - 1), context, firstcountry, tempsecondcountry, 0, gdp2)
                                            Else
                                                For kk As Integer = 1 To gGroupTot
                                                    lconidx = gCountryGroupIdx(kk)
                                                    idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(lconidx), dim2, CShort(cntryIdx2), dim3, 0, 1)
                                                    ' Under SUM with a zero group value, each member is
                                                    ' set to the even share rather than added to:
                                                    ' procval 20 over 4 members sets each to 5.
                                                    If aggRule2 = "SUM" Then
                                                        If grpVal2 <> 0.0 Then
                                                            IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) * gdp2
                                                        Else
                                                            IFsResults(datVarName).Item(idx) = gdp2
                                                        End If
                                                    Else
                                                        IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) + gdp2
                                                        ' A Total second identifier under a shift rule
                                                        ' applies the same shift to positions 2 to dim3 of
                                                        ' each member.
                                                        If cntryIdx2 = 1 And tempsecondcountry = "Total" Then
                                                            For stridx As Integer = 2 To dim2dim3totidx - 1
                                                                idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(lconidx), dim2, CShort(stridx), dim3, 0, 1)
                                                                IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) + gdp2
                                                            Next
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                End If

                                ' There will always be a "total" dimension and it is not represented in the data file
                                dim2Diff = dim2 + 1
                                ' dim2Diff and dim3Diff are the total positions of the two
                                ' identifiers.
                                dim3Diff = dim3 + 1

                                ' A total first position writes procval to every first position at
                                ' cntryIdx2, whatever group was found.
                                If cntryIdx = dim2Diff Then

                                    For kk As Integer = 1 To dim2Diff - 1
                                        idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(kk), dim2, CShort(cntryIdx2), dim3, 0, 1)
                                        IFsResults(datVarName).Item(idx) = procval
                                    Next
                                    gGroupTot = 0

                                ElseIf cntryIdx2 = dim3Diff Then

                                    ' A total second position spreads across positions 1 to dim3
                                    ' at cntryIdx. Without a group each cell gets procval. With a
                                    ' group, cntryIdx is the first member and gets the factor or
                                    ' shift, and the loop below does the same for the remaining
                                    ' members.
                                    For kk As Integer = 1 To dim3Diff - 1
                                        idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(cntryIdx), dim2, CShort(kk), dim3, 0, 1)

                                        If gGroupTot = 0 Then
                                            IFsResults(datVarName).Item(idx) = procval
                                        ElseIf aggRule2 = "SUM" Then
                                            IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) * gdp2
                                        Else
                                            IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) + gdp2
                                        End If
                                    Next

                                    ' Members start at 2 because the first member, whose position
                                    ' is cntryIdx, was handled by the loop above.
                                    If gdp2 <> 0 Then
                                        ' Move to beginning of IFs Group countries
                                        For kk1 As Integer = 2 To gGroupTot
                                            lconidx = gCountryGroupIdx(kk1)
                                            For kk2 As Integer = 1 To dim3Diff - 1
                                                idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(lconidx), dim2, CShort(kk2), dim3, 0, 1)
                                                If aggRule2 = "SUM" Then
                                                    IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) * gdp2
                                                Else
                                                    IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) + gdp2
                                                End If
                                            Next
                                        Next
                                    End If
                                    gGroupTot = 0

                                Else
                                    ' Without a group, the one cell is written, and a Total
                                    ' identifier copies the value along its own dimension with the
                                    ' other index fixed. With both identifiers Total, only
                                    ' position 1 of each is filled in the other dimension, not
                                    ' every pair.
                                    If gGroupTot = 0 Then
                                        idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(cntryIdx), dim2, CShort(cntryIdx2), dim3, 0, 1)
                                        IFsResults(datVarName).Item(idx) = procval

                                        If cntryIdx2 = 1 And tempsecondcountry = "Total" Then
                                            For stridx As Integer = 2 To dim2dim3totidx - 1
                                                idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(cntryIdx), dim2, CShort(stridx), dim3, 0, 1)
                                                IFsResults(datVarName).Item(idx) = procval
                                            Next
                                        End If

                                        If cntryIdx = 1 And firstcountry = "Total" Then
                                            For kk As Integer = 2 To dim2Diff - 1
                                                idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(kk), dim2, CShort(cntryIdx2), dim3, 0, 1)
                                                IFsResults(datVarName).Item(idx) = procval
                                            Next
                                        End If
                                    End If

                                    ' Cleared because later lines read gGroupTot to decide whether
                                    ' they named a group.
                                    gGroupTot = 0
                                End If

                            ElseIf variable.Dimensions.Count = 4 Then

                                ' #3. Four-dimensional variables. e.g. health_servicecost_priv_out
                                ' ==================================================================
                                dim2 = CShort(context.GetDimension(variable.Dimensions(1)).Buckets.Count)
                                ' Four-dimensional variables read three identifiers, matched
                                ' against the lists of the variable's second, third and fourth
                                ' dimensions, sized dim2, dim3 and dim4.
                                dim3 = CShort(context.GetDimension(variable.Dimensions(2)).Buckets.Count)
                                dim4 = CShort(context.GetDimension(variable.Dimensions(3)).Buckets.Count)
                                dim1endidx = dim2

                                ' All three identifiers are read before any is resolved; two-field
                                ' names later shift them left by one field.
                                cntry = fields(lineStartIdx).Replace("""", "").Trim()
                                lineStartIdx += 1
                                cntry12 = fields(lineStartIdx).Replace("""", "").Trim()
                                lineStartIdx += 1
                                pcountry = fields(lineStartIdx).Replace("""", "").Trim()
                                lineStartIdx += 1

                                ' Each total position is one past the bucket count of its
                                ' dimension.
                                dim2Diff = dim2 + 1
                                dim3Diff = dim3 + 1
                                dim4Diff = dim4 + 1

                                ' Only a named first identifier gets the Congo rejoining, which
                                ' moves the second and third identifiers along by one field.
                                If Int32.TryParse(cntry, cntryIdx) = False Then
                                    If cntry = "Congo" And cntry12 = "Dem. Republic of the" Then
                                        cntry = "Congo, Dem. Republic of the"
                                        cntry12 = pcountry
                                        pcountry = fields(lineStartIdx).Replace("""", "").Trim()
                                        lineStartIdx += 1
                                    End If
                                    aline = aline.Replace("""" & cntry & """,", "")
                                    aline = aline.Replace(cntry & ",", "")

                                    ' The first identifier's search has no Total rule. It runs
                                    ' over the dim2 entries and falls back to a group at the last
                                    ' one.
                                    dim2dim3totidx = dim2 + 1
                                    dimId = variable.Dimensions(1)
                                    firstcountry = cntry

                                    ' The loop runs over the dim2 list entries, and a name not
                                    ' among them is tried as a group on the last one.
                                    For grpIdx As Integer = 1 To dim2dim3totidx - 1
                                        If firstcountry.ToUpper() = GRPS(dimId, grpIdx).ToUpper() Then
                                            cntryIdx = grpIdx
                                            cntry = cntryIdx.ToString
                                            Exit For
                                        ElseIf GRPS(dimId, grpIdx).Contains(",") Then
                                            If firstcountry.ToUpper = GRPS(dimId, grpIdx).Substring(
                                                    0, GRPS(dimId, grpIdx).IndexOf(",")).ToUpper Then

                                                ' A two-field name joins the first and second
                                                ' fields. On a full match, the third field becomes
                                                ' the second identifier and the newly read fourth
                                                ' field becomes the third. Otherwise the join is
                                                ' undone and lineStartIdx stepped back.
                                                cntry = fields(lineStartIdx).Replace("""", "").Trim()
                                                lineStartIdx += 1

                                                Do Until aline.Substring(0, 1) <> " "
                                                    aline = aline.Substring(1)
                                                Loop
                                                aline = aline.Substring(cntry.Length + 1)

                                                firstcountry = firstcountry & ", " & cntry12

                                                If firstcountry.ToUpper = GRPS(dimId, grpIdx).ToUpper Then
                                                    cntryIdx = grpIdx
                                                    aline = aline.Replace("""" & firstcountry & """,", "")
                                                    cntry12 = pcountry
                                                    pcountry = cntry
                                                    cntry = cntryIdx.ToString
                                                    Exit For
                                                Else
                                                    firstcountry = firstcountry.Replace(", " & cntry12, "")
                                                    lineStartIdx -= 1
                                                End If
                                            End If
                                        End If

                                        ' The dimension may be a group. Process if so, otherwise, warn the user.
                                        If grpIdx >= dim2dim3totidx - 1 Then
                                            ' A group hit sets cntryIdx to its first member; a
                                            ' miss is only reported.
                                            gLoadCountries(firstcountry)
                                            If gGroupTot > 0 Then
                                                cntryIdx = gCountryGroupIdx(1)
                                                cntry = cntryIdx.ToString
                                            End If

                                            If Not Integer.TryParse(cntry, cntryIdx) Then
                                                msg = firstcountry & " not found among valid dimensions."
                                                msg = msg & "  Will skip .dat entry."
                                                If bShowMsg Then Debug.Print(msg)
                                            End If
                                        End If
                                    Next

                                Else
                                    ' A numeric first identifier is used as given and cut from the
                                    ' front of the remainder after its leading blanks.
                                    Do Until aline.Substring(0, 1) <> " "
                                        aline = aline.Substring(1)
                                    Loop
                                    aline = aline.Substring(cntry.Length + 1)
                                End If

                                ' The second dimension
                                Do Until aline.Substring(0, 1) <> " "
                                    ' The second identifier's text and comma are cut from the
                                    ' front of the remainder.
                                    aline = aline.Substring(1)
                                Loop
                                aline = aline.Substring(cntry12.Length + 1)

                                ' The second identifier is looked up in the third dimension's list
                                ' with the Total rule, two-field names joined with the third
                                ' identifier, and a group fallback. On a two-field hit, the next
                                ' field becomes the third identifier.
                                If Int32.TryParse(cntry12, cntryIdx2) = False Then
                                    dim2dim3totidx = dim3 + 1
                                    dimId = variable.Dimensions(2)
                                    tempsecondcountry = cntry12

                                    For grpIdx As Integer = 1 To dim2dim3totidx - 1
                                        If tempsecondcountry = "Total" And Not GRPS(dimId, dim2dim3totidx - 1) = "Total" Then
                                            cntryIdx2 = 1
                                            cntry12 = cntryIdx2.ToString
                                            Exit For
                                        ElseIf tempsecondcountry.ToUpper() = GRPS(dimId, grpIdx).ToUpper() Then
                                            cntryIdx2 = grpIdx
                                            cntry12 = cntryIdx2.ToString
                                            Exit For
                                        ElseIf GRPS(dimId, grpIdx).Contains(",") Then
                                            If tempsecondcountry.ToUpper = GRPS(dimId, grpIdx).Substring(
                                                    0, GRPS(dimId, grpIdx).IndexOf(",")).ToUpper Then

                                                cntry12 = fields(lineStartIdx).Replace("""", "").Trim()
                                                lineStartIdx += 1
                                                Do Until aline.Substring(0, 1) <> " "
                                                    aline = aline.Substring(1)
                                                Loop
                                                aline = aline.Substring(cntry12.Length + 1)

                                                tempsecondcountry = tempsecondcountry & ", " & pcountry

                                                If tempsecondcountry.ToUpper = GRPS(dimId, grpIdx).ToUpper Then
                                                    cntryIdx2 = grpIdx
                                                    pcountry = cntry12
                                                    cntry12 = cntryIdx2.ToString
                                                    aline = aline.Replace("""" & tempsecondcountry & """,", "")
                                                    Exit For
                                                Else
                                                    tempsecondcountry = tempsecondcountry.Replace(", " & pcountry, "")
                                                    lineStartIdx -= 1
                                                End If
                                            End If
                                        End If

                                        If grpIdx >= dim2dim3totidx - 1 Then
                                            gLoadCountries(tempsecondcountry)

                                            If gGroupTot > 0 Then
                                                cntryIdx2 = gCountryGroupIdx(1)
                                                cntry12 = cntryIdx2.ToString
                                            Else
                                                msg = tempsecondcountry & " not found among valid dimensions."
                                                msg = msg & "  Will skip .dat entry but continue processing file."
                                                If bShowMsg Then Debug.Print(msg)
                                            End If
                                        End If
                                    Next

                                Else
                                    ' A numeric second identifier is turned into its list name for
                                    ' the Total checks further down.
                                    tempsecondcountry = GRPS(variable.Dimensions(2), cntryIdx2)
                                End If

                                ' The third dimension
                                Do Until aline.Substring(0, 1) <> " "
                                    aline = aline.Substring(1)
                                Loop
                                ' The third identifier's text and comma are cut next, leaving the
                                ' value fields at the front of the remainder.
                                aline = aline.Substring(pcountry.Length + 1)

                                ' The third item is looked up in the dim4 entries of list
                                ' Dimensions(3), and then tried as a group.
                                If Int32.TryParse(pcountry, cntryIdx3) = False Then
                                    ' dim2dim3totidx is reused here as the total position of the
                                    ' third identifier, dim4 + 1.
                                    dim2dim3totidx = dim4 + 1
                                    dimId = variable.Dimensions(3)
                                    tempthirdcountry = pcountry

                                    For grpIdx As Integer = 1 To dim2dim3totidx - 1
                                        If tempthirdcountry.ToUpper() = GRPS(dimId, grpIdx).ToUpper() Then
                                            cntryIdx3 = grpIdx
                                            pcountry = cntryIdx3.ToString
                                            Exit For
                                        ElseIf GRPS(dimId, grpIdx).Contains(",") Then
                                            If tempthirdcountry.ToUpper = GRPS(dimId, grpIdx).Substring(
                                                    0, GRPS(dimId, grpIdx).IndexOf(",")).ToUpper Then

                                                ' For a two-field third name, the next field is
                                                ' appended, and lineStartIdx is stepped back if the
                                                ' joined name does not match.
                                                pcountry = fields(lineStartIdx).Replace("""", "").Trim()
                                                lineStartIdx += 1

                                                tempthirdcountry = tempthirdcountry & ", " & pcountry

                                                If tempthirdcountry.ToUpper = GRPS(dimId, grpIdx).ToUpper Then
                                                    cntryIdx3 = grpIdx
                                                    pcountry = cntryIdx3.ToString
                                                    aline = aline.Replace("""" & tempsecondcountry & """,", "")
                                                    Exit For
                                                Else
                                                    tempthirdcountry = tempthirdcountry.Replace(", " & pcountry, "")
                                                    lineStartIdx -= 1
                                                End If
                                            End If
                                        End If

                                        If grpIdx >= dim2dim3totidx - 1 Then
                                            gLoadCountries(tempthirdcountry)

                                            If gGroupTot > 0 Then
                                                cntryIdx3 = gCountryGroupIdx(1)
                                                pcountry = cntryIdx3.ToString
                                            Else
                                                msg = tempthirdcountry & " not found among valid dimensions."
                                                msg = msg & "  Will skip .dat entry but continue processing file."
                                                If bShowMsg Then Debug.Print(msg)
                                            End If
                                        End If
                                    Next

                                Else
                                    ' A numeric third identifier is turned into its list name.
                                    tempthirdcountry = GRPS(variable.Dimensions(3), cntryIdx3)
                                End If

                                ' procval is the first value field after the three identifiers.
                                If fields(lineStartIdx).Replace("""", "").Contains(":") Then
                                    procval = CSng(fields(lineStartIdx).Replace("""", "").
                                                    Substring(0, fields(lineStartIdx).
                                                    Replace("""", "").IndexOf(":")))
                                Else
                                    procval = CSng(fields(lineStartIdx).Replace("""", ""))
                                End If

                                savestr = aline

                                If variable.Type = VariableType.Investment And year > 1 Then
                                    ParseLine(aline, year, TMax, procval)
                                End If

                                ' The group path repeats the three-dimensional one, with cntryIdx3
                                ' added to every group read and write.
                                If gGroupTot > 0 Then
                                    bCommonTarget = variable.CommonTarget.GetValueOrDefault()
                                    If bCommonTarget Then
                                        currencyconv = 1.0F
                                        If variable.Currency.ToUpper = "TRUE" Then currencyconv = CurrencyVal

                                        ' The saved remainder, the text after all three
                                        ' identifiers, supplies the target step, target value and
                                        ' start step.
                                        FindCommonTargetVars(lcongrpidx, lcongrpval, sYr, savestr)

                                        ' The window rule is the same again. Base values are
                                        ' read at the line's second and third indices.
                                        If year >= sYr And year < lcongrpidx Then
                                            If year = sYr Then ' get from the actual input file the geometric value
                                                If Not dframes.ContainsKey(datVarName) Then
                                                    dframes.Add(datVarName, store.LoadDataframe(datVarName))
                                                End If
                                            End If
                                            ReDim geometricVals(gGroupTot)

                                            For countryGroupIdx As Integer = 1 To gGroupTot
                                                geometricVals(countryGroupIdx) = getSingleValue(variable, dframes(datVarName), CShort(year + FirstYear - 1),
                                                                context, CShort(gCountryGroupIdx(countryGroupIdx)), CShort(cntryIdx2), CShort(cntryIdx3))
                                            Next
                                        End If

                                    Else
                                        If (UCase(variable.Aggregation) = "NONE" Or variable.Aggregation = "") And year = StartYear Then Debug.Print("The aggregation rule for " &
                                                                                 variable.Name & " is """ & variable.Aggregation &
                                                                                 """. There could be problems setting parameters for groups.")
                                        ' grpVal3 is the group's current value at the second and
                                        ' third positions.
                                        grpVal3 = getGroupValue(variable, IFsResults(datVarName), CShort(year + FirstYear - 1), context, gf, CShort(cntryIdx2), CShort(cntryIdx3))
                                    End If

                                    If year > 1 Then
                                        ParseLine(aline, year, TMax, procval)
                                    End If

                                    ' Members are written at their own first position, with
                                    ' cntryIdx2 and cntryIdx3 fixed.
                                    If bCommonTarget Then
                                        For kk As Integer = 1 To gGroupTot
                                            lconidx = gCountryGroupIdx(kk)
                                            idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(lconidx), dim2, CShort(cntryIdx2), dim3, CShort(cntryIdx3), dim4)

                                            If year < lcongrpidx Then
                                                If year >= sYr Then ' Only in the window, not before
                                                    ' This is the same interpolation as above, on the
                                                    ' cell at the line's second and third indices.
                                                    IFsResults(datVarName).Item(idx) = geometricVals(kk) + (lcongrpval - geometricVals(kk)) /
                                                                    (lcongrpidx - sYr + 1) * (year - sYr + 1)
                                                End If
                                            Else
                                                IFsResults(datVarName).Item(idx) = procval
                                            End If
                                        Next
                                    Else
                                        ' gdp3 is a factor, an even share or a shift, as in the
                                        ' lower-dimension cases.
                                        aggType = variable.Aggregation

                                        If aggType = "SUM" Then
                                            If grpVal3 = 0 Then
                                                gdp3 = procval / gGroupTot
                                            Else
                                                gdp3 = procval / grpVal3
                                            End If
                                        Else
                                            gdp3 = procval - grpVal3
                                        End If

                                        ' Adjustment is skipped for a total second position or a
                                        ' zero gdp3. Under SUM each member is multiplied by gdp3
                                        ' even when grpVal3 was 0, in which case the factor is
                                        ' procval/gGroupTot.
                                        If cntryIdx2 <> dim3Diff And gdp3 <> 0 Then
                                            For kk As Integer = 1 To gGroupTot
                                                lconidx = gCountryGroupIdx(kk)
                                                idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(lconidx), dim2, CShort(cntryIdx2), dim3, CShort(cntryIdx3), dim4)

                                                If aggType = "SUM" Then
                                                    IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) * gdp3
                                                    ' A Total second name applies the factor or shift to
                                                    ' positions 2 to dim3 of each member as well.
                                                    If cntryIdx2 = 1 And tempsecondcountry = "Total" Then
                                                        For stridx As Integer = 2 To dim3Diff - 1
                                                            idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(lconidx), dim2, CShort(stridx), dim3, CShort(cntryIdx3), dim4)
                                                            IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) * gdp3
                                                        Next
                                                    End If
                                                Else
                                                    IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) + gdp3
                                                    If cntryIdx2 = 1 And tempsecondcountry = "Total" Then
                                                        For stridx As Integer = 2 To dim3Diff - 1
                                                            idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(lconidx), dim2, CShort(stridx), dim3, CShort(cntryIdx3), dim4)
                                                            IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) + gdp3
                                                        Next
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If

                                ' There will always be a 'total' dimension and it is not represented in the data file
                                dim2Diff = dim2 + 1
                                dim3Diff = dim3 + 1
                                dim4Diff = dim4 + 1

                                ' A total first position writes procval at every first position,
                                ' for the given second and third positions.
                                If cntryIdx = dim2Diff Then

                                    For kk As Integer = 1 To dim2Diff - 1
                                        idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(kk), dim2, CShort(cntryIdx2), dim3, CShort(cntryIdx3), dim4)
                                        IFsResults(datVarName).Item(idx) = procval
                                    Next
                                    gGroupTot = 0

                                ElseIf cntryIdx2 = dim3Diff Then

                                    ' A total second position spreads across every second
                                    ' position. Without a group each cell gets procval. With a
                                    ' group, the first member gets the factor or shift, then the
                                    ' remaining members do too when gdp3 is not 0.
                                    For kk As Integer = 1 To dim3Diff - 1
                                        idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(cntryIdx), dim2, CShort(kk), dim3, CShort(cntryIdx3), dim4)
                                        If gGroupTot = 0 Then
                                            IFsResults(datVarName).Item(idx) = procval
                                        ElseIf aggType = "SUM" Then
                                            IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) * gdp3
                                        Else
                                            IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) + gdp3
                                        End If
                                    Next

                                    ' Move to beginning of IFs Group countries
                                    If gdp3 <> 0 Then
                                        For kk1 As Integer = 2 To gGroupTot
                                            lconidx = gCountryGroupIdx(kk1)
                                            For kk2 As Integer = 1 To dim3Diff - 1
                                                idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(lconidx), dim2, CShort(kk2), dim3, CShort(cntryIdx3), dim4)
                                                If aggType = "SUM" Then
                                                    IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) * gdp3
                                                Else
                                                    IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) + gdp3
                                                End If
                                            Next
                                        Next
                                    End If
                                    gGroupTot = 0

                                ElseIf cntryIdx3 = dim4Diff Then

                                    ' A total third position does the same across every third
                                    ' position, with cntryIdx2 fixed.
                                    For kk As Integer = 1 To dim4Diff - 1
                                        idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(cntryIdx), dim2, CShort(cntryIdx2), dim3, CShort(kk), dim4)
                                        If gGroupTot = 0 Then
                                            IFsResults(datVarName).Item(idx) = procval
                                        ElseIf aggType = "SUM" Then
                                            IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) * gdp3
                                        Else
                                            IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) + gdp3
                                        End If
                                    Next

                                    ' Move to beginning of IFs Group countries
                                    If gdp3 <> 0 Then
                                        For kk1 As Integer = 2 To gGroupTot
                                            lconidx = gCountryGroupIdx(kk1)
                                            For kk2 As Integer = 1 To dim4Diff - 1
                                                idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(lconidx), dim2, CShort(cntryIdx2), dim3, CShort(kk2), dim4)
                                                If aggType = "SUM" Then
                                                    IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) * gdp3
                                                Else
                                                    IFsResults(datVarName).Item(idx) = IFsResults(datVarName).Item(idx) + gdp3
                                                End If
                                            Next
                                        Next
                                    End If
                                    gGroupTot = 0

                                Else
                                    ' Without a group and with no total position, only the single
                                    ' cell is written.
                                    If gGroupTot = 0 Then
                                        idx = getDataFrameIdxFromDims(CShort(year + FirstYear - 1), FirstYear, CShort(cntryIdx), dim2, CShort(cntryIdx2), dim3, CShort(cntryIdx3), dim4)
                                        IFsResults(datVarName).Item(idx) = procval
                                    End If
                                    gGroupTot = 0
                                End If

                            End If

                            previousDatavarname = datVarName
                            ' ===============================================  End of Time Series Processing  ===============================================

                        ElseIf ddoc.ContainsKey(datVarName) Then

                            ' Parameters with default values: bilateral values are written to the dyadic database.
                            idx = aline.IndexOf(datVarName)
                            ' Names known only as default parameters take this branch. Their
                            ' values are not put in IFsResults but inserted into the dyadic
                            ' database, one row per changed cell and step.
                            aline = aline.Substring(idx)

                            aline = aline.Replace(datVarName & ",", "")
                            aline = aline.Replace("CUSTOM,", "")
                            aline = aline.Replace("MEDIUM,", "")
                            aline = aline.Replace("HIGH0010,", "")
                            aline = aline.Replace("LOW0010,", "")
                            aline = aline.Replace("LOW0020,", "")

                            ' A parameter without a third-dimension id is read with two
                            ' identifiers. Both are looked up in list 1 of GRPS, and both are
                            ' sized by NR.
                            If Not thirdDimIds.ContainsKey(datVarName) Then
                                dim2 = CShort(NR)
                                dim3 = CShort(NR)
                                dim1endidx = dim2

                                cntry = fields(lineStartIdx).Replace("""", "").Trim()
                                lineStartIdx += 1
                                cntry12 = fields(lineStartIdx).Replace("""", "").Trim()
                                lineStartIdx += 1

                                ' The first identifier is resolved as in the three-dimensional
                                ' case: Total rule, exact match, two-field names, then groups.
                                If Int32.TryParse(cntry, cntryIdx) = False Then
                                    aline = ReplaceFirst(aline, """" & cntry & """,", "")
                                    aline = ReplaceFirst(aline, cntry & ",", "")

                                    firstcountry = cntry

                                    For grpIdx As Integer = 1 To dim2
                                        If firstcountry = "Total" And Not GRPS(1, dim2) = "Total" Then
                                            cntry = "1"
                                            cntryIdx = 1
                                            Exit For
                                        ElseIf firstcountry.ToUpper() = GRPS(1, grpIdx).ToUpper() Then
                                            cntry = grpIdx.ToString
                                            cntryIdx = grpIdx
                                            Exit For
                                        ElseIf GRPS(1, grpIdx).Contains(",") Then
                                            If firstcountry.ToUpper = GRPS(1, grpIdx).Substring(
                                                    0, GRPS(1, grpIdx).IndexOf(",")).ToUpper Then

                                                cntry = fields(lineStartIdx).Replace("""", "").Trim()
                                                lineStartIdx += 1
                                                Do Until aline.Substring(0, 1) <> " "
                                                    aline = aline.Substring(1)
                                                Loop
                                                aline = aline.Substring(cntry.Length + 1)

                                                firstcountry = firstcountry & ", " & cntry12

                                                If firstcountry.ToUpper = GRPS(1, grpIdx).ToUpper Then
                                                    cntry12 = cntry
                                                    cntry = grpIdx.ToString
                                                    cntryIdx = grpIdx
                                                    aline = aline.Replace("""" & firstcountry & """,", "")
                                                    Exit For
                                                Else
                                                    firstcountry = firstcountry.Replace(", " & cntry12, "")
                                                    lineStartIdx -= 1
                                                End If
                                            End If
                                        End If

                                        ' The fallback matches the three-dimensional one: first
                                        ' the name as a group, then the first two fields joined as
                                        ' a group with the third field as second identifier.
                                        If grpIdx >= dim2 Then

                                            gLoadCountries(firstcountry)

                                            If gGroupTot > 0 Then
                                                cntryIdx = gCountryGroupIdx(1)
                                                cntry = cntryIdx.ToString
                                            Else
                                                cntry = fields(lineStartIdx).Replace("""", "").Trim()
                                                lineStartIdx += 1
                                                Do Until aline.Substring(0, 1) <> " "
                                                    aline = aline.Substring(1)
                                                Loop
                                                aline = aline.Substring(cntry.Length + 1)
                                                firstcountry = firstcountry & ", " & cntry12
                                                cntry12 = cntry
                                                gLoadCountries(firstcountry)
                                                If gGroupTot > 0 Then
                                                    cntryIdx = gCountryGroupIdx(1)
                                                    cntry = cntryIdx.ToString
                                                Else
                                                    cntry = firstcountry
                                                End If
                                            End If

                                            If Not Integer.TryParse(cntry, cntryIdx) Then
                                                msg = firstcountry & " not found among valid dimensions."
                                                msg = msg & "  Will skip .dat entry."
                                                If bShowMsg Then Debug.Print(msg)
                                            End If
                                        End If
                                    Next

                                Else
                                    ' A numeric first position is turned into its list name, which
                                    ' setGroupValueBilateral needs for group lines.
                                    firstcountry = GRPS(1, cntryIdx)
                                    Do Until aline.Substring(0, 1) <> " "
                                        aline = aline.Substring(1)
                                    Loop
                                    aline = aline.Substring(cntry.Length + 1)
                                End If

                                ' dim2dim3totidx is the total position of the second identifier. A
                                ' group line naming that position sends no update.
                                dim2dim3totidx = dim3 + 1
                                Do Until aline.Substring(0, 1) <> " "
                                    aline = aline.Substring(1)
                                Loop
                                aline = aline.Substring(cntry12.Length + 1)

                                ' The second identifier uses the same lookup in list 1, with a
                                ' Total rule and a group fallback.
                                If Int32.TryParse(cntry12, cntryIdx2) = False Then
                                    tempsecondcountry = cntry12

                                    For grpIdx As Integer = 1 To dim3
                                        If tempsecondcountry = "Total" And Not GRPS(1, dim3) = "Total" Then
                                            cntryIdx2 = 1
                                            cntry12 = "1"
                                            Exit For
                                        ElseIf tempsecondcountry.ToUpper() = GRPS(1, grpIdx).ToUpper() Then
                                            cntryIdx2 = grpIdx
                                            cntry12 = cntryIdx2.ToString
                                            Exit For
                                        Else
                                            dimId = 1
                                            If GRPS(dimId, grpIdx).Contains(",") Then
                                                If tempsecondcountry.ToUpper = GRPS(dimId, grpIdx).Substring(
                                                        0, GRPS(dimId, grpIdx).IndexOf(",")).ToUpper Then

                                                    cntry12 = fields(lineStartIdx).Replace("""", "").Trim()
                                                    lineStartIdx += 1

                                                    tempsecondcountry = tempsecondcountry & ", " & cntry12

                                                    If tempsecondcountry.ToUpper = GRPS(dimId, grpIdx).ToUpper Then
                                                        cntryIdx2 = grpIdx
                                                        cntry12 = cntryIdx2.ToString
                                                        aline = aline.Replace("""" & tempsecondcountry & """,", "")
                                                        Exit For
                                                    Else
                                                        tempsecondcountry = tempsecondcountry.Replace(", " & cntry12, "")
                                                        lineStartIdx -= 1
                                                    End If
                                                End If
                                            End If
                                        End If

                                        If grpIdx >= dim3 Then
                                            gLoadCountries(tempsecondcountry)

                                            If gGroupTot > 0 Then
                                                cntryIdx2 = gCountryGroupIdx(1)
                                                cntry12 = cntryIdx2.ToString
                                            Else
                                                msg = tempsecondcountry & " not found among valid dimensions."
                                                msg = msg & "  Will skip .dat entry but continue processing file."
                                                If bShowMsg Then Debug.Print(msg)
                                            End If
                                        End If
                                    Next

                                Else
                                    ' A numeric second position is turned into its list name.
                                    cntryIdx2 = CInt(cntry12)
                                    tempsecondcountry = GRPS(1, cntryIdx2)
                                End If

                                ' procval is the first value field after the identifiers, with any
                                ' colon suffix dropped.
                                If fields(lineStartIdx).Replace("""", "").Contains(":") Then
                                    procval = CSng(fields(lineStartIdx).Replace("""", "").
                                                   Substring(0, fields(lineStartIdx).
                                                   Replace("""", "").IndexOf(":")))
                                Else
                                    procval = CSng(fields(lineStartIdx).Replace("""", ""))
                                End If

                                savestr = aline

                                ' Get the value of this year and of the year before
                                If year > 1 Then
                                    ' After step 1, procval is read for this step and lastval for
                                    ' the step before, both from the same remainder. aline is
                                    ' restored from savestr in between, so the second read starts
                                    ' from the same text.
                                    ParseLine(aline, year, TMax, procval)
                                    aline = savestr
                                    If year = 2 Then
                                        ' Step 2 reads no earlier step, so lastval is set to
                                        ' -9999. The change test below then lets the step-2 value
                                        ' through unless it is -9999 itself.
                                        lastval = -9999.0F
                                    Else
                                        ParseLine(aline, year - 1, TMax, lastval)
                                    End If
                                End If

                                ' A group line sends its deviation from the parameter's default. A
                                ' procval of 3 against a default of 1 gives gdp2 2, passed with
                                ' both names to setGroupValueBilateral, but only after step 1 and
                                ' only when the value differs from the previous step's.
                                If gGroupTot > 0 Then
                                    grpVal2 = ddoc(datVarName)
                                    If year > 1 Then ParseLine(aline, year, TMax, procval)
                                    aggRule2 = "GDP"
                                    gdp2 = procval - grpVal2
                                    If cntryIdx2 <> dim2dim3totidx And gdp2 <> 0 Then
                                        If year > 1 And procval <> lastval Then
                                            setGroupValueBilateral(datVarName, firstcountry, tempsecondcountry, 0, gdp2, year, context, ddoc(datVarName))
                                        End If
                                    End If
                                End If

                                dim2Diff = dim2 + 1
                                dim3Diff = dim3 + 1

                                If gGroupTot = 0 Then
                                    If year > 1 And procval <> lastval Then
                                        Using dyadicdb As New IFsForDyadicContext()
                                            Dim dyadic_conn As DbConnection = dyadicdb.Database.GetDbConnection()
                                            If dyadic_conn.State = ConnectionState.Closed Then dyadic_conn.Open()
                                            Using cmd As DbCommand = dyadic_conn.CreateCommand()
                                                cmd.CommandText = "PRAGMA foreign_keys = OFF;" & vbCrLf &
                                                    "                                                        PRAGMA ignore_check_constraints = ON;" & vbCrLf &
                                                    "                                                        PRAGMA journal_mode = MEMORY;" & vbCrLf &
                                                    "                                                        PRAGMA synchronous = OFF;"
                                                cmd.ExecuteNonQuery()
                                            End Using
                                            dyadicdb.Database.AutoTransactionsEnabled = False
                                            dyadicdb.ChangeTracker.AutoDetectChangesEnabled = False
                                            dyadicdb.ChangeTracker.LazyLoadingEnabled = False
                                            ' The row carries the value, both positions, the
                                            ' calendar year, the parameter name, and 0 for the
                                            ' absent third position.
                                            dyadicdb.SingleInsertParametersDetail(procval, cntryIdx, cntryIdx2, year + FirstYear - 1, datVarName, 0)
                                        End Using
                                    End If
                                End If

                                ' Cleared so the next line does not inherit this line's group.
                                gGroupTot = 0

                            Else
                                ' Parameters with a third-dimension id read three identifiers. The
                                ' first two are matched against list 1 and sized by NR; the third
                                ' is matched against the list thirdDimIds gives and sized by its
                                ' bucket count.
                                dim2 = CShort(NR)
                                dim3 = CShort(NR)
                                dim4 = CShort(context.GetDimension(thirdDimIds(datVarName)).Buckets.Count)
                                dim1endidx = dim2

                                cntry = fields(lineStartIdx).Replace("""", "").Trim()
                                lineStartIdx += 1
                                cntry12 = fields(lineStartIdx).Replace("""", "").Trim()
                                lineStartIdx += 1
                                pcountry = fields(lineStartIdx).Replace("""", "").Trim()
                                lineStartIdx += 1

                                dim2Diff = dim2 + 1
                                dim3Diff = dim3 + 1
                                dim4Diff = dim4 + 1

                                If Int32.TryParse(cntry, cntryIdx) = False Then
                                    aline = aline.Replace("""" & cntry & """,", "")
                                    aline = aline.Replace(cntry & ",", "")

                                    dim2dim3totidx = dim2 + 1
                                    dimId = 1
                                    firstcountry = cntry

                                    ' grpLoop is declared outside the loop, so its value
                                    ' afterwards shows how the search ended. An Exit For leaves
                                    ' the matched position, while running to the end leaves dim2 +
                                    ' 1, which equals dim2dim3totidx. With dim2 of 4, no match
                                    ' leaves 5 and sends the name to the group test.
                                    For grpLoop = 1 To dim2
                                        If firstcountry.ToUpper() = GRPS(dimId, grpLoop).ToUpper() Then
                                            cntryIdx = grpLoop
                                            cntry = cntryIdx.ToString
                                            Exit For
                                        ElseIf GRPS(dimId, grpLoop).Contains(",") Then
                                            If firstcountry.ToUpper = GRPS(dimId, grpLoop).Substring(
                                                    0, GRPS(dimId, grpLoop).IndexOf(",")).ToUpper Then

                                                cntry = fields(lineStartIdx).Replace("""", "").Trim()
                                                lineStartIdx += 1
                                                Do Until aline.Substring(0, 1) <> " "
                                                    aline = aline.Substring(1)
                                                Loop
                                                aline = aline.Substring(cntry.Length + 1)

                                                firstcountry = firstcountry & ", " & cntry12

                                                If firstcountry.ToUpper = GRPS(dimId, grpLoop).ToUpper Then
                                                    cntryIdx = grpLoop
                                                    aline = aline.Replace("""" & firstcountry & """,", "")
                                                    cntry12 = pcountry
                                                    pcountry = cntry
                                                    cntry = cntryIdx.ToString
                                                    Exit For
                                                Else
                                                    firstcountry = firstcountry.Replace(", " & cntry12, "")
                                                    lineStartIdx -= 1
                                                End If
                                            End If
                                        End If
                                    Next

                                    ' Only a search that found nothing tries the name as a group,
                                    ' and a hit uses the first member's position.
                                    If grpLoop >= dim2dim3totidx Then
                                        gLoadCountries(firstcountry)
                                        If gGroupTot > 0 Then cntryIdx = gCountryGroupIdx(1)
                                        cntry = cntryIdx.ToString

                                        If Not Integer.TryParse(cntry, cntryIdx) Then
                                            msg = firstcountry & " not found among valid dimensions."
                                            msg = msg & "  Will skip .dat entry."
                                            If bShowMsg Then Debug.Print(msg)
                                        End If
                                    End If

                                Else
                                    ' A numeric first position is turned into its list name for
                                    ' setGroupValueBilateral.
                                    firstcountry = GRPS(1, cntryIdx)
                                    Do Until aline.Substring(0, 1) <> " "
                                        aline = aline.Substring(1)
                                    Loop
                                    aline = aline.Substring(cntry.Length + 1)
                                End If

                                Do Until aline.Substring(0, 1) <> " "
                                    aline = aline.Substring(1)
                                Loop
                                aline = aline.Substring(cntry12.Length + 1)

                                ' The second identifier is searched the same way. Its two-field
                                ' names are joined with the third identifier, and on a match the
                                ' next field becomes the third identifier.
                                If Int32.TryParse(cntry12, cntryIdx2) = False Then
                                    dim2dim3totidx = dim3 + 1
                                    dimId = 1
                                    tempsecondcountry = cntry12

                                    For grpLoop = 1 To dim3
                                        If tempsecondcountry = "Total" And Not GRPS(dimId, dim2dim3totidx - 1) = "Total" Then
                                            cntryIdx2 = 1
                                            cntry12 = cntryIdx2.ToString
                                            Exit For
                                        ElseIf tempsecondcountry.ToUpper() = GRPS(dimId, grpLoop).ToUpper() Then
                                            cntryIdx2 = grpLoop
                                            cntry12 = cntryIdx2.ToString
                                            Exit For
                                        ElseIf GRPS(dimId, grpLoop).Contains(",") Then
                                            If tempsecondcountry.ToUpper = GRPS(dimId, grpLoop).Substring(
                                                    0, GRPS(dimId, grpLoop).IndexOf(",")).ToUpper Then

                                                cntry12 = fields(lineStartIdx).Replace("""", "").Trim()
                                                lineStartIdx += 1
                                                Do Until aline.Substring(0, 1) <> " "
                                                    aline = aline.Substring(1)
                                                Loop
                                                aline = aline.Substring(cntry12.Length + 1)

                                                tempsecondcountry = tempsecondcountry & ", " & pcountry

                                                If tempsecondcountry.ToUpper = GRPS(dimId, grpLoop).ToUpper Then
                                                    cntryIdx2 = grpLoop
                                                    pcountry = cntry12
                                                    cntry12 = cntryIdx2.ToString
                                                    aline = aline.Replace("""" & tempsecondcountry & """,", "")
                                                    Exit For
                                                Else
                                                    tempsecondcountry = tempsecondcountry.Replace(", " & pcountry, "")
                                                    lineStartIdx -= 1
                                                End If
                                            End If
                                        End If
                                    Next

                                    ' As with the first identifier, a search that ran to dim3 + 1
                                    ' without a match means the name is tried as a group.
                                    If grpLoop >= dim2dim3totidx Then
                                        gLoadCountries(tempsecondcountry)
                                        If gGroupTot > 0 Then
                                            cntryIdx2 = gCountryGroupIdx(1)
                                            cntry12 = cntryIdx2.ToString
                                        Else
                                            msg = tempsecondcountry & " not found among valid dimensions."
                                            msg = msg & "  Will skip .dat entry but continue processing file."
                                            If bShowMsg Then Debug.Print(msg)
                                        End If
                                    End If

                                Else
                                    tempsecondcountry = GRPS(1, cntryIdx2)
                                End If

                                Do Until aline.Substring(0, 1) <> " "
                                    aline = aline.Substring(1)
                                Loop
                                aline = aline.Substring(pcountry.Length + 1)

                                ' The third identifier is searched in the list thirdDimIds names,
                                ' with the group test inside the loop at its last entry.
                                If Int32.TryParse(pcountry, cntryIdx3) = False Then
                                    dim2dim3totidx = dim4 + 1
                                    dimId = thirdDimIds(datVarName)
                                    tempthirdcountry = pcountry

                                    For grpLoop = 1 To dim2dim3totidx - 1
                                        If tempthirdcountry.ToUpper() = GRPS(dimId, grpLoop).ToUpper() Then
                                            cntryIdx3 = grpLoop
                                            pcountry = cntryIdx3.ToString
                                            Exit For
                                        ElseIf GRPS(dimId, grpLoop).Contains(",") Then
                                            If tempthirdcountry.ToUpper = GRPS(dimId, grpLoop).Substring(
                                                    0, GRPS(dimId, grpLoop).IndexOf(",")).ToUpper Then

                                                pcountry = fields(lineStartIdx).Replace("""", "").Trim()
                                                lineStartIdx += 1

                                                tempthirdcountry = tempthirdcountry & ", " & pcountry

                                                If tempthirdcountry.ToUpper = GRPS(dimId, grpLoop).ToUpper Then
                                                    cntryIdx3 = grpLoop
                                                    pcountry = cntryIdx3.ToString
                                                    aline = aline.Replace("""" & tempsecondcountry & """,", "")
                                                    Exit For
                                                Else
                                                    tempthirdcountry = tempthirdcountry.Replace(", " & pcountry, "")
                                                    lineStartIdx -= 1
                                                End If
                                            End If
                                        End If

                                        If grpLoop >= dim2dim3totidx - 1 Then
                                            gLoadCountries(tempthirdcountry)
                                            If gGroupTot > 0 Then
                                                cntryIdx3 = gCountryGroupIdx(1)
                                                pcountry = cntryIdx3.ToString
                                            Else
                                                msg = tempthirdcountry & " not found among valid dimensions."
                                                msg = msg & "  Will skip .dat entry but continue processing file."
                                                If bShowMsg Then Debug.Print(msg)
                                            End If
                                        End If
                                    Next

                                Else
                                    ' A numeric third position is turned into its list name.
                                    tempthirdcountry = GRPS(thirdDimIds(datVarName), cntryIdx3)
                                End If

                                If fields(lineStartIdx).Replace("""", "").Contains(":") Then
                                    procval = CSng(fields(lineStartIdx).Replace("""", "").
                                                   Substring(0, fields(lineStartIdx).
                                                   Replace("""", "").IndexOf(":")))
                                Else
                                    procval = CSng(fields(lineStartIdx).Replace("""", ""))
                                End If

                                savestr = aline

                                ' Get the value of this year and of the year before
                                If year > 1 Then
                                    ' The current and previous step values are read as in the
                                    ' two-index case, with the same -9999 on step 2.
                                    ParseLine(aline, year, TMax, procval)
                                    aline = savestr
                                    If year = 2 Then
                                        lastval = -9999.0F
                                    Else
                                        ParseLine(aline, year - 1, TMax, lastval)
                                    End If
                                End If

                                ' Group lines send their deviation from the default as in the
                                ' two-index case, now with cntryIdx3 as the third position.
                                If gGroupTot > 0 Then
                                    grpVal3 = ddoc(datVarName)
                                    If year > 1 Then ParseLine(aline, year, TMax, procval)
                                    aggType = "GDP"
                                    gdp3 = procval - grpVal3
                                    If cntryIdx2 <> dim3Diff And gdp3 <> 0 Then
                                        If year > 1 And procval <> lastval Then
                                            setGroupValueBilateral(datVarName, firstcountry, tempsecondcountry, cntryIdx3, gdp3, year, context, ddoc(datVarName))
                                        End If
                                    End If
                                End If

                                dim2Diff = dim2 + 1
                                dim3Diff = dim3 + 1
                                dim4Diff = dim4 + 1

                                If gGroupTot = 0 Then
                                    If year > 1 And procval <> lastval Then
                                        Using dyadicdb As New IFsForDyadicContext()
                                            Dim dyadic_conn As DbConnection = dyadicdb.Database.GetDbConnection()
                                            If dyadic_conn.State = ConnectionState.Closed Then dyadic_conn.Open()
                                            dyadicdb.SingleInsertParametersDetail(procval, cntryIdx, cntryIdx2, year + FirstYear - 1, datVarName, cntryIdx3)
                                        End Using
                                    End If
                                End If

                                ' Cleared so the next line starts without a group.
                                gGroupTot = 0
                            End If
                        End If

                        ' Advance to the next line
                        aline = reader.ReadLine()

                    Loop

                End Using
            Next year
            End Using

        Catch ex As Exception
            ' The message is appended to ErrorSce.txt in the run folder, and the method then
            ' returns normally, so callers see no exception. By this point the Using blocks above
            ' have closed the reader and the base-run store.
            Dim file As StreamWriter
            file = New StreamWriter(PutFdrvRun & "ErrorSce.txt", True)
            file.WriteLine(ex.Message)
            file.Close()
        End Try

    End Sub

End Module
