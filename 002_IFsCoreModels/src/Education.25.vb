' Reconciles one schooling cycle's gross and net intake, enrollment, survival and graduation rates
' so they agree with each other, keeping the values that came from data where it can. The single
' method works in stages. It first settles gross intake, enrollment and survival. It then bounds
' net intake and net enrollment by the gross values and limits the dropout implied by the net
' flows. Finally it blends the graduation rate with the one implied by the reconciled gross flows.
' Every rate is ByRef, so the caller gets the adjusted values, and lencycle is the exponent that
' converts between per-year dropout and whole-cycle survival.
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Runtime.CompilerServices
Imports IFs.Data

'OVERALL NOTE:  Edu  Model Equations now work on a cycle by cycle basis.   So cycle variables are lencycle.
' Differences in calculations by cycle are accounted here (e.g. for "nonage-structure" cycles like boarding/college, etc)
Partial Public Module Education

    Partial Public Class EDUAggregator
        Inherits DefaultSumAggregator

        ''' <summary>
        ''' The 90, 95 and 100 thresholds used below show that rates are percentages. Comparisons
        ''' with a Nothing value give Nothing, which an If treats as False, so a missing rate skips
        ''' that branch.
        ''' </summary>
        Private Sub ReconcileFlowRates(ByRef cntx As IRebuildFacade, ByRef lencycle As Single?, ByRef IntakefromData As Boolean,
     ByRef SurvFromData As Boolean,
     ByRef EnrollFromData As Boolean, ByRef GRateFromData As Boolean, ByRef NetIntakefromData As Boolean,
     ByRef NetEnrollFromData As Boolean, ByVal MaxIntake As Single,
     ByVal MaxSurv As Single, ByVal MaxEnroll As Single, ByVal MaxGRate As Single,
     ByRef SurvEst As Single?, ByRef CREst As Single?, ByRef Intake As Single?,
     ByRef Survival As Single?, ByRef Enrollment As Single?, ByRef Grate As Single?, ByRef NetIntake As Single?,
     ByRef NetEnrollment As Single?, ByRef GrossIntEarlier As Single?)
            Dim dout As Double?
            Dim tempsingle, pe As Single?
            Dim OrigIntake As Double?
            Dim OrigSurv As Single?
            Dim IntChg As Boolean
            ' converts data input flow rates into usable assumptions & causal flow flow rates; also modifies the flows rates that stay at base (e.g. net flows)
            If (Intake > Enrollment) Then
                If (IntakefromData = True) Then
                    CalcSurvFromIntkNEnrDist2(lencycle, Intake, Enrollment, Survival)
                Else
                    Intake = CSng(Amin(170.0, CalcIntakeFromSurvEnr(lencycle, Survival, Enrollment, 1, 0, 0))) ' New US Intake Value = f(US Enrollment, US Survival)
                End If
            Else
                ' The original intake is kept so the new estimate can be averaged with it, giving
                ' a value between the data and the derived intake.
                OrigIntake = Intake
                If (SurvFromData = True) Then
                    Intake = CSng(Amin(MaxIntake, CalcIntakeFromSurvEnr(lencycle, Survival, Enrollment, 2, 0, 0))) ' New US Intake Value = f(US Enrollment, US Survival)
                    Intake = CSng((Intake + OrigIntake) / 2)
                    ' Averaging can push intake well above enrollment. For example, with
                    ' enrollment 90 and averaged intake 105 the gap is 15, so intake becomes 98
                    ' and enrollment 82 before survival is rederived.
                    If ((Intake - Enrollment) > 10) Then ' to prevent divide by 0 and allow reasonable flow rates
                        Intake = Enrollment + 8
                        Enrollment = Enrollment - 8
                        ' Survival is 100 × (1 − per-year dropout)^(lencycle − 1), with dropout
                        ' floored at 0 and the result capped at 100.
                        Survival = Amin(100.0F, CSng(100 * (1 - AMAX(0.0, CalcDropoutFromEnrNIntk(lencycle, Intake, Enrollment))) ^ (lencycle - 1)))
                    Else
                        OrigSurv = Survival
                        Survival = Amin(100.0F, CSng(100 * (1 - AMAX(0.0, CalcDropoutFromEnrNIntk(lencycle, Intake, Enrollment))) ^ (lencycle - 1)))

                        ' Blends the survival from data with the derived one, in the same way
                        ' intake was blended above.
                        Survival = (Survival + OrigSurv) / 2
                    End If
                Else

                    If (GRateFromData = True) Then
                        ' Per-year dropout comes from the graduation-to-intake ratio spread over
                        ' the cycle. For example, Grate 60, Intake 80 and lencycle 6 give
                        ' 0.75^(1/6) ≈ 0.953, so dropout ≈ 0.047 and survival ≈ 78.7.
                        Dropoutrate = AMAX(0.0, 1.0 - (Grate / Intake) ^ (1 / lencycle))

                        Survival = CSng(1.0 * 100.0 * (1 - Dropoutrate) ^ (lencycle - 1))

                        ' If enrollment came from data or intake did not, intake is recomputed
                        ' from survival. Otherwise enrollment is derived from intake and clamped
                        ' to 5–130.
                        If (EnrollFromData = True) Or (IntakefromData = False) Then
                            Intake = CSng(Amin(MaxIntake, CalcIntakeFromSurvEnr(lencycle, Survival, Enrollment, 2, 0, 0))) ' New US Intake Value = f(US Enrollment, US Survival)
                        Else
                            Enrollment = CSng(AMAX(5.0, Amin(130.0, CalcEnrfromIntakeNSurv(lencycle, Intake, Survival))))


                        End If
                    Else
                        ' Without graduation data, a fixed 5-point gap between intake and
                        ' enrollment is imposed and survival is derived from it.
                        If (EnrollFromData = True) Or (IntakefromData = False) Then
                            Intake = Enrollment + 5
                            Survival = CSng(Amin(100.0, 100 * (1 - AMAX(0.0, CalcDropoutFromEnrNIntk(lencycle, Intake, Enrollment))) ^ (lencycle - 1)))
                        Else
                            Enrollment = Intake - 5
                            Survival = CSng(Amin(100.0, 100 * (1 - AMAX(0.0, CalcDropoutFromEnrNIntk(lencycle, Intake, Enrollment))) ^ (lencycle - 1)))
                        End If
                    End If
                End If
            End If

            ' Net intake may not exceed gross intake. The required margin below gross is 0, 1 or 2
            ' points as survival falls, and net enrollment is held under net intake by the same
            ' margin.
            If (NetIntake > Intake) Then
                If (Survival > 95) Then
                    NetIntake = Amin(NetIntake, Intake)
                    NetEnrollment = Amin(NetEnrollment, NetIntake)
                ElseIf (Survival > 90) Then
                    NetIntake = Amin(NetIntake, (Intake - 1))
                    NetEnrollment = Amin(NetEnrollment, (NetIntake - 1))
                Else
                    NetIntake = Amin(NetIntake, (Intake - 2))
                    NetEnrollment = Amin(NetEnrollment, (NetIntake - 2))
                End If
            End If


            ' Net enrollment is held under gross enrollment by the same margins. Net intake is
            ' then raised to at least net enrollment plus the margin, capped at 100 in the lower
            ' two bands.
            If (NetEnrollment > Enrollment) Then
                If (Survival > 95) Then ' Goal - Net Migrants in high survival Dev'ped countries likely older; so Net Enrollment likely to be less than net Intake)
                    NetEnrollment = Amin(NetEnrollment, Enrollment)
                    NetIntake = AMAX(NetEnrollment, NetIntake)
                ElseIf (Survival > 90) Then
                    NetEnrollment = Amin(NetEnrollment, (Enrollment - 1))
                    NetIntake = Amin(100, AMAX((NetEnrollment + 1), NetIntake))
                Else
                    NetEnrollment = Amin(NetEnrollment, (Enrollment - 2))
                    NetIntake = Amin(100, AMAX((NetEnrollment + 2), NetIntake))
                End If
            End If

            ' Full net enrollment forces full net intake.
            If (NetEnrollment = 100) Then
                NetIntake = 100.0
            End If

            IntChg = False
            Dim SurvChange As Boolean = False
            ' A net intake more than 3 points below net enrollment is rebuilt from gross survival.
            If ((NetIntake + 3) < NetEnrollment) Then
                NetIntake = CSng(Amin(100.0, CalcIntakeFromSurvEnr(lencycle, Survival, NetEnrollment, 2, 0, 0))) ' New US Intake Value = f(US Enrollment, US Survival)
                IntChg = True
            End If
            dout = AMAX(0.0, CalcDropoutFromEnrNIntk(lencycle, NetIntake, NetEnrollment))  ' calculate survival from net flows

            ' Inverts the survival formula to get the per-year dropout implied by gross survival.
            ' For example, survival 78.7 over 6 years gives about 0.047.
            tempsingle = AMAX(0.0F, CSng(1 - (Survival / 100) ^ (1 / (lencycle - 1))))

            ' The net flows may not imply more dropout than the gross flows. Dropout is capped at
            ' the gross rate, and whichever net value did not come from data is recomputed.
            If (dout > tempsingle) Then
                SurvChange = True
                dout = tempsingle
                pe = CSng(100 * (1 - dout) ^ (lencycle - 1))
                If (NetEnrollFromData = True) Then
                    NetIntake = CSng(AMAX(5.0, CalcIntakeFromSurvEnr(lencycle, pe, NetEnrollment, 2, Intake, Survival))) ' New US Intake Value = f(US Enrollment, US Survival)
                Else
                    If (NetIntakefromData = True) Then
                        NetEnrollment = CSng(Amin(100.0, CalcEnrfromIntakeNSurv(lencycle, NetIntake, pe)))
                    Else
                        NetIntake = CSng(AMAX(5.0, CalcIntakeFromSurvEnr(lencycle, pe, NetEnrollment, 2, Intake, Survival)))
                    End If
                End If
            End If

            ' Net survival is recomputed from the final dropout and may not exceed gross survival
            ' by more than 15 points.
            pe = CSng(100 * (1 - dout) ^ (lencycle - 1))
            If ((pe - Survival) > 15) Then

                pe = Survival + 15

                If (NetEnrollFromData = True) Or (NetIntakefromData = False) Then
                    tempsingle = NetIntake


                    NetIntake = CSng(AMAX(5.0, CalcIntakeFromSurvEnr(lencycle, pe, NetEnrollment, 2, Intake, Survival))) ' New US Intake Value = f(US Enrollment, US Survival)
                    'if intake data - keep net & gross using data 

                    If (NetIntake > 100) Then 'need to put limit otherwise crashes (overflow)
                        ' Pins net intake at 99, then rederives survival and net enrollment from
                        ' it.
                        NetIntake = 99.0
                        pe = Amin(100, CalcSurvfromIntkNEnr(lencycle, NetIntake, NetEnrollment))
                        NetEnrollment = CSng(Amin(100.0, CalcEnrfromIntakeNSurv(lencycle, NetIntake, pe)))

                    ElseIf (NetIntake > (tempsingle + 5)) Then
                        NetIntake = tempsingle + 5

                        NetEnrollment = CSng(Amin(100.0, CalcEnrfromIntakeNSurv(lencycle, NetIntake, pe)))


                    ElseIf ((NetIntake < (tempsingle - 5))) Then
                        NetIntake = tempsingle - 5

                        NetEnrollment = CSng(Amin(100.0, CalcEnrfromIntakeNSurv(lencycle, NetIntake, pe)))

                    End If
                Else

                    ' Net intake from data is kept, and net enrollment is derived from it at the
                    ' capped survival.
                    NetEnrollment = CSng(Amin(100.0, CalcEnrfromIntakeNSurv(lencycle, NetIntake, pe)))
                End If
            End If


            ' The graduation rate is averaged with the rate implied by the reconciled gross
            ' survival, intake and enrollment.
            Grate = ((CalcGRateFromSurvNIntkNEnr(lencycle, Survival, Intake, Enrollment) + Grate) / 2)



        End Sub


    End Class

End Module
