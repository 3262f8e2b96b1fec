' Fills one cohort's male and female smoking-impact arrays for each region and each year from 2005
' to 2030 using two yearly tables. A regression on GDP per capita fills a missing 2005 value. A
' missing later year copies the 2005 value.
Imports IFs.Data

Partial Public Module HealthMod

    Partial Public Class HealthAggregator
        Inherits DefaultSumAggregator

#Region "Private Methods"
        Private Sub LoadSmokingImpact(ByRef SmImpMale As Single?(,,), ByRef SmImpFemale As Single?(,,),
                                      sTableMale As String, sTableFemale As String, Cohort As Integer,
                                      cntx As IRebuildFacade)

            ' Years are sorted ascending, so table indices below are offsets from the
            ' second-smallest year, s(1); if s(1) is 2005, year 2005 reads index 1.
            Dim s As Short() = cntx.GetYears(sTableMale).OrderBy(Function(yy) yy).ToArray()
            Dim d As IDictionary(Of String, Single?()) = cntx.GetDice(sTableMale, s)
            Dim s2 As Short() = cntx.GetYears(sTableFemale).OrderBy(Function(yy) yy).ToArray()
            Dim d2 As IDictionary(Of String, Single?()) = cntx.GetDice(sTableFemale, s2)

            Dim s3 As String = "GDP/Capita (PPP 2000) Versus Smoking Impact Male 30 to 44 (" & cntx.BaseYear & ") Log"
            s3 = getFunctionNameYrOrMstRct(s3, cntx.BaseYear, cntx)
            ' The estimator yields a GDP-based estimate per country key, used only when a 2005
            ' table value is missing.
            Dim est As IFs.Data.SeriesEstimator = ((CType(cntx, IContext)).GetRegression(s3)).ToEstimator({CGDPPCP})

            For Each ct As String In cntx.Regionalization.Keys
                Dim r As Integer = cntx.Regionalization(ct)
                ' Slot y - 2005 + 1 maps 2005 to slot 1 and 2030 to slot 26.
                For y As Integer = 2005 To 2030
                    Dim spm As Single? = d(ct)(CShort(CStr(y)) - s(1) + 1)
                    Dim spf As Single? = d2(ct)(CShort(CStr(y)) - s2(1) + 1)
                    ' Slot 1 is written before any later year, so gaps copy the 2005 value; every
                    ' stored value is floored at 0.1, e.g. an estimate of 0.03 becomes 0.1.
                    If spm Is Nothing Then
                        If (y = 2005) Then
                            spm = est(ct)
                            SmImpMale(r, Cohort, y - 2005 + 1) = CType(AMAX(spm, 0.1), Single?)
                        Else
                            SmImpMale(r, Cohort, y - 2005 + 1) = SmImpMale(r, Cohort, 1)
                        End If
                    Else
                        SmImpMale(r, Cohort, y - 2005 + 1) = CType(AMAX(spm, 0.1), Single?)
                    End If
                    ' Female gaps use the same estimator as male gaps.
                    If spf Is Nothing Then
                        If (y = 2005) Then
                            spf = est(ct)
                            SmImpFemale(r, Cohort, y - 2005 + 1) = CType(AMAX(spf, 0.1), Single?)
                        Else
                            SmImpFemale(r, Cohort, y - 2005 + 1) = SmImpFemale(r, Cohort, 1)
                        End If
                    Else
                        SmImpFemale(r, Cohort, y - 2005 + 1) = CType(AMAX(spf, 0.1), Single?)
                    End If
                Next
            Next
        End Sub
#End Region
    End Class
End Module
