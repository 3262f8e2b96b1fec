' Advances the population model one forecast year (IY) for every region NR. It first runs the
' marriage step. Then, for each region, it derives total fertility from income, education and
' contraception relations, reshapes the age-specific fertility schedule and turns it into births.
' It also builds life-expectancy targets and a mortality schedule, computes deaths by cohort and
' sex with calorie-shortfall and AIDS terms, and rebuilds life expectancy from a life table. After
' the region loop it stores the age, fertility and mortality distributions and computes crude
' rates and world averages. All state lives in module-level arrays indexed by region, and the IY =
' 1 pass seeds the initial and smoothed values that later years read back.
Imports System.Math
Imports NLog
Imports System.Threading.Tasks.Dataflow
Imports IFs.Data


Partial Public Module Population

    ''' <summary>
    ''' Runs once per forecast year. IY = 1 is the base year: it fills GDPPCI, SmLifExpTarBase,
    ''' lifexptari, SLIFEXP, HlthSpendRGDPI, infmori, POPRI and the urbanization limits, which every
    ''' later year compares against.
    ''' </summary>
    Public Sub ifsPOP2AllYears(ByVal context As IForecastContext)

        ' Scratch values declared once for the whole routine and reused for each region in the
        ' loop.
        Dim PerdCntRef, GDPPCPU, GDPPCIU, CONTRUSEI2, CONTRUSEI3, ReqCntShft As Single
        Dim TERRGR1, TERRGR2, TERRGR3, tterr, tfrmintmp, tfrmighi, tfrmigi, TFRGRPAS, ttfrgr As Single
        Dim fpos, mortmult As Double
        Dim rawpkfbr As Double
        Dim _startmstrcnt, stopmstrcnt, rawageofmstrfr, rawmstrhrf As Single
        Dim Ageofmstrint, Ageofmstrfr, Ageofmstrcessation, mstrhrf, pkfbr As Single
        Dim _Birth As Double
        Dim hltspm, hltspcurr, hlthspmchangemax, hlthspmchangemin, hlthspafx, hltadj As Single
        Dim lifepchgtar, lifepchgcurr, adjramp, lifepchgmax, lifepchgramp, tmortint, LIFEXP1 As Single
        Dim sc, ss, clnd, calcun, XHIVDST, baseaiddth, defiaiddth, tmort, baseaidsincpop, byl As Single
        Dim calcinfmor, convergemult As Single
        Dim mx, mxNS, mxt, afert, cumd, ai, aix, Ait As Single
        Dim mxtNS As Double
        Dim muse, mfse As Double
        Dim POPURBT, popdens, popurbnratio, denomr As Single

        ' Scales each sex's life-expectancy ceiling by the linear time trend tmortr. For example,
        ' tmortr = -0.001 at IY = 11 gives a factor of 1.01. Year 1 can raise lifexpmaxi further
        ' below, and the raised value is read here in later years.
        For i As Integer = 1 To 2
            LifExpMax(i) = lifexpmaxi(i) * (1 - ((IY - 1) * tmortr))
        Next


        'Phase 1

        sErrorSub = "IFsPopMarriage1"
        ' Year 1 uses the first-year marriage initialisation; every later year uses the ongoing
        ' update.
        If IY = 1 Then
            IFsPopMarriage1FirstYear(context)
        Else
            IFsPopMarriage1AllbutFirst(context)

        End If

        sErrorSub = "IFsPop2"

        ' Copies elements 0 through NR, so the 1-based region slots are all included.
        Array.Copy(GDPPCP, Economy.sGDPPCP, NR + 1)
        Array.Copy(GDP, SGDPinPOP, NR + 1)
        Array.Copy(GDPPC, Economy.sGDPPC, NR + 1)

        For iyl As Integer = 1 To NR
            deathchk(iyl) = 0
            birthchk(iyl) = 0
            popchk(iyl) = 0
            popchk2(iyl) = 0
            popchk3(iyl) = 0
            ' popchk sums the single-year age distribution fagedst over ages 0..NAges for both
            ' sexes.
            For iykv03 As Integer = 0 To NAges
                popchk(iyl) = popchk(iyl) + fagedst(iykv03, iyl, 1) + fagedst(iykv03, iyl, 2)
            Next

            ' The initial GDP per capita is captured only in the base year.
            If IY = 1 Then GDPPCI(iyl) = GDPPC(iyl)

            ' Reads the contraception-use table at current and initial income. The difference
            ' between the two readings is the income-driven change in use.
            If DirectCast(context, IContext).HistoricMode Then
                XYTABL("GDP/Capita (PPP) Versus Contraception Use (1975)", GDPPCP(iyl), GDPPCPU, context)
                XYTABL("GDP/Capita (PPP) Versus Contraception Use (1975)", GDPPCIP(iyl), GDPPCIU, context)
            Else

                XYTABL("GDP/Capita (PPP) Versus Contraception Use (1990)", GDPPCP(iyl), GDPPCPU, context)
                XYTABL("GDP/Capita (PPP) Versus Contraception Use (1990)", GDPPCIP(iyl), GDPPCIU, context)
            End If
            ' Both table values are floored at 1 before subtracting. For example, 40 at current
            ' income and 30 at initial income gives +10, so an initial use of 35 becomes 45.
            PerdCntRef = AMAX(1, GDPPCPU) - AMAX(1, GDPPCIU)
            CONTRUSEI2 = conusei(iyl) + PerdCntRef
            CONTRUSEI2 = Amin(100, CONTRUSEI2)


            ' Adds the linear trend tconr per year beyond the first, with a floor of 1.
            CONTRUSEI3 = AMAX(1, CONTRUSEI2 + (IY - 1) * tconr)
            ' Only updated after year 1, so year-1 CONTRUSE keeps the value it already holds.
            ' ReqCntShft is then the gap between actual use and the income-predicted use, and it
            ' lowers TFR at a rate of eltfrcon per point.
            If IY > 1 Then CONTRUSE(iyl) = Amin(100, AMAX(1, CONTRUSEI3 * contrusm(iyl)))
            'tconr gives a linear change in contraception use over time.
            ReqCntShft = CONTRUSE(iyl) - CONTRUSEI2


            ' Historic mode reads the 1960 TFR table at initial and current income, then moves the
            ' current value toward the 2000 table by IY/40. It reaches the 2000 table at IY = 40
            ' and extrapolates beyond that.
            If DirectCast(context, IContext).HistoricMode Then
                XYTABL("GDP/Capita (PPP) Versus Total Fertility Rate (1960)", GDPPCIP(iyl), TERRGR1, context)

                XYTABL("GDP/Capita (PPP) Versus Total Fertility Rate (1960)", GDPPCP(iyl), TERRGR2, context)
                XYTABL("GDP/Capita (PPP) Versus Total Fertility Rate (2000)", GDPPCP(iyl), TERRGR3, context)
                TERRGR2 = TERRGR2 + (IY / 40) * (TERRGR3 - TERRGR2)
            Else
                If (IY > 1) Then

                    ' The prediction for initial conditions uses initial infant mortality,
                    ' education floored at 0.1, and initial contraception.
                    AnalFunc("Total Fertilty Rate (2005)", New Single() {infmori(iyl), AMAX(0.1, EDYRSAG15I(iyl, 3)), conusei(iyl)}, TERRGR1, {"InfMor", "Educ15", "CONTRUSE"}, context)

                    ' The prediction for current conditions uses the lagged infant mortality,
                    ' current education and this year's CONTRUSE. In non-historic year 1 neither
                    ' prediction is made, but TFR is only recomputed when IY > 1.
                    AnalFunc("Total Fertilty Rate (2005)", New Single() {laginfmor(iyl), AMAX(0.1, sedyrsag15(iyl)), CONTRUSE(iyl)}, TERRGR2, {"InfMor", "Educ15", "CONTRUSE"}, context)

                    TERRGR1 = AMAX(1, TERRGR1)
                    TERRGR2 = AMAX(1, TERRGR2)

                End If

            End If
            ' Years elapsed, capped at tfrconv. This is the weight used to pull TFR toward the
            ' predicted level.
            tterr = Amin(IY - 1, tfrconv)
            If IY > 1 Then
                ' Scales initial TFR by the ratio of current to initial predicted fertility. The
                ' denominator is floored at 1.
                TFR(iyl) = TFRI(iyl) * TERRGR2 / AMAX(1, TERRGR1)

                If Not DirectCast(context, IContext).HistoricMode Then TFR(iyl) = TFR(iyl) - ReqCntShft * eltfrcon

                ' Marriage effect: TFR is multiplied by 1 - elasticity * AGEOFMARRIAGE * (1 -
                ' 1/m). When the multiplier m is 1 this changes nothing, and m > 1 lowers TFR.
                If Not DirectCast(context, IContext).HistoricMode Then TFR(iyl) = TFR(iyl) * (1 - ageofmarriagetfrelas(iyl) * AGEOFMARRIAGE(iyl, 2) * (1 - (1 / (AMAX(0.00001, ageofmarriagem(iyl, 2))))))
                ' Weighted average of the model TFR and the predicted level. For example, with
                ' tfrconv = 100 and IY = 21, tterr is 20, giving 80% model and 20% prediction.
                TFR(iyl) = (TFR(iyl) * (tfrconv - tterr) + TERRGR2 * tterr) / AMAX(1, tfrconv)

                tfrmintmp = tfrmin(iyl)

                ' If initial TFR is already above the minimum, the floor is the minimum itself.
                ' Otherwise the floor moves from initial TFR toward the minimum with the same
                ' tterr weighting.
                If TFRI(iyl) >= tfrmintmp Then
                    tfrminr(iyl) = tfrmintmp
                Else

                    tfrminr(iyl) = (TFRI(iyl) * (tfrconv - tterr) + tfrmintmp * tterr) / AMAX(1, tfrconv)
                End If


                ' Applies the linear TFR trend ttfrr, then enforces the time-varying floor.
                TFR(iyl) = TFR(iyl) * (1 + (IY - 1) * ttfrr)
                TFR(iyl) = AMAX(tfrminr(iyl), TFR(iyl))

                ' tfrmigi is the smaller of tfrmin and the ConvergeOverTime value from initial TFR
                ' toward tfrmin over 100. It is the absolute floor used here and again after the
                ' health-model fertility step.
                tfrmighi = ConvergeOverTime(TFRI(iyl), tfrmin(iyl), 100)
                tfrmigi = Amin(tfrmighi, tfrmin(iyl))


                ' Applies the region multiplier tfrm, caps TFR at 10 and floors it at tfrmigi.
                TFR(iyl) = AMAX(tfrmigi, Amin(TFR(iyl) * tfrm(iyl), 10))
                If TFRGR(iyl).HasValue Then
                    ' When a target growth rate is set, computes the growth implied against last
                    ' year's stfr. The divisor is floored at 0.01 to avoid division by zero. TFR
                    ' is then rebuilt from stfr using the converged growth.
                    TFRGRPAS = (TFR(iyl) - stfr(iyl)) / AMAX(0.01, stfr(iyl))
                    ttfrgr = ConvergeOverTime(TFRGR(iyl).Value, TFRGRPAS, 10)

                    TFR(iyl) = stfr(iyl) * (1 + ttfrgr)
                End If
            End If

            'Fertility per cohort per year 
            If GDPPCP(iyl) > GDPPCIP(iyl) Then
                ' fpos is the share of the way current income has moved from initial income toward
                ' max(45, 1.5 × initial income), capped at 1. For example, initial 20 and current
                ' 30 give 10 / (45 - 20) = 0.4.
                fpos = Amin(1, (GDPPCP(iyl) - GDPPCIP(iyl)) / (AMAX(45, GDPPCIP(iyl) * 1.5) - GDPPCIP(iyl)))

            Else
                fpos = 0
            End If
            For iykv11 As Integer = 0 To NCohorts
                ' Blends the ultimate fertility schedule with the region's base schedule, scaled
                ' by fb, using fpos as the weight.
                ferdst(iykv11, iyl) = ultimatefertility(iykv11) * fpos + basferdst(iykv11, iyl) * fb(iyl) * (1 - fpos)
            Next

            'HLTH.MOD changes


            If hltfragepeak(iyl) > hltfragestop(iyl) Then
                ' Enforces init <= peak <= stop. Peak is clamped first, so the init clamp compares
                ' against the already-corrected peak.
                hltfragepeak(iyl) = hltfragestop(iyl)
            End If
            If hltfrageinit(iyl) > hltfragepeak(iyl) Then
                hltfrageinit(iyl) = hltfragepeak(iyl)
            End If


            ' Reset per region. A value of 0 means the tfrdst sum below applies no cessation
            ' cutoff.
            Ageofmstrcessation = 0
            ' The health-model fertility shape applies only after year 1 and only when a positive
            ' peak level is set.
            If (IY > 1 AndAlso hltfrpeaklevel(iyl) > 0) Then


                ' During the first hltfrconv years, the shape is measured from the current
                ' schedule and moved toward the health-model parameters. After that the parameters
                ' are used directly.
                If hltfrconv + 1 > IY Then

                    rawpkfbr = 0
                    _startmstrcnt = 0
                    stopmstrcnt = 0
                    rawageofmstrfr = 0
                    rawmstrhrf = 0
                    For iykv11 As Integer = 0 To NCohorts
                        ' Cohort iykv11 is taken as age (iykv11 - 1) * 5. Start is the age of the
                        ' first positive-rate cohort; stop is the first zero-rate cohort after
                        ' that.
                        If ferdst(iykv11, iyl) > 0 AndAlso _startmstrcnt = 0 Then _startmstrcnt = (iykv11 - 1) * 5
                        If ferdst(iykv11, iyl) = 0 AndAlso _startmstrcnt > 0 AndAlso stopmstrcnt = 0 Then stopmstrcnt = (iykv11 - 1) * 5

                        ' Tracks the peak rate per thousand and the age at which it occurs.
                        If ferdst(iykv11, iyl) * 1000 > rawpkfbr Then
                            'peak fertility rate
                            rawpkfbr = ferdst(iykv11, iyl) * 1000
                            'age at which fertility is highest
                            rawageofmstrfr = (iykv11 - 1) * 5

                        End If

                        ' The first cohort at or below half the peak rate gives the raw
                        ' half-fertility age.
                        If ferdst(iykv11, iyl) * 1000 <= rawpkfbr * 0.5 AndAlso rawpkfbr > 0 AndAlso rawmstrhrf = 0 Then rawmstrhrf = (iykv11 - 1) * 5

                    Next


                    ' Each measured shape value is moved toward its health-model counterpart with
                    ' horizon hltfrconv + 1.
                    Ageofmstrint = ConvergeOverTime(_startmstrcnt, hltfrageinit(iyl), hltfrconv + 1)
                    Ageofmstrcessation = ConvergeOverTime(stopmstrcnt, hltfragestop(iyl), hltfrconv + 1)
                    Ageofmstrfr = ConvergeOverTime(rawageofmstrfr, hltfragepeak(iyl), hltfrconv + 1)
                    pkfbr = ConvergeOverTime(CSng(rawpkfbr), hltfrpeaklevel(iyl), hltfrconv + 1)

                    ' A near-zero half-life sets the half age equal to the peak age, which makes
                    ' qem 0 and keeps rates flat after the peak.
                    If hltfragehalflife(iyl) < 0.005 Then
                        mstrhrf = Ageofmstrfr
                    Else
                        mstrhrf = ConvergeOverTime(rawmstrhrf, hltfragepeak(iyl) + hltfragehalflife(iyl), hltfrconv + 1)
                    End If
                Else
                    Ageofmstrint = hltfrageinit(iyl)
                    Ageofmstrcessation = hltfragestop(iyl)
                    Ageofmstrfr = hltfragepeak(iyl)
                    pkfbr = hltfrpeaklevel(iyl)
                    mstrhrf = hltfragepeak(iyl) + hltfragehalflife(iyl)
                End If
                ' Rounds to a whole number, then truncates down to a multiple of 5. For example,
                ' 17.6 becomes 18 and then 15.
                Ageofmstrint = CInt(Ageofmstrint)
                If Ageofmstrint Mod 5 > 0 Then Ageofmstrint = Ageofmstrint - (Ageofmstrint Mod 5)
                Dim qem As Single
                If mstrhrf - Ageofmstrfr > 0.005 Then

                    ' Per-year growth factor chosen so that (1 + qem)^(half age - peak age) = 1/2.
                    ' For example, a 10-year gap gives exp(ln 0.5 / 10) - 1 ≈ -0.067.
                    qem = Exp(Log(1 / 2) / (mstrhrf - Ageofmstrfr)) - 1
                Else
                    qem = 0
                End If
                ' Rebuilds the schedule: zero before the start age, a linear ramp to the peak,
                ' exponential decline until cessation, and zero afterwards.
                For iykv11 As Integer = 0 To NCohorts
                    'Age before no female births
                    If (iykv11 - 1) * 5 < Ageofmstrint Then
                        ferdst(iykv11, iyl) = 0
                        'Ramping to peak
                    ElseIf (iykv11 - 1) * 5 <= Ageofmstrfr Then

                        If Ageofmstrfr = Ageofmstrint Then

                            ferdst(iykv11, iyl) = pkfbr / 1000
                        Else

                            ' Linear ramp. For example, start 15, peak 25 and pkfbr 150 give, at
                            ' age 20, 0.150 × 6/11 ≈ 0.082.
                            ferdst(iykv11, iyl) = pkfbr / 1000 * ((iykv11 - 1) * 5 - Ageofmstrint + 1) / (Ageofmstrfr - Ageofmstrint + 1)
                        End If
                        'Exponential diminishment based on half life              
                    ElseIf (iykv11 - 1) * 5 < Ageofmstrcessation Then
                        ferdst(iykv11, iyl) = pkfbr / 1000 * ((1 + qem) ^ ((iykv11 - 1) * 5 - Ageofmstrfr))
                        'Age after no FemBirths
                    Else
                        ferdst(iykv11, iyl) = 0
                    End If

                Next

            End If

            tfrdst(iyl) = 0
            ' tfrdst sums rate × 5 years over cohorts that contain women. A cohort that straddles
            ' the cessation age counts only the years before it. For example, cessation 47 with a
            ' cohort starting at 45 counts 2 years.
            For iykv11 As Integer = 0 To NCohorts

                If agedst(iykv11, iyl, 2) > 0 Then
                    If iykv11 * 5 < Ageofmstrcessation OrElse Ageofmstrcessation = 0 Then
                        tfrdst(iyl) = tfrdst(iyl) + ferdst(iykv11, iyl) * 5
                    ElseIf ferdst(iykv11, iyl) > 0 AndAlso Ageofmstrcessation - ((iykv11 - 1) * 5) > 0 Then
                        tfrdst(iyl) = tfrdst(iyl) + ferdst(iykv11, iyl) * (Ageofmstrcessation - ((iykv11 - 1) * 5))
                    End If

                End If
            Next

            ' In the health model, TFR moves toward the schedule sum during convergence and then
            ' equals it.
            If hltfrpeaklevel(iyl) > 0 AndAlso IY > 1 Then
                If hltfrconv + 1 > IY Then
                    'Interpolation
                    TFR(iyl) = ConvergeOverTime(TFR(iyl), CSng(tfrdst(iyl)), hltfrconv + 1)

                Else

                    TFR(iyl) = tfrdst(iyl)
                End If
                'tfr should not go below tfrmigi with tfrmigi being the lowest this can go for the low health model
                TFR(iyl) = AMAX(tfrmigi, TFR(iyl))
            End If


            ' Values of -100 or below mean no exogenous TFR; anything above replaces the computed
            ' TFR.
            If tfrexovals(iyl) > -100 Then
                TFR(iyl) = tfrexovals(iyl)
            End If


            If ifsexomodelid > 0 Then
                ReplaceVarWithExogenousForecastxReg("TFR", "", "", CType((FirstYear + IY), Short) - 1, iyl, context, False, 0, -5)
            End If
            ' Saved as last year's TFR for the growth-rate comparison in the next year.
            stfr(iyl) = TFR(iyl)

            BIRTHS(iyl) = 0

            For iykv33 As Integer = 1 To NCohorts
                ' Normalises the schedule by its sum and scales it by TFR, so that rate × 5 summed
                ' over cohorts equals TFR. For example, rate 0.04, tfrdst 2.0 and TFR 3.0 give
                ' 0.06. Cohort 0 is skipped.
                _Birth = ferdst(iykv33, iyl) / AMAX(0.0001, tfrdst(iyl)) * TFR(iyl) 'FERDST is normalized FERDST2. ie, FERDST*sum(FERDST2)
                BIRTHS(iyl) = BIRTHS(iyl) + agedst(iykv33, iyl, 2) * _Birth
                modFERDST(iykv33, iyl) = _Birth * 1000
            Next

            'need to pass on exogenous births in exo=1 mode
            If ifsexomodelid > 0 Then
                ReplaceVarWithExogenousForecastxReg("BIRTHS", "", "", CType((FirstYear + IY), Short) - 1, iyl, context, False, 0, -5)
            End If
            ' Overwrites the newborn cohort with this year's births, split by sex share. This
            ' happens before deaths are computed, so the cohort-0 deaths below apply to these
            ' births.
            agedst(0, iyl, 1) = BIRTHS(iyl) * birthmshr
            agedst(0, iyl, 2) = BIRTHS(iyl) * birthfshr

            'LifExpTarBas(1) - Base table for estimating the target life expectancy for males (Year 1 and target for future years)
            'LifExpTarBas(2) - Base table for estimating the target life expectancy for females (Year 1 and target for future years)

            If DirectCast(context, IContext).HistoricMode Then
                'Only in historic mode, range of per capita incomes extends to $30,000. Adjusts from 1962 up to 2006 levels
                XYTABL("GDP/Capita (PPP) Versus Life Expectancy Male (1962)", Amin(30, GDPPCIP(iyl)), LifeCompI(1), context)
                ' Income is capped at 30 for the table lookups. The historic 1962 target moves
                ' toward the 2006 table by IY/35.
                XYTABL("GDP/Capita (PPP) Versus Life Expectancy Male (1962)", Amin(30, GDPPCP(iyl)), LifExpTarBas(1), context)
                XYTABL("GDP/Capita (PPP) Versus Life Expectancy Male (2006)", Amin(30, GDPPCP(iyl)), LifExpTarBas2(1), context)
                LifExpTarBas(1) = LifExpTarBas(1) + (IY / 35) * (LifExpTarBas2(1) - LifExpTarBas(1))
                XYTABL("GDP/Capita (PPP) Versus Life Expectancy Female (1962)", Amin(30, GDPPCIP(iyl)), LifeCompI(2), context)
                XYTABL("GDP/Capita (PPP) Versus Life Expectancy Female (1962)", Amin(30, GDPPCP(iyl)), LifExpTarBas(2), context)
                XYTABL("GDP/Capita (PPP) Versus Life Expectancy Female (2006)", Amin(30, GDPPCP(iyl)), LifExpTarBas2(2), context)
                LifExpTarBas(2) = LifExpTarBas(2) + (IY / 35) * (LifExpTarBas2(2) - LifExpTarBas(2))

            Else
                'Only in user mode: the 2006 tables are used for user runs.
                'Range of per capita incomes extends to $30,000.
                XYTABL("GDP/Capita (PPP) Versus Life Expectancy Male (2006)", Amin(30, GDPPCIP(iyl)), LifeCompI(1), context)
                XYTABL("GDP/Capita (PPP) Versus Life Expectancy Male (2006)", Amin(30, GDPPCP(iyl)), LifExpTarBas(1), context)
                XYTABL("GDP/Capita (PPP) Versus Life Expectancy Female (2006)", Amin(30, GDPPCIP(iyl)), LifeCompI(2), context)
                XYTABL("GDP/Capita (PPP) Versus Life Expectancy Female (2006)", Amin(30, GDPPCP(iyl)), LifExpTarBas(2), context)
            End If

            ' The maximum target is read at income 40, beyond the cap of 30 used for the ordinary
            ' target.
            XYTABL("GDP/Capita (PPP) Versus Life Expectancy Male (2006)", 40, LifExpTarMax(1), context)
            XYTABL("GDP/Capita (PPP) Versus Life Expectancy Female (2006)", 40, LifExpTarMax(2), context)

            For iykv28 As Integer = 1 To 2
                If IY = 1 Then
                    ' The base year seeds the smoothed target.
                    SmLifExpTarBase(iyl, iykv28) = LifExpTarBas(iykv28)
                End If
                ' Declines in the target are smoothed at 20% per year, while rises are taken in
                ' full. For example, smoothed 70 and new 65 give 69.
                If LifExpTarBas(iykv28) < SmLifExpTarBase(iyl, iykv28) Then
                    SmLifExpTarBase(iyl, iykv28) = SmLifExpTarBase(iyl, iykv28) * 0.8 + LifExpTarBas(iykv28) * 0.2
                Else
                    SmLifExpTarBase(iyl, iykv28) = LifExpTarBas(iykv28)
                End If

                ' Both the target and the maximum get half the tmortr trend. Regions whose GDPPCPI
                ' is below 5 also get half the tmortr2 trend.
                LifExpTar(iykv28) = SmLifExpTarBase(iyl, iykv28) * (1 - ((IY - 1) * tmortr / 2))
                LifExpTarMax(iykv28) = LifExpTarMax(iykv28) * (1 - ((IY - 1) * tmortr / 2))
                'Extra improvement for low income countries
                If GDPPCPI(iyl) < 5 Then
                    LifExpTar(iykv28) = LifExpTar(iykv28) * (1 - ((IY - 1) * tmortr2 / 2))

                    LifExpTarMax(iykv28) = LifExpTarMax(iykv28) * (1 - ((IY - 1) * tmortr2 / 2))

                End If

            Next


            If DirectCast(context, IContext).HistoricMode Then
                XYTABL("GDP/Capita (PPP) Versus Govt Exp Hlth as % of GDP (1990) - log", Amin(40, GDPPCP(iyl)), hltspm, context) 'these numbers are the log of the government spending
            Else
                XYTABL("GDP/Capita (PPP) Versus Govt Exp Hlth as % of GDP (2000) - log", Amin(40, GDPPCP(iyl)), hltspm, context)
            End If


            For iykv28 As Integer = 1 To 2


                If IY = 1 Then
                    ' Year 1 stores the initial gap between actual government health spending as a
                    ' percentage of GDP and the table value. It also raises the life-expectancy
                    ' ceiling to at least the target, which the ceiling update at the top of the
                    ' routine reads in later years.
                    HlthSpendRGDPI(iyl) = (GDS(iyl, 2) / GDP(iyl)) * 100 - hltspm
                    lifexpmaxi(iykv28) = AMAX(lifexpmaxi(iykv28), LifExpTar(iykv28))

                Else

                    ' Later years compare the current spending gap with the initial one.
                    hltspcurr = (GDS(iyl, 2) / GDP(iyl)) * 100 - hltspm
                    hlthspmchangemax = 5
                    hlthspmchangemin = 4
                    ' The sensitivity falls from 4 toward 0 as the target approaches 85. For
                    ' example, a target of 60 gives about 1.18. The adjustment is clamped to ±5
                    ' years and is computed separately per sex, because it depends on that sex's
                    ' target.
                    hlthspafx = 4 - 4 * Amin(1, LifExpTar(iykv28) / 85)
                    hltadj = AMAX(-hlthspmchangemax, Amin(hlthspmchangemax, (hltspcurr - HlthSpendRGDPI(iyl)) * hlthspafx))

                    'asymptotic life exp is different for diff. countries
                    LifExpTar(iykv28) = Amin(LifExpMax(iykv28), LifExpTar(iykv28))

                End If

                ' Target and initial comparison values are floored at 25 years.
                LifExpTar(iykv28) = AMAX(25, LifExpTar(iykv28))
                LifeCompI(iykv28) = AMAX(25, LifeCompI(iykv28))
                'introduce a time delay
                If IY = 1 Then
                    ' The base year seeds the initial target and last year's life expectancy.
                    lifexptari(iyl, iykv28) = LifExpTar(iykv28)
                    SLIFEXP(iyl, iykv28) = LifExpI(iyl, iykv28)

                Else

                    ' The change implied by the target, expressed as its relative change from the
                    ' initial target times initial life expectancy.
                    lifepchgtar = (LifExpTar(iykv28) / AMAX(1, lifexptari(iyl, iykv28)) - 1) * LifExpI(iyl, iykv28)


                    lifepchgcurr = LifExpI(iyl, iykv28) * ((-1) * (IY - 1) * tmortr)
                    ' If initial life expectancy is above the initial target, it is scaled
                    ' proportionally plus the trend. Otherwise the changes are amplified by
                    ' adjramp, which is 1 plus half the relative gap. For example, initial target
                    ' 70 and initial life expectancy 60 give about 1.083.
                    If LifExpI(iyl, iykv28) > lifexptari(iyl, iykv28) Then
                        LIFEXP(iyl, iykv28) = (LifExpI(iyl, iykv28) * LifExpTar(iykv28) / AMAX(1, lifexptari(iyl, iykv28))) + (LifExpI(iyl, iykv28) * ((-1) * (IY - 1) * tmortr))
                    Else
                        adjramp = 1 + ((lifexptari(iyl, iykv28) - LifExpI(iyl, iykv28)) / LifExpI(iyl, iykv28)) / 2
                        LIFEXP(iyl, iykv28) = LifExpI(iyl, iykv28) + (lifepchgtar + lifepchgcurr) * adjramp
                    End If

                    LIFEXP(iyl, iykv28) = LIFEXP(iyl, iykv28) + hltadj 'HLTH.MOD
                    ' Limits the yearly rise to 1/50 of the gap between the maximum target and
                    ' last year's value. For example, a maximum of 90 and a previous value of 70
                    ' allow at most +0.4.
                    lifepchgmax = LifExpTarMax(iykv28) - SLIFEXP(iyl, iykv28)
                    lifepchgramp = lifepchgmax / 50
                    LIFEXP(iyl, iykv28) = Amin(LIFEXP(iyl, iykv28), SLIFEXP(iyl, iykv28) + lifepchgramp)
                    ' Stored before the blend below, so next year's cap works from the unblended
                    ' value.
                    SLIFEXP(iyl, iykv28) = LIFEXP(iyl, iykv28)

                    tmortint = Amin(IY, mortconv)
                    LIFEXP1 = LifExpTar(iykv28) + hltadj 'HLTH.MOD
                    ' Blends toward target + hltadj with weight min(IY, mortconv) / mortconv.
                    LIFEXP(iyl, iykv28) = (LIFEXP(iyl, iykv28) * (mortconv - tmortint) + LIFEXP1 * tmortint) / AMAX(1, mortconv)
                End If


                'Mortality multiplier going into the mortality distribution

                'HLTH.MOD change
                If LIFEXP(iyl, iykv28) > LifExpI(iyl, iykv28) Then

                    ' The share of the distance from initial life expectancy to 87 that has been
                    ' gained, capped at 1. For example, initial 60 and current 66 give 6/27 ≈
                    ' 0.22. The divisor is floored at 0.01.
                    mortmult = CSng(Amin(1, (LIFEXP(iyl, iykv28) - LifExpI(iyl, iykv28)) / (AMAX(87 - LifExpI(iyl, iykv28), 0.01))))
                Else
                    mortmult = 0
                End If
                'mortality data is by age_group, where age_group counts in 5-year intervals (0-4, 5-9, etc.)

                For iykv12 As Integer = 0 To NCohorts
                    ' The mortality schedule blends the ultimate and base schedules by that share.
                    mordst(iykv12, iyl, iykv28) = (ultimatemort(iykv12, iykv28) * mortmult + BasMordst(iykv12, iyl, iykv28) * (1 - mortmult))
                Next
            Next

            ' The values returned are used below as the male (sc) and female (ss) multipliers on
            ' the blended mortality rates.
            sc = matchMortWLifeExp(mordst, iyl, 1, LIFEXP(iyl, 1), 0, 14, bCancelMsgMatchMortLE, 0, 0)
            ss = matchMortWLifeExp(mordst, iyl, 2, LIFEXP(iyl, 2), 0, 16, bCancelMsgMatchMortLE, 0, 0)


            ' When agon is 0.5 or less, available calories are set huge, so the shortfall term
            ' comes out 0.
            clnd = 100000000
            If agon > 0.5 Then clnd = AMAX(0.1, CLAVAL(iyl))
            clsexp = AMAX(0, Amin(clsexp, 100))
            CLNEED(iyl) = AMAX(0.001, CLNEED(iyl))
            ' The calorie shortfall death rate is (1 - available/need × CalIAdj) raised to clsexp,
            ' floored at 0. For example, 90% of need with exponent 2 gives 0.01. clsexp and CLNEED
            ' are clamped in place.
            calcun = AMAX(1 - (clnd / CLNEED(iyl)) * CalIAdj(iyl), 0) ^ clsexp
            calcun = Amin(0.5, calcun) 'Death rate due to lack of calories is limited to .5
            DEATHS(iyl) = 0
            SDEATH(iyl) = 0

            'the two parallel calculations of deaths

            XYTABL("GDP/Capita (PPP) Versus HIV Infections, Male Portion", GDPPCP(iyl), XHIVDST, context)

            ' Splits AIDS deaths using the table's male portion: sex 1 gets XHIVDST and sex 2 gets
            ' the remainder.
            baseaiddth = incaidsdths(iyl) * XHIVDST
            defiaiddth = incaidsdths(iyl) * (1 - XHIVDST)
            For iykv13 As Integer = 0 To NCohorts
                For iykv23 As Integer = 1 To 2
                    If iykv23 = 1 Then
                        tmort = sc
                    Else
                        tmort = ss
                    End If
                    mortdstmg(iykv23) = mordst(iykv13, iyl, iykv23)
                    ' Regional mortality multipliers apply only after year 1. Conflict deaths are
                    ' then split evenly between the sexes, and the time trends are applied with a
                    ' floor of 0.1.
                    If IY > 1 Then mortdstmg(iykv23) = mortdstmg(iykv23) * mortm(iyl) * MORTMG(iyl)

                    mortdstmg(iykv23) = mortdstmg(iykv23) + CIVDM(iyl) / 2
                    mortdstmg(iykv23) = mortdstmg(iykv23) * AMAX(0.1, 1 + ((IY - 1) * tmortr))
                    If GDPPCPI(iyl) < 5 Then
                        mortdstmg(iykv23) = mortdstmg(iykv23) * AMAX(0.1, 1 + ((IY - 1) * tmortr2))
                    End If
                    ' Stored per thousand and capped at 1000. This array is also the fallback rate
                    ' for empty cohorts in the life tables.
                    modmordst(iykv13, iyl, iykv23) = Amin(mortdstmg(iykv23) * 1000 * tmort, 1000)
                    If iykv23 = 1 Then
                        baseaidsincpop = baseaiddth * aidsdeathsbyageHeavy(iykv13, iyl, iykv23)
                    Else
                        baseaidsincpop = defiaiddth * aidsdeathsbyageHeavy(iykv13, iyl, iykv23)
                    End If
                    If iykv13 = 0 Then
                        infmorg(iykv23) = mortdstmg(iykv23) * tmort
                        ' Calorie deaths are capped at 10% of the newborn cohort. Total deaths
                        ' stay between a tiny floor and 40% of the cohort. deathsNS repeats the
                        ' calculation without the calorie term.
                        byl = Amin(0.1 * agedst(iykv13, iyl, iykv23), (agedst(iykv13, iyl, iykv23) * (calcun * clmage(iykv13))))

                        d(iykv13, iyl, iykv23) = AMAX(0.000000336 * agedst(iykv13, iyl, iykv23), Amin(0.4 * agedst(iykv13, iyl, iykv23), (agedst(iykv13, iyl, iykv23) * mortdstmg(iykv23) * tmort + baseaidsincpop + byl)))
                        deathsNS(iykv13, iykv23) = AMAX(0.000000336 * agedst(iykv13, iyl, iykv23), Amin(0.4 * agedst(iykv13, iyl, iykv23), (agedst(iykv13, iyl, iykv23) * mortdstmg(iykv23) * tmort + baseaidsincpop)))
                        SDEATH(iyl) = SDEATH(iyl) + byl
                    ElseIf iykv13 = 1 Then
                        ' For cohort 1, calorie deaths are capped at 1% and total deaths at 20%.
                        byl = Amin(0.01 * agedst(iykv13, iyl, iykv23), (agedst(iykv13, iyl, iykv23) * (calcun * clmage(iykv13))))

                        SDEATH(iyl) = SDEATH(iyl) + byl
                        d(iykv13, iyl, iykv23) = AMAX(0.000000336 * agedst(iykv13, iyl, iykv23), Amin(0.2 * agedst(iykv13, iyl, iykv23), (agedst(iykv13, iyl, iykv23) * mortdstmg(iykv23) * tmort + byl + baseaidsincpop)))
                        deathsNS(iykv13, iykv23) = AMAX(0.000000336 * agedst(iykv13, iyl, iykv23), Amin(0.2 * agedst(iykv13, iyl, iykv23), (agedst(iykv13, iyl, iykv23) * mortdstmg(iykv23) * tmort + baseaidsincpop)))

                    ElseIf iykv13 = NCohorts Then
                        ' Deaths in the final open-ended cohort may equal the whole cohort. Other
                        ' cohorts are capped at 75%, have no calorie term, and leave deathsNS
                        ' unfilled.
                        d(iykv13, iyl, iykv23) = AMAX(0.000000336 * agedst(iykv13, iyl, iykv23), Amin(agedst(iykv13, iyl, iykv23), (agedst(iykv13, iyl, iykv23) * mortdstmg(iykv23) * tmort + baseaidsincpop)))

                    Else
                        d(iykv13, iyl, iykv23) = AMAX(0.000000336 * agedst(iykv13, iyl, iykv23), Amin(0.75 * agedst(iykv13, iyl, iykv23), (agedst(iykv13, iyl, iykv23) * mortdstmg(iykv23) * tmort + baseaidsincpop)))
                    End If
                Next

                DEATHS(iyl) = DEATHS(iyl) + d(iykv13, iyl, 1) + d(iykv13, iyl, 2)
            Next

            SDEATHS(iyl) = DEATHS(iyl)
            If DirectCast(context, IContext).HistoricMode Then
                ' Historic mode calibrates once: year 1 stores the ratio of reported to computed
                ' infant mortality, and later years scale the computed value by it. This ratio
                ' also carries the reported units.
                calcinfmor = birthmshr * infmorg(1) + birthfshr * infmorg(2)

                If IY = 1 Then
                    infmoradj(iyl) = INFMOR(iyl) / (AMAX(0.001, calcinfmor))

                Else
                    INFMOR(iyl) = calcinfmor * infmoradj(iyl)

                End If

            Else

                INFMOR(iyl) = birthmshr * infmorg(1) + birthfshr * infmorg(2)
                INFMOR(iyl) = INFMOR(iyl) * 1000

            End If
            If IY = 1 Then infmori(iyl) = INFMOR(iyl)
            If IY = 1 Then sinfmor(iyl) = INFMOR(iyl)
            If IY = 1 Then laginfmor(iyl) = INFMOR(iyl)
            ' When hlmodelsw < 1, both smoothed infant mortality series keep a
            ' ConvergeOverTime-derived share of last year's value and take the rest from the
            ' current value.
            If hlmodelsw < 1 AndAlso IY > 1 Then
                convergemult = ConvergeOverTime(0, 0.8, 10)
                sinfmor(iyl) = (1 - convergemult) * INFMOR(iyl) + convergemult * sinfmor(iyl)
                convergemult = ConvergeOverTime(1, infmorttfrlag, 10)
                laginfmor(iyl) = (1 - convergemult) * INFMOR(iyl) + convergemult * laginfmor(iyl)
            End If
            CDR(iyl) = (DEATHS(iyl) / POP(iyl)) * 1000
            If IY = 1 Then SCDR(iyl) = CDR(iyl)

            ' Running total of calorie-shortfall deaths across years.
            CumSDeath(iyl) = CumSDeath(iyl) + SDEATH(iyl)

            If IY > 1 Then

                For iykv23 As Integer = 1 To 2

                    LIFEXP(iyl, iykv23) = 0
                    ' The infant death rate is also used for the age 1-4 separation factor.
                    mx = d(0, iyl, iykv23) / AMAX(0.00001, agedst(0, iyl, iykv23))
                    afert = 1
                    cumd = 0
                    For iykv13 As Integer = 0 To NCohorts 'Epop2 LT Calculations

                        ' Interval widths are 1, 4 and 5 years.
                        If iykv13 = 0 Then
                            ai = 1
                        ElseIf iykv13 = 1 Then
                            ai = 4
                        Else

                            ai = 5
                        End If
                        ' The death rate comes from deaths over population, or from the stored
                        ' schedule when the cohort is empty.
                        mxt = If(agedst(iykv13, iyl, iykv23) > 0, d(iykv13, iyl, iykv23) / agedst(iykv13, iyl, iykv23), modmordst(iykv13, iyl, iykv23) / 1000)

                        If iykv13 = 0 Then
                            ' aix is the mean years lived in the interval by those who die there,
                            ' with fixed values above a rate of 0.107.
                            If mxt >= 0.107 Then

                                aix = 0.34
                            Else

                                aix = 0.049 + 2.742 * mxt
                            End If
                        ElseIf iykv13 = 1 Then
                            If mx >= 0.107 Then

                                aix = 1.356
                            Else

                                aix = 1.587 - 2.167 * mx
                            End If
                        Else

                            aix = 2.5

                        End If
                        If iykv13 = NCohorts Then
                            Ait = 1
                        Else

                            ' Probability of dying in the interval: n·m / (1 + (n - a)·m), capped
                            ' at 1. For example, m = 0.01 over 5 years gives 0.05/1.025 ≈ 0.049.
                            Ait = (ai * mxt / (1 + (ai - aix) * mxt))
                            If Ait > 1 Then Ait = 1
                        End If
                        If iykv13 < NCohorts Then
                            ' Survivors add the full interval and deaths add aix, both weighted by
                            ' the share still alive. The open last cohort adds survivors divided
                            ' by its rate.
                            LIFEXP(iyl, iykv23) = LIFEXP(iyl, iykv23) + afert * (1 - Ait) * ai + afert * Ait * aix
                        Else
                            'afert = survivors to that age

                            If mxt > 0 Then LIFEXP(iyl, iykv23) = LIFEXP(iyl, iykv23) + afert / mxt
                        End If
                        afert = afert * (1 - Ait)

                        cumd = cumd + ai * mxt
                    Next

                    'finish the life table
                    If cumd < 0.5 Then
                        ' When cumulative ai × mxt is below 0.5, adds 15 × (0.5 - cumd) / cumd
                        ' years, with the divisor floored at 0.001.
                        LIFEXP(iyl, iykv23) = LIFEXP(iyl, iykv23) + 15 * (0.5 - cumd) / AMAX(cumd, 0.001)
                    End If
                    ' Clamped between 1 and the history-plus-forecast span plus 60 years.
                    LIFEXP(iyl, iykv23) = AMAX(1, Amin(LIFEXP(iyl, iykv23), DirectCast(context, IForecastFacade).LastYearForecast - DirectCast(context, IContext).FirstYearHistory + 60))
                Next

                muse = 0
                mfse = 0

                'Calculating Constant population for Marriage

                For iykv23 As Integer = 1 To NCohorts

                    ' Sums cohorts 1 onward per sex, leaving out the newborn cohort. The totals
                    ' weight both the combined life expectancy and, later, the combined value
                    ' without calorie deaths.
                    muse = muse + agedst(iykv23, iyl, 1)
                    mfse = mfse + agedst(iykv23, iyl, 2)

                Next
                POPMaleG(iyl) = muse
                POPFemaleG(iyl) = mfse


                LIFEXP(iyl, 3) = (LIFEXP(iyl, 1) * muse + LIFEXP(iyl, 2) * mfse) / AMAX(0.00001, (muse + mfse))

                'recalculate life expectancy for the noncalorie sufficient deaths approach
            End If
            ' Same life table with calorie deaths removed. Cohorts 0 and 1 use deathsNS; higher
            ' cohorts use d, which has no calorie term there.
            If IY > 1 Then

                For iykv23 As Integer = 1 To 2
                    'For noncalorie sufficient deaths do the life expectancy calculation
                    LIFEXPNS(iyl, iykv23) = 0

                    mxNS = deathsNS(0, iykv23) / AMAX(0.00001, agedst(0, iyl, iykv23))

                    afert = 1
                    cumd = 0

                    For iykv13 As Integer = 0 To NCohorts 'Epop2 LT Calculations

                        If iykv13 = 0 Then
                            ai = 1
                        ElseIf iykv13 = 1 Then
                            ai = 4
                        Else

                            ai = 5
                        End If
                        If iykv13 > 1 Then
                            mxtNS = d(iykv13, iyl, iykv23)
                        Else
                            mxtNS = deathsNS(iykv13, iykv23)
                        End If

                        mxt = If(agedst(iykv13, iyl, iykv23) > 0, mxtNS / agedst(iykv13, iyl, iykv23), modmordst(iykv13, iyl, iykv23) / 1000)

                        If iykv13 = 0 Then
                            If mxt >= 0.107 Then

                                aix = 0.34
                            Else

                                aix = 0.049 + 2.742 * mxt
                            End If
                        ElseIf iykv13 = 1 Then

                            If mxNS >= 0.107 Then

                                aix = 1.356
                            Else

                                aix = 1.587 - 2.167 * mxNS
                            End If
                        Else

                            aix = 2.5

                        End If
                        If iykv13 = NCohorts Then
                            Ait = 1
                        Else

                            Ait = (ai * mxt / (1 + (ai - aix) * mxt))
                            If Ait > 1 Then Ait = 1
                        End If
                        'afert = survivors to that age
                        If iykv13 < NCohorts Then
                            LIFEXPNS(iyl, iykv23) = LIFEXPNS(iyl, iykv23) + afert * (1 - Ait) * ai + afert * Ait * aix
                        Else
                            If mxt > 0 Then LIFEXPNS(iyl, iykv23) = LIFEXPNS(iyl, iykv23) + afert / mxt
                        End If
                        afert = afert * (1 - Ait)

                        cumd = cumd + ai * mxt
                    Next
                    'finish the life table
                    If cumd < 0.5 Then
                        LIFEXPNS(iyl, iykv23) = LIFEXPNS(iyl, iykv23) + 15 * (0.5 - cumd) / AMAX(cumd, 0.001)
                    End If
                    LIFEXPNS(iyl, iykv23) = AMAX(1, Amin(LIFEXPNS(iyl, iykv23), 200))
                    ' Year 2 records the gap to initial life expectancy once. The ConvergeOverTime
                    ' value of that gap toward 0 over 50 is then added each year.
                    If IY = 2 Then LIFEXPshiftNS(iyl, iykv23) = LifExpI(iyl, iykv23) - LIFEXPNS(iyl, iykv23)
                    LIFEXPNS(iyl, iykv23) = LIFEXPNS(iyl, iykv23) + ConvergeOverTime(LIFEXPshiftNS(iyl, iykv23), 0, 50)
                    LIFEXPNS(iyl, iykv23) = AMAX(1, Amin(LIFEXPNS(iyl, iykv23), 200))


                Next

                ' Reuses the sex totals from the first life-table block, which runs under the same
                ' IY > 1 condition.
                muse = POPMaleG(iyl)
                mfse = POPFemaleG(iyl)

                LIFEXPNS(iyl, 3) = (LIFEXPNS(iyl, 1) * muse + LIFEXPNS(iyl, 2) * mfse) / AMAX(0.00001, (muse + mfse))
            End If
            POP0TO5(iyl) = 0 'just getting children
            For iykv33 As Integer = 1 To 2
                ' This year's newborn cohort plus single-year ages 1 to 4.
                POP0TO5(iyl) = POP0TO5(iyl) + agedst(0, iyl, iykv33)
                For iykv13 As Integer = 1 To 4
                    POP0TO5(iyl) = POP0TO5(iyl) + fagedst(iykv13, iyl, iykv33)

                Next
            Next

            POPFEM15TO24(iyl) = agedst(4, iyl, 2) + agedst(5, iyl, 2)

            For iykv13 As Integer = 1 To 2
                ' POP15ANDABOVE starts from cohort 4 and adds cohorts 5 onward. POP25ANDABOVE
                ' takes cohorts 6 onward.
                POP15ANDABOVE(iyl, iykv13) = agedst(4, iyl, iykv13) 'this is to take out children
                POP25ANDABOVE(iyl, iykv13) = 0
                For iykv25 As Integer = 5 To NCohorts
                    POP15ANDABOVE(iyl, iykv13) = POP15ANDABOVE(iyl, iykv13) + agedst(iykv25, iyl, iykv13)
                    If iykv25 > 5 Then POP25ANDABOVE(iyl, iykv13) = POP25ANDABOVE(iyl, iykv13) + agedst(iykv25, iyl, iykv13)
                Next
            Next

            POP15ANDABOVE(iyl, 3) = POP15ANDABOVE(iyl, 1) + POP15ANDABOVE(iyl, 2)
            POP25ANDABOVE(iyl, 3) = POP25ANDABOVE(iyl, 1) + POP25ANDABOVE(iyl, 2)
            For iykv13 As Integer = 1 To WVSCohorts
                PopCohorts(iyl, iykv13) = 0
            Next


            For iykv13 As Integer = 18 To NAges
                ' Slot 7 holds everyone aged 18 and above; slots 1 to 6 hold the brackets.
                PopCohorts(iyl, 7) = PopCohorts(iyl, 7) + fagedst(iykv13, iyl, 1) + fagedst(iykv13, iyl, 2)
                Select Case iykv13

                    Case 18 To 24
                        PopCohorts(iyl, 1) = PopCohorts(iyl, 1) + fagedst(iykv13, iyl, 1) + fagedst(iykv13, iyl, 2)

                    Case 25 To 34
                        PopCohorts(iyl, 2) = PopCohorts(iyl, 2) + fagedst(iykv13, iyl, 1) + fagedst(iykv13, iyl, 2)

                    Case 35 To 44
                        PopCohorts(iyl, 3) = PopCohorts(iyl, 3) + fagedst(iykv13, iyl, 1) + fagedst(iykv13, iyl, 2)

                    Case 45 To 54
                        PopCohorts(iyl, 4) = PopCohorts(iyl, 4) + fagedst(iykv13, iyl, 1) + fagedst(iykv13, iyl, 2)

                    Case 55 To 64
                        PopCohorts(iyl, 5) = PopCohorts(iyl, 5) + fagedst(iykv13, iyl, 1) + fagedst(iykv13, iyl, 2)

                    Case 65 To NAges
                        PopCohorts(iyl, 6) = PopCohorts(iyl, 6) + fagedst(iykv13, iyl, 1) + fagedst(iykv13, iyl, 2)
                End Select

            Next
            ' Each AdvCohorts slot takes a single age (17, 24, 34, 44, 54 or 64), not a range.
            For iykv13 As Integer = 11 To 64

                Select Case iykv13

                    Case 17

                        AdvCohorts(iyl, 1) = fagedst(iykv13, iyl, 1) + fagedst(iykv13, iyl, 2)


                    Case 24

                        AdvCohorts(iyl, 2) = fagedst(iykv13, iyl, 1) + fagedst(iykv13, iyl, 2)


                    Case 34

                        AdvCohorts(iyl, 3) = fagedst(iykv13, iyl, 1) + fagedst(iykv13, iyl, 2)


                    Case 44

                        AdvCohorts(iyl, 4) = fagedst(iykv13, iyl, 1) + fagedst(iykv13, iyl, 2)


                    Case 54

                        AdvCohorts(iyl, 5) = fagedst(iykv13, iyl, 1) + fagedst(iykv13, iyl, 2)


                    Case 64

                        AdvCohorts(iyl, 6) = fagedst(iykv13, iyl, 1) + fagedst(iykv13, iyl, 2)


                End Select
            Next
        Next
        If MultiThreading Then
            ' The posted lambda runs later, so it gets the year and a copy of agedst as they are
            ' now.
            Dim popCopy = DirectCast(agedst.Clone(), Double(,,)), popYear = CType((IY + FirstYear), Short) - 1
            ' The year stored is FirstYear + IY - 1. The non-threaded path writes straight from
            ' the live arrays.
            ifs_buffer.Post(Sub() ifsPopWorkDB.BulkInsertPop(popCopy, NCohorts, NR, popYear))
        Else

            ifsPopWorkDB.BulkInsertPop(agedst, NCohorts, NR, CType((IY + FirstYear), Short) - 1)
        End If
        If MultiThreading Then
            Dim ferCopy = DirectCast(modFERDST.Clone(), Double(,)), ferYear = CType((IY + FirstYear), Short) - 1
            ifs_buffer.Post(Sub() ifsPopWorkDB.BulkInsertFer(ferCopy, NCohorts, NR, ferYear))
        Else

            ifsPopWorkDB.BulkInsertFer(modFERDST, NCohorts, NR, CType((IY + FirstYear), Short) - 1)
        End If


        ' Mortality is stored unless hlmodelsw is 1, except in year 1 when there are at most 21
        ' cohorts.
        If hlmodelsw <> 1 OrElse (IY <= 1 AndAlso NCohorts <= 21) Then

            If MultiThreading Then
                Dim morCopy = DirectCast(modmordst.Clone(), Double(,,)), morYear = CType((IY + FirstYear), Short) - 1
                ifs_buffer.Post(Sub() ifsPopWorkDB.BulkInsertMor(morCopy, NCohorts, NR, morYear))

            Else

                ifsPopWorkDB.BulkInsertMor(modmordst, NCohorts, NR, CType((IY + FirstYear), Short) - 1)

            End If

        End If
        If IY > 1 Then
            For iyl As Integer = 1 To NR

                ' Crude rates are per thousand. The smoothed copies are updated only when
                ' hlmodelsw is not 1.
                CBR(iyl) = (BIRTHS(iyl) / POP(iyl)) * 1000

                CDR(iyl) = (DEATHS(iyl) / POP(iyl)) * 1000
                If hlmodelsw <> 1 Then SCDR(iyl) = CDR(iyl)
                If hlmodelsw <> 1 Then SCBR(iyl) = CBR(iyl)
            Next
        End If

        WPOPR = 0
        WLIFE = 0
        For iyl As Integer = 1 To NR

            'NOTE: POPR, INFMOR, CDR, AND CBR ARE PERCENT NOT .PERCENT (i.e. 1 = 1%)

            POPR(iyl) = ((CBR(iyl) - CDR(iyl)) / 1000) * 100 + MIGRATE(iyl)
            ' Population-weighted sums, divided by WPOP at the end of the routine.
            WPOPR = WPOPR + POPR(iyl) * POP(iyl) 'weighted ave of initial population growth

            WLIFE = WLIFE + LIFEXP(iyl, 3) * POP(iyl)
        Next

        If IY = 1 Then
            For iyl As Integer = 1 To NR
                POPRI(iyl) = POPR(iyl)
                If DirectCast(context, IContext).HistoricMode Then
                    XYTABL("GDP/Capita (PPP) Versus Urbanization Percentage (1960)", GDPPCP(iyl), POPURBT, context)
                Else
                    XYTABL("GDP/Capita (PPP) Versus Urbanization Percentage (1998)", GDPPCP(iyl), POPURBT, context)
                End If

                ' Urban share above the table value, floored at 0, is kept as a fixed shift.
                POPURBShift(iyl) = AMAX(0, (POPURBAN(iyl) / AMAX(0.001, POP(iyl))) - POPURBT)
                popdens = POP(iyl) / LANDAREA(iyl)
                ' The maximum urban ratio rises with density, then is raised to the current ratio
                ' if that is higher. For example, density 12 gives 0.98, and a current share of
                ' 0.99 lifts it to 0.99.
                If popdens > 20 Then
                    POPURBANRMAX(iyl) = 1
                ElseIf popdens > 10 Then
                    POPURBANRMAX(iyl) = 0.98
                ElseIf popdens > 5 Then
                    POPURBANRMAX(iyl) = 0.95
                Else
                    POPURBANRMAX(iyl) = 0.92
                End If
                popurbnratio = POPURBAN(iyl) / AMAX(0.001, POP(iyl))
                POPURBANRMAX(iyl) = AMAX(POPURBANRMAX(iyl), popurbnratio)
            Next
        End If

        denomr = 0
        For iyl As Integer = 1 To NR
            denomr = denomr + CLAVAL(iyl)
            ' Per-capita calories are floored at 1500 before the malnutrition step reads them.
            CLPC(iyl, 4) = AMAX(1500, CLAVAL(iyl) / POP(iyl))
        Next
        WCLPC = denomr / WPOP


        ifsPopMALN(malnchpi, MalnChilCompI, smalnmul, CLPCi, malnchpsami, smalnsamcomp, samadmshift, sSAMAVERTED, malnpoppi, smalnpopmul, MalnChilShift, SMalnChP, context)

        'WARNING: The following totals are subsequently used in many places in the forecast model
        'they represent totals of outputs for all countries to create a world total.

        WPOPR = WPOPR / WPOP
        ' WPOP is read here rather than computed, so both averages use the world total that was
        ' set before this call.
        WLIFE = WLIFE / WPOP

    End Sub
End Module
