' Rebuilds the health module's variables for a run by reading each variable's base-year data
' through the rebuild context and returning the frames one at a time from a lazy iterator. Most
' variables are passed on exactly as read. A few per-region ones are widened into a frame that
' spans the full year range, with the base-year value repeated in every year. The smoking-impact
' table gets the same widening across its age and gender slices, but only in historic mode.
' Because the function is an iterator, each query runs only when the caller asks for the next
' frame, so frames arrive in the order written here.
Option Explicit On
Option Strict On

Imports IFs.Core.Extensions
Imports IFs.Core.Frames
Imports IFs.Data
Imports NLog

Partial Public Module HealthMod

#Region "Health"

    ''' <summary>
    ''' Calculate several factors and inputs to health mortality modules from other modules.
    ''' </summary>
    <RebuildsVariable("HLBMI", AggregatorType:=GetType(HealthAggregator)), RebuildsVariable("HLSMOKING", AggregatorType:=GetType(HealthAggregator)),
     RebuildsVariable("HLOBESITY", AggregatorType:=GetType(HealthAggregator)), RebuildsVariable("HLDIABIGT", AggregatorType:=GetType(HealthAggregator)),
     RebuildsVariable("HLDIABPREV", AggregatorType:=GetType(HealthAggregator)), RebuildsVariable("hlsmokingtcs", AggregatorType:=GetType(HealthAggregator)),
     RebuildsVariable("HLSTUNT", AggregatorType:=GetType(HealthAggregator)), RebuildsVariable("MALNCHPSAM", AggregatorType:=GetType(HealthAggregator)),
     RebuildsVariable("SAMAVERTED", AggregatorType:=GetType(HealthAggregator)), RebuildsVariable("AIDSDTHS", AggregatorType:=GetType(HealthAggregator)),
     RebuildsVariable("HLSMOKINGIMP", AggregatorType:=GetType(HealthAggregator)), RebuildsVariable("HLDIABETESRR", AggregatorType:=GetType(HealthAggregator)),
     RebuildsVariable("CHILDDTHR", AggregatorType:=GetType(HealthAggregator)), RebuildsVariable("HLMALARIAINC", AggregatorType:=GetType(HealthAggregator)),
     RebuildsVariable("HLMALARIAPREV", AggregatorType:=GetType(HealthAggregator)), RebuildsVariable("HLMALARIAMORT", AggregatorType:=GetType(HealthAggregator)),
     RebuildsVariable("HLHIVINC", AggregatorType:=GetType(HealthAggregator)), RebuildsVariable("HLHIVPREV", AggregatorType:=GetType(HealthAggregator)),
     RebuildsVariable("HLHIVMORT", AggregatorType:=GetType(HealthAggregator)), RebuildsVariable("HLBEDNETS", AggregatorType:=GetType(HealthAggregator)),
     RebuildsVariable("HLHIVART", AggregatorType:=GetType(HealthAggregator)), RebuildsVariable("HLCONDOMUSE", AggregatorType:=GetType(HealthAggregator)),
     RebuildsVariable("HLSTUNTCHL", AggregatorType:=GetType(HealthAggregator)), RebuildsVariable("DEATHTRPV", AggregatorType:=GetType(HealthAggregator)),
     RebuildsVariable("VEHICFLPC", AggregatorType:=GetType(HealthAggregator)),
     ImportsAsset("CGDPPCP"), ImportsAsset("CPOP"), ImportsAsset("CCLPC_Tot"), ImportsAsset("CSANITATION1"), ImportsAsset("CEDYRSAGE25T"),
     ImportsAsset("CGovCorrupt"), ImportsAsset("CSFINTLWARMAG"), ImportsAsset("CCBR"), ImportsAsset("LIFEXP_Male"), ImportsAsset("LIFEXP_Female"),
     ImportsAsset("POP"), ImportsAsset("CBR"), ImportsAsset("AIDSDTHStmp"), ImportsAsset("HIVRATE"), ImportsAsset("VEHICFLPC"),
     ImportsAsset("INFMOR"), ImportsAsset("CEDSECPERF")>
    Public Iterator Function RebuildHealth(context As IRebuildContext) As IEnumerable(Of IDataframe)

        Dim HLOBESITY As IDataframe

        ' The BaseYearOnly filter limits each query to the base year, so a frame yielded straight
        ' from a query carries only that year's values.
        HLOBESITY = context.Query("HLOBESITY").Filter(BaseYearOnly).Execute()
        Yield HLOBESITY


#Region "Dummy initialization of necessary variables - code from reading files"
        ' HLBMI is handed on as read, with no widening, in the same way as HLOBESITY.
        Dim HLBMI As IDataframe
        HLBMI = context.Query("HLBMI").Filter(BaseYearOnly).Execute()
        Yield HLBMI

        ' SMOKING
        Dim HLSMOKING As IDataframe
        HLSMOKING = context.Query("HLSMOKING").Filter(BaseYearOnly).Execute()
        Yield HLSMOKING


        ' The frame read here holds only the base year, while the new frame spans
        ' context.FirstYear to context.LastYear and starts at zero everywhere.
        Dim smoking As IDataframe = context.Query("hlsmokingtcs").Filter(BaseYearOnly).Execute()
        Dim newSmoking As Dataframe = Dataframe.Create(Of Single)("hlsmokingtcs", context, context.FirstYear, context.LastYear, 0!)

        ' Copies each region's base-year value into every year, so the variable stays flat over
        ' the horizon. For example, with three years and a region value of 0.2, all three years
        ' hold 0.2. The trailing pairs (0, 1) describe single-slot extra dimensions, so only year
        ' and region vary in the index.
        For y = FirstYear To LastYear
            For r As Short = 1 To CShort(NR)
                ' The source index always uses FirstYear as its year because the queried frame
                ' holds nothing else.
                newSmoking(getDataFrameIdxFromDims(y, FirstYear, r, CShort(NR), 0, 1, 0, 1)) = smoking(getDataFrameIdxFromDims(FirstYear, FirstYear, r, CShort(NR), 0, 1, 0, 1))
            Next
        Next

        Yield newSmoking


        Dim HLDIABPREV As IDataframe = context.Query("HLDIABPREV").Filter(BaseYearOnly).Execute()
        Dim newHLDIABPrev As Dataframe = Dataframe.Create(Of Single)("HLDIABPREV", context, context.FirstYear, context.LastYear, 0!)

        ' This uses the same flattening as hlsmokingtcs: every year of each region receives the
        ' base-year diabetes prevalence.
        For y = FirstYear To LastYear
            For r As Short = 1 To CShort(NR)
                newHLDIABPrev(getDataFrameIdxFromDims(y, FirstYear, r, CShort(NR), 0, 1, 0, 1)) = HLDIABPREV(getDataFrameIdxFromDims(FirstYear, FirstYear, r, CShort(NR), 0, 1, 0, 1))
            Next
        Next

        Yield newHLDIABPrev


        Dim HLDIABIGT As IDataframe = context.Query("HLDIABIGT").Filter(BaseYearOnly).Execute()
        Dim newHLDIABIGT As Dataframe = Dataframe.Create(Of Single)("HLDIABIGT", context, context.FirstYear, context.LastYear, 0!)

        ' HLDIABIGT is flattened in the same way, region by region, from its base-year value.
        For y = FirstYear To LastYear
            For r As Short = 1 To CShort(NR)
                newHLDIABIGT(getDataFrameIdxFromDims(y, FirstYear, r, CShort(NR), 0, 1, 0, 1)) = HLDIABIGT(getDataFrameIdxFromDims(FirstYear, FirstYear, r, CShort(NR), 0, 1, 0, 1))
            Next
        Next

        Yield newHLDIABIGT

        Dim HLSTUNT As IDataframe
        HLSTUNT = context.Query("HLSTUNT").Filter(BaseYearOnly).Execute()
        Yield HLSTUNT


        ' MALNCHPSAM  /  SAMAVERTED
        Dim MALNCHPSAM As IDataframe
        MALNCHPSAM = context.Query("MALNCHPSAM").Filter(BaseYearOnly).Execute()
        Yield MALNCHPSAM


        Dim SAMAVERTED As IDataframe
        SAMAVERTED = context.Query("SAMAVERTED").Filter(BaseYearOnly).Execute()
        Yield SAMAVERTED


        ' AIDS DEATHS (AIDSDTHS)
        Dim AIDSDTHS As IDataframe
        AIDSDTHS = context.Query("AIDSDTHS").Filter(BaseYearOnly).Execute()
        Yield AIDSDTHS


        ' Sept 2008 Smoking impact - program in Excel, ported to vb.
        Dim HLSMOKINGIMP As IDataframe = context.Query("HLSMOKINGIMP").Filter(BaseYearOnly).Execute()
        ' In historic mode the impact table is spread over the whole year range. Otherwise only
        ' the base-year frame is yielded.
        If context.HistoricMode Then
            ' $hl.csv
            Dim HLSMOKINGIMPw As Dataframe = Dataframe.Create("HLSMOKINGIMP", context, context.FirstYear, context.LastYear, 0!)
            ' Smoking Impact Table in Health Mortality sheet in IFs is in Female elements and Male elements. $HL

            For r As Short = 1 To CShort(NR)
                ' Each region has five age slots and three gender slots, so all 5 × 3 = 15 cells
                ' of a region are copied into each year.
                For age = 1 To 5
                    For gender = 1 To 3
                        ' The source index is computed once per region, age and gender, outside
                        ' the year loop, because it always points at the base year.
                        Dim ind As Integer = getDataFrameIdxFromDims(FirstYear, FirstYear, r, CShort(NR), CShort(age), 5, CShort(gender), 3)
                        For y = FirstYear To LastYear
                            HLSMOKINGIMPw(getDataFrameIdxFromDims(y, FirstYear, r, CShort(NR), CShort(age), 5, CShort(gender), 3)) = HLSMOKINGIMP(ind)
                        Next
                    Next
                Next
            Next
            ' The widened frame is yielded in place of the queried one, so only one HLSMOKINGIMP
            ' frame comes out in either branch.
            Yield HLSMOKINGIMPw
        Else
            ' $hl.csv
            Yield HLSMOKINGIMP
        End If

#End Region


        ' The variables from here through VEHICFLPC are read for the base year only and passed on
        ' unchanged, each in its own step of the iteration.
        Dim HLDIABETESRR As IDataframe
        HLDIABETESRR = context.Query("HLDIABETESRR").Filter(BaseYearOnly).Execute()
        Yield HLDIABETESRR


        Dim CHILDDTHR As IDataframe
        CHILDDTHR = context.Query("CHILDDTHR").Filter(BaseYearOnly).Execute()
        Yield CHILDDTHR


        Dim HLMALARIAINC As IDataframe
        HLMALARIAINC = context.Query("HLMALARIAINC").Filter(BaseYearOnly).Execute()
        Yield HLMALARIAINC


        Dim HLMALARIAPREV As IDataframe
        HLMALARIAPREV = context.Query("HLMALARIAPREV").Filter(BaseYearOnly).Execute()
        Yield HLMALARIAPREV


        Dim HLMALARIAMORT As IDataframe
        HLMALARIAMORT = context.Query("HLMALARIAMORT").Filter(BaseYearOnly).Execute()
        Yield HLMALARIAMORT


        Dim HLHIVINC As IDataframe
        HLHIVINC = context.Query("HLHIVINC").Filter(BaseYearOnly).Execute()
        Yield HLHIVINC


        Dim HLHIVPREV As IDataframe
        HLHIVPREV = context.Query("HLHIVPREV").Filter(BaseYearOnly).Execute()
        Yield HLHIVPREV


        Dim HLHIVMORT As IDataframe
        HLHIVMORT = context.Query("HLHIVMORT").Filter(BaseYearOnly).Execute()
        Yield HLHIVMORT


        ' HLBEDNETS: bed net coverage
        Dim HLBEDNETS As IDataframe
        HLBEDNETS = context.Query("HLBEDNETS").Filter(BaseYearOnly).Execute()
        Yield HLBEDNETS


        Dim HLHIVART As IDataframe
        HLHIVART = context.Query("HLHIVART").Filter(BaseYearOnly).Execute()
        Yield HLHIVART


        ' Proportion using condoms
        Dim HLCONDOMUSE As IDataframe
        HLCONDOMUSE = context.Query("HLCONDOMUSE").Filter(BaseYearOnly).Execute()
        Yield HLCONDOMUSE


        ' Prevalence of stunting in children under 5
        Dim HLSTUNTCHL As IDataframe
        HLSTUNTCHL = context.Query("HLSTUNTCHL").Filter(BaseYearOnly).Execute()
        Yield HLSTUNTCHL


        ' VEHICFLPC appears both as an imported asset and as a rebuilt variable; here it is only
        ' re-read for the base year.
        Dim VEHICFLPC As IDataframe
        VEHICFLPC = context.Query("VEHICFLPC").Filter(BaseYearOnly).Execute()
        Yield VEHICFLPC


        ' Unlike the flattened variables, this frame covers only context.FirstYear. It is created
        ' before the mode check, so a DEATHTRPV frame is yielded in both modes.
        Dim newDEATHTRPV As Dataframe = Dataframe.Create("DEATHTRPV", context, context.FirstYear, context.FirstYear, 0!)
        ' Outside historic mode, each region's value is taken from DeclareVars.DEATHTRPV, indexed
        ' by region number 1 to NR. In historic mode the frame keeps its zero fill.
        If Not context.HistoricMode Then
            For r As Short = 1 To CShort(NR)
                newDEATHTRPV(getDataFrameIdxFromDims(FirstYear, FirstYear, r, CShort(NR), 0, 1, 0, 1)) = DeclareVars.DEATHTRPV(r)
            Next
        End If
        Yield newDEATHTRPV

    End Function

#End Region

End Module
