' Computes land-area-weighted mean temperatures per region for the ENVTEMP series. Regionalize
' first calls PreProcess, which loads the weights and one year of median temperatures once per
' instance and fills gaps for a few countries. Regionalize then joins the country values with the
' regionalization map and the weights, and groups them by region id.
Imports ifs.Data
Imports ifs.Data.helper
Imports System.IO

Class ENVTEMPAggregator
  Inherits Commons.DefaultSumAggregator

  ''' <summary>
  ''' Set after the first load, so later Regionalize calls reuse the cached weights and
  ''' temperatures.
  ''' </summary>
  Private Property processed As Boolean

  Private Shadows property weightSeries as IDictionary(of string, nullable(of single))
  Private Shadows property CENVTEMP as IDictionary(of string, nullable(of single))
  
  Private Sub PreProcess(cntx as IRebuildFacade)
    if processed then return
    ' The True argument opens the file in append mode, so each message adds to the existing
    ' progress file.
    Dim str As New StreamWriter(cntx.PutFdrvRun & "progress.txt", True)
    str.WriteLine("Processing Data on Temperature - Please Wait")
    str.Close()
    
    ' weight series is land area
    weightSeries = cntx.Fetch(Of IDictionary(Of String, Nullable(Of Single)))("CLandArea")
    
    ' save temperature data in table, changes with renamed country
    CENVTEMP = New Dictionary(Of String, Nullable(Of Single))
    ' Historic runs read the fixed year 1986, and other runs read the run's first year.
    if cntx.HistoricMode then
      dim temp = from s in cntx.GetSlice("SeriesForecastEnvTempMedianRCP45", 1986, CoalescePolicy.Null) 
                  select s.Key, s.Value
      for each entry in temp
        CENVTEMP.Add(entry.Key, entry.Value)
      next
    else        
      dim temp = from s in cntx.GetSlice("SeriesForecastEnvTempMedianRCP45", cntx.FirstYear, CoalescePolicy.Null) 
                  select s.Key, s.Value
      for each entry in temp
        CENVTEMP.Add(entry.Key, entry.Value)
      next
    end if
    
    ' A missing value is copied from another country. Each named key must exist, because the
    ' dictionary indexer throws otherwise.
    if not CENVTEMP("Kosovo").HasValue Then CENVTEMP("Kosovo") = CENVTEMP("Serbia")
    if not CENVTEMP("Hong Kong").HasValue Then CENVTEMP("Hong Kong") = CENVTEMP("Korea, Republic of")
    if not CENVTEMP("Taiwan").HasValue Then CENVTEMP("Taiwan") = CENVTEMP("Korea, Republic of")
    if not CENVTEMP("Kiribati").HasValue Then CENVTEMP("Kiribati") = CENVTEMP("Tonga")
    If not CENVTEMP("Sahrawi Arab Democratic Republic").HasValue Then CENVTEMP("Sahrawi Arab Democratic Republic") = CENVTEMP("Mali")
    
    processed = true
    
  End Sub
  
  Public Overrides Function Regionalize(seriesName As String, cntx as IRebuildFacade) As IEnumerable(of KeyValuePair(of Integer, Nullable(Of Single)))
    dim str as string
    PreProcess(cntx)
    dim temp as IDictionary(of string, nullable(of single))
    select case seriesName
      case "ENVTEMP"
        temp = CENVTEMP
      case Else
        ' Any other series gets a null entry for every regionalized country.
        temp = new Dictionary(of string, nullable(of single))
        for each str in cntx.Regionalization.Keys
          temp.Add(str, nothing)
        next
    end select
    
    ' The inner joins drop any country that is missing from the temperature, region or weight
    ' table.
    dim query = from s in temp join r in cntx.Regionalization on s.Key equals r.Key
                join w in weightSeries on s.Key equals w.Key
                Group s.Value, Weight = w.Value by RegionId = r.Value into Data = group, TotalWeight = Sum(Weight)

    ' Weighted mean, for example temperatures 10 and 20 with areas 1 and 3 give (10+60)/4 = 17.5.
    return query.ToDictionary(Function(grp) grp.RegionId, Function(grp) grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight)
  End Function
End Class
