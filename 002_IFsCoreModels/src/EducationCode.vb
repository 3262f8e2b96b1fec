' Education helpers that run per region R for the current year index IY and exchange results
' through shared module-level arrays. They save the year's education results to the population
' work database, derive security-driven enrollment and quality adjustments, and set per-student
' spending as a percent of GDP per capita for four school levels. They also turn intake and
' survival rates into enrollment, move gender flow rates toward caps or targets, and advance
' grade-by-grade cohorts. BudgetAllocation reads and rescales the EDEXPER arrays that
' PerStudentCostCalc fills, splitting the education budget share GDSED across levels; FlowFactor
' sizes a rate change from a budget ratio.
Imports System.Math
Imports ifs.Data
Imports System.Threading.Tasks.Dataflow


Partial Public Module Education


    ''' <summary>
    ''' Saves graduate shares and the years-of-education arrays (15+ and 25+) for calendar year IY +
    ''' FirstYear - 1, so IY = 1 maps to FirstYear. With MultiThreading the three inserts are posted
    ''' to ifs_buffer to run later; otherwise they run before this method returns.
    ''' </summary>
    Private Sub WritetoPOPDB(context As IForecastContext)

        If MultiThreading Then

            ' The posted lambdas run later, so they get the year and copies of these arrays as
            ' they are now.
            Dim edYear = IY + FirstYear - 1, agedstCopy = DirectCast(agedst.Clone(), Double(,,))
            Dim priCopy = DirectCast(EdPriPopPer.Clone(), Single(,,)), secCopy = DirectCast(EdUpprSecPopPer.Clone(), Single(,,)), terCopy = DirectCast(EdTerPopPer.Clone(), Single(,,))
            Dim yrsCopy = DirectCast(EdYears.Clone(), Single(,,)), yrs25Copy = DirectCast(EdYears25.Clone(), Single(,,))
            ifs_buffer.Post(Sub() ifsPopWorkDB.BulkInsertEdGrads(priCopy, secCopy, terCopy, agedstCopy, NCohorts, NR, edYear))
            ifs_buffer.Post(Sub() ifsPopWorkDB.BulkInsertEdYrs15(yrsCopy, NCohorts, NR, edYear))
            ifs_buffer.Post(Sub() ifsPopWorkDB.BulkInsertEdYrs25(yrs25Copy, NCohorts, NR, edYear))

        Else

            ' The synchronous path passes the live arrays, because each insert has finished before
            ' the model goes on to change them.
            ifsPopWorkDB.BulkInsertEdGrads(EdPriPopPer, EdUpprSecPopPer, EdTerPopPer, agedst, NCohorts, NR, IY + FirstYear - 1)
            ifsPopWorkDB.BulkInsertEdYrs15(EdYears, NCohorts, NR, IY + FirstYear - 1)
            ifsPopWorkDB.BulkInsertEdYrs25(EdYears25, NCohorts, NR, IY + FirstYear - 1)

        End If
    End Sub

    ''' <summary>
    ''' Compares the region's security index with the level expected from GDP per capita and scales
    ''' the gap by two elasticities. For example, an actual index of 0.6 against an expected 0.55
    ''' with enrollment elasticity 0.2 gives an enrollment impact of 0.01.
    ''' </summary>
    Private Sub CalSecurImpact(R As Integer, ByRef countryshift As Single, EdEnrImpactElast As Single, EdQualImpactElast As Single, context As IForecastContext)
        Dim calcecurimpact As Single

        TbName = "GDP/Capita (PPP 2011) Versus Government Security Index (" & CStr(BaseYear) & ") Log"
        ' The name built above is passed through getFunctionNameYrOrMstRct with BaseYear, and the
        ' name it returns is the table actually looked up.
        TbName = getFunctionNameYrOrMstRct(TbName, BaseYear, context)
        calcecurimpact = 0

        XYTABL(TbName, sGDPPCP(R), calcecurimpact, context)

        ' countryshift is ByRef and is set only when IY = 2, to actual minus table value; in later
        ' years the caller's stored value is reused, so the caller must keep it between years.
        If IY = 2 Then
            countryshift = SGOVINDSECUR(R) - calcecurimpact
        End If

        ' The expected index is the table value plus the country shift, which ConvergeOverTime
        ' moves toward 0 over 100.
        Dim securind_expect As Single = calcecurimpact + ConvergeOverTime(countryshift, 0, 100)

        Dim EdEnrImpact = (SGOVINDSECUR(R) - securind_expect) * EdEnrImpactElast
        Dim EdQualImpact = (SGOVINDSECUR(R) - securind_expect) * EdQualImpactElast

        ' The same impact is weighted per level: index 1 gets double, index 2 single and index 3
        ' triple for enrollment, while quality uses single at index 1 and double at index 2.
        EdEnrSecurImpact(R, 1) = EdEnrImpact * 2
        EdEnrSecurImpact(R, 2) = EdEnrImpact
        EdEnrSecurImpact(R, 3) = EdEnrImpact * 3
        EdQualSecurImpact(R, 1) = EdQualImpact
        EdQualSecurImpact(R, 2) = EdQualImpact * 2

    End Sub

    'Getting Per Student Cost
    Private Sub PerStudentCostCalc(R As Integer,
                                  pedexpperPriShift As Single,
                                  psEdPriPTR As Single,
                                  ByRef piEDEXPERPRI As Single,
                                  ByRef piASEDEXPERPRI As Single,
                                  psCostPerDeltaPri As Single,
                                  pedexpperSecLowrShift As Single,
                                  ByRef piEDEXPERSECLOWR As Single,
                                  ByRef piASEDEXPERSECLOWR As Single,
                                  psCostPerDeltaSecLowr As Single,
                                  pedexpperSecUpprShift As Single,
                                  ByRef psedexpperSecUpprShift As Single,
                                  ByRef piEDEXPERSECUPPR As Single,
                                  ByRef piASEDEXPERSECUPPR As Single,
                                  psCostPerDeltaSecUppr As Single,
                                  pYrsAhead_USec As Single,
                                  ByRef psedexpperTerShift As Single,
                                  pedexpperTerShift As Single,
                                  ByRef piEDEXPERTER As Single,
                                  ByRef piASEDEXPERTER As Single,
                                  sCostPerDeltaTer As Single,
                                  pYrsAhead_Ter As Single,
                                  context As IForecastContext)
        'calculate EXPERPRI from GDPPCP Per Switches
        If edprigoalexperon(R) = 1 Then
            ' With the goal switch on, the table lookup and convergence are skipped, but the
            ' urban/rural weighting and the PTR adjustment below still apply to the goal value.
            EDEXPERPRI(R) = edprigoalexper(R)
        Else
            'calculate EXPERPRI from GDPPCP Per Switches
            If context.HistoricMode Then
                ' GDP per capita is capped at 30 before the lookup, and historic mode reads the
                ' 1970 table instead of the most recent one.
                XYTABL("GDP/Capita (PPP) Versus Primary Expenditures Per Student as % of GDPPC (1970)", Amin(GDPPCP(R), 30), calexpperstudpri(R), context)
            Else
                XYTABL("GDP/Capita (PPP) Versus Primary Expenditures Per Student as % of GDPPC (MostRecent)", Amin(GDPPCP(R), 30), calexpperstudpri(R), context)
            End If

            edexppconv = 40

            ' The initial shift between data and table fades to 0 over 40 through
            ' ConvergeOverTime1, so the cost approaches the table value.
            EDEXPERPRI(R) = calexpperstudpri(R) + ConvergeOverTime1(pedexpperPriShift, 0, CInt(edexppconv))
        End If

        'weighted educ exprend by urban rural pop fractions
        Dim Upop = SPOPURBAN(R) / POP(R)
        Dim Rpop = 1 - Upop
        ' Example: 60% urban and a rural adjustment of 1.2 give E*0.6 + E*0.4*1.2 = 1.08*E.
        EDEXPERPRI(R) = EDEXPERPRI(R) * Upop + EDEXPERPRI(R) * Rpop * edpricostadjrural(R)

        ' Changes in PTR results in a change in cost of EDUC - Cost needs to Increase if PTR decreases - a ratio of old to new PTR to find % change in cost
        If EDPRIPTR(R) <> psEdPriPTR Then   ' psEdPriPTR is the previous years EDPRIPTR
            ' Cost scales with the inverse ratio of pupils per teacher. A drop from 40 to 32 gives
            ' denom 0.025, nom 0.03125 and chgptr 0.25, so cost is multiplied by 1.225 after the
            ' 0.9 damping.
            Dim denom As Single = 1 / psEdPriPTR
            Dim nom As Single = 1 / EDPRIPTR(R)
            Dim chgptr = (nom - denom) / denom
            EDEXPERPRI(R) = EDEXPERPRI(R) * (1 + chgptr * 0.9) ' dampen that change by 0.9
        End If

        ' The ByRef output keeps the cost after the multiplier but before psCostPerDeltaPri, while
        ' the module array also carries that delta factor; every level below follows the same
        ' split.
        piEDEXPERPRI = EDEXPERPRI(R) * edexperprim(R)
        EDEXPERPRI(R) = EDEXPERPRI(R) * psCostPerDeltaPri * edexperprim(R)


        ' Lower secondary has no goal switch and no historic branch; it always uses the most
        ' recent table.
        XYTABL("GDP/Capita (PPP) Versus Secondary Lower Exp Per Student as % of GDPPC (MostRecent)", Amin(GDPPCP(R), 30), calexpperstudseclowr(R), context)

        edexpslconv = 40

        EDEXPERSECLOWR(R) = calexpperstudseclowr(R) + ConvergeOverTime1(pedexpperSecLowrShift, 0, CInt(edexpslconv))

        piEDEXPERSECLOWR = EDEXPERSECLOWR(R) * edexperseclowrm(R)
        EDEXPERSECLOWR(R) = EDEXPERSECLOWR(R) * psCostPerDeltaSecLowr * edexperseclowrm(R)

        'Upper Secondary Education $ PPP
        Dim tmp As Single = Amin(GDPPCP(R), 30) 'min used to deal with high GDPPPP rare situations

        XYTABL("GDP/Capita (PPP) Versus Secondary Upper Exp Per Student as % of GDPPC (MostRecent)", tmp, calexpperstudsecuppr(R), context)

        edexpsuconv = 40

        ' Upper secondary is floored at 1 percent of GDP per capita before the multiplier and
        ' delta are applied, so the final value can still fall below 1.
        EDEXPERSECUPPR(R) = AMAX(1, calexpperstudsecuppr(R) + ConvergeOverTime1(pedexpperSecUpprShift, 0, CInt(edexpsuconv)))

        piEDEXPERSECUPPR = EDEXPERSECUPPR(R) * edexpersecupprm(R)

        EDEXPERSECUPPR(R) = EDEXPERSECUPPR(R) * psCostPerDeltaSecUppr * edexpersecupprm(R)

        'Tertiary Education $ PPP
        tmp = Amin(GDPPCP(R), 30)
        If context.HistoricMode Then
            XYTABL("GDP/Capita (PPP) Versus Tertiary Expenditures Per Student as % of GDPPC (1970)", tmp, calexpperstudter(R), context)
        Else
            XYTABL("GDP/Capita (PPP) Versus Tertiary Expenditures Per Student EP as % of GDPPC (MostRecent)", tmp, calexpperstudter(R), context)
        End If

        edexptconv = 40

        ' Tertiary uses the same pattern, with a floor of 5 applied before the multiplier.
        EDEXPERTER(R) = AMAX(5, calexpperstudter(R) + ConvergeOverTime1(pedexpperTerShift, 0, CInt(edexptconv)))

        piEDEXPERTER = EDEXPERTER(R) * edexperterm(R)
        EDEXPERTER(R) = EDEXPERTER(R) * sCostPerDeltaTer * edexperterm(R)
    End Sub

    ''' <summary>
    ''' Returns the average rate across the grades of a cycle for a given intake rate. A Dropout of
    ''' 9999 means "derive it from Surv", the percent of entrants reaching the last grade.
    ''' </summary>
    Private Function CalcEnrfromIntakeNSurv(lencycle As Integer, Intk As Single, Surv As Single, Optional Dropout As Single = 9999) As Single

        Dim CalcEnr As Single

        If Dropout = 9999 Then
            If lencycle = 1 Then
                Dropout = 0
            Else
                ' Survival S% over lencycle-1 transitions gives a per-grade dropout of
                ' 1-(S/100)^(1/(n-1)), and survival above 100 is clipped to zero dropout. Example:
                ' n=5 and S=81 give about 0.0513, and intake 100 gives
                ' (1+0.9487+0.9+0.8538+0.81)*100/5 = 90.25.
                Dropout = AMAX(0, 1 - (Surv / 100) ^ (1 / (lencycle - 1)))
            End If
        End If

        Dim m As Integer
        CalcEnr = Intk
        ' Each later grade keeps the intake shrunk by one more year of dropout; with lencycle = 1
        ' the result is just Intk.
        For m = 2 To lencycle
            CalcEnr = CalcEnr + Intk * (1 - Dropout) ^ (m - 1)
        Next

        CalcEnr = CalcEnr / lencycle

        Return CalcEnr
    End Function

    ''' <summary>
    ''' Moves a gender flow rate gflow_val toward flow_cap and keeps flow_val in step with it. A
    ''' positive trgtyr selects a straight-line target path; otherwise the growth rate GRate_gndr
    ''' drives a shaped increase or a decline.
    ''' </summary>
    Private Sub FlowGoals(ByRef gflow_val As Single, ByRef flow_val As Single, ByRef GRate_gndr As Single, ByVal GRate_Ttl As Single, ByRef max_gp As Single, flow_cap As Single, Optional ftype As Single = 3, Optional trgtyr As Single = 0, Optional initval As Single = 0)

        Dim tmpdeltval As Single = 0
        Dim tmpflowrval As Single = 0

        If trgtyr > 0 Then

            tmpdeltval = flow_cap
            ' The line goes from initval to flow_cap over trgtyr years, using IY-1 elapsed years.
            ' Example: initval 60, cap 100, trgtyr 20 and IY 11 give 60+10*40/20 = 80; the result
            ' never drops below the current flow_val.
            tmpdeltval = Amin(flow_cap, initval + Amin(trgtyr, IY - 1) * (tmpdeltval - initval) / trgtyr)
            gflow_val = AMAX(tmpdeltval, flow_val)
            flow_val = gflow_val

            Exit Sub
        End If

        ' The gender rate is pushed at least as far as the total rate in the total's direction, so
        ' a gender never trails the overall growth.
        If GRate_Ttl > 0 Then
            GRate_gndr = AMAX(GRate_gndr, GRate_Ttl)
        ElseIf GRate_Ttl < 0 Then
            GRate_gndr = Amin(GRate_gndr, GRate_Ttl)
        End If

        If GRate_gndr = 0 Then
            Exit Sub
        End If

        If GRate_gndr > 0 Then

            ' max_gp arrives as a percent of the cap and is overwritten with the absolute peak
            ' point, which the caller sees through ByRef.
            max_gp = flow_cap * max_gp / 100

            If ftype = 1 Then

                ' For ftype 1 the step rises linearly to full size at max_gp, then falls linearly
                ' to zero at the cap. Example: cap 100 and max_gp 50 give factor 0.5 at both 25
                ' and 75, so a rate of 2 adds 1.
                If gflow_val >= max_gp Then
                    tmpflowrval = (flow_cap - Amin(flow_cap, gflow_val)) / (flow_cap - max_gp)
                Else
                    tmpflowrval = gflow_val / max_gp
                End If
                tmpdeltval = GRate_gndr * tmpflowrval

            ElseIf ftype = 2 Then
                ' ftype 2 multiplies the rising and falling terms, so the step is largest near
                ' max_gp and shrinks toward both ends.
                tmpdeltval = GRate_gndr * ((flow_cap - Amin(flow_cap, gflow_val)) / (flow_cap - max_gp)) * (gflow_val / max_gp)
            Else
                ' ftype = 3 or any other value
                tmpdeltval = GRate_gndr * Log(Amin(flow_cap + 1 - Amin(flow_cap, gflow_val), flow_cap + 1 - max_gp)) / Log(flow_cap + 1 - max_gp) * Log(AMAX(1.1, Amin(flow_cap, gflow_val))) / Log(max_gp)
            End If

            gflow_val = Amin(flow_cap, gflow_val + tmpdeltval)
            flow_val = AMAX(gflow_val, flow_val)

        Else

            If IY <= 11 Then
                ' For the first 11 years a negative rate is shaped by (IY-6)^2. With rate -2 the
                ' step is -0.4 at IY 2 and -2 at IY 6, and it turns positive by IY 11, where
                ' Amin(.., 0) clips it to 0. The outer AMAX keeps it no steeper than the rate
                ' itself.
                tmpdeltval = Abs(GRate_gndr) * 0.05 * (IY - 6) ^ 2 + GRate_gndr
                tmpdeltval = AMAX(GRate_gndr, Amin(tmpdeltval, 0))
                ' This branch lowers only flow_val, floored at 3 and capped at flow_cap; gflow_val
                ' stays as it is.
                flow_val = AMAX(3, Amin(flow_cap, gflow_val + tmpdeltval))
            Else
                ' After year 11, flow_val only eases down toward gflow_val when it is above it.
                If gflow_val < flow_val Then flow_val = ConvergeOverTimeSmooth(gflow_val, flow_val, 5, True)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Advances one gender's grade rates by a year and totals enrolled students as a
    ''' percent-weighted sum over the population in each grade's age group. A Dropoutrate of 9999
    ''' derives a single rate from Survival, and 8888 takes per-grade rates from DropoutSpread.
    ''' </summary>
    Private Sub GradeWiseEnrollmentCalc(R As Integer, gndr As Integer, startcycle As Single, lencycle As Single, Intake As Single, Survival As Single, ByRef GradeStudents(,,) As Single, ByRef SaveGradeStudents(,,,) As Single, SGS3rdIndex As Integer, ByRef TotStudents As Single, Optional Dropoutrate As Single = 9999, Optional SaveGradeEnrRate As Boolean = False, Optional level As String = "All")

        ' Holds indices 0 to 10; grade k reads index k-1, which covers cycles of up to 11 grades.
        Dim spreadrates(10) As Single
        Dim k As Integer

        If Dropoutrate = 9999 Then
            If lencycle = 1 Then
                Dropoutrate = 0
            Else
                Dropoutrate = AMAX(0, 1 - (Survival / 100) ^ (1 / (lencycle - 1)))
            End If
        ElseIf Dropoutrate = 8888 Then
            DropoutSpread(lencycle, Survival, spreadrates)
        End If

        TotStudents = 0

        If SaveGradeEnrRate Then
            SaveGradeStudents(R, 1, gndr, SGS3rdIndex) = GradeStudents(1, R, gndr)
        End If

        ' The loop runs from the last grade down so that each grade copies the previous grade's
        ' old value before that grade is overwritten. With SaveGradeEnrRate the current values are
        ' saved first and shifted from the live array; otherwise they are shifted from the saved
        ' copy at SGS3rdIndex.
        For k = lencycle To 2 Step -1
            If SaveGradeEnrRate Then
                SaveGradeStudents(R, k, gndr, SGS3rdIndex) = GradeStudents(k, R, gndr)

                If Dropoutrate = 8888 Then
                    GradeStudents(k, R, gndr) = GradeStudents(k - 1, R, gndr) * (1 - spreadrates(k - 1))
                Else
                    GradeStudents(k, R, gndr) = GradeStudents(k - 1, R, gndr) * (1 - Dropoutrate)
                End If

            Else
                If Dropoutrate = 8888 Then
                    GradeStudents(k, R, gndr) = SaveGradeStudents(R, k - 1, gndr, SGS3rdIndex) * (1 - spreadrates(k - 1))
                Else
                    GradeStudents(k, R, gndr) = SaveGradeStudents(R, k - 1, gndr, SGS3rdIndex) * (1 - Dropoutrate)
                End If
            End If
            ' Each grade keeps a floor of 0.5 before the transition multiplier is applied.
            GradeStudents(k, R, gndr) = AMAX(0.5, GradeStudents(k, R, gndr))

            ' Trans rate
            Select Case level

                Case "Pri"
                    ' The total-gender entry at index NGender is used unless it equals 1, in which
                    ' case the gender's own entry is used; clamping to 1..2 means the multiplier
                    ' can only raise or keep a grade's rate.
                    GradeStudents(k, R, gndr) = GradeStudents(k, R, gndr) * Amin(2, AMAX(1, If(edpriintnm(R, NGender) = 1, edpriintnm(R, gndr), edpriintnm(R, NGender))))

                Case "SecLowr"
                    GradeStudents(k, R, gndr) = GradeStudents(k, R, gndr) * Amin(2, AMAX(1, If(edseclowrtranm(R, NGender) = 1, edseclowrtranm(R, gndr), edseclowrtranm(R, NGender))))

                Case "SecUppr"
                    GradeStudents(k, R, gndr) = GradeStudents(k, R, gndr) * Amin(2, AMAX(1, If(edsecupprtranm(R, NGender) = 1, edsecupprtranm(R, gndr), edsecupprtranm(R, NGender))))

                Case "Ter"
                    GradeStudents(k, R, gndr) = GradeStudents(k, R, gndr) * Amin(2, AMAX(1, If(edterintm(R, NGender) = 1, edterintm(R, gndr), edterintm(R, NGender))))

            End Select

            ' fagedst at age startcycle+k-1 is the population of that grade's age, so a 50% grade
            ' rate over 1,000 people adds 500.
            TotStudents = TotStudents + fagedst(startcycle + k - 1, R, gndr) * GradeStudents(k, R, gndr) / 100

        Next

        ' Grade 1 takes the new intake only after the loop, because grade 2 has to read the old
        ' grade 1 first.
        GradeStudents(1, R, gndr) = Intake
        TotStudents = TotStudents + fagedst(startcycle, R, gndr) * GradeStudents(1, R, gndr) / 100

    End Sub

    ''' <summary>
    ''' Computes education cost demand and, when the budget switch is on, steers per-student costs
    ''' and splits the budget share GDSED across the four levels. convtoexchange is reset to 1 for
    ''' the caller through ByRef.
    ''' </summary>
    Private Sub BudgetAllocation(R As Integer, ByRef convtoexchange As Single, spendcostRI As Single, calexpperstudpri As Single, calexpperstudseclowr As Single, calexpperstudsecuppr As Single, calexpperstudsec As Single, calexpperstudter As Single, ud_EDEXPERPRI As Single, ud_EDEXPERSECLOWR As Single, ud_EDEXPERSECUPPR As Single, ud_EDEXPERTER As Single, ud_EnrollCt(,,) As Single)

        Dim costpri As Single
        Dim costsecl As Single
        Dim costsecu As Single
        Dim costter As Single

        Dim costsec As Single
        Dim costedu As Single

        Dim budgetedu As Single
        Dim diffedu As Single

        Dim teduexp As Single
        Dim tseclexp As Single
        Dim tsecuexp As Single
        Dim tsecexp As Single
        Dim tterexp As Single

        Dim mtsecexp As Single   'Secondary school educ expenditure
        Dim mtiEDbudget As Single      'Total educ budget

        Dim teducostperstud As Single
        Dim breachpri As Boolean
        Dim breachseclowr As Boolean
        Dim breachsecupper As Boolean
        Dim ratio As Single
        Dim tchgsfactor As Single

        convtoexchange = 1.0

        'Calculate Costs of All  Levels of Enrollment in  Education Neglecting Bldg Funds for Capital 
        'and Economic Efficiency Factor to Ratio Enrollment via Gov Fund on Edu
        costpri = ud_EDEXPERPRI * GDPPC(R) * (AMAX(ud_EnrollCt(R, 1, 1), EDPRITOT(R, 1)) + AMAX(ud_EnrollCt(R, 2, 1), EDPRITOT(R, 2))) / 100
        costsecl = ud_EDEXPERSECLOWR * GDPPC(R) * (AMAX(ud_EnrollCt(R, 1, 2), EDSECLOWRTOT(R, 1)) + AMAX(ud_EnrollCt(R, 2, 2), EDSECLOWRTOT(R, 2))) / 100
        costsecu = ud_EDEXPERSECUPPR * GDPPC(R) * (AMAX(ud_EnrollCt(R, 1, 3), EDSECUPPRTOT(R, 1)) + AMAX(ud_EnrollCt(R, 2, 3), EDSECUPPRTOT(R, 2))) / 100
        costter = ud_EDEXPERTER * GDPPC(R) * (AMAX(ud_EnrollCt(R, 1, 4), EDTERTOT(R, 1)) + AMAX(ud_EnrollCt(R, 2, 4), EDTERTOT(R, 2))) / 100

        costsec = costsecl + costsecu
        costedu = (costpri + costsec + costter) * convtoexchange

        EDBUDDEM(R) = costedu

        ' EDBUDDEM is set in every case; every later step runs only when edbudgon(R) is nonzero.
        If edbudgon(R) = 0 Then Exit Sub

        budgetedu = GDS(R, 3) * convtoexchange
        ' The available budget is government education spending GDS(R, 3) divided by the cost
        ' index spendcostRI.
        budgetedu = budgetedu / spendcostRI
        teduexp = EDEXPERPRI(R) * GDPPC(R) * (EDPRITOT(R, 1) + EDPRITOT(R, 2)) / 100
        tseclexp = EDEXPERSECLOWR(R) * GDPPC(R) * (EDSECLOWRTOT(R, 1) + EDSECLOWRTOT(R, 2)) / 100
        tsecuexp = EDEXPERSECUPPR(R) * GDPPC(R) * (EDSECUPPRTOT(R, 1) + EDSECUPPRTOT(R, 2)) / 100
        tterexp = EDEXPERTER(R) * GDPPC(R) * (EDTERTOT(R, 1) + EDTERTOT(R, 2)) / 100

        mtsecexp = tseclexp + tsecuexp
        teducostperstud = teduexp + mtsecexp + tterexp
        mtiEDbudget = teducostperstud * convtoexchange

        diffedu = budgetedu - mtiEDbudget

        ' In a surplus each level's cost moves 2% of its gap up toward the table value, and in a
        ' shortfall 2% down; a level already on the other side of its table value stays put.
        If diffedu > 0 Then
            If calexpperstudpri > EDEXPERPRI(R) Then EDEXPERPRI(R) = EDEXPERPRI(R) + (calexpperstudpri - EDEXPERPRI(R)) * 0.02
            If calexpperstudseclowr > EDEXPERSECLOWR(R) Then EDEXPERSECLOWR(R) = EDEXPERSECLOWR(R) + (calexpperstudseclowr - EDEXPERSECLOWR(R)) * 0.02
            If calexpperstudsecuppr > EDEXPERSECUPPR(R) Then EDEXPERSECUPPR(R) = EDEXPERSECUPPR(R) + (calexpperstudsecuppr - EDEXPERSECUPPR(R)) * 0.02
            If calexpperstudter > EDEXPERTER(R) Then EDEXPERTER(R) = EDEXPERTER(R) + (calexpperstudter - EDEXPERTER(R)) * 0.02
        ElseIf diffedu < 0 Then
            ratio = Abs(diffedu) / mtiEDbudget

            If calexpperstudpri < EDEXPERPRI(R) Then
                EDEXPERPRI(R) = EDEXPERPRI(R) - (EDEXPERPRI(R) - calexpperstudpri) * 0.02
            End If

            If calexpperstudseclowr < EDEXPERSECLOWR(R) Then
                EDEXPERSECLOWR(R) = EDEXPERSECLOWR(R) - (EDEXPERSECLOWR(R) - calexpperstudseclowr) * 0.02
            End If

            If calexpperstudsecuppr < EDEXPERSECUPPR(R) Then
                EDEXPERSECUPPR(R) = EDEXPERSECUPPR(R) - (EDEXPERSECUPPR(R) - calexpperstudsecuppr) * 0.02
            End If

            If calexpperstudter < EDEXPERTER(R) Then
                EDEXPERTER(R) = EDEXPERTER(R) - (EDEXPERTER(R) - calexpperstudter) * 0.02
            End If

        End If

        teduexp = EDEXPERPRI(R) * GDPPC(R) * (EDPRITOT(R, 1) + EDPRITOT(R, 2)) / 100
        tseclexp = EDEXPERSECLOWR(R) * GDPPC(R) * (EDSECLOWRTOT(R, 1) + EDSECLOWRTOT(R, 2)) / 100
        tsecuexp = EDEXPERSECUPPR(R) * GDPPC(R) * (EDSECUPPRTOT(R, 1) + EDSECUPPRTOT(R, 2)) / 100
        tterexp = EDEXPERTER(R) * GDPPC(R) * (EDTERTOT(R, 1) + EDTERTOT(R, 2)) / 100

        mtsecexp = tseclexp + tsecuexp
        teducostperstud = teduexp + mtsecexp + tterexp
        mtiEDbudget = teducostperstud * convtoexchange

        diffedu = budgetedu - mtiEDbudget

        Dim racosttot As Single
        Dim bgcosted As Single
        Dim iass As Integer
        Dim bgcostpri As Single
        Dim bgcostseclowr As Single
        Dim bgcostsecupper As Single
        Dim bgcostsec As Single
        Dim bgcostter As Single


        bgcosted = budgetedu

        bgcostpri = teduexp
        bgcostseclowr = tseclexp
        bgcostsecupper = tsecuexp
        bgcostter = tterexp


        bgcostsec = bgcostseclowr + bgcostsecupper

        ' Shares come from each level's cost weighted by gdsedm and divided by their total, so the
        ' four GDSED values sum to 1; AMAX keeps the divisor from being zero.
        bgcostpri = bgcostpri * gdsedm(R, 1)
        bgcostseclowr = bgcostseclowr * gdsedm(R, 2)
        bgcostsecupper = bgcostsecupper * gdsedm(R, 3)
        bgcostter = bgcostter * gdsedm(R, 4)


        racosttot = bgcostpri + bgcostseclowr + bgcostsecupper + bgcostter


        GDSED(R, 1) = bgcostpri / AMAX(0.0000001, racosttot)
        GDSED(R, 2) = bgcostseclowr / AMAX(0.0000001, racosttot)
        GDSED(R, 3) = bgcostsecupper / AMAX(0.0000001, racosttot)
        GDSED(R, 4) = bgcostter / AMAX(0.0000001, racosttot)

        breachpri = False
        For iass = 1 To NGender
            ' A nonzero growth parameter for any gender marks the level as protected, and the loop
            ' stops at the first one found.
            If (edpriintngr(R, iass) <> 0) Or (edprisurgr(R, iass) <> 0) Then
                breachpri = True
                Exit For
            End If
        Next iass

        If breachpri Then
            bgcostpri = GDSED(R, 1) * bgcosted
            If bgcostpri < teduexp Then
                tchgsfactor = (1 - GDSED(R, 1))
                ' Primary share rises to cover its shortfall, limited to 70% of the other levels'
                ' share, and the others shrink proportionally so the sum stays 1. Example: shares
                ' 0.3/0.2/0.2/0.3, budget 100 and cost 40 give diffedu 0.1, primary 0.4 and the
                ' others times 0.857.
                diffedu = Amin(0.7 * tchgsfactor, (teduexp - bgcostpri) / AMAX(0.0000001, bgcosted))
                GDSED(R, 1) = GDSED(R, 1) + diffedu
                GDSED(R, 2) = GDSED(R, 2) * (1 - diffedu / tchgsfactor)
                GDSED(R, 3) = GDSED(R, 3) * (1 - diffedu / tchgsfactor)
                GDSED(R, 4) = GDSED(R, 4) * (1 - diffedu / tchgsfactor)
            End If
            bgcostpri = GDSED(R, 1) * bgcosted

            If bgcostpri < teduexp Then
                ' If primary is still underfunded, its per-student cost is cut to what its share
                ' of the budget can pay for.
                EDEXPERPRI(R) = 100 * bgcostpri / (GDPPC(R) * (EDPRITOT(R, 1) + EDPRITOT(R, 2)))
            End If
        End If

        breachseclowr = False
        For iass = 1 To NGender
            If (edseclowrtrangr(R, iass) <> 0) Or (edseclowrgradgr(R, iass) <> 0) Then
                breachseclowr = True
                Exit For
            End If
        Next iass


        If breachseclowr Then
            bgcostseclowr = GDSED(R, 2) * bgcosted
            If bgcostseclowr < tseclexp Then
                ' Lower secondary takes only from upper secondary and tertiary, at most half their
                ' combined share, so primary's share is left as it is.
                tchgsfactor = (1 - GDSED(R, 1) - GDSED(R, 2))
                diffedu = Amin(0.5 * tchgsfactor, (tseclexp - bgcostseclowr) / AMAX(0.0000001, bgcosted))
                GDSED(R, 2) = GDSED(R, 2) + diffedu
                GDSED(R, 3) = GDSED(R, 3) * (1 - diffedu / tchgsfactor)
                GDSED(R, 4) = GDSED(R, 4) * (1 - diffedu / tchgsfactor)
            End If
        End If

        breachsecupper = False
        For iass = 1 To NGender
            If (edsecupprtrangr(R, iass) <> 0) Or (edsecupprgradgr(R, iass) <> 0) Then
                breachsecupper = True
                Exit For
            End If
        Next iass

        If breachsecupper Then
            bgcostsecupper = GDSED(R, 3) * bgcosted
            If bgcostsecupper < tsecuexp Then
                ' Upper secondary takes only from tertiary, at most half of tertiary's share.
                tchgsfactor = (1 - GDSED(R, 1) - GDSED(R, 2) - GDSED(R, 3))
                diffedu = Amin(0.5 * tchgsfactor, (tsecuexp - bgcostsecupper) / AMAX(0.0000001, bgcosted))
                GDSED(R, 3) = GDSED(R, 3) + diffedu
                GDSED(R, 4) = GDSED(R, 4) * (1 - diffedu / tchgsfactor)
            End If
        End If

        ' Spending totals and the budget gap are recomputed from the possibly reduced primary
        ' cost.
        teduexp = EDEXPERPRI(R) * GDPPC(R) * (EDPRITOT(R, 1) + EDPRITOT(R, 2)) / 100
        tseclexp = EDEXPERSECLOWR(R) * GDPPC(R) * (EDSECLOWRTOT(R, 1) + EDSECLOWRTOT(R, 2)) / 100
        tsecuexp = EDEXPERSECUPPR(R) * GDPPC(R) * (EDSECUPPRTOT(R, 1) + EDSECUPPRTOT(R, 2)) / 100
        tterexp = EDEXPERTER(R) * GDPPC(R) * (EDTERTOT(R, 1) + EDTERTOT(R, 2)) / 100

        mtsecexp = tseclexp + tsecuexp
        teducostperstud = teduexp + mtsecexp + tterexp
        mtiEDbudget = teducostperstud * convtoexchange

        diffedu = budgetedu - mtiEDbudget


    End Sub

    ''' <summary>
    ''' Returns the non-negative size of a flow-rate adjustment from how far budgetratio is from 1.
    ''' strAP "Intk" selects the intake formula and any other value the survival formula.
    ''' </summary>
    Private Function FlowFactor(budgetratio As Single, FlowRate As Single, FlowRateCap As Single, IntkRate As Single, Optional lencycle As Single = 5, Optional strAP As String = "Sur") As Single

        Dim tmpfactor As Single = 1.0

        Dim tmpabsdiff As Single = Math.Abs(budgetratio - 1)
        ' The size ramps linearly from 0 at a gap of 0.0001 to full at 0.03. Example: ratio 0.985
        ' gives (0.015-0.0001)/0.0299, about 0.498.
        Dim tmpslowfactor As Double = AMAX(0, (Amin(1, (tmpabsdiff - 0.0001) / (0.0299))))  'slow factor for abs(diff) less than 3.0%
        Dim tmpmaxthresh As Integer = 1        ' threshold set at 100% for educ success ratio reaching this value, flowrate can go upto the max set value

        Dim fct_a As Single = 0

        If budgetratio < 1 Then       '<1 means expenditure gap indicating lower flow

            If strAP = "Intk" Then
                fct_a = 0.05 * FlowRate / 100
                ' Below 1, intake uses 5% of FlowRate per year of cycle. Example: FlowRate 80,
                ' cycle 6 and full slow factor give 0.04*6 = 0.24.
                tmpfactor = fct_a * lencycle * tmpslowfactor
            Else
                tmpfactor = 0.018F * FlowRate  'same elas for intake and survival change for both positive amd neg
                ' Survival below 1 uses 0.018*FlowRate, scaled by min(1, lencycle/6) and divided
                ' by 6. Example: FlowRate 80 and cycle 6 give 0.24.
                tmpfactor = Amin(1, lencycle / 6) * tmpslowfactor * tmpfactor / 6
            End If
        Else

            If strAP = "Intk" Then
                fct_a = 0.3 * FlowRate / 100   'same elas for intake and survival change for both positive amd neg
                ' At or above 1 the intake rate is six times larger, 0.3 instead of 0.05; FlowRate
                ' 80 and cycle 6 give 1.44.
                tmpfactor = fct_a * lencycle * tmpslowfactor * tmpmaxthresh
            Else
                ' Survival at or above 1 drops the division by 6, so FlowRate 80 and cycle 6 give
                ' 1.44.
                tmpfactor = Amin(1, lencycle / 6) * 0.018 * FlowRate * tmpslowfactor * tmpmaxthresh  'same elas for intake and survival change for both positive amd neg
            End If
        End If

        FlowFactor = tmpfactor

    End Function

End Module
