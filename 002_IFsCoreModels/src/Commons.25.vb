' Reads comma-separated parameter strings in which segments carry ":" or "@" year counts, and
' aggregates or writes model dataframe values over country groups. gLoadCountries fills the
' module-level gCountryGroup, gCountryGroupIdx and gGroupTot from IFsGroups. The group functions,
' UpdateGroupbyGroup and setGroupValueBilateral then read that shared state, so a group must be
' loaded before they run. Each aggregation turns a year and dimension indices into a flat
' dataframe position with getDataFrameIdxFromDims, then combines member values according to the
' variable's Aggregation kind. Bilateral values are bulk-inserted through a dyadic database
' context, and RegSumTwoDimInMem folds per-country values into region rows.
Imports Microsoft.EntityFrameworkCore

Imports IFs.Data

Partial Public Module Commons

    ' Parses a repeated-value string line of the format
    ' <value>[@<length>], <value>[@<length>], <value>[@<length>], ...
    ' and returns in nvalue the value that applies to year iYear.

    ' One of the EPS data is:

    '".0646:15"

    'But sometimes there is trailling data like this:

    '".0646:15, .1139:21, .1206:26, .4679:39, .8068:45, 1.003:50, 1.003:72"

    'And years consists of: 1962-wid:15,wid2:21,wid3:26,wid4:39,wid5:45,wid6:50,2012-wid7:72

    Public Sub ParseLine(ByVal VLine As String, ByVal iYear As Integer, ByVal RTime As Integer, ByRef nvalue As Single)
        ' TotLength counts the years covered by the segments read so far. pVal keeps the previous
        ' segment's value so that an "@" segment can interpolate from it.
        Dim TotLength As Integer = 0
        Dim VLength As Integer
        Dim sVALUE As String
        Dim pVal As Single

        ' Each pass consumes one comma-separated segment. A segment with no trailing comma is not
        ' cut from VLine, so the last segment is read again on each pass and adds its length again
        ' until TotLength reaches iYear. Any later year therefore gets that segment's value.
        Do Until VLine.Length <= 0
            sVALUE = VLine
            If VLine.Contains(",") Then
                sVALUE = VLine.Substring(0, VLine.IndexOf(","))
                VLine = VLine.Substring(VLine.IndexOf(",") + 1)
            End If
            ' A ":" segment holds its value flat for the given number of years. For ".0646:15,
            ' .1139:21" with iYear 20, the first segment reaches TotLength 15 and the second
            ' reaches 36, so the result is .1139.
            If sVALUE.Contains(":") Then
                Dim Cix = sVALUE.IndexOf(":")
                Dim Bix = sVALUE.IndexOf(" ")
                ' A space found before the colon does not end the length, so the search for a
                ' space restarts after the colon. A leading space gives Bix 0, and the length then
                ' runs to the end of the segment.
                If Bix > 0 And Bix < Cix Then Bix = sVALUE.IndexOf(" ", Cix)
                If Bix > 0 Then
                    VLength = CInt(sVALUE.Substring(Cix + 1, Bix - Cix - 1))
                Else
                    VLength = CInt(sVALUE.Substring(Cix + 1))
                End If
                TotLength += VLength
                nvalue = CSng(sVALUE.Substring(0, Cix))
            ElseIf sVALUE.Contains("@") Then
                Dim Aix = sVALUE.IndexOf("@")
                Dim Bix = sVALUE.IndexOf(" ")
                If Bix > 0 Then
                    VLength = CInt(sVALUE.Substring(Aix + 1, Bix - Aix - 1))
                Else
                    VLength = CInt(sVALUE.Substring(Aix + 1))
                End If
                TotLength += VLength
                nvalue = CSng(sVALUE.Substring(0, Aix))
                If iYear < TotLength Then
                    nvalue = pVal + (nvalue - pVal) / VLength * (VLength - (TotLength - iYear))
                End If
            Else
                ' A bare value with no length covers exactly one year.
                TotLength += 1
                nvalue = CSng(sVALUE)
            End If
            pVal = nvalue
            ' Once the cumulative length reaches iYear, the value just read is final and the loop
            ' ends.
            If TotLength >= iYear Then VLine = ""
        Loop

    End Sub

    ''' <summary>
    ''' Fills 1-based arrays, leaving slot 0 unused, with each member's name from GRPS row 1 and its
    ''' index. The ReDim without Preserve discards earlier contents, but only when the group name
    ''' exists.
    ''' </summary>
    Public Sub gLoadCountries(ByVal GroupName As String)
        Dim i As Integer = 0
        Dim NL As List(Of Integer)
        If IFsGroups.ContainsKey(GroupName) Then
            NL = IFsGroups(GroupName)
            ReDim gCountryGroup(NL.Count)
            ReDim gCountryGroupIdx(NL.Count)
            If NL.Count > 0 Then
                For Each n As Integer In NL
                    i += 1
                    gCountryGroup(i) = GRPS(1, n) ' compatible with REM pattern (.1., OR .100., )
                    gCountryGroupIdx(i) = n
                Next
            End If
        End If
        ' gGroupTot is set even for an unknown group name, where it becomes 0. Callers test
        ' gGroupTot > 0 to tell a group from a single name.
        gGroupTot = i
    End Sub ' assumes that a specific dimension context is loaded

    ''' <summary>
    ''' Walks a series written in ParseLine's syntax and finds where consecutive plain values stop
    ''' changing by a constant step. It returns the first year of that step run in TgFstYr, the end
    ''' year in TgYr and the value there in TgVal. Example "1,2,3,5": the step 1 starts with TgFstYr
    ''' 2, and the step 2 breaks the run with TgYr 3 and TgVal 3.
    ''' </summary>
    Private Sub FindCommonTargetVars(ByRef TgYr As Integer, ByRef TgVal As Single, ByRef TgFstYr As Integer, ByVal sLine As String)
        Dim sParts() As String = sLine.Split(","c)
        Dim i As Integer = 0
        Dim AvgDif As Single = 0
        Dim DumDif As Single = 0
        Dim CVal As String
        Dim NVal As String
        Dim CYear As Integer = 0
        Dim CCVal As String = Nothing

        ' Each pass looks at part i+1 and compares it with part i. CYear counts the years passed
        ' so far.
        For i = 0 To sParts.Length - 2
            ' If the next segment is a ramp and no step has been seen yet, the target is the
            ' ramp's end value at CYear+1 plus its length. Otherwise the target is the last plain
            ' value. Either way the scan stops.
            If sParts(i + 1).Contains("@") Then
                CVal = sParts(i + 1).Substring(0, sParts(i + 1).IndexOf("@"))
                NVal = sParts(i + 1).Substring(sParts(i + 1).IndexOf("@") + 1)
                If AvgDif = 0 Then
                    TgFstYr = CYear + 2
                    TgYr = CInt(NVal) + CYear + 1
                    TgVal = CSng(CVal)
                Else
                    TgYr = CYear + 1
                    TgVal = CSng(CCVal)
                End If
                AvgDif = 1
                Exit For
            ElseIf sParts(i + 1).Contains(":") Then
                CVal = sParts(i + 1).Substring(0, sParts(i + 1).IndexOf(":"))
                NVal = sParts(i + 1).Substring(sParts(i + 1).IndexOf(":") + 1)
                If AvgDif = 0 Then
                    CYear += CInt(NVal)
                    CCVal = CVal
                Else
                    TgYr = CYear + 1
                    TgVal = CSng(CCVal)
                    AvgDif = 1
                    Exit For
                End If
            Else
                ' A ":" length on the previous part is stripped so that only the values are
                ' differenced.
                Dim PrevVal As String = sParts(i)
                If PrevVal.Contains(":") Then PrevVal = PrevVal.Substring(0, PrevVal.IndexOf(":"))
                DumDif = CSng(sParts(i + 1)) - CSng(PrevVal)
                CCVal = sParts(i + 1)
                CYear += 1
            End If
            ' The 0.001 tolerance absorbs Single rounding. The first nonzero difference becomes
            ' the reference step, and a later different step ends the run at part i.
            If Math.Abs(DumDif - AvgDif) > 0.001 Then
                If AvgDif = 0 Then
                    AvgDif = DumDif
                    TgFstYr = CYear + 1
                Else
                    TgYr = CYear
                    TgVal = CSng(sParts(i))
                    Exit For
                End If
            End If
        Next

        ' If no step was found, because values are constant or there are only flat runs, the
        ' target is year 1 with the first value. A leading "0.5:10" fails TryParse and is read up
        ' to the colon.
        If AvgDif = 0 Then
            TgFstYr = 1
            TgYr = 1
            If Single.TryParse(sParts(0), TgVal) Then

            ElseIf sParts(0).Contains(":") Then
                TgVal = CSng(sParts(0).Substring(0, sParts(0).IndexOf(":")))
            End If
        End If

        ' TgYr is still 0 here only when the step run reached the end of the string. The last part
        ' and the part count then give the target, e.g. "1,2,3" gives TgYr 3 and TgVal 3.
        If TgYr = 0 Then
            TgYr = sParts.Length
            TgVal = CSng(sParts(sParts.Length - 1))
        End If
    End Sub


#Region "Agregation of values"

    ''' <summary>
    ''' Combines one year's values of currVar over the members of the currently loaded group, with
    ''' the second and third dimension indices fixed. Nweight supplies weights for the GDP and POP
    ''' kinds.
    ''' </summary>
    Private Function getGroupValue(ByRef currVar As IVariable, ByRef N As IDataframe, Year As Int16, ByRef context As IContext, ByRef Nweight As IDataframe, Optional Dim2Idx As Int16 = 0, Optional Dim3Idx As Int16 = 0) As Single
        Dim iYear As Integer
        Dim sRule As String
        Dim DataFrameIdx As Integer
        Dim Dim1Size As Int16
        Dim Dim2Size As Int16
        Dim Dim3Size As Int16
        Dim dType As String
        Dim DataFrameIdxWgt As Integer
        Dim iFSDevelopmentIdx As Int16
        Dim valueWgt As Single
        Dim contPopWgt As Single = 0
        Dim contGDPWgt As Single = 0
        Dim contCntWgt As Single = 0
        Dim Region1 As Int16

        ' Aggregation selects the combining rule: SUM, AVG, GDP, POP, MAX or MIN.
        dType = currVar.Aggregation

        getGroupValue = 0
        If dType = "GDP" Then
        ElseIf dType = "POP" Then
        ElseIf dType > "" Then
            If IFsAggRules.ContainsKey(dType) Then sRule = IFsAggRules(dType)
            If sRule > "" Then
            End If
        End If

        ' The bucket counts of dimensions 1 to 3 are the sizes passed to getDataFrameIdxFromDims.
        ' Sizes for dimensions the variable lacks stay 0.
        Select Case (currVar.Dimensions.Count)
            Case 2
                Dim1Size = context.GetDimension(currVar.Dimensions(1)).Buckets.Count
            Case 3
                Dim1Size = context.GetDimension(currVar.Dimensions(1)).Buckets.Count
                Dim2Size = context.GetDimension(currVar.Dimensions(2)).Buckets.Count
            Case 4
                Dim1Size = context.GetDimension(currVar.Dimensions(1)).Buckets.Count
                Dim2Size = context.GetDimension(currVar.Dimensions(2)).Buckets.Count
                Dim3Size = context.GetDimension(currVar.Dimensions(3)).Buckets.Count
        End Select

        ' When gGroupTot is 0 the loop does not run. SUM then returns 0, while AVG, GDP and POP
        ' divide by zero and give NaN.
        For iFSDevelopmentIdx = 1 To gGroupTot
            Region1 = gCountryGroupIdx(iFSDevelopmentIdx)

            ' The weight index uses Year only when Nweight holds more rows than there are regions.
            ' Otherwise it is fixed to the FirstYear slice.
            If Not Nweight Is Nothing AndAlso Nweight.RowCount > Dim1Size Then ' if we have weights matrix use GDP/POP and not Regionalization
                DataFrameIdxWgt = getDataFrameIdxFromDims(Year, FirstYear, Region1, Dim1Size, 0, 1, 0, 1)
            Else
                DataFrameIdxWgt = getDataFrameIdxFromDims(FirstYear, FirstYear, Region1, Dim1Size, 0, 1, 0, 1) ' timeseries might be defined in different years handles only those that start with FirstYear
            End If
            ' A one-dimensional variable ignores Region1, so every member reads the same year
            ' cell.
            Select Case (currVar.Dimensions.Count)
                Case 1
                    DataFrameIdx = getDataFrameIdxFromDims(Year, FirstYear, 0, 1, 0, 1, 0, 1)
                Case 2
                    DataFrameIdx = getDataFrameIdxFromDims(Year, FirstYear, Region1, Dim1Size, 0, 1, 0, 1)
                Case 3
                    DataFrameIdx = getDataFrameIdxFromDims(Year, FirstYear, Region1, Dim1Size, Dim2Idx, Dim2Size, 0, 1)
                Case 4
                    DataFrameIdx = getDataFrameIdxFromDims(Year, FirstYear, Region1, Dim1Size, Dim2Idx, Dim2Size, Dim3Idx, Dim3Size)
            End Select

            ' MAX and MIN start from 0, so MAX over all-negative values and MIN over all-positive
            ' values both return 0.
            If dType = "SUM" OrElse dType = "AVG" Then
                getGroupValue += N(DataFrameIdx).Value
            ElseIf dType = "GDP" Then
                valueWgt = Nweight(DataFrameIdxWgt).Value
                getGroupValue += valueWgt * N(DataFrameIdx).Value
                contGDPWgt += valueWgt
            ElseIf dType = "POP" Then
                valueWgt = Nweight(DataFrameIdxWgt).Value
                getGroupValue += valueWgt * N(DataFrameIdx).Value
                contPopWgt += valueWgt
            ElseIf dType = "MAX" Then
                If getGroupValue < N(DataFrameIdx) Then getGroupValue = N(DataFrameIdx).Value
            ElseIf dType = "MIN" Then
                If getGroupValue > N(DataFrameIdx) Then getGroupValue = N(DataFrameIdx).Value
            Else
                If iYear > 0 Then
                    valueWgt = Nweight(DataFrameIdxWgt).Value
                    getGroupValue += valueWgt * N(DataFrameIdx).Value
                    contCntWgt += valueWgt
                End If
            End If
        Next

        ' GDP and POP give a weighted mean. For example, values 2 and 4 with weights 1 and 3 give
        ' (2+12)/4 = 3.5.
        If dType = "AVG" Then
            getGroupValue /= gGroupTot
        ElseIf dType = "GDP" Then
            getGroupValue /= contGDPWgt
        ElseIf dType = "POP" Then
            getGroupValue /= contPopWgt
        ElseIf iYear > 0 Then
            getGroupValue /= contCntWgt
        End If
    End Function

    ' Same as getGroupValue but aggregated over the groups of two dimensions
    Private Function getGroupXGroupValue(ByRef currVar As IVariable, ByRef N As IDataframe, Year As Int16, ByRef context As IContext, ByRef Nweight As IDataframe, ByVal sDim1 As String, ByVal sDim2 As String, ByVal Dim3Idx As Integer) As Single
        Dim iy As Integer
        Dim gValue As Integer
        Dim sRule As String
        Dim Dim1Size As Int16
        Dim Dim2Size As Int16
        Dim dType As String
        Dim contPopWgt As Single = 0
        Dim contGDPWgt As Single = 0
        Dim contCntWgt As Single = 0

        dType = currVar.Aggregation

        ' Works like getGroupValue, but sDim1 members go into the region slot and sDim2 members
        ' into the second-dimension slot, and every pair is visited.
        getGroupXGroupValue = 0
        If dType = "GDP" Then
        ElseIf dType = "POP" Then
        ElseIf dType > "" Then
            If IFsAggRules.ContainsKey(dType) Then sRule = IFsAggRules(dType)
            If sRule > "" Then
            End If
        End If

        Dim valueWgt As Single
        Dim Region1 As Int16
        Dim DataFrameIdx As Integer
        Dim DataFrameIdxWgt As Integer
        Dim Dim3Size As Int16

        Select Case (currVar.Dimensions.Count)
            Case 2
                Dim1Size = context.GetDimension(currVar.Dimensions(1)).Buckets.Count
            Case 3
                Dim1Size = context.GetDimension(currVar.Dimensions(1)).Buckets.Count
                Dim2Size = context.GetDimension(currVar.Dimensions(2)).Buckets.Count
            Case 4
                Dim1Size = context.GetDimension(currVar.Dimensions(1)).Buckets.Count
                Dim2Size = context.GetDimension(currVar.Dimensions(2)).Buckets.Count
                Dim3Size = context.GetDimension(currVar.Dimensions(3)).Buckets.Count
        End Select

        ' Calling gLoadCountries twice leaves the shared group state holding sDim2's members after
        ' this function returns.
        gLoadCountries(sDim1)
        Dim NdL1 As Integer
        Dim NL1() As Integer
        If gGroupTot > 0 Then
            NdL1 = gGroupTot
            ' ToArray copies slot 0 as well, so the 1-based loop indices line up with the member
            ' positions.
            NL1 = gCountryGroupIdx.ToArray()
        Else
            ' A name that is not a group falls back to the single index 1.
            NdL1 = 1
            ReDim NL1(1)
            NL1(1) = 1
        End If

        gLoadCountries(sDim2)
        Dim NdL2 As Integer
        Dim NL2() As Integer
        If gGroupTot > 0 Then
            NdL2 = gGroupTot
            NL2 = gCountryGroupIdx.ToArray()
        Else
            NdL2 = 1
            ReDim NL2(1)
            NL2(1) = 1
        End If

        If Dim3Idx = 0 Then Dim3Idx = 1
        Dim countryIdx As Integer
        For iy = 1 To NdL1
            For jx = 1 To NdL2
                Region1 = NL1(iy)
                countryIdx = CShort(NL2(jx))
                ' The weight depends only on Region1, so under GDP or POP each sDim1 member's
                ' weight is counted once per sDim2 member.
                If Not Nweight Is Nothing AndAlso Nweight.RowCount > Dim1Size Then ' if we have weights matrix use GDP/POP and not Regionalization
                    DataFrameIdxWgt = getDataFrameIdxFromDims(Year, FirstYear, Region1, Dim1Size, 0, 1, 0, 1)
                Else
                    DataFrameIdxWgt = getDataFrameIdxFromDims(FirstYear, FirstYear, Region1, Dim1Size, 0, 1, 0, 1)
                End If

                ' The sDim2 member fills dimension 2 and the third dimension is fixed at index 0
                ' of size 1.
                DataFrameIdx = getDataFrameIdxFromDims(Year, FirstYear, Region1, Dim1Size, CShort(countryIdx), Dim2Size, 0, 1)

                If dType = "SUM" OrElse dType = "AVG" Then
                    getGroupXGroupValue += N(DataFrameIdx).Value
                ElseIf dType = "GDP" Then
                    valueWgt = Nweight(DataFrameIdxWgt).Value
                    getGroupXGroupValue += valueWgt * N(DataFrameIdx).Value
                    contGDPWgt += valueWgt
                ElseIf dType = "POP" Then
                    valueWgt = Nweight(DataFrameIdxWgt).Value
                    getGroupXGroupValue += valueWgt * N(DataFrameIdx).Value
                    contPopWgt += valueWgt
                ElseIf dType = "MAX" Then
                    If getGroupXGroupValue < N(DataFrameIdx) Then getGroupXGroupValue = N(DataFrameIdx).Value
                ElseIf dType = "MIN" Then
                    If getGroupXGroupValue > N(DataFrameIdx) Then getGroupXGroupValue = N(DataFrameIdx).Value
                Else
                    If gValue > 0 Then
                        valueWgt = Nweight(DataFrameIdxWgt).Value
                        getGroupXGroupValue += valueWgt * N(DataFrameIdx).Value
                        contCntWgt += valueWgt
                    End If
                End If

            Next
        Next

        If dType = "AVG" Then
            ' The average is taken over all NdL1 by NdL2 cells.
            getGroupXGroupValue /= NdL1 * NdL2
        ElseIf dType = "GDP" Then
            getGroupXGroupValue /= contGDPWgt
        ElseIf dType = "POP" Then
            getGroupXGroupValue /= contPopWgt
        ElseIf gValue > 0 Then
            getGroupXGroupValue /= contCntWgt
        End If
    End Function

    'Reads a single value from the dataframe of variable currVar
    Private Function getSingleValue(ByRef currVar As IVariable, ByRef N As IDataframe, Year As Int16, ByRef context As IContext, RegIdx As Int16, Optional Dim2Idx As Int16 = 0, Optional Dim3Idx As Int16 = 0) As Single
        Dim DataFrameIdx As Integer
        Dim Dim1Size As Int16
        Dim Dim2Size As Int16
        Dim Dim3Size As Int16

        ' Reads one cell for region RegIdx at Year. Strides come from the bucket counts exactly as
        ' in getGroupValue.
        getSingleValue = 0

        Select Case (currVar.Dimensions.Count)
            Case 2
                Dim1Size = context.GetDimension(currVar.Dimensions(1)).Buckets.Count

            Case 3
                Dim1Size = context.GetDimension(currVar.Dimensions(1)).Buckets.Count
                Dim2Size = context.GetDimension(currVar.Dimensions(2)).Buckets.Count
            Case 4
                Dim1Size = context.GetDimension(currVar.Dimensions(1)).Buckets.Count
                Dim2Size = context.GetDimension(currVar.Dimensions(2)).Buckets.Count
                Dim3Size = context.GetDimension(currVar.Dimensions(3)).Buckets.Count
        End Select

        Select Case (currVar.Dimensions.Count)

            Case 1
                ' A one-dimensional variable ignores RegIdx and the other indices.
                DataFrameIdx = getDataFrameIdxFromDims(Year, FirstYear, 0, 1, 0, 1, 0, 1)
            Case 2
                DataFrameIdx = getDataFrameIdxFromDims(Year, FirstYear, RegIdx, Dim1Size, 0, 1, 0, 1)
            Case 3
                DataFrameIdx = getDataFrameIdxFromDims(Year, FirstYear, RegIdx, Dim1Size, Dim2Idx, Dim2Size, 0, 1)
            Case 4
                DataFrameIdx = getDataFrameIdxFromDims(Year, FirstYear, RegIdx, Dim1Size, Dim2Idx, Dim2Size, Dim3Idx, Dim3Size)

        End Select

        getSingleValue = N(DataFrameIdx).Value
    End Function

    Public Function getHistAverage(ByVal DatTbl As IDictionary(Of String, Single?()),
        ByRef Yrs() As Short, ByVal sCtry As String, ByVal YrStrt As Integer, ByVal YrBkUp As Integer,
        Optional ByVal NoYrs As Integer = 0) As Single?

        ' Averages the entries of DatTbl(sCtry) whose matching year in Yrs lies in the window
        ' above YrStrt-YrBkUp up to YrStrt. Yrs and the value array are parallel by position.
        ' Example: YrStrt 2010 and YrBkUp 3 select 2008, 2009 and 2010.
        Dim Val As Single? = 0
        Dim c As Integer = 0
        Dim InVal As Single?
        Dim i As Integer = 0

        For Each v As Short In Yrs
            InVal = Nothing
            If v > YrStrt - YrBkUp And v <= YrStrt Then
                InVal = DatTbl(sCtry)(i)
                If InVal IsNot Nothing Then
                    ' Val starts at 0 rather than Nothing, so adding non-null values keeps it
                    ' non-null. Null entries are skipped and not counted.
                    Val += InVal
                    c += 1
                End If
            End If
            i += 1
        Next
        ' At least two non-null values are needed. One or none returns Nothing.
        If c > 1 Then
            Val /= c
            NoYrs = c
        Else
            Val = Nothing
        End If
        Return Val
    End Function ' Average from DatTbl/DatTblYrs

    ''' <summary>
    ''' For every pair of sDim1 and sDim2 members at Year, the cell is scaled by factor2_1 when
    ''' Aggregation is SUM and shifted by it otherwise. A cell of 10 with factor 1.1 becomes 11 or
    ''' 11.1.
    ''' </summary>
    Private Sub UpdateGroupbyGroup(ByRef currVar As IVariable, ByRef N As Dataframe, Year As Int16, ByRef context As IContext, ByVal sDim1 As String, ByVal sDim2 As String, ByVal Dim3Idx As Integer, ByVal factor2_1 As Single)
        Dim iy As Integer
        Dim sRule As String
        Dim Dim1Size As Int16
        Dim Dim2Size As Int16
        Dim dType As String
        Dim gValue As Single

        dType = currVar.Aggregation

        gValue = 0
        If dType = "GDP" Then
        ElseIf dType = "POP" Then
        ElseIf dType > "" Then
            If IFsAggRules.ContainsKey(dType) Then sRule = IFsAggRules(dType)
            If sRule > "" Then
            End If
        End If

        Dim Region1 As Int16
        Dim DFid As Integer
        Dim Dim3Size As Int16

        Select Case (currVar.Dimensions.Count)
            Case 2
                Dim1Size = context.GetDimension(currVar.Dimensions(1)).Buckets.Count
            Case 3
                Dim1Size = context.GetDimension(currVar.Dimensions(1)).Buckets.Count
                Dim2Size = context.GetDimension(currVar.Dimensions(2)).Buckets.Count
            Case 4
                Dim1Size = context.GetDimension(currVar.Dimensions(1)).Buckets.Count
                Dim2Size = context.GetDimension(currVar.Dimensions(2)).Buckets.Count
                Dim3Size = context.GetDimension(currVar.Dimensions(3)).Buckets.Count
        End Select

        ' As in getGroupXGroupValue, a name that is not a group becomes the single index 1, and
        ' the shared group state ends on sDim2.
        gLoadCountries(sDim1)
        Dim NdL1 As Integer
        Dim NL1() As Integer
        If gGroupTot > 0 Then
            NdL1 = gGroupTot
            NL1 = CType(gCountryGroupIdx.ToArray(), Integer())
        Else
            NdL1 = 1
            ReDim NL1(1)
            NL1(1) = 1
        End If

        gLoadCountries(sDim2)
        Dim NdL2 As Integer
        Dim NL2() As Integer
        If gGroupTot > 0 Then
            NdL2 = gGroupTot
            NL2 = CType(gCountryGroupIdx.ToArray(), Integer())
        Else
            NdL2 = 1
            ReDim NL2(1)
            NL2(1) = 1
        End If


        If Dim3Idx = 0 Then Dim3Idx = 1
        Dim countryIdx As Integer

        For iy = 1 To NdL1
            For jx = 1 To NdL2
                Region1 = NL1(iy)
                countryIdx = CShort(NL2(jx))

                ' Only the second dimension varies with the pair. Dim3Idx is not part of this
                ' index.
                DFid = getDataFrameIdxFromDims(Year, FirstYear, Region1, Dim1Size, CShort(countryIdx), Dim2Size, 0, 1)
                If dType = "SUM" Then
                    N(DFid) *= factor2_1
                Else
                    N(DFid) += factor2_1
                End If

            Next
        Next

    End Sub


    ''' <summary>
    ''' Builds a NdL1 by NdL2 matrix in which every cell holds DefaultValue plus factor, with the
    ''' region index of each row and column. It is bulk-inserted for calendar year
    ''' iYear+FirstYear-1, so iYear 1 maps to FirstYear.
    ''' </summary>
    Private Sub setGroupValueBilateral(ByVal sVar As String, ByVal sDim1 As String, ByVal sDim2 As String, ByVal Dim3Idx As Integer, ByVal factor As Single, ByVal iYear As Integer, ByVal context As IContext, ByVal DefaultValue As Single)
        Dim iy As Integer
        Dim cnt As Single
        Dim Region1 As Integer
        Dim Region2 As Integer

        Dim lRB1 As Boolean
        Dim lRB2 As Boolean
        lRB1 = IFsGroups.ContainsKey(sDim1)
        lRB2 = IFsGroups.ContainsKey(sDim2)

        Dim NdL1 As Integer
        Dim NL1() As Integer
        Dim NdL2 As Integer
        Dim NL2() As Integer


        ' In the two mixed branches, gGroupTot and gCountryGroupIdx are read without loading a
        ' group here. The group must already be loaded by the caller. Only the last branch loads
        ' both groups itself.
        If lRB1 And Not lRB2 Then
            ' When 1st dim is a regionalization and 2nd is country/initiative/actor
            NdL1 = gGroupTot
            NdL2 = 1 ' also work for the case when NU1 = 1
            ReDim NL1(NdL1)
            ReDim NL2(NdL2)

            For iy = 1 To NdL1
                NL1(iy) = gCountryGroupIdx(iy)
            Next

            ' A single name is resolved through getDimIdx, which gives -1 when the name is not
            ' found.
            NL2(1) = AMAX(getDimIdx(1, sDim2, False, context), 0)

        ElseIf Not lRB1 And lRB2 Then
            ' When 2nd dim is a regionalization and 1st is a country/initiative/actor
            NdL1 = 1 ' also works if NU1 = 1
            NdL2 = gGroupTot
            ReDim NL1(NdL1)
            ReDim NL2(NdL2)
            NL1(1) = AMAX(getDimIdx(1, sDim1, False, context), 0)
            For jx = 1 To NdL2
                NL2(jx) = gCountryGroupIdx(jx)
            Next

        ElseIf Not lRB1 And Not lRB2 Then
            NdL1 = 1
            NdL2 = 1
            ReDim NL1(NdL1)
            ReDim NL2(NdL2)
            NL1(1) = AMAX(getDimIdx(1, sDim1, False, context), 0)
            NL2(1) = AMAX(getDimIdx(1, sDim2, False, context), 0)

        Else
            ' When 1st and 2nd dim are regionalizations
            gLoadCountries(sDim1)
            NdL1 = gGroupTot
            ReDim NL1(NdL1)
            For iy = 1 To NdL1
                NL1(iy) = gCountryGroupIdx(iy)
            Next
            gLoadCountries(sDim2)
            NdL2 = gGroupTot
            ReDim NL2(NdL2)
            For jx = 1 To NdL2
                NL2(jx) = gCountryGroupIdx(jx)
            Next

        End If

        Dim velements(,) As Single
        Dim xcoords() As Integer
        Dim ycoords() As Integer

        ' The arrays are sized one larger because rows and columns are used from index 1, and slot
        ' 0 stays unused.
        ReDim velements(NdL1, NdL2)
        ReDim xcoords(NdL1)
        ReDim ycoords(NdL2)

        For iy = 1 To NdL1
            For jx = 1 To NdL2

                ' Region1 and Region2 considered as indices for a country or initiative (non-aggregated), for a country/initiative group or a regionalization.
                ' Bilateral variables treated as country/country variables, or initiative/initiative, initiative/country and country/initiative variables.

                Region1 = NL1(iy)
                Region2 = NL2(jx)

                cnt = DefaultValue ' default value added to be used with the ExoTrade when DefaultVal = True, otherwise 0 for Migration and other variables
                velements(iy, jx) = cnt + factor
                ' The coordinate arrays are rewritten with the same values on each inner pass.
                ' Only the final assignment per index matters.
                xcoords(iy) = Region1
                ycoords(jx) = Region2
            Next


        Next
        Using DB = New IFsForDyadicContext()
            Dim connection = DB.Database.GetDbConnection()
            If (connection.State = ConnectionState.Closed) Then
                connection.Open()
            End If
            Using command = connection.CreateCommand()
                ' These settings turn off foreign key and check constraint enforcement, keep the
                ' journal in memory and skip syncing to disk for this connection.
                command.CommandText = "PRAGMA foreign_keys = OFF;" & vbCrLf &
                        "                        PRAGMA ignore_check_constraints = ON;" & vbCrLf &
                        "                        PRAGMA journal_mode = MEMORY;" & vbCrLf &
                        "                        PRAGMA synchronous = OFF;"
                command.ExecuteNonQuery()
            End Using
            ' The rows are written by BulkInsertParametersDetail rather than as tracked entities,
            ' so automatic transactions, change detection and lazy loading are switched off on
            ' this context.
            DB.Database.AutoTransactionsEnabled = False
            DB.ChangeTracker.AutoDetectChangesEnabled = False
            DB.ChangeTracker.LazyLoadingEnabled = False
            DB.BulkInsertParametersDetail(velements, xcoords, ycoords, NdL1, NdL2, iYear + FirstYear - 1, sVar, Dim3Idx)
        End Using

    End Sub


    ' Returns index to Region name category or -1 when the name cannot be found.
    Public Function getDimIdx(ByVal DimNum As Integer, sDimVal As String, ByVal bMsgFlag As Boolean, ByVal context As IContext) As Integer
        ' Runs a binary search over GRPS(DimNum, 1..bucket count). This needs the names in that
        ' row to be sorted ascending.
        Return SearchDimIdx(1, context.GetDimension(DimNum).Buckets.Count, sDimVal, DimNum)
    End Function

    Private Function SearchDimIdx(ByVal StartIdx As Integer, ByVal EndIdx As Integer, ByVal sDimVal As String, DimNum As Integer) As Integer
        Dim Idx As Integer
        Dim Middle As Integer

        ' Integer division by "/" rounds half to even, e.g. (1+4)/2 = 2.5 becomes 2 and (2+5)/2 =
        ' 3.5 becomes 4.
        Middle = (StartIdx + EndIdx) / 2
        Idx = -1
        If GRPS(DimNum, Middle) = sDimVal Then 'Lucky strike!
            Idx = Middle
        ElseIf StartIdx >= EndIdx Then 'Last test
            Idx = -1 'Can't find it
        ElseIf GRPS(DimNum, Middle) > sDimVal Then
            Idx = SearchDimIdx(1, Middle - 1, sDimVal, DimNum)
        ElseIf GRPS(DimNum, Middle) < sDimVal Then
            Idx = SearchDimIdx(Middle + 1, EndIdx, sDimVal, DimNum)
        End If

        Return Idx
    End Function

    Public Sub RegSumTwoDimInMem(ByVal CVars As Dictionary(Of String, Dictionary(Of Integer, Single?)), ByVal DumTwo(,) As Single, ByVal Sec As Integer, ByVal VarName As String, ByVal cntx As IRebuildFacade)
        Dim i As Integer
        Dim DumSingle As Single?
        Dim prnStr As String
        ' Rows 1 to NR of column Sec are cleared first. DumTwo is an array, so the caller sees the
        ' sums.
        Dim HowManyCons As Integer = NR
        For i = 1 To HowManyCons
            DumTwo(i, Sec) = 0
        Next

        For Each Cons In CVars
            ' Each inner dictionary must contain the key Sec. A missing key throws
            ' KeyNotFoundException.
            DumSingle = CVars(Cons.Key)(Sec)
            ' A null value is logged to the debug output and counted as 0.
            If DumSingle Is Nothing Then
                prnStr = "Warning:  Value for " & VarName
                prnStr &= " of " & Cons.Key & " is "
                Debug.Print(prnStr & "Null - Reassigning 0")
                DumSingle = 0
            End If
            ' -1 marks a country with no entry in cntx.Regionalization, and such a country is
            ' skipped. When the key appears more than once, the last match wins.
            i = -1
            For Each odp In From z In cntx.Regionalization Where z.Key = Cons.Key Select z.Key, z.Value
                i = odp.Value
            Next
            If i >= 0 Then DumTwo(i, Sec) += DumSingle.Value
        Next


    End Sub

#End Region


End Module
