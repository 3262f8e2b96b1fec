' Merges country series from an external project database (ifsHistSeriesAugment.db) into the main
' ifsHistSeries.db SQLite file, adds year columns to series tables, and defines aggregators and a
' polynomial regression helper. LoadAugmentFile drives the merge. It reads the country list from
' ProjectDataCountryLoad and loads each augment table that DataDict lists. It widens the matching
' history table with any columns it lacks, using a rename-create-copy-drop rebuild through a
' tmp-prefixed table, then overwrites per-country values and recomputes Earliest and MostRecent.
' SetDataTablefromSQLite is the shared loader for one query into a DataTable, and AddYearFields
' uses the same rebuild for a caller-given year range. RegressionObject adds up power sums one
' point at a time and solves the normal equations only when a coefficient or fitted value is read.
Imports IFs.Data
Imports System.IO
Imports System.Globalization
Imports Microsoft.Data.Sqlite

Partial Public Module Commons

    ''' <summary>
    ''' Does nothing unless ProjectDataCountryLoad has at least one row and ifsHistSeriesAugment.db
    ''' exists in DataFileDir; after the merge the updated ifsHistSeries.db is handed to
    ''' FileCopyCheck with a destination in PutFdrvRun.
    ''' </summary>
    Public Sub LoadAugmentFile()
        Dim iCount As Integer

        Dim CList() As String
        Using ef As New IFsInitContext
            Dim dbQuery = From lk In ef.ProjectDataCountryLoad
            iCount = dbQuery.Count
            If iCount = 0 Then
                Exit Sub
            End If
            ' ReDim to iCount gives indices 0..iCount; slot 0 stays empty and countries fill
            ' 1..iCount, which matches the 1-based loop over CList further down.
            ReDim CList(iCount)
            Dim iPos As Integer = 1
            For Each dr In dbQuery
                CList(iPos) = dr.Country
                iPos += 1
            Next
        End Using

        If iCount > 0 Then
            If Not File.Exists(DataFileDir & "ifsHistSeriesAugment.db") Then
                Debug.Print("ifsHistSeriesAugment.db is not found in the DATA folder, please check with your system administrator.")
                Exit Sub
            End If
            ' Appends a progress line to progress.txt in the run folder; the True argument keeps
            ' earlier progress text instead of overwriting it.
            Dim sWrite As New StreamWriter(PutFdrvRun & "progress.txt", True)
            sWrite.WriteLine("Processing Data External Projects - Please Wait")
            sWrite.Close()

            ' The backup of ifsHistSeries.db is made only when it does not exist yet, so later
            ' runs do not replace the first saved copy with already merged data.
            If Not File.Exists(DataFileDir & "ifsHistSeriesOriginalNoProjectData.db") Then
                FileCopyCheck(DataFileDir & "ifsHistSeries.db", DataFileDir & "ifsHistSeriesOriginalNoProjectData.db")
            End If

            Dim IfsHistProjectCon = New SqliteConnection("DataSource=" & DataFileDir & "ifsHistSeriesAugment.db;")
            Dim IfsHistCon As New SqliteConnection("DataSource=" & DataFileDir & "ifsHistSeries.db;")
            Try
            IfsHistProjectCon.Open()
            Dim cmd As SqliteCommand
            Dim drCommand As SqliteDataReader
            Dim drAct As SqliteDataReader
            cmd = IfsHistProjectCon.CreateCommand()
            cmd.CommandText = "SELECT name as TABLE_NAME FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite_%'"
            drCommand = cmd.ExecuteReader()
            Dim DT, DTAct, DTflds As DataTable
            DT = New DataTable()
            Dim ds As New DataSet
            ds.Tables.Add(DT)
            ' Turns off constraint checking on the shared DataSet so the Load calls below do not
            ' fail on keys or nulls carried in the SQLite schema; every table loaded in this
            ' method is added to this one DataSet.
            DT.DataSet.EnforceConstraints = False
            DT.Load(drCommand)

            IfsHistCon.Open()
            Dim cmdAct As SqliteCommand = IfsHistCon.CreateCommand()

            Dim DTDict As New DataTable()
            ds.Tables.Add(DTDict)
            ' Loads the whole data dictionary with no primary key; only tables whose name appears
            ' in its [Table] column are merged.
            SetDataTablefromSQLite(DataFileDir & "DataDict.db", "SELECT * FROM DataDict", "", DTDict)
            Dim i = 0
            Do While i <= (DT.Rows.Count - 1)
                If DTDict.Select("[Table] = '" & DT.Rows(i)(0).ToString & "'").Count > 0 Then
                    drCommand.Close()
                    ' The augment reader for the table list was fully consumed by DT.Load, so
                    ' closing it and reusing cmd for the table's own rows is fine; DTAct holds the
                    ' augment data for this table.
                    cmd.CommandText = "SELECT * FROM [" & DT.Rows(i)(0).ToString & "]"
                    drCommand = cmd.ExecuteReader()
                    DTAct = New DataTable()
                    ds.Tables.Add(DTAct)
                    DTAct.Load(drCommand)

                    Dim FldsToAdd As New List(Of String)
                    cmdAct.CommandText = "SELECT * FROM [" & DT.Rows(i)(0).ToString & "]"
                    drAct = cmdAct.ExecuteReader()
                    DTflds = New DataTable()
                    ds.Tables.Add(DTflds)
                    DTflds.Load(drAct)
                    Dim n As Integer
                    ' Columns 0 and 1 are taken to be Country and FIPS_CODE, so only columns from
                    ' index 2 onward are checked against the history table.
                    For n = 2 To DTAct.Columns.Count - 1
                        If Not DTflds.Columns.Contains(DTAct.Columns(n).ColumnName) Then
                            FldsToAdd.Add(DTAct.Columns(n).ColumnName)
                        End If
                    Next
                    If FldsToAdd.Count > 0 Then
                        ' The new table keeps Country and FIPS_CODE first and types every other
                        ' column as DOUBLE(53). selFldStr lists only columns that already exist,
                        ' so the INSERT ... SELECT copies old data, and the added columns start as
                        ' NULL.
                        Dim cmdStr As String = "CREATE TABLE """ & DT.Rows(i)(0).ToString & """ (""Country"" VARCHAR(255), ""FIPS_CODE"" VARCHAR(255)"
                        Dim insFldStr As String = "INSERT INTO [" & DT.Rows(i)(0).ToString & "]("
                        Dim selFldStr As String = "Country, FIPS_CODE"
                        Dim ItemF As String
                        Dim iVal As Integer
                        Dim iP As Integer = 2
                        For Each ItemF In FldsToAdd
                            iVal = 0
                            ' Merges each new column into the existing order: existing columns
                            ' whose names parse as integers and sort before the new name are
                            ' written first. Example: existing 2000, 2001, Earliest, MostRecent
                            ' and new 2002 gives 2000, 2001 (both less than "2002"), stops at
                            ' "Earliest" (it does not parse), then writes 2002. The comparison is
                            ' on strings, which orders year names of equal length the same way as
                            ' numbers.
                            Do While ItemF > DTflds.Columns(iP).ColumnName And Int32.TryParse(DTflds.Columns(iP).ColumnName, iVal)
                                cmdStr = cmdStr & ", """ & DTflds.Columns(iP).ColumnName & """ DOUBLE(53)"
                                selFldStr = selFldStr & ", [" & DTflds.Columns(iP).ColumnName & "]"
                                iP += 1
                                If iP >= DTflds.Columns.Count Then
                                    Exit Do
                                End If
                            Loop
                            cmdStr = cmdStr & ", """ & ItemF & """ DOUBLE(53)"

                        Next
                        ' Any remaining existing columns, such as Earliest and MostRecent in the
                        ' example above, are appended after the merged year columns in their
                        ' original order.
                        Do While iP < DTflds.Columns.Count
                            cmdStr = cmdStr & ", """ & DTflds.Columns(iP).ColumnName & """ DOUBLE(53)"
                            selFldStr = selFldStr & ", [" & DTflds.Columns(iP).ColumnName & "]"
                            iP += 1
                        Loop
                        cmdStr = cmdStr & ")"
                        drAct.Close()
                        DTflds = Nothing
                        ' The old table is renamed first so the new table can take its name; the
                        ' rows are copied back from the tmp table, which is then dropped.
                        cmdAct.CommandText = "ALTER TABLE [" & DT.Rows(i)(0).ToString & "] RENAME TO [tmp" & DT.Rows(i)(0).ToString & "]"
                        cmdAct.ExecuteNonQuery()
                        cmdAct.CommandText = cmdStr
                        cmdAct.ExecuteNonQuery()
                        cmdAct.CommandText = insFldStr & selFldStr & ") SELECT " & selFldStr & " FROM [tmp" & DT.Rows(i)(0).ToString & "]"
                        cmdAct.ExecuteNonQuery()
                        cmdAct.CommandText = "DROP TABLE [tmp" & DT.Rows(i)(0).ToString & "]"
                        cmdAct.ExecuteNonQuery()
                    End If


                    Dim UpdateCmd As String = "UPDATE [" & DT.Rows(i)(0).ToString & "] SET "
                    Dim SetStr As String = ""
                    Dim iX As Integer

                    For iX = 1 To iCount
                        ' The country name has its quotes doubled for the DataTable.Select filter
                        ' syntax; a Nothing entry is matched as an empty string.
                        Dim ProjRows = DTAct.Select("Country = '" & If(CList(iX), "").Replace("'", "''") & "'")
                        If ProjRows.Count > 0 Then
                            SetStr = ""
                            ' Country goes into the SQL commands as the $Country parameter, so it
                            ' needs no quoting there; the column values are written into the SQL
                            ' text as literals.
                            Dim WhereStr As String = " WHERE Country = $Country"
                            cmdAct.Parameters.Clear()
                            cmdAct.Parameters.AddWithValue("$Country", If(CList(iX), ""))
                            Dim ip As Integer
                            Dim iVal As Integer
                            For ip = 2 To DTAct.Columns.Count - 1
                                ' Only columns named with an integer (years) and holding a value
                                ' in the first matching augment row go into the SET clause, so
                                ' null augment cells leave existing history values in place.
                                If Int32.TryParse(DTAct.Columns(ip).ColumnName, iVal) And Not Convert.IsDBNull(ProjRows(0)(ip)) Then
                                    If SetStr > "" Then
                                        SetStr = SetStr & ", "
                                    End If
                                    ' InvariantCulture keeps a '.' decimal separator in the SQL
                                    ' literal whatever the machine's regional settings.
                                    SetStr = SetStr & "[" & DTAct.Columns(ip).ColumnName & "] = " & Convert.ToString(ProjRows(0)(ip), CultureInfo.InvariantCulture)
                                End If
                            Next
                            If "" < SetStr Then
                                cmdAct.CommandText = UpdateCmd + SetStr + WhereStr
                                cmdAct.ExecuteNonQuery()
                            End If
                            ' The reader opened earlier on cmdAct is closed before the command is
                            ' run again as a query for this country's updated row.
                            drAct.Close()
                            cmdAct.CommandText = "SELECT * FROM [" & DT.Rows(i)(0).ToString & "]" & WhereStr
                            drAct = cmdAct.ExecuteReader()
                            DTflds = New DataTable()
                            ds.Tables.Add(DTflds)
                            DTflds.Load(drAct)

                            If DTflds.Rows.Count > 0 Then
                                SetStr = ""
                                ' Scans year columns left to right and skips the last two columns,
                                ' which are taken to be Earliest and MostRecent. Earliest is set
                                ' to the value of the first non-null year; for example, NULL, 4.5,
                                ' 6.0 gives Earliest = 4.5.
                                For ip = 2 To DTflds.Columns.Count - 3
                                    If Not Convert.IsDBNull(DTflds.Rows(0)(ip)) Then
                                        SetStr = "Earliest = " & Convert.ToString(DTflds.Rows(0)(ip), CultureInfo.InvariantCulture)
                                        Exit For
                                    End If
                                Next

                                ' Scans the same range right to left, so in the same example
                                ' MostRecent = 6.0. If no year has a value, SetStr stays empty and
                                ' no UPDATE runs.
                                For ip = DTflds.Columns.Count - 3 To 2 Step -1
                                    If Not Convert.IsDBNull(DTflds.Rows(0)(ip)) Then
                                        SetStr = SetStr & ", MostRecent = " & Convert.ToString(DTflds.Rows(0)(ip), CultureInfo.InvariantCulture)
                                        Exit For
                                    End If
                                Next
                                If SetStr > "" Then
                                    cmdAct.CommandText = UpdateCmd + SetStr + WhereStr
                                    cmdAct.ExecuteNonQuery()
                                End If
                            End If
                        End If
                    Next
                    DTAct = Nothing
                    DTflds = Nothing
                End If
                i += 1
            Loop

            Finally
            ' Both connections are closed in Finally so an SQL error partway through a table still
            ' releases the database files before the exception goes on.
            IfsHistProjectCon.Close()

            IfsHistCon.Close()
            End Try
            FileCopyCheck(DataFileDir & "ifsHistSeries.db", PutFdrvRun & "ifsHistSeries.db")
        End If
    End Sub

    ''' <summary>
    ''' Runs strSQL against the SQLite file at DBPath and loads the rows into the caller's
    ''' DataTable. When IndexCol is not empty, that column becomes the primary key. The connection
    ''' is opened before the Try, so an open failure goes straight to the caller.
    ''' </summary>
    Public Sub SetDataTablefromSQLite(DBPath As String, strSQL As String, IndexCol As String, ByRef DT As DataTable)
        Dim connectionString = "DataSource=" & DBPath & ";"
        Dim ifsCon = New SqliteConnection(connectionString)
        ifsCon.Open()
        Dim cmd As SqliteCommand
        Dim drCommand As SqliteDataReader

        Try
            cmd = ifsCon.CreateCommand()
            cmd.CommandText = strSQL
            drCommand = cmd.ExecuteReader()
            DT.Load(drCommand)
            drCommand.Close()
            If IndexCol <> "" Then
                DT.PrimaryKey = New DataColumn() {DT.Columns(IndexCol)}
            End If
        Catch ex As Exception
            ' After a failed load, the key is still set on whatever the table holds; if that fails
            ' too, the caller's DT reference is set to Nothing through ByRef, and the exception
            ' goes no further.
            Try
                If DT.IsInitialized Then
                    If IndexCol <> "" Then
                        DT.PrimaryKey = New DataColumn() {DT.Columns(IndexCol)}
                    End If
                End If
            Catch exe As Exception
                Dim msg As String = exe.Message
                DT = Nothing

            End Try
        Finally
            ifsCon.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds Tblname with Country, FIPS_CODE, every year in currYrs, new year columns
    ''' YearStart..YearEnd, then Earliest and MostRecent. Example: currYrs {2000, 2001} with years
    ''' 2002 to 2003 gives columns 2000..2003. If YearStart &gt; YearEnd, no year is added. A year
    ''' that is in both currYrs and the range produces the same column name twice in the CREATE.
    ''' </summary>
    Public Sub AddYearFields(cmd As SqliteCommand, Tblname As String, currYrs() As Short, YearStart As Integer, YearEnd As Integer)
        'cmd must have an open connection
        Dim cmdStr As String = "ALTER TABLE [" & Tblname & "] RENAME TO [tmp" & Tblname & "]"
        cmd.CommandText = cmdStr
        cmd.ExecuteNonQuery()
        cmdStr = "CREATE TABLE """ & Tblname & """ (""Country"" VARCHAR(255), ""FIPS_CODE"" VARCHAR(255)"
        Dim selFldStr As String = "Country, FIPS_CODE"

        Dim ip As Integer
        Dim iY As Integer
        ' The old table must have every column named in currYrs, since these names are also used
        ' in the SELECT that copies the rows.
        For ip = 0 To currYrs.Length - 1
            selFldStr = selFldStr & ", [" & currYrs(ip).ToString & "]"
            cmdStr = cmdStr & ", """ & currYrs(ip).ToString & """ DOUBLE(53)"
        Next

        For iY = YearStart To YearEnd

            cmdStr = cmdStr & ", """ & iY.ToString & """ DOUBLE(53)"

        Next
        cmdStr = cmdStr & ", Earliest DOUBLE(53)"
        cmdStr = cmdStr & ", MostRecent DOUBLE(53))"
        cmd.CommandText = cmdStr
        cmd.ExecuteNonQuery()
        ' Copies Country, FIPS_CODE and the existing year values; the new year columns start as
        ' NULL.
        cmdStr = "INSERT INTO [" & Tblname & "](" & selFldStr & ") SELECT " & selFldStr & " FROM [tmp" & Tblname & "]"
        cmd.CommandText = cmdStr
        cmd.ExecuteNonQuery()
        ' Earliest and MostRecent are copied with correlated subqueries keyed on Country rather
        ' than in the INSERT, so the tmp table must have both columns and Country should identify
        ' one row.
        cmdStr = "UPDATE [" & Tblname & "] SET Earliest = (SELECT Earliest FROM [tmp" & Tblname & "] AS t WHERE t.Country = [" & Tblname & "].Country)"
        cmd.CommandText = cmdStr
        cmd.ExecuteNonQuery()
        cmdStr = "UPDATE [" & Tblname & "] SET MostRecent = (SELECT MostRecent FROM [tmp" & Tblname & "] AS t WHERE t.Country = [" & Tblname & "].Country)"
        cmd.CommandText = cmdStr
        cmd.ExecuteNonQuery()
        cmdStr = "DROP TABLE [tmp" & Tblname & "]"
        cmd.CommandText = cmdStr
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Summation aggregator whose only change is to report DefaultPolicy as its coalesce policy.
    ''' </summary>
    Public Class DefaultSumAggregator
        Inherits SumAggregator

        Public Overrides ReadOnly Property Policy As CoalescePolicy
            Get
                Return DefaultPolicy
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Weighted average whose weights are the CPOP dictionary; Weights returns whatever has been
    ''' assigned to CPOP, or Nothing if nothing has.
    ''' </summary>
    Public Class PopWeightedAverageAggregator
        Inherits WeightedAverageAggregator

        Public Overrides ReadOnly Property Policy As CoalescePolicy
            Get
                Return DefaultPolicy
            End Get
        End Property

        Public Overrides ReadOnly Property Weights As IDictionary(Of String, Single?)
            Get
                Return CPOP
            End Get
        End Property

        ''' <summary>
        ''' CPOP is marked with ImportsAsset("CPOP"); Weights reads it as it is when accessed.
        ''' </summary>
        <ImportsAsset("CPOP")>
        Public Property CPOP As IDictionary(Of String, Single?)
    End Class

    ''' <summary>
    ''' Same as the population-weighted aggregator, but the weights come from the CGDP dictionary.
    ''' </summary>
    Public Class GdpWeightedAverageAggregator
        Inherits WeightedAverageAggregator

        Public Overrides ReadOnly Property Policy As CoalescePolicy
            Get
                Return DefaultPolicy
            End Get
        End Property

        Public Overrides ReadOnly Property Weights As IDictionary(Of String, Single?)
            Get
                Return CGDP
            End Get
        End Property

        <ImportsAsset("CGDP")>
        Public Property CGDP As IDictionary(Of String, Single?)
    End Class

    ''' <summary>
    ''' Least-squares polynomial fit. XYAdd adds up power sums, and reading Item or RegVal solves
    ''' the normal equations on demand. Changing Degree clears all added points, so set it before
    ''' adding data.
    ''' </summary>
    Public Class RegressionObject
        ''' <summary>
        ''' Upper bound on the degree; SumX needs powers up to 2*MaxO, and M is the (MaxO+1) by
        ''' (MaxO+2) augmented matrix.
        ''' </summary>
        Private Const MaxO As Integer = 25 ' constant max O
        ' 2n-2 is max power in SumX()
        Private GlobalO As Integer
        Private Finished As Boolean
        Private SumX(2 * MaxO) As Double
        Private SumYX(MaxO) As Double
        Private M(MaxO, MaxO + 1) As Double
        Private C(MaxO) As Double

        Public Sub Init()
            Dim I As Integer
            Finished = False
            For I = 0 To MaxO
                SumX(I) = 0
                SumX(I + MaxO) = 0
                SumYX(I) = 0
                C(I) = 0
            Next
        End Sub

        ' Class constructor
        Public Sub New()
            ' The default degree is 2, which is a quadratic fit.
            Init()
            GlobalO = 2
        End Sub

        ''' <summary>
        ''' Solves the (O+1)-variable system in M (right-hand side in column O+1) by Gaussian
        ''' elimination with partial pivoting, then back substitution into C(0..O).
        ''' </summary>
        Private Sub GaussSolve(O As Integer)
            Dim I As Integer, J As Integer, K As Integer, T As Integer
            Dim D As Double
            T = O + 1
            ' matrix formation
            For I = 0 To O
                K = I
                D = Math.Abs(M(K, I))
                For J = I + 1 To O
                    If D < Math.Abs(M(J, I)) Then
                        K = J
                        D = Math.Abs(M(K, I))
                    End If
                Next
                If I < K Then
                    For J = I To T
                        D = M(I, J) : M(I, J) = M(K, J) : M(K, J) = D
                    Next
                End If
                For J = I + 1 To O
                    D = M(J, I) / M(I, I)
                    M(J, I) = 0
                    For K = I + 1 To T
                        M(J, K) = M(J, K) - (M(I, K) * D)
                    Next
                Next
            Next

            ' back substitution , finding non-zeroed coeffs
            For I = O To 0 Step -1
                ' Back substitution from the last unknown upward: C(I) = (rhs − Σ M(I,K)·C(K)) /
                ' M(I,I), using the C values just found for the rows below.
                D = M(I, T)
                For K = I + 1 To O
                    D = D - (M(I, K) * C(K))
                Next
                C(I) = D / M(I, I)
            Next

            Finished = True
        End Sub

        ''' <summary>
        ''' Normal equations: M(I,J) = Σx^(I+J) and the right-hand side is Σy·x^I. For points
        ''' (0,1),(1,3),(2,5) at degree 2, the first row is 3, 3, 5 | 9.
        ''' </summary>
        Private Sub BuildMatrix(O As Integer)
            Dim I As Integer, J As Integer
            Dim T As Integer
            T = O + 1
            For I = 0 To O
                For J = 0 To O
                    M(I, J) = SumX(I + J)
                Next
                M(I, T) = SumYX(I)
            Next
        End Sub

        ''' <summary>
        ''' Rewrites only the right-hand-side column, leaving the coefficient part of M as it is.
        ''' </summary>
        Private Sub FinalizeMatrix(O As Integer)
            Dim I As Integer, T As Integer
            T = O + 1
            For I = 0 To O
                M(I, T) = SumYX(I)
            Next
        End Sub

        ' read/write, returns/initiates the number of points
        ' added to the structure
        Public Property XYCount() As Integer
            Get
                ' SumX(0) is the sum of x^0, so it equals the number of points added.
                XYCount = CInt(SumX(0))
            End Get
            Set(value As Integer)
                ' not available for external usage
            End Set
        End Property

        ' write only, does regression calculations
        Private Sub Solve()
            Dim O As Integer ' adjusted degree, N.A. for external usage

            ' The effective degree is lowered to count−1 when there are too few points; with no
            ' points it is −1, and Solve returns leaving Finished False and C at zero.
            O = GlobalO
            If XYCount <= O Then
                O = XYCount - 1
            End If
            If O < 0 Then
                Exit Sub
            End If

            BuildMatrix(O)
            Try
                GaussSolve(O)
            Catch ex As Exception

                ' in case of singular matrix error
                ' presuming zero free term of regression
                ' and repeating regression calculations
                If 1 < O Then
                    C(0) = 0.0
                    O = O - 1
                    FinalizeMatrix(O)
                End If
            End Try
        End Sub

        ' read/write, solve regression if not yet solved,
        ' returns coefficients
        Default Public Property Item(Exponent As Integer) As Double
            Get
                Dim A As Integer ' zero A for all Exponent values
                ' when regression structure is not (yet) initialized
                If Not Finished Then
                    Solve()
                End If
                ' A negative exponent is read as its absolute value. For the three points above,
                ' the fit is y = 1 + 2x, so Item(1) = 2, Item(2) = 0, and Item(5) = 0 because 5
                ' exceeds the effective degree.
                A = Math.Abs(Exponent)
                Dim O As Integer

                O = GlobalO
                If XYCount <= O Then
                    O = XYCount - 1
                End If
                If O < A Then
                    Item = 0.0
                Else
                    Item = C(A)
                End If
            End Get
            Set(value As Double)
                ' no writeback
            End Set
        End Property

        ' read/write, returns degree of regression
        Public Property Degree() As Integer
            Get
                Degree = GlobalO
            End Get
            Set(value As Integer)
                ' Rejects degrees outside 0..MaxO. Valid changes call Init, so points added
                ' earlier are discarded.
                If value < 0 Or MaxO < value Then
                    Throw New Exception(value & " is an invalid property value! Use 0<= Degree <= " & MaxO)
                End If
                Init()
                GlobalO = value
            End Set
        End Property

        ' adds point to regression structure
        Public Sub XYAdd(NewX As Double, NewY As Double)
            Dim I As Integer
            Dim U As Integer
            Dim T As Double
            ' set Finished to False when new point is added
            Finished = False
            ' Adding a point marks the fit unsolved. Example at degree 2 with x=2, y=5: SumX(0..4)
            ' grows by 1, 2, 4, 8, 16, and SumYX(0..2) grows by 5, 10, 20.
            U = 2 * GlobalO
            T = 1
            For I = 0 To GlobalO
                SumX(I) = SumX(I) + T
                SumYX(I) = SumYX(I) + (NewY * T)
                T = T * NewX
            Next
            ' The higher powers up to 2*GlobalO are needed only in SumX, not SumYX; T already
            ' holds x^(GlobalO+1) when this loop starts.
            For I = GlobalO + 1 To U
                SumX(I) = SumX(I) + T
                T *= NewX
            Next
        End Sub

        ' read only, returns regression values with
        ' given coefficients at given point
        Public Function RegVal(X As Double) As Double
            Dim Y As Double ' regression value
            Dim I As Integer
            ' solve regression if not yet solved
            If Not Finished Then
                Solve()
            End If
            Y = 0.0
            Dim O As Integer

            O = GlobalO
            If XYCount <= O Then
                O = XYCount - 1
            End If
            For I = 0 To O
                Y = Y + (C(I) * X ^ I)
            Next
            RegVal = Y

        End Function
    End Class
End Module
