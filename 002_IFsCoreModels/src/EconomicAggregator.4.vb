Imports IFs.Data

Partial Public Module Economy

    Partial Public Class EconomicAggregator
        Inherits GdpWeightedAverageAggregator

        'This input-output data adjuster already exists in Excel.  However, some of
        ''its data load files must be revised as part of a revision of the IFs handling of
        ''Energy and Electricity.

        Private Sub InputOutputDataAdjuster(cntx As IRebuildFacade)
            Dim i As Integer

            ' Per country: balance manufacturing and services demand against value-added prices,
            ' tune EnMul until energy demand matches CZS(2), and cap the coefficients into AxMat.
            ' Then save them and rebuild value added, output and household consumption from AxMat.
            Dim AxMat As New Dictionary(Of String, Single?(,))
            AMatCountry = New Dictionary(Of String, Single?(,))
            Dim AMATTotCountry As New Dictionary(Of String, Single?)
            Dim ZSVec() As Single?
            Dim VAXPROD() As Single?
            Dim gtemp(,) As Single?
            Dim trtemp() As Single?
            Dim INPUTVEC() As Single?


            For Each country In cntx.Regionalization.Keys
                ' VB array bounds are upper bounds, so each array is (NSec+1) by (NSec+1); index 0
                ' is never used and all loops run 1..NSec. EnMul and IOMatMul are added to, not
                ' replaced, so they must not already hold these keys.
                AxMat.Add(country, New Single?(cntx.NSec, cntx.NSec) {})
                AMatCountry.Add(country, New Single?(cntx.NSec, cntx.NSec) {})
                EnMul.Add(country, Nothing)
                AMATTotCountry.Add(country, Nothing) 'Notes the total energy dependence value in an A Matrix
                IOMatMul.Add(country, New Single?(cntx.NSec) {})
            Next

            ' trtemp and INPUTVEC are sized by NR but indexed by sector 1..NSec below, so NR must
            ' be at least NSec.
            ReDim iotab(cntx.NSec, cntx.NSec, cntx.NIOMatrices)
            ReDim ZSVec(cntx.NSec)
            ReDim VAXPROD(cntx.NSec)
            ReDim gtemp(cntx.NSec, cntx.NSec)
            ReDim trtemp(NR)
            ReDim INPUTVEC(NR)

            Using ifs1 As New IFs2Context
                Using ifsContext As New IFsContext
                    Dim ioMats As IEnumerable(Of IOMatCalc)
                    Dim thrhlds As IEnumerable(Of IOThrhld)
                    If (cntx.HistoricMode) Then
                        ioMats = ifs1.IOMatricesCalcHist
                        thrhlds = ifsContext.IOThresholdsHist
                    Else
                        ioMats = ifs1.IOMatricesCalc
                        thrhlds = ifsContext.IOThresholds
                    End If

                    'Read in the input-output matrices...
                    For YEARN = 1 To cntx.NIOMatrices
                        For row = 1 To cntx.NSec
                            ' Single throws unless exactly one row exists for each matrix
                            ' 1..NIOMatrices and row sector 1..NSec.
                            Dim iomat As IOMatCalc = (From aFile In ioMats Where aFile.Matrix = YEARN And aFile.RowSector = row).Single
                            Me.iotab(row, 1, YEARN) = iomat.AGSector
                            Me.iotab(row, 2, YEARN) = iomat.PESector
                            Me.iotab(row, 3, YEARN) = iomat.RMSector
                            Me.iotab(row, 4, YEARN) = iomat.MNSector
                            Me.iotab(row, 5, YEARN) = iomat.SRSector
                            Me.iotab(row, 6, YEARN) = iomat.ICSector
                        Next
                    Next

                    ' Thresholds go into IOThresh from index 1 in the order the table enumerates
                    ' them.
                    Dim index As Integer = 1
                    For Each th In thrhlds
                        Me.IOThresh(index) = th.Threshold
                        index += 1
                    Next

                    Dim ifsIOImport As IEnumerable(Of GTAPIOAgg)
                    If (cntx.HistoricMode) Then
                        ifsIOImport = ifs1.IFsIOCoefCalcCountryHist
                    Else
                        ifsIOImport = ifs1.IFsIOCoefCalcCountry
                    End If

                    For Each ctry In ifsIOImport
                        For i = 1 To cntx.NSec
                            For j = 1 To cntx.NSec
                                ' The key only matches for i and j in 1..6, so with NSec above 6
                                ' the other cells keep their default Nothing. A row whose Country
                                ' is not a Regionalization key throws KeyNotFoundException.
                                Select Case "Ints" & i.ToString.Trim & j.ToString.Trim
                                    Case "Ints11"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints11)
                                    Case "Ints12"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints12)
                                    Case "Ints13"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints13)
                                    Case "Ints14"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints14)
                                    Case "Ints15"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints15)
                                    Case "Ints16"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints16)
                                    Case "Ints21"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints21)
                                    Case "Ints22"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints22)
                                    Case "Ints23"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints23)
                                    Case "Ints24"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints24)
                                    Case "Ints25"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints25)
                                    Case "Ints26"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints26)
                                    Case "Ints31"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints31)
                                    Case "Ints32"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints32)
                                    Case "Ints33"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints33)
                                    Case "Ints34"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints34)
                                    Case "Ints35"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints35)
                                    Case "Ints36"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints36)
                                    Case "Ints41"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints41)
                                    Case "Ints42"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints42)
                                    Case "Ints43"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints43)
                                    Case "Ints44"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints44)
                                    Case "Ints45"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints45)
                                    Case "Ints46"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints46)
                                    Case "Ints51"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints51)
                                    Case "Ints52"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints52)
                                    Case "Ints53"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints53)
                                    Case "Ints54"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints54)
                                    Case "Ints55"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints55)
                                    Case "Ints56"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints56)
                                    Case "Ints61"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints61)
                                    Case "Ints62"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints62)
                                    Case "Ints63"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints63)
                                    Case "Ints64"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints64)
                                    Case "Ints65"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints65)
                                    Case "Ints66"
                                        AMatCountry(ctry.Country)(i, j) = CSng(ctry.Ints66)
                                End Select
                            Next
                        Next
                    Next
                End Using
            End Using

            '************* At this point we have both the IO Mats (from the database) and
            ''the A Mats (either from regionalization, a user choice from the database
            ''or the default A Mats filled in by the following code
            ''These values are set by DefEn

            Dim message As String
            Dim VAXFV As Single?
            Dim VAXPROD1 As Single?
            Dim VAXTOT As Single?
            Dim VAXL As Single?
            Dim CHANGEMUL As Single?
            Dim CMin As Single?
            Dim PrevCMin As Single?
            Dim DIRECTION As Integer
            Dim VAXDEN As Single?
            Dim KOUNTER As Integer
            Dim TotVA As Single?
            Dim ENDUSEDEMAND As Single?
            Dim SumVA As Single?
            Dim VAXTOT2 As Single?


            For Each thisC In cntx.Regionalization.Keys
                'DefEn puts these values to default values.  By this point the default values
                ''have been changed to their user defined values thru a choice from the database
                ''data for the year in this run.
                CCGDP.Add(thisC, New Single?(0))

                For i = 1 To cntx.NSec()
                    ' PFD = consumption + government + investment + exports - imports, e.g. 50 +
                    ' 10 + 15 + 20 - 30 = 65.
                    CPFD(thisC)(i) = _
                    CCS(thisC)(i) + CGS(thisC)(i) + CINVS(thisC)(i) + CXS(thisC)(i) - CMS(thisC)(i)
                    CCGDP(thisC) = CCGDP(thisC) + CPFD(thisC)(i)
                    'The following section accomodates the fact that changes in IO Coefficients
                    ''can cause an overall increase or decrease in the shares of PFD.  This
                    ''reductant code allows the PFD to either grow or inflate to account for
                    ''this change.  It also gives the analyst the ability to force an increase
                    ''or decrease in PFD if desired.  The same analytic ability (or capability
                    ''is included in DefEn.  In this case in DEFEN the numbers supplied reflect
                    ''the base year...in FSEconomyHouse it probably makes the most sense to reflect
                    ''values for the last year with a path for the year in question.
                    If (CPFD(thisC)(i) < 0) And (i = 6) Then
                        ' CCGDP has already added the negative sector 6 value, so the 2%
                        ' replacement (CGDP 500 gives 10) does not change CCGDP.
                        CPFD(thisC)(i) = CSng(CGDP(thisC) * 0.02)
                    End If
                Next
                ' EnMul and IOMatMul start at 1 for every country. The energy loop below only
                ' scales EnMul multiplicatively from there.
                EnMul(thisC) = 1.0
                For i = 1 To cntx.NSec()
                    IOMatMul(thisC)(i) = 1.0
                Next

                ' CZS is read only after an EInvert call, here and after every change to CPFD or
                ' EnMul below.
                EInvert(thisC, cntx)
                'ZS What is the total demand for goods, services and raw materials imports of each type?
                For i = 1 To cntx.NSec()
                    ZSVec(i) = CZS(thisC)(i)
                Next i

                VAXFV = (ZSVec(4) + ZSVec(5))

                If (VAXFV <= 0) Then
                    If (cntx.DevelopmentMode) Then
                        message = "The Manuf and Service Data for " + thisC + " are very faulty.  ZSManSerfromPFD ="
                        message = message + VAXFV.ToString() + "  See DataEcon to correct."
                        Debug.Print(message)
                    End If
                End If

                'Derive domestic price for manufacturing and services
                VAXPROD1 = (ZSVec(4) / Amax(0.0001, VAXFV))

                'Now derive domestic price of non-manuf and non-service commodities
                'and store it in an array (VAxPrice (i)
                For column = 1 To cntx.NSec()
                    VAXTOT = 0
                    For row = 1 To cntx.NSec()
                        VAXTOT = VAXTOT + AMatCountry(thisC)(row, column)
                    Next row
                    ' Capping the column sum at 0.95 keeps 1 - VAXTOT at least 0.05, so the
                    ' gross-up is at most 20 times: value added 10 with column sum 0.6 gives 25.
                    VAXTOT = Amin(0.95, VAXTOT)
                    VAXPROD(column) = ValAdd(thisC)(column) / (1 - VAXTOT)
                Next column


                'Now derive domestic market price ... composite consumer good price index =VAXL
                'This could have been done more simply to require fewer lines but was done
                'in three steps to maintain parallelity with the same economic demand
                'account in other portions of this program.
                '***************************************************************************************
                VAXL = (VAXPROD(4) + VAXPROD(5))
                ' CHANGEMUL is the value-added manufacturing share that the loop steers the output
                ' share VAXPROD1 toward. CMin is the gap.
                CHANGEMUL = (VAXPROD(4) / VAXL)
                CMin = (CHANGEMUL - VAXPROD1)
                PrevCMin = CMin
                ' Up to 1000 steps, ending when the gap is under 0.02 or stops shrinking.
                For KOUNTER = 1 To 1000
                    If (Math.Abs(CMin.Value) < 0.02) Then Exit For
                    DIRECTION = 1
                    ' A positive gap means manufacturing's output share is below CHANGEMUL, so
                    ' demand moves from services (5) to manufacturing (4).
                    If (CMin < 0) Then DIRECTION = -1
                    VAXDEN = Amin(CCS(thisC)(4), CCS(thisC)(5))

                    'Calculate the current derived price manufactured goods relative to GDP deflator =CPrByGDPIndx(thisC)(4)

                    CCS(thisC)(4) = Amax(0.99 * CCS(thisC)(4), CCS(thisC)(4) + (0.01 * DIRECTION) * VAXDEN)
                    ' Household demand moves by 1% of the smaller of the two values per step: 200
                    ' and 300 with DIRECTION 1 give 202 and 298. The 0.99 floor limits any single
                    ' cut to 1% of the current value.
                    CCS(thisC)(5) = Amax(0.99 * CCS(thisC)(5), CCS(thisC)(5) - (0.01 * DIRECTION) * VAXDEN)

                    'Calculate the current derived price services 
                    'relative to GDP deflator =CPrByGDPIndx(thisC)(5)

                    VAXDEN = Amin(CGS(thisC)(4), CGS(thisC)(5))
                    ' Government demand here, and investment below, move at half the household
                    ' rate, 0.5% of the smaller value.
                    CGS(thisC)(4) = Amax(0.99 * CGS(thisC)(4), CGS(thisC)(4) + (0.005 * DIRECTION) * VAXDEN)
                    CGS(thisC)(5) = Amax(0.99! * CGS(thisC)(5), CGS(thisC)(5) - (0.005! * DIRECTION) * VAXDEN)
                    'Calculate the current derived price servicesSec
                    'relative to GDP deflator =CPrByGDPIndx(thisC)(5)
                    VAXDEN = Amin(CINVS(thisC)(4), CINVS(thisC)(5))
                    CINVS(thisC)(4) = Amax(0.99! * CINVS(thisC)(4), CINVS(thisC)(4) + (0.005! * DIRECTION) * VAXDEN)
                    CINVS(thisC)(5) = Amax(0.99! * CINVS(thisC)(5), CINVS(thisC)(5) - (0.005! * DIRECTION) * VAXDEN)

                    ' Only sectors 4 and 5 change in the loop, so only their PFD is recomputed
                    ' before EInvert.
                    CPFD(thisC)(4) = CCS(thisC)(4) + CGS(thisC)(4) + CINVS(thisC)(4) + CXS(thisC)(4) - CMS(thisC)(4)
                    CPFD(thisC)(5) = CCS(thisC)(5) + CGS(thisC)(5) + CINVS(thisC)(5) + CXS(thisC)(5) - CMS(thisC)(5)
                    EInvert(thisC, cntx)

                    For coun = 1 To cntx.NSec()
                        'ZS What is the total demand for goods, services and raw materials imports of each type?
                        ZSVec(coun) = CZS(thisC)(coun)
                    Next
                    VAXFV = (ZSVec(4) + ZSVec(5))
                    'Derive domestic price for manufacturing and services
                    VAXPROD1 = (ZSVec(4) / VAXFV)
                    'Check the components of the derived gdp deflator to be certain it is accurate
                    '***************************************************************************************
                    'This could have been done more simply to require fewer lines but was done
                    'in three steps to maintain parallelity with the same economic demand
                    'account in other portions of this program.
                    CMin = (CHANGEMUL - VAXPROD1)
                    ' Stops when |CMin| moved by less than 0.0005 since the last step, so a
                    ' stalled search ends before 1000 steps even when the gap is still 0.02 or
                    ' more.
                    If ((Math.Abs(CMin.Value) - Math.Abs(PrevCMin.Value) < 0.0005) And (Math.Abs(PrevCMin.Value) - Math.Abs(CMin.Value) < 0.0005)) Then Exit For
                    PrevCMin = CMin
                Next KOUNTER

                ' Sums six sectors regardless of NSec, scaling each CENP value by WorldEP before
                ' the comparison with CZS(2).
                Dim PFDALL As Single? = 0 'A sum of all the manufactured, services etc. PFD and gov expenditure
                For i = 1 To 6
                    PFDALL = PFDALL + CENP(thisC)(i) * WorldEP
                Next
                ' tEM is energy final demand plus energy imports minus exports. It is the
                ' denominator of the energy-dependence ratio further down.
                Dim tEM As Single? = PFDALL + CMS(thisC)(2) - CXS(thisC)(2)

                Dim limit As Integer = 1
                ' Up to 2000 steps. Each step moves EnMul by at most 0.5%, because the square root
                ' of dim9 is clamped to 0.995..1.005: dim9 = 1.21 gives 1.1, clamped to 1.005.
                ' Hitting the cap raises no message here.
                Do While limit <= 2000
                    Dim dim9 As Double? = PFDALL / (Amax(0.0001, CZS(thisC)(2)))
                    'The following uses the ratio of energy spending to electricity spending
                    ''to check energy spending changes.
                    If ((dim9 < 1.01) And (dim9 > 0.99)) Then Exit Do

                    '*** MULTIPLY ENERGY MULTIPlIER by Sq. Root (Last Year's MULTIPLIER)
                    '*** This could be changed later so that it varies with degree of
                    ''non-correspondence.

                    EnMul(thisC) = CSng(EnMul(thisC) * Amax(0.995!, Amin(1.005!, dim9 ^ 0.5)))

                    ' The next dim9 is read from CZS after this call, so EInvert must follow every
                    ' EnMul change.
                    EInvert(thisC, cntx)

                    limit += 1
                Loop

                'STOPGAP HACK until such time as we get the internal transfers fixed.
                Dim EnPFD2009 As Double?
                ' The loop exits with this same ratio inside 0.99..1.01, and EnPFDbyElec is at
                ' most 0.25, so the check below reports only countries whose loop hit the
                ' 2000-step cap.
                EnPFD2009 = PFDALL / (Amax(0.0001, CZS(thisC)(2)))

                Dim EnPFDbyElec As Single? = 0.25
                If (thisC = "Panama") Then EnPFDbyElec = 0.1
                If (thisC = sEnergyNoProductionCountry) Then EnPFDbyElec = 0
                Dim EnPFD2009Ratio As Single? = PFDALL / WorldEP
                Dim CgdpPc2009 As Single? = CGDPPCP(thisC) 'GDP per capita in 2009
                ' Later assignments win: a country below 0.1% of WorldEP with GDP per capita above
                ' 30 gets 0.03 even if it is Panama or the no-production country.
                If (EnPFD2009Ratio < 0.001 And CgdpPc2009 > 30) Then
                    EnPFDbyElec = 0.03
                End If

                'Make sure the energy data are not unrepresentative
                If (((EnPFD2009 > 5) Or (EnPFD2009 < EnPFDbyElec)) And cntx.DevelopmentMode) Then
                    message = "The Economic and energy data for " + thisC + " are not very consistent:" + EnPFD2009.ToString
                    message = message + "  Model performance may be poor."
                    Debug.Print(message)
                End If


                'Now set the This C relationship of the iomat to the A mat
                For i = 1 To cntx.NSec()
                    For j = 1 To cntx.NSec()
                        ' Only column 2 is scaled by EnMul. Every cell is then capped at 0.5,
                        ' whatever the scaling.
                        If (j = 2) Then
                            'The energy sector has already been converted to an A Matrix by the regionalizer
                            AxMat(thisC)(i, j) = AMatCountry(thisC)(i, j) * EnMul(thisC)
                        Else
                            AxMat(thisC)(i, j) = AMatCountry(thisC)(i, j)
                        End If
                        'There is a reductant proscription on excessively high contribution
                        ''to the purchasing of and of the thisC sector commodities (or services)
                        ''by any other given sector.  If a commodity receives more than 50%
                        ''of its purchases from any one other sector then that linkage
                        ''must be reduced.
                        AxMat(thisC)(i, j) = Amin(0.5, AxMat(thisC)(i, j))
                    Next
                Next

                'Next make certain that the column contributions by
                'any other sector to any other sector is less than 0.95.
                'This benchmark should be later made to vary with the
                ''ratio of value added content to chsold commodity as
                'does GDP.  This benchmark (<= 0.9) is somewhat arbitrary and should be fine tuned
                'The largest contribution should also be limited to something less than total
                ''of all contributions.
                Dim dColSum As Single? = 0
                For i = 1 To cntx.NSec()
                    dColSum = 0
                    For row = 1 To cntx.NSec()
                        dColSum += AxMat(thisC)(row, i)
                    Next
                    If (dColSum > 0.95) Then
                        For row = 1 To cntx.NSec()
                            'Here we multiply each contribution of each column by
                            'the maximum allowed aggregate column sum.
                            AxMat(thisC)(row, i) = CSng(AxMat(thisC)(row, i) * 0.95 / dColSum)
                        Next
                    End If
                Next

                'Now limit row sums
                'There is also a reductant proscription on the use of any commodity by
                ''any other particular sector.  About 30% is the maximum share
                Dim dRowSum As Single? = 0
                For row = 1 To cntx.NSec()
                    dRowSum = 0
                    For i = 1 To cntx.NSec()
                        dRowSum += AxMat(thisC)(row, i)  'Adds each row
                    Next
                    If (dRowSum > 0.95) Then
                        For i = 1 To cntx.NSec()
                            'Here we multiply each contribution of each row by
                            'the maximum allowed aggregate row sum.
                            AxMat(thisC)(row, i) = CSng(AxMat(thisC)(row, i) * 0.95 / dRowSum)
                        Next
                    End If

                Next

                'Now that the A Matrix has been reconciled and modified, this section
                'sets the interindustry purchases of energy
                AMATTotCountry(thisC) = 0
                ' Sums row 2 across columns: the energy input to each sector, CZS(j) times its
                ' energy coefficient.
                For index1 = 1 To cntx.NSec()
                    For row = 1 To cntx.NSec()
                        If (row = 2) Then
                            gtemp(row, index1) = CZS(thisC)(index1) * AxMat(thisC)(row, index1)
                            AMATTotCountry(thisC) = AMATTotCountry(thisC) + gtemp(row, index1)
                        End If
                    Next
                Next

                ' Intermediate energy purchases relative to tEM. A ratio above 6 is printed only
                ' when both DevelopmentMode and HistoricMode are set.
                AMATTotCountry(thisC) = AMATTotCountry(thisC) / tEM
                If ((AMATTotCountry(thisC) > 6) And cntx.DevelopmentMode) Then
                    message = "The energy data load for " + thisC + " is faulty. EnDemInrR = " + AMATTotCountry(thisC).ToString
                    message = message + "  -- the model performance may be poor."
                    If ((AMATTotCountry(thisC) > 20) And cntx.HistoricMode) Then
                        Debug.Print(message)
                    ElseIf (cntx.HistoricMode) Then
                        Debug.Print(message)
                    End If
                End If

            Next thisC
            'Raw Materials Demand (by countryZSC annually represents the purchasing and use
            'of raw materials by commodity sector
            Using db2 = New IFs2Context
                ' Only the table for the current mode is cleared and rewritten, with one Flush
                ' after all countries.
                If (cntx.HistoricMode) Then
                    db2.Clear(GetType(IFsIOCoefCalcCountryEnAdjHist))
                    For Each country In cntx.Regionalization.Keys
                        SaveIntsCtryValsToIFsDb(country, FIPSCodes(country), cntx, db2.IFsIOCoefCalcCountryEnAdjHist, AxMat)
                    Next
                    db2.Flush()
                Else
                    db2.Clear(GetType(IFsIOCoefCalcCountryEnAdj))
                    For Each country In cntx.Regionalization.Keys
                        SaveIntsCtryValsToIFsDb(country, FIPSCodes(country), cntx, db2.IFsIOCoefCalcCountryEnAdj, AxMat)
                    Next
                    db2.Flush()
                End If
            End Using

            ' Element-wise copy, so AMatCountry keeps its own arrays, now holding the capped
            ' coefficients.
            For Each country In cntx.Regionalization.Keys
                For i = 1 To cntx.NSec()
                    For j = 1 To cntx.NSec()
                        AMatCountry(country)(i, j) = AxMat(country)(i, j)
                    Next
                Next
            Next

            For Each thisC In cntx.Regionalization.Keys
                TotVA = 0
                'Calculate the total values of value added by commodity or value added by sector
                For i = 1 To cntx.NSec()
                    ' Value added is output minus intermediate inputs: CZS 100 with column sum 0.4
                    ' gives 60.
                    CVADD(thisC)(i) = CZS(thisC)(i)
                    For row = 1 To cntx.NSec()
                        gtemp(row, i) = CZS(thisC)(i) * AxMat(thisC)(row, i)
                        CVADD(thisC)(i) = CVADD(thisC)(i) - gtemp(row, i)
                    Next
                    TotVA = TotVA + CVADD(thisC)(i)
                Next i

                For index1 = 1 To cntx.NSec()
                    ' Scales value added so the sectors sum to CCGDP: CCGDP 500 over TotVA 400
                    ' scales each by 1.25. The 0.001 floor guards a zero or negative total.
                    CVADD(thisC)(index1) = CVADD(thisC)(index1) * CCGDP(thisC) / Amax(0.001, TotVA)
                    ValAdd(thisC)(index1) = CVADD(thisC)(index1)
                Next index1
                EInvert(thisC, cntx)

                'ZS What is the total demand for goods, services and raw materials imports of each type?
                For index2 = 1 To cntx.NSec()
                    ZSVec(index2) = CZS(thisC)(index2)
                Next index2

                VAXFV = (ZSVec(4) + ZSVec(5))

                If (VAXFV <= 0) Then
                    If (cntx.DevelopmentMode) Then
                        message = "The Manuf and Service Data for " + thisC + " are very faulty.  ZSManSerfromPFD ="
                        message = message + VAXFV.ToString + "  See DataEcon to correct."
                        Debug.Print(message)
                    End If
                End If

                'Derive domestic price for manufacturing and services
                VAXPROD1 = (ZSVec(4) / Amax(0.0001, VAXFV))

                'Now derive domestic price of non-manuf and non-service commodities
                'and store it in an array (VAxPrice (i)
                For column = 1 To cntx.NSec()
                    VAXTOT = 0
                    For row = 1 To cntx.NSec()
                        VAXTOT = VAXTOT + AxMat(thisC)(row, column)
                    Next
                    VAXTOT = Amin(0.95, VAXTOT)
                    VAXPROD(column) = (ValAdd(thisC)(column) / (1 - VAXTOT))
                Next

                'Now derive domestic market price ... composite consumer good price index =VAXL
                'This could have been done more simply to require fewer lines but was done
                'in three steps to maintain parallelity with the same economic demand
                'account in other portions of this program.
                '***************************************************************************************
                VAXL = (VAXPROD(4) + VAXPROD(5))
                CHANGEMUL = (VAXPROD(4) / VAXL)
                CMin = (CHANGEMUL - VAXPROD1)
                PrevCMin = CMin
                For KOUNTER = 1 To 1000
                    ' The second pass uses a tenfold tighter tolerance (0.002) and stall test
                    ' (0.0001) than the first.
                    If (Math.Abs(CMin.Value) < 0.002) Then Exit For
                    DIRECTION = 1
                    If (CMin < 0) Then DIRECTION = -1

                    VAXDEN = Amin(CCS(thisC)(4), CCS(thisC)(5))

                    'Calculate the current derived price manufactured goods relative to GDP deflator =CPrByGDPIndx(5, 1)
                    CCS(thisC)(4) = Amax(0.99! * CCS(thisC)(4), CCS(thisC)(4) + (0.01! * DIRECTION) * VAXDEN)
                    CCS(thisC)(5) = Amax(0.99! * CCS(thisC)(5), CCS(thisC)(5) - (0.01! * DIRECTION) * VAXDEN)

                    'Calculate the current derived price services 
                    'relative to GDP deflator =CPrByGDPIndx(thisC)(5)
                    VAXDEN = Amin(CGS(thisC)(4), CGS(thisC)(5))
                    CGS(thisC)(4) = Amax(0.99! * CGS(thisC)(4), CGS(thisC)(4) + (0.005! * DIRECTION) * VAXDEN)
                    CGS(thisC)(5) = Amax(0.99! * CGS(thisC)(5), CGS(thisC)(5) - (0.005! * DIRECTION) * VAXDEN)

                    'Calculate the current derived price servicesSec
                    'relative to GDP deflator =CPrByGDPIndx(thisC)(5)
                    VAXDEN = Amin(CINVS(thisC)(4), CINVS(thisC)(5))
                    CINVS(thisC)(4) = Amax(0.99! * CINVS(thisC)(4), CINVS(thisC)(4) + (0.005! * DIRECTION) * VAXDEN)
                    CINVS(thisC)(5) = Amax(0.99! * CINVS(thisC)(5), CINVS(thisC)(5) - (0.005! * DIRECTION) * VAXDEN)

                    CPFD(thisC)(4) = CCS(thisC)(4) + CGS(thisC)(4) + CINVS(thisC)(4) + CXS(thisC)(4) - CMS(thisC)(4)
                    CPFD(thisC)(5) = CCS(thisC)(5) + CGS(thisC)(5) + CINVS(thisC)(5) + CXS(thisC)(5) - CMS(thisC)(5)
                    EInvert(thisC, cntx)

                    For coun = 1 To cntx.NSec()
                        ZSVec(coun) = CZS(thisC)(coun)
                    Next

                    VAXFV = (ZSVec(4) + ZSVec(5))
                    'Derive domestic price for manufacturing and services
                    VAXPROD1 = (ZSVec(4) / VAXFV)
                    'Check the components of the derived gdp deflator to be certain it is accurate
                    '***************************************************************************************
                    CMin = (CHANGEMUL - VAXPROD1)
                    If ((Math.Abs(CMin.Value) - Math.Abs(PrevCMin.Value) < 0.0001) And (Math.Abs(PrevCMin.Value) - Math.Abs(CMin.Value) < 0.0001)) Then Exit For
                    PrevCMin = CMin
                Next KOUNTER

                'ADJUST FOR LAG IN SATISFACTION OF DEMAND CAUSED BY PEAK DEMAND
                For index1 = 1 To cntx.NSec()
                    ' Each sector's output is floored at 0.1% of CCGDP (0.5 when CCGDP is 500)
                    ' before value added is rebuilt from it.
                    CZS(thisC)(index1) = Amax(CZS(thisC)(index1), (0.001! * CCGDP(thisC)))
                Next

                'spread CZS over the columns of gtemp then calculate
                'the total contribution of uncoupled sectors to GDP
                TotVA = 0
                For index1 = 1 To cntx.NSec()
                    CVADD(thisC)(index1) = CZS(thisC)(index1)
                    For row = 1 To cntx.NSec()
                        gtemp(row, index1) = CZS(thisC)(index1) * AxMat(thisC)(row, index1)
                        CVADD(thisC)(index1) = CVADD(thisC)(index1) - gtemp(row, index1)
                    Next
                    TotVA = TotVA + CVADD(thisC)(index1)
                Next

                For index1 = 1 To cntx.NSec()
                    CVADD(thisC)(index1) = CVADD(thisC)(index1) * CCGDP(thisC) / Amax(0.001, TotVA)
                Next

                For pass = 1 To cntx.NSec()
                    For column = 1 To cntx.NSec()
                        VAXTOT = 0
                        For row = 1 To cntx.NSec()
                            VAXTOT = VAXTOT + AxMat(thisC)(row, column)
                        Next
                        VAXTOT = Amin(0.95, VAXTOT)
                        ' Output is rebuilt from the scaled value added through the same
                        ' 0.95-capped column sum as above.
                        CZS(thisC)(column) = CVADD(thisC)(column) / (1 - VAXTOT)
                    Next
                Next

                'Now that A matrices have been revised to derived prices, means have
                'again been defined to re-derive the central computational matrix upon
                'which macroeconomic computations are based.
                'This important central matrix consists of intermediate transfers between sectors
                'column by column.
                For index1 = 1 To cntx.NSec()
                    For row = 1 To cntx.NSec()
                        gtemp(row, index1) = CZS(thisC)(index1) * AxMat(thisC)(row, index1)
                    Next
                Next

                ' ENDUSEDEMAND keeps total household consumption from before the adjustment so the
                ' final rescale restores it.
                ENDUSEDEMAND = 0
                For index1 = 1 To cntx.NSec()
                    trtemp(index1) = 0
                    INPUTVEC(index1) = 0
                    ENDUSEDEMAND = ENDUSEDEMAND + CCS(thisC)(index1)
                Next

                'Spread the information that we have accumulated on sector total
                'demand on the commodity to each row of the matrix
                For index1 = 1 To cntx.NSec()
                    VAXTOT2 = 0
                    For column = 1 To cntx.NSec()
                        VAXTOT2 = VAXTOT2 + gtemp(index1, column)
                    Next

                    ' trtemp is supply (output plus imports). INPUTVEC is use (intermediate sales
                    ' along the row plus all final demand except imports).
                    trtemp(index1) = trtemp(index1) + CZS(thisC)(index1) + CMS(thisC)(index1)
                    INPUTVEC(index1) = INPUTVEC(index1) + VAXTOT2 + CCS(thisC)(index1) + CGS(thisC)(index1) + CINVS(thisC)(index1) + CXS(thisC)(index1)
                Next

                SumVA = 0
                For index1 = 1 To cntx.NSec()
                    ' Household consumption absorbs the supply-use gap: CCS 40 with supply 120 and
                    ' use 110 becomes 50. It never falls below 10% of its current value.
                    CCS(thisC)(index1) = Amax(0.1! * CCS(thisC)(index1), CCS(thisC)(index1) + trtemp(index1) - INPUTVEC(index1))
                    SumVA = SumVA + CCS(thisC)(index1)
                Next

                For index1 = 1 To cntx.NSec()
                    ' Rescales so the sectors again sum to ENDUSEDEMAND: with SumVA 250 and
                    ' ENDUSEDEMAND 200, each value is multiplied by 0.8.
                    CCS(thisC)(index1) = CCS(thisC)(index1) / SumVA * ENDUSEDEMAND
                Next index1

            Next
        End Sub

    End Class

End Module
