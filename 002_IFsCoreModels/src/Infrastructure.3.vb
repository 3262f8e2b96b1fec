' Sets up the water and sanitation model for the first forecast year. For each region it runs two
' pairs of multinomial-logit regressions for the three sanitation shares and the three
' water-access shares, and stores observed minus predicted as shift terms. It also turns asset
' lifetimes into depreciation rates and calibrates shifts for wastewater collection and treatment.
' It then copies current values into saved, pre-budget and base-forecast arrays held at module
' level, so it must run before any code that indexes them. Last, it writes SANITATION and WATSAFE
' as proximate-driver rows, either directly or through a posted buffer.
Option Strict Off
Imports ifs.Data
Imports System.Math
Imports System.Threading.Tasks.Dataflow

Partial Public Module Infrastructure
    ''' <summary>
    ''' Per-region wastewater growth rates. After the ReDim every entry is Nothing, and entries are
    ''' filled only when growth rates are loaded outside historic mode.
    ''' </summary>
    Public WATWASTEGR As Single?()
    ''' <summary>
    ''' Base-forecast copy of WATWASTEGR, taken region by region in the main loop; in historic mode
    ''' it copies Nothing values.
    ''' </summary>
    Public WatWasteGRBF As Single?()

    Public Sub IFsInfraWATSAN1FirstYear(context As IForecastContext)

        ' sErrorSub names the current stage for error reporting and is reset before and after
        ' growth-rate loading.
        sErrorSub = "IFsInfraWatSan1"

        ' ReDim without Preserve clears earlier contents. Arrays are sized NR, and the second
        ' dimension is sized 3, so the loops below use indexes 1..NR and 1..3 and leave index 0
        ' unused.
        ReDim SANITATIONShift(NR, 3)
        ReDim WATSAFEShift(NR, 3)
        ReDim SANITATION2(NR, 3)
        ReDim SANITATIONShift2(NR, 3)
        ReDim WATSAFE2(NR, 3)
        ReDim WATSAFEShift2(NR, 3)
        ReDim SSANITATION(NR, 3)
        ReDim sssanitation(NR, 3)
        ReDim SWATSAFE(NR, 3)
        ReDim iWatSafeNone(NR)
        ReDim iSanitationHH(NR)
        ' Only entries 7 to 11 are written below, so NInfraType must be at least 11.
        ReDim DeppcntWS(NInfraType)
        ReDim sHHSIZEWS(NR)
        ReDim WATWASTEGR(NR)
        ReDim WATWASTETREATGR(NR)
        ReDim SWATWASTETREAT(NR)
        ReDim sWATWASTE(NR)
        ReDim WatWasteTreatShift(NR)
        ReDim iWatWasteTreatCost(NR)
        ReDim WatSafeGR(NR, 3)
        ReDim SanitationGR(NR, 3)
        ReDim sGDPPCP(NR)
        ReDim SINFRAINDTRAD(NR)
        ReDim SINFRAINDICT(NR)
        ReDim SINFRAINDTRADDEM(NR)
        ReDim SINFRAINDICTDEM(NR)
        ReDim SSINFRAINDICTDEM(NR)
        ReDim SSINFRAINDICT(NR)
        ReDim PreMultWATWASTE(NR)
        ReDim WatWasteColShift(NR)
        ReDim SANITATIONBF(NR, 3)
        ReDim WatSafeBF(NR, 3)
        ReDim sSanitationBF(NR, 3)
        ReDim sWatSafeBF(NR, 3)
        ReDim iSanitation(NR, 3)
        ReDim WATWASTEBF(NR)
        ReDim PreMultWATWASTEBF(NR)
        ReDim WatWasteGRBF(NR)
        ReDim WatWasteTreatBF(NR)
        ReDim sWATSAFEPreMult(NR, 3)
        ReDim sSanitationPreMult(NR, 3)
        ReDim sPreBudSanitation(NR, 3)
        ReDim sPreBudWATSAFE(NR, 3)
        ReDim WATERFILTEREDI(NR, 3)
        ReDim Deppcnt(NInfraType)
        ReDim GDPPCPGR(NR)

        Dim i As Integer
        Dim Agrain1, BB, INCOMELT1Prev, Educ25, rx, ruban, poprep, popurbanprep As Single
        Dim v1, v2 As Double
        For i = 1 To NR
            ' Per-capita growth as (1+g)/(1+p)-1 = (g-p)/(1+p), with p = POPR/100; for igdpr 0.05
            ' and POPR 2 this gives 0.03/1.02 ≈ 0.0294. It is used to deflate current per-capita
            ' GDP back one year.
            GDPPCPGR(i) = (igdpr(i) - POPR(i) / 100) / (1 + POPR(i) / 100)
        Next

        sErrorSub = "IFsInfraWatSan1 - Loading Growth Rates"
        ' In historic mode the growth-rate arrays are not loaded, so WatSafeGR and SanitationGR
        ' keep the zeros from their ReDim.
        If Not context.HistoricMode Then
            Commons.LoadGrowthRatesOneDim("WATWASTEGR", WATWASTEGR, context)
            Commons.LoadGrowthRatesTwoDim("WATSAFEGR", WatSafeGR, context)
            Commons.LoadGrowthRatesTwoDim("SANITATIONGR", SanitationGR, context)
        End If

        sErrorSub = "IFsInfraWatSan1"
        For i = 1 To NR

            ' ruban is overwritten at once with the previous-year rural percent. Example: POP 100,
            ' POPR 2 gives 98.04; POPURBAN 50, POPURBGR 3 gives 48.54; rural 49.50, so ruban ≈
            ' 50.49.
            ruban = POP(i) - POPURBAN(i)
            poprep = POP(i) / (1 + POPR(i) / 100)
            popurbanprep = POPURBAN(i) / (1 + POPURBGR(i) / 100)
            BB = poprep - popurbanprep
            ruban = BB / poprep * 100

            ' GDS column 2 as a percent of GDP, divided by 1+GDPPCPGR, is the value the full
            ' models take as GovtHl%GDP.
            rx = GDS(i, 2) / GDP(i) * 100 / (1 + GDPPCPGR(i))
            INCOMELT1Prev = EstIncomeLt1PcntPrevious(i, context)
            Agrain1 = EDYRSAG25(i, 3) * 0.995
            Dim Pop1 As Single
            Pop1 = 0
            ' AnalFunc writes the regression result into Pop1, and Exp turns it into odds for one
            ' category over the third.
            AnalFunc("Percent of People with No Access to Sanitation Full Model", {rx, (GDPPCP(i) / (1 + GDPPCPGR(i))), CSng(Agrain1), INCOMELT1Prev}, Pop1, {"GovtHl%GDP", "GDPPCP", "Educ25", "INCOMELT1"}, context)
            v1 = Exp(Pop1)

            AnalFunc("Percent of People with Access to Improved Sanitation but no HC Full Model", {rx, (GDPPCP(i) / (1 + GDPPCPGR(i))), CSng(Agrain1), INCOMELT1Prev}, Pop1, {"GovtHl%GDP", "GDPPCP", "Educ25", "INCOMELT1"}, context)
            v2 = Exp(Pop1)

            ' Shares are v1/(1+v1+v2), v2/(1+v1+v2) and 1/(1+v1+v2), times 100. Example: logs 0
            ' and ln 2 give v1=1 and v2=2, so the shares are 25, 50 and 25. Each share is floored
            ' at 0.0001.
            Pop1 = CSng(v1 / (1 + v1 + v2) * 100)
            Pop1 = CSng(AMAX(Pop1, 0.0001))
            '   insert here replacing sanitation with exogenous forecast, if exists
            If sanitationexovals(i, 1) > -100.0 Then SANITATION(i, 1) = sanitationexovals(i, 1)
            ' A value of -100 or less means there is no exogenous value. The override comes before
            ' the shifts, so the shifts calibrate to the replaced values.
            If sanitationexovals(i, 2) > -100.0 Then SANITATION(i, 2) = sanitationexovals(i, 2)
            If sanitationexovals(i, 3) > -100.0 Then SANITATION(i, 3) = sanitationexovals(i, 3)
            ' Observed minus predicted, so adding the shift to a later prediction gives back this
            ' year's observed share.
            SANITATIONShift(i, 1) = SANITATION(i, 1) - Pop1
            Pop1 = CSng(v2 / (1 + v1 + v2) * 100)
            Pop1 = CSng(AMAX(Pop1, 0.0001))
            SANITATIONShift(i, 2) = SANITATION(i, 2) - Pop1
            Pop1 = CSng(1 / (1 + v1 + v2) * 100)
            Pop1 = CSng(AMAX(Pop1, 0.0001))
            SANITATIONShift(i, 3) = SANITATION(i, 3) - Pop1

            ' The second model uses current, undeflated GDPPCP and education and fills the
            ' separate SANITATIONShift2 set.
            AnalFunc("Percent of People with No Access to Sanitation", {GDPPCP(i), EDYRSAG25(i, 3)}, Pop1, {"GDPPCP", "Educ25"}, context)
            v1 = Exp(Pop1)

            AnalFunc("Percent of People with Access to Improved Sanitation but no HC", {GDPPCP(i), EDYRSAG25(i, 3)}, Pop1, {"GDPPCP", "Educ25"}, context)
            v2 = Exp(Pop1)

            Pop1 = CSng(v1 / (1 + v1 + v2) * 100)
            Pop1 = CSng(AMAX(Pop1, 0.0001))
            SANITATIONShift2(i, 1) = SANITATION(i, 1) - Pop1
            Pop1 = CSng(v2 / (1 + v1 + v2) * 100)
            Pop1 = CSng(AMAX(Pop1, 0.0001))
            SANITATIONShift2(i, 2) = SANITATION(i, 2) - Pop1
            Pop1 = CSng(1 / (1 + v1 + v2) * 100)
            Pop1 = CSng(AMAX(Pop1, 0.0001))
            SANITATIONShift2(i, 3) = SANITATION(i, 3) - Pop1

            ' This runs after both shift sets are computed, so any change it makes reaches the
            ' saved copies below but not the shifts. The year passed is the previous year.
            If ifsexomodelid > 0.0 Then ReplaceVarWithExogenousForecastxReg("SANITATION", "Improved", "", CStr(CShort(FirstYear + IY) - 1), i, context, False, 0, -5)

            Dim j As Integer

            For j = 1 To 3
                SSANITATION(i, j) = SANITATION(i, j)
                sssanitation(i, j) = SANITATION(i, j)
                sPreBudSanitation(i, j) = SANITATION(i, j)
            Next

            iSanitationHH(i) = SANITATION(i, 3)

            Pop1 = 0
            ' The water models use the same inputs as the sanitation models plus the rural
            ' population percent.
            AnalFunc("Percent of People with No Access to Clean Water Full Model", {ruban, rx, GDPPCP(i) / (1 + GDPPCPGR(i)), CSng(Agrain1), INCOMELT1Prev}, Pop1, {"PopRural%", "GovtHl%GDP", "GDPPCP", "Educ25", "INCOMELT1"}, context)
            v1 = Exp(Pop1)

            AnalFunc("Percent of People with Improved Access to Clean Water but No HC Full Model", {ruban, rx, GDPPCP(i) / (1 + GDPPCPGR(i)), CSng(Agrain1), INCOMELT1Prev}, Pop1, {"PopRural%", "GovtHl%GDP", "GDPPCP", "Educ25", "INCOMELT1"}, context)
            v2 = Exp(Pop1)
            Pop1 = CSng(v1 / (1 + v1 + v2) * 100)
            Pop1 = CSng(AMAX(Pop1, 0.0001))
            '   insert here replacing watsafe with exogenous forecast, if exists
            If watsafeexovals(i, 1) > -100.0 Then WATSAFE(i, 1) = watsafeexovals(i, 1)
            If watsafeexovals(i, 2) > -100.0 Then WATSAFE(i, 2) = watsafeexovals(i, 2)
            If watsafeexovals(i, 3) > -100.0 Then WATSAFE(i, 3) = watsafeexovals(i, 3)
            WATSAFEShift(i, 1) = WATSAFE(i, 1) - Pop1
            Pop1 = CSng(v2 / (1 + v1 + v2) * 100)
            Pop1 = CSng(AMAX(Pop1, 0.0001))
            WATSAFEShift(i, 2) = WATSAFE(i, 2) - Pop1
            Pop1 = CSng(1 / (1 + v1 + v2) * 100)
            Pop1 = CSng(AMAX(Pop1, 0.0001))
            WATSAFEShift(i, 3) = WATSAFE(i, 3) - Pop1

            AnalFunc("Percent of People with No Access to Clean Water", {GDPPCP(i), EDYRSAG25(i, 3)}, Pop1, {"GDPPCP", "Educ25"}, context)
            v1 = Exp(Pop1)

            AnalFunc("Percent of People with Improved Access to Clean Water but No HC", {GDPPCP(i), EDYRSAG25(i, 3)}, Pop1, {"GDPPCP", "Educ25"}, context)
            v2 = Exp(Pop1)
            Pop1 = CSng(v1 / (1 + v1 + v2) * 100)
            Pop1 = CSng(AMAX(Pop1, 0.0001))
            WATSAFEShift2(i, 1) = WATSAFE(i, 1) - Pop1
            Pop1 = CSng(v2 / (1 + v1 + v2) * 100)
            Pop1 = CSng(AMAX(Pop1, 0.0001))
            WATSAFEShift2(i, 2) = WATSAFE(i, 2) - Pop1
            Pop1 = CSng(1 / (1 + v1 + v2) * 100)
            Pop1 = CSng(AMAX(Pop1, 0.0001))
            WATSAFEShift2(i, 3) = WATSAFE(i, 3) - Pop1

            ' Each rate is r = 2^(1/life) - 1, so (1+r)^life = 2; a life of 20 gives about 0.0353.
            ' The result does not depend on the region, so each pass writes the same values.
            DeppcntWS(9) = Math.Exp(Math.Log(2) / SANITATIONLIFE) - 1
            DeppcntWS(10) = Math.Exp(Math.Log(2) / SANITATIONIMPLIFE) - 1
            DeppcntWS(7) = Math.Exp(Math.Log(2) / WATSAFELIFE) - 1
            DeppcntWS(8) = Math.Exp(Math.Log(2) / WATSAFEIMPLIFE) - 1
            DeppcntWS(11) = Math.Exp(Math.Log(2) / WATWASTETREATLIFE) - 1
            Deppcnt(9) = DeppcntWS(9)
            Deppcnt(10) = DeppcntWS(10)
            Deppcnt(7) = DeppcntWS(7)
            Deppcnt(8) = DeppcntWS(8)
            Deppcnt(11) = DeppcntWS(11)

            ' Educ25 is reused here to hold the urban percent of population.
            Educ25 = 100 * POPURBAN(i) / POP(i)
            ' The collection prediction is a logistic scaled by SANITATION(i,3), so it cannot
            ' exceed that share.
            Prediction = CSng(SANITATION(i, 3) / (1 + Exp(2.339779 - 0.042719 * GDPPCP(i) - 0.041923 * Educ25)))
            WatWasteColShift(i) = WATWASTE(i) - Prediction

            ' The treatment prediction is a logistic out of 100, driven by deflated GDPPCP and by
            ' WATWASTE.
            Prediction = CSng(100 / (1 + Math.Exp(2.4821024086192 - 0.0382380937051429 * GDPPCP(i) / (1 + GDPPCPGR(i)) - 0.0288342684215034 * WATWASTE(i))))
            WatWasteTreatShift(i) = WATWASTETREAT(i) - Prediction
            sHHSIZEWS(i) = HHSIZE(i)
            ' As for SANITATION, this replacement comes after the WATSAFE shifts and before the
            ' snapshots.
            If ifsexomodelid > 0.0 Then ReplaceVarWithExogenousForecastxReg("WATSAFE", "Piped", "", CStr(CShort(FirstYear + IY) - 1), i, context, False, 0, -5)

            For j = 1 To 3
                SWATSAFE(i, j) = WATSAFE(i, j)
                sPreBudWATSAFE(i, j) = WATSAFE(i, j)
            Next j

            iWatSafeNone(i) = WATSAFE(i, 1)

            iWatWasteTreatCost(i) = WATWASTETREATCOST(i)
            SWATWASTETREAT(i) = WATWASTETREAT(i)
            sWATWASTE(i) = WATWASTE(i)
            PreMultWATWASTE(i) = WATWASTE(i)

            sGDPPCP(i) = GDPPCP(i)

            ' The pre-multiplier and BF copies start equal to the first-year values, including any
            ' exogenous replacement.
            For j = 1 To 3
                sSanitationPreMult(i, j) = SANITATION(i, j)
                sWATSAFEPreMult(i, j) = WATSAFE(i, j)
                SANITATIONBF(i, j) = SANITATION(i, j)
                sSanitationBF(i, j) = SANITATION(i, j)
                WatSafeBF(i, j) = WATSAFE(i, j)
                sWatSafeBF(i, j) = WATSAFE(i, j)
                iSanitation(i, j) = SANITATION(i, j)
            Next

            WATWASTEBF(i) = WATWASTE(i)
            PreMultWATWASTEBF(i) = WATWASTE(i)
            WatWasteGRBF(i) = WATWASTEGR(i)
            WatWasteTreatBF(i) = WATWASTETREAT(i)

            For j = 1 To 3
                ' Keeps the first-year water-filtered shares for later comparison.
                WATERFILTEREDI(i, j) = WATERFILTERED(i, j)
            Next j

        Next

        ' The rows are written for the year before the current one, and only when both switches
        ' are below 1. The delegates run later, so they get the year and copies of SANITATION and
        ' WATSAFE as they are when posted.
        If watsafenewsw < 1 And watsafefwdsw < 1 Then
            If MultiThreading Then
            Dim sanCopy = DirectCast(SANITATION.Clone(), Single(,)), watCopy = DirectCast(WATSAFE.Clone(), Single(,)), proxYear = CShort(IY + FirstYear) - 1
            ifs_buffer.Post(Sub() ifsPopWorkDB.BulkInsertHLProxDrivers(sanCopy, NR, proxYear, "SANITATION", 3))
            ifs_buffer.Post(Sub() ifsPopWorkDB.BulkInsertHLProxDrivers(watCopy, NR, proxYear, "WATSAFE", 3))
            Else
                ' This call runs immediately on the live arrays, so nothing can change them before
                ' it finishes.
                ifsPopWorkDB.BulkInsertHLProxDrivers(SANITATION, NR, CShort(IY + FirstYear) - 1, "SANITATION", 3)
                ifsPopWorkDB.BulkInsertHLProxDrivers(WATSAFE, NR, CShort(IY + FirstYear) - 1, "WATSAFE", 3)
            End If
        End If

    End Sub

End Module
