Imports System.Reflection
Imports IFs.Data

Partial Public Module Education

    Partial Public Class EDUAggregator
        Inherits Commons.DefaultSumAggregator

        ''' <summary>
        ''' Builds, once per instance, every country table Regionalize reads, and stores those
        ''' other rebuilds fetch (adult years of schooling and its growth, secondary and tertiary
        ''' gross enrolment, female secondary completion). In order: the primary totals
        ''' (RecomputePrimaryTot), the series read directly (gender splits, secondary, tertiary,
        ''' spending, cycle lengths, extended net intake), attainment (RecomputeEducateOutputAttainment),
        ''' quality (RecomputeEdQualOutput) and the grade spread of primary and lower secondary.
        ''' </summary>
        <ExportsAsset("CEDYRSAGE25T")>
        <ExportsAsset("CEDYRSAGE25TGR")>
        <ExportsAsset("CEDSECENRGT")>
        <ExportsAsset("CEDTERENRGT")>
        <ExportsAsset("CEDSECPERF")>
        Private Sub PreProcess(cntx As IRebuildFacade)
            If Processed Then Return

            CreateEmptyTables()
            CPOP = cntx.Fetch(Of IDictionary(Of String, Single?))("CPOP")
            CGDPPCP = cntx.Fetch(Of IDictionary(Of String, Single?))("CGDPPCP")
            Dim countries = cntx.Regionalization.Keys.ToList

            ' GDP per head at PPP over the years of the series, for the estimates from the most
            ' recent value.
            Dim gdpSeries = "GDPPCP" & ConstantDollarsYear.ToString
            Dim yrsGDPPCP = cntx.GetYears(gdpSeries).OrderBy(Function(y) y).ToArray
            Dim gdpDice = cntx.GetDice(gdpSeries, yrsGDPPCP)

            Dim enrollTotFromData As New Dictionary(Of String, Boolean)
            Dim priEnrNTFromData As New Dictionary(Of String, Boolean)
            Dim intakeGTFromData As New Dictionary(Of String, Boolean)
            Dim intakeNTFromData As New Dictionary(Of String, Boolean)
            Dim survTotFromData As New Dictionary(Of String, Boolean)
            Dim priCRTFromData As New Dictionary(Of String, Boolean)
            RecomputePrimaryTot(cntx, enrollTotFromData, priEnrNTFromData, intakeGTFromData, intakeNTFromData, survTotFromData, priCRTFromData, gdpDice, yrsGDPPCP)

            '--- Series read directly, male, female and total
            FillByGender(cntx, CEdBasEnrGM, CEdBasEnrGF, CEdBasEnrGT, "EDBASENRG_Male", "EDBASENRG_Female", "EDBASENRG_Total")
            FillByGender(cntx, CEdPriCRM, CEdPriCRF, CEdPriCRT, "SeriesEdPriCompletionMale", "SeriesEdPriCompletionFemale", "SeriesEdPriCompletionTotal")
            FillByGender(cntx, CEDPRIENRGM, CEDPRIENRGF, CEDPRIENRGT, "SeriesEdPriEnrollGrossMalePcnt", "SeriesEdPriEnrollGrossFemalePcnt", "SeriesEdPriEnrollGrossTotalPcnt")
            FillByGender(cntx, CEDPRIENRNM, CEDPRIENRNF, CEDPRIENRNT, "SeriesEdPriEnrollNetMalePcnt", "SeriesEdPriEnrollNetFemalePcnt", "SeriesEdPriEnrollNetTotalPcnt")
            FillByGender(cntx, CEDPRIINTNM, CEDPRIINTNF, CEDPRIINTNT, "SeriesEdPriNIRMale", "SeriesEdPriNIRFemale", "SeriesEdPriNIRTotal")
            FillByGender(cntx, CEDPRIINTM, CEDPRIINTF, CEDPRIINTT, "SeriesEdPriAIRMale", "SeriesEdPriAIRFemale", "SeriesEdPriAIRTotal")
            FillByGender(cntx, CEDPRISURM, CEDPRISURF, CEDPRISURT, "SeriesEdPriSurvivalMale", "SeriesEdPriSurvivalFemale", "SeriesEdPriSurvivalTotal")
            FillByGender(cntx, CEDPRIPERM, CEDPRIPERF, CEDPRIPERT, "SeriesEdPriAdultGrads15Male", "SeriesEdPriAdultGrads15Female", "SeriesEdPriAdultGrads15Total")
            FillByGender(cntx, CEDPRIPER15TO24M, CEDPRIPER15TO24F, CEDPRIPER15TO24T, "SeriesEdPriAdultGrads15to24Male", "SeriesEdPriAdultGrads15to24Female", "SeriesEdPriAdultGrads15to24Total")
            FillByGender(cntx, CEDSECLowrTRANM, CEDSECLowrTRANF, CEDSECLowrTRANT, "SeriesEdPriTransition2SecMale", "SeriesEdPriTransition2SecFemale", "SeriesEdPriTransition2SecTotal")
            FillByGender(cntx, CEDSECLowrENRGM, CEDSECLowrENRGF, CEDSECLowrENRGT, "SeriesEdSecLowerEnrollGrossMale", "SeriesEdSecLowerEnrollGrossFemale", "SeriesEdSecLowerEnrollGrossTotal")
            FillByGender(cntx, CEdSecLowrVocM, CEdSecLowrVocF, CEdSecLowrVocT, "SeriesEdSecLowerVocAllMale", "SeriesEdSecLowerVocAllFemale", "SeriesEdSecLowerVocAllTotal")
            FillByGender(cntx, CEDSECLowrGRateM, CEDSECLowrGRateF, CEDSECLowrGRateT, "SeriesEdSecLowerGradRateAllMal", "SeriesEdSecLowerGradRateAllFem", "SeriesEdSecLowerGradRateAllTot")
            FillByGender(cntx, CEDSECUpprTRANM, CEDSECUpprTRANF, CEDSECUpprTRANT, "SeriesEdSecLower2UpperMale", "SeriesEdSecLower2UpperFemale", "SeriesEdSecLower2UpperTotal")
            FillByGender(cntx, CEDSECUpprENRGM, CEDSECUpprENRGF, CEDSECUpprENRGT, "SeriesEdSecUpperEnrollGrossMale", "SeriesEdSecUpperEnrollGrossFemale", "SeriesEdSecUpperEnrollGrossTotal")
            FillByGender(cntx, CEdSecUpprVocM, CEdSecUpprVocF, CEdSecUpprVocT, "SeriesEdSecUpperVocAllMale", "SeriesEdSecUpperVocAllFemale", "SeriesEdSecUpperVocAllTotal")
            FillByGender(cntx, CEDSECUpprGRateM, CEDSECUpprGRateF, CEDSECUpprGRateT, "SeriesEdSecUpperGradRateAllMal", "SeriesEdSecUpperGradRateAllFem", "SeriesEdSecUpperGradRateAllTot")
            FillByGender(cntx, CEDSECENRGM, CEDSECENRGF, CEDSECENRGT, "SeriesEdSecEnrollGrossMale", "SeriesEdSecEnrollGrossFemale", "SeriesEdSecEnrollGrossTotal")
            FillByGender(cntx, CEDSECENRNM, CEDSECENRNF, CEDSECENRNT, "SeriesEdSecEnrollNetMale", "SeriesEdSecEnrollNetFemale", "SeriesEdSecEnrollNet")
            FillByGender(cntx, CEDSECPERM, CEDSECPERF, CEDSECPERT, "SeriesEdSecAdultGrads15Male", "SeriesEdSecAdultGrads15Female", "SeriesEdSecAdultGrads15Total")
            FillByGender(cntx, CEDSECPER15TO24M, CEDSECPER15TO24F, CEDSECPER15TO24T, "SeriesEdSecAdultGrads15to24Male", "SeriesEdSecAdultGrads15to24Female", "SeriesEdSecAdultGrads15to24Total")
            FillByGender(cntx, CEDSECPER20TO24M, CEDSECPER20TO24F, CEDSECPER20TO24T, "SeriesEdSecAdultGrads20to24Male", "SeriesEdSecAdultGrads20to24Female", "SeriesEdSecAdultGrads20to24Total")
            FillByGender(cntx, CEDTERINTM, CEDTERINTF, CEDTERINTT, "SeriesEdTerIntakeGrossMale", "SeriesEdTerIntakeGrossFemale", "SeriesEdTerIntakeGrossTotal")
            FillByGender(cntx, CEDTERENRGM, CEDTERENRGF, CEDTERENRGT, "SeriesEdTerEnrollGrossMale", "SeriesEdTerEnrollGrossFemale", "SeriesEdTerEnrollGrossTotal")
            FillByGender(cntx, CEDTERGRATEM, CEDTERGRATEF, CEDTERGRATET, "SeriesEdTerGradRate1stDegreeMale", "SeriesEdTerGradRate1stDegreeFemale", "SeriesEdTerGradRate1stDegreeTotal")
            FillByGender(cntx, CEDTERPERM, CEDTERPERF, CEDTERPERT, "SeriesEdTerAdultGrads15Male", "SeriesEdTerAdultGrads15Female", "SeriesEdTerAdultGrads15Total")

            '--- Series without a gender split
            FillMissing(CEdTerGrSciEn, SeriesAtFirstYear(cntx, "SeriesEdTerGradsSciEngg"), countries)
            FillMissing(CEDEXPPSTUDPRI, SeriesAtFirstYear(cntx, "SeriesEdExpPriGDPPC"), countries)
            FillMissing(CEDEXPPSTUDSECLOWR, SeriesAtFirstYear(cntx, "SeriesEdExpSecLowrGDPPC"), countries)
            FillMissing(CEDEXPPSTUDSECUPPR, SeriesAtFirstYear(cntx, "SeriesEdExpSecUpprGDPPC"), countries)
            FillMissing(CEDEXPPSTUDTER, SeriesAtFirstYear(cntx, "SeriesEdExpTerGDPPC"), countries)
            ' Secondary spending without its own figure is the mean of the two cycles.
            FillMissing(CEDEXPPSTUDSEC, SeriesAtFirstYear(cntx, "SeriesEdExpSecGDPPC"), countries)
            For Each c As String In countries
                If Not CEDEXPPSTUDSEC(c).HasValue AndAlso CEDEXPPSTUDSECLOWR(c).HasValue AndAlso CEDEXPPSTUDSECUPPR(c).HasValue Then
                    CEDEXPPSTUDSEC(c) = (CEDEXPPSTUDSECLOWR(c) + CEDEXPPSTUDSECUPPR(c)) / 2
                End If
            Next
            ' Cycle lengths; without data 3 years each, as primary defaults to 5.
            FillMissing(CEdseclowrlen, SeriesAtFirstYear(cntx, "SeriesEdSecLowerDuration"), countries, 3)
            FillMissing(CEdsecupprlen, SeriesAtFirstYear(cntx, "SeriesEdSecUpperDuration"), countries, 3)

            ' Extended net intake: net intake at the entrance age plus one year below and above it
            ' (all three needed), at most the gross intake; otherwise the net intake.
            FillExtendedIntake(cntx, CEDPRIINTNMExt, CEDPRIINTNM, CEDPRIINTM, "SeriesEDPRINIRENTRNMale", "SeriesEDPRINIRENTRNM1Male", "SeriesEDPRINIRENTRNP1Male")
            FillExtendedIntake(cntx, CEDPRIINTNFExt, CEDPRIINTNF, CEDPRIINTF, "SeriesEDPRINIRENTRNFemale", "SeriesEDPRINIRENTRNM1Female", "SeriesEDPRINIRENTRNP1Female")
            FillExtendedIntake(cntx, CEDPRIINTNTExt, CEDPRIINTNT, CEDPRIINTT, "SeriesEdPriNIRTotal", "SeriesEDPRINIRENTRNM1Total", "SeriesEDPRINIRENTRNP1Total")

            RecomputeEducateOutputAttainment(cntx, gdpDice, yrsGDPPCP)
            RecomputeEdQualOutput(cntx, yrsGDPPCP, gdpDice)

            '--- Students and dropout by grade (1 male, 2 female, 3 total) from intake, survival
            ' and enrolment. Lower secondary intake is the share of the age group finishing
            ' primary (completion) that moves on (transition); its survival is the graduation
            ' rate over that intake.
            For Each c As String In countries
                CEdPriEnrGGrd(c) = New Single?(10, 3) {}
                CEdPriDrpGrd(c) = New Single?(10, 3) {}
                CEdSecLowrEnrGGrd(c) = New Single?(10, 3) {}
                CEdSecLowrDrpGrd(c) = New Single?(10, 3) {}
                Dim priLen = CycleLength(TableValue(CEdprilen, c), 5)
                Dim secLen = CycleLength(TableValue(CEdseclowrlen, c), 3)
                Dim priStart = If(TableValue(CEdpristart, c), 6)
                Dim gender = {
                    New With {.G = 1, .Int = CEDPRIINTM, .Sur = CEDPRISURM, .Enr = CEDPRIENRGM, .CR = CEdPriCRM, .Tran = CEDSECLowrTRANM, .SEnr = CEDSECLowrENRGM, .SGr = CEDSECLowrGRateM},
                    New With {.G = 2, .Int = CEDPRIINTF, .Sur = CEDPRISURF, .Enr = CEDPRIENRGF, .CR = CEdPriCRF, .Tran = CEDSECLowrTRANF, .SEnr = CEDSECLowrENRGF, .SGr = CEDSECLowrGRateF},
                    New With {.G = 3, .Int = CEDPRIINTT, .Sur = CEDPRISURT, .Enr = CEDPRIENRGT, .CR = CEdPriCRT, .Tran = CEDSECLowrTRANT, .SEnr = CEDSECLowrENRGT, .SGr = CEDSECLowrGRateT}}
                For Each g In gender
                    Dim intake = TableValue(g.Int, c), survival = TableValue(g.Sur, c), enrol = TableValue(g.Enr, c)
                    If intake > 0 AndAlso survival.HasValue AndAlso enrol.HasValue Then
                        GradeSpread(c, g.G, priStart, priLen, intake, survival, enrol, CEdPriEnrGGrd, CEdPriDrpGrd)
                    End If
                    Dim secIntake = TableValue(g.CR, c) * TableValue(g.Tran, c) / 100
                    Dim secEnrol = TableValue(g.SEnr, c)
                    If secIntake > 0 AndAlso secEnrol.HasValue Then
                        Dim secSurvival As Single? = Commons.ApplyLimits(100 * TableValue(g.SGr, c) / secIntake, 0, 100)
                        If Not secSurvival.HasValue Then secSurvival = TableValue(g.Sur, c)
                        If secSurvival.HasValue Then
                            GradeSpread(c, g.G, priStart + priLen, secLen, secIntake, secSurvival, secEnrol, CEdSecLowrEnrGGrd, CEdSecLowrDrpGrd)
                        End If
                    End If
                Next
            Next

            cntx.Store("CEDYRSAGE25T", CEDYRSAGE25T)
            cntx.Store("CEDYRSAGE25TGR", CEDYRSAGE25TGR)
            cntx.Store("CEDSECENRGT", CEDSECENRGT)
            cntx.Store("CEDTERENRGT", CEDTERENRGT)
            cntx.Store("CEDSECPERF", CEDSECPERF)

            Processed = True
        End Sub

        ''' <summary>
        ''' Gives every dictionary field of the aggregator (properties included, through their
        ''' backing fields) that is still Nothing a new empty Dictionary of its key and value
        ''' types, so the recompute steps can Add to them and assign by key.
        ''' </summary>
        Private Sub CreateEmptyTables()
            For Each f In GetType(EDUAggregator).GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                Dim t = f.FieldType
                If Not t.IsGenericType OrElse f.GetValue(Me) IsNot Nothing Then Continue For
                Dim def = t.GetGenericTypeDefinition()
                If def Is GetType(IDictionary(Of ,)) OrElse def Is GetType(Dictionary(Of ,)) Then
                    f.SetValue(Me, Activator.CreateInstance(GetType(Dictionary(Of ,)).MakeGenericType(t.GetGenericArguments())))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Sets each country's value where the table has none (key absent or Nothing); fallback
        ''' takes the place of a missing value.
        ''' </summary>
        Private Shared Sub FillMissing(table As IDictionary(Of String, Single?), values As IDictionary(Of String, Single?), countries As IEnumerable(Of String), Optional fallback As Single? = Nothing)
            For Each c As String In countries
                If TableValue(table, c).HasValue Then Continue For
                table(c) = If(TableValue(values, c), fallback)
            Next
        End Sub

        ''' <summary>
        ''' Fills the male, female and total tables from their series where a recompute step left
        ''' no value. A total still missing is the mean of male and female; a gender still
        ''' missing takes the total.
        ''' </summary>
        Private Shared Sub FillByGender(cntx As IRebuildFacade, male As IDictionary(Of String, Single?), female As IDictionary(Of String, Single?), total As IDictionary(Of String, Single?),
                                        maleSeries As String, femaleSeries As String, totalSeries As String)
            Dim countries = cntx.Regionalization.Keys.ToList
            FillMissing(male, SeriesAtFirstYear(cntx, maleSeries), countries)
            FillMissing(female, SeriesAtFirstYear(cntx, femaleSeries), countries)
            FillMissing(total, SeriesAtFirstYear(cntx, totalSeries), countries)
            For Each c As String In countries
                If Not total(c).HasValue AndAlso male(c).HasValue AndAlso female(c).HasValue Then total(c) = (male(c) + female(c)) / 2
                If Not male(c).HasValue Then male(c) = total(c)
                If Not female(c).HasValue Then female(c) = total(c)
            Next
        End Sub

        ''' <summary>
        ''' Extended net intake of one gender by ReadEdDataExt (the three age series added), at
        ''' most the gross intake; otherwise the net intake, as RecomputePrimaryTot_New_Init does.
        ''' </summary>
        Private Sub FillExtendedIntake(cntx As IRebuildFacade, ext As IDictionary(Of String, Single?), netIntake As IDictionary(Of String, Single?), grossIntake As IDictionary(Of String, Single?),
                                       atAgeSeries As String, belowSeries As String, aboveSeries As String)
            Dim yrsAtAge = cntx.GetYears(atAgeSeries).OrderBy(Function(y) y).ToArray, atAge = cntx.GetDice(atAgeSeries, yrsAtAge)
            Dim yrsBelow = cntx.GetYears(belowSeries).OrderBy(Function(y) y).ToArray, below = cntx.GetDice(belowSeries, yrsBelow)
            Dim yrsAbove = cntx.GetYears(aboveSeries).OrderBy(Function(y) y).ToArray, above = cntx.GetDice(aboveSeries, yrsAbove)
            For Each c As String In cntx.Regionalization.Keys
                Dim v As Single? = Nothing
                ReadEdDataExt(atAge, yrsAtAge, c, atAgeSeries, below, yrsBelow, above, yrsAbove, v, cntx, 150, 5, 150, 5, 5, HistDist)
                If v.HasValue Then v = Amin(TableValue(grossIntake, c), v)
                ext(c) = If(v, TableValue(netIntake, c))
            Next
        End Sub

        ''' <summary>A cycle length in whole years, 2 .. 8 (the grades Regionalize reads).</summary>
        Private Shared Function CycleLength(years As Single?, fallback As Integer) As Integer
            Return Math.Max(2, Math.Min(8, CInt(Math.Round(If(years, fallback)))))
        End Function

    End Class

End Module
