Imports IFs.Core.Models
Imports System.IO

Namespace Global.IFs.Core
''' <summary>
''' Every member is read-only, so consumers can only read these run settings.
''' </summary>
Public Interface IArguments
    ''' <summary>
    ''' Gets the IFs mode.
    ''' </summary>
    ReadOnly Property Mode As Integer

    ''' <summary>
    ''' Gets the last year of the simulation period.
    ''' </summary>
    ReadOnly Property Horizon As Integer

    ''' <summary>
    ''' Gets the IFs session.
    ''' </summary>
    ReadOnly Property Session As Integer

    ReadOnly Property Monitor As Boolean

    ReadOnly Property Verbose As Boolean


    ReadOnly Property Process As Integer


    ''' <summary>
    ''' Gets a value indicating if historical data in the database extend beyond the base year of a model.
    ''' </summary>
    ReadOnly Property Historic As Boolean

    ''' <summary>
    ''' A FileInfo only describes a path, so the log file need not exist yet.
    ''' </summary>
    ReadOnly Property Log As FileInfo

    ReadOnly Property WebSessionID As String

End Interface
End Namespace
