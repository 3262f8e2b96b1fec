Imports ifs.Data
Imports IFs.Core.Models.Commons

Partial Public Module Agriculture

	Partial Public Class AGRIAggregator : Inherits DefaultSumAggregator

		Private Sub LoadCLPCandMALNPOPPdataFromSameYear(sCtry As String)

			Dim _a, _p, _q, _z, _q_low, _q_hi As Single

			'first to the usual items mentioned in the read me text(version 3 last pages see page with bullets)
			'CLPC-Crop=CLPC_Tot-CLPC_Meat-CLPC_Fish
			If CCLPC_Tot.Item(sCtry).HasValue And Not CCLPC_Crop.Item(sCtry).HasValue And CCLPC_Meat.Item(sCtry).HasValue And CCLPC_Fish.Item(sCtry).HasValue Then
				' Each block fills only when exactly one figure is missing, so at most one runs; a
				' derived total then feeds the distribution steps.
				CCLPC_Crop.Item(sCtry) = CCLPC_Tot.Item(sCtry) - (CCLPC_Meat.Item(sCtry) + CCLPC_Fish.Item(sCtry))
			End If
			'CLPC-Meat=CLPC_Tot-CLPC_Crop-CLPC_Fish
			If CCLPC_Tot.Item(sCtry).HasValue And CCLPC_Crop.Item(sCtry).HasValue And Not CCLPC_Meat.Item(sCtry).HasValue And CCLPC_Fish.Item(sCtry).HasValue Then
				CCLPC_Meat.Item(sCtry) = CCLPC_Tot.Item(sCtry) - (CCLPC_Crop.Item(sCtry) + CCLPC_Fish.Item(sCtry))
			End If
			'CLPC-Fish=CLPC_Tot-CLPC_Crop-CLPC_Meat
			If CCLPC_Tot.Item(sCtry).HasValue And CCLPC_Crop.Item(sCtry).HasValue And CCLPC_Meat.Item(sCtry).HasValue And Not CCLPC_Fish.Item(sCtry).HasValue Then
				CCLPC_Fish.Item(sCtry) = CCLPC_Tot.Item(sCtry) - (CCLPC_Crop.Item(sCtry) + CCLPC_Meat.Item(sCtry))
			End If

			'CLPC_Tot = CLPC_crop + CLPC_meat + CLPC_Fish
			If Not CCLPC_Tot.Item(sCtry).HasValue And CCLPC_Crop.Item(sCtry).HasValue And CCLPC_Meat.Item(sCtry).HasValue _
				And CCLPC_Fish.Item(sCtry).HasValue Then
				CCLPC_Tot.Item(sCtry) = CCLPC_Crop.Item(sCtry) + CCLPC_Meat.Item(sCtry) + CCLPC_Fish.Item(sCtry)
			End If

			If Not CCLPCCV.Item(sCtry).HasValue And CCLPCMDER.Item(sCtry).HasValue _
							And CCLPC_Tot.Item(sCtry).HasValue And CMALNPOPP.Item(sCtry).HasValue Then

				_a = 0.5
				_p = Commons.CalcNormalInverse(CMALNPOPP.Item(sCtry) / 100, 0, 1)
				_q = -1 * _p
				_z = Math.Log(CCLPCMDER.Item(sCtry)) - Math.Log(CCLPC_Tot.Item(sCtry))

				' Solves 0.5*s^2 - p*s + (ln MDER - ln Tot) = 0 for the log standard deviation s;
				' with a negative discriminant no real s exists and CV stays empty.
				If ((_q ^ 2) - (4 * _a * _z)) >= 0 Then
					'Both roots are possible: complete again for the °a° and °b° roots and the min square value
					_q_low = (-_q - Math.Sqrt((_q ^ 2) - (4 * _a * _z))) / (2 * _a)
					_q_hi = (-_q + Math.Sqrt((_q ^ 2) - (4 * _a * _z))) / (2 * _a)
					' A root of zero gives CV zero and is rejected; of two usable roots the
					' smaller CV is kept.
					If Math.Exp(_q_low ^ 2) - 1 > 0 And Math.Exp(_q_hi ^ 2) - 1 > 0 Then
						'Both are >0 so take the smallest
						If Math.Sqrt(Math.Exp(_q_low ^ 2) - 1) < Math.Sqrt(Math.Exp(_q_hi ^ 2) - 1) Then
							CCLPCCV.Item(sCtry) = Math.Sqrt(Math.Exp(_q_low ^ 2) - 1)
						Else : CCLPCCV.Item(sCtry) = Math.Sqrt(Math.Exp(_q_hi ^ 2) - 1)
						End If
					ElseIf Math.Exp(_q_low ^ 2) - 1 > 0 Then
						'only q_low produces a real different value, so take it
						CCLPCCV.Item(sCtry) = Math.Sqrt(Math.Exp(_q_low ^ 2) - 1)
					ElseIf Math.Exp(_q_hi ^ 2) - 1 > 0 Then
						'only q_hi produces a real different value, so take it
						CCLPCCV.Item(sCtry) = Math.Sqrt(Math.Exp(_q_hi ^ 2) - 1)
					Else
						'Hmm. no more solutions possible
					End If
				Else
					'Negative root...if imaginary solution what here has no positive meaning
				End If

			End If

			If CCLPCCV.Item(sCtry).HasValue And Not CCLPCMDER.Item(sCtry).HasValue And CCLPC_Tot.Item(sCtry).HasValue _
						 And CMALNPOPP.Item(sCtry).HasValue Then
				' Log standard deviation from CV: CV 0.2 gives sqrt(ln 1.04), about 0.198.
				_p = CCLPCCV.Item(sCtry) ^ 2 + 1
				_q = Math.Log(_p) ^ 0.5
				_z = Commons.CalcNormalInverse(CMALNPOPP.Item(sCtry) / 100, 0, 1)
				' A lognormal with mean CLPC_Tot has log mean ln Tot - s^2/2, and MDER is its
				' quantile at the undernourished share.
				CCLPCMDER.Item(sCtry) = Math.Exp(_q * _z + Math.Log(CCLPC_Tot.Item(sCtry)) - ((_q ^ 2) / 2))
			End If

			If CCLPCCV.Item(sCtry).HasValue And CCLPCMDER.Item(sCtry).HasValue And Not CCLPC_Tot.Item(sCtry).HasValue _
							 And CMALNPOPP.Item(sCtry).HasValue Then
				_p = CCLPCCV.Item(sCtry) ^ 2 + 1
				_q = Math.Log(_p) ^ 0.5
				_z = Commons.CalcNormalInverse(CMALNPOPP.Item(sCtry) / 100, 0, 1)
				CCLPC_Tot.Item(sCtry) = Math.Exp(Math.Log(CCLPCMDER.Item(sCtry)) + ((_q ^ 2) / 2) - (_q * _z))
			End If
			If CCLPCCV.Item(sCtry).HasValue And CCLPCMDER.Item(sCtry).HasValue And CCLPC_Tot.Item(sCtry).HasValue _
						 And Not CMALNPOPP.Item(sCtry).HasValue Then
				_p = CCLPCCV.Item(sCtry) ^ 2 + 1
				_q = Math.Log(_p) ^ 0.5
				' Inverts the MDER formula above to get the standard normal score.
				_z = ((Math.Log(CCLPCMDER.Item(sCtry)) - Math.Log(CCLPC_Tot.Item(sCtry))) + ((_q ^ 2) / 2)) / _q
				CMALNPOPP.Item(sCtry) = Commons.CalcNormalCDF(_z, 0, 1) * 100
				If CMALNPOPP2_5LIM.Item(sCtry) = True Then
					' The cap applies only to a derived share, never to one already given.
					CMALNPOPP.Item(sCtry) = Commons.Amin(CMALNPOPP.Item(sCtry), 2.5)
				End If

			End If
		End Sub

	End Class


End Module
