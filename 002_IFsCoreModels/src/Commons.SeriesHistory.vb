Imports IFs.Data

Partial Public Module Commons

    ''' <summary>
    ''' Country histories of the first series in seriesNames that holds data for each country: a
    ''' later name is read only for countries the earlier ones leave without any value. Each
    ''' history maps year to value and holds only the years with a value. Countries of the
    ''' regionalization with no data in any series get an empty history, so every key is present.
    ''' </summary>
    Friend Function FirstSeriesHistory(cntx As IRebuildFacade, ParamArray seriesNames() As String) As Dictionary(Of String, SortedList(Of Short, Single))
        Dim result As New Dictionary(Of String, SortedList(Of Short, Single))
        For Each name In seriesNames
            Dim yrs = cntx.GetYears(name).OrderBy(Function(y) y).ToArray
            ' GetYears is empty for a series the data set does not hold.
            If yrs.Length = 0 Then Continue For
            Dim dice = cntx.GetDice(name, yrs)
            For Each kv In dice
                If result.ContainsKey(kv.Key) AndAlso result(kv.Key).Count > 0 Then Continue For
                Dim hist As New SortedList(Of Short, Single)
                For i As Integer = 0 To yrs.Length - 1
                    If kv.Value(i).HasValue Then hist(yrs(i)) = kv.Value(i).Value
                Next
                result(kv.Key) = hist
            Next
        Next
        For Each c As String In cntx.Regionalization.Keys
            If Not result.ContainsKey(c) Then result.Add(c, New SortedList(Of Short, Single))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Histories of several components added year by year: a year is kept when at least one
    ''' component has a value for it, and the missing components count as zero.
    ''' </summary>
    Friend Function SumHistories(ParamArray parts() As Dictionary(Of String, SortedList(Of Short, Single))) As Dictionary(Of String, SortedList(Of Short, Single))
        Dim result As New Dictionary(Of String, SortedList(Of Short, Single))
        For Each part In parts
            For Each kv In part
                If Not result.ContainsKey(kv.Key) Then result.Add(kv.Key, New SortedList(Of Short, Single))
                For Each yv In kv.Value
                    Dim sum As Single
                    result(kv.Key).TryGetValue(yv.Key, sum)
                    result(kv.Key)(yv.Key) = sum + yv.Value
                Next
            Next
        Next
        Return result
    End Function

    ''' <summary>The value of a fetched table, Nothing for a country it lacks.</summary>
    Friend Function TableValue(table As IDictionary(Of String, Single?), country As String) As Single?
        Dim v As Single? = Nothing
        If table IsNot Nothing Then table.TryGetValue(country, v)
        Return v
    End Function

    ''' <summary>
    ''' Each country's value at yr by getClosestYrVal (closest year within HistDist); a country
    ''' without one gets 0, or Nothing when zeroIfMissing is False.
    ''' </summary>
    Friend Function HistoryAtYear(hist As Dictionary(Of String, SortedList(Of Short, Single)), countries As IEnumerable(Of String), yr As Short,
                                   Optional zeroIfMissing As Boolean = True) As IDictionary(Of String, Single?)
        Dim result As New Dictionary(Of String, Single?)
        For Each c As String In countries
            Dim v As Single? = Nothing
            If hist.ContainsKey(c) Then v = getClosestYrVal(New Dictionary(Of String, Single?()) From {{c, hist(c).Values.Select(Function(x) CType(x, Single?)).ToArray}},
                                                          hist(c).Keys.ToArray, c, yr, HistDist)
            If v Is Nothing AndAlso zeroIfMissing Then v = 0
            result.Add(c, v)
        Next
        Return result
    End Function

    ''' <summary>Each country's average annual growth up to yr by getAnnualGrowthRate (latest year first).</summary>
    Friend Function HistoryGrowthAtYear(hist As Dictionary(Of String, SortedList(Of Short, Single)), countries As IEnumerable(Of String), yr As Short) As IDictionary(Of String, Single?)
        Return countries.ToDictionary(Function(c) c, Function(c) If(hist.ContainsKey(c), getAnnualGrowthRate(
            New Dictionary(Of String, Single?()) From {{c, hist(c).Values.Reverse.Select(Function(x) CType(x, Single?)).ToArray}}, hist(c).Keys.Reverse.ToArray, c, yr), Nothing))
    End Function

    ''' <summary>
    ''' Each country's value at the context's first year (closest year within HistDist) of the
    ''' first of seriesNames holding data for it; Nothing where none has any.
    ''' </summary>
    Friend Function SeriesAtFirstYear(cntx As IRebuildFacade, ParamArray seriesNames() As String) As IDictionary(Of String, Single?)
        Return HistoryAtYear(FirstSeriesHistory(cntx, seriesNames), cntx.Regionalization.Keys, cntx.FirstYear, False)
    End Function

End Module
