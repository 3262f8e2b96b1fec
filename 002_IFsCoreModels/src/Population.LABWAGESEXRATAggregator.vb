' Splits a labor total into female and male parts, and then into non-agricultural and informal
' parts, all matched by string key. LAPOPR times the female percentage gives the female total. The
' male total is LAPOPR minus that female total. Removing the agricultural percentage leaves
' non-agricultural labor, and applying the informal percentage read from the context gives
' informal male labor. Each step is an inner join, so a key missing from either input is dropped
' from the result, and a Nothing value on either side yields Nothing.
Imports IFs.Data
Imports INM = IFs.Core.Models.Commons

Partial Public Module Population

  Partial Public Class LABWAGESEXRATAggregator
    Inherits INM.PopWeightedAverageAggregator

        ''' <summary>
        ''' Reads LabInfPcntNAgMale for the context's first year under the aggregator's Policy and
        ''' applies it as a percentage to non-agricultural male labor; for example, 22.5
        ''' non-agricultural at 10 gives 2.25.
        ''' </summary>
        Private Function LabInfMal(cntx As IRebuildFacade, _
                                LAPOPR As IDictionary(Of String, Single?), _
                                LabAgrPcntTotFem As IDictionary(Of String, Single?), _
                                FEMSHRLAB As IDictionary(Of String, Single?)) As IDictionary(Of String, Single?)

            Dim leftSide = cntx.GetSlice("LabInfPcntNAgMale", cntx.FirstYear, MyBase.Policy)
            Dim rightSide = LabNAgMal(cntx, LAPOPR, LabAgrPcntTotFem, FEMSHRLAB)

            Return (From s0 In leftSide
                   Join s1 In rightSide On s0.Key Equals s1.Key
                   Let r = (s0.Value * s1.Value)
                   Let r2 = r / 100
                   Let s2 = s1.Key
                   Select New With {Key .Key = s2, .Value = CType(r2, Single?)}) _
                   .ToDictionary(Function(s) s.Key, Function(s) s.Value)

    End Function

    ''' <summary>
    ''' Keeps the non-agricultural part of female labor: with a female total of 20 and an
    ''' agricultural share of 25, (100 - 25) * 20 / 100 = 15.
    ''' </summary>
    Private Function LabNAgFem(cntx As IRebuildFacade, _
                                LAPOPR As IDictionary(Of String, Single?), _
                                LabAgrPcntTotFem As IDictionary(Of String, Single?), _
                                FEMSHRLAB As IDictionary(Of String, Single?)) As IDictionary(Of String, Single?)

            Dim leftSide = LabAgrPcntTotFem
            Dim rightSide = LabTotFem(cntx, LAPOPR, FEMSHRLAB)

            Return (From s0 In leftSide
                   Join s1 In rightSide On s0.Key Equals s1.Key
                   Let r = ((100 - s0.Value) * s1.Value)
                   Let r2 = r / 100
                   Let s2 = s1.Key
                   Select New With {Key .Key = s2, .Value = CType(r2, Single?)}) _
                   .ToDictionary(Function(s) s.Key, Function(s) s.Value)

    End Function

    ''' <summary>
    ''' Same formula as LabNAgFem but applied to the male total; with a male total of 30 and an
    ''' agricultural share of 25, the result is 22.5.
    ''' </summary>
    Private Function LabNAgMal(cntx As IRebuildFacade, _
                              LAPOPR As IDictionary(Of String, Single?), _
                              LabAgrPcntTotMale As IDictionary(Of String, Single?), _
                              FEMSHRLAB As IDictionary(Of String, Single?)) As IDictionary(Of String, Single?)

            Dim leftSide = LabAgrPcntTotMale
            Dim rightSide = LabTotMal(cntx, LAPOPR, FEMSHRLAB)

            Return (From s0 In leftSide
                   Join s1 In rightSide On s0.Key Equals s1.Key
                   Let r = ((100 - s0.Value) * s1.Value)
                   Let r2 = r / 100
                   Let s2 = s1.Key
                   Select New With {Key .Key = s2, .Value = CType(r2, Single?)}) _
                   .ToDictionary(Function(s) s.Key, Function(s) s.Value)


    End Function

    ''' <summary>
    ''' Female labor as a percentage share of LAPOPR: 50 with FEMSHRLAB 40 gives 20.
    ''' </summary>
    Private Function LabTotFem(cntx As IRebuildFacade, _
              LAPOPR As IDictionary(Of String, Single?), _
              FEMSHRLAB As IDictionary(Of String, Single?)) As IDictionary(Of String, Single?)

            Dim leftSide = LAPOPR
            Dim rightSide = FEMSHRLAB

            Return (From s0 In leftSide
                   Join s1 In rightSide On s0.Key Equals s1.Key
                   Let r = (s0.Value * s1.Value)
                   Let r2 = r / 100
                   Let s2 = s1.Key
                   Select New With {Key .Key = s2, .Value = CType(r2, Single?)}) _
                   .ToDictionary(Function(s) s.Key, Function(s) s.Value)


    End Function

    ''' <summary>
    ''' Male labor is what remains after the female part and recomputes LabTotFem, so 50 with 40
    ''' gives 30. There is no division by 100 because both sides are already in LAPOPR's units.
    ''' </summary>
    Private Function LabTotMal(cntx As IRebuildFacade, _
              LAPOPR As IDictionary(Of String, Single?), _
              FEMSHRLAB As IDictionary(Of String, Single?)) As IDictionary(Of String, Single?)

            Dim leftSide = LAPOPR
            Dim rightSide = LabTotFem(cntx, LAPOPR, FEMSHRLAB)

            Return (From s0 In leftSide
                   Join s1 In rightSide On s0.Key Equals s1.Key
                   Let r = s0.Value - s1.Value
                   Let s2 = s1.Key
                   Select New With {Key .Key = s2, .Value = CType(r, Single?)}) _
                   .ToDictionary(Function(s) s.Key, Function(s) s.Value)


    End Function

    End Class

End Module
