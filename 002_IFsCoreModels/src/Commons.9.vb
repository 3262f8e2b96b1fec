' Builds regional single-year-of-age population rows from country data, and loads per-country male
' and female age distributions from the database. RegPopSumSingleYear puts a floor under each
' country's age values. It then sums them over the countries that cntx.Regionalization assigns to
' each region number, and adds one new T row per region to the given DbSet.
' ReadPopAgeSingleDistCtry fills two caller-supplied dictionaries, keyed by country name and then
' by age key, with each stored value divided by 1000 and rounded to six decimals. Both methods use
' Dictionary.Add, so a repeated country name throws ArgumentException rather than being merged.
Imports System.Math
Imports Microsoft.EntityFrameworkCore
Imports IFs.Data

Partial Public Module Commons

#Region "Population tools"
    '==== Population system
    Friend Sub RegPopSumSingleYear(Of T As {IAgeSingleRegion, AgeSingleRegion, New})(
            ByVal VarCtry As IEnumerable(Of AgeSingleCountry),
            ByVal cntx As IRebuildFacade,
            ByVal VarReg As DbSet(Of T),
            ByVal TotCohorts As Integer)
        ' Works in three passes. The first builds per-country totals in SumPopCtry. The second
        ' forms per-region sums for ages 0 to TotCohorts inclusive, so a TotCohorts of 100 gives
        ' 101 ages. The third copies each region's sums into the Age properties of a new T and
        ' adds it to VarReg.
        Dim pop As AgeSingleCountry
        Dim x As Integer
        '
        '------method to adjust and save regional population to the Reg Dim in the sectoral matrix----
        '
        '--- get national total population
        Dim SumPopCtry = New Dictionary(Of String, Dictionary(Of String, Double?))
        ' Keys are built as "Age" followed by the age number. A country value is only used when
        ' its key in pop.Ages matches this form exactly; any other key is treated as missing for
        ' that country.
        Dim AgeVarString As String
        For Each pop In VarCtry
            ' Each country name must appear once in VarCtry, because Add throws on a repeated
            ' name.
            SumPopCtry.Add(pop.CountryName, New Dictionary(Of String, Double?))
            For Each item In pop.Ages
                ' The value is narrowed to Single here and again after AMAX, so stored totals keep
                ' only single precision. For example, 1234.5678901 is kept as about 1234.568.
                Dim tmp As Single? = CType(item.Value, Single?)
                ' A null age value is replaced by 0.001 before AMAX is applied with the same
                ' 0.001.
                If tmp Is Nothing Then tmp = CType(0.001, Single)
                SumPopCtry(pop.CountryName).Add(item.Key, CType(AMAX(CType(tmp, Double?), CType(0.001, Double)), Single))
            Next item
        Next
        '
        '...get regional totals and calculate shares, and...
        '...estimate regional pops from shares of regional pop ratios:
        '
        For x = 1 To cntx.GetDimension(1).Buckets.Count
            ' Both dictionaries are created inside the region loop, so sums and counts start from
            ' empty for every region number x.
            Dim SumPopReg, tmpSumPopReg As New Dictionary(Of String, Double?)

            ' Each pair maps a country name (Key) to a region number (Value), and every country
            ' whose value equals x is summed here. The name must also be a country in VarCtry, or
            ' the SumPopCtry lookup throws KeyNotFoundException.
            For Each reg In cntx.Regionalization.Where(Function(y) y.Value = x)

                For iage = 0 To TotCohorts
                    ' The same key format is used to read SumPopCtry and to write the regional
                    ' dictionaries, so both sides must agree on "AgeN".
                    AgeVarString = "Age" + iage.ToString
                    ' The first country of a region seeds each age entry with a count of 1. If
                    ' that country lacks the age, the seed is 0.001. Later countries that lack the
                    ' age are skipped and do not raise the count. For example, with A = 0.001
                    ' (missing) and B = 20, the result is 20.001.
                    If SumPopReg.ContainsKey(AgeVarString) Then
                        If SumPopCtry(reg.Key).ContainsKey(AgeVarString) Then
                            SumPopReg(AgeVarString) += SumPopCtry(reg.Key)(AgeVarString)
                            tmpSumPopReg(AgeVarString) += 1
                        End If
                    Else
                        If SumPopCtry(reg.Key).ContainsKey(AgeVarString) Then
                            SumPopReg.Add(AgeVarString, SumPopCtry(reg.Key)(AgeVarString))
                            tmpSumPopReg.Add(AgeVarString, 1)
                        Else
                            SumPopReg.Add(AgeVarString, 0.001)
                            tmpSumPopReg.Add(AgeVarString, 1)
                        End If
                    End If
                Next iage

            Next reg
            '
            '------add variables and values to Reg Dimension----
            Dim POPRegion As New T
            ' The loop counter x serves as RegionId and, narrowed to Int16, as the key for the
            ' region name in Buckets. Regions are therefore numbered 1 through the bucket count.
            POPRegion.RegionName = cntx.GetDimension(1).Buckets(CType(x, Int16))
            POPRegion.RegionId = x
            ' VarPopRegion holds exactly one entry per age from 0 to TotCohorts, so the property
            ' copy below can read every key it asks for.
            Dim VarPopRegion As New Dictionary(Of String, Double?)
            For eage = 0 To TotCohorts
                AgeVarString = "Age" + eage.ToString
                ' Every age key exists in tmpSumPopReg only if at least one country was mapped to
                ' region x. For a region with no countries, this lookup throws
                ' KeyNotFoundException, so each region number needs at least one country in
                ' Regionalization.
                If tmpSumPopReg(AgeVarString) > 0 Then
                    ' This is the sum of country values. For example, Age5
                    ' values of 10 and 20 give 30.
                    VarPopRegion.Add(AgeVarString, SumPopReg(AgeVarString))
                Else
                    VarPopRegion.Add(AgeVarString, Nothing)
                End If
            Next eage

            ' Only ages 0 to 100 have properties. With TotCohorts above 100, the extra totals
            ' are computed and then dropped. Below 100, the higher Age properties keep their
            ' defaults.
            For lage = 0 To TotCohorts
                AgeVarString = "Age" + lage.ToString
                ' T exposes ages as separate properties rather than a collection, so each age
                ' needs its own Case. Adding an age property to the model also requires a new Case
                ' here.
                Select Case lage
                    Case 0 : POPRegion.Age0 = VarPopRegion(AgeVarString)
                    Case 1 : POPRegion.Age1 = VarPopRegion(AgeVarString)
                    Case 2 : POPRegion.Age2 = VarPopRegion(AgeVarString)
                    Case 3 : POPRegion.Age3 = VarPopRegion(AgeVarString)
                    Case 4 : POPRegion.Age4 = VarPopRegion(AgeVarString)
                    Case 5 : POPRegion.Age5 = VarPopRegion(AgeVarString)
                    Case 6 : POPRegion.Age6 = VarPopRegion(AgeVarString)
                    Case 7 : POPRegion.Age7 = VarPopRegion(AgeVarString)
                    Case 8 : POPRegion.Age8 = VarPopRegion(AgeVarString)
                    Case 9 : POPRegion.Age9 = VarPopRegion(AgeVarString)
                    Case 10 : POPRegion.Age10 = VarPopRegion(AgeVarString)
                    Case 11 : POPRegion.Age11 = VarPopRegion(AgeVarString)
                    Case 12 : POPRegion.Age12 = VarPopRegion(AgeVarString)
                    Case 13 : POPRegion.Age13 = VarPopRegion(AgeVarString)
                    Case 14 : POPRegion.Age14 = VarPopRegion(AgeVarString)
                    Case 15 : POPRegion.Age15 = VarPopRegion(AgeVarString)
                    Case 16 : POPRegion.Age16 = VarPopRegion(AgeVarString)
                    Case 17 : POPRegion.Age17 = VarPopRegion(AgeVarString)
                    Case 18 : POPRegion.Age18 = VarPopRegion(AgeVarString)
                    Case 19 : POPRegion.Age19 = VarPopRegion(AgeVarString)
                    Case 20 : POPRegion.Age20 = VarPopRegion(AgeVarString)
                    Case 21 : POPRegion.Age21 = VarPopRegion(AgeVarString)
                    Case 22 : POPRegion.Age22 = VarPopRegion(AgeVarString)
                    Case 23 : POPRegion.Age23 = VarPopRegion(AgeVarString)
                    Case 24 : POPRegion.Age24 = VarPopRegion(AgeVarString)
                    Case 25 : POPRegion.Age25 = VarPopRegion(AgeVarString)
                    Case 26 : POPRegion.Age26 = VarPopRegion(AgeVarString)
                    Case 27 : POPRegion.Age27 = VarPopRegion(AgeVarString)
                    Case 28 : POPRegion.Age28 = VarPopRegion(AgeVarString)
                    Case 29 : POPRegion.Age29 = VarPopRegion(AgeVarString)
                    Case 30 : POPRegion.Age30 = VarPopRegion(AgeVarString)
                    Case 31 : POPRegion.Age31 = VarPopRegion(AgeVarString)
                    Case 32 : POPRegion.Age32 = VarPopRegion(AgeVarString)
                    Case 33 : POPRegion.Age33 = VarPopRegion(AgeVarString)
                    Case 34 : POPRegion.Age34 = VarPopRegion(AgeVarString)
                    Case 35 : POPRegion.Age35 = VarPopRegion(AgeVarString)
                    Case 36 : POPRegion.Age36 = VarPopRegion(AgeVarString)
                    Case 37 : POPRegion.Age37 = VarPopRegion(AgeVarString)
                    Case 38 : POPRegion.Age38 = VarPopRegion(AgeVarString)
                    Case 39 : POPRegion.Age39 = VarPopRegion(AgeVarString)
                    Case 40 : POPRegion.Age40 = VarPopRegion(AgeVarString)
                    Case 41 : POPRegion.Age41 = VarPopRegion(AgeVarString)
                    Case 42 : POPRegion.Age42 = VarPopRegion(AgeVarString)
                    Case 43 : POPRegion.Age43 = VarPopRegion(AgeVarString)
                    Case 44 : POPRegion.Age44 = VarPopRegion(AgeVarString)
                    Case 45 : POPRegion.Age45 = VarPopRegion(AgeVarString)
                    Case 46 : POPRegion.Age46 = VarPopRegion(AgeVarString)
                    Case 47 : POPRegion.Age47 = VarPopRegion(AgeVarString)
                    Case 48 : POPRegion.Age48 = VarPopRegion(AgeVarString)
                    Case 49 : POPRegion.Age49 = VarPopRegion(AgeVarString)
                    Case 50 : POPRegion.Age50 = VarPopRegion(AgeVarString)
                    Case 51 : POPRegion.Age51 = VarPopRegion(AgeVarString)
                    Case 52 : POPRegion.Age52 = VarPopRegion(AgeVarString)
                    Case 53 : POPRegion.Age53 = VarPopRegion(AgeVarString)
                    Case 54 : POPRegion.Age54 = VarPopRegion(AgeVarString)
                    Case 55 : POPRegion.Age55 = VarPopRegion(AgeVarString)
                    Case 56 : POPRegion.Age56 = VarPopRegion(AgeVarString)
                    Case 57 : POPRegion.Age57 = VarPopRegion(AgeVarString)
                    Case 58 : POPRegion.Age58 = VarPopRegion(AgeVarString)
                    Case 59 : POPRegion.Age59 = VarPopRegion(AgeVarString)
                    Case 60 : POPRegion.Age60 = VarPopRegion(AgeVarString)
                    Case 61 : POPRegion.Age61 = VarPopRegion(AgeVarString)
                    Case 62 : POPRegion.Age62 = VarPopRegion(AgeVarString)
                    Case 63 : POPRegion.Age63 = VarPopRegion(AgeVarString)
                    Case 64 : POPRegion.Age64 = VarPopRegion(AgeVarString)
                    Case 65 : POPRegion.Age65 = VarPopRegion(AgeVarString)
                    Case 66 : POPRegion.Age66 = VarPopRegion(AgeVarString)
                    Case 67 : POPRegion.Age67 = VarPopRegion(AgeVarString)
                    Case 68 : POPRegion.Age68 = VarPopRegion(AgeVarString)
                    Case 69 : POPRegion.Age69 = VarPopRegion(AgeVarString)
                    Case 70 : POPRegion.Age70 = VarPopRegion(AgeVarString)
                    Case 71 : POPRegion.Age71 = VarPopRegion(AgeVarString)
                    Case 72 : POPRegion.Age72 = VarPopRegion(AgeVarString)
                    Case 73 : POPRegion.Age73 = VarPopRegion(AgeVarString)
                    Case 74 : POPRegion.Age74 = VarPopRegion(AgeVarString)
                    Case 75 : POPRegion.Age75 = VarPopRegion(AgeVarString)
                    Case 76 : POPRegion.Age76 = VarPopRegion(AgeVarString)
                    Case 77 : POPRegion.Age77 = VarPopRegion(AgeVarString)
                    Case 78 : POPRegion.Age78 = VarPopRegion(AgeVarString)
                    Case 79 : POPRegion.Age79 = VarPopRegion(AgeVarString)
                    Case 80 : POPRegion.Age80 = VarPopRegion(AgeVarString)
                    Case 81 : POPRegion.Age81 = VarPopRegion(AgeVarString)
                    Case 82 : POPRegion.Age82 = VarPopRegion(AgeVarString)
                    Case 83 : POPRegion.Age83 = VarPopRegion(AgeVarString)
                    Case 84 : POPRegion.Age84 = VarPopRegion(AgeVarString)
                    Case 85 : POPRegion.Age85 = VarPopRegion(AgeVarString)
                    Case 86 : POPRegion.Age86 = VarPopRegion(AgeVarString)
                    Case 87 : POPRegion.Age87 = VarPopRegion(AgeVarString)
                    Case 88 : POPRegion.Age88 = VarPopRegion(AgeVarString)
                    Case 89 : POPRegion.Age89 = VarPopRegion(AgeVarString)
                    Case 90 : POPRegion.Age90 = VarPopRegion(AgeVarString)
                    Case 91 : POPRegion.Age91 = VarPopRegion(AgeVarString)
                    Case 92 : POPRegion.Age92 = VarPopRegion(AgeVarString)
                    Case 93 : POPRegion.Age93 = VarPopRegion(AgeVarString)
                    Case 94 : POPRegion.Age94 = VarPopRegion(AgeVarString)
                    Case 95 : POPRegion.Age95 = VarPopRegion(AgeVarString)
                    Case 96 : POPRegion.Age96 = VarPopRegion(AgeVarString)
                    Case 97 : POPRegion.Age97 = VarPopRegion(AgeVarString)
                    Case 98 : POPRegion.Age98 = VarPopRegion(AgeVarString)
                    Case 99 : POPRegion.Age99 = VarPopRegion(AgeVarString)
                    Case 100 : POPRegion.Age100 = VarPopRegion(AgeVarString)
                End Select
            Next lage
            ' Add only marks the new row for insertion in the DbSet, and nothing reaches the
            ' database until the owning context saves. Calling this method again for the same data
            ' adds a second set of region rows.
            VarReg.Add(POPRegion)
        Next x
    End Sub

    ''' <summary>
    ''' Fills the two caller-owned dictionaries in place, with male rows going into cagedstM and
    ''' female rows into cagedstF. Each is keyed by country name and then by the row's own age keys.
    ''' The dictionaries must not already hold a country being read, and a table must not repeat a
    ''' country name, because Add throws in both cases.
    ''' </summary>
    Friend Sub ReadPopAgeSingleDistCtry(ByRef cagedstM As Dictionary(Of String, Dictionary(Of String, Single?)),
                                        ByRef cagedstF As Dictionary(Of String, Dictionary(Of String, Single?)),
                                        ByRef cntx As IRebuildFacade,
                                        ByRef db As IFsContext)
        Dim x As KeyValuePair(Of String, Double)

        ' Historic and non-historic modes read the same two tables and apply the same null
        ' default, scaling and rounding.
        If cntx.HistoricMode Then
            For Each item In db.PopAgeSingleCountryMale
                ' A new inner dictionary is created per country row, so each country's ages are
                ' stored separately from every other country's.
                cagedstM.Add(item.CountryName, New Dictionary(Of String, Single?))
                For Each x In item.Ages
                    ' A missing value becomes 0.001 before scaling. Each value is then divided by
                    ' 1000 and rounded to six decimals. For example, 2500 becomes 2.5, 1234567
                    ' becomes 1234.567, and the 0.001 default becomes 0.000001. A stored 0.0004
                    ' gives 0.0000004, which rounds to 0.
                    Dim tmp As Single? = x.Value
                    If tmp Is Nothing Then tmp = CType(0.001, Single)
                    cagedstM(item.CountryName).Add(x.Key,
                                                   Math.Round(CType(CType(tmp, Double?) / 1000, Single), 6))
                Next
            Next
            ' Female rows are read after the male table, with the same per-country layout and
            ' conversion, into cagedstF.
            For Each item In db.PopAgeSingleCountryFemale
                cagedstF.Add(item.CountryName, New Dictionary(Of String, Single?))
                For Each x In item.Ages
                    Dim tmp As Single? = x.Value
                    If tmp Is Nothing Then tmp = CType(0.001, Single)
                    cagedstF(item.CountryName).Add(x.Key,
                                                   Math.Round(CType(CType(tmp, Double?) / 1000, Single), 6))
                Next
            Next
        Else
            ' Male rows go into cagedstM with the same 0.001 default, division by 1000 and
            ' six-decimal rounding as in historic mode.
            For Each item In db.PopAgeSingleCountryMale
                cagedstM.Add(item.CountryName, New Dictionary(Of String, Single?))
                For Each x In item.Ages
                    Dim tmp As Single? = x.Value
                    If tmp Is Nothing Then tmp = CType(0.001, Single)
                    cagedstM(item.CountryName).Add(x.Key,
                                                   Math.Round(CType(CType(tmp, Double?) / 1000, Single), 6))
                Next
            Next
            ' Female rows go into cagedstF exactly as in the historic branch, so results do not
            ' depend on HistoricMode.
            For Each item In db.PopAgeSingleCountryFemale
                cagedstF.Add(item.CountryName, New Dictionary(Of String, Single?))
                For Each x In item.Ages
                    Dim tmp As Single? = x.Value
                    If tmp Is Nothing Then tmp = CType(0.001, Single)
                    cagedstF(item.CountryName).Add(x.Key,
                                                   Math.Round(CType(CType(tmp, Double?) / 1000, Single), 6))
                Next
            Next
        End If
    End Sub

#End Region

End Module
