' Advances the regional energy model one year and feeds its results into the wider economic
' arrays. IFsEn2AllYears updates capital and investment per energy type, production-cost factors
' from resource depletion, reserves from discovery spending, world totals and a carbon-tax price
' add-on. SubAllYears calibrates ratios in the first year and then rebuilds IDS, ZS, XS, MS, CS
' and PRI column 2 from energy results. Savemdbasediff records year-to-year changes in the import
' base, and UpdateXSPhysicalwithDyad reads those changes to shift export shares through bilateral
' flows. All routines share module-level arrays indexed by region (1..NR) and energy type.
Option Strict Off

Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Math
Imports IFs.Data
Imports IFs.Core.Models.Commons
Imports IFs.Data.impl


Partial Public Module Energy


    '=======================
    '===========================
    Sub IFsEn2AllYears(ByVal context As IForecastContext)

        Dim singlebyear As Double
        ' Weight on the smoothed path that shrinks geometrically with the year, with hwf clamped
        ' to 0..1; for example hwf 0.9 at IY 3 gives 0.729.
        singlebyear = AMAX(0, Amin(hwf, 1)) ^ IY

        'SCP 21
        Array.Copy(GDPPOT, SGDP, NR + 1)

        Array.Copy(ENST, senst, NR + 1)

        For R = 1 To NR
            'SCP 21
            sgdpp(R) = sgdpp(R) * (1 + igdprppp(R)) * singlebyear + GDPP(R) * (1 - singlebyear)
            tineed(R) = 0

            For j = 1 To 6
                ' Total investment need, with each type weighted by eninvtm.
                tineed(R) = tineed(R) + ineed(R, j) * eninvtm(R, j)
            Next

            Dim idsflocal As Single
            idsflocal = tineed(R)
            ' With enon on, the total is taken from IDS column 2 divided by the saved ratio sidsf,
            ' floored at 0.001 to avoid dividing by zero.
            If enon > 0.5 Then
                idsflocal = IDS(R, 2) / AMAX(sidsf(R), 0.001)
            End If

            For ET = 1 To 6
                If tineed(R) >= 0.00001 Then
                    ' Splits the total across types by each type's weighted share, so the six new
                    ' ineed values sum to idsflocal.
                    ineed(R, ET) = idsflocal * ineed(R, ET) * eninvtm(R, ET) / tineed(R)
                    Dim zzendp As Single
                    ' Investment net of depreciation, where lke is the capital life and sken/lke
                    ' the yearly wear.
                    zzendp = ineed(R, ET) - sken(R, ET) / lke(ET)
                    ken(R, ET) = (sken(R, ET) + zzendp) * (1 - CIVDM(R))
                    ken(R, ET) = AMAX(0.00001, ken(R, ET))
                    ' For this one region, oil capital is grown by 3% a year until year 10 and
                    ' then by a factor that converges toward 1, rather than taken from ken.
                    If GRPS(1, R) = "Sudan South" And ET = 1 And IY < 10 Then
                        sken(R, ET) = sken(R, ET) * 1.03
                    ElseIf GRPS(1, R) = "Sudan South" And ET = 1 And IY >= 10 Then
                        sken(R, ET) = sken(R, ET) * ConvergeOverTimeFromStartYear(1.03, 1, 20, 10)
                    Else
                        sken(R, ET) = ken(R, ET)
                    End If

                End If
                If IY >= 2 Then
                    ' Return on capital: investment per unit of capital less the depreciation
                    ' rate.
                    ENPRR(R, ET) = ineed(R, ET) / AMAX(ken(R, ET), 0.00001) - 1 / lke(ET)
                End If
                ' Total resource combines conventional and unconventional amounts, each scaled by
                ' its own multiplier.
                ResorTot(R, ET) = resorm(R, ET) * resor(R, ET) + resorunconm(R, ET) * resoruncon(R, ET)
            Next
        Next
        Dim Region As String
        For R = 1 To NR
            Dim difr As Single
            Dim sqeindex As Single
            Region = context.GetDimension(1).Buckets(R)
            difr = 0
            For ET = 1 To NET
                If ET = 5 Then
                    ' Type 5 takes its cost factor directly from the multiplier, bounded to
                    ' 0.01..1000.
                    sqe(R, ET) = AMAX(0.01, Amin(BQE(R, ET) * qem(R, ET), 1000))
                ElseIf ET = 4 OrElse ET = 6 Then
                    ' Types 4 and 6 use production smoothed with a 0.8/0.2 weight, so one year's
                    ' jump moves the cost factor only a fifth as much.
                    SmoothENP(R, ET) = 0.8 * SmoothENP(R, ET) + 0.2 * ENP(R, ET)
                    Dim FinalENP As Single
                    FinalENP = AMAX(0, SmoothENP(R, ET) - SIENP(R, ET))
                    Dim difLocal As Single
                    difLocal = AMAX(ResorTot(R, ET) - FinalENP, 0.00001)
                    ' Cost rises as smoothed production above SIENP approaches the total resource;
                    ' for example ResorTot 100 and FinalENP 80 give BQE×5.
                    sqe(R, ET) = BQE(R, ET) * ResorTot(R, ET) / AMAX(0.00001, difLocal)
                Else    'El "ELSE" que sigue va a cubrir los casos de OIL, GAS, COA, WIN y RTR
                    ' Cumulative production, which is read again below when reserves are updated.
                    CUMPR(R, ET) = CUMPR(R, ET) + ENP(R, ET)
                    Dim difRESTOR As Single
                    difRESTOR = 0
                    If ET = 1 Then
                        Dim year2RESTOR As Single
                        Dim minimumRESTOR As Single
                        year2RESTOR = ResorTot(R, 1)
                        minimumRESTOR = Amin(0.001, 0.1 * year2RESTOR)
                        ' The remaining resource is floored at min(0.001, 10% of resource), so it
                        ' falls to zero only when the resource itself is zero.
                        difRESTOR = AMAX(year2RESTOR - CUMPR(R, ET), minimumRESTOR)
                    Else
                        Dim minimumRESTOR As Single
                        minimumRESTOR = Amin(0.001, 0.1 * ResorTot(R, ET))
                        difRESTOR = AMAX(ResorTot(R, ET) - CUMPR(R, ET), minimumRESTOR)
                    End If
                    Dim sqelocal As Single
                    sqelocal = 0.00
                    ' The zero case would otherwise give 0/0.0001, which is zero, so it falls back
                    ' to BQE times the resource multiplier.
                    If ResorTot(R, ET) = 0 AndAlso difRESTOR = 0 Then
                        sqelocal = BQE(R, ET) * resorm(R, ET)
                    Else
                        ' Depletion effect with elasticity 0.4; for example resource 100 with 50
                        ' remaining gives BQE×2^0.4 ≈ BQE×1.32.
                        sqelocal = BQE(R, ET) * (ResorTot(R, ET) / AMAX(difRESTOR, 0.0001)) ^ 0.4
                    End If
                    ' Moves the cost factor only 20% of the way toward the new value each year.
                    sqe(R, ET) = sqe(R, ET) * 0.8 + 0.2 * sqelocal

                End If
            Next

            ' unconventional oil sand and shale begins from this place
            Dim eteunco As Integer
            For Eteunco = 1 To NET
                ' Unconventional cost factor for every type, bounded the same way as type 5.
                SQEUC(R, Eteunco) = AMAX(0.01, Amin(BQEUC(R, Eteunco) * qeunconm(R, Eteunco), 1000))
            Next

            Dim res1 As Single
            res1 = 0
            For ET = 1 To 4
                If ET = 4 Then
                    ' Type 4 reserves are carried forward unchanged, with no discovery or
                    ' depletion.
                    sreser(R, ET) = RESER(R, ET)
                Else
                    If ET = 1 Then
                        res1 = ResorTot(R, 1)
                        ' Undiscovered resource: total less what has been produced and what is
                        ' already booked as reserves.
                        difR = res1 - CUMPR(R, ET) - RESER(R, ET)
                    Else
                        difR = ResorTot(R, ET) - CUMPR(R, ET) - RESER(R, ET)
                    End If


                    Dim sqefactor As Double
                    ' Discovery drive is the average of the region's share of world unrecovered
                    ' resource and its share of world production; WENP is refilled only after the
                    ' region loop, so here it still holds the totals from before this call.
                    sqefactor = 0.5 * difR / AMAX(wunro(ET), 0.001) + 0.5 * ENP(R, ET) / AMAX(WENP(ET), 0.001)
                    If sqefactor < 0 Then sqefactor = 0 ' Un valor negativo de sqefactor debe pasar a cero. Problema en nivel 14 de Libia, ira1a17r.xlsm

                    'RDM per barrel is a function of change in reserve to production ratio from decade to decade
                    ' RDM is oil and gas specific. No separate figure for coal - it is assumed same as overall average.
                    Dim deltaiy As Integer
                    deltaiy = IY - 1
                    Dim rdmpbreg As Single
                    ' Base discovery spending per unit grows linearly from rdi by rdinr each year
                    ' after the first.
                    rdmpbreg = rdi(ET) + rdinr(ET) * deltaiy


                    Dim rdmgdp As Double
                    ' Scales by the relative change of WEP from iwep times elasdi; for example WEP
                    ' 10% above iwep with elasdi 0.5 gives 1.05.
                    rdmgdp = 1 + (WEP - iwep) / AMAX(iwep, 0.001) * elasdi


                    Dim rdmp1 As Double
                    rdmp1 = rdmpbreg * rdmgdp * sqefactor * rdm(R, ET)

                    If ET = 1 Then
                        ' For oil the resource is rebuilt with unconventional oil weighted by
                        ' enresunce, which can differ from ResorTot.
                        res1 = resor(R, 1) * resorm(R, 1) + resoruncon(R, 1) * resorunconm(R, 1) * enresunce(R)
                        difR = res1 - CUMPR(R, ET) - RESER(R, ET)
                    Else
                        difR = ResorTot(R, ET) - CUMPR(R, ET) - RESER(R, ET)
                    End If

                    'RDM per barrel can't exceed 5% of REMRES.
                    'Changed in code to 4% to ensure that reserves don't go below zero in Gabon

                    Dim exprdmtot As Double
                    exprdmtot = 0.04 * difR
                    ' Additions are capped at 4% of the undiscovered resource and kept at zero or
                    ' above when reserves exceed the resource.
                    rdmp1 = AMAX(0, Amin(rdmp1, exprdmtot)) 'Added AMAX to avoid rdmp1 to be < than zero when RESER is bigger than ResorTot

                    Dim penrdt As Single
                    penrdt = ENP(R, ET)
                    If ET <= 4 Then
                        ' Next reserves equal this year's reserves less production plus additions,
                        ' floored at 0.001.
                        sreser(R, ET) = AMAX(0.001, RESER(R, ET) - penrdt + rdmp1)
                    End If
                    If IY = 2 AndAlso ET < 4 Then
                        ' In year 2 the reserves of types 1 to 3 are also capped at the total
                        ' resource.
                        sreser(R, ET) = AMAX(0.0001, Amin(sreser(R, ET), ResorTot(R, ET)))
                    End If
                End If


            Next
            ' Energy demand per unit of GDP, scaled by 1000, with GDP floored to avoid dividing by
            ' zero.
            ENRGDP(R) = ENDEM(R) / AMAX(GDP(R), 0.0001) * 1000
        Next
        Dim WENPT As Single
        WENPT = 0.0
        For ET = 1 To 6
            WENP(ET) = 0
            For YR = 1 To NR
                WENP(ET) = WENP(ET) + ENP(YR, ET)
                ' WENPT is the world total over all six types, and it accumulates across the outer
                ' loop.
                WENPT = WENPT + ENP(YR, ET)
            Next
            ' World production smoothed with the same 0.8/0.2 weights used for regional series.
            SWENP(ET) = 0.8 * SWENP(ET) + 0.2 * WENP(ET)
        Next

        ' Share of oil and gas in total world energy production.
        OILGPR = (WENP(1) + WENP(2)) / AMAX(WENPT, 0.001)

        For ER = 1 To NER
            WRESER(ER) = 0
            WRESOR(ER) = 0
            For YR = 1 To NR
                WRESER(ER) = WRESER(ER) + RESER(YR, ER)
                ' World reserve and resource totals for each of the NER types.
                WRESOR(ER) = WRESOR(ER) + ResorTot(YR, ER)
            Next

        Next

        'The following section of code is derived from old code at formula 4795
        'This calcuates a part of the change in energy prices (cartaxenpriadd())
        'that is caused by a general cost of carbon,
        'which is general accross regions.
        'It is not used in the IFsENPRI subroutine, or calculated there.
        Dim ener As Single
        Dim enprun As Single
        For YR = 1 To NR

            ' Carbon-weighted production of the first three fuels times the regional tax.
            ener = (ENP(YR, 1) * carfuel1 + ENP(YR, 2) * carfuel2 + ENP(YR, 3) * carfuel3) * carbtax(YR)

            enprun = 0
            For fet = 1 To 3
                enprun = enprun + ENP(YR, fet)
            Next
            ' Dividing by those fuels' production gives the tax per unit of output, i.e., a
            ' production-weighted carbon factor times carbtax.
            cartaxenpriadd(YR) = ener / AMAX(0.0001, enprun) 'plug in
        Next
    End Sub
    '============================================
    Private Sub SubAllYears()
        For R = 1 To NR
            'compute growth in the per barrel use of energy
            ST(R, 2) = ENST(R) * iwepbyear
            Dim wenpr As Single
            wenpr = 0
            For j = 1 To 6
                wenpr = wenpr + ENP(R, j)
            Next
            If IY = 1 Then
                ' In year 1, ratios between the economic arrays and energy results are stored so
                ' later years can rebuild those arrays from energy values.
                sidsf(R) = IDS(R, 2) / AMAX(tineed(R), 0.001)
                SIDSFI(R) = sidsf(R)
                SPRIF(R) = PRI(R, 2) / ENPRI(R)
                If wenpr < 0.0001 Then
                    zsri(R) = 1
                Else
                    ' With no production the ratio defaults to 1 instead of dividing by zero.
                    zsri(R) = ZS(R, 2) / (wenpr * iwepbyear)
                End If
            Else
                Dim enconvfraction As Single
                enconvfraction = Amin(IY, enconv)
                ' Moves the ratio linearly from its year-1 value to 1 over enconv years; for
                ' example SIDSFI 1.5, enconv 10, IY 4 gives (1.5×6+4)/10 = 1.3.
                sidsf(R) = (SIDSFI(R) * (enconv - enconvfraction) + 1 * enconvfraction) / enconv

                IDS(R, 2) = sidsf(R) * tineed(R)

                Dim zsrilocal As Single
                ' The production ratio is also drawn toward 1, over 30 years.
                zsrilocal = ConvergeOverTime(zsri(R), 1, 30)

                ZS(R, 2) = wenpr * iwepbyear * zsrilocal
                XS(R, 2) = ENX(R) * iwepbyear
                MS(R, 2) = ENM(R) * iwepbyear
                ' Consumption is taken as 60% of energy demand, scaled by SCSF.
                CS(R, 2) = SCSF(R) * (ENDEM(R) * 0.6)

                PRI(R, 2) = SPRIF(R) * ENPRI(R)

            End If
        Next
        ' Runs once after every region has been updated.
        adjENDEM_ICT()
    End Sub
    Private Sub adjENDEM_ICT()
        For R = 1 To NR
            Dim delictadj As Double
            ' Gap between actual and expected ICT use, scaled by elendemict and bounded to
            ' −50%..+20%.
            delictadj = AMAX(-0.5, Amin(0.2, (ICTBROAD(R) - ICTBroadExp(R)) * elendemict))
            delictadj = 0
            ENDEM(R) = ENDEM(R) * (1 + delictadj)
        Next
    End Sub
    '============================================
    Private Sub UpdateXSPhysicalwithDyad(wxc As Single, ByRef xc() As Single)
        'Using dyad XS balance phys calc (rerun base year for xc, subsequent year use mbase from FMDY calc)
        Dim Region As Integer
        Dim Region2 As Integer
        Dim timeseries As Integer
        timeseries = 2
        Dim sumxc As Single
        sumxc = 0
        ' Acts only when both switches are on; otherwise xc is returned unchanged.
        If bilateralsw > 0 Then
            If xcadjsw > 0 Then
                For Region = 1 To NR
                    xabsmod(Region, timeseries) = 0

                    For Region2 = 1 To NR
                        ' Adds each partner's change in import base, weighted by this region's
                        ' normalized flow relative to the partner's imports (SMS scaled by 1e9,
                        ' floored at 1e-9).
                        xabsmod(Region, timeseries) = xabsmod(Region, timeseries) + SXDYAD_Norm(Region, Region2, timeseries) / AMAX(SMS(Region2, timeseries) * 1.0E+09F, 1.0E-9) * mbasediff(Region2, timeseries)
                    Next
                    xabsmod(Region, timeseries) = xabsmod(Region, timeseries) * xcadjsw
                    ' xc is changed in place through ByRef and floored at zero.
                    xc(Region) = AMAX(xc(Region) + xabsmod(Region, timeseries), 0)

                    sumxc = sumxc + xc(Region)
                Next

                For Region = 1 To NR
                    ' Rescales so shares sum to wxc; for example 30 and 50 with wxc 100 become
                    ' 37.5 and 62.5. If the sum is zero, xc is left as is.
                    If sumxc > 0 Then xc(Region) = xc(Region) * wxc / sumxc
                Next

            End If
        End If
    End Sub

    Private Sub Savemdbasediff(mbase As Single, R As Integer)
        'Using dyad XS balance phys calc (rerun base year for xc, subsequent year use mbase from FMDY calc)
        'save difference between First and second year MBase to be used in UpdateXSPhysicalwithDyad Sub.

        Dim timeseries As Integer
        timeseries = 2
        If bilateralsw > 0 Then
            If xcadjsw > 0 Then
                If IY = 2 Then
                    ' In year 2 the change is measured against SENM; afterwards it is measured
                    ' against the value saved on the previous call.
                    mbasediff(R, timeseries) = mbase - SENM(R)
                Else
                    mbasediff(R, timeseries) = mbase - smbase(R, timeseries)
                End If
                smbase(R, timeseries) = mbase
            End If
        End If
    End Sub


    ''' <summary>
    ''' Empty hook for the RebuildTable stage.
    ''' </summary>
    <IFsModelInitAttribute(ExecutionStage.RebuildTable)>
    Public Sub Configure(context As IRebuildContext)
    End Sub

    ''' <summary>
    ''' Empty hook for the AfterWarmup stage.
    ''' </summary>
    <IFsModelInit(ExecutionStage.AfterWarmup)>
    Public Sub Configure(context As IForecastContext)
    End Sub

    Partial Public Class ENAggregator
        Inherits DefaultSumAggregator

        ''' <summary>
        ''' String-keyed lookups of nullable Single values, so an absent or null entry is kept
        ''' distinct from zero.
        ''' </summary>
        Private Property CGDPPCP As IDictionary(Of String, Single?)
        Private Property CPOP As IDictionary(Of String, Single?)
        Private Property CGDP As IDictionary(Of String, Single?)
        Private Property CLANDAREA As IDictionary(Of String, Single?)

        Private Property cachedGDPRPA As IDictionary(Of String, Single?)
        Private Property cachedENM As IDictionary(Of String, Single?)
        Private Property cachedENX As IDictionary(Of String, Single?)
        Private Property cachedENPOil As IDictionary(Of String, Single?)
        Private Property cachedENPGas As IDictionary(Of String, Single?)
        Private Property cachedENPCoal As IDictionary(Of String, Single?)
        Private Property cachedENPELEC As IDictionary(Of String, Single?)
        Private Property cachedENPHYD As IDictionary(Of String, Single?)
        Private Property cachedENPNUC As IDictionary(Of String, Single?)
        Private Property cachedENPGEO As IDictionary(Of String, Single?)
        Private Property cachedENPRENEW As IDictionary(Of String, Single?)
        Private Property cachedENPOTHREN As IDictionary(Of String, Single?)
        Private Property cachedENPTOT As IDictionary(Of String, Single?)
        Private Property cachedRESOIL As IDictionary(Of String, Single?)
        Private Property cachedRESGAS As IDictionary(Of String, Single?)
        Private Property cachedRESCOAL As IDictionary(Of String, Single?)
        Private Property cachedRESHYD As IDictionary(Of String, Single?)

    End Class
End Module
