' Rebuilds the infrastructure variables by lazily yielding one dataframe per variable, in the same
' order as the RebuildsVariable attributes on the function. Most variables are returned as stored,
' after the BaseYearOnly filter. Six variables (the four water and sanitation cost series,
' WATERFILTERED and landirareasat) are rebuilt as new frames across FirstYear to LastYear, with
' each year filled with the base-year value of the same cell. The last ten frames are built from
' module arrays indexed by component number, with one value per component repeated across every
' year. Because this is an iterator, each query runs only when the caller asks for the next frame.
Imports IFs.Data

Partial Public Module Infrastructure

#Region "Infrastructure Segment"

	''' <summary>
	''' The ImportsAsset entries name inputs the rebuild depends on, and every RebuildsVariable
	''' entry matches one Yield below. The ten COMPSDI and COMPMEANI variables carry no
	''' AggregatorType, unlike all the others, so a variable added here must also be yielded and
	''' must follow the same choice.
	''' </summary>
	<ImportsAsset("CGDPPCP")>
	<ImportsAsset("CGDPPC")>
	<ImportsAsset("CPOP")>
	<ImportsAsset("CHHSIZE")>
	<RebuildsVariable("SANITATION", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("WATSAFE", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("WATERHH", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("SANITHH", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("WATERHHCOSTLOWER", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("WATERHHCOSTHIGHER", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("SANITHHCOSTLOWER", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("SANITHHCOSTHIGHER", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("WATERHHINVESTCAP", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("WATERHHINVESTMAINT", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("SANITHHINVESTCAP", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("SANITHHINVESTMAINT", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("WATERFILTERED", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("WATWASTE", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("WATWASTETREAT", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("INFRAELECACC", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("INFRAELECGENCAP", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("INFRAELEC", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("INFRAELECTRANLOSS", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("INFRAELECPROD", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("ENELECSHRENDEM", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("ENDEMSH", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("INFRAROAD", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("INFRAROADRAI", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("INFRAROADPAVEDPCNT", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("LANDIRAREAEQUIP", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("landirareasat", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("INFRATELE", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("INFRATELEOLD", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("ICTMOBIL", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("ICTBROAD", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("ICTINDEX", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("ICTCOMPUTERS", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("ICTINTNETHH", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("ICTSPEND", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("ICTBROADMOBIL", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("INFRAINDTRAD", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("INFRAINDICT", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("INFRAINDTRAN", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("INFRAINDELEC", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("INFRAINDWATSAN", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("INFRAINDICTZ", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("ENSOLFUEL", AggregatorType:=GetType(INFRAAggregator))>
	<RebuildsVariable("INFRAINDWATSANCOMPSDI")>
	<RebuildsVariable("INFRAINDWATSANCOMPMEANI")>
	<RebuildsVariable("INFRAINDICTZCOMPSDI")>
	<RebuildsVariable("INFRAINDICTZCOMPMEANI")>
	<RebuildsVariable("INFRAINDELECCOMPSDI")>
	<RebuildsVariable("INFRAINDELECCOMPMEANI")>
	<RebuildsVariable("INFRAINDTRANCOMPSDI")>
	<RebuildsVariable("INFRAINDTRANCOMPMEANI")>
	<RebuildsVariable("INFRAINDTRADCOMPSDI")>
	<RebuildsVariable("INFRAINDTRADCOMPMEANI")>
	<ImportsAsset("CLandArea")>
	<ImportsAsset("CPOPURBAN")>
	<ImportsAsset("CEDYRSAGE25T")>
	<ImportsAsset("ENPOIL")>
	<ImportsAsset("ENPGAS")>
	<ImportsAsset("ENPCOAL")>
	<ImportsAsset("ENPHyd")>
	<ImportsAsset("ENPOthRen")>
	<ImportsAsset("LDCrop")>
	<ImportsAsset("CLIT")>
	<ImportsAsset("CEDSECENRGT")>
	<ImportsAsset("CEDTERENRGT")>
	<ImportsAsset("CGDP")>
	<ImportsAsset("CEDYRSAGE25TGR")>
	<ImportsAsset("CPOPURBGR")>
	Public Iterator Function RebuildInfrastructure(Context As IRebuildContext) As IEnumerable(Of IDataframe)
		' Query is reused for every yielded frame, so each Yield hands over the frame built just
		' before it and no earlier one.
		Dim Query As IDataframe
		' The pass-through variables are yielded as the BaseYearOnly-filtered query result, with
		' no per-year rebuild.
		Query = Context.Query("SANITATION").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("WATSAFE").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("WATERHH").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("SANITHH").Filter(BaseYearOnly).Execute : Yield Query
		Dim StoredQuery As IDataframe
		' StoredQuery holds only the base-year slice, so it is read below with FirstYear as its
		' year index, whatever year is being written.
		StoredQuery = Context.Query("WATERHHCOSTLOWER").Filter(BaseYearOnly).Execute
		' The new frame spans Context.FirstYear to Context.LastYear and starts as all zeros, so
		' any cell that the loops do not reach stays 0.
		Dim QueryNew As Dataframe = Dataframe.Create("WATERHHCOSTLOWER", Context, Context.FirstYear, Context.LastYear, 0.0F)
		' The year loop runs outermost, and every year receives the same base-year values. For
		' example, with three years and region n, j = 2, k = 1, all three cells for (n, 2, 1) get
		' the single stored FirstYear value at (n, 2, 1).
		For i As Short = FirstYear To LastYear
			For n As Short = 1 To NR
				For j As Short = 1 To 5
					For k As Short = 1 To 3
						' The index is built from the year with FirstYear as the origin, then
						' (index, size) pairs: n out of NR, j out of 5 and k out of 3. The source
						' index passes FirstYear as the year, so it always points at the base-year
						' row.
						QueryNew(Commons.getDataFrameIdxFromDims(i, FirstYear, n, NR, j, 5, k, 3)) = StoredQuery(getDataFrameIdxFromDims(FirstYear, FirstYear, n, NR, j, 5, k, 3))
					Next
				Next
			Next
		Next
		' The rebuilt frame replaces the filtered query as the yielded result, so this variable
		' comes back with values for every year, not only the base year.
		Query = QueryNew
		Yield Query
		' StoredQuery is reused for the next cost variable. The previous frame has already been
		' yielded, so overwriting the variable does not affect it.
		StoredQuery = Context.Query("WATERHHCOSTHIGHER").Filter(BaseYearOnly).Execute
		Dim QueryNew01 As Dataframe = Dataframe.Create("WATERHHCOSTHIGHER", Context, Context.FirstYear, Context.LastYear, 0.0F)
		For i As Short = FirstYear To LastYear
			For n As Short = 1 To NR
				For j As Short = 1 To 5
					For k As Short = 1 To 3
						QueryNew01(Commons.getDataFrameIdxFromDims(i, FirstYear, n, NR, j, 5, k, 3)) = StoredQuery(getDataFrameIdxFromDims(FirstYear, FirstYear, n, NR, j, 5, k, 3))
					Next
				Next
			Next
		Next
		Query = QueryNew01
		Yield Query
		' Uses the same five-by-three layout and base-year fill as the two water cost variables
		' above.
		StoredQuery = Context.Query("SANITHHCOSTLOWER").Filter(BaseYearOnly).Execute
		Dim QueryNew02 As Dataframe = Dataframe.Create("SANITHHCOSTLOWER", Context, Context.FirstYear, Context.LastYear, 0.0F)
		For i As Short = FirstYear To LastYear
			For n As Short = 1 To NR
				For j As Short = 1 To 5
					For k As Short = 1 To 3
						QueryNew02(Commons.getDataFrameIdxFromDims(i, FirstYear, n, NR, j, 5, k, 3)) = StoredQuery(getDataFrameIdxFromDims(FirstYear, FirstYear, n, NR, j, 5, k, 3))
					Next
				Next
			Next
		Next
		Query = QueryNew02
		Yield Query
		' This is the last of the four cost variables that share the NR by 5 by 3 shape.
		StoredQuery = Context.Query("SANITHHCOSTHIGHER").Filter(BaseYearOnly).Execute
		Dim QueryNew03 As Dataframe = Dataframe.Create("SANITHHCOSTHIGHER", Context, Context.FirstYear, Context.LastYear, 0.0F)
		For i As Short = FirstYear To LastYear
			For n As Short = 1 To NR
				For j As Short = 1 To 5
					For k As Short = 1 To 3
						QueryNew03(Commons.getDataFrameIdxFromDims(i, FirstYear, n, NR, j, 5, k, 3)) = StoredQuery(getDataFrameIdxFromDims(FirstYear, FirstYear, n, NR, j, 5, k, 3))
					Next
				Next
			Next
		Next
		Query = QueryNew03
		Yield Query
		' The four investment variables keep only their base-year rows, unlike the cost variables
		' just before them.
		Query = Context.Query("WATERHHINVESTCAP").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("WATERHHINVESTMAINT").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("SANITHHINVESTCAP").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("SANITHHINVESTMAINT").Filter(BaseYearOnly).Execute : Yield Query
		Dim StoredQuery01 As IDataframe
		' WATERFILTERED has one data dimension of size 3 after region, so its third dimension slot
		' is passed as index 0 of size 1.
		StoredQuery01 = Context.Query("WATERFILTERED").Filter(BaseYearOnly).Execute
		Dim QueryNew04 As Dataframe = Dataframe.Create("WATERFILTERED", Context, Context.FirstYear, Context.LastYear, 0.0F)
		For i As Short = FirstYear To LastYear
			For n As Short = 1 To NR
				For j As Short = 1 To 3
					' Each region and each j from 1 to 3 copies its FirstYear value into every
					' year of the new frame.
					QueryNew04(Commons.getDataFrameIdxFromDims(i, FirstYear, n, NR, j, 3, 0, 1)) = StoredQuery01(getDataFrameIdxFromDims(FirstYear, FirstYear, n, NR, j, 3, 0, 1))
				Next
			Next
		Next
		Query = QueryNew04
		Yield Query
		' This run of variables, up to LANDIRAREAEQUIP, is yielded unchanged from the base-year
		' filter.
		Query = Context.Query("WATWASTE").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("WATWASTETREAT").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("INFRAELECACC").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("INFRAELECGENCAP").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("INFRAELEC").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("INFRAELECTRANLOSS").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("INFRAELECPROD").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("ENELECSHRENDEM").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("ENDEMSH").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("INFRAROAD").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("INFRAROADRAI").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("INFRAROADPAVEDPCNT").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("LANDIRAREAEQUIP").Filter(BaseYearOnly).Execute : Yield Query
		Dim StoredQuery02 As IDataframe
		' landirareasat is matched by the same lowercase name used in its RebuildsVariable
		' attribute.
		StoredQuery02 = Context.Query("landirareasat").Filter(BaseYearOnly).Execute
		Dim QueryNew05 As Dataframe = Dataframe.Create("landirareasat", Context, Context.FirstYear, Context.LastYear, 0.0F)
		For i As Short = FirstYear To LastYear
			For n As Short = 1 To NR
				' Only region varies here, so both trailing dimension slots are index 0 of size 1.
				' Each region's base-year value is repeated for every year.
				QueryNew05(Commons.getDataFrameIdxFromDims(i, FirstYear, n, NR, 0, 1, 0, 1)) = StoredQuery02(getDataFrameIdxFromDims(FirstYear, FirstYear, n, NR, 0, 1, 0, 1))
			Next
		Next
		Query = QueryNew05
		Yield Query
		' These telecom, ICT, infrastructure index and ENSOLFUEL variables are passed through with
		' their base-year rows only.
		Query = Context.Query("INFRATELE").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("INFRATELEOLD").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("ICTMOBIL").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("ICTBROAD").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("ICTINDEX").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("ICTCOMPUTERS").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("ICTINTNETHH").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("ICTSPEND").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("ICTBROADMOBIL").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("INFRAINDTRAD").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("INFRAINDICT").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("INFRAINDTRAN").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("INFRAINDELEC").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("INFRAINDWATSAN").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("INFRAINDICTZ").Filter(BaseYearOnly).Execute : Yield Query
		Query = Context.Query("ENSOLFUEL").Filter(BaseYearOnly).Execute : Yield Query
		Dim newDataFrame As Dataframe
		' Created without a fill value, unlike the frames above. Every cell this code relies on is
		' written by the loop that follows.
		newDataFrame = Dataframe.Create("INFRAINDWATSANCOMPSDI", Context, Context.FirstYear, Context.LastYear)
		Dim newDataFrame01 As Dataframe
		newDataFrame01 = Dataframe.Create("INFRAINDWATSANCOMPMEANI", Context, Context.FirstYear, Context.LastYear)
		' The component count comes from casting Context to IRebuildFacade, so the cast fails if
		' the context does not implement that interface. Here the outer loop is over components
		' and the inner loop is over years, the reverse of the loops above.
		For i As Integer = 1 To DirectCast(Context, IRebuildFacade).NInfraIndWatSanComp
			For n As Short = FirstYear To LastYear
				' The component number i is the first data dimension, with size 3. The same value
				' from the module array, indexed by i, is written to every year n for that
				' component.
				newDataFrame(getDataFrameIdxFromDims(n, FirstYear, CShort(i), 3, 0, 1, 0, 1)) = INFRAINDWATSANCOMPSDI(i)
				newDataFrame01(getDataFrameIdxFromDims(n, FirstYear, CShort(i), 3, 0, 1, 0, 1)) = INFRAINDWATSANCOMPMEANI(i)
			Next
		Next
		' The SDI frame is yielded before the MEANI frame, matching the attribute order.
		Query = newDataFrame : Yield Query
		Query = newDataFrame01 : Yield Query
		Dim newDataFrame02 As Dataframe
		newDataFrame02 = Dataframe.Create("INFRAINDICTZCOMPSDI", Context, Context.FirstYear, Context.LastYear)
		Dim newDataFrame03 As Dataframe
		newDataFrame03 = Dataframe.Create("INFRAINDICTZCOMPMEANI", Context, Context.FirstYear, Context.LastYear)
		' The ICT component frames use 4 as the size of the component dimension. The loop bound
		' still comes from NInfraIndexICTComp on the facade.
		For i As Integer = 1 To DirectCast(Context, IRebuildFacade).NInfraIndexICTComp
			For n As Short = FirstYear To LastYear
				' For each component i, both arrays are written at the same index, so the paired
				' frames always share one layout.
				newDataFrame02(getDataFrameIdxFromDims(n, FirstYear, CShort(i), 4, 0, 1, 0, 1)) = INFRAINDICTZCOMPSDI(i)
				newDataFrame03(getDataFrameIdxFromDims(n, FirstYear, CShort(i), 4, 0, 1, 0, 1)) = INFRAINDICTZCOMPMEANI(i)
			Next
		Next
		Query = newDataFrame02 : Yield Query
		Query = newDataFrame03 : Yield Query
		Dim newDataFrame04 As Dataframe
		newDataFrame04 = Dataframe.Create("INFRAINDELECCOMPSDI", Context, Context.FirstYear, Context.LastYear)
		Dim newDataFrame05 As Dataframe
		newDataFrame05 = Dataframe.Create("INFRAINDELECCOMPMEANI", Context, Context.FirstYear, Context.LastYear)
		' Electricity components use the same size-4 component dimension as the ICT pair.
		For i As Integer = 1 To DirectCast(Context, IRebuildFacade).NInfraIndElecComp
			For n As Short = FirstYear To LastYear
				newDataFrame04(getDataFrameIdxFromDims(n, FirstYear, CShort(i), 4, 0, 1, 0, 1)) = INFRAINDELECCOMPSDI(i)
				newDataFrame05(getDataFrameIdxFromDims(n, FirstYear, CShort(i), 4, 0, 1, 0, 1)) = INFRAINDELECCOMPMEANI(i)
			Next
		Next
		Query = newDataFrame04 : Yield Query
		Query = newDataFrame05 : Yield Query
		Dim newDataFrame06 As Dataframe
		newDataFrame06 = Dataframe.Create("INFRAINDTRANCOMPSDI", Context, Context.FirstYear, Context.LastYear)
		Dim newDataFrame07 As Dataframe
		newDataFrame07 = Dataframe.Create("INFRAINDTRANCOMPMEANI", Context, Context.FirstYear, Context.LastYear)
		' Transport components also use 4 as the component dimension size, with the count taken
		' from NInfraIndTranComp.
		For i As Integer = 1 To DirectCast(Context, IRebuildFacade).NInfraIndTranComp
			For n As Short = FirstYear To LastYear
				newDataFrame06(getDataFrameIdxFromDims(n, FirstYear, CShort(i), 4, 0, 1, 0, 1)) = INFRAINDTRANCOMPSDI(i)
				newDataFrame07(getDataFrameIdxFromDims(n, FirstYear, CShort(i), 4, 0, 1, 0, 1)) = INFRAINDTRANCOMPMEANI(i)
			Next
		Next
		Query = newDataFrame06 : Yield Query
		Query = newDataFrame07 : Yield Query
		Dim newDataFrame08 As Dataframe
		newDataFrame08 = Dataframe.Create("INFRAINDTRADCOMPSDI", Context, Context.FirstYear, Context.LastYear)
		Dim newDataFrame09 As Dataframe
		newDataFrame09 = Dataframe.Create("INFRAINDTRADCOMPMEANI", Context, Context.FirstYear, Context.LastYear)
		' Trade components use 7 as the component dimension size, the largest of the five pairs.
		For i As Integer = 1 To DirectCast(Context, IRebuildFacade).NInfraIndexTradComp
			For n As Short = FirstYear To LastYear
				' Written the same way as the other component pairs: one value per component,
				' repeated for every year from FirstYear to LastYear.
				newDataFrame08(getDataFrameIdxFromDims(n, FirstYear, CShort(i), 7, 0, 1, 0, 1)) = INFRAINDTRADCOMPSDI(i)
				newDataFrame09(getDataFrameIdxFromDims(n, FirstYear, CShort(i), 7, 0, 1, 0, 1)) = INFRAINDTRADCOMPMEANI(i)
			Next
		Next
		' These last two yields end the sequence. After the MEANI frame, the iterator finishes and
		' no further variables are produced.
		Query = newDataFrame08 : Yield Query
		Query = newDataFrame09 : Yield Query
	End Function

#End Region

End Module
