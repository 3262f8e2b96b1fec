' Turns a command-line argument array into a validated, read-only set of run settings using the
' CommandLine parser library. The parser fills an instance through the write-only *Value and
' *Option setters: seven positional values and two named options. Each setter range-checks its
' input, stores it in a private field and traces it through Debug. The IArguments properties then
' expose those fields. Parse builds the parser, returns the filled instance, or optionally prints
' usage text and throws an exception based on the first parse error.
Imports CommandLine
Imports CommandLine.Text
Imports IFs.Core
Imports System.IO

Public Class Arguments : Implements IArguments

#Region "Fields"
  ''' <summary>
  ''' Holds only 5 or 6, the two modes ModeValue accepts.
  ''' </summary>
  Private _mode As Integer
  ''' <summary>
  ''' range: 0..9999
  ''' </summary>
  Private _horizon As Integer
  ''' <summary>
  ''' range: -1..oo
  ''' </summary>
  Private _session As Integer
  Private _monitor As Boolean
  Private _verbose As Boolean
  Private _process As Integer

  Private _historic As Boolean
  ''' <summary>
  ''' Stays Nothing unless the log option is given on the command line.
  ''' </summary>
  Private _log As FileInfo
  ''' <summary>
  ''' Stays Nothing unless the websessionid option is given.
  ''' </summary>
  Private _websessionid As String
#End Region

#Region "Properties"
  ReadOnly Property Mode As Integer Implements IArguments.Mode
    Get
      Return _mode
    End Get
  End Property

  ReadOnly Property Horizon As Integer Implements IArguments.Horizon
    Get
      Return _horizon
    End Get
  End Property

  ReadOnly Property Session As Integer Implements IArguments.Session
    Get
      Return _session
    End Get
  End Property

  ReadOnly Property Monitor As Boolean Implements IArguments.Monitor
    Get
      Return _monitor
    End Get
  End Property

  ReadOnly Property Verbose As Boolean Implements IArguments.Verbose
    Get
      Return _verbose
    End Get
  End Property

  ReadOnly Property Process As Integer Implements IArguments.Process
    Get
      Return _process
    End Get
  End Property

  ReadOnly Property Historic As Boolean Implements IArguments.Historic
    Get
      Return _historic
    End Get
  End Property

  ReadOnly Property Log As FileInfo Implements IArguments.Log
    Get
      Return _log
    End Get
  End Property

  ReadOnly Property WebSessionID As String Implements IArguments.WebSessionID
    Get
      Return _websessionid
    End Get
  End Property
#End Region

  <Value(0, Required:=True, MetaName:="Mode", HelpText:="execution mode")>
  Public WriteOnly Property ModeValue As Integer
    Set(value As Integer)
      ' Only 5 and 6 pass; for example 4 or 7 throws.
      If value < 5 Or value > 6 Then Throw New ArgumentException($"Invalid input: mode={value}.")
      _mode = value
      Debug.WriteLine($"- mode: {Mode}")
    End Set
  End Property

  <Value(1, Required:=True, MetaName:="Horizon", HelpText:="time horizon")>
  Public WriteOnly Property HorizonValue As Integer
    Set(value As Integer)
      ' The bounds are inclusive, so 0 and 9999 are accepted and 10000 throws.
      If value < 0 Or value > 9999 Then Throw New ArgumentException($"Invalid input: horizon={value}.")
      _horizon = value
      Debug.WriteLine($"- horizon: {Horizon}")
    End Set
  End Property

  <Value(2, Required:=True, MetaName:="Session", HelpText:="session ID")>
  Public WriteOnly Property SessionValue As Integer
    Set(value As Integer)
      ' -1 passes because the first test is false, 0 and above pass because the second test is
      ' false, and -2 throws, which gives the documented range -1 and up.
      If value <> -1 AndAlso value < 0 Then Throw New ArgumentException($"Invalid input: session={value}.")
      _session = value
      Debug.WriteLine($"- session: {Session}")
    End Set
  End Property

  <Value(3, Required:=True, MetaName:="Monitor", HelpText:="monitor flag")>
  Public WriteOnly Property MonitorValue As Boolean?
    Set(value As Boolean?)
      ' The monitor flag must be an explicit true or false, unlike verbose and historic, which
      ' fall back to False.
      If value Is Nothing Then Throw New ArgumentException($"Invalid input.")
      _monitor = value.Value
      Debug.WriteLine($"- monitor: {Monitor}")
    End Set
  End Property

  <Value(4, Required:=True, MetaName:="Verbose", HelpText:="verbose flag")>
  Public WriteOnly Property VerboseValue As Boolean?
    Set(value As Boolean?)
      If value IsNot Nothing Then
        _verbose = value.Value
      Else
        _verbose = False
      End If
      Debug.WriteLine($"- verbose: {Verbose}")
    End Set
  End Property

  <Value(5, Required:=True, MetaName:="Process", HelpText:="process to invoke")>
  Public WriteOnly Property ProcessValue As Integer
    Set(value As Integer)
      ' Accepts 0 through 3 inclusive.
      If value > 3 Or value < 0 Then Throw New ArgumentException($"Invalid input: process={value}.")
      _process = value
      Debug.WriteLine($"- process: {Process}")
    End Set
  End Property

  ''' <summary>
  ''' Position 6 is optional and defaults to False, so the six required positionals are enough for a
  ''' successful parse.
  ''' </summary>
  <Value(6, Required:=False, [Default]:=False, MetaName:="Historic", HelpText:="historic mode flag")>
  Public WriteOnly Property HistoricValue As Boolean?
    Set(value As Boolean?)
      If value IsNot Nothing Then
        _historic = value.Value
      Else
        _historic = False
      End If
      Debug.WriteLine($"- historic: {Historic}")
    End Set
  End Property

  <[Option]("log", Required:=False, [Default]:=Nothing, HelpText:="save debug traces to file")>
  Public WriteOnly Property LogOption As String
    Set(value As String)
      ' Nothing means the option was absent; returning early keeps _log as Nothing rather than
      ' building a FileInfo from a null path.
      If value Is Nothing Then Return

      _log = New FileInfo(value)
      Debug.WriteLine($"- log: {Log}")
    End Set
  End Property

  <[Option]("websessionid", Required:=False, [Default]:=Nothing, HelpText:="session ID from GUI for log file")>
  Public WriteOnly Property WebSessionIDOption As String
    Set(value As String)
      If value Is Nothing Then Return

      _websessionid = value
      Debug.WriteLine($"- webSessionID: {WebSessionID}")
    End Set
  End Property

  Public Overrides Function ToString() As String
    ' Doubled braces produce literal { and }; Log and WebSessionID are quoted, so a missing value
    ' shows as ''.
    Return $"{{mode={Mode};horizon={Horizon};session={Session};" & $"monitor={Monitor};verbose={Verbose};process={Process};" & $"historic={Historic};log='{Log}';webSessionID='{WebSessionID}'}}"
  End Function

  Public Shared Function Parse(args As String(), Optional showUsage As Boolean = True) As Arguments
    Debug.WriteLine($"parsing arguments")
    Debug.Indent()
    ' Setting HelpWriter to Nothing stops the library from printing help itself, so the showUsage
    ' branch below is the only place usage text appears.
    Dim result As ParserResult(Of Arguments) = New Parser(Sub(w) w.HelpWriter = Nothing).ParseArguments(Of Arguments)(args)
    Debug.WriteLine($"parsed arguments")
    Debug.Unindent()

    If result.Tag = ParserResultType.Parsed Then
      Return DirectCast(result, Parsed(Of Arguments)).Value
    Else
      If showUsage Then
        ' AutoHelp and AutoVersion are turned off so the text does not advertise --help or
        ' --version, and the text is wrapped at 80 columns.
        Dim help As HelpText = HelpText.AutoBuild(result, Function(h As HelpText)
                                                            h.AutoHelp = False
                                                            h.AutoVersion = False
                                                            Return HelpText.DefaultParsingErrorsHandler(result, h)
                                                          End Function, Function(e As Example) e, False, 80)
        Console.WriteLine(CType(help, String))
      End If

      Dim errors As IEnumerable(Of [Error]) = DirectCast(result, NotParsed(Of Arguments)).Errors
      ' Only the first error decides which exception the caller gets.
      Dim [error] As [Error] = errors.FirstOrDefault()

      ' An ArgumentException thrown by one of the setters above reaches here wrapped as
      ' SetValueExceptionError. Rethrowing its inner exception lets the caller see the setter's
      ' own message, for example "Invalid input: mode=4."
      If [error].Tag = ErrorType.SetValueExceptionError Then
        Dim setValueError As SetValueExceptionError = DirectCast([error], SetValueExceptionError)
        Throw setValueError.Exception
      Else
        ' Other failures, such as a missing required value, become an ArgumentException that names
        ' the library's error type.
        Throw New ArgumentException($"failed to parse arguments due to {[error].Tag}")
      End If
    End If
  End Function

End Class
