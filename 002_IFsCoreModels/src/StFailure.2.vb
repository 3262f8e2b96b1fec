Imports System.Data.Common
Imports IFs.Data
Imports Microsoft.Data.Sqlite
Imports NLog
Imports NLog.LayoutRenderers.Wrappers
Imports sysIO = System.IO


Partial Public Module StFailure

    Partial Public Class StFailAggregator : Inherits DefaultSumAggregator


        ''' <summary>
        ''' Builds the per-country State Failure and diplomacy inputs once per run. It reads the
        ''' historical conflict series and extends any series that ends before the base year. It
        ''' then averages event and magnitude data over year windows into the shared dictionaries,
        ''' and in non-historic mode it also writes window results and consolidated year values back
        ''' to the history database. Last, it fills the diplomacy and HTC dictionaries, calls
        ''' RegionalizeColony and stores CSFINTLWARMAG, the one dictionary this method hands to the
        ''' context.
        ''' </summary>
        <ExportsAssetAttribute("CSFINTLWARMAG")>
        Private Sub PreProcess(cntx As IRebuildFacade)
            ' c, x and iy are loop variables reused by several loops below: c walks country keys,
            ' x walks year offsets or calendar years, and iy walks the four window definitions of
            ' the non-historic branch.
            Dim c As String
            Dim x As Integer
            Dim iy As Integer

            ' processed is set only at the very end, so a run that throws partway leaves it False
            ' and the next call repeats the whole build. A completed run makes later calls return
            ' at once, before any dictionary is recreated.
            If processed Then Return

            ' Appends a status line to progress.txt in the run folder (the True argument means
            ' append). The writer is closed at once so the file is not held open during the long
            ' processing below.
            Dim sw As New sysIO.StreamWriter(cntx.PutFdrvRun & "progress.txt", True)
            sw.WriteLine("Processing Data on State Failure - Please Wait")
            sw.Close()

            ' CGDPPCP is fetched here because the INGO programmatic fallback further down applies
            ' a regression to it for countries with no data.
            CPOP = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP")
            CGDPPCP = cntx.Fetch(Of IDictionary(Of String, Single?))("CGDPPCP")

            ' Every output dictionary is created new on each build. They are filled with Add,
            ' which throws on a repeated key, so reusing an already filled dictionary would fail
            ' on the first country.
            CSFINSTABALL = New Dictionary(Of String, Single?)
            CSFINSTABMAG = New Dictionary(Of String, Single?)
            CSFINTLWARALL = New Dictionary(Of String, Single?)
            CSFINTLWARMAG = New Dictionary(Of String, Single?)
            CSFCIVILWARUCDP = New Dictionary(Of String, Single?)

            ' The Y1 dictionaries receive the onset rates computed in the third pass of each
            ' branch, not the share of affected years.
            CSFINSTABY1 = New Dictionary(Of String, Single?)
            CSFINTLWARY1 = New Dictionary(Of String, Single?)

            CSFCONSOLIDATEDALL = New Dictionary(Of String, Single?)
            CSFCONSOLIDATEDMAG = New Dictionary(Of String, Single?)
            CSFCONSOLIDATEDY1 = New Dictionary(Of String, Single?)

            CSFINTHISLON = New Dictionary(Of String, Single?)
            CSFINTHISREC = New Dictionary(Of String, Single?)
            CSFINSHISLON = New Dictionary(Of String, Single?)
            CSFINSHISREC = New Dictionary(Of String, Single?)

            CDIPLOEMBASSY = New Dictionary(Of String, Single?)
            CDIPLOIGO = New Dictionary(Of String, Single?)
            CDIPLOTREATY = New Dictionary(Of String, Single?)
            CDIPLODISTANCE = New Dictionary(Of String, Single?)
            CDIPLOINGOPROGRAM = New Dictionary(Of String, Single?)
            CDIPLOINGOADVOCACY = New Dictionary(Of String, Single?)

            CHTCGRI = New Dictionary(Of String, Single?)
            CHTCTPI = New Dictionary(Of String, Single?)

            ' Each series is loaded as an ascending year list plus a per-country value array from
            ' GetDice. Later code indexes a country's array by year minus the first listed year;
            ' for example, year 1962 with a first year of 1955 reads index 7, which relies on the
            ' listed years being consecutive.
            Dim LMX = (From y In cntx.GetYears("SeriesSFPITFEthnicWarMag") Order By y Ascending).ToArray
            Dim SFPITFWararray = cntx.GetDice("SeriesSFPITFEthnicWarMag", LMX)
            Dim LMG = (From y In cntx.GetYears("SeriesSFPITFGenocideMag") Order By y Ascending).ToArray
            Dim SFPITFGenocidearray = cntx.GetDice("SeriesSFPITFGenocideMag", LMG)
            Dim LMR = (From y In cntx.GetYears("SeriesSFPITFRevolWarMag") Order By y Ascending).ToArray
            Dim SFPITFRevolWararray = cntx.GetDice("SeriesSFPITFRevolWarMag", LMR)
            Dim LMS = (From y In cntx.GetYears("SeriesSFPITFRegTranMag") Order By y Ascending).ToArray
            Dim SFPITFRegTranMagarray = cntx.GetDice("SeriesSFPITFRegTranMag", LMS)

            Dim LEW = (From y In cntx.GetYears("SeriesSFPITFEthnicWarEv") Order By y Ascending).ToArray
            Dim SFPITFWarEvarray = cntx.GetDice("SeriesSFPITFEthnicWarEv", LEW)
            Dim LEG = (From y In cntx.GetYears("SeriesSFPITFGenocideEv") Order By y Ascending).ToArray
            Dim SFPITFGenocideEvarray = cntx.GetDice("SeriesSFPITFGenocideEv", LEG)
            Dim LER = (From y In cntx.GetYears("SeriesSFPITFRevolWarEv") Order By y Ascending).ToArray
            Dim SFPITFRevolWarEvarray = cntx.GetDice("SeriesSFPITFRevolWarEv", LER)
            Dim LES = (From y In cntx.GetYears("SeriesSFPITFRegTranEv") Order By y Ascending).ToArray
            Dim SFPITFRegTranEvarray = cntx.GetDice("SeriesSFPITFRegTranEv", LES)

            Dim LC = (From y In cntx.GetYears("SeriesSFPITFConsolidatedEv") Order By y Ascending).ToArray
            Dim SFPITFConsolidatedEvarray = cntx.GetDice("SeriesSFPITFConsolidatedEv", LC)
            Dim LCM = (From y In cntx.GetYears("SeriesSFPITFConsolidatedMag") Order By y Ascending).ToArray
            Dim SFPITFConsolidatedMagarray = cntx.GetDice("SeriesSFPITFConsolidatedMag", LCM)
            Dim LD = (From y In cntx.GetYears("SeriesSFUCDPConsolidatedEv") Order By y Ascending).ToArray
            Dim UCDPConsolidatedarray = cntx.GetDice("SeriesSFUCDPConsolidatedEv", LD)


            ' YrEnd is the last year every conflict series must reach. yMag, yConsMag and yConsEv
            ' record the last existing year of the ethnic war magnitude series and of both
            ' consolidated series before any extension.
            Dim YrEnd, yMag, yEv, yGen, yRev, yRS, yConsMag, yConsEv As Integer
            Dim changeMag As Boolean = False

            YrEnd = Commons.BaseYear


            ' The last element is the latest year because the lists were sorted ascending; an
            ' empty year list would make this index fail.
            yMag = LMX(LMX.Length - 1)
            yConsMag = LCM(LCM.Length - 1)
            yConsEv = LC(LC.Length - 1)

            ' One connection and one command serve both the column additions and every UPDATE
            ' below. The command's @country parameter is cleared and rebound per country before
            ' each group of updates.
            Using dbcn As New SqliteConnection("DataSource=" & Commons.PutFdrvRun & "ifsHistSeries.db")
                dbcn.Open()
                Dim dbcmd As SqliteCommand = dbcn.CreateCommand
                dbcmd.CommandText =
                    $"PRAGMA foreign_keys = OFF;
                        PRAGMA ignore_check_constraints = ON;
                        PRAGMA journal_mode = MEMORY;
                        PRAGMA synchronous = OFF;"
                dbcmd.ExecuteNonQuery()

                ' When a series ends before the target year, AddYearFields adds the missing year
                ' columns from yMag+1 through YrEnd. The years and values are then re-read so the
                ' arrays, and the indexes computed from them, cover the new years. Example: last
                ' year 2016 with YrEnd 2019 adds 2017, 2018 and 2019.
                If yMag < YrEnd Then
                    AddYearFields(dbcmd, "SeriesSFPITFEthnicWarMag", LMX, yMag + 1, YrEnd)
                    LMX = (From y In cntx.GetYears("SeriesSFPITFEthnicWarMag") Order By y Ascending).ToArray
                    SFPITFWararray = cntx.GetDice("SeriesSFPITFEthnicWarMag", LMX)
                    changeMag = True
                End If

                ' yEv, yGen, yRS and yRev keep the last year read before any extension. yGen, yRS
                ' and yRev are each reassigned for their event series, so at the minimum taken
                ' near the end they hold the last years of the genocide, regime transition and
                ' revolutionary war event series.
                yEv = LEW(LEW.Length - 1)

                If yEv < YrEnd Then
                    AddYearFields(dbcmd, "SeriesSFPITFEthnicWarEv", LEW, yEv + 1, YrEnd)
                    LEW = (From y In cntx.GetYears("SeriesSFPITFEthnicWarEv") Order By y Ascending).ToArray
                    SFPITFWarEvarray = cntx.GetDice("SeriesSFPITFEthnicWarEv", LEW)
                    changeMag = True
                End If

                yGen = LMG(LMG.Length - 1)

                If yGen < YrEnd Then
                    AddYearFields(dbcmd, "SeriesSFPITFGenocideMag", LMG, yGen + 1, YrEnd)
                    LMG = (From y In cntx.GetYears("SeriesSFPITFGenocideMag") Order By y Ascending).ToArray
                    SFPITFGenocidearray = cntx.GetDice("SeriesSFPITFGenocideMag", LMG)
                    changeMag = True
                End If

                yGen = LEG(LEG.Length - 1)

                If yGen < YrEnd Then
                    AddYearFields(dbcmd, "SeriesSFPITFGenocideEv", LEG, yGen + 1, YrEnd)
                    LEG = (From y In cntx.GetYears("SeriesSFPITFGenocideEv") Order By y Ascending).ToArray
                    SFPITFGenocideEvarray = cntx.GetDice("SeriesSFPITFGenocideEv", LEG)
                    changeMag = True
                End If

                yRS = LMS(LMS.Length - 1)

                If yRS < YrEnd Then
                    AddYearFields(dbcmd, "SeriesSFPITFRegTranMag", LMS, yRS + 1, YrEnd)
                    LMS = (From y In cntx.GetYears("SeriesSFPITFRegTranMag") Order By y Ascending).ToArray
                    SFPITFRegTranMagarray = cntx.GetDice("SeriesSFPITFRegTranMag", LMS)
                    changeMag = True
                End If

                yRS = LES(LES.Length - 1)

                If yRS < YrEnd Then
                    AddYearFields(dbcmd, "SeriesSFPITFRegTranEv", LES, yRS + 1, YrEnd)
                    LES = (From y In cntx.GetYears("SeriesSFPITFRegTranEv") Order By y Ascending).ToArray
                    SFPITFRegTranEvarray = cntx.GetDice("SeriesSFPITFRegTranEv", LES)
                    changeMag = True
                End If


                yRev = LMR(LMR.Length - 1)

                If yRev < YrEnd Then
                    AddYearFields(dbcmd, "SeriesSFPITFRevolWarMag", LMR, yRev + 1, YrEnd)
                    LMR = (From y In cntx.GetYears("SeriesSFPITFRevolWarMag") Order By y Ascending).ToArray
                    SFPITFRevolWararray = cntx.GetDice("SeriesSFPITFRevolWarMag", LMR)
                    changeMag = True
                End If

                yRev = LER(LER.Length - 1)

                If yRev < YrEnd Then
                    AddYearFields(dbcmd, "SeriesSFPITFRevolWarEv", LER, yRev + 1, YrEnd)
                    LER = (From y In cntx.GetYears("SeriesSFPITFRevolWarEv") Order By y Ascending).ToArray
                    SFPITFRevolWarEvarray = cntx.GetDice("SeriesSFPITFRevolWarEv", LER)
                    changeMag = True
                End If


                ' The internal war event series is only extended here and no values are read from
                ' it. Its year columns are rewritten in the consolidation pass at the end of the
                ' non-historic branch.
                Dim LMI = (From y In cntx.GetYears("SeriesSFPITFInternalWarEv") Order By y Ascending).ToArray
                Dim yIW As Integer = LMI(LMI.Length - 1)

                If yIW < YrEnd Then
                    AddYearFields(dbcmd, "SeriesSFPITFInternalWarEv", LMI, yIW + 1, YrEnd)
                    LMI = (From y In cntx.GetYears("SeriesSFPITFInternalWarEv") Order By y Ascending).ToArray
                    changeMag = True
                End If


                ' Both consolidated series are extended as well, since both are read by index
                ' below and the non-historic branch writes year values into them.
                If yConsMag < YrEnd Then
                    AddYearFields(dbcmd, "SeriesSFPITFConsolidatedMag", LCM, yConsMag + 1, YrEnd)

                    LCM = (From y In cntx.GetYears("SeriesSFPITFConsolidatedMag") Order By y Ascending).ToArray
                    SFPITFConsolidatedMagarray = cntx.GetDice("SeriesSFPITFConsolidatedMag", LCM)
                    changeMag = True
                End If

                If yConsEv < YrEnd Then
                    AddYearFields(dbcmd, "SeriesSFPITFConsolidatedEv", LC, yConsEv + 1, YrEnd)
                    LC = (From y In cntx.GetYears("SeriesSFPITFConsolidatedEv") Order By y Ascending).ToArray
                    SFPITFConsolidatedEvarray = cntx.GetDice("SeriesSFPITFConsolidatedEv", LC)
                    changeMag = True
                End If


                ' yTmp holds the current year as a string. It is used both to compute array
                ' indexes through CShort and as a column name in the UPDATE text.
                Dim yTmp As String = ""

                ' Historic mode averages over one fixed five-year window, 1960 to 1964
                ' (baseYrm-1+x for x from 1 to gps), and writes nothing to the database. Otherwise
                ' four trailing windows are computed and written back.
                If cntx.HistoricMode Then

                    Dim baseYrm As Integer = 1960
                    ' gps is the window length in years for all three historic loops below.
                    Dim gps As Integer = 5

                    Dim stLastM, stLastC, stLastK, cstLastK As Integer

                    Dim valInt, valMat, valStab, valCons, valCsp, valNW As Single?
                    Dim valWarT, valIntS, valConsM As Single?
                    Dim valWar, valNoW, valCon, valConw, valCwar, valCspT As Single?

                    Dim iM, iC, iK, iCsp As Integer
                    Dim warFirst, conflictFirst, cwarFirst As Boolean


                    ' Each country passes through three loops over the same window: magnitude
                    ' averages, the share of years with an event, and the share of years in which
                    ' an event begins.
                    For Each c In cntx.Regionalization.Keys
                        iM = 0
                        iC = 0
                        iK = 0

                        stLastM = 0
                        stLastK = 0
                        cstLastK = 0

                        ' Sums start at 0 per country. With Single? arithmetic, a Nothing operand
                        ' makes the whole sum Nothing, which is why each missing value is replaced
                        ' by 0 before it is added.
                        valIntS = 0
                        valWarT = 0
                        valConsM = 0

                        iCsp = 0

                        For x = 1 To gps
                            yTmp = (baseYrm - 1 + x).ToString.Trim
                            'add Int War mag and Genocide mag
                            valInt = SFPITFWararray(c)(CShort(yTmp) - LMX(0))
                            ' A year counts toward the magnitude divisor stLastM only when the
                            ' ethnic war magnitude has a value. A missing value adds zero to the
                            ' sum but is not counted.
                            If Not valInt.HasValue Then
                                valInt = 0.0
                            Else
                                stLastM += 1
                            End If

                            valMat = SFPITFGenocidearray(c)(CShort(yTmp) - LMG(0)).GetValueOrDefault
                            valStab = SFPITFRevolWararray(c)(CShort(yTmp) - LMR(0)).GetValueOrDefault
                            'add Int War mag and Genocide and Coups mag
                            If (valInt + valMat + valStab > 0.01) Then valCsp = valInt + valMat + valStab Else valCsp = 0.0
                            ' The summed war, genocide and revolutionary war magnitudes in valCsp
                            ' are kept only if above 0.01. For example, 2 + 0 + 1.5 adds 3.5 to
                            ' valIntS, while a total of 0.005 adds nothing.
                            valIntS += valCsp

                            ' Regime transition magnitude reuses valInt, and its own divisor
                            ' stLastK counts only years with a value. cstLastK counts every year,
                            ' so the consolidated average divides by the full window length.
                            valInt = SFPITFRegTranMagarray(c)(CShort(yTmp) - LMS(0))
                            If Not valInt.HasValue Then
                                valInt = 0.0
                            Else
                                stLastK += 1
                            End If

                            valWarT += valInt
                            cstLastK += 1
                            'add Int War mag and Genocide and Coups and regtran mag
                            valConsM = valConsM + valCsp + valInt

                        Next


                        ' Each sum becomes a mean over the years that had data, with -1 when there
                        ' were none. Example: valIntS of 7 over stLastM of 5 gives 1.4.
                        If stLastM > 0 Then
                            valIntS = valIntS / stLastM
                        Else
                            valIntS = -1
                        End If

                        If stLastK > 0 Then
                            valWarT = valWarT / stLastK
                        Else
                            valWarT = -1
                        End If

                        If cstLastK > 0 Then
                            valConsM = valConsM / cstLastK
                        Else
                            valConsM = -1
                        End If

                        ' For the war and instability magnitudes, the result, including the -1
                        ' marker, is passed to AMAX together with 0.001. The consolidated
                        ' magnitude is stored as computed, -1 included.
                        CSFINTLWARMAG.Add(c, AMAX(0.001, valIntS))
                        CSFINSTABMAG.Add(c, AMAX(0.001, valWarT))
                        CSFCONSOLIDATEDMAG.Add(c, valConsM)

                        ' The counters and sums are reset here because the event pass reuses
                        ' variables from the magnitude pass.
                        iM = 0
                        iC = 0
                        iK = 0

                        valWar = 0
                        valNoW = 0
                        valCwar = 0
                        valCspT = 0

                        iCsp = 0

                        For x = 1 To gps
                            yTmp = (baseYrm - 1 + x).ToString.Trim
                            ' In the event pass, a year counts as a war year (1) if ethnic war,
                            ' genocide and revolutionary war events together exceed 0.01. The
                            ' result is the share of such years among years with ethnic war data.
                            ' Example: events in 2 of 5 fully reported years give 0.4.
                            valInt = SFPITFWarEvarray(c)(CShort(yTmp) - LEW(0))
                            If Not valInt.HasValue Then
                                valInt = 0.0
                            Else
                                iM += 1
                            End If

                            valMat = 0.0
                            ' Genocide events are read only for years present in the genocide year
                            ' list. Other years contribute 0, so the index never falls outside
                            ' that series.
                            If LEG.Contains(CShort(yTmp)) Then
                                valMat = SFPITFGenocideEvarray(c)(CShort(yTmp) - LEG(0)).GetValueOrDefault
                            End If


                            valStab = SFPITFRevolWarEvarray(c)(CShort(yTmp) - LER(0)).GetValueOrDefault

                            ' Event values summing to 0.01 or less do not mark the year. Any
                            ' combined value above it counts the year once, however many event
                            ' types occurred.
                            If (valInt + valMat + valStab > 0.01) Then
                                valNW = 1.0
                            Else
                                valNW = 0.0
                            End If

                            valWar += valNW


                            ' Regime transition values above 0.01 are turned into 1, while values
                            ' at or below 0.01 are added unchanged. iC counts only years that had
                            ' a value.
                            valCons = SFPITFRegTranEvarray(c)(CShort(yTmp) - LES(0))
                            If Not valCons.HasValue Then
                                valCons = 0.0
                            Else
                                iC += 1
                            End If

                            If (valCons > 0.01) Then
                                valCons = 1.0
                            End If

                            valNoW += valCons

                            ' The consolidated event series is read directly here rather than
                            ' rebuilt from its parts.
                            valConw = SFPITFConsolidatedEvarray(c)(CShort(yTmp) - LC(0))
                            If Not valConw.HasValue Then
                                valConw = 0.0
                            Else
                                iK += 1
                            End If

                            If (valConw > 0.01) Then
                                valConw = 1.0
                            End If

                            valCwar += valConw

                            ' The UCDP series is indexed through its own year list LD, so it may
                            ' start in a different year from the PITF series.
                            valCsp = UCDPConsolidatedarray(c)(CShort(yTmp) - LD(0))
                            If Not valCsp.HasValue Then
                                valCsp = 0.0
                            Else
                                iCsp += 1
                            End If

                            If (valCsp > 0.01) Then
                                valCsp = 1.0
                            End If

                            valCspT += valCsp

                        Next


                        ' Example: 4 reported years with valWar of 1 give 0.25; no reported year
                        ' gives -1.
                        If iM > 0 Then
                            valWar = valWar / iM
                        Else
                            valWar = -1
                        End If

                        If gps = 10 Then CSFINTHISREC.Add(c, valWar)
                        If gps > 30 Then CSFINTHISLON.Add(c, valWar)

                        If iC > 0 Then
                            valNoW = valNoW / iC
                        Else
                            valNoW = -1
                        End If

                        If gps = 10 Then CSFINSHISREC.Add(c, valNoW)
                        If gps > 30 Then CSFINSHISLON.Add(c, valNoW)

                        If iK > 0 Then
                            valCwar = valCwar / iK
                        Else
                            valCwar = -1
                        End If

                        ' The war, instability and UCDP shares go through AMAX with 0.001, like
                        ' the magnitudes. The consolidated share is stored as computed.
                        CSFINTLWARALL.Add(c, AMAX(0.001, valWar))
                        CSFINSTABALL.Add(c, AMAX(0.001, valNoW))
                        CSFCONSOLIDATEDALL.Add(c, valCwar)

                        If iCsp > 0 Then
                            valCspT = valCspT / iCsp
                        Else
                            valCspT = -1
                        End If

                        CSFCIVILWARUCDP.Add(c, AMAX(0.001, valCspT))

                        valWar = 0
                        valNoW = 0
                        valCon = 0

                        stLastM = 0
                        stLastC = 0
                        stLastK = 0

                        ' The third pass counts onsets. The First flags make a run of consecutive
                        ' event years add 1 only in its first year, and a year whose value is 0
                        ' clears the flag so the next event year counts again. Example: war flags
                        ' 0,1,1,0,1 give 2 onsets, divided by 5 reported years for 0.4.
                        warFirst = False
                        conflictFirst = False
                        cwarFirst = False


                        For x = 1 To gps
                            yTmp = (baseYrm - 1 + x).ToString.Trim
                            valInt = SFPITFWarEvarray(c)(CShort(yTmp) - LEW(0))
                            If Not valInt.HasValue Then
                                valInt = 0.0
                            Else
                                stLastM += 1
                            End If

                            valMat = 0.0
                            If LEG.Contains(CShort(yTmp)) Then
                                valMat = SFPITFGenocideEvarray(c)(CShort(yTmp) - LEG(0)).GetValueOrDefault
                            End If
                            valStab = SFPITFRevolWarEvarray(c)(CShort(yTmp) - LER(0)).GetValueOrDefault

                            If (valInt + valMat + valStab > 0.01) Then
                                valNW = 1.0
                            Else
                                valNW = 0.0
                            End If

                            ' warFirst stays true while a run of war years continues, so only the
                            ' first war year after a zero year, or after the window start, adds 1.
                            If Not warFirst AndAlso valNW = 1.0 Then
                                valWar += valNW
                                warFirst = True
                            End If
                            If valNW = 0 Then warFirst = False

                            valCons = SFPITFRegTranEvarray(c)(CShort(yTmp) - LES(0))
                            If Not valCons.HasValue Then
                                valCons = 0.0
                            Else
                                stLastC += 1
                            End If

                            If (valCons > 0.01) Then
                                valCons = 1.0
                            End If

                            ' Regime transition values left between 0 and 0.01 after the threshold
                            ' neither count as an onset nor clear conflictFirst, so they keep a
                            ' run going.
                            If Not conflictFirst AndAlso valCons = 1.0 Then
                                valNoW += valCons
                                conflictFirst = True
                            End If

                            If valCons = 0 Then conflictFirst = False

                            ' Unlike the event-share pass, the consolidated onset count reads the
                            ' consolidated magnitude series. A year is active when its magnitude
                            ' exceeds 0.01.
                            valConw = SFPITFConsolidatedMagarray(c)(CShort(yTmp) - LCM(0))
                            If Not valConw.HasValue Then
                                valConw = 0.0
                            Else
                                stLastK += 1
                            End If

                            If (valConw > 0.01) Then
                                valConw = 1.0
                            End If

                            If Not cwarFirst AndAlso valConw = 1.0 Then
                                valCon += valConw
                                cwarFirst = True
                            End If

                            If valConw = 0 Then cwarFirst = False

                        Next

                        ' Onset counts are divided by the number of reported years, not by the
                        ' number of runs. -1 marks a country with no reported year.
                        If stLastM > 0 Then
                            valWar = valWar / stLastM
                        Else
                            valWar = -1
                        End If

                        If stLastC > 0 Then
                            valNoW = valNoW / stLastC
                        Else
                            valNoW = -1
                        End If

                        If stLastK > 0 Then
                            valCon = valCon / stLastK
                        Else
                            valCon = -1
                        End If

                        ' The onset rates are stored without passing through AMAX, so -1 can reach
                        ' these three dictionaries.
                        CSFINTLWARY1.Add(c, valWar)
                        CSFINSTABY1.Add(c, valNoW)
                        CSFCONSOLIDATEDY1.Add(c, valCon)
                    Next


                Else

                    ' The window end yMag is the earlier of the context base year and the latest
                    ' ethnic war magnitude year, read again after any extension. Example: base
                    ' year 2019 with data to 2021 gives 2019.
                    Dim LMXD = (From y In cntx.GetYears("SeriesSFPITFEthnicWarMag") Order By y Descending).ToArray
                    Dim prev As Short = LMXD(0)
                    If cntx.BaseYear > prev Then yMag = prev Else yMag = cntx.BaseYear
                    ' startYear fixes the first year of the All Years window: t = yMag - 1955 + 1,
                    ' so with yMag of 2019 that window covers 65 years, 1955 to 2019.
                    Dim startYear As Integer = 1955

                    Dim yTit As String = ""

                    ' UCDP averages use their own end year yUcdp, the earlier of the base year and
                    ' the last UCDP year, so the UCDP window never runs past that series' last
                    ' year.
                    Dim LDD = (From y In cntx.GetYears("SeriesSFUCDPConsolidatedEv") Order By y Descending).ToArray
                    Dim prevU As Short = LDD(0)
                    Dim yUcdp As Integer
                    If cntx.BaseYear > prevU Then yUcdp = prevU Else yUcdp = cntx.BaseYear

                    Dim t As Integer
                    Dim tsq As String

                    Dim stLastM, stLastK, cstLastK, iM, iC, iK, iM1, iC1, iK1, iCsp As Integer

                    Dim valInt, valMat, valStab, valCons, valCsp, valNW, valConw As Single?
                    Dim valIntS, valWarT, valConsM As Single?
                    Dim valWar, valNoW, valCwar, valWarY1, valNoWY1, valConY1, valCspT As Single?

                    Dim warFirst, conflictFirst, cwarFirst As Boolean

                    ' The four windows are processed in the order 10, 30, all years, 20. yTit is
                    ' both the label and the column name written in the probability and average
                    ' tables.
                    For iy = 1 To 4

                        Select Case iy
                            Case 1 : t = 10 : yTit = "Last 10 Years"
                            Case 2 : t = 30 : yTit = "Last 30 Years"
                            ' t for All Years depends on yMag, so that window always starts at
                            ' 1955 whatever the end year.
                            Case 3 : t = yMag - startYear + 1 : yTit = "All Years"
                            Case 4 : t = 20 : yTit = "Last 20 Years"
                        End Select

                        ' Every figure is recomputed per country and window. The shared command's
                        ' parameter list is cleared and @country rebound so each UPDATE targets
                        ' only this country's row.
                        For Each c In cntx.Regionalization.Keys

                            dbcmd.Parameters.Clear()
                            dbcmd.Parameters.AddWithValue("@country", c)

                            stLastM = 0
                            stLastK = 0
                            cstLastK = 0

                            valIntS = 0
                            valWarT = 0
                            valConsM = 0

                            valWar = 0
                            valNoW = 0
                            valCwar = 0

                            valWarY1 = 0
                            valNoWY1 = 0
                            valConY1 = 0

                            valCspT = 0
                            iCsp = 0

                            ' Window years run from yMag-t+1 to yMag; with yMag of 2019 and t of
                            ' 10 that is 2010 to 2019.
                            For x = 1 To t
                                yTmp = (yMag - t + x).ToString.Trim

                                ' This follows the historic magnitude rule, except that genocide
                                ' magnitude is read only for years in the genocide year list.
                                valInt = SFPITFWararray(c)(CShort(yTmp) - LMX(0))
                                If Not valInt.HasValue Then
                                    valInt = 0.0
                                Else
                                    stLastM += 1
                                End If

                                valMat = 0.0
                                If LMG.Contains(CShort(yTmp)) Then
                                    valMat = SFPITFGenocidearray(c)(CShort(yTmp) - LMG(0)).GetValueOrDefault
                                End If

                                valStab = SFPITFRevolWararray(c)(CShort(yTmp) - LMR(0)).GetValueOrDefault
                                If (valInt + valMat + valStab > 0.01) Then valCsp = valInt + valMat + valStab Else valCsp = 0.0
                                valIntS += valCsp

                                valCons = SFPITFRegTranMagarray(c)(CShort(yTmp) - LMS(0))
                                If Not valCons.HasValue Then
                                    valCons = 0.0
                                Else
                                    stLastK += 1
                                End If

                                valWarT += valCons
                                cstLastK += 1
                                valConsM = valConsM + valCsp + valCons

                                ' Each window year's combined magnitude (the thresholded war total
                                ' plus regime transition magnitude) is written into the
                                ' consolidated magnitude table. Overlapping windows write the same
                                ' value to the same column again, and the consolidation pass at
                                ' the end of this branch overwrites years up to its own end year
                                ' with an unthresholded sum.
                                tsq = "UPDATE [SeriesSFPITFConsolidatedMag] SET [" & yTmp & "] = " & (valCsp + valCons).Value.ToString(System.Globalization.CultureInfo.InvariantCulture) & " WHERE Country = @country"
                                dbcmd.CommandText = tsq
                                dbcmd.ExecuteNonQuery()

                            Next

                            ' This uses the same mean-over-reported-years rule as historic mode,
                            ' with -1 when no year in the window had data.
                            If stLastM > 0 Then
                                valIntS = valIntS / stLastM
                            Else
                                valIntS = -1
                            End If

                            If stLastK > 0 Then
                                valWarT = valWarT / stLastK
                            Else
                                valWarT = -1
                            End If

                            If cstLastK > 0 Then
                                valConsM = valConsM / cstLastK
                            Else
                                valConsM = -1
                            End If

                            iM = 0
                            iC = 0
                            iK = 0

                            valWar = 0
                            valNoW = 0
                            valCwar = 0

                            ' This event-share pass follows the historic rules over the current
                            ' window.
                            For x = 1 To t
                                yTmp = (yMag - t + x).ToString.Trim

                                valInt = SFPITFWarEvarray(c)(CShort(yTmp) - LEW(0))
                                If Not valInt.HasValue Then
                                    valInt = 0.0
                                Else
                                    iM += 1
                                End If
                                valMat = 0.0
                                If LEG.Contains(CShort(yTmp)) Then valMat = SFPITFGenocideEvarray(c)(CShort(yTmp) - LEG(0)).GetValueOrDefault
                                valStab = SFPITFRevolWarEvarray(c)(CShort(yTmp) - LER(0)).GetValueOrDefault

                                If (valInt + valMat + valStab > 0.01) Then
                                    valNW = 1.0
                                Else
                                    valNW = 0.0
                                End If

                                valWar += valNW


                                valCons = SFPITFRegTranEvarray(c)(CShort(yTmp) - LES(0))
                                If Not valCons.HasValue Then
                                    valCons = 0.0
                                Else
                                    iC += 1
                                End If

                                If (valCons > 0.01) Then
                                    valCons = 1.0
                                End If

                                valNoW += valCons

                                valConw = SFPITFConsolidatedEvarray(c)(CShort(yTmp) - LC(0))
                                If Not valConw.HasValue Then
                                    valConw = 0.0
                                Else
                                    iK += 1
                                End If

                                If (valConw > 0.01) Then
                                    valConw = 1.0
                                End If

                                valCwar += valConw

                            Next

                            If iM > 0 Then
                                valWar = valWar / iM
                            Else
                                valWar = -1
                            End If

                            ' Only the 10-year window adds to the recent dictionaries, and only a
                            ' window longer than 30 years adds to the long-range ones.
                            If t = 10 Then CSFINTHISREC.Add(c, valWar)
                            If t > 30 Then CSFINTHISLON.Add(c, valWar)

                            If iC > 0 Then
                                valNoW = valNoW / iC
                            Else
                                valNoW = -1
                            End If

                            If t = 10 Then CSFINSHISREC.Add(c, valNoW)
                            If t > 30 Then CSFINSHISLON.Add(c, valNoW)

                            If iK > 0 Then
                                valCwar = valCwar / iK
                            Else
                                valCwar = -1
                            End If


                            ' UCDP values are averaged raw over the window ending at yUcdp,
                            ' without the 0.01 threshold used elsewhere. iCsp counts only years
                            ' with a value.
                            For x = 1 To t
                                yTmp = (yUcdp - t + x).ToString.Trim
                                valInt = UCDPConsolidatedarray(c)(CShort(yTmp) - LD(0))
                                If Not valInt.HasValue Then
                                    valInt = 0.0
                                Else
                                    iCsp += 1
                                End If

                                valCspT += valInt
                            Next

                            ' Example: UCDP values 1, 0 and 1 in three reported years of a 10-year
                            ' window, with the rest missing, give 2/3.
                            If iCsp > 0 Then
                                valCspT = valCspT / iCsp
                            Else
                                valCspT = -1
                            End If

                            ' The onset counters are reset per window and country. The onset rules
                            ' match the historic third pass, including the use of consolidated
                            ' magnitude for the consolidated count.
                            valWarY1 = 0
                            valNoWY1 = 0
                            valConY1 = 0

                            iM1 = 0
                            iC1 = 0
                            iK1 = 0

                            warFirst = False
                            conflictFirst = False
                            cwarFirst = False


                            For x = 1 To t
                                yTmp = (yMag - t + x).ToString.Trim
                                valInt = SFPITFWarEvarray(c)(CShort(yTmp) - LEW(0))
                                If Not valInt.HasValue Then
                                    valInt = 0.0
                                Else
                                    iM1 += 1
                                End If

                                valMat = 0.0
                                If LEG.Contains(CShort(yTmp)) Then
                                    valMat = SFPITFGenocideEvarray(c)(CShort(yTmp) - LEG(0)).GetValueOrDefault
                                End If
                                valStab = SFPITFRevolWarEvarray(c)(CShort(yTmp) - LER(0)).GetValueOrDefault

                                If (valInt + valMat + valStab > 0.01) Then
                                    valNW = 1.0
                                Else
                                    valNW = 0.0
                                End If

                                If Not warFirst AndAlso valNW = 1.0 Then
                                    valWarY1 += valNW
                                    warFirst = True
                                End If
                                If valNW = 0 Then warFirst = False

                                valCons = SFPITFRegTranEvarray(c)(CShort(yTmp) - LES(0))
                                If Not valCons.HasValue Then
                                    valCons = 0.0
                                Else
                                    iC1 += 1
                                End If

                                If (valCons > 0.01) Then
                                    valCons = 1.0
                                End If

                                If Not conflictFirst AndAlso valCons = 1.0 Then
                                    valNoWY1 += valCons
                                    conflictFirst = True
                                End If

                                If valCons = 0 Then conflictFirst = False

                                valConw = SFPITFConsolidatedMagarray(c)(CShort(yTmp) - LCM(0))
                                If Not valConw.HasValue Then
                                    valConw = 0.0
                                Else
                                    iK1 += 1
                                End If

                                If (valConw > 0.01) Then
                                    valConw = 1.0
                                End If

                                If Not cwarFirst AndAlso valConw = 1.0 Then
                                    valConY1 += valConw
                                    cwarFirst = True
                                End If

                                If valConw = 0 Then cwarFirst = False

                            Next

                            If iM1 > 0 Then
                                valWarY1 = valWarY1 / iM1
                            Else
                                valWarY1 = -1
                            End If

                            If iC1 > 0 Then
                                valNoWY1 = valNoWY1 / iC1
                            Else
                                valNoWY1 = -1
                            End If

                            If iK1 > 0 Then
                                valConY1 = valConY1 / iK1
                            Else
                                valConY1 = -1
                            End If

                            ' Only the 20-year window, the last one processed, fills the shared
                            ' dictionaries, so each country is added once per dictionary. The
                            ' other windows only produce database rows.
                            If iy = 4 Then
                                CSFINTLWARMAG.Add(c, AMAX(0.001, valIntS))
                                CSFINSTABMAG.Add(c, AMAX(0.001, valWarT))
                                CSFCONSOLIDATEDMAG.Add(c, valConsM)

                                CSFINTLWARALL.Add(c, AMAX(0.001, valWar))
                                CSFINSTABALL.Add(c, AMAX(0.001, valNoW))
                                CSFCONSOLIDATEDALL.Add(c, valCwar)

                                CSFINTLWARY1.Add(c, valWarY1)
                                CSFINSTABY1.Add(c, valNoWY1)
                                CSFCONSOLIDATEDY1.Add(c, valConY1)
                                CSFCIVILWARUCDP.Add(c, AMAX(0.001, valCspT))
                            End If

                                ' Each window result goes into the column named by yTit in its
                                ' table. The -1 no-data marker is written as Null, and numbers are
                                ' formatted with the invariant culture so a decimal comma never
                                ' reaches the SQL text.
                                tsq = "UPDATE [SeriesSFPITFInternalWarEvProb] SET [" & yTit & "] = "
                                If valWar >= 0 Then tsq = tsq & valWar.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) Else tsq = tsq & " Null"
                                tsq = tsq & " WHERE Country = @country"
                                dbcmd.CommandText = tsq
                                dbcmd.ExecuteNonQuery()

                                tsq = "UPDATE [SeriesSFPITFDomInstabilityEvProb] SET [" & yTit & "] = "
                                If valNoW >= 0 Then tsq = tsq & valNoW.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) Else tsq = tsq & " Null"
                                tsq = tsq & " WHERE Country = @country"
                                dbcmd.CommandText = tsq
                                dbcmd.ExecuteNonQuery()

                                tsq = "UPDATE [SeriesSFPITFConsolidatedEvProb] SET [" & yTit & "] = "
                                If valCwar >= 0 Then tsq = tsq & valCwar.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) Else tsq = tsq & " Null"
                                tsq = tsq & " WHERE Country = @country"
                                dbcmd.CommandText = tsq
                                dbcmd.ExecuteNonQuery()

                                tsq = "UPDATE [SeriesSFPITFInternalWarY1Prob] SET [" & yTit & "] = "
                                If valWarY1 >= 0 Then tsq = tsq & valWarY1.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) Else tsq = tsq & " Null"
                                tsq = tsq & " WHERE Country = @country"
                                dbcmd.CommandText = tsq
                                dbcmd.ExecuteNonQuery()

                                tsq = "UPDATE [SeriesSFPITFDomInstabilityY1Prob] SET [" & yTit & "] = "
                                If valNoWY1 >= 0 Then tsq = tsq & valNoWY1.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) Else tsq = tsq & " Null"
                                tsq = tsq & " WHERE Country = @country"
                                dbcmd.CommandText = tsq
                                dbcmd.ExecuteNonQuery()

                                tsq = "UPDATE [SeriesSFPITFConsolidatedY1Prob] SET [" & yTit & "] = "
                                If valConY1 >= 0 Then tsq = tsq & valConY1.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) Else tsq = tsq & " Null"
                                tsq = tsq & " WHERE Country = @country"
                                dbcmd.CommandText = tsq
                                dbcmd.ExecuteNonQuery()


                                ' Magnitude averages follow the same column and Null rule as the
                                ' probabilities above.
                                tsq = "UPDATE [SeriesSFPITFInternalWarMagAvg] SET [" & yTit & "] = "
                                If valIntS >= 0 Then tsq = tsq & valIntS.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) Else tsq = tsq & " Null"
                                tsq = tsq & " WHERE Country = @country"
                                dbcmd.CommandText = tsq
                                dbcmd.ExecuteNonQuery()

                                tsq = "UPDATE [SeriesSFPITFDomInstabilityMagAvg] SET [" & yTit & "] = "
                                If valWarT >= 0 Then tsq = tsq & valWarT.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) Else tsq = tsq & " Null"
                                tsq = tsq & " WHERE Country = @country"
                                dbcmd.CommandText = tsq
                                dbcmd.ExecuteNonQuery()

                                tsq = "UPDATE [SeriesSFPITFConsolidatedMagAvg] SET [" & yTit & "] = "
                                If valConsM >= 0 Then tsq = tsq & valConsM.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) Else tsq = tsq & " Null"
                                tsq = tsq & " WHERE Country = @country"
                                dbcmd.CommandText = tsq
                                dbcmd.ExecuteNonQuery()

                        Next

                    Next

                    ' After the windows, a second pass rebuilds, per country and year, the
                    ' consolidated and internal war event columns and the consolidated magnitude
                    ' columns from their component series.
                    Dim xco As Short
                    Dim x1, x2 As Integer
                    Dim valGenEv, valWarM, valGenM, valRevM, valRegM, valSumM As Single?

                    ' The pass ends at the earliest of the last event years recorded before
                    ' extension for ethnic war, genocide, revolutionary war and regime transition.
                    yMag = Amin(Amin(Amin(yEv, yGen), yRev), yRS)
                    startYear = 1955
                    For Each c In cntx.Regionalization.Keys

                        dbcmd.Parameters.Clear()
                        dbcmd.Parameters.AddWithValue("@country", c)

                        For x = startYear To yMag
                            yTmp = CStr(x).Trim

                            ' Indexes in this pass come from getYearIdx instead of subtracting the
                            ' first listed year.
                            xco = getYearIdx(LEW, CShort(yTmp))
                            valInt = SFPITFWarEvarray(c)(xco)
                            If Not valInt.HasValue Then valInt = 0.0

                            ' valGenEv is reset each year so a year outside the genocide year list
                            ' does not reuse the previous year's value.
                            valGenEv = Nothing
                            If LEG.Contains(CShort(yTmp)) Then
                                xco = getYearIdx(LEG, CShort(yTmp))
                                valGenEv = SFPITFGenocideEvarray(c)(xco)
                            End If
                            If Not valGenEv.HasValue Then valGenEv = 0.0

                            xco = getYearIdx(LER, CShort(yTmp))
                            valStab = SFPITFRevolWarEvarray(c)(xco)
                            If Not valStab.HasValue Then valStab = 0.0

                            xco = getYearIdx(LES, CShort(yTmp))
                            valCons = SFPITFRegTranEvarray(c)(xco)
                            If Not valCons.HasValue Then valCons = 0.0

                            ' x1 is 1 if war, genocide, revolutionary war and regime transition
                            ' events sum above 0.01; x2 applies the same test without regime
                            ' transition. Example: a lone regime transition event of 1 gives x1 =
                            ' 1 and x2 = 0.
                            If (valInt + valGenEv + valStab + valCons > 0.01) Then x1 = 1 Else x1 = 0

                            tsq = "UPDATE [SeriesSFPITFConsolidatedEv] SET [" & yTmp & "] = " & x1 & " WHERE Country = @country"

                            dbcmd.CommandText = tsq
                            dbcmd.ExecuteNonQuery()

                            If (valInt + valGenEv + valStab > 0.01) Then x2 = 1 Else x2 = 0

                            tsq = "UPDATE [SeriesSFPITFInternalWarEv] SET [" & yTmp & "] = " & x2 & " WHERE Country = @country"

                            dbcmd.CommandText = tsq
                            dbcmd.ExecuteNonQuery()

                            ' Magnitude components for the same year are read through the
                            ' magnitude year lists. Missing values, and years outside the genocide
                            ' list, are treated as 0.
                            xco = getYearIdx(LMX, CShort(yTmp))
                            valWarM = SFPITFWararray(c)(xco)
                            If Not valWarM.HasValue Then valWarM = 0.0

                            valGenM = Nothing
                            If LMG.Contains(CShort(yTmp)) Then
                                xco = getYearIdx(LMG, CShort(yTmp))
                                valGenM = SFPITFGenocidearray(c)(xco)
                            End If
                            If Not valGenM.HasValue Then valGenM = 0.0

                            xco = getYearIdx(LMR, CShort(yTmp))
                            valRevM = SFPITFRevolWararray(c)(xco)
                            If Not valRevM.HasValue Then valRevM = 0.0

                            xco = getYearIdx(LMS, CShort(yTmp))
                            valRegM = SFPITFRegTranMagarray(c)(xco)
                            If Not valRegM.HasValue Then valRegM = 0.0

                            ' The consolidated magnitude here is the plain sum of the four
                            ' magnitudes with no 0.01 threshold, and it replaces the value written
                            ' for the same year in the window pass.
                            valSumM = valWarM + valGenM + valRevM + valRegM

                            tsq = "UPDATE [SeriesSFPITFConsolidatedMag] SET [" & yTmp & "] = " & valSumM.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) & " WHERE Country = @country"

                            dbcmd.CommandText = tsq
                            dbcmd.ExecuteNonQuery()

                        Next
                    Next

                End If

                ' The connection is closed explicitly here, and the Using block also disposes it.
                dbcn.Close()
            End Using


            ' The value arrays are released once the database work ends; the code below does not
            ' read them.
            SFPITFWararray = Nothing
            SFPITFGenocidearray = Nothing
            SFPITFRevolWararray = Nothing
            SFPITFRegTranMagarray = Nothing
            SFPITFWarEvarray = Nothing
            SFPITFGenocideEvarray = Nothing
            SFPITFRevolWarEvarray = Nothing
            SFPITFRegTranEvarray = Nothing
            SFPITFConsolidatedEvarray = Nothing
            SFPITFConsolidatedMagarray = Nothing

            ' In historic mode these three country keys get an embassy value of 0.01 whatever the
            ' series holds.
            Dim add = New String() {"Hong Kong", "Palestine", "Puerto Rico"}

            If cntx.HistoricMode Then
                ' Historic mode reads the diplomacy series at the context's first year with
                ' CoalescePolicy.Zero. IGO and INGO values are looked up per Regionalization key
                ' through getClosestYrVal with HistDist and 0.
                For Each s In cntx.GetSlice("SeriesDiploEmbassyOut", cntx.FirstYear, CoalescePolicy.Zero)
                    Dim value = s.Value.GetValueOrDefault
                    If add.Contains(s.Key) Then value = 0.01
                    CDIPLOEMBASSY.Add(s.Key, value)
                Next

                Dim LDIGO = (From y In cntx.GetYears("SeriesDiploIGOWeightedTotal") Order By y Ascending).ToArray
                Dim DIGOarray = cntx.GetDice("SeriesDiploIGOWeightedTotal", LDIGO)
                For Each c In cntx.Regionalization.Keys
                    Dim tst = getClosestYrVal(DIGOarray, LDIGO, c, cntx.FirstYear, HistDist, 0)
                    CDIPLOIGO.Add(c, tst)
                Next

                Dim DTR = cntx.GetSlice("SeriesDiploTreatyWeightedSign1Rat2", cntx.FirstYear, CoalescePolicy.Zero)
                For Each s In DTR
                    CDIPLOTREATY.Add(s.Key, s.Value.GetValueOrDefault)
                Next

                ' Distance is read at the base year even in historic mode, unlike the other
                ' historic diplomacy series, and its value is stored as returned.
                Dim DISTO = cntx.GetSlice("SeriesDiploDistanceToEurope", cntx.BaseYear, CoalescePolicy.Zero)
                For Each s In DISTO
                    CDIPLODISTANCE.Add(s.Key, s.Value)
                Next

                ' Each country takes the INGO programmatic value found by getClosestYrVal near the
                ' first year. The regression is used only when that lookup gives Nothing.
                Dim LingoArray = (From y In cntx.GetYears("SeriesDiploINGOProgrammatic") Order By y Ascending).ToArray
                Dim ingoArray = cntx.GetDice("SeriesDiploINGOProgrammatic", LingoArray)

                For Each c In cntx.Regionalization.Keys
                    Dim value = getClosestYrVal(ingoArray, LingoArray, c, cntx.FirstYear, HistDist, 0)
                    ' A country with no INGO programmatic value gets an estimate from the named
                    ' log regression applied to its CGDPPCP entry.
                    If Not value.HasValue Then
                        value = cntx.GetRegression("GDP/Capita (PPP 2011) Versus INGO Programmatic (2012) Log").ToEstimator(CGDPPCP).Invoke(c)
                    End If
                    CDIPLOINGOPROGRAM.Add(c, value)
                Next

                Dim LiNGO = (From y In cntx.GetYears("SeriesDiploINGOAdvocacy") Order By y Ascending).ToArray
                Dim INGOAdvarray = cntx.GetDice("SeriesDiploINGOAdvocacy", LiNGO)

                For Each c In cntx.Regionalization.Keys
                    Dim value = getClosestYrVal(INGOAdvarray, LiNGO, c, cntx.FirstYear, HistDist, 0)

                    ' Missing INGO advocacy values become 5.0 in both modes.
                    If Not value.HasValue Then value = 5.0
                    CDIPLOINGOADVOCACY.Add(c, value)
                Next


            Else

                ' Non-historic mode reads each series at the base year with
                ' CoalescePolicy.MostRecent. The embassy override for the three listed keys
                ' applies only in historic mode.
                For Each s In cntx.GetSlice("SeriesDiploEmbassyOut", cntx.BaseYear, CoalescePolicy.MostRecent)
                    CDIPLOEMBASSY.Add(s.Key, s.Value.GetValueOrDefault)
                Next

                For Each s In cntx.GetSlice("SeriesDiploIGOWeightedTotal", cntx.BaseYear, CoalescePolicy.MostRecent)
                    ' IGO values are stored as returned, Nothing included, while embassy and
                    ' treaty values go through GetValueOrDefault.
                    CDIPLOIGO.Add(s.Key, s.Value)
                Next

                Dim DTR = cntx.GetSlice("SeriesDiploTreatyWeightedSign1Rat2", cntx.BaseYear, CoalescePolicy.MostRecent)
                For Each s In DTR
                    CDIPLOTREATY.Add(s.Key, s.Value.GetValueOrDefault)
                Next

                Dim DISTO = cntx.GetSlice("SeriesDiploDistanceToEurope", cntx.BaseYear, CoalescePolicy.MostRecent)
                For Each s In DISTO
                    CDIPLODISTANCE.Add(s.Key, s.Value)
                Next

                ' Entries come from the slice's keys, so a country absent from the slice gets no
                ' entry. Historic mode instead loops over every Regionalization key.
                For Each s In cntx.GetSlice("SeriesDiploINGOProgrammatic", cntx.BaseYear, CoalescePolicy.MostRecent)
                    Dim value = s.Value
                    If value Is Nothing Then value = cntx.GetRegression("GDP/Capita (PPP 2011) Versus INGO Programmatic (2012) Log").ToEstimator(CGDPPCP).Invoke(s.Key)
                    CDIPLOINGOPROGRAM.Add(s.Key, value)
                Next

                For Each s In cntx.GetSlice("SeriesDiploINGOAdvocacy", cntx.BaseYear, CoalescePolicy.MostRecent)
                    Dim value = s.Value
                    If value Is Nothing Then value = 5.0
                    CDIPLOINGOADVOCACY.Add(s.Key, value)
                Next

            End If


            If cntx.HistoricMode Then


                ' Historic HTC values are looked up per Regionalization key near the first year,
                ' while non-historic ones come from the base-year slice keys.
                Dim LHTCtpi = (From y In cntx.GetYears("SeriesHTCtpi") Order By y Ascending).ToArray
                Dim HTCtpiarray = cntx.GetDice("SeriesHTCtpi", LHTCtpi)
                For Each c In cntx.Regionalization.Keys
                    Dim val = getClosestYrVal(HTCtpiarray, LHTCtpi, c, cntx.FirstYear, HistDist, 0)
                    ' A missing HTC value is stored as -1.0 in either mode.
                    CHTCTPI.Add(c, If(val, -1.0))
                Next

                Dim LHTCgri = (From y In cntx.GetYears("SeriesHTCgri") Order By y Ascending).ToArray
                Dim HTCgriarray = cntx.GetDice("SeriesHTCgri", LHTCgri)
                For Each c In cntx.Regionalization.Keys
                    Dim val = getClosestYrVal(HTCgriarray, LHTCgri, c, cntx.FirstYear, HistDist, 0)
                    CHTCGRI.Add(c, If(val, -1.0))
                Next

            Else

                For Each s In cntx.GetSlice("SeriesHTCtpi", cntx.BaseYear, CoalescePolicy.MostRecent)
                    CHTCTPI.Add(s.Key, If(s.Value, -1.0))
                Next

                For Each s In cntx.GetSlice("SeriesHTCgri", cntx.BaseYear, CoalescePolicy.MostRecent)
                    CHTCGRI.Add(s.Key, If(s.Value, -1.0))
                Next

            End If

            ' RegionalizeColony is called after every dictionary here is filled and before
            ' CSFINTLWARMAG is stored.
            RegionalizeColony(cntx)

            ' Only CSFINTLWARMAG is handed to the context here; the other dictionaries stay in
            ' their own members.
            cntx.Store("CSFINTLWARMAG", CSFINTLWARMAG)

            processed = True

        End Sub

    End Class

End Module
