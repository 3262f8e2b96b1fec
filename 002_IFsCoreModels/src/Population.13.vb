' Spreads one country's 5-year cohort totals from cagedst into single-year age entries in
' cfagedst. For each cohort but the last, five ages are filled from Pop_AgeYearCountry through
' AMAX, then rescaled proportionally when their sum misses the cohort total. The last cohort goes
' whole into Age{NAges}. Both dictionaries must already hold an entry for sCtry, and cagedst must
' hold Cohort1 through Cohort{NCohorts}.
Imports IFs.Data

Partial Public Module Population

    ''' <summary>
    ''' Distribution of population within 5-year cohorts
    ''' </summary>
    Public Sub IFsPOPSpreadAgeDstCountry(ByVal sCtry As String, ByRef cfagedst As Dictionary(Of String, Dictionary(Of String, Single?)),
                                                             ByRef cagedst As Dictionary(Of String, Dictionary(Of String, Single?)))

        'first, distribute population using ratios, to align with cohort
        'pop

        Dim fsqr As Single
        ' Cohort iCht covers ages 5*iCht-5 through 5*iCht-1, so iCht 2 gives Age5 to Age9.
        For iCht As Integer = 1 To NCohorts
            If iCht < NCohorts Then
                cfagedst(sCtry)($"Age{(iCht * 5) - 5}") = AMAX(0, Pop_AgeYearCountry((iCht * 5) - 5, sCtry, cagedst))
                cfagedst(sCtry)($"Age{(iCht * 5) - 4}") = AMAX(0, Pop_AgeYearCountry((iCht * 5) - 4, sCtry, cagedst))
                cfagedst(sCtry)($"Age{(iCht * 5) - 3}") = AMAX(0, Pop_AgeYearCountry((iCht * 5) - 3, sCtry, cagedst))
                cfagedst(sCtry)($"Age{(iCht * 5) - 2}") = AMAX(0, Pop_AgeYearCountry((iCht * 5) - 2, sCtry, cagedst))
                cfagedst(sCtry)($"Age{(iCht * 5) - 1}") = AMAX(0, Pop_AgeYearCountry((iCht * 5) - 1, sCtry, cagedst))

                Dim f_Pop As Single = cfagedst(sCtry)($"Age{(iCht * 5) - 5}") + cfagedst(sCtry)($"Age{(iCht * 5) - 4}") +
                            cfagedst(sCtry)($"Age{(iCht * 5) - 3}") + cfagedst(sCtry)($"Age{(iCht * 5) - 2}") + cfagedst(sCtry)($"Age{(iCht * 5) - 1}")
                ' Gap between the spread ages and the cohort total; the 0.0001 tolerance skips
                ' rescaling when they already agree.
                Dim fcomplementpop As Single = f_Pop - cagedst(sCtry)($"Cohort{iCht}")
                If Math.Abs(fcomplementpop) > 0.0001 Then
                    ' When either total is not positive, the unscaled values stay as they are, and
                    ' no division by zero occurs.
                    If cagedst(sCtry)($"Cohort{iCht}") > 0 And f_Pop > 0 Then
                        ' Proportional factor: if the five ages sum to 90 and the cohort holds
                        ' 100, fsqr is about 1.111, and scaling each age by it brings the sum to
                        ' 100.
                        fsqr = cagedst(sCtry)($"Cohort{iCht}") / f_Pop
                        cfagedst(sCtry)($"Age{(iCht * 5) - 5}") *= fsqr
                        cfagedst(sCtry)($"Age{(iCht * 5) - 4}") *= fsqr
                        cfagedst(sCtry)($"Age{(iCht * 5) - 3}") *= fsqr
                        cfagedst(sCtry)($"Age{(iCht * 5) - 2}") *= fsqr
                        cfagedst(sCtry)($"Age{(iCht * 5) - 1}") *= fsqr
                        Dim fCheck As Single = cfagedst(sCtry)($"Age{(iCht * 5) - 5}") + cfagedst(sCtry)($"Age{(iCht * 5) - 4}") +
                            cfagedst(sCtry)($"Age{(iCht * 5) - 3}") + cfagedst(sCtry)($"Age{(iCht * 5) - 2}") + cfagedst(sCtry)($"Age{(iCht * 5) - 1}")
                        ' Single-precision rounding can leave a residue after scaling; it is
                        ' reported only when bShowMsg is set.
                        fcomplementpop = fCheck - cagedst(sCtry)($"Cohort{iCht}")
                        If Math.Abs(fcomplementpop) > 0.0001 And bShowMsg Then
                            Dim sErr As String = "There is an error in spreading populuation to 1-year cohorts"
                            Console.WriteLine(sErr)
                        End If
                    End If
                End If
            Else
                ' The final cohort is not split into single years.
                cfagedst(sCtry)($"Age{NAges}") = cagedst(sCtry)("Cohort" & iCht.ToString)
            End If
        Next iCht

    End Sub

End Module
