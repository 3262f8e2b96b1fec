' Loads forecast inputs into arrays in three ways: growth-rate rows from the database go into a
' region-by-sector-by-source grid, one country's year series is averaged or searched for its
' nearest year, and population cohort records are copied slot by slot into arrays. The growth-rate
' loader opens its own IFs2Context and reads the live or the historic table, depending on the
' forecast context's mode. The two lookup functions read a per-country table whose columns line
' up, index for index, with a separate array of years. The cohort loaders always copy Cohort0 to
' Cohort21, and copy Cohort22 to Cohort41 only when NCohorts exceeds 21.
Imports IFs.Data
Imports System.Math
Imports Microsoft.EntityFrameworkCore
Imports System.Linq

Partial Public Module Commons
#Region "Population Cohort"
#End Region
#Region "General Ecology"

#Region "Landuse Parameters Old"
    ''' <summary>
    ''' Fills Vals from the growth-rate rows for sVar, using 1-based indices for region, sector and
    ''' source. Each region slice the scan reaches is first set to -9999, so cells without a row
    ''' read as missing. Regions the scan never reaches keep whatever Vals held before.
    ''' </summary>
    Public Sub LoadGrowthRatesThreeDim(ByVal sVar As String, ByVal Vals(,,) As Single,
    ByVal context As IFs.Data.IForecastContext)
        ' The variable's metadata is looked up under sVar with its last two characters removed.
        ' Its Dimensions(2) and Dimensions(3) give the dimension numbers used for the sector and
        ' source axes.
        Dim obvar = sVar.Substring(0, sVar.Length - 2)
        Dim nSector = context.GetVariable(obvar).Dimensions(2)
        Dim nFrom = context.GetVariable(obvar).Dimensions(3)
        Dim ir, iz, f As Integer
        Using dc = New IFs2Context
            ir = 0
            If context.HistoricMode = False Then
                ' Rows are sorted by region name, then Dim2, then Dim3. The region scan below only
                ' moves forward, so the region buckets of dimension 1 must be in the same order as
                ' the sorted names. For a row whose region lies before the current index, the scan
                ' advances to later regions instead of going back.
                For Each g In dc.AnnualGrowthRates.Where(Function(x) x.VarName.ToUpper = sVar.ToUpper And
                        If(x.GrowthRate, -9999.0F) > -9999.0F).OrderBy(Function(x) x.RegName.ToUpper).ThenBy(Function(x) x.Dim2).ThenBy(Function(x) x.Dim3)
                    ' Advances ir one region at a time until its bucket name equals the row's
                    ' region or the last region is reached. Each step into a new region clears
                    ' that region's whole sector-by-source slice first. For further rows of the
                    ' same region, the first test fails and nothing is cleared.
                    Do
                        ' OrElse keeps Buckets(0) from being compared on the first row, when ir
                        ' has not yet been set to a region.
                        If ir = 0 OrElse g.RegName <> context.GetDimension(1).Buckets(ir) Then
                            ir += 1
                        iz = 0
                        Do
                            iz += 1
                            f = 0
                            Do
                                f += 1
                                Vals(ir, iz, f) = -9999.0
                            Loop Until f = context.GetDimension(nFrom).Buckets.Count
                        Loop Until iz = context.GetDimension(nSector).Buckets.Count
                        End If
                    Loop Until ir = context.GetDimension(1).Buckets.Count OrElse
                        g.RegName = context.GetDimension(1).Buckets(ir)
                    ' The query already dropped null and -9999 rates, but this test rounds first.
                    ' A rate such as -9998.7 passes the query, yet CInt gives -9999, so it is not
                    ' written and the cell stays at -9999.
                    If CInt(If(g.GrowthRate, -9999.0F)) > -9999 Then
                        iz = 0
                        ' Linear search for the sector bucket whose name equals Dim2, from index 1
                        ' up to the last bucket. The source search below does the same for Dim3.
                        Do
                            iz += 1
                        Loop Until iz = context.GetDimension(nSector).Buckets.Count OrElse
                            g.Dim2 = context.GetDimension(nSector).Buckets(iz)
                        f = 0
                        Do
                            f += 1
                        Loop Until f = context.GetDimension(nFrom).Buckets.Count OrElse
                            g.Dim3 = context.GetDimension(nFrom).Buckets(f)
                        ' ir, iz and f now point at the row's region, sector and source cell. A
                        ' later row with the same keys would overwrite this value.
                        Vals(ir, iz, f) = CSng(g.GrowthRate.Value)
                    End If
                Next g
            Else
                ' Historic mode reads AnnualGrowthRatesHist with the same filter, sort and fill
                ' steps as the branch above.
                For Each g In dc.AnnualGrowthRatesHist.Where(Function(x) x.VarName.ToUpper = sVar.ToUpper And
                    If(x.GrowthRate, -9999.0F) > -9999.0F).OrderBy(Function(x) x.RegName.ToUpper).ThenBy(Function(x) x.Dim2).ThenBy(Function(x) x.Dim3)
                    Do
                        If ir = 0 OrElse g.RegName <> context.GetDimension(1).Buckets(ir) Then
                            ir += 1
                        iz = 0
                        Do
                            iz += 1
                            f = 0
                            Do
                                f += 1
                                Vals(ir, iz, f) = -9999.0
                            Loop Until f = context.GetDimension(nFrom).Buckets.Count
                        Loop Until iz = context.GetDimension(nSector).Buckets.Count
                        End If
                    Loop Until ir = context.GetDimension(1).Buckets.Count OrElse
                        g.RegName = context.GetDimension(1).Buckets(ir)
                    If CInt(If(g.GrowthRate, -9999.0F)) > -9999 Then
                        iz = 0
                        Do
                            iz += 1
                        Loop Until iz = context.GetDimension(nSector).Buckets.Count OrElse
                            g.Dim2 = context.GetDimension(nSector).Buckets(iz)
                        f = 0
                        Do
                            f += 1
                        Loop Until f = context.GetDimension(nFrom).Buckets.Count OrElse
                            g.Dim3 = context.GetDimension(nFrom).Buckets(f)
                        Vals(ir, iz, f) = CSng(g.GrowthRate.Value)
                    End If
                Next g
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Averages the last iXyrs non-null values in sCtry's row of tbl, walking back from the final
    ''' column. Returns Nothing when iXyrs is zero or negative, when years(0) is later than
    ''' years(1), or when sCtry is not a key. The sum is divided by iXyrs, not by the number of
    ''' values found, so missing years count as zero.
    ''' </summary>
    Public Function getAverageOfLastXYrs(ByRef tbl As IDictionary(Of String, Single?()),
            ByRef years() As Short, ByVal sCtry As String, ByVal iXyrs As Integer) As Single?
        Dim DatYr As Integer
        Dim x As Single? = 0.0
        Dim k As Integer = 0
        ' Comparing years(0) with years(1) needs at least two years whenever iXyrs is nonzero.
        If iXyrs = 0 Then
        ElseIf years(0) > years(1) Then
            'Note: This requires that the first value in the Year_From column in 
            '      the Waste_Pop table has a year later than the last year in
            '      the table.
        ElseIf tbl.ContainsKey(sCtry) Then
            ' The walk visits indices from years.Count-1 down to the bound given by AMAX(0,
            ' years.Count-1-iXyrs), at most iXyrs+1 columns. Example: 10 columns and iXyrs = 3
            ' visit 9, 8, 7 and 6. If 9 is null and 8, 7 and 6 hold 2, 4 and 6, then k reaches 3
            ' at index 6 and the result is 12 / 3 = 4.
            For DatYr = years.Count - 1 To AMAX(0, years.Count - 1 - iXyrs) Step -1
                If tbl(sCtry)(DatYr).HasValue Then
                    x += tbl(sCtry)(DatYr)
                    k += 1
                    If k = iXyrs Then Exit For
                End If
            Next
            ' If fewer than iXyrs values were found, for example only 2 and 4 with iXyrs = 3, the
            ' result is 6 / 3 = 2.
            If iXyrs > 0 Then getAverageOfLastXYrs = x / iXyrs
        End If
    End Function

    ''' <summary>
    ''' Returns sCtry's value for the valid year nearest DYear, or Nothing when no valid year lies
    ''' strictly within MaxDist. A year is valid when it is positive, not after the current calendar
    ''' year, and has a non-null value, so the result can change with the date the code runs. DatYrs
    ''' must be ascending and line up with the columns of DatTbl(sCtry), and sCtry must be a key of
    ''' DatTbl. UsedYear is written only when a value is returned.
    ''' </summary>
    Function getClosestYrVal(ByRef DatTbl As IDictionary(Of String, Single?()),
            ByRef DatYrs() As Short, ByVal sCtry As String, ByVal DYear As Integer,
            Optional ByVal MaxDist As Short = 9999, Optional ByRef UsedYear As Integer = 0) As Single?
        Dim yr As Integer
        Dim Val As Single?
        Dim YrB4, YrFound As Integer
        Dim ValFound, UsedYr As Short
        Dim j As Integer

        ' Description: Returns value for year DYear, using value for nearest
        '              year in table EXCEPT if DYear is further from closest
        '              year than MaxDist (return missing value in that case).

        ' Inputs:
        ' DatTbl()   Table of (nearest) values for each DatYr for each sCtry
        ' DatYrs()   Years in DatTbl for which values exist
        ' sCtry      We want DatTbl(sCtry,DYear) - if missing, get nearest
        ' DYear      the year for which we want sCtry's value.
        ' MaxDist    (optional as short, default 9999, can be negative)
        '            Max allowed distance from closest remaining yr to return data
        ' UsedYear   (optional, default 0)
        '            Year used, if allowed distance is not exceeded.


        ' Returns in UsedYear, year used to find value.
        Dim i As Integer
        getClosestYrVal = Nothing  ' Initialize to null value

        ' Find last occurrence in Datyrs() of DYear or year before DYear.
        ' Starting at latest yr in Datyrs, look for exact or earlier;
        ' if we find one, that will be the one.  If we don't, there is
        ' then a best choice of the earliest earlier year, or the first
        ' later year, depending on which is closer, if closer than MaxDist.
        ' We stop looking either when we find MYr (break out of loop) or
        ' when or if we find past MYr.  The code even works when both are
        ' beyond range of DatYrs.
        ' YrB4 = last DatYr <= MYr and >0 (>MinYr unless all yrs <= 0)
        UsedYr = 0
        ' ValFound holds the column of the latest valid year before DYear. YrFound holds the
        ' latest valid year seen so far, and YrB4 keeps the one before it.
        ValFound = 0
        YrFound = 0
        j = DatYrs.Count - 1
        For i = 0 To j
            yr = DatYrs(i)
            Val = DatTbl(sCtry)(i)
            ' yr < Today.Year + 1 means yr is at most the current year.
            If yr > 0 And yr < (DateTime.Today.Year + 1) Then
                If Val.HasValue Then
                    YrB4 = YrFound
                    YrFound = yr
                    If YrFound >= DYear Then
                        ' Ties go to the earlier year. Example: with valid years 2000, 2005 and
                        ' 2010 and DYear 2007, at 2010 the gap 2007 - 2005 = 2 is at most 2010 -
                        ' 2007 = 3, so 2005 is used, with ValFound still at its column from the
                        ' previous step. If the first valid year is already at or after DYear,
                        ' YrB4 is 0, and the later year wins unless DYear is at most half of it.
                        If DYear - YrB4 <= YrFound - DYear Then
                            'earlier year is closer!
                            UsedYr = YrB4
                        Else
                            UsedYr = YrFound
                            'return correct i for yrFound if ==
                            ValFound = i                           ' in case YrFound = MYr
                        End If
                        Exit For
                    Else
                        ' DYear is after this valid year, so it is the best candidate so far. If
                        ' no later valid year appears, the last valid year is used.
                        UsedYr = YrFound
                        ValFound = i
                    End If
                End If
            End If
        Next i

        If UsedYr > 0 Then
            ' The distance test is strict, so with MaxDist = 3 a year exactly 3 away is rejected.
            ' A zero or negative MaxDist always returns Nothing.
            If Abs(DYear - UsedYr) < MaxDist Then
                getClosestYrVal = DatTbl(sCtry)(ValFound)
                UsedYear = UsedYr
            End If
        End If
    End Function

    ''' <summary>
    ''' Copies the cohort fields of pc into vals in cohort order. vals needs at least 22 elements,
    ''' or 42 when NCohorts exceeds 21.
    ''' </summary>
    Public Sub LoadPopCohortGlobalVar(ByRef vals As Double(), ByRef pc As PopCohortGlobal, ByRef context As IFs.Data.IForecastContext)
        vals(0) = pc.Cohort0
        vals(1) = pc.Cohort1
        vals(2) = pc.Cohort2
        vals(3) = pc.Cohort3
        vals(4) = pc.Cohort4
        vals(5) = pc.Cohort5
        vals(6) = pc.Cohort6
        vals(7) = pc.Cohort7
        vals(8) = pc.Cohort8
        vals(9) = pc.Cohort9
        vals(10) = pc.Cohort10
        vals(11) = pc.Cohort11
        ' Slots for Cohort12 to Cohort16 are addressed by the constants Telephone, Mobile,
        ' Broadband, BroadbandMobile and InfraTot. These fields land in positions 12 to 16 only
        ' while those constants hold those numbers.
        vals(Telephone) = pc.Cohort12
        vals(Mobile) = pc.Cohort13
        vals(Broadband) = pc.Cohort14
        vals(BroadbandMobile) = pc.Cohort15
        vals(InfraTot) = pc.Cohort16
        vals(17) = pc.Cohort17
        vals(18) = pc.Cohort18
        vals(19) = pc.Cohort19
        vals(20) = pc.Cohort20
        vals(21) = pc.Cohort21
        ' When NCohorts is 21 or less, slots 22 and up are left as they were.
        If NCohorts > 21 Then
            vals(22) = pc.Cohort22
            vals(23) = pc.Cohort23
            vals(24) = pc.Cohort24
            vals(25) = pc.Cohort25
            vals(26) = pc.Cohort26
            vals(27) = pc.Cohort27
            vals(28) = pc.Cohort28
            vals(29) = pc.Cohort29
            vals(30) = pc.Cohort30
            vals(31) = pc.Cohort31
            vals(32) = pc.Cohort32
            vals(33) = pc.Cohort33
            vals(34) = pc.Cohort34
            vals(35) = pc.Cohort35
            vals(36) = pc.Cohort36
            vals(37) = pc.Cohort37
            vals(38) = pc.Cohort38
            vals(39) = pc.Cohort39
            vals(40) = pc.Cohort40
            vals(41) = pc.Cohort41
        End If
    End Sub
    ''' <summary>
    ''' Same copy into column Dim2 of a two-dimensional array, converting each field with CSng.
    ''' </summary>
    Public Sub LoadPopCohortGlobalVar(ByRef vals As Single?(,), ByRef pc As PopCohortGlobal, ByRef context As IFs.Data.IForecastContext, Dim2 As Short)
        vals(0, Dim2) = CSng(pc.Cohort0)
        vals(1, Dim2) = CSng(pc.Cohort1)
        vals(2, Dim2) = CSng(pc.Cohort2)
        vals(3, Dim2) = CSng(pc.Cohort3)
        vals(4, Dim2) = CSng(pc.Cohort4)
        vals(5, Dim2) = CSng(pc.Cohort5)
        vals(6, Dim2) = CSng(pc.Cohort6)
        vals(7, Dim2) = CSng(pc.Cohort7)
        vals(8, Dim2) = CSng(pc.Cohort8)
        vals(9, Dim2) = CSng(pc.Cohort9)
        vals(10, Dim2) = CSng(pc.Cohort10)
        vals(11, Dim2) = CSng(pc.Cohort11)
        vals(Telephone, Dim2) = CSng(pc.Cohort12)
        vals(Mobile, Dim2) = CSng(pc.Cohort13)
        vals(Broadband, Dim2) = CSng(pc.Cohort14)
        vals(BroadbandMobile, Dim2) = CSng(pc.Cohort15)
        vals(InfraTot, Dim2) = CSng(pc.Cohort16)
        vals(17, Dim2) = CSng(pc.Cohort17)
        vals(18, Dim2) = CSng(pc.Cohort18)
        vals(19, Dim2) = CSng(pc.Cohort19)
        vals(20, Dim2) = CSng(pc.Cohort20)
        vals(21, Dim2) = CSng(pc.Cohort21)
        If NCohorts > 21 Then
            vals(22, Dim2) = CSng(pc.Cohort22)
            vals(23, Dim2) = CSng(pc.Cohort23)
            vals(24, Dim2) = CSng(pc.Cohort24)
            vals(25, Dim2) = CSng(pc.Cohort25)
            vals(26, Dim2) = CSng(pc.Cohort26)
            vals(27, Dim2) = CSng(pc.Cohort27)
            vals(28, Dim2) = CSng(pc.Cohort28)
            vals(29, Dim2) = CSng(pc.Cohort29)
            vals(30, Dim2) = CSng(pc.Cohort30)
            vals(31, Dim2) = CSng(pc.Cohort31)
            vals(32, Dim2) = CSng(pc.Cohort32)
            vals(33, Dim2) = CSng(pc.Cohort33)
            vals(34, Dim2) = CSng(pc.Cohort34)
            vals(35, Dim2) = CSng(pc.Cohort35)
            vals(36, Dim2) = CSng(pc.Cohort36)
            vals(37, Dim2) = CSng(pc.Cohort37)
            vals(38, Dim2) = CSng(pc.Cohort38)
            vals(39, Dim2) = CSng(pc.Cohort39)
            vals(40, Dim2) = CSng(pc.Cohort40)
            vals(41, Dim2) = CSng(pc.Cohort41)
        End If
    End Sub

    ''' <summary>
    ''' Same copy into the slice at pc.RegionId and pc.Sex, so the record itself chooses where its
    ''' cohorts go. Each record overwrites the slice for its region and sex.
    ''' </summary>
    Public Sub LoadPopCohortAIDSRegion(ByRef vals As Single(,,), ByRef pc As PopCohortAIDSRegion, ByRef context As IFs.Data.IForecastContext)
        vals(0, pc.RegionId, pc.Sex) = pc.Cohort0
        vals(1, pc.RegionId, pc.Sex) = pc.Cohort1
        vals(2, pc.RegionId, pc.Sex) = pc.Cohort2
        vals(3, pc.RegionId, pc.Sex) = pc.Cohort3
        vals(4, pc.RegionId, pc.Sex) = pc.Cohort4
        vals(5, pc.RegionId, pc.Sex) = pc.Cohort5
        vals(6, pc.RegionId, pc.Sex) = pc.Cohort6
        vals(7, pc.RegionId, pc.Sex) = pc.Cohort7
        vals(8, pc.RegionId, pc.Sex) = pc.Cohort8
        vals(9, pc.RegionId, pc.Sex) = pc.Cohort9
        vals(10, pc.RegionId, pc.Sex) = pc.Cohort10
        vals(11, pc.RegionId, pc.Sex) = pc.Cohort11
        vals(Telephone, pc.RegionId, pc.Sex) = pc.Cohort12
        vals(Mobile, pc.RegionId, pc.Sex) = pc.Cohort13
        vals(Broadband, pc.RegionId, pc.Sex) = pc.Cohort14
        vals(BroadbandMobile, pc.RegionId, pc.Sex) = pc.Cohort15
        vals(InfraTot, pc.RegionId, pc.Sex) = pc.Cohort16
        vals(17, pc.RegionId, pc.Sex) = pc.Cohort17
        vals(18, pc.RegionId, pc.Sex) = pc.Cohort18
        vals(19, pc.RegionId, pc.Sex) = pc.Cohort19
        vals(20, pc.RegionId, pc.Sex) = pc.Cohort20
        vals(21, pc.RegionId, pc.Sex) = pc.Cohort21
        If NCohorts > 21 Then
            vals(22, pc.RegionId, pc.Sex) = pc.Cohort22
            vals(23, pc.RegionId, pc.Sex) = pc.Cohort23
            vals(24, pc.RegionId, pc.Sex) = pc.Cohort24
            vals(25, pc.RegionId, pc.Sex) = pc.Cohort25
            vals(26, pc.RegionId, pc.Sex) = pc.Cohort26
            vals(27, pc.RegionId, pc.Sex) = pc.Cohort27
            vals(28, pc.RegionId, pc.Sex) = pc.Cohort28
            vals(29, pc.RegionId, pc.Sex) = pc.Cohort29
            vals(30, pc.RegionId, pc.Sex) = pc.Cohort30
            vals(31, pc.RegionId, pc.Sex) = pc.Cohort31
            vals(32, pc.RegionId, pc.Sex) = pc.Cohort32
            vals(33, pc.RegionId, pc.Sex) = pc.Cohort33
            vals(34, pc.RegionId, pc.Sex) = pc.Cohort34
            vals(35, pc.RegionId, pc.Sex) = pc.Cohort35
            vals(36, pc.RegionId, pc.Sex) = pc.Cohort36
            vals(37, pc.RegionId, pc.Sex) = pc.Cohort37
            vals(38, pc.RegionId, pc.Sex) = pc.Cohort38
            vals(39, pc.RegionId, pc.Sex) = pc.Cohort39
            vals(40, pc.RegionId, pc.Sex) = pc.Cohort40
            vals(41, pc.RegionId, pc.Sex) = pc.Cohort41
        End If
    End Sub

#End Region

#End Region
End Module
