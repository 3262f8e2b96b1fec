' Sets up the bilateral (region-pair) part of the economy model for the base year, and runs only
' when the dyadic work database file exists and bilateralsw is positive. It resizes and zeroes
' module-level pair arrays, fills them from the FirstYear rows of the IFsForDyadicContext tables,
' and derives sector averages, saved base copies (the S-prefixed arrays) and gravity-equation
' estimates from Commons.AnalFunc. It then clears and rewrites the flow, tariff-revenue and
' polity-affinity tables for the year FirstYear + IY - 1. Finally it zeroes the global fund totals
' and hands control to ifsEcoDyadic1AllYears. Each step reads arrays that the step before it has
' filled, so the order of the blocks matters.
Imports System.IO
Imports Microsoft.EntityFrameworkCore
Imports NLog
Imports System.Data.Common
Imports IFs.Data

Partial Public Module Economy

  ''' <summary>
  ''' Loop indices are d and i for the two regions of a pair, ir and t for a sector or category
  ''' slot, and z1 for the output of each Commons.AnalFunc call. Some loops treat d as the first
  ''' index and some treat i as the first, so check the loop order before reading an array as
  ''' exporter-by-importer.
  ''' </summary>
  Public Sub ifsEcoDyadic1FirstYear(Context As IForecastContext)
    Dim d As Integer
    Dim i As Integer
    Dim ir As Integer
    Dim t As Integer
    Dim z1 As Single

    ' Without the work database, or with bilateralsw at zero or below, the whole routine is
    ' skipped. None of the arrays below are then resized, and ifsEcoDyadic1AllYears is not called
    ' from here.
    If File.Exists(Context.PutFdrvRun & "IFsForDyadicWork.db") AndAlso bilateralsw > 0 Then
      ' ReDim without Preserve zeroes every array. Any pair or slot that has no database row for
      ' FirstYear therefore stays 0 through all the steps below.
      ReDim XDYAD(NR, NR, NSec)
      ReDim SXDYADGravity(NR, NR, NSec)
      ReDim DYADTARIFFRATE(NR, NR, NSec)
      ReDim DYADTARIFFREV(NR, NR, NSec)
      ReDim SDYADTARIFFRATE(NR, NR, NSec)
      ReDim DYADTRADECOMPLEMENT(NR, NR, NSec)
      ReDim SDYADTRADECOMPLEMENT(NR, NR, NSec)
      ReDim DYADTRADEAGREEMENTINDEX(NR, NR)
      ReDim SDYADTRADEAGREEMENTINDEX(NR, NR)
      ReDim DYADPOLITYAFFINITY(NR, NR)
      ReDim SXDYAD(NR, NR, NSec)
      ReDim SXDYAD_Norm(NR, NR, NSec)
      ReDim XDYAD2(NR, NR, 5)
      ReDim IGO(NR, NR)
      ReDim ALLIANCE(NR, NR)
      ReDim TREATY(NR, NR)
      ReDim SXDYAD2(NR, NR, 5)
      ReDim SIGO(NR, NR)
      ReDim SALLIANCE(NR, NR)
      ReDim STREATY(NR, NR)
      ReDim SXDYADGravity2(NR, NR)
      ReDim SXDYADGravity3(NR, NR)
      ReDim SXDYADGravityMIL(NR, NR)
      ReDim SDYADIGOGRAVITY(NR, NR)
      ReDim SXFDIFIN2(NR)
      ReDim SXFDIFOUT2(NR)
      ReDim SAID(NR)
      ReDim SDIPLOEMBASSY2(NR)
      ReDim SDIPLOIGO2(NR)
      ReDim SDIPLOTREATY2(NR)
      ReDim DYADMILMSTOCK(NR, NR)
      ReDim DEPENDENCEShift(NR, NR)
      ReDim INFLUENCEShift(NR, NR)
      ReDim BANDWIDTHShift(NR, NR)
      ReDim iSectorCounts(NSec)

      Dim XDYADList As List(Of XDYAD) = New List(Of XDYAD)
      For i = 1 To NR
        For d = 1 To NR
          ' Affinity is 20 minus the absolute gap in DEMOCPOLITY. Scores of 18 and 12 give 20 - 6
          ' = 14, and identical scores give 20. The diagonal (i = d) is filled too.
          DYADPOLITYAFFINITY(i, d) = 20 - Math.Abs(DEMOCPOLITY(i) - DEMOCPOLITY(d))
        Next
      Next

      ' One context serves every FirstYear read. It is disposed before the separate write contexts
      ' further down are opened.
      Using CTX As New IFsForDyadicContext()
        ' Flow slots in XDYAD are 0 for total flows and 1 to 6 for the AGR, ENE, MAT, MAN, SER and
        ' ICT tables, in that order. Actor and Partner are used directly as array indices, so they
        ' must lie in 1..NR. If two rows share a pair, the later one overwrites the earlier.
        XDYADList = CTX.XDYAD.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In XDYADList : XDYAD(XD.Actor, XD.Partner, 0) = XD.Val : Next

        Dim XDYADAGRList As List(Of XDYADAGR) = CTX.XDYADAGR.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In XDYADAGRList : XDYAD(XD.Actor, XD.Partner, 1) = XD.Val : Next

        Dim XDYADENEList As List(Of XDYADENE) = CTX.XDYADENE.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In XDYADENEList : XDYAD(XD.Actor, XD.Partner, 2) = XD.Val : Next

        Dim XDYADMATList As List(Of XDYADMAT) = CTX.XDYADMAT.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In XDYADMATList : XDYAD(XD.Actor, XD.Partner, 3) = XD.Val : Next

        Dim XDYADMANList As List(Of XDYADMAN) = CTX.XDYADMAN.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In XDYADMANList : XDYAD(XD.Actor, XD.Partner, 4) = XD.Val : Next

        Dim XDYADSERList As List(Of XDYADSER) = CTX.XDYADSER.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In XDYADSERList : XDYAD(XD.Actor, XD.Partner, 5) = XD.Val : Next

        Dim XDYADICTList As List(Of XDYADICT) = CTX.XDYADICT.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In XDYADICTList : XDYAD(XD.Actor, XD.Partner, 6) = XD.Val : Next

        ' SXDYAD_Norm keeps a copy of the base-year flows for every slot from 0 to NSec, taken
        ' before anything below changes XDYAD.
        For d = 1 To NR
          For i = 1 To NR
            For ir = 0 To NSec
              SXDYAD_Norm(d, i, ir) = XDYAD(d, i, ir)
            Next
          Next
        Next

        ' Tariff rates follow the same slot layout as the flows, but slot 0 is not loaded here. It
        ' is computed as an average further down.
        Dim DYADTARIFFRATEAGRList As List(Of DYADTARIFFRATEAGR) = CTX.DYADTARIFFRATEAGR.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In DYADTARIFFRATEAGRList : DYADTARIFFRATE(XD.Actor, XD.Partner, 1) = XD.Val : Next

        Dim DYADTARIFFRATEENEList As List(Of DYADTARIFFRATEENE) = CTX.DYADTARIFFRATEENE.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In DYADTARIFFRATEENEList : DYADTARIFFRATE(XD.Actor, XD.Partner, 2) = XD.Val : Next

        Dim DYADTARIFFRATEMATList As List(Of DYADTARIFFRATEMAT) = CTX.DYADTARIFFRATEMAT.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In DYADTARIFFRATEMATList : DYADTARIFFRATE(XD.Actor, XD.Partner, 3) = XD.Val : Next

        Dim DYADTARIFFRATEMANList As List(Of DYADTARIFFRATEMAN) = CTX.DYADTARIFFRATEMAN.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In DYADTARIFFRATEMANList : DYADTARIFFRATE(XD.Actor, XD.Partner, 4) = XD.Val : Next

        Dim DYADTARIFFRATESERList As List(Of DYADTARIFFRATESER) = CTX.DYADTARIFFRATESER.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In DYADTARIFFRATESERList : DYADTARIFFRATE(XD.Actor, XD.Partner, 5) = XD.Val : Next

        Dim DYADTARIFFRATEICTList As List(Of DYADTARIFFRATEICT) = CTX.DYADTARIFFRATEICT.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In DYADTARIFFRATEICTList : DYADTARIFFRATE(XD.Actor, XD.Partner, 6) = XD.Val : Next

        ' The saved copy takes only slots 1 to 6. It is made before slot 0 is averaged, so
        ' SDYADTARIFFRATE slot 0 stays zero.
        For i = 1 To NR
          For d = 1 To NR
            For t = 1 To 6 : SDYADTARIFFRATE(i, d, t) = DYADTARIFFRATE(i, d, t) : Next
          Next
        Next

        ' Trade-complementarity values use the same 1..6 slots. SDYADTRADECOMPLEMENT is copied in
        ' the same way, also before slot 0 is averaged.
        Dim DYADTRADECOMPLEMENTAGRList As List(Of DYADTRADECOMPLEMENTAGR) = CTX.DYADTRADECOMPLEMENTAGR.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In DYADTRADECOMPLEMENTAGRList : DYADTRADECOMPLEMENT(XD.Actor, XD.Partner, 1) = XD.Val : Next

        Dim DYADTRADECOMPLEMENTENEList As List(Of DYADTRADECOMPLEMENTENE) = CTX.DYADTRADECOMPLEMENTENE.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In DYADTRADECOMPLEMENTENEList : DYADTRADECOMPLEMENT(XD.Actor, XD.Partner, 2) = XD.Val : Next

        Dim DYADTRADECOMPLEMENTMATList As List(Of DYADTRADECOMPLEMENTMAT) = CTX.DYADTRADECOMPLEMENTMAT.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In DYADTRADECOMPLEMENTMATList : DYADTRADECOMPLEMENT(XD.Actor, XD.Partner, 3) = XD.Val : Next

        Dim DYADTRADECOMPLEMENTMANList As List(Of DYADTRADECOMPLEMENTMAN) = CTX.DYADTRADECOMPLEMENTMAN.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In DYADTRADECOMPLEMENTMANList : DYADTRADECOMPLEMENT(XD.Actor, XD.Partner, 4) = XD.Val : Next

        Dim DYADTRADECOMPLEMENTSERList As List(Of DYADTRADECOMPLEMENTSER) = CTX.DYADTRADECOMPLEMENTSER.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In DYADTRADECOMPLEMENTSERList : DYADTRADECOMPLEMENT(XD.Actor, XD.Partner, 5) = XD.Val : Next

        Dim DYADTRADECOMPLEMENTICTList As List(Of DYADTRADECOMPLEMENTICT) = CTX.DYADTRADECOMPLEMENTICT.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In DYADTRADECOMPLEMENTICTList : DYADTRADECOMPLEMENT(XD.Actor, XD.Partner, 6) = XD.Val : Next

        For i = 1 To NR
          For d = 1 To NR
            For t = 1 To 6 : SDYADTRADECOMPLEMENT(i, d, t) = DYADTRADECOMPLEMENT(i, d, t) : Next
          Next
        Next

        Dim DYADTRADEAGREEMENTINDEXList As List(Of DYADTRADEAGREEMENTINDEX) = CTX.DYADTRADEAGREEMENTINDEX.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In DYADTRADEAGREEMENTINDEXList : DYADTRADEAGREEMENTINDEX(XD.Actor, XD.Partner) = XD.Val : Next

        ' XDYAD2 uses its own slot layout: 1 for military, 2 for FDI, 3 for aid and 5 for the LOR
        ' table. No table fills slot 4, so it stays zero.
        Dim XDYADMILList As List(Of XDYADMIL) = CTX.XDYADMIL.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In XDYADMILList : XDYAD2(XD.Actor, XD.Partner, 1) = XD.Val : Next

        Dim XDYADFDIList As List(Of XDYADFDI) = CTX.XDYADFDI.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In XDYADFDIList : XDYAD2(XD.Actor, XD.Partner, 2) = XD.Val : Next

        Dim XDYADAIDList As List(Of XDYADAID) = CTX.XDYADAID.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In XDYADAIDList : XDYAD2(XD.Actor, XD.Partner, 3) = XD.Val : Next

        Dim XDYADLORList As List(Of XDYADLOR) = CTX.XDYADLOR.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In XDYADLORList : XDYAD2(XD.Actor, XD.Partner, 5) = XD.Val : Next

        ' Alliance, IGO and treaty rows are written to both (Actor, Partner) and (Partner, Actor),
        ' which keeps these matrices symmetric. If the table also holds the reverse row, whichever
        ' of the two is read last sets both cells.
        Dim DYADALLIANCEList As List(Of DYADALLIANCE) = CTX.DYADALLIANCE.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In DYADALLIANCEList : ALLIANCE(XD.Actor, XD.Partner) = XD.Val : ALLIANCE(XD.Partner, XD.Actor) = XD.Val : Next

        Dim DYADIGOList As List(Of DYADIGO) = CTX.DYADIGO.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In DYADIGOList : IGO(XD.Actor, XD.Partner) = XD.Val : IGO(XD.Partner, XD.Actor) = XD.Val : Next

        Dim DYADTREATYList As List(Of DYADTREATY) = CTX.DYADTREATY.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In DYADTREATYList : TREATY(XD.Actor, XD.Partner) = XD.Val : TREATY(XD.Partner, XD.Actor) = XD.Val : Next

        Dim DYADMILMSTOCKList As List(Of DYADMILMSTOCK) = CTX.DYADMILMSTOCK.Where(Function(XD) XD.Year = FirstYear).ToList()
        ' Military stock, dependence and influence are directed, so only the (Actor, Partner) cell
        ' is set.
        For Each XD In DYADMILMSTOCKList : DYADMILMSTOCK(XD.Actor, XD.Partner) = XD.Val : Next

        Dim DYADDEPENDENCEList As List(Of DYADDEPENDENCE) = CTX.DYADDEPENDENCE.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In DYADDEPENDENCEList : DEPENDENCEShift(XD.Actor, XD.Partner) = XD.Val : Next

        Dim DYADBANDWIDTHList As List(Of DYADBANDWIDTH) = CTX.DYADBANDWIDTH.Where(Function(XD) XD.Year = FirstYear).ToList()
        ' Bandwidth is mirrored like alliances, so its shift matrix is symmetric.
        For Each XD In DYADBANDWIDTHList : BANDWIDTHShift(XD.Actor, XD.Partner) = XD.Val : BANDWIDTHShift(XD.Partner, XD.Actor) = XD.Val : Next

        Dim DYADINFLUENCEList As List(Of DYADINFLUENCE) = CTX.DYADINFLUENCE.Where(Function(XD) XD.Year = FirstYear).ToList()
        For Each XD In DYADINFLUENCEList : INFLUENCEShift(XD.Actor, XD.Partner) = XD.Val : Next

      End Using

      ' Slot 0 of complementarity and tariff rate is the plain mean of the six sector slots, with
      ' each slot weighted equally. For example, tariffs of 2, 4, 6, 8, 10 and 12 sum to 42, and
      ' 42 / 6 gives 7. A pair with no rows at all averages to 0.
      For d = 1 To NR
        For i = 1 To NR
          DYADTRADECOMPLEMENT(d, i, 0) = 0.0
          DYADTARIFFRATE(d, i, 0) = 0.0
          For t = 1 To 6
            DYADTRADECOMPLEMENT(d, i, 0) = DYADTRADECOMPLEMENT(d, i, 0) + DYADTRADECOMPLEMENT(d, i, t)
            DYADTARIFFRATE(d, i, 0) = DYADTARIFFRATE(d, i, 0) + DYADTARIFFRATE(d, i, t)
          Next
          DYADTRADECOMPLEMENT(d, i, 0) = DYADTRADECOMPLEMENT(d, i, 0) / 6
          DYADTARIFFRATE(d, i, 0) = DYADTARIFFRATE(d, i, 0) / 6
        Next
      Next

      ' These base copies of monadic agriculture, energy and sector-trade values are sized 3 or 6
      ' wide to match the loops just below.
      ReDim SAGX(NR, 3)
      ReDim SENP(NR, 6)
      ReDim SXS(NR, 6)

      Dim s1 As Single
      For d = 1 To NR
        For t = 1 To 3
          SAGX(d, t) = AGX(d, t)
        Next
        For t = 1 To 6
          SENP(d, t) = ENP(d, t)
          SXS(d, t) = XS(d, t)
        Next
        ' Only ordered pairs of distinct regions get gravity estimates and base copies. Diagonal
        ' cells of every S array set in this block stay zero.
        For i = 1 To NR
          If d <> i Then
            ' Each AnalFunc call evaluates a named relation on the listed inputs and leaves its
            ' log-scale result in z1. Exponentiating z1 turns that into a level. The string array
            ' names each input in the same order as the Single array.
            Commons.AnalFunc("Log of Bilateral Agriculture Exports", New Single() {VADD(d, 1), GDP(i), DistanceBilat(d, i), DYADTRADECOMPLEMENT(d, i, 1), DYADTARIFFRATE(d, i, 1)}, z1, New String() {"VADDAG_A", "GDP_B", "DISTANCE", "TCIEXAIMBAGRI", "TARIFFAGRI"}, Context)
            SXDYADGravity(d, i, 1) = CSng(Math.Exp(z1))

            ' Energy uses total energy production across all six ENP categories of the exporter.
            ' Its complementarity input is multiplied by 0, so that term always enters as zero.
            s1 = ENP(d, 1) + ENP(d, 2) + ENP(d, 3) + ENP(d, 4) + ENP(d, 5) + ENP(d, 6)
            Commons.AnalFunc("Log of Bilateral Energy Exports", New Single() {s1, GDP(i), DistanceBilat(d, i), 0 * DYADTRADECOMPLEMENT(d, i, 2), DYADTARIFFRATE(d, i, 2)}, z1, New String() {"ENP_A", "GDP_B", "DISTANCE", "TCIEXAIMBENER", "TARIFFENER"}, Context)
            SXDYADGravity(d, i, 2) = Math.Exp(z1)

            Commons.AnalFunc("Log of Bilateral Materials Exports", New Single() {GDP(d), GDP(i), DistanceBilat(d, i), DYADTRADECOMPLEMENT(d, i, 3), DYADTARIFFRATE(d, i, 3)}, z1, New String() {"GDP_A", "GDP_B", "DISTANCE", "TCIEXAIMBMATE", "TARIFFMATE"}, Context)
            SXDYADGravity(d, i, 3) = Math.Exp(z1)

            Commons.AnalFunc("Log of Bilateral Manufacturing Exports", New Single() {VADD(d, 4), GDP(i), DistanceBilat(d, i), DYADTRADECOMPLEMENT(d, i, 4), DYADTARIFFRATE(d, i, 4)}, z1, New String() {"VADDMAN_A", "GDP_B", "DISTANCE", "TCIEXAIMBMANU", "TARIFFMANU"}, Context)
            SXDYADGravity(d, i, 4) = Math.Exp(z1)

            Commons.AnalFunc("Log of Bilateral ICT Exports", New Single() {GDP(d), GDP(i), DistanceBilat(d, i), DYADTRADECOMPLEMENT(d, i, 6), DYADTARIFFRATE(d, i, 6)}, z1, New String() {"GDP_A", "GDP_B", "DISTANCE", "TCIEXAIMBICT", "TARIFFICT"}, Context)
            SXDYADGravity(d, i, 6) = Math.Exp(z1)

            ' Slot 5 of SXDYADGravity takes the all-goods equation, fed by the averaged slot-0
            ' complementarity and tariff. Slot 0 of SXDYADGravity is never set and stays zero.
            Commons.AnalFunc("Log of Bilateral Exports", New Single() {GDP(d), GDP(i), DistanceBilat(d, i), DYADTRADECOMPLEMENT(d, i, 0), DYADTARIFFRATE(d, i, 0)}, z1, New String() {"GDP_A", "GDP_B", "DISTANCE", "TCIEXAIMBALLGOODS", "TARIFFALLGOODS"}, Context)
            SXDYADGravity(d, i, 5) = Math.Exp(z1)

            ' SXDYAD keeps the base-year flows for off-diagonal pairs in every slot from 0 to
            ' NSec.
            For t = 0 To NSec : SXDYAD(d, i, t) = XDYAD(d, i, t) : Next

            ' The FDI relation uses total goods flow, slot 0, as its trade input.
            Commons.AnalFunc("Log of Bilateral FDI", New Single() {GDP(d), GDP(i), DistanceBilat(d, i), XDYAD(d, i, 0)}, z1, New String() {"GDP_A", "GDP_B", "DISTANCE", "XDYAD"}, Context)
            SXDYADGravity2(d, i) = Math.Exp(z1)

            ' POWER is divided by 100 before it is passed in. For example, POWER 35 enters as
            ' 0.35.
            Commons.AnalFunc("Bilateral Aid Exports", New Single() {GDPPCP(d), GDPPCP(i), POWER(d) / 100, POWER(i) / 100}, z1, New String() {"GDPPCP_A", "GDPPCP_B", "POWER_A", "POWER_B"}, Context)
            SXDYADGravity3(d, i) = Math.Exp(z1)

            ' Slots 1 to 3 and slot 5 are copied, which matches the XDYAD2 slots that were loaded.
            ' Slot 4 is skipped.
            For t = 1 To 3 : SXDYAD2(d, i, t) = XDYAD2(d, i, t) : Next

            SXDYAD2(d, i, 5) = XDYAD2(d, i, 5)

            If d <> i Then
              Dim GDPPCP_hl As Single
              ' GDPPCP_hl is the larger per-capita value divided by the smaller one, so it is at
              ' least 1 for positive inputs. For example, 40 and 10 give 4. The divisor goes
              ' through AMAX with 0.000001 to keep it away from zero.
              If GDPPCP(d) > GDPPCP(i) Then
                GDPPCP_hl = GDPPCP(d) / AMAX(GDPPCP(i), 0.000001)
              Else
                GDPPCP_hl = GDPPCP(i) / AMAX(GDPPCP(d), 0.000001)
              End If

              Dim Democpolity_hl As Single
              ' The polity ratio uses the same higher-over-lower rule. Equal scores fall into the
              ' Else branch and give exactly 1.
              If DEMOCPOLITY(d) > DEMOCPOLITY(i) Then
                Democpolity_hl = DEMOCPOLITY(d) / AMAX(DEMOCPOLITY(i), 0.000001)
              Else
                Democpolity_hl = DEMOCPOLITY(i) / AMAX(DEMOCPOLITY(d), 0.000001)
              End If

              ' Trade intensity for IGO membership adds the flows in both directions, XDYAD(d, i,
              ' 0) + XDYAD(i, d, 0). For example, 30 out and 20 back give 50.
              Commons.AnalFunc("Log of Weighted IGO membership", New Single() {GDP(d), GDP(i), DistanceBilat(d, i), WGDP, GDPPCP_hl, Democpolity_hl, XDYAD(d, i, 0) + XDYAD(i, d, 0)}, z1, New String() {"GDP_a", "GDP_p", "DISTANCE", "WGDP", "GDPPCP_hl", "DEMOCPOLITY_hl", "XDYAD_MDYAD"}, Context)
              z1 = Math.Exp(z1)
              SDYADIGOGRAVITY(d, i) = z1

            End If

            ' The base copies of IGO, alliance and treaty come from the mirrored matrices, so they
            ' are symmetric as well.
            SIGO(d, i) = IGO(d, i)
            SALLIANCE(d, i) = ALLIANCE(d, i)
            STREATY(d, i) = TREATY(d, i)

            Dim iContig As Integer
            ' Contiguity enters as 1 only when the stored value is exactly 1. Any other value
            ' gives 0.
            If contiguity(d, i) = 1 Then iContig = 1 Else iContig = 0
            ' The first input reads slot 2 of the reverse-direction flow, XDYAD(i, d, 2), which is
            ' labelled MDYADENE. It is paired with spending values for both sides, taken from
            ' column 1 of GDS.
            Commons.AnalFunc("Log of Bilateral Military Exports", New Single() {XDYAD(i, d, 2), GDS(d, 1), GDS(i, 1), iContig, DistanceBilat(d, i)}, z1, New String() {"MDYADENE", "GDSMIL_a", "GDSMIL_p", "contig1", "DISTANCE"}, Context)
            SXDYADGravityMIL(d, i) = Math.Exp(z1)

          End If
        Next
        ' The per-region base copies of FDI in and out, aid and the three diplomacy measures are
        ' taken once per d, outside the partner loop.
        SXFDIFIN2(d) = XFDIFIN(d)
        SXFDIFOUT2(d) = XFDIFOUT(d)
        SAID(d) = AID(d)
        SDIPLOEMBASSY2(d) = DIPLOEMBASSY(d)
        SDIPLOIGO2(d) = DIPLOIGO(d)
        SDIPLOTREATY2(d) = DIPLOTREATY(d)
      Next

      ' This call runs only after every base copy and gravity estimate above is in place.
      ifsEcoDyadicExo2MonadicAid(Context)

      ' The first write context only deletes. The inserts use a fresh context further down.
      Using CTX = New IFsForDyadicContext()
        Dim connection As DbConnection = CTX.Database.GetDbConnection()
        If connection.State = ConnectionState.Closed Then connection.Open()

        Using command = connection.CreateCommand()
          command.CommandText = $"PRAGMA foreign_keys = OFF;
                        PRAGMA ignore_check_constraints = ON;
                        PRAGMA journal_mode = MEMORY;
                        PRAGMA synchronous = OFF;"
          command.ExecuteNonQuery()
        End Using

        ' Turning off automatic transactions, change detection and lazy loading keeps EF Core from
        ' tracking or wrapping these raw commands and bulk calls.
        CTX.Database.AutoTransactionsEnabled = False
        CTX.ChangeTracker.AutoDetectChangesEnabled = False
        CTX.ChangeTracker.LazyLoadingEnabled = False

        Using command = connection.CreateCommand()
          Dim sql As String
          ' The tables listed here are the ones the inserts below rewrite: export and import flows
          ' for the total and each of the six sectors, six tariff-revenue sectors, and polity
          ' affinity.
          Dim tables() As String = {
                        "XDYAD", "MDYAD",
                        "XDYADAGR", "MDYADAGR",
                        "XDYADENE", "MDYADENE",
                        "XDYADMAT", "MDYADMAT",
                        "XDYADMAN", "MDYADMAN",
                        "XDYADSER", "MDYADSER",
                        "XDYADICT", "MDYADICT",
                        "DYADTARIFFREVAGR", "DYADTARIFFREVENE", "DYADTARIFFREVMAT", "DYADTARIFFREVMAN", "DYADTARIFFREVSER", "DYADTARIFFREVICT",
                        "DYADPOLITYAFFINITY"}
          For Each tabl As String In tables
            ' Every row from the current year stamp onward is removed. The table name and year are
            ' joined into the SQL text, so the names in the list must be valid table identifiers.
            sql = "DELETE FROM " + tabl + " where Year >= " + CStr(FirstYear + IY - 1)
            ' In historic mode the delete stops at LastYear, so rows for later years are kept.
            If Context.HistoricMode Then
              sql = sql + " AND Year <= " + CStr(LastYear)
            End If
            command.CommandText = sql
            command.ExecuteNonQuery()
          Next
        End Using

      End Using

      Using CTX = New IFsForDyadicContext()
        Dim connection As DbConnection = CTX.Database.GetDbConnection()
        If connection.State = ConnectionState.Closed Then connection.Open()

        Using command = connection.CreateCommand()
          command.CommandText = $"PRAGMA foreign_keys = OFF;
                        PRAGMA ignore_check_constraints = ON;
                        PRAGMA journal_mode = MEMORY;
                        PRAGMA synchronous = OFF;"
          command.ExecuteNonQuery()
        End Using

        CTX.Database.AutoTransactionsEnabled = False
        CTX.ChangeTracker.AutoDetectChangesEnabled = False
        CTX.ChangeTracker.LazyLoadingEnabled = False

        ' Every flow insert receives the whole XDYAD array, the year stamp FirstYear + IY - 1 and
        ' NR. The export and import calls for each sector are passed the same array.
        CTX.BulkInsertXDYAD(XDYAD, FirstYear + IY - 1, NR)
        CTX.BulkInsertMDYAD(XDYAD, FirstYear + IY - 1, NR)

        CTX.BulkInsertXDYADAGR(XDYAD, FirstYear + IY - 1, NR)
        CTX.BulkInsertMDYADAGR(XDYAD, FirstYear + IY - 1, NR)

        CTX.BulkInsertXDYADENE(XDYAD, FirstYear + IY - 1, NR)
        CTX.BulkInsertMDYADENE(XDYAD, FirstYear + IY - 1, NR)

        CTX.BulkInsertXDYADMAT(XDYAD, FirstYear + IY - 1, NR)
        CTX.BulkInsertMDYADMAT(XDYAD, FirstYear + IY - 1, NR)

        CTX.BulkInsertXDYADMAN(XDYAD, FirstYear + IY - 1, NR)
        CTX.BulkInsertMDYADMAN(XDYAD, FirstYear + IY - 1, NR)

        CTX.BulkInsertXDYADSER(XDYAD, FirstYear + IY - 1, NR)
        CTX.BulkInsertMDYADSER(XDYAD, FirstYear + IY - 1, NR)

        CTX.BulkInsertXDYADICT(XDYAD, FirstYear + IY - 1, NR)
        CTX.BulkInsertMDYADICT(XDYAD, FirstYear + IY - 1, NR)

        ' Tariff revenue is flow times rate as a percentage. For example, a flow of 50 at a rate
        ' of 8 gives 50 × 8 / 100 = 4. Slot 0 is not computed and stays zero from the ReDim.
        For i = 1 To NR
          For d = 1 To NR
            For t = 1 To NSec
              DYADTARIFFREV(i, d, t) = XDYAD(i, d, t) * DYADTARIFFRATE(i, d, t) / 100
            Next
          Next
        Next

        ' Each sector revenue table is written from the full DYADTARIFFREV array with the same
        ' year stamp.
        CTX.BulkInsertDYADTARIFFREVAGR(DYADTARIFFREV, FirstYear + IY - 1, NR)
        CTX.BulkInsertDYADTARIFFREVENE(DYADTARIFFREV, FirstYear + IY - 1, NR)
        CTX.BulkInsertDYADTARIFFREVMAT(DYADTARIFFREV, FirstYear + IY - 1, NR)
        CTX.BulkInsertDYADTARIFFREVMAN(DYADTARIFFREV, FirstYear + IY - 1, NR)
        CTX.BulkInsertDYADTARIFFREVSER(DYADTARIFFREV, FirstYear + IY - 1, NR)
        CTX.BulkInsertDYADTARIFFREVICT(DYADTARIFFREV, FirstYear + IY - 1, NR)

        ' Affinity is written for all NR × NR pairs, including the diagonal value of 20.
        CTX.BulkInsertPOLITYAFFINITY(DYADPOLITYAFFINITY, FirstYear + IY - 1, NR)
      End Using

      ' Both global fund totals start from zero before the all-years routine runs.
      GLOBALFUND = 0
      GLOBALFUNDCUM = 0

      ' The per-year dyadic routine then runs on the arrays filled and saved above.
      ifsEcoDyadic1AllYears(Context)
    End If

  End Sub

End Module
