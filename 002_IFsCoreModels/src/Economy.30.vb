' Prepares each region's base-year government spending and arms-trade data once, guarded by the
' processedGovConAdj flag, which is set only after every step has finished. It reads
' infrastructure financing parameters from the database, turns each region's absolute spending
' categories into percentages of CGCon, optionally squeezes the civilian categories into 99
' percent, and takes "other" spending as the remainder. When infrastructure financing is on, it
' scales every infrastructure unit cost so that the public share of projected infrastructure
' investment equals actual infrastructure spending, and records the ratio in CCostChangeRatio. The
' percentages then go back to absolute amounts, after which arms exports and imports are loaded,
' converted from percent of GDP and balanced so world exports equal world imports.
Imports IFs.Data


Partial Public Module Economy

    Partial Public Class EconomicAggregator
        Inherits Commons.GdpWeightedAverageAggregator

        ''' <summary>
        ''' Runs at most once; a second call returns at once, so the cost scaling and the dictionary
        ''' additions below are not applied twice.
        ''' </summary>
        Private Sub PreProcessGovConAdj(cntx As IRebuildFacade)
            If (processedGovConAdj) Then Return

            Using cxt As New IFsContext()
                ' Single() throws if a parameter row is missing or duplicated, so each of these
                ' four global parameters must appear exactly once.
                infrafinon = cxt.GlobalParameters.Where(Function(g) g.ParameterName = "INFRAFINON").Single().Value
                infrapubspndflr = cxt.GlobalParameters.Where(Function(g) g.ParameterName = "INFRAPUBSPNDFLR").Single().Value
                infrapubspndflrsw = cxt.GlobalParameters.Where(Function(g) g.ParameterName = "INFRAPUBSPNDFLRSW").Single().Value
                gdsnormalize = cxt.GlobalParameters.Where(Function(g) g.ParameterName = "GDSNORMALIZE").Single.Value
                If (cntx.HistoricMode) Then
                    ' Historic mode reads the share tables from GlobalParametersMultHist instead
                    ' of GlobalParametersMult; both branches otherwise fill the arrays the same
                    ' way.
                    Dim histParams = cxt.GlobalParametersMultHist.Where(Function(g) g.ParameterName = "INFRAINVMAINTPUBSHRM").AsEnumerable()
                    ' Only row 1 of the first dimension is filled, and the second dimension runs 0
                    ' to Count, so each Dimension2 value must lie in that range; the loop over
                    ' infrastructure types later reads indices 1 to NInfraType.
                    ReDim infrainvmaintpubshrm(1, histParams.Count())
                    For Each s In histParams
                        infrainvmaintpubshrm(1, s.Dimension2) = s.Value
                    Next
                    histParams = cxt.GlobalParametersMultHist.Where(Function(g) g.ParameterName = "INFRAINVNEWPUBSHRM").AsEnumerable()
                    ReDim infrainvnewpubshrm(1, histParams.Count())
                    For Each s In histParams
                        infrainvnewpubshrm(1, s.Dimension2) = s.Value
                    Next
                Else
                    Dim multParams = cxt.GlobalParametersMult.Where(Function(g) g.ParameterName = "INFRAINVMAINTPUBSHRM").AsEnumerable()
                    ReDim infrainvmaintpubshrm(1, multParams.Count())
                    For Each s In multParams
                        infrainvmaintpubshrm(1, s.Dimension2) = s.Value
                    Next
                    multParams = cxt.GlobalParametersMult.Where(Function(g) g.ParameterName = "INFRAINVNEWPUBSHRM").AsEnumerable()
                    ReDim infrainvnewpubshrm(1, multParams.Count())
                    For Each s In multParams
                        infrainvnewpubshrm(1, s.Dimension2) = s.Value
                    Next
                End If
            End Using
            For Each reg In cntx.Regionalization.Keys
                GExpDef(reg) = GExpDef(reg) / CGCon(reg) * 100
                GExpEd(reg) = GExpEd(reg) / CGCon(reg) * 100
                GExpHl(reg) = GExpHl(reg) / CGCon(reg) * 100
                GExpRandD(reg) = GExpRandD(reg) / CGCon(reg) * 100
                GExpInfra(reg) = GExpInfra(reg) / CGCon(reg) * 100
                GExpInfraOther(reg) = GExpInfraOther(reg) / CGCon(reg) * 100

                If (gdsnormalize = 1) Then
                    ' If any component is Nothing, the sum is Nothing, the test below is not true,
                    ' and no rescaling happens.
                    Dim gslope1 As Single? = GExpDef(reg) + GExpHl(reg) + GExpEd(reg) + GExpRandD(reg) + GExpInfra(reg) + GExpInfraOther(reg)
                    If gslope1 > 99 Then
                        ' Scales only the civilian categories and leaves defense unchanged.
                        ' Example: defense 20, health 30, education 30, R&D 5, infrastructure 15,
                        ' other infrastructure 10 gives a sum of 110; gcivsum 90 and gslope 79
                        ' scale civilian spending by 79/90 so the total becomes 99.
                        Dim gcivsum As Single? = AMAX(1.0F, gslope1 - GExpDef(reg))
                        Dim gslope As Single? = AMAX(2.0F, 99 - GExpDef(reg))
                        GExpHl(reg) = GExpHl(reg) * gslope / gcivsum
                        GExpEd(reg) = GExpEd(reg) * gslope / gcivsum
                        GExpRandD(reg) = GExpRandD(reg) * gslope / gcivsum
                        GExpInfra(reg) = GExpInfra(reg) * gslope / gcivsum
                        GExpInfraOther(reg) = GExpInfraOther(reg) * gslope / gcivsum
                    End If
                End If
                ' Other spending is the remainder up to 100 percent, floored at zero; in the
                ' example above it becomes 1.
                GExpOt(reg) = AMAX(0.0F, 100 - GExpDef(reg) - GExpHl(reg) - GExpEd(reg) - GExpRandD(reg) - GExpInfra(reg) - GExpInfraOther(reg))
                ' Work Around for infrastructure expenditures
                Dim sgov As Single?, dinvsic As Single?, dinvsuf As Single?
                ' dinvsic is the public part of projected infrastructure investment: new-build and
                ' maintenance investment for each infrastructure type, weighted by its public
                ' share.
                If infrafinon = 1 Then
                    sgov = 0.0F
                    dinvsuf = 0.0F
                    For k = 1 To cntx.NInfraType
                        sgov = sgov + infrainvnewpubshrm(1, k) * cINFRAINVESTNEW(reg)(k)
                        dinvsuf = dinvsuf + infrainvmaintpubshrm(1, k) * Me.cINFRAINVESTMAINT(reg)(k)
                    Next
                    dinvsic = sgov + dinvsuf
                Else
                    dinvsic = 0.0F
                End If
                ' End Sector 2A Work Around

                ' Calculate out the cost per unit of infrastructure if a country builds new roads
                ' for the first time and creates new hydro and thermal-electric plants.  This
                ' calculation is used when countries have to repair their neglected maintenance.

                If ((infrafinon = 1.0F)) Then

                    Dim infraspend As Single? = GExpInfra(reg) / 100 * CGCon(reg)
                    ' The ratio of actual infrastructure spending to the investment it would have
                    ' to finance. Example: spending 30 against a public investment need of 60
                    ' gives 0.5, halving every unit cost and the investment figures below.
                    Dim costratio As Single? = infraspend / dinvsic

                    Me.cINFRAROADPAVEDCOST(reg) = Me.cINFRAROADPAVEDCOST(reg) * costratio
                    Me.cINFRAROADUNPAVEDCOST(reg) = Me.cINFRAROADUNPAVEDCOST(reg) * costratio
                    Me.cINFRAELECGENCOST(reg) = Me.cINFRAELECGENCOST(reg) * costratio
                    cSANITATIONCOST(reg) = cSANITATIONCOST(reg) * costratio
                    cWATSAFECOST(reg) = cWATSAFECOST(reg) * costratio
                    cINFRATELECOST(reg) = cINFRATELECOST(reg) * costratio
                    cICTMOBILCOST(reg) = cICTMOBILCOST(reg) * costratio
                    cICTBROADCOST(reg) = cICTBROADCOST(reg) * costratio
                    cICTBROADMOBILCOST(reg) = cICTBROADMOBILCOST(reg) * costratio
                    cLANDIRCOST(reg) = cLANDIRCOST(reg) * costratio
                    cWATWASTETREATCOST(reg) = cWATWASTETREATCOST(reg) * costratio
                    cSANITATIONIMPCOST(reg) = cSANITATIONIMPCOST(reg) * costratio
                    cWATSAFEIMPCOST(reg) = cWATSAFEIMPCOST(reg) * costratio
                    cINFRAELECACCRURALCOST(reg) = cINFRAELECACCRURALCOST(reg) * costratio
                    cINFRAELECACCURBANCOST(reg) = cINFRAELECACCURBANCOST(reg) * costratio
                    For j = 1 To cntx.NInfraType
                        cINFRAINVESTNEW(reg)(j) = cINFRAINVESTNEW(reg)(j) * costratio
                        cINFRAINVESTMAINT(reg)(j) = cINFRAINVESTMAINT(reg)(j) * costratio
                    Next

                    ' Stores the ratio for each region; regions with financing off get 0.0 so the
                    ' dictionary holds a key for every region either way.
                    CCostChangeRatio.Add(reg, costratio)

                Else
                    ' In this version of the model we do not adjust for the different costs of building
                    ' different infrastructure and we set the cost adjustment ratio to 0.0, no change in 
                    ' cost.

                    CCostChangeRatio.Add(reg, 0.0F)

                End If

                ' Shares go back to absolute amounts here, and the arms cap and the military stock
                ' default further down depend on GExpDef being absolute.
                GExpDef(reg) = GExpDef(reg) / 100 * CGCon(reg)
                GExpHl(reg) = GExpHl(reg) / 100 * CGCon(reg)
                GExpEd(reg) = GExpEd(reg) / 100 * CGCon(reg)
                GExpRandD(reg) = GExpRandD(reg) / 100 * CGCon(reg)
                GExpInfra(reg) = GExpInfra(reg) / 100 * CGCon(reg)
                GExpInfraOther(reg) = GExpInfraOther(reg) / 100 * CGCon(reg)
                GExpOt(reg) = GExpOt(reg) / 100 * CGCon(reg)
                ' Total R&D is at least government R&D as percent of GDP times 1.1. Example:
                ' government R&D 2 and GDP 100 give 2.2, unless the existing value is larger.
                ExpRandDTot(reg) = CSng(AMAX(GExpRandD(reg) / CGDP(reg) * 100 * 1.1, ExpRandDTot(reg)))

            Next

            If (cntx.HistoricMode) Then
                ' The inner joins keep only regions present in all three series. Missing exports
                ' or imports become 0, while a missing military stock stays Nothing and is filled
                ' in below.
                For Each arms In cntx.GetSlice("SeriesArmsExportsGDP", "Earliest").Join(cntx.GetSlice("SeriesArmsImportsGDP", "Earliest"), Function(s) s.Key, Function(s2) s2.Key, Function(s, s2) New With {s, s2}).Join(cntx.GetSlice("SeriesMilExpendStock", "Earliest"), Function(c) c.s.Key, Function(s3) s3.Key, Function(c, s3) New With {.Key = c.s.Key, .Value = c.s.Value.GetValueOrDefault(), .Value2 = c.s2.Value.GetValueOrDefault(), .Value3 = s3.Value})
                    CXARMS.Add(arms.Key, arms.Value)
                    CMARMS.Add(arms.Key, arms.Value2)
                    CMILEXPSTOCK.Add(arms.Key, arms.Value3)
                Next
            Else
                ' Same join as the historic branch, but the series are taken at the base year,
                ' falling back to the earliest value.
                For Each arms In cntx.GetSlice("SeriesArmsExportsGDP", Commons.BaseYear, CoalescePolicy.Earliest).Join(cntx.GetSlice("SeriesArmsImportsGDP", Commons.BaseYear, CoalescePolicy.Earliest), Function(s) s.Key, Function(s2) s2.Key, Function(s, s2) New With {s, s2}).Join(cntx.GetSlice("SeriesMilExpendStock", Commons.BaseYear, CoalescePolicy.Earliest), Function(c) c.s.Key, Function(s3) s3.Key, Function(c, s3) New With {.Key = c.s.Key, .Value = c.s.Value.GetValueOrDefault(), .Value2 = c.s2.Value.GetValueOrDefault(), .Value3 = s3.Value})
                    CXARMS.Add(arms.Key, arms.Value)
                    CMARMS.Add(arms.Key, arms.Value2)
                    CMILEXPSTOCK.Add(arms.Key, arms.Value3)
                Next
            End If


            Dim gxmsum As Single? = 0.0F
            Dim tary As Single? = 0.0F
            For Each reg In cntx.Regionalization.Keys
                ' Arms trade is loaded as percent of GDP and becomes an absolute amount here.
                CXARMS(reg) = CXARMS(reg) * CGDP(reg) / 100
                CMARMS(reg) = CMARMS(reg) * CGDP(reg) / 100
                ' Arms imports are capped at half of absolute defense spending before they enter
                ' the world total.
                CMARMS(reg) = CSng(Amin(CMARMS(reg), GExpDef(reg) * 0.5))

                gxmsum = gxmsum + CMARMS(reg)
                tary = tary + CXARMS(reg)
                If (CMILEXPSTOCK(reg) Is Nothing) Then
                    ' With no data, the military stock is set to 6.1111 times current defense
                    ' spending.
                    CMILEXPSTOCK(reg) = CSng(GExpDef(reg) * 6.1111)
                End If
            Next

            ' Earlier than statement below, the world arms exports is
            ' used to redistributed arms importers
            If (tary > 0) Then
                For Each reg In cntx.Regionalization.Keys
                    ' Scales every exporter so that world exports match world imports. Example:
                    ' imports total 50 and exports total 40 multiply each export by 1.25; with no
                    ' exports, nothing changes.
                    CXARMS(reg) = CXARMS(reg) * gxmsum / tary
                Next
            End If
            processedGovConAdj = True
        End Sub

    End Class
End Module
