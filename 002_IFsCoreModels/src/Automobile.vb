' Projects each region's car and truck totals, the split of those totals over car and truck types,
' vehicles per thousand people and the road death rate for a forecast, and builds the base-year
' values of these series during a data rebuild. ifsAuto1FirstYear must run before
' ifsAuto1AllbutFirstYear: it fills the module-level base-year arrays that every later year reads,
' and each later year scales or blends those saved values. Both methods end in AllSteps, which
' derives per-capita totals, vehicle counts and the death rate, and in year 1 fixes the death-rate
' shift used afterwards. AutoAggregator fills its country dictionaries once per instance and then
' sums them into model regions for each series that RebuildAutomobile queries.
Imports System.IO
Imports ifs.data
Imports ifs.core.Commons

<IFsModel("Automobile")>
Public Module Automobile

  ''' <summary>
  ''' Ratio of the base-year death rate to the formula estimate, set by AllSteps when IY is 1 and
  ''' multiplied onto the estimate in every later year.
  ''' </summary>
  Private DEATHTRPVShift() As Single
  ''' <summary>
  ''' Base-year death rate saved in year 1 and passed to StdErrorMultShift when a target is set.
  ''' </summary>
  Private DEATHTRPVI() As Single
  ''' <summary>
  ''' Base-year car totals copied from DeclareVars.carstot; later years scale them by population
  ''' growth or add the change in a table value to them.
  ''' </summary>
  Private carstoti() As Single
  Private Truckstoti() As Single
  ''' <summary>
  ''' Base-year cars per person (total divided by POP times a million), used as the base x-value of
  ''' the type-share tables so each later lookup is compared with its base-year lookup.
  ''' </summary>
  Private carstotpci() As Double
  Private truckstotpci() As Double
  ''' <summary>
  ''' Ratio of the observed base-year VehicFlPC to the curve value, rounded to six decimals; later
  ''' years multiply the curve by it, and a ratio of 1 or less also enables convergence toward the
  ''' curve.
  ''' </summary>
  Private VehicFlpcRI() As Double
  ''' <summary>
  ''' Base-year share of each of the 11 car types in the car total, normalized to add up to 1; later
  ''' years blend away from these shares.
  ''' </summary>
  Private carsi(,) As Single
  ''' <summary>
  ''' Base-year share of each of the 12 truck types, normalized like carsi.
  ''' </summary>
  Private trucksi(,) As Single
  ''' <summary>
  ''' Base-year population, the divisor of the population growth factor in the vehfuncsw 1 and 4
  ''' branches.
  ''' </summary>
  Private popi() As Single
  ''' <summary>
  ''' Copy of DeclareVars.TrucksFl, rewritten for each region every time AllSteps runs.
  ''' </summary>
  Private STRUCKSFL() As Single
  ''' <summary>
  ''' Base-year TRADSRAT at WVSCohorts, used by the vehfuncsw 3 formulas for the base-year value.
  ''' </summary>
  Private TRADSRATI() As Single
  Private SURVSEI() As Single
  ''' <summary>
  ''' Base-year value of the piecewise car curve when vehfuncsw is 4; later curve values are divided
  ''' by it, so the ratio is 1 at base-year GDP.
  ''' </summary>
  Private CarsCompI() As Single
  Private TrucksCompI() As Single
  ''' <summary>
  ''' Value term frozen in the first year GDPPCP reaches the car threshold; subtracting it makes the
  ''' adjustment zero in that year and track only later changes.
  ''' </summary>
  Private ValueBaseCars() As Single
  Private ValueBaseTrucks() As Single
  ''' <summary>
  ''' Marks whether ValueBaseCars has been frozen; the first year resets it to False when vehfuncsw
  ''' is 4.
  ''' </summary>
  Private ValueBaseCarsOn() As Boolean
  Private ValueBaseTrucksOn() As Boolean
  ''' <summary>
  ''' Index of the reference region whose population per land area sets the density shift of the
  ''' vehicle curve.
  ''' </summary>
  Private USidx As Integer
  ''' <summary>
  ''' Allowed yearly growth of VehicFlPC, first as a percent and then as a multiplier.
  ''' </summary>
  Private GrowthLimit As Single
  ''' <summary>
  ''' Previous year's VehicFlPC per region, the base of the growth cap; the first year re-sizes and
  ''' fills it.
  ''' </summary>
  Private SVEHICFLPC(NR) As Single

  ''' <summary>
  ''' Stores base-year vehicle values, curve values and ratios in the module arrays, sets base-year
  ''' truck fleets and limits VehicFlPC, then runs AllSteps. Every array read by
  ''' ifsAuto1AllbutFirstYear is sized and filled here, so that method fails or uses stale values if
  ''' this one has not run first.
  ''' </summary>
  Public Sub ifsAuto1FirstYear(context As IForecastContext)
    ' Arrays are indexed 0 to NR; all loops use positions 1 to NR.
    ReDim CarstotI(NR), truckstotI(NR), CarstotPCI(NR), TrucksTotPCI(NR), VehicFlpcRI(NR)
    '9/26/06 ORIGINAL ORDERED TOTAL VEHICLE SALES ESTIMATION EQUATIONS
    ReDim CarsI(NR, 11), TrucksI(NR, 12), POPI(NR)
    ReDim STrucksFl(NR), TradsRatI(NR), SURVSEI(NR), CarsCompI(NR), TrucksCompI(NR)
    ReDim ValueBaseCars(NR), ValueBaseTrucks(NR), ValueBaseCarsOn(NR), ValueBaseTrucksOn(NR)
    ReDim DEATHTRPVShift(NR), DEATHTRPVI(NR), SVEHICFLPC(NR)

    'MORTALITY FROM DRIVING
    'PREPARE "BASE YEAR" VALUES FOR USEFUL GDP PER CAPITA, WHICH MAY EXCEED 25K
    'SAVE PPP GDP PER CAPITABASE YEAR VALUE FOR USE IN ADJUSTING VALUE OF USEFUL GDP PER CAPITA IN THE FORECAST
    Dim EFFSHIFT As Single
    ' Holds the dimension-1 bucket (key and label) of the reference region.
    Dim ARECrow As New KeyValuePair(Of Short, String)


    ' The bucket key of the country label becomes the reference region index for the density
    ' comparison.
    ARECrow = context.GetDimension(1).Buckets.First(Function(S) S.Value.Equals("United States of America"))

    USIdx = ARECrow.Key
    ' A key of zero or below falls back to the California bucket, with the key clamped to at least
    ' 0.
    If USIdx <= 0 Then  '6/17/07 Changed location to lookup
      ARECrow = context.GetDimension(1).Buckets.First(Function(S) S.Value.Equals("US-California")) ' Changed to US-California in November 2019
      USIdx = AMAX(CInt(ARECrow.Key), 0)
    End If



    ' Double here, while the later-year method uses Single for the same quantities.
    Dim vfpcratio As Double = 0 'RESULT OF RELATING US VFPC TO VFPC OF EACH REGION
    Dim vfpcratioi As Double = 0


    ' Copies NR+1 elements, so position 0 is copied along with the regions.
    Array.Copy(DeclareVars.carstot, CarstotI, NR + 1)
    Array.Copy(DeclareVars.TrucksTot, truckstotI, NR + 1)
    Array.Copy(DeclareVars.POP, POPI, NR + 1)
    For cc As Integer = 1 To NR
      ' POP is floored at 0.001 so an empty region gives a large ratio instead of a division by
      ' zero; 20,000,000 cars with POP 50 gives 0.4.
      carstotPCI(cc) = DeclareVars.carstot(cc) / AMAX(0.001, DeclareVars.POP(cc)) / 1000000
      TrucksTotPCI(cc) = DeclareVars.TrucksTot(cc) / AMAX(0.001, DeclareVars.POP(cc)) / 1000000
      TradsRatI(cc) = DeclareVars.TRADSRAT(cc, WVSCohorts)
      SURVSEI(cc) = DeclareVars.SURVSE(cc, WVSCohorts)
      ' In mode 4 the base-year curve values are stored so later years can scale totals by current
      ' curve over base curve.
      If DeclareVars.vehfuncsw = 4 Then
        ' Piecewise-linear car curve in GDPPCIP; the segment ends nearly meet, for example 2.315
        ' gives about 0.000101 on both the first and second line. GDPPCIP 10 falls in the third
        ' segment: -0.006807 + 0.01799 = 0.011183.
        If GDPPCIP(cc) < 2.315 Then
          vfpcratio = -0.0000007485 + 0.000044 * GDPPCIP(cc)
        ElseIf GDPPCIP(cc) >= 2.315 And GDPPCIP(cc) < 4.305 Then
          vfpcratio = -0.0008709 + 0.0004199 * GDPPCIP(cc)
        ElseIf GDPPCIP(cc) >= 4.305 And GDPPCIP(cc) < 25 Then
          vfpcratio = -0.006807 + 0.001799 * GDPPCIP(cc)
        Else
          vfpcratio = 0.038168 + 0.0001 * (GDPPCIP(cc) - 25)
        End If
        ' Keeps the curve value positive, because later years divide by CarsCompI.
        If vfpcratio <= 0.0000001 Then vfpcratio = 0.0000001
        CarsCompI(cc) = vfpcratio
        ' Resetting the flag makes the later-year code freeze a new value base once GDPPCP crosses
        ' the threshold.
        ValueBaseCarsOn(cc) = False

        ' Truck curve with its own breakpoints; GDPPCIP 10 gives -0.001928 + 0.0079189 =
        ' 0.0059909.
        If GDPPCIP(cc) < 1.6518 Then
          vfpcratioi = 0.00002848 + 0.00004695 * GDPPCIP(cc)
        ElseIf GDPPCIP(cc) >= 1.6518 And GDPPCIP(cc) < 3.205 Then
          vfpcratioi = -0.0004303 + 0.0003246 * GDPPCIP(cc)
        ElseIf GDPPCIP(cc) >= 3.205 And GDPPCIP(cc) < 25 Then
          vfpcratioi = -0.001928 + 0.00079189 * GDPPCIP(cc)
        Else
          vfpcratioi = 0.01786925 + 0.0001 * (GDPPCIP(cc) - 25)
        End If
        ' Floor is lower than for cars; the stored value is a divisor for later years.
        If vfpcratioi <= 0.00000001 Then vfpcratioi = 0.00000001
        TrucksCompI(cc) = vfpcratioi
        ValueBaseTrucksOn(cc) = False
      End If


      ' Sums are reset per region so each region's shares are normalized on their own.
      Dim sumcars As Double = 0
      Dim sumtrucks As Double = 0
      'LOOP 2
      'NORMALIZE VEHICLE AVERAGE FOR CARS BY 1979-81 WEIGHTS
      For vc As Integer = 1 To 11 'NUMBER OF VEHICLE SIZE TYPES
        ' Share of each type in the total, with the total floored at 1; the next loop divides by
        ' the sum of shares (floored at 0.1) so they add to 1, for example shares summing to 0.8
        ' are each divided by 0.8.
        CarsI(cc, vc) = DeclareVars.cars(cc, vc) / AMAX(1, DeclareVars.carstot(cc))
        sumcars += CarsI(cc, vc)
      Next vc

      For vc As Integer = 1 To 11
        CarsI(cc, vc) = CarsI(cc, vc) / AMAX(0.1, sumcars)
      Next vc


      'LOOP 3
      'NORMALIZE VEHICLE AVERAGE FOR TRUCKS BY 1979-81 WEIGHTS
      For vt As Integer = 1 To 12 'NUMBER OF TRUCK SIZE TYPES
        ' Same normalization for the 12 truck types.
        TrucksI(cc, vt) = DeclareVars.Trucks(cc, vt) / AMAX(1, DeclareVars.TrucksTot(cc))
        sumtrucks += TrucksI(cc, vt)
      Next vt


      For vt As Integer = 1 To 12
        TrucksI(cc, vt) = TrucksI(cc, vt) / AMAX(0.1, sumtrucks)
      Next vt


      'TRUCKS "USEFUL" (NON-PASSENGER) SHIFT - SHIFT IMPACT COMMENCES AT GDPpc=5
      DeclareVars.TrucksFl(cc) = truckstotI(cc) * Amin(15, 5 + DeclareVars.GDPPCP(cc))  'EQ168            'MIN 163 IN COUNTRY02
      ' Per capita with POP times 1000 as divisor and POP floored at 0.001.
      DeclareVars.TrucksFlPC(cc) = DeclareVars.TrucksFl(cc) / AMAX(0.001, DeclareVars.POP(cc)) / 1000

      'EFFECT OF POP/LANDAREA IN REGION RELATIVE TO U.S.
      '9/7/10 Chnaged to POP only, not popgrow
      If DeclareVars.POP(cc) / DeclareVars.LANDAREA(cc) > DeclareVars.POP(USIdx) / DeclareVars.LANDAREA(USIdx) Then

        ' Shift is 38.8 times the density excess; an excess of 10 gives 388, and an excess of 20
        ' gives 776, which the next line caps at 426.
        EFFSHIFT = CSng(38.8 * (DeclareVars.POP(cc) / DeclareVars.LANDAREA(cc) - DeclareVars.POP(USIdx) / DeclareVars.LANDAREA(USIdx)))

        EFFSHIFT = CSng(Amin(EFFSHIFT, 426)) '5/12/09 FROM 900
      Else

        EFFSHIFT = CSng(0)

      End If
      'NATIONAL SHIFT TABLE WITH EFFECT OF POP/LANDAREA IN REGION RELATIVE TO U.S.
      Dim vehicflpci As Double = (852 - EFFSHIFT) * Math.Exp(-5.987 * Math.Exp(-0.2 * CDbl(DeclareVars.GDPPCP(cc).ToString))) ' calculates vehicleflperc1

      'calulates vehicleflpc ratio based upon vehicleflpci (initial value)
      VehicFlpcRI(cc) = Math.Round(DeclareVars.VehicFlPC(cc) / vehicflpci, 6)

      'MODIFY VALUE LIMITING BY VALUES IN VEHICFLPCM
      DeclareVars.VehicFlPC(cc) = DeclareVars.VehicFlPC(cc) * DeclareVars.vehicflpcm(cc)

      'IMPOSE USEFUL VEHICLE ECONOMIC LIMIT
      DeclareVars.VehicFlPC(cc) = AMAX(1, Amin(1000, DeclareVars.VehicFlPC(cc)))

      ' Saved as the base of next year's growth cap.
      SVEHICFLPC(cc) = DeclareVars.VehicFlPC(cc)

    Next cc



    ' Derives per-capita totals, vehicle counts and the year-1 death-rate shift from the values
    ' just set.
    AllSteps()

  End Sub


  ''' <summary>
  ''' Runs for each forecast year after the first, using the base-year arrays set by
  ''' ifsAuto1FirstYear. It sets car and truck totals by one of four methods chosen by vehfuncsw
  ''' (any other value leaves the totals as they are), splits totals over types by table lookups
  ''' blended from base-year shares, moves VehicFlPC along the density-shifted curve under a yearly
  ''' growth cap, and then calls AllSteps.
  ''' </summary>
  Public Sub ifsAuto1AllbutFirstYear(context As IForecastContext)
    'MAIN PROGRAM LOOP
    '4/21/05 THIS MODULE WAS COMPLETELY RESTRUCTURED IN LINE WITH New SPREADSHEET DOCUMENTATION
    Dim regiongroup As String = ""
    ' Reused for both the current and the base-year lookup in each branch, and for the car and
    ' then truck value.
    Dim vfpcratio As Single = 0 'RESULT OF RELATING US VFPC TO VFPC OF EACH REGION
    Dim vfpcratioi As Single = 0
    Dim carfraction As Single, truckfraction As Single, vehfuncfraction As Single
    Dim carfractioni As Single, truckfractioni As Single
    ' Years of blending so far, IY capped at the convergence period.
    Dim tyrsadj As Single
    Dim vehblend As Single

    Dim effshift As Single
    Dim sumcars As Single, sumtrucks As Single

    ' First pass sets the totals for every region; the type split below needs all totals done.
    For Cc As Integer = 1 To NR
      ' Mode 1 reads per-capita tables at current and base-year PPP GDP per capita; negative table
      ' results count as 0.
      If DeclareVars.vehfuncsw = 1 Then 'FALSE CARS AND TRUCKS BASED ON GDP
        regiongroup = "GDP/Capita (PPP) Versus Total Cars/Capita"
        XYtabl(regiongroup, DeclareVars.GDPPCP(Cc), vfpcratio, context)
        XYtabl(regiongroup, GDPPCIP(Cc), vfpcratioi, context)
        If vfpcratio <= 0 Then vfpcratio = 0
        If vfpcratioi <= 0 Then vfpcratioi = 0
        ' Base total scaled by population growth, plus the change in table value times POP times a
        ' million.
        DeclareVars.CarsTot(Cc) = CarstotI(Cc) * DeclareVars.POP(Cc) / POPI(Cc) + (vfpcratio - vfpcratioi) * DeclareVars.POP(Cc) * 1000000 'EQ16   'UNITS APPROPRIATE? IS POP (SHORT FOR GDP GROWTH TERM RIGHT?)    AMOUNT CALCULATED HERE WILL BE MULTIPLIED BY CUMULATIVE GROWTH RATE GRCTOT LATER
        ' The direct table value gains weight each year until IY reaches carsconv. With carsconv
        ' 20 and IY 5, the result is 15/20 of the line above and 5/20 of vfpcratio times POP times
        ' a million; from year 20 on only that count is left.
        TYRSADJ = Amin(CSng(IY), DeclareVars.carsconv)
        DeclareVars.CarsTot(Cc) = (DeclareVars.CarsTot(Cc) * (DeclareVars.carsconv - TYRSADJ) + vfpcratio * DeclareVars.POP(Cc) * 1000000 * TYRSADJ) / DeclareVars.carsconv 'EQ17
        ' Applies the exogenous multiplier, then floors the total at 1.
        DeclareVars.CarsTot(Cc) = AMAX(1, DeclareVars.CarsTot(Cc) * DeclareVars.Carstotm(Cc)) 'DETERMINED EXOGENOUSLY FROM SPREADSHEET 'PRESERVED 'EQ17
        ' Trucks Begin
        regiongroup = "GDP/Capita (PPP) Versus Total Trucks/Capita"
        XYtabl(regiongroup, DeclareVars.GDPPCP(Cc), vfpcratio, context)
        XYtabl(regiongroup, GDPPCIP(Cc), vfpcratioi, context)
        If vfpcratio <= 0 Then vfpcratio = 0
        If vfpcratioi <= 0 Then vfpcratioi = 0
        ' Same method for trucks with the truck table.
        DeclareVars.TrucksTot(Cc) = truckstotI(Cc) * DeclareVars.POP(Cc) / POPI(Cc) + (vfpcratio - vfpcratioi) * DeclareVars.POP(Cc) * 1000000 'EQ16   'UNITS APPROPRIATE? IS POP (SHORT FOR GDP GROWTH TERM RIGHT?)    AMOUNT CALCULATED HERE WILL BE MULTIPLIED BY CUMULATIVE GROWTH RATE GRCTOT LATER
        ' Same blend as for cars, over trucksconv years.
        TYRSADJ = Amin(CSng(IY), DeclareVars.trucksconv)
        DeclareVars.TrucksTot(Cc) = (DeclareVars.TrucksTot(Cc) * (DeclareVars.trucksconv - TYRSADJ) + vfpcratio * DeclareVars.POP(Cc) * 1000000 * TYRSADJ) / DeclareVars.trucksconv 'EQ17
        DeclareVars.TrucksTot(Cc) = AMAX(1, DeclareVars.TrucksTot(Cc) * DeclareVars.TrucksTotm(Cc)) 'DETERMINED EXOGENOUSLY FROM SPREADSHEET 'PRESERVED 'EQ17

      ElseIf DeclareVars.vehfuncsw = 4 Then 'curved lines are used in reference to PPP GDP

        ' Begin Cars
        If DeclareVars.GDPPCP(Cc) < 2.315 Then
          ' Mode 4 uses the same car curve as the first year but at current GDPPCP, so at
          ' base-year GDP the ratio to CarsCompI is 1.
          vfpcratio = CSng(-0.0000007485 + 0.000044 * DeclareVars.GDPPCP(Cc))
        ElseIf DeclareVars.GDPPCP(Cc) >= 2.315 And DeclareVars.GDPPCP(Cc) < 4.305 Then
          vfpcratio = CSng(-0.0008709 + 0.0004199 * DeclareVars.GDPPCP(Cc))
        ElseIf DeclareVars.GDPPCP(Cc) >= 4.305 And DeclareVars.GDPPCP(Cc) < 25 Then
          vfpcratio = CSng(-0.006807 + 0.001799 * DeclareVars.GDPPCP(Cc))
        Else
          vfpcratio = CSng(0.038168 + 0.0001 * (DeclareVars.GDPPCP(Cc) - 25))
        End If

        If ValueBaseCarsOn(Cc) = False And DeclareVars.GDPPCP(Cc) >= 4.305 Then
          ValueBaseCars(Cc) = CSng(-0.003865 * DeclareVars.SURVSE(Cc, WVSCohorts) + 0.0002075 * DeclareVars.TRADSRAT(Cc, WVSCohorts))
          ValueBaseCarsOn(Cc) = True
        End If

        ' Recomputed each year from the current SURVSE and TRADSRAT.
        Dim cars As Double = -0.003865 * DeclareVars.SURVSE(Cc, WVSCohorts) + 0.0002075 * DeclareVars.TRADSRAT(Cc, WVSCohorts) 'EQ488

        If DeclareVars.GDPPCP(Cc) >= 4.305 Then vfpcratio = CSng(vfpcratio + cars - ValueBaseCars(Cc)) 'EQ 489
        'have seen instance where this went negative in 2089, VFPCRATIO needs lower bound of 0.0000001
        If vfpcratio <= 0.0000001 Then vfpcratio = CSng(0.0000001)    'WAS 0.000000083
        ' Base total times population growth times curve over base curve; base 20,000,000, POP 50
        ' to 55 and curve 0.02 against 0.011183 give 20,000,000 * 1.1 * 1.788, about 39,350,000.
        DeclareVars.CarsTot(Cc) = CarstotI(Cc) * DeclareVars.POP(Cc) / POPI(Cc) * (vfpcratio / CarsCompI(Cc)) 'EQ491
        ' Applies the exogenous multiplier, then floors at 1.
        DeclareVars.CarsTot(Cc) = AMAX(1, DeclareVars.CarsTot(Cc) * DeclareVars.Carstotm(Cc))
        '  Trucks Begin
        If DeclareVars.GDPPCP(Cc) < 1.6518 Then
          ' Truck curve, same segments as the base-year truck curve.
          vfpcratio = CSng(0.00002848 + 0.00004695 * DeclareVars.GDPPCP(Cc))
        ElseIf DeclareVars.GDPPCP(Cc) >= 1.6518 And DeclareVars.GDPPCP(Cc) < 3.205 Then
          vfpcratio = CSng(-0.0004303 + 0.0003246 * DeclareVars.GDPPCP(Cc))
        ElseIf DeclareVars.GDPPCP(Cc) >= 3.205 And DeclareVars.GDPPCP(Cc) < 25 Then
          vfpcratio = CSng(-0.001928 + 0.00079189 * DeclareVars.GDPPCP(Cc))
        Else
          vfpcratio = CSng(0.01786925 + 0.0001 * (DeclareVars.GDPPCP(Cc) - 25))
        End If

        'ADJUSTMENT TO VFPC RATIO FOR BELOW MIDDLE GDPPCP
        If ValueBaseTrucksOn(Cc) = False And DeclareVars.GDPPCP(Cc) >= 3.205 Then
          ' Frozen in the first year GDPPCP reaches 3.205, a lower threshold than for cars.
          ValueBaseTrucks(Cc) = CSng(-0.000123 * DeclareVars.SURVSE(Cc, WVSCohorts) - 0.001974 * DeclareVars.TRADSRAT(Cc, WVSCohorts)) 'ADDED TO EACH COUNTRY COEFFICIENTS IN COUNtrY02
          ValueBaseTrucksOn(Cc) = True
        End If

        Dim trucks As Double = -0.000123 * DeclareVars.SURVSE(Cc, WVSCohorts) - 0.001974 * DeclareVars.TRADSRAT(Cc, WVSCohorts)


        ' Below the threshold the value term is not applied.
        If DeclareVars.GDPPCP(Cc) >= 3.205 Then vfpcratio = CSng(vfpcratio + trucks - ValueBaseTrucks(Cc))
        'have seen instance where this goes negative in 2090, VFPCRATIO needs lower bound of 0.00000000835
        If vfpcratio <= 0.00000001 Then vfpcratio = CSng(0.00000001)
        'changed try of tot trucks don't match base year. due to rounding errors and data source differences
        'May 2021
        Dim digits As Integer = CStr(CInt(truckstotI(Cc))).Length
        ' Decimals kept are 7 minus the digit count of the base total, never below 0: a base of
        ' 250,000 (6 digits) keeps one decimal, 12,345,678 keeps none.
        digits = AMAX(7 - digits, 0)
        ' Same scaling as for cars, rounded as set above so the result keeps about seven
        ' significant digits.
        DeclareVars.TrucksTot(Cc) = Math.Round(truckstotI(Cc) * DeclareVars.POP(Cc) / POPI(Cc) * (vfpcratio / TrucksCompI(Cc)), digits)
        ' Applies the exogenous multiplier, then floors at 1.
        DeclareVars.TrucksTot(Cc) = AMAX(1, DeclareVars.TrucksTot(Cc) * DeclareVars.TrucksTotm(Cc))

      ElseIf DeclareVars.vehfuncsw = 2 Then 'NUBER SERIES IS ELIMINATED AND THE REPLACED WITH CAR SERIES IS APPLIED   COUNTRY02
        'DETERMINE TOTAL CARS ESTIMATE FROM TOTAL GDP                                            COUNTRY02
        regiongroup = "GDP Versus Total Car Sales"
        ' Mode 2 reads tables of total sales against total GDP, not per capita, so no population
        ' factor follows.
        XYtabl(regiongroup, DeclareVars.GDP(Cc), vfpcratio, context)
        XYtabl(regiongroup, Economy.GDPI(Cc), vfpcratioi, context)
        If vfpcratio <= 0 Then vfpcratio = 0
        If vfpcratioi <= 0 Then vfpcratioi = 0


        ' Table results are multiplied by 1000 before use as counts.
        vfpcratio *= 1000 'converting back
        vfpcratioi *= 1000
        ' Base total plus the change between current and base table values.
        DeclareVars.CarsTot(Cc) = CarstotI(Cc) + (vfpcratio - vfpcratioi) 'EQ487

        TYRSADJ = Amin(CSng(IY), DeclareVars.carsconv)
        ' Same blend as mode 1, toward the table value itself.
        DeclareVars.CarsTot(Cc) = (DeclareVars.CarsTot(Cc) * (DeclareVars.carsconv - TYRSADJ) + vfpcratio * TYRSADJ) / DeclareVars.carsconv 'EQ17

        DeclareVars.CarsTot(Cc) = AMAX(1, DeclareVars.CarsTot(Cc) * DeclareVars.Carstotm(Cc)) 'DETERMINED EXOGENOUSLY FROM SPREADSHEET

        ' Begin Trucks

        regiongroup = "GDP Versus Total Truck Sales"
        ' Same steps for trucks with the truck sales table.
        XYtabl(regiongroup, DeclareVars.GDP(Cc), vfpcratio, context)
        XYtabl(regiongroup, Economy.GDPI(Cc), vfpcratioi, context)

        If vfpcratio <= 0 Then vfpcratio = 0
        If vfpcratioi <= 0 Then vfpcratioi = 0

        vfpcratio *= 1000 'convert to thousands
        vfpcratioi *= 1000

        ' Base truck total plus the change in the scaled table value.
        DeclareVars.TrucksTot(Cc) = truckstotI(Cc) + (vfpcratio - vfpcratioi) 'EQ487

        TYRSADJ = Amin(CSng(IY), DeclareVars.trucksconv)
        DeclareVars.TrucksTot(Cc) = (DeclareVars.TrucksTot(Cc) * (DeclareVars.trucksconv - TYRSADJ) + vfpcratio * TYRSADJ) / DeclareVars.trucksconv 'EQ17
        DeclareVars.TrucksTot(Cc) = AMAX(1, DeclareVars.TrucksTot(Cc) * DeclareVars.TrucksTotm(Cc)) 'DETERMINED EXOGENOUSLY FROM SPREADSHEET

      ElseIf DeclareVars.vehfuncsw = 3 Then 'NUMBER SERIES IS ELIMINATED AND THE REPLACED WITH CAR SERIES IS APPLIED   COUNTRY02

        ' Mode 3 uses a log formula in GDPPCP and TRADSRAT, so GDPPCP must be above zero for a
        ' finite result; GDPPCP 10 and TRADSRAT 0.5 give 0.095 + 0.860 - 0.169 = 0.786.
        vfpcratio = CSng(0.095 + 0.3735 * Math.Log(DeclareVars.GDPPCP(Cc)) - 0.3388 * DeclareVars.TRADSRAT(Cc, WVSCohorts)) 'EQ483   'PPP    changed to 3 card functional form in Country02
        ' Same formula at base-year GDP and the stored base-year TRADSRAT.
        vfpcratioi = CSng((0.095 + 0.3735 * Math.Log(GDPPCIP(Cc)) - 0.3388 * TradsRatI(Cc)))       'changed from 5 card functional form to 3 card functional form


        ' Per-GDP rate times GDP times 1000 gives a count; the base value uses base-year GDP.
        vfpcratio = vfpcratio * DeclareVars.GDP(Cc) * 1000
        vfpcratioi = vfpcratioi * Economy.GDPI(Cc) * 1000





        ' Negative counts are floored at 0 before the change is taken.
        If vfpcratio <= 0 Then vfpcratio = 0
        If vfpcratioi <= 0 Then vfpcratioi = 0


        ' Base total plus the change in formula counts, then blended toward the formula count.
        DeclareVars.CarsTot(Cc) = CarstotI(Cc) + (vfpcratio - vfpcratioi)

        TYRSADJ = Amin(CSng(IY), DeclareVars.carsconv)
        DeclareVars.CarsTot(Cc) = (DeclareVars.CarsTot(Cc) * (DeclareVars.carsconv - TYRSADJ) + vfpcratio * TYRSADJ) / DeclareVars.carsconv 'EQ17

        DeclareVars.CarsTot(Cc) = AMAX(1, DeclareVars.CarsTot(Cc) * DeclareVars.Carstotm(Cc)) 'DETERMINED EXOGENOUSLY FROM SPREADSHEET

        ' Trucks

        vfpcratio = CSng(0.095 + 0.0075886 * DeclareVars.GDPPCP(Cc) - 0.25333 * DeclareVars.TRADSRAT(Cc, WVSCohorts)) ' EQ484   'changed to 3 card functional form in Country02
        vfpcratioi = CSng((0.095 + 0.0075886 * GDPPCIP(Cc) - 0.25333 * TradsRatI(Cc))) ' changed from 5 card functional form to 3 card functional form


        ' Scaled by current and base-year GDP like the car counts.
        vfpcratio = vfpcratio * DeclareVars.GDP(Cc) * 1000
        vfpcratioi = vfpcratioi * Economy.GDPI(Cc) * 1000

        If vfpcratio <= 0 Then vfpcratio = 0
        If vfpcratioi <= 0 Then vfpcratioi = 0
        ' Base truck total plus the change, then blended and limited as for cars.
        DeclareVars.TrucksTot(Cc) = truckstotI(Cc) + (vfpcratio - vfpcratioi) 'EQ487

        TYRSADJ = Amin(CSng(IY), DeclareVars.trucksconv)
        DeclareVars.TrucksTot(Cc) = (DeclareVars.TrucksTot(Cc) * (DeclareVars.trucksconv - TYRSADJ) + vfpcratio * TYRSADJ) / DeclareVars.trucksconv 'EQ17
        DeclareVars.TrucksTot(Cc) = AMAX(1, DeclareVars.TrucksTot(Cc) * DeclareVars.TrucksTotm(Cc)) 'DETERMINED EXOGENOUSLY FROM SPREADSHEET
      End If

    Next Cc

    'OTHER LOOPS FOR CARS AND TRUCKS

    sumcars = 0
    sumtrucks = 0


    ' Second pass splits each car total over the 11 types.
    For Cc As Integer = 1 To NR
      sumcars = 0
      For vc As Integer = 1 To 11
        ' Table name ends with the label of type vc taken from GRPS row 11.
        regiongroup = "CarsTot Versus Cars" & GRPS(11, vc)
        ' Looked up at current cars per person; the next call uses the base-year value.
        XYtabl(regiongroup, DeclareVars.CarsTot(Cc) / AMAX(0.001, DeclareVars.POP(Cc)) / 1000000, carfraction, context)
        XYtabl(regiongroup, CarsTotPCI(Cc), carfractioni, context)
        ' Keeps the current fraction from falling more than 10% below the base-year fraction.
        If carfraction < 0.9 * carfractioni Then carfraction = CSng(0.9 * carfractioni)
        ' If either lookup is zero or negative both become 1, which makes the ratio below 1.
        If carfraction <= 0 Or carfractioni <= 0 Then carfraction = 1 : carfractioni = 1
        ' Current over base fraction, with the base floored at 0.000001.
        vehfuncfraction = (carfraction) / AMAX(0.000001, carfractioni)                                                'EQ262 1+(ln(...)-mean)/1.5                                   'EQ262
        TYRSADJ = Amin(CSng(IY), DeclareVars.carsconv)
        '   'FIXES SPEED OF TRANSITION WHICH DIFFERS BY OUTPUT TYPE
        vehblend = (CarsI(Cc, vc) * (DeclareVars.carsconv - TYRSADJ) + carfraction * TYRSADJ) / AMAX(1, DeclareVars.carsconv)
        ' Negative products are floored at 0 before multiplying by the total and the type
        ' multiplier.
        DeclareVars.CARS(Cc, vc) = AMAX(0, vehblend * vehfuncfraction) * DeclareVars.CarsTot(Cc) * DeclareVars.carsm(Cc, vc)
        sumcars += DeclareVars.CARS(Cc, vc)
      Next vc

      For vc As Integer = 1 To 11
        ' Rescales so the types add to CarsTot (sum floored at 1); carsm therefore shifts the mix
        ' but not the total.
        DeclareVars.CARS(Cc, vc) = DeclareVars.CARS(Cc, vc) * DeclareVars.CarsTot(Cc) / AMAX(1, sumcars)
      Next vc
    Next Cc

    ' Same split for the 12 truck types, followed by the VehicFlPC update for the region.
    For Cc As Integer = 1 To NR

      sumtrucks = 0
      For vt As Integer = 1 To 12
        regiongroup = "TrucksTot Versus Trucks" & GRPS(12, vt)
        XYtabl(regiongroup, DeclareVars.TrucksTot(Cc) / AMAX(0.001, DeclareVars.POP(Cc)) / 1000000, truckfraction, context)
        XYtabl(regiongroup, TrucksTotPCI(Cc), truckfractioni, context)
        ' Same 90% floor as for cars.
        If truckfraction < 0.9 * truckfractioni Then truckfraction = CSng(0.9 * truckfractioni)

        If truckfraction <= 0 Or truckfractioni <= 0 Then truckfraction = 1 : truckfractioni = 1
        vehfuncfraction = (truckfraction) / AMAX(0.000001, truckfractioni)                                                'EQ262 1+(ln(...)-mean)/1.5                                   'EQ262
        TYRSADJ = Amin(CSng(IY), DeclareVars.trucksconv)
        '   'FIXES SPEED OF TRANSITION WHICH DIFFERS BY OUTPUT TYPE
        vehblend = (TrucksI(Cc, vt) * (DeclareVars.trucksconv - TYRSADJ) + truckfraction * TYRSADJ) / AMAX(1, DeclareVars.trucksconv)
        DeclareVars.Trucks(Cc, vt) = AMAX(0, vehblend * vehfuncfraction) * DeclareVars.TrucksTot(Cc) * DeclareVars.Trucksm(Cc, vt)
        sumtrucks += DeclareVars.Trucks(Cc, vt)
      Next vt


      For vt As Integer = 1 To 12
        ' Rescales so truck types add to TrucksTot.
        DeclareVars.Trucks(Cc, vt) = DeclareVars.Trucks(Cc, vt) * DeclareVars.TrucksTot(Cc) / AMAX(1, sumtrucks)
      Next vt


      'EFFECT OF POP/LANDAREA IN REGION RELATIVE TO U.S.
      effshift = 0
      '9/7/10 Chnaged to POP only, not popgrow
      If DeclareVars.POP(Cc) / DeclareVars.LANDAREA(Cc) > DeclareVars.POP(USIdx) / DeclareVars.LANDAREA(USIdx) Then

        ' Same density shift as the first year, from current population.
        effshift = CSng(38.8 * (DeclareVars.POP(Cc) / DeclareVars.LANDAREA(Cc) - DeclareVars.POP(USIdx) / DeclareVars.LANDAREA(USIdx)))

        effshift = CSng(Amin(effshift, 426))

      Else

        effshift = CSng(0)

      End If
      'combine based upon values calculated above
      Dim vehicflpci As Double = (852 - effshift) * Math.Exp(-5.987 * Math.Exp(-0.2 * DeclareVars.GDPPCP(Cc))) ' calculates vehicleflperc1

      ' Current curve value times the base-year ratio; values are then converged toward the curve
      ' when that ratio is 1 or less, multiplied by vehicflpcm, and the shift is dropped from the
      ' cap when the ratio is above 1.
      DeclareVars.VehicFlPC(Cc) = CSng(VehicFlpcRI(Cc) * vehicflpci)                                          'CORRECTED 4/25/05

      'ADDED 8/95 @SUFLAG =0 TO SET IDENTICAL LIMITS REGARDLESS OF GLOBAL SETTING

      'ONLY EXCEPTION IS THAT AS MODEL RESULTS AND LIMITS DIVERGE THE FUNCTION IS ALREADY TOO COMPLEX TO SAY THAT THERE IS A REASON TO SLOW IT DOWN
      If VehicFlpcRI(Cc) <= 1 Then _
         DeclareVars.VehicFlPC(Cc) = ConvergeOverTime(DeclareVars.VehicFlPC(Cc), CSng(vehicflpci), 100)     'THIS OVERRIDES THE ABOVE SPEED OF TRANSITIONS SETTING

      'MODIFY VALUE LIMITING BY VALUES IN VEHICFLPCM
      DeclareVars.VehicFlPC(Cc) = DeclareVars.VehicFlPC(Cc) * DeclareVars.vehicflpcm(Cc)

      ' THEREFORE DESIGN A SERIES OF LIMITS WHICH ARE THE RECIPIROCAL OF THE FUNCTIONAL FORM

      '5/6/09 Only apply original lmits if original form > 1
      If VehicFlpcRI(Cc) > 1 Then effshift = 0


      ' Growth cap in percent from last year's value: 3 + 17 * (300 - shift - S) / (299 - shift)
      ' below 300 - shift, then a line from 3 to 1 up to 600 - shift, then falling to 0 at 852 -
      ' shift. With no shift, S = 100 gives 14.37, S = 450 gives 2 and S = 700 gives 0.60; the
      ' pieces meet at 300 and 600.
      If SVEHICFLPC(Cc) < 300 - effshift Then
        growthlimit = 3 + 17 * (300 - effshift - SVEHICFLPC(Cc)) / (300 - effshift - 1)
      ElseIf SVEHICFLPC(CC) < 600 - effshift Then
        growthlimit = 1 + 2 * (600 - effshift - SVEHICFLPC(CC)) / 300
      Else
        ' Above 852 - shift this is negative, so the cap forces the value down.
        growthlimit = (852 - effshift - SVEHICFLPC(CC)) / 252
      End If


      ' Percent to multiplier, 2 becoming 1.02.
      growthlimit = 1 + (growthlimit / 100)
      ' Only caps growth; the value is floored at 1 but may fall by any amount.
      DeclareVars.VehicFlPC(Cc) = AMAX(1, Amin(SVEHICFLPC(Cc) * growthlimit, DeclareVars.VehicFlPC(Cc)))
      ' Becomes the base of next year's cap.
      SVEHICFLPC(Cc) = DeclareVars.VehicFlPC(Cc)


    Next Cc


    ' Completes the year with the totals and VehicFlPC just set.
    AllSteps()

  End Sub


  ''' <summary>
  ''' Derives the per-year outputs from the current totals and VehicFlPC for every region:
  ''' per-capita totals, vehicle counts and the road death rate. In year 1 it turns the data death
  ''' rate into a shift over the formula estimate; in later years the estimate times that shift, a
  ''' multiplier and an optional target factor gives the rate.
  ''' </summary>
  Private Sub AllSteps()


    'TO COMPLETE EACH YEARS RESULTS THIS CALL IS AVAILABLE FOR EACH REMAINING YEARS OF THE FORECAST
    For Cc As Integer = 1 To NR
      ' Per capita with divisor POP times a million, floored at 0.001.
      DeclareVars.CarsAlPC(Cc) = DeclareVars.CarsTot(Cc) / AMAX(0.001, DeclareVars.POP(Cc) * 1000000) 'CURRENTLY SET TO 1 MILLION INSTEAD OF 1,000 SEE EQ458     'RESULTS ARE IN CONSISTENT UNITS TO THEIR USE FOR CALCULATING TRANSPORATION EMISSIONS
      DeclareVars.TrucksAlPC(Cc) = DeclareVars.TrucksTot(Cc) / AMAX(0.001, DeclareVars.POP(Cc) * 1000000) 'CURRENTLY SET TO 1 MILLION INSTEAD OF 1,000 SEE EQ458     'RESULTS ARE IN CONSISTENT UNITS TO THEIR USE FOR CALCULATING TRANSPORATION EMISSIONS
      STrucksFl(Cc) = DeclareVars.TrucksFl(Cc)

      ' VehicFlPC is per thousand people, so count is VehicFlPC times POP times 1000.
      DeclareVars.VehiclesTot(Cc) = DeclareVars.VehicFlPC(Cc) * DeclareVars.POP(Cc) * 1000

      Dim DeathTrpvEst As Single                'DEATHTRPVI WAS USED, NOT DEATHTRPV(CC), IT IS REFERENCED AS DEATHTRPVI IN EOMLITE
      ' The estimate is computed only for a positive VehicFlPC.
      If DeclareVars.VehicFlPC(Cc) > 0 Then
        ' Yearly 1% decline of the estimate: 1 in year 1, 0.99 ^ 10 = 0.904 in year 11.
        Dim CRIT89 As Single = 0.99 ^ (IY - 1)                                        'SET TO .99 FROM .998 IN COUNTRY02, modified by .995^IY  at that time
        ' Population cancels: the expression equals 30 times VehicFlPC to the power -2/3, so
        ' VehicFlPC 400 gives 30 / 54.3 = 0.553.
        DeathTrpvEst = CSng(0.0003 * (DeclareVars.VehicFlPC(Cc) * 1.0E+15 * DeclareVars.POP(Cc) ^ 3) ^ 0.3333333333333333 _
                 / (DeclareVars.VehicFlPC(Cc) * DeclareVars.POP(Cc))) 'EQ73            ' calculation of deaths that depends upon life expectancy
        DeathTrpvEst = DeathTrpvEst * CRIT89
      End If

      'SIMPLIFIED AND ADDED SETAR SHOCK CALL WHICH DRAMATICILY SHORTENED THIS UNCTION - 1/28/05
      Dim tempdc As Single, tempm As Single
      tempdc = 9.49 'coefficients of optional adjustment restoring function



      ' Year 1 calibrates the shift instead of producing a new rate.
      If IY = 1 Then
        ' Without a data value the estimate becomes the rate and is zeroed so the shift below is
        ' 1.
        If DeclareVars.DEATHTRPV(Cc) = 0 Then DeclareVars.DEATHTRPV(Cc) = DeathTrpvEst : DeathTrpvEst = 0
        If DeathTrpvEst <> 0 Then
          ' Data over estimate, so estimate times shift reproduces the data in year 1.
          DEATHTRPVShift(Cc) = CSng(DeclareVars.DEATHTRPV(Cc) / DeathTrpvEst)             'THIS VARIABLE IS THE STOCK SHIFT INDICATOR WHICH IS CALCULATED FOR VEHICFLPC BUT THEN USED IN MORTALITY CODE
        Else
          DEATHTRPVShift(Cc) = CSng(1)
        End If

        ' Stored as the base value passed to StdErrorMultShift.
        DEATHTRPVI(Cc) = DeclareVars.DEATHTRPV(Cc)
      Else

        Dim deathtrpvmin As Single = 0
        ' A nonzero target makes StdErrorMultShift supply a multiplier from the target value and
        ' its year offset from FirstYear; otherwise the multiplier is 1.
        If DeclareVars.deathtrpvsetar(Cc) <> 0 Then
          tempm = StdErrorMultShift(tempdc, DeathTrpvEst, DEATHTRPVShift(Cc), DEATHTRPVShift(Cc), DeclareVars.deathtrpvsetar(Cc), CInt(FirstYear + DeclareVars.deathtrpvseyrtar(Cc)), CShort(FirstYear + IY) - 1, DEATHTRPVI(Cc), FirstYear)
        Else
          tempm = CSng(1)
        End If

        ' Estimate times shift, exogenous multiplier and target factor, clamped to the range 0 to
        ' 1000.
        DeclareVars.DEATHTRPV(Cc) = Amin(AMAX(DeathTrpvEst * DEATHTRPVShift(Cc) * DeclareVars.deathtrpvm(Cc) * tempm, deathtrpvmin), 1000)
      End If

    Next Cc
  End Sub

  ''' <summary>
  ''' Empty initialisation hook for the rebuild stage.
  ''' </summary>
  <IFsModelInit(ExecutionStage.Rebuild)>
  Public Sub Configure(context As IRebuildContext)
  End Sub

  ''' <summary>
  ''' Empty initialisation hook for the forecast stage.
  ''' </summary>
  <IFsModelInit(ExecutionStage.Forecast)>
  Public Sub Configure(context As IForecastContext)
  End Sub

  ''' <summary>
  ''' Builds base-year country values for the vehicle series and sums them into model regions.
  ''' PreProcess fills all dictionaries once per instance from database rows, regression estimates
  ''' and imported assets; each Regionalize call then selects one series by name and groups it by
  ''' region.
  ''' </summary>
  Public Class AutoAggregator
    Inherits DefaultSumAggregator

    ''' <summary>
    ''' Per-country dictionaries keyed by country name, filled by PreProcess.
    ''' </summary>
    Private Property CCarsTotal As IDictionary(Of String, Single?)
    Private Property CTrucksTotal As IDictionary(Of String, Single?)
    Private Property CVehiclesTotal As IDictionary(Of String, Single?)
    ''' <summary>
    ''' Per-country arrays of type counts, positions 1 to 11 for cars and 1 to 12 for trucks in
    ''' dimension bucket order.
    ''' </summary>
    Private Property CCarsType As IDictionary(Of String, Single?())
    Private Property CTrucksType As IDictionary(Of String, Single?())
    Private Property CVehicFlpc As IDictionary(Of String, Single?)
    Private Property CGDPPCP As IDictionary(Of String, Single?)
    Private Property CPOP As IDictionary(Of String, Single?)
    Private Property CLandArea As IDictionary(Of String, Single?)
    ''' <summary>
    ''' Makes PreProcess run only once however many series are regionalized.
    ''' </summary>
    Private Property processed As Boolean

    ''' <summary>
    ''' Fills totals, type counts and vehicles per thousand for every country. Missing data are
    ''' estimated from regressions, so the imported GDP, population and land area assets must cover
    ''' every country in the table and the regionalization.
    ''' </summary>
    Private Sub PreProcess(cntx As IRebuildFacade)
      If processed Then Return
      ' Appends a progress line to a file in the run folder and closes it at once.
      Dim progress As New StreamWriter(cntx.PutFdrvRun & "progress.txt", True)
      progress.WriteLine("Processing Data on Automobiles - Please Wait")
      progress.Close()

      CGDPPCP = cntx.Fetch(Of IDictionary(Of String, Single?))("CGDPPCP")
      CPOP = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP")
      CLandArea = cntx.Fetch(Of IDictionary(Of String, Single?))("CLandArea")

      CCarsTotal = New Dictionary(Of String, Single?)
      CTrucksTotal = New Dictionary(Of String, Single?)
      CVehiclesTotal = New Dictionary(Of String, Single?)
      CCarsType = New Dictionary(Of String, Single?())
      CTrucksType = New Dictionary(Of String, Single?())
      CVehicFlpc = New Dictionary(Of String, Single?)

      Dim sumCars As Single?, sumTrucks As Single?

      Using dbContext As New IFsCoVaTraContext
        ' Estimators of per-capita totals from PPP GDP per capita, used only where the table has
        ' no value.
        Dim carsEstimator As SeriesEstimator = cntx.GetRegression("GDP/Capita (PPP) Versus Total Cars/Capita").ToEstimator(New IDictionary(Of String, Single?)() {CGDPPCP})
        Dim trucksEstimator As SeriesEstimator = cntx.GetRegression("GDP/Capita (PPP) Versus Total Trucks/Capita").ToEstimator(New IDictionary(Of String, Single?)() {CGDPPCP})
        ' Each country must appear once; a second row for the same country makes Add throw.
        For Each row As Automobiles In dbContext.Automobiles
          CCarsTotal.Add(row.Country, row.CarsTot)
          ' A zero or missing total is replaced by the estimate, floored at 0.001 per person,
          ' times POP times a million and floored at 2; 0.2 with POP 10 gives 2,000,000.
          If CCarsTotal(row.Country) = 0 Or CCarsTotal(row.Country) Is Nothing Then
            CCarsTotal(row.Country) = carsEstimator.Invoke(row.Country)
            CCarsTotal(row.Country) = AMAX(0.001F, CCarsTotal(row.Country))
            CCarsTotal(row.Country) = AMAX(2.0F, CCarsTotal(row.Country) * CPOP(row.Country) * 1000000)
          End If

          CTrucksTotal.Add(row.Country, row.TrucksTot)
          If CTrucksTotal(row.Country) = 0 Or CTrucksTotal(row.Country) Is Nothing Then
            CTrucksTotal(row.Country) = trucksEstimator.Invoke(row.Country)
            CTrucksTotal(row.Country) = AMAX(0.001F, CTrucksTotal(row.Country))
            CTrucksTotal(row.Country) = AMAX(2.0F, CTrucksTotal(row.Country) * CPOP(row.Country) * 1000000)
          End If

          ' Vehicle count is cars plus trucks after any estimates.
          CVehiclesTotal(row.Country) = CCarsTotal(row.Country) + CTrucksTotal(row.Country)

          ' Sized 12 and 13 so positions 1 to 11 and 1 to 12 match the dimension buckets.
          Dim carTypes As Single?() = New Single?(11) {}
          Dim truckTypes As Single?() = New Single?(12) {}
          CCarsType.Add(row.Country, carTypes)
          For i As Integer = 1 To 11
            ' Maps the bucket label at position i to the matching column, so array order follows
            ' the dimension, not the table; an unmatched label leaves Nothing, later filled from
            ' the regression.
            Select Case cntx.GetDimension(11).Buckets(CShort(i))
              Case "Mini"
                CCarsType(row.Country)(i) = row.Mini
              Case "Small"
                CCarsType(row.Country)(i) = row.Small
              Case "LowMed"
                CCarsType(row.Country)(i) = row.LowMed
              Case "Interm"
                CCarsType(row.Country)(i) = row.Interm
              Case "UpMed"
                CCarsType(row.Country)(i) = row.UpMed
              Case "Large"
                CCarsType(row.Country)(i) = row.Large
              Case "High"
                CCarsType(row.Country)(i) = row.High
              Case "LFamWag"
                CCarsType(row.Country)(i) = row.LFamWag
              Case "SFamWag"
                CCarsType(row.Country)(i) = row.SFamWag
              Case "SportL"
                CCarsType(row.Country)(i) = row.SportL
              Case "SportH"
                CCarsType(row.Country)(i) = row.SportH
            End Select
          Next

          CTrucksType.Add(row.Country, truckTypes)
          For i As Integer = 1 To 12
            Select Case cntx.GetDimension(12).Buckets(CShort(i))
              Case "PCD"
                CTrucksType(row.Country)(i) = row.PCD
              Case "SPickup"
                CTrucksType(row.Country)(i) = row.SPickup
              Case "SVan"
                CTrucksType(row.Country)(i) = row.SVan
              Case "MPickup"
                CTrucksType(row.Country)(i) = row.MPickup
              Case "LPickup"
                CTrucksType(row.Country)(i) = row.LPickup
              Case "SUtility"
                CTrucksType(row.Country)(i) = row.SUtility
              Case "MUtility"
                CTrucksType(row.Country)(i) = row.MUtility
              Case "LUtility"
                CTrucksType(row.Country)(i) = row.LUtility
              Case "MVan"
                CTrucksType(row.Country)(i) = row.MVan
              Case "LVan"
                CTrucksType(row.Country)(i) = row.LVan
              Case "LightComl"
                CTrucksType(row.Country)(i) = row.LightComl
              Case "MedHeavy"
                CTrucksType(row.Country)(i) = row.MedHeavy
            End Select
          Next
        Next
      End Using

      ' Cars per person per country, the input of the type-share regressions.
      Dim carsPerCapita As New Dictionary(Of String, Single?)
      For Each region As String In cntx.Regionalization.Keys
        carsPerCapita.Add(region, CSng(CCarsTotal(region) / AMAX(0.001F, CPOP(region)) / 1000000))
      Next

      Dim regression As String
      Dim carEstimators As SeriesEstimator() = New SeriesEstimator(11) {}
      For i As Integer = 1 To 11
        ' One regression per car type, named by its bucket label.
        regression = "CarsTot Versus Cars" & cntx.GetDimension(11).Buckets(CShort(i))
        carEstimators(i) = cntx.GetRegression(regression).ToEstimator(New IDictionary(Of String, Single?)() {carsPerCapita})
      Next

      Dim trucksPerCapita As New Dictionary(Of String, Single?)
      For Each region As String In cntx.Regionalization.Keys
        trucksPerCapita.Add(region, CSng(CTrucksTotal(region) / AMAX(0.001, CPOP(region)) / 1000000))
      Next

      Dim truckEstimators As SeriesEstimator() = New SeriesEstimator(12) {}
      For i As Integer = 1 To 12
        regression = "TrucksTot Versus Trucks" & cntx.GetDimension(12).Buckets(CShort(i))
        truckEstimators(i) = cntx.GetRegression(regression).ToEstimator(New IDictionary(Of String, Single?)() {trucksPerCapita})
      Next

      For Each region As String In cntx.Regionalization.Keys
        sumCars = 0
        For i As Integer = 1 To 11
          ' Table values are shares; missing ones come from the regression, negatives are floored
          ' at 0, and each is multiplied by the total.
          If Not CCarsType(region)(i).HasValue Then CCarsType(region)(i) = carEstimators(i).Invoke(region)
          CCarsType(region)(i) = AMAX(0.0F, CCarsType(region)(i)) * CCarsTotal(region)
          sumCars = sumCars + CCarsType(region)(i)
        Next
        For i As Integer = 1 To 11
          ' Rescales so the types add to the total; totals 1,000 with types summing to 1,100 are
          ' each scaled by 1000/1100.
          CCarsType(region)(i) = CCarsType(region)(i) * CCarsTotal(region) / AMAX(1.0F, sumCars)
        Next

        sumTrucks = 0
        For i As Integer = 1 To 12
          ' Same fill and scaling for truck types.
          If Not CTrucksType(region)(i).HasValue Then CTrucksType(region)(i) = truckEstimators(i).Invoke(region)
          CTrucksType(region)(i) = AMAX(0.0F, CTrucksType(region)(i)) * CTrucksTotal(region)
          sumTrucks = sumTrucks + CTrucksType(region)(i)
        Next
        For i As Integer = 1 To 12
          CTrucksType(region)(i) = CTrucksType(region)(i) * CTrucksTotal(region) / AMAX(1.0F, sumTrucks)
        Next
      Next

      'EFFECT OF POP/LANDAREA IN REGION RELATIVE TO U.S.
      Dim reference As String = "United States of America"
      ' Falls back to California when the country label is not a regionalization key.
      If Not cntx.Regionalization.Keys.Contains(reference) Then reference = "California"
      Dim shift As Single?
      For Each region As String In cntx.Regionalization.Keys
        ' Same density shift as the forecast: 38.8 per unit of density excess, capped at 426.
        If CPOP(region) / CLandArea(region) > CPOP(reference) / CLandArea(reference) Then
          shift = CSng(38.8 * (CPOP(region) / CLandArea(region) - CPOP(reference) / CLandArea(reference)))
          shift = CSng(Amin(shift, 426.0))
        Else
          shift = 0
        End If
        ' Same curve as the forecast, giving vehicles per thousand from PPP GDP per capita.
        CVehicFlpc.Add(region, CSng((852 - shift) * Math.Exp(-5.987 * Math.Exp(-0.2 * CDbl(CGDPPCP(region).ToString)))))
      Next

      ' Outside historic mode the observed base-year value replaces the curve value, bounded to a
      ' quarter to four times the curve: curve 380 and data 2,000 give 1,520, data 50 gives 95.
      If Not cntx.HistoricMode Then
        Dim computed As Double?
        For Each item In (From s In cntx.GetSlice("SeriesVehiclesper1000", cntx.BaseYear, CoalescePolicy.MostRecent) Select s.Key, s.Value)
          If item.Value.HasValue Then
            computed = CVehicFlpc(item.Key)
            CVehicFlpc(item.Key) = CSng(Amin(4 * computed, AMAX(0.25 * computed, item.Value)))
          End If
        Next
      End If

      'IMPOSE USEFUL VEHICLE ECONOMIC LIMIT
      For Each region As String In cntx.Regionalization.Keys
        ' Clamps to the range 1 to 1000, the same limits as the forecast.
        CVehicFlpc(region) = Amin(1000.0F, AMAX(1.0F, CVehicFlpc(region)))
      Next

      processed = True
    End Sub

    ''' <summary>
    ''' Returns one series by name, summed from countries into model regions and limited.
    ''' VEHICLESTOT also stores the population-weighted vehicles per thousand as the VEHICFLPC asset
    ''' before returning vehicle counts.
    ''' </summary>
    <ExportsAsset("VEHICFLPC")>
    Public Overrides Function Regionalize(seriesName As String, cntx As IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Integer, Single?))
      Dim lowerLimit As Single
      Dim upperLimit As Single
      PreProcess(cntx)
      Dim result As IEnumerable(Of KeyValuePair(Of Integer, Single?))
      Dim series As IDictionary(Of String, Single?) = New Dictionary(Of String, Single?)
      ' Population weights, used by the weighted averages.
      Dim weights As IDictionary(Of String, Single?) = CPOP
      Dim applyLimit As Boolean = False
      Dim summed As Boolean = True

      Select Case seriesName
        Case "CARS_Mini"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            ' Position 1 holds whichever car label the dimension lists first, so this case matches
            ' its name only when Mini is first; each later case reads the next position.
            series.Add(region, CCarsType(region)(1))
          Next
          applyLimit = True
          lowerLimit = 0
          ' Counts are kept within 0 and 100,000,000 per region.
          upperLimit = 100000000.0F
        Case "CARS_Small"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CCarsType(region)(2))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "CARS_LowMed"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CCarsType(region)(3))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "CARS_Interm"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CCarsType(region)(4))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "CARS_UpMed"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CCarsType(region)(5))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "CARS_Large"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CCarsType(region)(6))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "CARS_High"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CCarsType(region)(7))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "CARS_LFamWag"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CCarsType(region)(8))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "CARS_SFamWag"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CCarsType(region)(9))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "CARS_SportL"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CCarsType(region)(10))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "CARS_SportH"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CCarsType(region)(11))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "TRUCKS_PCD"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            ' Truck cases read positions 1 to 12 in dimension order the same way.
            series.Add(region, CTrucksType(region)(1))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "TRUCKS_SPickup"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CTrucksType(region)(2))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "TRUCKS_SVan"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CTrucksType(region)(3))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "TRUCKS_MPickup"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CTrucksType(region)(4))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "TRUCKS_LPickup"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CTrucksType(region)(5))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "TRUCKS_SUtility"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CTrucksType(region)(6))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "TRUCKS_MUtility"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CTrucksType(region)(7))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "TRUCKS_LUtility"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CTrucksType(region)(8))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "TRUCKS_MVan"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CTrucksType(region)(9))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "TRUCKS_LVan"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CTrucksType(region)(10))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "TRUCKS_LightComl"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CTrucksType(region)(11))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "TRUCKS_MedHeavy"
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, CTrucksType(region)(12))
          Next
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        ' The limits passed here are 0 and 100,000,000, the same as those of the other vehicle
        ' series.
        Case "CARSTOT"
          ' Country totals are passed through directly.
          series = CCarsTotal
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "TRUCKSTOT"
          series = CTrucksTotal
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case "VEHICLESTOT"
          ' Vehicles per thousand are averaged by population within each region: 400 with POP 10
          ' and 100 with POP 30 give (4,000 + 3,000) / 40 = 175, clamped to 0 to 1000.
          series = CVehicFlpc
          lowerLimit = 0
          upperLimit = 1000
          Dim weighted As Dictionary(Of Integer, Single?) = (From s In series
                                                           Join r In cntx.Regionalization On s.Key Equals r.Key
                                                           Join w In weights On s.Key Equals w.Key
                                                           Group Value = s.Value, Weight = w.Value By RegionId = r.Value
                                                           Into Data = Group, TotalWeight = Sum(Weight)).ToDictionary(Function(grp) grp.RegionId, Function(grp) ApplyLimits(grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight, lowerLimit, upperLimit))
          ' Stored as an asset for other rebuild steps; the returned series is then the summed
          ' vehicle count.
          cntx.Store("VEHICFLPC", weighted)
          series = CVehiclesTotal
          applyLimit = True
          lowerLimit = 0
          upperLimit = 100000000.0F
        Case Else
          ' Unknown series names give every region a Nothing value.
          series = New Dictionary(Of String, Single?)
          For Each region As String In cntx.Regionalization.Keys
            series.Add(region, Nothing)
          Next
      End Select

      If applyLimit Then
        If summed Then
          ' Countries are joined to their region ids, so countries missing from the
          ' regionalization drop out; values are summed per region and limited.
          result = (From s In series
                    Join r In cntx.Regionalization On s.Key Equals r.Key
                    Group s.Value By RegionId = r.Value
                    Into Data = Group, TotalVal = Sum(Value)).ToDictionary(Function(grp) grp.RegionId, Function(grp) ApplyLimits(grp.TotalVal, lowerLimit, upperLimit))
        Else
          result = (From s In series
                    Join r In cntx.Regionalization On s.Key Equals r.Key
                    Join w In weights On s.Key Equals w.Key
                    Group Value = s.Value, Weight = w.Value By RegionId = r.Value
                    Into Data = Group, TotalWeight = Sum(Weight)).ToDictionary(Function(grp) grp.RegionId, Function(grp) ApplyLimits(grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight, lowerLimit, upperLimit))
        End If
      Else
        If summed Then
          result = (From s In series
                    Join r In cntx.Regionalization On s.Key Equals r.Key
                    Group s.Value By RegionId = r.Value
                    Into Data = Group, TotalVal = Sum(Value)).ToDictionary(Function(grp) grp.RegionId, Function(grp) grp.TotalVal)
        Else
          result = (From s In series
                    Join r In cntx.Regionalization On s.Key Equals r.Key
                    Join w In weights On s.Key Equals w.Key
                    Group Value = s.Value, Weight = w.Value By RegionId = r.Value
                    Into Data = Group, TotalWeight = Sum(Weight)).ToDictionary(Function(grp) grp.RegionId, Function(grp) grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight)
        End If
      End If
      ' Keys of the result are region ids, values the aggregated series.
      Return result
    End Function
  End Class

  ''' <summary>
  ''' Rebuilds five base-year variables, each regionalized through AutoAggregator, using the
  ''' imported GDP, population and land area assets that PreProcess fetches.
  ''' </summary>
  <RebuildsVariable("CARS", AggregatorType:=GetType(AutoAggregator))>
  <RebuildsVariable("TRUCKS", AggregatorType:=GetType(AutoAggregator))>
  <RebuildsVariable("CARSTOT", AggregatorType:=GetType(AutoAggregator))>
  <RebuildsVariable("TRUCKSTOT", AggregatorType:=GetType(AutoAggregator))>
  <RebuildsVariable("VEHICLESTOT", AggregatorType:=GetType(AutoAggregator))>
  <ImportsAsset("CGDPPCP")>
  <ImportsAsset("CPOP")>
  <ImportsAsset("CLandArea")>
  Public Iterator Function RebuildAutomobile(context As IRebuildContext) As IEnumerable(Of IDataframe)
    ' Each query keeps only base-year rows and is run as it is yielded.
    Yield context.Query("CARS").Filter(BaseYearOnly).Execute()
    Yield context.Query("TRUCKS").Filter(BaseYearOnly).Execute()
    Yield context.Query("CARSTOT").Filter(BaseYearOnly).Execute()
    Yield context.Query("TRUCKSTOT").Filter(BaseYearOnly).Execute()
    Yield context.Query("VEHICLESTOT").Filter(BaseYearOnly).Execute()
  End Function

End Module
