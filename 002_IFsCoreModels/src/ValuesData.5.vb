Option Strict Off

Imports Microsoft.EntityFrameworkCore
Imports IFs.Data

Partial Public Module ValuesData

    ' ---------------------------------------------------------------------------
    ' load scenario data imported from the database
    ' ---------------------------------------------------------------------------
    Partial Private NotInheritable Class ParametersMultFrames
        Implements System.Collections.Generic.IEnumerable(Of IDataframe)

        ''' <summary>
        ''' Runs every query and fills every frame before the first Yield, so the first MoveNext
        ''' does all the database work and later calls only hand out frames that are already
        ''' complete. Each new enumeration repeats the whole load with a fresh context.
        ''' </summary>
        Private Iterator Function doEnumerate() As System.Collections.Generic.IEnumerator(Of  _
            IDataframe) Implements System.Collections.Generic.IEnumerable(Of IDataframe).GetEnumerator
            ' Because this is an iterator, the context stays open across the yields below. It is
            ' disposed when the last frame has been handed out or when the caller disposes the
            ' enumerator, which also happens on leaving a For Each early.
            Using db As IFsContext = New IFsContext
                ' The context is read when enumeration starts, not when ParametersMultFrames is created, so its
                ' years, mode and dimensions are the ones current at the first MoveNext.
                Dim ctx As IContext = context
                ' dim2Count is the size passed next to a row's Dimension2 wherever a block indexes
                ' by Dimension2. That covers the six region-wide frames (etechadv, gdsbudgetconv,
                ' gdsbudgetprotec, infrainvmaintpubshrm, infrainvnewpubshrm, mfpeconints) and the
                ' two ictcyb frames. It is never cleared between blocks, only overwritten.
                Dim dim2Count As Short
                ' dim1Count is the size passed next to a row's Dimension in the 25 per-Dimension
                ' frames and the two ictcyb frames. The region-wide blocks never read it; they
                ' pass Commons.NR in that position instead. While they run, it keeps whatever the
                ' last per-Dimension block loaded.
                Dim dim1Count As Short
                ' year is the counter of every inner loop and is declared Short, so each For year
                ' loop takes ctx.FirstYear and ctx.LastYear as Short bounds. If FirstYear is
                ' greater than LastYear, no loop body runs and all 33 frames come back filled only
                ' with the 0 they were created with.
                Dim year As Short
                ' region is used only by the region-wide blocks. It runs from 1 to Commons.NR and
                ' is passed in the position paired with Commons.NR. If Commons.NR is below 1,
                ' those six frames get no writes at all, while the per-Dimension and ictcyb frames
                ' still fill normally.
                Dim region As Integer

                ' Every frame spans ctx.FirstYear to ctx.LastYear and starts at 0. Any cell that
                ' no row writes reaches the caller as 0, and so does a whole frame whose query
                ' returns no rows.
                Dim etechadv = Dataframe.Create("etechadv", ctx, ctx.FirstYear, ctx.LastYear, 0!)
                ' The same lower-case name appears here and in the ctx.GetVariable calls of both
                ' fill blocks for this frame. Keeping these strings matched ties the bucket counts
                ' used for indexing to this frame's own variable rather than to a neighbour's.
                Dim gdsbudgetconv = Dataframe.Create("gdsbudgetconv", ctx, ctx.FirstYear,  _
                    ctx.LastYear, 0!)
                ' 0! is a Single literal zero, the same type as the CSng values the fill loops
                ' store. Cells that no row reaches therefore already hold a value of the type the
                ' loops write.
                Dim gdsbudgetprotec = Dataframe.Create("gdsbudgetprotec", ctx, ctx.FirstYear,  _
                    ctx.LastYear, 0!)
                ' govriskweight is the first of the per-Dimension frames. Its slot count comes
                ' from Dimensions(1) of its variable, and rows are placed by their Dimension, not
                ' spread over regions.
                Dim govriskweight = Dataframe.Create("govriskweight", ctx, ctx.FirstYear,  _
                    ctx.LastYear, 0!)
                ' hdiedslemaxun opens a group of six hdi frames, ending with hdilifeminun, that
                ' share one layout. The row's Dimension picks the slot, sized from the variable's
                ' first dimension, and the value repeats for every year.
                Dim hdiedslemaxun = Dataframe.Create("hdiedslemaxun", ctx, ctx.FirstYear,  _
                    ctx.LastYear, 0!)
                Dim hdiedyrsmaxun = Dataframe.Create("hdiedyrsmaxun", ctx, ctx.FirstYear,  _
                    ctx.LastYear, 0!)
                Dim hdigdppcmaxun = Dataframe.Create("hdigdppcmaxun", ctx, ctx.FirstYear,  _
                    ctx.LastYear, 0!)
                Dim hdigdppcminun = Dataframe.Create("hdigdppcminun", ctx, ctx.FirstYear,  _
                    ctx.LastYear, 0!)
                Dim hdilifemaxun = Dataframe.Create("hdilifemaxun", ctx, ctx.FirstYear, ctx.LastYear,  _
                    0!)
                Dim hdilifeminun = Dataframe.Create("hdilifeminun", ctx, ctx.FirstYear, ctx.LastYear,  _
                    0!)
                ' The four hl frames, hllongvtystartage through hlsmokingfloor, use the
                ' per-Dimension layout. In both branches their ParameterName filters are the only
                ' per-Dimension filters written in lower case.
                Dim hllongvtystartage = Dataframe.Create("hllongvtystartage", ctx, ctx.FirstYear,  _
                    ctx.LastYear, 0!)
                Dim hlmorbtomortgthport = Dataframe.Create("hlmorbtomortgthport", ctx, ctx.FirstYear,  _
                    ctx.LastYear, 0!)
                Dim hlsmokingceiling = Dataframe.Create("hlsmokingceiling", ctx, ctx.FirstYear, ctx.LastYear,  _
                    0!)
                Dim hlsmokingfloor = Dataframe.Create("hlsmokingfloor", ctx, ctx.FirstYear, ctx.LastYear,  _
                    0!)
                ' ictcybevcost and ictcybevprob are the only frames keyed by Dimension and
                ' Dimension2 together. Their two counts come from Dimensions(1) and Dimensions(2)
                ' of their own variables.
                Dim ictcybevcost = Dataframe.Create("ictcybevcost", ctx, ctx.FirstYear, ctx.LastYear,  _
                    0!)
                Dim ictcybevprob = Dataframe.Create("ictcybevprob", ctx, ctx.FirstYear, ctx.LastYear,  _
                    0!)
                ' The six infraind frames, infraindeleccompwt through infraindwatsancompwt, are
                ' per-Dimension frames with upper-case filter names. Each is sized from the first
                ' dimension of its own variable.
                Dim infraindeleccompwt = Dataframe.Create("infraindeleccompwt", ctx, ctx.FirstYear,  _
                    ctx.LastYear, 0!)
                Dim infraindictcompwt = Dataframe.Create("infraindictcompwt", ctx, ctx.FirstYear,  _
                    ctx.LastYear, 0!)
                Dim infraindictzcompwt = Dataframe.Create("infraindictzcompwt", ctx, ctx.FirstYear,  _
                    ctx.LastYear, 0!)
                Dim infraindtradcompwt = Dataframe.Create("infraindtradcompwt", ctx, ctx.FirstYear,  _
                    ctx.LastYear, 0!)
                Dim infraindtrancompwt = Dataframe.Create("infraindtrancompwt", ctx, ctx.FirstYear,  _
                    ctx.LastYear, 0!)
                Dim infraindwatsancompwt = Dataframe.Create("infraindwatsancompwt", ctx, ctx.FirstYear,  _
                    ctx.LastYear, 0!)
                ' infrainvmaintpubshrm and infrainvnewpubshrm are region-wide in the same way as
                ' gdsbudgetconv. A row's Dimension2, sized from Dimensions(2), picks the slot, and
                ' that slot is filled for every region and year.
                Dim infrainvmaintpubshrm = Dataframe.Create("infrainvmaintpubshrm", ctx, ctx.FirstYear,  _
                    ctx.LastYear, 0!)
                Dim infrainvnewpubshrm = Dataframe.Create("infrainvnewpubshrm", ctx, ctx.FirstYear,  _
                    ctx.LastYear, 0!)
                ' lke, lks, mfpleadr, rdi, rdinr, techconv, wpwghtpow and xwbsectar make up the
                ' last eight per-Dimension frames. Each takes its slot count from Dimensions(1).
                Dim lke = Dataframe.Create("lke", ctx, ctx.FirstYear, ctx.LastYear, 0!)
                Dim lks = Dataframe.Create("lks", ctx, ctx.FirstYear, ctx.LastYear, 0!)
                Dim mfpleadr = Dataframe.Create("mfpleadr", ctx, ctx.FirstYear, ctx.LastYear, 0!)
                Dim rdi = Dataframe.Create("rdi", ctx, ctx.FirstYear, ctx.LastYear, 0!)
                Dim rdinr = Dataframe.Create("rdinr", ctx, ctx.FirstYear, ctx.LastYear, 0!)
                Dim techconv = Dataframe.Create("techconv", ctx, ctx.FirstYear, ctx.LastYear,  _
                    0!)
                Dim wpwghtpow = Dataframe.Create("wpwghtpow", ctx, ctx.FirstYear, ctx.LastYear,  _
                    0!)
                Dim xwbsectar = Dataframe.Create("xwbsectar", ctx, ctx.FirstYear, ctx.LastYear,  _
                    0!)
                ' mfpeconints is region-wide and indexed by Dimension2. Its ParameterName filter
                ' is lower case in both branches, unlike the other region-wide frames.
                Dim mfpeconints = Dataframe.Create("mfpeconints", ctx, ctx.FirstYear,  _
                    ctx.LastYear, 0!)

                ' dimCount is read once, from the second dimension of etechadv, and both branches
                ' use it. It sets that frame's bucket count and is also the bound for the
                ' Dimension2 filter on its rows.
                Dim dimCount As Integer = ctx.GetDimension(ctx.GetVariable("etechadv").Dimensions(2)).Buckets.Count
                ' Both branches fill the same frames with the same index layout and differ only in
                ' the table read, GlobalParametersMultHist or GlobalParametersMult. A change to
                ' one block needs the matching change in the other branch.
                If ctx.HistoricMode = True Then
                    ' CShort throws OverflowException for a bucket count above 32767. The counts
                    ' assigned below to the Short variables are narrowed implicitly under Option
                    ' Strict Off and throw the same way.
                    dim2Count = CShort(dimCount)
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "ETECHADV"
                        ' Rows whose Dimension2 is above the scenario's bucket count are skipped
                        ' before they reach getDataFrameIdxFromDims. Only etechadv filters its
                        ' rows this way; every other block writes each row its query returns.
                        If param.Dimension2 <= dimCount Then
                            ' the scenario has all dimension buckets
                            '-------------------------------------
                            For region = 1 To Commons.NR
                                ' Each row is copied to every region and every year. With 3
                                ' regions and 5 years, one row writes 15 cells, all in the same
                                ' Dimension2 slot.
                                For year = ctx.FirstYear To ctx.LastYear
                                    ' Arguments come as position and count pairs: the year with
                                    ' Commons.FirstYear, the region with Commons.NR, Dimension2
                                    ' with dim2Count, and then a fixed 0 and 1.
                                    etechadv(Commons.getDataFrameIdxFromDims(year,  _
                                        Commons.FirstYear, region, Commons.NR,  _
                                        param.Dimension2, dim2Count, 0, 1)) =  _
                                        CSng(param.Value)
                                Next year
                            Next region
                        End If
                    Next param

                    ' dim1Count and dim2Count are shared by all blocks, so each block reloads the
                    ' count from its own variable before its loop. Moving a block or dropping such
                    ' a line leaves it indexing with the previous variable's count.
                    dim2Count = ctx.GetDimension(ctx.GetVariable("gdsbudgetconv").Dimensions(2)).Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "GDSBUDGETCONV"
                        ' the scenario has all dimension buckets
                        '-------------------------------------
                        For region = 1 To Commons.NR
                            ' Unlike etechadv, this block has no Dimension2 check, so every
                            ' matching row is written to all regions and years.
                            For year = ctx.FirstYear To ctx.LastYear
                                ' Rows sharing a Dimension2 write the same cells. The query has no
                                ' ordering, so the value that remains is whichever of those rows
                                ' the database returns last.
                                gdsbudgetconv(Commons.getDataFrameIdxFromDims(year,  _
                                    Commons.FirstYear, region, Commons.NR,  _
                                    param.Dimension2, dim2Count, 0, 1)) =  _
                                    CSng(param.Value)
                            Next year
                        Next region
                    Next param

                    ' dim2Count is shared, so gdsbudgetprotec needs this reload even though it has
                    ' the same layout as gdsbudgetconv. If gdsbudgetconv's second dimension had 6
                    ' buckets and this one 4, this line turns 6 into 4 before any protec row is
                    ' indexed.
                    dim2Count = ctx.GetDimension(ctx.GetVariable("gdsbudgetprotec").Dimensions(2)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "GDSBUDGETPROTEC"
                        ' the scenario has all dimension buckets
                        '-------------------------------------
                        For region = 1 To Commons.NR
                            ' Each pass of the region loop repeats this year loop with the same
                            ' value. With NR 3 and a 2015 to 2020 range, one GDSBUDGETPROTEC row
                            ' is stored 3 times 6, that is 18 times.
                            For year = ctx.FirstYear To ctx.LastYear
                                ' The year is paired with Commons.FirstYear as its base, while the
                                ' loop bounds and the frame's Create call use ctx.FirstYear. These
                                ' are two separate values, and both feed the cell a row reaches.
                                gdsbudgetprotec(Commons.getDataFrameIdxFromDims(year,  _
                                    Commons.FirstYear, region, Commons.NR,  _
                                    param.Dimension2, dim2Count, 0, 1)) =  _
                                    CSng(param.Value)
                            Next year
                        Next region
                    Next param

                    ' The frames from here have no region loop. The row's Dimension takes the
                    ' second position with dim1Count as its size, and the value repeats across all
                    ' years. This name is queried in lower case while most are upper case; it is
                    ' matched as written.
                    dim1Count = ctx.GetDimension(ctx.GetVariable("govriskweight").Dimensions(1)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "govriskweight"
                        ' With four years and a single row for Dimension 2, four cells get that
                        ' row's value. The other Dimension slots keep 0 unless rows of their own
                        ' exist.
                        For year = ctx.FirstYear To ctx.LastYear
                            ' CShort throws OverflowException for a Dimension above 32767. CSng
                            ' rounds Value to single precision, about seven significant digits, so
                            ' 0.1234567891 is stored as about 0.12345679.
                            govriskweight(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count,  _
                                0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    ' hdiedslemaxun starts six consecutive per-Dimension blocks. Each reads
                    ' dim1Count from Dimensions(1) of its own variable, because nothing here
                    ' requires those first dimensions to share a bucket count.
                    dim1Count = ctx.GetDimension(ctx.GetVariable("hdiedslemaxun").Dimensions(1)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "HDIEDSLEMAXUN"
                        ' Only etechadv guards a dimension before writing. Here any Dimension that
                        ' fits in a Short, including 0 or a negative value, reaches
                        ' getDataFrameIdxFromDims exactly as stored.
                        For year = ctx.FirstYear To ctx.LastYear
                            ' The row's Dimension is paired with dim1Count in the second position.
                            ' The third pair is fixed at 0 and 1, so a Dimension2 value on these
                            ' rows is never read.
                            hdiedslemaxun(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    ' Each For Each over a query runs its own database query when enumeration
                    ' starts. One pass through this branch therefore issues 33 queries, one per
                    ' frame, each filtered on a single ParameterName.
                    dim1Count = ctx.GetDimension(ctx.GetVariable("hdiedyrsmaxun").Dimensions(1)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "HDIEDYRSMAXUN"
                        ' Rows for different Dimensions do not touch each other's cells. With rows
                        ' for Dimension 1 and 3 and five years, ten cells are written and
                        ' Dimension 2 keeps its 0.
                        For year = ctx.FirstYear To ctx.LastYear
                            hdiedyrsmaxun(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    ' Per-Dimension blocks always take their count from Dimensions(1). Only the
                    ' region-wide and ictcyb blocks read Dimensions(2).
                    dim1Count = ctx.GetDimension(ctx.GetVariable("hdigdppcmaxun").Dimensions(1)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "HDIGDPPCMAXUN"
                        ' The max and min variants, hdigdppcmaxun here and hdigdppcminun next, are
                        ' filled from separate rows by separate filters. Nothing in this method
                        ' compares one with the other or checks their order.
                        For year = ctx.FirstYear To ctx.LastYear
                            hdigdppcmaxun(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("hdigdppcminun").Dimensions(1)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "HDIGDPPCMINUN"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' CSng(param.Value) is stored as is. No scaling, clamping or
                            ' defaulting is applied on the way into the frame, beyond the rounding
                            ' to single precision.
                            hdigdppcminun(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    ' A change to how hdi rows are indexed has to be repeated in six blocks here
                    ' and six in the default branch, twelve places in all, because each block is
                    ' written out separately.
                    dim1Count = ctx.GetDimension(ctx.GetVariable("hdilifemaxun").Dimensions(1)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "HDILIFEMAXUN"
                        For year = ctx.FirstYear To ctx.LastYear
                            hdilifemaxun(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("hdilifeminun").Dimensions(1)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "HDILIFEMINUN"
                        ' Each row in this block writes LastYear minus FirstYear plus one cells.
                        ' For a 2015 to 2050 range that is 36 cells per row.
                        For year = ctx.FirstYear To ctx.LastYear
                            hdilifeminun(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    ' As with govriskweight, this name and the next three are queried in lower
                    ' case exactly as written.
                    dim1Count = ctx.GetDimension(ctx.GetVariable("hllongvtystartage").Dimensions(1)).Buckets. _
                        Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "hllongvtystartage"
                        ' Only one branch runs per enumeration. Values from
                        ' GlobalParametersMultHist and GlobalParametersMult are therefore never
                        ' mixed in one frame, even for the same name and Dimension.
                        For year = ctx.FirstYear To ctx.LastYear
                            hllongvtystartage(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    ' Whether a lower-case filter such as this one matches upper-case values
                    ' depends on the comparison the database applies to ParameterName, since the
                    ' Where clause runs as part of the query.
                    dim1Count = ctx.GetDimension(ctx.GetVariable("hlmorbtomortgthport").Dimensions(1)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "hlmorbtomortgthport"
                        For year = ctx.FirstYear To ctx.LastYear
                            hlmorbtomortgthport(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    ' hlsmokingceiling and hlsmokingfloor are read from separate rows. No code
                    ' here checks that the ceiling is above the floor.
                    dim1Count = ctx.GetDimension(ctx.GetVariable("hlsmokingceiling").Dimensions(1)).Buckets. _
                        Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "hlsmokingceiling"
                        For year = ctx.FirstYear To ctx.LastYear
                            hlsmokingceiling(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("hlsmokingfloor").Dimensions(1)).Buckets. _
                        Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "hlsmokingfloor"
                        For year = ctx.FirstYear To ctx.LastYear
                            hlsmokingfloor(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    ' Both counts must be set here. Until now dim2Count still holds the count
                    ' taken from gdsbudgetprotec.
                    dim1Count = ctx.GetDimension(ctx.GetVariable("ictcybevcost").Dimensions(1)).Buckets.Count
                    ' Dimensions(2) of ictcybevcost sizes the Dimension2 slot, and the count read
                    ' just above sizes the Dimension slot. A row's two keys therefore land in two
                    ' different positions of the same call.
                    dim2Count = ctx.GetDimension(ctx.GetVariable("ictcybevcost").Dimensions(2)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "ICTCYBEVCOST"
                        ' The row fixes both Dimension and Dimension2, so one row fills a single
                        ' cell per year and nothing is spread over regions.
                        For year = ctx.FirstYear To ctx.LastYear
                            ' CShort is applied to both Dimension and Dimension2 here, while the
                            ' region-wide blocks pass Dimension2 without it. With Dimension 2,
                            ' Dimension2 3 and five years, one row writes exactly the five year
                            ' cells at that pair.
                            ictcybevcost(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, CShort(param.Dimension2), dim2Count, 0, 1)) =  _
                                CSng(param.Value)
                        Next year
                    Next param

                    ' Same layout as ictcybevcost, but both counts are read again from this
                    ' variable rather than reused.
                    dim1Count = ctx.GetDimension(ctx.GetVariable("ictcybevprob").Dimensions(1)). _
                        Buckets.Count
                    ' ictcybevprob's second dimension is read on its own. If it had 4 buckets
                    ' while ictcybevcost had 6, reusing the earlier count would index this frame
                    ' with 6.
                    dim2Count = ctx.GetDimension(ctx.GetVariable("ictcybevprob").Dimensions(2)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "ICTCYBEVPROB"
                        ' Two rows that differ only in Dimension2 land in different cells. Two
                        ' rows that match on both keys write the same cells for every year, and
                        ' whichever is enumerated later remains.
                        For year = ctx.FirstYear To ctx.LastYear
                            ictcybevprob(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, CShort(param.Dimension2), dim2Count, 0, 1)) =  _
                                CSng(param.Value)
                        Next year
                    Next param

                    ' The infraind blocks go back to the per-Dimension layout. dim2Count, still
                    ' holding the ictcybevprob count, goes unused until the infrainv blocks
                    ' replace it.
                    dim1Count = ctx.GetDimension(ctx.GetVariable("infraindeleccompwt").Dimensions(1)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "INFRAINDELECCOMPWT"
                        ' If the table has no rows for this name, the loop body never runs and the
                        ' whole frame stays at 0. Nothing here raises an error or otherwise
                        ' reports the gap.
                        For year = ctx.FirstYear To ctx.LastYear
                            infraindeleccompwt(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("infraindictcompwt").Dimensions(1)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "INFRAINDICTCOMPWT"
                        ' Each infraind frame is complete once its own For Each ends; later blocks
                        ' write only to their own frames and never revisit this one.
                        For year = ctx.FirstYear To ctx.LastYear
                            infraindictcompwt(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("infraindictzcompwt").Dimensions(1)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "INFRAINDICTZCOMPWT"
                        ' A Dimension larger than dim1Count is not filtered out here. Whatever
                        ' getDataFrameIdxFromDims returns for it is used directly as the index
                        ' into the frame.
                        For year = ctx.FirstYear To ctx.LastYear
                            infraindictzcompwt(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("infraindtradcompwt").Dimensions(1)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "INFRAINDTRADCOMPWT"
                        ' The per-year write repeats for every year of the ctx range. A single
                        ' INFRAINDTRADCOMPWT row therefore gives a constant series across the
                        ' whole scenario.
                        For year = ctx.FirstYear To ctx.LastYear
                            infraindtradcompwt(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("infraindtrancompwt").Dimensions(1)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "INFRAINDTRANCOMPWT"
                        ' The year loop sits inside the row loop, so rows are handled one at a
                        ' time. Each row finishes all its years before the next row is fetched
                        ' from the query.
                        For year = ctx.FirstYear To ctx.LastYear
                            infraindtrancompwt(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("infraindwatsancompwt").Dimensions(1)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "INFRAINDWATSANCOMPWT"
                        ' infraindwatsancompwt ends the infraind group. After it, dim1Count holds
                        ' the count for this frame until lke reloads it.
                        For year = ctx.FirstYear To ctx.LastYear
                            infraindwatsancompwt(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    ' Region-wide like gdsbudgetconv: one row is copied to every region and year
                    ' in its Dimension2 slot, with no bound check.
                    dim2Count = ctx.GetDimension(ctx.GetVariable("infrainvmaintpubshrm").Dimensions(2)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "INFRAINVMAINTPUBSHRM"
                        ' Region positions run from 1 to Commons.NR and are paired with Commons.NR
                        ' as their size, the same bounds the other region-wide blocks use.
                        For region = 1 To Commons.NR
                            For year = ctx.FirstYear To ctx.LastYear
                                infrainvmaintpubshrm(Commons.getDataFrameIdxFromDims(year,  _
                                    Commons.FirstYear, region, Commons.NR,  _
                                    param.Dimension2, dim2Count, 0, 1)) =  _
                                    CSng(param.Value)
                            Next year
                        Next region
                    Next param

                    ' infrainvnewpubshrm reads its own Dimensions(2) count even though it directly
                    ' follows infrainvmaintpubshrm with the same shape.
                    dim2Count = ctx.GetDimension(ctx.GetVariable("infrainvnewpubshrm").Dimensions(2)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "INFRAINVNEWPUBSHRM"
                        For region = 1 To Commons.NR
                            ' For NR 2 and a three-year range, one INFRAINVNEWPUBSHRM row fills
                            ' six cells, all in that row's Dimension2 slot.
                            For year = ctx.FirstYear To ctx.LastYear
                                infrainvnewpubshrm(Commons.getDataFrameIdxFromDims(year,  _
                                    Commons.FirstYear, region, Commons.NR,  _
                                    param.Dimension2, dim2Count, 0, 1)) =  _
                                    CSng(param.Value)
                            Next year
                        Next region
                    Next param

                    ' From here on the blocks use only dim1Count. dim2Count is left as set by the
                    ' last two-dimension block and is not read by these loops.
                    dim1Count = ctx.GetDimension(ctx.GetVariable("lke").Dimensions(1)).Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "LKE"
                        ' lke starts the final run of per-Dimension blocks in this branch, broken
                        ' only by mfpeconints. Each of them reads dim1Count again before its loop.
                        For year = ctx.FirstYear To ctx.LastYear
                            lke(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("lks").Dimensions(1)).Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "LKS"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' Only Dimension and Value are taken from each LKS row; other columns
                            ' of the row are not read anywhere in this block.
                            lks(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("mfpleadr").Dimensions(1)).Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "MFPLEADR"
                        ' A row with an out-of-range Value type conversion makes CSng throw, and
                        ' the exception leaves doEnumerate before any frame has been yielded, with
                        ' the context disposed by the Using block.
                        For year = ctx.FirstYear To ctx.LastYear
                            mfpleadr(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    ' mfpeconints is filled here, between mfpleadr and rdi, but yielded last. Fill
                    ' order and yield order are independent because every frame is complete before
                    ' the first Yield.
                    dim2Count = ctx.GetDimension(ctx.GetVariable("mfpeconints").Dimensions(2)). _
                        Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "mfpeconints"
                        ' Rows sharing a Dimension2 overwrite each other across all regions and
                        ' years, as in the other region-wide blocks.
                        For region = 1 To Commons.NR
                            ' The loop passes param.Dimension2 with the count just read from
                            ' mfpeconints's own variable. dim1Count, left from mfpleadr, plays no
                            ' part here.
                            For year = ctx.FirstYear To ctx.LastYear
                                mfpeconints(Commons.getDataFrameIdxFromDims(year,  _
                                    Commons.FirstYear, region, Commons.NR,  _
                                    param.Dimension2, dim2Count, 0, 1)) =  _
                                    CSng(param.Value)
                            Next year
                        Next region
                    Next param

                    ' rdi follows mfpeconints, which changed only dim2Count. The reload on this
                    ' line is what replaces the mfpleadr value still held in dim1Count.
                    dim1Count = ctx.GetDimension(ctx.GetVariable("rdi").Dimensions(1)).Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "RDI"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' The same (Dimension, year) cell can be written by several RDI rows.
                            ' Only the last one enumerated survives, and no total or average is
                            ' kept.
                            rdi(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("rdinr").Dimensions(1)).Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "RDINR"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' rdinr is filled from rows named RDINR only. Rows named RDI are
                            ' matched by the previous filter and do not reach this frame, since
                            ' equality is used rather than a prefix test.
                            rdinr(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("techconv").Dimensions(1)).Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "TECHCONV"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' The index arguments for TECHCONV match those of every other
                            ' per-Dimension block; only the frame and the count source differ.
                            techconv(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("wpwghtpow").Dimensions(1)).Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "WPWGHTPOW"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' With Dimension 4 and a range of 2020 to 2022, three cells of
                            ' wpwghtpow get the row's value, one for each of 2020, 2021 and 2022.
                            wpwghtpow(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("xwbsectar").Dimensions(1)).Buckets.Count
                    ' historic
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMultHist Where g.ParameterName _
                         = "XWBSECTAR"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' xwbsectar is the last block of the historic branch. Once its loop
                            ' ends, control goes straight to the first Yield after End If.
                            xwbsectar(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension),  _
                                dim1Count, 0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                Else
                    ' The default branch starts from the same dimCount read above, so both
                    ' branches size etechadv identically.
                    dim2Count = CShort(dimCount)
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where g.ParameterName = "ETECHADV"
                        ' Same filter as in the historic branch: rows above the scenario's bucket
                        ' count are skipped for etechadv only.
                        If param.Dimension2 <= dimCount Then
                            ' the scenario has all dimension buckets
                            '-------------------------------------
                            For region = 1 To Commons.NR
                                ' The guard above checks only an upper bound, so a row with
                                ' Dimension2 of 0 or below still reaches the index call in this
                                ' branch as well.
                                For year = ctx.FirstYear To ctx.LastYear
                                    ' The arguments are the same as in the historic branch. For a
                                    ' given scenario, one etechadv row from either table lands in
                                    ' the same cells.
                                    etechadv(Commons.getDataFrameIdxFromDims(year,  _
                                        Commons.FirstYear, region, Commons.NR,  _
                                        param.Dimension2, dim2Count, 0, 1)) =  _
                                        CSng(param.Value)
                                Next year
                            Next region
                        End If
                    Next param

                    ' Reloaded from gdsbudgetconv's own variable, as in the historic branch,
                    ' because dim2Count still holds the etechadv count.
                    dim2Count = ctx.GetDimension(ctx.GetVariable("gdsbudgetconv").Dimensions(2)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where g.ParameterName = "GDSBUDGETCONV"
                        ' the scenario has all dimension buckets
                        '-------------------------------------
                        For region = 1 To Commons.NR
                            ' No Dimension2 check here; every matching row is written to all
                            ' regions and years, and a later row with the same Dimension2 replaces
                            ' an earlier one.
                            For year = ctx.FirstYear To ctx.LastYear
                                ' gdsbudgetconv in this branch reads GlobalParametersMult. A row
                                ' present only in the Hist table has no effect when HistoricMode
                                ' is False.
                                gdsbudgetconv(Commons.getDataFrameIdxFromDims(year,  _
                                    Commons.FirstYear, region, Commons.NR,  _
                                    param.Dimension2, dim2Count, 0, 1)) =  _
                                    CSng(param.Value)
                            Next year
                        Next region
                    Next param

                    ' Same reload as in the historic branch. Without it, gdsbudgetprotec would be
                    ' indexed with the gdsbudgetconv count.
                    dim2Count = ctx.GetDimension(ctx.GetVariable("gdsbudgetprotec").Dimensions(2)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where g.ParameterName =  _
                        "GDSBUDGETPROTEC"
                        ' the scenario has all dimension buckets
                        '-------------------------------------
                        For region = 1 To Commons.NR
                            For year = ctx.FirstYear To ctx.LastYear
                                ' With NR 3 and four years, one GDSBUDGETPROTEC row fills 12 cells
                                ' in its Dimension2 slot.
                                gdsbudgetprotec(Commons.getDataFrameIdxFromDims(year,  _
                                    Commons.FirstYear, region, Commons.NR,  _
                                    param.Dimension2, dim2Count, 0, 1)) =  _
                                    CSng(param.Value)
                            Next year
                        Next region
                    Next param

                    ' Per-Dimension frames from here use the row's Dimension in the second
                    ' position, sized by dim1Count, and repeat the value across all years.
                    dim1Count = ctx.GetDimension(ctx.GetVariable("govriskweight").Dimensions(1)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "govriskweight"
                        ' A Dimension above 32767 makes CShort throw, and Value is rounded to
                        ' single precision by CSng.
                        For year = ctx.FirstYear To ctx.LastYear
                            ' The index layout here matches the historic govriskweight block. Only
                            ' the table in the query differs.
                            govriskweight(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count,  _
                                0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("hdiedslemaxun").Dimensions(1)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "HDIEDSLEMAXUN"
                        ' If HDIEDSLEMAXUN has no rows in GlobalParametersMult, this frame is
                        ' yielded as all zeros even when the Hist table has rows for it.
                        For year = ctx.FirstYear To ctx.LastYear
                            hdiedslemaxun(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count,  _
                                0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("hdiedyrsmaxun").Dimensions(1)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "HDIEDYRSMAXUN"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' Dimension is paired with dim1Count and the Dimension2 pair is fixed
                            ' at 0 and 1, the same three pairs as in the historic block for this
                            ' frame.
                            hdiedyrsmaxun(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count,  _
                                0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("hdigdppcmaxun").Dimensions(1)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "HDIGDPPCMAXUN"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' Each row writes one Dimension slot for every year. With rows for
                            ' Dimension 1 and 2 over three years, six cells are set.
                            hdigdppcmaxun(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count,  _
                                0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("hdigdppcminun").Dimensions(1)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "HDIGDPPCMINUN"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' A change to the arguments of this call has to be mirrored in the
                            ' historic hdigdppcminun block, or the two modes will store rows in
                            ' different cells.
                            hdigdppcminun(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count,  _
                                0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("hdilifemaxun").Dimensions(1)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "HDILIFEMAXUN"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' hdilifemaxun is read from its own rows. hdilifeminun, filled next,
                            ' gets no values from this block.
                            hdilifemaxun(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count,  _
                                0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("hdilifeminun").Dimensions(1)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "HDILIFEMINUN"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' The loop stores CSng(param.Value) for every year without checking
                            ' the year against anything in the row, because these rows carry no
                            ' year.
                            hdilifeminun(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count,  _
                                0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    ' This name and the next three are queried in lower case exactly as written,
                    ' matching the historic branch.
                    dim1Count = ctx.GetDimension(ctx.GetVariable("hllongvtystartage").Dimensions(1)).Buckets. _
                        Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "hllongvtystartage"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' hllongvtystartage is the first of the four lower-case filters in
                            ' this branch. They are the same four as in the historic branch.
                            hllongvtystartage(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count,  _
                                0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("hlmorbtomortgthport").Dimensions(1)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "hlmorbtomortgthport"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' With no rows for this name, nothing is written and the frame keeps
                            ' the 0 it was created with.
                            hlmorbtomortgthport(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count,  _
                                0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("hlsmokingceiling").Dimensions(1)).Buckets. _
                        Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "hlsmokingceiling"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' The ceiling value is stored as read. No code here relates it to
                            ' hlsmokingfloor, filled next.
                            hlsmokingceiling(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count,  _
                                0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("hlsmokingfloor").Dimensions(1)).Buckets. _
                        Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "hlsmokingfloor"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' hlsmokingfloor ends the hl group. dim1Count is replaced right after
                            ' by the ictcybevcost count.
                            hlsmokingfloor(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count,  _
                                0, 1, 0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    ' Both counts must be set here because dim2Count still holds the
                    ' gdsbudgetprotec count.
                    dim1Count = ctx.GetDimension(ctx.GetVariable("ictcybevcost").Dimensions(1)).Buckets.Count
                    ' The second count for ictcybevcost comes from Dimensions(2), as in the
                    ' historic branch.
                    dim2Count = ctx.GetDimension(ctx.GetVariable("ictcybevcost").Dimensions(2)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "ICTCYBEVCOST"
                        ' One row fills a single cell per year, fixed by both Dimension and
                        ' Dimension2.
                        For year = ctx.FirstYear To ctx.LastYear
                            ' With Dimension 1, Dimension2 2 and a five-year range, one row fills
                            ' five cells, all at the pair (1, 2).
                            ictcybevcost(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count,  _
                                CShort(param.Dimension2), dim2Count, 0, 1)) =  _
                                CSng(param.Value)
                        Next year
                    Next param

                    ' Counts are read again from ictcybevprob rather than reused from
                    ' ictcybevcost.
                    dim1Count = ctx.GetDimension(ctx.GetVariable("ictcybevprob").Dimensions(1)).Buckets.Count
                    ' If this frame's second dimension had fewer buckets than ictcybevcost's, the
                    ' two frames would be indexed with different sizes for the same Dimension2.
                    dim2Count = ctx.GetDimension(ctx.GetVariable("ictcybevprob").Dimensions(2)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "ICTCYBEVPROB"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' Rows matching on both Dimension and Dimension2 overwrite each other.
                            ' Rows that differ in either key fill separate cells.
                            ictcybevprob(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count,  _
                                CShort(param.Dimension2), dim2Count, 0, 1)) =  _
                                CSng(param.Value)
                        Next year
                    Next param

                    ' The infraind blocks go back to using only dim1Count. dim2Count keeps the
                    ' ictcybevprob count until the infrainv blocks replace it.
                    dim1Count = ctx.GetDimension(ctx.GetVariable("infraindeleccompwt").Dimensions(1)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "INFRAINDELECCOMPWT"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' Each INFRAINDELECCOMPWT row gives one Dimension slot a constant
                            ' value across all years.
                            infraindeleccompwt(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count, 0, 1,  _
                                0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("infraindictcompwt").Dimensions(1)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "INFRAINDICTCOMPWT"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' The index call is identical in shape to the historic
                            ' infraindictcompwt block.
                            infraindictcompwt(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count, 0, 1,  _
                                0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("infraindictzcompwt").Dimensions(1)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "INFRAINDICTZCOMPWT"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' infraindictzcompwt is queried separately from infraindictcompwt.
                            ' Equality on ParameterName keeps their rows apart.
                            infraindictzcompwt(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count, 0, 1,  _
                                0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("infraindtradcompwt").Dimensions(1)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "INFRAINDTRADCOMPWT"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' A Dimension above dim1Count reaches the index call unchecked, as in
                            ' the historic branch.
                            infraindtradcompwt(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count, 0, 1,  _
                                0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("infraindtrancompwt").Dimensions(1)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "INFRAINDTRANCOMPWT"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' Rows are written in the order the query returns them, and that order
                            ' is not fixed because the query has no Order By.
                            infraindtrancompwt(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count, 0, 1,  _
                                0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("infraindwatsancompwt").Dimensions(1)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "INFRAINDWATSANCOMPWT"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' infraindwatsancompwt is the last infraind block. The infrainv blocks
                            ' after it switch back to region-wide indexing.
                            infraindwatsancompwt(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count, 0, 1,  _
                                0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    ' Region-wide again: one row is copied to every region and year in its
                    ' Dimension2 slot.
                    dim2Count = ctx.GetDimension(ctx.GetVariable("infrainvmaintpubshrm").Dimensions(2)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "INFRAINVMAINTPUBSHRM"
                        For region = 1 To Commons.NR
                            For year = ctx.FirstYear To ctx.LastYear
                                ' Each row fills every region and year in its Dimension2 slot.
                                ' With NR 4 and two years, that is eight cells.
                                infrainvmaintpubshrm(Commons.getDataFrameIdxFromDims(year,  _
                                    Commons.FirstYear, region, Commons.NR,  _
                                    param.Dimension2, dim2Count, 0, 1)) =  _
                                    CSng(param.Value)
                            Next year
                        Next region
                    Next param

                    dim2Count = ctx.GetDimension(ctx.GetVariable("infrainvnewpubshrm").Dimensions(2)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "INFRAINVNEWPUBSHRM"
                        For region = 1 To Commons.NR
                            For year = ctx.FirstYear To ctx.LastYear
                                ' The layout is the same as infrainvmaintpubshrm, with the count
                                ' read from this frame's own variable.
                                infrainvnewpubshrm(Commons.getDataFrameIdxFromDims(year,  _
                                    Commons.FirstYear, region, Commons.NR,  _
                                    param.Dimension2, dim2Count, 0, 1)) =  _
                                    CSng(param.Value)
                            Next year
                        Next region
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("lke").Dimensions(1)).Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "LKE"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' lke reads dim1Count again. The last per-Dimension block before it,
                            ' infraindwatsancompwt, left its own count there.
                            lke(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count, 0, 1,  _
                                0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("lks").Dimensions(1)).Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "LKS"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' Only Dimension and Value from each LKS row decide the cells and the
                            ' value stored.
                            lks(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count, 0, 1,  _
                                0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("mfpleadr").Dimensions(1)).Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "MFPLEADR"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' mfpleadr is the last per-Dimension block before mfpeconints, which
                            ' touches only dim2Count.
                            mfpleadr(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count, 0, 1,  _
                                0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    ' Filled here but yielded last, as in the historic branch.
                    dim2Count = ctx.GetDimension(ctx.GetVariable("mfpeconints").Dimensions(2)). _
                        Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "mfpeconints"
                        ' With 3 regions and 5 years, each row writes 15 cells in one Dimension2
                        ' slot.
                        For region = 1 To Commons.NR
                            For year = ctx.FirstYear To ctx.LastYear
                                ' The arguments here match those of the historic mfpeconints
                                ' block: year with Commons.FirstYear, region with Commons.NR,
                                ' Dimension2 with dim2Count, then 0 and 1.
                                mfpeconints(Commons.getDataFrameIdxFromDims(year,  _
                                    Commons.FirstYear, region, Commons.NR,  _
                                    param.Dimension2, dim2Count, 0, 1)) =  _
                                    CSng(param.Value)
                            Next year
                        Next region
                    Next param

                    ' This reload replaces the mfpleadr count, which mfpeconints left untouched in
                    ' dim1Count.
                    dim1Count = ctx.GetDimension(ctx.GetVariable("rdi").Dimensions(1)).Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "RDI"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' Several RDI rows with the same Dimension leave only the last one
                            ' enumerated; nothing is summed or averaged.
                            rdi(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count, 0, 1,  _
                                0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("rdinr").Dimensions(1)).Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "RDINR"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' RDINR rows are matched exactly, so RDI rows never reach this frame.
                            rdinr(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count, 0, 1,  _
                                0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("techconv").Dimensions(1)).Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "TECHCONV"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' techconv uses the per-Dimension layout, with dim1Count from
                            ' Dimensions(1) of its own variable.
                            techconv(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count, 0, 1,  _
                                0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("wpwghtpow").Dimensions(1)).Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "WPWGHTPOW"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' With Dimension 4 and years 2020 to 2022, three cells receive the
                            ' row's value.
                            wpwghtpow(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count, 0, 1,  _
                                0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                    dim1Count = ctx.GetDimension(ctx.GetVariable("xwbsectar").Dimensions(1)).Buckets.Count
                    ' default
                    '-----------------------------
                    For Each param In From g In db.GlobalParametersMult Where  _
                        g.ParameterName = "XWBSECTAR"
                        For year = ctx.FirstYear To ctx.LastYear
                            ' xwbsectar is the last block of the default branch. After it, control
                            ' leaves the If and reaches the first Yield.
                            xwbsectar(Commons.getDataFrameIdxFromDims(year,  _
                                Commons.FirstYear, CShort(param.Dimension), dim1Count, 0, 1,  _
                                0, 1)) = CSng(param.Value)
                        Next year
                    Next param

                End If

                ' Consumers receive the frames in this fixed order. Reordering these lines changes
                ' what a caller pairing frames by position sees, but has no effect on the values.
                Yield etechadv
                ' The second frame in the sequence, region-wide by Dimension2 with no bound check.
                Yield gdsbudgetconv
                ' The third frame, with the same shape as gdsbudgetconv.
                Yield gdsbudgetprotec
                ' The first per-Dimension frame yielded, fourth in the sequence.
                Yield govriskweight
                Yield hdiedslemaxun
                Yield hdiedyrsmaxun
                Yield hdigdppcmaxun
                Yield hdigdppcminun
                Yield hdilifemaxun
                Yield hdilifeminun
                ' The hl frames follow the six hdi frames, in the same order as their fill blocks.
                Yield hllongvtystartage
                Yield hlmorbtomortgthport
                Yield hlsmokingceiling
                Yield hlsmokingfloor
                ' The two frames keyed by both Dimension and Dimension2 come next, fifteenth and
                ' sixteenth in the sequence.
                Yield ictcybevcost
                Yield ictcybevprob
                ' The six infraind frames follow in fill order.
                Yield infraindeleccompwt
                Yield infraindictcompwt
                Yield infraindictzcompwt
                Yield infraindtradcompwt
                Yield infraindtrancompwt
                Yield infraindwatsancompwt
                ' The two infrainv frames are region-wide, like the first three frames.
                Yield infrainvmaintpubshrm
                Yield infrainvnewpubshrm
                ' The remaining per-Dimension frames come next. mfpeconints, filled among them, is
                ' held back until the end.
                Yield lke
                Yield lks
                Yield mfpleadr
                Yield rdi
                Yield rdinr
                Yield techconv
                Yield wpwghtpow
                ' xwbsectar is the thirty-second frame. Only mfpeconints follows it.
                Yield xwbsectar
                ' After this frame MoveNext returns False, and leaving the Using block disposes
                ' the context.
                Yield mfpeconints
            End Using
        End Function

    End Class

End Module
