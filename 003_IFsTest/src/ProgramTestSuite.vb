Imports System.IO
Imports IFs.Cli
Imports IFs.Data
Imports Xunit

''' <summary>
''' Each job through the program's start, as Main joins it. Every test runs in a run folder of its
''' own, since the jobs change the copy of the data set they work on.
''' </summary>
<CollectionAttribute("IFs.Test.Core")>
Public Class ProgramTestSuite
	Implements IDisposable

	Private ReadOnly run As New ServiceFixture()

	Public Sub Dispose() Implements IDisposable.Dispose
		' A scenario run leaves the model's scenario flag set for the rest of the process (the
		' program runs one job a process), so the next test starts without it.
		IFs.Core.Models.Commons.Scenarioflag = False
		run.Dispose()
	End Sub

	''' <summary>
	''' Calls Main with the arguments (separated by blanks) and the console input, and returns the
	''' exit code and what was printed.
	''' </summary>
	Private Shared Function Main(args As String, Optional input As String = "") As (Code As Integer, Output As String)
		Dim saved = Console.Out
		Dim output As New StringWriter()
		Console.SetIn(New StringReader(input))
		Console.SetOut(output)
		Try
			Return (Vanilla.Main(args.Split(" "c, StringSplitOptions.RemoveEmptyEntries)), output.ToString())
		Finally
			Console.SetOut(saved)
			' The program runs one job a process, and its exit closes the pooled connections.
			Microsoft.Data.Sqlite.SqliteConnection.ClearAllPools()
		End Try
	End Function

	''' <summary>
	''' Calls Main, which must end with exit code 0; what it printed is the message when it does not.
	''' </summary>
	Private Shared Sub Succeeds(args As String)
		Dim result = Main(args)
		Assert.True(result.Code = 0, result.Output)
	End Sub

	''' <summary>
	''' The frame of a variable as a run database holds it (by default RUNFILES/Working.run.db).
	''' </summary>
	Private Shared Function Stored(variableName As String, Optional file As String = "") As IDataframe
		Using storage = New StorageService(Nothing, file).Open(False)
			Return storage.LoadDataframe(variableName)
		End Using
	End Function

	Private Shared Function Regions() As Dictionary(Of String, Integer)
		Using ctx As New IFsContext
			Return ctx.RegionalizationFull.ToDictionary(Function(c) c.CountryName, Function(c) c.RegionId)
		End Using
	End Function


	<Fact>
	Public Sub TestMain_menu()
		Dim result = Main("", "5" & vbLf & "x" & vbLf & "3" & vbLf)

		Assert.True(result.Code = 0, result.Output)
		Assert.Contains("Option doesn't exist", result.Output)
		' The menu ends at "x": the option after it is never read.
		Assert.DoesNotContain("variables documented", result.Output)
	End Sub


	''' <summary>
	''' The forecast's horizon is checked against the years of a rebuilt base, so that case
	''' rebuilds the empty base first.
	''' </summary>
	<Theory>
	<InlineData("", "7 2017 -1 false false 1", 64, "Invalid input: mode=7.")>
	<InlineData("5 2017 -1 false false 3", "5 2200 -1 false false 1", 1, "Invalid input: horizon=2200")>
	Public Sub TestMain_refused(before As String, args As String, code As Integer, message As String)
		If before <> "" Then Succeeds(before)
		Dim result = Main(args)

		Assert.Equal(code, result.Code)
		Assert.Contains(message, result.Output)
	End Sub


	<Fact>
	Public Sub TestMain_country_commands()
		Succeeds("8 a Ghana Nigeria")
		Assert.Equal(Regions()("Nigeria"), Regions()("Ghana"))

		' A region not yet there is added after the seven of the data set.
		Succeeds("8 u Ghana Ghana GH")
		Assert.Equal(8, Regions()("Ghana"))

		Succeeds("8 d Ghana")
		Assert.False(Regions().ContainsKey("Ghana"))
		Assert.Equal(9, Regions().Count)
	End Sub


	<Fact>
	Public Sub TestMain_provinces()
		Succeeds("5 2017 -1 false false 0")
		Succeeds("5 2017 -1 false false 1")
		Dim rows = Stored("POP").RowCount

		Succeeds("9 Nigeria")

		' The provinces join Nigeria's region, and Nigeria's rows leave the run database.
		Dim nigeria = CShort(Regions()("Nigeria"))
		Assert.All({"Lagos", "Kano", "Rivers"}, Sub(p) Assert.Equal(nigeria, Regions()(p)))
		Dim pop = Stored("POP")
		Assert.Equal(rows * 6 \ 7, pop.RowCount)
		Assert.DoesNotContain(nigeria, pop.Select(Function(r) r.Key(1)))
	End Sub


	<Fact>
	Public Sub TestMain_rebuild_empty_base()
		Succeeds("5 2017 -1 false false 3")

		' A zero for each of the data set's 86 forecast years and 7 regions.
		Dim pop = Stored("POP")
		Assert.Equal(86 * 7, pop.RowCount)
		Assert.All(pop, Sub(r) Assert.Equal(0.0F, r.Value))
	End Sub


	<Fact>
	Public Sub TestMain_rebuild_common()
		Succeeds("5 2017 -1 false false 2")

		' The model library compiles the generator's output for this data set as it was written.
		Dim written = Path.Combine(run.Root, "Code.Ifs-Translation", "src", "IFs.Core", "Models")
		For Each file In {"RETR.vb", "FILL.vb"}
			Assert.Equal(IO.File.ReadAllText(Path.Combine(run.Repository, "002_IFsCoreModels", "src", file)), IO.File.ReadAllText(Path.Combine(written, file)))
		Next
	End Sub


	<Fact>
	Public Sub TestMain_rebuild_all()
		Succeeds("5 2017 -1 false false 0")

		Assert.Contains("Processing Time Series", IO.File.ReadAllText(Path.Combine(run.Root, "RUNFILES", "progress.txt")))
		' The base year holds the data set's population of 2015, in millions: 1310 for India.
		Assert.Equal(1310.0F, Stored("POP")(2015S, CShort(Regions()("India"))).Value, 0.5F)
		' The state-failure probabilities are written for each time window, not only the 20 years.
		Using conn As New Microsoft.Data.Sqlite.SqliteConnection("Data Source=" & Path.Combine(run.Root, "RUNFILES", "ifsHistSeries.db"))
			conn.Open()
			Using cmd = conn.CreateCommand()
				cmd.CommandText = "SELECT COUNT(*) FROM SeriesSFPITFInternalWarEvProb WHERE [Last 10 Years] IS NULL OR [Last 30 Years] IS NULL OR [All Years] IS NULL"
				Assert.Equal(0L, CLng(cmd.ExecuteScalar()))
			End Using
		End Using
		' China's region holds China, Korea and Taiwan: their carbon of 2015 (55.25, 3.06, 1.44)
		' averaged by their population (1300, 51, 24).
		Assert.Equal(52.37F, Stored("CARANN")(2015S, CShort(Regions()("China"))).Value, 0.01F)
		' The safe-water component of the infrastructure index enters its mean once per country.
		Assert.Equal(-2.99F, Stored("INFRAINDTRADCOMPMEANI")(2015S, 4S).Value, 0.01F)
	End Sub


	<Fact>
	Public Sub TestMain_forecast()
		Succeeds("5 2017 -1 false false 0")
		Succeeds("5 2017 -1 false false 1")

		' One line a year: year, WPOP, WGDP, WFORST, CO2PPM, the world of the data set's seven
		' countries (3341 million people in 2015).
		Dim lines = IO.File.ReadAllLines(Path.Combine(run.Root, "RUNFILES", "progress.txt")).Select(Function(l) l.Split(","c)).ToList()
		Assert.Equal({"2015", "2016", "2017"}, lines.Select(Function(l) l(0)))
		Assert.All(lines, Sub(l) Assert.InRange(Single.Parse(l(1), Globalization.CultureInfo.InvariantCulture), 3200.0F, 3500.0F))
		Dim pop = Stored("POP")
		Assert.NotEqual(pop(2015S, 1S), pop(2017S, 1S))
		' The AI task scores stay on their scale of 0 to 10, also where the data set starts them
		' above it.
		Assert.All(Stored("AITASK").Where(Function(r) r.Key(0) > 2015S), Sub(r) Assert.InRange(r.Value.Value, 0.0F, 10.0F))
	End Sub


	<Fact>
	Public Sub TestMain_historic()
		Succeeds("5 2015 -1 false false 0 true")
		' The first year's particulate concentration is the population-weighted mean of the member
		' countries' series: India's region holds India alone.
		Assert.Equal(14.33F, Stored("ENVPM2PT5")(1960S, CShort(Regions()("India"))).Value, 0.01F)
		Succeeds("5 2015 -1 false false 1 true")

		' One line a year of the history, the world's population growing from the data set's 1960.
		Dim lines = IO.File.ReadAllLines(Path.Combine(run.Root, "RUNFILES", "progress.txt")).Select(Function(l) l.Split(","c)).ToList()
		Assert.Equal(Enumerable.Range(1960, 56).Select(Function(y) y.ToString()), lines.Select(Function(l) l(0)))
		Dim wpop = lines.Select(Function(l) Single.Parse(l(1), Globalization.CultureInfo.InvariantCulture)).ToList()
		Assert.True(wpop(0) > 1000.0F AndAlso wpop(55) > wpop(0), String.Join(" ", wpop))
	End Sub


	<Fact>
	Public Sub TestMain_batch()
		Succeeds("5 2016 -1 false false 0")
		Dim runfiles = Path.Combine(run.Root, "RUNFILES")
		IO.File.Copy(Path.Combine(runfiles, "Working.run.db"), Path.Combine(runfiles, "IFsBase.run.db"), True)
		Dim pop = Stored("POP")(2015S, 1S).Value

		Dim result = Main("6 2016 -1 true false 1")
		Assert.True(result.Code = 0, result.Output)
		Assert.Contains("1 of 1", result.Output)
		' The base run copied in before the batch is still what IFsBase.run.db holds after it.
		Assert.Equal(pop, Stored("POP", "IFsBase.run.db")(2015S, 1S).Value)
		' The scenario's results lie beside it, with its value: Nigeria's fertility multiplier.
		Dim tfrm = Stored("tfrm", "../Scenario/LowFertility.run.db")
		Assert.Equal(0.9F, tfrm(2016S, CShort(Regions()("Nigeria"))))
		Assert.True(IO.File.Exists(Path.Combine(run.Root, "Scenario", "SAMLowFertility.db")))
	End Sub

End Class
