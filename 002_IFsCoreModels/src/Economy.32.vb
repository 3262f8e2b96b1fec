' Fits, for each sector and each of two skill levels, a power curve linking labor per unit of
' value added to GDP per capita across regions, then writes the fitted curves into the TablFunc
' SQLite table. The first pass fills the K, M, SIGMA and STDDEV grids by running a log-log
' least-squares fit on the regions that have positive data. The second pass turns each grid cell
' into a uniquely named row, inserting it or updating it in place. The database is then copied to
' the data folder and a restart note is added to the progress file. The ErrMSG text is reset
' before each stage so that a failure names the stage where it happened.
Imports IFs.Data
Imports System.Data.Common
Imports System.IO
Imports Microsoft.Data.Sqlite

Partial Public Module Economy

#Region "Economic Pre-Processing"

    Partial Public Class EconomicAggregator
        Inherits Commons.GdpWeightedAverageAggregator

#Region "Econ Function Calcs"


        ''' <summary>
        ''' Compute labor coefficient functions for detailed sectors
        ''' </summary>
        Private Sub ComputeLaborFunctionsCountry(ByVal cntx As IRebuildFacade)

            ' Compute parameters for table functions used in determining labor coefficients, by economic sector and wage level
            ' Coefficients are first calculated in terms of thousands of workers per $100k GDP,
            ' then stored in function coefficients b5 and b6 in terms of thousands of workers per $1 million GDP

            Dim Simp As New RegressionObject
            ' X and Y hold the raw GDP per capita and labor coefficient of each qualifying region,
            ' starting at index 1. YFIT and RES hold the fitted log values and the residuals for
            ' those same indices.
            Dim X() As Double
            Dim Y() As Double
            Dim YFIT() As Double
            Dim RES() As Double
            Dim n As Integer

            ' The arrays are sized to the larger of NR and the region count, so index L2 can reach
            ' the number of regions without overflowing.
            Dim NRegions As Integer = AMAX(NR, cntx.Regionalization.Keys.Count)

            ReDim X(NRegions)
            ReDim Y(NRegions)
            ReDim YFIT(NRegions)
            ReDim RES(NRegions)

            ' These grids are indexed by skill level, then sector. A cell stays 0 when its fit is
            ' never run, and the write pass relies on that to skip the row.
            Dim K(5, 10) As Double
            Dim M(5, 10) As Double
            Dim SIGMA(5, 10) As Double
            Dim STDDEV(5, 10) As Double

            Dim RESMEAN As Double = 0
            Dim AA As Double = 0
            Dim SSE As Double = 0
            Dim SST As Double = 0
            Dim BB As Double = 0
            Dim SSQRT As Double

            Dim ss As Integer
            Dim M2 As Integer
            Dim L2 As Integer
            Dim YH As Double

            Dim ErrMSG As String = "Error computing labor coefficient functions."
            Dim DCODE As String
            Dim VOuter As Single?
            Dim VInner As Single?

            Dim reg As String, LCOEFF As Single?, CLMPS1 As Single?, CONVAD As Single?
            Dim cgdppcpPos As Boolean?, cLabempsPos As Boolean?

            Try

                For M2 = 1 To 2
                    For ss = 1 To cntx.NSec

                        ' ReDim without Preserve zeroes the arrays, so a sector with fewer
                        ' qualifying regions cannot pick up points left over from the previous
                        ' sector.
                        ReDim X(NRegions)
                        ReDim Y(NRegions)
                        ReDim YFIT(NRegions)

                        With Simp
                            .Init()
                            .Degree = 1
                            L2 = 0
                            For Each reg In cntx.Regionalization.Keys
                                ' These values are nullable. A missing value makes the comparisons
                                ' below Nothing, and the If treats Nothing as false, so such
                                ' regions are dropped from the fit.
                                LCOEFF = CGDPPCP(reg)

                                CLMPS1 = CLABEMPS(reg)(ss, M2)
                                VOuter = 1000.0! * CLMPS1

                                ' The value-added divisor is floored at 0.0001. For example,
                                ' CLABEMPS 0.5 with CVADD 2 gives 500 / 2 = 250, while CVADD 0
                                ' would give 500 / 0.0001 = 5,000,000.
                                CONVAD = AMAX(0.0001!, CVADD(reg)(ss))
                                VInner = VOuter / CONVAD   ' /$100k vadd

                                cgdppcpPos = LCOEFF > 0
                                cLabempsPos = VInner > 0

                                If cgdppcpPos AndAlso cLabempsPos Then
                                    L2 = L2 + 1
                                    X(L2) = LCOEFF.Value
                                    Y(L2) = VInner.Value
                                    ' The fit is linear in logs, ln Y = AA + BB·ln X. A region
                                    ' with GDP per capita 10 and coefficient 250 therefore adds
                                    ' the point (2.303, 5.521).
                                    .XYAdd(Math.Log(X(L2)), Math.Log(Y(L2)))
                                End If
                            Next

                            ' These sentinels are never stored. K and M are filled only when at
                            ' least two regions qualify, because one point cannot define a slope.
                            AA = -9999
                            BB = -9999

                            If L2 > 1 Then
                                AA = Simp(0)
                                BB = Simp(1)
                                ' Undoing the log gives Y = K·X^M, where K = e^AA and M is the
                                ' slope. These are the values later saved as b5 and b6.
                                K(M2, ss) = Math.Exp(AA)
                                M(M2, ss) = BB
                            End If
                        End With

                        ' Equivalent to running SimpleLinRegression in TABLES.PRIVATE.SR

                        If L2 > 1 Then
                            SSE = 0
                            YH = 0
                            For n = 1 To L2
                                ' YFIT is kept in log space, so the residuals and the sums of
                                ' squares are all measured in ln Y.
                                YFIT(n) = AA + BB * Math.Log(X(n))
                                SSE = SSE + (Math.Log(Y(n)) - YFIT(n)) ^ 2
                                YH = YH + Math.Log(Y(n))
                            Next n

                            YH = YH / L2
                            SST = 0

                            For n = 1 To L2
                                SST = SST + (Math.Log(Y(n)) - YH) ^ 2
                            Next n

                            ' R² = 1 − SSE/SST. If every region has the same ln Y, SST is 0 and
                            ' the Double division yields NaN rather than raising an error.
                            SIGMA(M2, ss) = 1 - SSE / SST

                            YH = YH / L2
                            ' STDDEV is same as Standard Square Error
                            ' SSQRT is Standard Square Error without adjusting for DF
                            RESMEAN = 0
                            ' Every stored pair is positive, so this test always passes. RESMEAN
                            ' ends up as the plain average of the log residuals.
                            For n = 1 To L2
                                If Y(n) > 0.0 And X(n) > 0.0 Then
                                    RES(n) = Math.Log(Y(n)) - YFIT(n)
                                    RESMEAN = RESMEAN + RES(n)
                                End If
                            Next n

                            RESMEAN = RESMEAN / L2
                            SSQRT = 0

                            For n = 1 To L2
                                If Y(n) > 0.0 And X(n) > 0.0 Then
                                    ' Dividing by L2 instead of L2 − 2 gives the population spread
                                    ' of the residuals. STDDEV stays 0 when that spread is exactly
                                    ' zero.
                                    SSQRT = SSQRT + (RES(n) - RESMEAN) ^ 2 / L2
                                End If
                            Next n

                            If SSQRT > 0 Then STDDEV(M2, ss) = Math.Sqrt(SSQRT)

                        End If

                    Next ss
                Next M2

                ErrMSG = "Error opening TablFunc.mdb in the Economic pre-processor."

                ' The file is opened from the run folder, the same file that is copied to the data
                ' folder after the Using block closes.
                Using tablfunc As New SqliteConnection("DataSource=" & PutFdrvRun & "TablFunc.db")
                tablfunc.Open()

                Dim cmd As SqliteCommand = tablfunc.CreateCommand()
                Dim qry As SqliteCommand = tablfunc.CreateCommand()
                cmd.CommandText = "PRAGMA foreign_keys = OFF;
                        PRAGMA ignore_check_constraints = ON;
                        PRAGMA journal_mode = MEMORY;
                        PRAGMA synchronous = OFF;"
                cmd.ExecuteNonQuery()

                ErrMSG = "Error writing labor coefficient functions to TablFunc"

                ' doInsert stays True until the first existing row is compared. After that, rows
                ' are updated without any further comparison.
                Dim doInsert As Boolean = True

                For ss = 1 To cntx.NSec
                    Select Case ss
                        Case 1 : DCODE = "Agriculture"
                        Case 2 : DCODE = "Energy"
                        Case 3 : DCODE = "Materials"
                        Case 4 : DCODE = "Manufactures"
                        Case 5 : DCODE = "Services"
                        Case 6 : DCODE = "ICTech"
                        Case Else : DCODE = "Unknown"
                    End Select

                    For M2 = 1 To 2

                        Dim skillType As String
                        Select Case (M2)
                            Case 1 : skillType = "Unskilled"
                            Case 2 : skillType = "Skilled"
                            Case Else : DCODE = "Unknown"
                        End Select

                        ' A resulting name reads like "GDP/Capita (PPP …) Versus Labor
                        ' Coeff(lab/$mil) (Energy)(Skilled) (first year) (Power)".
                        Dim FunctionName As String = "GDP/Capita (PPP " & ConstantDollarsYear.ToString() & ") Versus Labor Coeff(lab/$mil)"    ' gdppcp

                        FunctionName = FunctionName & " (" & DCODE & ")("
                        FunctionName = FunctionName & skillType & ")"

                        ' Determine historic mode or forecast mode
                        Dim Used, His As String, Usedpre, HisPre As String
                        ' Both branches add the same year suffix. The mode changes only the four
                        ' Yes/No usage flags.
                        If cntx.HistoricMode Then
                            FunctionName += " (" & cntx.FirstYear.ToString.Trim & ")"  ' make it unique
                            His = "Yes" : Used = "No" : HisPre = "Yes" : Usedpre = "No"
                        Else
                            FunctionName += " (" & cntx.FirstYear.ToString.Trim & ")"  ' make it unique
                            His = "No" : Used = "Yes" : HisPre = "No" : Usedpre = "Yes"
                        End If

                        FunctionName += " (Power)"

                        ' Truncation happens before the lookups, so the existence check and the
                        ' WHERE clauses match the stored 90-character name.
                        If FunctionName.Length > 90 Then ' Truncate to fit databases fields
                            FunctionName = FunctionName.Substring(0, 90)
                        End If

                        ' Cells with no fit, or with a slope of exactly zero, produce no database
                        ' row.
                        If K(M2, ss) <> 0.0 And M(M2, ss) <> 0.0 Then

                            ' Try inserting
                            qry.CommandText = "SELECT COUNT(*) FROM TablFunc WHERE [Function Name] = $func_name"
                            qry.Parameters.Clear()
                            qry.Parameters.Add("$func_name", SqliteType.Text, 90).Value = FunctionName
                            ' COUNT(*) comes back as a 64-bit integer. Zero means no row has this
                            ' name yet.
                            Dim result As Object = qry.ExecuteScalar()
                            Dim doInsert1 As Boolean = False
                            If CShort(result) = 0 Then
                                doInsert1 = True
                            End If

                            ' The insert and update statements share this parameter set. Only the
                            ' update also needs the two timestamp parameters added below.
                            cmd.Parameters.Clear()
                            cmd.Parameters.AddWithValue("$func_name", FunctionName)
                            cmd.Parameters.AddWithValue("$used", Used)
                            cmd.Parameters.AddWithValue("$his", His)
                            cmd.Parameters.AddWithValue("$usedpre", Usedpre)
                            cmd.Parameters.AddWithValue("$hispre", HisPre)
                            cmd.Parameters.AddWithValue("$yvar", "LaborCoeff(lab/$100k) (" & DCODE & ") (" & skillType & ")")
                            cmd.Parameters.AddWithValue("$b5", K(M2, ss))
                            cmd.Parameters.AddWithValue("$b6", M(M2, ss))
                            cmd.Parameters.AddWithValue("$rsq", SIGMA(M2, ss))
                            cmd.Parameters.AddWithValue("$stddev", STDDEV(M2, ss))

                            If doInsert1 Then

                                ' If Record does not exist (that has a non-zero Rsquared value), try inserting fresh record
                                Dim query As String = "INSERT INTO [TablFunc]([Function Name], UsedRun, UsedHisRun, " &
                                    "UsedPre, UsedHisPre, CoVatra, XVariable, " &
                                    "YVariable, Analytic, b5, b6, Minimum, Maximum, " &
                                    "TFuncPoints, RSquared, StdDev, Comments) " &
                                    "VALUES($func_name, $used, $his, $usedpre, $hispre, " &
                                    """No"", ""GDPPCP[0]"", $yvar, 1, " &
                                    "$b5, $b6, 0.5, " &
                                    "50, 0, $rsq, $stddev, ""Computed from GTAP Data in Econ Pre-Proc"")"
                                cmd.CommandText = query
                            Else
                                If doInsert Then
                                    ' If Record does exist (with non-zero Rsquared value) compare old and new Rsquared values and act accordingly
                                    qry.CommandText = "SELECT RSquared FROM TablFunc WHERE [Function Name] = @func_name"
                                    qry.Parameters.Clear()
                                    qry.Parameters.Add("@func_name", SqliteType.Text).Value = FunctionName
                                    ' If the first existing row already has the same R², Return
                                    ' leaves the whole method. The Using block still closes the
                                    ' connection, but the file copy, the progress note and the
                                    ' closing exception are all skipped.
                                    If CDbl(qry.ExecuteScalar()).Equals(SIGMA(M2, ss)) Then
                                        Return
                                    Else
                                        ' If Rsquared is different we stop comparing and keep updating
                                        doInsert = False
                                    End If
                                End If

                                ' The update also clears coefficients a through b4, so the row is
                                ' read only as a power curve through b5 and b6.
                                Dim updateQuery As String = "UPDATE [TablFunc] SET [UsedRun] = $used, [UsedHisRun] = $his, [UsedPre] = $usedpre, [UsedHisPre] = $hispre, [CoVatra] = ""No"", " &
                                    "XVariable = ""GDPPCP[0]"", YVariable = $yvar, Analytic = 1, " &
                                    "a = Null, b1 = Null, b2 = Null, b3 = Null, " &
                                    "b4 = Null, b5 = $b5, b6 = $b6, " &
                                    "Minimum = 0.5, Maximum = 50, RSquared = $rsq, StdDev = $stddev, " &
                                    "Comments = ""Computed from GTAP Data in Econ Pre-Proc"", CreationDate = $created, ChangeDate = $changed " &
                                    "WHERE [Function Name] = $func_name"
                                cmd.Parameters.AddWithValue("$created", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))
                                cmd.Parameters.AddWithValue("$changed", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))
                                cmd.CommandText = updateQuery
                            End If
                            ' Here the statement runs as either the insert or the update,
                            ' depending on which one was put in CommandText.
                            cmd.ExecuteNonQuery()
                        End If
                    Next M2
                Next ss
                End Using

                ErrMSG = "Error copying TablFunc from runfiles to Datafiles."
                ' The copy overwrites any TablFunc.db already in the data folder, so the data
                ' folder receives the copy that was just written.
                File.Copy(cntx.PutFdrvRun & "TablFunc.db", DataFileDir & "TablFunc.db", True)

                ErrMSG = "Error reloading Tablfunc after writing labor coefficient functions"

            Catch ex As Exception
                ' The stage message is combined with the original error, and the original
                ' exception is kept as the inner exception.
                ErrMSG = ErrMSG & " " & ex.Message
                Debug.Print(ErrMSG)
                Debugger.Break()
                Throw New Exception(ErrMSG, ex)
            End Try

            ' Record table update in progress file
            Dim fs1 As New StreamWriter(cntx.PutFdrvRun & "progress.txt", True)
            ' Opening the file in append mode keeps earlier progress lines.
            fs1.WriteLine("Table Functions were updated - Need to Restart")
            fs1.Close()

            ' Only success reaches this, since a caught error is thrown on with its cause. The
            ' method always ends in an exception unless it left through the early Return.
            Throw New Exception()

        End Sub

#End Region

    End Class
#End Region

End Module
