' Advances agricultural land use, yields and livestock by one year for every region, then stores
' the year's results in the S-prefixed arrays that the next call reads as last year's values. For
' each region, a capital-driven yield curve gives a return ratio that steers how much investment
' goes to land. Built land follows GDP per capita, cropland and grazing land shift between the
' five land types, and the types are rescaled to the starting total. After the region loop, a
' global herd is rescaled by food stock and demand and shared out by regional weights. Two helpers
' record yearly changes in each region's import base, and the first spreads those changes through
' bilateral trade shares.
Option Strict Off
Option Explicit On

Imports ifs.core
Imports ifs.core.Commons
Imports IFs.Data

Partial Public Module Agriculture

#Region "State variables"


#End Region

  ''' <summary>
  ''' fIY = 1 seeds the first-year values and skips the production-function block, while later calls
  ''' depend on the saved values it leaves behind.
  ''' </summary>
  Public Sub ifsAgAllYears(fIY As Integer, context As IForecastContext)
    Dim c As Integer

    If fIY >= 2 Then
      ' ico2 is taken only in year 2, so it stays as the baseline for the later sco2 values.
      sco2 = DeclareVars.CO2PER / 100.0F
      If fIY = 2 Then ico2 = sco2
    End If
    DeclareVars.WFORST = 0.0F

    Dim fm As Single = 0.0F
    Dim testtype As String = ""
    Dim test As Single = 0.0F
    Dim fminlocal As Single = 0.0F

    ' NR + 1 elements are copied, indices 0 to NR.
    Array.Copy(DeclareVars.GDPPCP, Economy.sGDPPCP, NR + 1)

    Dim xm1, xm3, xm4 As Single
    Dim landtot, nonbuiltsh, landtoti, nonbuiltshi As Single
    Dim builtratio As Double
    Dim builtpc, builtpci, urbland, builtchg As Single
    Dim convrate As Double
    Dim builtfromothers, convland As Single
    Dim maxexp, expratio As Double
    Dim agchg, cropgrass As Single
    Dim speed As Double
    Dim pc, pr, sldtot As Single
    Dim kagdep As Double
    Dim foodgap As Single
    Dim inputadj As Double
    Dim forestchg, forestlim, cropshare As Single
    Dim dkl As Single

    '...............................................................
    'PREAMBLE
    '...............................................................

    For r = 1 To NR

      '....................................................
      'Agriculture and Related Land Use
      '....................................................

      If fIY = 1 Then

        SENVYLCHG(r) = 0.0F

      End If

      SCLAVL(r) = DeclareVars.CLAVAL(r) * (1.0F - DeclareVars.CIVDM(r))

      For c = 1 To 3
        SFPRI(r, c) = DeclareVars.FPRI(r, c)
      Next c

      ' The investment floor keeps the later division by xm3 finite.
      xm3 = AMAX(0.0001, DeclareVars.IDS(r, 1))

      If DeclareVars.landarablepotsw = 3.0F Then
        DeclareVars.landarablepot(r) = DeclareVars.landarablepot(r)
      ElseIf DeclareVars.landarablepotsw = 2.0F Then
        DeclareVars.landarablepot(r) = DeclareVars.landarablepotmed(r)
      Else
        DeclareVars.landarablepot(r) = DeclareVars.landarablepotlow(r)
      End If

      If DeclareVars.agon < 0.5 Then xm3 = DeclareVars.INAG(r)

      ' ...........................................................................
      ' Dealing with the food production function
      ' ...........................................................................
      If fIY <> 1 Then

        Dim yf As Single
        Dim yit As Single

        Dim AGDYLsh, AGTECsh As Single


        ' part1 uses KAG + 1, so yf is the yield with one extra unit of capital and yit the yield
        ' with current capital; LD(r,1) times their gap is the marginal product of capital on
        ' cropland.
        Dim part1 As Double = Math.Pow(DeclareVars.KAG(r) + 1.0F, alpha(r))
        Dim part2 As Double = Math.Pow(labagi(r), 1.0F - alpha(r))

        'Land Productivity Calculations

        If IY = 2 Then

          yf = DeclareVars.AGTEC(r) * cD(r) * part1 * part2
          ' Yield moves toward the raw value at rate satk and never falls below the stored value,
          ' e.g. iyl = 3, raw 5, satk 0.5 gives 4, while raw 2 stays at 3.
          yf = AMAX(iyl(r), iyl(r) + (yf - iyl(r)) * satk(r))
          If r = 1 Then
            ' Both arrays are allocated for all regions once, when the first region is handled in
            ' year 2.
            ReDim SHypothYL(NR)
            ReDim SCompYL(NR)
          End If
          SHypothYL(r) = yf
          yit = DeclareVars.AGTEC(r) * cD(r) * Math.Pow(DeclareVars.KAG(r), alpha(r)) * part2
          yit = AMAX(iyl(r), iyl(r) + (yit - iyl(r)) * satk(r))

          SCompYL(r) = yit


        Else
          yf = DeclareVars.AGTEC(r) * cD(r) * part1 * part2
          yf = AMAX(SHypothYL(r), SHypothYL(r) + (yf - SHypothYL(r)) * satk(r))
          SHypothYL(r) = yf

          yit = DeclareVars.AGTEC(r) * cD(r) * Math.Pow(DeclareVars.KAG(r), alpha(r)) * part2
          yit = AMAX(SCompYL(r), SCompYL(r) + (yit - SCompYL(r)) * satk(r))

          SCompYL(r) = yit

        End If

        AGDYLsh = DeclareVars.LD(r, 1) * (yf - yit)
        AGTECsh = syl(r) / DeclareVars.CLD(r)

        ' The ratio compares last year's yield per calorie cost with the capital's marginal
        ' product, with that product floored at 0.001.
        DeclareVars.RETRAT(r) = AGTECsh / AMAX(AGDYLsh, 0.001)


        ' In year 2 the ratio is saved as both the initial and the previous value, so both gaps
        ' passed to ADJSTR start at zero.
        If IY = 2 Then
          SRETR(r) = DeclareVars.RETRAT(r)
          RETRI(r) = DeclareVars.RETRAT(r)
        End If

        test = DeclareVars.RETRAT(r) - RETRI(r)
        fminlocal = DeclareVars.RETRAT(r) - SRETR(r)
        ' ADJSTR turns the gap from the initial ratio and the change since last year into the
        ' multiplier fm, using the two elasticities.
        ADJSTR(1.0F, test, fminlocal, DeclareVars.eliasp1, DeclareVars.eliasp2, fm)

        DeclareVars.IALK(r) = SIALK(r) * fm

        ' The land share of investment is capped at what would pay, at cost CLD, for 4% of land
        ' types 3 and 4 plus cropland depreciation.
        DeclareVars.IALK(r) = Amin(DeclareVars.IALK(r), (0.04 * (DeclareVars.LD(r, 3) + DeclareVars.LD(r, 4)) + DeclareVars.LD(r, 1) * DeclareVars.dkl) * DeclareVars.CLD(r) / xm3)

        'Land suitability indicator for agricultural land expansion:
        '  the higher the suitability, the higher the speed of agricultural land expansion
        landsat(r) = (DeclareVars.landarablepot(r) - DeclareVars.LD(r, 1)) / DeclareVars.landarablepot(r)
        ' Suitability above 0.7 raises the floor of the land share, e.g. landsat 0.9 gives a floor
        ' of 0.3.
        landsat2(r) = AMAX(0.0, landsat(r) - 0.7)

        DeclareVars.IALK(r) = AMAX(0.1 + landsat2(r), Amin(0.8, DeclareVars.IALK(r)))

        ' The stored share moves only 20% of the way to the new value each year.
        SIALK(r) = 0.8 * SIALK(r) + 0.2 * DeclareVars.IALK(r)

        SRETR(r) = DeclareVars.RETRAT(r)

        SYlImpactWatPrice(r) = DeclareVars.YLIMPACTWATPRICE(r)

        If iyieldint(r) > 0.01 Then
          YLLim(r) = Amin(70.0F, (iyl(r) / (iyieldint(r))))
        Else
          YLLim(r) = Amin(70.0F, 3 * iyl(r))
        End If


        ' The yield limit grows with AGTECr from the stored limit, never shrinks and is capped at
        ' 70.
        YLLim(r) = Amin(70.0F, AMAX(SYLLim(r), SYLLim(r) * AGTECr(r)))

        SYLLim(r) = YLLim(r)

        dkl = satk(r)
        ' satk is the fraction of headroom left between last yield and the limit, relative to the
        ' initial gap, clamped to 0.1–1 and raised to ylexp.
        satk(r) = Math.Pow(AMAX(0.1, Amin((YLLim(r) - syl(r)) / (YLLim(r) - iyl(r)), 1.0F)), DeclareVars.ylexp)

        ' Each step is held within 0.015 of the previous satk and then blended 80/20, e.g.
        ' previous 0.5 and raw 0.3 give 0.485, then 0.497.
        If satk(r) < dkl Then
          satk(r) = AMAX(satk(r), dkl - 0.015)
        Else
          satk(r) = Amin(satk(r), dkl + 0.015)
        End If

        satk(r) = dkl * 0.8 + satk(r) * 0.2

        DeclareVars.YIELDINT(r) = DeclareVars.YL(r) / YLLim(r)
        SYIELDINT(r) = DeclareVars.YIELDINT(r)

      End If

      'Set sum of land types
      landtot = 0.0F
      For g = 1 To 5
        landtot = landtot + DeclareVars.LD(r, g)
      Next g
      landtot = AMAX(0.001, landtot)

      ' Land type 5 is treated as built, so nonbuiltsh is the share in types 1–4.
      nonbuiltsh = (landtot - DeclareVars.LD(r, 5)) / landtot

      landtoti = 0.0F
      For g = 1 To 5
        landtoti = landtoti + LDI(r, g)
      Next g
      landtoti = AMAX(0.001, landtoti)

      nonbuiltshi = (landtoti - LDI(r, 5)) / landtoti

      ' Squaring slows conversion as built land grows, e.g. non-built shares 0.9 and 0.95 give
      ' about 0.897.
      builtratio = Math.Pow(nonbuiltsh / AMAX(0.001, nonbuiltshi), 2)

      testtype = "GDP/Capita (PPP 2011) Versus Built Land/Capita (2010) Linear"
      builtpc = 0.0F
      builtpci = 0.0F
      ' GDP per capita is capped at 50 before the lookup, and the same table is read at initial
      ' GDP so only the ratio matters.
      Commons.XYTABL(testtype, Amin(50.0F, DeclareVars.GDPPCP(r)), builtpc, context)
      Commons.XYTABL(testtype, Amin(50.0F, GDPPCIP(r)), builtpci, context)

      ' UrbLandI is multiplied by population, so it acts as built land per person scaled by the
      ' table ratio.
      urbland = UrbLandI(r) * DeclareVars.POP(r) * builtpc / builtpci

      '...................
      'Changing conversion of other types of land into built up
      '...................

      builtchg = urbland - sld(r, 5)

      convrate = 0.01 * builtratio

      ' Growth of built land in a year is capped at 1% of non-built land, times builtratio.
      builtchg = Amin(builtchg, convrate * (landtot - DeclareVars.LD(r, 5)))

      'Catching extreme conditions to avoid negative numbers

      If builtchg < 0 And DeclareVars.LD(r, 5) + builtchg < 0.001 Then
        ' Shrinking built land always leaves 0.001 of it.
        builtchg = -(DeclareVars.LD(r, 5) - 0.001)
      End If

      'Distributing the converted land to other land types proportionately
      builtfromothers = 0.0F
      For c = 1 To 4
        ' Each of types 1–4 gives land in proportion to its size, e.g. builtchg 10, non-built 1000
        ' and LD 200 give 2.
        convland = builtchg * DeclareVars.LD(r, c) / (landtot - DeclareVars.LD(r, 5))

        'Catching extreme conditions to avoid negative numbers
        If DeclareVars.LD(r, c) - convland < 0.001 Then
          convland = DeclareVars.LD(r, c) - 0.001
        End If

        sld(r, c) = DeclareVars.LD(r, c) - convland
        builtfromothers = builtfromothers + convland
      Next c
      ' Type 5 gains only what was actually taken after the clamps, so the five types keep their
      ' sum.
      sld(r, 5) = DeclareVars.LD(r, 5) + builtfromothers

      ' Room to expand is the smaller of types 3 plus 4 and 110% of arable potential less
      ' cropland, with a floor of 2% of cropland.
      maxexp = Amin(DeclareVars.LD(r, 3) + DeclareVars.LD(r, 4), DeclareVars.landarablepot(r) * 1.1 - DeclareVars.LD(r, 1))
      maxexp = AMAX(maxexp, 0.02 * DeclareVars.LD(r, 1))
      If fIY = 1 Then
        MaxLandExpansionI(r) = maxexp
      End If
      ' The denominator floor caps expratio at 10.
      expratio = MaxLandExpansionI(r) / AMAX(0.1 * MaxLandExpansionI(r), maxexp)

      landsat(r) = (DeclareVars.landarablepot(r) - DeclareVars.LD(r, 1)) / DeclareVars.landarablepot(r)

      scld(r) = CLdI(r) * LDI(r, 1) * Math.Pow(expratio, 0.2) * ((DeclareVars.GDPPCP(r) / GDPPCPI(r)) ^ 0.3)

      '...................
      'Expansion of land needed for food production
      '...................

      agchg = 0.0F

      ' Cropland changes only when the room exceeds 10% of cropland and type 3 holds more than 2.
      If maxexp / AMAX(0.0001, DeclareVars.LD(r, 1)) > 0.1 And (DeclareVars.LD(r, 3) > 2.0F) Then
        ' Land investment divided by the cost per unit of land, less depreciation of existing
        ' cropland, gives the raw change.
        agchg = ((xm3 * DeclareVars.IALK(r) / DeclareVars.CLD(r)) * DeclareVars.ldcropm(r)) - DeclareVars.LD(r, 1) * DeclareVars.dkl

        If agchg > 0.0F Then
          If landsat(r) <= 0.7 Then
            ' Growth is scaled linearly below suitability 0.7 and rises to double at suitability
            ' 1.0.
            agchg = agchg * (landsat(r) / 0.7)
            agchg = Amin(maxexp, agchg)
          Else
            agchg = agchg * (1.0 + ((landsat(r) - 0.7) / 0.3))
            agchg = Amin(maxexp, agchg)
          End If
        End If

        ' Loss of cropland is limited to 10% a year.
        If agchg < 0.0F AndAlso agchg * -1.0F > 0.1 * DeclareVars.LD(r, 1) Then agchg = -0.1 * DeclareVars.LD(r, 1)

        'Adding a food constraint proxy to land expansion

        If (DeclareVars.GDPPCP(r) < 10.0F) Then
          If agchg < 0.0F Then
            foodgap = -DeclareVars.CLD(r) * agchg
            xm4 = xm3 * (1.0F - DeclareVars.IALK(r))
            inputadj = Amin(xm4 * 0.9, foodgap)
            agchg = agchg + inputadj / DeclareVars.CLD(r)
            SIALK(r) = Amin(1.0, DeclareVars.IALK(r) + (inputadj / AMAX(0.001, xm3)))
          End If
        End If
      Else
        agchg = 0.0F
        SIALK(r) = 0.0F
      End If

      cropgrass = sld(r, 3) + sld(r, 4)
      xm1 = sld(r, 3) / AMAX(0.001, cropgrass)


      speed = 0.0

      If (agchg > 0.0F) Then
        ' Expansion runs faster at lower GDP per capita and contraction faster at higher, bounded
        ' by 2.
        speed = Amin(2.0, AMAX(0.5, 1.0F + (15.0F - DeclareVars.GDPPCP(r))) * 0.02)
      Else
        speed = Amin(2.0, AMAX(0.5, 1.0F + (DeclareVars.GDPPCP(r) - 15.0F)) * 0.02)
      End If

      ' xm1 and speed set the part taken from type 3, and type 4 takes the rest; each is capped at
      ' 90% of its type.
      pc = (speed * agchg * xm1)
      pc = Amin(pc, sld(r, 3) * 0.9)

      pr = agchg - pc
      pr = Amin(pr, sld(r, 4) * 0.9)

      If (sld(r, 3) - pc) < 0.001 Then pc = AMAX(pc, -(sld(r, 3) - 0.001))

      If (sld(r, 4) - pr) < 0.001 Then pr = AMAX(pr, -(sld(r, 4) - 0.001))

      ' agchg is rebuilt from the clamped parts so type 1 gains exactly what types 3 and 4 lose.
      agchg = pc + pr

      sld(r, 3) = sld(r, 3) - pc
      sld(r, 4) = sld(r, 4) - pr

      'Adding back the land conversion into land type 1

      sld(r, 1) = sld(r, 1) + agchg
      '...................

      If (DeclareVars.GDPPCP(r) < 10.0F) Then
        ' Grazing land (type 2) grows by 0.5% of its initial area below 10 in GDPPCP, shrinks by
        ' 0.05% above 15, and is otherwise unchanged; it is then split between types 3 and 4 as
        ' above.
        agchg = 0.005 * LDI(r, 2)
      ElseIf (DeclareVars.GDPPCP(r) > 15.0F) Then
        agchg = -0.0005 * sld(r, 2)
      Else
        agchg = 0.0F
      End If

      cropgrass = sld(r, 3) + sld(r, 4)
      xm1 = sld(r, 3) / AMAX(0.001, cropgrass)

      pc = agchg * xm1

      pc = Amin(pc, sld(r, 3) * 0.9)

      pr = agchg - pc
      pr = Amin(pr, sld(r, 4) * 0.9)

      If (sld(r, 3) - pc) < 0.001 Then pc = sld(r, 3) - 0.001

      If (sld(r, 4) - pr) < 0.001 Then pr = sld(r, 4) - 0.001

      agchg = pc + pr

      sld(r, 3) = sld(r, 3) - pc
      sld(r, 4) = sld(r, 4) - pr
      sld(r, 2) = sld(r, 2) + agchg

      If DeclareVars.forestm(r) <> 1.0F AndAlso fIY > 1 Then

        ' forestm scales type 3 after the first year; growth is capped at a fifth of types 1 plus
        ' 2 and loss at a fifth of type 3.
        forestchg = sld(r, 3) * DeclareVars.forestm(r) - sld(r, 3)

        If forestchg > 0.0F Then
          forestlim = (sld(r, 1) + sld(r, 2)) / 5.0F
          forestchg = Amin(forestchg, forestlim)
        Else
          forestchg = AMAX(forestchg, -sld(r, 3) / 5.0F)
        End If

        ' The forest change is taken from types 1 and 2 in proportion to their areas.
        cropshare = sld(r, 1) / (sld(r, 1) + sld(r, 2))

        sld(r, 3) = sld(r, 3) + forestchg
        sld(r, 1) = sld(r, 1) - (forestchg * cropshare)
        sld(r, 2) = sld(r, 2) - (forestchg * (1.0F - cropshare))

      End If

      '...................
      'Adjusting SLD values to the total land
      '...................


      sldtot = 0.0F
      For c = 1 To 5
        ' Each type is clamped to 0.001–10000 and then rescaled, so the five again sum to landtot.
        sld(r, c) = AMAX(0.001, Amin(sld(r, c), 10000.0F))
        sldtot = sldtot + sld(r, c)
      Next c

      For c = 1 To 5
        sld(r, c) = sld(r, c) * landtot / AMAX(0.001, sldtot)
      Next c

      ' WFORST sums the current LD, not the new sld.
      If RegiontoSum(r) Then DeclareVars.WFORST = DeclareVars.WFORST + DeclareVars.LD(r, 3)

      'The relation of capital to the amount of land

      kagdep = DeclareVars.KAG(r) - (DeclareVars.KAG(r) / AMAX(DeclareVars.lks(1), 0.001))

      ' Next capital is depreciated capital plus the non-land share of investment, reduced by
      ' CIVDM.
      SKAG(r) = (kagdep + (xm3 * (1.0F - DeclareVars.IALK(r)))) * (1.0F - DeclareVars.CIVDM(r))

      SKAG(r) = AMAX(0.001, SKAG(r))

    Next r

    '...............................................................
    'AGRICULTURE SUPPLY update
    '...............................................................

    ' ...........................................................................
    ' The shortage amount is adjusted here based on the difference between
    '   food stocks and their target, controlling for agricultural demand and production
    ' ...........................................................................

    Dim slvhrdi, totagdem, totagp, totfstk, eg As Single
    Dim totagprod, demratio, herdtot As Single

    slvhrdi = 0.0F
    totagprod = 0.0F
    totfstk = 0.0F
    totagdem = 0.0F

    For r = 1 To NR
      If (RegiontoSum(r)) Then
        slvhrdi = slvhrdi + DeclareVars.LVHERD(r)
        totagdem = totagdem + DeclareVars.AGDEM(r, 2)
        totagprod = totagprod + DeclareVars.AGP(r, 2)
        totfstk = totfstk + DeclareVars.FSTOCK(r, 2)
      End If
    Next r

    totagp = totagdem + totagprod

    ' First-year demand is divided by 1.02, so the first demand ratio is 1.02.
    If fIY = 1 Then
      swfstockmeat = totfstk
      swagdemmeat = totagdem / 1.02F
    End If

    test = totfstk - (agdstl * totagp)
    fminlocal = totfstk - swfstockmeat

    eg = 0.0F

    ' eg comes from the gap between the summed food stock and the target agdstl times demand plus
    ' production, and from the stock change since last year.
    ADJSTR(agdstl * totagp, test, fminlocal, -0.15F, -0.3F, eg)

    demratio = totagdem / AMAX(0.001, swagdemmeat)

    ' When gdprext(1) is below -99, both factors are capped at 1.02.
    If DeclareVars.gdprext(1) < -99.0F Then
      eg = Amin(eg, 1.02)
      demratio = Amin(demratio, 1.02)
    End If

    slvhrdi = slvhrdi * demratio * eg

    swfstockmeat = totfstk
    swagdemmeat = totagdem

    herdtot = 0.0F
    For r = 1 To NR

      If (fIY = 1) Then

        nlvherd(r) = DeclareVars.LVHERD(r)
        SLDGR(r) = DeclareVars.LD(r, 2)
      Else

        If GRPS(1, r) = "Seychelles" Then
          ' This region keeps its herd unchanged, while the others scale by demand growth, grazing
          ' land growth, mulst and lvherdm.
          nlvherd(r) = slvhrd(r)
        Else
          nlvherd(r) = slvhrd(r) * DeclareVars.AGDEM(r, 2) / AMAX(0.0001, sagdem(r, 2)) *
                                   DeclareVars.LD(r, 2) / AMAX(0.0001, SLDGR(r)) * mulst(r, 2) * DeclareVars.lvherdm(r)
        End If

      End If

      If (RegiontoSum(r)) Then
        herdtot = herdtot + nlvherd(r)

      End If

    Next r

    For r = 1 To NR

      ' The global herd is split by these weights, so regions in the sum share the total, and
      ' regions outside it get values on the same scale.
      slvhrd(r) = slvhrdi * nlvherd(r) / herdtot
      SLDGR(r) = DeclareVars.LD(r, 2)

    Next r

    For r = 1 To NR
      SAGPTOT(r) = 0.0F
      SFDEMTOT(r) = 0.0F

      For c = 1 To 3

        ' The old sfprofitr is saved before being overwritten, so SSFProfitR lags two years.
        SSFProfitR(r, c) = sfprofitr(r, c)

        sfprofitr(r, c) = DeclareVars.FPROFITR(r, c)
        sagdem(r, c) = DeclareVars.AGDEM(r, c)
        SAGP(r, c) = DeclareVars.AGP(r, c)
        SFSTOCK(r, c) = DeclareVars.FSTOCK(r, c)

        SAGPTOT(r) = SAGPTOT(r) + DeclareVars.AGP(r, c)
        SFDEMTOT(r) = SFDEMTOT(r) + DeclareVars.FDEM(r, c)
      Next c

      SMalnPopP(r) = DeclareVars.MALNPOPP(r)


    Next r

  End Sub


  ''' <summary>
  ''' For each region, adds the partner regions' import-base changes weighted by normalized dyadic
  ''' flows over partner SMS times 1e9, scaled by xcadjsw and floored at zero; the column is then
  ''' rescaled to sum to wxc. mbasediffAgg is written by Savemdbasediff.
  ''' </summary>
  Private Sub UpdateXSPhysicalwithDyad(wxc As Single, ByRef xc As Single(,), f As Integer)
    Dim c, d As Integer
    Dim sxc As Single = 0.0F
    Dim sector As Integer = 1

    If DeclareVars.bilateralsw > 0 Then
      If DeclareVars.xcadjsw > 0 Then
        For c = 1 To NR
          xabsmodAgg(c, f) = 0.0F
          For d = 1 To NR
            xabsmodAgg(c, f) = xabsmodAgg(c, f) + Economy.SXDYAD_Norm(c, d, sector) / AMAX(Economy.SMS(d, sector) * 1.0E+9F, 1.0E-9) * mbasediffAgg(d, f)
          Next d

          xabsmodAgg(c, f) = xabsmodAgg(c, f) * DeclareVars.xcadjsw

          xc(c, f) = AMAX(xc(c, f) + xabsmodAgg(c, f), 0.0F)
          sxc = sxc + xc(c, f)

        Next c

        For c = 1 To NR
          ' A zero column sum leaves xc as it is.
          If sxc > 0 Then
            xc(c, f) = xc(c, f) * wxc / sxc
          End If
        Next c
      End If
    End If

  End Sub


  ''' <summary>
  ''' Records how each region's import base changed since the last call, measured against iAGM in
  ''' year 2, and keeps mbase for the next year's difference.
  ''' </summary>
  Private Sub Savemdbasediff(mbase As Single, R As Integer, f As Integer)

    If DeclareVars.bilateralsw > 0 Then
      If DeclareVars.xcadjsw > 0 Then
        If IY = 2 Then
          mbasediffAgg(R, f) = (mbase - iAGM(R, f))
        Else
          mbasediffAgg(R, f) = (mbase - smbaseAgg(R, f))
        End If
        smbaseAgg(R, f) = mbase
      End If
    End If

  End Sub


End Module
