' Fills 1-based Single arrays with growth rates for one variable, read through IFs2Context from
' AnnualGrowthRatesHist in historic mode and from AnnualGrowthRates otherwise. Rows arrive sorted
' by region name. Each routine walks the dimension-1 buckets forward in step with them, writing
' -9999 into every slot that no row fills, from 1 up to the bucket count.
Imports ifs.data
Imports Microsoft.EntityFrameworkCore
Imports Microsoft.EntityFrameworkCore.ChangeTracking


Partial Public Module Commons

	''' <summary>
	''' Index 0 is never written. Example: buckets 1 A, 2 B, 3 C and one row B = 2.5 give Vals(1) =
	''' -9999, Vals(2) = 2.5 and Vals(3) = -9999.
	''' </summary>
	Public Sub LoadGrowthRatesOneDim(ByVal sVar As String, ByRef Vals() As Single, context As IForecastContext)
		Dim iReg As Integer = 0
		Using db As New IFs2Context()
			If (Not context.HistoricMode) Then

				For Each Grw In (From g In db.AnnualGrowthRates Where g.VarName.ToUpper() = sVar.ToUpper And (If(g.GrowthRate, -9999) > -9999) Order By g.RegName.ToUpper())
					' A row is skipped when no bucket after the current position has its region,
					' so the walk never runs past a match. A repeated region, or one sorting
					' earlier than its bucket position, is dropped.
					If Not context.GetDimension(1).Buckets.Any(Function(b) b.Key > iReg AndAlso b.Value = Grw.RegName) Then Continue For
					Do
						iReg += 1
						Vals(iReg) = -9999
					Loop Until Grw.RegName = context.GetDimension(1).Buckets(iReg) Or iReg = context.GetDimension(1).Buckets.Count
					If (CInt(Grw.GrowthRate.GetValueOrDefault(-9999)) > -9999) Then Vals(iReg) = Grw.GrowthRate
				Next
			Else
				For Each Grw In (From g In db.AnnualGrowthRatesHist Where g.VarName.ToUpper() = sVar.ToUpper And (If(g.GrowthRate, -9999) > -9999) Order By g.RegName.ToUpper())
					If Not context.GetDimension(1).Buckets.Any(Function(b) b.Key > iReg AndAlso b.Value = Grw.RegName) Then Continue For
					Do
						iReg += 1
						Vals(iReg) = -9999
					Loop Until Grw.RegName = context.GetDimension(1).Buckets(iReg) Or iReg = context.GetDimension(1).Buckets.Count
					If (CInt(Grw.GrowthRate.GetValueOrDefault(-9999)) > -9999) Then Vals(iReg) = Grw.GrowthRate
				Next
			End If
			' Pads regions after the last match, or every region when no row matched.
			Do While iReg < context.GetDimension(1).Buckets.Count
				iReg += 1
				Vals(iReg) = -9999
			Loop
		End Using
	End Sub

	Public Sub LoadGrowthRatesTwoDim(ByVal sVar As String, ByRef Vals(,) As Single, context As IForecastContext)

		Dim iReg1 As Integer = 0
		Dim iReg2 As Integer
		' Drops the last two characters of sVar to get the base variable, whose second dimension
		' indexes the columns of Vals.
		Dim sVar0 = sVar.Substring(0, sVar.Length - 2)
		Dim d2 = context.GetVariable(sVar0).Dimensions(2)
		Dim Loaded As New List(Of Integer)
		Using db As New IFs2Context()
			If (Not context.HistoricMode) Then
				For Each Grw In (From g In db.AnnualGrowthRates Where g.VarName.ToUpper() = sVar.ToUpper And (If(g.GrowthRate, -9999) > -9999) Order By g.RegName.ToUpper(), g.Dim2)
					' The check uses >= so further rows for the current region pass, since a
					' region has one row per Dim2 value.
					If Not context.GetDimension(1).Buckets.Any(Function(b) b.Key >= iReg1 AndAlso b.Value = Grw.RegName) Then Continue For
					Do
						' A repeat of the current region neither advances iReg1 nor clears Loaded,
						' so the fill below keeps its already loaded columns.
						If iReg1 = 0 OrElse Grw.RegName <> context.GetDimension(1).Buckets(iReg1) Then
							iReg1 += 1
							Loaded.Clear()
						End If
						' set to -9999 any values we haven't loaded
						iReg2 = 0
						Do
							iReg2 += 1
							If Not Loaded.Contains(iReg2) Then
								Vals(iReg1, iReg2) = -9999
							End If
						Loop Until (iReg2 = context.GetDimension(d2).Buckets.Count)
					Loop Until (iReg1 = context.GetDimension(1).Buckets.Count OrElse Grw.RegName = context.GetDimension(1).Buckets(iReg1))
					If (CInt(Grw.GrowthRate.GetValueOrDefault(-9999)) > -9999) Then
						iReg2 = 0
						' A Dim2 with no matching bucket lands in the last column.
						Do
							iReg2 += 1
						Loop Until iReg2 = context.GetDimension(d2).Buckets.Count OrElse Grw.Dim2 = context.GetDimension(d2).Buckets(iReg2)
						Vals(iReg1, iReg2) = Grw.GrowthRate
						Loaded.Add(iReg2)
					End If
				Next
			Else
				For Each Grw In (From g In db.AnnualGrowthRatesHist Where g.VarName.ToUpper() = sVar.ToUpper And (If(g.GrowthRate, -9999) > -9999) Order By g.RegName.ToUpper(), g.Dim2)
					If Not context.GetDimension(1).Buckets.Any(Function(b) b.Key >= iReg1 AndAlso b.Value = Grw.RegName) Then Continue For
					Do
						If iReg1 = 0 OrElse Grw.RegName <> context.GetDimension(1).Buckets(iReg1) Then
							iReg1 += 1
							Loaded.Clear()
						End If
						' set to -9999 any values we haven't loaded
						iReg2 = 0
						Do
							iReg2 += 1
							If Not Loaded.Contains(iReg2) Then
								Vals(iReg1, iReg2) = -9999
							End If
						Loop Until (iReg2 = context.GetDimension(d2).Buckets.Count)
					Loop Until (iReg1 = context.GetDimension(1).Buckets.Count OrElse Grw.RegName = context.GetDimension(1).Buckets(iReg1))
					If (CInt(Grw.GrowthRate.GetValueOrDefault(-9999)) > -9999) Then
						iReg2 = 0
						Do
							iReg2 += 1
						Loop Until iReg2 = context.GetDimension(d2).Buckets.Count OrElse Grw.Dim2 = context.GetDimension(d2).Buckets(iReg2)
						Vals(iReg1, iReg2) = Grw.GrowthRate
						Loaded.Add(iReg2)
					End If
				Next
			End If
			' Regions after the last matched one get -9999 in every column.
			Do While iReg1 < context.GetDimension(1).Buckets.Count
				iReg1 += 1
				iReg2 = 0
				Do While iReg2 < context.GetDimension(d2).Buckets.Count
					iReg2 += 1
					Vals(iReg1, iReg2) = -9999
				Loop
			Loop
		End Using
	End Sub
End Module
