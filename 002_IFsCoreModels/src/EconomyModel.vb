' Rebuilds the model's economic variables. A single iterator method queries each variable from the
' rebuild context, keeps the base-year slice and yields one dataframe per variable to its caller.
' Most variables are yielded exactly as the base-year query returns them. A smaller set is widened
' instead: a new frame spanning the context's first to last year is created, and each year slot is
' filled with that region's base-year value, so later years start from the base-year level.
' Because the method is an iterator, each query runs only when the caller asks for the next frame.
Imports IFs.Data

Partial Public Module Economy

#Region "Rebuild Dynamic Variables"
#Region "Rebuild Economic"
    ''' <summary>
    ''' Each RebuildsVariable entry names a variable this method yields and ties it to
    ''' EconomicAggregator. When adding or removing a yield below, keep this list in step with it.
    ''' Names are matched in the same mixed case the queries use, as with povnational, igdpr and
    ''' aiddon. The ImportsAsset entries after this block name the assets tied to the same rebuild.
    ''' </summary>
    <RebuildsVariable("AGMVALUE", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("AGXVALUE", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XDEBTRPA", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XFIRMDEBT", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XGOVTDEBT", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("GOVTDEBTD", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XGOVTDEBTB", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("GOVEXP", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("GOVEXPLOCAL", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("GOVREVLOCAL", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("GOVCONLOCAL", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("GOVHHPENT", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XFDISTOCK", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XFDISTOUT", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XFDIFIN", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XFDIFOUT", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XPORTFIN", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XPORTFOUT", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XPORTFOLIO", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XPORTSTOUT", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XWBLOANS", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XWBSUBF", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XIMFSUBF", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XWBLNFIN", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XWBLNFOUT", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XIMFCREDIT", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XIMFCRFIN", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XIMFCRFOUT", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("CURACTDATATOP", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("CURACTDATABOTTOM", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("CURACTNETPRI", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("CURACTNETSEC", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XNFA", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XNIIP", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INCOMELT125CS2005", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INCOMELT200CS2005", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INCOMELT190LN", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INCOMELT310LN", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INCOMELT550LN", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INCOMELT320LN", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INCOMELT215LN", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INCOMELT365LN", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INCOMELT685LN", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INCOMELTNPLLN", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("povnational", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POVGAP", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POVGAP32", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POVGAP55", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POVGAP365", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POVGAP685", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XWORKREMIT", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XWORKREMITIN", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XWORKREMITOUT", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XFINUNEXP", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("GOVDEBT", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("igdpr", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("GDPPCP2005", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INTR", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("GINIDOM", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("FIRMTAXR", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("SSWELTAXR", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INDIRECTTAXR", aggregatorType:=GetType(EconomicAggregator))>
    <RebuilDsVariable("GDPPCP", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XRESERVES", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("AIDREC", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("aiddon", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("HHTAXR", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("GDPSHADOWSHR", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("GDPINFORMSHR", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("LABINFORMSHR", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("LABINFORMPCNTINF", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("LABINFORMPCNTNONINF", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("GS", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INVS", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("MS", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XS", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("CS", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("VADD", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("ZS", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("PFD", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("LABEMPS", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("LABWAGESSHRSKL", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("LABSUP", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("RANDDEXP", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("GDS", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("GDSLOCAL", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("XARMS", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("MARMS", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("MILEXPSTOCK", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("HLCOST", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("HLEXPENDPRIV", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INFRAROADUNPAVEDCOST", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INFRAROADPAVEDCOST", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INFRAELECGENCOST", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INFRATELECOST", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("ICTMOBILCOST", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("ICTBROADCOST", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("ICTBROADMOBILCOST", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("SANITATIONCOST", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("WATSAFECOST", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INFRAELECACCRURALCOST", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INFRAELECACCURBANCOST", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("SANITATIONIMPCOST", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("WATSAFEIMPCOST", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("LANDIRCOST", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("WATWASTETREATCOST", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INFRAINVESTNEW", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INFRAINVESTMAINT", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("INFRACOSTADJFAC", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("MTARIFFTAXR", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POVRATE", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POVRATE32", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POVRATE365", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POVRATE55", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POVRATE685", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POVRATENPL", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POVGNDRATIO", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POVGNDRATIO32", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POVGNDRATIO365", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POVGNDRATIO55", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POVGNDRATIO685", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POVGNDRATIONPL", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POPPOVAG", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POPFOREIGN", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POPFOREIGNIN", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("POPFOREIGNOUT", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("MIGRANTSIN", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("MIGRANTSOUT", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("MIGRATEIN", aggregatorType:=GetType(EconomicAggregator))>
    <RebuildsVariable("MIGRATEOUT", aggregatorType:=GetType(EconomicAggregator))>
    <ImportsAsset("CGDPPCP")>
    <ImportsAsset("CPOP")>
    <ImportsAsset("CPOPURBAN")>
    <ImportsAsset("AGMCropValueTrade")>
    <ImportsAsset("AGXCropValueTrade")>
    <ImportsAsset("AGMMeatValueTrade")>
    <ImportsAsset("AGXMeatValueTrade")>
    <ImportsAsset("AGMFishValueTrade")>
    <ImportsAsset("AGXFishValueTrade")>
    <ImportsAsset("CENX")> ' energy export totals
    <ImportsAsset("CENM")> ' energy import totals
    <ImportsAsset("ENPOIL")>
    <ImportsAsset("ENPGAS")>
    <ImportsAsset("ENPCOAL")>
    <ImportsAsset("ENPHyd")>
    <ImportsAsset("ENPNUC")>
    <ImportsAsset("ENPOthRen")>
    <ImportsAsset("CLAB")> ' labor force
    <ImportsAsset("CLABUNEMPR")>
    <ImportsAsset("CEDYRSAGE25T")>
    <ImportsAsset("cINFRAINVESTNEW")>
    <ImportsAsset("cINFRAINVESTMAINT")>
    <ImportsAsset("AppConEn")>
    <ImportsAsset("CGDPAdj")>
    <ImportsAsset("CPOPFOREIGN")>
    <ImportsAsset("CGDPPC")>
    <ImportsAsset("CGDPPCP2005")>
    <ImportsAsset("cINFRAROADPAVEDCOST")>
    <ImportsAsset("cINFRAROADUNPAVEDCOST")>
    <ImportsAsset("cINFRAELECGENCOST")>
    <ImportsAsset("cSANITATIONCOST")>
    <ImportsAsset("cWATSAFECOST")>
    <ImportsAsset("cINFRATELECOST")>
    <ImportsAsset("cICTMOBILCOST")>
    <ImportsAsset("cICTBROADCOST")>
    <ImportsAsset("cICTBROADMOBILCOST")>
    <ImportsAsset("cLANDIRCOST")>
    <ImportsAsset("cWATWASTETREATCOST")>
    <ImportsAsset("cSANITATIONIMPCOST")>
    <ImportsAsset("cWATSAFEIMPCOST")>
    <ImportsAsset("cINFRAELECACCRURALCOST")>
    <ImportsAsset("cINFRAELECACCURBANCOST")>
    <ImportsAsset("LABINFORMSHR")>
    <ImportsAsset("CLABINFORMSHRFromData")>
    <ImportsAsset("cagedstM")>
    <ImportsAsset("cagedstF")>
    <ImportsAsset("CPOPFOREIGNIN")>
    <ImportsAsset("CPOPFOREIGNOUT")>
    <ImportsAsset("CMIGRANTSIN")>
    <ImportsAsset("CMIGRANTSOUT")>
    Public Iterator Function RebuildEco(context As IRebuildContext) As IEnumerable(Of IDataframe)

        ' This is the plain pattern: query the variable, keep the base-year slice, and hand the
        ' result straight to the caller. Nothing is copied into later years, so the frame holds
        ' only what BaseYearOnly left in it.
        yield Context.Query("AGMVALUE").Filter(BaseYearOnly).Execute

        yield Context.Query("AGXVALUE").Filter(BaseYearOnly).Execute

        yield Context.Query("XDEBTRPA").Filter(BaseYearOnly).Execute

        ' GOVEXP takes the plain path, while the three local-government variables after it are
        ' widened.
        yield Context.Query("GOVEXP").Filter(BaseYearOnly).Execute
        ' GOVCONLOCAL is the first widened variable. Its base-year frame is only read here, and a
        ' separate full-horizon frame is yielded in its place.
        Dim data As IDataframe = Context.Query("GOVCONLOCAL").Filter(BaseYearOnly).Execute
        ' Create sizes the frame from Context.FirstYear to Context.LastYear, while the loops below
        ' use FirstYear, LastYear and NR. Those must describe the same horizon and region count,
        ' or the computed indices fall outside the frame.
        Dim tmpDf As Dataframe = Dataframe.Create("GOVCONLOCAL", Context, Context.FirstYear, Context.LastYear)
        ' Regions are numbered from 1 to NR, and each one is copied independently of the others.
        For Reg As Int16 = 1 To NR
            ' The source index is fixed at FirstYear for this region, so it is computed once
            ' outside the year loop. The 0,1,0,1 arguments are identical on both sides, so only
            ' year and region change the index.
            Dim sliceIdxFr As Integer = getDataFrameIdxFromDims(FirstYear, FirstYear, Reg, NR, 0, 1, 0, 1)

            ' Worked example: with a six-year horizon and NR of 3, each of the 3 base-year values
            ' is written to 6 year slots, which is 18 writes in all.
            For Yr As Int16 = FirstYear To LastYear
                ' Each target cell depends only on Yr and Reg, so no cell is written twice and the
                ' loop order does not affect the result. The FirstYear slot receives the base-year
                ' value as well.
                tmpDf(getDataFrameIdxFromDims(Yr, FirstYear, Reg, NR, 0, 1, 0, 1)) = data(sliceIdxFr)
            Next
        Next
        ' Only the widened frame is yielded for GOVCONLOCAL; the base-year query result for it is
        ' not passed on.
        yield tmpDf

        ' GOVREVLOCAL is widened the same way as GOVCONLOCAL. Rebinding data and tmpDf here does
        ' not touch the frame already handed to the caller.
        data = Context.Query("GOVREVLOCAL").Filter(BaseYearOnly).Execute
        tmpDf = Dataframe.Create("GOVREVLOCAL", Context, Context.FirstYear, Context.LastYear)  ' Create an output data frame with placeholders for all output years.
        For Reg As Int16 = 1 To NR
            Dim sliceIdxFr As Integer = getDataFrameIdxFromDims(FirstYear, FirstYear, Reg, NR, 0, 1, 0, 1)

            For Yr As Int16 = FirstYear To LastYear
                tmpDf(getDataFrameIdxFromDims(Yr, FirstYear, Reg, NR, 0, 1, 0, 1)) = data(sliceIdxFr)
            Next
        Next
        yield tmpDf

        ' GOVEXPLOCAL is the third local-government variable given the same base-year-to-horizon
        ' copy.
        data = Context.Query("GOVEXPLOCAL").Filter(BaseYearOnly).Execute
        tmpDf = Dataframe.Create("GOVEXPLOCAL", Context, Context.FirstYear, Context.LastYear)  ' Create an output data frame with placeholders for all output years.
        For Reg As Int16 = 1 To NR
            Dim sliceIdxFr As Integer = getDataFrameIdxFromDims(FirstYear, FirstYear, Reg, NR, 0, 1, 0, 1)

            For Yr As Int16 = FirstYear To LastYear
                tmpDf(getDataFrameIdxFromDims(Yr, FirstYear, Reg, NR, 0, 1, 0, 1)) = data(sliceIdxFr)
            Next
        Next
        yield tmpDf

        ' XFIRMDEBT and XGOVTDEBT pass through at base year only.
        yield Context.Query("XFIRMDEBT").Filter(BaseYearOnly).Execute

        yield Context.Query("XGOVTDEBT").Filter(BaseYearOnly).Execute

        ' GOVTDEBTD is widened even though the debt variables around it are not. Only this one
        ' carries its base-year value into each year of the horizon.
        data = Context.Query("GOVTDEBTD").Filter(BaseYearOnly).Execute
        tmpDf = Dataframe.Create("GOVTDEBTD", Context, Context.FirstYear, Context.LastYear)  ' Create an output data frame with placeholders for all output years.
        For Reg As Int16 = 1 To NR
            Dim sliceIdxFr As Integer = getDataFrameIdxFromDims(FirstYear, FirstYear, Reg, NR, 0, 1, 0, 1)

            For Yr As Int16 = FirstYear To LastYear
                tmpDf(getDataFrameIdxFromDims(Yr, FirstYear, Reg, NR, 0, 1, 0, 1)) = data(sliceIdxFr)
            Next
        Next
        yield tmpDf


        ' XGOVTDEBTB stays base-year only, unlike GOVTDEBTD just above.
        yield Context.Query("XGOVTDEBTB").Filter(BaseYearOnly).Execute

        yield Context.Query("GOVHHPENT").Filter(BaseYearOnly).Execute

        ' The XFDI, XPORT, XWB and XIMFSUBF variables from here through XWBLNFIN all take the
        ' plain base-year path.
        yield Context.Query("XFDISTOCK").Filter(BaseYearOnly).Execute

        yield Context.Query("XFDISTOUT").Filter(BaseYearOnly).Execute

        yield Context.Query("XFDIFIN").Filter(BaseYearOnly).Execute

        yield Context.Query("XFDIFOUT").Filter(BaseYearOnly).Execute

        yield Context.Query("XPORTFIN").Filter(BaseYearOnly).Execute

        yield Context.Query("XPORTFOUT").Filter(BaseYearOnly).Execute

        yield Context.Query("XPORTFOLIO").Filter(BaseYearOnly).Execute

        yield Context.Query("XPORTSTOUT").Filter(BaseYearOnly).Execute

        yield Context.Query("XWBLOANS").Filter(BaseYearOnly).Execute

        yield Context.Query("XWBSUBF").Filter(BaseYearOnly).Execute

        yield Context.Query("XIMFSUBF").Filter(BaseYearOnly).Execute

        yield Context.Query("XWBLNFIN").Filter(BaseYearOnly).Execute

        ' XWBLNFOUT is widened while XWBLNFIN above is not. Of that pair, only XWBLNFOUT is filled
        ' across the full horizon.
        data = Context.Query("XWBLNFOUT").Filter(BaseYearOnly).Execute
        ' Tmp is a second frame variable, separate from tmpDf, and is reused for each widened
        ' frame from here on. The loop body matches the GOVCONLOCAL block.
        Dim Tmp As Dataframe = Dataframe.Create("XWBLNFOUT", Context, Context.FirstYear, Context.LastYear)  ' Create an output data frame with placeholders for all output years.
        For Reg As Int16 = 1 To NR
            Dim sliceIdxFr As Integer = getDataFrameIdxFromDims(FirstYear, FirstYear, Reg, NR, 0, 1, 0, 1)

            For Yr As Int16 = FirstYear To LastYear
                Tmp(getDataFrameIdxFromDims(Yr, FirstYear, Reg, NR, 0, 1, 0, 1)) = data(sliceIdxFr)
            Next
        Next
        ' Yielding hands Tmp to the caller before Tmp is rebound for XIMFCRFOUT, so the two frames
        ' stay distinct objects as long as Create returns a fresh frame each call.
        yield Tmp

        ' XIMFCREDIT and XIMFCRFIN pass through at base year only.
        yield Context.Query("XIMFCREDIT").Filter(BaseYearOnly).Execute

        yield Context.Query("XIMFCRFIN").Filter(BaseYearOnly).Execute

        ' XIMFCRFOUT is widened like XWBLNFOUT, so its base-year value is repeated for each region
        ' across the horizon.
        data = Context.Query("XIMFCRFOUT").Filter(BaseYearOnly).Execute
        Tmp = Dataframe.Create("XIMFCRFOUT", Context, Context.FirstYear, Context.LastYear)  ' Create an output data frame with placeholders for all output years.
        For Reg As Int16 = 1 To NR
            Dim sliceIdxFr As Integer = getDataFrameIdxFromDims(FirstYear, FirstYear, Reg, NR, 0, 1, 0, 1)

            For Yr As Int16 = FirstYear To LastYear
                Tmp(getDataFrameIdxFromDims(Yr, FirstYear, Reg, NR, 0, 1, 0, 1)) = data(sliceIdxFr)
            Next
        Next
        yield Tmp

        ' The CURACT variables, XNFA, XNIIP and the INCOMELT variables that follow all pass
        ' through at base year only.
        yield Context.Query("CURACTDATATOP").Filter(BaseYearOnly).Execute

        yield Context.Query("CURACTDATABOTTOM").Filter(BaseYearOnly).Execute

        yield Context.Query("CURACTNETPRI").Filter(BaseYearOnly).Execute

        yield Context.Query("CURACTNETSEC").Filter(BaseYearOnly).Execute

        yield Context.Query("XNFA").Filter(BaseYearOnly).Execute

        yield Context.Query("XNIIP").Filter(BaseYearOnly).Execute

        yield Context.Query("INCOMELT125CS2005").Filter(BaseYearOnly).Execute

        yield Context.Query("INCOMELT200CS2005").Filter(BaseYearOnly).Execute

        yield Context.Query("INCOMELT190LN").Filter(BaseYearOnly).Execute

        yield Context.Query("INCOMELT310LN").Filter(BaseYearOnly).Execute

        yield Context.Query("INCOMELT320LN").Filter(BaseYearOnly).Execute

        yield Context.Query("INCOMELT550LN").Filter(BaseYearOnly).Execute

        yield Context.Query("INCOMELT215LN").Filter(BaseYearOnly).Execute

        yield Context.Query("INCOMELT365LN").Filter(BaseYearOnly).Execute

        yield Context.Query("INCOMELT685LN").Filter(BaseYearOnly).Execute

        yield Context.Query("INCOMELTNPLLN").Filter(BaseYearOnly).Execute

        ' From povnational on, the widened blocks nest the loops with year outside and region
        ' inside, and they recompute the source index on each pass. The result equals the
        ' region-outer form above, because each write still depends only on Yr and Reg.
        data = Context.Query("povnational").Filter(BaseYearOnly).Execute
        ' Create here takes a trailing 0 argument, as do the later widened frames. The earlier
        ' widened frames omit it.
        Tmp = Dataframe.Create("povnational", Context, Context.FirstYear, Context.LastYear, 0)
        For Yr As Int16 = FirstYear To LastYear
            For Reg As Int16 = 1 To NR
                ' For region r in any year, the cell receives the value stored at (FirstYear, r).
                ' For example, with NR of 4, the fourth region's base-year value lands in the
                ' fourth region slot of every year.
                Tmp(getDataFrameIdxFromDims(Yr, FirstYear, Reg, NR, 0, 1, 0, 1)) = data(getDataFrameIdxFromDims(FirstYear, FirstYear, Reg, NR, 0, 1, 0, 1))
            Next
        Next
        yield Tmp

        ' The POVGAP variables are yielded as base-year frames without widening.
        yield Context.Query("POVGAP").Filter(BaseYearOnly).Execute

        yield Context.Query("POVGAP32").Filter(BaseYearOnly).Execute

        yield Context.Query("POVGAP55").Filter(BaseYearOnly).Execute

        yield Context.Query("POVGAP365").Filter(BaseYearOnly).Execute

        yield Context.Query("POVGAP685").Filter(BaseYearOnly).Execute

        ' The XWORKREMIT variables pass through at base year only.
        yield Context.Query("XWORKREMIT").Filter(BaseYearOnly).Execute

        yield Context.Query("XWORKREMITIN").Filter(BaseYearOnly).Execute

        yield Context.Query("XWORKREMITOUT").Filter(BaseYearOnly).Execute

        ' XFINUNEXP is widened with the year-outer loop, so each region's base-year value fills
        ' the horizon.
        data = Context.Query("XFINUNEXP").Filter(BaseYearOnly).Execute
        Tmp = Dataframe.Create("XFINUNEXP", Context, Context.FirstYear, Context.LastYear,0)
        For Yr As Int16 = FirstYear To LastYear
            For Reg As Int16 = 1 To NR
                Tmp(getDataFrameIdxFromDims(Yr, FirstYear, Reg, NR, 0, 1, 0, 1)) = data(getDataFrameIdxFromDims(FirstYear, FirstYear, Reg, NR, 0, 1, 0, 1))
            Next
        Next
        yield Tmp

        ' GOVDEBT and POPFOREIGN pass through at base year only.
        yield Context.Query("GOVDEBT").Filter(BaseYearOnly).Execute

        yield Context.Query("POPFOREIGN").Filter(BaseYearOnly).Execute

        ' igdpr is widened. Its lower-case name matches the spelling in the attribute list and is
        ' passed to both the query and Create.
        data = Context.Query("igdpr").Filter(BaseYearOnly).Execute
        Tmp = Dataframe.Create("igdpr", Context, Context.FirstYear, Context.LastYear,0)
        For Yr As Int16 = FirstYear To LastYear
            For Reg As Int16 = 1 To NR
                Tmp(getDataFrameIdxFromDims(Yr, FirstYear, Reg, NR, 0, 1, 0, 1)) = data(getDataFrameIdxFromDims(FirstYear, FirstYear, Reg, NR, 0, 1, 0, 1))
            Next
        Next
        yield Tmp

        ' The variables from GDPPCP2005 through XRESERVES take the plain base-year path.
        yield Context.Query("GDPPCP2005").Filter(BaseYearOnly).Execute

        yield Context.Query("INTR").Filter(BaseYearOnly).Execute

        yield Context.Query("GINIDOM").Filter(BaseYearOnly).Execute

        yield Context.Query("FIRMTAXR").Filter(BaseYearOnly).Execute

        yield Context.Query("SSWELTAXR").Filter(BaseYearOnly).Execute

        yield Context.Query("INDIRECTTAXR").Filter(BaseYearOnly).Execute

        yield Context.Query("GDPPCP").Filter(BaseYearOnly).Execute

        yield Context.Query("XRESERVES").Filter(BaseYearOnly).Execute

        ' AIDREC is widened, giving each region its base-year value in every year of the horizon.
        data = Context.Query("AIDREC").Filter(BaseYearOnly).Execute
        Tmp = Dataframe.Create("AIDREC", Context, Context.FirstYear, Context.LastYear,0)
        For Yr As Int16 = FirstYear To LastYear
            For Reg As Int16 = 1 To NR
                Tmp(getDataFrameIdxFromDims(Yr, FirstYear, Reg, NR, 0, 1, 0, 1)) = data(getDataFrameIdxFromDims(FirstYear, FirstYear, Reg, NR, 0, 1, 0, 1))
            Next
        Next
        yield Tmp

        ' aiddon is widened in its own frame with the same single-dimension copy as AIDREC.
        data = Context.Query("aiddon").Filter(BaseYearOnly).Execute
        Tmp = Dataframe.Create("aiddon", Context, Context.FirstYear, Context.LastYear,0)
        For Yr As Int16 = FirstYear To LastYear
            For Reg As Int16 = 1 To NR
                Tmp(getDataFrameIdxFromDims(Yr, FirstYear, Reg, NR, 0, 1, 0, 1)) = data(getDataFrameIdxFromDims(FirstYear, FirstYear, Reg, NR, 0, 1, 0, 1))
            Next
        Next
        yield Tmp

        ' HHTAXR and the GDP and labour share variables after it pass through at base year only.
        yield Context.Query("HHTAXR").Filter(BaseYearOnly).Execute

        yield Context.Query("GDPSHADOWSHR").Filter(BaseYearOnly).Execute

        yield Context.Query("GDPINFORMSHR").Filter(BaseYearOnly).Execute

        yield Context.Query("LABINFORMSHR").Filter(BaseYearOnly).Execute

        yield Context.Query("LABINFORMPCNTINF").Filter(BaseYearOnly).Execute

        yield Context.Query("LABINFORMPCNTNONINF").Filter(BaseYearOnly).Execute


        ' GS through LABEMPS are yielded as queried. Any extra dimensions they hold are left
        ' exactly as BaseYearOnly returned them.
        yield Context.Query("GS").Filter(BaseYearOnly).Execute

        yield Context.Query("INVS").Filter(BaseYearOnly).Execute

        yield Context.Query("MS").Filter(BaseYearOnly).Execute

        yield Context.Query("XS").Filter(BaseYearOnly).Execute

        yield Context.Query("CS").Filter(BaseYearOnly).Execute

        yield Context.Query("VADD").Filter(BaseYearOnly).Execute

        yield Context.Query("ZS").Filter(BaseYearOnly).Execute

        yield Context.Query("PFD").Filter(BaseYearOnly).Execute

        yield Context.Query("LABEMPS").Filter(BaseYearOnly).Execute

        ' LABWAGESSHRSKL has two extra dimensions, so the copy loops over them as well and passes
        ' their sizes, 6 and 3, in place of 0,1,0,1.
        data = Context.Query("LABWAGESSHRSKL").Filter(BaseYearOnly).Execute
        Tmp = Dataframe.Create("LABWAGESSHRSKL", Context, Context.FirstYear, Context.LastYear,0)
        For Yr As Int16 = FirstYear To LastYear
            For Reg As Int16 = 1 To NR
                ' Sec runs from 1 to 6 and Skl from 1 to 3. The same Sec and Skl are used for
                ' source and target, so each pair keeps its own base-year value.
                For Sec As Integer = 1 To 6
                    For Skl As Integer = 1 To 3
                        ' Worked count: each region contributes 6 × 3 = 18 cells per year. With NR
                        ' of 10 and an eight-year horizon, that is 18 × 10 × 8 = 1,440 writes,
                        ' each reading the cell at FirstYear with the same region, Sec and Skl.
                        Tmp(getDataFrameIdxFromDims(Yr, FirstYear, Reg, NR, Sec, 6, Skl, 3)) = data(getDataFrameIdxFromDims(FirstYear, FirstYear, Reg, NR, Sec, 6, Skl, 3))
                    Next
                Next
            Next
        Next
        yield Tmp

        ' LABSUP, RANDDEXP and GDS pass through at base year only.
        yield Context.Query("LABSUP").Filter(BaseYearOnly).Execute

        yield Context.Query("RANDDEXP").Filter(BaseYearOnly).Execute

        yield Context.Query("GDS").Filter(BaseYearOnly).Execute

        ' GDSLOCAL has one extra dimension of size 7 in the first slot, while the second stays at
        ' index 0 of size 1.
        data = Context.Query("GDSLOCAL").Filter(BaseYearOnly).Execute
        Tmp = Dataframe.Create("GDSLOCAL", Context, Context.FirstYear, Context.LastYear,0)
        For Yr As Int16 = FirstYear To LastYear
            For Reg As Int16 = 1 To NR
                ' The loop variable is named Skl, but it walks the size-7 dimension from 1 to 7.
                ' That must match the 7 passed as the dimension size on both sides of the copy.
                For Skl As Integer = 1 To 7
                    ' Example: with NR of 3 and a five-year horizon, 3 × 7 = 21 base-year cells
                    ' are each written to 5 years, which is 105 writes.
                    Tmp(getDataFrameIdxFromDims(Yr, FirstYear, Reg, NR, Skl, 7, 0, 1)) = data(getDataFrameIdxFromDims(FirstYear, FirstYear, Reg, NR, Skl, 7, 0, 1))
                Next
            Next
        Next
        yield Tmp

        ' HLCOST and the cost and investment variables from here through INFRAINVESTMAINT pass
        ' through at base year only.
        yield Context.Query("HLCOST").Filter(BaseYearOnly).Execute

        yield Context.Query("HLEXPENDPRIV").Filter(BaseYearOnly).Execute

        yield Context.Query("INFRAROADUNPAVEDCOST").Filter(BaseYearOnly).Execute

        yield Context.Query("INFRAROADPAVEDCOST").Filter(BaseYearOnly).Execute

        yield Context.Query("INFRAELECGENCOST").Filter(BaseYearOnly).Execute

        yield Context.Query("INFRATELECOST").Filter(BaseYearOnly).Execute

        yield Context.Query("ICTMOBILCOST").Filter(BaseYearOnly).Execute

        yield Context.Query("ICTBROADCOST").Filter(BaseYearOnly).Execute

        yield Context.Query("ICTBROADMOBILCOST").Filter(BaseYearOnly).Execute

        yield Context.Query("SANITATIONCOST").Filter(BaseYearOnly).Execute

        yield Context.Query("WATSAFECOST").Filter(BaseYearOnly).Execute

        yield Context.Query("INFRAELECACCRURALCOST").Filter(BaseYearOnly).Execute

        yield Context.Query("INFRAELECACCURBANCOST").Filter(BaseYearOnly).Execute

        yield Context.Query("SANITATIONIMPCOST").Filter(BaseYearOnly).Execute

        yield Context.Query("WATSAFEIMPCOST").Filter(BaseYearOnly).Execute

        yield Context.Query("LANDIRCOST").Filter(BaseYearOnly).Execute

        yield Context.Query("WATWASTETREATCOST").Filter(BaseYearOnly).Execute

        yield Context.Query("INFRAINVESTNEW").Filter(BaseYearOnly).Execute

        yield Context.Query("INFRAINVESTMAINT").Filter(BaseYearOnly).Execute

        ' The POVRATE, POVGNDRATIO and POPPOVAG variables are yielded as base-year frames.
        yield Context.Query("POVRATE").Filter(BaseYearOnly).Execute

        yield Context.Query("POVRATE32").Filter(BaseYearOnly).Execute

        yield Context.Query("POVRATE365").Filter(BaseYearOnly).Execute

        yield Context.Query("POVRATE55").Filter(BaseYearOnly).Execute

        yield Context.Query("POVRATE685").Filter(BaseYearOnly).Execute

        yield Context.Query("POVRATENPL").Filter(BaseYearOnly).Execute

        yield Context.Query("POVGNDRATIO").Filter(BaseYearOnly).Execute

        yield Context.Query("POVGNDRATIO32").Filter(BaseYearOnly).Execute

        yield Context.Query("POVGNDRATIO365").Filter(BaseYearOnly).Execute

        yield Context.Query("POVGNDRATIO55").Filter(BaseYearOnly).Execute

        yield Context.Query("POVGNDRATIO685").Filter(BaseYearOnly).Execute

        yield Context.Query("POVGNDRATIONPL").Filter(BaseYearOnly).Execute

        yield Context.Query("POPPOVAG").Filter(BaseYearOnly).Execute

        ' INFRACOSTADJFAC is widened even though the cost variables above are not, so its
        ' base-year value is present in every year of the horizon.
        data = Context.Query("INFRACOSTADJFAC").Filter(BaseYearOnly).Execute
        Tmp = Dataframe.Create("INFRACOSTADJFAC", Context, Context.FirstYear, Context.LastYear, 0)
        For Yr As Int16 = FirstYear To LastYear
            For Reg As Int16 = 1 To NR
                Tmp(getDataFrameIdxFromDims(Yr, FirstYear, Reg, NR, 0, 1, 0, 1)) = data(getDataFrameIdxFromDims(FirstYear, FirstYear, Reg, NR, 0, 1, 0, 1))
            Next
        Next
        yield Tmp

        ' MTARIFFTAXR, POPFOREIGNIN and POPFOREIGNOUT pass through at base year only.
        yield Context.Query("MTARIFFTAXR").Filter(BaseYearOnly).Execute

        yield Context.Query("POPFOREIGNIN").Filter(BaseYearOnly).Execute

        yield Context.Query("POPFOREIGNOUT").Filter(BaseYearOnly).Execute

        ' The MIGRANTS and MIGRATE variables pass through at base year only.
        yield Context.Query("MIGRANTSIN").Filter(BaseYearOnly).Execute

        yield Context.Query("MIGRANTSOUT").Filter(BaseYearOnly).Execute

        yield Context.Query("MIGRATEIN").Filter(BaseYearOnly).Execute

        yield Context.Query("MIGRATEOUT").Filter(BaseYearOnly).Execute

        ' XARMS, MARMS and MILEXPSTOCK close the sequence, and the iteration ends after
        ' MILEXPSTOCK is yielded. A caller that stops enumerating early never runs the queries
        ' that come after the last frame it took.
        yield Context.Query("XARMS").Filter(BaseYearOnly).Execute

        yield Context.Query("MARMS").Filter(BaseYearOnly).Execute

        yield Context.Query("MILEXPSTOCK").Filter(BaseYearOnly).Execute

    End Function
#End Region
#End Region


End Module
