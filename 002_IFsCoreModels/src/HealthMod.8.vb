' Calibrates the health model to its base year. It loads recent smoking rates, sorts each region
' and sex into a smoking group from the year and size of its peak rate, and fits trend
' coefficients for some groups. It also derives shift factors so that functional relationships for
' BMI, obesity, maternal mortality and HIV incidence and mortality reproduce observed base-year
' values. These routines share module arrays such as SHLSMOKING, SMOKINGGRP, SMOKINGEXPREG and
' SMOKINGPEAKYR. FindSmokingGroup reads SHLSMOKING, which only LoadSmokingHist fills here, so
' LoadSmokingHist must run first.
Imports IFs.Data

Partial Public Module HealthMod

#Region "Variables"

#End Region

#Region "Current Model"

#Region "from hecounter"

    ''' <summary>
    ''' Copies estimates from the base year and the ten years before it into SHLSMOKING, with the
    ''' third index counted from BaseYear-10. With BaseYear 2020, 2010 goes to index 0 and 2020 to
    ''' index 10. If two records share a region, sex and year, the last one read wins. Nothing is
    ''' loaded in historic mode.
    ''' </summary>
    Private Sub LoadSmokingHist(context As IForecastContext)
        If Not context.HistoricMode Then
            Dim BaseTimeRange = 10
            Using ifsSmkCntx As New IFsSmokingContext()
                Dim SmokingRateEstimates = ifsSmkCntx.SmokingRateEstimatesReg _
                    .Where(Function(s) s.Year >= (Commons.BaseYear - BaseTimeRange) AndAlso s.Year <= Commons.BaseYear)
                For Each smkEstimte In SmokingRateEstimates
                    SHLSMOKING(smkEstimte.RegionId, smkEstimte.Sex,
                              smkEstimte.Year - (Commons.BaseYear - BaseTimeRange)) =
                        smkEstimte.SmokingRate
                Next
            End Using
        End If

    End Sub
    ''' <summary>
    ''' Range indexes SHLSMOKING's year slot, so 10 reads the base-year rate that LoadSmokingHist
    ''' stored.
    ''' </summary>
    Private Sub FindSmokingGroup(Range As Integer, context As IForecastContext) 'call in health need factor before HealthDis
        If Not context.HistoricMode Then
            Dim EstimateList As List(Of SmokingRateEstimatesReg)
            Using ifsSmkCntx As New IFsSmokingContext
                EstimateList = ifsSmkCntx.SmokingRateEstimatesReg.ToList
            End Using

            ' Finds the highest smoking rate on record up to and including the base year for each
            ' region and sex.
            Dim MaxValList = From E2 In EstimateList
                             Where E2.Year < Commons.BaseYear + 1
                             Group Value = E2.SmokingRate By E2.RegionId, E2.Sex Into MaxVal = Max(Value)
            ' Joins back to find the years that reached that peak and keeps the latest one. Rates
            ' of 30 in both 2000 and 2005 give a peak year of 2005.
            Dim MaxYrList = From E1 In EstimateList
                            Join E2 In MaxValList On E1.RegionId Equals E2.RegionId And E1.Sex Equals E2.Sex
                            Where E1.SmokingRate = E2.MaxVal And E1.Year < Commons.BaseYear + 1
                            Group Value = E2.MaxVal, ValYear = E1.Year By E1.RegionId, E1.Sex Into Y = Max(ValYear)
            For Each yx In MaxYrList
                ' Sex 1 uses a 20-year window and a 15 percent cut-off. The other sex uses a
                ' 5-year window and cut-offs of 1 and 45 percent. Groups 1 and 2 of sex 1 and
                ' group 3 of the other sex get no fitted coefficients.
                If yx.Sex = 1 Then
                    If (yx.Y = Commons.BaseYear) And (SHLSMOKING(yx.RegionId, yx.Sex, Range) <= 15) Then
                        SMOKINGGRP(yx.RegionId, yx.Sex) = 1
                    ElseIf yx.Y = Commons.BaseYear And SHLSMOKING(yx.RegionId, yx.Sex, Range) > 15 Then
                        SMOKINGGRP(yx.RegionId, yx.Sex) = 2
                    ElseIf yx.Y > (Commons.BaseYear - 20) Then
                        SMOKINGGRP(yx.RegionId, yx.Sex) = 3
                        Dim SMOKINGGRP3 = From E In EstimateList
                                          Where E.RegionId = yx.RegionId And E.Sex = yx.Sex And E.Year >= (Commons.BaseYear - 20)
                        ' Slots 1 and 2 of SMOKINGEXPREG take the exponential fit and slots 3 and
                        ' 4 the log fit. The query has no upper year bound, so any estimates after
                        ' the base year are fitted too.
                        ExpReg(SMOKINGGRP3, SMOKINGEXPREG(yx.RegionId, 1, yx.Sex), SMOKINGEXPREG(yx.RegionId, 2, yx.Sex))
                    ElseIf yx.Y <= (Commons.BaseYear - 20) Then
                        SMOKINGGRP(yx.RegionId, yx.Sex) = 4
                        Dim SMOKINGGRP4_1 = From E In EstimateList
                                            Where E.RegionId = yx.RegionId And E.Sex = yx.Sex And E.Year >= (Commons.BaseYear - 20)
                        ExpReg(SMOKINGGRP4_1, SMOKINGEXPREG(yx.RegionId, 1, yx.Sex), SMOKINGEXPREG(yx.RegionId, 2, yx.Sex))
                        LogReg(SMOKINGGRP4_1, SMOKINGEXPREG(yx.RegionId, 3, yx.Sex), SMOKINGEXPREG(yx.RegionId, 4, yx.Sex))
                    End If
                Else
                    If (yx.Y > (Commons.BaseYear - 5)) And (SHLSMOKING(yx.RegionId, yx.Sex, Range) <= 1) Then
                        SMOKINGGRP(yx.RegionId, yx.Sex) = 1
                        Dim SMOKINGGRP1 = From E In EstimateList
                                          Where E.RegionId = yx.RegionId And E.Sex = yx.Sex And E.Year >= (Commons.BaseYear - 5)
                        ExpReg(SMOKINGGRP1, SMOKINGEXPREG(yx.RegionId, 1, yx.Sex), SMOKINGEXPREG(yx.RegionId, 2, yx.Sex))
                    ElseIf (yx.Y > Commons.BaseYear - 5) And (SHLSMOKING(yx.RegionId, yx.Sex, Range) > 1 And SHLSMOKING(yx.RegionId, yx.Sex, Range) < 45) Then
                        SMOKINGGRP(yx.RegionId, yx.Sex) = 2
                        Dim SMOKINGGRP2 = From E In EstimateList
                                          Where E.RegionId = yx.RegionId And E.Sex = yx.Sex And E.Year >= (Commons.BaseYear - 5)
                        ExpReg(SMOKINGGRP2, SMOKINGEXPREG(yx.RegionId, 1, yx.Sex), SMOKINGEXPREG(yx.RegionId, 2, yx.Sex))
                    ElseIf (yx.Y > Commons.BaseYear - 5) And (SHLSMOKING(yx.RegionId, yx.Sex, Range) >= 45) Then
                        SMOKINGGRP(yx.RegionId, yx.Sex) = 3
                    ElseIf (yx.Y <= Commons.BaseYear - 5) Then
                        SMOKINGGRP(yx.RegionId, yx.Sex) = 4
                        ' Unlike the other groups, this query has no year filter, so it uses the
                        ' whole history for this region and sex.
                        Dim SMOKINGGRP4_2 = From E In EstimateList
                                            Where E.RegionId = yx.RegionId And E.Sex = yx.Sex
                        LogReg(SMOKINGGRP4_2, SMOKINGEXPREG(yx.RegionId, 3, yx.Sex), SMOKINGEXPREG(yx.RegionId, 4, yx.Sex))
                    End If
                End If
                ' The peak year is stored for every region and sex pair present in the estimates,
                ' whichever group it falls in.
                SMOKINGPEAKYR(yx.RegionId, yx.Sex) = yx.Y
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fits a degree-1 regression of ln(rate) against year, then returns the exponentials of the
    ''' two coefficients. Null or non-positive rates are skipped because their log is undefined.
    ''' </summary>
    Private Sub ExpReg(ByVal valtbl As IEnumerable(Of SmokingRateEstimatesReg), ByRef A As Single, ByRef B As Single) 'calculate values given base year and bz gradient

        Dim XV As Integer
        Dim YV As Double?
        Dim XX As Double
        Dim YY As Double
        Dim LSQX As New Commons.RegressionObject()
        Dim jx As Integer
        With LSQX
            .Init()
            .Degree = 1
            jx = 0

            For Each rec As SmokingRateEstimatesReg In valtbl
                XV = rec.Year
                YV = rec.SmokingRate
                If YV.HasValue AndAlso YV > 0 Then
                    XX = XV
                    YY = Math.Log(YV)
                    .XYAdd(XX, YY)
                    jx = jx + 1
                End If
            Next
        End With

        ' -9999 marks "no fit". It stays in place when fewer than two points were usable, since
        ' one point cannot fix a line.
        A = -9999!
        B = -9999!
        If jx > 1 Then
            ' Math.Exp overflows Double to infinity just above 709, so a coefficient of 700 or
            ' more in magnitude leaves the -9999 markers in place. A result beyond the Single range
            ' leaves them in place too.
            If Math.Abs(LSQX(0)) < 700 And Math.Abs(LSQX(1)) < 700 Then
                If Math.Exp(LSQX(0)) <= Single.MaxValue AndAlso Math.Exp(LSQX(1)) <= Single.MaxValue Then
                    A = Math.Exp(LSQX(0)) : B = Math.Exp(LSQX(1))
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fits a degree-1 regression of the rate against ln(year) and returns the raw coefficients.
    ''' Only null rates are skipped, because the log is taken of the year.
    ''' </summary>
    Private Sub LogReg(ByRef valtbl As IEnumerable(Of SmokingRateEstimatesReg), ByRef A As Single, ByRef B As Single) 'calculate values given base year and a

        Dim XV As Integer
        Dim YV As Double?
        Dim XX As Double
        Dim YY As Double
        Dim LSQX As New Commons.RegressionObject()
        Dim jx As Integer
        With LSQX
            .Init()
            .Degree = 1
            jx = 0
            For Each rec As SmokingRateEstimatesReg In valtbl
                XV = rec.Year
                YV = rec.SmokingRate
                If YV.HasValue Then
                    XX = Math.Log(XV)
                    YY = CSng(YV)
                    .XYAdd(XX, YY)
                    jx = jx + 1
                End If
            Next
        End With

        ' -9999 again marks a failed fit with fewer than two usable points.
        A = -9999 : B = -9999
        If jx > 1 Then
            A = LSQX(0) : B = LSQX(1)
        End If

    End Sub

    ''' <summary>
    ''' Builds multiplicative BMI calibration factors per region: observed base-year BMI divided by
    ''' the BMI the calories-per-capita function predicts from CLPC(Ir, 4). An observed 26 against a
    ''' predicted 25 gives 1.04. Both arrays are filled from index 1 to NR.
    ''' </summary>
    Private Sub LoadBMIShiftFctrs(BMIfullfactorsM() As Double, BMIfullfactorsF() As Double, context As IForecastContext)
        Dim FNAME As String
        Dim CLPCtemp As Single
        Dim Ir, Is1 As Integer

        'BMI shift factor for female
        FNAME = "Calories per Capita Versus Female BMI (" & Commons.BaseYear & ") Linear"
        ' Resolves the base-year function name, or a most-recent variant, before the table lookups
        ' use it.
        FNAME = Commons.getFunctionNameYrOrMstRct(FNAME, Commons.BaseYear, context)
        For Ir = 1 To Commons.NR
            Commons.XYTABL(FNAME, DeclareVars.CLPC(Ir, 4), CLPCtemp, context)
            BMIfullfactorsF(Ir) = DeclareVars.HLBMI(Ir, 2) / CLPCtemp
        Next

        'BMI shift factor for male
        FNAME = "Calories per Capita Versus Male BMI (" & Commons.BaseYear & ") Linear"
        FNAME = Commons.getFunctionNameYrOrMstRct(FNAME, Commons.BaseYear, context)
        For Ir = 1 To Commons.NR
            Commons.XYTABL(FNAME, DeclareVars.CLPC(Ir, 4), CLPCtemp, context)
            BMIfullfactorsM(Ir) = DeclareVars.HLBMI(Ir, 1) / CLPCtemp
        Next

    End Sub

    'Sub LoadObShiftFctrs - calculate BMI obesity shift factors
    Private Sub LoadObShiftFctrs(ObesityFactors(,) As Single, context As IForecastContext)
        ' Obesity factors are additive: observed obesity minus the value predicted from observed
        ' BMI. An observed 20 against a predicted 18 gives 2.
        Dim BMItemp As Single ' BMI temp value
        Dim FUNCNAME As String 'name of function
        Dim Iz As Integer

        'obesity shift factor for male
        FUNCNAME = "BMI Versus Male Obesity % (CRA) Quad"
        For Iz = 1 To Commons.NR
            Commons.XYTABL(FUNCNAME, DeclareVars.HLBMI(Iz, 1), BMItemp, context)
            ObesityFactors(Iz, 1) = DeclareVars.HLOBESITY(Iz, 1) - BMItemp
        Next

        'FEMALE OBESITY FACTORS _ below
        FUNCNAME = "BMI Versus Female Obesity % (CRA) Quad"
        For Iz = 1 To Commons.NR
            Commons.XYTABL(FUNCNAME, DeclareVars.HLBMI(Iz, 2), BMItemp, context)
            ObesityFactors(Iz, 2) = DeclareVars.HLOBESITY(Iz, 2) - BMItemp
        Next Iz

    End Sub

    ''' <summary>
    ''' Spreads the four age-band smoking impacts over individual cohorts: 7 to 9 take band 1, 10 to
    ''' 12 band 2, 13 and 14 band 3, and 15 up take band 4. Cohorts below 7 are not written. The
    ''' bands are also copied per sex into SHLSMOKINGIMP.
    ''' </summary>
    Private Sub SmokingImpactInit()
        Dim IR, ISX As Integer
        For IR = 1 To Commons.NR
            For IC = 7 To Commons.NCohorts
                Select Case IC
                    Case <= 9
                        HLSMOKINGIMPMALEI(IR, IC) = DeclareVars.HLSMOKINGIMP(IR, 1, 1)
                        HLSMOKINGIMPFEMALEI(IR, IC) = DeclareVars.HLSMOKINGIMP(IR, 1, 2)
                    Case <= 12
                        HLSMOKINGIMPMALEI(IR, IC) = DeclareVars.HLSMOKINGIMP(IR, 2, 1)
                        HLSMOKINGIMPFEMALEI(IR, IC) = DeclareVars.HLSMOKINGIMP(IR, 2, 2)
                    Case <= 14
                        HLSMOKINGIMPMALEI(IR, IC) = DeclareVars.HLSMOKINGIMP(IR, 3, 1)
                        HLSMOKINGIMPFEMALEI(IR, IC) = DeclareVars.HLSMOKINGIMP(IR, 3, 2)
                    Case Else
                        HLSMOKINGIMPMALEI(IR, IC) = DeclareVars.HLSMOKINGIMP(IR, 4, 1)
                        HLSMOKINGIMPFEMALEI(IR, IC) = DeclareVars.HLSMOKINGIMP(IR, 4, 2)
                End Select
            Next

            For ISX = 1 To 2
                For IT = 1 To 4
                    SHLSMOKINGIMP(IR, IT, ISX) = DeclareVars.HLSMOKINGIMP(IR, IT, ISX)
                Next
            Next
        Next

    End Sub
    Private Sub MaternalMortalityshift(context As IForecastContext)

        Dim MatMortRatio As Single
        Dim supptemp As Single
        Dim GDPPLog, MatMortShift2, MaxEffect, TFRshift As Single
        ' Runs only in the first model year, so the shift and trend stay fixed afterwards.
        If Commons.IY = 1 Then
            For IR = 1 To Commons.NR
                ' TFR is floored at 2 before the lookup.
                Commons.AnalFunc("MaternalMortalityRatio versus TFR(Log) & GDPPCP(Log)",
                                 New Single() {DeclareVars.GDPPCP(IR), Commons.AMAX(2.0F, DeclareVars.TFR(IR))},
                                 MatMortRatio, New String() {"GDP per capita in 1000 USD (Log)", "TFRMedUNPD(MOSTRECENT) (Log)"},
                                 context)
                ' The prediction is clamped to between 3 and 2000 before being subtracted, so the
                ' shift is the additive gap to that clamped value.
                MatMortshift(IR) = DeclareVars.MATMORTRATIO(IR) - Commons.AMAX(Commons.Amin(MatMortRatio, 2000.0F), 3.0F)
                MatMortShift2 = 0.015!
                ' The annual decline shrinks linearly with income and reaches 0 at GDPPCP 30.
                ' GDPPCP 10 gives 0.015 × 20/30 = 0.01, so a ratio of 300 gives a trend of 3.
                MaxEffect = MatMortShift2 * Commons.AMAX(0.0F, (30.0F - DeclareVars.GDPPCP(IR)) / 30.0F)
                MatMortTimeTr(IR) = DeclareVars.MATMORTRATIO(IR) * MaxEffect
            Next IR
        End If

    End Sub
    ''' <summary>
    ''' Shift is the observed HIV incidence/prevalence ratio divided by the ratio the condom-use
    ''' function predicts.
    ''' </summary>
    Private Sub HIVPrevIncShift(context As IForecastContext)

        Dim FNAME As String 'Name of the function
        Dim HIVIncShift1 As Single
        Dim HIVIncShift2 As Single
        FNAME = "Condom Use at Risk Sex Versus HIV Incidence/Prevalence (2015) Lin"
        For IR = 1 To Commons.NR
            ' Zero prevalence would divide by zero, so a default ratio of 0.08 is used instead.
            If DeclareVars.HLHIVPREV(IR) = 0.0! Then
                HIVIncShift1 = 0.08
            Else
                HIVIncShift1 = DeclareVars.HLHIVINC(IR) / DeclareVars.HLHIVPREV(IR)
            End If
            Commons.XYTABL(FNAME, DeclareVars.HLCONDOMUSE(IR), HIVIncShift2, context)
            ' The 0.0001 floor guards against division by zero. Incidence 0.1 over prevalence 2
            ' gives 0.05; against a prediction of 0.04 the shift is 1.25.
            HIVIncShift(IR) = HIVIncShift1 / Commons.AMAX(0.0001, HIVIncShift2)
            'Setting the values of HIV INC/PREV ratio, used in the education module
            DeclareVars.HLHIVINCPREVR(IR) = HIVIncShift1
        Next


    End Sub
    ''' <summary>
    ''' Same pattern as HIVPrevIncShift, but for the mortality/prevalence ratio predicted from the
    ''' ART percent.
    ''' </summary>
    Private Sub HIVMortRPrevShift(context As IForecastContext)

        Dim FNAME As String
        Dim HIVMortRPrevShift1 As Single
        Dim HIVMortRPrevShift2 As Single

        FNAME = "HIV Mortality/Prevalence vs ART Percent (2015) Lin"
        For IR = 1 To Commons.NR
            ' Zero prevalence falls back to a ratio of 0.04 rather than dividing by zero.
            If DeclareVars.HLHIVPREV(IR) = 0.0! Then
                HIVMortRPrevShift1 = 0.04
            Else
                HIVMortRPrevShift1 = DeclareVars.HLHIVMORT(IR) / DeclareVars.HLHIVPREV(IR)
            End If
            Commons.AnalFunc(FNAME, New Single() {DeclareVars.HLHIVART(IR)}, HIVMortRPrevShift2, New String() {"HLHIVART"}, context)
            ' The predicted value is floored at 0.0001 before dividing, so a zero prediction gives
            ' a large but finite shift.
            HIVMortShift(IR) = HIVMortRPrevShift1 / Commons.AMAX(0.0001, HIVMortRPrevShift2)
            'Setting the values of HIV MORT/PREV ratio but will be used elsewhere
            DeclareVars.HLHIVMORTPREVR(IR) = HIVMortRPrevShift1
        Next


    End Sub

#End Region

#End Region

End Module
