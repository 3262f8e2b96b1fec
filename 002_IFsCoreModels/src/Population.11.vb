' Holds internal-migration balancing and two year-over-year social indicators for the Population
' module. The migration routines rescale the origin-by-destination matrix XDYADMIG, which
' BuildSharesMatrix fits to gross outflow targets and BalanceMigrationFlowsInAndOut nudges toward
' outflow and inflow targets. AdjustNetMigration then caps gross and net emigration against
' working-age population, scales the component matrices to match, and sets MIGRANTS and MIGRATE.
' The leadership and food-insecurity routines turn an AnalFunc result into a percentage with a
' logistic transform plus a group fixed effect, then chain later years onto the first-year values.
' They must therefore run with IY = 1 before any later year.
Imports IFs.Data

Partial Public Module Population

#Region "Internal Migration"
  ''' <summary>
  ''' Turns each origin row of XDYADMIG into destination shares and multiplies them by that origin's
  ''' gross outflow target. For example, a row of 50 and 150 (total 200) with AbelGrossOut = 400
  ''' becomes 100 and 300.
  ''' </summary>
  Private Sub BuildSharesMatrix(ByRef AbelGrossIn() As Single, ByRef AbelGrossOut() As Single)
    ' M is a new local array, so it starts at zero; a row whose total is zero keeps zero shares
    ' and ends up all zero.
    Dim M(NR, NR) As Single
    Dim i, j As Integer
    Dim total As Single

    For i = 1 To NR
      total = 0
      For j = 1 To NR
        total += XDYADMIG(i, j)
      Next
      If total > 0 Then
        For j = 1 To NR
          M(i, j) = XDYADMIG(i, j) / total
        Next
      End If
    Next

    For i = 1 To NR
      For j = 1 To NR
        ' A zero or negative target clears the whole row, so no flow is left out of that origin.
        If AbelGrossOut(i) > 0 Then
          XDYADMIG(i, j) = M(i, j) * AbelGrossOut(i)
        Else
          XDYADMIG(i, j) = 0
        End If
      Next
    Next
  End Sub
#End Region

  ''' <summary>
  ''' Each pass scales every origin row toward AbelGrossOut, then every destination column toward
  ''' AbelGrossIn. Each factor is clamped to 0.9–1.1 so a single pass moves a flow by at most 10%.
  ''' The recursion stops once xmDiff exceeds 10, so a call with 0 makes twelve passes.
  ''' </summary>
  Private Sub BalanceMigrationFlowsInAndOut(ByRef AbelGrossIn() As Single, ByRef AbelGrossOut() As Single, xmDiff As Single)
    Dim i, j As Integer
    Dim outRatioSum As Double
    Dim outCount As Integer
    Dim inRatioSum As Double
    Dim inCount As Integer
    Dim outflow(NR) As Single
    outRatioSum = 0
    outCount = 0
    Dim inflow() As Single

    ' Row sums are taken before any scaling, so every origin is judged against the same starting
    ' matrix.
    For i = 1 To NR
      For j = 1 To NR
        outflow(i) = outflow(i) + XDYADMIG(i, j)
      Next
    Next

    For i = 1 To NR
      If outflow(i) > 0 Then
        outRatioSum += AbelGrossOut(i) / outflow(i)
        outCount = outCount + 1
      End If
      For j = 1 To NR
        If outflow(i) > 0 Then
          ' Example: a target of 1200 against a row sum of 1000 gives 1.2, which is clamped to
          ' 1.1. The row grows to 1100, and the next pass moves it the rest of the way.
          XDYADMIG(i, j) = CSng(XDYADMIG(i, j) * Amin(AMAX(AbelGrossOut(i) / outflow(i), 0.9), 1.1))
        End If
      Next
    Next
    outRatioSum /= outCount

    ' Column sums are recomputed after the row step, so the inflow correction sees the rescaled
    ' matrix.
    ReDim inflow(NR)
    For i = 1 To NR
      For j = 1 To NR
        inflow(j) = inflow(j) + XDYADMIG(i, j)
      Next
    Next

    For i = 1 To NR
      If inflow(i) > 0 Then
        inRatioSum += AbelGrossIn(i) / inflow(i)
        inCount = inCount + 1
      End If
      For j = 1 To NR
        If inflow(j) > 0 Then
          ' The column factor is indexed by destination j, not by the row being visited.
          XDYADMIG(i, j) = CSng(XDYADMIG(i, j) * Amin(AMAX(AbelGrossIn(j) / inflow(j), 0.9), 1.1))
        End If
      Next
    Next
    inRatioSum /= inCount

    If xmDiff > 10 Then Exit Sub
    BalanceMigrationFlowsInAndOut(AbelGrossIn, AbelGrossOut, xmDiff + 1)
  End Sub

  ''' <summary>
  ''' Works per origin on gross outflow (the row sum) and gross inflow (the column sum), in persons.
  ''' Every rescale is applied alike to the voluntary, forced and forced-return matrices, their S
  ''' copies, and XDYADMIG, so the components stay consistent with the total.
  ''' </summary>
  Private Sub AdjustNetMigration()
    Dim i, j As Integer
    Dim outflow As Single
    Dim inflow(NR) As Single
    Dim scale, share As Single

    For i = 1 To NR
      inflow(i) = 0
      For j = 1 To NR
        inflow(i) = inflow(i) + XDYADMIG(j, i)
      Next
    Next

    For i = 1 To NR
      outflow = 0
      For j = 1 To NR
        outflow += XDYADMIG(i, j)
      Next

      ' Gross outflow may not exceed 25% of the native share of working-age population (sPOP15TO65
      ' is scaled by 1e6). Example: 2 with a foreign share of 0.1 gives a cap of 0.25 × 2e6 × 0.9
      ' = 450,000, so an outflow of 600,000 is scaled by 0.75.
      If outflow > 0.25 * sPOP15TO65(i) * 1000000.0 * (1 - SPopForeignIn(i) / POP(i)) Then
        scale = CSng(0.25 * sPOP15TO65(i) * 1000000.0 * (1 - SPopForeignIn(i) / POP(i)) / outflow)
        outflow = CSng(0.25 * sPOP15TO65(i) * 1000000.0 * (1 - SPopForeignIn(i) / POP(i)))
        For j = 1 To NR
          DYADMIGVOL(i, j) = DYADMIGVOL(i, j) * scale
          SDYADMIGVOL(i, j) = DYADMIGVOL(i, j)
          DYADMIGFORCED(i, j) = DYADMIGFORCED(i, j) * scale
          SDYADMIGFORCED(i, j) = DYADMIGFORCED(i, j)
          DYADMIGFORCEDRETURN(i, j) = DYADMIGFORCEDRETURN(i, j) * scale
          SDYADMIGFORCEDRETURN(i, j) = DYADMIGFORCEDRETURN(i, j)
          XDYADMIG(i, j) = XDYADMIG(i, j) * scale
        Next
      End If

      ' In the second year the current net emigration rate becomes the starting point for any
      ' later convergence.
      If IY = 2 Then
        AdjustFstYr(i) = 1
        AdjustBaseVal(i) = (outflow - inflow(i)) / (sPOP15TO65(i) * 1000000.0F)
      End If

      ' Net emigration above 2.5% of working-age population is pulled down to a target share. That
      ' share converges from the stored base rate toward 0.025 over 5 years when the base is
      ' higher; otherwise it is 0.025 at once. Outflow is then set to inflow plus share ×
      ' population. Example: population 2 and inflow 10,000 give an outflow of 60,000.
      If outflow - inflow(i) > 0.025 * sPOP15TO65(i) * 1000000.0 Then
        If AdjustBaseVal(i) > 0.025 Then
          share = ConvergeOverTimeStartX(AdjustBaseVal(i), 0.025F, 5, CInt(AdjustFstYr(i)))
        Else
          share = 0.025F
        End If
        scale = (share * sPOP15TO65(i) * 1000000.0F + inflow(i)) / outflow
        outflow = share * sPOP15TO65(i) * 1000000.0F + inflow(i)
        For j = 1 To NR
          DYADMIGVOL(i, j) = DYADMIGVOL(i, j) * scale
          SDYADMIGVOL(i, j) = DYADMIGVOL(i, j)
          DYADMIGFORCED(i, j) = DYADMIGFORCED(i, j) * scale
          SDYADMIGFORCED(i, j) = DYADMIGFORCED(i, j)
          DYADMIGFORCEDRETURN(i, j) = DYADMIGFORCEDRETURN(i, j) * scale
          SDYADMIGFORCEDRETURN(i, j) = DYADMIGFORCEDRETURN(i, j)
          XDYADMIG(i, j) = XDYADMIG(i, j) * scale
        Next
      Else
        ' While under the threshold, the base rate and start year are refreshed, so a later breach
        ' converges from the most recent rate. Zero population skips the refresh to avoid division
        ' by zero.
        If sPOP15TO65(i) > 0 Then
          AdjustBaseVal(i) = (outflow - inflow(i)) / (sPOP15TO65(i) * 1000000.0F)
          AdjustFstYr(i) = IY
        End If
      End If

      ' outflow is reused here as net inflow in persons. MIGRANTS blends the old value with the
      ' new one (in millions) by migratebalancesw; for example, weight 0.5, old −0.02 and new
      ' −0.04 give −0.03.
      outflow = inflow(i) - outflow
      MIGRANTS(i) = (1 - migratebalancesw) * MIGRANTS(i) + migratebalancesw * outflow / 1000000.0F
      MIGRATE(i) = MIGRANTS(i) / POP(i) * 100
    Next
  End Sub

  Public Sub ForcedMigEstimate()
    ' ReDim clears any earlier estimate before every region is recomputed.
    ReDim SMIGFORCEDEST(NR)
    Dim i As Integer
    For i = 1 To NR
      ' The estimate falls exponentially as GOVINDSECUR rises; exp(...) is taken as a percentage
      ' of POP.
      SMIGFORCEDEST(i) = CSng(Math.Exp(3.469 - 12.8129 * GOVINDSECUR(i)) * POP(i) / 100)
    Next
  End Sub

  ''' <summary>
  ''' Labels that match no case, and "Afr-Middle", get a fixed effect of 0.
  ''' </summary>
  Public Sub CalculateFemaleLeadership(R As Integer, C() As Single, GDI() As Single, EDYRSAG15(,) As Single, group As String, context As IForecastContext)
    Dim unchained As Single
    Dim fixedEffect As Double

    Select Case group
      Case "Afr-Eastern"
        fixedEffect = -0.724
      Case "Afr-Northern"
        fixedEffect = -1.091
      Case "Afr-Southern"
        fixedEffect = -0.637
      Case "Afr-Western"
        fixedEffect = -0.748
      Case "Amer-Carib"
        fixedEffect = -0.186
      Case "Amer-Central"
        fixedEffect = -0.434
      Case "Amer-North"
        fixedEffect = -0.571
      Case "Amer-South"
        fixedEffect = -0.64
      Case "Asia-Central"
        fixedEffect = -1.006
      Case "Asia-East"
        fixedEffect = -1.201
      Case "Asia-SoEast"
        fixedEffect = -0.691
      Case "Asia-South"
        fixedEffect = -1.084
      Case "Asia-West"
        fixedEffect = -1.281
      Case "Eur-East"
        fixedEffect = -0.657
      Case "Eur-North"
        fixedEffect = -0.663
      Case "Eur-South"
        fixedEffect = -0.943
      Case "Eur-West"
        fixedEffect = -0.724
      Case "Oceania"
        fixedEffect = -0.433
      Case "Afr-Middle"
        fixedEffect = 0
      Case Else
        fixedEffect = 0
    End Select

    ' In the first year a region with no data is filled from the model. The model value is also
    ' stored unchained, so later years can add the model's change onto the chained series.
    If IY = 1 Then
      If WOMENINLEADERSHIP(R) = 0 Then
        AnalFunc("WomenInLeadershipRoles v. EDYRS15f and Hhcon%GDP and GDI", New Single() {EDYRSAG15(R, 2), C(R) / GDP(R) * 100, GDI(R)}, WOMENINLEADERSHIP(R), New String() {"Educ15", "Hhcon%GDP", "GDI"}, context)
        ' Logistic to percent: a logit of 0 with the −0.724 effect gives
        ' exp(−0.724)/(1+exp(−0.724)) ≈ 0.3265, or about 32.7%.
        WOMENINLEADERSHIP(R) = CSng(Math.Exp(WOMENINLEADERSHIP(R) + fixedEffect) / (1 + Math.Exp(WOMENINLEADERSHIP(R) + fixedEffect))) * 100
      End If
      If WOMENINLEADERSHIP(R) > 100 Then
        WOMENINLEADERSHIP(R) = 100
      ElseIf WOMENINLEADERSHIP(R) < 0 Then
        WOMENINLEADERSHIP(R) = 0
      End If
      ChainedLastYearWomenLeadership(R) = WOMENINLEADERSHIP(R)
      AnalFunc("WomenInLeadershipRoles v. EDYRS15f and Hhcon%GDP and GDI", New Single() {EDYRSAG15(R, 2), C(R) / GDP(R) * 100, GDI(R)}, UnchainedLastYearWomenLeadership(R), New String() {"Educ15", "Hhcon%GDP", "GDI"}, context)
      UnchainedLastYearWomenLeadership(R) = CSng(Math.Exp(UnchainedLastYearWomenLeadership(R) + fixedEffect) / (1 + Math.Exp(UnchainedLastYearWomenLeadership(R) + fixedEffect))) * 100
    Else
      AnalFunc("WomenInLeadershipRoles v. EDYRS15f and Hhcon%GDP and GDI", New Single() {EDYRSAG15(R, 2), C(R) / GDP(R) * 100, GDI(R)}, unchained, New String() {"Educ15", "Hhcon%GDP", "GDI"}, context)
      unchained = CSng(Math.Exp(unchained + fixedEffect) / (1 + Math.Exp(unchained + fixedEffect))) * 100
      ' The change is additive. Example: chained 30, last model value 25 and new model value 27
      ' give 32, which is then clamped to 0–100.
      WOMENINLEADERSHIP(R) = ChainedLastYearWomenLeadership(R) + (unchained - UnchainedLastYearWomenLeadership(R))
      If WOMENINLEADERSHIP(R) > 100 Then
        WOMENINLEADERSHIP(R) = 100
      ElseIf WOMENINLEADERSHIP(R) < 0 Then
        WOMENINLEADERSHIP(R) = 0
      End If
      ChainedLastYearWomenLeadership(R) = WOMENINLEADERSHIP(R)
      UnchainedLastYearWomenLeadership(R) = unchained
    End If
  End Sub

  ''' <summary>
  ''' Index 1 is male and 2 is female, each with its own fixed effect; index 3 is their plain
  ''' average. First-year values and chaining follow the same pattern as leadership.
  ''' </summary>
  Public Sub CalculateFoodInsecurity(R As Integer, maln() As Single, HDI(,) As Single, group As String, context As IForecastContext)
    Dim fixedEffect(2) As Double
    fixedEffect(1) = getFoodInsecuritySubRegionFixedEffect(R, group, "Male")
    fixedEffect(2) = getFoodInsecuritySubRegionFixedEffect(R, group, "Female")

    If IY = 1 Then
      If FOODINSECURITY(R, 1) = 0 Then
        AnalFunc("FIES_m V. Maln and hdi_m (Log) (All Most Recent)", New Single() {maln(R), HDI(R, 1)}, FOODINSECURITY(R, 1), New String() {"Maln", "HDI_m"}, context)
        FOODINSECURITY(R, 1) = CSng(Math.Exp(FOODINSECURITY(R, 1) + fixedEffect(1)) / (1 + Math.Exp(FOODINSECURITY(R, 1) + fixedEffect(1)))) * 100
      End If
      If FOODINSECURITY(R, 2) = 0 Then
        AnalFunc("FIES_f V. Maln and hdi_f (Log) (All Most Recent)", New Single() {maln(R), HDI(R, 2)}, FOODINSECURITY(R, 2), New String() {"Maln", "HDI_f"}, context)
        FOODINSECURITY(R, 2) = CSng(Math.Exp(FOODINSECURITY(R, 2) + fixedEffect(2)) / (1 + Math.Exp(FOODINSECURITY(R, 2) + fixedEffect(2)))) * 100
      End If
      If FOODINSECURITY(R, 1) > 100 Then FOODINSECURITY(R, 1) = 100
      If FOODINSECURITY(R, 2) > 100 Then FOODINSECURITY(R, 2) = 100
      If FOODINSECURITY(R, 1) < 0 Then FOODINSECURITY(R, 1) = 0
      If FOODINSECURITY(R, 2) < 0 Then FOODINSECURITY(R, 2) = 0
      FOODINSECURITY(R, 3) = (FOODINSECURITY(R, 2) + FOODINSECURITY(R, 1)) / 2
      ChainedLastYearFoodInsecurity(R, 1) = FOODINSECURITY(R, 1)
      ChainedLastYearFoodInsecurity(R, 2) = FOODINSECURITY(R, 2)
      AnalFunc("FIES_m V. Maln and hdi_m (Log) (All Most Recent)", New Single() {maln(R), HDI(R, 1)}, UnchainedLastYearFoodInsecurity(R, 1), New String() {"Maln", "HDI_m"}, context)
      AnalFunc("FIES_f V. Maln and hdi_f (Log) (All Most Recent)", New Single() {maln(R), HDI(R, 2)}, UnchainedLastYearFoodInsecurity(R, 2), New String() {"Maln", "HDI_f"}, context)
      UnchainedLastYearFoodInsecurity(R, 1) = CSng(Math.Exp(UnchainedLastYearFoodInsecurity(R, 1) + fixedEffect(1)) / (1 + Math.Exp(UnchainedLastYearFoodInsecurity(R, 1) + fixedEffect(1)))) * 100
      UnchainedLastYearFoodInsecurity(R, 2) = CSng(Math.Exp(UnchainedLastYearFoodInsecurity(R, 2) + fixedEffect(2)) / (1 + Math.Exp(UnchainedLastYearFoodInsecurity(R, 2) + fixedEffect(2)))) * 100
    Else
      Dim unchained(2) As Single
      AnalFunc("FIES_m V. Maln and hdi_m (Log) (All Most Recent)", New Single() {maln(R), HDI(R, 1)}, unchained(1), New String() {"Maln", "HDI_m"}, context)
      AnalFunc("FIES_f V. Maln and hdi_f (Log) (All Most Recent)", New Single() {maln(R), HDI(R, 2)}, unchained(2), New String() {"Maln", "HDI_f"}, context)
      unchained(1) = CSng(Math.Exp(unchained(1) + fixedEffect(1)) / (1 + Math.Exp(unchained(1) + fixedEffect(1)))) * 100
      unchained(2) = CSng(Math.Exp(unchained(2) + fixedEffect(2)) / (1 + Math.Exp(unchained(2) + fixedEffect(2)))) * 100
      ' Later years chain by ratio, not difference. Example: chained 20, last model value 10 and
      ' new model value 12 give 24.
      Dim ratio As Single = unchained(1) / UnchainedLastYearFoodInsecurity(R, 1)
      FOODINSECURITY(R, 1) = ChainedLastYearFoodInsecurity(R, 1) * ratio
      ratio = unchained(2) / UnchainedLastYearFoodInsecurity(R, 2)
      FOODINSECURITY(R, 2) = ChainedLastYearFoodInsecurity(R, 2) * ratio
      If FOODINSECURITY(R, 1) > 100 Then FOODINSECURITY(R, 1) = 100
      If FOODINSECURITY(R, 2) > 100 Then FOODINSECURITY(R, 2) = 100
      If FOODINSECURITY(R, 1) < 0 Then FOODINSECURITY(R, 1) = 0
      If FOODINSECURITY(R, 2) < 0 Then FOODINSECURITY(R, 2) = 0
      FOODINSECURITY(R, 3) = (FOODINSECURITY(R, 2) + FOODINSECURITY(R, 1)) / 2
      ChainedLastYearFoodInsecurity(R, 1) = FOODINSECURITY(R, 1)
      ChainedLastYearFoodInsecurity(R, 2) = FOODINSECURITY(R, 2)
      UnchainedLastYearFoodInsecurity(R, 1) = unchained(1)
      UnchainedLastYearFoodInsecurity(R, 2) = unchained(2)
    End If
  End Sub

End Module
