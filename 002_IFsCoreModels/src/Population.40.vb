Imports IFs.Data

Partial Public Module Population

#Region "TFR"
    ''' <summary>
    ''' Total fertility rate; normally the number of children per woman, but limited by how rapidly women wish
    ''' to have children. A reduction (increase) in intended family size is fairly rapidly translated into
	''' a decline (increase) in the TFR.
    ''' </summary>
	<RebuildsVariable("TFR", AggregatorType:=GetType(TFRAggregator)), RebuildsVariable("MATMORTRATIO", AggregatorType:=GetType(TFRAggregator))>
	<ImportsAsset("CGDPPCP")>
	<ImportsAsset("CPOP")>
    Public Iterator Function RebuildTFR(context As IRebuildContext) As IEnumerable(Of IDataframe)
        ' This is an iterator, so no estimator is registered until the caller starts enumerating.
        ' Every PutEstimator call here runs before the first Yield.
        Dim CGDPPCP = context.Fetch(Of IDictionary(Of String, Single?))("CGDPPCP")
        If context.HistoricMode Then
			' Historic runs use the 1960 regression and forecasts use the 1995 one. Both are
			' stored under the same key, "TFR", so whichever branch runs last wins.
			context.PutEstimator("TFR", context.GetRegression("GDP/Capita (PPP) Versus Total Fertility Rate (1960)").ToEstimator(CGDPPCP))
        Else
			Dim cgdppcp95 = context.GetRegression("GDP/Capita (PPP) Versus Total Fertility Rate (1995)").ToEstimator(CGDPPCP)
			context.PutEstimator("TFR", cgdppcp95)
        End If
		'put the initial values of TFR into the context
		Dim dfTFR = context.Query("TFR").Filter(BaseYearOnly).Execute()

		Yield dfTFR

		'get MATMORTRATIO - currently only for initialization
        Yield context.Query("MATMORTRATIO").Filter(BaseYearOnly).Execute()
    End Function
#End Region

#Region "Social - Mortality - Infant Mortality Rate"
	''' <summary>
    ''' The model of infant mortality rate imported calculates the number of deaths for these individuals during
    ''' their first year of life. The model calculates the male and female IMR separately, loading the estimated
    ''' value into a dataframe.
    ''' </summary>
	<RebuildsVariable("INFMOR", AggregatorType:=GetType(MORTAggregator)), RebuildsVariable("NEONATMOR", AggregatorType:=GetType(MORTAggregator))>
	<ImportsAsset("CGDPPCP")>
    Public Iterator Function RebuildINFMOR(context As IRebuildContext) As IEnumerable(Of IDataframe)
        ' infant mortality rate
		Dim CGDPPCP = context.Fetch(Of IDictionary(Of String, Single?))("CGDPPCP")
		' The male and female split is not visible here. A single regression is stored under
		' "INFMOR".
		If context.HistoricMode Then
			context.PutEstimator("INFMOR", context.GetRegression("GDP/Capita (PPP) Versus Infant Mortality (1960)").ToEstimator(CGDPPCP))
        Else
			context.PutEstimator("INFMOR", context.GetRegression("GDP/Capita (PPP) Versus Infant Mortality (1995)").ToEstimator(CGDPPCP))
        End If

		Dim IMRdf = context.Query("INFMOR").Filter(BaseYearOnly).Execute()

		' populate first year
		Yield IMRdf

		' NEONATMOR gets no estimator of its own here. Only its base-year rows are yielded.
		Yield context.Query("NEONATMOR").Filter(BaseYearOnly).Execute()
	End Function
#End Region


#Region "POPURBAN (historical only), CBR, CDR, LABPARR"
	''' <summary>
    ''' Crude birth rate; determined by the fertile fraction of the population and inhibited by organic conditions,
    ''' income, the income distribution, and education levels.
	''' Empirical regressions identify that CBR is a function of CGDP/capita 
    ''' </summary>
	<RebuildsVariable("CBR", AggregatorType:=GetType(POPURBANAggregator))>
	<RebuildsVariable("CDR", AggregatorType:=GetType(POPURBANAggregator))>
	<RebuildsVariable("POPURBAN", AggregatorType:=GetType(POPURBANAggregator))>
	<RebuildsVariable("POPURBGR", AggregatorType:=GetType(POPURBANAggregator))>
	<RebuildsVariable("LABPARR", AggregatorType:=GetType(POPURBANAggregator))>
	<RebuildsVariable("LAB", AggregatorType:=GetType(POPURBANAggregator))>
	<ImportsAsset("CPOP")>
	<ImportsAsset("CGDPPCP")>
	Public Iterator Function RebuildPOPURBAN(context As IRebuildContext) As IEnumerable(Of IDataframe)


		' labor participation rate
		Dim CGDPPCP = context.Fetch(Of IDictionary(Of String, Single?))("CGDPPCP")

		' The labour participation estimators are registered in both historic and forecast mode.
		' CBR, CDR and POPURBAN below switch regression by mode.
		context.PutEstimator("LABPARR_Male", context.GetRegression("GDP/Capita (PPP 2011) Versus Labor Participation Rate Male (MostRecent) Lin").ToEstimator(CGDPPCP))
		context.PutEstimator("LABPARR_Female", context.GetRegression("GDP/Capita (PPP 2011) Versus Labor Participation Rate Female (MostRecent) Lin").ToEstimator(CGDPPCP))

		'Estimate for CBR for inital year = baseyear
		If context.HistoricMode Then
			context.PutEstimator("CBR", context.GetRegression("GDP/Capita (PPP) Versus Crude Birth Rate (1960)").ToEstimator(CGDPPCP))
		Else
			context.PutEstimator("CBR", context.GetRegression("GDP/Capita (PPP) Versus Crude Birth Rate (1998)").ToEstimator(CGDPPCP))
		End If

        ' crude death rate
		If context.HistoricMode Then
			context.PutEstimator("CDR", context.GetRegression("GDP/Capita (PPP) Versus Crude Death Rate (1960)").ToEstimator(CGDPPCP))
		Else
            context.PutEstimator("CDR", context.GetRegression("GDP/Capita (PPP) Versus Crude Death Rate (1998)").ToEstimator(CGDPPCP))
		End If

		'POPURBAN
		If context.HistoricMode Then
			context.PutEstimator("POPURBAN", context.GetRegression("GDP/Capita (PPP) Versus Urbanization Percentage (1960)").ToEstimator(CGDPPCP))
		Else
            context.PutEstimator("POPURBAN", context.GetRegression("GDP/Capita (PPP) Versus Urbanization Percentage (1998)").ToEstimator(CGDPPCP))
		End If

		Yield context.Query("CBR").Filter(BaseYearOnly).Execute()


		Yield  context.Query("CDR").Filter(BaseYearOnly).Execute()


		Yield context.Query("POPURBAN").Filter(BaseYearOnly).Execute()


		' POPURBGR and LAB get no estimator in this function. Only their base-year values are
		' yielded.
		Yield context.Query("POPURBGR").Filter(BaseYearOnly).Execute()


		Yield context.Query("LABPARR").Filter(BaseYearOnly).Execute()

		'LAB
		Yield context.Query("LAB").Filter(BaseYearOnly).Execute()


	End Function
#End Region

#Region "LIT"
	''' <summary>
    ''' LIT; adults over age 19, percentage of population
    ''' </summary>
	<RebuildsVariable("LIT", AggregatorType:=GetType(LITAggregator))>
	<ImportsAsset("CPOP")>
	<ImportsAsset("CGDPPCP")>
    Public Iterator Function RebuildLIT(context As IRebuildContext) As IEnumerable(Of IDataframe)
		' illiteracy rate
		Dim CGDPPCP = context.Fetch(Of IDictionary(Of String, Single?))("CGDPPCP")
        If context.HistoricMode Then
			' The historic branch uses an illiteracy regression, but it is stored under the same
			' "LIT" key as the literacy regression in the forecast branch.
			context.PutEstimator("LIT", context.GetRegression("GDP/Capita (PPP) Versus Illiteracy (1980)").ToEstimator(CGDPPCP))
        Else
            ' The name is built from the first model year. For example, a first year of 2019 gives
            ' "GDP/Capita (PPP) Versus Literacy (2019)".
            Dim FunctionName = $"GDP/Capita (PPP) Versus Literacy ({context.FirstYear})"

			' The lookup below uses the name returned here, which may differ from the one just
			' built.
			FunctionName = getFunctionNameYrOrMstRct(FunctionName, context.FirstYear, context)
			context.PutEstimator("LIT", context.GetRegression(FunctionName).ToEstimator(CGDPPCP))
		End If

		Dim dfLIT = context.Query("LIT").Filter(BaseYearOnly).Execute()

		Yield dfLIT
	End Function

	<RebuildsVariable("HIVRATE", AggregatorType:=GetType(HIVRatesAggregator)),
     RebuildsVariable("hivpeakyr", AggregatorType:=GetType(HIVRatesAggregator)),
     RebuildsVariable("hivpeakr", AggregatorType:=GetType(HIVRatesAggregator)),
     RebuildsVariable("hivincr", AggregatorType:=GetType(HIVRatesAggregator)),
     RebuildsVariable("clnf", AggregatorType:=GetType(HIVRatesAggregator))>
	<ImportsAsset("CPOP")>
	Public Iterator Function RebuildHIVRates(context As IRebuildContext) As IEnumerable(Of IDataframe)

		' HIVRATE is yielded for the base year only. The four HIV inputs below are spread across
		' every year.
		Dim dfHIVRATE = context.Query("HIVRATE").Filter(BaseYearOnly).Execute()
        Yield dfHIVRATE



		' HIV/AIDS DEsktop Spreadsheet - // for HIVAVGRATE

		'HIVAVGRATE = hivindex[contHA 1 3]  // apply average HIV/AIDS rate of the last three years of the projection on all the years out
		'### Define sussidiary variable (hivpeakyr = peak year for each country)
		Dim dfhivpeakyr = context.Query("hivpeakyr").Filter(BaseYearOnly).Execute()
		' The frame is created with a default of 0. Any year or region the loop does not write
		' keeps 0.
		Dim hivpeakyr = Dataframe.Create("hivpeakyr", context, context.FirstYear, context.LastYear, 0)
		For time = FirstYear To LastYear
			For breadth As Short = 1 To CShort(NR)
				' The source index fixes time at FirstYear, so every year receives the region's
				' base-year value. For example, a base-year peak year of 2005 for region 3 appears
				' in region 3 for every year through LastYear.
				hivpeakyr(getDataFrameIdxFromDims(time, FirstYear, breadth, CShort(NR), 0, 1, 0, 1)) = dfhivpeakyr(getDataFrameIdxFromDims(FirstYear, FirstYear, breadth, CShort(NR), 0, 1, 0, 1))
			Next
		Next
		Yield hivpeakyr


		'###
		'hivpeakr = maxt(hivindex[contHI 0])  // specify the peak HIV/AIDS rate
		Dim dfhivpeakr = context.Query("hivpeakr").Filter(BaseYearOnly).Execute()
		Dim hivpeakr = Dataframe.Create("hivpeakr", context, context.FirstYear, context.LastYear, 0)
		For time = FirstYear To LastYear
			For breadth As Short = 1 To CShort(NR)
				' This uses the same broadcast as hivpeakyr. The base-year peak rate is held
				' constant over the horizon.
				hivpeakr(getDataFrameIdxFromDims(time, FirstYear, breadth, CShort(NR), 0, 1, 0, 1)) = dfhivpeakr(getDataFrameIdxFromDims(FirstYear, FirstYear, breadth, CShort(NR), 0, 1, 0, 1))
			Next
		Next
		Yield hivpeakr


		'HIVAVGRATE = minovert(hivpeakr * (hivincr) / 100,  HIVRATE) // define HIV/AIDS rate 
		Dim dfhivincr = context.Query("hivincr").Filter(BaseYearOnly).Execute()
		Dim hivincr = Dataframe.Create("hivincr", context, context.FirstYear, context.LastYear, 0)
		For time = FirstYear To LastYear
			For breadth As Short = 1 To CShort(NR)
				' The per-region base-year hivincr is copied to every year. Later years never read
				' their own query values.
				hivincr(getDataFrameIdxFromDims(time, FirstYear, breadth, CShort(NR), 0, 1, 0, 1)) = dfhivincr(getDataFrameIdxFromDims(FirstYear, FirstYear, breadth, CShort(NR), 0, 1, 0, 1))
			Next
		Next
		Yield hivincr

		'and CLNF is deterministically calculated for every individual country based on their HIVRATE as an average of the last three years of actual data.
		Dim dfclnf = context.Query("clnf").Filter(BaseYearOnly).Execute()
		Dim clnf = Dataframe.Create("clnf", context, context.FirstYear, context.LastYear, 0)
		For time = FirstYear To LastYear
			For breadth As Short = 1 To CShort(NR)
				' clnf is held constant at its base-year value for every year and region.
				clnf(getDataFrameIdxFromDims(time, FirstYear, breadth, CShort(NR), 0, 1, 0, 1)) = dfclnf(getDataFrameIdxFromDims(FirstYear, FirstYear, breadth, CShort(NR), 0, 1, 0, 1))
			Next
		Next
		Yield clnf
	End Function
#End Region

End Module
