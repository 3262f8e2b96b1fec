' Builds one sector-by-sector input-output matrix per region for the rebuild step. Country rows
' are read from the historic or current adjusted-coefficient table, chosen by HistoricMode, and
' their Ints fields are copied into two-dimensional arrays keyed by country. SaveIORegMatrix then
' writes these arrays, together with the rebuild context, into the matching base table. The same
' IFs2Context instance does the clearing, the reading and the saving, and is flushed before it is
' disposed.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Runtime.CompilerServices
Imports IFs.Data

Partial Public Module Economy

  Partial Public Class EconomicAggregator
    Inherits Commons.GdpWeightedAverageAggregator

#Region "Rebuild aggregation"

    ''' <summary>
    ''' Fills the arrays from the database rows, then hands them to SaveIORegMatrix with the table
    ''' type that matches the mode.
    ''' </summary>
    Private Sub RegionalInputOutputData(ByVal cntx As IRebuildFacade)
      Dim regInputArrays As New Dictionary(Of String, Nullable(Of Single)(,))
      For Each reg As String In cntx.Regionalization.Keys
        ' The bounds are 10, so each array is 11 by 11 and index 0 is never filled, because the
        ' loops start at 1. Cells start as Nothing, and any cell that no row fills stays Nothing
        ' when it is saved.
        Dim inputArray(10, 10) As Nullable(Of Single)
        regInputArrays.Add(reg, inputArray)
      Next
      ' Disposing at End Using closes the context only after the save and the Flush below.
      Using tTable As New IFs2Context()
        Dim ioData As IEnumerable(Of GTAPIOAgg)
        If cntx.HistoricMode Then
          ' The base table that is cleared here is the same one SaveIORegMatrix writes to later in
          ' this mode.
          tTable.Clear(GetType(IFsIOCoefCalcBaseFullHist))
          ioData = tTable.IFsIOCoefCalcCountryEnAdjHist
        Else
          tTable.Clear(GetType(IFsIOCoefCalcBaseFull))
          ioData = tTable.IFsIOCoefCalcCountryEnAdj
        End If
        ' Each row is looked up by its Country value, which must be a key of Regionalization, or
        ' the dictionary lookup throws. If a country appears in more than one row, the last row
        ' overwrites the earlier values.
        For Each setting As GTAPIOAgg In ioData
          For i As Integer = 1 To cntx.NSec
            For ii As Integer = 1 To cntx.NSec
              ' The cell indices are turned into a field name: for i = 2 and ii = 5 the key is
              ' "Ints25", so cell (2, 5) gets the value of Ints25. Only indices 1 to 6 have a
              ' Case, so when NSec is greater than 6 the extra cells stay Nothing, and when NSec
              ' is greater than 10 the indices run past the array bounds.
              Dim s As String = "Ints" & i.ToString().Trim & ii.ToString().Trim
              Select Case s
                ' Calling .Value on a field that is Nothing throws InvalidOperationException, so
                ' every matched field must hold a value.
                Case "Ints11" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints11.Value)
                Case "Ints12" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints12.Value)
                Case "Ints13" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints13.Value)
                Case "Ints14" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints14.Value)
                Case "Ints15" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints15.Value)
                Case "Ints16" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints16.Value)
                Case "Ints21" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints21.Value)
                Case "Ints22" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints22.Value)
                Case "Ints23" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints23.Value)
                Case "Ints24" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints24.Value)
                Case "Ints25" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints25.Value)
                Case "Ints26" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints26.Value)
                Case "Ints31" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints31.Value)
                Case "Ints32" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints32.Value)
                Case "Ints33" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints33.Value)
                Case "Ints34" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints34.Value)
                Case "Ints35" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints35.Value)
                Case "Ints36" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints36.Value)
                Case "Ints41" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints41.Value)
                Case "Ints42" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints42.Value)
                Case "Ints43" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints43.Value)
                Case "Ints44" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints44.Value)
                Case "Ints45" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints45.Value)
                Case "Ints46" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints46.Value)
                Case "Ints51" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints51.Value)
                Case "Ints52" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints52.Value)
                Case "Ints53" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints53.Value)
                Case "Ints54" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints54.Value)
                Case "Ints55" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints55.Value)
                Case "Ints56" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints56.Value)
                Case "Ints61" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints61.Value)
                Case "Ints62" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints62.Value)
                Case "Ints63" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints63.Value)
                Case "Ints64" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints64.Value)
                Case "Ints65" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints65.Value)
                Case "Ints66" : regInputArrays(setting.Country)(i, ii) = CSng(setting.Ints66.Value)
              End Select
            Next
          Next
        Next
        ' Saves into the table of the same mode that was cleared above.
        If cntx.HistoricMode Then
          SaveIORegMatrix(Of IFsIOCoefCalcBaseFullHist)(regInputArrays, cntx, tTable.IFsIOCoefCalcBaseFullHist)
        Else
          SaveIORegMatrix(Of IFsIOCoefCalcBaseFull)(regInputArrays, cntx, tTable.IFsIOCoefCalcBaseFull)
        End If
        ' Flush runs inside the Using block, while the context is still open.
        tTable.Flush()
      End Using
    End Sub

#End Region

End Class

End Module
