' Declares a private Single array field on AGRIAggregator, a DefaultSumAggregator subclass.
Imports ifs.data
Imports System.Runtime.CompilerServices
Imports Microsoft.EntityFrameworkCore

Partial Public Module Agriculture
    Partial Public Class AGRIAggregator
        Inherits Commons.DefaultSumAggregator

        ''' <summary>
        ''' Declared without an initializer, so it holds Nothing until assigned.
        ''' </summary>
        Private GYIELDINT As Single()
    End Class

End Module
