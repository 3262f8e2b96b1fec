' Computes each region's infrastructure composite indices for the current forecast year, and
' supplies helpers for growth rates, unit costs and investment. CalcInfraindices first turns each
' group of component weights into shares, then, region by region, reads series from DeclareVars
' and writes the ICT, transport, electricity, ICT-z, water/sanitation, traditional and ICT-index
' results back into it. The first year (IY = 1) seeds the demand-side indices from the actual ones
' and records the ICT index shift; later years rebuild the demand indices from the DEM series. The
' S and SS arrays must persist between calls because they carry the current and previous values
' forward. CalcInfraUnitCost, CalcInfraInvest and CalcInfraBudgetImpact turn physical stock demand
' and budget shares into unit costs and investment values.
Imports IFs.Data
Imports System.Math

Partial Public Module Infrastructure
#Region "Variable declarations"

#End Region


    ''' <summary>
    ''' Runs once per forecast year over every region. It relies on IY for the first-year branches
    ''' and on ICTIndexShift and the S/SS arrays keeping their values from the previous call.
    ''' </summary>
    Private Sub CalcInfraindices(context As IForecastContext)

        ' Indices used in income determination ====================================================================
        ' developed from Ias model with 2005 data. Equal weights used for this purpose.
        ' Updated on Jan11
        Dim LIC(0 To NInfraIndexComp) As Single
        ' Component arrays are filled from index 1; slot 0 is never read because every loop runs
        ' from 1 to its component count.
        Dim IICT(0 To NInfraIndexICTComp) As Single
        Dim ITRAN(0 To NInfraIndTranComp) As Single
        Dim IELEC(0 To NInfraIndElecComp) As Single
        Dim WATSANV(0 To NInfraIndWatSanComp) As Single
        Dim LSICT(0 To NInfraIndexICTComp) As Single
        Dim LLSICT(0 To NInfraIndexICTComp) As Single
        Dim LLITRAN(0 To NInfraIndTranComp) As Single
        Dim LLIELEC(0 To NInfraIndElecComp) As Single
        Dim LLWATSANV(0 To NInfraIndWatSanComp) As Single

        Dim MOBSAT As Single
        ' Rescales mobile subscriptions so that the saturation level maps to 100. For example,
        ' saturation 150 gives 100/150, so 150 subscriptions score 100. A zero saturation gives a
        ' factor of 0 instead of dividing by zero.
        MOBSAT = If(DeclareVars.ictmobilsaturation = 0, 0.0, 100 / DeclareVars.ictmobilsaturation)

        Dim SUWT As Single, WeightWSInv As Single, WeightElecInv As Single
        Dim WeightTranInv As Single, WeightICTInv As Single, WeightICTZInv As Single
        Dim JC As Int32


        ' Each weight group's inverse sum turns raw weights into shares that add to 1. For
        ' example, weights 1, 1 and 2 give 1/4, so the components contribute 0.25, 0.25 and 0.5 of
        ' the index. A zero total gives an inverse of 0, which makes that index 0.
        SUWT = 0
        For JC = 1 To NInfraIndWatSanComp
            SUWT = SUWT + DeclareVars.infraindwatsancompwt(JC)
        Next JC
        WeightWSInv = If(SUWT = 0, 0.0, 1 / SUWT)

        SUWT = 0
        For JC = 1 To NInfraIndElecComp
            SUWT = SUWT + DeclareVars.infraindeleccompwt(JC)
        Next JC
        WeightElecInv = If(SUWT = 0, 0.0, 1 / SUWT)

        SUWT = 0
        For JC = 1 To NInfraIndTranComp
            SUWT = SUWT + DeclareVars.infraindtrancompwt(JC)
        Next JC
        WeightTranInv = If(SUWT = 0, 0.0, 1 / SUWT)

        SUWT = 0
        For JC = 1 To NInfraIndexICTComp
            SUWT = SUWT + DeclareVars.infraindictcompwt(JC)
        Next JC
        WeightICTInv = If(SUWT = 0, 0.0, 1 / SUWT)

        SUWT = 0
        For JC = 1 To NInfraIndexICTComp
            SUWT = SUWT + DeclareVars.infraindictzcompwt(JC)
        Next JC
        WeightICTZInv = If(SUWT = 0, 0.0, 1 / SUWT)

        ' Every index is rebuilt from scratch for each region, so each accumulated sum is reset to
        ' zero before its component loop runs.
        For m As Int32 = 1 To Commons.NR

            ' Infra components

            ' ICT components
            IICT(1) = Amin(100, AMAX(0, DeclareVars.INFRATELE(m)))
            ' ICT components stay on a percentage scale: fixed lines and broadband are clamped to
            ' 0..100, and mobile series are capped at saturation and then scaled by MOBSAT.
            IICT(2) = Amin(100, AMAX(0, DeclareVars.ICTBROAD(m)))
            IICT(3) = Amin(DeclareVars.ictmobilsaturation, DeclareVars.ICTMOBIL(m)) * MOBSAT
            IICT(4) = Amin(DeclareVars.ictmobilsaturation, DeclareVars.ICTBROADMOBIL(m)) * MOBSAT

            ' Unlike the other indices, INFRAINDICT averages the raw clipped components without
            ' standardizing them.
            DeclareVars.INFRAINDICT(m) = 0
            For JC = 1 To NInfraIndexICTComp
                DeclareVars.INFRAINDICT(m) = DeclareVars.INFRAINDICT(m) + DeclareVars.infraindictcompwt(JC) * WeightICTInv * IICT(JC)
            Next JC

            ' Transportation components
            ITRAN(1) = Log(AMAX(0.0001, DeclareVars.INFRAROAD(m)) * DeclareVars.LANDAREA(m) / DeclareVars.POP(m))
            ITRAN(2) = Log(DeclareVars.INFRAROAD(m))
            ITRAN(3) = Log(AMAX(0.0001, DeclareVars.INFRAROADRAI(m)))
            ITRAN(4) = Log(AMAX(0.0001, DeclareVars.INFRAROADPAVEDPCNT(m)))
            ' Each transport component is logged and then standardized as a z-score against the
            ' stored mean and SD; a zero SD makes that component contribute 0. For example, log
            ' 2.0 with mean 1.5 and SD 0.5 gives z = 1.0, which adds 0.25 when the weight share is
            ' 0.25.
            DeclareVars.INFRAINDTRAN(m) = 0
            Dim PITRAN As Single = 0
            For JC = 1 To NInfraIndTranComp
                PITRAN = If(DeclareVars.INFRAINDTRANCOMPSDI(JC) = 0, 0.0, (ITRAN(JC) - DeclareVars.INFRAINDTRANCOMPMEANI(JC)) / DeclareVars.INFRAINDTRANCOMPSDI(JC))
                DeclareVars.INFRAINDTRAN(m) = DeclareVars.INFRAINDTRAN(m) + DeclareVars.infraindtrancompwt(JC) * WeightTranInv * PITRAN
            Next JC

            ' Electricity components
            IELEC(1) = Log(AMAX(0.0001, DeclareVars.INFRAELECGENCAP(m)))
            IELEC(2) = Log(AMAX(0.0001, DeclareVars.INFRAELECACC(m, 3)))
            ' Transmission loss is inverted as 91 minus the loss and clamped to [1, 88] before the
            ' log. A loss of 11 gives log 80, a loss of 2 is capped at 88, and a loss of 95 is
            ' floored to 1, giving log 1 = 0.
            IELEC(3) = Log(Amin(88, AMAX(1, 91 - DeclareVars.INFRAELECTRANLOSS(m))))
            IELEC(4) = Log(DeclareVars.ENELECSHRENDEM(m))

            ' The electricity index uses the same weighted z-score scheme as transport, with its
            ' own means, SDs and weight shares.
            DeclareVars.INFRAINDELEC(m) = 0
            Dim PIELEC As Single
            For JC = 1 To NInfraIndElecComp
                PIELEC = If(DeclareVars.INFRAINDELECCOMPSDI(JC) = 0, 0.0, (IELEC(JC) - DeclareVars.INFRAINDELECCOMPMEANI(JC)) / DeclareVars.INFRAINDELECCOMPSDI(JC))
                DeclareVars.INFRAINDELEC(m) = DeclareVars.INFRAINDELEC(m) + DeclareVars.infraindeleccompwt(JC) * WeightElecInv * PIELEC
            Next JC


            ' ICT components -- "z" appended to variable names to distinguish it from other ICT index variables
            LSICT(1) = Log(AMAX(0.0001, DeclareVars.INFRATELE(m)) / 100)
            LSICT(2) = Log(AMAX(0.0001, DeclareVars.ICTBROAD(m)) / 100)
            LSICT(3) = Log(AMAX(0.0001, Amin(DeclareVars.ICTMOBIL(m), 100)) / 100)
            LSICT(4) = Log(AMAX(0.0001, DeclareVars.ICTBROADMOBIL(m)) / 100)

            ' The ICT-z index logs shares (percent/100) and then standardizes them. Mobile is
            ' capped at 100 before scaling, so 130 subscriptions give log(1) = 0; the 0.0001 floor
            ' keeps Log defined when a value is zero.
            DeclareVars.INFRAINDICTZ(m) = 0
            Dim PIICT As Single
            For JC = 1 To NInfraIndexICTComp
                If DeclareVars.INFRAINDICTZCOMPSDI(JC) <> 0 Then
                    PIICT = (LSICT(JC) - DeclareVars.INFRAINDICTZCOMPMEANI(JC)) / DeclareVars.INFRAINDICTZCOMPSDI(JC)
                Else
                    PIICT = 0
                End If
                DeclareVars.INFRAINDICTZ(m) = DeclareVars.INFRAINDICTZ(m) + DeclareVars.infraindictzcompwt(JC) * WeightICTZInv * PIICT
            Next JC

            Dim ISAN1 As Single
            Dim ISAN2 As Single
            ' Water and Sanitation components, includes 3 components
            If DeclareVars.watsafenewsw = 1 And DeclareVars.watsafefwdsw = 1 Then
                ' When both switches equal 1, the household-based water and sanitation series at
                ' (m, 5, 3) are used; otherwise the WATSAFE and SANITATION series at index 3 are
                ' used.
                ISAN1 = DeclareVars.WATERHH(m, 5, 3)
                ISAN2 = DeclareVars.SANITHH(m, 5, 3)
            Else
                ISAN1 = DeclareVars.WATSAFE(m, 3)
                ISAN2 = DeclareVars.SANITATION(m, 3)
            End If

            ' The 0.0001 floor keeps Log defined when coverage is zero or negative.
            WATSANV(1) = Log(CSng(AMAX(0.0001, ISAN1)))
            WATSANV(2) = Log(CSng(AMAX(0.0001, ISAN2)))
            WATSANV(3) = Log(CSng(AMAX(0.0001, DeclareVars.WATWASTETREAT(m))))

            ''below added for GV2019
            DeclareVars.INFRAINDWATSAN(m) = 0
            Dim PWATSAN As Single
            For JC = 1 To NInfraIndWatSanComp
                ' Water and sanitation components are standardized and weighted in the same way as
                ' transport and electricity.
                PWATSAN = (WATSANV(JC) - DeclareVars.INFRAINDWATSANCOMPMEANI(JC)) / DeclareVars.INFRAINDWATSANCOMPSDI(JC)
                DeclareVars.INFRAINDWATSAN(m) = DeclareVars.INFRAINDWATSAN(m) + DeclareVars.infraindwatsancompwt(JC) * WeightWSInv * PWATSAN
            Next JC
            '--------------
            '-Infra aggregation indices
            If context.HistoricMode = False Then
                '-this composite is only calculated for 2014 onwards - no historic data
                DeclareVars.INFRAINDTRAD(m) = (DeclareVars.INFRAINDTRAN(m) + DeclareVars.INFRAINDELEC(m) + DeclareVars.INFRAINDWATSAN(m)) / 3
            Else
                ' In historic mode the traditional index averages only transport and electricity,
                ' so water and sanitation do not enter it.
                DeclareVars.INFRAINDTRAD(m) = (DeclareVars.INFRAINDTRAN(m) + DeclareVars.INFRAINDELEC(m)) / 2
            End If


            '-First demand year
            If IY = 1 Then
                ' In the first year there is no separate demand history, so the demand index
                ' starts equal to the actual traditional index.
                DeclareVars.INFRAINDTRADDEM(m) = DeclareVars.INFRAINDTRAD(m)
            Else
                ' Later years rebuild the traditional index from demand-side roads, paved share,
                ' generation capacity and water/sanitation series. Rail and the remaining
                ' electricity components reuse the actual values computed above.
                LLITRAN(1) = Log(AMAX(DeclareVars.INFRAROADDEM(m) * DeclareVars.LANDAREA(m) / DeclareVars.POP(m), 0.0001))
                LLITRAN(2) = Log(DeclareVars.INFRAROADDEM(m))
                LLITRAN(3) = ITRAN(3)
                LLITRAN(4) = Log(AMAX(0.0001, DeclareVars.INFRAROADPAVEDPCNTDEM(m)))
                Dim PLLITRAN As Single = 0
                Dim PITRAN99 As Single = 0
                For JC = 1 To NInfraIndTranComp
                    ' Using the same means and SDs as the actual index keeps the demand and actual
                    ' indices on one scale, so they can be compared directly.
                    PITRAN99 = (LLITRAN(JC) - DeclareVars.INFRAINDTRANCOMPMEANI(JC)) / DeclareVars.INFRAINDTRANCOMPSDI(JC)
                    PLLITRAN = PLLITRAN + DeclareVars.infraindtrancompwt(JC) * WeightTranInv * PITRAN99
                Next JC

                LLIELEC(1) = Log(DeclareVars.INFRAELECGENCAPDEM(m))
                LLIELEC(2) = IELEC(2)
                LLIELEC(3) = IELEC(3)
                LLIELEC(4) = IELEC(4)
                Dim PLLIELEC As Single
                Dim PLLIELEC99 As Single
                PLLIELEC = 0
                For JC = 1 To NInfraIndElecComp
                    PLLIELEC99 = (LLIELEC(JC) - DeclareVars.INFRAINDELECCOMPMEANI(JC)) / DeclareVars.INFRAINDELECCOMPSDI(JC)
                    PLLIELEC = PLLIELEC + DeclareVars.infraindeleccompwt(JC) * WeightElecInv * PLLIELEC99
                Next JC

                '-Water and Sanitation components
                If DeclareVars.watsafenewsw = 1 And DeclareVars.watsafefwdsw = 1 Then
                    ISAN1 = DeclareVars.WATERHHDEM(m, 5, 3)
                    ISAN2 = DeclareVars.SANITHHDEM(m, 5, 3)
                Else
                    ISAN1 = DeclareVars.WATSAFEDEM(m, 3)
                    ISAN2 = DeclareVars.SANITATIONDEM(m, 3)
                End If

                LLWATSANV(1) = Log(CSng(AMAX(0.0001, ISAN1)))
                LLWATSANV(2) = Log(CSng(AMAX(0.0001, ISAN2)))
                LLWATSANV(3) = Log(CSng(AMAX(0.0001, DeclareVars.WATWASTETREATDEM(m))))

                Dim PLLWATSAN As Single
                Dim PLLWATSAN99 As Single
                PLLWATSAN = 0
                For JC = 1 To NInfraIndWatSanComp
                    PLLWATSAN99 = (LLWATSANV(JC) - DeclareVars.INFRAINDWATSANCOMPMEANI(JC)) / DeclareVars.INFRAINDWATSANCOMPSDI(JC)
                    PLLWATSAN = PLLWATSAN + DeclareVars.infraindwatsancompwt(JC) * WeightWSInv * PLLWATSAN99
                Next JC

                ' The demand index always averages three groups, whether or not the run is in
                ' historic mode.
                DeclareVars.INFRAINDTRADDEM(m) = (PLLITRAN + PLLIELEC + PLLWATSAN) / 3
            End If
            ' The current values are saved into the S arrays so that the next year's call can read
            ' them as the previous year.
            SINFRAINDTRAD(m) = DeclareVars.INFRAINDTRAD(m)
            SINFRAINDTRADDEM(m) = DeclareVars.INFRAINDTRADDEM(m)

            ' ICT index
            '-First demand year
            If IY = 1 Then
                ' The order of these lines matters. SSINFRAINDICTDEM takes the old INFRAINDICTDEM
                ' before that value is overwritten with the actual ICT index.
                SSINFRAINDICT(m) = DeclareVars.INFRAINDICT(m)
                SSINFRAINDICTDEM(m) = DeclareVars.INFRAINDICTDEM(m)
                DeclareVars.INFRAINDICTDEM(m) = DeclareVars.INFRAINDICT(m)
            Else

                ' The demand ICT components use the same clipping and mobile scaling as
                ' INFRAINDICT, so the two indices are comparable.
                LLSICT(1) = Amin(100, AMAX(0, DeclareVars.INFRATELEDEM(m)))
                LLSICT(2) = Amin(100, AMAX(0, DeclareVars.ICTBROADDEM(m)))
                LLSICT(3) = Amin(DeclareVars.ictmobilsaturation, DeclareVars.ICTMOBILDEM(m)) * MOBSAT
                LLSICT(4) = Amin(DeclareVars.ictmobilsaturation, DeclareVars.ICTBROADMOBILDEM(m)) * MOBSAT

                DeclareVars.INFRAINDICTDEM(m) = 0
                For JC = 1 To NInfraIndexICTComp
                    DeclareVars.INFRAINDICTDEM(m) = DeclareVars.INFRAINDICTDEM(m) + DeclareVars.infraindictcompwt(JC) * WeightICTInv * LLSICT(JC)
                Next JC
                ' SS takes the S values from the last call before they are overwritten below. This
                ' leaves SS holding the previous year and S holding the current year.
                SSINFRAINDICT(m) = SINFRAINDICT(m)
                SSINFRAINDICTDEM(m) = SINFRAINDICTDEM(m)
            End If
            SINFRAINDICT(m) = DeclareVars.INFRAINDICT(m)
            SINFRAINDICTDEM(m) = DeclareVars.INFRAINDICTDEM(m)

            Dim MOBILESG As Single
            Dim COMPSG As Single
            Dim INTNETSG As Single
            Dim MOBILEG As Single
            Dim COMPUTERSG As Single
            Dim INTERNETG As Single
            Dim PCAB As Single

            ' Each sub-score is a share capped at 1. Mobile is scaled against 120, computers and
            ' household internet against 100, fixed broadband against 50 and mobile broadband
            ' against 100.
            MOBILESG = Amin(1, DeclareVars.ICTMOBIL(m) / 120)
            COMPSG = Amin(1, DeclareVars.ICTCOMPUTERS(m) / 100)
            INTNETSG = Amin(1, DeclareVars.ICTINTNETHH(m) / 100)
            MOBILEG = (MOBILESG + COMPSG + INTNETSG) / 3

            COMPUTERSG = Amin(1, DeclareVars.ICTBROAD(m) / 50)
            INTERNETG = Amin(1, DeclareVars.ICTBROADMOBIL(m) / 100)
            PCAB = (COMPUTERSG + INTERNETG) / 2

            Dim LITERATEG As Single
            Dim YRSEDUCG As Single
            Dim TERTIARYG As Single
            Dim EDUCATIONG As Single
            Dim INFRAICTY2 As Single

            ' The education sub-score averages literacy, secondary enrollment and tertiary
            ' enrollment, each taken as a share capped at 1.
            LITERATEG = Amin(1, Population.SLit(m) / 100)
            YRSEDUCG = Amin(1, DeclareVars.EDSECENRG(m, 3) / 100)
            TERTIARYG = Amin(1, DeclareVars.EDTERENRG(m, 3) / 100)
            EDUCATIONG = (LITERATEG + YRSEDUCG + TERTIARYG) / 3

            ' The weighting is 40% access, 40% broadband and 20% education, scaled to 10. For
            ' example, 0.9, 0.5 and 0.8 give 10 × (0.36 + 0.2 + 0.16) = 7.2.
            INFRAICTY2 = 10 * (0.4 * MOBILEG + 0.4 * PCAB + 0.2 * EDUCATIONG)


            If IY = 1 Then
                ' In the first year only the gap between the observed ICTINDEX and the computed
                ' value is stored; ICTINDEX itself is left unchanged.
                ICTIndexShift(m) = DeclareVars.ICTINDEX(m) - INFRAICTY2
            Else
                ' Later years add the stored shift back, converging it toward zero with
                ' ConvergeOverTime (horizon argument 50 for negative shifts, 70 otherwise), and
                ' then apply the ictindexm multiplier.
                If ICTIndexShift(m) < 0 Then
                    DeclareVars.ICTINDEX(m) = INFRAICTY2 + ConvergeOverTime(ICTIndexShift(m), 0.0, 50)
                Else
                    DeclareVars.ICTINDEX(m) = INFRAICTY2 + ConvergeOverTime(ICTIndexShift(m), 0.0, 70)
                End If
                DeclareVars.ICTINDEX(m) = DeclareVars.ICTINDEX(m) * DeclareVars.ictindexm(m)
            End If
        Next m

    End Sub

    ''' <summary>
    ''' Blends three growth rates. Grate is weighted by 1 − (Portion_Function + Portion_Position),
    ''' floored at 0. Portion_Function weights the relative change in the prediction.
    ''' Portion_Position weights the per-period rate that closes the gap to Position_Previous over
    ''' PosConvTime periods. For example, weights 0.2 and 0.3, Grate 0.02, a prediction moving from
    ''' 100 to 105, and a position rate of 0.1 give 0.5×0.02 + 0.2×0.05 + 0.3×0.1 = 0.05.
    ''' </summary>
    Private Function CalcExtrapolativeGR(Grate As Single?,
                                         Portion_Function As Double,
                                         Portion_Position As Double,
                                         Position_Previous As Double,
                                         Prediction_Current As Double,
                                         Prediction_Previous As Double,
                                         PosConvTime As Double,
                                         Optional PosConvFloat As Boolean = True,
                                         Optional PosConvDownOnly As Boolean = False,
                                         Optional PosConvUpOnly As Boolean = True) As Single
        'Converging growth rate: Normal GR (convergence of rule-based shares) + shift in portion due to change in equilibrium value (equivalent to extrapolated GR) + How much position (cost, value, performance) is relative to convergence equilibrium, should it be too far off
        Dim GR_Convergence As Double = AMAX(0.0, 1 - (Portion_Function + Portion_Position))

        'Like-for-like growth rate, generally = indicating change in the equilibrium position, doesn't change a position, only portion of its elements
        Dim GR_Portion_Shift As Double = (Prediction_Current - Prediction_Previous) / AMAX(0.000001, Prediction_Previous)

        'Growth rate from position (performance, cost, value) too far off-equilibrium
        Dim Position_Gap As Double = (Prediction_Current / AMAX(0.00001, Position_Previous)) 'Under adequate conditions cannot be negative
        ' This is the geometric per-period rate that closes the gap. For example,
        ' Position_Previous 100, Prediction_Current 121 and PosConvTime 2 give 1.21^0.5 − 1 = 0.1.
        Dim GR_Position_Convergence As Double = Position_Gap ^ (1 / PosConvTime) - 1

        Dim PostionConvRate As Double = Portion_Function
        ' With the defaults, a negative position rate is clipped to 0. If both direction flags are
        ' set, the position term becomes 0.
        If PosConvUpOnly Then GR_Position_Convergence = AMAX(0.0, GR_Position_Convergence)
        If PosConvDownOnly Then GR_Position_Convergence = Amin(0.0, GR_Position_Convergence)

        CalcExtrapolativeGR = GR_Convergence * Grate _
                                    + PostionConvRate * GR_Portion_Shift _
                                    + Portion_Position * GR_Position_Convergence

    End Function

    ''' <summary>
    ''' Interpolates unit cost linearly as the driver moves between its bounds. The driver is capped
    ''' at its upper bound, and values at or below the lower bound take the end cost. For example, a
    ''' driver range of 0..100, a cost range of 10..30 and a driver of 25 give 15 when increasing
    ''' and 25 when decreasing.
    ''' </summary>
    Private Sub CalcInfraUnitCost(RegNo As Int32,
                                  Drvr_UpVal As Single,
                                  Drvr_LowVal As Single,
                                  UCost_UpVal As Single,
                                  UCost_LowVal As Single,
                                  Drvr_CurVal As Single,
                                  ByRef UCost_CurVal As Single,
                                  Optional Increasing As Boolean = True)
        If Increasing = True Then
            If Drvr_CurVal <= Drvr_LowVal Then
                UCost_CurVal = UCost_LowVal
            Else
                UCost_CurVal = UCost_LowVal + (UCost_UpVal - UCost_LowVal) * (Amin(Drvr_CurVal, Drvr_UpVal) - Drvr_LowVal) / (Drvr_UpVal - Drvr_LowVal)
            End If
        Else
            If Drvr_CurVal <= Drvr_LowVal Then
                UCost_CurVal = UCost_UpVal
            Else
                UCost_CurVal = UCost_UpVal - (UCost_UpVal - UCost_LowVal) * (Amin(Drvr_CurVal, Drvr_UpVal) - Drvr_LowVal) / (Drvr_UpVal - Drvr_LowVal)
            End If
        End If
        ' The interpolated cost is then scaled by the region's adjustment factor as
        ' ConvergeOverTime moves it toward 1 (horizon argument 100).
        UCost_CurVal = UCost_CurVal * ConvergeOverTime(DeclareVars.INFRACOSTADJFAC(RegNo), 1.0, 100)
    End Sub
    Private Sub CalcInfraInvest(PhysStckDmndThou As Double,
                                sPhysStckThou As Double,
                                DepPercent As Double,
                                UnitCostInThousand As Double,
                                ByRef InvestNewCon As Single,
                                ByRef InvestMaint As Single)
        ' New construction funds only a positive gap between demand and stock, while maintenance
        ' funds depreciation of the existing stock. For example, demand 120, stock 100 and unit
        ' cost 50 give 20×50/1000 = 1.0; a depreciation rate of 0.02 gives 100×0.02×50/1000 = 0.1.
        InvestNewCon = AMAX(0, PhysStckDmndThou - sPhysStckThou) * UnitCostInThousand / 1000
        InvestMaint = sPhysStckThou * DepPercent * UnitCostInThousand / 1000
    End Sub
    Private Sub CalcInfraBudgetImpact(R As Int32,
                                      PhysStckDmndThou As Double,
                                      sPhysStckThou As Double,
                                      UnitCostInThoUSAnd As Single,
                                      InfraType As Int32,
                                      Optional IsICT As Boolean = False)

        'Calculate impact of additional government funding on physical capitals: roads, telephones, electricity supply
        If Not sInfraBudImpactByType(R, InfraType) = -9999 Then
            DeclareVars.INFRAINVESTNEWPUB(R, InfraType) = DeclareVars.INFRABUDDEMNEW(R, InfraType) * sInfraBudImpactByType(R, InfraType)
            DeclareVars.INFRAINVESTMAINTPUB(R, InfraType) = DeclareVars.INFRABUDDEMMNT(R, InfraType) * sInfraBudImpactByType(R, InfraType)
        End If


        'Amount of infra investment achieved based only on comparing infrabudgetimpact with budget demand
        Dim ActInvestInThousand As Double
        Dim IncrInvestInThousand As Double
        Dim InvestPubInThousand As Double
        If Not IsICT Then
            ' Outside ICT, public new investment is grossed up by the public share to a total,
            ' then converted to physical units. For example, public 3 with share 0.6 gives 5, and
            ' at unit cost 50 this buys 1000×5/50 = 100. The 0.01 floor prevents division by zero.
            ActInvestInThousand = DeclareVars.INFRAINVESTNEWPUB(R, InfraType) / DeclareVars.infrainvnewpubshrm(R, InfraType)
            IncrInvestInThousand = 1000 * ActInvestInThousand / AMAX(0.01, UnitCostInThoUSAnd)
        Else
            ' For ICT, the non-public part is derived from budget demand as demand/share × (1 −
            ' share) and added to the public investment.
            InvestPubInThousand = DeclareVars.INFRABUDDEMNEW(R, InfraType) / DeclareVars.infrainvnewpubshrm(R, InfraType) * (1 - DeclareVars.infrainvnewpubshrm(R, InfraType))
            ActInvestInThousand = DeclareVars.INFRAINVESTNEWPUB(R, InfraType) + InvestPubInThousand
            IncrInvestInThousand = 1000 * ActInvestInThousand / AMAX(0.01, UnitCostInThoUSAnd)
        End If

        'New investment is meant to fill the gap between the current stock and physical demand
        Dim DesiredIncrInvest As Double = AMAX(0.0, PhysStckDmndThou - sPhysStckThou)
        ' The unfulfilled amount is the part of the stock gap that the achieved investment does
        ' not cover, floored at zero.
        Dim UnfulfiledInvest As Double = AMAX(0.0, DesiredIncrInvest - IncrInvestInThousand) 'Any unfullfilled investment: remaining demand for infrastructure investment after the budget impact

        'If the stock is depreciating, add depreciation investment
        Dim DepInvestInThousand As Double
        ' Maintenance is split only when maintenance budget demand is positive. MaintBudgetShare
        ' is the fraction of that demand that public maintenance actually achieved.
        If DeclareVars.INFRABUDDEMMNT(R, InfraType) > 0 Then
            Dim MaintBudgetShare As Single = DeclareVars.INFRAINVESTMAINTPUB(R, InfraType) / DeclareVars.INFRABUDDEMMNT(R, InfraType)
            If Not IsICT Then
                ' The funded share of depreciation becomes the maintenance investment value, and
                ' the unfunded remainder becomes DepInvestInThousand in physical units.
                DepInvestInThousand = AMAX(0.0, (sPhysStckThou * Deppcnt(InfraType) * (1 - MaintBudgetShare)))
                DeclareVars.INFRAINVESTMAINT(R, InfraType) = sPhysStckThou * Deppcnt(InfraType) * (MaintBudgetShare) * UnitCostInThoUSAnd / 1000
            Else
                ' For ICT, only the public portion of depreciation depends on the funded share;
                ' the private portion (1 − share) is added in full on the next line.
                DepInvestInThousand = AMAX(0.0, (sPhysStckThou * DeclareVars.infrainvmaintpubshrm(R, InfraType) * Deppcnt(InfraType) * (1 - MaintBudgetShare)))
                DeclareVars.INFRAINVESTMAINT(R, InfraType) = sPhysStckThou * Deppcnt(InfraType) * DeclareVars.infrainvmaintpubshrm(R, InfraType) * (MaintBudgetShare) * UnitCostInThoUSAnd / 1000
                DeclareVars.INFRAINVESTMAINT(R, InfraType) = DeclareVars.INFRAINVESTMAINT(R, InfraType) + sPhysStckThou * Deppcnt(InfraType) * (1 - DeclareVars.infrainvmaintpubshrm(R, InfraType)) * UnitCostInThoUSAnd / 1000
            End If
        End If
        PhysStckDmndThou = AMAX(0.001, PhysStckDmndThou - DepInvestInThousand - UnfulfiledInvest)

        'Record value of new investment
        DeclareVars.INFRAINVESTNEW(R, InfraType) = IncrInvestInThousand * UnitCostInThoUSAnd / 1000
    End Sub
End Module
