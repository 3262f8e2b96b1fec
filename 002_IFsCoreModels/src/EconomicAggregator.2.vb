' Builds one input-output row of type T for a single country and queues it for insertion into an
' Entity Framework Core table. The method reads that country's sector-by-sector matrix from a
' dictionary and copies each cell into the row's matching Ints property. The sector count comes
' from the facade. Nothing is written to the database until the owning context saves changes
' elsewhere.
Imports IFs.Data
Imports Microsoft.EntityFrameworkCore

Partial Public Module Economy

    Partial Public Class EconomicAggregator
        Inherits Commons.GdpWeightedAverageAggregator

        ''' <summary>
        ''' Vals must contain sCtryName, or the lookup throws KeyNotFoundException. Its matrix must
        ''' accept indices 1 through cntx.NSec in both dimensions. Because T is constrained to
        ''' GTAPIOAgg, the casts below always succeed.
        ''' </summary>
        Friend Sub SaveIntsCtryValsToIFsDb(Of T As {IGTAPIOAgg, GTAPIOAgg, New})(sCtryName As String, sFIPS_Code As String, cntx As IRebuildFacade, ValTbl As DbSet(Of T), Vals As Dictionary(Of String, Single?(,)))
            ' A fresh row is created on every call, so calling this twice for the same country
            ' queues two rows.
            Dim c As New T()
            c.Country = sCtryName
            c.FIPS_CODE = sFIPS_Code
            ' Both loops use the same sector count, so only a square block of the matrix is read.
            Dim GTAP_sctr = cntx.NSec
            Dim fld As String
            ' If NSec is zero, neither loop runs. The row is still added, carrying only Country
            ' and FIPS_CODE.
            For s1 = 1 To GTAP_sctr
                For s2 = 1 To cntx.NSec
                    ' The field name joins the two indices with no separator. For example, s1=2
                    ' and s2=5 give "Ints25", so matrix cell (2,5) goes to property Ints25.
                    fld = "Ints" & s1.ToString.Trim & s2.ToString.Trim
                    ' Only the index pairs 1 through 6 have a Case. Any other pair, such as s1=1
                    ' and s2=7 ("Ints17"), or s1=1 and s2=10 ("Ints110"), matches nothing. Those
                    ' cells are skipped without error.
                    Select Case fld
                        Case "Ints11"
                            ' Null matrix cells are copied as Nothing, which leaves the property
                            ' empty rather than zero.
                            CType(c, GTAPIOAgg).Ints11 = Vals(sCtryName)(s1, s2)
                        Case "Ints12"
                            CType(c, GTAPIOAgg).Ints12 = Vals(sCtryName)(s1, s2)
                        Case "Ints13"
                            CType(c, GTAPIOAgg).Ints13 = Vals(sCtryName)(s1, s2)
                        Case "Ints14"
                            CType(c, GTAPIOAgg).Ints14 = Vals(sCtryName)(s1, s2)
                        Case "Ints15"
                            CType(c, GTAPIOAgg).Ints15 = Vals(sCtryName)(s1, s2)
                        Case "Ints16"
                            CType(c, GTAPIOAgg).Ints16 = Vals(sCtryName)(s1, s2)
                        Case "Ints21"
                            CType(c, GTAPIOAgg).Ints21 = Vals(sCtryName)(s1, s2)
                        Case "Ints22"
                            CType(c, GTAPIOAgg).Ints22 = Vals(sCtryName)(s1, s2)
                        Case "Ints23"
                            CType(c, GTAPIOAgg).Ints23 = Vals(sCtryName)(s1, s2)
                        Case "Ints24"
                            CType(c, GTAPIOAgg).Ints24 = Vals(sCtryName)(s1, s2)
                        Case "Ints25"
                            CType(c, GTAPIOAgg).Ints25 = Vals(sCtryName)(s1, s2)
                        Case "Ints26"
                            CType(c, GTAPIOAgg).Ints26 = Vals(sCtryName)(s1, s2)
                        Case "Ints31"
                            CType(c, GTAPIOAgg).Ints31 = Vals(sCtryName)(s1, s2)
                        Case "Ints32"
                            CType(c, GTAPIOAgg).Ints32 = Vals(sCtryName)(s1, s2)
                        Case "Ints33"
                            CType(c, GTAPIOAgg).Ints33 = Vals(sCtryName)(s1, s2)
                        Case "Ints34"
                            CType(c, GTAPIOAgg).Ints34 = Vals(sCtryName)(s1, s2)
                        Case "Ints35"
                            CType(c, GTAPIOAgg).Ints35 = Vals(sCtryName)(s1, s2)
                        Case "Ints36"
                            CType(c, GTAPIOAgg).Ints36 = Vals(sCtryName)(s1, s2)
                        Case "Ints41"
                            CType(c, GTAPIOAgg).Ints41 = Vals(sCtryName)(s1, s2)
                        Case "Ints42"
                            CType(c, GTAPIOAgg).Ints42 = Vals(sCtryName)(s1, s2)
                        Case "Ints43"
                            CType(c, GTAPIOAgg).Ints43 = Vals(sCtryName)(s1, s2)
                        Case "Ints44"
                            CType(c, GTAPIOAgg).Ints44 = Vals(sCtryName)(s1, s2)
                        Case "Ints45"
                            CType(c, GTAPIOAgg).Ints45 = Vals(sCtryName)(s1, s2)
                        Case "Ints46"
                            CType(c, GTAPIOAgg).Ints46 = Vals(sCtryName)(s1, s2)
                        Case "Ints51"
                            CType(c, GTAPIOAgg).Ints51 = Vals(sCtryName)(s1, s2)
                        Case "Ints52"
                            CType(c, GTAPIOAgg).Ints52 = Vals(sCtryName)(s1, s2)
                        Case "Ints53"
                            CType(c, GTAPIOAgg).Ints53 = Vals(sCtryName)(s1, s2)
                        Case "Ints54"
                            CType(c, GTAPIOAgg).Ints54 = Vals(sCtryName)(s1, s2)
                        Case "Ints55"
                            CType(c, GTAPIOAgg).Ints55 = Vals(sCtryName)(s1, s2)
                        Case "Ints56"
                            CType(c, GTAPIOAgg).Ints56 = Vals(sCtryName)(s1, s2)
                        Case "Ints61"
                            CType(c, GTAPIOAgg).Ints61 = Vals(sCtryName)(s1, s2)
                        Case "Ints62"
                            CType(c, GTAPIOAgg).Ints62 = Vals(sCtryName)(s1, s2)
                        Case "Ints63"
                            CType(c, GTAPIOAgg).Ints63 = Vals(sCtryName)(s1, s2)
                        Case "Ints64"
                            CType(c, GTAPIOAgg).Ints64 = Vals(sCtryName)(s1, s2)
                        Case "Ints65"
                            CType(c, GTAPIOAgg).Ints65 = Vals(sCtryName)(s1, s2)
                        Case "Ints66"
                            CType(c, GTAPIOAgg).Ints66 = Vals(sCtryName)(s1, s2)
                    End Select
                Next s2
            Next s1
            ' Add only marks the row as Added in the context's change tracker. Persistence needs a
            ' later SaveChanges call on the context that owns ValTbl.
            ValTbl.Add(c)
        End Sub

    End Class

End Module
