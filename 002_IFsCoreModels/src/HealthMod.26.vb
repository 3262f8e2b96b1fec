' Builds the per-region array DEATHTRPV from detailed death records with cause ID 7, weighting
' each record's age-band rates by per-sex values keyed by region label and cohort name. Records
' are read through a new data context, and each record's region number is mapped to a dimension
' bucket label that selects the dictionary entry. A second pass turns each regional total into a
' rate per VEHICFLPC-times-POP unit, caps it at 40, and rewrites VEHICFLPC for capped regions.
Imports NLog
Imports IFs.Data.SqlServer
Imports IFs.Data
Imports Microsoft.EntityFrameworkCore
Imports IFs.DataSources.NUDB
Imports IFs.Core.Commons

Partial Public Module HealthMod
	Partial Public Class HealthAggregator
		Inherits Commons.DefaultSumAggregator

		''' <summary>
		''' agedstM serves records whose sex is 1, and agedstF serves every other sex value; a
		''' missing region label or cohort key throws.
		''' </summary>
		Private Sub LoadDEATHTRPV(cntx As IFs.Data.IRebuildFacade, _
													ByVal agedstM As Dictionary(Of String, Dictionary(Of String, Single?)), _
													ByVal agedstF As Dictionary(Of String, Dictionary(Of String, Single?)))

			' ReDim gives a fresh, zeroed array of NR+1 slots, so the += sums below start from
			' zero on every call.
			ReDim DeclareVars.DEATHTRPV(NR)

			Dim i As Int32
			Dim sex As Int32
			Dim age As Int32
			Dim j As Single
			Dim load As String

			Using ctx As New Data.IFs2Context

				For Each record In (From x In ctx.HealthDetailedDeathsRegs Where x.CauseID = 7 Select x)

					sex = CInt(record.sex)
					i = CInt(record.RegNum)
					' The record's region number indexes both DEATHTRPV and the bucket list of
					' dimension 1, and the bucket label is the outer dictionary key.
					load = cntx.GetDimension(1).Buckets(CShort(i))

					If sex = 1 Then
						DEATHTRPV(i) += (agedstM(load)($"Cohort0") * record.R0 / 1000)
						DEATHTRPV(i) += (agedstM(load)($"Cohort1") * record.R1 / 1000)
					Else
						DEATHTRPV(i) += (agedstF(load)($"Cohort0") * record.R0 / 1000)
						DEATHTRPV(i) += (agedstF(load)($"Cohort1") * record.R1 / 1000)
					End If

					If sex = 1 Then
						DEATHTRPV(i) += (agedstM(load)($"Cohort2") * record.R3 / 1000)
						DEATHTRPV(i) += (agedstM(load)($"Cohort3") * record.R4 / 1000)
						DEATHTRPV(i) += (agedstM(load)($"Cohort4") * record.R5 / 1000)
						DEATHTRPV(i) += (agedstM(load)($"Cohort5") * record.R6 / 1000)
						DEATHTRPV(i) += (agedstM(load)($"Cohort6") * record.R7 / 1000)
						DEATHTRPV(i) += (agedstM(load)($"Cohort7") * record.R8 / 1000)
						DEATHTRPV(i) += (agedstM(load)($"Cohort8") * record.R9 / 1000)
						DEATHTRPV(i) += (agedstM(load)($"Cohort9") * record.R10 / 1000)
						DEATHTRPV(i) += (agedstM(load)($"Cohort10") * record.R11 / 1000)
						DEATHTRPV(i) += (agedstM(load)($"Cohort11") * record.R12 / 1000)
						DEATHTRPV(i) += (agedstM(load)($"Cohort12") * record.R13 / 1000)
						DEATHTRPV(i) += (agedstM(load)($"Cohort13") * record.R14 / 1000)
						DEATHTRPV(i) += (agedstM(load)($"Cohort14") * record.R15 / 1000)
						DEATHTRPV(i) += (agedstM(load)($"Cohort15") * record.R16 / 1000)
						DEATHTRPV(i) += (agedstM(load)($"Cohort16") * record.R17 / 1000)
						DEATHTRPV(i) += (agedstM(load)($"Cohort17") * record.R18 / 1000)
					Else
						DEATHTRPV(i) += (agedstF(load)($"Cohort2") * record.R3 / 1000)
						DEATHTRPV(i) += (agedstF(load)($"Cohort3") * record.R4 / 1000)
						DEATHTRPV(i) += (agedstF(load)($"Cohort4") * record.R5 / 1000)
						DEATHTRPV(i) += (agedstF(load)($"Cohort5") * record.R6 / 1000)
						DEATHTRPV(i) += (agedstF(load)($"Cohort6") * record.R7 / 1000)
						DEATHTRPV(i) += (agedstF(load)($"Cohort7") * record.R8 / 1000)
						DEATHTRPV(i) += (agedstF(load)($"Cohort8") * record.R9 / 1000)
						DEATHTRPV(i) += (agedstF(load)($"Cohort9") * record.R10 / 1000)
						DEATHTRPV(i) += (agedstF(load)($"Cohort10") * record.R11 / 1000)
						DEATHTRPV(i) += (agedstF(load)($"Cohort11") * record.R12 / 1000)
						DEATHTRPV(i) += (agedstF(load)($"Cohort12") * record.R13 / 1000)
						DEATHTRPV(i) += (agedstF(load)($"Cohort13") * record.R14 / 1000)
						DEATHTRPV(i) += (agedstF(load)($"Cohort14") * record.R15 / 1000)
						DEATHTRPV(i) += (agedstF(load)($"Cohort15") * record.R16 / 1000)
						DEATHTRPV(i) += (agedstF(load)($"Cohort16") * record.R17 / 1000)
						DEATHTRPV(i) += (agedstF(load)($"Cohort17") * record.R18 / 1000)
					End If
					' Cohorts 18 through NCohorts share the single rate R19, so their values are
					' summed first and multiplied once.
					j = 0
					For age = 18 To cntx.NCohorts
						If sex = 1 Then
							j += agedstM(load)($"Cohort{age.ToString}")
						Else
							j += agedstF(load)($"Cohort{age.ToString}")
						End If
					Next age
					DEATHTRPV(i) += j * record.R19 / 1000

				Next record

			End Using

			' This pass needs the shared POP and VEHICFLPC arrays already filled for regions 1 to
			' NR.
			For i = 1 To NR
				' Example: DEATHTRPV=10, POP=1000, VEHICFLPC=200 gives 10/(200·1000/1000)·1000 =
				' 50, which exceeds 40.
				If (DEATHTRPV(i) / (VEHICFLPC(i) * POP(i) / 1000) * 1000 > 40) Then
					' Continuing the example, VEHICFLPC becomes 10/(40·1000/1000)·1000 = 250, and
					' 10/250·1000 is exactly 40.
					VEHICFLPC(i) = DEATHTRPV(i) / (40 * POP(i) / 1000) * 1000
					DEATHTRPV(i) = 40
				Else
					' With VEHICFLPC=500 instead, the stored rate is 10/500·1000 = 20.
					DEATHTRPV(i) = DEATHTRPV(i) / (VEHICFLPC(i) * POP(i) / 1000) * 1000
				End If
			Next i


		End Sub

	End Class

End Module
