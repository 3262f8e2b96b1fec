' Computes stunting percentages for each region in each forecast year and stores the
' stunting-by-cohort array. On the first year it derives child, adult and working-age stunting
' shares from StuntingByAge and AgeDst, then records calibration shifts. On later years it
' rebuilds cohort 0's stunting from an analytic function of child malnutrition and female
' secondary completion, rescales it by those shifts, and re-aggregates the shares. Each year's
' array is written either directly or through a posted closure on a cloned copy. getRRTableName
' resolves a table name from a switch, and LoadStAgeDst fills a fixed standard age distribution.
Imports System.Linq
Imports System.Threading.Tasks.Dataflow
Imports IFs.Data
Partial Public Module HealthMod

    Private Sub IFsHealthStunting(ByVal context As IForecastContext)
        'STUNTING %
        Dim L As Integer
        Dim numCoh As Integer
        Dim i As Integer
        Dim t As Integer
        Dim Y1 As Double
        Dim y2 As Double
        Dim nextyr As Double
        Dim HLSTUNTH As Double
        Dim yTab As Single
        If IY = 1 Then
            Call StuntingInit()
            For L = 1 To NR
                HLSTUNTWORK(L) = 0.0
                If HLSTUNTCHL(L) = 0 Then
                    HLSTUNTCHL(L) = ((StuntingByAge(0, L, 1) + StuntingByAge(0, L, 2) + StuntingByAge(1, L, 1) + StuntingByAge(1, L, 2)) / 10) / (AgeDst(0, L, 1) + AgeDst(0, L, 2) + AgeDst(1, L, 1) + AgeDst(1, L, 2))
                    HLSTUNT(L) = HLSTUNTCHL(L) * 1.5
                End If
                nextyr = ((StuntingByAge(0, L, 1) + StuntingByAge(0, L, 2) + StuntingByAge(1, L, 1) + StuntingByAge(1, L, 2)) / 10) / (AgeDst(0, L, 1) + AgeDst(0, L, 2) + AgeDst(1, L, 1) + AgeDst(1, L, 2))
                HlChildstuntingshift(L) = HLSTUNTCHL(L) / nextyr

                ' Cohort to start age: 0 and 1 map to themselves, and from 2 on the start age is
                ' (numCoh-1)*5, so 2 gives 5 and 4 gives 15. A cohort counts if it overlaps the
                ' years from workageentry up to workageretire-1.
                For numCoh = 0 To NCohorts
                    If numCoh < 2 Then
                        i = numCoh
                    Else
                        i = (numCoh - 1) * 5
                    End If
                    If i > workageentry(L) - 5 And i < workageretire(L) Then
                        ' Cohort straddling entry: only the single-year fAgeDst share from entry
                        ' to i+4 is weighted in. With entry 17 and i=15, that is ages 17 to 19
                        ' divided by the cohort's AgeDst. A zero cohort population gives weight 0
                        ' rather than dividing.
                        If i < workageentry(L) Then
                            Y1 = 0
                            y2 = 0
                            For t = workageentry(L) To i + 4
                                Y1 += fAgeDst(t, L, 1)
                                y2 += fAgeDst(t, L, 2)
                            Next
                            If AgeDst(numCoh, L, 1) > 0 Then
                                Y1 = Y1 / AgeDst(numCoh, L, 1)
                            Else
                                Y1 = 0
                            End If
                            If AgeDst(numCoh, L, 2) > 0 Then
                                y2 = y2 / AgeDst(numCoh, L, 2)
                            Else
                                y2 = 0
                            End If
                            HLSTUNTWORK(L) = HLSTUNTWORK(L) + StuntingByAge(numCoh, L, 1) * Y1 + StuntingByAge(numCoh, L, 2) * y2
                        ElseIf i + 4 >= workageretire(L) Then
                            Y1 = 0
                            y2 = 0
                            For t = i To workageretire(L) - 1
                                Y1 += fAgeDst(t, L, 1)
                                y2 += fAgeDst(t, L, 2)
                            Next
                            If AgeDst(numCoh, L, 1) > 0 Then
                                Y1 = Y1 / AgeDst(numCoh, L, 1)
                            Else
                                Y1 = 0
                            End If
                            If AgeDst(numCoh, L, 2) > 0 Then
                                y2 = y2 / AgeDst(numCoh, L, 2)
                            Else
                                y2 = 0
                            End If
                            HLSTUNTWORK(L) = HLSTUNTWORK(L) + StuntingByAge(numCoh, L, 1) * Y1 + StuntingByAge(numCoh, L, 2) * y2
                        Else
                            HLSTUNTWORK(L) = HLSTUNTWORK(L) + StuntingByAge(numCoh, L, 1) + StuntingByAge(numCoh, L, 2)
                        End If
                    End If
                Next numCoh
                ' With zero working population the raw sum is left undivided. The /10 scaling
                ' matches the other shares.
                If POPWORKING(L) > 0 Then
                    HLSTUNTWORK(L) = HLSTUNTWORK(L) / 10 / POPWORKING(L)
                End If
            Next L
            If MultiThreading Then
                ' The post runs later on the buffer, so the array is cloned and the year fixed
                ' now. Later edits to StuntingByAge or IY then cannot change what is written.
                Dim stuntCopy = DirectCast(StuntingByAge.Clone(), Double(,,))
                Dim stuntYear = IY + FirstYear - 1
                ifs_buffer.Post(Sub()
                                    ifsPopWorkDB.BulkInsertStunt(stuntCopy, NCohorts, NR, stuntYear)
                                End Sub)
            Else
                ifsPopWorkDB.BulkInsertStunt(StuntingByAge, NCohorts, NR, IY + FirstYear - 1)
            End If
        End If
        Dim sXY As String
        Dim xVal1 As Single
        Dim vdaray(1) As Single
        Dim varray(1) As String
        sXY = "Child Stunting vs Child Malnutrition and Adult Female Sec. Completion"
        'Get Soc Evol -> Child Nutrition Shift
        If IY = 1 Then
            ' ReDim without Preserve clears the shift arrays, so they hold only first-year
            ' calibration.
            ReDim StuntingByAgeShift(NR, 2)
            ReDim iStuntVal(NR)
        End If
        Dim tName As String
        ' Builds the table name from BaseYear. getFunctionNameYrOrMstRct then resolves it with the
        ' context before XYTABL uses it.
        tName = "GDP/Capita (PPP 2005) Versus Stunting (" + CStr(BaseYear) + ") Log"
        tName = getFunctionNameYrOrMstRct(tName, BaseYear, context)
        For L = 1 To NR
            vdaray(0) = MALNCHP(L)
            vdaray(1) = EDSECPER(L, 2)
            varray(0) = "MALNCHP"
            varray(1) = "EDSECPER(Female)"
            AnalFunc(sXY, vdaray, xVal1, varray, context)
            ' The floor of 0.1 means the additive branch below is taken only when the function
            ' value sits exactly at the floor.
            xVal1 = AMAX(xVal1, 0.1)
            If IY = 1 Then
                iStuntVal(L) = xVal1 'initial population historically bound by data
                ' Calibrates cohort 0's stunting ratio against the function value. If the ratio is
                ' 0.3 and xVal1 is 0.2, the shift is 1.5; a later xVal1 of 0.18 then gives 0.27 ×
                ' AgeDst. At the floor the shift is a difference instead.
                If xVal1 > 0.1 Then
                    StuntingByAgeShift(L, 1) = StuntingByAge(0, L, 1) / AgeDst(0, L, 1) / xVal1
                    StuntingByAgeShift(L, 2) = StuntingByAge(0, L, 2) / AgeDst(0, L, 2) / xVal1
                Else
                    StuntingByAgeShift(L, 1) = StuntingByAge(0, L, 1) / AgeDst(0, L, 1) - xVal1
                    StuntingByAgeShift(L, 2) = StuntingByAge(0, L, 2) / AgeDst(0, L, 2) - xVal1
                End If
            Else
                ' Adds malnchpsamtostunt times the change in MALNCHPSAM since the stored value.
                ' Storing the current value right after makes each year respond only to that
                ' year's change.
                xVal1 = xVal1 + malnchpsamtostunt * (MALNCHPSAM(L) - SMALNCHPSAM(L))
                SMALNCHPSAM(L) = MALNCHPSAM(L)
                ' The branch is chosen by the first-year value, so each region keeps the same
                ' multiplicative or additive form across all years.
                If iStuntVal(L) > 0.1 Then
                    StuntingByAge(0, L, 1) = StuntingByAgeShift(L, 1) * xVal1 * AgeDst(0, L, 1)
                    StuntingByAge(0, L, 2) = StuntingByAgeShift(L, 2) * xVal1 * AgeDst(0, L, 2)
                Else
                    StuntingByAge(0, L, 1) = (StuntingByAgeShift(L, 1) + xVal1) * AgeDst(0, L, 1)
                    StuntingByAge(0, L, 2) = (StuntingByAgeShift(L, 2) + xVal1) * AgeDst(0, L, 2)
                End If
                HLSTUNT(L) = 0.0
                HLSTUNTWORK(L) = 0.0
                For ia = 0 To NCohorts
                    ' Cohorts above 3 start at age 15 or older, matching the divisor POP minus
                    ' POPLE15 used for HLSTUNT below.
                    If ia > 3 Then
                        HLSTUNT(L) = HLSTUNT(L) + StuntingByAge(ia, L, 1) + StuntingByAge(ia, L, 2)
                    End If
                    If ia < 2 Then
                        i = ia
                    Else
                        i = (ia - 1) * 5
                    End If
                    If i > workageentry(L) - 5 And i < workageretire(L) Then
                        If i < workageentry(L) Then
                            Y1 = 0
                            y2 = 0
                            For t = workageentry(L) To i + 4
                                Y1 += fAgeDst(t, L, 1)
                                y2 += fAgeDst(t, L, 2)
                            Next
                            If AgeDst(ia, L, 1) > 0 Then
                                Y1 = Y1 / AgeDst(ia, L, 1)
                            Else
                                Y1 = 0
                            End If
                            If AgeDst(ia, L, 2) > 0 Then
                                y2 = y2 / AgeDst(ia, L, 2)
                            Else
                                y2 = 0
                            End If
                            HLSTUNTWORK(L) = HLSTUNTWORK(L) + StuntingByAge(ia, L, 1) * Y1 + StuntingByAge(ia, L, 2) * y2
                        ElseIf i + 4 >= workageretire(L) Then
                            Y1 = 0
                            y2 = 0
                            For t = i To workageretire(L) - 1
                                Y1 += fAgeDst(t, L, 1)
                                y2 += fAgeDst(t, L, 2)
                            Next
                            If AgeDst(ia, L, 1) > 0 Then
                                Y1 = Y1 / AgeDst(ia, L, 1)
                            Else
                                Y1 = 0
                            End If
                            If AgeDst(ia, L, 2) > 0 Then
                                y2 = y2 / AgeDst(ia, L, 2)
                            Else
                                y2 = 0
                            End If
                            HLSTUNTWORK(L) = HLSTUNTWORK(L) + StuntingByAge(ia, L, 1) * Y1 + StuntingByAge(ia, L, 2) * y2
                        Else
                            HLSTUNTWORK(L) = HLSTUNTWORK(L) + StuntingByAge(ia, L, 1) + StuntingByAge(ia, L, 2)
                        End If
                    End If
                Next ia
                'CALCULATE PERCENT EFFECTED BY CHILD MALNUTRITION
                HLSTUNTCHL(L) = ((StuntingByAge(0, L, 1) + StuntingByAge(0, L, 2) + fStuntingByAge(0, L, 1) + fStuntingByAge(0, L, 2) + StuntingByAge(1, L, 1) + StuntingByAge(1, L, 2)) / 10) / (AgeDst(0, L, 1) + AgeDst(0, L, 2) + fAgeDst(0, L, 1) + fAgeDst(0, L, 2) + AgeDst(1, L, 1) + AgeDst(1, L, 2))
                ' A first-year ratio above 1 passes through ConvergeOverTime with arguments 1 and
                ' 100. A ratio at or below 1 is applied unchanged. The hlstuntchlm multiplier then
                ' applies and the result is clamped to 0 to 99.
                If HlChildstuntingshift(L) > 1 Then
                    HLSTUNTCHL(L) = HLSTUNTCHL(L) * ConvergeOverTime(HlChildstuntingshift(L), 1, 100)
                Else
                    HLSTUNTCHL(L) = HLSTUNTCHL(L) * HlChildstuntingshift(L)
                End If
                HLSTUNTCHL(L) *= hlstuntchlm(L)
                HLSTUNTCHL(L) = Amin(99.0, AMAX(0.0, HLSTUNTCHL(L)))
                HLSTUNT(L) = HLSTUNT(L) / 10 / (POP(L) - POPLE15(L))
                HLSTUNT(L) = AMAX(Amin(HLSTUNT(L), 99.0), 0.0)
                If POPWORKING(L) > 0 Then
                    HLSTUNTWORK(L) = HLSTUNTWORK(L) / 10 / POPWORKING(L)
                End If
            End If
            SHLSTUNTHeight(L) = HLSTUNTH
            SHLSTUNT(L) = HLSTUNT(L) - HLSTUNTH
            'GET STUNTED VS NUTRITION EXPECTATION
            XYTABL(tName, GDPPCP(L), yTab, context)

            If IY = 1 Then
                ' The first-year offset makes HLSTUNTExp equal HLSTUNT in that year. Afterward it
                ' follows the GDP-per-capita table curve moved by that fixed gap, clamped to 0 to
                ' 80.
                HLSTUNTExpShift(L) = HLSTUNT(L) - yTab
            End If
            HLSTUNTExp(L) = yTab + HLSTUNTExpShift(L)
            HLSTUNTExp(L) = AMAX(Amin(HLSTUNTExp(L), 80.0), 0.0)
        Next L
        ' The first year was already written inside the initialisation block, so only later years
        ' are stored here, after the cohort-0 update.
        If IY > 1 Then
            If MultiThreading Then
                Dim stuntCopy = DirectCast(StuntingByAge.Clone(), Double(,,))
                Dim stuntYear = IY + FirstYear - 1
                ifs_buffer.Post(Sub()
                                    ifsPopWorkDB.BulkInsertStunt(stuntCopy, NCohorts, NR, stuntYear)
                                End Sub)
            Else
                ifsPopWorkDB.BulkInsertStunt(StuntingByAge, NCohorts, NR, IY + FirstYear - 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' ByRef lets the ReDim replace the caller's array. The caller receives NCohorts+1 elements,
    ''' with fixed shares written to indices 0 through 21.
    ''' </summary>
    Private Sub LoadStAgeDst(ByRef StdAgeDst As Single())
        ReDim StdAgeDst(NCohorts)
        StdAgeDst(0) = 0.0186
        StdAgeDst(1) = 0.0700
        StdAgeDst(2) = 0.0869
        StdAgeDst(3) = 0.0860
        StdAgeDst(4) = 0.0847
        StdAgeDst(5) = 0.0822
        StdAgeDst(6) = 0.0793
        StdAgeDst(7) = 0.0761
        StdAgeDst(8) = 0.0715
        StdAgeDst(9) = 0.0659
        StdAgeDst(10) = 0.0604
        StdAgeDst(11) = 0.0537
        StdAgeDst(12) = 0.0455
        StdAgeDst(13) = 0.0372
        StdAgeDst(14) = 0.0296
        StdAgeDst(15) = 0.0221
        StdAgeDst(16) = 0.0152
        StdAgeDst(17) = 0.0091
        StdAgeDst(18) = 0.0044
        StdAgeDst(19) = 0.0015
        StdAgeDst(20) = 0.0004
        StdAgeDst(21) = 0.00005

    End Sub
    Private Function getRRTableName() As String
        ' A zero switch skips the database and returns the default table name.
        If HLPROXDRVRRSW <> 0 Then
            Using db = New IFsContext
                ' SingleOrDefault returns Nothing when no row has the ID and throws if more than
                ' one does. The Using block disposes the context on either return path.
                Dim rrs = db.HealthProxDrivRRsList.SingleOrDefault(Function(g) g.ID = HLPROXDRVRRSW)
                If rrs IsNot Nothing Then
                    Return rrs.TableName
                Else
                    Debug.Print("Table for RRs Not found, the Default will be used - Health Module")
                    Return "HealthProxDrivRRs"
                End If
            End Using
        Else
            Return "HealthProxDrivRRs"
        End If
    End Function
End Module
