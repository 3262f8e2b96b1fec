' Sets up first-year infrastructure state for every region. It allocates six index arrays, then
' loops over regions to derive electricity-share convergence settings from a log-linear
' prediction, electricity ratios and adjustment factors, and default growth rates. It also saves
' starting copies of electricity and ICT values and works out each region's ICT gap from a
' GDP-per-capita table curve. CalcInfraindices runs once after the loop, when every region has
' been filled in.
Option Strict Off
Option Explicit On
Imports System.Math
Imports IFs.Data

Partial Public Module Infrastructure

    Public Sub IFsInfra2FirstYear(context As IForecastContext)
        Dim NR As Integer
        Dim XTRA As Single

        ' A VB array bound is the upper index, so these arrays cover index 0 to NR and the loop
        ' can use 1 to NR.
        SINFRAINDTRAD = New Single(Commons.NR) {}
        SINFRAINDICT = New Single(Commons.NR) {}
        SINFRAINDTRADDEM = New Single(Commons.NR) {}
        SINFRAINDICTDEM = New Single(Commons.NR) {}
        SSINFRAINDICTDEM = New Single(Commons.NR) {}
        SSINFRAINDICT = New Single(Commons.NR) {}

        '           ELECTRIC POWER

        For NR = 1 To Commons.NR
            Dim posnConvTime As Single = 10
            Dim funcElecShr As Single = 0.1
            Dim TElecDemPC As Single

            iFossilshare(NR) = AMAX((ENP(NR, 1) + ENP(NR, 2) + ENP(NR, 3)) / ENDEMSH(NR), 0.0001!)
            iNonFossilshare(NR) = AMAX((ENP(NR, 4) + ENP(NR, 6)) / ENDEMSH(NR), 0.0001!)

            ' This is a log-linear fit rounded to 6 decimals. Log needs GDP per capita and access
            ' above zero; both fuel shares are floored at 0.0001 above, for this fit and the
            ' yearly ones that reuse them.
            Prediction = Round(Exp(-0.021399000 +
            0.27534830 * Log(GDPPCP(NR)) +
            0.49238440 * Log(INFRAELECACC(NR, 3)) -
            0.07715900 * Log(iFossilshare(NR)) +
            0.12271980 * Log(iNonFossilshare(NR))), 6)

            ' When the prediction is at or above the current share, the convergence time is at
            ' least 30: a prediction of 0.5 against a share of 0.15 gives a ratio of 3.33, floored
            ' to 3, so 10 + 30 = 40.
            If (Prediction >= ENELECSHRENDEM(NR)) Then
                iextmaposnconvtimeenelecshr(NR) = AMAX(30, posnConvTime + 10 * Floor(Prediction / ENELECSHRENDEM(NR)))
                iextmafuncenelecshr(NR) = funcElecShr
            Else
                iextmaposnconvtimeenelecshr(NR) = posnConvTime
                ' Otherwise 0.1 is scaled by prediction/share and clamped to the range 0.09 to
                ' 0.1, so 0.18 against 0.2 gives 0.09.
                iextmafuncenelecshr(NR) = Amin(0.1!, AMAX(0.09!, funcElecShr / (ENELECSHRENDEM(NR) / Prediction)))
            End If

            EnDemDFRI(NR) = ENDEMSH(NR) / ENDEM(NR)

            TElecDemPC = ENELECSHRENDEM(NR) * ENDEM(NR) * EnDemDFRI(NR) * 17000 / POP(NR)

            ' The floor of 1 keeps a tiny demand estimate from inflating the ratio.
            InfraElecRI(NR) = INFRAELEC(NR) / AMAX(1, TElecDemPC)

            If (InfraElecGenCapGR(NR).HasValue) Then
                INFRAELECGENCAPRUnConstrained(NR) = InfraElecGenCapGR(NR)
            Else
                ' With no given rate, GDP growth in percent becomes a fraction capped at 0.03, so
                ' 5 gives 0.03.
                INFRAELECGENCAPRUnConstrained(NR) = Amin(0.03!, GDPR(NR) / 100)
            End If
            InfraElecGenCapGRBF(NR) = INFRAELECGENCAPRUnConstrained(NR)

            ' Capacity is divided by (1 + growth), then production is divided by that capacity
            ' times the hours in a year, so the factor is production per unit of capacity-hours.
            INFRAELECADJFACT(NR) = INFRAELECPROD(NR) / (AMAX(INFRAELECGENCAP(NR) * POP(NR) _
            / (1 + INFRAELECGENCAPRUnConstrained(NR)), 0.0001!) * 365.25! * 24)
            iInfraelecadjfact(NR) = INFRAELECADJFACT(NR)

            INFRAELECCONSPRODRATIO(NR) = INFRAELEC(NR) * POP(NR) /
            (AMAX(0.0001, INFRAELECPROD(NR)) * AMAX(0.001, 1 - INFRAELECTRANLOSS(NR) / 100))
            iINFRAELECCONSPRODRATIO(NR) = INFRAELECCONSPRODRATIO(NR)
            iINFRAELECCON4RATIO(NR) = INFRAELEC(NR) * POP(NR)
            iINFRAELECPROD4RATIO(NR) = INFRAELECPROD(NR) * AMAX(0.001, 1 - INFRAELECTRANLOSS(NR) / 100)

            ' The default is set only when no rate is present, and only then is the BF copy
            ' written.
            If (Not (EnElecShrEnDemGR(NR).HasValue)) Then
                If (GDPPCP(NR) > 12000) Then
                    EnElecShrEnDemGR(NR) = 0.01!
                Else
                    EnElecShrEnDemGR(NR) = 0.02!
                End If
                EnElecShrEnDemGRBF(NR) = EnElecShrEnDemGR(NR)
            End If

            SEnDem(NR) = ENDEM(NR)
            sENELECSHRENDEM(NR) = ENELECSHRENDEM(NR)
            ' The exogenous replacement runs before SINFRAELEC is saved, so the saved starting
            ' value includes it.
            If (ifsexomodelid > 0) Then
                Commons.ReplaceVarWithExogenousForecastxReg(
"INFRAELEC",
"",
"",
CStr(FirstYear + IY - 1),
NR,
context,
False,
0,
-5)
            End If
            SINFRAELEC(NR) = INFRAELEC(NR)
            For NLoc As Integer = 1 To Commons.NLocation
                sINFRAELECACC(NR, NLoc) = INFRAELECACC(NR, NLoc)
                ssINFRAELECACC(NR, NLoc) = INFRAELECACC(NR, NLoc)
                PreMULTINFRAELECACC(NR, NLoc) = INFRAELECACC(NR, NLoc)
            Next

            XTRA = 0
            TbName = "GDP/Capita (PPP 2011) Versus Computer Owning Households(MOSTRECENT) Log"
            Commons.XYTABL(TbName, GDPPCP(NR), XTRA, context)
            ' XYTABL fills XTRA with the table value at this GDP per capita, and the shift keeps
            ' the region's observed gap from that curve.
            ICTComputerShift(NR) = ICTCOMPUTERS(NR) - XTRA
            SComputers(NR, 1) = ICTCOMPUTERS(NR)
            TbName =
                "GDP/Capita (PPP 2011) Versus Internet Connected Households(MOSTRECENT) Log"
            Commons.XYTABL(TbName, GDPPCP(NR), XTRA, context)
            ICTIntNetHHShift(NR) = ICTINTNETHH(NR) - XTRA
            SICTIntNetHH(NR, 1) = ICTINTNETHH(NR)
            ' Both columns start from the same observed values.
            SComputers(NR, 2) = ICTCOMPUTERS(NR)
            SICTIntNetHH(NR, 2) = ICTINTNETHH(NR)

        Next
        CalcInfraindices(context)
    End Sub

End Module
