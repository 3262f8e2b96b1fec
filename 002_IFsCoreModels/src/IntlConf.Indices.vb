Imports IFs.Data

Partial Public Module IntlConf

    ''' <summary>
    ''' Last year's governance risk, read by the forced-migration estimate before this year's
    ''' index is computed.
    ''' </summary>
    Public SGOVRISK() As Single

    ''' <summary>
    ''' Governance risk of every country, 0 to 1: the weighted mean of the state failure
    ''' probabilities (1 instability, 2 instability magnitude, 3 international war, 4 civil war),
    ''' with govriskweight as weights, times govriskm. MaxRiskIdx keeps the highest value of the
    ''' year.
    ''' </summary>
    Public Sub IFsRiskIndexAllYears(ByVal context As IForecastContext)
        If IY = 1 Then ReDim SGOVRISK(NR)
        Dim sumWeights As Single = govriskweight(1) + govriskweight(2) + govriskweight(3) + govriskweight(4)
        MaxRiskIdx = 0
        For i As Integer = 1 To NR
            Dim risk As Single = (govriskweight(1) * SFINSTABALL(i) + govriskweight(2) * SFINSTABMAG(i) + govriskweight(3) * SFINTLWARALL(i) + govriskweight(4) * SFCIVILWARUCDP(i)) / sumWeights
            GOVRISK(i) = AMAX(0, Amin(1, risk * govriskm(i)))
            MaxRiskIdx = AMAX(MaxRiskIdx, GOVRISK(i))
            SGOVRISK(i) = GOVRISK(i)
        Next i
    End Sub

    ''' <summary>
    ''' Governance security of every country, 0 to 1. It falls with conflict (the international
    ''' and civil war probabilities), with risk (GOVRISK relative to the highest) and with violence
    ''' (HOMICIDEINDEX), weighted by govindsecurconflict, govindsecurgovrisk and
    ''' govindsecurviolence, then times govindsecurm.
    ''' </summary>
    Public Sub IFsGovIndexAllYears(ByVal context As IForecastContext)
        Dim sumWeights As Single = govindsecurconflict + govindsecurgovrisk + govindsecurviolence
        For i As Integer = 1 To NR
            Dim conflict As Single = Amin(1, SFINTLWARALL(i) + SFCIVILWARUCDP(i))
            Dim risk As Single = GOVRISK(i) / AMAX(0.0001, MaxRiskIdx)
            Dim violence As Single = AMAX(0, Amin(1, HOMICIDEINDEX(i)))
            Dim insecurity As Single = (govindsecurconflict * conflict + govindsecurgovrisk * risk + govindsecurviolence * violence) / sumWeights
            GOVINDSECUR(i) = AMAX(0, Amin(1, (1 - insecurity) * govindsecurm(i)))
        Next i
    End Sub

    ''' <summary>
    ''' World threat of every year: the mean of the threat each country sends.
    ''' </summary>
    Public Sub IFsIntlConflictAllYears(ByVal context As IForecastContext)
        WTHREAT = 0
        For q As Integer = 1 To NR
            WTHREAT += THREATSENT(q)
        Next q
        WTHREAT /= AMAX(1, NR)
    End Sub

End Module
