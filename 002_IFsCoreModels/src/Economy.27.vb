' Copies in-memory economic arrays into Entity Framework entity sets and resets the aggregator's
' government-spending dictionaries. Three generic routines each create entities of a caller-chosen
' type T, fill them from 1-based arrays sized by the sector and matrix counts of the
' IRebuildFacade, and add them to a DbSet. They only call Add, so the rows reach the database only
' when the caller saves the context. NewGovConAggregator swaps every spending dictionary for an
' empty one and clears the processedGovCon flag, so accumulated values from an earlier pass are
' dropped.
Option Strict Off

Imports IFs.Data
Imports Microsoft.Data.Sqlite
Imports Microsoft.EntityFrameworkCore
Imports NLog

Imports Commons = IFs.Core.Models.Commons
Imports Demographics = IFs.Core.Models.Demographics
Imports Env = IFs.Core.Models.Environment
Imports Ixc = IFs.Core.Models.IxC
Imports Resources = IFs.Core.Models.Resources
Imports Techno = IFs.Core.Models.Technology
Imports Trans = IFs.Core.Models.Transportation

Partial Public Module Economy
    Partial Public Class EconomicAggregator
        Inherits Commons.GdpWeightedAverageAggregator

        ''' <summary>
        ''' Builds one row for a country from four per-sector arrays: land, unskilled labor, skilled
        ''' labor and capital. Each array is read at indexes 1 to NSec, so element 0 is ignored and
        ''' the array needs at least NSec+1 elements.
        ''' </summary>
        Friend Sub SaveGTAPValAddValsToIFsDb(Of T As {IGTAPValueAdd, GTAPValueAdd, New})(sCtryName As String, sFIPS_Code As String, cntx As IRebuildFacade, ValTbl As DbSet(Of T), Vals() As Single?, Vals2() As Single?, Vals3() As Single?, Vals4() As Single?)
            Dim ct As New T With {.Country = sCtryName,
                                  .FIPS_CODE = sFIPS_Code}
            Dim ColName As String

            ' The generated column name only matches sectors 1 to 6, and Vals(s) is read only
            ' inside a matching case. With NSec = 8, sectors 7 and 8 match no case, are skipped
            ' without reading the array, and leave their properties at the default of T.
            For s As Integer = 1 To cntx.NSec
                ColName = "Land" + s.ToString.Trim
                Select Case ColName
                    Case "Land1"
                        ct.Land1 = Vals(s)
                    Case "Land2"
                        ct.Land2 = Vals(s)
                    Case "Land3"
                        ct.Land3 = Vals(s)
                    Case "Land4"
                        ct.Land4 = Vals(s)
                    Case "Land5"
                        ct.Land5 = Vals(s)
                    Case "Land6"
                        ct.Land6 = Vals(s)
                End Select
            Next

            ' The same name-to-property mapping is repeated for the other three factor arrays,
            ' with the same limit of six sectors.
            For s As Integer = 1 To cntx.NSec
                ColName = "UnskilledLabor" + s.ToString.Trim
                Select Case ColName
                    Case "UnskilledLabor1"
                        ct.UnskilledLabor1 = Vals2(s)
                    Case "UnskilledLabor2"
                        ct.UnskilledLabor2 = Vals2(s)
                    Case "UnskilledLabor3"
                        ct.UnskilledLabor3 = Vals2(s)
                    Case "UnskilledLabor4"
                        ct.UnskilledLabor4 = Vals2(s)
                    Case "UnskilledLabor5"
                        ct.UnskilledLabor5 = Vals2(s)
                    Case "UnskilledLabor6"
                        ct.UnskilledLabor6 = Vals2(s)
                End Select
            Next

            For s As Integer = 1 To cntx.NSec
                ColName = "SkilledLabor" + s.ToString.Trim
                Select Case ColName
                    Case "SkilledLabor1"
                        ct.SkilledLabor1 = Vals3(s)
                    Case "SkilledLabor2"
                        ct.SkilledLabor2 = Vals3(s)
                    Case "SkilledLabor3"
                        ct.SkilledLabor3 = Vals3(s)
                    Case "SkilledLabor4"
                        ct.SkilledLabor4 = Vals3(s)
                    Case "SkilledLabor5"
                        ct.SkilledLabor5 = Vals3(s)
                    Case "SkilledLabor6"
                        ct.SkilledLabor6 = Vals3(s)
                End Select
            Next

            For s As Integer = 1 To cntx.NSec
                ColName = "Capital" + s.ToString.Trim
                Select Case ColName
                    Case "Capital1"
                        ct.Capital1 = Vals4(s)
                    Case "Capital2"
                        ct.Capital2 = Vals4(s)
                    Case "Capital3"
                        ct.Capital3 = Vals4(s)
                    Case "Capital4"
                        ct.Capital4 = Vals4(s)
                    Case "Capital5"
                        ct.Capital5 = Vals4(s)
                    Case "Capital6"
                        ct.Capital6 = Vals4(s)
                End Select
            Next

            ' Add only begins tracking the entity. A single row per call is written when the
            ' context is saved.
            ValTbl.Add(ct)
        End Sub

        ''' <summary>
        ''' Adds one row per pair of matrix and row sector, NIOMatrices × NSec rows in all. For
        ''' example, 2 matrices and 6 sectors give 12 rows. Vals is indexed as (row sector, column
        ''' sector, matrix), and the column sectors are fixed at 1 to 6 whatever NSec is.
        ''' </summary>
        Friend Sub SaveGenIOMatValsToIFsDb(Of T As {IIOMatCalc, IOMatCalc, New})(cntx As IRebuildFacade, ValTbl As DbSet(Of T), Vals(,,) As Single?, IOThresholds() As Single?)
            Dim dblThresh As Single?
            Dim mt As T

            For m As Integer = 1 To cntx.NIOMatrices
                ' The threshold depends only on the matrix, so it is read once and shared by every
                ' row of that matrix.
                dblThresh = IOThresholds(m)
                For i As Integer = 1 To cntx.NSec
                    ' Each row needs a fresh instance because DbSet.Add tracks object instances.
                    ' Reusing one object would leave a single tracked row holding only the last
                    ' values.
                    mt = New T()
                    With mt
                        .AGSector = Vals(i, 1, m)
                        .PESector = Vals(i, 2, m)
                        .RMSector = Vals(i, 3, m)
                        .MNSector = Vals(i, 4, m)
                        .SRSector = Vals(i, 5, m)
                        .ICSector = Vals(i, 6, m)
                        .Threshold = dblThresh
                        .Matrix = m
                        .RowSector = i
                    End With
                    ValTbl.Add(mt)
                Next
            Next

        End Sub

        ''' <summary>
        ''' Adds one row per matrix. Vals is indexed as (sector, matrix), and the six sector columns
        ''' are always read, whatever NSec is.
        ''' </summary>
        Friend Sub SaveGenIOLabValsToIFsDb(Of T As {IIOLabC, IOLabC, New})(cntx As IRebuildFacade, ValTbl As DbSet(Of T), Vals(,) As Single?, IOThresholds() As Single?, sCoeff As String)
            Dim dblThresh As Single?
            Dim lt As T

            For m As Integer = 1 To cntx.NIOMatrices
                lt = New T
                dblThresh = IOThresholds(m)

                With lt
                    .AGSector = Vals(1, m)
                    .PESector = Vals(2, m)
                    .RMSector = Vals(3, m)
                    .MNSector = Vals(4, m)
                    .SRSector = Vals(5, m)
                    .ICSector = Vals(6, m)
                    .Threshold = dblThresh
                    ' The coefficient label is the caller's prefix followed by the matrix number,
                    ' so the prefix "Coef" with m = 3 gives "Coef3".
                    .Coefficient = sCoeff & m.ToString
                End With
                ValTbl.Add(lt)
            Next

        End Sub


        ''' <summary>
        ''' Assigns new empty dictionaries instead of clearing the old ones, so any outside
        ''' reference to a previous dictionary keeps its old contents.
        ''' </summary>
        Public Sub NewGovConAggregator()
            GExpDef = New Dictionary(Of String, Single?)
            GExpHl = New Dictionary(Of String, Single?)
            PrivExpHl = New Dictionary(Of String, Single?)
            TExpHl = New Dictionary(Of String, Single?)
            GExpEd = New Dictionary(Of String, Single?)
            GExpRandD = New Dictionary(Of String, Single?)
            ExpRandDTot = New Dictionary(Of String, Single?)
            GExpHlCen = New Dictionary(Of String, Single?)
            GExpHlTot = New Dictionary(Of String, Single?)
            GExpEdCen = New Dictionary(Of String, Single?)
            GExpEdTot = New Dictionary(Of String, Single?)
            GExpInfra = New Dictionary(Of String, Single?)
            GExpInfraOther = New Dictionary(Of String, Single?)
            GExpOt = New Dictionary(Of String, Single?)
            GExpHlLocal = New Dictionary(Of String, Single?)
            GExpEdLocal = New Dictionary(Of String, Single?)
            CXARMS = New Dictionary(Of String, Single?)
            CMARMS = New Dictionary(Of String, Single?)
            CMILEXPSTOCK = New Dictionary(Of String, Single?)
            processedGovCon = False
        End Sub

    End Class
End Module
