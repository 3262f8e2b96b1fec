' Rebuilds the education model's regional base data as a lazy stream of dataframes.
' RebuildEducation queries each variable from the rebuild context, restricts it with the
' BaseYearOnly filter and yields it, in the order a consumer will receive it. Some variables are
' instead copied from the base year into every year of the horizon, either by region or by region
' and three age groups. Grade-based variables are added only when edmodelsw is 1. Between the
' yields, country attainment tables are regionalized with population-by-age weights into a
' separate regional context. Because the function is an Iterator, each query runs only when the
' caller pulls the next item.
Option Strict On

Imports IFs.Data

Partial Public Module Education
  ''' <summary>
  ''' Each RebuildsVariable entry pairs a variable name with EDUAggregator, and every name listed
  ''' has a matching query and Yield in the body, though the fourteen grade-based names from
  ''' POPEDPRI to EDPRIINTNEXT are yielded only when edmodelsw is 1. When adding or removing a
  ''' yielded variable, keep this list and the body in step. The ImportsAsset names are not
  ''' referenced by string anywhere in the body, and the regional attainment tables filled below are
  ''' not listed here because they are never yielded.
  ''' </summary>
  <RebuildsVariable("EDBASENRG", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDPRICR", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDPRIENRG", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDPRIENRN", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDPRIINTN", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDPRIINT", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDPRISUR", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDPRIPER", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDSECLOWRTRAN", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDSECLOWRENRG", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDSECLOWRVOC", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDSECLOWRGRATE", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDSECUPPRTRAN", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDSECUPPRENRG", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDSECUPPRVOC", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDSECUPPRGRATE", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDSECENRG", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDSECENRN", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDSECPER", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDTERINT", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDTERENRG", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDTERGRATE", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDTERGRSCIEN", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDPRIPER15TO24", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDSECPER15TO24", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDSECPER20TO24", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDTERPER", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDPRIPTR", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDEXPERPRI", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDEXPERSEC", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDEXPERSECLOWR", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDEXPERSECUPPR", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDEXPERTER", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDYRSAG15TO24", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDYRSAG15", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDYRSAG25", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDYRSAG20TO29", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDQUALPRISCI", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDQUALPRIREAD", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDQUALPRIMATH", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDQUALSECSCI", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDQUALSECREAD", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDQUALSECMATH", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDQUALPRIALL", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDQUALAG15PRI", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDQUALSECALL", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDQUALAG15SEC", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDQUALAG15", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("edprigoalexper", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("edprilen", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("edpristart", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("edseclowrlen", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("edsecupprlen", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDPRIPER15TO19", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDSECLOWRPER20TO24", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDSECUPPRPER20TO24", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDTERPER25TO29", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDPRIPERTOT", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDSECLOWRPERTOT", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDSECUPPRPERTOT", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDTERPERTOT", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("POPEDPRI", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("POPEDSECLOWR", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("POPEDSECUPPR", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("POPEDTER", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("POPEDPRIINT", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("POPEDPRIGRAD", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("POPEDSECLOWRGRAD", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("POPEDSECUPPRGRAD", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("POPEDTERGRAD", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDPRIENRGGRD", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDPRIDRPGRD", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDSECLOWRENRGGRD", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDSECLOWRDRPGRD", AggregatorType:=GetType(Education.EDUAggregator)),
   RebuildsVariable("EDPRIINTNEXT", AggregatorType:=GetType(Education.EDUAggregator)),
   ImportsAsset("CGDPPCP"),
   ImportsAsset("CPOP"),
   ImportsAsset("CGDPPCPLT20"),
   ImportsAsset("cfagedstM"),
   ImportsAsset("cfagedstF")>
  Public Iterator Function RebuildEducation(context As IRebuildContext) As IEnumerable(Of IDataframe)
    ' Plain pattern used down to EDTERPER and again from EDEXPERPRI to EDQUALAG15: query by name,
    ' keep only the base year through BaseYearOnly, execute, and yield the result unchanged.
    ' Nothing is copied forward, so these frames carry only what the filtered query returns.
    Dim EDBASENRG = context.Query("EDBASENRG").Filter(BaseYearOnly).Execute()
    Yield EDBASENRG

    ' Same query, filter and yield pattern as above; the order of these blocks is the order the
    ' caller's enumeration receives the frames.
    Dim EDPRICR = context.Query("EDPRICR").Filter(BaseYearOnly).Execute()
    Yield EDPRICR

    Dim EDPRIENRG = context.Query("EDPRIENRG").Filter(BaseYearOnly).Execute()
    Yield EDPRIENRG

    Dim EDPRIENRN = context.Query("EDPRIENRN").Filter(BaseYearOnly).Execute()
    Yield EDPRIENRN

    Dim EDPRIINTN = context.Query("EDPRIINTN").Filter(BaseYearOnly).Execute()
    Yield EDPRIINTN

    Dim EDPRIINT = context.Query("EDPRIINT").Filter(BaseYearOnly).Execute()
    Yield EDPRIINT

    Dim EDPRISUR = context.Query("EDPRISUR").Filter(BaseYearOnly).Execute()
    Yield EDPRISUR

    ' Same base-year-only pattern; the age-specific EDPRIPER15TO24 and EDSECPER15TO24 variants
    ' further down are also yielded as filtered, unlike the age-group variables copied forward
    ' later.
    Dim EDPRIPER = context.Query("EDPRIPER").Filter(BaseYearOnly).Execute()
    Yield EDPRIPER

    ' Lower and upper secondary variables follow the same unmodified base-year pattern as the
    ' primary ones above.
    Dim EDSECLOWRTRAN = context.Query("EDSECLOWRTRAN").Filter(BaseYearOnly).Execute()
    Yield EDSECLOWRTRAN

    Dim EDSECLOWRENRG = context.Query("EDSECLOWRENRG").Filter(BaseYearOnly).Execute()
    Yield EDSECLOWRENRG

    Dim EDSECLOWRVOC = context.Query("EDSECLOWRVOC").Filter(BaseYearOnly).Execute()
    Yield EDSECLOWRVOC

    Dim EDSECLOWRGRATE = context.Query("EDSECLOWRGRATE").Filter(BaseYearOnly).Execute()
    Yield EDSECLOWRGRATE

    Dim EDSECUPPRTRAN = context.Query("EDSECUPPRTRAN").Filter(BaseYearOnly).Execute()
    Yield EDSECUPPRTRAN

    Dim EDSECUPPRENRG = context.Query("EDSECUPPRENRG").Filter(BaseYearOnly).Execute()
    Yield EDSECUPPRENRG

    Dim EDSECUPPRVOC = context.Query("EDSECUPPRVOC").Filter(BaseYearOnly).Execute()
    Yield EDSECUPPRVOC

    Dim EDSECUPPRGRATE = context.Query("EDSECUPPRGRATE").Filter(BaseYearOnly).Execute()
    Yield EDSECUPPRGRATE

    Dim EDSECENRG = context.Query("EDSECENRG").Filter(BaseYearOnly).Execute()
    Yield EDSECENRG

    Dim EDSECENRN = context.Query("EDSECENRN").Filter(BaseYearOnly).Execute()
    Yield EDSECENRN

    Dim EDSECPER = context.Query("EDSECPER").Filter(BaseYearOnly).Execute()
    Yield EDSECPER

    ' Tertiary variables use the same unmodified base-year pattern.
    Dim EDTERINT = context.Query("EDTERINT").Filter(BaseYearOnly).Execute()
    Yield EDTERINT

    Dim EDTERENRG = context.Query("EDTERENRG").Filter(BaseYearOnly).Execute()
    Yield EDTERENRG

    Dim EDTERGRATE = context.Query("EDTERGRATE").Filter(BaseYearOnly).Execute()
    Yield EDTERGRATE

    Dim EDTERGRSCIEN = context.Query("EDTERGRSCIEN").Filter(BaseYearOnly).Execute()
    Yield EDTERGRSCIEN

    Dim EDPRIPER15TO24 = context.Query("EDPRIPER15TO24").Filter(BaseYearOnly).Execute()
    Yield EDPRIPER15TO24

    Dim EDSECPER15TO24 = context.Query("EDSECPER15TO24").Filter(BaseYearOnly).Execute()
    Yield EDSECPER15TO24

    Dim EDSECPER20TO24 = context.Query("EDSECPER20TO24").Filter(BaseYearOnly).Execute()
    Yield EDSECPER20TO24

    Dim EDTERPER = context.Query("EDTERPER").Filter(BaseYearOnly).Execute()
    Yield EDTERPER

    ' Unlike the variables above, EDPRIPTR is not yielded as queried; its base-year values are
    ' copied into a new frame that spans every year from context.FirstYear to context.LastYear.
    Dim EDPRIPTR = context.Query("EDPRIPTR").Filter(BaseYearOnly).Execute()
    ' The new frame is named EDPRIPTR, so the yielded frame uses the same variable name as the
    ' query, but it is filled for the whole horizon.
    Dim EDPRIPTRReg As Dataframe = Dataframe.Create("EDPRIPTR", context, context.FirstYear, context.LastYear)
    ' The loop runs over regions 1 to NR. CShort is needed because the loop variable is Short and
    ' Option Strict forbids the implicit narrowing. The year loop below uses the module-level
    ' FirstYear and LastYear, not the context's.
    For r As Short = 1 To CShort(NR)
      For y = FirstYear To LastYear
        ' The source index always passes FirstYear as the year, so it depends only on the region.
        ' For example, over a four-year horizon, region r's base value is written into four cells.
        ' The trailing 0, 1, 0, 1 arguments indicate two further dimensions of size 1, so this is
        ' a region-by-year layout.
        Dim EDPRIPTRSourceIdx = getDataFrameIdxFromDims(FirstYear, FirstYear, r, CShort(NR), 0, 1, 0, 1)
        ' Target and source are addressed with the same dimension sizes and differ only in the
        ' year argument, which is what lets a flat index copy between the two frames.
        EDPRIPTRReg(getDataFrameIdxFromDims(y, FirstYear, r, CShort(NR), 0, 1, 0, 1)) = EDPRIPTR(EDPRIPTRSourceIdx)
      Next
    Next
    ' Yield the filled frame; the base-year-only EDPRIPTR query result itself is never yielded.
    Yield EDPRIPTRReg

    ' Back to the plain pattern: expenditure, years-of-education and quality variables are all
    ' yielded as filtered base-year frames.
    Dim EDEXPERPRI = context.Query("EDEXPERPRI").Filter(BaseYearOnly).Execute()
    Yield EDEXPERPRI

    Dim EDEXPERSEC = context.Query("EDEXPERSEC").Filter(BaseYearOnly).Execute()
    Yield EDEXPERSEC

    Dim EDEXPERSECLOWR = context.Query("EDEXPERSECLOWR").Filter(BaseYearOnly).Execute()
    Yield EDEXPERSECLOWR

    Dim EDEXPERSECUPPR = context.Query("EDEXPERSECUPPR").Filter(BaseYearOnly).Execute()
    Yield EDEXPERSECUPPR

    Dim EDEXPERTER = context.Query("EDEXPERTER").Filter(BaseYearOnly).Execute()
    Yield EDEXPERTER

    ' Years-of-education variables for the listed age spans use the same base-year-only pattern.
    Dim EDYRSAG15TO24 = context.Query("EDYRSAG15TO24").Filter(BaseYearOnly).Execute()
    Yield EDYRSAG15TO24

    Dim EDYRSAG15 = context.Query("EDYRSAG15").Filter(BaseYearOnly).Execute()
    Yield EDYRSAG15

    Dim EDYRSAG25 = context.Query("EDYRSAG25").Filter(BaseYearOnly).Execute()
    Yield EDYRSAG25

    Dim EDYRSAG20TO29 = context.Query("EDYRSAG20TO29").Filter(BaseYearOnly).Execute()
    Yield EDYRSAG20TO29

    ' Quality scores for primary and secondary subjects, then the combined scores, use the same
    ' base-year-only pattern.
    Dim EDQUALPRISCI = context.Query("EDQUALPRISCI").Filter(BaseYearOnly).Execute()
    Yield EDQUALPRISCI

    Dim EDQUALPRIREAD = context.Query("EDQUALPRIREAD").Filter(BaseYearOnly).Execute()
    Yield EDQUALPRIREAD

    Dim EDQUALPRIMATH = context.Query("EDQUALPRIMATH").Filter(BaseYearOnly).Execute()
    Yield EDQUALPRIMATH

    Dim EDQUALSECSCI = context.Query("EDQUALSECSCI").Filter(BaseYearOnly).Execute()
    Yield EDQUALSECSCI

    Dim EDQUALSECREAD = context.Query("EDQUALSECREAD").Filter(BaseYearOnly).Execute()
    Yield EDQUALSECREAD

    Dim EDQUALSECMATH = context.Query("EDQUALSECMATH").Filter(BaseYearOnly).Execute()
    Yield EDQUALSECMATH

    Dim EDQUALPRIALL = context.Query("EDQUALPRIALL").Filter(BaseYearOnly).Execute()
    Yield EDQUALPRIALL

    Dim EDQUALAG15PRI = context.Query("EDQUALAG15PRI").Filter(BaseYearOnly).Execute()
    Yield EDQUALAG15PRI

    Dim EDQUALSECALL = context.Query("EDQUALSECALL").Filter(BaseYearOnly).Execute()
    Yield EDQUALSECALL

    Dim EDQUALAG15SEC = context.Query("EDQUALAG15SEC").Filter(BaseYearOnly).Execute()
    Yield EDQUALAG15SEC

    Dim EDQUALAG15 = context.Query("EDQUALAG15").Filter(BaseYearOnly).Execute()
    Yield EDQUALAG15

    ' From here to EDTERPERTOT, each variable has a third dimension of three age groups. Each
    ' block copies every region and age-group base value into all years of the horizon.
    Dim EDPRIPER15TO19 = context.Query("EDPRIPER15TO19").Filter(BaseYearOnly).Execute()
    ' Frame covering the full horizon under the same variable name; it starts empty and is filled
    ' by the loops below.
    Dim EDPRIPER15TO19Reg As Dataframe = Dataframe.Create("EDPRIPER15TO19", context, context.FirstYear, context.LastYear)
    For r As Short = 1 To CShort(NR)
      ' The loop covers age groups 1 to 3, and the matching size 3 is passed to the index helper.
      ' If the queried frame had a different age-group count, these indices would not line up with
      ' its layout.
      For ag = 1 To 3
        ' The source index is computed once per region and age group, outside the year loop,
        ' because it always points at the FirstYear cell. For example, region 2 and age group 3
        ' read one base cell, and that cell is written into every year for region 2, age group 3.
        Dim EDPRIPER15TO19SourceIdx = getDataFrameIdxFromDims(FirstYear, FirstYear, r, CShort(NR), CShort(ag), 3, 0, 1)
        For y = FirstYear To LastYear
          ' The target index differs from the source index only in its year, so each (region, age
          ' group) series becomes flat at its base-year value.
          EDPRIPER15TO19Reg(getDataFrameIdxFromDims(y, FirstYear, r, CShort(NR), CShort(ag), 3, 0, 1)) = EDPRIPER15TO19(EDPRIPER15TO19SourceIdx)
        Next
      Next
    Next
    Yield EDPRIPER15TO19Reg

    ' Same region-by-age-group copy-forward as EDPRIPER15TO19, applied to the lower-secondary
    ' 20-to-24 variable.
    Dim EDSECLOWRPER20TO24 = context.Query("EDSECLOWRPER20TO24").Filter(BaseYearOnly).Execute()
    Dim EDSECLOWRPER20TO24Reg As Dataframe = Dataframe.Create("EDSECLOWRPER20TO24", context, context.FirstYear, context.LastYear)
    For r As Short = 1 To CShort(NR)
      For ag = 1 To 3
        Dim EDSECLOWRPER20TO24SourceIdx = getDataFrameIdxFromDims(FirstYear, FirstYear, r, CShort(NR), CShort(ag), 3, 0, 1)
        For y = FirstYear To LastYear
          ' Every year of the target frame gets the base-year cell for the same region and age
          ' group.
          EDSECLOWRPER20TO24Reg(getDataFrameIdxFromDims(y, FirstYear, r, CShort(NR), CShort(ag), 3, 0, 1)) = EDSECLOWRPER20TO24(EDSECLOWRPER20TO24SourceIdx)
        Next
      Next
    Next
    Yield EDSECLOWRPER20TO24Reg

    ' Same copy-forward for the upper-secondary 20-to-24 variable.
    Dim EDSECUPPRPER20TO24 = context.Query("EDSECUPPRPER20TO24").Filter(BaseYearOnly).Execute()
    Dim EDSECUPPRPER20TO24Reg As Dataframe = Dataframe.Create("EDSECUPPRPER20TO24", context, context.FirstYear, context.LastYear)
    For r As Short = 1 To CShort(NR)
      For ag = 1 To 3
        Dim EDSECUPPRPER20TO24SourceIdx = getDataFrameIdxFromDims(FirstYear, FirstYear, r, CShort(NR), CShort(ag), 3, 0, 1)
        For y = FirstYear To LastYear
          EDSECUPPRPER20TO24Reg(getDataFrameIdxFromDims(y, FirstYear, r, CShort(NR), CShort(ag), 3, 0, 1)) = EDSECUPPRPER20TO24(EDSECUPPRPER20TO24SourceIdx)
        Next
      Next
    Next
    Yield EDSECUPPRPER20TO24Reg

    ' Same copy-forward for the tertiary 25-to-29 variable.
    Dim EDTERPER25TO29 = context.Query("EDTERPER25TO29").Filter(BaseYearOnly).Execute()
    Dim EDTERPER25TO29Reg As Dataframe = Dataframe.Create("EDTERPER25TO29", context, context.FirstYear, context.LastYear)
    For r As Short = 1 To CShort(NR)
      For ag = 1 To 3
        Dim EDTERPER25TO29SourceIdx = getDataFrameIdxFromDims(FirstYear, FirstYear, r, CShort(NR), CShort(ag), 3, 0, 1)
        For y = FirstYear To LastYear
          EDTERPER25TO29Reg(getDataFrameIdxFromDims(y, FirstYear, r, CShort(NR), CShort(ag), 3, 0, 1)) = EDTERPER25TO29(EDTERPER25TO29SourceIdx)
        Next
      Next
    Next
    Yield EDTERPER25TO29Reg

    ' The four total variables below, for primary, lower secondary, upper secondary and tertiary,
    ' repeat the same three-age-group copy-forward.
    Dim EDPRIPERTOT = context.Query("EDPRIPERTOT").Filter(BaseYearOnly).Execute()
    Dim EDPRIPERTOTReg As Dataframe = Dataframe.Create("EDPRIPERTOT", context, context.FirstYear, context.LastYear)
    For r As Short = 1 To CShort(NR)
      For ag = 1 To 3
        Dim EDPRIPERTOTSourceIdx = getDataFrameIdxFromDims(FirstYear, FirstYear, r, CShort(NR), CShort(ag), 3, 0, 1)
        For y = FirstYear To LastYear
          ' As in the blocks above, the year is the only index argument that differs between
          ' target and source.
          EDPRIPERTOTReg(getDataFrameIdxFromDims(y, FirstYear, r, CShort(NR), CShort(ag), 3, 0, 1)) = EDPRIPERTOT(EDPRIPERTOTSourceIdx)
        Next
      Next
    Next
    Yield EDPRIPERTOTReg

    ' Lower-secondary total; same layout and copy as the block above.
    Dim EDSECLOWRPERTOT = context.Query("EDSECLOWRPERTOT").Filter(BaseYearOnly).Execute()
    Dim EDSECLOWRPERTOTReg As Dataframe = Dataframe.Create("EDSECLOWRPERTOT", context, context.FirstYear, context.LastYear)
    For r As Short = 1 To CShort(NR)
      For ag = 1 To 3
        Dim EDSECLOWRPERTOTSourceIdx = getDataFrameIdxFromDims(FirstYear, FirstYear, r, CShort(NR), CShort(ag), 3, 0, 1)
        For y = FirstYear To LastYear
          EDSECLOWRPERTOTReg(getDataFrameIdxFromDims(y, FirstYear, r, CShort(NR), CShort(ag), 3, 0, 1)) = EDSECLOWRPERTOT(EDSECLOWRPERTOTSourceIdx)
        Next
      Next
    Next
    Yield EDSECLOWRPERTOTReg

    ' Upper-secondary total; same layout and copy.
    Dim EDSECUPPRPERTOT = context.Query("EDSECUPPRPERTOT").Filter(BaseYearOnly).Execute()
    Dim EDSECUPPRPERTOTReg As Dataframe = Dataframe.Create("EDSECUPPRPERTOT", context, context.FirstYear, context.LastYear)
    For r As Short = 1 To CShort(NR)
      For ag = 1 To 3
        Dim EDSECUPPRPERTOTSourceIdx = getDataFrameIdxFromDims(FirstYear, FirstYear, r, CShort(NR), CShort(ag), 3, 0, 1)
        For y = FirstYear To LastYear
          EDSECUPPRPERTOTReg(getDataFrameIdxFromDims(y, FirstYear, r, CShort(NR), CShort(ag), 3, 0, 1)) = EDSECUPPRPERTOT(EDSECUPPRPERTOTSourceIdx)
        Next
      Next
    Next
    Yield EDSECUPPRPERTOTReg

    ' Tertiary total; the last copy-forward before the optional grade-based block.
    Dim EDTERPERTOT = context.Query("EDTERPERTOT").Filter(BaseYearOnly).Execute()
    Dim EDTERPERTOTReg As Dataframe = Dataframe.Create("EDTERPERTOT", context, context.FirstYear, context.LastYear)
    For r As Short = 1 To CShort(NR)
      For ag = 1 To 3
        Dim EDTERPERTOTSourceIdx = getDataFrameIdxFromDims(FirstYear, FirstYear, r, CShort(NR), CShort(ag), 3, 0, 1)
        For y = FirstYear To LastYear
          EDTERPERTOTReg(getDataFrameIdxFromDims(y, FirstYear, r, CShort(NR), CShort(ag), 3, 0, 1)) = EDTERPERTOT(EDTERPERTOTSourceIdx)
        Next
      Next
    Next
    Yield EDTERPERTOTReg

    '
    ' grade-based education variables (edmodelsw=1)
    '
    If (edmodelsw = 1) Then
      ' Reached only when edmodelsw is 1. With any other value, none of these fourteen variables
      ' is yielded, even though the attribute list names them, so a consumer must not expect them
      ' in every run.
      Dim POPEDPRI = context.Query("POPEDPRI").Filter(BaseYearOnly).Execute()
      Yield POPEDPRI

      Dim POPEDSECLOWR = context.Query("POPEDSECLOWR").Filter(BaseYearOnly).Execute()
      Yield POPEDSECLOWR

      Dim POPEDSECUPPR = context.Query("POPEDSECUPPR").Filter(BaseYearOnly).Execute()
      Yield POPEDSECUPPR

      Dim POPEDTER = context.Query("POPEDTER").Filter(BaseYearOnly).Execute()
      Yield POPEDTER

      Dim POPEDPRIINT = context.Query("POPEDPRIINT").Filter(BaseYearOnly).Execute()
      Yield POPEDPRIINT

      Dim POPEDPRIGRAD = context.Query("POPEDPRIGRAD").Filter(BaseYearOnly).Execute()
      Yield POPEDPRIGRAD

      Dim POPEDSECLOWRGRAD = context.Query("POPEDSECLOWRGRAD").Filter(BaseYearOnly).Execute()
      Yield POPEDSECLOWRGRAD

      Dim POPEDSECUPPRGRAD = context.Query("POPEDSECUPPRGRAD").Filter(BaseYearOnly).Execute()
      Yield POPEDSECUPPRGRAD

      Dim POPEDTERGRAD = context.Query("POPEDTERGRAD").Filter(BaseYearOnly).Execute()
      Yield POPEDTERGRAD

      ' The grade-level enrollment and dropout variables, and EDPRIINTNEXT, use the same
      ' unmodified base-year pattern as the population-by-level variables above.
      Dim EDPRIENRGGRD = context.Query("EDPRIENRGGRD").Filter(BaseYearOnly).Execute()
      Yield EDPRIENRGGRD

      Dim EDPRIDRPGRD = context.Query("EDPRIDRPGRD").Filter(BaseYearOnly).Execute()
      Yield EDPRIDRPGRD

      Dim EDSECLOWRENRGGRD = context.Query("EDSECLOWRENRGGRD").Filter(BaseYearOnly).Execute()
      Yield EDSECLOWRENRGGRD

      Dim EDSECLOWRDRPGRD = context.Query("EDSECLOWRDRPGRD").Filter(BaseYearOnly).Execute()
      Yield EDSECLOWRDRPGRD

      Dim EDPRIINTNEXT = context.Query("EDPRIINTNEXT").Filter(BaseYearOnly).Execute()
      Yield EDPRIINTNEXT
    End If

    '
    ' regionalize education attainment with population by age group as weight
    '
    Using ifsCountry As New IFsContext,
          ifsRegional As New IFs2Context
      ' ifsCountry supplies the country attainment tables, and ifsRegional receives the regional
      ' results. All eighteen regional tables (six levels times male, female and total) are
      ' cleared before any is filled, so that no leftover rows remain in the tables the calls
      ' below write to. Both contexts are disposed at End Using, and nothing from this block is
      ' yielded.
      ifsRegional.Clear(GetType(EducAttainNoEducMaleRegion))
      ifsRegional.Clear(GetType(EducAttainNoEducFemaleRegion))
      ifsRegional.Clear(GetType(EducAttainNoEducTotalRegion))

      ifsRegional.Clear(GetType(EducAttainPriIncompleteMaleRegion))
      ifsRegional.Clear(GetType(EducAttainPriIncompleteFemaleRegion))
      ifsRegional.Clear(GetType(EducAttainPriIncompleteTotalRegion))

      ifsRegional.Clear(GetType(EducAttainPriCompleteMaleRegion))
      ifsRegional.Clear(GetType(EducAttainPriCompleteFemaleRegion))
      ifsRegional.Clear(GetType(EducAttainPriCompleteTotalRegion))

      ifsRegional.Clear(GetType(EducAttainSecLowerMaleRegion))
      ifsRegional.Clear(GetType(EducAttainSecLowerFemaleRegion))
      ifsRegional.Clear(GetType(EducAttainSecLowerTotalRegion))

      ifsRegional.Clear(GetType(EducAttainSecUpperMaleRegion))
      ifsRegional.Clear(GetType(EducAttainSecUpperFemaleRegion))
      ifsRegional.Clear(GetType(EducAttainSecUpperTotalRegion))

      ifsRegional.Clear(GetType(EducAttainTertiaryMaleRegion))
      ifsRegional.Clear(GetType(EducAttainTertiaryFemaleRegion))
      ifsRegional.Clear(GetType(EducAttainTertiaryTotalRegion))

      'no education
      RegionalizeAgegroupWgt(Of EducAttainNoEducMaleRegion)(ifsCountry.EducAttainNoEducMaleCountry, context, ifsRegional.EducAttainNoEducMaleRegion, CPOPByAgeM)
      ' Each level is regionalized three times, and each sex uses its own population-by-age
      ' weight: male with CPOPByAgeM, female with CPOPByAgeF, and total with CPOPByAgeT. When
      ' adding a level, keep the country table, regional table and weight series matched in the
      ' same way.
      RegionalizeAgegroupWgt(Of EducAttainNoEducFemaleRegion)(ifsCountry.EducAttainNoEducFemaleCountry, context, ifsRegional.EducAttainNoEducFemaleRegion, CPOPByAgeF)
      RegionalizeAgegroupWgt(Of EducAttainNoEducTotalRegion)(ifsCountry.EducAttainNoEducTotalCountry, context, ifsRegional.EducAttainNoEducTotalRegion, CPOPByAgeT)

      'primary school (incomplete)
      RegionalizeAgegroupWgt(Of EducAttainPriIncompleteMaleRegion)(ifsCountry.EducAttainPriIncompleteMaleCountry, context, ifsRegional.EducAttainPriIncompleteMaleRegion, CPOPByAgeM)
      ' Incomplete primary follows the same three-way male, female and total pattern with matching
      ' weights.
      RegionalizeAgegroupWgt(Of EducAttainPriIncompleteFemaleRegion)(ifsCountry.EducAttainPriIncompleteFemaleCountry, context, ifsRegional.EducAttainPriIncompleteFemaleRegion, CPOPByAgeF)
      RegionalizeAgegroupWgt(Of EducAttainPriIncompleteTotalRegion)(ifsCountry.EducAttainPriIncompleteTotalCountry, context, ifsRegional.EducAttainPriIncompleteTotalRegion, CPOPByAgeT)

      'primary school (complete)
      RegionalizeAgegroupWgt(Of EducAttainPriCompleteMaleRegion)(ifsCountry.EducAttainPriCompleteMaleCountry, context, ifsRegional.EducAttainPriCompleteMaleRegion, CPOPByAgeM)
      ' Complete primary follows the same pattern.
      RegionalizeAgegroupWgt(Of EducAttainPriCompleteFemaleRegion)(ifsCountry.EducAttainPriCompleteFemaleCountry, context, ifsRegional.EducAttainPriCompleteFemaleRegion, CPOPByAgeF)
      RegionalizeAgegroupWgt(Of EducAttainPriCompleteTotalRegion)(ifsCountry.EducAttainPriCompleteTotalCountry, context, ifsRegional.EducAttainPriCompleteTotalRegion, CPOPByAgeT)

      'secondary lower school
      RegionalizeAgegroupWgt(Of EducAttainSecLowerMaleRegion)(ifsCountry.EducAttainSecLowerMaleCountry, context, ifsRegional.EducAttainSecLowerMaleRegion, CPOPByAgeM)
      ' Lower secondary follows the same pattern.
      RegionalizeAgegroupWgt(Of EducAttainSecLowerFemaleRegion)(ifsCountry.EducAttainSecLowerFemaleCountry, context, ifsRegional.EducAttainSecLowerFemaleRegion, CPOPByAgeF)
      RegionalizeAgegroupWgt(Of EducAttainSecLowerTotalRegion)(ifsCountry.EducAttainSecLowerTotalCountry, context, ifsRegional.EducAttainSecLowerTotalRegion, CPOPByAgeT)

      'secondary upper school
      RegionalizeAgegroupWgt(Of EducAttainSecUpperMaleRegion)(ifsCountry.EducAttainSecUpperMaleCountry, context, ifsRegional.EducAttainSecUpperMaleRegion, CPOPByAgeM)
      ' Upper secondary follows the same pattern.
      RegionalizeAgegroupWgt(Of EducAttainSecUpperFemaleRegion)(ifsCountry.EducAttainSecUpperFemaleCountry, context, ifsRegional.EducAttainSecUpperFemaleRegion, CPOPByAgeF)
      RegionalizeAgegroupWgt(Of EducAttainSecUpperTotalRegion)(ifsCountry.EducAttainSecUpperTotalCountry, context, ifsRegional.EducAttainSecUpperTotalRegion, CPOPByAgeT)

      'tertiary
      RegionalizeAgegroupWgt(Of EducAttainTertiaryMaleRegion)(ifsCountry.EducAttainTertiaryMaleCountry, context, ifsRegional.EducAttainTertiaryMaleRegion, CPOPByAgeM)
      ' Tertiary follows the same pattern; the copy-forward yields resume after the contexts are
      ' disposed.
      RegionalizeAgegroupWgt(Of EducAttainTertiaryFemaleRegion)(ifsCountry.EducAttainTertiaryFemaleCountry, context, ifsRegional.EducAttainTertiaryFemaleRegion, CPOPByAgeF)
      RegionalizeAgegroupWgt(Of EducAttainTertiaryTotalRegion)(ifsCountry.EducAttainTertiaryTotalCountry, context, ifsRegional.EducAttainTertiaryTotalRegion, CPOPByAgeT)
    End Using

    '
    'average of number of years in primary school (base year value for all years)
    '
    Dim edprigoalexper = context.Query("edprigoalexper").Filter(BaseYearOnly).Execute()
    ' This copy-forward uses the frame's (year, key) indexer instead of flat indices and reads its
    ' year range from the context. context.Dimensions(1) supplies the keys used here as regions.
    Dim edprigoalexperreg As Dataframe = Dataframe.Create("edprigoalexper", context, context.FirstYear, context.LastYear)
    ' Every bucket key of dimension 1 gets a value, so the output covers exactly the keys the
    ' context defines for that dimension.
    For Each reg In context.Dimensions(1).Buckets.Keys
      For y = context.FirstYear To context.LastYear
        ' Every year reads the context.FirstYear cell for the same key, so the series is constant
        ' at its base-year value.
        edprigoalexperreg(y, reg) = edprigoalexper(context.FirstYear, reg)
      Next
    Next
    Yield edprigoalexperreg

    '
    'average of total length of primary school (base year value for all years)
    '
    Dim edprilen = context.Query("edprilen").Filter(BaseYearOnly).Execute()
    ' Same keyed copy-forward for edprilen.
    Dim edprilenreg As Dataframe = Dataframe.Create("edprilen", context, context.FirstYear, context.LastYear)
    For Each reg In context.Dimensions(1).Buckets.Keys
      For y = context.FirstYear To context.LastYear
        ' Each year takes the base-year value for the same key.
        edprilenreg(y, reg) = edprilen(context.FirstYear, reg)
      Next
    Next
    Yield edprilenreg

    '
    'average of starting age of primary school (base year value for all years)
    '
    Dim edpristart = context.Query("edpristart").Filter(BaseYearOnly).Execute()
    ' Same keyed copy-forward for edpristart.
    Dim edpristartreg As Dataframe = Dataframe.Create("edpristart", context, context.FirstYear, context.LastYear)
    For Each reg In context.Dimensions(1).Buckets.Keys
      For y = context.FirstYear To context.LastYear
        edpristartreg(y, reg) = edpristart(context.FirstYear, reg)
      Next
    Next
    Yield edpristartreg

    '
    'average of length of secondary lower school (base year value for all years)
    '
    Dim edseclowrlen = context.Query("edseclowrlen").Filter(BaseYearOnly).Execute()
    ' Same keyed copy-forward for edseclowrlen.
    Dim edseclowrlenreg As Dataframe = Dataframe.Create("edseclowrlen", context, context.FirstYear, context.LastYear)
    For Each reg In context.Dimensions(1).Buckets.Keys
      For y = context.FirstYear To context.LastYear
        edseclowrlenreg(y, reg) = edseclowrlen(context.FirstYear, reg)
      Next
    Next
    Yield edseclowrlenreg

    '
    'average of length of secondary upper school (base year value for all years)
    '
    Dim edsecupprlen = context.Query("edsecupprlen").Filter(BaseYearOnly).Execute()
    ' Same keyed copy-forward for edsecupprlen; this is the last frame the iterator yields.
    Dim edsecupprlenreg As Dataframe = Dataframe.Create("edsecupprlen", context, context.FirstYear, context.LastYear)
    For Each reg In context.Dimensions(1).Buckets.Keys
      For y = context.FirstYear To context.LastYear
        edsecupprlenreg(y, reg) = edsecupprlen(context.FirstYear, reg)
      Next
    Next
    Yield edsecupprlenreg
  End Function
End Module
