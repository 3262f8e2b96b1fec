Option Strict Off
Imports System.Math
Imports IFs.Data

Partial Public Module Economy

#Region "Private module variables (so shared across methods)"

#End Region

	''' <summary>
	'''		Old version, from ifsImports.bas, used for the SAM model
	''' </summary>
	Public Sub IFsEcoSAMRev1AllbutFirstYear(context As IForecastContext)
		sErrorSub = "IFsEducPri All years but First Before Budget: Primary: "
		Dim ar As Integer
		Dim xVal As Single
		For ar = 1 To NR
			Dim tablename As String
			tablename = "GDP/Capita (PPP 2011) Versus Firm Tax Rate as a Percentage of Firm Income (2014) Log"
			' Income per head is capped at 60 before each table lookup.
			XYTABL(tablename, Amin(GDPPCP(ar), 60), xVal, context)
			' Positive shifts pass 1000 to ConvergeOverTime and others pass 100, so raises and
			' cuts follow different time scales.
			If FirmTaxRateShift(ar) > 0 Then
				FIRMTAXR(ar) = xVal + ConvergeOverTime(FirmTaxRateShift(ar), 0, 1000)
			Else
				FIRMTAXR(ar) = xVal + ConvergeOverTime(FirmTaxRateShift(ar), 0, 100)
			End If
			' The floor is applied after the shift, so no shift can take the rate below 0.11.
			FIRMTAXR(ar) = AMAX(0.11, FIRMTAXR(ar))
			tablename = "GDP/Capita (PPP 2011) Versus Indirect Tax Rate as a Percentage of Income (2014) Log"
			XYTABL(tablename, Amin(GDPPCP(ar), 60), xVal, context)
			If IndirTaxRateShift(ar) > 0 Then
				INDIRECTTAXR(ar) = xVal + ConvergeOverTime(IndirTaxRateShift(ar), 0, 1000)
			Else
				INDIRECTTAXR(ar) = xVal + ConvergeOverTime(IndirTaxRateShift(ar), 0, 100)
			End If
			INDIRECTTAXR(ar) = AMAX(0.1, INDIRECTTAXR(ar))
			tablename = "GDP/Capita (PPP 2011) Versus Household Tax Rate as a Pcnt of HH Income (2014) Log"
			XYTABL(tablename, Amin(GDPPCP(ar), 60), xVal, context)
			If HHTaxRateShift(ar) > 0 Then
				HHTAXR(ar, 2) = xVal + ConvergeOverTime(HHTaxRateShift(ar), 0, 1000)
			Else
				HHTAXR(ar, 2) = xVal + ConvergeOverTime(HHTaxRateShift(ar), 0, 100)
			End If
			HHTAXR(ar, 2) = AMAX(0.1, HHTAXR(ar, 2))
			' Unskilled households get the same rate as skilled.
			HHTAXR(ar, 1) = HHTAXR(ar, 2)
			tablename = "GDP/Capita (PPP 2011) Versus Soc Sec and Wel Tax Rate as a Percentage of Income (2014) Log"
			XYTABL(tablename, Amin(GDPPCP(ar), 60), xVal, context)
			If SSTaxRateShift(ar) > 0 Then
				SSWELTAXR(ar) = xVal + ConvergeOverTime(SSTaxRateShift(ar), 0, 1000)
			Else
				SSWELTAXR(ar) = xVal + ConvergeOverTime(SSTaxRateShift(ar), 0, 100)
			End If
			SSWELTAXR(ar) = AMAX(0.1, SSWELTAXR(ar))
		Next ar
		sErrorSub = PrevsErrorSub
	End Sub


	''' <summary>
	'''		from ifsEcoSAMRev1Aim4AllbutFirstYear
	'''		used for SAM
	''' </summary>
	Public Sub ifsECOSAM4AllbutFirstYear(context As IForecastContext)
		Dim xCS, xChg, xChgoth, xLevl, xGIRFNew, xTotC, xCSTOT As Single
		For R = 1 To NR ' all r 1-91
			If agon > 0.5 OrElse enon > 0.5 Then
				xCS = 0
				If agon > 0.5 Then xCS = xCS + CS(R, 1)
				If enon > 0.5 Then xCS = xCS + CS(R, 2)
				' When AG plus EN consumption is above 95% of C, the excess is moved from
				' investment into C. For example, C=100 and xCS=98 give xChg=3.
				If xCS > 0.95 * C(R) Then ' Aimcalc.txt lines 48 - 50
					xChg = xCS - 0.95F * C(R)
					xLevl = 0.03F * GDPPOTRPA(R)
					' If taking the excess out of investment would leave it below 3% of GDPPOTRPA,
					' the gap is cut from AG and EN consumption in proportion instead. For
					' example, with GDPPOTRPA 1000, IGCF 32 and xChg 5: the floor is 30 and
					' 32-5=27, so xChgoth=3, xChg=2 and IGCF ends at 30.
					If IGCF(R) - xChg < xLevl Then ' see Aimcalc.txt lines 123 - 126
						xChgoth = xLevl - (IGCF(R) - xChg) ' xChgoth must be positive here.
						CS(R, 1) = CS(R, 1) - xChgoth * CS(R, 1) / xCS ' shift from the ENON and AGON sectors
						CS(R, 2) = CS(R, 2) - xChgoth * CS(R, 2) / xCS
						xChg = xChg - xChgoth ' adjust xChg downwards
						xChg = AMAX(0, xChg)
					End If
					IGCF(R) = IGCF(R) - xChg ' adjust as needed
					' Below 5% of GDPPOTRPA, investment is topped up from government spending,
					' taking at most 30% of GOVCON.
					If IGCF(R) < 0.05 * GDPPOTRPA(R) Then
						xGIRFNew = Amin(0.05 * GDPPOTRPA(R) - IGCF(R), 0.3 * GOVCON(R))
						GOVCON(R) = GOVCON(R) - xGIRFNew
						IGCF(R) = IGCF(R) + xGIRFNew
					End If
					C(R) = C(R) + xChg ' adjust as needed for consumption being too low.
				End If
			End If

			If NotBaseRun > 0.5 Then ' this variable has been shifted down from PassVarToSVUA2 to Pass2VarToSVUA
				ReDim REMITBASE(IY)
				' Without enough base rows, REMITBASE(IY) stays 0 from the ReDim.
				If (dfBaseXWORKREMIT.RowCount > (IY - 1) * NR) Then REMITBASE(IY) = dfBaseXWORKREMIT(getDataFrameIdxFromDims(FirstYear + IY - 1, FirstYear, R, NR, 0, 1, 0, 1)).Value
				' Only remittances above base by more than 0.1% of C raise C, and by at most 10%
				' of C.
				If (XWORKREMIT(R) - REMITBASE(IY) > 0.001 * C(R)) Then
					C(R) = C(R) + Amin(0.1 * C(R), XWORKREMIT(R) - REMITBASE(IY))
				End If
			End If

			' The rescale keeps the unskilled/skilled ratio while making the two sum to C. The
			' floor guards against both being zero.
			consumtotal = AMAX(0.0001, consumhh(R, 1) + consumhh(R, 2)) ' to avoid any possble divide by zero
			consumhh(R, 1) = consumhh(R, 1) / consumtotal * C(R) ' Split consumhh(r,1) and consumhh(r,2) on basis of aggregate C(R).
			consumhh(R, 2) = consumhh(R, 2) / consumtotal * C(R) '  "   "  "
			For z = 1 To 2
				For by = 1 To NSec
					If by = 1 Then
						XYTABL("GDP/Capita (PPP 2011) Versus CS Share of C, AG (2015 Model) Log", HHINCDIS(R, z) / SHHPOP(R, z), CsComp, context)
						CsComp = AMAX(0.02, CsComp) '
					ElseIf by = 2 Then
						XYTABL("GDP/Capita (PPP 2011) Versus CS Share of C, EN (2015 Model) Linear", HHINCDIS(R, z) / SHHPOP(R, z), CsComp, context)
						CsComp = AMAX(0.03, CsComp)
					ElseIf by = 3 Then
						CsComp = 0.00001
					ElseIf by = 4 Then
						XYTABL("GDP/Capita (PPP 2011) Versus CS Share of C, MN (2015 Model) Linear", HHINCDIS(R, z) / SHHPOP(R, z), CsComp, context)
						CsComp = AMAX(0.1, CsComp)
					ElseIf by = 5 Then
						XYTABL("GDP/Capita (PPP 2011) Versus CS Share of C, SR (2015 Model) Log", HHINCDIS(R, z) / SHHPOP(R, z), CsComp, context)
						CsComp = Amin(0.9, CsComp)
					ElseIf by = 6 Then
						XYTABL("GDP/Capita (PPP 2011) Versus CS Share of C, IC (2015 Model) Log", HHINCDIS(R, z) / SHHPOP(R, z), CsComp, context)
						CsComp = Amin(0.16, CsComp) '    0.15
					End If
					' Sectors above 2 always take table shares. AG and EN take table shares only
					' when agon or enon is below 0.9; otherwise they keep the split of the CS
					' values adjusted above.
					If (by > 2) OrElse ((by = 1 AndAlso agon < 0.9) OrElse (by = 2 AndAlso enon < 0.9)) Then
						If z = 1 Then
							CSHHU(R, by) = consumhh(R, 1) * (CsComp + ConvergeOverTime(CSHHUShift(R, by), 0, 100))
						Else
							CSHHS(R, by) = consumhh(R, 2) * (CsComp + ConvergeOverTime(CSHHSShift(R, by), 0, 100))
						End If
					Else ' As Household C has Increased ignore CS() or GINV() as it has no meaning as it may not be in base.
						CSHHU(R, by) = CS(R, by) * consumhh(R, 1) / AMAX(0.001, C(R))
						CSHHS(R, by) = CS(R, by) * consumhh(R, 2) / AMAX(0.001, C(R))
					End If
				Next  by
			Next  z
			xTotC = 0
			For by = 3 To NSec
				xTotC = xTotC + CSHHU(R, by)
			Next  by
			For by = 3 To NSec
				' Sectors 3 and up are rescaled to fill what AG and EN leave of this household's
				' consumption, never less than 5% of it. The 0.0001 floor can push the sum
				' slightly above that.
				xCSTOT = AMAX(0.05 * consumhh(R, 1), consumhh(R, 1) - CSHHU(R, 1) - CSHHU(R, 2))
				CSHHU(R, by) = CSHHU(R, by) / AMAX(0.001, xTotC) * xCSTOT
				CSHHU(R, by) = AMAX(0.0001, CSHHU(R, by))
			Next
			xTotC = 0
			For by = 3 To NSec
				xTotC = xTotC + CSHHS(R, by)
			Next  by
			For by = 3 To NSec
				xCSTOT = AMAX(0.05 * consumhh(R, 2), consumhh(R, 2) - CSHHS(R, 1) - CSHHS(R, 2))
				CSHHS(R, by) = CSHHS(R, by) / AMAX(0.001, xTotC) * xCSTOT
				CSHHS(R, by) = AMAX(0.0001, CSHHS(R, by))
			Next  by
			xTotC = 0
			For by = 1 To NSec
				CS(R, by) = CSHHU(R, by) + CSHHS(R, by) ' Aggregate again.
				xTotC = xTotC + CS(R, by)
			Next  by
			' If sector totals exceed C, investment gives up the excess down to 1% of GDPPOTRPA.
			' Then C rises and household totals are rescaled to the new C.
			If xTotC > C(R) Then ' procedure in SVUAimAllbutFirstYear.vb to preventt riduculously high aggregate Ccompetiing with Investment in the same region.
				xChg = xTotC - C(R) ' Control C(R)ec in SVUAimAllbutFirstYear.vb ensures that C(R) is above a mimum relative to GDPPOT() !!
				xLevl = 0.01F * GDPPOTRPA(R)
				If IGCF(R) - xChg < xLevl Then
					xChg = xChg - (xLevl - (IGCF(R) - xChg))
					xChg = AMAX(0, xChg)
				End If
				IGCF(R) = IGCF(R) - xChg ' adjust as needed
				C(R) = C(R) + xChg ' adjust as needed
				consumtotal = AMAX(0.0001, consumhh(R, 1) + consumhh(R, 2)) : consumhh(R, 1) = consumhh(R, 1) / consumtotal * C(R) : consumhh(R, 2) = consumhh(R, 2) / consumtotal * C(R)
			End If
			' These overrides run in order, so the exogenous forecast wins over cexovals, which
			' wins over cconstsw.
			If (cconstsw(R) > 0) Then
				C(R) = sc(R)
			End If

			If cexovals(R) > -100 Then C(R) = cexovals(R)
			If ifsexomodelid > 0 Then
				ReplaceVarWithExogenousForecastxReg("C", "", "", FirstYear + IY - 1, R, context, False, 0, -5)
			End If
			' Stored after all overrides. This is the value a positive cconstsw restores C to.
			sc(R) = C(R)
			For by = 1 To NSec
				' Use Investment Leontev tables not eco program investment tables
				GS(R, by) = GOVCON(R) * sgspl(R, by)
				INVS(R, by) = IGCF(R) * SISPL(R, by) ' GINV is the nominal current dollars. BY is the sector.
			Next by
			SXFDIFIN(R) = XFDIFIN(R)
			SXFDIFOUT(R) = XFDIFOUT(R)
			SXPORTFIN(R) = XPORTFIN(R)
			SXPORTFOUT(R) = XPORTFOUT(R)
		Next R
	End Sub

End Module
