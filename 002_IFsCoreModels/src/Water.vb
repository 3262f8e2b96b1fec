' Sets up the first-year state of a regional water model: per-region arrays are allocated, then
' seeded from shared data arrays for water demand, withdrawals, wastewater, desalination,
' electricity, value added and irrigated land. For each region 1 to NR, industrial demand is split
' into an electricity part and a remainder, and residuals are recorded as fitted value (from
' AnalFunc or XYTABL) minus observed value. Total supply is forced to equal total demand through a
' stored adjustment, so the demand/supply ratio starts near 1. The arrays stay unallocated until
' the ReDim statements in the routine run, so it has to be called before any code reads them.
Option Strict Off

Imports IFs.Data.StringEnumerators
Imports IFs.Data
<IFsModel("Water")>
Partial Public Module Water

    ''' <summary>
    ''' Starts equal to the first-year demand/supply ratio, which the supply adjustment in the loop
    ''' brings to about 1.
    ''' </summary>
    Public iDemandSupplyRatioWater() As Single 'to Main, Rollover, Climate Impacts
    Public DemandSupplyRatioWater() As Single 'to Main, SubModWatRes, Climate Impacts
    ''' <summary>
    ''' Set to 1 for every region in the first year.
    ''' </summary>
    Public ChangeinDSRatioWater() As Single 'Water, to Main
    Public WaterCostPerM3() As Single
    Public swatprice() As Single 'to Main
    ''' <summary>
    ''' Copied unchanged from LANDIRAREAACTUAL, even where that exceeds LANDIRAREAEQUIP.
    ''' </summary>
    Public slandirareaactual() As Single 'to Main, Agriculture, Climate Impacts, SubModWatLandConst
    Private ResidMun() As Single         '!
    Private ResidIndElec() As Single     '!
    Private residindman() As Single      '!
    Private EnpTot() As Single           '!
    Private ExpectedMunWatDemand() As Single '!
    Private ExpectedIndWatDemandElec() As Single '!
    Private expectedindwatdemandman() As Single  '!
    Private ExpectedWastewaterProduced() As Single       '!
    Private ResidWastewaterProduced() As Single          '!
    Private TreatedPortionProduced() As Single           '!
    Private ExpectedTreated() As Single                  '!
    Private ResidTreated() As Single                     '!
    Private ReusedPortionTreated() As Single             '!
    Private FOSSIL() As Single           '!
    Private swaterresfossil() As Single  '!
    Private swatwithdsurface() As Single '!
    Private swatwithdground() As Single  '!
    Private swatwithdfossilground() As Single    '!
    Private swaterdesalinated() As Single        '!
    Private swatresexploitrenewsurface() As Single       '!
    Private swatresexploitrenewground() As Single        '!
    Private iwatwithdsurface() As Single '!
    Private iwatwithdground() As Single  '!
    Private iwatwithdfossilground() As Single    '!
    Private iwatresexploitrenewsurface() As Single       '!
    Private iwatresexploitrenewground() As Single        '!
    Private drawdown() As Single         '!
    Private ManfVadd() As Single          '!
    Private WATERTOTALDEMAND() As Single '!
    Private secondarywater() As Single   '!
    Private sSecondaryWater() As Single '!
    Private MaxExploitableSurface() As Single    ' !
    Private RemainingExploitableSurface() As Single      '!
    Private MaxExploitableGround() As Single     '!
    Private RemainingExploitableGround() As Single       '!
    Private ENPRenew() As Single             '!
    Private ElecWithoutRenew() As Single '!
    Private elecrenew() As Single        '!
    Private iDesal() As Single           '!
    Private iDemand() As Single          '!
    Private isharedemanddesal() As Single        '!
    Private ShareDemandDesal() As Single '!
    Private remainingdesalpot() As Single        '!
    Private sTotalWaterSupplyNoDesal() As Single '!
    Private sWaterDemandInd() As Single '!
    Private iFossilWithdrawal() As Single '!
    Private swastewatertreatedreused() As Single
    Private FossilGrowthRateAdjust() As Single   '!
    Private municipalwatdemandpc() As Single         '!
    Private ExpectedMunicipalWatDemandPC() As Single '!
    Private ResidMunPC() As Single       '!
    Private WATDEMANDTWO() As Single '!
    Private UrbanPercent() As Single '!
    Private Urbanpercentsmooth() As Single '!
    Private WatDemandIndMan() As Single '!
    Private watdemandindelec() As Single '!
    Private swaterdemandindman() As Single       '!
    Private swaterdemandindelec() As Single      '!
    Private ResidConverge() As Single            '!
    Private ManufacturingAdjustment() As Single          '!
    Private WaterTotalSupplyPC() As Single       '!
    Private DesiredWaterUsePerkWh() As Single    '!
    Private AbilityToAffordElecEfficiency() As Single    '!
    Private GDPPCPAdjustedShiftFactor() As Single        '!
    Private ActualWaterUsePerkWh() As Single     '!
    Private ElecWatDemand() As Single    '!
    Private sVaddMan() As Single '!!
    Private slandirareaactualpercent() As Single
    Private demandsupplyadjfactor() As Single
    Private sdemandsupplyratiowater() As Single
    Private swatdemandmun() As Single
    Private swatdemandind() As Single
    Private swatdemandag() As Single
    Private swastewatertreated() As Single
    Private waterperha() As Single
    Private WatDemAgRatIrAreaI() As Single
    Private WatDemAgRatIrAreaDrift() As Single
    Private swatertotalsupply() As Single

    ''' <summary>
    ''' Runs once per forecast. It sizes every working array by region, then fills each region's
    ''' base-year values in a single pass, with no dependence between regions.
    ''' </summary>
    Sub IfsWater1FirstYear(ByVal context As IFs.Data.IForecastContext)

        Dim aa As Integer
        ' ReDim(NR) gives indices 0 to NR, all zeroed, while the loop only uses 1 to NR. Values
        ' that are set only under a condition (irrigation ratios, reuse share) therefore stay 0
        ' when that condition fails.
        ReDim ResidMun(NR), ResidIndElec(NR), residindman(NR), EnpTot(NR), ExpectedMunWatDemand(NR), ExpectedIndWatDemandElec(NR)
        ReDim expectedindwatdemandman(NR), ExpectedWastewaterProduced(NR), ResidWastewaterProduced(NR), TreatedPortionProduced(NR), ExpectedTreated(NR), ResidTreated(NR)
        ReDim ReusedPortionTreated(NR), FOSSIL(NR), swaterresfossil(NR), swatwithdsurface(NR), swatwithdground(NR), swatwithdfossilground(NR), swaterdesalinated(NR), swatresexploitrenewsurface(NR), swatresexploitrenewground(NR), iwatwithdsurface(NR), iwatwithdground(NR), iwatwithdfossilground(NR), iwatresexploitrenewsurface(NR), iwatresexploitrenewground(NR)
        ReDim drawdown(NR), ManfVadd(NR), WATERTOTALDEMAND(NR), iDemandSupplyRatioWater(NR), DemandSupplyRatioWater(NR), ChangeinDSRatioWater(NR), secondarywater(NR), sSecondaryWater(NR), MaxExploitableSurface(NR), RemainingExploitableSurface(NR), MaxExploitableGround(NR), RemainingExploitableGround(NR), ENPRenew(NR), ElecWithoutRenew(NR), elecrenew(NR), iDesal(NR), iDemand(NR), isharedemanddesal(NR)
        ReDim ShareDemandDesal(NR), remainingdesalpot(NR), sTotalWaterSupplyNoDesal(NR), sWaterDemandInd(NR), iFossilWithdrawal(NR), swastewatertreatedreused(NR), FossilGrowthRateAdjust(NR), municipalwatdemandpc(NR), ExpectedMunicipalWatDemandPC(NR), ResidMunPC(NR), WATDEMANDTWO(NR)
        ReDim UrbanPercent(NR), Urbanpercentsmooth(NR), WatDemandIndMan(NR), watdemandindelec(NR), swaterdemandindman(NR), swaterdemandindelec(NR), ResidConverge(NR), ManufacturingAdjustment(NR)
        ReDim WaterTotalSupplyPC(NR), DesiredWaterUsePerkWh(NR), AbilityToAffordElecEfficiency(NR), GDPPCPAdjustedShiftFactor(NR), ActualWaterUsePerkWh(NR), ElecWatDemand(NR), sVaddMan(NR), slandirareaactualpercent(NR), demandsupplyadjfactor(NR), sdemandsupplyratiowater(NR)
        ReDim swatprice(NR), swatdemandmun(NR), swatdemandind(NR), swatdemandag(NR), swastewatertreated(NR), slandirareaactual(NR), waterperha(NR), WatDemAgRatIrAreaI(NR), WatDemAgRatIrAreaDrift(NR)
        ReDim swatertotalsupply(NR)

        For aa = 1 To NR
            ' Same three-column sum as WATERTOTALDEMAND below. Columns 1, 2 and 3 are also copied
            ' to the mun, ind and ag start arrays.
            iDemand(aa) = WATDEMAND(aa, 1) + WATDEMAND(aa, 2) + WATDEMAND(aa, 3)
            ' Share of demand met by desalination. Single division does not throw, so a region
            ' with zero demand gets NaN or Infinity here.
            isharedemanddesal(aa) = WATERDESALINATED(aa) / iDemand(aa)
            iDesal(aa) = WATERDESALINATED(aa)
            iFossilWithdrawal(aa) = WATERWITHDRAWAL(aa, 3)
            swatdemandmun(aa) = WATDEMAND(aa, 1)
            swatdemandind(aa) = WATDEMAND(aa, 2)
            swatdemandag(aa) = WATDEMAND(aa, 3)
            ' Only writes a debug message. The actual area is still used as is.
            If LANDIRAREAACTUAL(aa) > LANDIRAREAEQUIP(aa) Then
                Debug.WriteLine("Need to fix LANDIRAREAACTUAL > LANDIRAREAEQUIP in Preprocessor for " & GRPS(1, aa) & "- Water Module")
            End If
            slandirareaactual(aa) = LANDIRAREAACTUAL(aa)
            ' Regions with no irrigated area keep both ratios at 0 rather than dividing by zero.
            If LANDIRAREAACTUAL(aa) <> 0 Then
                WatDemAgRatIrAreaI(aa) = WATDEMAND(aa, 3) * 1000000.0F / LANDIRAREAACTUAL(aa)
                WatDemAgRatIrAreaDrift(aa) = (WATDEMAND(aa, 3) * 1000000.0F) / LANDIRAREAACTUAL(aa)
            End If
            ' Municipal demand is expressed per urban resident, while the urban share uses total
            ' population.
            municipalwatdemandpc(aa) = WATDEMAND(aa, 1) / SPOPURBAN(aa)
            UrbanPercent(aa) = SPOPURBAN(aa) / POP(aa)
            Urbanpercentsmooth(aa) = UrbanPercent(aa)
            Dim xx6 As Single = 0
            AnalFunc("MunDemandPC (Linear) versus GDP2011PCPPP(MOSTRECENT) (Log) AND Connections", New Single() {GDPPCP(aa), UrbanPercent(aa), WATSAFE(aa, 3)}, xx6, New String() {"GDP2011PCPPP(MOSTRECENT) (Log)", "PopulationUrban%(MOSTRECENT) (Log)", "WSSJMPWaterTotal%Piped(MOSTRECENT) (Log)"}, context)
            ' Residual = function value minus observed per-capita demand. Later years can add it
            ' back so the fitted curve reproduces the base year.
            ResidMunPC(aa) = xx6 - municipalwatdemandpc(aa)
            ' Supply is built from withdrawals in columns 1 to 3, reused wastewater (column 3) and
            ' desalination.
            WATERTOTALSUPPLY(aa) = WATERWITHDRAWAL(aa, 1) + WATERWITHDRAWAL(aa, 2) + WATERWITHDRAWAL(aa, 3) + WASTEWATERSUPPLY(aa, 3) + WATERDESALINATED(aa)
            ' The gap is stored, then added so supply equals demand. Example: demand 10 and supply
            ' 8 give a factor of 2 and a supply of 10.
            demandsupplyadjfactor(aa) = iDemand(aa) - WATERTOTALSUPPLY(aa)
            WATERTOTALSUPPLY(aa) = WATERTOTALSUPPLY(aa) + demandsupplyadjfactor(aa)
            swatertotalsupply(aa) = WATERTOTALSUPPLY(aa)
            WaterTotalSupplyPC(aa) = WATERTOTALSUPPLY(aa) / POP(aa)
            ' Desired use per kWh rises with supply per capita. Actual use starts at 2 and moves
            ' toward the desired value in proportion to AbilityToAffordElecEfficiency. Example:
            ' supply per capita 100 and GDPPCP 20 give desired 0.862, ability 0.158, shift
            ' 0.158*1.138=0.1798, and actual 1.8202.
            DesiredWaterUsePerkWh(aa) = 0.4F + WaterTotalSupplyPC(aa) * 0.00462F
            AbilityToAffordElecEfficiency(aa) = GDPPCP(aa) * 0.0079F
            GDPPCPAdjustedShiftFactor(aa) = AbilityToAffordElecEfficiency(aa) * (2.0F - DesiredWaterUsePerkWh(aa))
            ActualWaterUsePerkWh(aa) = 2.0F - GDPPCPAdjustedShiftFactor(aa)
            ' Columns 6 and 4 of ENP are summed and scaled into the same units as INFRAELECPROD,
            ' then subtracted from it.
            ENPRenew(aa) = ENP(aa, 6) + ENP(aa, 4)
            elecrenew(aa) = ENPRenew(aa) * 1699.41F * 1000.0F
            ElecWithoutRenew(aa) = INFRAELECPROD(aa) - elecrenew(aa)
            ' Floors the remainder at 10% of production. Example: production 100 and renewable 95
            ' give 5, which is raised to 10.
            If ElecWithoutRenew(aa) < 0.1F * INFRAELECPROD(aa) Then
                ElecWithoutRenew(aa) = 0.1F * INFRAELECPROD(aa)
            End If
            ' Dividing by 1000 twice turns electricity times water per kWh into the units of
            ' WATDEMAND.
            watdemandindelec(aa) = (ElecWithoutRenew(aa) * ActualWaterUsePerkWh(aa)) / 1000.0F / 1000.0F
            ' If electricity would leave less than 10% of industrial demand, it is reset to 10% of
            ' that demand. Example: demand 50 and electricity 48 leave 2, which is below 5, so
            ' electricity becomes 5 and the remainder 45.
            If (WATDEMAND(aa, 2) - watdemandindelec(aa)) < 0.1 * WATDEMAND(aa, 2) Then
                watdemandindelec(aa) = 0.1F * WATDEMAND(aa, 2)
            End If
            swaterdemandindelec(aa) = watdemandindelec(aa)
            ' The expected manufacturing demand comes from a table of value added column 4. A
            ' negative lookup is replaced by 0.005 so the residual stays based on a positive
            ' value.
            XYTABL("WaterWithdIndustrial(MOSTRECENT minus elec) (Linear) versus Man (Linear)", VADD(aa, 4), expectedindwatdemandman(aa), context)
            sVaddMan(aa) = VADD(aa, 4)
            If expectedindwatdemandman(aa) < 0 Then
                expectedindwatdemandman(aa) = 0.005F
            End If
            residindman(aa) = expectedindwatdemandman(aa) - (WATDEMAND(aa, 2) - watdemandindelec(aa))
            WatDemandIndMan(aa) = WATDEMAND(aa, 2) - watdemandindelec(aa)
            swaterdemandindman(aa) = WatDemandIndMan(aa)
            ' The array was just reallocated, so its element is 0 here. The stored value therefore
            ' comes only from the 0.3 and 0.9 bound arguments.
            ManufacturingAdjustment(aa) = AMIN(AMAX(0.3, ManufacturingAdjustment(aa)), 0.9)
            ' Water per hectare falls back to 9167 when either agricultural demand or irrigated
            ' area is zero.
            If WATDEMAND(aa, 3) <> 0 AndAlso LANDIRAREAACTUAL(aa) <> 0 Then
                waterperha(aa) = WATDEMAND(aa, 3) * 1000000.0F / LANDIRAREAACTUAL(aa)
            Else
                waterperha(aa) = 9167
            End If
            ' Wastewater residuals use the same pattern: table value minus observed value.
            ' Produced wastewater (column 1) is compared against municipal demand.
            XYTABL("WastewaterProduced v MunicipalDemand", WATDEMAND(aa, 1), ExpectedWastewaterProduced(aa), context)
            ResidWastewaterProduced(aa) = ExpectedWastewaterProduced(aa) - WASTEWATERSUPPLY(aa, 1)
            ' GDPPCP is multiplied by 1000 before the lookup, so the table is read on that scale.
            XYTABL("WastewaterTreated pct of produced (Linear) versus GDP2011PCPPP(MOSTRECENT) (Log)", GDPPCP(aa) * 1000.0F, TreatedPortionProduced(aa), context)
            ' The expected treated amount applies the table share to observed produced wastewater,
            ' and is then compared with observed treated wastewater (column 2).
            ExpectedTreated(aa) = TreatedPortionProduced(aa) * WASTEWATERSUPPLY(aa, 1)
            ResidTreated(aa) = ExpectedTreated(aa) - WASTEWATERSUPPLY(aa, 2)
            swatwithdsurface(aa) = WATERWITHDRAWAL(aa, 1)
            swatwithdground(aa) = WATERWITHDRAWAL(aa, 2)
            swatwithdfossilground(aa) = WATERWITHDRAWAL(aa, 3)
            swaterdesalinated(aa) = WATERDESALINATED(aa)
            ' Exploitable renewable surface water is reduced by treated wastewater that is not
            ' reused, the same quantity stored in sSecondaryWater below. Example: 100 renewable,
            ' 20 treated and 5 reused give 85.
            swatresexploitrenewsurface(aa) = WATRESEXPLOITRENEW(aa, 1) - (WASTEWATERSUPPLY(aa, 2) - WASTEWATERSUPPLY(aa, 3))
            swatresexploitrenewground(aa) = WATRESEXPLOITRENEW(aa, 2)
            swaterresfossil(aa) = WATERRESFOSSIL(aa)
            ' Total supply before the demand adjustment and without desalination.
            sTotalWaterSupplyNoDesal(aa) = WATERWITHDRAWAL(aa, 1) + WATERWITHDRAWAL(aa, 2) + WASTEWATERSUPPLY(aa, 3) + WATERWITHDRAWAL(aa, 3)
            sWaterDemandInd(aa) = WATDEMAND(aa, 2)
            ' A region with zero equipped area gives NaN or Infinity here, because Single division
            ' does not throw.
            slandirareaactualpercent(aa) = LANDIRAREAACTUAL(aa) / LANDIRAREAEQUIP(aa)
            swastewatertreatedreused(aa) = WASTEWATERSUPPLY(aa, 3)
            swastewatertreated(aa) = WASTEWATERSUPPLY(aa, 2)
            iwatresexploitrenewsurface(aa) = swatresexploitrenewsurface(aa)
            iwatresexploitrenewground(aa) = WATRESEXPLOITRENEW(aa, 2)
            iwatwithdsurface(aa) = WATERWITHDRAWAL(aa, 1)
            iwatwithdground(aa) = WATERWITHDRAWAL(aa, 2)
            iwatwithdfossilground(aa) = WATERWITHDRAWAL(aa, 3)
            ' With no treated wastewater the reuse share stays at its zero default.
            If WASTEWATERSUPPLY(aa, 2) <> 0 Then
                ReusedPortionTreated(aa) = WASTEWATERSUPPLY(aa, 3) / WASTEWATERSUPPLY(aa, 2)
            End If
            sSecondaryWater(aa) = WASTEWATERSUPPLY(aa, 2) - WASTEWATERSUPPLY(aa, 3)
            drawdown(aa) = 1
            ' Because supply was set to this same sum, the ratio starts at about 1 unless demand
            ' is zero, where 0/0 gives NaN.
            WATERTOTALDEMAND(aa) = WATDEMAND(aa, 1) + WATDEMAND(aa, 2) + WATDEMAND(aa, 3)
            iDemandSupplyRatioWater(aa) = WATERTOTALDEMAND(aa) / WATERTOTALSUPPLY(aa)
            DemandSupplyRatioWater(aa) = iDemandSupplyRatioWater(aa)
            sdemandsupplyratiowater(aa) = iDemandSupplyRatioWater(aa)
            ' Drawdown and the change in ratio both start at the neutral value 1.
            ChangeinDSRatioWater(aa) = 1
            swatprice(aa) = WATPRICE(aa)
        Next
    End Sub


End Module
