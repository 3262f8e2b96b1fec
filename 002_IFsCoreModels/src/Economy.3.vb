' Helpers for the yearly economic forecast: a power-law fit of labour coefficients against income
' thresholds, input-output coefficients interpolated by GDP per capita and blended over time,
' regional export shares adjusted by bilateral import deviations, balanced aid flows, min-max
' scaling, base-year GDP growth read from the database, and saving of each year's values. The
' methods share module-level arrays rather than passing results back. UpdateXSwithDyad reads the
' mbasediff values that Savemdbasediff writes. IY separates first-year setup (IY = 1) from later
' years.
Imports IFs.Data
Imports Microsoft.EntityFrameworkCore

Partial Public Module Economy





    ''' <summary>
    ''' For each labtab cell pair (S1, S0), fits ln(labtab) = a + b·ln(iothresh) by least squares
    ''' over the NIOMatrices thresholds. It stores b as the slope and e^a as the intercept, so y =
    ''' e^a·x^b.
    ''' </summary>
    Private Sub Lab_Fit_Power(ByVal iothresh() As Single, ByVal labtab(,,) As Single, ByVal labfunc_slope(,) As Single, ByVal labfunc_intercept(,) As Single)
        Dim Lny As Double, Lnx As Double, slope As Double, intercept As Double
        Dim Ns As Integer
        'labsw=1 is power fit
        Dim RO As New Commons.RegressionObject

        For S0 As Integer = 1 To 2
            For S1 As Integer = 1 To NSec

                With RO
                    .Init()
                    .Degree = 1

                    Ns = 0
                End With

                For J As Integer = 1 To NIOMatrices
                    ' A zero threshold maps to ln(1) = 0, which the positivity test below then
                    ' rejects.
                    If iothresh(J) = 0 Then
                        Lnx = Math.Log(1)
                    Else
                        Lnx = Math.Log(iothresh(J))
                    End If

                    Lny = Math.Log(labtab(S1, S0, J))

                    ' Keeps only points where both the threshold and the table value exceed 1, so
                    ' that both logs are positive.
                    If (Lnx > 0 AndAlso Lny > 0) Then
                        RO.XYAdd(Lnx, Lny)
                        Ns += 1
                    End If
                Next

                ' Fewer than two usable points leaves the sentinel in place, so the stored slope
                ' is -9999 and Exp(-9999) underflows to an intercept of 0.
                intercept = -9999
                slope = -9999

                If (Ns > 1) Then
                    ' Example: the points (ln x, ln y) = (1, 3) and (2, 5) give RO(0) = 1 and
                    ' RO(1) = 2, so the stored intercept is e and the slope is 2.
                    intercept = RO(0)

                    slope = RO(1)


                End If



                labfunc_intercept(S1, S0) = CSng(Math.Exp(intercept))

                labfunc_slope(S1, S0) = CSng(slope)

            Next
        Next


    End Sub


    ''' <summary>
    ''' Returns the input-output coefficient s1→s2 for region R. It interpolates iotab linearly
    ''' between the two income thresholds around GDPPC(R)·1000, then blends that result with
    ''' AMatCountry over the first 100 years, and caps the result at 0.5.
    ''' </summary>
    Function EIOMat(ByVal R As Integer, ByVal s1 As Integer, ByVal s2 As Integer, ByVal context As IForecastContext) As Single
        Dim j As Integer
        Dim dum As Single
        Dim k1, k2 As Integer
        Dim RT As Single

        Dim RetVal As Single?

        Try
            If GDPPC(R) * 1000 >= iothresh(NIOMatrices) Then
                RetVal = iotab(s1, s2, NIOMatrices)
            Else
                If GDPPC(R) * 1000 <= iothresh(1) Then
                    RetVal = iotab(s1, s2, 1)

                Else
                    For k1 = 1 To NIOMatrices - 1
                        If (GDPPC(R) * 1000 > iothresh(k1)) AndAlso (GDPPC(R) * 1000 <= iothresh(k1 + 1)) Then
                            ' Example: with thresholds 1000 and 3000 and GDPPC 1.5 (so 1500), dum
                            ' = 0.25, which gives 0.25·iotab(k1+1) + 0.75·iotab(k1).
                            dum = (GDPPC(R) * 1000 - iothresh(k1)) / (iothresh(k1 + 1) - iothresh(k1))
                            RetVal = dum * iotab(s1, s2, k1 + 1) + (1 - dum) * iotab(s1, s2, k1)
                            Exit For
                        End If
                    Next

                End If
            End If
        Catch ex As Exception
            Debug.Print("Error running EIOMat")

        End Try

        Dim neweio As Single?
        Dim carryover As Single
        Dim nockyrs As Integer = 100
        Dim iochngyr As Single?
        ' nyrs = min(IY−1, 100), so at IY = 1 the country matrix is used alone, at IY = 51 the two
        ' sources get equal weight, and from IY = 101 on only the interpolated value is used.
        Dim nyrs As Integer = Amin(IY - 1, nockyrs)
        iochngyr = AMatCountry(R, s1, s2) * (nockyrs - nyrs) + RetVal * nyrs
        neweio = iochngyr / nockyrs

        ' RetVal stays Nothing if an exception occurred or no threshold bracket matched, and the
        ' nullable arithmetic then carries Nothing into neweio.
        If (neweio Is Nothing) Then

            Dim msg As String = "There is a null coeficient for region " + context.GetDimension(DimensionType.Region).Buckets(R)
            msg += "," + s1.ToString() + "," + s2.ToString()

            If bShowMsg Then
                Debug.Print(msg)
            End If

            Debugger.Break()

        End If



            Return Amin(0.5, neweio)


    End Function
    ''' <summary>
    ''' For each region, adds xcadjsw times a sum over partners of SXDYAD_Norm multiplied by the
    ''' partner's mbasediff relative to its SMS (scaled by 1e9, floored at 1e-9). Each share is
    ''' clamped at zero.
    ''' </summary>
    Private Sub UpdateXSwithDyad(ByVal wxc As Single, ByVal s As Integer, ByRef xc(,) As Single)

        Dim i, j As Integer
        Dim sumx As Single = 0
        If (bilateralsw > 0) Then
            If (xcadjsw > 0) Then
                For i = 1 To NR

                    xabsmod(i, s) = 0

                    For j = 1 To NR
                        xabsmod(i, s) = xabsmod(i, s) + SXDYAD_Norm(i, j, s) / Commons.AMAX(SMS(j, s) * 1000000000, 0.000000001) * mbasediff(j, s)
                    Next
                    xabsmod(i, s) = xabsmod(i, s) * xcadjsw
                    xc(i, s) = Commons.AMAX(xc(i, s) + xabsmod(i, s), 0)

                    sumx = sumx + xc(i, s)


                Next
                ' Rescales the shares so they total wxc. If every share was clamped to zero, they
                ' stay at zero.
                For i = 1 To NR
                    If sumx > 0 Then
                        xc(i, s) = xc(i, s) * wxc / sumx
                    End If


                Next

            End If
        End If

    End Sub


    ''' <summary>
    ''' Records how far this year's mbase departs from the previous value. In year 2 the reference
    ''' is SMS, and in later years it is the smbase saved on the previous call.
    ''' </summary>
    Private Sub Savemdbasediff(ByVal mbase As Single, ByVal R As Integer, ByVal s As Integer)

        If (bilateralsw > 0) Then
            If (xcadjsw > 0) Then
                If IY = 2 Then
                    mbasediff(R, s) = mbase - Economy.SMS(R, s)
                Else
                    mbasediff(R, s) = mbase - Economy.smbase(R, s)
                End If
                smbase(R, s) = mbase
            End If
        End If

    End Sub
    ''' <summary>
    ''' Looks up the labour coefficient for sector ss and skill level through XYTABL. The table is
    ''' chosen by a title built from the sector and skill names, the constant-dollar year and
    ''' FirstYear.
    ''' </summary>
    Function LaborF(ByVal R As Integer, ByVal skill As Integer, ByVal ss As Integer, ByVal context As IForecastContext) As Single
        Dim aadd As Single
        Dim Y As Single

        If IY = 1 Then
            ' In the first year, GDPPCP is deflated by one year of per-capita growth (igdpr minus
            ' POPR/100) to approximate the prior year's level. Later years use the larger of
            ' iGDPPCP and sGDPPCP.
            Y = GDPPCP(R) / (1 + (igdpr(R) - POPR(R) / 100))
        Else
            Y = AMAX(iGDPPCP(R), sGDPPCP(R))
        End If
        Dim s1 As String
        Select Case ss
            Case 1
                s1 = "Agriculture"
            Case 2
                s1 = "Energy"
            Case 3
                s1 = "Materials"
            Case 4
                s1 = "Manufactures"
            Case 5
                s1 = "Services"
            Case 6
                s1 = "ICTech"
            Case Else
                s1 = "Unknown"
        End Select
        Dim s2 As String
        Select Case skill
            Case 1
                s2 = "Unskilled"
            Case 2
                s2 = "Skilled"
            Case Else
                s1 = "Unknown"

        End Select
        Dim sXTitle As String = "GDP/Capita (PPP " + Commons.ConstantDollarsYear.ToString + ") Versus Labor Coeff(lab/$mil)"
        sXTitle += " (" + s1 + ")" + "(" + s2 + ")"
        sXTitle += " (" + FirstYear.ToString.Trim + ")"


        sXTitle = sXTitle & " (Power)"

        ' The title is cut to 90 characters, so any lookup key must match the truncated form.
        If sXTitle.Length > 90 Then
            sXTitle = sXTitle.Substring(0, 90)
        End If
        XYTABL(sXTitle, Y, aadd, context)
        Return aadd


    End Function

    ''' <summary>
    ''' Sets each region's aid receipt share from a graduation curve, then scales receipts so they
    ''' total the donations, and finally adds the bilateral (dyad) flows.
    ''' </summary>
    Private Sub ForAid(ByVal NR As Integer)

        Dim gradr As Single

        Dim AM As Single
        Dim i As Integer
        Dim SUMaidrec As Single
        Dim Sumaiddonate As Single
        Dim AR As Single

        Dim R As Integer

        Dim rat As Single
        Dim newgraderr As Single


            If IY = 1 Then
                ReDim AidRecPcntShift(NR)

                ReDim AidRecPcnt(NR)
                For R = 1 To NR
                    ' gradr = 5.3753·ln(aidgradpoint/GDPPCP). It is 0 when GDPPCP equals
                    ' aidgradpoint and 5.3753 when GDPPCP is aidgradpoint/e.
                    gradr = 5.3753 * Math.Log(aidgradpoint) - 5.3753 * Math.Log(GDPPCP(R))
                    ' The first year stores the gap between the data and the curve. Later years
                    ' pass this gap to ConvergeOverTime toward 0 with 100, then apply aidrecm and
                    ' clamp the result to 0–90.
                    AidRecPcntShift(R) = AIDREC(R) - Commons.AMAX(0, gradr)
                    AidRecPcnt(R) = AIDREC(R)

                Next
            Else
                For R = 1 To NR
                    gradr = 5.3753 * Math.Log(aidgradpoint) - 5.3753 * Math.Log(GDPPCP(R))
                    AidRecPcnt(R) = AMin(90, Commons.AMAX(0, Commons.AMAX(0, gradr) + Commons.ConvergeOverTime(AidRecPcntShift(R), 0, 100)) * aidrecm(R))
                Next

            End If


        'if sum of is greater than total aidav adjust recpcnt(r) proportionally to eliminate difference
        'find sum of aid
        SUMaidrec = 0
        Sumaiddonate = 0
        For R = 1 To NR
            AIDRECEIPT(R) = AidRecPcnt(R) / 100 * GDP(R)
            AIDDONATE(R) = aiddon(R) / 100 * GDP(R)
            SUMaidrec = SUMaidrec + AIDRECEIPT(R)
            Sumaiddonate = Sumaiddonate + AIDDONATE(R)
        Next

        ' Floors of 0.01 keep the rescaling below from dividing by zero.
        If (SUMaidrec < 0.01) Then
            SUMaidrec = 0.01
        End If

        If (Sumaiddonate < 0.01) Then
            Sumaiddonate = 0.01
        End If
        AM = Sumaiddonate


        ' Example: donations of 10 and receipts of 20 halve every positive receipt, so world aid
        ' balances.
        For R = 1 To NR
            If (AIDRECEIPT(R) > 0) Then
                AIDRECEIPT(R) = AIDRECEIPT(R) * AM / SUMaidrec
            End If
            AID(R) = AIDRECEIPT(R) - AIDDONATE(R)


        Next

        'accounts for dyad aid
        If bilateralsw > 0 Then
            For R = 1 To NR

                For i = 1 To NR
                    AIDDONATE(R) = AIDDONATE(R) + dyadaidexoadd(R, i)
                    AIDRECEIPT(R) = AIDRECEIPT(R) + dyadaidexoadd(i, R)

                Next
                AID(R) = AIDRECEIPT(R) - AIDDONATE(R)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Rescales elements 1..NR to the range 0–100 by min-max. If all values are equal, the 0.001
    ''' floor on the range makes every element 0.
    ''' </summary>
    Public Sub ScaleMe(ByRef inputMatrix() As Single)

        Dim inputMax As Single
        Dim inputMin As Single
        Dim R As Integer


        inputMin = inputMatrix(1)
        inputMax = inputMin

        For R = 2 To NR
            If inputMatrix(R) > inputMax Then inputMax = inputMatrix(R)
            If inputMatrix(R) < inputMin Then inputMin = inputMatrix(R)
        Next

        For R = 1 To NR
            inputMatrix(R) = ((inputMatrix(R) - inputMin) / AMAX(0.001, (inputMax - inputMin))) * 100
        Next

    End Sub
    ''' <summary>
    ''' Fills IRGDPR(R) with the base-year GDP growth val(BaseYear)/val(BaseYear−1) − 1. The values
    ''' are read through reflection from properties named "Val" plus the year.
    ''' </summary>
    Private Sub LoadInitialGDPR(ByRef IRGDPR() As Single)

        Dim tyear As Integer
        Dim tyear1 As Integer

        Dim ss As String
        Dim ss1 As String

        tyear = BaseYear
        tyear1 = tyear - 1

        If GetType(SeriesRegGDP2011).GetProperty("Val" & tyear.ToString) = Nothing Or
                    GetType(SeriesRegGDP2011).GetProperty("Val" & tyear1.ToString) = Nothing Then
            Debug.Print("Base year GDP data not available.")
            Debugger.Break()
        End If



            ss = "Val" & tyear.ToString
            ss1 = "Val" & tyear1.ToString

        Dim array1(Commons.NR) As Single?
        Dim array2(Commons.NR) As Single?
        Dim rec As IFs.Data.SeriesRegGDP2011

        Using dbContext = New IFs.Data.IFs2Context
            ' Rows are ordered by RegionId, and row R−1 is taken as region R, so the table needs
            ' one row per region in that order.
            Dim gdpData = dbContext.SeriesRegGDP2011.OrderBy(Function(y) y.RegionId).ToArray()
            For R As Integer = 1 To NR
                rec = gdpData(R - 1)
                array1(R) = Convert.ToSingle(GetType(SeriesRegGDP2011).GetProperty(ss).GetValue(rec))
                array2(R) = Convert.ToSingle(GetType(SeriesRegGDP2011).GetProperty(ss1).GetValue(rec))
                ' A missing or zero prior-year value leaves IRGDPR(R) unchanged.
                If ((Not array1(R) Is Nothing) AndAlso (Not array2(R) Is Nothing)) _
                                 AndAlso (array2(R) <> 0) Then
                    IRGDPR(R) = (array1(R) / array2(R)) - 1

                End If
            Next
        End Using

    End Sub
    ''' <summary>
    ''' Saves this year's values into the S-prefixed arrays and derives the stocks for the next
    ''' step.
    ''' </summary>
    Public Sub ifsECOAllYears(ByVal context As IForecastContext, Optional ByVal IFUN As Integer = 0)

        Dim dum2 As Single
        Dim s As Integer


        For R = 1 To NR

            sgdpp(R) = GDPP(R)
            SGDP(R) = GDP(R)

            For s = 1 To NSec
                ' The capital-output ratio is reduced by 0.667% per unit of keqshr.
                lks(s) = LKStruct(s) * (1 - 0.00667 * keqshr)
                slks(s) = lks(s)
                dum2 = KS(R, s) + (IDS(R, s) - KS(R, s) / lks(s))
                SKS(R, s) = dum2 * (1 - CIVDM(R))
                SKS(R, s) = SKS(R, s) * ksm(R, s)

                ' Clamped to [0.0001, 1e6].
                SKS(R, s) = AMAX(0.0001, Amin(SKS(R, s), 1000000))
            Next
            MFPRATET(R) = 0
            If IY > 1 Then
                For s = 1 To NSec
                    ' MFPRATET is the average sector MFP growth weighted by VADD, divided by GDP
                    ' (floored at 0.01).
                    MFPRATET(R) = MFPRATET(R) + MFPGROWTH(R, s) * VADD(R, s)
                Next
                MFPRATET(R) = MFPRATET(R) / AMAX(0.01, GDP(R))
            End If

            ' GDPR is scaled by 100 unless IFUN is 5.
            If IFUN <> 5 Then
                GDPR(R) = GDPR(R) * 100
                SGDPR(R) = GDPR(R)
            End If
            For j As Integer = 1 To 6


                SENP2(R, j) = ENP(R, j)
            Next
            If IY > 1 Then
                ' The stock keeps 90% of its previous value and adds sgds(R, 1).
                MILEXPSTOCK(R) = SMILEXPSTOCK(R) * 0.9 + sgds(R, 1)
            End If

                SMILEXPSTOCK(R) = MILEXPSTOCK(R)
        Next

    End Sub

End Module
