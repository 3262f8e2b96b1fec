Imports IFs.Data

Partial Public Module Economy

    Partial Public Class EconomicAggregator

        ''' <summary>
        ''' People below a low poverty line in a country, in the units of CPOP. Historic mode takes
        ''' the line's regression on GDP per capita, held within 0 to 90 percent; otherwise the
        ''' most recent data point is carried to the first year along the same function.
        ''' </summary>
        Private Function CalcCINCOMELTXXXLow(ByVal FuncName As String, ByVal country As String, ByVal valtbl As IDictionary(Of String, Single?()), ByVal years() As Short,
                                             ByVal tbldriver As IDictionary(Of String, Single?()), ByVal yearsDrv() As Short, ByVal estimator As SeriesEstimator, ByVal cntx As IRebuildFacade) As Single?
            Dim estimate As Single?
            If cntx.HistoricMode Then
                estimate = estimator.Invoke(country)
                estimate = Amin(estimate, 90.0F)
                estimate = AMAX(estimate, 0.0F)
            Else
                estimate = EstimateFromMostRecentRevBBH(CGDPPCP(country), cntx.FirstYear, valtbl, years, tbldriver, yearsDrv, country, FuncName, cntx, 100.0F, 0.0F, "Div", 1000.0, 100, True)
            End If
            Return estimate / 100 * CPOP(country)
        End Function

        ''' <summary>
        ''' People below a higher poverty line (LineValue dollars a day), estimated as for the low
        ''' lines. Where no estimate exists but the next lower line has poor people, the count comes
        ''' from a lognormal fit to that line's share: sigma = √2·Φ⁻¹((Gini+1)/2) and mu = ln(annual
        ''' lower line) − sigma·Φ⁻¹(share). The count is never above 90 percent of the population.
        ''' </summary>
        Private Function CalcCINCOMELTXXXMidHigh(ByVal FuncName As String, ByVal country As String, ByVal valtbl As IDictionary(Of String, Single?()), ByVal years() As Short,
                                                 ByVal tbldriver As IDictionary(Of String, Single?()), ByVal yearsDrv() As Short, ByVal estimator As SeriesEstimator,
                                                 ByVal LowerCount As Single?, ByVal LowerLineValue As Single, ByVal LineValue As Single, ByVal cntx As IRebuildFacade) As Single?
            Dim count As Single? = CalcCINCOMELTXXXLow(FuncName, country, valtbl, years, tbldriver, yearsDrv, estimator, cntx)
            If (count Is Nothing OrElse count = 0) And LowerCount > 0 Then
                Dim share As Single? = Amin(0.9F, LowerCount / AMAX(0.0001F, CPOP(country)))
                Dim sigma As Single = CSng(Math.Sqrt(2) * CalcNormalInverse((CGINIDOM(country) + 1) / 2, 0, 1))
                Dim mu As Single = CSng(Math.Log(LowerLineValue * 365) - sigma * CalcNormalInverse(share, 0, 1))
                count = CalcLogNormalCDF(LineValue * 365, mu, sigma) * CPOP(country)
            End If
            Return Amin(CSng(0.9 * CPOP(country)), count)
        End Function

    End Class

End Module
