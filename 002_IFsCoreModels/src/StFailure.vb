Imports IFs.Data
Imports IFs.Data.SqlExtensions
Imports Microsoft.EntityFrameworkCore
Imports Microsoft.EntityFrameworkCore.Internal

<IFsModel("StFailure")>
Partial Public Module StFailure

#Region "Rebuild"

    ''' <summary>
    ''' The stage attribute, not the name, decides when each hook runs; the two Configure overloads
    ''' differ only by context type, so renaming or changing a parameter type can change which hook
    ''' is called.
    ''' </summary>
    <IFsModelInit(ExecutionStage.BeginRebuild)>
    Public Sub Configure(context As IRebuildContext)
    End Sub

#End Region


#Region "Forecast"

    ''' <summary>
    ''' The body is empty, so the forecast-stage hook sets nothing up for this model.
    ''' </summary>
    <IFsModelInit(ExecutionStage.BeginForecast)>
    Public Sub Configure(context As IForecastContext)
    End Sub

#End Region

    Partial Public Class StFailAggregator
        Inherits Commons.DefaultSumAggregator

        ''' <summary>
        ''' Each series maps a string key to a nullable Single, so a key that is present with
        ''' Nothing differs from a key that is absent, and lookups must check both.
        ''' </summary>
        Private Property CSFINSTABALL As IDictionary(Of String, Single?)
        Private Property CSFINSTABMAG As IDictionary(Of String, Single?)
        Private Property CSFINTLWARALL As IDictionary(Of String, Single?)
        Private Property CSFINTLWARMAG As IDictionary(Of String, Single?)
        Private Property CSFCIVILWARUCDP As IDictionary(Of String, Single?)
        Private Property CSFINSTABY1 As IDictionary(Of String, Single?)
        Private Property CSFINTLWARY1 As IDictionary(Of String, Single?)
        Private Property CSFCONSOLIDATEDALL As IDictionary(Of String, Single?)
        Private Property CSFCONSOLIDATEDMAG As IDictionary(Of String, Single?)
        Private Property CSFCONSOLIDATEDY1 As IDictionary(Of String, Single?)
        Private Property CSFINTHISLON As IDictionary(Of String, Single?)
        Private Property CSFINTHISREC As IDictionary(Of String, Single?)
        Private Property CSFINSHISLON As IDictionary(Of String, Single?)
        Private Property CSFINSHISREC As IDictionary(Of String, Single?)
        Private Property CDIPLOEMBASSY As IDictionary(Of String, Single?)
        Private Property CDIPLOIGO As IDictionary(Of String, Single?)
        Private Property CDIPLOTREATY As IDictionary(Of String, Single?)
        Private Property CDIPLODISTANCE As IDictionary(Of String, Single?)
        Private Property CDIPLOINGOPROGRAM As IDictionary(Of String, Single?)
        Private Property CDIPLOINGOADVOCACY As IDictionary(Of String, Single?)
        Private Property CHTCGRI As IDictionary(Of String, Single?)
        Private Property CHTCTPI As IDictionary(Of String, Single?)
        Private Property processed As Boolean

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' These two series share that shape: nullable Single values keyed by string.
        ''' </summary>
        Private Property CGDPPCP As IDictionary(Of String, Single?)
        Private Property CPOP As IDictionary(Of String, Single?)
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
    End Class


End Module
