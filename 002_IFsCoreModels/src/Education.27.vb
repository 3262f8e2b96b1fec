Imports System.Reflection
Imports IFs.Data

Partial Public Module Education

    Partial Public Class EDUAggregator
        Inherits DefaultSumAggregator

        Private Function CalcIntakeFromSurvEnr(ByVal lencycle As Single?, ByVal Surv As Single?, ByVal Enr As Single?, Optional ByVal level As Int32 = 1, Optional ByVal GrossIntk As Single = 0.0, Optional ByVal GrossSurv As Single = 0.0) As Double?

            'exact solution for survival
            Dim cohortsEntering_expl(lencycle) As Double? 'index from 1
            Dim cohorts_Entering_exact As Double?
            Dim firstyearsurvival, normalsurvival As Double?
            Dim i As Int32
            Dim survToGradRate As Double?
            Dim aterm As Double?
            Dim survnominal As Double?
            Dim intkAdjust, adjEnr, netEnr As Double?


            'using n-year surv and GrossSurv from CSV file (not derived from ppd)
            'using formulas from "S_intake.xls"
            'GrossIntk = 0 for primary level
            If level = 1 Then

                'using n-year surv and GrossSurv from CSV file (not derived from ppd)
                'using formulas from "S_intake.xls"
                'GrossIntk = 0 for primary level
                firstyearsurvival = AMAX(0.0#, (1 - ((Surv / 100) ^ (1 / (lencycle - 1)))))
                ' The first-year dropout is taken as twice the even yearly rate, at most 0.5. The
                ' later years then use a rate fitted to the survival left after that first-year
                ' loss.
                cohortsEntering_expl(1) = Amin(0.5, firstyearsurvival * 2)
                normalsurvival = 1 - cohortsEntering_expl(1)
                'prepare the values for entering cohorts in year one to k years = for 1 to k-1 years
                firstyearsurvival = AMAX(0.0#, (1 - ((Surv / normalsurvival / 100) ^ (1 / (lencycle - 2)))))
                cohortsEntering_expl(2) = firstyearsurvival

                'then compute for the regular formula for the third year upto the last year
                aterm = 1

                'survivedYearN=a*(b^(N-2))
                For i = 2 To lencycle
                    aterm = aterm + (1 - cohortsEntering_expl(1)) * ((1 - cohortsEntering_expl(2)) ^ (i - 2))
                Next i

                cohorts_Entering_exact = (Enr * lencycle) / aterm

                Return cohorts_Entering_exact

            Else


                If lencycle = 1 Then
                    survToGradRate = 0.0#
                Else
                    ' Converts n-year survival into a yearly dropout rate. For example, k=3 and
                    ' Surv=81 give 1-0.9 = 0.1.
                    survToGradRate = AMAX(0.0, 1 - ((Surv.ToString / 100) ^ (1 / (lencycle - 1))))
                End If

                'prepare the values for entering cohorts in year one to k years = for 1 to k-1 years
                aterm = 1
                For i = 2 To lencycle
                    aterm = aterm + ((1 - survToGradRate) ^ (i - 1))
                Next i
                ' Enrollment is the mean of the k grade cohorts, so intake = k*Enr / (1 + s + ...
                ' + s^(k-1)). For example, k=2, Surv=80 and Enr=90 give 180/1.8 = 100.
                cohorts_Entering_exact = (Enr.ToString * lencycle) / aterm

                ' The adjustment runs only when intake exceeds enrollment by more than 30 and a
                ' gross intake is given.
                If cohorts_Entering_exact - Enr > 30 Then
                    If GrossIntk > 0 Then

                        'for year 1 there is an adjustment GrossIntk - cohortsEntering_exact
                        intkAdjust = Amin(40.0#, (GrossIntk - cohorts_Entering_exact) * (lencycle - 1) / lencycle)

                        If lencycle = 1 Then
                            survnominal = 0.0#
                        Else
                            survnominal = AMAX(0.0F, CSng(1 - ((GrossSurv / 100) ^ (1 / (lencycle - 1)))))
                        End If

                        'Year for year 2 as it is a function of year 1
                        adjEnr = (intkAdjust + intkAdjust * (1 - survnominal)) / lencycle
                        netEnr = Enr - adjEnr
                        cohorts_Entering_exact = (netEnr * lencycle) / aterm
                    End If
                End If
            End If


            Return cohorts_Entering_exact

        End Function


        Private Function CalcDropoutFromEnrNIntk(ByVal lencycle As Single?, ByVal Intk As Double?, ByVal Enr As Double?) As Double?

            Dim Surv(), Grad(), SS() As Double
            Dim i As Integer
            Dim rootVal As Double?


            If lencycle = 1 Then
                Return 0.0#

            Else
                ReDim Surv(lencycle)
                ReDim Grad(lencycle)
                ReDim SS(lencycle)
                ' Solves 1 + s + ... + s^(k-1) = k*Enr/Intk for the yearly survival s. For
                ' example, k=2, Enr=90 and Intk=100 give s=0.8, so the dropout is 0.2.
                Surv(1) = 1 - (lencycle * Enr.Value / Intk.Value)

                For i = 2 To lencycle
                    Surv(i) = 1
                Next

                rootVal = Root_NR(Surv, lencycle - 1)

                ' The 9999 failure value is passed through as is rather than turned into 1-9999.
                If rootVal <> 9999.0# Then
                    Return 1 - rootVal
                Else
                    Return 9999.0#
                End If

            End If

        End Function

        Private Function CalcDropoutFromEnrNGrad(ByVal lencycle As Int16, ByVal Enr As Single?, ByVal Grate As Single?) As Double?


            Dim Surv(), Grad(), SS() As Double
            Dim i As Integer
            Dim rootVal As Double?

            ReDim Surv(lencycle + 1)
            ReDim Grad(lencycle + 1)
            ReDim SS(lencycle + 1)

            ' Solves s + ... + s^(k-1) = k*Enr/Grate, using coefficients 1..k.
            Surv(1) = -lencycle * Enr / Grate
            For i = 2 To lencycle + 1
                Surv(i) = 1
            Next
            rootVal = Root_NR(Surv, lencycle - 1)

            If rootVal <> 9999.0# Then
                Return 1 - rootVal
            Else
                Return 9999.0
            End If


        End Function


        ''' <summary>
        ''' Newton-Raphson from TestRoot, stopping once a step moves less than Precision. Coef is
        ''' read from index 1, so Coef(j) multiplies x^(j-1) and Coef(0) is ignored. Returns 9999
        ''' when it does not converge, and callers test for that value.
        ''' </summary>
        Public Function Root_NR(ByVal Coef() As Double, ByVal N As Integer, Optional ByVal TestRoot As Double = 1, Optional ByVal Precision As Double = 0.00001, Optional ByVal MIter As Integer = 100) As Double?
            'root_nr routine solves for roots of a polynomial
            'Coef is an array of coefficents beginning with the coefficent of x^0 (constant) and N is
            'the degree of the polynomial
            Dim i As Integer, j As Integer
            Dim Fv, Fvdy, Root As Double

            i = 1
            Do
                Fv = 0
                Fvdy = 0
                For j = 1 To N + 1
                    Fv = Fv + Coef(j) * TestRoot ^ (j - 1)
                    Fvdy = Fvdy + (j - 1) * Coef(j) * TestRoot ^ (j - 2)
                Next
                ' A zero derivative gives a non-finite step, which never passes the test, so that
                ' case ends in the 9999 return.
                Root = TestRoot - Fv / Fvdy
                If Math.Abs(Root - TestRoot) <= Precision Then
                    Root_NR = Root
                    Exit Function
                End If
                TestRoot = Root
                i = i + 1
                ' Since i starts at 1, at most MIter-1 steps are taken.
                If i = MIter Then
                    Root_NR = 9999
                    Exit Function
                End If
            Loop
        End Function

        Private Function CalcEnrfromIntakeNSurv(ByVal lencycle As Single?, ByVal Intk As Double?, ByVal Surv As Double?) As Double?
            'Value of Surv is n-year survival


            Dim oldIntk, firstyearSurvival As Double?
            Dim i As Int32


            If lencycle > 1 Then
                firstyearSurvival = AMAX(0, (1 - ((Surv / 100) ^ (1 / (lencycle - 1)))))
            Else
                firstyearSurvival = 0
            End If

            oldIntk = Intk
            For i = 2 To lencycle
                ' Enr = Intk*(1 + s + ... + s^(k-1))/k. When lencycle is 1 or less, the loop does
                ' not run and the result is Intk/lencycle.
                oldIntk = oldIntk + Intk * ((1 - firstyearSurvival) ^ (i - 1))
            Next i 'Enr = (a0 + a1 + . + ak) / k

            Return oldIntk / lencycle

        End Function
    End Class

End Module
