Imports IFs.Data

Partial Public Module Economy

    ''' <summary>
    ''' First-year social accounting matrix: the tax-rate shifts against their functions, then for
    ''' each region the earnings of firms and of unskilled and skilled households, taxes, government
    ''' revenue and disposable incomes from the base-year flows, household consumption by type and
    ''' the sector split of government and investment demand, and finally savings and investment.
    ''' </summary>
    Public Sub ifsECOSAM1FirstYear(ByVal context As IForecastContext)
        ReDim sLabWageS(NR, NSec, 2)
        ReDim iLABWAGESEXRAT(NR)
        ReDim SMTariffRev(NR, NSec)
        ReDim MTariffRevShift(NR, NSec)
        ReDim iMTariffTaxR(NR, NSec)
        ReDim iXTariffTaxR(NR, NSec)
        ReDim SMTariffTaxR(NR, NSec)
        ReDim SXTariffTaxR(NR, NSec)
        ReDim govconwbi(NR)
        ReDim GOVHHTRNWELI(NR, 2)
        ReDim lifexpgapi(NR)
        ReDim consumhh(NR, 2)
        ReDim SHHPOP(NR, 2)
        ReDim CSHHUShift(NR, NSec)
        ReDim CSHHSShift(NR, NSec)
        ReDim sgspl(NR, NSec)
        ReDim SISPL(NR, NSec)
        ReDim SXFDIFIN(NR)
        ReDim SXFDIFOUT(NR)
        ReDim SXPORTFIN(NR)
        ReDim SXPORTFOUT(NR)
        ReDim hhfirmsavri(NR)
        ReDim SHHFIRMSAVDiff(NR)
        ReDim mulcon(NR)
        ReDim SCRETIRE(NR)
        ReDim SHHRETIRENEED(NR)
        ReDim HHSAVUSE(NR)
        ReDim HHSAVUSEPC(NR)
        ReDim SHHSAVSTOCK(NR)
        ReDim SHHSavSurStock(NR)
        ReDim SavSHHSavSurStock(NR)
        ReDim SINCOMELT190LN(NR), SINCOMELT215LN(NR), SINCOMELT320LN(NR), SINCOMELT365LN(NR), SINCOMELT1CS(NR)
        IFsEcoSAMRev1FirstYear(context)
        For R = 1 To NR
            ComputeEarnings(R, IY)
            ComputeTaxes(R)
            AggrRev(R)
            ComputeDispInc(R, ShrUnskilledHH(R))
            ComputeHHTypeTot(R)
            ' Household consumption by type shares C as the types share disposable income; the
            ' government and investment demand by sector keep their first-year split.
            For s As Integer = 1 To 2
                consumhh(R, s) = C(R) * HHINCDIS(R, s) / AMAX(0.001, HHINCDIS(R, NSkill))
            Next s
            For s As Integer = 1 To NSec
                sgspl(R, s) = GS(R, s) / GOVCON(R)
                SISPL(R, s) = INVS(R, s) / IGCF(R)
            Next s
        Next R
        ifsECOSAMAllYears(context)
    End Sub

    ''' <summary>
    ''' Social accounting matrix flows of every year but the first: tax rates move along their
    ''' functions, earnings follow this year's value added, and taxes and social security
    ''' contributions are this year's rates, times their multipliers, on this year's earnings.
    ''' Government revenue and disposable incomes follow.
    ''' </summary>
    Public Sub ifsECOSAM3AllbutFirstYear(ByVal context As IForecastContext)
        IFsEcoSAMRev1AllbutFirstYear(context)
        For R = 1 To NR
            ComputeEarnings(R, IY)
            ComputeTaxes(R)
            AggrRev(R)
            ComputeDispInc(R, ShrUnskilledHH(R))
            ComputeHHTypeTot(R)
        Next R
    End Sub

    ''' <summary>
    ''' Taxes and social security contributions of a region: this year's rates, times their
    ''' multipliers, on this year's earnings.
    ''' </summary>
    Private Sub ComputeTaxes(ByVal R As Integer)
        For s As Integer = 1 To 2
            HHTAX(R, s) = HHINCEARN(R, s) * HHTAXR(R, s) * hhtaxrm(R, s) / 100
            HHGOVSS(R, s) = HHINCEARN(R, s) * SSWELTAXR(R) * ssweltaxrm(R) / 100
        Next s
        FIRMTAX(R) = FIRMEARN(R) * FIRMTAXR(R) * firmtaxrm(R) / 100
        FIRMGOVSS(R) = FIRMEARN(R) * SSWELTAXR(R) * ssweltaxrm(R) / 100
        INDIRECTTAX(R) = (FIRMEARN(R) + HHINCEARN(R, 1) + HHINCEARN(R, 2)) * INDIRECTTAXR(R) * indirecttaxrm(R) / 100
    End Sub

    ''' <summary>
    ''' Savings and investment of every year but the first.
    ''' </summary>
    Public Sub ifsECOSAM5AllbutFirstYear(ByVal context As IForecastContext)
        ifsECOSAMAllYears(context)
    End Sub

    ''' <summary>
    ''' Share of unskilled households: the household population where it is known, otherwise the
    ''' unskilled share of the labor supply.
    ''' </summary>
    Private Function ShrUnskilledHH(ByVal R As Integer) As Single
        If HHPOP(R, 1) + HHPOP(R, 2) > 0 Then Return HHPOP(R, 1) / (HHPOP(R, 1) + HHPOP(R, 2))
        Return LABSUP(R, 1) / AMAX(0.0001, LABSUP(R, 3))
    End Function

End Module
