' Two helpers relate a school cycle's length, intake, survival percentage and enrollment. One
' estimates a graduation rate; the other repeatedly adjusts survival, and sometimes intake, until
' an average enrollment rebuilt across the cycle lies within 2 of the given enrollment.
Imports IFs.Data, IFs.Core.Models.Commons
Imports Microsoft.EntityFrameworkCore

Partial Public Module Education

    Partial Public Class EDUAggregator
        Inherits DefaultSumAggregator

        Private Function CalcGRateFromSurvNIntkNEnr(lencycle As Single?, Surv As Single?, Intk As Single?, Enrlmnt As Single?) As Single?
            ' Midpoint year of the cycle, e.g. a 6-year cycle gives 6 \ 2 + 1 = 4.
            Dim endlimit = CInt(lencycle) \ 2 + 1
            Dim DispCycle = lencycle - 1
            Dim FirstEye = Enrlmnt
            Dim AnEnrlmnts = Intk * Surv / 100
            Dim PctGrad = AMAX(0, FirstEye - AnEnrlmnts)
            Dim YearsToGo = lencycle - endlimit
            Dim GradYearsToGo = DispCycle - endlimit
            ' Example: length 6, enrollment 100, intake 100, survival 80 gives graduates 80, drop
            ' 20, ending enrollment 100 - 1 * 20 / 2 = 90, result 80 * 80 / 90 ≈ 71.1.
            Dim EndingEnrlmnt = Enrlmnt - GradYearsToGo * PctGrad / YearsToGo
            Dim GRateLTLimit = AnEnrlmnts * Amin(1, AnEnrlmnts / EndingEnrlmnt)
            Return GRateLTLimit
        End Function

        ''' <summary>
        ''' Surv and Intk are changed in place through ByRef; Enrlmnt is read but not changed.
        ''' </summary>
        Private Sub CalcSurvFromIntkNEnrDist2(lencycle As Single?, ByRef Intk As Single?, ByRef Enrlmnt As Single?, ByRef Surv As Single?)
            Dim oldSurv = Surv
            Dim cnt As Integer = 0
            Dim done = False
            While Not done
                Dim endlimit = CInt(lencycle) \ 2 + 1
                Dim AnRep As Single? = 0
                Dim AnGrad As Single?
                AnGrad = AMAX(AnRep, Intk - Enrlmnt)
                Dim tgy = endlimit - 1
                Dim enrcyear = Intk
                ' Years before the midpoint fall linearly from intake toward enrollment, each
                ' floored at 1.
                For xx = 2 To endlimit - 1
                    Dim seenr = Intk - (xx - 1) * AnGrad / tgy
                    enrcyear = enrcyear + AMAX(1, seenr)
                Next
                enrcyear = enrcyear + Enrlmnt
                Dim SumIntks = Intk * Surv / 100
                Dim YearsToGo As Single? = 0
                YearsToGo = AMAX(YearsToGo, Enrlmnt - SumIntks)
                Dim tgyEnd = lencycle - endlimit
                ' Years after the midpoint fall from enrollment by the gap between enrollment and
                ' graduates, each floored at 1.
                For xx = endlimit + 1 To CInt(lencycle) - 1
                    Dim EndEnrlmnt = Enrlmnt
                    Dim EndPctYr = (xx - endlimit) * YearsToGo
                    Dim PctEndEyear = AMAX(1, EndEnrlmnt - EndPctYr / tgyEnd)
                    enrcyear = enrcyear + PctEndEyear
                Next xx
                enrcyear = enrcyear + SumIntks
                enrcyear = enrcyear / lencycle
                ' Survival moves by 2 toward balance; once it has moved more than 10 from its
                ' start, intake also moves by 3, kept at least enrollment + 2 or at most 170.
                If enrcyear > Enrlmnt + 2 Then
                    Surv = Surv - 2
                    If Math.Round(CDbl(oldSurv - Surv), 5) > 10 Then
                        Intk = AMAX(Enrlmnt + 2, Intk - 3)
                    End If
                Else
                    If enrcyear < Enrlmnt - 2 Then
                        Surv = Surv + 2
                        If Math.Round(CDbl(Surv - oldSurv), 5) > 10 Then
                            Intk = Amin(170, Intk + 3)
                        End If
                    Else
                        done = True
                    End If
                End If
                ' The loop ends when survival drops below 10, drifts more than 15, or after 16
                ' passes.
                If Surv < 10 Or Math.Abs(CDbl(oldSurv - Surv)) > 15 Then
                    done = True
                End If
                cnt = cnt + 1
                If cnt > 15 Then done = True
            End While

        End Sub

    End Class

End Module
