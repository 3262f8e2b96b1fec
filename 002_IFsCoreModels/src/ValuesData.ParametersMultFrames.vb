Partial Public Module ValuesData

    Partial Private NotInheritable Class ParametersMultFrames

        ''' <summary>
        ''' The context whose years, mode and dimensions size the frames.
        ''' </summary>
        Private ReadOnly context As IContext

        Private Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return doEnumerate()
        End Function

    End Class

End Module
