Option Strict Off

Imports System.Math
Imports IFs.Data
Imports DeclareVars
Imports NLog
Imports IFs.DBCommons
Imports IQueryContext = IFs.Data.IForecastContext


Partial Public Module Economy
    
    ''' <summary>
    ''' Yearly labour step for every year after the first. Each region updates participation,
    ''' sectoral labour demand, unemployment, wage pressure and informal shares. The productivity
    ''' step then runs once, after all regions are done.
    ''' </summary>
    Public Sub ifsECO1AllbutFirstYear(ByVal context As IQueryContext)
        
        
        Using ifsCtx As IFs2Context = New IFs2Context
            With ifsCtx
                ' Rows are sorted by RegionId so that row R-1 belongs to region R. This needs
                ' exactly one row per region, numbered 1 to NR with no gaps.
                Dim sr As SeriesRegGDP2011() = .SeriesRegGDP2011.OrderBy(Function(y) y.RegionId).ToArray()


                '~~ Initialise for use of LabourF
                Array.Copy(SExRate, EXRATE, NR + 1)                            'We need this for the History to work
                ' The copies include slot 0 because the region arrays are indexed from 1 to NR.
                Array.Copy(SFemShrLab, FEMSHRLAB, NR + 1)                            'We need this for the History to work
                Array.Copy(sIGDPRCor, igdprcor, NR + 1)              'sIGDPRCor is the initial value

                For R = 1 To NR
                    Dim Dr As SeriesRegGDP2011 = sr(R - 1)

                    For sk As Integer = 1 To NSec

                        ' Keeps protecm between 0.2 and 5 for every sector.
                        protecm(R, sk) = Amin(5.0!, AMAX(0.2, protecm(R, sk)))

                    Next

                    If context.HistoricMode Then
                        ' -100 means no external growth. It fails the "> -20" test used in the
                        ' first forecast year, so igdpr is used instead.
                        gdprext(R) = -100 'don't use external gdpr unless histgdpforce>0.5
                        If histgdpforce > 0.5 Then
                            ' The year is looked up as a property whose name is the year's digits.
                            ' If no such property exists, GetProperty returns Nothing and GetValue
                            ' fails.
                            Dim cy As Integer = IY - 1 + context.FirstYearHistory
                            Dim cy_m1 As Integer = cy - 1
                            Dim pcy_Val As String = cy.ToString.Trim()
                            Dim pcy_Val_m1 As String = cy_m1.ToString.Trim()
                            Dim gdp_cy As Single? = GetType(SeriesRegGDP2011).GetProperty(pcy_Val).GetValue(Dr)
                            Dim gdp_cy_m1 As Single? = GetType(SeriesRegGDP2011).GetProperty(pcy_Val_m1).GetValue(Dr)
                            If (gdp_cy.HasValue AndAlso gdp_cy_m1.HasValue) Then
                                ' Example: a value of 110 against 100 the year before gives 0.1,
                                ' stored as 10 percent.
                                Dim gdpgrow As Single? = (gdp_cy - gdp_cy_m1) / gdp_cy_m1
                                gdprext(R) = (gdpgrow * 100.0!).Value
                            End If
                        End If
                    End If


                    LABWAGEIND(R) = sLABWAGEIND(R)
                    labwageimpactmul(R) = mullw(R)
                    Dim LABWAGEIND_lastyear As Single
                    LABWAGEIND_lastyear = sLABWAGEIND(R)

                    ' Keeps 90% of last year's impact and adds 10% of the wage index's distance
                    ' from 1. Example: 0.2 and an index of 1.5 give 0.18 - 0.05 = 0.13.
                    LabwageImpact = AMAX(-0.99, slabwageimpact(R) * 0.9 + (1.0! - LABWAGEIND(R)) * 0.1)


                    Dim femshrlab0c As Single, FemShrChange As Single
                    ' Target female share is the initial share plus 20, capped at 50, times the
                    ' multiplier, with an overall cap of 60. Example: initial 35 with multiplier 1
                    ' gives 50.
                    femshrlab0c = Amin(60.0!, Amin(50.0!, femshrlabi(R) + 20.0!) * labfemshrm(R))
                    ' Stops growth when the start is within 3% of the target. This also keeps the
                    ' divisor below away from zero.
                    If femshrlabi(R) > 0.97 * femshrlab0c Then
                        FemShrChange = 0.0!
                    Else
                        ' Fraction of the original gap still open. Example: target 50, initial 35,
                        ' current 40 gives 10/15 = 0.67 of femshrgr this year.
                        FemShrChange = AMAX(0.0!, (femshrlab0c - FEMSHRLAB(R)) / (femshrlab0c - femshrlabi(R)))
                    End If
                    FEMSHRLAB(R) += femshrgr * FemShrChange
                    SFemShrLab(R) = FEMSHRLAB(R)

                    'Calculate labour PARTICIPATION RATES
                    'Male ----------------
                    'differentiate between full time and parttime workers ~ determinants and rates will be diff.
                    'Male will be related to public pensions, age structure of the population, unemployment also of course.
                    'level of education and skills, the Capital/Labour ratio
                    'LabParRMAdjust will be the net effect of unemployment & public pensions
                    Dim LabParrNew10 As Double
                    ' 75% of the working-age population and 15% of those over 65 are assumed to
                    ' take part.
                    LabParrNew10 = (POPWORKING(R) * 0.75 + POPGT65(R) * 0.15) / (POPWORKING(R) + POPGT65(R))

                    ' Adds the rise in female share times the initial share, both as fractions.
                    ' Example: a rise from 35 to 40 adds 0.05 * 0.35 = 0.0175.
                    LAPOPR(R) = LaPopRI(R) + (FEMSHRLAB(R) - femshrlabi(R)) / 100.0! * (femshrlabi(R) / 100.0!)
                    'if it increases by 20% due to an increase in Female share (a Gdr labour parm change), then dLaPopR also increases by 20%

                    LAPOPR(R) = LAPOPR(R) * LabParrNew10 * AMAX(0.1, labretagem(R)) / LaborAgeScaleFacI(R)
                    Dim LabParrNew11 As Double
                    LabParrNew11 = LabParrNew10 / LaborAgeScaleFacI(R)

                    LABPARR(R, 1) = LabParRI(R, 1) * LabParrNew11

                    'Female --------------
                    'differentiate between full time and parttime workers ~ determinants and rates will be diff.
                    'as above.  But Femshr in the Labour force will be separately determined in previous section
                    'LabParRFemAdjust will be the net effect of unemployment, older persons age structure, and public pensions
                    'LabParRFemShAdjust will be the impact of a change in the femshr

                    '02-Apr-2018
                    'decouple implementation of FemshrLab from FemParR ... do not change FemParR to match femshrlab
                    'simply reset the increment for female participation from here on out.


                    Dim FemParRConvFactor As Double
                    If LabParRI(R, 2) > 0.97 * FemParTar(R) Then
                        FemParRConvFactor = 0.0
                    Else
                        ' Same remaining-gap rule as the female labour share. It adds at most 0.5
                        ' points a year.
                        FemParRConvFactor = AMAX(0.0!, (FemParTar(R) - sLABPARR(R, 2)) / (FemParTar(R) - LabParRI(R, 2)))
                    End If
                    LABPARR(R, 2) = sLABPARR(R, 2) + FemParRConvFactor * 0.5

                    ' Saved before the female rate is scaled by the age factor below, so the
                    ' factor does not compound from year to year.
                    For sk As Integer = 1 To 2
                        sLABPARR(R, sk) = LABPARR(R, sk)
                    Next
                    'normalize and then combine into 3 = total
                    'Calc Fin participation rate for FEMALE sector
                    LABPARR(R, 2) = LABPARR(R, 2) * LabParrNew11

                    ' A total multiplier other than 1 overrides both sex multipliers.
                    If labparm(R, 3) <> 1.0! Then
                        For ij As Integer = 1 To 2 'assume same throughout section adjustment factor
                            labparm(R, ij) = labparm(R, 3)
                        Next
                    End If
                    'Calc Fin participation rate total into [R,SKTOT]

                    For sk As Integer = 1 To 2

                        If labmarketsw = 1 Then
                            ' Each unit of wage impact cuts participation by 5%. Results are kept
                            ' between 10 and 95 percent.
                            LABPARR(R, sk) = AMAX(10.0, Amin(95.0, LABPARR(R, sk) * (1.0 - LabwageImpact * 0.05) * AMAX(0.1, labretagem(R)) * labparm(R, sk)))
                        Else
                            LABPARR(R, sk) = AMAX(10.0!, Amin(95.0!, LABPARR(R, sk) * AMAX(0.1, labretagem(R)) * labparm(R, sk)))
                        End If


                    Next

                    LABPARR(R, 3) = pop_wt_avg(R, LABPARR(R, 1), LABPARR(R, 2), agedst, 4, NCohorts)
                    '.. and get the total. ... 'should be irrelevant for computing
                    'LABFORCE
                    'last step:: Calc Total LABOR

                    LAB(R) = pop_by_cohort(R, agedst, 4, 0) * LABPARR(R, 3) / 100.0


                    'now apply the laborf function using LAB...
                    Dim ObsLab As Single, LabPreAdjTot As Single
                    Dim AgShareChng As Single, uNonAgPopChng_Exog As Single, NonAgPopChng As Single, RuralShareTarget As Single
                    Dim ShrLabDem_Agri As Single, TarShrLabDem_Agri As Single
                    Dim ChngLabDems As Single

                    ObsLab = 0.0!
                    LabPreAdjTot = 0.0!
                    AgShareChng = 0.0
                    uNonAgPopChng_Exog = 0.0

                    'Calc NonAg Labor Demand
                    If IY = 2 Then


                        ' Only in the first forecast year: the labour-force growth and the
                        ' exogenous growth used to calibrate the coefficient adjustment. gdprext
                        ' is in percent, while igdpr is used as it stands.
                        AgShareChng = LAB(R) / SLab(R) - 1.0!

                        If (gdprext(R) > -20.0) Then
                            uNonAgPopChng_Exog = gdprext(R) / 100.0!
                        Else
                            uNonAgPopChng_Exog = igdpr(R)
                        End If

                    End If
                    For isector As Integer = 1 To NSec
                        For ij As Integer = 1 To 2


                            LABCOEFFS(R, isector, ij) = LaborF(R, ij, isector, context)

                            ' Farm coefficients are divided by the yield multiplier. The 0.001
                            ' floor avoids division by zero.
                            If isector = 1 And ylm(R) <> 1 Then LABCOEFFS(R, isector, ij) /= AMAX(0.001, ylm(R))

                            If isector = 2 Then
                                'skilled labor is 1 + response to change in enp... 
                                'dividing total labor input by number of workers gives effective labor coeffs
                                Dim enroltot As Single, enrolindx As Single
                                enroltot = 0.0 : enrolindx = 0.0
                                ' Ratio of raw enrolment to multiplier-weighted enrolment plus
                                ' additions. With all multipliers 1 and no additions it is 1. With
                                ' multipliers of 1.1 the coefficient falls to 1/1.1 of its value.
                                For sk As Integer = 1 To 6
                                    enroltot += SENP2(R, sk)
                                    enrolindx += SENP2(R, sk) * enpm(R, sk)
                                    enrolindx += enpadd(R, sk)
                                Next
                                LABCOEFFS(R, isector, ij) = LABCOEFFS(R, isector, ij) * enroltot / AMAX(0.001, enrolindx)
                            End If

                            ' 10% new value, 90% last year.
                            LABCOEFFS(R, isector, ij) = 0.1 * LABCOEFFS(R, isector, ij) + 0.9 * sLABCOEFFS(R, isector, ij) 'smooth for cycle to cycle changes

                            'before considering "LabCoeffAdj" compute "if iy =2", or skip the calculation
                            If IY = 2 Then
                                ChngLabDems = LABCOEFFS(R, isector, ij) / sLABCOEFFS(R, isector, ij) - 1.0!
                                ' Half of (exogenous growth + coefficient change - labour-force
                                ' growth), capped at 0.95 so that 1 - factor stays at least 0.05.
                                ' Example: 0.03 + 0.01 - 0.02 gives 0.01.
                                LabCoeffAdjFac(R, ij, isector) = Amin(0.95, (0.5 * (uNonAgPopChng_Exog + ChngLabDems - AgShareChng)))
                                iLabCoeffAdjFac(R, ij, isector) = LabCoeffAdjFac(R, ij, isector)
                                LabCoeffs_pre_adj(ij) = LABCOEFFS(R, isector, ij) * (1.0! - LabCoeffAdjFac(R, ij, isector))
                            Else
                                ' Uses the factor before it is updated for this year. The base
                                ' factor then fades to 0 over 10 years.
                                LabCoeffs_pre_adj(ij) = LABCOEFFS(R, isector, ij) * (1.0! - LabCoeffAdjFac(R, ij, isector))
                                LabCoeffAdjFac(R, ij, isector) = ConvergeOverTime(iLabCoeffAdjFac(R, ij, isector), 0.0!, 10)
                            End If


                            LabCoeffs_pre_adj(ij) *= labcoeffsm(isector, ij)

                            LABCOEFFS(R, isector, ij) = AMAX(0.00001, LABCOEFFS(R, isector, ij) * (1.0! - LabCoeffAdjFac(R, ij, isector)))

                            ' Stored before labcoeffsm is applied, so the multiplier does not
                            ' compound.
                            sLABCOEFFS(R, isector, ij) = LABCOEFFS(R, isector, ij)
                            LABCOEFFS(R, isector, ij) *= labcoeffsm(isector, ij)
                            If labmarketsw = 1 Then
                                ' Demand = 1000 * last value added * (1 + growth) * coefficient *
                                ' multipliers. The wage multiplier applies only when labmarketsw =
                                ' 1.
                                LABDEMS(R, isector, ij) = 1000.0! * SSVADD(R, isector) * (1.0! + igdprcor(R)) * LABCOEFFS(R, isector, ij) * LabDemsAdjFac(R, isector, ij) * labwageimpactmul(R) * labdemsm(R, isector)
                                LabDems_pre_adj(ij) = 1000.0! * SSVADD(R, isector) * (1.0! + igdprcor(R)) * LabCoeffs_pre_adj(ij) * LabDemsAdjFac(R, isector, ij) * labwageimpactmul(R) * labdemsm(R, isector)
                            Else
                                LABDEMS(R, isector, ij) = 1000.0! * SSVADD(R, isector) * (1.0! + igdprcor(R)) * LABCOEFFS(R, isector, ij) * LabDemsAdjFac(R, isector, ij) * labdemsm(R, isector)
                                LabDems_pre_adj(ij) = 1000.0! * SSVADD(R, isector) * (1.0! + igdprcor(R)) * LabCoeffs_pre_adj(ij) * LabDemsAdjFac(R, isector, ij) * labdemsm(R, isector)
                            End If

                            ObsLab = ObsLab + LABDEMS(R, isector, ij)
                            LabPreAdjTot = LabPreAdjTot + LabDems_pre_adj(ij)

                            If labmarketsw = 1 Then
                                If isector = 1 Then
                                    ' Farm pre-adjustment demands are kept here because later
                                    ' sectors overwrite LabDems_pre_adj.
                                    Ag_pre_adj_unskilled = LabDems_pre_adj(1)
                                    Ag_pre_adj_skilled = LabDems_pre_adj(2)
                                End If
                            End If
                        Next
                    Next


                    ' The floor guards the proportional splits that divide by AgTot.
                    AgTot = AMAX(0.0001, LABDEMS(R, 1, 1) + LABDEMS(R, 1, 2))
                    Shr_Agri = AgTot / ObsLab
                    chng_Agri = iShr_Agri(R) - Shr_Agri
                    schng_Agri(R) = chng_Agri

                    shr_Rural = (sPOPTotal(R) - SPOPURBAN(R)) / sPOPTotal(R)
                    Chng_Rural = iShr_Rural(R) - shr_Rural

                    ' 20% of the new rural-share change, 80% of last year's.
                    Chng_Rural = Chng_Rural * 0.2 + Schng_Rural(R) * 0.8
                    Schng_Rural(R) = Chng_Rural


                    If (iShr_Agri(R) - iShr_Rural(R)) >= 0.0 Then 'following changes, 11/01/2007
                        RuralShareTarget = ConvergeOverTime(iShr_Agri(R) - Chng_Rural, shr_Rural, 80)
                    Else
                        RuralShareTarget = ConvergeOverTime(iShr_Agri(R), CSng(iShr_Agri(R) - Chng_Rural * 0.5), 80)
                    End If

                    ' ensure there's a limit to how small RuralShareTarget can get.
                    If RuralShareTarget < 0.01 Then
                        ' Floor of 1%, or the initial farm share if that is lower.
                        RuralShareTarget = CSng(Amin(0.01, CDbl(iShr_Agri(R))))
                    End If

                    TarShrLabDem_Agri = CType(RuralShareTarget - Shr_Agri, Single)

                    ' Converts the share gap into workers. Example: target 0.30, current 0.35 and
                    ' 1000 workers give -50.
                    ChngLabDems = TarShrLabDem_Agri * ObsLab


                    'increase the labor demand to achieve target share for agriculture
                    LABDEMS(R, 1, 1) = LABDEMS(R, 1, 1) + ChngLabDems * LABDEMS(R, 1, 1) / AgTot
                    LABDEMS(R, 1, 2) = LABDEMS(R, 1, 2) + ChngLabDems * LABDEMS(R, 1, 2) / AgTot
                    'redefine AgTot

                    AgTot = AMAX(0.0001, LABDEMS(R, 1, 1) + LABDEMS(R, 1, 2))
                    NonAgPopChng = 0.0
                    For ks As Integer = 2 To NSec
                        NonAgPopChng = NonAgPopChng + LABDEMS(R, ks, 1) + LABDEMS(R, ks, 2)
                    Next


                    'reduce the non-ag labor demand

                    For ks As Integer = 2 To NSec
                        'Note that for non-ag, the change is always negative
                        For sk As Integer = 1 To 2
                            ' Removes the same number of workers from non-farm sectors in
                            ' proportion to their size, so total demand is unchanged.
                            LABDEMS(R, ks, sk) -= ChngLabDems * LABDEMS(R, ks, sk) / NonAgPopChng
                        Next
                    Next

                    'redefine NonAgPopChng

                    NonAgPopChng = 0.0
                    For ks As Integer = 2 To NSec
                        NonAgPopChng = NonAgPopChng + LABDEMS(R, ks, 1) + LABDEMS(R, ks, 2)
                    Next
                    ObsLab = AgTot + NonAgPopChng

                    If labmarketsw = 1 Then

                        If chng_Agri >= 1.3 * Chng_Rural Then
                            ' Example: farm change 0.05 and rural change 0.02 give 0.05 - 0.026 =
                            ' 0.024. With a farm share of 0.3, the amount is 1.08, capped at 3.
                            AdjustedAgtot = chng_Agri - 1.3 * Chng_Rural
                        Else
                            AdjustedAgtot = 0.0!
                        End If
                        AdjAmnt = Amin(3.0!, 1.0! + AdjustedAgtot / (AMAX(0.02, Shr_Agri)))

                        LabDems_pre_adj(1) = Ag_pre_adj_unskilled * CType(AdjAmnt, Single)
                        LabDems_pre_adj(2) = Ag_pre_adj_skilled * CType(AdjAmnt, Single)

                        ' Replaces the farm part of the pre-adjustment total with the scaled
                        ' values.
                        LabPreAdjTot = LabPreAdjTot - (Ag_pre_adj_unskilled + Ag_pre_adj_skilled)

                        For sk As Integer = 1 To 2
                            LabPreAdjTot = LabPreAdjTot + LabDems_pre_adj(sk)
                        Next
                    End If
                    slabwageimpact(R) = LabwageImpact

                    'Mar-2013
                    'increased the speed of convergence


                    EmplGap = LAB(R) - ObsLab
                    ' This is a fraction for now. The wage terms below need it in that form before
                    ' it is converted to percent.
                    LABUNEMPR(R) = EmplGap / LAB(R)

                    '17-Jan-2017: Re-simplify the LabWage, LabUnempRate relationship.
                    'some ambiguity found in sources regarding LabUnEmpRateTarget vs LabUnempCritical
                    'LabUnempTarget change it a bit... bring it in line with critical level.
                    labunemprtrgtyr(R) = 50 'keep effective speed from before change

                    ' Target moves from the initial rate to the target rate over labunemprtrgtyr
                    ' years. It is divided by 100 to give a fraction.
                    LabUnEmplTar = ConvergeOverTime(LABUNEMPRi(R), LabUnEmpRateTarget(R), labunemprtrgtyr(R)) / 100.0!
                    ' Example: target 0.05 and actual 0.09 give 0.98, kept between 0.5 and 3. It
                    ' is read back as next year's wage index.
                    sLABWAGEIND(R) = 1.0 + (LabUnEmplTar - LABUNEMPR(R)) * 0.5
                    sLABWAGEIND(R) = CType(AMAX(0.5, Amin(3.0!, sLABWAGEIND(R))), Single)


                    'moving this adjustment to the first pass.  NOTE: before gotcha could adjust vars before first pass, but they
                    'now need to be sure to adjust them on the second pass.  This is a lag change.
                    Dim LABWAGEIND_pre_adj As Double
                    Dim LabWageMulDist As Single
                    LabWageMulDist = LabUnEmplTar - LABUNEMPR(R)
                    ' From here on the rate is in percent, with a floor of 1.
                    LABUNEMPR(R) = AMAX(1.0!, 100.0! * EmplGap / LAB(R))

                    LABWAGEIND_pre_adj = -LabWageMulDist * 0.5

                    ' Unemployment above target raises mullw. The step is capped at 20% of the
                    ' current mullw, for example 1 becomes 1.02 for a gap of -0.04.
                    LABWAGEIND_pre_adj = AMAX(-0.2 * mullw(R), Amin(0.2 * mullw(R), LABWAGEIND_pre_adj))
                    mullw(R) = CType(mullw(R) + LABWAGEIND_pre_adj, Single)


                    ' FOLLOWING CHANGED 9/29? 10/3?/07
                    If (ObsLab > 0.99 * LAB(R)) Then
                        For sk As Integer = 1 To NSec
                            ' Scales every sector so employment is at most 99% of the labour
                            ' force.
                            LABDEMS(R, sk, 1) = LABDEMS(R, sk, 1) * 0.99 * LAB(R) / ObsLab
                            LABDEMS(R, sk, 2) = LABDEMS(R, sk, 2) * 0.99 * LAB(R) / ObsLab
                        Next
                        ObsLab = 0.0!
                        For sk As Integer = 1 To NSec
                            ObsLab = ObsLab + LABDEMS(R, sk, 1) + LABDEMS(R, sk, 2)
                        Next
                    End If


                    ShrLabDem_Agri = (LABDEMS(R, 1, 1) + LABDEMS(R, 1, 2)) / ObsLab
                    Dim df As Double
                    If ShrLabDem_Agri > (sShr_Agri(R) + 0.05) Or ShrLabDem_Agri > (iShr_Agri(R) + 0.1) Then
                        ' Farm share may exceed last year's by at most 5 points, and the initial
                        ' share by at most 10 points. The excess is moved to non-farm sectors in
                        ' proportion, so the total stays the same.
                        df = ObsLab * AMAX(ShrLabDem_Agri - (sShr_Agri(R) + 0.05), ShrLabDem_Agri - (iShr_Agri(R) + 0.1))
                        LABS(R, 1) = LABDEMS(R, 1, 1) + LABDEMS(R, 1, 2)
                        LABDEMS(R, 1, 1) -= df * LABDEMS(R, 1, 1) / LABS(R, 1)
                        LABDEMS(R, 1, 2) -= df * LABDEMS(R, 1, 2) / LABS(R, 1)
                        NonAgPopChng = 0
                        For ks As Integer = 2 To NSec
                            NonAgPopChng = NonAgPopChng + LABDEMS(R, ks, 1) + LABDEMS(R, ks, 2)
                        Next

                        'reduce the non-ag labor demand

                        For ks As Integer = 2 To NSec
                            'Note that for non-ag, the change is always negative
                            For sk As Integer = 1 To 2
                                LABDEMS(R, ks, sk) += LABDEMS(R, ks, sk) * df / NonAgPopChng
                            Next
                        Next

                    End If


                    If labmarketsw = 1 Then
                        For sk As Integer = 1 To NSec
                            LABS(R, sk) = LABDEMS(R, sk, 1) + LABDEMS(R, sk, 2)
                        Next
                    Else
                        For sk As Integer = 1 To NSec
                            ' Without the labour-market switch, unemployment follows the target
                            ' path times labunemprm. Demands are then scaled so employment equals
                            ' LAB * (1 - rate).
                            LABUNEMPR(R) = LABUNEMPRi(R) * labunemprm(R)   'Let LABWAGEIND revert to initial value after a policy reduction (6/18/99)
                            LabUnEmplTar = ConvergeOverTime(LABUNEMPRi(R), LabUnEmpRateTarget(R), labunemprtrgtyr(R)) * labunemprm(R)

                            If LabUnEmplTar <> LABUNEMPR(R) Then LABUNEMPR(R) = LabUnEmplTar
                            UNEMPR(R) = LABUNEMPR(R) / 100.0!
                            UNEMPL(R) = LAB(R) * UNEMPR(R)
                            LABDEMS(R, sk, 1) = LABDEMS(R, sk, 1) * AMAX(0.0001, LAB(R) * (1.0! - UNEMPR(R))) / ObsLab
                            LABDEMS(R, sk, 2) = LABDEMS(R, sk, 2) * AMAX(0.0001, LAB(R) * (1.0! - UNEMPR(R))) / ObsLab
                            LABS(R, sk) = LABDEMS(R, sk, 1) + LABDEMS(R, sk, 2)
                        Next
                    End If


                    For sk As Integer = 1 To NSec
                        For ij As Integer = 1 To 2
                            ' Employment equals demand. The NSkill slot holds the sum of both
                            ' skill levels.
                            LABEMPS(R, sk, ij) = LABDEMS(R, sk, ij) 'iteration='2' (reset everytime)
                        Next
                        LABCOEFFS(R, sk, NSkill) = LABCOEFFS(R, sk, 1) + LABCOEFFS(R, sk, 2)
                        LABDEMS(R, sk, NSkill) = LABDEMS(R, sk, 1) + LABDEMS(R, sk, 2)
                        LABEMPS(R, sk, NSkill) = LABEMPS(R, sk, 1) + LABEMPS(R, sk, 2)

                        sLABS(R, sk) = LABS(R, sk)
                    Next


                    ' Farm share of employed workers, using the unemployment rate in percent.
                    sShr_Agri(R) = (LABDEMS(R, 1, 1) + LABDEMS(R, 1, 2)) / (LAB(R) * (1.0! - LABUNEMPR(R) / 100.0!))


                    egdppcp = SGDPPOTPCDALF(R) * (1.0! + igdprcor(R)) / POP(R)

                    GDPPCP(R) = sgdpp(R) * (1.0! + igdprcor(R)) / POP(R)


                    ' 20% last GDP, 80% goal-seeking GDP.
                    gdplastyr = SGDP(R) * 0.2 + ssGDP(R) * 0.8    'get more immediate reaction to changes in GDP ... don't let gdp adjust out effect immediately ... allow time affect
                    'replace last year GDP with last year goal seeking GDP for informal sector calculations... ssGDP is goal seeking GDP.


                    'informal participation is what we really want.
                    LabInfEducTerm = labinformcoeffed * (sedyrsag15(R) - iLabInfEducTerm(R))
                    LabInfTransTerm = labinformcoeffhhtrn * (100.0! * sgovhhtrn(R) / gdplastyr - iLabInfTransTerm(R))
                    LabInfBusRegTerm = labinformcoeffbus * (sgovbusregind(R) - iLabInfBusRegTerm(R))
                    ' The 1.001 floor keeps the log positive.
                    LabInfFirmTaxTerm = labinformcoefftax * (Math.Log(AMAX(1.001, sfirmtaxr(R))) - iLabInfFirmTaxTerm(R))

                    LABINFORMSHR(R) = iLABINFORMSHR(R) + LabInfEducTerm + LabInfTransTerm + LabInfBusRegTerm + LabInfFirmTaxTerm
                    ' 20% new value, 80% last year's regression value.
                    LABINFORMSHR(R) = 0.2 * LABINFORMSHR(R) + 0.8 * sLabInformShrReg(R)

                    labinformal = LABINFORMSHR(R)

                    ' Only this year's change in the regression value is added to last year's
                    ' final share. Adjustments made after the regression therefore persist. The
                    ' result is kept between 1 and 85.
                    labinformaldelta = labinformal - sLabInformShrReg(R)
                    sLabInformShrReg(R) = labinformal                 'returns to the reset value if policy stops
                    labinformal = Amin(85.0!, AMAX(1.0!, sLabInformShr(R) + labinformaldelta))  'NOTE: freezes value at current levels


                    LabNonAgTot = 0.0
                    For sk As Integer = 1 To NSec
                        If sk <> 1 Then LabNonAgTot = LabNonAgTot + LABEMPS(R, sk, 1) + LABEMPS(R, sk, 2)
                    Next


                    labinformal_hc = LabNonAgTot * labinformal / 100.0!
                    ' Urban population above sPopUrban1 grown at the population rate, never
                    ' negative.
                    PopUrbanNew = AMAX(0.0!, SPOPURBAN(R) - sPopUrban1(R) * (1.0! + sPOPR(R) / 100.0!))
                    labinformal_hc = LabNonAgTot * labinformal / 100.0!


                    'decide on additional adjustments in urban areas.  As informal workers increase as a property of total work, create another
                    'distribution factor for the world.     PopUrbanNew/PopURBANs(R)
                    'part 1, determine adjustment factors for additional urbanization in other years.  Do this in IY=2.

                    If IY = 2 Then
                        If PopUrbanNew > 0.0 Then
                            ' Calibrates extra informal workers per new urban resident so that the
                            ' headcount starts at 99% of the initial informal level. It is kept
                            ' between 0 and 0.4.
                            labinformal_hc_init = LabNonAgTot * 0.99 * iLABINFORMSHR(R) / 100.0
                            labinfaddurbfrac(R) = Amin(0.4, AMAX(0.0!, (labinformal_hc_init - labinformal_hc) / PopUrbanNew))
                        Else
                            labinfaddurbfrac(R) = 0.0!
                        End If
                    End If

                    'Aug-2011: LabInformShr included new calculations for rural and urban

                    LABINFORMSHR(R) = Amin(85.0!, AMAX(1.0!, 100.0! * (labinformal_hc + labinfaddurbfrac(R) * PopUrbanNew) / LabNonAgTot))

                    ' Saved before the regional multiplier so that the multiplier does not
                    ' compound.
                    sLabInformShr(R) = LABINFORMSHR(R)


                    'restore the following adjustment, after being removed for some time.

                    'apply regional adjustments.
                    LABINFORMSHR(R) = Amin(85.0!, AMAX(1.0!, LABINFORMSHR(R) * labinformshrm(R)))


                    'now run GdpInformShr

                    'new gdp informal - replacing earlier shadow ratio
                    If informallabgdpratRI(R) > 1.0 Then
                        ' An initial ratio above 1 fades to 1 over 25 years.
                        GDPINFORMSHR(R) = Amin(85.0!, AMAX(1.0!, ConvergeOverTime(informallabgdpratRI(R), 1.0!, 25) * LABINFORMSHR(R)))
                    Else
                        If GDPInformShrShift(R) > 0.0 Then
                            ' A positive shift fades over 85 years. Otherwise it fades over 200.
                            gdpinfconvyr = 85 '7/29/2022 - increased this from 50 to 85
                        Else
                            gdpinfconvyr = 200
                        End If

                        gdpinformalcalc = gdpinformcoeffintercept + gdpinformcoefflabinf * LABINFORMSHR(R) + gdpinformcoeffcorrupt * sgovcorrupt(R) + gdpinformcoeffrand * SRANDDEXP(R)
                        GDPINFORMSHR(R) = Amin(85.0!, AMAX(1.0!, gdpinformalcalc + ConvergeOverTime(GDPInformShrShift(R), 0.0!, gdpinfconvyr)))
                        GDPINFORMSHR(R) = Amin(LABINFORMSHR(R), GDPINFORMSHR(R))          'informal GDP cannot be greater than informal labor force
                        ' Informal GDP stays between 1/8 of the labour informal share and that
                        ' share. The multiplier below can still move it past those bounds.
                        GDPINFORMSHR(R) = AMAX(LABINFORMSHR(R) / 8.0!, GDPINFORMSHR(R))
                    End If
                    GDPINFORMSHR(R) = Amin(85.0!, AMAX(1.0!, GDPINFORMSHR(R) * gdpinformshrm(R)))

                    If informallabgdpshadowratRI(R) > 1.0 Then
                        GDPSHADOWSHR(R) = Amin(85.0!, AMAX(1.0!, ConvergeOverTime(informallabgdpshadowratRI(R), 1.0!, 25) * LABINFORMSHR(R)))
                    Else
                        If GDPShadowShrShift(R) > 0.0 Then
                            gdpinfconvyr = 70
                        Else
                            gdpinfconvyr = 200
                        End If

                        gdpinformalcalc = gdpshadowcoeffintercept + gdpshadowcoefflabinf * LABINFORMSHR(R) + gdpshadowcoeffcorrupt * sgovcorrupt(R) + gdpshadowcoeffrand * SRANDDEXP(R)
                        GDPSHADOWSHR(R) = Amin(85.0!, AMAX(1.0!, gdpinformalcalc + ConvergeOverTime(GDPShadowShrShift(R), 0.0!, gdpinfconvyr)))
                        ' Shadow GDP has only the upper bound, not the 1/8 floor.
                        GDPSHADOWSHR(R) = Amin(LABINFORMSHR(R), GDPSHADOWSHR(R))          'informal GDP cannot be greater than informal labor force
                    End If
                    GDPSHADOWSHR(R) = Amin(85.0!, AMAX(1.0!, GDPSHADOWSHR(R) * gdpshadowshrm(R)))

                    'now run labour informal shares... do this here so that it's updated regularly...
                    Dim LabInfPercent As Single
                    LabInfPercent = infinformcoeffintercept + infinformcoefflabinf * LABINFORMSHR(R)
                    ' Kept between 1 and 100. The shift fades over 30 years.
                    LABINFORMPCNTINF(R, 3) = AMAX(1.0!, Amin(100.0!, LabInfPercent + ConvergeOverTime(LABINFORMPCNTINFTotShift(R), 0.0!, 30)))  'need for EdDems formulas
                    ' The female share is a fraction, and males get the remainder, so the two
                    ' parts add up to the total.
                    LABINFORMPCNTINF(R, 2) = LABINFORMPCNTINFFemShare(R) * LABINFORMPCNTINF(R, 3)
                    LABINFORMPCNTINF(R, 1) = (1.0! - LABINFORMPCNTINFFemShare(R)) * LABINFORMPCNTINF(R, 3)

                    'here we compute the remainder ...
                    LABINFORMPCNTNONINF(R, 3) = 100.0! - LABINFORMPCNTINF(R, 3)
                    ' Same split for the non-informal remainder.
                    LABINFORMPCNTNONINF(R, 2) = LABINFORMPCNTNONINFFemShare(R) * LABINFORMPCNTNONINF(R, 3)
                    LABINFORMPCNTNONINF(R, 1) = (1.0! - LABINFORMPCNTNONINFFemShare(R)) * LABINFORMPCNTNONINF(R, 3)
                Next

                IFsEcoMFP_AllButFist(context)

            End With
        End Using

    End Sub

End Module
