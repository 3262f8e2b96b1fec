' Builds the first-year LABINFORMSHR value for each slice, preferring observed data, then a figure
' derived from non-agricultural informal shares, then a regression estimate from CGDPPCP.
' RegionalizeLABINFORMSHR drives this. Outside historic mode it calls LabInfShrNAgAll, which joins
' the results of LabInfFem, LabInfMal, LabNAgFem and LabNAgMal by slice key. Alongside the values
' it stores a per-slice flag, CLABINFORMSHRFromData, that is True only when the value came from
' data. CPOP is set as the inherited weight series.
Imports System.Runtime.CompilerServices
Imports ifs.Data
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Threading.Tasks.Dataflow

Partial Public Module Population
	Partial Public Class LABWAGESEXRATAggregator
		Inherits Commons.PopWeightedAverageAggregator

		Public Sub RegionalizeLABINFORMSHR(seriesName As String, cntx As IRebuildFacade)
			Dim LABINFORMSHR_ As IDictionary(Of String, Single?)
			' CPOP goes into the inherited weightSeries field and is not read again in this
			' method.
			weightSeries = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP")
			Dim CGDPPCP_ As IDictionary(Of String, Single?)
			CGDPPCP_ = cntx.Fetch(Of IDictionary(Of String, Single?))("CGDPPCP")
			Dim LabInfShrEst_ As SeriesEstimator
			' The estimator is built once from CGDPPCP and indexed by slice key whenever no usable
			' value exists.
			LabInfShrEst_ = cntx.GetRegression("GDP/Capita (PPP 2011) Versus Informal Employment Share of Total Logit").[ToEstimator](CGDPPCP_)
			Dim LabInfShr_val_ As Single?
			LABINFORMSHR_ = New Dictionary(Of String, Single?)()
			Dim slicheIsInData_ As IDictionary(Of String, Boolean)
			slicheIsInData_ = New Dictionary(Of String, Boolean)()
			If cntx.HistoricMode Then
				Dim hisYears_ = cntx.GetYears("LABINFORMSHR").OrderBy(Function(y) y).ToArray()
				Dim lainfshrhist_ = cntx.GetDice("LABINFORMSHR", hisYears_)
				For Each slice_ As String In cntx.Regionalization.Keys
					' Takes the value from the year nearest FirstYear within HistDist. Nothing
					' means no year qualified, so the regression estimate is used and the slice is
					' flagged as not from data.
					LabInfShr_val_ = getClosestYrVal(lainfshrhist_, hisYears_, slice_, cntx.FirstYear, HistDist, 0)
					LABINFORMSHR_.Add(slice_, If(LabInfShr_val_.HasValue, LabInfShr_val_, LabInfShrEst_(slice_)))
					slicheIsInData_.Add(slice_, LabInfShr_val_.HasValue)
				Next
			Else
				Dim LabInfNAgAll_val_ As Single?
				Dim LABINFORMSHR_ST_ As IDictionary(Of String, Single?)
				Dim LaborFormAllWB_ As IDictionary(Of String, Single?)
				LABINFORMSHR_ST_ = cntx.GetSlice("LABINFORMSHR", cntx.FirstYear, Policy)
				LaborFormAllWB_ = cntx.GetSlice("SeriesLaborInformalTotalAllWorldBank", cntx.FirstYear, Policy)
				' Join is an inner join, so a slice missing from either dictionary is dropped here
				' and never stored.
				Dim LABINFORMSHR_All = LABINFORMSHR_ST_.Join(LaborFormAllWB_, Function(s) s.Key, Function(s2) s2.Key, Function(s, s2) New With {Key s, Key s2})
				Dim LabInfNAgAll_ = LabInfShrNAgAll(cntx)
				' Value falls back from LABINFORMSHR to the World Bank total. This second inner
				' join also drops slices absent from the non-agricultural result.
				Dim lainfshr = LABINFORMSHR_All.Join(LabInfNAgAll_, Function(c) c.s.Key, Function(X) X.Key, Function(c, X) New With {Key c.s.Key, Key .Value = If(c.s.Value, c.s2.Value), Key .Value2 = X.Value})
				For Each SliceData In lainfshr
					LabInfNAgAll_val_ = SliceData.Value
					If LabInfNAgAll_val_.HasValue Then
						LABINFORMSHR_.Add(SliceData.Key, SliceData.Value)
						slicheIsInData_.Add(SliceData.Key, True)
					Else
						' Fallback order: the non-agricultural derived value, then the regression
						' estimate when that is Nothing.
						LABINFORMSHR_.Add(SliceData.Key, If(SliceData.Value2, LabInfShrEst_(SliceData.Key)))
						slicheIsInData_.Add(SliceData.Key, False)
					End If
				Next
			End If
			cntx.Store("LABINFORMSHR", LABINFORMSHR_)
			cntx.Store("CLABINFORMSHRFromData", slicheIsInData_)
		End Sub

		Private Function LabInfShrNAgAll(cntx As IRebuildFacade) As IDictionary(Of String, Single?)
			Dim LAPOPR,
					LabAgrPcntTotFem,
					LabAgrPcntTotMale,
					FEMSHRLAB As IDictionary(Of String, Single?)
			LAPOPR = cntx.GetSlice("LAPOPR", cntx.FirstYear, Policy)
			LabAgrPcntTotFem = cntx.GetSlice("LabAgrPcntTotFem", cntx.FirstYear, Policy)
			LabAgrPcntTotMale = cntx.GetSlice("LabAgrPcntTotMale", cntx.FirstYear, Policy)
			FEMSHRLAB = cntx.GetSlice("FEMSHRLAB", cntx.FirstYear, Policy)
			Dim LABINFORMSHR_NAgFem_ As IDictionary(Of String, Single?)
			Dim LABINFORMSHR_NAgMale_ As IDictionary(Of String, Single?)
			LABINFORMSHR_NAgFem_ = LabInfFem(cntx, LAPOPR, LabAgrPcntTotFem, FEMSHRLAB)
			LABINFORMSHR_NAgMale_ = LabInfMal(cntx, LAPOPR, LabAgrPcntTotMale, FEMSHRLAB)
			Dim LABINFORMSHR_All = LABINFORMSHR_NAgFem_.Join(LABINFORMSHR_NAgMale_, Function(s0) s0.Key, Function(s1) s1.Key, Function(s0, s1) New With {Key s0, Key s1})
			Dim LABINFORMSHR_NAgFemMal_0 = LabNAgFem(cntx, LAPOPR, LabAgrPcntTotFem, FEMSHRLAB)
			Dim LABINFORMSHR_NAgFemMal_1 = LABINFORMSHR_All.Join(LABINFORMSHR_NAgFemMal_0, Function(c) c.s1.Key, Function(s2) s2.Key, Function(c, s2) New With {Key c, Key s2})
			Dim LABINFORMSHR_NAgFemMal_ = LabNAgMal(cntx, LAPOPR, LabAgrPcntTotMale, FEMSHRLAB)
			' Nullable arithmetic yields Nothing if any operand is Nothing. Example: informal 20
			' female plus 30 male over non-agricultural 40 plus 60 gives 100*50/100 = 50.
			Dim LABINFORMSHR_NAgFem_Mal_ = LABINFORMSHR_NAgFemMal_1.Join(LABINFORMSHR_NAgFemMal_, Function(c) c.s2.Key, Function(s3) s3.Key, Function(c, s3) New With {Key c.c.s1.Key, Key .Value = 100 * (c.c.s0.Value + c.c.s1.Value) / (c.s2.Value + s3.Value)})
			Return LABINFORMSHR_NAgFem_Mal_.ToDictionary(Function(s) s.Key, Function(s) s.Value)
		End Function

		Private Function LabInfFem(cntx As IRebuildFacade, LAPOPR As IDictionary(Of String, Single?), LabAgrPcntTotFem As IDictionary(Of String, Single?), FEMSHRLAB As IDictionary(Of String, Single?)) As IDictionary(Of String, Single?)
			Dim LABINFORMSHR_AggFem_,
					LABINFORMSHR_NAgFem_ As IDictionary(Of String, Single?)
			LABINFORMSHR_AggFem_ = cntx.GetSlice("LabInfPcntNAgFem", cntx.FirstYear, Policy)
			LABINFORMSHR_NAgFem_ = LabNAgFem(cntx, LAPOPR, LabAgrPcntTotFem, FEMSHRLAB)
			' Converts a percentage into a count. Example: 40 percent of 50 gives 20; a Nothing on
			' either side gives Nothing.
			Dim LABINFORMSHR = LABINFORMSHR_AggFem_.Join(LABINFORMSHR_NAgFem_, Function(s0) s0.Key, Function(s1) s1.Key, Function(s0, s1) New With {Key s1.Key, Key .Value = s0.Value * s1.Value / 100})
			Return LABINFORMSHR.ToDictionary(Function(s) s.Key, Function(s) s.Value)
		End Function

	End Class

End Module
