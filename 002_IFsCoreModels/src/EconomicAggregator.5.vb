' Collapses per-country input-output coefficient matrices into one record per region by averaging
' each sector pair's coefficient across the region's member countries, weighted by CGDP. Regions
' come from the regionalization map (country key to region number). Regions whose weights sum to
' zero or less get no record. Records are only added to the supplied DbSet, so they reach the
' database when the owning context is saved.
Imports IFs.Data
Imports Microsoft.EntityFrameworkCore

Partial Public Module Economy
    Partial Public Class EconomicAggregator
        Inherits Commons.GdpWeightedAverageAggregator

        ''' <summary>
        ''' IOCountryMatrix must hold an NSec by NSec matrix for every country key in the
        ''' regionalization that maps to a region 1..NR, indexed from 1. A missing key makes the
        ''' dictionary lookup throw KeyNotFoundException. T's Ints properties carry the averaged
        ''' values.
        ''' </summary>
        Friend Sub SaveIORegMatrix(Of T As {IGTAPIOAggReg, GTAPIOAggReg, New})(IOCountryMatrix As Dictionary(Of String, Single?(,)), cntx As IRebuildFacade, VarReg As DbSet(Of T))
            Dim i As Integer

            ' Sized NR+1 so regions can be indexed 1..NR directly; slot 0 is never used.
            Dim Ksum(NR) As Single    'KSUM REPLACES KREG IN THE REGIONAL AGGREGATION PROCEDURES
            Dim IOSum(NR) As Single
            Dim IOPerCapRatio As Single?
            Dim variable As String


            For r = 1 To NR

                ' The record's region name is bucket r of dimension 1, so the bucket order must
                ' match the region numbers used in the regionalization.
                Dim RegSectorIO As New T With {.Region = cntx.GetDimension(1).Buckets(r), .Number = r}

                'Find Kreg for next region.
                Ksum(r) = 0
                ' Ksum(r) becomes the sum of CGDP over the countries mapped to region r, and is
                ' the denominator of every average for that region.
                For Each crg In cntx.Regionalization.Where(Function(x) x.Value = r)
                    Ksum(r) += CGDP(crg.Key)
                Next

                'If Ksum(r) is zero or less, something is wrong and we'll probably get divsion by 0 in next block of code
                If Ksum(r) <= 0 Then
                    ' The warning goes only to the debug output, so the missing region is
                    ' otherwise silent in release runs.
                    Debug.Print("Important Warning:  No non-null members of Region " & cntx.GetDimension(1).Buckets(r) & " for IO computation ")
                    ' Continue For skips to the next region, so only this region gets no record
                    ' added.
                    Continue For
                End If

                ' Every (i, j) sector pair is visited, but only pairs with both indices in 1..6
                ' match a Case below. Any other pair is computed and then discarded.
                For i = 1 To cntx.NSec
                    For j = 1 To cntx.NSec
                        ' Reset per cell: IOSum(r) holds one cell's weighted sum at a time, not a
                        ' running regional total.
                        IOSum(r) = 0
                        For Each crg In cntx.Regionalization.Where(Function(x) x.Value = r)
                            ' Each country's (i, j) coefficient is weighted by that country's
                            ' CGDP, so larger economies pull the regional figure toward their own
                            ' structure.
                            IOPerCapRatio = IOCountryMatrix(crg.Key)(i, j)
                            IOSum(r) += (IOPerCapRatio * CGDP(crg.Key))
                        Next
                        ' Weighted mean, e.g. two countries with CGDP 3 and 1 and coefficients 0.2
                        ' and 0.6 give (0.6 + 0.6) / 4 = 0.3.
                        IOPerCapRatio = IOSum(r) / Ksum(r)
                        ' Builds the property name from the row and column digits, e.g. i = 2, j =
                        ' 5 gives "Ints25".
                        variable = "Ints" & i.ToString.Trim & j.ToString.Trim
                        ' Maps the built name onto the matching typed property of T. A name with
                        ' no Case leaves every property unchanged.
                        Select Case variable
                            Case "Ints11"
                                RegSectorIO.Ints11 = CType(IOPerCapRatio, Double?)
                            Case "Ints12"
                                RegSectorIO.Ints12 = CType(IOPerCapRatio, Double?)
                            Case "Ints13"
                                RegSectorIO.Ints13 = CType(IOPerCapRatio, Double?)
                            Case "Ints14"
                                RegSectorIO.Ints14 = CType(IOPerCapRatio, Double?)
                            Case "Ints15"
                                RegSectorIO.Ints15 = CType(IOPerCapRatio, Double?)
                            Case "Ints16"
                                RegSectorIO.Ints16 = CType(IOPerCapRatio, Double?)
                            Case "Ints21"
                                RegSectorIO.Ints21 = CType(IOPerCapRatio, Double?)
                            Case "Ints22"
                                RegSectorIO.Ints22 = CType(IOPerCapRatio, Double?)
                            Case "Ints23"
                                RegSectorIO.Ints23 = CType(IOPerCapRatio, Double?)
                            Case "Ints24"
                                RegSectorIO.Ints24 = CType(IOPerCapRatio, Double?)
                            Case "Ints25"
                                RegSectorIO.Ints25 = CType(IOPerCapRatio, Double?)
                            Case "Ints26"
                                RegSectorIO.Ints26 = CType(IOPerCapRatio, Double?)
                            Case "Ints31"
                                RegSectorIO.Ints31 = CType(IOPerCapRatio, Double?)
                            Case "Ints32"
                                RegSectorIO.Ints32 = CType(IOPerCapRatio, Double?)
                            Case "Ints33"
                                RegSectorIO.Ints33 = CType(IOPerCapRatio, Double?)
                            Case "Ints34"
                                RegSectorIO.Ints34 = CType(IOPerCapRatio, Double?)
                            Case "Ints35"
                                RegSectorIO.Ints35 = CType(IOPerCapRatio, Double?)
                            Case "Ints36"
                                RegSectorIO.Ints36 = CType(IOPerCapRatio, Double?)
                            Case "Ints41"
                                RegSectorIO.Ints41 = CType(IOPerCapRatio, Double?)
                            Case "Ints42"
                                RegSectorIO.Ints42 = CType(IOPerCapRatio, Double?)
                            Case "Ints43"
                                RegSectorIO.Ints43 = CType(IOPerCapRatio, Double?)
                            Case "Ints44"
                                RegSectorIO.Ints44 = CType(IOPerCapRatio, Double?)
                            Case "Ints45"
                                RegSectorIO.Ints45 = CType(IOPerCapRatio, Double?)
                            Case "Ints46"
                                RegSectorIO.Ints46 = CType(IOPerCapRatio, Double?)
                            Case "Ints51"
                                RegSectorIO.Ints51 = CType(IOPerCapRatio, Double?)
                            Case "Ints52"
                                RegSectorIO.Ints52 = CType(IOPerCapRatio, Double?)
                            Case "Ints53"
                                RegSectorIO.Ints53 = CType(IOPerCapRatio, Double?)
                            Case "Ints54"
                                RegSectorIO.Ints54 = CType(IOPerCapRatio, Double?)
                            Case "Ints55"
                                RegSectorIO.Ints55 = CType(IOPerCapRatio, Double?)
                            Case "Ints56"
                                RegSectorIO.Ints56 = CType(IOPerCapRatio, Double?)
                            Case "Ints61"
                                RegSectorIO.Ints61 = CType(IOPerCapRatio, Double?)
                            Case "Ints62"
                                RegSectorIO.Ints62 = CType(IOPerCapRatio, Double?)
                            Case "Ints63"
                                RegSectorIO.Ints63 = CType(IOPerCapRatio, Double?)
                            Case "Ints64"
                                RegSectorIO.Ints64 = CType(IOPerCapRatio, Double?)
                            Case "Ints65"
                                RegSectorIO.Ints65 = CType(IOPerCapRatio, Double?)
                            Case "Ints66"
                                RegSectorIO.Ints66 = CType(IOPerCapRatio, Double?)
                        End Select
                    Next
                Next

                ' Added once per region after all cells are filled. Skipped regions contribute
                ' nothing, so the set can hold fewer than NR records.
                VarReg.Add(RegSectorIO)

            Next

        End Sub

    End Class

End Module
