Imports System.IO
Imports IFs.Data

Partial Public Module Vanilla

  ''' <summary>
  ''' Sets the data, run and scenario folders that the console menu and the country and province
  ''' commands work in. As in the contexts, the build folder is stripped from the base directory
  ''' and the sub-directories named in IFsInit are appended with no separator added.
  ''' </summary>
  Sub InitVars()
    Dim startDirec As String = AppDomain.CurrentDomain.BaseDirectory.Replace("net8\", "")
    startDirec = startDirec.Replace("net8/", "")
    Using ctx As New IFsInitContext
      Commons.DataFileDir = startDirec + ctx.DataFileSubDir
      Commons.PutFdrvRun = startDirec + ctx.ResFileSubDir
      Commons.ScenarioFileDir = startDirec + ctx.ScenarioFileSubDir
    End Using
  End Sub

  ''' <summary>
  ''' Prints the options of the console menu and returns the line entered. The end of the input
  ''' counts as "x", so the menu loop ends.
  ''' </summary>
  Function CreateConsoleMenu() As String
    Console.WriteLine()
    Console.WriteLine("1 SearchRebuildFiles")
    Console.WriteLine("2 SearchModelFiles4Fx")
    Console.WriteLine("3 BuildDocumentation")
    Console.WriteLine("x Exit")
    Console.Write("Option: ")
    Return If(Console.ReadLine(), "x")
  End Function

  ''' <summary>
  ''' Lists the run databases that rebuilds and forecasts leave in the run folder and its session
  ''' folders, with their size and last write time.
  ''' </summary>
  Sub SearchRebuildFiles()
    Dim files As String() = Directory.GetFiles(Commons.PutFdrvRun, "*.run.db", New EnumerationOptions With {.RecurseSubdirectories = True, .MatchCasing = MatchCasing.CaseInsensitive})
    For Each sFile As String In files
      Console.WriteLine($"{sFile}  {New FileInfo(sFile).Length} bytes  {File.GetLastWriteTime(sFile)}")
    Next
    Console.WriteLine($"{files.Length} rebuild files in {Commons.PutFdrvRun}")
  End Sub

  ''' <summary>
  ''' Lists the model files a forecast reads: every file of the data folder and the scenario files.
  ''' </summary>
  Sub SearchModelFiles4Fx()
    Dim files As String() = Directory.GetFiles(Commons.DataFileDir).Concat(Directory.GetFiles(Commons.ScenarioFileDir, "*.sce", New EnumerationOptions With {.MatchCasing = MatchCasing.CaseInsensitive})).ToArray()
    For Each sFile As String In files
      Console.WriteLine($"{sFile}  {New FileInfo(sFile).Length} bytes  {File.GetLastWriteTime(sFile)}")
    Next
    Console.WriteLine($"{files.Length} model files in {Commons.DataFileDir} and {Commons.ScenarioFileDir}")
  End Sub

  ''' <summary>
  ''' Writes Documentation.txt in the run folder: one tab-separated line per model variable, in
  ''' name order, with its name, display name, type and dimensions. A dimension of the group file
  ''' has no name, so its buckets stand for it.
  ''' </summary>
  Sub BuildDocumentation()
    Dim sFile As String = Commons.PutFdrvRun + "Documentation.txt"
    Dim nVars As Integer = 0
    Using context As IRebuildContext = New ContextService().ForRebuild(ContextMode.Future), sw As New StreamWriter(sFile)
      For Each v As IVariable In context.Variables.OrderBy(Function(x) x.Name)
        sw.WriteLine($"{v.Name}{vbTab}{v.DisplayName}{vbTab}{CType(v.Type, VariableType)}{vbTab}{String.Join(" x ", v.Dimensions.Select(Function(d) context.GetDimension(d)).Select(Function(dimension) If(dimension.Name, String.Join("/", dimension.Buckets.Values))))}")
        nVars += 1
      Next
    End Using
    Console.WriteLine($"{nVars} variables documented in {sFile}")
  End Sub

  ''' <summary>
  ''' Fills scePath(0 To sce) with the scenario files of the folder, in name order. sce is the last
  ''' index, so it is -1 when there is none. Working.sce is the copy that a batch run forecasts, so
  ''' it is left out.
  ''' </summary>
  Sub ReadSceFiles(sPath As String, ByRef sce As Integer, ByRef scePath As String())
    scePath = Directory.GetFiles(sPath, "*.sce", New EnumerationOptions With {.MatchCasing = MatchCasing.CaseInsensitive}).
      Where(Function(f) Not Path.GetFileName(f).Equals("Working.sce", StringComparison.OrdinalIgnoreCase)).
      OrderBy(Function(f) f).ToArray()
    sce = scePath.Length - 1
  End Sub

  ''' <summary>
  ''' Adds the provinces of the named countries (separated by commas) to the regionalization. Each
  ''' province in the province table becomes a country of its region there, and a region not yet
  ''' there is added. Provinces already there are left as they are.
  ''' </summary>
  Sub AddProvinces(sCountries As String)
    Using pctx As New ProvincesContext, ctx As New IFsContext
      For Each sCountry As String In sCountries.Split(","c)
        For Each prov As Regionalization In pctx.Regionalization.Where(Function(p) p.Country = sCountry).ToList()
          If ctx.RegionalizationFull.Find(prov.Province) Is Nothing Then
            ctx.RegionalizationFull.Add(New RegionalizationFull With {.CountryName = prov.Province, .RegionId = GetRegionId(ctx, prov.Region)})
            ctx.SaveChanges()
            Console.WriteLine($"Province {prov.Province} of {sCountry} added in region {prov.Region}")
          End If
        Next
      Next
    End Using
  End Sub

  ''' <summary>
  ''' Removes the rows of the named countries (separated by commas) from every frame of the run
  ''' databases in the run folder and its session folders. A country's rows are those of the
  ''' region bucket of its name.
  ''' </summary>
  Sub DeleteCountriesFromRUNFILES(sCountries As String)
    Dim countries As String() = sCountries.Split(","c)
    For Each sFile As String In Directory.GetFiles(Commons.PutFdrvRun, "*.run.db", New EnumerationOptions With {.RecurseSubdirectories = True, .MatchCasing = MatchCasing.CaseInsensitive})
      Dim nRows As Integer = 0
      ' The storage swaps the file name into the configured run database path, which lies in the
      ' run folder.
      Using storage As IStorage = New StorageService(Nothing, Path.GetRelativePath(Commons.PutFdrvRun, sFile)).Open(False)
        ' A run database that was never rebuilt has no region dimension and no frames.
        If storage.DimensionIds.Contains(1) Then
          Dim region As IDimension = storage.GetDimension(1)
          Dim keys As List(Of Short) = region.Buckets.Where(Function(b) countries.Contains(b.Value)).Select(Function(b) b.Key).ToList()
          For Each name As String In storage.VariableNames
            Dim df As IDataframe = storage.LoadDataframe(name)
            Dim nBefore As Integer = df.RowCount
            If df.Dimensions.Any(Function(d) d.Id = region.Id) Then
              For Each key As Short In keys
                df = df.Filter(region.NEQ(key)).Execute()
              Next
            End If
            If df.RowCount < nBefore Then
              Call SaveDataframe(storage, df)
              nRows += nBefore - df.RowCount
            End If
          Next
          storage.Flush()
        End If
      End Using
      Console.WriteLine($"{sFile}: {nRows} rows of {sCountries} deleted")
    Next
  End Sub

  ''' <summary>
  ''' Adds a country to the regionalization, in the region of that name. A region not yet there is
  ''' added with the next id.
  ''' </summary>
  Sub AddCountry(sCountry As String, sRegion As String)
    Using ctx As New IFsContext
      If ctx.RegionalizationFull.Find(sCountry) IsNot Nothing Then
        Console.WriteLine($"Country {sCountry} already exists")
      Else
        ctx.RegionalizationFull.Add(New RegionalizationFull With {.CountryName = sCountry, .RegionId = GetRegionId(ctx, sRegion)})
        ctx.SaveChanges()
        Console.WriteLine($"Country {sCountry} added in region {sRegion}")
      End If
    End Using
  End Sub

  ''' <summary>
  ''' Moves a country to the region of that name and sets its FIPS code. A region not yet there is
  ''' added with the next id.
  ''' </summary>
  Sub UpdCountry(sCountry As String, sRegion As String, sFipsCode As String)
    Using ctx As New IFsContext
      Dim ctry As RegionalizationFull = ctx.RegionalizationFull.Find(sCountry)
      If ctry Is Nothing Then
        Console.WriteLine($"Country {sCountry} not found")
      Else
        ctry.RegionId = GetRegionId(ctx, sRegion)
        ctry.FipsCode = sFipsCode
        ctx.SaveChanges()
        Console.WriteLine($"Country {sCountry} updated: region {sRegion}, FIPS code {sFipsCode}")
      End If
    End Using
  End Sub

  ''' <summary>
  ''' Removes a country from the regionalization. Its region stays, since the model numbers the
  ''' regions without gaps.
  ''' </summary>
  Sub DelCountry(sCountry As String)
    Using ctx As New IFsContext
      Dim ctry As RegionalizationFull = ctx.RegionalizationFull.Find(sCountry)
      If ctry Is Nothing Then
        Console.WriteLine($"Country {sCountry} not found")
      Else
        ctx.RegionalizationFull.Remove(ctry)
        ctx.SaveChanges()
        Console.WriteLine($"Country {sCountry} deleted")
      End If
    End Using
  End Sub

  ''' <summary>
  ''' Returns the id of the region of that name. A region not yet there is added and saved with the
  ''' id after the highest one, so the next call sees it.
  ''' </summary>
  Private Function GetRegionId(ctx As IFsContext, sRegion As String) As Integer
    Dim reg As RegionIdNewFull = ctx.RegionIdNewFull.FirstOrDefault(Function(r) r.RegionName = sRegion)
    If reg Is Nothing Then
      reg = New RegionIdNewFull With {.Id = If(ctx.RegionIdNewFull.Any(), ctx.RegionIdNewFull.Max(Function(r) r.Id), 0) + 1, .RegionName = sRegion}
      ctx.RegionIdNewFull.Add(reg)
      ctx.SaveChanges()
    End If
    Return reg.Id
  End Function

End Module
