' Builds one forecast year of health results for every region. It turns risk-factor forecasts,
' income, education and coefficient tables into per-1000 death rates by age cohort, region and
' cause-sex type: modmordstdet holds the main set, and modmordstdet2 holds a second coefficient
' set for regions whose GDPPCIP is below 3. A series of adjustment passes then changes those
' rates. The rates become capped deaths per cohort, life expectancy, child, infant, neonatal and
' maternal mortality, and YLL, YLD and DALY tallies, all written to the work database. The first
' year (IY = 1) stores snapshots (ipopgdr, IntInjTimeFactors, TMMFratios, imodmorbdstdet,
' slifexpTMP) that later years read, so that year must run first. smodmordstdet and smodmorbdstdet
' carry the previous year's rates forward.
Imports IFs.Data
Imports System.Threading.Tasks.Dataflow

Partial Public Module HealthMod

    ''' <summary>
    ''' Main health module routine, sets up health variables for simulating mortality.
    ''' </summary>
    ''' <param name="context">The database context.</param>
    Public Sub ifsHealthAllYears(context As IForecastContext)
        Dim sx As Integer
        Dim i As Integer
        Dim d, e, f As Integer
        Dim NiY As Integer
        Dim gdppcpval, eduval, smokingimpyr, techfacmort As Single
        Dim spyr, spyr2 As Boolean
        Dim agebasegr, ayebasegr As Integer
        Dim modincbtagetmp, xhivm, aidsdthsmyr, aidsdthsfyr, techfacyr, ayelim As Single
        Dim xaidsdthsbyage As Double
        Dim fpt, coge As Integer
        Dim cofactmtmpcty, cofactptmpcty, gdels, fdels, fadeels As Single
        Dim tempr, temp2 As Single
        Dim agepopsum, m0, mx, lx, nx, ax, qx As Single
        ' Six aggregate rates per cohort and region (index 0 unused). Filled after all rate
        ' adjustments and written with the cause detail. A new array is made on each call.
        Dim mortGroups(,,) As Double

        ' Smoking, BMI and obesity are forecast only from the second year on. The first year works
        ' with the values already present.
        If Commons.IY > 1 Then
            ' The smoking switch selects either the single-step forecast or the staged forecast.
            If DeclareVars.hlsmokingstsw = 0F Then
                Health_Forecast_Smoking(context)
            Else
                Health_Forecast_Smoking_InStages(context)
            End If
            Health_Forecast_BMI(context)
            Health_Forecast_Obesity(context)
        End If
        ' Runs every year, including the first, after any risk-factor forecast above.
        ' ComputeSmokObBMIWeightAvgTotals receives the current sex totals and age distribution.
        Call Health_Forecast_Multipliers()
        Call CheckSmokObMinMax()
        Call Health_Forecast_DRR()
        Call ComputeSmokObBMIWeightAvgTotals(popgdr, Population.agedst)
        ' The first year stores population by region and sex, and the age distribution. ipopgdr is
        ' later the fixed base for the mental-health YLD target.
        If Commons.IY = 1 Then
            For yr = 1 To Commons.NR
                For e = 1 To 2
                    ipopgdr(yr, e) = popgdr(yr, e)
                    For aye = 0 To Commons.NCohorts
                        iagedst(aye, yr, e) = Population.agedst(aye, yr, e)
                    Next aye
                Next e
            Next yr
        End If
        ' Runs only in forecast mode after the first year. It receives the calendar year BaseYear
        ' + IY - 1 rather than the year index.
        If Not context.HistoricMode And Commons.IY > 1 Then Call EstimateSmokingImpact(Commons.BaseYear + Commons.IY - 1, context)
        Call ComputeSmokAvgAllAgesSex()
        Call ComputeAvgDiabRRAgeSex(popgdr)

        ' In the first year, saves the time coefficient (slot 5, coefficient set 2) of types 17
        ' and 18 for cohorts 2 to 12. The e Mod 2 index stores type 17 under 1 and type 18 under
        ' 0. IY2030 is the year index of the fixed cutoff year.
        If Commons.IY = 1 Then
            ReDim IntInjTimeFactors(0 To 12, 0 To 2)
            For e = 17 To 18
                For iab = 2 To 12
                    IntInjTimeFactors(iab, e Mod 2) = mortFactors(iab, e, 5, 2 + 0)
                Next
            Next
            IY2030 = 2030 - Commons.BaseYear + 1
        End If
        ' Past the cutoff year, and only when the forecast began before it, each positive time
        ' coefficient becomes a blend. The saved coefficient c counts fully for the a years up to
        ' the cutoff and at one tenth for the b years after it: (a*c + b*c/10)/(a+b). With a =
        ' 130, b = 10 and c = 0.01 this gives 1.31/140 = 0.009357. The blend always starts from
        ' the saved value, so repeating it each year does not compound.
        If (Commons.BaseYear + Commons.IY - 1) > 2030 And context.FirstYearForecast < 2031 Then
            For e = 17 To 18
                For iab = 2 To 12
                    If mortFactors(iab, e, 5, 2 + 0) > 0.0R Then
                        mortFactors(iab, e, 5, 2 + 0) = ((IY2030 + context.FirstYearForecast - 1900 - 1) * IntInjTimeFactors(iab,
                                                                                                       e Mod 2) +
                                             IntInjTimeFactors(iab, e Mod 2) / 10 * (Commons.IY - IY2030)) / (Commons.IY + context.FirstYearForecast - 1900 - 1)
                    End If
                Next
            Next
        End If
        NiY = Commons.IY - 1

        For yr = 1 To Commons.NR
            If Commons.IY > 1 Then
                ' Looks up the male share of HIV infections from GDPPCP and splits AIDSDTHS into
                ' male and female parts. This happens only after the first year, which matches the
                ' computation of types 21 and 22.
                Call Commons.XYTABL("GDP/Capita (PPP) Versus HIV Infections, Male Portion", DeclareVars.GDPPCP(yr), xhivm,
                                    context)
                aidsdthsmyr = DeclareVars.AIDSDTHS(yr) * xhivm
                aidsdthsfyr = DeclareVars.AIDSDTHS(yr) * (1 - xhivm)
            End If

            ' The technology pace rises with GDPPCIP times hltechshift, capped at 40 and then
            ' divided by 40. For example, GDPPCIP 10 with a shift of 2 gives hltechbase + 20/40 =
            ' hltechbase + 0.5.
            techfacyr = DeclareVars.hltechbase + Commons.Amin(40, Commons.GDPPCIP(yr) * DeclareVars.hltechshift) / 40
            ' The regression rates cover only cohorts 0 to 21. Any older cohorts are filled later
            ' by ifsExtendedLongevityMortality.
            For aye = 0 To Commons.NCohorts
                If aye > 21 Then
                    Exit For
                End If
                ' ayelim is the per-1000 rate used when the regression exponent would overflow:
                ' 400 for cohort 0, 200 for cohort 1 and 750 for the rest.
                If aye = 0 Then
                    ayelim = 400
                ElseIf aye = 1 Then
                    ayelim = 200
                Else
                    ayelim = 750
                End If
                ' Maps cohorts to smoking-impact age groups: 0 for cohorts up to 6 (which get no
                ' smoking effect), 1 for 7 to 9, 2 for 10 to 12, 3 for 13 and 14, and 4 above.
                If aye <= 6 Then
                    ayebasegr = 0
                Else
                    If aye = 7 Or aye = 8 Or aye = 9 Then
                        ayebasegr = 1
                    ElseIf aye = 10 Or aye = 11 Or aye = 12 Then
                        ayebasegr = 2
                    ElseIf aye = 13 Or aye = 14 Then
                        ayebasegr = 3
                    Else
                        ayebasegr = 4
                    End If
                End If

                ' Odd types are male and even types are female, as the Mod 2 tests below show.
                ' spyr and spyr2 mark the type and cohort pairs that use initial-year inputs
                ' (GDPPCIP, EDYRSAG25I and the initial smoking impact) with techfacmort 1. For
                ' these pairs the time term stays at its first-year level.
                For e = 1 To Ntypes
                    spyr = (e = 15 And aye > 14) Or (e = 16 And aye > 12)
                    spyr2 = (e = 17 And (aye < 2 Or aye > 12)) Or (e = 18 And (aye < 2 Or aye > 9))
                    If spyr Or spyr2 Then
                        gdppcpval = Commons.GDPPCIP(yr)
                        eduval = Population.EDYRSAG25I(yr, 3)
                        techfacmort = 1
                        If e Mod 2 = 0 Then
                            smokingimpyr = HLSMOKINGIMPFEMALEI(yr, aye)
                        Else
                            smokingimpyr = HLSMOKINGIMPMALEI(yr, aye)
                        End If
                    Else
                        ' All other pairs use current GDP and education, with education floored at
                        ' 0.01 so its Log stays finite. techfacmort starts at IY, so the time term
                        ' grows by one per year before any scaling.
                        gdppcpval = DeclareVars.GDPPCP(yr)
                        eduval = DeclareVars.EDYRSAG25(yr, 3)
                        eduval = Commons.AMAX(eduval, 0.01)
                        techfacmort = Commons.IY

                        ' Cohort group 0 gets a smoking impact of 1, so Log(smokingimpyr)
                        ' contributes nothing.
                        If ayebasegr > 0 Then
                            If e Mod 2 = 0 Then
                                smokingimpyr = DeclareVars.HLSMOKINGIMP(yr, ayebasegr + 0,
                                                                        2 + 0)
                            Else
                                smokingimpyr = DeclareVars.HLSMOKINGIMP(yr, ayebasegr + 0,
                                                                        1 + 0)
                            End If
                        Else
                            smokingimpyr = 1.0F
                        End If
                    End If
                    ' Regression types are all types below 19, except that 13 and 14 come from the
                    ' vehicle formula when hlvehsw is nonzero. The education coefficient (slot 3)
                    ' comes from set 1 below the GDPPCIP threshold of 3 and from set 2 otherwise.
                    If e < 19 And (Not (e = 13) And Not (e = 14) Or DeclareVars.hlvehsw = 0) Then
                        If Commons.GDPPCIP(yr) < 3.0R Then
                            modincbtagetmp = mortFactors(aye, e, 3, 1 + 0)
                        Else
                            modincbtagetmp = mortFactors(aye, e, 3, 2 + 0)
                        End If
                        ' When hlmortmodsw > 1, negative education coefficients are damped: by 0.5
                        ' if WHOLOWGDPMODEL is 1, and by 0.75 if it is 2, or if it is -1 and
                        ' GDPPCIP is below 3. In VB the And binds before the Or. The elapsed time
                        ' (techfacmort - 1) is then scaled by a regional pace. For example, with
                        ' IY = 11 and hltechssa = 0.5, the result is 10*0.5 + 1 = 6.
                        If DeclareVars.hlmortmodsw > 1 Then
                            If WHOLOWGDPMODEL(yr) = 1 And modincbtagetmp < 0 Then modincbtagetmp = 0.5 * modincbtagetmp
                            If (WHOLOWGDPMODEL(yr) = 2 Or WHOLOWGDPMODEL(yr) = -1 And Commons.GDPPCIP(yr) < 3.0R) And modincbtagetmp < 0 Then modincbtagetmp = 0.75 * modincbtagetmp
                            If WHOLOWGDPMODEL(yr) = 1 Then
                                techfacmort = (techfacmort - 1) * DeclareVars.hltechssa + 1
                            ElseIf WHOLOWGDPMODEL(yr) = 2 Or WHOLOWGDPMODEL(yr) = -1 And Commons.GDPPCIP(yr) < 3.0R Then
                                techfacmort = (techfacmort - 1) * DeclareVars.hltechlinc + 1
                            Else
                                techfacmort = (techfacmort - 1) * techfacyr + 1
                            End If
                        Else
                            ' When hlmortmodsw is 1, types 17 and 18 use the same regional choices
                            ' with the pace capped at 1.5. Cohorts 0 and 1 with WHOLOWGDPMODEL4 of
                            ' at least 0 choose by code 0, 5 or other. All remaining cases choose
                            ' by the GDPPCIP threshold. When hlmortmodsw is 0, techfacmort stays
                            ' unscaled.
                            If DeclareVars.hlmortmodsw > 0 Then
                                If e = 17 Or e = 18 Then
                                    If aye < 2 And WHOLOWGDPMODEL4(yr) > -1 Then
                                        If WHOLOWGDPMODEL4(yr) = 0 Then
                                            techfacmort = (techfacmort - 1) * Commons.Amin(techfacyr, 1.5) + 1
                                        ElseIf WHOLOWGDPMODEL4(yr) = 5 Then
                                            techfacmort = (techfacmort - 1) * Commons.Amin(DeclareVars.hltechlinc, 1.5) + 1
                                        Else
                                            techfacmort = (techfacmort - 1) * Commons.Amin(DeclareVars.hltechssa, 1.5) + 1
                                        End If
                                    Else
                                        If Commons.GDPPCIP(yr) < 3.0R Then
                                            techfacmort = (techfacmort - 1) * Commons.Amin(DeclareVars.hltechlinc, 1.5) + 1
                                        Else
                                            techfacmort = (techfacmort - 1) * Commons.Amin(techfacyr, 1.5) + 1
                                        End If
                                    End If
                                Else
                                    ' Other types use the same choice without the 1.5 cap, except
                                    ' that types 5 and 6 always take techfacyr.
                                    If aye < 2 And WHOLOWGDPMODEL4(yr) > -1 And Not (e = 5 Or e = 6) Then
                                        If WHOLOWGDPMODEL4(yr) = 0 Then
                                            techfacmort = (techfacmort - 1) * techfacyr + 1
                                        ElseIf WHOLOWGDPMODEL4(yr) = 5 Then
                                            techfacmort = (techfacmort - 1) * DeclareVars.hltechlinc + 1
                                        Else
                                            techfacmort = (techfacmort - 1) * DeclareVars.hltechssa + 1
                                        End If
                                    Else
                                        If Commons.GDPPCIP(yr) < 3.0R And Not (e = 5 Or e = 6) Then
                                            techfacmort = (techfacmort - 1) * DeclareVars.hltechlinc + 1
                                        Else
                                            techfacmort = (techfacmort - 1) * techfacyr + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' A zero smoking impact would make Log return negative infinity, so 1 (log 0)
                    ' is used instead.
                    If smokingimpyr = 0 Then smokingimpyr = 1.0F
                    If e < 19 Then
                        If Not (e = 13) And Not (e = 14) Or DeclareVars.hlvehsw = 0 Then
                            ' Below the GDPPCIP threshold, both coefficient sets are evaluated:
                            ' set 1 goes to modmordstdet and set 2 to modmordstdet2. The exponent
                            ' sums a constant, the linear and squared log of GDP per capita times
                            ' 1000, education, time and smoking terms. The income terms are
                            ' compounded by (1 + hlincoefgr/100)^(IY-1), for example 1.01^10 ≈
                            ' 1.105. Math.Exp overflows a Double a little above 709, so larger
                            ' exponents take ayelim. Otherwise the rate is exp(...)/100.
                            If Commons.GDPPCIP(yr) < 3 Then
                                If mortFactors(aye, e, 1, 1 + 0) +
                                   (1 + DeclareVars.hlincoefgr / 100) ^ (Commons.IY - 1) * mortFactors(aye, e, 2, 1 + 0) * Math.Log(gdppcpval * 1000) +
                                   modincbtagetmp * Math.Log(eduval) +
                                   (1 + DeclareVars.hlincoefgr / 100) ^ (Commons.IY - 1) * mortFactors(aye, e, 4, 1 + 0) * Math.Log(gdppcpval * 1000) ^ 2 +
                                   mortFactors(aye, e, 5, 1 + 0) * (Commons.FirstYear + techfacmort - 1 - 1900) +
                                   mortFactors(aye, e, 6, 1 + 0) * Math.Log(smokingimpyr) > 709 Then
                                    modmordstdet(aye, yr, e) = ayelim
                                Else
                                    modmordstdet(aye, yr, e) = CSng(Math.Exp(mortFactors(aye, e, 1, 1 + 0) +
                                        (1 + DeclareVars.hlincoefgr / 100) ^ (Commons.IY - 1) * mortFactors(aye, e, 2, 1 + 0) * Math.Log(gdppcpval * 1000) +
                                        modincbtagetmp * Math.Log(eduval) +
                                        (1 + DeclareVars.hlincoefgr / 100) ^ (Commons.IY - 1) * mortFactors(aye, e, 4, 1 + 0) * Math.Log(gdppcpval * 1000) ^ 2 +
                                        mortFactors(aye, e, 5, 1 + 0) * (Commons.FirstYear + techfacmort - 1 - 1900) +
                                        mortFactors(aye, e, 6, 1 + 0) * Math.Log(smokingimpyr)) / 100)
                                End If
                                ' Set 2 has its own education coefficient and time pace. Both are
                                ' reset from scratch because the set 1 pass may already have
                                ' damped or scaled them. Here the pace uses techfacyr rather than
                                ' the regional rates, capped at 1.5 for types 17 and 18 when
                                ' hlmortmodsw is 1.
                                modincbtagetmp = mortFactors(aye, e, 3, 2 + 0)
                                If spyr Or spyr2 Then
                                    techfacmort = 1
                                Else
                                    techfacmort = Commons.IY
                                End If
                                If DeclareVars.hlmortmodsw > 1 Then
                                    If WHOLOWGDPMODEL(yr) = 1 And modincbtagetmp < 0 Then modincbtagetmp = 0.5 * modincbtagetmp
                                    If (WHOLOWGDPMODEL(yr) = 2 Or WHOLOWGDPMODEL(yr) = -1 And Commons.GDPPCIP(yr) < 3.0R) And modincbtagetmp < 0 Then modincbtagetmp = 0.75 * modincbtagetmp

                                    techfacmort = (techfacmort - 1) * techfacyr + 1
                                Else
                                    If DeclareVars.hlmortmodsw > 0 Then
                                        If e = 17 Or e = 18 Then
                                            techfacmort = (techfacmort - 1) * Commons.Amin(techfacyr, 1.5) + 1
                                        Else
                                            techfacmort = (techfacmort - 1) * techfacyr + 1
                                        End If
                                    End If
                                End If
                                If mortFactors(aye, e, 1, 2 + 0) +
                                   (1 + DeclareVars.hlincoefgr / 100) ^ (Commons.IY - 1) * mortFactors(aye, e, 2, 2 + 0) * Math.Log(gdppcpval * 1000) +
                                   modincbtagetmp * Math.Log(eduval) +
                                   (1 + DeclareVars.hlincoefgr / 100) ^ (Commons.IY - 1) * mortFactors(aye, e, 4, 2 + 0) * Math.Log(gdppcpval * 1000) ^ 2 +
                                   mortFactors(aye, e, 5, 2 + 0) * (Commons.FirstYear + techfacmort - 1 - 1900) +
                                   mortFactors(aye, e, 6, 2 + 0) * Math.Log(smokingimpyr) > 709 Then
                                    modmordstdet2(aye, yr, e) = ayelim
                                Else
                                    modmordstdet2(aye, yr, e) = CSng(Math.Exp(mortFactors(aye, e, 1, 2 + 0) +
                                        (1 + DeclareVars.hlincoefgr / 100) ^ (Commons.IY - 1) * mortFactors(aye, e, 2, 2 + 0) * Math.Log(gdppcpval * 1000) +
                                        modincbtagetmp * Math.Log(eduval) +
                                        (1 + DeclareVars.hlincoefgr / 100) ^ (Commons.IY - 1) * mortFactors(aye, e, 4, 2 + 0) * Math.Log(gdppcpval * 1000) ^ 2 +
                                        mortFactors(aye, e, 5, 2 + 0) * (Commons.FirstYear + techfacmort - 1 - 1900) +
                                        mortFactors(aye, e, 6, 2 + 0) * Math.Log(smokingimpyr)) / 100)
                                End If
                            Else
                                ' At or above the threshold, only set 2 is evaluated. Its result
                                ' goes to modmordstdet, and modmordstdet2 is not written for this
                                ' type.
                                If mortFactors(aye, e, 1, 2 + 0) +
                                   (1 + DeclareVars.hlincoefgr / 100) ^ (Commons.IY - 1) * mortFactors(aye, e, 2, 2 + 0) * Math.Log(gdppcpval * 1000) +
                                   modincbtagetmp * Math.Log(eduval) +
                                   (1 + DeclareVars.hlincoefgr / 100) ^ (Commons.IY - 1) * mortFactors(aye, e, 4, 2 + 0) * Math.Log(gdppcpval * 1000) ^ 2 +
                                   mortFactors(aye, e, 5, 2 + 0) * (Commons.FirstYear + techfacmort - 1 - 1900) +
                                   mortFactors(aye, e, 6, 2 + 0) * Math.Log(smokingimpyr) > 709 Then
                                    modmordstdet(aye, yr, e) = ayelim
                                Else
                                    modmordstdet(aye, yr, e) = CSng(Math.Exp(mortFactors(aye, e, 1, 2 + 0) +
                                        (1 + DeclareVars.hlincoefgr / 100) ^ (Commons.IY - 1) * mortFactors(aye, e, 2, 2 + 0) * Math.Log(gdppcpval * 1000) +
                                        modincbtagetmp * Math.Log(eduval) +
                                        (1 + DeclareVars.hlincoefgr / 100) ^ (Commons.IY - 1) * mortFactors(aye, e, 4, 2 + 0) * Math.Log(gdppcpval * 1000) ^ 2 +
                                        mortFactors(aye, e, 5, 2 + 0) * (Commons.FirstYear + techfacmort - 1 - 1900) +
                                        mortFactors(aye, e, 6, 2 + 0) * Math.Log(smokingimpyr)) / 100)
                                End If
                            End If
                        Else
                            ' Types 13 and 14 take deaths per vehicle times vehicles per capita,
                            ' divided by 1000. Both sexes get the same value, and the TMMFratios
                            ' step splits it between them later.
                            modmordstdet(aye, yr, e) = DeclareVars.DEATHTRPV(yr) * DeclareVars.VEHICFLPC(yr) / 1000
                        End If
                    ElseIf e < 21 Then
                        ' Types 19 and 20 derive from types 11 and 12 of the same sex and cohort.
                        ' Those are computed earlier in the same ascending e loop, so this
                        ' ordering must be kept. The result log(RR * exp(x)^0.75) equals log(RR) +
                        ' 0.75x. For RR = 2 and x = 4 it gives 0.693 + 3 = 3.693. Cohorts below 4
                        ' get 0.
                        If aye > 3 Then
                            If aye = 4 Or aye = 5 Or aye = 6 Then
                                agebasegr = 1
                            ElseIf aye = 7 Or aye = 8 Or aye = 9 Then
                                agebasegr = 2
                            ElseIf aye = 10 Or aye = 11 Or aye = 12 Then
                                agebasegr = 3
                            ElseIf aye = 13 Or aye = 14 Then
                                agebasegr = 4
                            ElseIf aye = 15 Or aye = 16 Then
                                agebasegr = 5
                            Else
                                agebasegr = 6
                            End If
                            ' A base above 709 is replaced by 709 before Exp so the power does not
                            ' overflow. A zero product gives 0 instead of taking Log of zero.
                            If modmordstdet(aye, yr, e - 8) > 709 Then
                                modmordstdet(aye, yr, e) = CSng(Math.Log(
                                    DeclareVars.HLDIABETESRR(yr, agebasegr, (e + 1) Mod 2 + 1) *
                                    Math.Exp(709) ^ 0.75))
                            Else
                                If DeclareVars.HLDIABETESRR(yr, agebasegr, (e + 1) Mod 2 + 1) *
                                       Math.Exp(modmordstdet(aye, yr, e - 8)) ^ 0.75 = 0 Then
                                    modmordstdet(aye, yr, e) = 0
                                Else
                                    modmordstdet(aye, yr, e) = CSng(Math.Log(
                                        DeclareVars.HLDIABETESRR(yr, agebasegr, (e + 1) Mod 2 + 1) *
                                        Math.Exp(modmordstdet(aye, yr, e - 8)) ^ 0.75))
                                End If
                            End If
                            ' The second set is derived only below the threshold, because only
                            ' there does modmordstdet2 hold a base for types 11 and 12.
                            If Commons.GDPPCIP(yr) < 3.0R Then
                                If modmordstdet2(aye, yr, e - 8) > 709 Then
                                    modmordstdet2(aye, yr, e) = CSng(Math.Log(
                                        DeclareVars.HLDIABETESRR(yr, agebasegr, (e + 1) Mod 2 + 1) *
                                        Math.Exp(709) ^ 0.75))
                                Else
                                    If DeclareVars.HLDIABETESRR(yr, agebasegr, (e + 1) Mod 2 + 1) *
                                       Math.Exp(modmordstdet2(aye, yr, e - 8)) ^ 0.75 = 0 Then
                                        modmordstdet2(aye, yr, e) = 0
                                    Else
                                        modmordstdet2(aye, yr, e) = CSng(Math.Log(
                                            DeclareVars.HLDIABETESRR(yr, agebasegr,
                                                                     (e + 1) Mod 2 + 1) *
                                            Math.Exp(modmordstdet2(aye, yr, e - 8)) ^ 0.75))
                                    End If
                                End If
                            End If
                        Else
                            modmordstdet(aye, yr, e) = 0
                            If Commons.GDPPCIP(yr) < 3.0R Then modmordstdet2(aye, yr, e) = 0
                        End If
                    ElseIf e < 23 Then
                        ' Types 21 and 22 are per-1000 rates: the sex's share of AIDS deaths times
                        ' aidsdeathsbyageHeavy, divided by the cohort population. An empty cohort
                        ' gives 0. In the first year these types are left unchanged.
                        If Commons.IY > 1 Then
                            If e = 21 Then
                                If Population.agedst(aye, yr, 1) <> 0 Then
                                    xaidsdthsbyage = aidsdthsmyr *
                                                     Population.aidsdeathsbyageHeavy(aye, yr, 1) /
                                                     Population.agedst(aye, yr, 1)
                                Else
                                    xaidsdthsbyage = 0.0R
                                End If
                            Else
                                If Population.agedst(aye, yr, 2) <> 0 Then
                                    xaidsdthsbyage = aidsdthsfyr *
                                                     Population.aidsdeathsbyageHeavy(aye, yr, 2) /
                                                     Population.agedst(aye, yr, 2)
                                Else
                                    xaidsdthsbyage = 0.0R
                                End If
                            End If
                            modmordstdet(aye, yr, e) = xaidsdthsbyage * 1000
                        End If
                    ElseIf e < 27 Then
                        ' fpt is 1 for odd types and 2 for even types, so types 23 to 26 scale off
                        ' type 1 or 2 of the same sex. exp(a + b*log(100x))/100 equals (100x)^b *
                        ' e^a / 100. A base of zero or below gives 0, since the log would be
                        ' undefined.
                        fpt = (e + 1) Mod 2 + 1
                        If modmordstdet(aye, yr, fpt) > 0 Then _
                            modmordstdet(aye, yr, e) = CSng(Math.Exp(mortFactorsInf(aye, fpt, 1) +
                                                                mortFactorsInf(aye, fpt, 2) * Math.Log(modmordstdet(aye, yr, fpt) * 100)) / 100) Else modmordstdet(aye, yr, e) = 0
                        If modmordstdet2(aye, yr, fpt) > 0 Then _
                            modmordstdet2(aye, yr, e) = CSng(Math.Exp(mortFactorsInf(aye, fpt, 1) +
                                                                 mortFactorsInf(aye, fpt, 2) * Math.Log(modmordstdet2(aye, yr, fpt) * 100)) / 100) Else modmordstdet2(aye, yr, e) = 0
                    ElseIf e < 29 Then
                        ' Types 27 and 28 follow the same power relation with the respiratory
                        ' coefficient table.
                        fpt = (e + 1) Mod 2 + 1
                        If modmordstdet(aye, yr, fpt) > 0 Then _
                            modmordstdet(aye, yr, e) = CSng(Math.Exp(mortFactorsRespInf(aye, fpt, 1) +
                                                                mortFactorsRespInf(aye, fpt, 2) *
                                                                Math.Log(
                                                                    modmordstdet(aye, yr, fpt) * 100)) /
                                                       100) Else modmordstdet(aye, yr, e) = 0
                        If modmordstdet2(aye, yr, fpt) > 0 Then _
                            modmordstdet2(aye, yr, e) = CSng(Math.Exp(mortFactorsRespInf(aye, fpt, 1) +
                                                                 mortFactorsRespInf(aye, fpt, 2) *
                                                                 Math.Log(
                                                                     modmordstdet2(aye, yr, fpt) * 100)) /
                                                        100) Else modmordstdet2(aye, yr, e) = 0
                    Else
                        ' Types from 29 up take the stored mordstDet rates unchanged in both sets.
                        modmordstdet(aye, yr, e) = mordstDet(aye, yr, e)
                        modmordstdet2(aye, yr, e) = modmordstdet(aye, yr, e)
                    End If
                Next e
            Next aye
        Next yr

        ' Runs after the loop so every type in both sets is filled. The first-year normalisation
        ' factors are computed from mordstDet before ApplyFactors runs.
        Call UpdateRespDisease(modmordstdet, sird, modmordstdet2)
        If Commons.IY = 1 Then Call ComputeFactorsNormScalShift(mordstDet, popgdr, Ntypes, context)

        Call ApplyFactors(context)

        ' The first year records the male-to-female ratio of types 13 and 14 per cohort, or 0 if
        ' the female rate is 0. Later years re-split the combined total with a ratio that moves
        ' linearly from that base toward 1.5 at LastYear. For example, a base of 3 over a 50-year
        ' span at IY = 26 gives 0.75 + 1.5 = 2.25, so a total of 10 splits into 6.92 male and 3.08
        ' female.
        If Commons.IY > 1 Then
            For yr = 1 To Commons.NR
                For iab = 0 To Commons.NCohorts
                    If TMMFratios(iab, yr) > 0 And DeclareVars.hlvehsw > 0 Then
                        tempr = 1.5 * (Commons.IY - 1) / (Commons.LastYear - Commons.FirstYear) +
                                TMMFratios(iab, yr) * (Commons.LastYear - Commons.FirstYear + 1 - Commons.IY) /
                                (Commons.LastYear - Commons.FirstYear)
                        temp2 = modmordstdet(iab, yr, 13) + modmordstdet(iab, yr, 14)
                        modmordstdet(iab, yr, 13) = temp2 * tempr / (tempr + 1)
                        modmordstdet(iab, yr, 14) = temp2 / (tempr + 1)
                    End If
                Next iab
            Next yr
        Else
            For yr = 1 To Commons.NR
                For iab = 0 To Commons.NCohorts
                    If modmordstdet(iab, yr, 14) <> 0 Then
                        TMMFratios(iab, yr) = modmordstdet(iab, yr, 13) /
                                              modmordstdet(iab, yr, 14)
                    Else
                        TMMFratios(iab, yr) = 0
                    End If
                Next iab
            Next yr
        End If

        ' Called once with 1 and once with 2 as the fourth argument, after all per-type rates and
        ' the vehicle split are final.
        Call AdjustJcurveShape(modmordstdet, LowMortLimit, Ntypes, 1, Population.agedst)
        Call AdjustJcurveShape(modmordstdet, LowMortLimit, Ntypes, 2, Population.agedst)

        ' Cohorts beyond 21 get their rates here, because the regression loop stopped at 21.
        ' Centenarian redistribution happens only in the first year.
        If Commons.NCohorts > 21 Then
            Call ifsExtendedLongevityMortality(modmordstdet, Ntypes, context)
            If Commons.IY = 1 Then Call PopRedistributionofCentenarians(modmordstdet, Population.agedst, Ntypes, context)
        End If

        ' Later years apply scenario multipliers. hlmortm is indexed by e\2 + e Mod 2, which maps
        ' types 1 and 2 to 1, 3 and 4 to 2, and 5 and 6 to 3, so both sexes of a cause share one
        ' multiplier. mortm applies to every type.
        If Commons.IY > 1 Then
            For yr = 1 To Commons.NR
                For aye = 0 To Commons.NCohorts
                    For e = 1 To Ntypes
                        modmordstdet(aye, yr, e) = modmordstdet(aye, yr, e) * DeclareVars.hlmortm(yr, e \ 2 + e Mod 2) * DeclareVars.mortm(yr)
                        ' Cohorts 0 and 1 and cohorts 4 to 10 get further multipliers on types 1
                        ' and 2 and types 21 to 28. Column 1 applies to males, column 2 to
                        ' females, and column 3 to both.
                        If aye < 2 And (e < 3 Or e > 20) And e < 29 Then
                            If e Mod 2 = 1 Then
                                modmordstdet(aye, yr, e) = modmordstdet(aye, yr, e) *
                                                           DeclareVars.hlmortcdchldm(yr, 1 + 0) *
                                                           DeclareVars.hlmortcdchldm(yr, 2 + 1)
                            Else
                                modmordstdet(aye, yr, e) = modmordstdet(aye, yr, e) *
                                                           DeclareVars.hlmortcdchldm(yr, 2 + 0) *
                                                           DeclareVars.hlmortcdchldm(yr, 2 + 1)
                            End If
                        End If
                        If aye > 3 And aye < 11 And (e < 3 Or e > 20) And e < 29 Then
                            If e Mod 2 = 1 Then
                                modmordstdet(aye, yr, e) = modmordstdet(aye, yr, e) *
                                                           DeclareVars.hlmortcdadltm(yr, 1 + 0) *
                                                           DeclareVars.hlmortcdadltm(yr, 2 + 1)
                            Else
                                modmordstdet(aye, yr, e) = modmordstdet(aye, yr, e) *
                                                           DeclareVars.hlmortcdadltm(yr, 2 + 0) *
                                                           DeclareVars.hlmortcdadltm(yr, 2 + 1)
                            End If
                        End If
                    Next e
                Next aye
            Next yr
        End If

        'commonadults
        For yr = 1 To Commons.NR
            ' coge maps cohort 0 to group 1, pairs cohorts 1 to 16 into groups 1 to 8 (for
            ' example, cohort 5 gives Floor(3) = 3), and puts cohorts 17 and above in group 9. The
            ' per-group death tallies are cleared first because they are accumulated below.
            For e = 1 To 10
                DeclareVars.HLCOMADDDTHS(yr, e) = 0
            Next
            For aye = 0 To Commons.NCohorts
                If aye = 0 Then
                    coge = 1
                ElseIf aye < 17 Then
                    coge = Math.Floor((aye + 1) / 2)
                Else
                    coge = 9
                End If

                ' Each rate is the larger of the group value and the slot-10 value. Prevalence
                ' times mortality, times 1000, is added as a per-1000 rate to types 1 and 2, and
                ' times the cohort's population as deaths.
                cofactmtmpcty = Commons.AMAX(DeclareVars.hlcomaddmort(yr, coge), DeclareVars.hlcomaddmort(yr, 10))
                cofactptmpcty = Commons.AMAX(DeclareVars.hlcomaddprev(yr, coge), DeclareVars.hlcomaddprev(yr, 10))

                modmordstdet(aye, yr, 1) = modmordstdet(aye, yr, 1) + cofactptmpcty * cofactmtmpcty * 1000
                modmordstdet(aye, yr, 2) = modmordstdet(aye, yr, 2) + cofactptmpcty * cofactmtmpcty * 1000

                DeclareVars.HLCOMADDDTHS(yr, coge) = DeclareVars.HLCOMADDDTHS(yr, coge) + cofactptmpcty * cofactmtmpcty * (Population.agedst(aye, yr, 1) + Population.agedst(aye, yr, 2))
            Next
        Next

        ' Both calls happen only after the first year, UpdateIntInj only when svtohlsw is 1. They
        ' come after the common-adult additions and before deaths are computed.
        If Commons.IY > 1 And DeclareVars.svtohlsw = 1 Then Call UpdateIntInj()
        If Commons.IY > 1 Then Call KeepMortalityConstant()

        ' dtmp holds deaths by cohort and sex for one region at a time and is overwritten for each
        ' region. The life-expectancy snapshot arrays are created only in the first year.
        dtmp = New Double(Commons.NCohorts, 2) {}
        lifexpiTMP = New Double(Commons.NR) {}
        If Commons.IY = 1 Then
            slifexpTMP = New Single(Commons.NR, Commons.NGender) {}
            LIFEXPshiftTMP = New Single(Commons.NR, Commons.NGender) {}
        End If
        Population.birthfshr = 1 - DeclareVars.birthmshr

        For yr = 1 To Commons.NR
            ' mfactorTMP is reset to 1 for each region and multiplies every death computation
            ' below.
            mfactorTMP = 1
            For aye = 0 To Commons.NCohorts
                For sx = 1 To 2
                    mortdstmgtmp = 0
                    ' Sums the sex's per-1000 rates over all causes (odd types for males, even for
                    ' females) and divides by 1000. If the result exceeds 1, every cause rate is
                    ' divided by it so the causes total 1000. For example, a total of 1250 gives a
                    ' factor of 1.25.
                    For d = 1 To Ntypes / 2
                        If sx = 1 Then
                            mortdstmgtmp += modmordstdet(aye, yr, d * 2 - 1)
                        Else
                            mortdstmgtmp += modmordstdet(aye, yr, d * 2)
                        End If
                    Next d
                    mortdstmgtmp /= 1000
                    If mortdstmgtmp > 1 Then
                        ' agepopsum is the two-sex population of the cohort's coge group: cohorts
                        ' 0 to 2 for group 1, the pair (3,4), (5,6) and so on, and cohorts 17 and
                        ' up for group 9.
                        If aye = 0 Then
                            coge = 1
                            agepopsum = Population.agedst(0, yr, 1) + Population.agedst(1, yr, 1) + Population.agedst(2, yr, 1)
                            agepopsum = agepopsum + Population.agedst(0, yr, 2) + Population.agedst(1, yr, 2) + Population.agedst(2, yr, 2)
                        ElseIf aye < 17 Then
                            If aye < 3 Then
                                agepopsum = Population.agedst(0, yr, 1) + Population.agedst(1, yr, 1) + Population.agedst(2, yr, 1)
                                agepopsum = agepopsum + Population.agedst(0, yr, 2) + Population.agedst(1, yr, 2) + Population.agedst(2, yr, 2)
                            ElseIf aye Mod 2 = 0 Then
                                agepopsum = Population.agedst(aye - 1, yr, 1) + Population.agedst(aye, yr, 1)
                                agepopsum = agepopsum + Population.agedst(aye - 1, yr, 2) + Population.agedst(aye, yr, 2)
                            Else
                                agepopsum = Population.agedst(aye, yr, 1) + Population.agedst(aye + 1, yr, 1)
                                agepopsum = agepopsum + Population.agedst(aye, yr, 2) + Population.agedst(aye + 1, yr, 2)
                            End If
                            coge = Math.Floor((aye + 1) / 2)
                        Else
                            agepopsum = 0
                            For d = 17 To Commons.NCohorts
                                agepopsum = agepopsum + Population.agedst(d, yr, 1) + Population.agedst(d, yr, 2)
                            Next d
                            coge = 9
                        End If
                        ' Only this cohort's share of the group tally is divided by the factor.
                        ' For example, a tally of 100, a factor of 1.25, a cohort population of 20
                        ' and a group population of 100 give 100/1.25*0.2 + 100*0.8 = 96.
                        If DeclareVars.HLCOMADDDTHS(yr, coge) > 0 Then DeclareVars.HLCOMADDDTHS(yr, coge) = DeclareVars.HLCOMADDDTHS(yr, coge) / mortdstmgtmp * Population.agedst(aye, yr, sx) / agepopsum +
                            DeclareVars.HLCOMADDDTHS(yr, coge) * (agepopsum - Population.agedst(aye, yr, sx)) / agepopsum
                        For d = 1 To Ntypes / 2
                            If sx = 1 Then
                                modmordstdet(aye, yr, d * 2 - 1) = modmordstdet(aye, yr, d * 2 - 1) / mortdstmgtmp
                            Else
                                modmordstdet(aye, yr, d * 2) = modmordstdet(aye, yr, d * 2) / mortdstmgtmp
                            End If
                        Next d
                    End If
                    ' Deaths are the population times the total rate, bounded. Cohort 0 stays
                    ' between 3.36E-07 and 0.25 of its population, and cohort 1 between that floor
                    ' and 0.1. Other cohorts stay between 0 and the population less 0.0001; the
                    ' last cohort may lose its whole population. After males, mortinfants holds
                    ' male infant deaths. After females, it holds total infant deaths per infant.
                    If aye = 0 Then
                        dtmp(aye, sx) = CSng(Commons.AMAX(3.36E-07 * Population.agedst(aye, yr, sx),
                                                          Commons.Amin(0.25 * Population.agedst(aye, yr, sx), Population.agedst(aye, yr, sx) * mortdstmgtmp * mfactorTMP)))
                        If sx = 1 Then
                            mortinfants = dtmp(0, 1)
                        Else
                            mortinfants += dtmp(0, 2)
                            mortinfants /= Population.agedst(0, yr, 1) + Population.agedst(0, yr, 2)
                        End If
                    ElseIf aye = 1 Then
                        dtmp(aye, sx) = CSng(Commons.AMAX(3.36E-07 * Population.agedst(aye, yr, sx),
                                                          Commons.Amin(0.1 * Population.agedst(aye, yr, sx), Population.agedst(aye, yr, sx) * mortdstmgtmp * mfactorTMP)))
                    Else
                        If aye < Commons.NCohorts Then
                            dtmp(aye, sx) = Commons.AMAX(0.0R, Commons.Amin(Population.agedst(aye, yr, sx) - 0.0001, Population.agedst(aye, yr, sx) * mortdstmgtmp * mfactorTMP))
                        Else
                            dtmp(aye, sx) = Commons.AMAX(0.0R, Commons.Amin(Population.agedst(aye, yr, sx), Population.agedst(aye, yr, sx) * mortdstmgtmp * mfactorTMP))
                        End If
                    End If
                Next sx
            Next aye
            ' Infant mortality per 1000 feeds the neonatal table, which is the historic or
            ' most-recent version depending on the mode. The regional shift is moved toward 0 over
            ' 85 years if negative and 60 otherwise. NEONATMOR is kept between 0.2 and 0.9 of
            ' INFMOR.
            If Commons.IY > 1 Then
                DeclareVars.INFMOR(yr) = 1000 * mortinfants
                If context.HistoricMode Then
                    Call Commons.XYTABL("Infant Mortality Rate Versus Neonatal Mortality Rate (1960) Linear", DeclareVars.INFMOR(yr), CalNeoNatMor, context)
                Else
                    Call Commons.XYTABL("Infant Mortality Rate Versus Neonatal Mortality Rate (MOSTRECENT) Linear", DeclareVars.INFMOR(yr), CalNeoNatMor, context)
                End If
                If NeoNatMorshift(yr) < 0 Then
                    ConvTime = 85
                Else
                    ConvTime = 60
                End If
                NEONATMORBase = Commons.Amin(DeclareVars.INFMOR(yr) * 0.9, Commons.AMAX(DeclareVars.INFMOR(yr) * 0.2, CalNeoNatMor + Commons.ConvergeOverTime(NeoNatMorshift(yr), 0.0F, ConvTime)))
                DeclareVars.NEONATMOR(yr) = Commons.Amin(DeclareVars.INFMOR(yr) * 0.9, Commons.AMAX(DeclareVars.INFMOR(yr) * 0.2, NEONATMORBase * DeclareVars.neonatmorm(yr)))
                ' A neonatal multiplier other than 1 rescales cohort 0 rates by 1 + (neonatal
                ' change times infant population / 1000) / current infant deaths. For example, a
                ' change from 20 to 18 with 100000 infants and 3000 deaths gives 1 - 200/3000 =
                ' 0.933. Rates are then capped, renormalised and turned into deaths again.
                If DeclareVars.neonatmorm(yr) <> 1 Then
                    adjfactor = 1 + (DeclareVars.NEONATMOR(yr) - NEONATMORBase) * (Population.agedst(0, yr, 1) + Population.agedst(0, yr, 2)) / 1000 /
                                Commons.AMAX(3.36E-08, dtmp(0, 1) + dtmp(0, 2))
                    For sx = 1 To 2
                        mortdstmgtmp = 0
                        For d = 1 To Ntypes / 2
                            If sx = 1 Then
                                modmordstdet(0, yr, d * 2 - 1) = Commons.Amin(1000, adjfactor * modmordstdet(0, yr, d * 2 - 1))
                                mortdstmgtmp += modmordstdet(0, yr, d * 2 - 1)
                            Else
                                modmordstdet(0, yr, d * 2) = Commons.Amin(1000, adjfactor * modmordstdet(0, yr, d * 2))
                                mortdstmgtmp += modmordstdet(0, yr, d * 2)
                            End If
                        Next d
                        mortdstmgtmp /= 1000
                        If mortdstmgtmp > 1 Then
                            For d = 1 To Ntypes / 2
                                If sx = 1 Then
                                    modmordstdet(0, yr, d * 2 - 1) = modmordstdet(0, yr, d * 2 - 1) / mortdstmgtmp
                                Else
                                    modmordstdet(0, yr, d * 2) = modmordstdet(0, yr, d * 2) / mortdstmgtmp
                                End If
                            Next d
                        End If
                        dtmp(0, sx) = CSng(Commons.AMAX(3.36E-07 * Population.agedst(0, yr, sx),
                                                        Commons.Amin(0.25 * Population.agedst(0, yr, sx), Population.agedst(0, yr, sx) * mortdstmgtmp * mfactorTMP)))
                        If sx = 1 Then
                            mortinfants = dtmp(0, 1)
                        Else
                            mortinfants += dtmp(0, 2)
                            mortinfants /= Commons.AMAX(0.00001, Population.agedst(0, yr, 1) + Population.agedst(0, yr, 2))
                        End If
                    Next sx
                End If
            End If
            If Commons.IY > 1 Then
                ' HIV and malaria are handled per region after the first year. With hlmorthivmalsw
                ' set to 1, both are also updated.
                Call ifsHealthHIVMalaria(yr, context)
                If DeclareVars.hlmorthivmalsw = 1 Then
                    Call UpdateHIV(yr)
                    Call UpdateMalaria(yr)
                End If
            End If
            ' With an exogenous model active, total modelled deaths are compared with DEATHS(yr)
            ' after the exogenous replacement. All rates are scaled by the ratio, capped at 1000
            ' each and renormalised to at most 1000 in total. Deaths are then recomputed with the
            ' same bounds as before.
            If DeclareVars.ifsexomodelid > 0 Then
                deathstmp = 0
                adjfactor = 0
                For sx = 1 To 2
                    For aye = 0 To Commons.NCohorts
                        deathstmp += dtmp(aye, sx)
                    Next aye
                Next sx
                Call Commons.ReplaceVarWithExogenousForecastxReg("DEATHS", "", "", CStr(Commons.FirstYear + Commons.IY - 1), yr, context, False, 0, -5)
                adjfactor = DeclareVars.DEATHS(yr) / deathstmp
                For aye = 0 To Commons.NCohorts
                    For sx = 1 To 2
                        mortdstmgtmp = 0
                        For d = 1 To Ntypes / 2
                            If sx = 1 Then
                                modmordstdet(aye, yr, d * 2 - 1) = Commons.Amin(1000, adjfactor * modmordstdet(aye, yr, d * 2 - 1))
                                mortdstmgtmp += modmordstdet(aye, yr, d * 2 - 1)
                            Else
                                modmordstdet(aye, yr, d * 2) = Commons.Amin(1000, adjfactor * modmordstdet(aye, yr, d * 2))
                                mortdstmgtmp += modmordstdet(aye, yr, d * 2)
                            End If
                        Next d
                        mortdstmgtmp /= 1000
                        If mortdstmgtmp > 1 Then
                            For d = 1 To Ntypes / 2
                                If sx = 1 Then
                                    modmordstdet(aye, yr, d * 2 - 1) = modmordstdet(aye, yr, d * 2 - 1) / mortdstmgtmp
                                Else
                                    modmordstdet(aye, yr, d * 2) = modmordstdet(aye, yr, d * 2) / mortdstmgtmp
                                End If
                            Next d
                        End If
                        If aye = 0 Then
                            dtmp(aye, sx) = CSng(Commons.AMAX(3.36E-07 * Population.agedst(aye, yr, sx),
                                                              Commons.Amin(0.25 * Population.agedst(aye, yr, sx), Population.agedst(aye, yr, sx) * mortdstmgtmp * mfactorTMP)))
                            If sx = 1 Then
                                mortinfants = dtmp(0, 1)
                            Else
                                mortinfants += dtmp(0, 2)
                                mortinfants /= Population.agedst(0, yr, 1) + Population.agedst(0, yr, 2)
                            End If
                        ElseIf aye = 1 Then
                            dtmp(aye, sx) = CSng(Commons.AMAX(3.36E-07 * Population.agedst(aye, yr, sx),
                                                              Commons.Amin(0.1 * Population.agedst(aye, yr, sx), Population.agedst(aye, yr, sx) * mortdstmgtmp * mfactorTMP)))
                        Else
                            If aye < Commons.NCohorts Then
                                dtmp(aye, sx) = Commons.AMAX(0.0R, Commons.Amin(Population.agedst(aye, yr, sx) - 0.0001, Population.agedst(aye, yr, sx) * mortdstmgtmp * mfactorTMP))
                            Else
                                dtmp(aye, sx) = Commons.AMAX(0.0R, Commons.Amin(Population.agedst(aye, yr, sx), Population.agedst(aye, yr, sx) * mortdstmgtmp * mfactorTMP))
                            End If
                        End If
                    Next sx
                Next aye
            End If
            ' Abridged life table per sex, with widths of 1, 4 and then 5 years. When a cohort is
            ' empty, its rate comes from the cause rates over 1000 and those rates are zeroed. For
            ' cohort 0 with mx = 0.05, ax = 0.049 + 0.137 = 0.186 and qx = 0.05/1.0407 = 0.048.
            ' That cohort adds 0.952 + 0.048*0.186 ≈ 0.961 years.
            For sx = 1 To 2
                DeclareVars.LIFEXPHLM(yr, sx) = 0
                m0 = dtmp(0, sx) / Commons.AMAX(0.00001, Population.agedst(0, yr, sx))
                lx = 1
                CumMortTMP = 0
                For aye = 0 To Commons.NCohorts
                    If aye = 0 Then
                        nx = 1
                    ElseIf aye = 1 Then
                        nx = 4
                    Else
                        nx = 5
                    End If
                    If Population.agedst(aye, yr, sx) > 0 Then
                        mx = dtmp(aye, sx) / Population.agedst(aye, yr, sx)
                    Else
                        mx = 0
                        For d = 1 To Ntypes / 2
                            If sx = 1 Then
                                mx = mx + modmordstdet(aye, yr, d * 2 - 1)
                                modmordstdet(aye, yr, d * 2 - 1) = 0
                            Else
                                mx = mx + modmordstdet(aye, yr, d * 2)
                                modmordstdet(aye, yr, d * 2) = 0
                            End If
                        Next d
                        mx /= 1000
                    End If
                    If aye = 0 Then
                        If mx >= 0.107 Then
                            ax = 0.34
                        Else
                            ax = 0.049 + 2.742 * mx
                        End If
                    ElseIf aye = 1 Then
                        If m0 >= 0.107 Then
                            ax = 1.356
                        Else
                            ax = 1.587 - 2.167 * m0
                        End If
                    Else
                        ax = 2.5
                    End If
                    ' The last cohort is open-ended: everyone dies (qx = 1), and it adds lx/mx
                    ' years, skipped when mx is 0 to avoid dividing by zero.
                    If aye = Commons.NCohorts Then
                        qx = 1
                    Else
                        qx = nx * mx / (1 + (nx - ax) * mx)
                        If qx > 1 Then qx = 1
                    End If
                    If aye < Commons.NCohorts Then
                        DeclareVars.LIFEXPHLM(yr, sx) = DeclareVars.LIFEXPHLM(yr, sx) + lx * (1 - qx) * nx + lx * qx * ax
                    Else
                        If mx > 0 Then DeclareVars.LIFEXPHLM(yr, sx) = DeclareVars.LIFEXPHLM(yr, sx) + lx / mx
                    End If
                    lx *= 1 - qx
                    CumMortTMP += nx * mx
                Next aye
                ' When the summed n*mx falls below 0.5, years are added: 15*(0.5 - C)/C with C
                ' floored at 0.001. For example, C = 0.4 adds 3.75. The result is then clamped to
                ' 1 to 200.
                If CumMortTMP < 0.5 Then DeclareVars.LIFEXPHLM(yr, sx) = DeclareVars.LIFEXPHLM(yr, sx) + 15 * (0.5 - CumMortTMP) / Commons.AMAX(CumMortTMP, 0.001)
                DeclareVars.LIFEXPHLM(yr, sx) = Commons.AMAX(1.0F, Commons.Amin(DeclareVars.LIFEXPHLM(yr, sx), 200.0F))
                ' When the health model is active and this is not a first year limited to 21
                ' cohorts, its deaths replace Population.d and DEATHS. DEATHS is cleared on the
                ' male pass and accumulated over both sexes. LIFEXP itself is overwritten only
                ' after the first year.
                If DeclareVars.hlmodelsw = 1 And (Commons.IY > 1 Or Commons.NCohorts > 21) Then
                    If Commons.IY > 1 Then DeclareVars.LIFEXP(yr, sx) = DeclareVars.LIFEXPHLM(yr, sx)
                    If sx = 1 Then DeclareVars.DEATHS(yr) = 0
                    For aye = 0 To Commons.NCohorts
                        Population.d(aye, yr, sx) = dtmp(aye, sx)
                        DeclareVars.DEATHS(yr) = DeclareVars.DEATHS(yr) + Population.d(aye, yr, sx)
                    Next aye
                    Population.SDEATHS(yr) = DeclareVars.DEATHS(yr)
                    Population.LIFEXPNS(yr, sx) = DeclareVars.LIFEXPHLM(yr, sx)
                End If
            Next sx
            ' CHLMOR is deaths per 1000 in cohorts 0 and 1. CHILDDTHR is the life-table chance of
            ' dying within those two cohorts, weighted by each sex's population in them and
            ' expressed per 1000. An empty cohort is treated as mx = 1.
            If Population.agedst(0, yr, 1) + Population.agedst(0, yr, 2) + Population.agedst(1, yr, 1) + Population.agedst(1, yr, 2) > 0 Then
                DeclareVars.CHLMOR(yr) = (dtmp(0, 1) + dtmp(0, 2) + dtmp(1, 1) + dtmp(1, 2)) /
                                         (Population.agedst(0, yr, 1) + Population.agedst(0, yr, 2) + Population.agedst(1, yr, 1) + Population.agedst(1, yr, 2)) * 1000
                DeclareVars.CHILDDTHR(yr) = 0
                For e = 1 To 2
                    lx = 1
                    For aye = 0 To 1
                        If aye = 0 Then
                            nx = 1
                        ElseIf aye = 1 Then
                            nx = 4
                        End If
                        If Population.agedst(aye, yr, e) > 0 Then
                            mx = dtmp(aye, e) / Population.agedst(aye, yr, e)
                        Else
                            mx = 1
                        End If
                        If aye = 0 Then
                            m0 = mx
                            If mx >= 0.107 Then
                                ax = 0.34
                            Else
                                ax = 0.049 + 2.742 * mx
                            End If
                        ElseIf aye = 1 Then
                            If m0 >= 0.107 Then
                                ax = 1.356
                            Else
                                ax = 1.587 - 2.167 * m0
                            End If
                        End If
                        qx = nx * mx / (1 + (nx - ax) * mx)
                        lx *= 1 - qx
                    Next aye
                    DeclareVars.CHILDDTHR(yr) = DeclareVars.CHILDDTHR(yr) + (1 - lx) * (Population.agedst(0, yr, e) + Population.agedst(1, yr, e))
                Next e
                DeclareVars.CHILDDTHR(yr) = DeclareVars.CHILDDTHR(yr) /
                                            (Population.agedst(0, yr, 1) + Population.agedst(1, yr, 1) + Population.agedst(0, yr, 2) + Population.agedst(1, yr, 2)) * 1000
            End If
            ' sinfmor smooths infant mortality as 0.2 new + 0.8 old, and laginfmor uses a lag
            ' weight moving from 1 toward infmorttfrlag over 10 years. POPR is the natural
            ' increase in percent plus migration. For example, CBR 20, CDR 8 and MIGRATE 0.1 give
            ' 1.3.
            If DeclareVars.hlmodelsw = 1 And Commons.IY > 1 Then
                DeclareVars.INFMOR(yr) = mortinfants * 1000
                If Commons.IY = 1 Then
                    Population.sinfmor(yr) = DeclareVars.INFMOR(yr)
                Else
                    Population.sinfmor(yr) = 0.2 * DeclareVars.INFMOR(yr) + 0.8 * Population.sinfmor(yr)
                    lagcoef = Commons.ConvergeOverTime(1.0F, DeclareVars.infmorttfrlag, 10)
                    Population.laginfmor(yr) = (1 - lagcoef) * DeclareVars.INFMOR(yr) + lagcoef * Population.laginfmor(yr)
                End If
                DeclareVars.CDR(yr) = DeclareVars.DEATHS(yr) / DeclareVars.POP(yr) * 1000
                Population.SCDR(yr) = DeclareVars.CDR(yr)
                Population.SCBR(yr) = DeclareVars.CBR(yr)
                DeclareVars.POPR(yr) = (DeclareVars.CBR(yr) - DeclareVars.CDR(yr)) / 1000 * 100 + DeclareVars.MIGRATE(yr)
                ' The maternal mortality function takes GDP and TFR, with TFR floored at 2. The
                ' result is clamped to 3 to 2000 and the regional shift is moved toward 0 over
                ' 1000 years if negative and 100 otherwise.
                Call Commons.AnalFunc("MaternalMortalityRatio versus TFR(Log) & GDPPCP(Log)",
                                      New Single() {DeclareVars.GDPPCP(yr), Commons.AMAX(2.0F, DeclareVars.TFR(yr))}, MatmortTemp,
                                      New String() {"GDP per capita in 1000 USD (Log)", "TFRMedUNPD(MOSTRECENT) (Log)"}, context)
                If MatMortshift(yr) < 0 Then
                    DeclareVars.MATMORTRATIO(yr) = Commons.AMAX(Commons.Amin(MatmortTemp, 2000.0F), 3.0F) + Commons.ConvergeOverTime(MatMortshift(yr), 0.0F, 1000)
                Else
                    DeclareVars.MATMORTRATIO(yr) = Commons.AMAX(Commons.Amin(MatmortTemp, 2000.0F), 3.0F) + Commons.ConvergeOverTime(MatMortshift(yr), 0.0F, 100)
                End If
                ' An accumulated time trend is subtracted. Each year it grows by the ratio times
                ' 0.015*max(0, (30 - GDPPCP)/30). For example, GDPPCP 15 and a ratio of 200 add
                ' 1.5.
                MatMortTimePar = 0.015
                MatMortTimeParAdj = MatMortTimePar * Commons.AMAX(0.0F, (30 - DeclareVars.GDPPCP(yr)) / 30)
                MatMortTimeTr(yr) = MatMortTimeTr(yr) + DeclareVars.MATMORTRATIO(yr) * MatMortTimeParAdj
                DeclareVars.MATMORTRATIO(yr) = DeclareVars.MATMORTRATIO(yr) - MatMortTimeTr(yr)
                DeclareVars.MATMORTRATIO(yr) = DeclareVars.MATMORTRATIO(yr) * DeclareVars.matmortratiom(yr)
                ' The yearly decline is limited to a floor of the previous ratio times a factor:
                ' 0.93 at 80 or more, 0.97 at 40 or less, and linear in between (0.95 at 60). If
                ' GDP per capita fell, the ratio may rise at most 1% above the previous value.
                MatMortTimePar = 0.95
                If DeclareVars.MATMORTRATIO(yr) >= 80 Then MatMortTimePar = 0.93
                If DeclareVars.MATMORTRATIO(yr) <= 40 Then MatMortTimePar = 0.97
                If DeclareVars.MATMORTRATIO(yr) > 40 And DeclareVars.MATMORTRATIO(yr) < 80 Then MatMortTimePar = 0.97 - 0.04 * (DeclareVars.MATMORTRATIO(yr) - 40) / 40
                If Commons.IY > 1 Then DeclareVars.MATMORTRATIO(yr) = Commons.AMAX(DeclareVars.MATMORTRATIO(yr), sMATMORTRATIO(yr) * MatMortTimePar)
                If DeclareVars.GDPPCP(yr) < Economy.sGDPPCP(yr) Then DeclareVars.MATMORTRATIO(yr) = Commons.Amin(DeclareVars.MATMORTRATIO(yr), sMATMORTRATIO(yr) * 1.01)
                DeclareVars.MATMORTRATIO(yr) = Commons.AMAX(Commons.Amin(DeclareVars.MATMORTRATIO(yr), 2000.0F), 3.0F)
            End If
            ' Saves this year's values for the next year's limits, and weights the two sexes' life
            ' expectancy by their populations.
            Population.sPOPR(yr) = DeclareVars.POPR(yr)
            sMATMORTRATIO(yr) = DeclareVars.MATMORTRATIO(yr)
            DeclareVars.LIFEXPHLM(yr, 3) = (DeclareVars.LIFEXPHLM(yr, 1) * popgdr(yr, 1) + DeclareVars.LIFEXPHLM(yr, 2) * popgdr(yr, 2)) /
                                           Commons.AMAX(0.00001, popgdr(yr, 1) + popgdr(yr, 2))
            If DeclareVars.hlmodelsw = 1 And Commons.IY > 1 Then
                DeclareVars.LIFEXP(yr, 3) = DeclareVars.LIFEXPHLM(yr, 3)
                Population.LIFEXPNS(yr, 3) = DeclareVars.LIFEXPHLM(yr, 3)
            End If
            Population.SLIFEXP(yr, 3) = DeclareVars.LIFEXP(yr, 3)
            ' The first year stores each sex's life expectancy in slifexpTMP.
            If Commons.IY = 1 Then
                For sx = 1 To Commons.NGender
                    slifexpTMP(yr, sx) = DeclareVars.LIFEXPHLM(yr, sx)
                Next sx
            End If
        Next yr

        If DeclareVars.hlmodelsw = 1 And (Commons.IY > 1 Or Commons.NCohorts > 21) Then
            If Commons.MultiThreading Then
                ' With multithreading, the write is posted to ifs_buffer and runs later, so it
                ' takes copies of Population.d and agedst and the year made at posting.
                Dim dCopy = DirectCast(Population.d.Clone(), Double(,,)), agedstCopy = DirectCast(Population.agedst.Clone(), Double(,,)), morYear = Commons.IY + Commons.FirstYear - 1
                Commons.ifs_buffer.Post(Sub() Commons.ifsPopWorkDB.BulkInsertMor(dCopy, agedstCopy, Commons.NCohorts, Commons.NR, morYear))
            Else
                Commons.ifsPopWorkDB.BulkInsertMor(Population.d, Population.agedst, Commons.NCohorts, Commons.NR, Commons.IY + Commons.FirstYear - 1)
            End If
        End If

        ' Groups 1 and 2 sum types 1, 21, 23, 25 and 27 for males and the even types above them
        ' for females. Groups 3 and 4 sum types 3 to 11 plus 19 and 29, and the even types above
        ' them. Groups 5 and 6 sum types 13 to 17, and 14 to 18.
        mortGroups = New Double(Commons.NCohorts, Commons.NR, 6) {}
        For aye = 0 To Commons.NCohorts
            For yr = 1 To Commons.NR
                mortGroups(aye, yr, 1) = modmordstdet(aye, yr, 1) + modmordstdet(aye, yr, 21) +
                                         modmordstdet(aye, yr, 23) + modmordstdet(aye, yr, 25) +
                                         modmordstdet(aye, yr, 27)
                mortGroups(aye, yr, 2) = modmordstdet(aye, yr, 2) + modmordstdet(aye, yr, 22) +
                                         modmordstdet(aye, yr, 24) + modmordstdet(aye, yr, 26) +
                                         modmordstdet(aye, yr, 28)
                mortGroups(aye, yr, 3) = 0
                For e = 3 To 11 Step 2
                    mortGroups(aye, yr, 3) += modmordstdet(aye, yr, e)
                Next e
                mortGroups(aye, yr, 3) += modmordstdet(aye, yr, 19)
                mortGroups(aye, yr, 3) += modmordstdet(aye, yr, 29)

                mortGroups(aye, yr, 4) = 0
                For e = 4 To 12 Step 2
                    mortGroups(aye, yr, 4) += modmordstdet(aye, yr, e)
                Next e
                mortGroups(aye, yr, 4) += modmordstdet(aye, yr, 20)
                mortGroups(aye, yr, 4) += modmordstdet(aye, yr, 30)
                mortGroups(aye, yr, 5) = 0
                For e = 13 To 17 Step 2
                    mortGroups(aye, yr, 5) += modmordstdet(aye, yr, e)
                Next e
                mortGroups(aye, yr, 6) = 0
                For e = 14 To 18 Step 2
                    mortGroups(aye, yr, 6) += modmordstdet(aye, yr, e)
                Next e
                ' Cohort is the outer loop, so the yearly tallies for every region are cleared
                ' during the cohort 0 pass, before any cohort adds to them.
                If aye = 0 Then
                    For e = 1 To Ntypes / 2
                        DeclareVars.DEATHCAT(yr, e, 1) = 0
                        DeclareVars.DEATHCAT(yr, e, 2) = 0
                        DeclareVars.DEATHCAT(yr, e, 3) = 0
                        DeclareVars.HLYLL(yr, e, 1) = 0
                        DeclareVars.HLYLL(yr, e, 2) = 0
                        DeclareVars.HLYLD(yr, e, 1) = 0
                        DeclareVars.HLYLD(yr, e, 2) = 0
                        DeclareVars.HLYLDWORK(yr, e, 1) = 0
                        DeclareVars.HLYLDWORK(yr, e, 2) = 0
                        DeclareVars.HLYLLWORK(yr, e, 1) = 0
                        DeclareVars.HLYLLWORK(yr, e, 2) = 0
                    Next
                End If
                ' gdels and fdels shrink only the tallies, never the stored rates, when a sex's
                ' rates exceed ayelim. The last cohort allows 1000. For example, a total of 900 in
                ' a middle cohort gives a factor of 750/900 = 0.833.
                If aye = 0 Then
                    ayelim = 400
                ElseIf aye = 1 Then
                    ayelim = 200
                ElseIf aye = Commons.NCohorts Then
                    ayelim = 1000
                Else
                    ayelim = 750
                End If
                gdels = 0.0F
                For e = 1 To Ntypes / 2
                    gdels += modmordstdet(aye, yr, e * 2 - 1)
                Next e
                If gdels > ayelim Then
                    gdels = ayelim / gdels
                Else
                    gdels = 1.0F
                End If
                fdels = 0.0F
                For e = 1 To Ntypes / 2
                    fdels += modmordstdet(aye, yr, e * 2)
                Next e
                If fdels > ayelim Then
                    fdels = ayelim / fdels
                Else
                    fdels = 1.0F
                End If
                For f = 1 To Ntypes / 2
                    ' hlstddthsw 0 tallies actual deaths as rate times population over 1000.
                    ' Otherwise each sex is weighted by StdAgeDst times 100, and the combined slot
                    ' uses the population-weighted mean of the sex rates, or the plain mean if the
                    ' cohort is empty.
                    If DeclareVars.hlstddthsw = 0 Then
                        DeclareVars.DEATHCAT(yr, f, 1 + 0) += gdels * modmordstdet(aye, yr, 2 * f - 1) *
                                                Population.agedst(aye, yr, 1 + 0) / 1000
                        DeclareVars.DEATHCAT(yr, f, 1 + 1) += fdels * modmordstdet(aye, yr, 2 * f) *
                                                Population.agedst(aye, yr, 2 + 0) / 1000
                    Else
                        DeclareVars.DEATHCAT(yr, f, 1 + 0) += gdels * modmordstdet(aye, yr, 2 * f - 1) *
                                                StdAgeDst(aye) * 100
                        DeclareVars.DEATHCAT(yr, f, 1 + 1) += fdels * modmordstdet(aye, yr, 2 * f) *
                                                StdAgeDst(aye) * 100
                        If Population.agedst(aye, yr, 1 + 0) + Population.agedst(aye, yr, 2 + 0) > 0 Then
                            DeclareVars.DEATHCAT(yr, f, 1 + 2) += (gdels * modmordstdet(aye, yr, 2 * f - 1) *
                                                         Population.agedst(aye, yr, 1 + 0) + fdels *
                                                         modmordstdet(aye, yr, 2 * f) *
                                                         Population.agedst(aye, yr, 2 + 0)) /
                                                        (Population.agedst(aye, yr, 1 + 0) +
                                                         Population.agedst(aye, yr, 2 + 0)) * StdAgeDst(aye) * 100
                        Else
                            DeclareVars.DEATHCAT(yr, f, 1 + 2) +=
                                (gdels * modmordstdet(aye, yr, 2 * f - 1) +
                                 fdels * modmordstdet(aye, yr, 2 * f)) / 2 * StdAgeDst(aye) * 100
                        End If

                        ' In the standardised branch, AIDS deaths (category 11) are still tallied
                        ' from actual population and cleared at cohort 0.
                        If DeclareVars.hlmodelsw = 1 And f = 11 Then
                            If aye = 0 Then DeclareVars.AIDSDTHS(yr) = 0
                            DeclareVars.AIDSDTHS(yr) += gdels * modmordstdet(aye, yr, 2 * f - 1) *
                                           Population.agedst(aye, yr, 1 + 0) / 1000
                            DeclareVars.AIDSDTHS(yr) += fdels * modmordstdet(aye, yr, 2 * f) *
                                           Population.agedst(aye, yr, 2 + 0) / 1000
                            DeclareVars.AIDSDRATE(yr) = DeclareVars.AIDSDTHS(yr) / DeclareVars.POP(yr) * 100
                        End If

                    End If
                Next f
                ' Type index 2f - e Mod 2 gives 2f - 1 for males (e = 1) and 2f for females (e =
                ' 2). YLL is the standard remaining years times the scaled rate times population
                ' over 1000. Cohorts 5 to 13 also count toward the working-age tallies.
                yearsM = StdLifeExp(aye, 1 + 0)
                yearsF = StdLifeExp(aye, 2 + 0)
                For f = 1 To Ntypes / 2
                    For e = 1 To 2
                        If e = 1 Then
                            fadeels = gdels
                            Years = yearsM
                        Else
                            fadeels = fdels
                            Years = yearsF
                        End If
                        DeclareVars.HLYLL(yr, f, e) = DeclareVars.HLYLL(yr, f, e) + Years * fadeels *
                                                modmordstdet(aye, yr, 2 * f - e Mod 2) *
                                                Population.agedst(aye, yr, e) / 1000
                        If aye > 4 And aye < 14 Then DeclareVars.HLYLLWORK(yr, f, e) = DeclareVars.HLYLLWORK(yr, f, e) +
                                                           Years * fadeels * modmordstdet(aye, yr, 2 * f - e Mod 2) *
                                                           Population.agedst(aye, yr, e) / 1000
                        ' Morbidity follows the relative change r in the mortality rate, capped at
                        ' 3, damped by hlmorbtomortgthport. A rise uses old/(1 + (1/(1+r) - 1)p).
                        ' With r = 1 and p = 0.5 this is old/0.75, 33% higher. A fall uses
                        ' old*(r*p + 1). With r = -0.5 this is 0.75 times old.
                        If Commons.IY > 1 And smodmordstdet(aye, yr, 2 * f - e Mod 2) > 0.000000001 Then
                            modmorbdstdetRt = (modmordstdet(aye, yr, 2 * f - e Mod 2) - smodmordstdet(aye, yr, 2 * f - e Mod 2)) /
                                              smodmordstdet(aye, yr, 2 * f - e Mod 2)

                            modmorbdstdetRt = Commons.Amin(modmorbdstdetRt, 3.0F)

                            If modmorbdstdetRt > 0 Then
                                modmorbdstdet(aye, yr, 2 * f - e Mod 2) =
                                        smodmorbdstdet(aye, yr, 2 * f - e Mod 2) *
                                        1 / (1 + (1 / (1 + modmorbdstdetRt) - 1) * DeclareVars.hlmorbtomortgthport(f))
                            Else
                                modmorbdstdet(aye, yr, 2 * f - e Mod 2) =
                                    smodmorbdstdet(aye, yr, 2 * f - e Mod 2) *
                                    (modmorbdstdetRt * DeclareVars.hlmorbtomortgthport(f) + 1)
                            End If
                        Else
                            ' With no usable previous rate, later years carry the previous
                            ' morbidity forward. The first year starts from the mortality rate
                            ' times YLDtoYLLratio and stores that as imodmorbdstdet.
                            If Commons.IY > 1 Then
                                modmorbdstdet(aye, yr, 2 * f - e Mod 2) = smodmorbdstdet(aye, yr,
                                                                                                2 * f - e Mod 2)
                            Else
                                modmorbdstdet(aye, yr, 2 * f - e Mod 2) = modmordstdet(aye, yr, 2 * f - e Mod 2) *
                                                                   YLDtoYLLratio(yr, f, e)
                            End If
                            If Commons.IY = 1 Then imodmorbdstdet(aye, yr, 2 * f - e Mod 2) = modmorbdstdet(aye, yr, 2 * f - e Mod 2)
                        End If
                        smodmordstdet(aye, yr, 2 * f - e Mod 2) = modmordstdet(aye, yr, 2 * f - e Mod 2)
                        ' A morbidity multiplier above -1 moves morbidity toward its initial value
                        ' times hlmorbm over hlmorbconv + 1 years and holds it there afterwards.
                        ' Results are clamped to 0 to 1000 before being saved for the next year.
                        If Commons.IY > 1 And DeclareVars.hlmorbm > -1 Then
                            If DeclareVars.hlmorbconv + 1 > Commons.IY Then
                                modmorbdstdet(aye, yr, 2 * f - e Mod 2) = Commons.ConvergeOverTime(modmorbdstdet(aye, yr, 2 * f - e Mod 2),
                                        imodmorbdstdet(aye, yr, 2 * f - e Mod 2) *
                                        DeclareVars.hlmorbm, DeclareVars.hlmorbconv + 1)
                            Else
                                modmorbdstdet(aye, yr, 2 * f - e Mod 2) = imodmorbdstdet(aye, yr,
                                                                                                2 * f - e Mod 2) *
                                                                   DeclareVars.hlmorbm
                            End If
                        End If
                        modmorbdstdet(aye, yr, 2 * f - e Mod 2) = Commons.Amin(Commons.AMAX(modmorbdstdet(aye, yr, 2 * f - e Mod 2), 0.0F), 1000.0F)
                        smodmorbdstdet(aye, yr, 2 * f - e Mod 2) = modmorbdstdet(aye, yr, 2 * f - e Mod 2)
                        DeclareVars.HLYLD(yr, f, e) = DeclareVars.HLYLD(yr, f, e) + Years * fadeels *
                                                modmorbdstdet(aye, yr, 2 * f - e Mod 2) * Population.agedst(aye, yr, e) / 1000
                        ' Category 15 is left out of working-age YLD here, because it is rebuilt
                        ' from population right below.
                        If aye > 4 And aye < 14 And f <> 15 Then DeclareVars.HLYLDWORK(yr, f, e) = DeclareVars.HLYLDWORK(yr, f, e) +
                                                           Years * fadeels *
                                                           modmorbdstdet(aye, yr, 2 * f - e Mod 2) *
                                                           Population.agedst(aye, yr, e) / 1000
                    Next e
                Next f
                ' Working-age YLD for category 15 is population times YLDtoPOPratio, with the same
                ' convergence to hlmorbm as other morbidity.
                If aye > 4 And aye < 14 Then
                    For e = 1 To 2
                        If Commons.IY > 1 And DeclareVars.hlmorbm > -1 Then
                            If DeclareVars.hlmorbconv + 1 > Commons.IY Then
                                DeclareVars.HLYLDWORK(yr, 15, e) = DeclareVars.HLYLDWORK(yr, 15, e) + Commons.ConvergeOverTime(Population.agedst(aye, yr, e) * YLDtoPOPratio(yr, e),
                                                                  Population.agedst(aye, yr, e) * YLDtoPOPratio(yr, e) *
                                                                  DeclareVars.hlmorbm, DeclareVars.hlmorbconv + 1)
                            Else
                                DeclareVars.HLYLDWORK(yr, 15, e) = DeclareVars.HLYLDWORK(yr, 15, e) + Population.agedst(aye, yr, e) * YLDtoPOPratio(yr, e) *
                                                         DeclareVars.hlmorbm
                            End If
                        Else
                            DeclareVars.HLYLDWORK(yr, 15, e) = DeclareVars.HLYLDWORK(yr, 15, e) + Population.agedst(aye, yr, e) * YLDtoPOPratio(yr, e)
                        End If
                    Next e
                End If

            Next yr
        Next aye

        If Commons.MultiThreading Then
            ' The cause detail is copied before posting. mortGroups is a new local array that is
            ' not changed after this point, so it is passed as is.
            Dim mordetCopy = DirectCast(modmordstdet.Clone(), Double(,,)), mordetYear = Commons.IY + Commons.FirstYear - 1
            Commons.ifs_buffer.Post(Sub() Commons.ifsPopWorkDB.BulkInsertMorDet(mordetCopy, mortGroups, Commons.NCohorts, Commons.NR, mordetYear))
        Else
            Commons.ifsPopWorkDB.BulkInsertMorDet(modmordstdet, mortGroups, Commons.NCohorts, Commons.NR, Commons.IY + Commons.FirstYear - 1)
        End If

        For yr = 1 To Commons.NR
            For f = 1 To Ntypes / 2
                For e = 1 To 2
                    ' YLD for category 15 is replaced by sex population times YLDtoPOPratio,
                    ' converging toward the first-year population target. Its morbidity rates are
                    ' then spread over cohorts in proportion to mortality: YLD times rate / YLL,
                    ' skipped when YLL is 0.
                    If f = 15 Then
                        DeclareVars.HLYLD(yr, f, e) = popgdr(yr, e) * YLDtoPOPratio(yr, e)
                        If Commons.IY > 1 And DeclareVars.hlmorbm > -1 Then
                            If DeclareVars.hlmorbconv + 1 > Commons.IY Then
                                DeclareVars.HLYLD(yr, f, e) = Commons.ConvergeOverTime(DeclareVars.HLYLD(yr, f, e), ipopgdr(yr, e) * YLDtoPOPratio(yr, e) *
                                                               DeclareVars.hlmorbm, DeclareVars.hlmorbconv + 1)
                            Else
                                DeclareVars.HLYLD(yr, f, e) = ipopgdr(yr, e) *
                                                               YLDtoPOPratio(yr, e) * DeclareVars.hlmorbm
                            End If
                        End If
                        If DeclareVars.HLYLL(yr, f, e) > 0 Then
                            For aye = 0 To Commons.NCohorts
                                modmorbdstdet(aye, yr, 2 * f - e Mod 2) = DeclareVars.HLYLD(yr, f, e) *
                                                                          modmordstdet(aye, yr, 2 * f - e Mod 2) /
                                                                          DeclareVars.HLYLL(yr, f, e)
                                modmorbdstdet(aye, yr, 2 * f - e Mod 2) = Commons.Amin(Commons.AMAX(modmorbdstdet(aye, yr, 2 * f - e Mod 2), 0.0F), 1000.0F)
                            Next aye
                        End If

                    End If
                    DeclareVars.HLDALY(yr, f, e) = DeclareVars.HLYLL(yr, f, e) + DeclareVars.HLYLD(yr, f, e)
                Next e
            Next f
        Next yr

        ' With actual (unstandardised) deaths, the both-sexes slot is the sum of the two sexes,
        ' and AIDSDTHS is taken from its category 11 total. The standardised branch filled slot 3
        ' directly.
        If DeclareVars.hlstddthsw = 0 Then
            For reg = 1 To Commons.NR
                For f = 1 To Ntypes / 2
                    DeclareVars.DEATHCAT(reg, f, 1 + 2) = DeclareVars.DEATHCAT(reg, f, 1 + 0) + DeclareVars.DEATHCAT(reg, f, 1 + 1)
                Next f
                If DeclareVars.hlmodelsw = 1 And Commons.IY > 1 Then
                    DeclareVars.AIDSDTHS(reg) = DeclareVars.DEATHCAT(reg, 11, 1 + 2)
                    DeclareVars.AIDSDRATE(reg) = DeclareVars.AIDSDTHS(reg) / DeclareVars.POP(reg) * 100
                End If
            Next reg
        End If
        ' The both-sexes totals for categories 15 and 9 are stored in the Population fields.
        For reg = 1 To Commons.NR
            Population.SDEATHMntlHealth(reg) = DeclareVars.DEATHCAT(reg, 15, 1 + 2)
            Population.SDEATHIntIj(reg) = DeclareVars.DEATHCAT(reg, 9, 1 + 2)
        Next
        ' Slot 3 of each burden measure is the sum of the male and female slots. DALY is YLL plus
        ' YLD.
        For reg = 1 To Commons.NR
            For f = 1 To Ntypes / 2
                DeclareVars.HLYLL(reg, f, 1 + 2) = DeclareVars.HLYLL(reg, f, 1 + 0) + DeclareVars.HLYLL(reg, f, 1 + 1)
                DeclareVars.HLYLD(reg, f, 1 + 2) = DeclareVars.HLYLD(reg, f, 1 + 0) + DeclareVars.HLYLD(reg, f, 1 + 1)
                DeclareVars.HLDALY(reg, f, 1 + 2) = DeclareVars.HLYLL(reg, f, 1 + 2) + DeclareVars.HLYLD(reg, f, 1 + 2)
                DeclareVars.HLYLLWORK(reg, f, 1 + 2) = DeclareVars.HLYLLWORK(reg, f, 1 + 0) + DeclareVars.HLYLLWORK(reg, f, 1 + 1)
                DeclareVars.HLYLDWORK(reg, f, 1 + 2) = DeclareVars.HLYLDWORK(reg, f, 1 + 0) + DeclareVars.HLYLDWORK(reg, f, 1 + 1)
            Next f
        Next reg

        If Commons.MultiThreading Then
            ' Morbidity rates are copied before posting because they are carried into the next
            ' year through smodmorbdstdet.
            Dim morbdetCopy = DirectCast(modmorbdstdet.Clone(), Double(,,)), morbdetYear = Commons.IY + Commons.FirstYear - 1
            Commons.ifs_buffer.Post(Sub() Commons.ifsPopWorkDB.BulkInsertMorbDet(morbdetCopy, Commons.NCohorts, Commons.NR, morbdetYear))
        Else
            Commons.ifsPopWorkDB.BulkInsertMorbDet(modmorbdstdet, Commons.NCohorts, Commons.NR, Commons.IY + Commons.FirstYear - 1)
        End If

        ' In forecast mode after the first year, each region's smoking rate by sex is added to the
        ' smoking file for the calendar year. Flush is called before the context is disposed.
        If Not context.HistoricMode And Commons.IY > 1 Then
            Using ctx = New IFsSmokingContext(Commons.sSmokingFile)
                For i = 1 To Commons.NR
                    For sex = 1 To 2
                        ctx.Add(New SmokingRateEstimatesReg() With
                        {.RegionName = Commons.GRPS(1, i),
                            .RegionId = i,
                            .Year = Commons.BaseYear + Commons.IY - 1,
                            .Sex = sex,
                            .SmokingRate = CDbl(DeclareVars.HLSMOKING(i, sex))})
                    Next
                Next

                ctx.Flush()
            End Using
        End If

        ' Stunting runs before cost, and the cost step receives the final morbidity rates.
        Call IFsHealthStunting(context)
        Call IFsHealthCost(modmorbdstdet, context)
    End Sub

End Module
