''' <summary>
''' Projects six AI task levels year by year, derives AIMACHIQ from task 6, and rebuilds the
''' first-year task data from the AIInit table. ifsTechFirstYear must run before
''' ifsTechAllbutFirstYear: it allocates the module arrays and snapshots AITASK and AITASKGR into
''' SAITASK and IAITASKGR. Later years read those snapshots, and SAITASK carries each year's level
''' into the next. RebuildTechnology fills the AITASK and AITASKGR dataframes for the first year,
''' and TechAggregator serves each task's initial level as its own series during rebuild.
''' </summary>
<IFs.Data.IFsModel("Technology")>
Public Module Technology

#Region "Shared Vars"
    Private SAITASK() As Single
    Private IAITASKGR() As Single
#End Region

#Region "Shared Year Vars"
    Private IYEAR1() As Single
    Private IYEAR2() As Single
#End Region

#Region "Model Logic"
    Public Sub ifsTechFirstYear(ByVal context As IFs.Data.IForecastContext)

        'Allocates local temporary variables
        ReDim SAITASK(6)
        ' With the line above, each array is sized 0 to 6 so tasks are indexed 1 to 6 and slot 0
        ' stays unused; reallocating here also discards state left from an earlier run.
        ReDim IAITASKGR(6)
        ReDim IYEAR1(6)
        ReDim IYEAR2(6)

        'Backup AITASK Before Computing AITASK
        For c As Integer = 1 To 6
            ' IAITASKGR is not changed after this, so every later year scales the first-year
            ' growth rate instead of compounding on the previous year's AITASKGR.
            SAITASK(c) = AITASK(c)
            IAITASKGR(c) = AITASKGR(c)
        Next


        ' Piecewise linear mapping: levels below 5 map onto 0 to 60, and a level of 10 reaches
        ' 200, so each point above 5 adds 28 instead of 12. For example, 2.5 gives 30 and 7.5
        ' gives 130.
        If (AITASK(6) < 5) Then
            AIMACHIQ = 60 * AITASK(6) / 5
        Else
            AIMACHIQ = 60 + 140 * (AITASK(6) - 5) / 5
        End If

        ' aimachiqm scales the whole result, so it also moves the value reached at the breakpoint
        ' of 5.
        AIMACHIQ = AIMACHIQ * aimachiqm

    End Sub

    ''' <summary>
    ''' Relies on ifsTechFirstYear having allocated and filled SAITASK and IAITASKGR; if it is
    ''' called first, the arrays are Nothing and indexing them throws.
    ''' </summary>
    Public Sub ifsTechAllbutFirstYear(ByVal context As IFs.Data.IForecastContext)

        For c As Integer = 1 To 6
            ' Below 5 the first-year growth applies in full. From 5 up it is damped by ((10 -
            ' level) / 5) squared, which is 1 at 5, 0.25 at 7.5 and 0 at 10, so growth slows as a
            ' task nears 10.
            If (SAITASK(c) < 5) Then
                AITASKGR(c) = IAITASKGR(c) * aitaskm(c)
            Else
                AITASKGR(c) = IAITASKGR(c) * ((10 - SAITASK(c)) / 5) ^ 2 * aitaskm(c)
            End If


            ' Growth is a percentage: level 2 with growth 5 and multiplier 1 becomes 2 * 1.05 =
            ' 2.1, while level 7.5 with growth 4 is damped to 1 and becomes 7.575.
            AITASK(c) = SAITASK(c) * (1 + AITASKGR(c) / 100)

            ' The level is bounded by Amin against 10 and then AMAX against 0 before being stored.
            AITASK(c) = AMAX(Amin(AITASK(c), 10), 0)

            ' Writing back makes this year's level the base for next year's growth and damping.
            SAITASK(c) = AITASK(c)
        Next

        ' Same mapping as in the first year, so AIMACHIQ follows the updated level of task 6.
        If (AITASK(6) < 5) Then
            AIMACHIQ = 60 * AITASK(6) / 5
        Else
            AIMACHIQ = 60 + 140 * (AITASK(6) - 5) / 5
        End If

        AIMACHIQ = AIMACHIQ * aimachiqm

    End Sub

#End Region

#Region "Model Rebuild and Execution Extensions"

    <IFs.Data.IFsModelInit(IFs.Data.ExecutionStage.InitRebuild)>
    Public Sub Configure(ByVal context As IFs.Data.IRebuildContext)
        'No Config RebuildLogic Changes or Quantities or model changes at running time
    End Sub

    <IFs.Data.IFsModelInit(IFs.Data.ExecutionStage.Model)>
    Public Sub Configure(ByVal context As IFs.Data.IForecastContext)
        'No Config RebuildLogic Changes or Quantities or model changes at running time
    End Sub

    Public Class TechAggregator
        Inherits DefaultSumAggregator

        ''' <summary>
        ''' Initial task levels keyed by AITypeIdx, loaded by PreProcess and read by Regionalize.
        ''' </summary>
        Private Property AITASK As IDictionary(Of Integer, Single?)

        Private Property processed As Boolean

        Private Sub PreProcess(cntx As IFs.Data.IRebuildFacade)
            ' The flag limits loading to once per aggregator instance, so repeated Regionalize
            ' calls share one database read and one progress line.
            If processed Then Return

            Dim strw As System.IO.StreamWriter
            ' Opened in append mode, so the message is added after any existing text; the file
            ' name is joined directly onto PutFdrvRun.
            strw = New System.IO.StreamWriter(cntx.PutFdrvRun + "progress.txt", True)
            strw.WriteLine("Processing Data on Technology - Please Wait")
            strw.Close()

            AITASK =
                New Dictionary(Of Integer, Single?)
            Using dbcntx As New IFs.Data.IFsContext
                For Each element In dbcntx.AIInit
                    ' Add throws on a repeated AITypeIdx, so AIInit must hold one row per task
                    ' type.
                    AITASK.Add(element.AITypeIdx, element.Value)
                Next
            End Using

            processed = True
        End Sub

        Public Overrides Function Regionalize(seriesName As String, cntx As IFs.Data.IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Integer, Single?))
            PreProcess(cntx)

            Dim io As IDictionary(Of String, Single?)
            Dim tmpIo As IDictionary(Of String, Single?)

            tmpIo = New Dictionary(Of String, Single?)
            Dim IsNational As Boolean = False
            Dim IsWorld As Boolean = False
            Dim dReturn As New Dictionary(Of Integer, Single?)
            Dim dMin As Single
            Dim dMax As Single

            ' Each of the six named series returns a single entry keyed by its task index. Reading
            ' AITASK(n) throws KeyNotFoundException if AIInit had no row for n.
            Select Case seriesName
                Case "AITASK_Mac_Learn"
                    dReturn.Add(1, AITASK(1))
                    Return dReturn
                Case "AITASK_Comp_Vis"
                    dReturn.Add(2, AITASK(2))
                    Return dReturn
                Case "AITASK_Lang_Proc"
                    dReturn.Add(3, AITASK(3))
                    Return dReturn
                Case "AITASK_IoT"
                    dReturn.Add(4, AITASK(4))
                    Return dReturn
                Case "AITASK_Robotics"
                    dReturn.Add(5, AITASK(5))
                    Return dReturn
                Case "AITASK_Reason"
                    dReturn.Add(6, AITASK(6))
                    Return dReturn
                Case Else
                    ' Any other series starts with a null value for every key in
                    ' cntx.Regionalization, and the joins below group those keys by the region id
                    ' each one maps to.
                    tmpIo = New Dictionary(Of String, Single?)
                    For Each key In cntx.Regionalization.Keys
                        tmpIo.Add(key, CType(Nothing, Single?))
                    Next

                    If IsNational Then
                        If IsWorld Then
                            ' Values are summed per region, then passed through ApplyLimits with
                            ' dMin and dMax.
                            Return tmpIo _
                                    .Join(cntx.Regionalization, Function(s) s.Key, Function(r) r.Key, Function(s, r) New With {s, r}) _
                                    .GroupBy(Function(c) CType(c.r.Value, Integer), Function(c) c.s.Value, Function(RegionId, Data) New With {RegionId, Data, .TotalVal = Data.Sum(Function(Value) Value)}) _
                                    .ToDictionary(Function(grp) grp.RegionId, Function(grp) ApplyLimits(grp.TotalVal, dMin, dMax))
                        Else
                            ' Weighted average per region with weights taken from io: values 2 and
                            ' 4 weighted 1 and 3 give (2 + 12) / 4 = 3.5, then ApplyLimits is
                            ' applied.
                            Return tmpIo _
                                    .Join(cntx.Regionalization, Function(s) s.Key, Function(r) r.Key, Function(s, r) New With {s, r}) _
                                    .Join(io, Function(s) s.s.Key, Function(w) w.Key, Function(c, w) New With {c, w}) _
                                    .GroupBy(Function(c) CType(c.c.r.Value, Integer), Function(c) New With {.Value = c.c.s.Value, .Weight = c.w.Value}, Function(RegionId, Data) New With {RegionId, Data, .TotalWeight = Data.Sum(Function(h) h.Weight)}) _
                                    .ToDictionary(Function(grp) grp.RegionId, Function(grp) ApplyLimits(grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight, dMin, dMax))
                        End If
                    ElseIf IsWorld Then
                        ' Same per-region sum as above, but returned without ApplyLimits.
                        Return tmpIo _
                                .Join(cntx.Regionalization, Function(s) s.Key, Function(r) r.Key, Function(s, r) New With {s, r}) _
                                .GroupBy(Function(c) CType(c.r.Value, Integer), Function(c) c.s.Value, Function(RegionId, Data) New With {RegionId, Data, .TotalVal = Data.Sum(Function(Value) Value)}) _
                                .ToDictionary(Function(grp) grp.RegionId, Function(grp) grp.TotalVal)
                    Else
                        Return tmpIo _
                                .Join(cntx.Regionalization, Function(s) s.Key, Function(r) r.Key, Function(s, r) New With {s, r}) _
                                .Join(io, Function(s) s.s.Key, Function(w) w.Key, Function(c, w) New With {c, w}) _
                                .GroupBy(Function(c) CType(c.c.r.Value, Integer), Function(c) New With {.Value = c.c.s.Value, .Weight = c.w.Value}, Function(RegionId, Data) New With {RegionId, Data, .TotalWeight = Data.Sum(Function(h) h.Weight)}) _
                                .ToDictionary(Function(grp) grp.RegionId, Function(grp) grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight)
                    End If
            End Select
        End Function
    End Class

    ''' <summary>
    ''' Only FirstYear receives values, one cell per AIInit row at its AITypeIdx. Because the Using
    ''' block spans the Yield statements, the database context stays open until the caller finishes
    ''' or disposes the enumeration.
    ''' </summary>
    <IFs.Data.RebuildsVariable("AITASK")>
    <IFs.Data.RebuildsVariable("AITASKGR")>
    Public Iterator Function RebuildTechnology(context As IFs.Data.IRebuildContext) As IEnumerable(Of IFs.Data.IDataframe)

        Using dbContext As New IFs.Data.IFsContext

            Dim dfAitask As IFs.Data.Dataframe = IFs.Data.Dataframe.Create(Of Single?)("AITASK", context, context.FirstYear, Nothing)
            Dim dfAitaskGr As IFs.Data.Dataframe = IFs.Data.Dataframe.Create(Of Single?)("AITASKGR", context, context.FirstYear, Nothing)

            For Each element In dbContext.AIInit
                dfAitask(context.FirstYear, CShort(element.AITypeIdx)) = element.Value
                dfAitaskGr(context.FirstYear, CShort(element.AITypeIdx)) = element.GrowthRate
            Next

            Yield dfAitask
            Yield dfAitaskGr
        End Using

    End Function
#End Region

End Module
