Imports NLog

Imports ifs.data

Partial Public Module Economy

    ''' <summary>
    ''' Contribution is the year-1 sci/eng graduation share minus the share the table expects at
    ''' this income (input capped at 50), times mfpedscien.
    ''' </summary>
    Private Function EdTerSciContrib(R As Integer, ByRef saveEdTerGrSciEn As Single, context As IForecastContext) As Single
        Dim iEdTerSci As Single
        If context.HistoricMode Then
            XYTABL("GDP/Capita (PPP) Versus Tertiary SciEngg Graduation Rate Log (MostRecent)", Amin(50.0F, GDPPCP(R)), iEdTerSci, context)
        Else
            XYTABL("GDP/Capita (PPP) Versus Tertiary SciEngg Graduation Rate Log (MostRecent)", Amin(50.0F, GDPPCP(R)), iEdTerSci, context)
        End If
        iEdTerSci = AMAX(0.0F, iEdTerSci)
        ' Saved through ByRef before the historic return, so the base value is set in either mode.
        If IY = 1 Then
            saveEdTerGrSciEn = EDTERGRATE(R, 3) * EDTERGRSCIEN(R) / 100
        End If
        If context.HistoricMode Then
            Return 0.0F
        End If
        EdTerSciContrib = (saveEdTerGrSciEn - iEdTerSci) * mfpedscien

    End Function
    ''' <summary>
    ''' Damps a productivity factor. The first 0.01 passes in full, and each further band is raised
    ''' to a growing power (1.05, 1.15, 1.25). The bands meet at 0.015 and 0.02, so the curve has no
    ''' jumps. Example: 0.03 gives 0.01 + 0.00384 + 0.00226 + 0.00316 ≈ 0.0193.
    ''' </summary>
    Function MFPContribAdj(FactorC As Single) As Single

        Dim FactorDbA As Single
        FactorDbA = 0

        If FactorC > 0.01 Then
            FactorDbA = 0.01
            If FactorC > 0.015 Then
                FactorDbA = FactorDbA + 0.005 ^ 1.05
                If FactorC > 0.02 Then
                    FactorDbA = FactorDbA + 0.005 ^ 1.15 + (FactorC - 0.02) ^ 1.25
                Else
                    FactorDbA = FactorDbA + (FactorC - 0.015) ^ 1.15
                End If
            Else
                FactorDbA = FactorDbA + (FactorC - 0.01) ^ 1.05
            End If
        Else
            FactorDbA = FactorC
        End If

        ' A negative input first fell through to FactorDbA = FactorC. Here it is recomputed on its
        ' magnitude and negated, so damping is symmetric about zero.
        If FactorC >= 0 Then
        Else
            'NEGATIVE
            FactorC = -FactorC
            If FactorC > 0.01 Then
                FactorDbA = 0.01
                If FactorC > 0.015 Then
                    FactorDbA = FactorDbA + 0.005 ^ 1.05
                    If FactorC > 0.02 Then
                        FactorDbA = FactorDbA + 0.005 ^ 1.15 + (FactorC - 0.02) ^ 1.25
                    Else
                        FactorDbA = FactorDbA + (FactorC - 0.015) ^ 1.15
                    End If
                Else
                    FactorDbA = FactorDbA + (FactorC - 0.01) ^ 1.05
                End If
            Else
                FactorDbA = FactorC
            End If
            FactorDbA = -FactorDbA
        End If

        Return FactorDbA

    End Function
    ''' <summary>
    ''' Returns 0 for the lead region. Below 80% of the lead's income the table value applies. The
    ''' premium then falls linearly to half at 90%, to 0 at 100%, and to -1.5 at twice the lead's
    ''' income and beyond.
    ''' </summary>
    Function PremTechConv(R As Integer, context As IForecastContext) As Single
        Dim TechPremAdj As Single
        Dim PremLeadReg As Single
        Dim GDPPCPL As Single
        Dim PremTechGDP15K As Single
        Dim PremTechGDPLead As Single

        If R = TechLeadRegion Then
            Return (0.0F)
        End If
        ' The 0.1 floor keeps the divisors below above zero.
        GDPPCPL = AMAX(0.1, GDPPCP(TechLeadRegion))
        PremTechGDPLead = GDPPCPL * 0.8
        XYTABL("GDP/Capita (PPP) Versus Technological Premium Medium SSP2 (2015)", GDPPCP(R), TechPremAdj, context)
        XYTABL("GDP/Capita (PPP) Versus Technological Premium Medium SSP2 (2015)", 15, PremTechGDP15K, context)
        ' The taper starts from the table value at 80% of the lead's income, so the premium is
        ' continuous there.
        XYTABL("GDP/Capita (PPP) Versus Technological Premium Medium SSP2 (2015)", PremTechGDPLead, PremLeadReg, context)
        'Levels of technolog effect at low incomes (below $15K)
        If GDPPCP(R) <= 15 Then
            Return TechPremAdj
        ElseIf GDPPCP(R) > 15 AndAlso GDPPCP(R) < 0.8 * GDPPCPL Then
            Return TechPremAdj
        ElseIf GDPPCP(R) >= 0.8 * GDPPCPL AndAlso GDPPCP(R) <= 0.9 * GDPPCPL Then
            ' Example: with the lead at 50, a region at 42.5 gets 0.75 of PremLeadReg, and a
            ' region at 75 gets -1.5 * 25 / 50 = -0.75.
            Return (PremLeadReg - 0.5 * PremLeadReg * (GDPPCP(R) - 0.8 * GDPPCPL) / (0.1 * GDPPCPL))
        ElseIf GDPPCP(R) >= 0.9 * GDPPCPL AndAlso GDPPCP(R) <= GDPPCPL Then
            Return (PremLeadReg * 0.5 - 0.5 * PremLeadReg * (GDPPCP(R) - 0.9 * GDPPCPL) / (0.1 * GDPPCPL))
        ElseIf GDPPCP(R) > GDPPCPL AndAlso GDPPCP(R) <= 2 * GDPPCPL Then
            Return (-1.5 * (GDPPCP(R) - GDPPCPL) / GDPPCPL)
        Else
            Return (-1.5)
        End If


    End Function
    Private Sub IFsCyb(sgdpr1() As Single, iCostChangeFac() As Single, sICTCYBBENTOTCUM() As Single, sICTCYBRISKTOTCUM() As Single, GDPICyb() As Single, ICTGrowthCumCompound() As Single, ICTSurplusCumCompound() As Single, ICTIndexB4Mul() As Single, ByRef iLCybCrimeEspF As Single, _
                        TechLeadRegion As Integer, context As IForecastContext)

        Dim r As Integer
        Dim iTypeLineGraph As String
        Dim iEV, iEVT As Integer
        Dim CybCostAdj1 As Single
        Dim IncomeLevelAdj As Single
        Dim IncomeLevelAdjCYBBENEFIT As Single
        Dim IncomeLevelAdjCONSURP As Single
        Dim idelICTearly As Single
        Dim ICTCYBSECURITYd, idelICTL4, iLCybCrime As Single
        Dim iChya, iChylayp As Single

        '50% Larger benefit differential since avoids administrative overhead); NN value not used; need to update parameter in BSE.
        'Include ICT Operating (or commercialization cost and cost to raise surplus

        For r = 1 To NR
            ' Every region must be filled before the regression, hence a separate loop.
            ICTIndexB4Mul(r) = ICTINDEX(r) / ictindexm(r)
        Next r

        LogRegRun(GDPPCP, ICTIndexB4Mul, iChya, iChylayp)
        For r = 1 To NR
            If IY = 1 Then
                sgdpr1(r) = GDPR(r)
            End If
            ' Expected ICT index at this income, kept at 0.3 or more. Math.Log needs GDPPCP above
            ' zero.
            IncomeLevelAdj = iChya + iChylayp * Math.Log(GDPPCP(r))
            IncomeLevelAdj = Amax(0.3, IncomeLevelAdj)

            ' Falls from 0.3 at zero income to 0.15 at 40 and above. The surplus share falls from
            ' 0.1 to 0.05 the same way.
            IncomeLevelAdjCYBBENEFIT = 0.3 - 0.15 * Amin(1.0F, GDPPCP(r) / 40.0F)
            IncomeLevelAdjCONSURP = 0.1 - 0.05 * Amin(1.0F, GDPPCP(r) / 40.0F)
            'Assume affect of ICT Index on GDP P/C of .3 relative to GDP P/C relationship (x 13% average from .074) 65% benefits ??

            'Major confusion the difference between ictbenefitticm(r) and ictcybbenefitm(r) should be taken account of elsewhere.

            ICTCYBBENEFIT(r) = IncomeLevelAdjCYBBENEFIT * sgdpr1(r) * ictcybbenefitm(r)
            ' Each index point above the expected level adds 10%, and each point below removes
            ' 10%.
            ICTCYBBENEFIT(r) = ICTCYBBENEFIT(r) * (1 + (ICTINDEX(r) - IncomeLevelAdj) / 10.0F)

            'Surplus from increased productivity (due to increased efficiency from ICT removed from B4 Multiplier benefits)
            ICTCONSURPLUS(r) = IncomeLevelAdjCONSURP * sgdpr1(r) * ictconsurplusm(r)
            ICTCONSURPLUS(r) = ICTCONSURPLUS(r) * (1 + (ICTINDEX(r) - IncomeLevelAdj) / 10.0F)


            ' Operating cost arises only below the expected index.
            If ICTINDEX(r) >= IncomeLevelAdj Then
                ICTCYBOPCOST(r) = 0
            Else
                ICTCYBOPCOST(r) = ICTCYBBENEFIT(r) * (IncomeLevelAdj - ICTINDEX(r)) / 10
            End If
            If ICTINDEX(r) < IncomeLevelAdj Then
                ICTCYBOPCOST(r) = ICTCYBOPCOST(r) + ICTCONSURPLUS(r) * (IncomeLevelAdj - ICTINDEX(r)) / 10
            End If
            ICTCYBOPCOST(r) = ICTCYBOPCOST(r) + ictcybopcostadd(r)       'mod 8.23 user input constant adjustment Will adjust model parameters in BSE.
            ICTCYBBENTOT(r) = ICTCYBBENEFIT(r) + ICTCONSURPLUS(r)

            '2) Security Spending Benefit based on ICT 0.15 at ICTIndex 7 and GDP/Capita at 3000(2005 $)
            CybCostAdj1 = Amin(0.4, Math.Log(AMAX(1.01, Amin(10.0F, ICTINDEX(r)))) / 3.65 * (Math.Log(Amin(80000.0F, GDPPCP(r) * 1000)) / 17.805))

            ' CybCostAdj1 hits its 0.4 cap exactly at the clamp limits: ln(10)/3.65 ≈ 0.631 times
            ' ln(80000)/17.805 ≈ 0.634.
            ICTCYBSECSPEND(r) = CybCostAdj1 * ictcybsecspendm(r)
            iTypeLineGraph = "ICT Development Index Versus ICT Cyber Security Index (" + CType(BaseYear, String) + ") Linear"
            iTypeLineGraph = getFunctionNameYrOrMstRct(iTypeLineGraph, BaseYear, context)
            XYTABL(iTypeLineGraph, ICTINDEX(r), ICTCYBSECURITYd, context)
            ' The spending ratio equals ictcybsecspendm, so security moves with its fifth root.
            ICTCYBSECURITY(r) = ICTCYBSECURITYd * (ICTCYBSECSPEND(r) / CybCostAdj1) ^ (1.0 / 5.0) * ictcybsecuritym(r)


            'Secondary Type Approach to Security Level (assume share of ICT Sector Spending on Regulatory Costs?)
            'Assume exponential elasticity of ICTCYBSECURITY to amount spend on Security

            If IY = 1 Then
                ' Fixed in year 1 with a 5.5 floor, so idelICTearly starts at 1 where the ratio
                ' reaches 5.5, and below 1 elsewhere.
                iCostChangeFac(r) = AMAX(5.5, ICTIndex(r) / (ICTCybSecurity(r) + 0.1))
                If r = 1 Then
                    iLCybCrimeEspF = -0.0738 + 0.0605 * ICTIndex(TechLeadRegion)
                End If
            End If
            idelICTearly = ICTIndex(r) / (ICTCybSecurity(r) + 0.1) / iCostChangeFac(r) 'ThreatLevel
            iLCybCrime = -0.0738 + 0.0605 * ICTIndex(r)  'This value taken from Regression of Larsen data (Country dummy variables eliminated).  Note: it is background (not directly controllable)
            idelICTL4 = iLCybCrimeEspF - iLCybCrime  'this is the remaining costs m. (The effect of ICTIndex on l and then cost is adjustment to cost of IT system attack)
            'Include Benefit from increasing GDP in security and balance 1/2 cost back.
            ICTCYBEVTCOST(r) = 0
            For iEV = 1 To 4
                For iEVT = 1 To 3
                    ' Each multiplier scales only the types of its own event.
                    ICTCYBEVTCOST(r) = ICTCYBEVTCOST(r) + ictcybevprob(iEV, iEVT) * ictcybevcost(iEV, iEVT) * ictcybevtcostm(r, iEV)
                Next iEVT
            Next iEV
            ICTCYBEVTCOST(r) = AMAX(0.01, ICTCYBEVTCOST(r) * idelICTearly - idelICTL4)


            ICTCYBRISKTOT(r) = ICTCYBSECSPEND(r) + ICTCYBEVTCOST(r) + ICTCYBOPCOST(r)
            ' GDPICyb stays at year-1 GDP, while risk uses each year's GDP.
            If IY = 1 Then
                sICTCYBBENTOTCUM(r) = 0
                GDPICyb(r) = GDP(r)
                ICTGrowthCumCompound(r) = 1.0F + ICTCYBBENEFIT(r) / 100.0F
                ICTSurplusCumCompound(r) = 1.0F + ICTCONSURPLUS(r) / 100.0F
            Else
                ICTGrowthCumCompound(r) = ICTGrowthCumCompound(r) * (1.0F + ICTCYBBENEFIT(r) / 100)
                ICTSurplusCumCompound(r) = ICTSurplusCumCompound(r) * (1.0F + ICTCONSURPLUS(r) / 100)
            End If
            ' Adds the whole compounded gain each year. Example: two years at 1% give 1.0201,
            ' adding 0.0201 × GDPICyb.
            ICTCYBBENTOTCUM(r) = sICTCYBBENTOTCUM(r) + ((ICTGrowthCumCompound(r) - 1.0F) + (ICTSurplusCumCompound(r) - 1.0F)) * GDPICyb(r)
            ICTCYBRISKTOTCUM(r) = sICTCYBRISKTOTCUM(r) + ICTCYBRISKTOT(r) * GDP(r) / 100
            ICTCYBBENEFITNET(r) = ICTCYBBENTOT(r) - ICTCYBRISKTOT(r)
            ICTCYBBENEFITCUMNET(r) = ICTCYBBENTOTCUM(r) - ICTCYBRISKTOTCUM(r)
            sICTCYBBENTOTCUM(r) = ICTCYBBENTOTCUM(r)
            sICTCYBRISKTOTCUM(r) = ICTCYBRISKTOTCUM(r)
            ' Updated after use, so benefits use the prior smoothed value.
            sgdpr1(r) = 0.8 * sgdpr1(r) + 0.2 * GDPR(r)
        Next r
    End Sub

End Module
