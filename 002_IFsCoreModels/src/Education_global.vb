' Sets up and advances each region's education budget, per-student spending and average years of
' schooling. BudgetInitialize splits the present education cost into shares by level, stored in
' GDSED, and a spending-to-cost ratio. It also measures how far each level's per-student spending
' sits from a GDP-per-capita table curve. IFsEduc1AllYears fills the attainment arrays for every
' region through CalcEducationyears. In every year after the first, it reads the GDSED shares back
' with a spendcostRI ratio and rescales per-student spending to the budget. It then saves
' carry-over values per region, runs a quality routine chosen by the year, and calls WritetoPOPDB.
Imports IFs.Data
Partial Public Module Education
#Region "Variable Declares"

    '6 More. Most of them otherwise dimensioned as part of Schooling Enrollment and Schooling Duration Vars.
    '(NR,NG)           :EDYRSAG20TO29: 0.   Average years of education Males,Fem for Age20-29

#End Region
#Region "Setup Helpers"
    ''' <summary>
    ''' Works on one region R. It writes GDSED(R,1..4), EDEXPERSEC(R) and the calexpperstud arrays,
    ''' and returns spendcostRI, the four shifts (actual per-student percent minus the table value)
    ''' and the years-ahead counts through its ByRef arguments.
    ''' </summary>
    Private Sub BudgetInitialize(ByVal R As Integer, ByRef spendcostRI As Single, ByRef edexpperPriShift As Single,
                                 ByRef edexpperSecLowrShift As Single, ByRef edexpperSecUpprShift As Single, ByRef edexpperTerShift As Single, ByRef YrsAheadUSec As Single, ByRef YrsAheadTer As Single, context As IForecastContext)

        ' Budget and cost are both multiplied by x, so x cancels in every share and ratio below;
        ' with x = 1 nothing is scaled.
        Dim x As Single = 1.0 'x is % more educational spending that would reach commitment
        'Current Education Budget, excluding capital costs
        Dim gdspred As Single = GDS(R, 3) * x
        ' With the /1000 at the cost step, each level's cost equals EDEXPER*GDPPC*students/100,
        ' the same form IFsEduc1AllYears uses. Example: 20 percent, GDPPC 10 and 500 students give
        ' 20*10*10/1000*500 = 1000.
        Dim expperpri As Single = EDEXPERPRI(R) * GDPPC(R) * 10
        Dim expperseclo As Single = EDEXPERSECLOWR(R) * GDPPC(R) * 10

        Dim expperseclu As Single = EDEXPERSECUPPR(R) * GDPPC(R) * 10

        Dim expperter As Single = EDEXPERTER(R) * GDPPC(R) * 10
        Dim costpripu As Single = expperpri / 1000 * (EDPRITOT(R, 1) + EDPRITOT(R, 2))

        Dim costseclo As Single = expperseclo / 1000 * (EDSECLOWRTOT(R, 1) + EDSECLOWRTOT(R, 2))
        Dim costsecup As Single = expperseclu / 1000 * (EDSECUPPRTOT(R, 1) + EDSECUPPRTOT(R, 2))

        Dim costterpu As Single = expperter / 1000 * (EDTERTOT(R, 1) + EDTERTOT(R, 2))
        Dim costsecv As Single

        costsecv = costseclo + costsecup
        ' Secondary percent as an enrollment-weighted mix of lower and upper: the two costs are
        ' added, divided by the EDSECTOT head count and GDPPC, and scaled back to percent.
        ' Example: lower 20 with 300 students and upper 30 with 200, with EDSECTOT 500, give
        ' (6000+6000)/500 = 24.
        EDEXPERSEC(R) = 100 * costsecv / (EDSECTOT(R, 1) + EDSECTOT(R, 2)) / GDPPC(R)

        Dim costpres As Single = costpripu + costsecv + costterpu

        costpres = costpres * x
        Dim costsav As Single = gdspred - costpres

        ' Each level's share of present cost, so the four sum to 1 when costpres is positive. The
        ' 0.0000001 floor stops a zero-cost region from dividing by zero, leaving every share near
        ' 0.
        GDSED(R, 1) = costpripu * x / AMAX(0.0000001, costpres)
        GDSED(R, 2) = costseclo * x / AMAX(0.0000001, costpres)
        GDSED(R, 3) = costsecup * x / AMAX(0.0000001, costpres)
        GDSED(R, 4) = costterpu * x / AMAX(0.0000001, costpres)
        ' Spending over cost, rounded to four places. Example: spending 10 and cost 8 give 1.25.
        ' Later years divide spending by such a ratio, so the base-year gap carries forward.
        spendcostRI = Math.Round(gdspred / AMAX(0.0000001, costpres), 4)


        'beginning of extrapolation  Part
        If context.HistoricMode Then XYTABL("GDP/Capita (PPP) Versus Primary Expenditures Per Student as % of GDPPC (1970)", Amin(GDPPCP(R), 30), calexpperstudpri(R), context)
        If Not context.HistoricMode Then XYTABL("GDP/Capita (PPP) Versus Primary Expenditures Per Student as % of GDPPC (MostRecent)", Amin(GDPPCP(R), 30), calexpperstudpri(R), context)
        ' A positive shift means the region spends more per student than the curve gives at its
        ' income.
        edexpperPriShift = EDEXPERPRI(R) - calexpperstudpri(R)

        XYTABL("GDP/Capita (PPP) Versus Secondary Lower Exp Per Student as % of GDPPC (MostRecent)", Amin(GDPPCP(R), 30), calexpperstudseclowr(R), context)
        edexpperSecLowrShift = EDEXPERSECLOWR(R) - calexpperstudseclowr(R)

        ' The first upper-secondary pass uses uncapped GDP per capita and is floored at lower
        ' secondary plus 2 points. The shift from this pass sets only YrsAheadUSec.
        XYTABL("GDP/Capita (PPP) Versus Secondary Upper Exp Per Student as % of GDPPC (MostRecent)", GDPPCP(R), calexpperstudsecuppr(R), context)
        calexpperstudsecuppr(R) = AMAX(calexpperstudseclowr(R) + 2, calexpperstudsecuppr(R)) 'secondary upper >= secondary lower
        edexpperSecUpprShift = EDEXPERSECUPPR(R) - calexpperstudsecuppr(R)
        ' Whole part of the absolute shift, capped at 25. Example: a shift of -3.7 gives 3, and a
        ' shift of 40 gives 25.
        YrsAheadUSec = Math.Floor(Amin(25, Math.Abs(edexpperSecUpprShift)))
        Dim GDPPCPMax As Single = Amin(GDPPCP(R), 30)
        ' The capped lookup overwrites the floored value, and the shift returned to the caller
        ' comes from this pass.
        XYTABL("GDP/Capita (PPP) Versus Secondary Upper Exp Per Student as % of GDPPC (MostRecent)", GDPPCPMax, calexpperstudsecuppr(R), context)
        edexpperSecUpprShift = EDEXPERSECUPPR(R) - calexpperstudsecuppr(R)

        ' Tertiary repeats the upper-secondary pattern: an uncapped lookup, a floor at upper
        ' secondary plus 2, YrsAheadTer from that shift, then a capped lookup for the final shift.
        If context.HistoricMode Then XYTABL("GDP/Capita (PPP) Versus Tertiary Expenditures Per Student as % of GDPPC (1970)", GDPPCP(R), calexpperstudter(R), context)
        If Not context.HistoricMode Then XYTABL("GDP/Capita (PPP) Versus Tertiary Expenditures Per Student EP as % of GDPPC (MostRecent)", GDPPCP(R), calexpperstudter(R), context)
        calexpperstudter(R) = AMAX(calexpperstudsecuppr(R) + 2, calexpperstudter(R))
        edexpperTerShift = EDEXPERTER(R) - calexpperstudter(R)
        YrsAheadTer = Math.Floor(Amin(25, Math.Abs(edexpperTerShift)))
        GDPPCPMax = Amin(GDPPCP(R), 30)
        If context.HistoricMode Then XYTABL("GDP/Capita (PPP) Versus Tertiary Expenditures Per Student as % of GDPPC (1970)", GDPPCPMax, calexpperstudter(R), context)
        If Not context.HistoricMode Then XYTABL("GDP/Capita (PPP) Versus Tertiary Expenditures Per Student EP as % of GDPPC (MostRecent)", GDPPCPMax, calexpperstudter(R), context)
        edexpperTerShift = EDEXPERTER(R) - calexpperstudter(R)

    End Sub
    ''' <summary>
    ''' Sums enrollment percent times level length for one gender, with tertiary fixed at 5 years,
    ''' then divides by 100. Example: 100*6 + 80*3 + 60*3 + 20*5 = 1120, giving 11.2.
    ''' </summary>
    Private Function CalcSLE(ByVal R As Integer, ByVal gndr As Integer) As Single
        Return (((EDPRIENRG(R, gndr) * (edprilen(R))) + (EDSECLOWRENRG(R, gndr) * (edseclowrlen(R))) + ((EDSECUPPRENRG(R, gndr) * (edsecupprlen(R))) + (EDTERENRG(R, gndr) * (5)))) / 100)

    End Function
#End Region
#Region "IFsEduc"
    ''' <summary>
    ''' This subroutine calculates education availibilty, demand and constraint 
    ''' </summary> 
    Public Sub IFsEduc1AllYears(context As IForecastContext)

        ' Set to True just before its only test, so the rescaling block runs whenever the budget
        ' branch is entered.
        Dim convtochange As Boolean
        Dim costsecv, costpres, costsav As Single


        'These Primary variables accumulate to give total education spending by the primary ministry of education.

        Dim expperpri, expperseclo, expperseclu, expperter As Single   'if the ‘EDEXPER’ variables represent the average cost of educating a student


        ' This first pass fills the attainment arrays for all regions before the second pass does
        ' any budget work.
        For R As Integer = 1 To NR

            CalcEducationyears(IY, R, pristudents, seclowrstudents, secupprstudents, terstudents, EdPriPopPer, EdUpprSecPopPer, EdTerPopPer, edyrsag15to24difi(R, 1), edyrsag15to24difi(R, 2), EdPartialPopPer15to24, sEdPartialPopPer15to24, edyrsag20to29difi(R, 1), edyrsag20to29difi(R, 2), EdPartialPopPer20to29, sEdPartialPopPer20to29, edyrsag15difi(R, 1), edyrsag15difi(R, 2), EdPartialPopPer15, sEdPartialPopPer15, edyrsag25difi(R, 1), edyrsag25difi(R, 2), EdPartialPopPer25, sEdPartialPopPer25)
            ' When an exogenous model is set, the computed EDYRSAG15 and EDYRSAG25 values for year
            ' FirstYear + IY - 1 are replaced for male, female and total. This happens before the
            ' copies below are saved.
            If ifsExomodelid > 0 Then
                ReplaceVarWithExogenousForecastxReg("EDYRSAG15", "Male", "", CStr(FirstYear + IY - 1), R, context, False, 0, -5)
                ReplaceVarWithExogenousForecastxReg("EDYRSAG15", "Female", "", CStr(FirstYear + IY - 1), R, context, False, 0, -5)
                ReplaceVarWithExogenousForecastxReg("EDYRSAG15", "Total", "", CStr(FirstYear + IY - 1), R, context, False, 0, -5)
                ReplaceVarWithExogenousForecastxReg("EDYRSAG25", "Male", "", CStr(FirstYear + IY - 1), R, context, False, 0, -5)
                ReplaceVarWithExogenousForecastxReg("EDYRSAG25", "Female", "", CStr(FirstYear + IY - 1), R, context, False, 0, -5)
                ReplaceVarWithExogenousForecastxReg("EDYRSAG25", "Total", "", CStr(FirstYear + IY - 1), R, context, False, 0, -5)
            End If
            ' The copies are taken after any replacement, so they hold the values actually used
            ' this year.
            SEDYRSAG25(R, 3) = EDYRSAG25(R, 3)
            SEDYRSAG25(R, 2) = EDYRSAG25(R, 2)
            SEDYRSAG25(R, 1) = EDYRSAG25(R, 1)


            SEDYRSAG15v2(R, 3) = EDYRSAG15(R, 3)
            SEDYRSAG15v2(R, 2) = EDYRSAG15(R, 2)
            SEDYRSAG15v2(R, 1) = EDYRSAG15(R, 1)

        Next
        For R As Integer = 1 To NR

            ' With no goal switched on, the primary spending goal defaults to the initial
            ' per-student value.
            If edprigoalexperon(R) = 0 Then
                edprigoalexper(R) = EDEXPERPRII(R)
            End If
            sEdPriPTR(R) = EDPRIPTR(R)

            'Calculation of cost disaggregation by educational level

            If IY > 1 Then
                ' Only from the second year, and only where budget linking is on, is each level's
                ' per-student percent rescaled so that its cost matches its budget.
                If edbudgon(R) > 0 Then
                    Dim gdspredprevpri, gdspredprevseclowr, gdspredprevsecuppr, gdspredprevter As Single
                    convtochange = True
                    'Primary
                    If convtochange Then

                        convtoexchange(R) = 1

                        ' The level budget is spending times its base share divided by the ratio.
                        ' The cost is percent times GDPPC times enrollment /100, and the percent
                        ' is multiplied by budget/cost. Example: budget 5 and cost 4 raise
                        ' EDEXPERPRI by 1.25, so the cost becomes 5. The other levels repeat these
                        ' steps.
                        gdspredprevpri = (GDS(R, 3) * GDSED(R, 1) / AMAX(0.0000001, spendcostRI(R)))
                        expperpri = (EDEXPERPRI(R) * GDPPC(R) * (EDPRITOT(R, 1) + EDPRITOT(R, 2))) / 100
                        EDEXPERPRI(R) = (EDEXPERPRI(R) * gdspredprevpri / AMAX(0.000001, expperpri))
                        'Secondary
                        gdspredprevseclowr = (GDS(R, 3) * GDSED(R, 2) / AMAX(0.0000001, spendcostRI(R)))
                        expperseclo = (EDEXPERSECLOWR(R) * GDPPC(R) * (EDSECLOWRTOT(R, 1) + EDSECLOWRTOT(R, 2))) / 100
                        EDEXPERSECLOWR(R) = EDEXPERSECLOWR(R) * gdspredprevseclowr / AMAX(0.000001, expperseclo)
                        gdspredprevsecuppr = ((GDS(R, 3) * GDSED(R, 3)) / AMAX(0.0000001, spendcostRI(R)))
                        expperseclu = (EDEXPERSECUPPR(R) * GDPPC(R) * (EDSECUPPRTOT(R, 1) + EDSECUPPRTOT(R, 2))) / 100
                        EDEXPERSECUPPR(R) = EDEXPERSECUPPR(R) * gdspredprevsecuppr / AMAX(0.000001, expperseclu)
                        'tertiary
                        gdspredprevter = (GDS(R, 3) * GDSED(R, 4) / AMAX(0.0000001, spendcostRI(R)))
                        expperter = (EDEXPERTER(R) * GDPPC(R) * (EDTERTOT(R, 1) + EDTERTOT(R, 2))) / 100
                        EDEXPERTER(R) = EDEXPERTER(R) * gdspredprevter / AMAX(0.000001, expperter)

                    End If

                    Dim gdspred As Single = (GDS(R, 3) * convtoexchange(R))
                    gdspred = gdspred / spendcostRI(R)

                    expperpri = (EDEXPERPRI(R) * GDPPC(R) * (EDPRITOT(R, 1) + EDPRITOT(R, 2))) / 100

                    expperseclo = (EDEXPERSECLOWR(R) * GDPPC(R) * (EDSECLOWRTOT(R, 1) + EDSECLOWRTOT(R, 2))) / 100
                    expperseclu = (EDEXPERSECUPPR(R) * GDPPC(R) * (EDSECUPPRTOT(R, 1) + EDSECUPPRTOT(R, 2))) / 100
                    expperter = (EDEXPERTER(R) * GDPPC(R) * (EDTERTOT(R, 1) + EDTERTOT(R, 2))) / 100

                    costsecv = expperseclo + expperseclu
                    costpres = (expperpri + costsecv + expperter) * convtoexchange(R)

                    costsav = gdspred - costpres
                End If

                ' Runs every year after the first, even with budget linking off, and sees any
                ' rescaled per-student values.
                Call EdCostDelta(R, sCostPerDelta, iEDEXPERPRI(R), iEDEXPERSECLOWR(R), iEDEXPERSECUPPR(R), iEDEXPERTER(R))
            End If
            EDTOTCOST(R) = SpendSumCalc(R)

            ' Saved after any rescaling, so the next year starts from the adjusted values.
            sEDEXPERPRI(R) = EDEXPERPRI(R)
            sEdExPerSecLowr(R) =EDEXPERSECLOWR(R)
            sEDEXPERSECUPPR(R) =EDEXPERSECUPPR(R)
            sEdExPerTer(R) =EDEXPERTER(R)
            sEDEXPERSEC(R) = EDEXPERSEC(R)


            ' Parity for vocational lower and upper secondary, each with its own graduation
            ' parameter and label.
            call GenderParityCalc(edseclowrgndreqgrad(R), EDSECLOWRVOC(R, 1), EDSECLOWRVOC(R, 2), "SecLowr")


            call GenderParityCalc(edsecupprgndreqgrad(R), EDSECUPPRVOC(R, 1), EDSECUPPRVOC(R, 2), "SecUppr")

            For gndr As Integer = 1 To NGender
                Call EducSaveForNextYear(R, gndr)
            Next

            'loop save OverageInGr1Pcnt(R, gndr)
            For gndr As Integer = 1 To NGender - 1
                ' The loop stops at NGender - 1, so the last gender index is not saved.
                sOvrAgeIntk_Pri(R, gndr) = OverageInGr1Pcnt(R, gndr)
            Next

            ' Ratio of tertiary enrollment for gender index 2 to index 1, rounded to five places.
            sEdTerEnrollGrossRAT(R) = Math.Round(EDTERENRG(R, 2) / EDTERENRG(R, 1), 5)

        Next

        ' The quality model runs once after all regions: one routine in year 1 and another in
        ' later years.
        If IY = 1 Then
            IFsEducQual1FirstYear(context)
        Else
            IFsEducQual1AllButFirstYear(context)
        End If

        WritetoPOPDB(context)

        '==========================================================================
        'Education Section End 

    End Sub

    ''' <summary>
    ''' Fills four attainment groups for region R. Each call passes a lower age and an upper bound,
    ''' giving 20 to 29 and 15 to 24, and 15 and 25 with bound 9999. Arrays passed ByVal are still
    ''' references, so the callee shares their contents with the caller.
    ''' </summary>
    Private Sub CalcEducationyears(ByVal IY As Integer, ByVal R As Integer, ByVal pristudents(,,) As Single, ByVal seclowrstudents(,,) As Single, ByVal secupprstudents(,,) As Single, ByVal terstudents(,,) As Single, ByVal EdPriPopPer(,,) As Single, ByVal EdUpprSecPopPer(,,) As Single, ByVal EdTerPopPer(,,) As Single,
                                   ByRef edyrsag15to24difiMal As Single, ByRef edyrsag15to24difiFem As Single, ByRef EdPartialPopPer15to24(,,) As Single, ByRef sEdPartialPopPer15to24(,,) As Single,
                                   ByRef edyrsag20to29difiMal As Single, ByRef edyrsag20to29difiFem As Single, ByRef EdPartialPopPer20to29(,,) As Single,
                                   ByRef sEdPartialPopPer20to29(,,) As Single, ByRef edyrsag15difiMal As Single, ByRef edyrsag15difiFem As Single, ByRef EdPartialPopPer15(,,) As Single,
                                   ByRef sEdPartialPopPer15(,,) As Single, ByRef edyrsag25difiMal As Single, ByRef edyrsag25difiFem As Single, ByRef EdPartialPopPer25(,,) As Single,
                                   ByRef sEdPartialPopPer25(,,) As Single)
        Call AverageEducationYearsLowrUppr(IY, R, 20, pristudents, seclowrstudents, secupprstudents, terstudents, EDYRSAG20TO29(R, 1), EDYRSAG20TO29(R, 2), EDYRSAG20TO29(R, 3), edyrsag20to29difiMal, edyrsag20to29difiFem, EdPriPopPer, EdUpprSecPopPer, EdTerPopPer, EdPartialPopPer20to29, sEdPartialPopPer20to29, 29)

        Call AverageEducationYearsLowrUppr(IY, R, 15, pristudents, seclowrstudents, secupprstudents, terstudents, EDYRSAG15TO24(R, 1), EDYRSAG15TO24(R, 2), EDYRSAG15TO24(R, 3), edyrsag15to24difiMal, edyrsag15to24difiFem, EdPriPopPer, EdUpprSecPopPer, EdTerPopPer, EdPartialPopPer15to24, sEdPartialPopPer15to24, 24)

        Call AverageEducationYearsLowrUppr(IY, R, 15, pristudents, seclowrstudents, secupprstudents, terstudents, EDYRSAG15(R, 1), EDYRSAG15(R, 2), EDYRSAG15(R, 3), edyrsag15difiMal, edyrsag15difiFem, EdPriPopPer, EdUpprSecPopPer, EdTerPopPer, EdPartialPopPer15, sEdPartialPopPer15, 9999)

        Call AverageEducationYearsLowrUppr(IY, R, 25, pristudents, seclowrstudents, secupprstudents, terstudents, EDYRSAG25(R, 1), EDYRSAG25(R, 2), EDYRSAG25(R, 3), edyrsag25difiMal, edyrsag25difiFem, EdPriPopPer, EdUpprSecPopPer, EdTerPopPer, EdPartialPopPer25, sEdPartialPopPer25, 9999)
    End Sub
#End Region
End Module
