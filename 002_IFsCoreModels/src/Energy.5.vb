' Turns country-keyed energy series into per-region values for one requested series name.
' Regionalize first runs PreProcess on the rebuild context. It then picks a string-keyed cached
' dictionary and an optional clamp range for the name. Each key is mapped to a region id through
' cntx.Regionalization, and values are combined per region by a plain sum, by a CGDP-weighted
' mean, or by a formula specific to the series. The QE_* series either derive from reserve and
' production totals or repeat one QEHold entry for every bucket of dimension 1. The prodtf_*
' series also add to the rdm_* collections that the rdm_* series hand back, so an rdm_* result
' holds only what its prodtf_* partner has added.
Partial Public Module Energy

    Partial Public Class ENAggregator
        Inherits Commons.DefaultSumAggregator

        ''' <summary>
        ''' The returned keys are always region ids. In the joined branches, a region appears only
        ''' when at least one of its keys is present in every dictionary being joined, since each
        ''' Join clause is an inner join.
        ''' </summary>
        Public Overrides Function Regionalize(seriesName As String, cntx As IFs.Data.IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Integer, Single?))
            Dim source As IDictionary(Of String, Single?)
            Dim minLimit As Single
            Dim maxLimit As Single
            ' The cached dictionaries chosen below are read only after PreProcess(cntx) has run
            ' for this context on this call.
            PreProcess(cntx)
            ' weighted switches the final step from a regional sum to a CGDP-weighted mean.
            ' limited sends that result through Commons.ApplyLimits with minLimit and maxLimit,
            ' which stay unassigned for series that never set limited.
            Dim weighted As Boolean = False
            Dim limited As Boolean = False

            ' Only the source and the flags are chosen here, and the rdm_* cases return at once.
            ' The QE_*, prodtf_* and generic aggregations all happen after this Select.
            Select Case seriesName
                Case "GDPRPA"
                    source = cachedGDPRPA
                ' Clamp ranges differ by family: ENM and ENX use 0.001 to 1000, ENP_* 0.000000001
                ' to 1000, RESER_* and resor_* 0 to 10000, and the *max series 0 to 1000.
                Case "ENM"
                    source = cachedENM
                    minLimit = 0.001F
                    maxLimit = 1000
                    limited = True
                Case "ENX"
                    source = cachedENX
                    minLimit = 0.001F
                    maxLimit = 1000
                    limited = True
                Case "ENP_Oil"
                    source = cachedENPOil
                    minLimit = 0.000000001F
                    maxLimit = 1000
                    limited = True
                Case "ENP_Gas"
                    source = cachedENPGas
                    minLimit = 0.000000001F
                    maxLimit = 1000
                    limited = True
                Case "ENP_Coal"
                    source = cachedENPCoal
                    minLimit = 0.000000001F
                    maxLimit = 1000
                    limited = True
                Case "ENP_Hydro"
                    source = cachedENPHYD
                    minLimit = 0.000000001F
                    maxLimit = 1000
                    limited = True
                Case "ENP_Nuclear"
                    source = cachedENPNUC
                    minLimit = 0.000000001F
                    maxLimit = 1000
                    limited = True
                Case "ENP_OthRenew"
                    source = cachedENPOTHREN
                    minLimit = 0.000000001F
                    maxLimit = 1000
                    limited = True
                Case "RESER_Oil"
                    source = cachedRESOIL
                    minLimit = 0
                    maxLimit = 10000
                    limited = True
                Case "RESER_Gas"
                    source = cachedRESGAS
                    minLimit = 0
                    maxLimit = 10000
                    limited = True
                Case "RESER_Coal"
                    source = cachedRESCOAL
                    minLimit = 0
                    maxLimit = 10000
                    limited = True
                Case "RESER_Hydro"
                    source = cachedRESHYD
                    minLimit = 0
                    maxLimit = 10000
                    limited = True
                ' ENPRR series are averaged with CGDP weights rather than summed, then held within
                ' -0.1 to 0.5.
                Case "ENPRR_Oil"
                    source = cachedENPRROil
                    weighted = True
                    minLimit = -0.1F
                    maxLimit = 0.5F
                    limited = True
                Case "ENPRR_Gas"
                    source = cachedENPRRGas
                    weighted = True
                    minLimit = -0.1F
                    maxLimit = 0.5F
                    limited = True
                Case "ENPRR_Coal"
                    source = cachedENPRRCoal
                    weighted = True
                    minLimit = -0.1F
                    maxLimit = 0.5F
                    limited = True
                Case "ENPRR_Hydro"
                    source = cachedENPRRHyd
                    weighted = True
                    minLimit = -0.1F
                    maxLimit = 0.5F
                    limited = True
                Case "ENPRR_Nuclear"
                    source = cachedENPRRNuc
                    weighted = True
                    minLimit = -0.1F
                    maxLimit = 0.5F
                    limited = True
                Case "ENPRR_OthRenew"
                    source = cachedENPRRRen
                    weighted = True
                    minLimit = -0.1F
                    maxLimit = 0.5F
                    limited = True
                Case "resor_Oil"
                    source = cachedRESOROIL
                    minLimit = 0
                    maxLimit = 10000
                    limited = True
                Case "resor_Gas"
                    source = cachedRESORGAS
                    minLimit = 0
                    maxLimit = 10000
                    limited = True
                Case "resor_Coal"
                    source = cachedRESORCOAL
                    minLimit = 0
                    maxLimit = 10000
                    limited = True
                Case "resor_Hydro"
                    source = cachedRESHYD
                    minLimit = 0
                    maxLimit = 10000
                    limited = True
                Case "resor_OthRenew"
                    source = ResorRenew
                    minLimit = 0
                    maxLimit = 10000
                    limited = True
                ' These set neither weighted nor limited, so they end up as raw regional sums.
                Case "resoruncon_Oil"
                    source = cachedRESOROILUN
                Case "resoruncon_Gas"
                    source = cachedRESORGASUN
                Case "enpoilmax"
                    source = CENPOILMAX
                    minLimit = 0
                    maxLimit = 1000
                    limited = True
                Case "enpgasmax"
                    source = CENPGASMAX
                    minLimit = 0
                    maxLimit = 1000
                    limited = True
                Case "enpcoalmax"
                    source = CENPCOALMAX
                    minLimit = 0
                    maxLimit = 1000
                    limited = True
                ' enresunce is the only weighted series outside the ENPRR family; its mean is kept
                ' within 0 to 1.
                Case "enresunce"
                    source = CENRESUNCE
                    weighted = True
                    minLimit = 0
                    maxLimit = 1
                    limited = True
                ' For QE_Oil and QE_Gas the source is the reserves dictionary that is later joined
                ' with production. The QE_Coal and QE_Hydro branches never read the source set
                ' here.
                Case "QE_Oil"
                    source = cachedRESOIL
                Case "QE_Gas"
                    source = cachedRESGAS
                Case "QE_Coal"
                    source = cachedRESCOAL
                Case "QE_Hydro"
                    source = cachedRESHYD
                ' These empty cases leave source unassigned; their branches below read only
                ' QEHold.
                Case "QE_Nuclear"
                Case "QE_Renew"
                Case "QEUNCON_Oil"
                Case "prodtf_Oil"
                    source = cachedRESOIL
                Case "prodtf_Gas"
                    source = cachedRESGAS
                Case "prodtf_Coal"
                    source = cachedRESCOAL
                Case "prodtf_Hydro"
                    source = cachedRESHYD
                ' Each rdm_* collection is returned as it stands, holding whatever the matching
                ' prodtf_* branch has added to it.
                Case "rdm_Oil"
                    Return rdm_Oil
                Case "rdm_Gas"
                    Return rdm_Gas
                Case "rdm_Coal"
                    Return rdm_Coal
                Case "rdm_Hydro"
                    Return rdm_Hyd
                ' Any other name, QE_OthRenew included, gets Nothing for every regionalized key. A
                ' LINQ Sum over only Nothing values is 0, so an unknown series yields 0 for every
                ' region id in cntx.Regionalization.
                Case Else
                    source = New Dictionary(Of String, Single?)
                    For Each regionKey In cntx.Regionalization.Keys
                        source.Add(regionKey, Nothing)
                    Next
            End Select

            If seriesName = "QE_Oil" Then
                Dim values As New Dictionary(Of Integer, Single?)
                ' Reserves (source) and oil production are joined per key and then mapped to
                ' region ids. TotalVal and TotalENP are the regional sums, and Nothing entries add
                ' nothing to them.
                For Each grp In From c In (From s In source Join e In cachedENPOil On s.Key Equals e.Key)
                                Join r In cntx.Regionalization On c.s.Key Equals r.Key
                                Group c.s.Value, ENP = c.e.Value By RegionId = r.Value Into Data = Group, TotalVal = Sum(Value), TotalENP = Sum(ENP)
                    ' A region with neither reserves nor production takes the full 53 off
                    ' QEHold(1).
                    If grp.TotalVal = 0 AndAlso grp.TotalENP = 0 Then
                        values.Add(grp.RegionId, QEHold(1) - 53)
                    Else
                        ' The term set against 53 is 10 × reserves / (production × 15). For
                        ' example, reserves 60 and production 2 give 600 / 30 = 20. Because the
                        ' divisor is wrapped in AMAX with 0.0001, a region with reserves but zero
                        ' production also reaches this line.
                        values.Add(grp.RegionId, QEHold(1) - Commons.Amin(53, 10 * grp.TotalVal / (Commons.AMAX(grp.TotalENP, 0.0001F) * 15)))
                    End If
                    ' Whichever formula produced it, each region's value then passes through
                    ' ApplyLimits with 0.01 and 1000.
                    values(grp.RegionId) = Commons.ApplyLimits(values(grp.RegionId), 0.01F, 1000)
                Next
                Return values
            ElseIf seriesName = "QE_Gas" Then
                Dim values As New Dictionary(Of Integer, Single?)
                For Each grp In From c In (From s In source Join e In cachedENPGas On s.Key Equals e.Key)
                                Join r In cntx.Regionalization On c.s.Key Equals r.Key
                                Group c.s.Value, ENP = c.e.Value By RegionId = r.Value Into Data = Group, TotalVal = Sum(Value), TotalENP = Sum(ENP)
                    ' Unlike the oil branch, any region with zero gas production takes the 53
                    ' offset, whether or not it has reserves. This keeps a zero divisor out of the
                    ' next formula.
                    If grp.TotalENP = 0 Then
                        values.Add(grp.RegionId, QEHold(2) - 53)
                    Else
                        values.Add(grp.RegionId, QEHold(2) - Commons.Amin(53, 10 * grp.TotalVal / (grp.TotalENP * 15)))
                    End If
                    values(grp.RegionId) = Commons.ApplyLimits(values(grp.RegionId), 0.01F, 1000)
                Next
                Return values
            ElseIf seriesName = "QE_Coal" Then
                Dim values As New Dictionary(Of Integer, Single?)
                ' QE_Coal, QE_Hydro, QE_Nuclear, QE_OthRenew/QE_Renew and QEUNCON_Oil ignore
                ' source and the joins. Each bucket key of dimension 1 gets the same QEHold entry,
                ' indices 3 to 7 in that order. cntx must also implement IContext, or the CType
                ' throws.
                For Each bucket In CType(cntx, IFs.Data.IContext).GetDimension(1).Buckets
                    values.Add(bucket.Key, QEHold(3))
                Next
                Return values
            ElseIf seriesName = "QE_Hydro" Then
                Dim values As New Dictionary(Of Integer, Single?)
                For Each bucket In CType(cntx, IFs.Data.IContext).GetDimension(1).Buckets
                    values.Add(bucket.Key, QEHold(4))
                Next
                Return values
            ElseIf seriesName = "QE_Nuclear" Then
                Dim values As New Dictionary(Of Integer, Single?)
                For Each bucket In CType(cntx, IFs.Data.IContext).GetDimension(1).Buckets
                    values.Add(bucket.Key, QEHold(5))
                Next
                Return values
            ElseIf seriesName = "QE_OthRenew" OrElse seriesName = "QE_Renew" Then
                ' QE_OthRenew arrives here through Case Else and QE_Renew through its empty case;
                ' both share QEHold(6).
                Dim values As New Dictionary(Of Integer, Single?)
                For Each bucket In CType(cntx, IFs.Data.IContext).GetDimension(1).Buckets
                    values.Add(bucket.Key, QEHold(6))
                Next
                Return values
            ElseIf seriesName = "QEUNCON_Oil" Then
                Dim values As New Dictionary(Of Integer, Single?)
                For Each bucket In CType(cntx, IFs.Data.IContext).GetDimension(1).Buckets
                    values.Add(bucket.Key, QEHold(7))
                Next
                Return values
            Else
                ' Each prodtf_* branch computes a per-region reserves-to-production ratio with a
                ' cap chosen per fuel. It also adds a derived entry for that region to the
                ' matching rdm_* collection.
                If seriesName = "prodtf_Oil" Then
                    Dim values As New Dictionary(Of Integer, Single?)
                    For Each grp In From c In (From s In source Join e In cachedENPOil On s.Key Equals e.Key)
                                    Join r In cntx.Regionalization On c.s.Key Equals r.Key
                                    Group c.s.Value, ENP = c.e.Value By RegionId = r.Value Into Data = Group, TotalVal = Sum(Value), TotalENP = Sum(ENP)
                        ' No reserves and no production gives a ratio of 1.
                        If grp.TotalVal = 0 AndAlso grp.TotalENP = 0 Then
                            values.Add(grp.RegionId, 1)
                        Else
                            ' As in QE_Oil, the AMAX with 0.0001 wraps the divisor, so zero
                            ' production with nonzero reserves is not split out here.
                            values.Add(grp.RegionId, Commons.Amin(15, grp.TotalVal / Commons.AMAX(grp.TotalENP, 0.0001F)))
                        End If
                        values(grp.RegionId) = Commons.ApplyLimits(values(grp.RegionId), 0, 500)
                        ' The rdm entry is 1 + 1.5 × ((ratio - 15) / 5), with AMAX(0, …) and
                        ' Amin(1, …) around the inner term, then ApplyLimits 0.5 to 5. For
                        ' example, a ratio of 15 gives (15 - 15) / 5 = 0, so the entry is 1. One
                        ' entry is added per region on each call.
                        rdm_Oil.Add(grp.RegionId, Commons.ApplyLimits(CSng(1 + 1.5 * Commons.Amin(1, Commons.AMAX(0, (values(grp.RegionId) - 15) / 5))), 0.5F, 5))
                    Next
                    Return values
                ElseIf seriesName = "prodtf_Gas" Then
                    Dim values As New Dictionary(Of Integer, Single?)
                    For Each grp In From c In (From s In source Join e In cachedENPGas On s.Key Equals e.Key)
                                    Join r In cntx.Regionalization On c.s.Key Equals r.Key
                                    Group c.s.Value, ENP = c.e.Value By RegionId = r.Value Into Data = Group, TotalVal = Sum(Value), TotalENP = Sum(ENP)
                        If grp.TotalVal = 0 AndAlso grp.TotalENP = 0 Then
                            values.Add(grp.RegionId, 1)
                        ElseIf grp.TotalENP = 0 Then
                            ' Gas with reserves but no production is set to 20. That gives (20 -
                            ' 15) / 5 = 1 and an rdm_Gas entry of 1 + 1.5 × 1 = 2.5.
                            values.Add(grp.RegionId, 20)
                        Else
                            values.Add(grp.RegionId, Commons.Amin(20, grp.TotalVal / grp.TotalENP))
                        End If
                        values(grp.RegionId) = Commons.ApplyLimits(values(grp.RegionId), 0, 500)
                        rdm_Gas.Add(grp.RegionId, Commons.ApplyLimits(CSng(1 + 1.5 * Commons.Amin(1, Commons.AMAX(0, (values(grp.RegionId) - 15) / 5))), 0.5F, 5))
                    Next
                    Return values
                ElseIf seriesName = "prodtf_Coal" Then
                    Dim values As New Dictionary(Of Integer, Single?)
                    For Each grp In From c In (From s In source Join e In cachedENPCoal On s.Key Equals e.Key)
                                    Join r In cntx.Regionalization On c.s.Key Equals r.Key
                                    Group c.s.Value, ENP = c.e.Value By RegionId = r.Value Into Data = Group, TotalVal = Sum(Value), TotalENP = Sum(ENP)
                        If grp.TotalVal = 0 AndAlso grp.TotalENP = 0 Then
                            values.Add(grp.RegionId, 1)
                        ElseIf grp.TotalENP = 0 Then
                            ' Coal with reserves but no production is set to 100, the same value
                            ' used below when the ratio exceeds 200.
                            values.Add(grp.RegionId, 100)
                        Else
                            values.Add(grp.RegionId, Commons.Amin(15, grp.TotalVal / grp.TotalENP))
                            ' This test uses the raw ratio rather than the value stored above, so
                            ' a ratio over 200 replaces the Amin(15, …) result with 100. For
                            ' example, reserves 450 and production 2 give 225, which is stored as
                            ' 100.
                            If grp.TotalVal / grp.TotalENP > 200 Then values(grp.RegionId) = 100
                        End If
                        values(grp.RegionId) = Commons.ApplyLimits(values(grp.RegionId), 0, 500)
                        rdm_Coal.Add(grp.RegionId, Commons.ApplyLimits(CSng(1 + 1.5 * Commons.Amin(1, Commons.AMAX(0, (values(grp.RegionId) - 15) / 5))), 0.5F, 5))
                    Next
                    Return values
                ElseIf seriesName = "prodtf_Hydro" Then
                    Dim values As New Dictionary(Of Integer, Single?)
                    For Each grp In From c In (From s In source Join e In cachedENPHYD On s.Key Equals e.Key)
                                    Join r In cntx.Regionalization On c.s.Key Equals r.Key
                                    Group c.s.Value, ENP = c.e.Value By RegionId = r.Value Into Data = Group, TotalVal = Sum(Value), TotalENP = Sum(ENP)
                        If grp.TotalVal = 0 AndAlso grp.TotalENP = 0 Then
                            values.Add(grp.RegionId, 1)
                        ElseIf grp.TotalENP = 0 Then
                            values.Add(grp.RegionId, 2)
                        Else
                            ' Hydro uses 2 both as its cap and as its no-production value. Its
                            ' rdm_Hyd formula measures the excess over 2 instead of 15.
                            values.Add(grp.RegionId, Commons.Amin(2, grp.TotalVal / grp.TotalENP))
                        End If
                        values(grp.RegionId) = Commons.ApplyLimits(values(grp.RegionId), 0, 500)
                        rdm_Hyd.Add(grp.RegionId, Commons.ApplyLimits(CSng(1 + 1.5 * Commons.Amin(1, Commons.AMAX(0, (values(grp.RegionId) - 2) / 5))), 0.5F, 5))
                    Next
                    Return values
                ElseIf Not weighted Then
                    If limited Then
                        ' TotalVal is the sum of the region's values. For example, keys holding 2
                        ' and 3 that map to region 7 give 5, which is then clamped to the series
                        ' range.
                        Return (From s In source
                                Join r In cntx.Regionalization On s.Key Equals r.Key
                                Group s.Value By RegionId = r.Value Into Data = Group, TotalVal = Sum(Value)).ToDictionary(Function(grp) grp.RegionId, Function(grp) Commons.ApplyLimits(grp.TotalVal, minLimit, maxLimit))
                    Else
                        ' GDPRPA, the resoruncon_* series and the Case Else fallthrough land here
                        ' and return unclamped sums.
                        Return (From s In source
                                Join r In cntx.Regionalization On s.Key Equals r.Key
                                Group s.Value By RegionId = r.Value Into Data = Group, TotalVal = Sum(Value)).ToDictionary(Function(grp) grp.RegionId, Function(grp) grp.TotalVal)
                    End If
                Else
                    If limited Then
                        ' Each key's value is multiplied by its CGDP weight, and the region's
                        ' result is the sum of value × weight divided by the summed weight. For
                        ' example, values 0.1 and 0.3 with weights 100 and 300 give (10 + 90) /
                        ' 400 = 0.25 before limits. Keys absent from CGDP drop out of both sums.
                        Return (From c In (From s In source Join w In CGDP On s.Key Equals w.Key)
                                Join r In cntx.Regionalization On c.s.Key Equals r.Key
                                Group c.s.Value, Weight = c.w.Value By RegionId = r.Value Into Data = Group, TotalWeight = Sum(Weight)).ToDictionary(Function(grp) grp.RegionId, Function(grp) Commons.ApplyLimits(grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight, minLimit, maxLimit))
                    Else
                        ' Every weighted case in the Select also sets limited, so this branch is
                        ' reached only by a weighted case that leaves limited False.
                        Return (From c In (From s In source Join w In CGDP On s.Key Equals w.Key)
                                Join r In cntx.Regionalization On c.s.Key Equals r.Key
                                Group c.s.Value, Weight = c.w.Value By RegionId = r.Value Into Data = Group, TotalWeight = Sum(Weight)).ToDictionary(Function(grp) grp.RegionId, Function(grp) grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight)
                    End If
                End If
            End If
        End Function

    End Class

End Module
