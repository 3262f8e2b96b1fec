' Rebuilds state-failure, diplomacy and related variables as dataframes, yielding one frame per
' variable from a single lazy iterator, so each query runs only when the caller asks for the next
' frame. Most variables come back as base-year-only query results and carry forward unchanged.
' DIPLOEMBASSY (in historic mode only) and diplodistancetoeu are instead expanded into frames
' covering every year by copying each base-year value across the range. The attributes register
' each rebuilt variable with StFailAggregator and declare the imported assets.
Imports IFs.Data
Imports ifs.data.QueryExtensions

Partial Public Module StFailure

#Region "IFsRebuilders"

  <RebuildsVariable("SFINSTABALL", AggregatorType:=GetType(StFailAggregator))>
  <RebuildsVariable("SFINSTABMAG", AggregatorType:=GetType(StFailAggregator))>
  <RebuildsVariable("SFINTLWARALL", AggregatorType:=GetType(StFailAggregator))>
  <RebuildsVariable("SFINTLWARMAG", AggregatorType:=GetType(StFailAggregator))>
  <RebuildsVariable("SFCIVILWARUCDP", AggregatorType:=GetType(StFailAggregator))>
  <RebuildsVariable("DIPLOEMBASSY", AggregatorType:=GetType(StFailAggregator))>
  <RebuildsVariable("DIPLOIGO", AggregatorType:=GetType(StFailAggregator))>
  <RebuildsVariable("DIPLOTREATY", AggregatorType:=GetType(StFailAggregator))>
  <RebuildsVariable("diplodistancetoeu", AggregatorType:=GetType(StFailAggregator))>
  <RebuildsVariable("DIPLOINGOPROGRAM", AggregatorType:=GetType(StFailAggregator))>
  <RebuildsVariable("DIPLOINGOADVOCACY", AggregatorType:=GetType(StFailAggregator))>
  <RebuildsVariable("HTCGRI", AggregatorType:=GetType(StFailAggregator))>
  <RebuildsVariable("HTCTPI", AggregatorType:=GetType(StFailAggregator))>
  <ImportsAsset("CGDPPCP")>
  <ImportsAsset("CPOP")>
  Public Iterator Function RebuildStFailure(ByVal context As IRebuildContext) As IEnumerable(Of IDataframe)

    ' For all of the following variables below, we assume that their values carry forward throughout the forecast.
    Yield context.Query("SFINSTABALL").Filter(BaseYearOnly).Execute
    Yield context.Query("SFINSTABMAG").Filter(BaseYearOnly).Execute
    Yield context.Query("SFINTLWARALL").Filter(BaseYearOnly).Execute
    Yield context.Query("SFINTLWARMAG").Filter(BaseYearOnly).Execute
    Yield context.Query("SFCIVILWARUCDP").Filter(BaseYearOnly).Execute

    ' In historic mode the base-year DIPLOEMBASSY values are carried across all years.
    Dim query = context.Query("DIPLOEMBASSY").Filter(BaseYearOnly).Execute
    ' Outside historic mode the base-year-only frame is yielded unchanged.
    If context.HistoricMode Then
      ' Zero-filled frame from the context's first to last year; the loops below overwrite the
      ' cell for every iSrc and year.
      Dim histDF = Dataframe.Create("DIPLOEMBASSY", context, context.FirstYear, context.LastYear, 0.0F)
      For iSrc As Short = 1 To NR
        ' src is the first-year cell for this iSrc, the only year the base-year filter supplies;
        ' the inner loop copies it into each year, so a three-year range gets three identical
        ' cells.
        Dim src = getDataFrameIdxFromDims(FirstYear, FirstYear, iSrc, NR, 0, 1, 0, 1)
        For iYear = FirstYear To LastYear
          histDF(getDataFrameIdxFromDims(iYear, FirstYear, iSrc, NR, 0, 1, 0, 1)) = query(src)
        Next
      Next
      Yield histDF
    Else
      Yield query
    End If

    Yield context.Query("DIPLOIGO").Filter(BaseYearOnly).Execute
    Yield context.Query("DIPLOTREATY").Filter(BaseYearOnly).Execute

    ' DIPLO_DISTANCETOEU. The base-year values are carried across all years.
    Dim distanceToEUDF = context.Query("diplodistancetoeu").Filter(BaseYearOnly).Execute
    ' Unlike DIPLOEMBASSY, this expansion runs in every mode, not only historic mode.
    Dim df = Dataframe.Create("diplodistancetoeu", context, context.FirstYear, context.LastYear, 0.0F)
    For iSrc As Short = 1 To NR
      Dim src = getDataFrameIdxFromDims(FirstYear, FirstYear, iSrc, NR, 0, 1, 0, 1)
      For iYear = FirstYear To LastYear
        df(getDataFrameIdxFromDims(iYear, FirstYear, iSrc, NR, 0, 1, 0, 1)) = distanceToEUDF(src)
      Next
    Next
    Yield df

    ' The remaining variables are again base-year-only frames.
    Yield context.Query("DIPLOINGOPROGRAM").Filter(BaseYearOnly).Execute

    Yield context.Query("DIPLOINGOADVOCACY").Filter(BaseYearOnly).Execute
    Yield context.Query("HTCGRI").Filter(BaseYearOnly).Execute
    Yield context.Query("HTCTPI").Filter(BaseYearOnly).Execute

  End Function

#End Region

End Module
