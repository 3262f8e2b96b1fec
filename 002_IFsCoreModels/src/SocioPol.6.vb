' Updates the yearly state-failure indicators for each region after the first forecast year:
' regime instability probability and magnitude, internal war probability and magnitude, UCDP civil
' war probability, and then the structural pressure indices. IfsDomPol2AllButFirstYear builds
' world infant mortality aggregates, then passes the same socioeconomic inputs to several AnalFunc
' equations and combines each result with a region-specific initial ratio, as chosen by sfusehist.
' Internal war is then shifted by changes in democracy, youth bulge, growth slowdowns and
' neighbour interventions, with ssfintlwarallLoc carrying the previous year's value forward. A
' second pass applies contiguity, mass repression, scenario additions and exogenous overrides,
' derives war magnitude, and then calls IfsDomPolAllSteps for KNOWSOC and the demographic,
' economic, governance and imbalance pressures.
Imports ifs.data
Imports ifs.core

Partial Public Module SocioPol

#Region "IfsDomesticPolitics2"

#Region "SFINSTAB(UCDPs LogR, REGIME_INSTAA, PT)"


#End Region
#Region "SFINTLWAR_UCDP(UCDP P90, INTWAR_R1, NBR_CONF)"

  'locals and input variables for sfintlwarall in initial year and all year loops, that is needed in all years loop
#End Region
#End Region

#Region "Instulating initial values from first year model forecast"

#Region "Kids Educ"
#End Region

#Region "Knowlege Migra"
#Region "CREATIVE CITY LIGHT"

#End Region
#End Region

#End Region
#Region "WPOP FOOD/AGR"
#End Region

  Sub IfsDomPol2AllButFirstYear(ByVal context As IForecastContext)
    Dim infmorg, tradeopen, polity, gdppcpLoc, indc, instab, nbrint, CRISEV, dshpfor, reforg, indp As Single

#Region "WORLD INFMOR STUFF"
    ' Population-weighted world infant mortality: the sum of INFMOR times POP over all regions,
    ' divided by WPOP. It is the denominator of the relative infant mortality infmorg used below.
    Dim infmorworld As Single = 0
    For iloc = 1 To NR : infmorworld += INFMOR(iloc) * POP(iloc) : Next
    infmorworld /= WPOP
    'WORKAROUND
    LNINFMORWORLD = 0
    ' Unweighted mean of log infant mortality across the NR regions, stored in the shared
    ' LNINFMORWORLD.
    For iloc = 1 To NR : LNINFMORWORLD += Math.Log(INFMOR(iloc)) : Next
    LNINFMORWORLD /= NR
#End Region

    For iloc = 1 To NR
#Region " Instab "
#Region "SFINSTAB(UCDPs LogR, REGIME_INSTAA, PT)"
      infmorg = INFMOR(iloc) / infmorworld
      ' Trade openness is exports plus imports as a percent of GDP; for example X=20, M=30,
      ' GDP=200 gives 25.
      tradeopen = (X(iloc) + M(iloc)) / GDP(iloc) * 100
      polity = DEMOCPOLITY(iloc)
      gdppcpLoc = GDPPCP(iloc)
      educ15term = EDYRSAG15(iloc, 3)

      AnalFunc("State Failure from Regime Instability, year 1",
               {GDPPCP(iloc), polity, infmorg, tradeopen, educ15term},
                            instab, {"GDPPCP", "POLITY", "INFMOR", "tradeopen", "Educ25"}, context)
      instab = AMAX(0.001, instab)
      indc = AMAX(0.0001, Amin(1.0, SFINSTABY1RI(iloc) * instab))
      If sfusehist < 0.5 Then
      ElseIf sfusehist > 1.5 Then
      End If

      AnalFunc("State Failure from Regime Instability, all years",
               {GDPPCP(iloc), polity, infmorg, tradeopen, educ15term},
                                               instab, {"GDPPCP", "POLITY", "INFMOR", "tradeopen", "Educ25"}, context)
      ' The floor keeps the raw forecast positive before it is scaled by the region's initial
      ' ratio and clamped to 0.0001–1.
      instab = AMAX(0.001, instab)
      indc = AMAX(0.0001, Amin(1.0, SFINSTABALLRI(iloc) * instab))
      ' sfusehist picks the result: below 0.5 uses the raw equation value, above 1.5 passes the
      ' history-scaled value and the raw value to ConvergeOverTime with sfconv, and otherwise
      ' keeps the history-scaled value.
      If sfusehist < 0.5 Then
        SFINSTABALL(iloc) = AMAX(0.0001, Amin(1.0, instab))
      ElseIf sfusehist > 1.5 Then
        SFINSTABALL(iloc) = ConvergeOverTime(indc, instab, sfconv)
      Else 'no conversion in this case 
        SFINSTABALL(iloc) = indc
      End If

      AnalFunc("State Failure from Regime Instability, magnitude",
               {GDPPCP(iloc), polity, infmorg, tradeopen, educ15term},
                                               instab, {"GDPPCP", "POLITY", "INFMOR", "tradeopen", "Educ25"}, context)
      instab = AMAX(0.001, instab)
      ' Magnitude allows a scaled value up to 5.0, but the raw branch below still caps at 1.0.
      indc = AMAX(0.0001, Amin(5.0, SFINSTABMAGRI(iloc) * instab))
      If sfusehist < 0.5 Then
        SFINSTABMAG(iloc) = AMAX(0.0001, Amin(1.0, instab))
      ElseIf sfusehist > 1.5 Then
        SFINSTABMAG(iloc) = ConvergeOverTime(indc, instab, sfconv)
      Else 'no conversion in this case 
        SFINSTABMAG(iloc) = indc
      End If
#End Region
#End Region

#Region " WAR "
#Region "SFINTLWAR_UCDP(UCDP P90, INTWAR_R1, NBR_CONF)"
      'War
      AnalFunc("State Failure from Internal War, year 1",
               {GDPPCP(iloc), polity, infmorg, tradeopen, educ15term},
               indc, {"GDPPCP", "POLITY", "INFMOR", "tradeopen", "Educ25"}, context)
      indc = AMAX(0.001, indc)
      CRISEV = AMAX(0.0001, Amin(1.0, SFINTLWARY1RI(iloc) * indc))
      If sfusehist < 0.5 Then
      ElseIf sfusehist > 1.5 Then
      End If

      AnalFunc("State Failure from Internal War, all years",
               {GDPPCP(iloc), polity, infmorg, tradeopen, educ15term},
               indc, {"GDPPCP", "POLITY", "INFMOR", "tradeopen", "Educ25"}, context)
      indc = AMAX(0.001, indc)
      ' For internal war the initial adjustment SFINTLWARALLADD is added, not multiplied as with
      ' the instability ratios.
      CRISEV = AMAX(0.0001, Amin(1.0, SFINTLWARALLADD(iloc) + indc))
      If sfusehist < 0.5 Then
        SFINTLWARALL(iloc) = AMAX(0.0001, Amin(1.0, indc))
      ElseIf sfusehist > 1.5 Then
        SFINTLWARALL(iloc) = ConvergeOverTime(CRISEV, indc, sfconv)
      Else 'no conversion in this case 
        SFINTLWARALL(iloc) = CRISEV
      End If

      'CIVIL WAR UCDP
      AnalFunc("State Failure from Internal War UCDP",
                       {INFMOR(iloc), tradeopen, YTHBULGE(iloc) * 100, (GDPR(iloc) + 0.6 * SGDPR(iloc)) / 2,
                                      ContiguityIntlWarAdd(iloc), DEMOCPOLYARCHY(iloc) * 10, (10 * DEMOCPOLYARCHY(iloc)) ^ 2},
                                               indc, {"IMR", "Tradeopen", "Ythbulge", "Gdpgrowth_ma60", "Neighboringconflict", "Polyarchy", "PolyarchySqr"}, context)
      ' Logistic transform of the equation's log-odds into a probability; for example 0 gives 0.5
      ' and 2 gives about 0.88.
      indc = Math.Exp(indc) / (1.0 + Math.Exp(indc))
      SFCIVILWARUCDP(iloc) = SFCIVILWARUCDPADD(iloc) + indc
      SFCIVILWARUCDP(iloc) = AMAX(0.001, SFCIVILWARUCDP(iloc))
      SFCIVILWARUCDP(iloc) = Amin(1.0, SFCIVILWARUCDP(iloc))

      If GRPS(1, iloc) = "Russian Federation" Then
        ' Appends this region's contiguity war term to SFCIVILWARUCDP.txt under PutFdrvRun on
        ' every pass, so the file grows by one line per year.
        Dim pr As New IO.StreamWriter(PutFdrvRun + "SFCIVILWARUCDP.txt", True)
        pr.WriteLine(ContiguityIntlWarAdd(iloc).ToString)
        pr.Close()
      End If

      ' In the second year the stored previous value is seeded from the fresh forecast, so the
      ' recovery step below starts from it.
      If IY = 2 Then ssfintlwarallLoc(iloc) = SFINTLWARALL(iloc)

      'IF HAS BECOME MORE DEMOCRACY THIS YEAR
      If DEMOCPOLITY(iloc) < 9.0 Then
        ' Inverted-U in polity: 0.1 at polity 0, rising to 0.3 at 9, then falling to 0 at 20. For
        ' example polity 4.5 gives 0.2; if the initial polity was 0 (0.1), dshpfor is +0.1.
        indp = 0.1 + DEMOCPOLITY(iloc) / 9.0 * 0.2
      Else
        indp = (20 - DEMOCPOLITY(iloc)) / 11 * 0.3
      End If
      If DEMOCPOLITYI(iloc) < 9.0 Then
        reforg = 0.1 + DEMOCPOLITYI(iloc) / 9.0 * 0.2
      Else
        reforg = (20 - DEMOCPOLITYI(iloc)) / 11 * 0.3
      End If
      dshpfor = indp - reforg
      'youth bulge form, double minorities, increase margins for the poor to disaggretate
      indc = -0.141 + 0.7623 * YTHBULGE(iloc)
      ' The constant cancels in the difference, so indp is 0.7623 times the change in youth bulge
      ' since the initial year.
      reforg = -0.141 + 0.7623 * YTHBULGEI(iloc)
      indp = indc - reforg
      'gdp soft-landing
      CRISEV = gdprmovavg(iloc) - GDPR(iloc)

      ' Five-year-style smoothing with weights 4:1; an average of 5 and growth of 2 becomes 4.4.
      gdprmovavg(iloc) = (gdprmovavg(iloc) * 4 + GDPR(iloc)) / 5
      If CRISEV > 0 Then
        CRISEV = CRISEV * 0.04
      Else
        CRISEV = 0
      End If
      If CRISEV > 0 Then
        ' Only poorer regions feel the slowdown: the factor falls from 1 at GDPPCP 0 to 0 at 18.
        ' For example a 3-point shortfall gives 0.12, and at GDPPCP 9 this becomes 0.06.
        CRISEV *= (AMAX(0, ((18 - GDPPCP(iloc)) / 18)))
      End If

      If indp > 0 And GDPPCP(iloc) > 10 Then
        ' A rising youth-bulge effect is damped above GDPPCP 10 and removed at 20; for example
        ' GDPPCP 15 halves it.
        indp = indp * (AMAX(0, ((20 - GDPPCP(iloc)) / 10)))
      End If
      nbrint = wpextinterv(iloc)

      ' The democracy, youth-bulge, slowdown and intervention terms are added to the freshly
      ' forecast probability, and the sum is clamped to 0–1.
      SFINTLWARALL(iloc) = AMAX(0.0, Amin(1.0, SFINTLWARALL(iloc) + dshpfor + indp + CRISEV + nbrint))
      If SFINTLWARALL(iloc) < ssfintlwarallLoc(iloc) Then
        ' A decline is partly undone for regions below GDPPCP 10. For example, a 0.1 drop at
        ' GDPPCP 5 gets back 0.6*0.1*0.5 = 0.03, so poor states leave conflict slowly.
        SFINTLWARALL(iloc) += .6 * ((ssfintlwarallLoc(iloc) - SFINTLWARALL(iloc)) * AMAX(0.0, ((10 - GDPPCP(iloc)) / 10)))
      End If
      ' Saved for next year's decline check, with the scenario addition included.
      ssfintlwarallLoc(iloc) = AMAX(0.0, Amin(1.0, SFINTLWARALL(iloc) + sfintlwaradd(iloc)))
#End Region
#End Region
    Next iloc

    For iloc = 1 To NR
      ' Adds only the change in the contiguity war term since the initial year, so the initial
      ' contiguity effect is not counted twice.
      SFINTLWARALL(iloc) = AMAX(0.0, Amin(1.0, SFINTLWARALL(iloc) + ContiguityIntlWarAdd(iloc) - ContiguityIntlWarAddI(iloc)))
      ' sfcivilwarucdpsw chooses which probability receives mass repression and the scenario
      ' addition; a multiplier below 0.01 is ignored.
      If sfcivilwarucdpsw = 0 Then
        If sfmassrep(iloc) >= 0.01 Then SFINTLWARALL(iloc) *= sfmassrep(iloc)
        SFINTLWARALL(iloc) = AMAX(0.0, Amin(1.0, SFINTLWARALL(iloc) + sfintlwaradd(iloc)))
      Else
        If sfmassrep(iloc) >= 0.01 Then SFCIVILWARUCDP(iloc) *= sfmassrep(iloc)
        SFCIVILWARUCDP(iloc) = AMAX(0.0, Amin(1.0, SFCIVILWARUCDP(iloc) + sfintlwaradd(iloc)))
      End If
      If ifsexomodelid > 0 Then 'calling the ssf all , exo or reg
        Dim sfintlwarallPrev As Single = SFINTLWARALL(iloc)
        ReplaceVarWithExogenousForecastxReg("SFINTLWARALL", "", "", FirstYear + IY - 1, iloc, context, False, 0, -5)
        ' If the exogenous replacement changed the value, the stored previous value is resynced so
        ' next year's decline check starts from the replaced figure.
        If sfintlwarallPrev <> SFINTLWARALL(iloc) Then ssfintlwarallLoc(iloc) = AMAX(0.0, Amin(1.0, SFINTLWARALL(iloc) + sfintlwaradd(iloc)))


        ReplaceVarWithExogenousForecastxReg("SFCIVILWARUCDP", "", "", FirstYear + IY - 1, iloc, context, False, 0, -5)
      End If

      'update mag from ssftawrall
      SFINTLWARMAG(iloc) = SFINTLWARMAGI(iloc) * Amin(3.0, SFINTLWARALL(iloc) / SFINTLWARALLI(iloc)) * sfintlwarmagm(iloc)
      SSFINTLWARMAG(iloc) = SFINTLWARMAG(iloc)
      'educ
      sedyrsag15(iloc) = EDYRSAG15(iloc, 3)
      sedyrsag15fem(iloc) = EDYRSAG15(iloc, 2)

    Next iloc
    IfsDomPolAllSteps(context)
  End Sub

  Sub IfsDomPolAllSteps(ByVal context As IForecastContext)
    Dim Res As Single

    If IY = 1 Then
      ' Initial-year R&D and tertiary graduation values are captured once and used as the
      ' reference in later years.
      Array.Copy(RANDDEXP, RAndDExpI, RAndDExpI.Length)
      For iloc = 1 To NR : EdTerGRateI(iloc) = EDTERGRATE(iloc, 3) : Next iloc
    End If
    ' Copies are passed to ScaleMeOrig so that RANDDEXP and EDTERGRATE themselves are not passed
    ' in.
    Array.Copy(RANDDEXP, RandDExpScale, RandDExpScale.Length)
    For iloc = 1 To NR : EdTerGRateScale(iloc) = EDTERGRATE(iloc, 3) : Next iloc

    ScaleMeOrig(RandDExpScale, RAndDExpI)
    ScaleMeOrig(EdTerGRateScale, EdTerGRateI)
    For iloc = 1 To NR : KNOWSOC(iloc) = (RandDExpScale(iloc) + EdTerGRateScale(iloc)) / 2 : Next iloc

    For iloc = 1 To NR

#Region "  SFDEM(UCDPDEAD15 POPR YTHBULGE MIGRANTS) "
      Call AnalFunc(
                      "State Failure Probability from Demographic pressure (2015)",
                      {INFMOR(iloc), POP(iloc),
                      POPR(iloc), YTHBULGE(iLoc) * 100, MIGRANTS(iLoc)}, Res,
                                           {"INFMOR", "POP", "POPR", "YTHBULGE", "MIGRANTS"}, context)
      SFDEM(iLoc) = Res
#End Region

#Region "SFECONDEV(6)"
      Call AnalFunc(
                       "State Failure Probability from Economic pressure (2015)",
                       {GDPPCP(iLoc),
                       ((1 + GDPR(iLoc) / 100) * (1 - 1 / (1 + POPR(iLoc) / 100)) / (POPR(iloc) / 100) - 1) * 100,
                       LIFEXP(iLoc, 3)}, Res, {"GDPPCP", "LOGGDPPCR", "LIFEXP"}, context)
      SFECONDEV(ILoc) = Res
#End Region

#Region "SFGOV(PT)"
      Dim AUTOCRACY As Single = 0
      Dim PARTIALAUTOCRACY As Single = 0
      Dim PARTIALAUTOCRACY2 As Single = 0
      Dim PARTIALDEMOCRACY As Single = 0
      Dim PARTIALDEMOCRACY2 As Single = 0
      ' Polity is shifted by 10 to a -10..10 scale and mapped to one dummy: ≤-7, -7..-4, -4..0,
      ' 0..4 (exclusive), 4..7 (exclusive). At 7 or above all dummies stay 0 as the baseline; for
      ' example polity 12 gives 2, which sets PARTIALDEMOCRACY.
      Select Case DEMOCPOLITY(ILoc) - 10
        Case <= -7
          AUTOCRACY = 1
        Case <= -4
          PARTIALAUTOCRACY = 1
        Case <= 0
          PARTIALAUTOCRACY2 = 1
        Case < 4
          PARTIALDEMOCRACY = 1
        Case < 7
          PARTIALDEMOCRACY2 = 1
      End Select
      Call AnalFunc(
                       "State Failure Probability from Governance pressure (2015)",
                       {AUTOCRACY, PARTIALAUTOCRACY, PARTIALAUTOCRACY2, PARTIALDEMOCRACY, PARTIALDEMOCRACY2}, Res,
                                           {"AUTOCRACY", "PARTIALAUTOCRACY", "PARTIALAUTOCRACY2", "PARTIALDEMOCRACY", "PARTIALDEMOCRACY2"}, context)
      SFGOV(ILoc) = Res
#End Region

#Region "SFIMBAL (  DEM-GDPPCR, PT)"
      Dim DemoGDPPCPAverageOverAllYears, LifeEXPGDPPCPAverageOverAllYears, YTHBULGEDEMOCPOLITAverageOverAllYears As Single
      ' The table lookups give the values expected for this income or democracy level; the
      ' equation below uses each region's gap from them.
      XYTABL("GDP/Capita (PPP 2011) Versus Democracy (all years) Log", GDPPCP(iLoc), DemoGDPPCPAverageOverAllYears, context)
      XYTABL("GDP/Capita (PPP 2011) Versus Life Expectancy (all years) Log", GDPPCP(iLoc), LifeEXPGDPPCPAverageOverAllYears, context)
      XYTABL("Democracy Versus  Youth bulge (Most Recent) Log", DEMOCPOLITY(iLoc) - 10, YTHBULGEDEMOCPOLITAverageOverAllYears, context)
      Call AnalFunc(
                       "State Failure Probability from Structural pressure (2015)",
                       {DEMOCPOLITY(iLoc) - 10 - DemoGDPPCPAverageOverAllYears,
                       LIFEXP(iLoc, 3) - LifeEXPGDPPCPAverageOverAllYears,
                       YTHBULGE(iLoc) * 100 - YTHBULGEDEMOCPOLITAverageOverAllYears}, Res,
                           {"DEMOCPOLITY", "LIFEXP", "YTHBULGE"}, context)
      SFIMBAL(iLoc) = Res
#End Region
    Next iLoc
  End Sub

End Module
