' Fills in missing yearly values of per-country series, where each series maps a country to an
' array of nullable values aligned by index with a separate array of years.
' EstimateUsingElasticity projects a dependent series to a target year from two of its own
' observed years and the growth of an independent series, scaled by the ratio of their annual
' growth rates. getYearOrEstimation returns a stored year's value or hands off to estimateHistory,
' which picks two years with data and interpolates or extrapolates linearly, falling back to the
' supplied MR value. When estimateHistory has no index, it uses findClosestSmallerYearIdx, a
' recursive halving search, to find a starting year. The halving search and the index walks assume
' the years array is sorted ascending.
Imports IFs.Data.DataSourceFunctions
Imports IFs.Core.Controllers
Imports Microsoft.EntityFrameworkCore
Imports IFs.Core.Types

Partial Public Module Commons
#Region "Misc"

    ' Estimate a value using the elasticity of the dependent series to the independent series.
    Public Function EstimateUsingElasticity( _
    ByVal Yr_Target As Integer, ByVal tblDep As IDictionary(Of String, Single?()), ByVal yearsDep As Short(), _
    ByVal tblIndep As IDictionary(Of String, Single?()), ByVal yearsIndep As Short(), ByVal Country As String, _
    Optional ByVal Interval As Integer = 10, Optional ByVal MinimumDistance As Integer = 1) As Single?
        Dim ValIndepY1, ValIndepY2, ValIndepyrT As Single?
        Dim ValDepY1, ValDepY2, ValDepyrT As Single?
        ValDepyrT = Nothing
        Dim iY1, iY2 As Integer : iY1 = 0 : iY2 = 0
        Dim v1, v2 As Single?
        v1 = Nothing : v2 = Nothing
        Dim iYrFound As Integer : iYrFound = 0
        Dim v1y1, v2y2 As Double?
        v1y1 = Nothing : v2y2 = Nothing

        Dim ValIndepTargetYear, ValDepTargetYear As Single?
        Dim i As Integer
        ' Scans the dependent years within Interval of the target. A non-null value at the target
        ' itself is returned as is. Otherwise the first non-null year becomes the lower end (iY1,
        ' v1), and each later non-null year replaces the upper end (iY2, v2) until the two are at
        ' least Interval apart. Years of zero or below are skipped.
        For i = 0 To yearsDep.Count - 1
            If Math.Abs(Yr_Target - yearsDep(i)) > Interval Then Continue For
            If yearsDep(i) > 0 Then
                If tblDep(Country)(i) Is Nothing Then Continue For
                If yearsDep(i) = Yr_Target Then ValDepyrT = tblDep(Country)(i) : GoTo ExitProc
                If iY1 = 0 Then iY1 = yearsDep(i) : v1 = tblDep(Country)(i) : Continue For
                iY2 = yearsDep(i) : v2 = tblDep(Country)(i)
                If iY2 - iY1 >= Interval Then Exit For
            End If
        Next

        ' Fewer than two usable dependent years gives Nothing. A zero lower value or ends closer
        ' than MinimumDistance also give Nothing, through ExitProc, where ValDepyrT is still
        ' Nothing.
        If v2 Is Nothing Then Return Nothing
        If v1 Is Nothing Then GoTo ExitProc
        If v1 = 0 Then GoTo ExitProc
        If iY2 - iY1 < MinimumDistance Then GoTo ExitProc
        ValIndepTargetYear = Nothing
        ValDepTargetYear = Nothing
        ' Independent years are matched to iY1, iY2 and the target by comparing their text forms.
        ' A year missing from yearsIndep leaves its value Nothing, and the estimate is then
        ' abandoned below.
        For i = 0 To yearsIndep.Count - 1
            Select Case yearsIndep(i).ToString.Trim
                Case iY1.ToString.Trim
                    ValIndepY1 = tblIndep(Country)(i)
                Case iY2.ToString.Trim
                    ValIndepY2 = tblIndep(Country)(i)
                Case Yr_Target.ToString.Trim
                    ValIndepTargetYear = tblIndep(Country)(i)
            End Select
        Next

        If ValIndepY1 Is Nothing OrElse ValIndepY2 Is Nothing OrElse ValIndepTargetYear Is Nothing Then GoTo ExitProc
        ' Equal independent values would make the independent growth rate zero, and that rate is
        ' the divisor of the elasticity below.
        If ValIndepY1 = 0 OrElse ValIndepY2 = 0 OrElse ValIndepY1 = ValIndepY2 Then GoTo ExitProc

        ' Both growth rates are compound annual rates over iY1..iY2, and elas is their ratio.
        ' Example: dependent 100 to 121 and independent 200 to 242 over 2000 to 2002 both grow 10%
        ' a year, so elas is 1.
        Dim des As Double
        Dim res, exr, elas As Double?
        des = 1 / (iY2 - iY1)
        exr = (v2 / v1) ^ des
        v1y1 = exr - 1
        exr = (ValIndepY2 / ValIndepY1) ^ des
        v2y2 = exr - 1

        elas = v1y1 / v2y2
        ' The independent series' annual rate from iY2 to the target is scaled by elas and
        ' compounded from v2 over the same span. Continuing the example, an independent 292.82 in
        ' 2004 is 10% a year, giving 121 × 1.1² = 146.41. A target before iY2 makes des negative
        ' and projects backward.
        des = Yr_Target - iY2
        exr = (ValIndepTargetYear / ValIndepY2) ^ (1 / des)
        res = exr - 1
        exr = v2 * (1 + res * elas) ^ des
        ValDepyrT = CSng(exr)

ExitProc:
        Return ValDepyrT
    End Function

#End Region

#Region "Historical/Projected GNI"
    '' Returns the value of the given year, or an estimate from the neighbouring years when it is missing.
    '' Assumption - the years are in sequential order
    '' Returns the MR value if the two ends cannot be found.
    Friend Function getYearOrEstimation(ByVal tbl As IDictionary(Of String, Single?()), ByVal Years As Short(), ByVal sCtry As String _
    , ByVal valMR As Single?, ByVal iYr As Integer, ByVal MinRange As Integer, ByVal MaxRange As Integer) As Single?
        Dim i As Integer
        getYearOrEstimation = Nothing
        ' Walks the years from the latest down. A non-null value at the requested year is returned
        ' directly, and a null there is estimated around that index. Reaching a smaller year means
        ' the requested year is absent, so the estimate starts with no index (-1).
        For i = Years.Count - 1 To 0 Step -1
            If iYr >= Years(0) Then
                If Years(i) = iYr Then
                    getYearOrEstimation = tbl(sCtry)(i)
                    If getYearOrEstimation Is Nothing Then getYearOrEstimation = estimateHistory(tbl, Years, sCtry, valMR, i, iYr, MinRange, MaxRange)
                    Exit For
                End If
                If Years(i) < iYr Then getYearOrEstimation = estimateHistory(tbl, Years, sCtry, valMR, -1, iYr, MinRange, MaxRange) : Exit For
            Else
                ' A year before the first listed year is estimated with no index. This branch does
                ' not leave the loop, so each iteration makes the same call.
                getYearOrEstimation = estimateHistory(tbl, Years, sCtry, valMR, -1, iYr, MinRange, MaxRange)
            End If
        Next
    End Function

    '' Interpolates the value of the given year between the closest years that have data.
    '' Assumption - the years are in sequential order
    '' Returns the MR value if the two ends cannot be found.
    Friend Function estimateHistory(ByRef valtbl As IDictionary(Of String, Single?()), ByVal Years As Short(), ByVal sCtry As String _
    , ByVal valMR As Single?, ByVal idx As Integer, ByVal iYear As Integer, ByVal MinRange As Integer, ByVal MaxRange As Integer) As Single?
        estimateHistory = Nothing
        Dim i As Integer
        Dim i1 As Integer : i1 = -1
        Dim i2 As Integer : i2 = -1
        Dim y1, y2 As Integer
        Dim v1, v2 As Single?
        Dim d As Single?
        ' With no index, the lower end is the closest earlier year with data, found by the halving
        ' search; Nothing if none exists.
        If idx < 0 Then
            'passing -1 means that there is no assumed starting point
            i = findClosestSmallerYearIdx(0, Years.Count - 1, valtbl, Years, sCtry, iYear, Years.Count - 1)
            If i = -1 Then Return Nothing
            i1 = i
            y1 = Years(i1)
            v1 = valtbl(sCtry)(i1)
            ' Walks forward for an upper end that has data and lies at least MinRange after y1,
            ' accepting a closer one once the target sits strictly between the two. Passing
            ' MaxRange from y1 forces the end-of-array case.
            If i1 < Years.Count - 1 Then
                While valtbl(sCtry)(i + 1) Is Nothing Or Years(i + 1) - y1 < MinRange
                    If valtbl(sCtry)(i + 1) IsNot Nothing AndAlso (y1 < iYear And Years(i + 1) > iYear) Then Exit While
                    i += 1
                    If i + 1 > Years.Count - 1 Then Exit While
                    If Years(i + 1) - y1 > MaxRange Then i = Years.Count - 1 : Exit While
                End While
                i2 = i + 1
                ' With no upper end, the found year becomes the upper end and a lower end is
                ' sought backward by the same rules, so the value is extrapolated. A lower end
                ' below index 2 yields valMR.
                If i2 > Years.Count - 1 Then
                    i2 = i1 : y2 = y1 : v2 = v1
                    i = i1
                    If i > 0 Then
                        While valtbl(sCtry)(i - 1) Is Nothing Or y2 - Years(i - 1) < MinRange
                            If valtbl(sCtry)(i - 1) IsNot Nothing AndAlso (y2 > iYear And Years(i - 1) < iYear) Then Exit While
                            i -= 1
                            If i < 1 Then Exit While
                            If y2 - Years(i - 1) > MaxRange Then i = 0 : Exit While
                        End While
                    End If
                    i1 = i - 1
                    If i1 < 2 Then Return valMR
                    y1 = Years(i1)
                    v1 = valtbl(sCtry)(i1)
                    d = (v2 - v1) / (y2 - y1)
                    d = d * (iYear - y1)
                    Return v1 + d
                End If
                ' Linear through the two ends: d is the slope times the years since y1. Example:
                ' 10 in 2000 and 30 in 2010 give 10 + 2 × 4 = 18 for 2004.
                y2 = Years(i2)
                v2 = valtbl(sCtry)(i2)
                d = (v2 - v1) / (y2 - y1)
                d = d * (iYear - y1)
                Return v1 + d
            Else
                ' The found year is the last in the array, so it serves as the upper end and a
                ' lower end is sought backward; finding none yields valMR.
                i2 = i1 : y2 = y1 : v2 = v1
                While valtbl(sCtry)(i - 1) Is Nothing Or y2 - Years(i - 1) < MinRange
                    If valtbl(sCtry)(i - 1) IsNot Nothing AndAlso (y2 > iYear And Years(i - 1) < iYear) Then Exit While
                    i -= 1
                    If i < 1 Then Exit While
                    If y2 - Years(i - 1) > MaxRange Then i = 0 : Exit While
                End While
                i1 = i - 1
                If i1 < 0 Then Return valMR
                y1 = Years(i1)
                v1 = valtbl(sCtry)(i1)
                d = (v2 - v1) / (y2 - y1)
                d = d * (iYear - y1)
                Return v1 + d
            End If

        Else
            ' With an index, the nearest earlier and later years holding data bracket it. The
            ' later one is taken only while it is within MaxRange of a found earlier year.
            For i = idx - 1 To 0 Step -1
                If valtbl(sCtry)(i) IsNot Nothing Then i1 = i : y1 = Years(i) : v1 = valtbl(sCtry)(i) : Exit For
            Next
            For i = idx + 1 To Years.Count - 1
                If y1 > 0 And (Years(i) - y1 > MaxRange) Then Exit For
                If valtbl(sCtry)(i) IsNot Nothing Then i2 = i : y2 = Years(i) : v2 = valtbl(sCtry)(i) : Exit For
            Next
            If i1 >= 0 And i2 > 0 Then
                d = (v2 - v1) / (y2 - y1)
                d = d * (iYear - y1)
                Return v1 + d
            Else
                ' Neither side has data gives Nothing. With one side only, a second year on that
                ' side between MinRange and MaxRange away is sought and the line through the two
                ' is extrapolated, e.g. 10 in 2000 and 20 in 2005 give 26 for 2008; otherwise
                ' valMR.
                If i1 < 0 And i2 < 0 Then Return Nothing
                If i1 < 0 Then
                    i1 = i2
                    y1 = y2
                    v1 = v2
                    i2 = -1
                    For i = i1 + 1 To Years.Count - 1
                        If Years(i) - y1 > MaxRange Then Exit For
                        If valtbl(sCtry)(i) IsNot Nothing And (Years(i) - y1) >= MinRange Then i2 = i : y2 = Years(i) : v2 = valtbl(sCtry)(i) : Exit For
                    Next
                    If i2 > 0 Then
                        d = (v2 - v1) / (y2 - y1)
                        d = d * (iYear - y1)
                        Return v1 + d
                    End If
                    Return valMR
                Else
                    If i2 < 0 Then
                        i2 = i1
                        y2 = y1
                        v2 = v1
                        i1 = -1
                        For i = i2 - 1 To 0 Step -1
                            If y2 - Years(i) > MaxRange Then Exit For
                            If valtbl(sCtry)(i) IsNot Nothing And (y2 - Years(i)) >= MinRange Then i1 = i : y1 = Years(i) : v1 = valtbl(sCtry)(i) : Exit For
                        Next
                        ' A lower end at index 0 is not accepted here, so that case returns valMR.
                        If i1 > 0 Then
                            d = (v2 - v1) / (y2 - y1)
                            d = d * (iYear - y1)
                            Return v1 + d
                        End If
                        Return valMR
                    End If
                End If
            End If
        End If
    End Function

    '' Returns the index of the closest year with data at or before the given year, searching the years by halves.
    '' Returns -1 if no such year can be found.
    Friend Function findClosestSmallerYearIdx(ByVal firstYidx As Integer, ByVal lastYidx As Integer, ByRef valtbl As IDictionary(Of String, Single?()) _
    , ByRef Years As Short(), ByVal sCtry As String, ByRef iYr As Integer, ByVal lastYidxTbl As Integer) As Integer
        ' An empty subrange means the halving found nothing.
        If firstYidx > lastYidx Then Return -1
        Dim foundIdx As Integer
        ' A year before the whole array returns the first index holding data, which lies after the
        ' requested year, or -1 if the country has none.
        If iYr < Years(0) Then
            foundIdx = 0
            While valtbl(sCtry)(foundIdx) Is Nothing
                foundIdx += 1
                If foundIdx > lastYidxTbl Then foundIdx = -1 : Exit While
            End While
            Return foundIdx
        ElseIf iYr > Years(lastYidxTbl) Then
            foundIdx = lastYidxTbl
            While valtbl(sCtry)(foundIdx) Is Nothing
                foundIdx -= 1
                If foundIdx < 2 Then foundIdx = -1 : Exit While
            End While
            Return foundIdx
        Else
            ' CInt rounds halves to even, so a range 0..5 probes index 2 and a range 0..3 also
            ' probes index 2.
            Dim midIdx As Integer = CInt((lastYidx + firstYidx) / 2)
            If iYr < Years(midIdx) Then Return findClosestSmallerYearIdx(firstYidx, midIdx - 1, valtbl, Years, sCtry, iYr, lastYidxTbl)
            If iYr > Years(midIdx) Then
                ' When the next year is past the target, mid is the closest smaller year, and the
                ' search walks back to data. If that drops below index 2, it walks forward from
                ' mid+1 instead, returning a year after the target, or -1 at the end.
                If midIdx + 1 > lastYidx OrElse iYr < Years(midIdx + 1) Then
                    foundIdx = midIdx
                    While valtbl(sCtry)(foundIdx) Is Nothing
                        foundIdx -= 1
                        If foundIdx < 2 Then
                            foundIdx = midIdx + 1
                            While valtbl(sCtry)(foundIdx) Is Nothing
                                foundIdx += 1
                                If foundIdx > lastYidxTbl Then foundIdx = -1 : Exit While
                            End While
                            Exit While
                        End If
                    End While
                    Return foundIdx
                End If
                Return findClosestSmallerYearIdx(midIdx + 1, lastYidx, valtbl, Years, sCtry, iYr, lastYidxTbl)
            End If
            ' Reached only when the middle year equals the requested year, which returns -1.
            ' getYearOrEstimation passes no index only for years absent from a sorted list.
            Return -1
        End If
    End Function

#End Region

End Module
