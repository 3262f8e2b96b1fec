' Works out, for one region, what water and sanitation access costs to build and maintain, and
' divides a public infrastructure budget across infrastructure types. The water routine works over
' urban and rural areas and five access categories. It turns required and previous access rates
' into people and prices the gap and the upkeep at a share of GDP per capita. When budget impact
' is on, it also shrinks the achieved access rates. The budget routine first trims public demand
' that exceeds its base to what the budget leaves. It then reserves protected amounts and spreads
' the remainder, writing a funded ratio per type.
Imports ifs.Data

Partial Public Module Infrastructure

    'dcl
    '/dcl

#Region "Local variables"
#End Region
#Region "Calculations - Water and sanitation Infra Investment"

    ''' <summary>
    ''' Both cost outputs are written only for region R and for categories with a nonzero unit cost.
    ''' Real_AccessRate is changed only when ApplyBudgetImpact is set, apart from the final pass
    ''' that raises category 2.
    ''' </summary>
    Private Sub CalcInfraInvestWatSanNew(R As Integer, ByVal UnitCost_Lower(,,) As Single,
                                              ByVal UnitCost_Higher(,,) As Single, _
                                              ByVal Reqd_AccessRate(,,) As Single, _
                                              ByVal Base_AccessRate(,,) As Single,
                                              ByVal Prev_AccessRate(,,) As Single,
                                              ByRef Real_AccessRate(,,) As Single,
                                              ByVal lifetime_lower_cost() As Single, _
                                              ByVal lifetime_higher_cost() As Single, _
                                              ByVal shrlowrcost(,,) As Single, _
                                              ByRef InvestCapital_WS(,,) As Single, _
                                              ByRef InvestMaint_WS(,,) As Single, _
                                              Optional ByVal BudgetImpactFactor_Safe As Single = 1, _
                                              Optional ByVal BudgetImpactFactor_OtherImproved As Single = 1, _
                                              Optional ByVal ApplyBudgetImpact As Boolean = False)

        ' Current-year population of the area being processed; required and achieved rates are
        ' converted to people with it.
        Dim TempDouble_Pop As Single
        ' Previous-year population of the same area, used to turn the previous access rate into
        ' people already served.
        Dim TempDouble_Reason As Single
        Dim urbanflag As Integer
        Dim realaccessimpacted As Double = 0

        For urbanflag = 1 To 2 '1=urban, 2=rural
            If urbanflag = 2 Then
                ' Rural is total minus urban. Both populations are floored at 0.0001 so the
                ' divisions by TempDouble_Pop below never divide by zero.
                TempDouble_Pop = AMAX(0.0001, sPOPTotal(R) - SPOPURBAN(R))
                TempDouble_Reason = AMAX(0.0001, sPopTotal1(R) - sPopUrban1(R))
            Else
                TempDouble_Pop = AMAX(0.0001, SPOPURBAN(R))
                TempDouble_Reason = AMAX(0.0001, sPopUrban1(R))
            End If
            Dim V As Integer
            For V = 1 To 5 'safe water and sanitation
                ' Categories 1 to 4 take the safe factor and category 5 takes the other-improved
                ' factor.
                Dim BudgetImpactFactor As Single
                If V < 5 Then
                    BudgetImpactFactor = BudgetImpactFactor_Safe
                Else
                    BudgetImpactFactor = BudgetImpactFactor_OtherImproved
                End If
                ' Categories with no lower or higher unit cost are skipped entirely, so their
                ' outputs keep whatever values they held.
                If UnitCost_Lower(R, V, urbanflag) > 0 Or UnitCost_Higher(R, V, urbanflag) > 0 Then
                    Dim reqpeop = Reqd_AccessRate(R, V, urbanflag) * TempDouble_Pop / 100
                    ' sWatSafeThousands is module-level state holding people already served. The
                    ' maintenance terms below reuse it, so it must be set before them.
                    sWatSafeThousands = Prev_AccessRate(R, V, urbanflag) * TempDouble_Reason / 100
                    ' Example: required 60% of 1000 is 600, previous 50% of 900 is 450, so 150
                    ' people need new access. The result is never negative when coverage already
                    ' exceeds the target.
                    Dim extrapop As Single = AMAX(0, reqpeop - sWatSafeThousands)
                    If ApplyBudgetImpact Then
                        Dim extrapopimpacted As Single = extrapop * BudgetImpactFactor
                        ' With factor 0.5, only 75 of the 150 are funded, giving 525, capped at
                        ' the 600 required.
                        realaccessimpacted = Amin(reqpeop, sWatSafeThousands + extrapopimpacted)
                        ' When coverage was already above 95% and the target equals the base rate,
                        ' achieved access is not allowed to fall below the previous rate applied
                        ' to today's population.
                        If (Prev_AccessRate(R, V, urbanflag) > 95 And Math.Abs(Reqd_AccessRate(R, V, urbanflag) - Base_AccessRate(R, V, urbanflag)) < 0.001) Then
                            Dim preverr = Prev_AccessRate(R, V, urbanflag) * TempDouble_Pop / 100
                            realaccessimpacted = AMAX(preverr, realaccessimpacted)
                        End If
                        Real_AccessRate(R, V, urbanflag) = AMAX(0, Amin(100, realaccessimpacted / TempDouble_Pop * 100))
                        ' From here on extrapop is the funded amount, so capital cost is charged
                        ' only for people actually connected.
                        extrapop = extrapopimpacted
                    End If
                    ' Use piped or low-tech share, lowercost_shr2
                    Dim Rshr2 As Single = shrlowrcost(R, V, urbanflag)
                    If UnitCost_Higher(R, V, urbanflag) = 0 Then Rshr2 = 1 'no option for higher cost units
                    If UnitCost_Lower(R, V, urbanflag) = 0 Then Rshr2 = 0 'no option for lower cost units
                    ' Unit costs are percentages of GDP per capita. For example, 150 people at
                    ' share 0.4, cost 20 and GDPPC 5 gives 150*0.4*20*5/100 = 60.
                    InvestCapital_WS(R, V, urbanflag) = extrapop * Rshr2 * UnitCost_Lower(R, V, urbanflag) * GDPPC(R) / 100
                    InvestCapital_WS(R, V, urbanflag) += extrapop * (1 - Rshr2) * UnitCost_Higher(R, V, urbanflag) * GDPPC(R) / 100
                    Dim realaccesslow As Double = 0
                    Dim realaccesshigh As Double = 0
                    If UnitCost_Lower(R, V, urbanflag) > 0 Then
                        ' temph is 2^(1/lifetime) - 1, the yearly upkeep fraction. A lifetime of
                        ' 20 gives about 0.035.
                        Dim temph As Double = Math.Exp(Math.Log(2) / lifetime_lower_cost(V)) - 1
                        If ApplyBudgetImpact Then
                            ' This is the part of existing low-cost service whose upkeep is
                            ' unfunded. It is subtracted from access, while maintenance is charged
                            ' only on the funded factor.
                            Dim extrapoporig = sWatSafeThousands * Rshr2 * temph * (1 - BudgetImpactFactor)
                            realaccesslow = realaccessimpacted * Rshr2 - extrapoporig
                            ' The lower-cost branch assigns InvestMaint_WS and the higher-cost
                            ' branch adds to it, so this order must be kept.
                            InvestMaint_WS(R, V, urbanflag) = sWatSafeThousands * Rshr2 * temph * BudgetImpactFactor * UnitCost_Lower(R, V, urbanflag) * GDPPC(R) / 100
                        Else
                            InvestMaint_WS(R, V, urbanflag) = sWatSafeThousands * Rshr2 * temph * UnitCost_Lower(R, V, urbanflag) * GDPPC(R) / 100
                        End If
                    End If
                    If UnitCost_Higher(R, V, urbanflag) > 0 Then
                        Dim temph As Double = Math.Exp(Math.Log(2) / lifetime_higher_cost(V)) - 1
                        If ApplyBudgetImpact Then
                            Dim extrapoporig = sWatSafeThousands * (1 - Rshr2) * temph * (1 - BudgetImpactFactor)
                            realaccesshigh = realaccessimpacted * (1 - Rshr2) - extrapoporig
                            InvestMaint_WS(R, V, urbanflag) += sWatSafeThousands * (1 - Rshr2) * temph * BudgetImpactFactor * UnitCost_Higher(R, V, urbanflag) * GDPPC(R) / 100

                        Else
                            InvestMaint_WS(R, V, urbanflag) += sWatSafeThousands * (1 - Rshr2) * temph * UnitCost_Higher(R, V, urbanflag) * GDPPC(R) / 100
                        End If
                    End If
                    If ApplyBudgetImpact Then
                        If UnitCost_Lower(R, V, urbanflag) > 0 Or UnitCost_Higher(R, V, urbanflag) > 0 Then
                            ' This replaces the rate set above with access net of service lost to
                            ' unfunded upkeep, split by the low and high shares. The near-full
                            ' coverage floor is then applied again.
                            realaccessimpacted = realaccesslow + realaccesshigh
                            If (Prev_AccessRate(R, V, urbanflag) > 95 And Math.Abs(Reqd_AccessRate(R, V, urbanflag) - Base_AccessRate(R, V, urbanflag)) < 0.001) Then
                                Dim preverr = Prev_AccessRate(R, V, urbanflag) * TempDouble_Pop / 100
                                realaccessimpacted = AMAX(preverr, realaccessimpacted)
                            End If
                            Real_AccessRate(R, V, urbanflag) = AMAX(0, Amin(100, realaccessimpacted / TempDouble_Pop * 100))
                        End If
                    End If
                End If
            Next V
        Next urbanflag
        ' The population cancels, so category 2 becomes min(100, its rate plus the positive gaps
        ' of categories 3 to 5). For example, 30 + 10 + 5 = 45.
        For urbanflag = 1 To 2
            Dim temp2 As Single = 0
            Dim V As Integer
            For V = 3 To 5
                temp2 += AMAX(0, (Reqd_AccessRate(R, V, urbanflag) - Real_AccessRate(R, V, urbanflag)) * TempDouble_Pop / 100)
            Next V
            Dim temp3 As Single = Real_AccessRate(R, 2, urbanflag) * TempDouble_Pop / 100
            If TempDouble_Pop > 0 Then Real_AccessRate(R, 2, urbanflag) = AMAX(0, Amin(100, (temp3 + temp2) / TempDouble_Pop * 100))
        Next urbanflag

    End Sub

    ''' <summary>
    ''' The funded ratio per type is written into InfraBudImpactByType for region R. Array elements
    ''' are shared with the caller, so the caller sees these values, and INFRAINVESTNEWPUB and
    ''' INFRAINVESTMAINTPUB may be lowered in place.
    ''' </summary>
    Private Sub InfraBudgetAllocationWithShortage(
        R As Integer,
        GDSInfraAllocation As Double,
        ByVal InfraBudImpactByType(,) As Single,
        ByVal InfraBudImpactOverall As Single?)

        ' Slots 1 to NInfraType hold per-type amounts and slot 16 holds the total, so type numbers
        ' must stay below 16.
        Dim Allocation_Infra_New_perType(16) As Double
        Dim Allocation_Infra_Maint_perType(16) As Double
        Dim Shortage_Infra_New_perType(16) As Double
        Dim Shortage_Infra_Maint_perType(16) As Double

        ' A nonzero water protection level is copied to types 7 and 8, and a nonzero sanitation
        ' level to types 9 and 10, overriding their own levels.
        If waterbudgetprotec(R) <> 0 Then
            infrabudgetprotec(R, 7) = waterbudgetprotec(R)
            infrabudgetprotec(R, 8) = waterbudgetprotec(R)
        End If
        If sanitbudgetprotec(R) <> 0 Then
            infrabudgetprotec(R, 9) = sanitbudgetprotec(R)
            infrabudgetprotec(R, 10) = sanitbudgetprotec(R)
        End If

        Dim CalcInfraShortage As Double = 0
        For V = 1 To NInfraType
            ' Shortage is public demand above its base, the base-year amount times the public
            ' share, summed over new and maintenance.
            CalcInfraShortage += AMAX(0, INFRAINVESTNEWPUB(R, V) - INFRAINVESTNEWBF(R, V) * infrainvnewpubshrm(R, V))
            CalcInfraShortage += AMAX(0, INFRAINVESTMAINTPUB(R, V) - INFRAINVESTMAINTBF(R, V) * infrainvmaintpubshrm(R, V))
        Next V

        Dim InfraBudgetImpact As Double
        ' The tiny threshold keeps the later division by CalcInfraShortage away from zero.
        If CalcInfraShortage > 0.00000001 Then
            Dim TotalInfraBase As Double = 0
            For V = 1 To NInfraType
                TotalInfraBase += INFRAINVESTNEWBF(R, V) * infrainvnewpubshrm(R, V)
                TotalInfraBase += INFRAINVESTMAINTBF(R, V) * infrainvmaintpubshrm(R, V)
            Next V
            TotalInfraBase *= InfraCostGDSInfraRI(R)

            ' This is the budget left once the base, scaled by InfraCostGDSInfraRI, is covered.
            Dim ToBeAllocatedShortage As Double = AMAX(0, GDSInfraAllocation - TotalInfraBase)
            For V = 1 To NInfraType
                Dim basenew As Single = INFRAINVESTNEWBF(R, V) * infrainvnewpubshrm(R, V)
                Dim shortnewtall As Single = AMAX(0, INFRAINVESTNEWPUB(R, V) - basenew)
                ' The leftover is split in proportion to each type's excess. With excesses 30 and
                ' 10 and a leftover of 20, the types get 15 and 5.
                Dim newdeltaV As Double = shortnewtall * ToBeAllocatedShortage / CalcInfraShortage
                ' Protected types keep their full demand. Amin never raises a demand above what
                ' was asked.
                If infrabudgetprotec(R, V) = 0 Then
                    INFRAINVESTNEWPUB(R, V) = Amin(INFRAINVESTNEWPUB(R, V), basenew + newdeltaV)
                End If

                Dim basemaint As Single = INFRAINVESTMAINTBF(R, V) * infrainvmaintpubshrm(R, V)
                Dim shortmainttall As Single = AMAX(0, INFRAINVESTMAINTPUB(R, V) - basemaint)
                Dim maintdeltaV As Double = shortmainttall * ToBeAllocatedShortage / CalcInfraShortage
                If infrabudgetprotec(R, V) = 0 Then
                    INFRAINVESTMAINTPUB(R, V) = Amin(INFRAINVESTMAINTPUB(R, V), basemaint + maintdeltaV)
                End If
            Next V
            InfraBudImpactOverall = -9999
        End If

        Allocation_Infra_New_perType(16) = 0
        Allocation_Infra_Maint_perType(16) = 0
        ' The last type is left out here, so its allocation stays at zero and it is funded only in
        ' the shortage pass below.
        For V = 1 To NInfraType - 1
            ' A protection level between 0 and 1 reserves that fraction of demand, and levels
            ' above 1 reserve all of it.
            Allocation_Infra_New_perType(V) = INFRAINVESTNEWPUB(R, V) * Amin(infrabudgetprotec(R, V), 1)
            Allocation_Infra_Maint_perType(V) = INFRAINVESTMAINTPUB(R, V) * Amin(infrabudgetprotec(R, V), 1)
            Allocation_Infra_New_perType(16) += Allocation_Infra_New_perType(V)
            Allocation_Infra_Maint_perType(16) += Allocation_Infra_Maint_perType(V)
        Next V

        ' too much allocation - maximum assume infrabudgetprecision 0.9
        If Allocation_Infra_New_perType(16) + Allocation_Infra_Maint_perType(16) > 0.9 * GDSInfraAllocation Then
            Dim orig = Allocation_Infra_New_perType(16) + Allocation_Infra_Maint_perType(16)
            Dim newinf = 0.9 * GDSInfraAllocation
            InfraBudgetImpact = newinf / orig
            Allocation_Infra_New_perType(16) = 0
            Allocation_Infra_Maint_perType(16) = 0
            For V = 1 To NInfraType
                Allocation_Infra_New_perType(V) = Allocation_Infra_New_perType(V) * InfraBudgetImpact
                Allocation_Infra_Maint_perType(V) = Allocation_Infra_Maint_perType(V) * InfraBudgetImpact
                Allocation_Infra_New_perType(16) += Allocation_Infra_New_perType(V)
                Allocation_Infra_Maint_perType(16) += Allocation_Infra_Maint_perType(V)
            Next V
        End If

        Shortage_Infra_New_perType(16) = 0
        Shortage_Infra_Maint_perType(16) = 0
        For V = 1 To NInfraType
            Shortage_Infra_New_perType(V) = INFRAINVESTNEWPUB(R, V) - Allocation_Infra_New_perType(V)
            Shortage_Infra_Maint_perType(V) = INFRAINVESTMAINTPUB(R, V) - Allocation_Infra_Maint_perType(V)
            Shortage_Infra_New_perType(16) += Shortage_Infra_New_perType(V)
            Shortage_Infra_Maint_perType(16) += Shortage_Infra_Maint_perType(V)
        Next V

        Dim CalcInfraShortage2 As Double = Shortage_Infra_New_perType(16) + Shortage_Infra_Maint_perType(16)
        ' Whatever budget is left after reservations is spread over every type's unreserved demand
        ' at one common rate, which may exceed 1.
        Dim ToBeAllocatedInfra2 As Double = AMAX(0, GDSInfraAllocation - Allocation_Infra_New_perType(16) - Allocation_Infra_Maint_perType(16))

        If CalcInfraShortage2 > 0 Then
            InfraBudgetImpact = ToBeAllocatedInfra2 / CalcInfraShortage2
        Else
            InfraBudgetImpact = 0
        End If
        Shortage_Infra_New_perType(16) = 0
        Shortage_Infra_Maint_perType(16) = 0
        For V = 1 To NInfraType
            Shortage_Infra_New_perType(V) = Shortage_Infra_New_perType(V) * InfraBudgetImpact
            Shortage_Infra_Maint_perType(V) = Shortage_Infra_Maint_perType(V) * InfraBudgetImpact
            Shortage_Infra_New_perType(16) += Shortage_Infra_New_perType(V)
            Shortage_Infra_Maint_perType(16) += Shortage_Infra_Maint_perType(V)
        Next V

        ' The ratio uses maintenance when there is maintenance demand, otherwise new investment,
        ' otherwise 1. Example: demand 50, reserved 20, shortage 30 at a rate of 0.5 gives
        ' (20+15)/50 = 0.7.
        For V = 1 To NInfraType
            If INFRAINVESTMAINTPUB(R, V) > 0 Then
                InfraBudImpactByType(R, V) = Amin(1, (Allocation_Infra_Maint_perType(V) + Shortage_Infra_Maint_perType(V)) / INFRAINVESTMAINTPUB(R, V))
            Else
                If INFRAINVESTNEWPUB(R, V) > 0 Then
                    InfraBudImpactByType(R, V) = Amin(1, (Allocation_Infra_New_perType(V) + Shortage_Infra_New_perType(V)) / INFRAINVESTNEWPUB(R, V))
                Else
                    InfraBudImpactByType(R, V) = 1
                End If
            End If
        Next V

    End Sub

#End Region
    ''' <summary>
    ''' Tagged for the init execution stage. The body is empty, so nothing is set up here at that
    ''' stage.
    ''' </summary>
    <IFsModelInit(ExecutionStage.init)>
    Public Sub Configure(context As IRebuildContext)

    End Sub

    ''' <summary>
    ''' Tagged for the main forecast stage. The body is empty, so the calculations above run only
    ''' when called from elsewhere.
    ''' </summary>
    <IFsModelInit(ExecutionStage.main)>
    Public Sub Configure(context As IForecastContext)

    End Sub
End Module
