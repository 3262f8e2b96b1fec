' Builds regional figures from country-level data, writes base-year values into Entity Framework
' Core sets, and loads growth rates from the database. The averaging routines map each country key
' of cntx.Regionalization to a region index between 1 and NR. They add value times weight and the
' weight itself per region, then divide the two sums. A null value is left out of the average and
' reported once through Debug.Print. A region whose weights sum to zero gets 0. The save routines
' add or update entities but do not save them, and the loader fills a region-indexed array in the
' order of the region buckets.
Imports Microsoft.EntityFrameworkCore
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Linq
Imports IFs.Data

Partial Public Module Commons
'******************************************************************
'Plausibly useful subroutines are collected in this file.

#Region "Regional Averages and Mins/Maxs"
    ''' <summary>
    ''' Averages column Sec of CVars over the countries of each region, weighting each value by
    ''' Weight(Country). The result goes into DumTwo(r, rr), where rr is the region that Sec maps
    ''' to. Only that one column of DumTwo is written.
    ''' </summary>
    Public Sub RegXRegAvgTwoDimInMem(ByVal CVars As Dictionary(Of String, Dictionary(Of String, Single?)), ByVal Weight As IDictionary(Of String, Single?), ByRef DumTwo(,) As Single, ByVal Sec As String, ByVal VarName As String, ByVal Warned As Boolean, ByVal cntx As IRebuildFacade)
        'This subroutine average a 2-dim table across the Dim1 variable.
        'It is based on the routine RegXRegAvgTwoDim in REGSUBS.bas.
        'This version acts on dictionaries and weights.
        'From this:  DumTwo(r,rr)=CVars(c,rr)*Weight(c)
        'To this:  DumTwo(r)=AVG(CVars(c,rr)*Weight(c))

        'Average across actors for each receiver and then localize
        Dim DumArr(NR), WeightArr(NR) As Single
        Dim r, rr As Integer
        For r = 1 To NR
            DumArr(r) = 0
            WeightArr(r) = 0
        Next
        ' Holds the country's value for Sec. It stays Nothing when the country or the Sec entry is
        ' absent, so both cases count as missing.
        Dim Missing As Single? ' Flag for missing value
        Dim msg As String
        'This code was moved from below.  8 February 2016
        For Each Country As String In cntx.Regionalization.Keys
            Missing = Nothing
            If CVars.ContainsKey(Country) Then
                If CVars(Country).ContainsKey(Sec) Then
                    Missing = CVars(Country)(Sec)
                End If
            End If
            ' Warned is passed by value, so setting it only silences later messages within this
            ' call; the caller's flag is unchanged. When Country equals Sec a missing value is
            ' skipped without a message.
            If Missing Is Nothing And Not Warned And Country <> Sec Then
                msg = "Warning:  Value for " & VarName
                msg = msg & " of " & Country & ", " & Sec & " is "
                msg &= "Null (Missing Data) - Not including in average.  "
                msg &= "You will not be warned about other null values "
                msg &= "for this variable."
                Debug.Print(msg)
                Warned = True
                'Do Nothing
            ElseIf Missing IsNot Nothing Then
                ' Finds the region index for this country. Keys are unique, so at most one entry
                ' matches and r takes its value.
                For Each Region In cntx.Regionalization _
                    .Where(Function(s) s.Key = Country) _
                    .Select(Function(s) New With {s.Key, s.Value})
                    r = Region.Value
                Next

                ' If two countries in region 3 have values 10 and 4 with weights 2 and 1,
                ' DumArr(3) becomes 24 and WeightArr(3) becomes 3, giving an average of 8 below.
                DumArr(r) += Missing * Weight(Country)
                WeightArr(r) += Weight(Country)
            End If
        Next

        For r = 1 To NR
            ' rr is the region of Sec. If Sec is not a key, rr keeps its earlier value, which
            ' starts at 0.
            For Each Region In cntx.Regionalization _
                .Where(Function(s) s.Key = Sec) _
                .Select(Function(s) New With {s.Key, s.Value})
                rr = Region.Value
            Next
            If WeightArr(r) > 0 Then
                DumTwo(r, rr) = DumArr(r) / WeightArr(r)
            Else
                ' The zero-weight message is left out for the region that Sec itself belongs to.
                If r <> rr And Not Warned Then
                    msg = "Important Warning:  No non-null members of Region "
                    msg += cntx.GetDimension(1).Buckets(r) & " for variable "
                    msg += VarName & " - average set to zero"
                    Debug.Print(msg)
                End If
                DumTwo(r, rr) = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Computes a weighted average per region for each cohort from 0 to cntx.NCohorts, with one
    ''' weight per country shared by all cohorts. Every key of Regionalization must exist in
    ''' CountryOrg and in Weight, and each country array must reach NCohorts.
    ''' </summary>
    Public Sub RegAvgCohorts(ByVal CountryOrg As Dictionary(Of String, Single?()), ByRef RegionTarget(,) As Single?, ByVal Weight As IDictionary(Of String, Single?), ByVal VarName As String, ByVal Warned As Boolean, ByVal cntx As IRebuildFacade)
        Dim c As Integer
        Dim DumArr(NR, cntx.NCohorts) As Single?
        Dim Missing As Single?
        Dim msg As String
        Dim rr As Integer

        'This code was moved from below.  8 Jan 2016
        For r = 1 To NR
            ' RegionTarget gathers the weighted sums and DumArr the weight totals, so both must
            ' start at zero before anything is added.
            For c = 0 To cntx.NCohorts
                RegionTarget(r, c) = 0
                DumArr(r, c) = 0
            Next
        Next

        ' Resetting the flag means each call reports at most one null value, whatever the caller
        ' passed in.
        Warned = False

        For Each Country In cntx.Regionalization.Keys
            For c = 0 To cntx.NCohorts
                Missing = CountryOrg(Country)(c)
                ' Nulls are skipped and left out of the average. Only the first one is warned
                ' about.
                If Missing Is Nothing And Not Warned Then
                    msg = "Important Warning:  Value for " & VarName
                    msg = msg & " of " & Country & " is "
                    msg &= "Null (Missing Data) - Not including in average.  "
                    msg &= "You will not be warned about other null values "
                    msg &= "for this variable."
                    Debug.Print(msg)
                    Warned = True
                    'Do Nothing
                ElseIf Missing IsNot Nothing Then
                    For Each Region In cntx.Regionalization _
                        .Where(Function(s) s.Key = Country) _
                        .Select(Function(s) New With {s.Key, s.Value})
                        rr = Region.Value
                    Next
                    ' The numerator is built in place in RegionTarget and turned into the average
                    ' by dividing by DumArr in the last loop.
                    RegionTarget(rr, c) = RegionTarget(rr, c) + CSng(Missing.GetValueOrDefault() * Weight(Country))
                    DumArr(rr, c) = DumArr(rr, c) + CSng(Weight(Country))
                End If
            Next
        Next

        'This code was moved here from an inner loop.  8 January 2016
        'for every region, for every cohort
        For r = 1 To NR
            For c = 0 To cntx.NCohorts
                ' Unlike the null message, this one prints for every region and cohort with no
                ' usable weight, not only once.
                If DumArr(r, c) > 0 Then
                    RegionTarget(r, c) = RegionTarget(r, c) / DumArr(r, c)
                Else
                    msg = "Important Warning:  No non-null members of Region "
                    msg += cntx.GetDimension(1).Buckets(r) & " for variable "
                    msg += VarName & " - average set to zero"
                    Debug.Print(msg)
                    RegionTarget(r, c) = 0
                End If
            Next
        Next
    End Sub

    'Some cases require a weighted average, while others consists of an
    ' unweighted average.  In the later case, simply supply a weight table
    ' with all values being 1

    Public Sub RegAvgCohortWeight(ByVal CountryOrg As Dictionary(Of String, Dictionary(Of Integer, Single?)), ByRef RegionTarget(,) As Single, ByVal Weight As Dictionary(Of String, Dictionary(Of Integer, Single?)), ByVal VarName As String, ByVal Warned As Boolean, ByVal cntx As IRebuildFacade, Optional ByVal StartCohort As Integer = 0, Optional ByVal TotCohorts As Integer = 9999)
        ' Same as RegAvgCohorts except that weights are given per country and per cohort, and only
        ' cohorts StartCohort to TotCohorts are handled. Cells of RegionTarget outside that range
        ' are left as they were. Unweighted averages use weights of 1.
        Dim c As Integer

        'This subroutine computes Regional averages based on weights
        'that are indexed by Region and Cohort, and based on data that is
        'indexed by Regional Data Sets and Cohorts.

        Dim DumArr(NR, cntx.NCohorts) As Single?
        Dim Missing As Single?
        Dim msg As String
        Dim rr As Integer


        ' DumArr only reaches cntx.NCohorts, so TotCohorts is limited to that.
        If TotCohorts > cntx.NCohorts Then TotCohorts = cntx.NCohorts
        For r = 1 To NR
            For c = StartCohort To TotCohorts
                RegionTarget(r, c) = 0
                DumArr(r, c) = 0
            Next
        Next
        Warned = False
        For Each Country In cntx.Regionalization.Keys
            For c = StartCohort To TotCohorts
                Missing = CountryOrg(Country)(c)
                If Missing Is Nothing And Not Warned Then
                    msg = "Important Warning:  Value for " & VarName
                    msg = msg & " of " & Country & " is "
                    msg &= "Null (Missing Data) - Not including in average.  "
                    msg &= "You will not be warned about other null values "
                    msg &= "for this variable."
                    Debug.Print(msg)
                    Warned = True
                    'Do Nothing
                ElseIf Missing IsNot Nothing Then
                    For Each Region In cntx.Regionalization _
                        .Where(Function(s) s.Key = Country) _
                        .Select(Function(s) New With {s.Key, s.Value})
                        rr = Region.Value
                    Next

                    ' A country's value counts only when it is non-null. Its weight for that same
                    ' cohort is added to the denominator.
                    RegionTarget(rr, c) = RegionTarget(rr, c) + CSng(Missing.GetValueOrDefault() * Weight(Country)(c))
                    DumArr(rr, c) = DumArr(rr, c) + CSng(Weight(Country)(c))
                End If
            Next
        Next

        For r = 1 To NR
            For c = StartCohort To TotCohorts
                If DumArr(r, c) > 0 Then
                    RegionTarget(r, c) = RegionTarget(r, c) / DumArr(r, c)
                Else
                    'Strictly a Warning - expect this to happen
                    msg = "Important Warning:  No non-null members of Region "
                    msg += cntx.GetDimension(1).Buckets(r) & " for variable "
                    msg += VarName & " - average set to zero"
                    Debug.Print(msg)

                    RegionTarget(r, c) = 0
                End If
            Next
        Next
    End Sub

    '***************************************************************************
    '
    'Save Tables codes follow.
    '
    '***************************************************************************

    ''' <summary>
    ''' Helper function to save any DyadicTable of Type T into the
    ''' context.DyadicTbl.
    ''' Type T inherits all variables from States except for ts
    ''' </summary>
    Friend Sub SaveDyadicTableBaseYear(Of T As {IForecastDyad, ForecastDyad, New})(ByVal RegDyadVals As Single?(,), ByVal cntx As IRebuildFacade, ByVal DyadicTbl As DbSet(Of T))
        ' Walks every actor and partner pair of regions, numbered 1 to the bucket count, and
        ' stamps each with the first year. Only non-null cells become entities, so a missing pair
        ' has no row at all.
        For ac = 1 To cntx.GetDimension(1).Buckets.Count
            For pr = 1 To cntx.GetDimension(1).Buckets.Count
                Dim d As New T() With {
                    .Actor = ac,
                    .Partner = pr,
                    .Year = cntx.FirstYear
                }
                If RegDyadVals(ac, pr) IsNot Nothing Then
                    d.Val = RegDyadVals(ac, pr)
                    DyadicTbl.Add(d)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Stores the transpose: the value at (ac, pr) is recorded with Actor pr and Partner ac. This
    ''' suits tables whose source array is indexed partner first.
    ''' </summary>
    Friend Sub SaveDyadicTableBaseYearInv(Of T As {IForecastDyad, ForecastDyad, New})(ByVal RegDyadVals As Single?(,), ByVal cntx As IRebuildFacade, ByVal DyadicTbl As DbSet(Of T))
        For ac = 1 To cntx.GetDimension(1).Buckets.Count
            For pr = 1 To cntx.GetDimension(1).Buckets.Count
                Dim d As New T() With {
                    .Actor = pr,
                    .Partner = ac,
                    .Year = cntx.FirstYear
                }
                If RegDyadVals(ac, pr) IsNot Nothing Then
                    d.Val = RegDyadVals(ac, pr)
                    DyadicTbl.Add(d)
                End If
            Next
        Next
    End Sub

    Friend Sub SaveMortCohortDist(Of T As {ICohortRegion, CohortRegion, New})(ByVal BasMordst As Dictionary(Of String, Dictionary(Of String, Single?)), ByVal valtbl As DbSet(Of T), ByVal cntx As IRebuildFacade)

        ' Updates entities already in valtbl instead of adding rows. BasMordst needs an entry for
        ' every RegionName, holding both the "Cohort0" and "Cohort1" keys.
        For Each region In valtbl  ' Save Cohort Dist of Deaths
            Dim R As CohortRegion = region  'Simplify later coding by isolating this coping step.
            Dim rslt As Single? = BasMordst(region.RegionName)("Cohort0")
            ' Nulls stay null, and other values are scaled by 1000 before widening to Double?; for
            ' example, 0.0025 becomes 2.5.
            R.Cohort0 = CType(If(rslt Is Nothing, DirectCast(Nothing, Single?), rslt * 1000.0F), Double?)

            ' R points to the same entity, so the assignments change the tracked row in valtbl.
            R = region
            rslt = BasMordst(region.RegionName)("Cohort1")
            R.Cohort1 = CType(If(rslt Is Nothing, DirectCast(Nothing, Single?), rslt * 1000.0F), Double?)
        Next
    End Sub


    'Added 19 September 2015
    Public Sub LoadGrowthRatesOneDim(ByVal sVar As String, ByRef Vals() As Single?, ByVal context As IForecastContext)
        Dim i As Integer
        ' Vals is indexed by region bucket number and must reach at least the bucket count. The
        ' rows are sorted by upper-case region name, which assumes the buckets run in the same
        ' order.
        Using db As New IFs2Context
            i = 0
            ' HistoricMode chooses between the historic and the forecast growth-rate tables; both
            ' branches treat the rows the same way.
            If context.HistoricMode = False Then
                For Each Row In From g In db.AnnualGrowthRates
                                Where g.VarName.ToUpper = sVar.ToUpper _
                                And If(g.GrowthRate, -9999) > -9999 _
                                Order By g.RegName.ToUpper

                    ' Skips a row whose region does not appear in any bucket after position i, so
                    ' unknown or out-of-order names never move i.
                    If Not context.GetDimension(1).Buckets.Any(Function(b) b.Key > i AndAlso b.Value = Row.RegName) Then Continue For
                    ' Moves i forward, clearing each slot it passes, until it reaches the bucket
                    ' named like the row. With buckets A, B, C and rows for A and C, slot 2 is
                    ' cleared and stays Nothing. Slots after the last matched row are not touched.
                    Do
                        i = i + 1
                        Vals(i) = Nothing
                    Loop Until Row.RegName = context.GetDimension(1).Buckets(i) Or i = context.GetDimension(1).Buckets.Count

                    ' The query already drops null and -9999 rates, so this check passes for every
                    ' row that gets this far.
                    If CInt(Row.GrowthRate) > -9999 Then
                        Vals(i) = Row.GrowthRate
                    End If

                Next
            Else
                For Each Row In From g In db.AnnualGrowthRatesHist
                                Where g.VarName.ToUpper = sVar.ToUpper _
                                And If(g.GrowthRate, -9999) > -9999 _
                                Order By g.RegName.ToUpper

                    If Not context.GetDimension(1).Buckets.Any(Function(b) b.Key > i AndAlso b.Value = Row.RegName) Then Continue For
                    Do
                        i = i + 1
                        Vals(i) = Nothing
                    Loop Until Row.RegName = context.GetDimension(1).Buckets(i) Or i = context.GetDimension(1).Buckets.Count

                    If CInt(Row.GrowthRate) > -9999 Then
                        Vals(i) = Row.GrowthRate
                    End If

                Next

            End If
        End Using
    End Sub

#End Region

End Module
