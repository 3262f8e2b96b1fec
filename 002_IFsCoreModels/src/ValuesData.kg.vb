Partial Public Module ValuesData

    Partial Private NotInheritable Class kg

        ''' <summary>
        ''' The context whose years, mode and dimensions size the frames.
        ''' </summary>
        Private ReadOnly czl As IContext

        Private Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return doEnumerate()
        End Function

    End Class

End Module
