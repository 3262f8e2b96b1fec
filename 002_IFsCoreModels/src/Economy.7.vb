' Splits each region's sector value added into unskilled wage, skilled wage and firm income, then
' derives government revenue, disposable income, savings and retirement stocks, and Gini
' coefficients between regions, within a region and for the combined world distribution, plus
' education and ICT helper terms. All routines read and write module-level arrays indexed by
' region, sector and household type (1 unskilled, 2 skilled, NSkill for the combined total). IY =
' 1 marks the first year: it seeds saved values (sLabWageS, hhfirmsavri, iLABWAGESEXRAT,
' saveEdQual) that later years reuse. ComputeDispInc needs the HHINCEARN and FIRMEARN written by
' ComputeEarnings, and GiniFullNew reads GINIDOM for every region.
Imports IFs.Data

Partial Public Module Economy

    ''' <summary>
    ''' The first year derives sector wages from value added and saves them in sLabWageS; later
    ''' years restore those wages. Both paths then split VADD by wage-bill shares and keep (1 -
    ''' CDALF) of each labor share. The remainder becomes firm earnings, and the averages go to
    ''' LABWAGE.
    ''' </summary>
    Private Sub ComputeEarnings(ByVal R As Integer, ByVal IY As Integer)

        Dim LABSUMi As Single
        Dim VADDHHUW As Single
        Dim VADDHHSW As Single
        Dim TotLAB As Single
        Dim TotSkill As Single
        Dim VADDHHUWT As Single
        Dim VADDHHSWT As Single
        Dim sector As Single
        Dim temp As Single
        Dim adjustPass As Integer

        TotLAB = 0.0
        TotSkill = 0.0
        Dim nsecLocal As Integer = NSec
        Dim secIndex As Integer

        ' Headcount totals across all sectors are used below as divisors for the economy-wide
        ' average wages.
        For secIndex = 1 To nsecLocal
            TotLAB = TotLAB + LABEMPS(R, secIndex, 1) 'compute total unskilled labor
            TotSkill = TotSkill + LABEMPS(R, secIndex, 2) 'compute total skilled labor
        Next

        If IY = 1 Then

            For secIndex = 1 To nsecLocal

                ' Worked example: VADD 100 and alphas 0.4 give LABSUMi 60. An unskilled share of
                ' 30 percent gives 18, and 9 workers give a wage of 2. The 0.0001 floor stops a
                ' sector with no workers from dividing by zero.
                LABSUMi = VADD(R, secIndex) * (1.0! - alphas(R, secIndex)) 'compute total value to be divided between labor & firms
                LABWAGES(R, secIndex, 1) = LABSUMi * LABWAGESSHRSKL(R, secIndex, 1) / 100.0! / AMAX(0.0001, LABEMPS(R, secIndex, 1))
                LABWAGES(R, secIndex, 2) = LABSUMi * LABWAGESSHRSKL(R, secIndex, 2) / 100.0! / AMAX(0.0001, LABEMPS(R, secIndex, 2))

            Next

            'bound unskilled wages
            LABWAGES(R, 1, 1) = CSng(Amin(0.5 * LABWAGES(R, 5, 1), Amin(0.5 * LABWAGES(R, 4, 1), LABWAGES(R, 1, 1))))
            ' The skilled wage in sector 1 is capped more loosely than the unskilled one on the
            ' previous line: at half the sector 5 wage and at 0.9 times the sector 4 wage. Both
            ' caps read wages that the loop above has just set.
            LABWAGES(R, 1, 2) = CSng(Amin(0.5 * LABWAGES(R, 5, 2), Amin(0.9 * LABWAGES(R, 4, 2), LABWAGES(R, 1, 2))))

            ' Every sector's skilled wage is kept at least 1.2 times its unskilled wage.
            For secIndex = 1 To nsecLocal
                LABWAGES(R, secIndex, 2) = AMAX(1.2 * LABWAGES(R, secIndex, 1), LABWAGES(R, secIndex, 2))
            Next

            ' This loop runs at most 30 passes. Each pass rescales the wage bills to value added
            ' and measures the skilled to unskilled average-wage ratio. It stops at label 10 once
            ' the ratio exceeds 1.2, and otherwise raises all skilled wages by 5 percent. If 30
            ' passes never reach 1.2, control still falls through to label 10 with the last wages.
            For adjustPass = 0 To 29
                VADDHHUWT = 0.0
                VADDHHSWT = 0.0

                For secIndex = 1 To nsecLocal
                    VADDHHU(R, secIndex) = LABWAGES(R, secIndex, 1) * LABEMPS(R, secIndex, 1)
                    VADDHHS(R, secIndex) = LABWAGES(R, secIndex, 2) * LABEMPS(R, secIndex, 2)
                    sector = VADDHHU(R, secIndex) + VADDHHS(R, secIndex)
                    ' The wage bills are scaled so the two labor shares add up to VADD. Example:
                    ' bills of 30 and 10 with VADD 80 become 60 and 20. The 0.001 floor covers
                    ' sectors with no wage bill.
                    VADDHHU(R, secIndex) = (VADDHHU(R, secIndex) * VADD(R, secIndex)) / AMAX(0.001, sector)
                    VADDHHS(R, secIndex) = (VADDHHS(R, secIndex) * VADD(R, secIndex)) / AMAX(0.001, sector)
                    VADDHHUWT = VADDHHUWT + VADDHHU(R, secIndex)
                    VADDHHSWT = VADDHHSWT + VADDHHS(R, secIndex)
                Next

                LABWAGE(R, 1) = VADDHHUWT / TotLAB
                LABWAGE(R, 2) = VADDHHSWT / TotSkill

                ' Leaving the loop here skips the 5 percent raise, so the saved wages are the
                ' first set that passed the ratio test.
                If (LABWAGE(R, 2) / LABWAGE(R, 1)) > 1.2 Then GoTo 10

                For secIndex = 1 To nsecLocal
                    ' The raise compounds from pass to pass, but the rescaling above keeps each
                    ' sector's total at VADD. So the raise only moves the split toward skilled
                    ' labor.
                    LABWAGES(R, secIndex, 2) = CSng(LABWAGES(R, secIndex, 2) * 1.05)
                Next

            Next

10:         For secIndex = 1 To nsecLocal
                'save initial custom earnings
                sLabWageS(R, secIndex, 1) = LABWAGES(R, secIndex, 1)
                sLabWageS(R, secIndex, 2) = LABWAGES(R, secIndex, 2)
            Next

        Else

            ' Later years reuse the wages saved in the first year. Only the employment and
            ' value-added figures change the result.
            For secIndex = 1 To nsecLocal
                'dynamic custom earnings
                LABWAGES(R, secIndex, 2) = sLabWageS(R, secIndex, 2)
                LABWAGES(R, secIndex, 1) = sLabWageS(R, secIndex, 1)
            Next

            HHINCEARN(R, 1) = 0.0!
            HHINCEARN(R, 2) = 0.0!

            ' Each sector's VADD is divided in proportion to its two wage bills, so VADDHHU +
            ' VADDHHS equals VADD before the CDALF step.
            For secIndex = 1 To nsecLocal
                VADDHHU(R, secIndex) = LABWAGES(R, secIndex, 1) * LABEMPS(R, secIndex, 1)
                VADDHHS(R, secIndex) = LABWAGES(R, secIndex, 2) * LABEMPS(R, secIndex, 2)
                sector = VADDHHU(R, secIndex) + VADDHHS(R, secIndex)
                If (gdprext(R) > -70.0!) Then
                    VADDHHU(R, secIndex) = (VADDHHU(R, secIndex) / AMAX(0.001, sector)) * VADD(R, secIndex)
                    VADDHHS(R, secIndex) = (VADDHHS(R, secIndex) / AMAX(0.001, sector)) * VADD(R, secIndex)
                Else
                    VADDHHU(R, secIndex) = (VADDHHU(R, secIndex) / AMAX(0.001, sector)) * VADD(R, secIndex)
                    VADDHHS(R, secIndex) = (VADDHHS(R, secIndex) / AMAX(0.001, sector)) * VADD(R, secIndex)
                End If
            Next

            For secIndex = 1 To nsecLocal
                sLabWageS(R, secIndex, 1) = LABWAGES(R, secIndex, 1)
                sLabWageS(R, secIndex, 2) = LABWAGES(R, secIndex, 2)
            Next

        End If

        ' Both paths join here. Example: U 60, S 20, VADD 80 and CDALF 0.25 give U 45, S 15 and
        ' VADDF 20. The removed fraction is what firms keep.
        HHINCEARN(R, 1) = 0.0!
        HHINCEARN(R, 2) = 0.0!
        FIRMEARN(R) = 0.0#

        For secIndex = 1 To nsecLocal
            VADDHHU(R, secIndex) = VADDHHU(R, secIndex) * (1.0! - CDALF(R))
            HHINCEARN(R, 1) = HHINCEARN(R, 1) + VADDHHU(R, secIndex)
            VADDHHS(R, secIndex) = VADDHHS(R, secIndex) * (1.0! - CDALF(R))
            HHINCEARN(R, 2) = HHINCEARN(R, 2) + VADDHHS(R, secIndex)
            VADDF(R, secIndex) = VADD(R, secIndex) - VADDHHU(R, secIndex) - VADDHHS(R, secIndex) 'firm earnings excludes capital depreciation
            FIRMEARN(R) = FIRMEARN(R) + VADDF(R, secIndex)
        Next

        ' Type averages divide by headcount. The NSkill slot holds the combined average over all
        ' workers, with a 0.0001 floor on the combined headcount.
        LABWAGE(R, 1) = HHINCEARN(R, 1) / TotLAB
        LABWAGE(R, 2) = HHINCEARN(R, 2) / TotSkill
        LABWAGE(R, NSkill) = (HHINCEARN(R, 1) + HHINCEARN(R, 2)) / AMAX(0.0001, TotLAB + TotSkill)

        ' The first year stores the current ratio as the base. Later years set it to that base
        ' times the labwagesexratm multiplier.
        If IY = 1 Then
            iLABWAGESEXRAT(R) = LABWAGESEXRAT(R)
        Else
            LABWAGESEXRAT(R) = iLABWAGESEXRAT(R) * labwagesexratm(R)
        End If

    End Sub

    ''' <summary>
    ''' Revenue is built up in stages: household, firm and indirect taxes, social security, then
    ''' tariffs from every sector. Aid is added only when positive, followed by the XWBLNFIN and
    ''' XIMFCRFIN inflows less the matching outflows.
    ''' </summary>
    Private Sub AggrRev(ByVal R As Integer)

        Dim secIndex As Integer

        SSWELTAX(R) = HHGOVSS(R, 1) + HHGOVSS(R, 2) + FIRMGOVSS(R)
        GOVREV(R) = HHTAX(R, 1) + HHTAX(R, 2) + FIRMTAX(R) + INDIRECTTAX(R) + SSWELTAX(R)

        For secIndex = 1 To NSec
            GOVREV(R) = GOVREV(R) + SMTariffRev(R, secIndex)
        Next

        ' TAXRA and GOVREVDOM are taken before aid and the loan and credit flows are added, so
        ' they cover domestic revenue only.
        TAXRA(R) = GOVREV(R) / AMAX(0.0001, GDPPOTRPA(R))
        GOVREVDOM(R) = GOVREV(R)
        If (AID(R) > 0) Then GOVREV(R) = GOVREV(R) + AID(R)

        GOVREV(R) = GOVREV(R) + XWBLNFIN(R) + XIMFCRFIN(R) - XWBLNFOUT(R) - XIMFCRFOUT(R)

    End Sub

    ''' <summary>
    ''' Each household type's disposable income is earnings plus pensions, welfare and HHDIVINT,
    ''' minus its direct tax and social security. It also bears indirect tax in proportion to its
    ''' share of total earnings. Example: earnings 40, 40 and firm 20 with INDIRECTTAX 10 charge 4,
    ''' 4 and 2. Remittances are split by ShrUnskilledPop, and firms pay out HHDIVINT to both types.
    ''' </summary>
    Private Sub ComputeDispInc(ByVal R As Integer, ByVal ShrUnskilledPop As Single)

        HHINCDIS(R, 1) = HHINCEARN(R, 1) + GOVHHTRNPEN(R, 1) + GOVHHTRNWEL(R, 1) + HHDIVINT(R, 1) - HHTAX(R, 1) - HHGOVSS(R, 1) - INDIRECTTAX(R) * (HHINCEARN(R, 1) / (FIRMEARN(R) + HHINCEARN(R, 1) + HHINCEARN(R, 2)))
        HHINCDIS(R, 2) = HHINCEARN(R, 2) + GOVHHTRNPEN(R, 2) + GOVHHTRNWEL(R, 2) + HHDIVINT(R, 2) - HHTAX(R, 2) - HHGOVSS(R, 2) - INDIRECTTAX(R) * (HHINCEARN(R, 2) / (FIRMEARN(R) + HHINCEARN(R, 1) + HHINCEARN(R, 2)))
        HHINCDIS(R, 1) = HHINCDIS(R, 1) + XWORKREMIT(R) * ShrUnskilledPop
        HHINCDIS(R, 2) = HHINCDIS(R, 2) + XWORKREMIT(R) * (1.0! - ShrUnskilledPop)
        FIRMINCDIS(R) = FIRMEARN(R) - FIRMTAX(R) - FIRMGOVSS(R) - HHDIVINT(R, 1) - HHDIVINT(R, 2) - INDIRECTTAX(R) * (FIRMEARN(R) / (FIRMEARN(R) + HHINCEARN(R, 1) + HHINCEARN(R, 2)))

    End Sub

    ''' <summary>
    ''' Computes GINI from one income and one population value per region. Regions are ordered by
    ''' income per head, and the area between the equality line and the Lorenz curve is accumulated.
    ''' GINI is then twice that area.
    ''' </summary>
    Public Sub GiniCalc(ByVal GiniMatrix() As Single, ByVal PopMatrix() As Single)
        Dim IDouble(NR) As Single
        Dim IBox(NR) As Integer
        Dim CumPop(NR) As Single
        Dim CumGini(NR) As Single

        Dim ThisGini As Single
        Dim ThisPop As Single
        Dim SumGini As Single
        Dim SumPop As Single

        Dim r As Integer

        Dim TempGini As Single
        Dim RegionGiniVal As Single
        Dim RegionOrder As Integer
        Dim LowestGini As Single
        Dim ChangeRegion As Single

        Dim jj As Integer

        Dim R1 As Integer
        Dim R2 As Integer
        Dim LastBox As Integer
        Dim GRegion As Integer

        Dim HiD As Single
        Dim LoD As Single
        Dim LoG As Single
        Dim HiPop As Single
        Dim HiGini As Single
        Dim cumgininew As Single

        ' LowestGini is raised to the largest per-head ratio in the loop below. That largest value
        ' starts each minimum search, and its doubled value pushes already-picked regions out of
        ' later searches.
        LowestGini = GiniMatrix(1) / PopMatrix(1)


        SumGini = 0.0

        SumPop = 0.0

        For r = 1 To NR
            IDouble(r) = GiniMatrix(r) / PopMatrix(r)
            If IDouble(r) > LowestGini Then LowestGini = IDouble(r)
            SumGini = SumGini + GiniMatrix(r)
            SumPop = SumPop + PopMatrix(r)
        Next

        For jj = 1 To NR

            TempGini = LowestGini

            For r = 1 To NR
                ' Because the test uses <=, ties go to the highest-numbered region with the
                ' minimum ratio.
                If IDouble(r) <= TempGini Then
                    TempGini = IDouble(r)
                    RegionOrder = r
                End If
            Next

            ' IBox lists regions from lowest to highest income per head.
            IBox(jj) = RegionOrder
            'reziro out sequentially lowest gini
            IDouble(RegionOrder) = CSng(Math.Abs(LowestGini * 2.0))

        Next


        R1 = IBox(1)
        ' The first region forms a triangle: 0.5 p squared under the equality line and 0.5 p g
        ' under the Lorenz curve. HiD holds the gap between them.
        HiPop = (0.5 * Math.Pow((PopMatrix(R1) / SumPop), 2.0))
        HiGini = 0.5 * PopMatrix(R1) / SumPop * GiniMatrix(R1) / SumGini
        HiD = HiPop - HiGini
        LoG = PopMatrix(R1)
        LoD = GiniMatrix(R1)

        CumPop(1) = PopMatrix(R1) / SumPop
        CumGini(1) = GiniMatrix(R1) / SumGini

        ' Each step adds a trapezoid slice to the Lorenz area: cumgininew is the rectangle p_i
        ' times the earlier cumulative income share, and ChangeRegion is the triangle 0.5 p_i g_i.
        ' RegionGiniVal is the growth of the gap, so HiD always equals HiPop minus HiGini.
        For GRegion = 2 To NR

            LastBox = IBox(GRegion - 1)
            R2 = IBox(GRegion)

            ThisPop = LoG
            ThisGini = LoD

            LoG = LoG + PopMatrix(R2)
            LoD = LoD + GiniMatrix(R2)

            HiPop = (0.5 * Math.Pow((LoG / SumPop), 2.0))

            cumgininew = (PopMatrix(R2) / SumPop) * (ThisGini / SumGini)

            ChangeRegion = (0.5 * (PopMatrix(R2) / SumPop)) * (LoD / SumGini - ThisGini / SumGini)

            RegionGiniVal = HiPop - HiGini - HiD - cumgininew - ChangeRegion

            HiGini = HiGini + cumgininew + ChangeRegion

            HiD = HiD + RegionGiniVal

            CumPop(GRegion) = CumPop(GRegion - 1) + PopMatrix(R2) / SumPop
            CumGini(GRegion) = CumGini(GRegion - 1) + GiniMatrix(R2) / SumGini

        Next

        ' Worked example: two regions with 1 person each and incomes 1 and 3. The first step gives
        ' HiD 0.0625. The second gives HiPop 0.5 and HiGini 0.375, so HiD is 0.125 and GINI is
        ' 0.25.
        GINI = HiD / 0.5

    End Sub

    ''' <summary>
    ''' Applies the same Lorenz-area method across the household types of region R. The function
    ''' overwrites the passed arrays, which callers see because arrays are references even when
    ''' passed ByVal. Population shares are taken against POP(R), not against the sum of the type
    ''' populations.
    ''' </summary>
    Public Sub GiniDomCalcFunc(ByVal GiniMatrix() As Single, ByVal PopMatrix() As Single, ByVal R As Integer)
        Dim IDouble(NHHTypes) As Single
        Dim IBox(NHHTypes) As Integer
        Dim CumPop(NHHTypes) As Single
        Dim CumGini(NHHTypes) As Single

        Dim ThisGini As Single
        Dim ThisPop As Single
        Dim SumGini As Single
        Dim SumPop As Single

        Dim i As Integer

        Dim TempGini As Single
        Dim RegionGiniVal As Single
        Dim RegionOrder As Integer
        Dim LowestGini As Single
        Dim ChangeRegion As Single

        Dim jj As Integer

        Dim R1 As Integer
        Dim R2 As Integer
        Dim LastBox As Integer
        Dim GRegion As Integer

        Dim HiD As Single
        Dim LoD As Single
        Dim LoG As Single
        Dim HiPop As Single
        Dim HiGini As Single
        Dim cumgininew As Single


        For jj = 1 To NHHTypes
            ' The 0.001 floors keep the per-head ratios finite and give each type a positive
            ' income.
            GiniMatrix(jj) = AMAX(0.001, HHINCDIS(R, jj))
            PopMatrix(jj) = AMAX(0.001, HHPOP(R, jj))
        Next

        LowestGini = GiniMatrix(1) / PopMatrix(1)
        SumGini = 0.0

        For i = 1 To NHHTypes
            IDouble(i) = GiniMatrix(i) / PopMatrix(i)
            If IDouble(i) > LowestGini Then LowestGini = IDouble(i)
            SumGini = SumGini + GiniMatrix(i)

        Next


        For jj = 1 To NHHTypes

            TempGini = LowestGini

            For i = 1 To NHHTypes
                If (IDouble(i) <= TempGini) Then
                    TempGini = IDouble(i)
                    RegionOrder = i
                End If
            Next

            IBox(jj) = RegionOrder
            'reziro out sequentially lowest gini
            IDouble(RegionOrder) = CSng(Math.Abs(LowestGini * 2.0))

        Next


        R1 = IBox(1)
        HiPop = (0.5 * Math.Pow((PopMatrix(R1) / POP(R)), 2))
        HiGini = 0.5 * PopMatrix(R1) / POP(R) * GiniMatrix(R1) / SumGini
        HiD = HiPop - HiGini
        LoG = PopMatrix(R1)
        LoD = GiniMatrix(R1)

        CumPop(1) = PopMatrix(R1) / POP(R)
        CumGini(1) = GiniMatrix(R1) / SumGini

        For GRegion = 2 To NHHTypes

            LastBox = IBox(GRegion - 1)
            R2 = IBox(GRegion)

            ThisPop = LoG
            ThisGini = LoD

            LoG = LoG + PopMatrix(R2)
            LoD = LoD + GiniMatrix(R2)

            HiPop = (0.5 * Math.Pow((LoG / POP(R)), 2))

            cumgininew = (PopMatrix(R2) / POP(R)) * (ThisGini / SumGini)

            ChangeRegion = (0.5 * (PopMatrix(R2) / POP(R))) * (LoD / SumGini - ThisGini / SumGini)

            RegionGiniVal = HiPop - HiGini - HiD - cumgininew - ChangeRegion

            HiGini = HiGini + cumgininew + ChangeRegion

            HiD = HiD + RegionGiniVal

            CumPop(GRegion) = CumPop(GRegion - 1) + PopMatrix(R2) / POP(R)
            CumGini(GRegion) = CumGini(GRegion - 1) + GiniMatrix(R2) / SumGini
        Next
        ' The result is stored in GiniDomCalc, clamped between 0.001 and 0.8.
        GiniDomCalc = CSng(AMAX(0.001, Amin(0.8, HiD / 0.5)))

    End Sub

    'This function computes age (working) savings corresponding to LE and ReitrY from new disc rt
    Private Function SavingsAtWorkingAge(ByRef LE As Single, ByVal RetireAge As Single, ByVal workageentry As Single, ByVal DiscountRt As Single) As Single

        Dim RetirementNeedPeriods As Single
        Dim WorkingAgePeriods As Single
        Dim WorkingAgeSavings As Single

        ' Worked example: LE 80, retirement at 65 and entry at 15 give 15 retirement periods and
        ' 40 working periods, since 10 years are deducted. If either count is zero or less, the
        ' result is 0.
        RetirementNeedPeriods = LE - RetireAge
        WorkingAgePeriods = RetireAge - workageentry - 10.0!

        If WorkingAgePeriods <= 0.0 Then GoTo 50
        If RetirementNeedPeriods <= 0.0 Then GoTo 50

        If DiscountRt = 0.0 Then
            ' With no discounting the result is the plain ratio times 100. In the example above
            ' that is 100 × 15 / 40 = 37.5.
            WorkingAgeSavings = 100.0 * RetirementNeedPeriods / WorkingAgePeriods

        Else
            ' The result is the annuity value of the retirement periods divided by the
            ' accumulation factor of the working periods, times 100. At 5 percent the example
            ' gives about 100 × 0.519 / 6.04, or roughly 8.6.
            WorkingAgeSavings = 100.0 * (1.0! - (1.0! + DiscountRt / 100.0!) ^ (-1.0! * RetirementNeedPeriods)) / ((1.0! + DiscountRt / 100.0!) ^ WorkingAgePeriods - 1.0)
        End If

        SavingsAtWorkingAge = WorkingAgeSavings
        Exit Function

50:     SavingsAtWorkingAge = 0.0

    End Function

    ' --- This function computes income variables by type (total, dom consumers, per cap etc) from type ----
    Private Sub ComputeHHTypeTot(ByVal R As Integer)

        ' The NSkill slot holds the sum of the unskilled and skilled values for each income item.
        HHDIVINT(R, NSkill) = HHDIVINT(R, 2) + HHDIVINT(R, 1)
        HHTAX(R, NSkill) = HHTAX(R, 2) + HHTAX(R, 1)
        HHGOVSS(R, NSkill) = HHGOVSS(R, 2) + HHGOVSS(R, 1)
        GOVHHTRNPEN(R, NSkill) = GOVHHTRNPEN(R, 2) + GOVHHTRNPEN(R, 1)
        GOVHHTRNWEL(R, NSkill) = GOVHHTRNWEL(R, 2) + GOVHHTRNWEL(R, 1)
        HHINCEARN(R, NSkill) = HHINCEARN(R, 2) + HHINCEARN(R, 1)
        HHINCDIS(R, NSkill) = HHINCDIS(R, 2) + HHINCDIS(R, 1)
        HHPOP(R, NSkill) = HHPOP(R, 2) + HHPOP(R, 1)
        HHINCPC(R, NSkill) = HHINCEARN(R, NSkill) / AMAX(0.001, HHPOP(R, NSkill))
        HHINCDISPC(R, NSkill) = HHINCDIS(R, NSkill) / AMAX(0.001, HHPOP(R, NSkill))
        ' The tax rate is a percentage of earnings. Only the per-capita lines above floor their
        ' divisor.
        HHTAXR(R, NSkill) = 100.0 * (HHTAX(R, NSkill) / HHINCEARN(R, NSkill))

    End Sub


    ' -------Savings and Investment -- Note: HH, Firm and Govt saving demands are computed in prior subprogram --------
    Sub ifsECOSAMAllYears(context As IForecastContext)

        Dim hhfirmsav As Single
        Dim hhfirmsavDiff As Single
        Dim HHFirmSAVDiffDiff As Single
        Dim mulsavdiff As Single
        Dim Sretireneed As Single
        Dim HHSAVNEED As Single

        Dim erat As Single
        Dim regionIndex As Integer
        Dim hhType As Integer

        For R = 1 To NR

            ' Household saving is disposable income minus consumption for each type. Firm saving
            ' is all of firm disposable income.
            HHSAV(R, 1) = HHINCDIS(R, 1) - consumhh(R, 1)
            HHSAV(R, 2) = HHINCDIS(R, 2) - consumhh(R, 2)
            HHSAV(R, NSkill) = HHSAV(R, 1) + HHSAV(R, 2)

            FIRMSAV(R) = FIRMINCDIS(R)

            ' The first-year rate is stored in hhfirmsavri as a percentage of GDPPOT. Later years
            ' measure against GDPPOTRPA instead.
            If IY = 1 Then
                hhfirmsavri(R) = ((HHSAV(R, 1) + HHSAV(R, 2) + FIRMSAV(R)) / GDPPOT(R)) * 100.0
                hhfirmsav = hhfirmsavri(R)
            Else
                hhfirmsav = ((HHSAV(R, 1) + HHSAV(R, 2) + FIRMSAV(R)) / GDPPOTRPA(R)) * 100.0
            End If

            ' The gap is taken against ConvergeOverTime of the first-year rate. Its change from
            ' last year uses SHHFIRMSAVDiff, which is then overwritten. Both values go to ADJSTR,
            ' and its output is stored in mulcon.
            Dim ConvergedVal As Single = ConvergeOverTime(hhfirmsavri(R), 30, 80)
            hhfirmsavDiff = hhfirmsav - ConvergedVal 'diff is additional sav if positive
            HHFirmSAVDiffDiff = hhfirmsavDiff - SHHFIRMSAVDiff(R)
            SHHFIRMSAVDiff(R) = hhfirmsavDiff
            ADJSTR(100.0!, hhfirmsavDiff, HHFirmSAVDiffDiff, 0.05!, 0.1!, mulsavdiff)
            mulcon(R) = mulsavdiff

            ' In the first year only the saving-rate terms are computed. The retirement stock
            ' steps start from the second year.
            If IY <= 1 Then GoTo NextRegion

            ' These values are multiplied in place by C(R) each year, so the factors compound over
            ' the years.
            CPREWORK(R) = CPREWORK(R) * C(R)
            CWORKING(R) = CWORKING(R) * C(R)
            CRETIRE(R) = CRETIRE(R) * C(R)
            SCRETIRE(R) = CRETIRE(R)
            SHHRETIRENEED(R) = HHRETIRENEED(R)
            ' Savings drawn down are retiree consumption above government pensions, floored at
            ' zero. The retirement need is treated the same way.
            HHSAVUSE(R) = AMAX((CRETIRE(R) - GOVHHPENT(R)), 0.0!)
            Sretireneed = AMAX((HHRETIRENEED(R) - GOVHHPENT(R)), 0.0!)

            If POPRETIRED(R) > 0.0 Then
                HHSAVUSEPC(R) = HHSAVUSE(R) / POPRETIRED(R)
            Else
                HHSAVUSEPC(R) = 0.0
            End If

            ' The needed stock is valued as a perpetuity: annual need divided by the rate, with
            ' the rate floored at 1 percent. Example: a need of 5 at 4 percent requires 125.
            HHSAVNEED = Sretireneed / AMAX(0.01, savingsdiscountrt(R) / 100.0!)
            HHSAVNEEDSTOCK(R) = HHSAVNEED

            'This is the private savings stock, which changes with savings demand, but also earns interest
            HHSAVSTOCK(R) = (SHHSAVSTOCK(R) * (1.0! + (savingsdiscountrt(R) / 100.0!))) + HHSAV(R, 1) + HHSAV(R, 2) - HHSAVUSE(R)
            ' Example: a stock of 100 at 5 percent, plus 10 saved, minus 4 used, gives 111. That
            ' value carries into next year through SHHSAVSTOCK.
            SHHSAVSTOCK(R) = HHSAVSTOCK(R)

            ' Last year's surplus is copied to SavSHHSavSurStock before SHHSavSurStock takes this
            ' year's value.
            HHSAVSURSTOCK(R) = HHSAVSTOCK(R) - HHSAVNEEDSTOCK(R)
            SavSHHSavSurStock(R) = SHHSavSurStock(R)
            SHHSavSurStock(R) = HHSAVSURSTOCK(R)

NextRegion:     'Next Region

        Next

        ' The GINI between regions uses GDP as income and POP as population.
        For regionIndex = 1 To NR
            GiniMatrix(regionIndex) = GDP(regionIndex)
            PopMatrix(regionIndex) = POP(regionIndex)
        Next

        GiniCalc(GiniMatrix, PopMatrix)

        ' The household data are packed into flat arrays at NR × (hhType - 1) + region. Example:
        ' NR 10, type 2 and region 3 go to slot 13.
        For hhType = 1 To NHHTypes

            For regionIndex = 1 To NR
                GiniMatrix(NR * (hhType - 1) + regionIndex) = HHINCDIS(regionIndex, hhType)
                PopMatrix(NR * (hhType - 1) + regionIndex) = HHPOP(regionIndex, hhType)
            Next

        Next

        GiniFullNew()

    End Sub

    ''' <summary>
    ''' Models each region as a lognormal income distribution with sigma = sqrt 2 × Φ⁻¹((GINIDOM +
    ''' 1) / 2) and a mean of GDPPCP × 1000. Population and income CDFs are summed over fixed bins,
    ''' and GINIFULL comes from the trapezoid Lorenz formula.
    ''' </summary>
    Sub GiniFullNew()

        Dim GiniCDF_0(NR) As Single
        Dim GiniCDF_1(NR) As Single
        Dim totpop As Single
        Dim LogNormalMu(NR) As Single
        Dim LogNormalSigma(NR) As Single
        Dim totgdp As Single
        Dim maxpcgdp As Single
        Dim CDF_0 As Single
        Dim CDF_1 As Single
        Dim CDF_X As Single
        Dim x As Single
        Dim r As Integer
        Dim upperbound As Single
        Dim incr As Single
        Dim numberofbins As Integer
        Dim GiniOverallEconPop() As Single
        Dim EconPop() As Single

        totpop = 0.0
        totgdp = 0.0
        maxpcgdp = 0.0
        Dim bin As Integer
        Dim R2013 As Single
        Dim R2014 As Single
        Dim G2013 As Single
        Dim G2014 As Single
        Dim RGDPPC As Single

        For r = 1 To NR
            totpop = totpop + POP(r)
            totgdp = totgdp + (GDPPCP(r) * POP(r))
            If GDPPCP(r) > maxpcgdp Then maxpcgdp = GDPPCP(r)
        Next

        numberofbins = 200
        ' Despite its name, upperbound is the width of one bin. The 200 bins reach 4 times the
        ' highest regional mean. Example: a maximum of 50 gives a width of 1000.
        upperbound = (4.0! * maxpcgdp * 1000.0!) / 200.0!
        ReDim GiniOverallEconPop(numberofbins)
        ReDim EconPop(numberofbins)

        For r = 1 To NR
            GiniCDF_0(r) = 0.0
            GiniCDF_1(r) = 0.0
        Next

        For r = 1 To NR
            RGDPPC = GINIDOM(r)
            R2014 = GDPPCP(r)

            ' Worked example: a domestic Gini of 0.4 gives Φ⁻¹(0.7) ≈ 0.524, so sigma ≈ 0.742. A
            ' mean of 10 then gives mu ≈ ln 10000 - 0.275 ≈ 8.935.
            LogNormalSigma(r) = CSng(Math.Sqrt(2.0) * Commons.CalcNormalInverse((RGDPPC + 1.0!) / 2.0!, 0.0, 1.0))
            LogNormalMu(r) = CSng(Math.Log(R2014 * 1000.0!) - 0.5 * LogNormalSigma(r) ^ 2.0)

        Next

        For bin = 1 To numberofbins

            EconPop(bin) = 0.0
            GiniOverallEconPop(bin) = 0.0

            For r = 1 To NR
                x = bin * upperbound

                ' Once a region's population CDF passes 0.999, both of its CDFs are frozen. Later
                ' bins reuse the stored values instead of evaluating the distribution again.
                If GiniCDF_0(r) > 0.0 Then
                    CDF_0 = GiniCDF_0(r)
                    CDF_1 = GiniCDF_1(r)
                Else
                    CDF_0 = CalcLogNormalCDF(x, LogNormalMu(r), LogNormalSigma(r)).GetValueOrDefault()
                    ' The income-share CDF is a lognormal with mu raised by sigma squared. A
                    ' missing result from CalcLogNormalCDF counts as 0.
                    CDF_1 = CalcLogNormalCDF(x, CSng(LogNormalMu(r) + LogNormalSigma(r) ^ 2.0), LogNormalSigma(r)).GetValueOrDefault()
                    If CDF_0 > 0.999 Then
                        GiniCDF_0(r) = CDF_0
                        GiniCDF_1(r) = CDF_1
                    End If
                End If

                ' Population CDFs are weighted by population share, and income CDFs by share of
                ' total GDP.
                EconPop(bin) = EconPop(bin) + CDF_0 * (POP(r) / totpop)
                GiniOverallEconPop(bin) = GiniOverallEconPop(bin) + CDF_1 * ((GDPPCP(r) * POP(r)) / totgdp)
            Next

            ' Bins after the stop stay zero from ReDim, so their terms add nothing to A or B.
            If EconPop(bin) > 0.999 Then Exit For
        Next

        Dim A As Single
        Dim B As Single
        A = 0.0
        B = 0.0

        For bin = 1 To numberofbins - 1
            A = A + GiniOverallEconPop(bin + 1) * EconPop(bin)
        Next

        For bin = 1 To numberofbins - 1
            B = B + GiniOverallEconPop(bin) * EconPop(bin + 1)
        Next

        ' The Gini is the sum over bins of L(i+1) × P(i) - L(i) × P(i+1), the trapezoid form of
        ' the Lorenz area.
        GINIFULL = A - B

    End Sub


    ''' <summary>
    ''' Rescales inputMatrix to 0 to 100 using the minimum and maximum of inputMatrixOrig, so values
    ''' outside that range land outside 0 to 100. Example: range 2 to 12 maps 7 to 50. A flat range
    ''' divides by 0.001.
    ''' </summary>
    Sub ScaleMeOrig(ByRef inputMatrix() As Single, ByRef inputMatrixOrig() As Single)

        Dim minV As Single
        Dim maxV As Single
        Dim r As Integer

        maxV = inputMatrixOrig(1)
        minV = inputMatrixOrig(1)

        For r = 2 To NR
            If inputMatrixOrig(r) > maxV Then maxV = inputMatrixOrig(r)
            If inputMatrixOrig(r) < minV Then minV = inputMatrixOrig(r)
        Next

        For r = 1 To NR
            inputMatrix(r) = ((inputMatrix(r) - minV) / AMAX(0.001, maxV - minV)) * 100.0
        Next

    End Sub

    ' This function computes education quality contribution to GDP growth from Voc ed progress 
    Private Function VocContrib(ByVal R As Integer, ByRef esecLowrVoc As Single, ByRef esecUpprVoc As Single, ByRef sSecLowrVoc As Single, ByRef sSecUpprVoc As Single, ByRef sVocContrib As Single) As Single

        Dim dSecLowrVoc As Single
        Dim dSecUpprVoc As Single
        Dim VocContribMu As Single
        Dim _VocContrib As Single

        ' The 0.9 weights make each new value move only 10 percent toward its target each year.
        VocContribMu = 0.9
        dSecLowrVoc = 0.9
        dSecUpprVoc = 0.9

        If IY = 1 Then
            ' The first year seeds both the smoothed and the saved enrolments from column 3, so
            ' the effect starts at zero. Later years move esec 10 percent toward the caller's
            ' saved values, e.g. 50 toward 60 gives 51.
            esecLowrVoc = EDSECLOWRVOC(R, 3)
            esecUpprVoc = EDSECUPPRVOC(R, 3)
            sSecLowrVoc = EDSECLOWRVOC(R, 3)
            sSecUpprVoc = EDSECUPPRVOC(R, 3)
            sVocContrib = 0
        Else
            esecLowrVoc = dSecLowrVoc * esecLowrVoc + (1.0! - dSecLowrVoc) * sSecLowrVoc
            esecUpprVoc = dSecUpprVoc * esecUpprVoc + (1.0! - dSecUpprVoc) * sSecUpprVoc
        End If

        Dim vocEffLowr As Single
        Dim vocEffUppr As Single
        vocEffLowr = (sSecLowrVoc - esecLowrVoc) * mfpedvoc
        vocEffUppr = (sSecUpprVoc - esecUpprVoc) * mfpedvoc

        ' The contribution is smoothed as well: 90 percent of last year's value plus 10 percent of
        ' the average of the lower and upper effects. The result is written back through
        ' sVocContrib.
        _VocContrib = VocContribMu * sVocContrib + (1.0! - VocContribMu) * (vocEffLowr + vocEffUppr) / 2.0

        sVocContrib = _VocContrib
        Return _VocContrib

    End Function

    ' This function computes education quality contribution to GDP growth from literacy rate 
    Private Function EdQualContrib(ByVal R As Integer, ByRef saveEdQual As Single, ByVal context As IForecastContext) As Single

        Dim EdQual As Single
        Dim _EdQualContrib As Single

        EdQual = 0.0

        XYTABL("GDP/Capita (PPP 2011) Versus Quality of Educ at 15+ (2015) Log", sGDPPCP(R), EdQual, context)

        ' The value XYTABL leaves in EdQual for sGDPPCP(R) is floored at zero before use.
        EdQual = AMAX(0.0!, EdQual)

        If IY = 1 Then
            saveEdQual = EDQUALAG15(R, 3)
        End If

        If context.HistoricMode Then
            _EdQualContrib = 0.0
        Else
            ' The contribution is the gap between the saved quality and the table value, scaled by
            ' mfpedqual. In historic mode it is zero.
            _EdQualContrib = (saveEdQual - EdQual) * mfpedqual 'add up educational quality effect quality change
        End If

        'if in the 'saturated' phase of quality of education of age 15+ where less of a jump in GDP growth
        If saveEdQual > 40.0 Then _EdQualContrib = _EdQualContrib * AMAX(0.0!, (55.0! - saveEdQual) / 15.0!)

        Return _EdQualContrib

    End Function

    Private Function ComputeInfraIndICTPrev(ByVal R As Integer) As Single

        Dim InfraIndexICTComp(4) As Single
        Dim infraindictcompwtsum As Single
        Dim i As Integer
        Dim infratelegr As Single
        Dim ictbroadgr As Single
        Dim ictmobilsaturateval As Single
        Dim ictmobilscalegr As Single
        Dim ictbroadmobilgr As Single

        ' Taking the reciprocal of the weight sum normalizes the index to a weighted average.
        ' Example: weights 1, 1 and 2 give factors of 0.25, 0.25 and 0.5. InfraIndexICTComp holds
        ' indices up to 4.
        infraindictcompwtsum = 0.0
        For i = 1 To NInfraIndexICTComp
            infraindictcompwtsum = infraindictcompwtsum + infraindictcompwt(i)
        Next

        infraindictcompwtsum = 1.0 / infraindictcompwtsum


        ' Each growth rate falls back to igdpr(R) when Infrastructure has no value for it.
        If Not Infrastructure.InfraTeleGR(R).HasValue Then
            infratelegr = igdpr(R)
        Else
            infratelegr = Infrastructure.InfraTeleGR(R).Value
        End If

        InfraIndexICTComp(1) = Amin(100.0!, AMAX(0.0!, INFRATELE(R) / (1.0! + infratelegr)))

        If Not Infrastructure.ICTBroadGR(R).HasValue Then
            ictbroadgr = igdpr(R)
        Else
            ictbroadgr = Infrastructure.ICTBroadGR(R).Value
        End If

        InfraIndexICTComp(2) = Amin(100.0!, AMAX(0.0!, ICTBROAD(R) - (ictbroadgr)))

        ictmobilsaturateval = 100.0 / ictmobilsaturation

        If Not Infrastructure.ICTMobilGR(R).HasValue Then
            ictmobilscalegr = igdpr(R)
        Else
            ictmobilscalegr = Infrastructure.ICTMobilGR(R).Value
        End If

        ' Mobile values are clamped to ictmobilsaturation and rescaled to 0 to 100. Example: a
        ' saturation of 150 and a value of 120 with zero growth give 80.
        InfraIndexICTComp(3) = Amin(ictmobilsaturation, AMAX(0.0!, ICTMOBIL(R) / (1.0! + ictmobilscalegr))) * ictmobilsaturateval

        If Not Infrastructure.ICTBroadMobilGR(R).HasValue Then
            ictbroadmobilgr = igdpr(R)
        Else
            ictbroadmobilgr = Infrastructure.ICTBroadMobilGR(R).Value
        End If

        InfraIndexICTComp(4) = Amin(ictmobilsaturation, AMAX(0.0!, ICTBROADMOBIL(R) - (ictbroadmobilgr))) * ictmobilsaturateval


        ComputeInfraIndICTPrev = 0.0


        For i = 1 To NInfraIndexICTComp
            ComputeInfraIndICTPrev = ComputeInfraIndICTPrev + infraindictcompwt(i) * infraindictcompwtsum * InfraIndexICTComp(i)
        Next

    End Function

End Module
