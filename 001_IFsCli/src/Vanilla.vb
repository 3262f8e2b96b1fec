' Entry point for a command-line forecasting tool: the arguments pick between an interactive
' console menu, country and province maintenance commands, and a parsed launch that runs forecast
' or rebuild jobs. The parsed launch builds a dependency-injection container with context, storage
' and forecast services and hands it to Application. Application.Launch chooses a job, runs it on
' a task and blocks until it ends, then maps the outcome to an exit code. Each job gets its
' services from that shared provider, opens a context and storage in nested Using blocks, and
' flushes storage before they are disposed.
Imports System.IO
Imports CommandLine
Imports IFs.Core
Imports IFs.Data
Imports Microsoft.Extensions.DependencyInjection


Public Module Vanilla

  Dim _logger As NLog.Logger = NLog.LogManager.GetCurrentClassLogger
  <MTAThread>
  Function Main(args As String()) As Integer
    Dim domain = System.AppDomain.CurrentDomain
    Console.WriteLine($"Starting with base directory:{domain.BaseDirectory}")
    ' Clearing first removes the default listener, so Trace and Debug output goes only to NLog,
    ' plus the --log file when Launch adds one.
    Trace.Listeners.Clear()
    Trace.Listeners.Add(New NLog.NLogTraceListener())
    Dim asm = GetType(Vanilla).Assembly
    ' webSessionID is set only when there are more than seven arguments. The check reads the
    ' second-to-last argument, compared case-insensitively, and takes the last one as its value;
    ' with seven or fewer arguments the variable is left as configured.
    If args.Length > 7 Then
      If "--websessionid".Equals(args(args.Length - 2).ToLower()) Then
        NLog.LogManager.Configuration.Variables("webSessionID") = args(args.Length - 1)
      Else
        NLog.LogManager.Configuration.Variables("webSessionID") = "NoSessionID"
      End If
    End If

    _logger.Info($"Application started - {asm.GetName.Version.ToString}")
    _logger.Info($"Application directory - {AppContext.BaseDirectory}")
    _logger.Info($"Application cultureInfo - {System.Globalization.CultureInfo.CurrentCulture.EnglishName} - {System.Globalization.CultureInfo.CurrentCulture.Name}")
    _logger.Info("------------------------------------------------------------------------------")

    ' No arguments opens the menu loop, which repeats until "x" is entered; a first argument of
    ' "9" or "8" runs maintenance calls; anything else goes to the parsed launch, whose exit code
    ' is the only one returned.
    If args.Count() = 0 Then
      'No program arguments; run in "Console" mode
      Call InitVars()
      Dim sCommand As String
      Do
        sCommand = CreateConsoleMenu()

        Select Case sCommand
          Case "1"
            Call SearchRebuildFiles()
          Case "2"
            Call SearchModelFiles4Fx()
          Case "3"
            Call BuildDocumentation()
          Case "x"
            Exit Do
          Case Else
            Console.WriteLine("Option doesn't exist")
        End Select
      Loop
    ElseIf args(0) = "9" Then
      Call InitVars()
      Call AddProvinces(args(1))
      Call DeleteCountriesFromRUNFILES(args(1))
    ElseIf args(0) = "8" Then
      Call InitVars()
      ' "a" adds, "u" updates, and any other second argument deletes, using the remaining
      ' positional arguments.
      If args(1) = "a" Then
        Call AddCountry(args(2), args(3))
      ElseIf args(1) = "u" Then
        Call UpdCountry(args(2), args(3), args(4))
      Else
        Call DelCountry(args(2))
      End If
    Else
      Dim services As IServiceProvider = New ServiceCollection().
        AddScoped(Of IContextService, ContextService).
        AddScoped(Of IStorageService, StorageService).
        AddScoped(Of IForecastService, ForecastService).
        BuildServiceProvider
      Dim app As Application = New Application(services)
      Return app.Launch(args)
    End If
  End Function


  Public Class Application

    ''' <summary>
    ''' The three values are the exit codes Launch returns; 64 matches the usual sysexits
    ''' usage-error code.
    ''' </summary>
    Private Const EX_OK As Integer = 0
    Private Const EX_USAGE As Integer = 64
    Private Const EX_FAILURE As Integer = 1

    ''' <summary>
    ''' Every job method resolves its services from this provider. ForecastAll is the exception:
    ''' with a session it builds its own StorageService instead.
    ''' </summary>
    Private ReadOnly Property services As IServiceProvider

    Sub New(services As IServiceProvider)
      Me.services = services
    End Sub


    Public Function Launch(args As String()) As Integer

      Try
        Dim parsedArgs = Arguments.Parse(args, True)
        ' With --log, the trace goes to that file as well as to NLog, flushed when the run ends.
        If parsedArgs.Log IsNot Nothing Then Trace.Listeners.Add(New TextWriterTraceListener(parsedArgs.Log.FullName))
        Dim runTask As Task = Nothing

        ' Mode 6 copies each scenario file in turn into Working.sce and forecasts it, then copies
        ' the working databases back beside that scenario.
        If parsedArgs.Mode = 6 Then                 'run batch run.  batch runs do not require a first launch
          Dim sce As Integer = -1
          Dim scePath As String()
          ' These replacements remove build-output folder names so paths start from the install
          ' root. For example, "D:\ifs\net8\" becomes "D:\ifs\", giving basePath "D:\ifs\Scenario"
          ' and runfilesPath "D:\ifs\RUNFILES/".
          Dim basePath As String = System.AppDomain.CurrentDomain.BaseDirectory.Replace("Code.Ifs-Translation\bin\Debug\net471\", "")
          basePath = basePath.Replace("net471\", "")
          basePath = basePath.Replace("Code.Ifs-Translation\bin\Debug\net8\", "")
          basePath = basePath.Replace("net8\", "")
          basePath = basePath.Replace("net8/", "")
          basePath = basePath + "Scenario"
          Dim runfilesPath As String = (basePath.Replace("Scenario", "RUNFILES/"))
          Dim sceriopath As String

          If basePath.Contains("Session") Then
            ' The cut also drops the character before "Session". With "D:\ifs\Session03\Scenario",
            ' IndexOf is 7 and the result is "D:\ifs".
            sceriopath = basePath.Substring(0, basePath.IndexOf("Session") - 1)
          Else
            sceriopath = basePath
          End If

          Call ReadSceFiles(sceriopath, sce, scePath)
          If parsedArgs.Monitor = True Then
            Console.WriteLine("Scenario Batch Monitor")
            Console.WriteLine("International Futures is running one or more scenarios/cases.")
          End If

          ' sce is the last index into scePath; if it stays at -1 the loop body does not run.
          ' Scenarios are run and copied only when Monitor is set.
          For c As Integer = 0 To sce

            If parsedArgs.Monitor = True Then

              Console.WriteLine((c + 1).ToString + " of " + (sce + 1).ToString())
              Console.WriteLine(scePath(c))

              Call FileCopy(scePath(c), basePath + "/Working.sce")

              ' Waiting right after starting the task makes the scenarios run one at a time, so
              ' each one's results are copied before the next overwrites Working.sce.
              runTask = Task.Factory.StartNew(Sub() ForecastAll(parsedArgs))
              runTask.Wait()

              ' For "D:\Scenario\Base.sce", cutting off the last three characters and appending
              ' gives "D:\Scenario\Base.run.db".
              Call FileCopy(runfilesPath + "Working.run.db", scePath(c).Substring(0, scePath(c).Length - 3) + "run.db")
              Dim Parts() As String = scePath(c).Split(Path.DirectorySeparatorChar)
              Dim pathlenght As Integer = scePath(c).Length - Parts(Parts.Length - 1).Length
              Call FileCopy(runfilesPath + "SAMWorking.db", scePath(c).Replace(".sce", ".db").Substring(0, pathlenght) + "SAM" + Parts(Parts.Length - 1).Substring(0, (Parts(Parts.Length - 1).Length - 3)) + "db")
              Call FileCopy(runfilesPath + "ifsPopWork.db", scePath(c).Replace(".sce", ".db").Substring(0, pathlenght) + "IFsPop" + Parts(Parts.Length - 1).Substring(0, (Parts(Parts.Length - 1).Length - 3)) + "db")

            End If

          Next c

        Else
          Select Case parsedArgs.Process
            Case 0 '.RebuildAll
              runTask = Task.Factory.StartNew(Sub() RebuildAll(parsedArgs))
            Case 1 '.ForecastAll

              runTask = Task.Factory.StartNew(Sub() ForecastAll(parsedArgs))
            Case 2 '.RebuildCommon
              runTask = Task.Factory.StartNew(Sub() RebuildCommon(parsedArgs))

            Case 3 '.RebuildEmptyBase
              runTask = Task.Factory.StartNew(Sub() RebuildEmptyBase(parsedArgs))
          End Select
        End If


        ' Exceptions thrown inside a job reach this point wrapped in an AggregateException, so
        ' they return EX_FAILURE. Only an ArgumentException raised on this thread returns
        ' EX_USAGE. If no task was assigned, Wait is called on Nothing and also ends in
        ' EX_FAILURE.
        runTask.Wait()
      Catch ae As ArgumentException
        Console.WriteLine(ae.Message)
        _logger.Error(ae, "Unexpected argument error during launch")
        Return Application.EX_USAGE
      Catch e As Exception
        Console.WriteLine(e.Message)
        _logger.Error(e, "Unexpected error during launch")
        Return Application.EX_FAILURE
      Finally
        Trace.Flush()
      End Try

      Return Application.EX_OK
    End Function

    <MTAThread>
    Public Sub RebuildAll(input As Core.IArguments)

      Dim contextService = services.GetService(Of IContextService)
      Dim storageService = services.GetService(Of IStorageService)
      Dim forecastService = services.GetService(Of IForecastService)
      Dim mode As ContextMode = If(input.Historic, ContextMode.Historic, ContextMode.Future)
      ' Storage is opened with True and the rebuild context, and each dataframe is saved as the
      ' enumeration yields it; nothing is written through Flush until the loop ends.
      Using rebuildContext As IRebuildContext = contextService.ForRebuild(mode)
        Using storage As IStorage = storageService.Open(True, rebuildContext)
          For Each data As IDataframe In forecastService.RebuildAll(rebuildContext)
            If input.Verbose Then
              Console.WriteLine(data.Variable.Name)
            End If

            SaveDataframe(storage, data)
          Next
          storage.Flush
        End Using
      End Using
    End Sub

    <MTAThread>
    Public Sub ForecastAll(input As Core.IArguments)
      Dim EnvPath As String = ""
      If input.Session > -1 Then
        EnvPath = "Session"
        ' Session numbers are padded to two digits: 3 gives "Session03/" and 12 gives
        ' "Session12/". A value of -1 means no session, leaving EnvPath empty.
        If input.Session < 10 Then EnvPath = EnvPath + "0"

        EnvPath = EnvPath + input.Session.ToString().Trim + "/"
      End If

      Dim contextService = services.GetService(Of IContextService)

      Dim storageService As IStorageService
      If input.Session > -1 Then
        ' The session database path is relative, for example "Session03/Working.run.db".
        storageService = New StorageService(Nothing, EnvPath + "Working.run.db")
      Else
        storageService = services.GetService(Of IStorageService)
      End If

      Dim forecastService = services.GetService(Of IForecastService)

      Dim basePath As String = System.AppDomain.CurrentDomain.BaseDirectory.Replace("Code.Ifs-Translation\bin\Debug\net471\", "")
      basePath = basePath.Replace("net471\", "")
      basePath = basePath.Replace("Code.Ifs-Translation\bin\Debug\net8\", "")
      basePath = basePath.Replace("net8\", "")
      basePath = basePath.Replace("net8/", "")
      basePath = basePath.Replace("bin\Debug\net8\", "")

      Dim UpdateSce As Boolean = False
      ' A Working.sce file means a scenario is being applied. The working run database is reset
      ' from the historic or future base copy, and SAMWorking.db is reset from DATA/SAMBase.db,
      ' before storage is opened.
      If System.IO.File.Exists(basePath + "Scenario/" + EnvPath + "Working.sce") Then
        UpdateSce = True
        If input.Historic Then
          FileCopyCheck(basePath + "RUNFILES/" + EnvPath + "IFsBaseHist.run.db", basePath + "RUNFILES/" + EnvPath + "Working.run.db")
        Else
          FileCopyCheck(basePath + "RUNFILES/" + EnvPath + "IFsBase.run.db", basePath + "RUNFILES/" + EnvPath + "Working.run.db")
        End If
        FileCopyCheck(basePath + "DATA/SAMBase.db", basePath + "RUNFILES/" + EnvPath + "SAMWorking.db")
      End If

      Dim mode As ContextMode = If(input.Historic, ContextMode.Historic, ContextMode.Future)

      Using storage As IStorage = storageService.Open(False, Nothing)
        Using forecastContext As IForecastContext = contextService.ForForecast(storage, input.Horizon, input.Session, input.Verbose, mode)
          ' The horizon must lie within the context's FirstYear..LastYear.
          If input.Horizon < forecastContext.FirstYear Or input.Horizon > forecastContext.LastYear Then
            Throw New ArgumentException(String.Format("Invalid input: horizon={0}", input.Horizon))
          End If

          ' Each variable gets a zero-filled frame spanning the full year range, which the
          ' forecast then fills. Dictionary.Add throws if VariableNames contains a name twice.
          Dim dataToForecast As New Dictionary(Of String, Dataframe)()
          For Each id In forecastContext.VariableNames
            dataToForecast.Add(id, Dataframe.Create(id, forecastContext, forecastContext.FirstYear, forecastContext.LastYear, 0))
          Next

          ' ToDictionary throws if two stored dataframes share a variable name.
          Dim storedData = storage.LoadAllDataframes().ToDictionary(
              Function(df) df.Variable.Name,
              Function(df) df)

          forecastService.ForecastAllStatic(forecastContext, dataToForecast, storedData)

          Debug.Print("Before Save All Dataframes")
          For Each variableName In forecastContext.VariableNames
            ' Non-policy variables are always saved. Policy variables are saved only when a
            ' scenario was applied, with gdprext also saved in historic mode. VB's Or evaluates
            ' every operand, so GetVariable runs for each name.
            If (forecastContext.GetVariable(variableName).Type <> VariableType.Policy) Or UpdateSce Or (forecastContext.HistoricMode And variableName = "gdprext") Then 'June 2023
              Call SaveDataframe(storage, dataToForecast(variableName))
            End If
          Next variableName
          storage.Flush()
          Debug.Print("After Save All Dataframes")

        End Using
      End Using
    End Sub


    <MTAThread>
    Public Sub RebuildCommon(input As Core.IArguments)

      Dim contextService As IContextService = services.GetService(Of IContextService)
      Dim forecastService As IForecastService = services.GetService(Of IForecastService)
      Dim mode As ContextMode = If(input.Historic, ContextMode.Historic, ContextMode.Future)
      ' Only the rebuild context is opened here; no storage is opened or flushed.
      Using rebuildContext As IRebuildContext = contextService.ForRebuild(mode)
        forecastService.RebuildCommon(rebuildContext)
      End Using
    End Sub

    <MTAThread>
    Public Sub RebuildEmptyBase(input As Core.IArguments)
      Dim contextService As IContextService = services.GetService(Of IContextService)
      Dim storageService As IStorageService = services.GetService(Of IStorageService)
      Dim forecastService As IForecastService = services.GetService(Of IForecastService)

      Dim mode As ContextMode = If(input.Historic, ContextMode.Historic, ContextMode.Future)
      Using rebuildContext As IRebuildContext = contextService.ForRebuild(mode)
        Using storage As IStorage = storageService.Open(True, rebuildContext)
          For Each name As String In rebuildContext.VariableNames
            ' Every variable gets a zero-filled dataframe over the context's year range, so the
            ' store holds a full set of empty frames.
            Dim data As Dataframe = Dataframe.Create(name, rebuildContext, rebuildContext.FirstYear, rebuildContext.LastYear, 0)
            If input.Verbose Then
              Console.WriteLine(data.Variable.Name)
            End If

            Call SaveDataframe(storage, data)

          Next

          storage.Flush()
        End Using
      End Using

    End Sub

  End Class

End Module
