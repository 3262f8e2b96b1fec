' Builds one row of sector-by-sector intersectoral values for one country and adds it to the
' Entity Framework set it is given. Two nested loops walk the matrix Vals from 1 to cntx.NSec in
' both dimensions. Each (j, m) pair becomes a field name such as "Ints23", and the cell is copied
' into the matching property of the new row. Missing cells are stored as null. Only pairs built
' from sectors 1 to 6 have a matching case.
Option Explicit On
Option Strict On
Imports IFs.Data
Imports IFs.Core
Partial Public Module Economy

    Partial Public Class EconomicAggregator
        Inherits Commons.GdpWeightedAverageAggregator

        ''' <summary>
        ''' The constraints let the method create a row with New T() and fill the Ints properties it
        ''' inherits from Data.GTAPIOAgg. Vals is read from index 1 up to NSec in each dimension and
        ''' index 0 is never read, so each bound must be at least NSec.
        ''' </summary>
        Friend Sub SaveIntsValsToIFsDb(Of T As {IGTAPIOAgg, Data.GTAPIOAgg, New})(ByVal sCtryName As String, ByVal sFIPS_Code As String, ByVal cntx As IRebuildFacade, ByVal ValTbl As Microsoft.EntityFrameworkCore.DbSet(Of T), ByVal Vals(,) As Single?)

            ' Country and code are set once here, so each call yields exactly one row whatever the
            ' value of NSec.
            Dim ValobjNew = New T() With {.Country = sCtryName, .FIPS_CODE = sFIPS_Code}


            ' Holds the property name built for the current cell and is overwritten on every pass.
            Dim sname As String 'varname
            ' If NSec is zero or negative, neither loop runs and the row is added with only the
            ' country fields set.
            For j As Integer = 1 To cntx.NSec
                For m As Integer = 1 To cntx.NSec
                    ' Integer.ToString has no padding or spaces, so the Trim calls change nothing.
                    ' For j = 2 and m = 3 this gives "Ints23". Two-digit sectors give names such
                    ' as "Ints110", which match no case.
                    sname = "Ints" & j.ToString.Trim & m.ToString.Trim

                    ' j is the first index of Vals and picks the leading digit, and m picks the
                    ' trailing digit. So Vals(4, 1) goes to Ints41, not Ints14. There is no Case
                    ' Else, so any name outside 11 to 66 leaves that cell out without an error.
                    Select Case sname
                        Case "Ints11"
                            ' The If keeps a null cell as null and widens any other Single to
                            ' Double. Widening keeps the Single's binary value, so 0.1F is stored
                            ' as about 0.100000001490116. The cast to Data.GTAPIOAgg is how the
                            ' Ints property is reached.
                            CType(ValobjNew, Data.GTAPIOAgg).Ints11 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints12"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints12 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints13"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints13 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints14"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints14 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints15"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints15 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints16"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints16 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints21"
                            ' Each group of six cases covers one row of the matrix. This group is
                            ' j = 2, with m running from 1 to 6.
                            CType(ValobjNew, Data.GTAPIOAgg).Ints21 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints22"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints22 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints23"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints23 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints24"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints24 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints25"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints25 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints26"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints26 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints31"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints31 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints32"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints32 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints33"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints33 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints34"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints34 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints35"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints35 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints36"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints36 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints41"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints41 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints42"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints42 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints43"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints43 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints44"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints44 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints45"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints45 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints46"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints46 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints51"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints51 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints52"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints52 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints53"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints53 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints54"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints54 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints55"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints55 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints56"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints56 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints61"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints61 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints62"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints62 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints63"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints63 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints64"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints64 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints65"
                            CType(ValobjNew, Data.GTAPIOAgg).Ints65 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                        Case "Ints66"
                            ' This is the last case, Vals(6, 6). It only runs when NSec is at
                            ' least 6, so with NSec = 4 the fifth and sixth rows and columns stay
                            ' unset.
                            CType(ValobjNew, Data.GTAPIOAgg).Ints66 = If(Vals(j, m) Is Nothing, CType(Nothing, Double?), CType(Vals(j, m), Double))
                    End Select 'sname

                Next ' m as integer = 1 to cntx.nSec
            Next 'j
            ' Add only makes the context track the row as Added. The row reaches the database when
            ' the context saves its changes. Nothing here looks for an existing row for the same
            ' country, so calling the method twice for one country adds two rows.
            ValTbl.Add(ValobjNew)

        End Sub 'SaveIntsValsToIFsDb


    End Class 'EconomicAggregator
End Module 'Economy
