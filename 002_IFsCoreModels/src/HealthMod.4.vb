' Loads relative-risk values for one proximate driver and disease type into an array the caller
' supplies. The table holding the values is picked by name from a fixed set of variant tables, and
' each of them has the same ProxDriver, DiseaseType, DistributionIdx and RRValue columns. A
' short-lived IFsContext is opened for each call, so callers need no database state of their own.
Imports System.Diagnostics.CodeAnalysis
Imports IFs.Data
Imports Microsoft.EntityFrameworkCore

Partial Public Module HealthMod


	''' <summary>
	''' The rr array must already be large enough for every DistributionIdx present for this driver
	''' and disease type, or the assignment throws IndexOutOfRangeException. Slots with no matching
	''' row keep whatever value the caller put there.
	''' </summary>
	Private Sub LoadRRs(sProxDriv As String, sDisType As String, ByRef rr() As Single, sTblName As String)
		Using db As New IFsContext()
			' The match on the table name is exact and case-sensitive. A name not listed here
			' falls through without querying, so rr is left unchanged and no error is raised.
			Select Case sTblName
				Case "HealthProxDrivRRs"
					For Each bRR In (
						From PD In db.HealthProxDrivRRs
						Where PD.ProxDriver = sProxDriv And PD.DiseaseType = sDisType
						Select New With {.Key = PD.DistributionIdx, .Value = PD.RRValue})
						' If two rows share a DistributionIdx, the one enumerated last wins, and
						' with no OrderBy that order is not fixed.
						rr(bRR.Key) = bRR.Value
					Next

				Case "HealthProxDrivRRs-Black"
					For Each bRR In (
						From PD In db.HealthProxDrivRRsBlack
						Where PD.ProxDriver = sProxDriv And PD.DiseaseType = sDisType
						Select New With {.Key = PD.DistributionIdx, .Value = PD.RRValue})
						rr(bRR.Key) = bRR.Value
					Next

				Case "HealthProxDrivRRs-HH"

					For Each bRR In (
						From PD In db.HealthProxDrivRRsHH
						Where PD.ProxDriver = sProxDriv And PD.DiseaseType = sDisType
						Select New With {.Key = PD.DistributionIdx, .Value = PD.RRValue})
						rr(bRR.Key) = bRR.Value
					Next

				Case "HealthProxDrivRRs-HL"
					For Each bRR In (
						From PD In db.HealthProxDrivRRsHL
						Where PD.ProxDriver = sProxDriv And PD.DiseaseType = sDisType
						Select New With {.Key = PD.DistributionIdx, .Value = PD.RRValue})
						rr(bRR.Key) = bRR.Value
					Next

				Case "HealthProxDrivRRs-HM"
					For Each bRR In (
						From PD In db.HealthProxDrivRRsHM
						Where PD.ProxDriver = sProxDriv And PD.DiseaseType = sDisType
						Select New With {.Key = PD.DistributionIdx, .Value = PD.RRValue})
						rr(bRR.Key) = bRR.Value
					Next

				Case "HealthProxDrivRRs-LH"
					For Each bRR In (
						From PD In db.HealthProxDrivRRsLH
						Where PD.ProxDriver = sProxDriv And PD.DiseaseType = sDisType
						Select New With {.Key = PD.DistributionIdx, .Value = PD.RRValue})
						rr(bRR.Key) = bRR.Value
					Next

				Case "HealthProxDrivRRs-LL"
					For Each bRR In (
						From PD In db.HealthProxDrivRRsLL
						Where PD.ProxDriver = sProxDriv And PD.DiseaseType = sDisType
						Select New With {.Key = PD.DistributionIdx, .Value = PD.RRValue})
						rr(bRR.Key) = bRR.Value
					Next

				Case "HealthProxDrivRRs-ML"
					For Each bRR In (
						From PD In db.HealthProxDrivRRsML
						Where PD.ProxDriver = sProxDriv And PD.DiseaseType = sDisType
						Select New With {.Key = PD.DistributionIdx, .Value = PD.RRValue})
						rr(bRR.Key) = bRR.Value
					Next

				Case "HealthProxDrivRRs-Olofin"
					For Each bRR In (
						From PD In db.HealthProxDrivRRsOlofin
						Where PD.ProxDriver = sProxDriv And PD.DiseaseType = sDisType
						Select New With {.Key = PD.DistributionIdx, .Value = PD.RRValue})
						rr(bRR.Key) = bRR.Value
					Next

				Case "HealthProxDrivRRs-Olofin-High"
					For Each bRR In (
						From PD In db.HealthProxDrivRRsOlofinHigh
						Where PD.ProxDriver = sProxDriv And PD.DiseaseType = sDisType
						Select New With {.Key = PD.DistributionIdx, .Value = PD.RRValue})
						rr(bRR.Key) = bRR.Value
					Next

				Case "HealthProxDrivRRs-Olofin-Low"
					For Each bRR In (
						From PD In db.HealthProxDrivRRsOlofinLow
						Where PD.ProxDriver = sProxDriv And PD.DiseaseType = sDisType
						Select New With {.Key = PD.DistributionIdx, .Value = PD.RRValue})
						rr(bRR.Key) = bRR.Value
					Next

				Case "HealthProxDrivRRs-Olofin-W4A"

					' This branch follows the same filter and index mapping as the branches above
					' it, so a new variant table needs only another Case of this form.
					For Each bRR In (
						From PD In db.HealthProxDrivRRsOlofinW4A
						Where PD.ProxDriver = sProxDriv And PD.DiseaseType = sDisType
						Select New With {.Key = PD.DistributionIdx, .Value = PD.RRValue})
						rr(bRR.Key) = bRR.Value
					Next

			End Select
		End Using
	End Sub
End Module
