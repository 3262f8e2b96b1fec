' Runs the yearly, non-first-year steps of the economic model on shared module arrays. It computes
' sector trade per region, balances world exports against imports, derives stocks, prices,
' interest rates and investment, scales arms trade, and then calls ifsECOAllYears. Other routines
' copy this year's values into the S-prefixed arrays that the next call reads as last year's
' values. A separate routine sets the PPP conversion factor. Values such as spri, xprclag,
' mprclag, smoothdbase and SST carry over between calls, so each one is read before it is
' overwritten.
Option Strict Off
Option Explicit On
Imports ifs
Imports ifs.Data
Partial Public Module Economy
	
    ''' <summary>
    ''' With IFUN = 4 this routine stores the previous values (sszs, SSTS, SStRatio) and writes XS
    ''' and MS from the balanced trade. With other IFUN values the existing XS and MS are read
    ''' instead.
    ''' </summary>
    Public Sub ifsECO5AllbutFirstYear(ByVal context As IForecastContext, Optional ByVal IFUN As Integer = 5)
        Dim A, B, C, D, E, F, G, H, K, M, O, P, R1, RATIO, RATIOH, XBASE, AQ1, Q1 As Single
        Dim RATIOX, TEMMD, GDPPOTI As Single
        Dim helpSum, helpSumMD, GLOBXCMD As Single
        Dim VADDTotal, CDMDTot, SToti, SBaseTot, SCTOT, GDPIBase, HHTotBase As Single
        Dim DIAGST, DIAGSTS, B1, C1, t, AAA, BBB, SSALL, ACTIMILEXP As Single
        
		For IY As Integer = 1 To NSec
			helpSumMD = 0
			helpSum = 0
			' Sectors 1 and 2 are modelled only when Agon or enon is below 0.9. Otherwise the Else
			' branch just carries the current ZS and MS into the saved arrays.
			If (IY > 2) OrElse ((IY = 1) AndAlso (Agon < 0.9)) OrElse ((IY = 2) AndAlso (enon < 0.9)) Then
				'FIRST X and M
				For R = 1 To NR
					' A gdprext value below -99 acts as the endogenous flag. For example, sxkav
					' 0.1, zsp 110, szs 100, elasxinc 1.2 and no shift give 11 + 1.2 = 12.2.
					If gdprext(R) < - 99 Then
						XBASE = (sxkav(R, IY) * AMAX(zsp(R, IY), szs(R, IY)) + sxkav(R, IY) * elasxinc(R, IY) * (zsp(R, IY) - szs(R, IY))) * (1 + xshift(R, IY))
					Else
						XBASE = sxkav(R, IY) * ZS(R, IY) * (1 + xshift(R, IY))
					End If
					' Entrepot regions (code above 200) in sectors 4 and up base exports on last
					' year's exports plus imports rather than on production.
					If (EntrepotEconomy(R) > 200) And (IY >= 4) Then
						'IF SUDS EXPORTING ENTREPOT ECONOMY, ASSUME ALL ZS EXCEEDS REAL ZS AS EXPORT
						If gdprext(R) < - 99 Then
							XBASE = (sxkav(R, IY) * (SXS(R, IY) + SMS(R, IY)) + sxkav(R, IY) * elasxinc(R, IY) * (zsp(R, IY) - szs(R, IY))) * (1 + xshift(R, IY))
						Else
							XBASE = sxkav(R, IY) * (SXS(R, IY) + SMS(R, IY)) * (1 + (gdprext(R) / 100)) * (1 + xshift(R, IY))
						End If
					End If
					' This runs after XBASE has already used szs, so that calculation sees the old
					' value.
					If (IFUN = 4) Then
						sszs(R, IY) = szs(R, IY)
						szs(R, IY) = zsp(R, IY)
					End If
					' XC
					B = (spri(R, IY) * EXRATE(R) * (1 + SXTariffTaxR(R, IY) / 100) - WP(IY) * (1 + iXTariffTaxR(R, IY) / 100)) * elastrpr(R, IY)
					C = (B - xprclag(R, IY)) * elastrpr(R, IY)
					xprclag(R, IY) = 0.4 * (spri(R, IY) * EXRATE(R) - WP(IY)) + 0.6 * xprclag(R, IY)
					D = elxpr1
					E = elxpr2
					F = elmpr1
					G = elmpr2
					A = 1
					RATIO = 0
					' RATIO is reset to 0 before the call, and its value afterwards becomes the
					' export multiplier.
					ADJSTR(A, B, C, D, E, RATIO)
					' Sector 6 damps the response with a square root, so a ratio of 1.21 becomes
					' 1.1.
					If IY = 6 Then
						RATIO = RATIO ^ 0.5
					End If
					xc(R, IY) = XBASE * RATIO
					
					If xc(R, IY) < 0.0001 Then xc(R, IY) = 0.0001
					' MD
					RATIOH = 1
					If gdprext(R) < - 99 Then
						H = (CS(R, IY) + GS(R, IY) + INVS(R, IY) + zsp(R, IY)) * RATIOH
					Else
						H = (CS(R, IY) + GS(R, IY) + INVS(R, IY) + ZS(R, IY)) * RATIOH
					End If
					' The demand base blends the previous base, grown by SmoothGDPR, with a
					' partial move toward H. The weight mbasehw decides the mix.
					K = H - smoothdbase(R, IY)
					M = smoothdbase(R, IY) + K * elasminc(R, IY)
					smoothdbase(R, IY) = smoothdbase(R, IY) * (1 + SmoothGDPR(R) * elasminc(R, IY)) * mbasehw + (1 - mbasehw) * M

					If gdprext(R) > - 99 Then smoothdbase(R, IY) = H
					If gdprext(R) < - 99 Then
						O = smkav(R, IY) * smoothdbase(R, IY)
					Else
						O = smkav(R, IY) * H
					End If
					P = WP(IY) * protecm(R, IY)
					R1 = spri(R, IY) * EXRATE(R) * (1 + iMTariffTaxR(R, IY) / 100) - P * (1 + SMTariffTaxR(R, IY) / 100)
					' A price gap above 50 fixes RATIO at 1.8 and skips the mprclag update for
					' that year.
					If R1 > 50 Then
						RATIO = 1.8
					Else
						B = R1 * elastrpr(R, IY)
						C = (B - mprclag(R, IY)) * elastrpr(R, IY)
						mprclag(R, IY) = 0.4 * (spri(R, IY) * EXRATE(R) - P) + 0.6 * mprclag(R, IY)
						ADJSTR(A, B, C, F, G, RATIO)
						If IY = 6 Then
							RATIO = RATIO ^ 0.5
						End If
					End If

					AQ1 = 0
					' RATIO is clamped to 1 ± Q1. With smkav 0.1, Q1 is 0.7, giving the range 0.3
					' to 1.7. With smkav 0.3, Q1 is 0.2, or 0.5 when stocks are high.
					If SST(R, IY) > 5 * dstl * StBase(R, IY) Then AQ1 = 0.5 Else AQ1 = .2
					Q1 = AMAX(AQ1, 1 - smkav(R, IY) * 3)
					RATIO = AMAX(1 - Q1, Amin(1 + Q1, RATIO))

                    md(R, IY) = Amin(MKAVMax(R, IY) * smoothdbase(R, IY), O * RATIO)
					If md(R, IY) < 0.0001 Then md(R, IY) = 0.0001
					' EXOG SWITCH MD-----------------------------------------------------------------------------------------
					md(R, IY) = md(R, IY) * msm(R, IY)
					xc(R, IY) = xc(R, IY) * xsm(R, IY)
						 
					Savemdbasediff(O, R, IY)
					helpSum = helpSum + xc(R, IY)
					helpSumMD = helpSumMD + md(R, IY)
				Next R
				' The floor keeps the share divisions below from dividing by zero.
				helpSum = AMAX(0.001, helpSum)
				helpSumMD = AMAX(0.001, helpSumMD)
				UpdateXSwithDyad(helpSum, IY, xc)
				' The world target is the mean of the export and import totals. With exports of 90
				' and imports of 110, each xc is scaled by 100/90 and each md by 100/110, so world
				' exports equal world imports.
				GLOBXCMD = (helpSum + helpSumMD) / 2
				For R = 1 To NR
					If IFUN = 4 Then
						XS(R,IY) = xc(R, IY) * GLOBXCMD / helpSum
						MS(R, IY) = md(R, IY) * GLOBXCMD / helpSumMD
						SMS(R, IY) = MS(R, IY)
						MovAvgMS(R, IY) = 0.8 * MovAvgMS(R, IY) + 0.2 * MS(R, IY)
						xkav(R, IY) = sxkav(R, IY)
						mkav(R, IY) = smkav(R, IY)
					End If
					RATIOX = XS(R, IY) / zsp(R, IY)
					If (EntrepotEconomy(R) > 200) And (IY >= 4) Then
						'IF SUDS EXPORTING ENTREPOT ECONOMY, ASSUME ALL ZS EXCEEDS REAL ZS AS EXPORT
						RATIOX = XS(R, IY) / (SXS(R, IY) + SMS(R, IY))
						SXS(R, IY) = XS(R, IY)
					ElseIf (XDEBTIRat(R) > 0) And ((IY = 4) Or (IY = 5)) Then 
						If XDEBTRPA(R) / GDP(R) < 0 Then
							If sxkav(R, IY) > 0.08 Then
								RATIOX = Amin(CDbl(RATIOX), sxkav(R, IY) - 0.005)
							End If
						End If
					End If
					' The new export share blends the stored xkav with the observed
					' export-to-production ratio, using the weight xhw.
					sxkav(R, IY) = xkav(R, IY) * xhw + (1 - xhw) * RATIOX
					If gdprext(R) < - 99 Then
						TEMMD = MS(R, IY) / AMAX(CDbl(smoothdbase(R, IY)), 0.0001)
						smkav(R, IY) = mkav(R, IY) * mhw + (1 - mhw) * TEMMD
					Else
						TEMMD = MS(R, IY) / (CS(R, IY) + GS(R, IY) + INVS(R, IY) + ZS(R, IY))
						smkav(R, IY) = TEMMD
					End If
					sxkav(R, IY) = AMAX(0.0001, Amin(sxkav(R, IY), XKAVMAX(R, IY)))
					smkav(R, IY) = AMAX(0.0001, Amin(smkav(R, IY), MKAVMax(R, IY)))
					
					' When debt exceeds GDP, the import share is reduced by 2% per unit of ratio
					' above 1. A ratio of 2 gives a factor of 0.98.
					If (XDEBTRPA(R) / GDP(R)) > 1 Then
						If smkav(R, IY) > 0.2 Then
							RATIO = 1 - 0.02 * ((XDEBTRPA(R) / GDP(R)) - 1)
							smkav(R, IY) = Amin(mkav(R, IY), TEMMD) * RATIO
						End If
					End If
					
					GDPPOTI = XS(R, IY) / GDPPOT(R)
					' The cap relative to potential GDP cuts the share by at most 5% per year.
					If GDPPOTI > XKAVMAXGDP(R, IY) Then sxkav(R, IY) = AMAX(0.95* sxkav(R, IY), sxkav(R, IY) * XKAVMAXGDP(R, IY) / GDPPOTI)
					GDPPOTI = MS(R, IY) / GDPPOT(R)
					If GDPPOTI > MKAVMAXGDP(R, IY) Then smkav(R, IY) = AMAX(0.95* smkav(R, IY), smkav(R, IY) * MKAVMAXGDP(R, IY) / GDPPOTI)
				Next R
			Else
				For R = 1 To NR
                    sszs(R, IY) = szs(R, IY)
					szs(R, IY) = ZS(R, IY)
					SMS(R, IY) = MS(R, IY)
				Next R
			End If
		Next IY
		' The totals include every sector, including those skipped above, whose XS and MS are
		' taken as they stand.
		For R = 1 To NR
			DeclareVars.X(R) = 0 
			DeclareVars.M(R) = 0
			For IY As Integer = 1 To NSec
				DeclareVars.X(R) = DeclareVars.X(R) + XS(R, IY)
				DeclareVars.M(R) = DeclareVars.M(R) + MS(R, IY)
			Next IY
		Next R
		For R = 1 To NR
			VADDTotal = 0
			CDMDTot = 0
			For IY As Integer = 4 To NSec
				H = CS(R, IY) + GS(R, IY) + INVS(R, IY) + zsp(R, IY)
				VADDTotal = VADDTotal + VADD(R, IY)
				CDMDTot = CDMDTot + MS(R, IY)
			Next IY
            ' The import ratio covers sectors 4 and up only: imports divided by value added.
            SImportr(R) = CDMDTot / VADDTotal
		Next R
		For R = 1 To NR
			SToti = 0
			SBaseTot = 0
			SCTOT = 0
			HHTotBase = 0
			ExcessSt(R) = 0
			For IY As Integer = 1 To NSec
				SToti = SToti + StBase(R, IY)
				If (IY > 2) OrElse ((IY = 1) AndAlso (Agon < 0.9)) OrElse ((IY = 2) AndAlso (enon < 0.9)) Then
					DIAGST = CS(R, IY) + INVS(R, IY) + GS(R, IY) + XS(R, IY)
					' The stock equals last stock plus production plus imports minus domestic uses
					' and exports. It is then bounded to ±10000.
					ST(R, IY) = SST(R, IY) + PFD(R, IY) + MS(R, IY) - DIAGST
					ST(R, IY) = AMAX(- 10000, Amin(ST(R, IY), 10000))
					' B1 is the gap from the target stock. C1 is the yearly change, amplified by
					' igdprcor when the last stock was below target.
					B1 = ST(R, IY) - StBase(R, IY) * dstl 
					If SST(R, IY) < StBase(R, IY) * dstl Then C1 = ST(R, IY) - SST(R, IY) * (1 + igdprcor(R)) Else C1 = ST(R, IY) - SST(R, IY)
					ADJSTR(StBase(R, IY), B1, C1, elprst1, elprst2, RATIO)

					PRI(R, IY) = spri(R, IY) * RATIO
					' This pulls prices slightly toward 1: 2 becomes 1.98 and 0.5 becomes 0.51.
					PRI(R, IY) = 0.98 * PRI(R, IY) + 0.02
					PRI(R, IY) = AMAX(0.01, Amin(PRI(R, IY), 100))
					GDPIBase = GDPIBase + PRI(R, IY) * zsp(R, IY)
					HHTotBase = HHTotBase + zsp(R, IY)
					spri(R, IY) = PRI(R, IY)
					If IFUN = 4 Then
						SSTS(R, IY) = SST(R, IY)
					End If
					SST(R, IY) = ST(R, IY)
				End If
				' ExcessSt sums over all sectors, including skipped ones, using their stored ST.
				ExcessSt(R) = ExcessSt(R) + ST(R, IY) - StBase(R, IY) * dstl 
				SCTOT = SCTOT + ST(R, IY)
				SBaseTot = SBaseTot + StBase(R, IY) * dstl 
			Next IY
            If IFUN = 4 Then
                SStRatio(R) = StRatio(R)
            End If
			StRatio(R) = SCTOT / SToti
			' The rate rises by twice the relative stock shortfall, averages with last year's
			' rate, and is bounded to between 0.01 and 4 × INTRI.
			t = INTRI(R) + (2 * (SBaseTot - SCTOT) / SBaseTot)
			INTR(R) = (t + SIntr(R)) / 2
			INTR(R) = Amin(INTRI(R) * 4, AMAX(0.01, INTR(R)))
			' A rise is limited to 20% of the headroom. For example, with INTRI 0.05, stocks 90
			' against a target of 100, and SIntr 0.05: t is 0.25 and INTR is 0.15, but the rise is
			' capped at 0.03, giving 0.08.
			If INTR(R) > (SIntr(R)) Then
				AAA = INTR(R) - SIntr(R)
				BBB = INTRI(R) * 4 - SIntr(R)
				AAA = Amin(AAA, 0.2 * (BBB))
				INTR(R) = Amin(INTR(R), SIntr(R) + AAA)
			End If
			B = 0
			C = 0

			For IY As Integer = 1 To NSec
				B = B + INVS(R, IY)
	
				DIAGSTS = CS(R, IY) + INVS(R, IY) + GS(R, IY) + XS(R, IY)
				C = C + PFD(R, IY) + MS(R, IY) - DIAGSTS
			Next IY
			' Investment is IGCF plus the summed stock change over all sectors.
			I(R) = IGCF(R) + C
            If ifsexomodelid > 0 Then
                Dim mvarname = "I"
                Dim mregion = ""
                Dim msecname = ""
                Dim myear As String = FirstYear + IY - 1
                Dim mcontext = context
                Dim moverrideExogenous As Boolean = False
                Dim mexovalue As Single = 0.0
                Dim mUnit As Integer = -5
                ReplaceVarWithExogenousForecastxReg(mvarname, mregion, msecname, myear, R, mcontext, moverrideExogenous, mexovalue, mUnit)
            End If
            SI(R) = I(R)
		Next R
		'---- OK - CREATE ALTERNATIVE ACTIMILEXPIMP AND COMPARE WITH GDS TOT -----------------------------------------------------------------
		SSALL = 0
		ACTIMILEXP = 0
		For R = 1 To NR
			'Mil Expense is % GDP
			MARMS(R) = Amin((GDP(R) * iMARMSTOGDP(R) + marmsadd(R)) * marmsm(R), sgds(R, 1) * armsimmaxpctmilexp(R))
			XARMS(R) = (GDP(R) * iXARMSTOGDP(R) + xarmsadd(R)) * xarmsm(R)
			SSALL = SSALL + XARMS(R)
			ACTIMILEXP = ACTIMILEXP + MARMS(R)
		Next R
		For R = 1 To NR
			' World arms exports are rescaled to match imports. With imports of 50 and exports of
			' 40, each export is multiplied by 1.25.
			XARMS(R) = XARMS(R) * ACTIMILEXP / SSALL
		Next R
		ifsECOAllYears(context, IFUN)
	End Sub

	''' <summary>
	''' Saves end-of-year values into the S arrays for the next year and builds the bounded energy
	''' price term.
	''' </summary>
	Public Sub ifsECO6AllbutFirstYear(ByVal context As IForecastContext)
		Dim j As Integer
		' When IY is 2, swep and WEPMOV are seeded from WEP, so both terms start at zero.
		If IY = 2 Then swep = WEP
		senpriceterm1 = (WEP - swep)/ AMAX(1, swep) * mfpenpri / 3
		If IY = 2 Then WEPMOV = WEP
		' For example, swep 100, WEP 110 and mfpenpri 0.3 give term1 0.01. With WEPMOV 100, term2
		' is 0.0006. The moving average updates only after it has been used.
		senpriceterm2 = ((WEP - WEPMOV) / AMAX(1, WEPMOV)) * (mfpenpri / 2 / 25)
		senpriceterm = senpriceterm1 + senpriceterm2
		WEPMOV = 0.9 * WEPMOV + 0.1 * WEP
		senpriceterm = AMAX(- 0.05, Amin(0.05, senpriceterm))
		swep = WEP
		' Copying NR + 1 elements covers index 0 through NR.
		Array.Copy(HLSTUNTWORK, SHLSTUNT, NR + 1)

		 Array.Copy(ECONFREE, SEconFree, NR + 1)
		 
		 Array.Copy(FREEDOM, SFreedom, NR + 1)

		 Array.Copy(GOVEFFECT, SGoveffect, NR + 1)
		 Array.Copy(GOVCORRUPT, sgovcorrupt, NR + 1)
		 Array.Copy(GOVBUSCOST, sgovbuscost, NR + 1)
		 Array.Copy(GOVBUSREGIND, sgovbusregind, NR + 1)
		 Array.Copy(RANDDEXP, SRANDDEXP, NR + 1)
		 Array.Copy(DEMOCPOLITY, secodemocpolity, NR + 1)
		 Array.Copy(GEM, secogem, NR + 1)

		 Array.Copy(YTHBULGE, secoythbulge, NR + 1)
		
		 Array.Copy(ENX, secoenx, NR + 1)
		 Array.Copy(ENPRI, secoenpri, NR + 1)

		For R = 1 To NR
			SLIFEXP(R) = LIFEXPNS(R, 3)
			' The slow value can rise by at most 2 per year but falls immediately.
			SLIFEXPSlow(R) = Amin(SLIFEXP(R), SLIFEXPSlow(R) + 2)
			SumHLYLDWork(R) = 0.0
			For j = 1 To Ntypes / 2
				SumHLYLDWork(R) = SumHLYLDWork(R) + System.Math.Round(HLYLDWORK(R, j, 3), 5)
			Next j
			SSumHLYLDWork(R) = SumHLYLDWork(R)
			'MORE CHANGES HERE DUE TO HLS PARAMETER -----------------------------------------------
			Dim LabSupSkillRCalc As Double = LABSUPSkilledRI(R) + (EDYRSAG15(R, 3) - EDYRSAG15I(R)) / AMAX(0.1, (16 - EDYRSAG15I(R))) * AMAX(0.0, (0.6 - LABSUPSkilledRI(R))) * 0.5
            ' The skilled share adds half the gap to 0.6, scaled by schooling gained relative to
            ' room up to 16 years. For example, base 0.3, initial 8 years and current 10 give
            ' 0.3375.
            LABSUP(R, 2) = LAB(R) * LabSupSkillRCalc
			LABSUP(R, 1) = LAB(R) - LABSUP(R, 2)
			LABSUP(R, 3) = LAB(R)
			labsups(R) = LABSUP(R, 1)
			sEDSECLOWRVOCTot(R) = EDSECLOWRVOC(R, 3)
			sEDSECUPPRVOCTot(R) = EDSECUPPRVOC(R, 3)
			' The graduation rate is a percentage, so it is divided by 100.
			sEdTerGrSciEn(R) = EDTERGRSCIEN(R) * EDTERGRATE(R, 3) / 100
			sEdQualAg15(R) = EDQUALAG15(R, 3)
			sedyrsag15(R) = EDYRSAG15(R, 3)
			snumnwp(R) = NUMNWP(R)
			For j = 1 To NGovExp
				sgds(R, j) = GDS(R, j)
			Next
			sgovhhtrn(R) = GOVHHTRN(R)
			sfirmtaxr(R) = firmTAXR(R)
		Next R
		SWEPBYear = WEPBYEAR
    End Sub

    ''' <summary>
    ''' Saves security, climate and war values, then updates the conflict term, a security moving
    ''' average and the agricultural flow ratio before calling IFsCyb.
    ''' </summary>
    Public Sub ifsECO7AllbutFirstYear(ByVal context As IForecastContext)
		
		 Array.Copy(GOVINDSECUR, SGOVINDSECUR, NR + 1)
		 Array.Copy(CLIMECONIMP, SClimEconImp, NR + 1)
		 Array.Copy(SFINTLWARALL, ssfintlwarall, NR + 1)
		 Array.Copy(SFCIVILWARUCDP, sSFCIVILWARUCDP, NR + 1)
		For R = 1 To NR
			' The conflict term grows as security falls and is zero at full security.
			MFPSCCONFL(R) = (1 - GOVINDSECUR(R)) * mfpconflict
			GOVINDSECURMa(R) = GOVINDSECURMa(R) * 0.9 + GOVINDSECUR(R) * 0.1
			' All agricultural demands are measured relative to FDEM for sector 1.
			AgINTSFlows(R) = (FDEM(R,1)+FEDDEM(R,1)+FMDEM(R,1)+INDEM(R,1))/FDEM(R,1)
		Next R
		IFsCyb(sgdpr1, iCostChangeFac, sICTCYBBENTOTCUM, sICTCYBRISKTOTCUM, GDPICyb, ICTGrowthCumCompound, ICTSurplusCumCompound, ICTIndexB4Mul, iLCybCrimeEspF, TechLeadRegion, context)
	End Sub

    ''' <summary>
    ''' b is output per person, using the larger of GDPI and GDPPOT.
    ''' </summary>
    Private Sub ifsEcoPPP(ByVal R As Integer, ByVal FunctionRatioPPP() As Single, ByVal context As IForecastContext)
        Dim NOW, b, RATIO As Single
        ' POWER FUNCTION
        b = AMAX(GDPI(R), GDPPOT(R)) / AMAX(0.001, POP(R))
        RATIO = 0
        
        If context.HistoricMode Then
            RATIO = b * GDPPCIP(R) / GDPPCI(R)
        Else
            ' In a forecast the table supplies RATIO from b. Above the GDPPC threshold RATIO
            ' equals b, so NOW is 1.
            XYTABL("GDP/Capita Versus GDP/Capita at Purchasing Power Parity (2000) Power Function", b, RATIO, context)
            If GDPPC(R) > 30.617 Then RATIO = b
        End If
         
        NOW = RATIO / b
        ' mj scales NOW only in forecast mode.
        Dim mj As Single = ConvergeOverTime(FunctionRatioPPP(R), 1.0F, 100)
        If context.HistoricMode = True Then
            PPPCONV(R) = NOW
        Else
            PPPCONV(R) = mj * NOW
        End If
        ' While the previous factor exceeds 1, the yearly change is capped at 5% of the excess.
        ' For example, a previous factor of 1.6 and a new one of 1.2 give 1.57.
        If SPPPCONV(R) > 1.0 Then
            Dim mcap As Single = (SPPPCONV(R) - 1.0) * 0.05
            PPPCONV(R) = SPPPCONV(R) - AMAX(Amin(SPPPCONV(R) - PPPCONV(R), mcap), -1.0 * mcap)
        End If
        SPPPCONV(R) = PPPCONV(R)

    End Sub
	
End Module
