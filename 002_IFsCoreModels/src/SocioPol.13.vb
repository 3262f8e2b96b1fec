' Parses a text value as a Short and, when that works, chooses a coalesce policy by comparing it
' with byr, returning whether parsing succeeded.
Imports IFs.Core.Commons
Imports IFs.Data

Partial Public Module SocioPol

    Partial Public Class SocPolAggregator
        Inherits DefaultSumAggregator

        Friend Shared Function IsShort(expression As String, byr As Short, ByRef coal As CoalescePolicy) As Boolean
            If expression Is Nothing Then Return False
            Dim y As Short
            ' With byr 5, "5" gives Auto and "6" gives Null; "abc" or Nothing returns False and
            ' leaves coal unchanged.
            If Short.TryParse(expression.ToString(), y) Then
                If y = byr Then
                    coal = CoalescePolicy.Auto 'coalesce current value with following ones
                Else
                    coal = CoalescePolicy.Null 'break instance
                End If
                Return True
            Else
                Return False
            End If
        End Function
    End Class
End Module
