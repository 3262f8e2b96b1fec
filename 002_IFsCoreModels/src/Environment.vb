' Runs the environment part of a yearly regional forecast: regional temperature, precipitation and
' PM2.5 baselines, household cookstove counts, carbon emissions and atmospheric carbon, world and
' regional temperature, crop-yield change and climate economic impact. IFsEnviron1FirstYear has to
' run before IFsEnviron1AllbutFirstYear. It sizes every module array, stores calibration shifts
' and seeds the "S" (prior-year) and "I" (initial) arrays that later years read. Both entry points
' end by calling AllYears, which holds the shared carbon and climate chain. The Rebuild functions
' supply base-year data and the carinit and carannwi values that the first-year setup reads.
Imports IFs.Data
Imports System.Math

''' <summary>
''' Every piece of state is a module-level field, so values carry from one yearly call to the next
''' within a run.
''' </summary>
<IFsModel("Environment")>
Public Module Environment
    Private CompEnDem As Single

    ''' <summary>
    ''' Base world temperature to which the CO2-driven change is added; AllYears sets it only when
    ''' IY is 1 in a non-historic run.
    ''' </summary>
    Public SWTEMP As Single
    ''' <summary>
    ''' Land-area-weighted regional average annual temperature, filled once in the first year and
    ''' used as the fixed base temperature in the yield formula.
    ''' </summary>
    Private SENVTEMP() As Single
    ''' <summary>
    ''' Land-area-weighted regional temperature-change factor; AllYears multiplies it by the world
    ''' change wtempchga to get each region's temperature change.
    ''' </summary>
    Private TEMPChg() As Single
    ''' <summary>
    ''' Ratio of observed to formula-predicted PM2.5 in the first year, so later years that multiply
    ''' the formula by it reproduce the observed base level.
    ''' </summary>
    Private ENVPM2PT5Shift() As Single
    ''' <summary>
    ''' Scratch value shared by both yearly routines for the current formula result.
    ''' </summary>
    Private ForVal As Single
    ''' <summary>
    ''' Per-region PM2.5 multiplier set by group membership in LoadPM2pt5ConvFact; a region in none
    ''' of the three groups keeps 0.
    ''' </summary>
    Public ENVPM2PT5ConvFct() As Single
    Public SENVPREC() As Single
    ''' <summary>
    ''' Land-area-weighted regional precipitation change in percent, compounded by the world
    ''' temperature change in AllYears.
    ''' </summary>
    Public PRECChg() As Single
    ''' <summary>
    ''' Previous call's ENVPRCHG per region.
    ''' </summary>
    Public SENVPRCHG() As Single
    ''' <summary>
    ''' Raw yield change computed in the first year; later years report yield change relative to it,
    ''' so the first year reads as zero.
    ''' </summary>
    Private IENVYLCHG() As Single
    Public SENVPM2PT5() As Single
    ''' <summary>
    ''' Only recomputed when hlpm2pt5sw &gt; 0; otherwise it keeps the first-year ENVPM2PT5 value.
    ''' </summary>
    Public SENVPM2PT5DDF() As Single
    Private ENVPM2PT5DDFShift() As Single
    ''' <summary>
    ''' In the first year this holds computed emissions, then is turned into the per-region residual
    ''' between observed and computed CARANN that later years add back.
    ''' </summary>
    Private CARANNShift() As Single
    Public SCARANN() As Single
    ''' <summary>
    ''' Second index 1..3; category 3 holds households outside the sENSOLFUEL percentage, and
    ''' categories 1 and 2 split the rest.
    ''' </summary>
    Public SCOOKSTOVES(,) As Single
    Public COOKSTOVESDD(,) As Single
    ''' <summary>
    ''' Running totals of cookstovesadd for categories 2 and 3; each year these move households out
    ''' of category 1 (and out of 1 and 2 for category 3).
    ''' </summary>
    Public CookSToves_AddSTock(,) As Single
    ''' <summary>
    ''' Per region and category, a queue of past cookstovesadd values; slot 1 is newest, slot
    ''' CookStovesObsLag is the oldest and is subtracted from the category-2 running total.
    ''' </summary>
    Public CookStoves_Remove(,,) As Single
    ''' <summary>
    ''' Per-household category shares from the first year; later years use the ratio of categories 1
    ''' and 2 to split solid-fuel households.
    ''' </summary>
    Public ICOOKSTOVES(,) As Single
    Public SCOOKSTOVESPHH(,) As Single
    ''' <summary>
    ''' Length of the cookstove removal queue; set before CookStoves_Remove is sized because it
    ''' fixes the third dimension.
    ''' </summary>
    Private CookStovesObsLag As Integer
    Public SENVTPCHG() As Single
    Private IENVTPCHG() As Single
    ''' <summary>
    ''' SENVTEMP1 and SENVTEMP2 hold this call's and the previous call's regional temperature, and
    ''' their difference steps TSCALED forward.
    ''' </summary>
    Public SENVTEMP1() As Single
    Public SENVTEMP2() As Single
    Public IENVTEMP() As Single
    ''' <summary>
    ''' XENVTEMP and XTSCALED are captured once per region, guarded by XENVTEMPLOAD, when
    ''' envtemptoginidomsw &gt; 0.
    ''' </summary>
    Public XENVTEMP() As Single
    Public XENVTEMPLOAD() As Boolean
    ''' <summary>
    ''' Starts at WTEMP in the first year and then moves each year by the region's own temperature
    ''' change.
    ''' </summary>
    Public TSCALED() As Single
    Public STSCALED() As Single
    Public XTSCALED() As Single
    ''' <summary>
    ''' Yearly drop in LD(ii, 3) per region, measured against SForest from the previous call.
    ''' </summary>
    Private Deforest() As Single
    Private SForest() As Single
    ''' <summary>
    ''' First-call copies of the ASA indicator arrays; values below 0.0001 are replaced by 99999 so
    ''' later percent-change divisions never divide by zero.
    ''' </summary>
    Private ASARawI(,) As Single
    Private ASAGDPI(,) As Single
    Private ASAPOPI(,) As Single
    Private ASALABI(,) As Single
    ''' <summary>
    ''' popi, GDPI and LABI keep first-call POP, GDP and LAB for cumulative-change and attribution
    ''' indicators.
    ''' </summary>
    Private popi() As Single
    Private GDPI() As Single
    Private LABI() As Single
    ''' <summary>
    ''' Pools of surplus production from regions whose output exceeds demand: indices 1 to 3 per
    ''' carbon fuel, index 4 for the rest.
    ''' </summary>
    Private enpool() As Single
    Private SumProd() As Single
    Private SumCarb() As Single

    ''' <summary>
    ''' Sum of LD(ii, 3) from the previous call, so the next call can turn the drop in that sum into
    ''' forest carbon.
    ''' </summary>
    Private swfor As Single = 10
    ''' <summary>
    ''' Accumulated carbon stock; starts at carinit and grows each call by the net flow in AllYears.
    ''' </summary>
    Private sacarb As Single = 0
    ''' <summary>
    ''' Scale factor that makes the fuel-weighted world production total equal carannwi in the first
    ''' year.
    ''' </summary>
    Private WCarbM As Single = 0
    Private ENVPREC() As Single
    ''' <summary>
    ''' World temperature at the first AllYears call; the base for the world-level CLIMECONIMP
    ''' formula.
    ''' </summary>
    Private WTEMPI As Single = 0

    ''' <summary>
    ''' First-year setup: sizes arrays, builds land-area-weighted regional climate baselines outside
    ''' historic mode, sets carbon and PM2.5 calibration and cookstove shares, then runs AllYears
    ''' with fIY = 1 to capture initial values.
    ''' </summary>
    Public Sub IFsEnviron1FirstYear(ByVal context As IForecastContext)
        Dim CompenD As Single
        Dim ii As Integer
        sErrorSub = "IFsEnviron1"
        ' ReDim(NR) gives indices 0..NR, so regions 1..NR index directly and slot 0 is left
        ' unused.
        ReDim Deforest(NR)
        ReDim SForest(NR)
        ReDim ASARawI(NR, 4)
        ReDim ASAGDPI(NR, 4)
        ReDim ASAPOPI(NR, 4)
        ReDim ASALABI(NR, 4)
        ReDim popi(NR)
        ReDim GDPI(NR)
        ReDim LABI(NR)
        ' Indices 0..6 are created, but only 1 to 4 are read or reset.
        ReDim enpool(6)
        ReDim SumProd(NR)
        ReDim TEMPChg(NR)
        ReDim SENVTEMP(NR)
        ReDim SumCarb(NR)
        ReDim IENVYLCHG(NR)
        ReDim PRECChg(NR)
        ReDim SENVPREC(NR)
        ReDim ENVPREC(NR)
        ReDim SENVPM2PT5(NR)
        ReDim SENVPM2PT5DDF(NR)
        ReDim ENVPM2PT5DDFShift(NR)
        ReDim CARANNShift(NR)
        ReDim SCARANN(NR)
        CookStovesObsLag = 10
        ReDim SCOOKSTOVES(NR, 3)
        ReDim COOKSTOVESDD(NR, 3)
        ReDim ICOOKSTOVES(NR, 3)
        ReDim SCOOKSTOVESPHH(NR, 3)
        ReDim CookSToves_AddSTock(NR, 3)
        ReDim CookStoves_Remove(NR, 3, CookStovesObsLag)
        ReDim SENVPRCHG(NR)
        ReDim SENVTPCHG(NR)
        ReDim IENVTPCHG(NR)
        ReDim SENVTEMP1(NR)
        ReDim SENVTEMP2(NR)
        ReDim IENVTEMP(NR)
        ReDim XENVTEMP(NR)
        ReDim XENVTEMPLOAD(NR)
        ReDim TSCALED(NR)
        ReDim STSCALED(NR)
        ReDim XTSCALED(NR)

        ' Climate series are only loaded outside historic mode; in historic mode TEMPChg, PRECChg,
        ' SENVTEMP and SENVPREC stay zero.
        If Not context.HistoricMode Then
            Const tempName = "SeriesEnvAvgAnnTempChg"
            Dim annualTempChg = New Dictionary(Of String, Single?)
            ' Reads the 1999 slice by country key; a null value becomes 0 through
            ' GetValueOrDefault, so a missing country still carries its land-area weight with a
            ' zero value.
            For Each entry In (From s In context.GetSlice(tempName, 1999S)
                               Select s.Key, s.Value)
                annualTempChg.Add(entry.Key, entry.Value.GetValueOrDefault())
            Next

            Const tempName2 = "SeriesEnvAvgAnnTemp"
            Dim annualTemp = New Dictionary(Of String, Single?)
            For Each entry In (From s In context.GetSlice(tempName2, 1999S)
                               Select s.Key, s.Value)
                annualTemp.Add(entry.Key, entry.Value.GetValueOrDefault())
            Next

            Const precipChgName = "SeriesEnvPrecipitationChg"
            Dim precipitationChg = New Dictionary(Of String, Single?)
            For Each entry In (From s In context.GetSlice(precipChgName, 1999S)
                               Select s.Key, s.Value)
                precipitationChg.Add(entry.Key, entry.Value.GetValueOrDefault())
            Next

            Const precipitationName = "SeriesEnvPrecipitation"
            Dim precipitation = New Dictionary(Of String, Single?)
            For Each entry In (From s In context.GetSlice(precipitationName, 1999S)
                               Select s.Key, s.Value)
                precipitation.Add(entry.Key, entry.Value.GetValueOrDefault())
            Next

            Dim landarea = New Dictionary(Of String, Single?)
            ' A null land area becomes 0.0001, giving that country a tiny but nonzero weight;
            ' countries absent from the slice are dropped by the joins below.
            For Each entry In (From s In context.GetSlice("LANDAREA", "MostRecent")
                               Select s.Key, s.Value)
                landarea.Add(entry.Key, CSng(If(entry.Value, 0.0001)))
            Next

            ' Land-area-weighted mean per region: join countries to their region and area, group
            ' by region, then Sum(value × area) / Sum(area). Example: changes 1.0 and 2.0 with
            ' areas 100 and 300 give (100 + 600) / 400 = 1.75. Regions with no matched country
            ' keep 0.
            For Each regionEntry In (From s In annualTempChg
                                     Join r In context.Regionalization
                                     On s.Key Equals r.Key
                                     Join w In landarea On s.Key Equals w.Key
                                     Group Value = s.Value, Weight = w.Value By RegionId = r.Value
                                     Into Data = Group, TotalWeight = Sum(Weight)).
                                        ToDictionary(Function(grp) grp.RegionId,
                                        Function(grp) grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight)
                ' The dictionary value is a nullable Single, hence the second .Value.
                TEMPChg(regionEntry.Key) = regionEntry.Value.Value
            Next

            For Each regionEntry In (From s In precipitationChg
                                     Join r In context.Regionalization
                                     On s.Key Equals r.Key
                                     Join w In landarea On s.Key Equals w.Key
                                     Group Value = s.Value, Weight = w.Value By RegionId = r.Value
                                     Into Data = Group, TotalWeight = Sum(Weight)).
                                        ToDictionary(Function(grp) grp.RegionId,
                                        Function(grp) grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight)
                PRECChg(regionEntry.Key) = regionEntry.Value.Value
            Next

            For Each regionEntry In (From s In annualTemp
                                     Join r In context.Regionalization
                                     On s.Key Equals r.Key
                                     Join w In landarea On s.Key Equals w.Key
                                     Group Value = s.Value, Weight = w.Value By RegionId = r.Value
                                     Into Data = Group, TotalWeight = Sum(Weight)).
                                        ToDictionary(Function(grp) grp.RegionId,
                                        Function(grp) grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight)
                SENVTEMP(regionEntry.Key) = regionEntry.Value.Value
            Next

            For Each regionEntry In (From s In precipitation
                                     Join r In context.Regionalization
                                     On s.Key Equals r.Key
                                     Join w In landarea On s.Key Equals w.Key
                                     Group Value = s.Value, Weight = w.Value By RegionId = r.Value
                                     Into Data = Group, TotalWeight = Sum(Weight)).
                                        ToDictionary(Function(grp) grp.RegionId,
                                        Function(grp) grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight)
                SENVPREC(regionEntry.Key) = regionEntry.Value.Value
            Next
        End If 'end of historic if
        ' Reset to 4 plus the current forest sum, so the first AllYears call sees a forest drop of
        ' exactly 4 when LD(ii, 3) has not changed and CARFOROTH is 4 × carforst.
        swfor = 4
        CompenD = 0
        For ii = 1 To NR
            swfor += LD(ii, 3)
            SForest(ii) = LD(ii, 3)
            ' World fuel-weighted production total, the base for WCarbM.
            CompenD += ENP(ii, 1) * carfuel1 + ENP(ii, 2) * carfuel2 + ENP(ii, 3) * carfuel3
        Next ii
        sacarb = carinit
        ' Example: a world total of 5 and carannwi of 10 give WCarbM = 2; Amax keeps the divisor
        ' at least 0.01 when there is no production.
        WCarbM = carannwi / Amax(0.01, CompenD)
        ' Conversion factors must exist before the PM2.5 loop below multiplies by them.
        Call LoadPM2pt5ConvFact()
        ReDim ENVPM2PT5Shift(NR)
        For ii = 1 To NR
            ' Predicted PM2.5 from log GDP per capita (with a squared term), log education, a year
            ' trend counted from 1989 and the GDS(ii, 2) share of GDP; the shift is the observed
            ' level over this prediction.
            ForVal = Exp(5.1238 + 0.2533 * Log(GDPPCP(ii)) - 0.056957 * Log(GDPPCP(ii)) ^ 2 - 0.4758 * Log(EDYRSAG25(ii, 3)) - 0.0137 * (BaseYear - 1989) - 0.14 * GDS(ii, 2) / GDP(ii) * 100)
            ForVal = ForVal * ENVPM2PT5ConvFct(ii)
            ENVPM2PT5Shift(ii) = ENVPM2PT5(ii) / ForVal
            SENVPM2PT5(ii) = ENVPM2PT5(ii)
            SENVPM2PT5DDF(ii) = ENVPM2PT5(ii)
            ' The DDF shift uses a second formula without the GDS term and is only set when
            ' hlpm2pt5sw > 0; otherwise it stays 0.
            If hlpm2pt5sw > 0 Then
                ForVal = Exp(4.8929 + 0.2145 * Log(GDPPCP(ii)) - 0.0995 * Log(GDPPCP(ii)) ^ 2 - 0.451 * Log(EDYRSAG25(ii, 3)) - 0.0181 * (BaseYear - 1989))
                ForVal = ForVal * ENVPM2PT5ConvFct(ii)
                ENVPM2PT5DDFShift(ii) = ENVPM2PT5(ii) / ForVal
            End If
        Next ii
        For jj = 1 To NR
            ' Exogenous cookstove values replace the loaded ones before the shares below are taken
            ' from them.
            If ifsexomodelid > 0 Then
                Call ReplaceVarWithExogenousForecastxReg("COOKSTOVES", "Traditional", "",
                    CStr(FirstYear + IY - 1), jj, context, False, 0, -5)
            End If
            For kk = 1 To 3
                ' Per-household shares; ICOOKSTOVES freezes these first-year shares for the
                ' category 1/2 split in later years.
                SCOOKSTOVESPHH(jj, kk) = COOKSTOVES(jj, kk) / HHTOTAL(jj)
                SCOOKSTOVES(jj, kk) = COOKSTOVES(jj, kk)
                COOKSTOVESDD(jj, kk) = COOKSTOVES(jj, kk) / HHTOTAL(jj)
                ICOOKSTOVES(jj, kk) = SCOOKSTOVESPHH(jj, kk)
            Next kk
        Next jj
        ' fIY = 1 makes AllYears record the initial indicator values, WTEMPI and CARANNShift.
        Call AllYears(1, context)
    End Sub

    ''' <summary>
    ''' Later-year update: PM2.5 from the calibrated formula, cookstove households from solid-fuel
    ''' share, additions and removals, then the shared AllYears chain.
    ''' </summary>
    Public Sub IFsEnviron1AllbutFirstYear(ByVal context As IForecastContext)
        ' The lowest ENVPM2PT5 value held by the context becomes a floor for every region's
        ' forecast.
        Dim MinENVPM2PT5 = CType(context.GetVariable("ENVPM2PT5").Min.Value, Single)
        Dim grpthresh As Single
        For ii = 1 To NR
            ' A nonzero envpm25hldsw keeps PM2.5 at its last stored value instead of recomputing
            ' it.
            If envpm25hldsw = 0 Then
                ' Same formula as the first year, with the year trend advanced by IY - 1, then
                ' scaled by the stored shift, the conversion factor and the envpm2pt5m multiplier.
                ForVal = Exp(5.1238 + 0.2533 * Log(GDPPCP(ii)) - 0.056957 * Log(GDPPCP(ii)) ^ 2 - 0.4758 * Log(EDYRSAG25(ii, 3)) - 0.0137 * (BaseYear - 1989 + IY - 1) - 0.14 * GDS(ii, 2) / GDP(ii) * 100)
                ENVPM2PT5(ii) = ENVPM2PT5Shift(ii) * ForVal
                ENVPM2PT5(ii) = ENVPM2PT5(ii) * ENVPM2PT5ConvFct(ii)
                ENVPM2PT5(ii) = ENVPM2PT5(ii) * envpm2pt5m(ii)
                'this code should provide the min pm2.5 level of all countries
                ENVPM2PT5(ii) = Amax(ENVPM2PT5(ii), MinENVPM2PT5)
                SENVPM2PT5(ii) = ENVPM2PT5(ii)
            Else
                ENVPM2PT5(ii) = SENVPM2PT5(ii)
            End If
            If hlpm2pt5sw > 0 Then
                ForVal = Exp(4.8929 + 0.2145 * Log(GDPPCP(ii)) - 0.0995 * Log(GDPPCP(ii)) ^ 2 - 0.451 * Log(EDYRSAG25(ii, 3)) - 0.0181 * (BaseYear - 1989 + IY - 1))
                SENVPM2PT5DDF(ii) = ForVal * ENVPM2PT5ConvFct(ii) * ENVPM2PT5DDFShift(ii)
            End If
        Next ii
        grpthresh = 0
        For ii = 1 To NR
            ' Example: sENSOLFUEL 40 and HHTOTAL 1000 put 600 households in category 3; the
            ' remaining 400 split by first-year shares, e.g. 0.3 and 0.1 give 300 and 100.
            COOKSTOVES(ii, 3) = (100 - sENSOLFUEL(ii)) * HHTOTAL(ii) / 100

            If ICOOKSTOVES(ii, 1) + ICOOKSTOVES(ii, 2) > 0 Then
                COOKSTOVES(ii, 2) = sENSOLFUEL(ii) * HHTOTAL(ii) / 100 * (ICOOKSTOVES(ii, 2) / (ICOOKSTOVES(ii, 1) + ICOOKSTOVES(ii, 2)))
                COOKSTOVES(ii, 1) = sENSOLFUEL(ii) * HHTOTAL(ii) / 100 * (ICOOKSTOVES(ii, 1) / (ICOOKSTOVES(ii, 1) + ICOOKSTOVES(ii, 2)))
            Else
                COOKSTOVES(ii, 2) = 0
                COOKSTOVES(ii, 1) = sENSOLFUEL(ii) * HHTOTAL(ii) / 100
            End If

            Dim sENSOLFUELad As Single = 0
            ' Fills sENSOLFUELad from the named function of GDP per capita and education; the
            ' result feeds a logistic curve below.
            Call AnalFunc("Percent of People using Primarily Solid Fuels (Distal 2010)",
                     {GDPPCP(ii), EDYRSAG25(ii, 3)}, sENSOLFUELad, {"GDPPCP", "Educ25"},
                     context)
            ' ENSOLFUELShift × 1/(1 + e^(-x)) is the solid-fuel fraction and category 3 is its
            ' complement; capping the exponent at 709 keeps Exp inside the Double range.
            COOKSTOVESDD(ii, 3) = 1 - ENSOLFUELShift(ii) * (1 / (Math.Exp(Amin(-1 * sENSOLFUELad, 709)) + 1))

            ' The demand-driven solid-fuel fraction is split between categories 1 and 2 by the
            ' same first-year ratio as the counts.
            If ICOOKSTOVES(ii, 1) + ICOOKSTOVES(ii, 2) > 0 Then
                COOKSTOVESDD(ii, 2) = ENSOLFUELShift(ii) * (1 / (Math.Exp(Amin(-1 * sENSOLFUELad, 709)) + 1)) * (ICOOKSTOVES(ii, 2) / (ICOOKSTOVES(ii, 1) + ICOOKSTOVES(ii, 2)))
                COOKSTOVESDD(ii, 1) = ENSOLFUELShift(ii) * (1 / (Math.Exp(Amin(-1 * sENSOLFUELad, 709)) + 1)) * (ICOOKSTOVES(ii, 1) / (ICOOKSTOVES(ii, 1) + ICOOKSTOVES(ii, 2)))
            Else
                COOKSTOVESDD(ii, 2) = 0
                COOKSTOVESDD(ii, 1) = ENSOLFUELShift(ii) * (1 / (Math.Exp(Amin(-1 * sENSOLFUELad, 709)) + 1))
            End If
            ' Category-2 additions stay counted for CookStovesObsLag years and then leave through
            ' the oldest queue slot; category-3 additions never leave.
            CookSToves_AddSTock(ii, 2) = CookSToves_AddSTock(ii, 2) + cookstovesadd(ii, 2) - CookStoves_Remove(ii, 2, CookStovesObsLag)
            CookSToves_AddSTock(ii, 3) = CookSToves_AddSTock(ii, 3) + cookstovesadd(ii, 3)
            ' Moves the category-2 total out of category 1; if category 1 goes negative, the
            ' shortfall is taken back from category 2 so the sum of 1 and 2 is unchanged.
            COOKSTOVES(ii, 2) = COOKSTOVES(ii, 2) + CookSToves_AddSTock(ii, 2)
            COOKSTOVES(ii, 1) = COOKSTOVES(ii, 1) - CookSToves_AddSTock(ii, 2)
            If COOKSTOVES(ii, 1) < 0 Then
                COOKSTOVES(ii, 2) = COOKSTOVES(ii, 2) + COOKSTOVES(ii, 1)
                COOKSTOVES(ii, 1) = 0
            End If
            grpthresh = COOKSTOVES(ii, 1) + COOKSTOVES(ii, 2)
            If grpthresh > 0 Then
                ' Category-3 additions come out of categories 1 and 2 in proportion to their size.
                ' Example: 300 and 100 with 40 added give 270 and 90.
                COOKSTOVES(ii, 3) = COOKSTOVES(ii, 3) + CookSToves_AddSTock(ii, 3)
                COOKSTOVES(ii, 2) = COOKSTOVES(ii, 2) - CookSToves_AddSTock(ii, 3) * COOKSTOVES(ii, 2) / grpthresh
                COOKSTOVES(ii, 1) = COOKSTOVES(ii, 1) - CookSToves_AddSTock(ii, 3) * COOKSTOVES(ii, 1) / grpthresh
                ' Any negative count passes its deficit to the other solid-fuel category and then
                ' to category 3, so every count ends non-negative.
                If COOKSTOVES(ii, 2) < 0 Then
                    COOKSTOVES(ii, 1) = COOKSTOVES(ii, 1) + COOKSTOVES(ii, 2)
                    COOKSTOVES(ii, 2) = 0
                    If COOKSTOVES(ii, 1) < 0 Then
                        COOKSTOVES(ii, 3) = COOKSTOVES(ii, 3) + COOKSTOVES(ii, 1)
                        COOKSTOVES(ii, 1) = 0
                    End If
                End If
                If COOKSTOVES(ii, 1) < 0 Then
                    COOKSTOVES(ii, 2) = COOKSTOVES(ii, 2) + COOKSTOVES(ii, 1)
                    COOKSTOVES(ii, 1) = 0
                    If COOKSTOVES(ii, 2) < 0 Then
                        COOKSTOVES(ii, 3) = COOKSTOVES(ii, 3) + COOKSTOVES(ii, 2)
                        COOKSTOVES(ii, 2) = 0
                    End If
                End If
                If COOKSTOVES(ii, 3) < 0 Then COOKSTOVES(ii, 3) = 0
            End If

            If ifsexomodelid > 0 Then
                Call ReplaceVarWithExogenousForecastxReg("COOKSTOVES", "Traditional", "",
                    CStr(FirstYear + IY - 1), ii, context, False, 0, -5)
            End If

            Dim cumzeroheathw As Integer = 0
            Dim OTOheathw As Single = 0
            For kk = 1 To 3
                OTOheathw += COOKSTOVES(ii, kk)
            Next kk
            ' When the three categories exceed the household total, all are scaled by HHTOTAL /
            ' sum. Example: 1100 against 1000 scales each by 1000/1100.
            If OTOheathw > HHTOTAL(ii) And OTOheathw > 0 Then
                For kk = 1 To 3
                    COOKSTOVES(ii, kk) = COOKSTOVES(ii, kk) * HHTOTAL(ii) / OTOheathw
                Next kk
            End If

            For kk = 1 To 3
                SCOOKSTOVESPHH(ii, kk) = COOKSTOVES(ii, kk) / HHTOTAL(ii)
                SCOOKSTOVES(ii, kk) = COOKSTOVES(ii, kk)
                If kk < 3 Then
                    ' Shifts the queue one slot older and puts this year's addition in slot 1. An
                    ' addition made in year t reaches the last slot after nine shifts and is
                    ' subtracted in year t + 10 when the lag is 10.
                    For gg = CookStovesObsLag To 2 Step -1
                        CookStoves_Remove(ii, kk, gg) = CookStoves_Remove(ii, kk, gg - 1)
                    Next gg
                    CookStoves_Remove(ii, kk, 1) = cookstovesadd(ii, kk)
                End If
            Next kk
        Next ii

        ' Passes the current IY, so the fIY = 1 initial captures in AllYears are skipped.
        Call AllYears(IY, context)

    End Sub

    ''' <summary>
    ''' Carbon and climate chain shared by both yearly routines: forest and fuel carbon into sacarb,
    ''' CO2 ppm, world temperature, regional emissions with calibration, ASA indicators, then
    ''' regional temperature, yield change and climate impact outside historic mode.
    ''' </summary>
    Private Sub AllYears(ByVal fIY As Integer, _
                         ByVal context As IForecastContext)
        Dim Comp1 As Single
        Dim carenterr As Single
        Dim CompenD As Single = 0
        Dim carenteur As Single

        ' Reallocated each call, so regions not set below (and every region in historic mode)
        ' report 0.
        SENVYLCHG = New Single(NR) {}
        For ii = 1 To NR
            CompenD = CompenD + LD(ii, 3)
        Next

        ' Forest lost since the previous call (swfor minus the current sum) times carforst becomes
        ' forest carbon.
        CARFOROTH = (swfor - CompenD) * carforst
        carenteur = 0
        For ii = 1 To NR
            carenteur = carenteur + (ENP(ii, 1) * carfuel1 + ENP(ii, 2) * carfuel2 + ENP(ii, 3) * carfuel3) * WCarbM
        Next

        sacarb = sacarb + (CARFOROTH - carabr + carenteur) / 2.13 'takes into account carbon cycle
        ' Stores this call's forest sum for the next call's difference.
        swfor = CompenD
        ' Example: sacarb 20% above carprein gives CO2PER = 20 × co2perm, and CO2PPM = co2prein ×
        ' (1 + CO2PER/100).
        CO2PER = (sacarb - carprein) / carprein * 100 * co2perm
        CO2PPM = co2prein + (co2prein * CO2PER) / 100
        Dim base As Single = 354.19
        Dim wtempchga As Single
        If Not context.HistoricMode Then
            ' Logarithmic response: each doubling of CO2PPM over base adds envclimsens, so CO2PPM
            ' = 2 × base gives wtempchga = envclimsens.
            wtempchga = envclimsens / Log(2) * Log(CO2PPM / base) 'envclimsens is the climate sensitivity constant
            If IY = 1 Then SWTEMP = 14.2861
            WTEMP = SWTEMP + wtempchga + wtempadd
        Else
            ' In historic mode WTEMP comes from the named CO2-versus-temperature table call with
            ' CO2PPM, and wtempchga stays 0 for the regional part.
            XYTABL("CO2 PPM Versus Global Temperature", CO2PPM, WTEMP, context)
            WTEMP = WTEMP + wtempadd
        End If

        ' Only the first call sets WTEMPI, fixing the world baseline for CLIMECONIMP.
        If fIY = 1 Then WTEMPI = WTEMP

        If ifsexomodelid > 0 Then
            Call ReplaceVarWithExogenousForecastxReg("WTEMP", "", "",
                CStr(FirstYear + IY - 1), 1, context, False, 0, -5)
        End If

        For kk = 1 To 4
            enpool(kk) = 0
        Next kk
        For ii = 1 To NR
            Comp1 = 0
            SumCarb(ii) = 0
            SumProd(ii) = 0
            ' ENP columns 4 to 6 add to Comp1 and columns 1 to 3 to SumCarb; only columns 1 to 3
            ' carry the carfuel emission weights.
            For j1 = 4 To 6
                Comp1 = Comp1 + ENP(ii, j1)
            Next j1
            For j1 = 1 To 3
                SumCarb(ii) = SumCarb(ii) + ENP(ii, j1)
            Next j1
            SumProd(ii) = Comp1 + SumCarb(ii)
            ' Example: production 120 against demand 100 counts 100/120 of fuel emissions as the
            ' region's own and puts 20/120 of each fuel into the pools.
            If SumProd(ii) >= ENDEM(ii) Then
                ' With IY = 1 the computed value goes to CARANNShift, so the loaded CARANN stays
                ' in place for calibration.
                If IY > 1 Then
                    CARANN(ii) = (ENP(ii, 1) * carfuel1 + ENP(ii, 2) * carfuel2 + ENP(ii, 3) * carfuel3) * WCarbM * ENDEM(ii) /
                        SumProd(ii)
                Else
                    CARANNShift(ii) = (ENP(ii, 1) * carfuel1 + ENP(ii, 2) * carfuel2 + ENP(ii, 3) * carfuel3) * WCarbM * ENDEM(ii) /
                        SumProd(ii)
                End If
                enpool(1) = enpool(1) + ENP(ii, 1) * (SumProd(ii) - ENDEM(ii)) / SumProd(ii)
                enpool(2) = enpool(2) + ENP(ii, 2) * (SumProd(ii) - ENDEM(ii)) / SumProd(ii)
                enpool(3) = enpool(3) + ENP(ii, 3) * (SumProd(ii) - ENDEM(ii)) / SumProd(ii)
                enpool(4) = enpool(4) + Comp1 * (SumProd(ii) - ENDEM(ii)) / SumProd(ii)
            Else
                If IY > 1 Then
                    CARANN(ii) = (ENP(ii, 1) * carfuel1 + ENP(ii, 2) * carfuel2 + ENP(ii, 3) * carfuel3) * WCarbM
                Else
                    CARANNShift(ii) = (ENP(ii, 1) * carfuel1 + ENP(ii, 2) * carfuel2 + ENP(ii, 3) * carfuel3) * WCarbM
                End If
            End If
            'SEE USA Spread Sheet (Carbon)
        Next ii
        Dim carenterrCompTot As Single = 0
        Dim carenterrComp As Single = 0
        ' The pool total includes index 4, so part of each deficit is filled without emissions.
        For kk = 1 To 4
            carenterrComp += enpool(kk)
        Next kk
        For ii = 1 To NR
            ' A deficit region takes its gap from the pools by pool mix. Example: gap 10 with
            ' pools 6, 2, 0, 2 adds 6 of fuel 1 and 2 of fuel 2 at their carfuel weights.
            If SumProd(ii) < ENDEM(ii) Then
                carenterr = ENDEM(ii) - SumProd(ii)
                If IY > 1 Then
                    If carenterrComp > 0 Then
                        CARANN(ii) = CARANN(ii) + (carenterr * enpool(1) / carenterrComp * carfuel1 + carenterr * enpool(
                            2) / carenterrComp *
                            carfuel2 _
                                +
                                carenterr * enpool(3) / carenterrComp * carfuel3) * WCarbM
                    End If
                Else
                    CARANNShift(ii) = CARANNShift(ii) + (carenterr * enpool(1) / carenterrComp * carfuel1 + carenterr * enpool(
                        2) / carenterrComp *
                        carfuel2 _
                            +
                            carenterr * enpool(3) / carenterrComp * carfuel3) * WCarbM
                End If
            End If
            ' Total computed regional emissions, used to rescale each region so the regions sum to
            ' carenteur.
            If IY = 1 Then
                carenterrCompTot += CARANNShift(ii)
            Else
                carenterrCompTot += CARANN(ii)
            End If
        Next ii
        For ii = 1 To NR
            If IY = 1 Then
                ' Year 1 stores observed CARANN minus rescaled computed emissions; later years add
                ' that residual to the rescaled value, so the first year reproduces observed
                ' CARANN.
                CARANNShift(ii) = CARANN(ii) - CARANNShift(ii) * carenteur / carenterrCompTot
            Else
                CARANN(ii) = CARANN(ii) * carenteur / carenterrCompTot
                CARANN(ii) = CARANN(ii) + CARANNShift(ii)
            End If
            If ifsexomodelid > 0 Then
                Call ReplaceVarWithExogenousForecastxReg("CARANN", "", "",
                    CStr(FirstYear + IY - 1), ii, context, False, 0, -5)
            End If
            SCARANN(ii) = CARANN(ii)
            ' Emissions per unit GDP, scaled by 1000.
            TES(ii) = CARANN(ii) * 1000 / GDP(ii)
            ' On the first call SForest was just set from LD, so deforestation there is 0.
            Deforest(ii) = SForest(ii) - LD(ii, 3)
            SForest(ii) = LD(ii, 3)
            ' ASA columns: 1 carbon-fuel production, 2 emissions, 3 deforestation, 4 water use;
            ' each appears raw and per GDP, POP and LAB × 1000, with divisors held at least 0.001.
            ASARAW(ii, 1) = SumCarb(ii)
            ASAGDP(ii, 1) = SumCarb(ii) * 1000 / Amax(0.001, GDP(ii))
            ASAPOP(ii, 1) = SumCarb(ii) * 1000 / Amax(0.001, POP(ii))
            ASALAB(ii, 1) = SumCarb(ii) * 1000 / Amax(0.001, LAB(ii))
            ASARAW(ii, 2) = CARANN(ii)
            ASAGDP(ii, 2) = CARANN(ii) * 1000 / Amax(0.001, GDP(ii))
            ASAPOP(ii, 2) = CARANN(ii) * 1000 / Amax(0.001, POP(ii))
            ASALAB(ii, 2) = CARANN(ii) * 1000 / Amax(0.001, LAB(ii))
            ASARAW(ii, 3) = Deforest(ii)
            ASAGDP(ii, 3) = Deforest(ii) * 1000 / Amax(0.001, GDP(ii))
            ASAPOP(ii, 3) = Deforest(ii) * 1000 / Amax(0.001, POP(ii))
            ASALAB(ii, 3) = Deforest(ii) * 1000 / Amax(0.001, LAB(ii))
            ASARAW(ii, 4) = WATUSE(ii)
            ASAGDP(ii, 4) = WATUSE(ii) * 1000 / Amax(0.001, GDP(ii))
            ASAPOP(ii, 4) = WATUSE(ii) * 1000 / Amax(0.001, POP(ii))
            ASALAB(ii, 4) = WATUSE(ii) * 1000 / Amax(0.001, LAB(ii))
            ' Initial values are only captured on the first call. A baseline of 0 becomes 99999,
            ' so a later value of 5 reads as a change of about -99.99%.
            If fIY = 1 Then
                For mm = 1 To 4
                    ASARawI(ii, mm) = ASARAW(ii, mm)
                    ASAGDPI(ii, mm) = ASAGDP(ii, mm)
                    ASAPOPI(ii, mm) = ASAPOP(ii, mm)
                    ASALABI(ii, mm) = ASALAB(ii, mm)
                    If ASARawI(ii, mm) < 0.0001 Then ASARawI(ii, mm) = 99999
                    If ASAGDPI(ii, mm) < 0.0001 Then ASAGDPI(ii, mm) = 99999
                    If ASAPOPI(ii, mm) < 0.0001 Then ASAPOPI(ii, mm) = 99999
                    If ASALABI(ii, mm) < 0.0001 Then ASALABI(ii, mm) = 99999
                    GDPI(ii) = GDP(ii)
                    popi(ii) = POP(ii)
                    LABI(ii) = LAB(ii)
                Next mm
            End If
            ' Cumulative percent change since the first call.
            ASAGDPCUMCHG(ii) = (GDP(ii) - GDPI(ii)) / Amax(0.001, GDPI(ii)) * 100
            ASAPOPCUMCHG(ii) = (POP(ii) - popi(ii)) / Amax(0.001, popi(ii)) * 100
            ASALABCUMCHG(ii) = (LAB(ii) - LABI(ii)) / Amax(0.001, LABI(ii)) * 100
            For jj = 1 To 4
                ASARAWDMAT(ii, jj) = (ASARAW(ii, jj) - ASARawI(ii, jj)) / ASARawI(ii, jj) * 100
                ASAGDPDMAT(ii, jj) = (ASAGDP(ii, jj) - ASAGDPI(ii, jj)) / ASAGDPI(ii, jj) * 100
                ASAPOPDMAT(ii, jj) = (ASAPOP(ii, jj) - ASAPOPI(ii, jj)) / ASAPOPI(ii, jj) * 100
                ASALABDMAT(ii, jj) = (ASALAB(ii, jj) - ASALABI(ii, jj)) / ASALABI(ii, jj) * 100
            Next jj

            For kk = 1 To 4
                'attribute the change in GDP, POP, LAB to the change in each according to the carbon level in GDP, POP, LAB respectively
                ASAGDPGRRB(ii, kk) = ASAGDP(ii, kk) * (GDP(ii) - GDPI(ii)) / 1000
                ' Attributes the change since the first call to each indicator at its current
                ' intensity, undoing the × 1000 scaling.
                ASAPOPGRRB(ii, kk) = ASAPOP(ii, kk) * (POP(ii) - popi(ii)) / 1000
                ASALABGRRB(ii, kk) = ASALAB(ii, kk) * (LAB(ii) - LABI(ii)) / 1000
            Next kk

        Next ii

        'temp and prec part
        If Not context.HistoricMode Then
            Dim f As Single
            Dim PR As Single
            Dim bp As Single
            Dim envyldchg As Single
            Dim Temp As Single
            Dim piet As Single
            Dim pietmu As Single
            envyldchg = 0.602!
            bp = 309.809
            ' CO2 fertilization percent: envco2fert times the percent of CO2PPM above base.
            ' Example: CO2PPM = 1.1 × base gives f = 10 × envco2fert.
            f = envco2fert * (CO2PPM / base - 1) * 100
            For ii = 1 To NR
                Temp = SENVTEMP(ii)
                PR = SENVPREC(ii)
                ' Regional temperature change scales with the world change. Precipitation change
                ' compounds: PRECChg 5 and wtempchga 2 give 100 × (1.05² - 1) = 10.25.
                piet = wtempchga * TEMPChg(ii)
                pietmu = 100 * ((1 + PRECChg(ii) / 100) ^ wtempchga - 1)
                ENVPRCHG(ii) = pietmu
                ENVTPCHG(ii) = piet
                ' After an exogenous replacement the local values are re-read, so the yield
                ' formula uses the replaced change.
                If ifsexomodelid > 0 Then
                    Call ReplaceVarWithExogenousForecastxReg("ENVTPCHG", "", "",
                            CStr(FirstYear + IY - 1), ii, context, False, 0, -5)
                    piet = ENVTPCHG(ii)
                End If
                If ifsexomodelid > 0 Then
                    Call ReplaceVarWithExogenousForecastxReg("ENVPRCHG", "", "",
                            CStr(FirstYear + IY - 1), ii, context, False, 0, -5)
                    pietmu = ENVPRCHG(ii)
                End If
                If IY = 1 Then
                    SENVTEMP1(ii) = ENVTEMP(ii)
                    IENVTEMP(ii) = ENVTEMP(ii)
                    TSCALED(ii) = WTEMP
                Else
                    ' Later years step ENVTEMP by the change in ENVTPCHG since the previous call
                    ' rather than recomputing it from a base.
                    ENVTEMP(ii) = SENVTEMP1(ii) + ENVTPCHG(ii) - SENVTPCHG(ii)
                    SENVTEMP2(ii) = SENVTEMP1(ii)
                    SENVTEMP1(ii) = ENVTEMP(ii)
                    TSCALED(ii) = STSCALED(ii) + SENVTEMP1(ii) - SENVTEMP2(ii)
                End If
                STSCALED(ii) = TSCALED(ii)
                ' Captured only once per region, on the first call after envtemptoginidomsw turns
                ' positive.
                If envtemptoginidomsw > 0 And XENVTEMPLOAD(ii) = False Then
                    XENVTEMP(ii) = ENVTEMP(ii)
                    XENVTEMPLOAD(ii) = True
                    XTSCALED(ii) = TSCALED(ii)
                End If
                SENVTPCHG(ii) = ENVTPCHG(ii)
                SENVPRCHG(ii) = ENVPRCHG(ii)
                ' Temperature-bell factor times log precipitation under the new climate, over the
                ' same under the base climate, then minus 1 in percent; the 1e-10 floor keeps Log
                ' defined. Example: ratio 0.98 is -2%, and with f = 5 it becomes (1.05 × 0.98 - 1)
                ' × 100 = 2.9.
                ENVYLCHG(ii) = Exp(-0.5 * ((Temp + piet - envyldchg) ^ 2 / bp)) * Log(Amax(PR * (pietmu / 100 + 1), 1.0E-10))
                ENVYLCHG(ii) = ENVYLCHG(ii) / (Exp(-0.5 * ((Temp - envyldchg) ^ 2 / bp)) * Log(Amax(CDbl(PR), 1.0E-10)))
                ENVYLCHG(ii) = (ENVYLCHG(ii) - 1) * 100
                ENVYLCHG(ii) = ((f / 100 + 1) * (ENVYLCHG(ii) / 100 + 1) - 1) * 100
                ' Later years compound relative to the first-year raw value, then apply envylchgm
                ' and envylchgadd; the first year stores the raw value and reports 0.
                If IY > 1 Then
                    ENVYLCHG(ii) = 100 * (((1 + ENVYLCHG(ii) / 100) / (1 + IENVYLCHG(ii) / 100)) - 1)
                    ENVYLCHG(ii) = ENVYLCHG(ii) * envylchgm(ii)
                    ENVYLCHG(ii) = ENVYLCHG(ii) + envylchgadd
                    SENVYLCHG(ii) = ENVYLCHG(ii)
                Else
                    IENVYLCHG(ii) = ENVYLCHG(ii)
                    SENVYLCHG(ii) = 0
                    ENVYLCHG(ii) = 0
                    IENVTPCHG(ii) = ENVTPCHG(ii)
                End If
                ' Quadratic in (change + 1): per region against the first-year ENVTPCHG when
                ' climeconimpperctrysw is 1, otherwise world WTEMP against WTEMPI.
                If climeconimpperctrysw = 1 Then
                    CLIMECONIMP(ii) = climeconimplin * (ENVTPCHG(ii) - IENVTPCHG(ii) + 1) + climeconimpsq * (ENVTPCHG(ii) - IENVTPCHG(ii) + 1) _
                                      ^ 2
                Else
                    CLIMECONIMP(ii) = climeconimplin * (WTEMP - WTEMPI + 1) + climeconimpsq * (WTEMP - WTEMPI + 1) ^ 2
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Assigns factors by group membership in loop order: non-European developing regions get 0.5,
    ''' regions in "World" outside both other groups get 0.65, and "Europe" runs last so its 0.73
    ''' wins any overlap.
    ''' </summary>
    Public Sub LoadPM2pt5ConvFact()
        ReDim ENVPM2PT5ConvFct(NR)
        ' Opens its own data context, disposed by Using.
        Using cntx = New IFsContext
            Dim EuropeIDs As List(Of Integer) = (From GI In cntx.GroupIDNewFull
                            Join G In cntx.GroupingFull On GI.GroupNum Equals G.GroupId
                            Where GI.GroupName = "Europe"
                            Select G.RegionId).ToList
            Dim NAIDs As List(Of Integer) = (From GI In cntx.GroupIDNewFull
                            Join G In cntx.GroupingFull On GI.GroupNum Equals G.GroupId
                            Where GI.GroupName = "World"
                            Select G.RegionId).ToList
            Dim WBDEvIDs As List(Of Integer) = (From GI In cntx.GroupIDNewFull
                            Join G In cntx.GroupingFull On GI.GroupNum Equals G.GroupId
                            Where GI.GroupName = "WB Developing Economies"
                            Select G.RegionId).ToList
            For Each jj In WBDEvIDs
                If Not EuropeIDs.Contains(jj) Then
                    ENVPM2PT5ConvFct(jj) = 0.5
                End If
            Next
            For Each kk In NAIDs
                If (Not EuropeIDs.Contains(kk)) AndAlso (Not WBDEvIDs.Contains(kk)) Then
                    ENVPM2PT5ConvFct(kk) = 0.65
                End If
            Next
            For Each ll In EuropeIDs
                ENVPM2PT5ConvFct(ll) = 0.73
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Reads carinit and carannwi from the global time-series row for the last year with data:
    ''' FirstYear - 1 in historic mode, else BaseYear - 1.
    ''' </summary>
    Private Sub CO2SystemInit(ByVal cntx As IRebuildFacade)
        Using c = New IFsContext
            ' A VB anonymous-type property without Key is writable, so the year can be replaced by
            ' the fallback below.
            Dim InitReq = New With {.LastYearWithData = If(cntx.HistoricMode, cntx.FirstYear - 1, BaseYear - 1)}
            Dim inityear As GlobalParametersTimeSeriesLong
            Try
                ' Single throws when zero or several rows match; the Catch turns that into Nothing
                ' so the fallback runs.
                inityear = c.GlobalParametersTimeSeriesLong.Single(Function(g) g.DataYear = InitReq.LastYearWithData)
            Catch ex As Exception
                inityear = Nothing
            End Try
            If inityear Is Nothing Then
                ' Falls back to the latest year present in the table.
                InitReq.LastYearWithData = c.GlobalParametersTimeSeriesLong.Max(Function(g) g.DataYear)
                inityear = c.GlobalParametersTimeSeriesLong.Single(Function(g) g.DataYear = InitReq.LastYearWithData)
            End If
            ' Null fields take the fixed defaults shown.
            carinit = If(inityear.AtmosphericCO2PPM, 414.0)
            carannwi = If(inityear.AnnWorldEmsC, 10)
        End Using
    End Sub

    ''' <summary>
    ''' Stage hooks registered for Configuration and BetaVarSetup; both bodies are empty.
    ''' </summary>
    <IFsModelInit(ExecutionStage.Configuration)>
    Public Sub Configure(context As IRebuildContext)
    End Sub

    <IFsModelInit(ExecutionStage.BetaVarSetup)>
    Public Sub Configure(context As IForecastContext)
    End Sub

    ''' <summary>
    ''' Base-year ENVTEMP rows for rebuild, aggregated by ENVTEMPAggregator; the attribute also
    ''' lists the land-area asset.
    ''' </summary>
    <RebuildsVariable("ENVTEMP",
        AggregatorType:=GetType(ENVTEMPAggregator)),
    ImportsAsset("CLandArea")>
    Public Iterator Function RebuildENVTEMP(context As IRebuildContext) As IEnumerable(Of IDataframe)
        Yield context.Query("ENVTEMP").Filter(BaseYearOnly).Execute
    End Function

    <RebuildsVariable("ENVPM2PT5",
        AggregatorType:=GetType(CENVPM2PT5Aggregator)),
    ImportsAsset("CGDPPCP"),
    ImportsAsset("CPOP"),
    ImportsAsset("CEDYRSAGE25T")>
    Public Iterator Function RebuildENVPM2PT5(context As IRebuildContext) As IEnumerable(Of IDataframe)
        Yield context.Query("ENVPM2PT5").Filter(BaseYearOnly).Execute
    End Function

    <RebuildsVariable("CARANN",
        AggregatorType:=GetType(CCARANNAggregator)),
    RebuildsVariable("carinit"),
    RebuildsVariable("carannwi"),
    ImportsAsset("CGDPPCP"),
    ImportsAsset("CPOP"),
    ImportsAsset("ENPOIL"),
    ImportsAsset("ENPGAS"),
    ImportsAsset("ENPCOAL")>
    Public Iterator Function RebuildCARANN(ByVal context As IRebuildContext) As IEnumerable(Of IDataframe)
        ' Yields base-year CARANN first; CO2SystemInit must then run before the frames below,
        ' because they are built from the carinit and carannwi it sets.
        Yield context.Query("CARANN").Filter(BaseYearOnly).Execute
        Call CO2SystemInit(context)
        Dim carinitFrame As Dataframe
        ' Each frame repeats one constant value for every year from FirstYear to LastYear.
        carinitFrame = Dataframe.Create("carinit", context, context.FirstYear, context.LastYear, carinit)
        Yield carinitFrame
        Dim carannwiFrame As Dataframe
        carannwiFrame = Dataframe.Create("carannwi", context, context.FirstYear, context.LastYear, carannwi)
        Yield carannwiFrame
    End Function

    <RebuildsVariable("COOKSTOVES",
        AggregatorType:=GetType(CCOOKSTOVESAggregator)),
    ImportsAsset("CGDPPCP"),
    ImportsAsset("CPOP"),
    ImportsAsset("CPOPURBAN"),
    ImportsAsset("CInfraElecAccTotal"),
    ImportsAsset("CHHSIZE")>
    Public Iterator Function RebuildCOOKSTOVES(context As IRebuildContext) As IEnumerable(Of IDataframe)
        ' Base-year COOKSTOVES rows, aggregated by CCOOKSTOVESAggregator; the first-year setup
        ' later reads these counts.
        Yield context.Query("COOKSTOVES").Filter(BaseYearOnly).Execute
    End Function

End Module
