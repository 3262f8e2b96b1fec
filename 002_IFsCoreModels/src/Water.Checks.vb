Imports IFs.Data

Partial Public Module Water

    Partial Public Class WATAggregator

        ''' <summary>
        ''' Regional total of a region group (TotalVal), checked: rounded to the given precision
        ''' and held within 0 to scale. A group with no value stays Nothing.
        ''' </summary>
        Private Function CheckedTotal(ByVal grp As Object, ByVal precision As Single, ByVal scale As Single) As Single?
            Dim total As Single? = grp.TotalVal
            If total Is Nothing Then Return Nothing
            Return CheckValue(total.Value, precision, scale)
        End Function

        ''' <summary>
        ''' Weighted regional average of a region group (WeightedAverage), checked as in
        ''' CheckedTotal.
        ''' </summary>
        Private Function CheckedWeightedAverage(ByVal grp As Object, ByVal precision As Single, ByVal scale As Single) As Single?
            Dim average As Single? = WeightedAverage(grp)
            If average Is Nothing Then Return Nothing
            Return CheckValue(average.Value, precision, scale)
        End Function

        Private Function CheckValue(ByVal value As Single, ByVal precision As Single, ByVal scale As Single) As Single
            Return AMAX(0, Amin(scale, CSng(Math.Round(value / precision) * precision)))
        End Function

    End Class

End Module
