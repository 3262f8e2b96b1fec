' Reconciles, region by region, the flow indicators of one education level: gross intake,
' survival, gross enrollment and graduation rate, plus net intake and net enrollment, all in
' percent. Net rates are adjusted first, through a per-grade dropout estimate, and then kept under
' their gross counterparts. Gross intake, enrollment and survival are then made consistent with
' one another, and the graduation rate is blended with an estimate from the result. The FromData
' flags decide what changes: a value flagged as coming from data is held and its partner is
' rederived. Every change is written into the caller's dictionaries in place.
#Region "Imports"

Imports System.Runtime.CompilerServices
Imports IFs.Core.Utils
Imports IFs.Data

#End Region ' Imports

Partial Module Education

	Partial Public Class EDUAggregator
		Inherits Commons.DefaultSumAggregator

		''' <summary>
		''' Every dictionary is looked up by each key of cntx.Regionalization, so each one needs an
		''' entry for every region, or the lookup throws.
		''' </summary>
		Private Sub ReconcileFlowRates_Save(
			ByRef cntx As IFs.Data.IRebuildFacade,
			ByRef lencycle As IDictionary(Of String, Single?),
			ByRef IntakefromData As Dictionary(Of String, Boolean), ByRef SurvFromData As Dictionary(Of String, Boolean),
			ByRef EnrollFromData As Dictionary(Of String, Boolean), ByRef GRateFromData As Dictionary(Of String, Boolean),
			ByRef NetIntakefromData As Dictionary(Of String, Boolean),
			ByRef NetEnrollFromData As Dictionary(Of String, Boolean),
			MaxIntake As Single, MaxSurv As Single,
			MaxEnroll As Single, MaxGRate As Single,
			ByRef SurvEst As Dictionary(Of String, Single?), ByRef CREst As Dictionary(Of String, Single?),
			ByRef Intake As IDictionary(Of String, Single?), ByRef Survival As IDictionary(Of String, Single?), ByRef Enrollment As IDictionary(Of String, Single?),
			ByRef Grate As IDictionary(Of String, Single?),
			ByRef NetIntake As IDictionary(Of String, Single?), ByRef NetEnrollment As IDictionary(Of String, Single?),
			ByRef GrossIntEarlier As Dictionary(Of String, Single?))
			'NetEnrollment should be equal or lower than NetIntake
			'and NetIntake equal or lower than Intake
			'The model is designed to generate the total enrollment number from the age-specific enrollment, so we can have a choice of using the number of total enrollment or the rate
			'This version doesn't count on total enrollment, so the presence of its (as in UNESCO) may be ignored
			'Limit minimum droupout to zero
			For Each r As String In cntx.Regionalization.Keys
				' Values are nullable, so a comparison that involves Nothing is not True and its
				' branch is skipped. Full net enrollment forces full net intake.
				If NetEnrollment(r) = 100 Then
					NetIntake(r) = 100
				End If
				' A net intake more than 3 points below net enrollment is rebuilt from survival
				' and net enrollment, capped at 100.
				If NetIntake(r) + 3 < NetEnrollment(r) Then
					NetIntake(r) = CSng(Amin(100, CalcIntakeFromSurvEnr(lencycle(r), Survival(r), NetEnrollment(r), 2, 0, 0)))
				End If
				Dim DropoutRateEst As Double? = AMAX(0, CalcDropoutFromEnrNIntk(lencycle(r), NetIntake(r), NetEnrollment(r))) '- This dropout rate is causing the levels of education to level/collapse between a low and a high value
				Dim ValueMin As Single = 0
				' Turns cycle survival into the per-grade dropout it implies over lencycle - 1
				' transitions; survival 81 with lencycle 3 gives 1 - 0.81^0.5 = 0.1.
				Dim Survdum As Single? = AMAX(ValueMin, CSng(1 - (Survival(r) / 100) ^ (1.0F / (lencycle(r) - 1))))
				Dim SurvEst1 As Single?
				' A dropout estimate above the one survival implies is capped at it, so SurvEst1
				' equals the reported survival. The net rate not flagged from data is then
				' rederived, and net enrollment from data takes precedence over net intake.
				If DropoutRateEst > Survdum Then
					DropoutRateEst = Survdum
					SurvEst1 = CSng(100 * (1 - DropoutRateEst) ^ (lencycle(r) - 1))
					If NetEnrollFromData(r) Then
						NetIntake(r) = CSng(AMAX(5, CalcIntakeFromSurvEnr(lencycle(r), SurvEst1, NetEnrollment(r), 2, Intake(r), Survival(r))))
					ElseIf NetIntakefromData(r) Then
						NetEnrollment(r) = CSng(Amin(100, CalcEnrfromIntakeNSurv(lencycle(r), NetIntake(r), SurvEst1)))
					Else
						NetIntake(r) = CSng(AMAX(5, CalcIntakeFromSurvEnr(lencycle(r), SurvEst1, NetEnrollment(r), 2, Intake(r), Survival(r))))
					End If
				End If
				' Recomputed outside the branch, so the uncapped dropout estimate is covered too.
				SurvEst1 = CSng(100 * (1 - DropoutRateEst) ^ (lencycle(r) - 1))
				Dim DifSurvandPrevYearSurv As Single? = SurvEst1 - Survival(r)
				' Survival implied by the net rates may exceed reported survival by at most 15
				' points. Net intake is then rederived and held at 99 if above 100, or within 5
				' points of its earlier value. Net enrollment follows from it.
				If DifSurvandPrevYearSurv > 15 Then
					SurvEst1 = Survival(r) + 15
					If NetEnrollFromData(r) Or (Not NetIntakefromData(r)) Then
						Dim NetIntEarlier As Single? = NetIntake(r)
						NetIntake(r) = CSng(AMAX(5, CalcIntakeFromSurvEnr(lencycle(r), SurvEst1, NetEnrollment(r), 2, Intake(r), Survival(r))))
						If NetIntake(r) > 100 Then
							NetIntake(r) = 99
							SurvEst1 = Amin(100, CalcSurvfromIntkNEnr(lencycle(r), NetIntake(r), NetEnrollment(r)))
							NetEnrollment(r) = CSng(Amin(100, CalcEnrfromIntakeNSurv(lencycle(r), NetIntake(r), SurvEst1)))
						ElseIf (NetIntake(r) > NetIntEarlier + 5) Then
							NetIntake(r) = NetIntEarlier + 5
							NetEnrollment(r) = CSng(Amin(100, CalcEnrfromIntakeNSurv(lencycle(r), NetIntake(r), SurvEst1)))
						ElseIf (NetIntake(r) < NetIntEarlier - 5) Then
							NetIntake(r) = NetIntEarlier - 5
							NetEnrollment(r) = CSng(Amin(100, CalcEnrfromIntakeNSurv(lencycle(r), NetIntake(r), SurvEst1)))
						End If
					Else
						NetEnrollment(r) = CSng(Amin(100, CalcEnrfromIntakeNSurv(lencycle(r), NetIntake(r), SurvEst1)))
					End If
				End If
				' The margin net rates must keep under gross rates widens as survival falls: none
				' above 95, 1 point above 90, otherwise 2.
				If NetIntake(r) > Intake(r) Then
					If Survival(r) > 95 Then
						NetIntake(r) = Amin(NetIntake(r), Intake(r))
						NetEnrollment(r) = Amin(NetEnrollment(r), NetIntake(r))
					ElseIf Survival(r) > 90 Then
						NetIntake(r) = Amin(NetIntake(r), Intake(r) - 1)
						NetEnrollment(r) = Amin(NetEnrollment(r), NetIntake(r) - 1)
					Else
						NetIntake(r) = Amin(NetIntake(r), Intake(r) - 2)
						NetEnrollment(r) = Amin(NetEnrollment(r), NetIntake(r) - 2)
					End If
				End If
				' Net intake is pushed up to stay above the lowered net enrollment. It is capped
				' at 100 except in the branch for survival above 95.
				If NetEnrollment(r) > Enrollment(r) Then
					If Survival(r) > 95 Then
						NetEnrollment(r) = Amin(NetEnrollment(r), Enrollment(r))
						NetIntake(r) = AMAX(NetEnrollment(r), NetIntake(r))
					ElseIf Survival(r) > 90 Then
						NetEnrollment(r) = Amin(NetEnrollment(r), Enrollment(r) - 1)
						NetIntake(r) = Amin(100, AMAX(NetEnrollment(r) + 1, NetIntake(r))) '- Noted that sometimes GRate becomes greater than one due to higher NetIntake. To enforce GRate is not >1, you only allow NetIntake to grow if it doesn't lead to a higher GRate than 1.
					Else
						NetEnrollment(r) = Amin(NetEnrollment(r), Enrollment(r) - 2)
						NetIntake(r) = Amin(100, AMAX(NetEnrollment(r) + 2, NetIntake(r)))
					End If
				End If
				If Intake(r) > Enrollment(r) Then
					If IntakefromData(r) Then
						CalcSurvFromIntkNEnrDist2(lencycle(r), Intake(r), Enrollment(r), Survival(r))
					Else
						' Intake derived from survival and enrollment is capped at 170, not 100.
						Intake(r) = CSng(Amin(170, CalcIntakeFromSurvEnr(lencycle(r), Survival(r), Enrollment(r), 1, 0, 0)))
						'--- Limiting to 100 will produce GRate above 1
					End If
				Else
					Dim IntakeEarlier As Single? = Intake(r)
					If SurvFromData(r) Then
						Intake(r) = CSng(Amin(MaxIntake, CalcIntakeFromSurvEnr(lencycle(r), Survival(r), Enrollment(r), 2, 0, 0)))
						' The derived intake is averaged with its previous value to damp the
						' change.
						Intake(r) = (Intake(r) + IntakeEarlier) / 2
						' If the averaged intake still exceeds enrollment by more than 10, intake
						' is set 8 above the original enrollment and enrollment is cut by 8, a gap
						' of 16. Survival is then rederived from that pair.
						If (Intake(r) - Enrollment(r)) > 10 Then
							Intake(r) = Enrollment(r) + 8
							Enrollment(r) = Enrollment(r) - 8
							Dim DropoutRateEnr As Double? = AMAX(0, CalcDropoutFromEnrNIntk(lencycle(r), Intake(r), Enrollment(r)))
							Survival(r) = Amin(100, CSng(100 * (1 - DropoutRateEnr) ^ (lencycle(r) - 1)))
						Else
							Dim SurvEarlier As Single? = Survival(r)
							Dim DropoutRateEnr As Double? = AMAX(0, CalcDropoutFromEnrNIntk(lencycle(r), Intake(r), Enrollment(r)))
							Survival(r) = Amin(100, CSng(100 * (1 - DropoutRateEnr) ^ (lencycle(r) - 1)))
							' The new survival is averaged with the earlier one, damping the
							' change as with intake.
							Survival(r) = (Survival(r) + SurvEarlier) / 2
						End If
					ElseIf GRateFromData(r) Then
						' Graduation over intake gives survival across lencycle grades; Grate 72.9
						' and Intake 100 with lencycle 3 give dropout 1 - 0.729^(1/3) = 0.1, so
						' survival is 100 * 0.9^2 = 81.
						Dropoutrate = CSng(AMAX(0, 1 - (Grate(r) / Intake(r)) ^ (1 / lencycle(r))))
						Survival(r) = CSng(100 * (1 - Dropoutrate) ^ (lencycle(r) - 1))
						If EnrollFromData(r) Or (Not IntakefromData(r)) Then
							Intake(r) = CSng(Amin(MaxIntake, CalcIntakeFromSurvEnr(lencycle(r), Survival(r), Enrollment(r), 2, 0, 0)))
						Else
							' Enrollment derived from intake and survival is kept between 5 and
							' 130.
							Enrollment(r) = CSng(AMAX(5, Amin(130, CalcEnrfromIntakeNSurv(lencycle(r), Intake(r), Survival(r)))))
						End If
					ElseIf EnrollFromData(r) Or (Not IntakefromData(r)) Then
						' When enrollment comes from data or intake does not, intake is set 5 points above it.
						Intake(r) = Enrollment(r) + 5
						Dim DropoutRateEnr As Double? = AMAX(0, CalcDropoutFromEnrNIntk(lencycle(r), Intake(r), Enrollment(r)))
						Survival(r) = CSng(Amin(100, 100 * (1 - DropoutRateEnr) ^ (lencycle(r) - 1)))
					Else
						' When only intake comes from data, enrollment sits 5 points under it,
						' mirroring the branch above.
						Enrollment(r) = Intake(r) - 5
						Dim DropoutRateEnr As Double? = AMAX(0, CalcDropoutFromEnrNIntk(lencycle(r), Intake(r), Enrollment(r)))
						Survival(r) = CSng(Amin(100, 100 * (1 - DropoutRateEnr) ^ (lencycle(r) - 1)))
					End If
				End If
				' The graduation rate moves halfway toward the value implied by the final
				' survival, intake and enrollment.
				Dim GrateEst As Single? = CalcGRateFromSurvNIntkNEnr(lencycle(r), Survival(r), Intake(r), Enrollment(r))
				Grate(r) = (GrateEst + Grate(r)) / 2
			Next r
		End Sub
	End Class

End Module
