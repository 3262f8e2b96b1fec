Imports IFs.Data

Partial Public Module Economy

    ''' <summary>
    ''' First year of poverty by age and sex: the age groups' rates are taken relative to the
    ''' all-ages group 11, then the first-year values of the 1.90 dollar poverty line are set. The
    ''' population of the age groups (POPPOVAG) is the data set's, by the rebuild's age groups.
    ''' </summary>
    Private Sub IFsEcoPovAgeSexFirstYear()
        RefAGTot = 11
        PovAgeSexFirstYear(POVRATE, POVCOUNT, POVGNDRATIO, iPovRateRatioToRefAG, iPovGndDiffAG, iPovRatioNational, INCOMELT190LN)
    End Sub

    Private Sub IFsEcoPovAgeSex32FirstYear()
        PovAgeSexFirstYear(POVRATE32, POVCOUNT32, POVGNDRATIO32, iPovRateRatioToRefAG32, iPovGndDiffAG32, iPovRatioNational32, INCOMELT320LN)
    End Sub

    Private Sub IFsEcoPovAgeSex55FirstYear()
        PovAgeSexFirstYear(POVRATE55, POVCOUNT55, POVGNDRATIO55, iPovRateRatioToRefAG55, iPovGndDiffAG55, iPovRatioNational55, INCOMELT550LN)
    End Sub

    Private Sub IFsEcoPovAgeSex365FirstYear()
        PovAgeSexFirstYear(POVRATE365, POVCOUNT365, POVGNDRATIO365, iPovRateRatioToRefAG365, iPovGndDiffAG365, iPovRatioNational365, INCOMELT365LN)
    End Sub

    Private Sub IFsEcoPovAgeSex685FirstYear()
        PovAgeSexFirstYear(POVRATE685, POVCOUNT685, POVGNDRATIO685, iPovRateRatioToRefAG685, iPovGndDiffAG685, iPovRatioNational685, INCOMELT685LN)
    End Sub

    Private Sub IFsEcoPovAgeSexNPLFirstYear()
        PovAgeSexFirstYear(POVRATENPL, POVCOUNTNPL, POVGNDRATIONPL, iPovRateRatioToRefAGNPL, iPovGndDiffAGNPL, iPovRatioNationalNPL, INCOMELTNPLLN)
    End Sub

    ''' <summary>
    ''' First-year values of one poverty line, which the later years start from: each age group's
    ''' rate relative to the all-ages rate, each group's female minus male rate and the national
    ''' headcount ratio. The counts are then normalized to the national headcount.
    ''' </summary>
    Private Sub PovAgeSexFirstYear(PovRate(,,) As Single, PovCount(,,) As Single, PovGndRatio(,) As Single,
                                   ByRef iRatioToRefAG(,) As Single, ByRef iGndDiffAG(,) As Single,
                                   ByRef iRatioNational() As Single, IncomeLT() As Single)
        ReDim iRatioToRefAG(NR, 11)
        ReDim iGndDiffAG(NR, 11)
        ReDim iRatioNational(NR)
        For R = 1 To NR
            iRatioNational(R) = IncomeLT(R) / AMAX(0.000001, POP(R))
            For a As Integer = 1 To 11
                iRatioToRefAG(R, a) = PovRate(R, a, 3) / AMAX(0.000001, PovRate(R, RefAGTot, 3))
                iGndDiffAG(R, a) = PovRate(R, a, 2) - PovRate(R, a, 1)
            Next a
            PovertyNormalizeAgeGroup(R, PovRate, PovCount, IncomeLT(R))
            PovertyNormalizeGender(R, PovRate, PovCount, PovGndRatio, 1, 11)
        Next R
    End Sub

    ''' <summary>
    ''' Poverty rates of the broad age groups 15 and over (Pov15) and 25 and over (Pov25) by sex
    ''' (1 male, 2 female, 3 total): poor people over population of the age groups that start at
    ''' those ages. Groups are consecutive, so group a starts at cohort agEnd(a - 1) + 1; cohort 4
    ''' starts at age 15 and cohort 6 at 25.
    ''' </summary>
    Private Sub IFsEcoPovBroadAG(ByVal R As Integer, Pov15(,) As Single, Pov25(,) As Single, PovCount(,,) As Single, agEnd() As Single)
        For g As Integer = 1 To 3
            Dim poor15 As Single = 0, pop15 As Single = 0, poor25 As Single = 0, pop25 As Single = 0
            For a As Integer = 2 To 10
                If agEnd(a - 1) + 1 >= 4 Then
                    poor15 += PovCount(R, a, g)
                    pop15 += POPPOVAG(R, a, g)
                End If
                If agEnd(a - 1) + 1 >= 6 Then
                    poor25 += PovCount(R, a, g)
                    pop25 += POPPOVAG(R, a, g)
                End If
            Next a
            Pov15(R, g) = 100 * poor15 / AMAX(0.000001, pop15)
            Pov25(R, g) = 100 * poor25 / AMAX(0.000001, pop25)
        Next g
    End Sub

End Module
