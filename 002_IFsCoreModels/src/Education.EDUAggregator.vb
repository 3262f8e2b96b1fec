' Reconciles a school level's net and gross intake, enrollment, survival and graduation rates so
' they stay consistent with one another, changing the ByRef rate arguments in place. The order of
' steps matters. Net rates are first tied to a per-grade dropout estimate. They are then clipped
' under the gross rates. Gross intake, enrollment and survival are then reconciled with each
' other, with the FromData flags deciding which values stay fixed and which are solved for. The
' graduation rate is blended last, because it depends on the final gross values. Because the rates
' are Nullable, a comparison with Nothing counts as False, so that step is skipped.
Imports System.Runtime.CompilerServices
Imports IFs.Data
Partial Public Module Education

#Region "Export rates"

    Partial Public Class EDUAggregator
        Inherits Commons.DefaultSumAggregator

#Region "Reconcile flow rates sub"
        ''' <summary>
        ''' Reconcile flow rates
        ''' </summary>
        Private Sub ReconcileFlowRates_Save(ByRef cntx As IRebuildFacade,
                ByRef lencycle As Single?, ByRef IntakefromData As Boolean, ByRef SurvFromData As Boolean, ByRef EnrollFromData As Boolean, ByRef GRateFromData As Boolean, ByRef NetIntakefromData As Boolean, ByRef NetEnrollFromData As Boolean, ByVal MaxIntake As Single, ByVal MaxSurv As Single, ByVal MaxEnroll As Single, ByVal MaxGRate As Single,
                ByRef SurvEst As Single?, ByRef CREst As Single?, ByRef Intake As Single?, ByRef Survival As Single?, ByRef Enrollment As Single?, ByRef Grate As Single?, ByRef NetIntake As Single?, ByRef NetEnrollment As Single?, ByRef GrossIntEarlier As Single?)
            'Adjust NetEnrollment and NetIntake if Enrrollment = 100%, also when NetIntake = 0 and NetEnrollment > 0
            Dim Dropout As Double?
            Dim NSC As Single?
            Dim EstSurvival As Single?
            Dim NetIntakeOld As Single?
            Dim Dtemp As Double?
            Dim preIntake As Single?
            Dim preSurvival As Single?
            ' Holds the helper's graduation-rate estimate, which is averaged with the incoming
            ' Grate at the end.
            Dim GRateEst As Single?

            ' Full net enrollment forces full net intake, since everyone enrolled must have
            ' entered.
            If NetEnrollment = 100 Then
                NetIntake = 100
            End If
            ' Net intake is recomputed only when it trails net enrollment by more than 3 points;
            ' for example, 90 against 95 triggers it, while 93 against 95 does not.
            If NetIntake + 3 < NetEnrollment Then NetIntake = Amin(100, CalcIntakeFromSurvEnr(lencycle, Survival, NetEnrollment, 2, 0, 0))

            ' Dropout is floored at zero so a negative result cannot raise survival above 100.
            Dropout = AMAX(0.0, CalcDropoutFromEnrNIntk(lencycle, NetIntake, NetEnrollment))
            'Adjust Dropout if over the maximum rate based on cycle length: that dropout rate may never occur for several cycles
            NSC = AMAX(0, CSng(1 - ((Survival / 100) ^ (1 / (lencycle - 1)))))
            ' NSC is the per-grade dropout that exactly reproduces Survival over lencycle-1
            ' transitions. For Survival 80 and lencycle 5 it is 1-0.8^0.25≈0.054, and clipping to
            ' it makes EstSurvival 100*(0.946^4)≈80.
            If Dropout > NSC Then
                Dropout = NSC
                EstSurvival = CType(100 * ((1 - Dropout) ^ (lencycle - 1)), Single)
                ' Whichever net rate came from data is kept, and the other is solved from the
                ' clipped survival.
                If NetEnrollFromData Then 'The Net Enrollment data v. 8.18tq
                    NetIntake = AMAX(5, CalcIntakeFromSurvEnr(lencycle, EstSurvival, NetEnrollment, 2, Intake.Value, Survival.Value))
                ElseIf NetIntakefromData Then 'Net Intake from data v. 8.18tq
                    NetEnrollment = Amin(100, CalcEnrfromIntakeNSurv(lencycle, NetIntake, EstSurvival))
                Else
                    NetIntake = AMAX(5, CalcIntakeFromSurvEnr(lencycle, EstSurvival, NetEnrollment, 2, Intake.Value, Survival.Value))
                End If
            End If

            'Use CR based estimate of Survival rate
            EstSurvival = CType(100 * ((1 - Dropout) ^ (lencycle - 1)), Single)
            'Apply CR estimate only when it implies a big change
            If EstSurvival - Survival > 15 Then
                ' The dropout-based survival is allowed at most 15 points above the reported
                ' value.
                EstSurvival = Survival + 15
                If NetEnrollFromData Or Not NetIntakefromData Then
                    NetIntakeOld = NetIntake
                    NetIntake = AMAX(5, CalcIntakeFromSurvEnr(lencycle, EstSurvival, NetEnrollment, 2, Intake.Value, Survival.Value))
                    ' An intake over 100 is pulled to 99, and survival and then enrollment are
                    ' back-solved from it. Otherwise the change in net intake is limited to ±5
                    ' points of its previous value.
                    If NetIntake > 100 Then
                        NetIntake = 99
                        EstSurvival = Amin(100, CalcSurvfromIntkNEnr(lencycle, NetIntake, NetEnrollment))
                        NetEnrollment = Amin(100, CalcEnrfromIntakeNSurv(lencycle, NetIntake, EstSurvival))
                    ElseIf NetIntake > NetIntakeOld + 5 Then
                        NetIntake = NetIntakeOld + 5
                        NetEnrollment = Amin(100, CalcEnrfromIntakeNSurv(lencycle, NetIntake, EstSurvival))
                    ElseIf NetIntake < NetIntakeOld - 5 Then
                        NetIntake = NetIntakeOld - 5
                        NetEnrollment = Amin(100, CalcEnrfromIntakeNSurv(lencycle, NetIntake, EstSurvival))
                    End If
                Else
                    ' When only net intake came from data, it is kept and net enrollment is solved
                    ' instead.
                    NetEnrollment = Amin(100, CalcEnrfromIntakeNSurv(lencycle, NetIntake, EstSurvival))
                End If
            End If

            'Assure net Intake is not more than Gross Intake
            If NetIntake > Intake Then
                ' The required gap below gross grows as survival falls: 0, 1 or 2 points. For
                ' example, with Survival 92, Intake 80 and NetIntake 85, NetIntake becomes 79 and
                ' NetEnrollment is at most 78.
                If Survival > 95 Then
                    NetIntake = Amin(NetIntake, Intake)
                    NetEnrollment = Amin(NetEnrollment, NetIntake)
                ElseIf Survival > 90 Then
                    NetIntake = Amin(NetIntake, Intake - 1)
                    NetEnrollment = Amin(NetEnrollment, NetIntake - 1)
                Else
                    NetIntake = Amin(NetIntake, Intake - 2)
                    NetEnrollment = Amin(NetEnrollment, NetIntake - 2)
                End If
            End If

            'Assure that the Net Enrollment is not greater than Gross Enrollment
            If NetEnrollment > Enrollment Then
                ' Uses the same survival-dependent margin as above, but here net intake is raised
                ' to at least net enrollment plus the margin, capped at 100.
                If Survival > 95 Then
                    NetEnrollment = Amin(NetEnrollment, Enrollment)
                    NetIntake = AMAX(NetEnrollment, NetIntake)
                ElseIf Survival > 90 Then
                    NetEnrollment = Amin(NetEnrollment, Enrollment - 1)
                    NetIntake = Amin(100, AMAX(NetEnrollment + 1, NetIntake))
                Else
                    NetEnrollment = Amin(NetEnrollment, Enrollment - 2)
                    NetIntake = Amin(100, AMAX(NetEnrollment + 2, NetIntake))
                End If
            End If

            'Reconcile Gross flow and Enrollment rates and Survival: Intake and Survival are adjusted up v. 7.75rs, other adjustments are permissive.
            If Intake > Enrollment Then
                If IntakefromData Then
                    ' Survival is passed to the helper here; no other line in this branch assigns
                    ' it.
                    CalcSurvFromIntkNEnrDist2(lencycle, Intake, Enrollment, Survival)
                Else
                    ' Gross intake may exceed 100 because of over-age entrants, but it is capped
                    ' at 170.
                    Intake = Amin(170, CalcIntakeFromSurvEnr(lencycle, Survival, Enrollment, 1, 0, 0))
                End If
            Else
                preIntake = Intake
                If SurvFromData Then 'Increase Intake
                    Intake = Amin(MaxIntake, CalcIntakeFromSurvEnr(lencycle, Survival, Enrollment, 2, 0, 0))
                    ' The new intake is averaged with the previous one to damp the jump. For
                    ' example, previous 90 and computed 110 give 100. With Enrollment 88 the gap
                    ' of 12 exceeds 10, so Intake becomes 96 and Enrollment becomes 80.
                    Intake = (Intake + preIntake) / 2
                    If Intake - Enrollment > 10 Then
                        Intake = Enrollment + 8
                        Enrollment = Enrollment - 8
                        Dtemp = AMAX(0.0, CalcDropoutFromEnrNIntk(lencycle, Intake, Enrollment))
                        Survival = Amin(100, CSng(100 * ((1 - Dtemp) ^ ((lencycle) - 1))))
                    Else
                        preSurvival = Survival
                        Dtemp = AMAX(0.0, CalcDropoutFromEnrNIntk(lencycle, Intake, Enrollment))
                        Survival = Amin(100, CSng(100 * ((1 - Dtemp) ^ ((lencycle) - 1))))
                        Survival = (Survival + preSurvival) / 2
                    End If
                ElseIf GRateFromData Then
                    ' Dropout is inferred from graduates per entrant over lencycle years. For
                    ' Grate 60, Intake 90 and lencycle 6, dropout is ≈0.065 and survival ≈71.3.
                    Dropoutrate = AMAX(0.0, 1 - ((Grate / Intake) ^ (1 / lencycle)))
                    Survival = 100 * ((1 - Dropoutrate) ^ (lencycle - 1))
                    If EnrollFromData Or Not IntakefromData Then
                        Intake = Amin(MaxIntake, CalcIntakeFromSurvEnr(lencycle, Survival, Enrollment, 2, 0, 0))
                    Else
                        ' The solved enrollment is clamped to the range 5–130.
                        Enrollment = AMAX(5, Amin(130, CalcEnrfromIntakeNSurv(lencycle, Intake, Survival)))
                    End If
                Else
                    ' With no usable survival or graduation data, a fixed 5-point gap is imposed
                    ' between intake and enrollment, and survival is derived from that gap.
                    If EnrollFromData And Not IntakefromData Then
                        Intake = Enrollment + 5
                        Dtemp = AMAX(0.0, CalcDropoutFromEnrNIntk(lencycle, Intake, Enrollment))
                        Survival = Amin(100, 100 * ((1 - Dtemp) ^ ((lencycle) - 1)))
                    Else
                        Enrollment = Intake - 5
                        Dtemp = AMAX(0.0, CalcDropoutFromEnrNIntk(lencycle, Intake, Enrollment))
                        Survival = Amin(100, 100 * ((1 - Dtemp) ^ ((lencycle) - 1)))
                    End If
                End If
            End If

            GRateEst = CalcGRateFromSurvNIntkNEnr(lencycle, Survival, Intake, Enrollment)
            ' Averaging keeps the graduation rate halfway between the input value and the one
            ' implied by the reconciled gross rates.
            Grate = (GRateEst + Grate) / 2

        End Sub

#End Region

    End Class
#End Region

End Module
