Imports Microsoft.Extensions.DependencyInjection
Imports IFs.Core
Imports IFs.Data

Public Class ServiceFixture
    Implements IDisposable

    Public ReadOnly Property Services As IServiceProvider

    Public Sub New()
        ' Scoped services resolved from this root provider act as one instance per fixture, shared
        ' by that class's tests.
        Services = New ServiceCollection().
            AddScoped(Of IContextService, ContextService)().
            AddScoped(Of IStorageService, StorageService)().
            AddScoped(Of IForecastService, ForecastService)().
            BuildServiceProvider()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
