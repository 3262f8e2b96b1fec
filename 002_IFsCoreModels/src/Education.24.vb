' Reconciles, region by region, the gross and net education flow indicators held in the caller's
' dictionaries so that intake, survival, enrollment, graduation rate, net intake and net
' enrollment agree, writing adjusted values back into those dictionaries. Gross figures are
' settled first, with the per-region flags for data-sourced inputs deciding which value is kept
' and which is rebuilt. Net figures are then bounded by the gross ones and by the dropout implied
' by gross survival. Finally the graduation rate is re-derived and blended, with conversions
' between intake, enrollment, survival and dropout delegated to the Calc helpers.
Imports System.Runtime.CompilerServices
Imports IFs.Data
Imports IFs.Core.Models.Commons

Partial Public Module Education

    Partial Public Class EDUAggregator
        Inherits DefaultSumAggregator

        ''' <summary>
        ''' Every key in cntx.Regionalization must be present in each indicator and flag dictionary,
        ''' since entries are read by key with no existence check.
        ''' </summary>
        Private Sub ReconcileFlowRates(ByRef cntx As IRebuildFacade,
                                       ByRef lencycle As IDictionary(Of String, Single?),
                                       ByRef IntakefromData As Dictionary(Of String, Boolean),
                                       ByRef SurvFromData As Dictionary(Of String, Boolean),
                                       ByRef EnrollFromData As Dictionary(Of String, Boolean),
                                       ByRef GRateFromData As Dictionary(Of String, Boolean),
                                       ByRef NetIntakefromData As Dictionary(Of String, Boolean),
                                       ByRef NetEnrollFromData As Dictionary(Of String, Boolean),
                                       MaxIntake As Single,
                                       MaxSurv As Single,
                                       MaxEnroll As Single,
                                       MaxGRate As Single,
                                       ByRef SurvEst As Dictionary(Of String, Single?),
                                       ByRef CREst As Dictionary(Of String, Single?),
                                       ByRef Intake As IDictionary(Of String, Single?),
                                       ByRef Survival As IDictionary(Of String, Single?),
                                       ByRef Enrollment As IDictionary(Of String, Single?),
                                       ByRef Grate As IDictionary(Of String, Single?),
                                       ByRef NetIntake As IDictionary(Of String, Single?),
                                       ByRef NetEnrollment As IDictionary(Of String, Single?),
                                       ByRef GrossIntEarlier As Dictionary(Of String, Single?))

            Dim DropRate As Double?

            For Each reg As String In cntx.Regionalization.Keys

                Dim IntakeLarger As Boolean?

                ' Comparing two nullable values yields Nothing when either is missing, and If
                ' treats Nothing as False, so such a region takes the Else path.
                IntakeLarger = Intake.Item(reg) > Enrollment(reg)

                If IntakeLarger Then 'Institutional profile is problematic

                    ' Data-sourced intake is kept and handed to the helper with enrollment and
                    ' survival; otherwise intake is rebuilt from survival and enrollment and
                    ' capped at 170.
                    If IntakefromData(reg) Then
                        CalcSurvFromIntkNEnrDist2(lencycle.Item(reg), Intake(reg), Enrollment(reg), Survival(reg))

                    Else
                        Intake(reg) = Amin(170, CalcIntakeFromSurvEnr(lencycle.Item(reg), Survival.Item(reg), Enrollment(reg), 1, 0, 0))
                    End If

                Else 'Intake smaller than Enrollment

                    ' Keeps the original intake so the rebuilt value can be averaged with it.
                    Dim ToSkip As Single? = Intake(reg)

                    If SurvFromData(reg) Then 'Estimate survival based on enrollment
                        ' Survival is data here, so intake is rebuilt from it, capped at MaxIntake
                        ' and averaged with the original, e.g. original 90 and rebuilt 110 give
                        ' 100.
                        Intake(reg) = Amin(MaxIntake, CalcIntakeFromSurvEnr(lencycle.Item(reg), Survival.Item(reg), Enrollment(reg), 2, 0, 0))
                        Intake(reg) = (Intake(reg) + ToSkip) / 2
                        ' A gap over 10 points becomes a fixed 8-point step each way, e.g.
                        ' enrollment 85 with intake 100 becomes intake 93 and enrollment 77.
                        If Intake(reg) - Enrollment(reg) > 10 Then 'We adjust if variation dramatically
                            Intake(reg) = Enrollment(reg) + 8
                            Enrollment(reg) = Enrollment(reg) - 8
                            DropRate = Amax(0, CalcDropoutFromEnrNIntk(lencycle.Item(reg), Intake(reg), Enrollment(reg)))
                            ' Survival compounds yearly dropout over cycle length minus one:
                            ' dropout 0.02 over 6 years gives 100*0.98^5, about 90.4.
                            Survival(reg) = Amin(100, CSng(100 * (1 - DropRate) ^ (lencycle.Item(reg) - 1)))
                        Else
                            ' For small gaps the survival implied by intake and enrollment is
                            ' averaged with the data survival, e.g. 80 and 90 give 85.
                            Dim OldSurv = Survival(reg)
                            DropRate = Amax(0, CalcDropoutFromEnrNIntk(lencycle.Item(reg), Intake(reg), Enrollment(reg)))
                            Survival(reg) = Amin(100, CSng(100 * (1 - DropRate) ^ (lencycle.Item(reg) - 1)))
                            Survival(reg) = (Survival(reg) + OldSurv) / 2
                        End If
                    Else 'Graduation rate data available, calculate them
                        If GRateFromData(reg) Then
                            ' Dropout is one minus the per-year root of graduation over intake:
                            ' graduation 80, intake 100, 5-year cycle give about 0.044 and
                            ' survival about 83.6.
                            Dropoutrate = Amax(0, 1 - (Grate(reg) / Intake(reg)) ^ (1 / lencycle(reg)))
                            Survival(reg) = 100 * (1 - Dropoutrate) ^ (lencycle.Item(reg) - 1)
                            ' Enrollment is kept when it is data or intake is not; otherwise
                            ' enrollment is rebuilt and clamped between 5 and 130.
                            If EnrollFromData(reg) Or Not IntakefromData(reg) Then
                                Intake(reg) = Amin(MaxIntake, CalcIntakeFromSurvEnr(lencycle.Item(reg), Survival(reg), Enrollment(reg), 2, 0, 0)) 'Now we correct for unused intake
                            Else
                                Enrollment(reg) = Amax(5, Amin(130, CalcEnrfromIntakeNSurv(lencycle.Item(reg), Intake(reg), Survival(reg))))
                            End If

                        Else
                            ' Without survival or graduation data a fixed 5-point gap is imposed
                            ' on whichever side is not anchored to data, and survival follows from
                            ' the resulting dropout.
                            If EnrollFromData(reg) Or Not IntakefromData(reg) Then 'Estimate or use enrollment, so we estimate normal intake
                                Intake(reg) = Enrollment(reg) + 5
                                DropRate = Amax(0, CalcDropoutFromEnrNIntk(lencycle.Item(reg), Intake(reg), Enrollment(reg)))
                                Survival(reg) = Amin(100, 100 * (1 - DropRate) ^ (lencycle.Item(reg) - 1))
                            Else 'Estimate or use intake, so we estimate normal enrollment
                                Enrollment(reg) = Intake(reg) - 5
                                DropRate = Amax(0, CalcDropoutFromEnrNIntk(lencycle.Item(reg), Intake(reg), Enrollment(reg)))
                                Survival(reg) = Amin(100, 100 * (1 - DropRate) ^ (lencycle.Item(reg) - 1))
                            End If
                        End If
                    End If
                End If

                ' Net intake may not exceed gross intake; the margin below it is 0 above 95
                ' survival, 1 above 90, else 2, and net enrollment sits the same margin under net
                ' intake. E.g. survival 92, intake 80, net intake 85 give net intake 79 and net
                ' enrollment at most 78.
                If NetIntake(reg) > Intake(reg) Then
                    If Survival(reg) > 95 Then
                        NetIntake(reg) = Amin(NetIntake(reg), Intake(reg))
                        NetEnrollment(reg) = Amin(NetEnrollment(reg), NetIntake(reg))
                    ElseIf Survival(reg) > 90 Then
                        NetIntake(reg) = Amin(NetIntake(reg), Intake(reg) - 1)
                        NetEnrollment(reg) = Amin(NetEnrollment(reg), NetIntake(reg) - 1)
                    Else
                        NetIntake(reg) = Amin(NetIntake(reg), Intake(reg) - 2)
                        NetEnrollment(reg) = Amin(NetEnrollment(reg), NetIntake(reg) - 2)
                    End If
                End If

                ' Bounds net enrollment by gross enrollment the same way, then raises net intake
                ' to at least net enrollment plus the margin, capped at 100 outside the top band.
                If NetEnrollment(reg) > Enrollment(reg) Then
                    If Survival(reg) > 95 Then
                        NetEnrollment(reg) = Amin(NetEnrollment(reg), Enrollment(reg))
                        NetIntake(reg) = AMAX(NetEnrollment(reg), NetIntake(reg))
                    ElseIf Survival(reg) > 90 Then
                        NetEnrollment(reg) = Amin(NetEnrollment(reg), Enrollment(reg) - 1)
                        NetIntake(reg) = Amin(100, AMAX(NetEnrollment(reg) + 1, NetIntake(reg)))
                    Else
                        NetEnrollment(reg) = Amin(NetEnrollment(reg), Enrollment(reg) - 2)
                        NetIntake(reg) = Amin(100, AMAX(NetEnrollment(reg) + 2, NetIntake(reg)))
                    End If
                End If

                ' Full net enrollment forces full net intake.
                If NetEnrollment(reg) = 100 Then
                    NetIntake(reg) = 100
                End If

                Dim Profileerror = False, NetEnrProfileError As Boolean = False

                'Reconcile NetIntake
                'Net Intake should be at least the same or slightly more than Enrollment, and smaller than Gross Intake
                Dim NetIntakeInt As Double? = CDbl(NetIntake(reg))

                ' Net intake more than 3 points below net enrollment is rebuilt, capped at 100;
                ' NetIntakeInt carries whichever value applies into the dropout step.
                If NetIntake(reg) + 3 < NetEnrollment(reg) Then
                    NetIntakeInt = Amin(100, CalcIntakeFromSurvEnr(lencycle.Item(reg), Survival.Item(reg), NetEnrollment.Item(reg), 2, 0, 0))
                    NetIntake(reg) = NetIntakeInt
                    Profileerror = True
                End If

                Dim NetDropout As Double? = Amax(0, CalcDropoutFromEnrNIntk(lencycle.Item(reg), NetIntakeInt, CDbl(NetEnrollment(reg).ToString)))
                ' Inverts the survival formula, e.g. survival 90.4 over 6 years gives
                ' 1-0.904^(1/5), about 0.02.
                Dim SurvDropout As Double? = Amax(0, 1 - (CDbl(Survival(reg).ToString) / 100) ^ (1 / (lencycle.Item(reg) - 1)))

                Dim NetSurv As Single?

                ' Once net dropout is capped at gross dropout, NetSurv equals gross survival and
                ' the net side not anchored to data is rebuilt, net enrollment being preferred as
                ' anchor.
                If NetDropout > SurvDropout Then 'Do the profile and net enrollment resolution
                    NetEnrProfileError = True
                    NetDropout = SurvDropout
                    NetSurv = 100 * (1 - NetDropout) ^ (lencycle.Item(reg) - 1)
                    If NetEnrollFromData(reg) Then
                        NetIntake(reg) = Amax(5, CalcIntakeFromSurvEnr(lencycle.Item(reg), NetSurv, NetEnrollment.Item(reg), 2, Intake.Item(reg), Survival.Item(reg)))

                    ElseIf NetIntakefromData(reg) Then
                        NetEnrollment(reg) = Amin(100, CalcEnrfromIntakeNSurv(lencycle(reg), NetIntake(reg), NetSurv))

                    Else
                        NetIntake(reg) = Amax(5, CalcIntakeFromSurvEnr(lencycle.Item(reg), NetSurv, NetEnrollment.Item(reg), 2, Intake.Item(reg), Survival.Item(reg)))
                    End If
                End If

                ' Recomputed for every region, so the band check below also applies when no
                ' capping happened.
                NetSurv = 100 * (1 - NetDropout) ^ (lencycle.Item(reg) - 1)

                ' Net survival may exceed gross survival by at most 15 points, e.g. 70 and 90
                ' becomes 85; a rebuilt net intake over 100 becomes 99, other changes stay within
                ' 5 points, and net enrollment follows.
                If NetSurv - Survival(reg) > 15 Then
                    NetSurv = Survival(reg) + 15
                    If NetEnrollFromData(reg) Or Not NetIntakefromData(reg) Then
                        Dim OldNetIntake As Single? = NetIntake(reg)
                        NetIntake(reg) = Amax(5, CalcIntakeFromSurvEnr(lencycle.Item(reg), NetSurv, NetEnrollment.Item(reg), 2, Intake.Item(reg), Survival.Item(reg)))
                        If NetIntake(reg) > 100 Then
                            NetIntake(reg) = 99
                            NetSurv = Amin(100, CalcSurvfromIntkNEnr(lencycle(reg), NetIntake(reg), NetEnrollment(reg)))
                            NetEnrollment(reg) = Amin(100, CalcEnrfromIntakeNSurv(lencycle(reg), NetIntake(reg), NetSurv))
                        ElseIf NetIntake(reg) > OldNetIntake + 5 Then
                            NetIntake(reg) = OldNetIntake + 5
                            NetEnrollment(reg) = Amin(100, CalcEnrfromIntakeNSurv(lencycle(reg), NetIntake(reg), NetSurv))
                        ElseIf NetIntake(reg) < OldNetIntake - 5 Then
                            NetIntake(reg) = OldNetIntake - 5
                            NetEnrollment(reg) = Amin(100, CalcEnrfromIntakeNSurv(lencycle(reg), NetIntake(reg), NetSurv))
                        End If
                    Else
                        NetEnrollment(reg) = Amin(100, CalcEnrfromIntakeNSurv(lencycle(reg), NetIntake(reg), NetSurv))
                    End If
                End If

                ' The graduation rate implied by final gross values is averaged with the incoming
                ' one, e.g. 70 and 80 give 75; Nothing in either yields Nothing.
                Dim GRateCalc As Single? = CalcGRateFromSurvNIntkNEnr(lencycle.Item(reg), Survival.Item(reg), Intake.Item(reg), Enrollment.Item(reg))
                Grate(reg) = (GRateCalc + Grate(reg)) / 2
            Next
        End Sub

    End Class

End Module
