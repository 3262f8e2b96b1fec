' Turns per-key series into per-region values for a rebuild context. Each key is mapped to a
' region through the context's Regionalization. Count-like series (POPURBAN, LAB) are summed per
' region. The others are averaged, weighted by the matching CPOP value. PreProcess is called on
' the context before any cached series is read, and only CBR also writes its result back into the
' context.
Imports IFs.Data
Imports IFs.Core.Models.Commons
Imports System.Collections.Concurrent

Partial Public Module Population

	Partial Public Class POPURBANAggregator
		Inherits DefaultSumAggregator

		<ExportsAsset("CBR")>
		Public Overrides Function Regionalize(
												ByVal seriesName As String, ByVal cntx As IFs.Data.IRebuildFacade
											) As IEnumerable(Of KeyValuePair(Of Integer, Single?))

			PreProcess(cntx)

			Dim SeriesSrc As IDictionary(Of String, Single?)
			' The Select only picks the source dictionary and rejects unknown names, except CBR,
			' which computes, stores and returns inside its own case.
			Select Case seriesName
				Case "CBR"
					SeriesSrc = CCBR

					Dim Total =
						From s In SeriesSrc
						Join r In cntx.Regionalization On s.Key Equals r.Key
						Select s, r

					' Both joins are inner joins, so a key missing from Regionalization or from
					' CPOP drops out of its region's sum and its weight total.
					Dim results1 =
						From c In Total
						Join w In CPOP On c.s.Key Equals w.Key
						Group Value = c.s.Value, Weight = w.Value By RegionId = c.r.Value Into Data = Group, TotalWeight = Sum(Weight)

					' Example: CBR 20 with weight 100 and CBR 30 with weight 300 in one region
					' gives (2000 + 9000) / 400 = 27.5, passed through ApplyLimits with bounds 0
					' and 50.
					Dim cbrResults = results1.ToDictionary(Function(itm) itm.RegionId, Function(itm) Commons.ApplyLimits(itm.Data.Sum(Function(v) v.Value * v.Weight) / itm.TotalWeight, 0, 50))
					cntx.Store("CBR", cbrResults)
					Return cbrResults
				Case "CDR" : SeriesSrc = CCDR
				Case "POPURBAN" : SeriesSrc = CPOPURBAN
				Case "POPURBGR" : SeriesSrc = CPOPURBGR
				Case "LABPARR_Male" : SeriesSrc = cachedLABPARRMALE
				Case "LABPARR_Female" : SeriesSrc = cachedLABPARRFEMALE
				Case "LABPARR_Total" : SeriesSrc = cachedLABPARRTOT
				Case "LAB" : SeriesSrc = CLAB
				Case Else : Throw New ArgumentException(String.Format("Aggregator cannot be applied on series {0}.", seriesName))
			End Select

			If seriesName = "POPURBAN" Then

				Dim PopSeries =
					From s In SeriesSrc
					Join r In cntx.Regionalization On s.Key Equals r.Key
					Select s, r

				Dim results =
					From c In PopSeries
					Group c.s.Value By RegionId = c.r.Value Into Data = Group, TotalVal = Sum(Value)

				Return results.ToDictionary(Function(itm) itm.RegionId, Function(itm) Commons.ApplyLimits(itm.TotalVal, 0, 1000))

			ElseIf seriesName = "CBR" Or seriesName = "CDR" Then

				Dim Total =
					From s In SeriesSrc
					Join r In cntx.Regionalization On s.Key Equals r.Key
					Select s, r

				Dim results1 =
					From c In Total
					Join w In CPOP On c.s.Key Equals w.Key
					Group Value = c.s.Value, Weight = w.Value By RegionId = c.r.Value Into Data = Group, TotalWeight = Sum(Weight)

				Return results1.ToDictionary(Function(itm) itm.RegionId, Function(itm) Commons.ApplyLimits(itm.Data.Sum(Function(v) v.Value * v.Weight) / itm.TotalWeight, 0, 50))

			ElseIf seriesName = "POPURBGR" Then

				Dim Total =
					From s In SeriesSrc
					Join r In cntx.Regionalization On s.Key Equals r.Key
					Select s, r

				Dim results1 =
					From c In Total
					Join w In CPOP On c.s.Key Equals w.Key
					Group Value = c.s.Value, Weight = w.Value By RegionId = c.r.Value Into Data = Group, TotalWeight = Sum(Weight)

				' Same weighting as CDR, but bounded from -5 to 1000, so negative growth is kept.
				Return results1.ToDictionary(Function(itm) itm.RegionId, Function(itm) Commons.ApplyLimits(itm.Data.Sum(Function(v) v.Value * v.Weight) / itm.TotalWeight, -5, 1000))

			ElseIf seriesName = "LAB" Then

				Dim PopSeries =
					From s In SeriesSrc
					Join r In cntx.Regionalization On s.Key Equals r.Key
					Select s, r

				Dim results =
					From c In PopSeries
					Group c.s.Value By RegionId = c.r.Value Into Data = Group, TotalVal = Sum(Value)

				' LAB regional totals are returned as plain sums with no limits applied.
				Return results.ToDictionary(Function(itm) itm.RegionId, Function(itm) itm.TotalVal)

			Else

				Dim Total =
					From s In SeriesSrc
					Join r In cntx.Regionalization On s.Key Equals r.Key
					Select s, r

				Dim results1 =
					From c In Total
					Join w In CPOP On c.s.Key Equals w.Key
					Group Value = c.s.Value, Weight = w.Value By RegionId = c.r.Value Into Data = Group, TotalWeight = Sum(Weight)

				' The three LABPARR series fall through to here: population-weighted averages with
				' no limits.
				Return results1.ToDictionary(Function(itm) itm.RegionId, Function(itm) itm.Data.Sum(Function(v) v.Value * v.Weight) / itm.TotalWeight)

			End If

		End Function

	End Class
End Module
