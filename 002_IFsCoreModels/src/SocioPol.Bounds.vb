Imports IFs.Data

Partial Public Module SocioPol

    Partial Public Class SocPolAggregator

        ''' <summary>
        ''' Lower (lowerBound) and upper (upperBound) bounds of the series being regionalized, set per series in
        ''' Regionalize.
        ''' </summary>
        Private lowerBound As Single
        Private upperBound As Single

        ''' <summary>
        ''' Regional total of a region group (TotalVal), held within lowerBound to upperBound. A group with no
        ''' value stays Nothing.
        ''' </summary>
        Private Function BoundedTotal(ByVal grp As Object) As Single?
            Dim total As Single? = grp.TotalVal
            If total Is Nothing Then Return Nothing
            Return AMAX(lowerBound, Amin(upperBound, total.Value))
        End Function

        ''' <summary>
        ''' Weighted regional average of a region group (WeightedAverage), held within lowerBound to upperBound.
        ''' </summary>
        Private Function BoundedWeightedAverage(ByVal grp As Object) As Single?
            Return ApplyLimits(WeightedAverage(grp), lowerBound, upperBound)
        End Function

    End Class

    ''' <summary>
    ''' Weighted regional average of a region group, sum(Value * Weight) / TotalWeight. Members
    ''' with no value add nothing to the sum; a group with no weight stays Nothing.
    ''' </summary>
    Friend Function WeightedAverage(ByVal grp As Object) As Single?
        Dim weighted As Single = 0
        For Each v In grp.Data
            Dim value As Single? = v.Value
            Dim weight As Single? = v.Weight
            If value.HasValue And weight.HasValue Then weighted += value.Value * weight.Value
        Next
        Dim totalWeight As Single? = grp.TotalWeight
        If totalWeight Is Nothing Then Return Nothing
        Return weighted / totalWeight.Value
    End Function

End Module
