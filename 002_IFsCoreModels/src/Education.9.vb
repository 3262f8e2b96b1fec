Imports System.Data.Common
Imports IFs.Data

Partial Public Module Education


    Private Sub EducInit()

        ' CopyFromLast ******************************************


        For R As Integer = 1 To Commons.NR

            EXTRASTDRATIO(R, 1) = 1
            EXTRASTDRATIO(R, 2) = 1
            EXTRASTDRATIO(R, 3) = 1
            EXTRASTDRATIO(R, 4) = 1
            For g As Integer = 1 To 3
                ' The g and i copies keep base-year values. Index 3 is included.
                gEDPRIINTN(R, g) = EDPRIINTN(R, g) 'for Negative OOSCH Fix restore to baseyr value
                iEDPRIINTN(R, g) = EDPRIINTN(R, g)
                gEDPRISUR(R, g) = EDPRISUR(R, g) 'for Negative OOSCH Fix restore to baseyr value
                iEDPRISUR(R, g) = EDPRISUR(R, g)
                mEdPriSur(R, g) = EDPRISUR(R, g)
                gEdSecLowrTran(R, g) = EDSECLOWRTRAN(R, g) 'For Vocational Fix to Negative Secondary Vocational OOSCH - restore baseyr value
                iEdSecLowrTran(R, g) = EDSECLOWRTRAN(R, g)
                sEdPriIntN_pre_qtql(R, g) = EDPRIINTN(R, g)
                sEdPriSur_pre_qtql(R, g) = EDPRISUR(R, g)
                sEdSecLowrTran_pre_qtql(R, g) = EDSECLOWRTRAN(R, g)
                sEdSecLowrGRate_pre_qtql(R, g) = EDSECLOWRGRATE(R, g)
                sEdSecUpprTran_pre_qtql(R, g) = EDSECUPPRTRAN(R, g)
                sEdSecUpprGRate_pre_qtql(R, g) = EDSECUPPRGRATE(R, g)
                sEdTerInt_pre_qtql(R, g) = EDTERINT(R, g)
                sEdTerGrate_pre_qtql(R, g) = EDTERGRATE(R, g)
                gEdSecUpprTran(R, g) = EDSECUPPRTRAN(R, g)
                iEdSecUpprTran(R, g) = EDSECUPPRTRAN(R, g)
                gEdTerInt(R, g) = EDTERINT(R, g)
                gEdTerGrate(R, g) = EDTERGRATE(R, g)
                iEdTerInt(R, g) = EDTERINT(R, g)
                iEdTerGrate(R, g) = EDTERGRATE(R, g)
                EDSECLOWRVOCI(R, g) = EDSECLOWRVOC(R, g)
                EDSECUPPRVOCI(R, g) = EDSECUPPRVOC(R, g)
                iEDSECLOWRGRate(R, g) = EDSECLOWRGRATE(R, g)
                iEDSECUPPRGRate(R, g) = EDSECUPPRGRATE(R, g)
                gEDSECLOWRGRate(R, g) = EDSECLOWRGRATE(R, g)
                gEDSECUPPRGRate(R, g) = EDSECUPPRGRATE(R, g)
                mEDSECLOWRGRate(R, g) = EDSECLOWRGRATE(R, g)
                mEDSECUPPRGRate(R, g) = EDSECUPPRGRATE(R, g)
            Next

            For cm As Integer = 1 To 5
                For g As Integer = 1 To 2
                    sIntakeImpact(R, g, cm) = 1
                    sSurvImpact(R, g, cm) = 1
                Next g
                sCostPerDelta(R, cm) = 1
            Next cm

            'Year quantities international models
            Dim NumYrs As Single

            ' Secondary starts at the first age after primary, for example 6 + 6 = 12.
            secStart(R) = edpristart(R) + edprilen(R)
            NumYrs = edseclowrlen(R) + edsecupprlen(R)
            ' Integer division by 5 gives the 1-based five-year group holding the age at which
            ' secondary ends, where 0-4 is group 1. For start 6, primary 6 and secondary 6,
            ' that is 1 + 18 \ 5 = 4, the 15-19 group.
            usec(R) = 1 + CInt(edpristart(R) + edprilen(R) + NumYrs) \ 5
            ' Same as usec but five years on. In the example, 1 + 23 \ 5 = 5, the 20-24 group.
            terendcohort(R) = 1 + CInt(edpristart(R) + edprilen(R) + NumYrs + 5) \ 5
            ' Tertiary follows both secondary parts, for example 6 + 6 + 6 = 18, with a fixed
            ' length of five years.
            terstart(R) = edpristart(R) + edprilen(R) + NumYrs
            terlen(R) = 5.0#

        Next R

    End Sub


    '*********************************************
    '** SUBROUTINE: CalcPopAllLevels    **
    '*******************************************************************
    Private Sub CalcPopAllLevels()
        CalcPopFrom1YearDics = CalcPopFrom1YearDic()
        pripop = CalcPopFrom1YearDics.Item("pri")
        seclowrpop = CalcPopFrom1YearDics.Item("secl")
        secupprpop = CalcPopFrom1YearDics.Item("secu")
        terpop = CalcPopFrom1YearDics.Item("ter")
    End Sub


    'Aggregated from singleyear
    Private Function fToY(StartYear As Single, NumYears As Single) As Integer
        ' Last single-year age of a span of NumYears ages starting at StartYear, so start 6
        ' with length 6 gives 11. CInt rounds half to even, so fractional starts or lengths
        ' round rather than truncate.
        fToY = CInt(StartYear + NumYears - 1)
    End Function

    Private Function CalcPopFrom1YearDic() As Dictionary(Of String, Single(,))
        Dim AggPops As New Dictionary(Of String, Single(,))
        Dim pripops As Single(,) = New Single(Commons.NR, Commons.NGender) {}
        Dim terpops As Single(,) = New Single(Commons.NR, Commons.NGender) {}
        Dim seclowrpops As Single(,) = New Single(Commons.NR, Commons.NGender) {}
        Dim secupprpops As Single(,) = New Single(Commons.NR, Commons.NGender) {}
        Dim secpops As Single(,) = New Single(Commons.NR, Commons.NGender) {}
        Dim startage As Integer, Lastage As Integer
        Dim sumpri As Single, sumter As Single
        Dim sumseclowr As Single, sumsecupper As Single, Sumsec As Single
        For R As Integer = 1 To Commons.NR
            'Reset startage and Lastage by region
            startage = CInt(Math.Min(edpristart(R), terstart(R)))
            startage = CInt(Math.Min(startage, seclowrStart(R)))
            startage = CInt(Math.Min(startage, secupprStart(R)))
            startage = CInt(Math.Min(startage, secStart(R)))
            Lastage = Math.Max(fToY(edpristart(R), edprilen(R)), fToY(terstart(R), terlen(R)))
            Lastage = Math.Max(Lastage, fToY(seclowrStart(R), edseclowrlen(R)))
            Lastage = Math.Max(Lastage, fToY(secupprStart(R), edsecupprlen(R)))
            Lastage = Math.Max(Lastage, fToY(secStart(R), edseclen(R)))

            ' Only real genders are filled. Index NGender stays 0 in these arrays.
            For g As Integer = 1 To Commons.NGender - 1
                sumpri = 0
                sumsecupper = 0
                sumseclowr = 0
                sumter = 0
                Sumsec = 0
                For a = startage To Lastage
                    Dim ageRGPop As Single = CSng(Population.fagedst(a, R, g))
                    If a >= CInt(edpristart(R)) AndAlso a <= fToY(edpristart(R), edprilen(R)) Then sumpri += ageRGPop
                    If a >= CInt(seclowrStart(R)) AndAlso a <= fToY(seclowrStart(R), edseclowrlen(R)) Then sumseclowr += ageRGPop
                    If a >= CInt(secupprStart(R)) AndAlso a <= fToY(secupprStart(R), edsecupprlen(R)) Then sumsecupper += ageRGPop
                    If a >= CInt(terstart(R)) AndAlso a <= fToY(terstart(R), terlen(R)) Then sumter += ageRGPop
                    If a >= CInt(secStart(R)) AndAlso a <= fToY(secStart(R), edseclen(R)) Then Sumsec += ageRGPop
                Next
                pripops(R, g) = sumpri
                seclowrpops(R, g) = sumseclowr
                secupprpops(R, g) = sumsecupper
                terpops(R, g) = sumter
                secpops(R, g) = Sumsec
            Next
        Next
        With AggPops
            ' CalcPopAllLevels reads these keys by name. Dictionary.Item throws if a key does
            ' not match.
            .Add("pri", pripops)
            .Add("secl", seclowrpops)
            .Add("secu", secupprpops)
            .Add("ter", terpops)
            .Add("sec", secpops)
        End With
        CalcPopFrom1YearDic = AggPops
    End Function

    Private Function CalcPopFrom1YearORI_NOUSE(StartYear As Single, NumYears As Single, Region As Integer, gender As Integer) As Single
        Dim sumpops As Single
        sumpops = 0
        For a = CInt(StartYear) To CInt(StartYear + NumYears - 1)
            sumpops += CSng(Population.fagedst(a, Region, gender))
        Next
        CalcPopFrom1YearORI_NOUSE = sumpops
    End Function

    Private Function CalcPopFrom1Year(StartYear As Single, NumYears As Single, Region As Integer, gender As Integer) As Single
        Dim sumpops As Single

        sumpops = 0
        ' A length under one year leaves the loop empty and returns 0.
        For a = CInt(StartYear) To CInt(StartYear + NumYears - 1)
            sumpops += CSng(Population.fagedst(a, Region, gender))
        Next
        CalcPopFrom1Year = sumpops
    End Function
    Private Sub CalcAdultPop(R As Integer,
                             gndr As Integer,
                             ByRef AdultPopVal As Single,
                             ByRef AdultPop15to24Val As Single,
                             ByRef AdultPop20to24Val As Single,
                             ByRef AdultPop20to29Val As Single)

        ' Five-year groups from 4 upward. Groups 4-5 are labelled 15to24 and groups 5-6 are
        ' labelled 20to29.
        AdultPopVal = CSng(CalcPopFrom5Year(R, gndr, 4, Commons.NCohorts))
        AdultPop15to24Val = CSng(CalcPopFrom5Year(R, gndr, 4, 5))   'TertiaryModule
        AdultPop20to24Val = CSng(CalcPopFrom5Year(R, gndr, 5, 5))   'TertiaryModule
        AdultPop20to29Val = CSng(CalcPopFrom5Year(R, gndr, 5, 6))
    End Sub

    ''' <summary>
    ''' Inclusive range of five-year groups. f greater than L returns 0.
    ''' </summary>
    Private Function CalcPopFrom5Year(R As Integer, gndr As Integer, f As Integer, L As Integer) As Double
        Dim m As Double = 0
        For i As Integer = f To L
            m = m + Population.agedst(i, R, gndr)
        Next
        Return m
    End Function

    Private Sub IFsEducPri1FirstYear(context As IForecastContext)
        Dim ehw As Integer
        ' The error label is restored on exit, so callers keep their own.
        PrevsErrorSub = Commons.sErrorSub
        'NOTE: MxIntDown and MxIntUp set the shift levels...not just constants
        MxIntDown = 3 ' US and Canada
        MxIntUp = 6 ' France, Burkina Faso, UK
        MxSurDown = 3 ' US and Canada
        MxSurUp = 6 ' France

        ' ReDim clears any earlier copy before this year's values are saved.
        ReDim sEDPRICR(Commons.NR, Commons.NGender)
        Commons.sErrorSub = "IFsEducPri First Year: Primary: "
        Dim g As Integer
        Dim orig As Single                '** scalar
        Dim retention As Single           '** scalar
        Dim primarydirectentryrate As Single       '** scalar

        Dim tempenrollcheck As Single
        Dim primaryentrants As Single
        Dim registrationdifference As Single
        Dim CurrentPopY0toNCP_propn As Single
        Dim GradeXOverage As Single
        Dim postPrimaryAgeWeight As Single
        Dim cumulativeOverageInGr1 As Single
        Dim OverageInGr1Currtot As Single
        Dim FrontLoadingOverage As Single
        Dim CGradeXOverage As Single
        Dim retentionsum As Single
        Dim retentiongreaterone As Single
        Dim retentiong As Single

        For R As Integer = 1 To Commons.NR

            Commons.sErrorSub = "IFsEducPri First Year: Primary: " & Commons.GRPS(1, R)
            'Zero out aggregate values

            InitTots(R, "Pri")

            'Do pri on net intake rate basis. Manipulate graph.
            For g = 1 To Commons.NGender - 1
                'edPrienrgshift is the variable that contains the difference between xyTabl value and catalogued value... this is done to test if the shift in IExgr shows up in enrollment rates
                ComputePriSurShift(R, g, edprisurshift(R, g), context)       'compute shift for initialization
                DropoutSpread(edprilen(R), EDPRISUR(R, g), drpoutgr)
                GradeWiseEnrollmentInit1(R, g, edpristart(R), edprilen(R), EDPRIINT(R, g), "", pristudents, 9999, drpoutgr, EDPRITOT(R, g), EDPRIENRG(R, g), "Pri", context)

                'Compute pri total shift
                orig = Commons.Amin(150, EDPRITOT(R, g) / Commons.AMAX(0.001, pripop(R, g)) * 100)
                edPrienrgshift(R, g) = EDPRIENRG(R, g) - orig               'to give access to difference between xyTabl value and catalogued value.

                'EDPRITOT computation in units of 1000 of persons
                EDPRITOT(R, g) = Commons.AMAX(0.001, pripop(R, g)) * EDPRIENRG(R, g) / 100

                ' Last grade's rate after its dropout. The completion-rate shift is the
                ' catalogued completion rate minus this.
                tempenrollcheck = pristudents(edprilen(R), R, g) * (1 - drpoutgr(edprilen(R)))
                EDPRICRShift(R, g) = EDPRICR(R, g) - tempenrollcheck
                '* The cohort that ends primary initially matches enrollment grads
                EDPRIGRADS(R, g) = Population.fagedst(CInt(edpristart(R) + edprilen(R)), R, g) * (EDPRICR(R, g) / 100)
                ' Index 3 holds the sum over genders. InitTots zeroed it for this region
                ' before the gender loop.
                EDPRITOT(R, 3) += EDPRITOT(R, g)
                EDPRIGRADS(R, 3) += EDPRIGRADS(R, g)

                'Do pri on net admsn basis.
                ProcessPriNet(R, g, edpriintnshift(R, g), edprienrnshift(R, g), spridropoutnet(R, g), PristudentsNet, drpoutgr, pripop(R, g), context)

                'reset these variables at the beginning of each year for years 1-10
                For pras = 1 To 10
                    pristudentsbyage(pras, R, g) = 0 'to store age structure for primary at the beginning of each year
                    prigradsbyage(pras, R, g) = 0
                    outofschoolbyage(pras, R, g) = 0
                Next pras


                ' Retention is the drop between the last two grade rates, in percent, and is
                ' never negative.
                If CInt(edprilen(R) - 1) > -1 Then
                    retention = Commons.AMAX(0, pristudents(edprilen(R) - 1, R, g) - pristudents(edprilen(R), R, g))
                End If

                'fix for when EDPRIENRN < EDPRIENRG
                primarydirectentryrate = Commons.Amin(1, EDPRIENRN(R, g) / EDPRIENRG(R, g))

                For a As Integer = 1 To edprilen(R) ' so age of all cohorts in primaryschooling years
                    ' When the net rate for this grade exceeds the gross rate, new entrants
                    ' are the gross headcount scaled by the direct-entry share. Otherwise they
                    ' are the net headcount. In both cases registrationdifference is the gross
                    ' headcount.
                    If PristudentsNet(a, R, g) > pristudents(a, R, g) Then
                        registrationdifference = (Population.fagedst(CInt(edpristart(R)) + a - 1, R, g) * pristudents(a, R, g) / 100)
                        tempenrollcheck = registrationdifference * primarydirectentryrate 'number of new entrants
                    Else
                        registrationdifference = (Population.fagedst(edpristart(R) + a - 1, R, g) * pristudents(a, R, g) / 100)
                        tempenrollcheck = (Population.fagedst(edpristart(R) + a - 1, R, g) * PristudentsNet(a, R, g) / 100) 'number of new entrants
                    End If
                    ' Pupils counted at one age never exceed that age's population.
                    pristudentsbyage(a, R, g) = Commons.Amin(Population.fagedst(edpristart(R) + a - 1, R, g), pristudentsbyage(a, R, g) + tempenrollcheck)

                    'how many students are left in the system in the later grades - it can be fed into retention.
                    primaryentrants = 0
                    ' Gross rates of later grades whose age cohort is not yet full act as
                    ' weights for spreading the over-age pupils.
                    For pr As Integer = a + 1 To edprilen(R)
                        If pristudentsbyage(pr, R, g) < Population.fagedst(edpristart(R) + pr - 1, R, g) Then
                            primaryentrants = primaryentrants + pristudents(pr, R, g)
                        End If
                    Next


                    ' Ages after primary, up to index 10, get weights that shrink by retention
                    ' for each year past the end of primary, floored at zero.
                    For pr As Integer = edprilen(R) + 1 To 10
                        primaryentrants = primaryentrants + Commons.AMAX(0, pristudents(edprilen(R), R, g) - primarydirectentryrate * EDPRICR(R, g) - retention * (pr - (edprilen(R) + 1)))
                    Next pr
                    '
                    OverageInGr1Currtot = registrationdifference - tempenrollcheck
                    'overage count is stored for the first grade only
                    If a = 1 Then OverageInGr1Count(R, g) = OverageInGr1Currtot
                    For pr As Integer = a + 1 To edprilen(R)
                        If pristudentsbyage(pr, R, g) < Population.fagedst(CInt(edpristart(R)) + pr - 1, R, g) Then
                            If primaryentrants = 0 Then
                                GradeXOverage = 0
                            Else
                                ' A zero weight sum gives no spread, so there is no division
                                ' by zero.
                                GradeXOverage = OverageInGr1Currtot * pristudents(pr, R, g) / primaryentrants 'calculates grade X overage from orginal number then uses proportions to distribute
                            End If
                            pristudentsbyage(pr, R, g) = (pristudentsbyage(pr, R, g) + GradeXOverage)    'and add to the number that progress from the grade below
                        End If
                    Next pr
                    For pr As Integer = edprilen(R) + 1 To 10
                        If primaryentrants = 0 Then
                            GradeXOverage = 0
                        Else
                            postPrimaryAgeWeight = Commons.AMAX(0, pristudents(edprilen(R), R, g) - primarydirectentryrate * EDPRICR(R, g) - retention * (pr - (edprilen(R) + 1)))
                            GradeXOverage = OverageInGr1Currtot * postPrimaryAgeWeight / primaryentrants
                        End If
                        pristudentsbyage(pr, R, g) = (pristudentsbyage(pr, R, g) + GradeXOverage)    'and add to the number that progress from the grade below
                    Next pr
                Next a
                'determine repeaters: these are the number of students 'kept behind' in each grade
                retentionsum = 0
                retentiongreaterone = 0
                For rpt As Integer = 2 To 10
                    If rpt <= 10 - (edprilen(R) + 1) Then
                        retentionsum = retentionsum + pristudentsbyage(rpt, R, g)
                    Else
                        retentiongreaterone = retentiongreaterone + pristudentsbyage(rpt, R, g)
                    End If
                Next

                retentiong = retentionsum / (retentionsum + retentiongreaterone)

                '****determine current grads because some years during 2015 and 2020 did not have the total number of progressing grads coming from the year in question ie until 2019 grads from Year 1 had to be collectd from Year 6 of the preceding year

                CurrentPopY0toNCP_propn = CSng(PristudentsNet(edprilen(R), R, g) - retention)
                ' Index edprilen + 1 is the first age after primary, edpristart + edprilen.
                prigradsbyage(edprilen(R) + 1, R, g) = CSng(CurrentPopY0toNCP_propn * Population.fagedst(edpristart(R) + edprilen(R), R, g) / 100)


                If edprilen(R) + 2 <= 10 Then
                    ' For example, a completion rate of 90 and a direct-entry share of 0.85
                    ' give 90 × 0.15 / 100 / 10 = 0.0135 of each later cohort as late
                    ' graduates.
                    FrontLoadingOverage = EDPRICR(R, g) * (1 - primarydirectentryrate) / 100 / 10
                    For mace As Integer = CInt(edprilen(R) + 2) To 10
                        GradeXOverage = CSng(Commons.AMAX(0, (CurrentPopY0toNCP_propn - retention * (mace - (edprilen(R) + 1)))) * Population.fagedst(edpristart(R) + mace - 1, R, g) / 100)
                        CGradeXOverage = FrontLoadingOverage * Population.fagedst(CInt(edpristart(R) + mace - 1), R, g)
                        prigradsbyage(mace, R, g) = (GradeXOverage + CGradeXOverage)

                    Next
                End If

                For a As Integer = 1 To 10
                    ' Pupils plus graduates at an age may not exceed that age's population.
                    ' The excess is taken from the pupils.
                    If Population.fagedst(CInt(edpristart(R) + a - 1), R, g) < pristudentsbyage(a, R, g) + prigradsbyage(a, R, g) Then
                        pristudentsbyage(a, R, g) = CSng(Population.fagedst(CInt(edpristart(R) + a - 1), R, g) - prigradsbyage(a, R, g))
                    End If
                    If a = 1 Then
                        ' At the entry age, the net loss between grades 1 and 2, as a
                        ' headcount, is added back to out-of-school children.
                        outofschoolbyage(a, R, g) = CSng(Population.fagedst(CInt(edpristart(R) + a - 1), R, g) - (pristudentsbyage(a, R, g) - (PristudentsNet(1, R, g) - PristudentsNet(2, R, g)) * Population.fagedst(CInt(edpristart(R)), R, g) / 100))
                    Else
                        outofschoolbyage(a, R, g) = CSng(Population.fagedst(CInt(edpristart(R) + a - 1), R, g) - pristudentsbyage(a, R, g) - prigradsbyage(a, R, g))
                    End If
                Next

                ' Over-age pupils in grade 1 as a percent of the entry-age cohort.
                OverageInGr1Pcnt(R, g) = 100 * OverageInGr1Count(R, g) / Population.fagedst(CInt(edpristart(R)), R, g)
                cumulativeOverageInGr1 = 0
                For oy As Integer = 1 To 10
                    cumulativeOverageInGr1 += outofschoolbyage(oy, R, g)
                Next
                cumulativeOverageInGr1 = cumulativeOverageInGr1 + OverageInGr1Count(R, g)

                ' Capped at 0.99 so the share stays below one.
                RetGr1Pcnt(R, g) = CSng(Commons.Amin(0.99, OverageInGr1Count(R, g) / cumulativeOverageInGr1))

                '* Save these age distributions for accurate recalc of pri enroll when
                '* secondary mortality rates change. Under standard manipulation of popgr,
                '* the mortality rates are not known until after one primary mortality calc.
                'Generalize number of ages
                For ehw = 1 To Commons.NAges
                    ' Snapshot of the single-year ages used above, kept for later
                    ' recalculation.
                    sfagedst(ehw, R, g) = Population.fagedst(ehw, R, g)
                Next
                'AdultPop added for Adult Enrollment at all levels
                SpreadAdultPri(R, g, AdultPop(R, g), AdultPop15to24(R, g), EdPriPopPer, PEPPRI(R, g), EPPShft(R, g), EPPShft15to24(R, g))
                iiEdPrIInt(R, g) = EDPRIINT(R, g)

                sEDPRICR(R, g) = EDPRICR(R, g)
            Next g
            PrimaryTotals(R, AdultPop(R, 1), AdultPop(R, 2), AdultPop15to24(R, 1), AdultPop15to24(R, 2))

        Next R
        Commons.sErrorSub = PrevsErrorSub
    End Sub

    Private Sub InitTots(R As Integer, level As String)
        If level = "Pri" Then
            EDPRITOT(R, 3) = 0.0#
            EDPRIGRADS(R, 3) = 0.0#
        ElseIf level = "Sec" Then
            EDSECTOT(R, 3) = 0.0#
            EDSECLOWRTOT(R, 3) = 0.0#
            EDSECLOWRGRADS(R, 3) = 0.0#
            EDSECUPPRTOT(R, 3) = 0.0#
            EDSECUPPRGRADS(R, 3) = 0.0#
        ElseIf level = "Ter" Then
            EDTERTOT(R, 3) = 0.0#
            EDTERGRADS(R, 3) = 0.0#
        End If
    End Sub

    Private Sub ComputePriSurShift(R As Integer, gndr As Integer, ByRef edprisurshiftComp As Single, context As IForecastContext)
        'Must do this separately each gender

        Dim PriSurShiftRet As Single
        If (gndr = 1) Then
            If context.HistoricMode Then
                Commons.XYTABL("GDP/Capita (PPP) Versus Primary Survival Rate Male(1970)", GDPPCP(R), PriSurShiftRet, context)
            Else
                Dim GDPshift As String = "GDP/Capita (PPP 2011) Versus Primary Survival Rate Male (" & Commons.BaseYear & ") Log"
                GDPshift = Commons.getFunctionNameYrOrMstRct(GDPshift, Commons.BaseYear, context)
                Commons.XYTABL(GDPshift, GDPPCP(R), PriSurShiftRet, context)
            End If

        Else
            If context.HistoricMode Then
                Commons.XYTABL("GDP/Capita (PPP) Versus Primary Survival Rate Female(1970)", GDPPCP(R), PriSurShiftRet, context)
            Else
                Dim GDPshift As String = "GDP/Capita (PPP 2011) Versus Primary Survival Rate Female (" & Commons.BaseYear & ") Log"
                GDPshift = Commons.getFunctionNameYrOrMstRct(GDPshift, Commons.BaseYear, context)
                Commons.XYTABL(GDPshift, GDPPCP(R), PriSurShiftRet, context)
            End If
        End If

        ' Shift is the catalogued survival minus the table value at the current GDP per
        ' capita. In non-historic mode, the table name is resolved for the base year.
        edprisurshiftComp = EDPRISUR(R, gndr) - PriSurShiftRet
    End Sub


    Private Sub DropoutSpread(lencycle As Single, Survival As Single, ByRef Arr_Dropout() As Single)
        Dim LocalDropOutRate As Single, i As Integer
        'The sum of all the dropout rates in a cycle of length lencycle such that the survival rate for completion of the first grade = Survival
        '* Dropout rates are assumed the same for all years in a cycle.

        'the dropout rates should differ depending on the survival. for primary survival rates should account for the average droput in first grade thereafter it is assumed the survival is the same
        LocalDropOutRate = CSng(Commons.AMAX(0, 1 - (Survival / 100) ^ (1 / (lencycle - 1))))
        Arr_Dropout(1) = LocalDropOutRate
        ' Update of the primarydropoutrate for firstgrade dependent on survival rate and second grade dependent on the remainder.
        If Survival < 100 Then
            ' Below full survival, grade 1 takes twice the even rate, capped at 0.5. The other
            ' grades are then re-solved so that total survival still equals Survival.
            ' Continuing the example, grade 1 gets 0.0418, SurvivalLeft is 0.9582, and
            ' (0.9/0.9582)^(1/4) gives about 0.0155 for grades 2 through lencycle.
            Arr_Dropout(1) = CSng(Commons.Amin(0.5, LocalDropOutRate * 2))
            Dim SurvivalLeft As Single
            SurvivalLeft = 1 - Arr_Dropout(1)
            LocalDropOutRate = CSng(Commons.AMAX(0, 1 - (Survival / SurvivalLeft / 100) ^ (1 / (lencycle - 2))))
            For i = 2 To CInt(lencycle)
                Arr_Dropout(i) = LocalDropOutRate
            Next i
        Else
            For i = 2 To CInt(lencycle)
                Arr_Dropout(i) = LocalDropOutRate
            Next i
        End If
    End Sub

    Private Sub GradeWiseEnrollmentInit1(R As Integer,
                                         gndr As Integer,
                                         startcycle As Single,
                                         lencycle As Single,
                                         Intake As Single,
                                         Int_FuncName As String,
                                         ByRef GradeStudents(,,) As Single,
                                         AvgDropOutRate As Single,
                                         ByRef GradeDropOutRate() As Single,
                                         ByRef TotStudents As Single,
                                         Enrgrate As Single,
                                         level As String,
                                         context As IForecastContext)

        Dim step1 As Single        ' Variable to deal with Intake modifer
        Dim orig As Single        ' Variable to deal with Intake modifer
        Dim origchng As Single        ' Variable to deal with Intake modifer
        Dim Intakemod As Single        ' Variable to deal with Intake modifer

        TotStudents = 0


        ' When a function name is given, Intakemod stays 0, so grades fall only by dropout.
        If Int_FuncName <> "" Then
            Commons.XYTABL(Int_FuncName, GDPPCP(R), step1, context)
            origchng = GDPP(R) * (1 + GDPR(R) / 100) / (POP(R) * (1 + POPR(R) / 100))
            Commons.XYTABL(Int_FuncName, origchng, orig, context)
        Else
            If (Enrgrate > 95) Then
                ' With per-grade rates, the test uses grade 1's rate against thresholds twice
                ' the average-rate ones. This matches DropoutSpread doubling grade 1.
                If AvgDropOutRate < 0.01 Or (AvgDropOutRate = 9999 And GradeDropOutRate(1) < 0.02) Then
                    Intakemod = 0
                ElseIf AvgDropOutRate < 0.025 Or (AvgDropOutRate = 9999 And GradeDropOutRate(1) < 0.05) Then
                    Intakemod = 0.25
                Else
                    Intakemod = 1
                End If
            ElseIf Enrgrate > 90 Then
                If level = "Pri" Then
                    If AvgDropOutRate < 0.01 Or (AvgDropOutRate = 9999 And GradeDropOutRate(1) < 0.02) Then
                        Intakemod = 0.25
                    ElseIf AvgDropOutRate < 0.02 Or (AvgDropOutRate = 9999 And GradeDropOutRate(1) < 0.04) Then
                        Intakemod = 0.5
                    Else
                        Intakemod = 2
                    End If
                Else
                    Intakemod = 1.5
                End If
            Else
                If level = "Pri" Then
                    Intakemod = 3
                Else
                    Intakemod = 2
                End If
            End If

        End If

        GradeStudents(1, R, gndr) = Intake
        ' Grade a is taken as the single-year age startcycle + a - 1. Rates are percents, so
        ' headcounts are population × rate / 100.
        TotStudents = TotStudents + Population.fagedst(CInt(startcycle), R, gndr) * GradeStudents(1, R, gndr) / 100
        ' 9999 is the flag for per-grade rates. Grade a then applies GradeDropOutRate(1)
        ' through (a - 1) in turn instead of one average rate.
        If AvgDropOutRate = 9999 Then
            For a As Integer = 2 To CInt(lencycle)
                ' Each later grade first loses Intakemod points per grade step, then the
                ' dropouts. For example, with intake 100, Intakemod 1 and a grade-1 rate of
                ' 0.0418, grade 2 is 99 × 0.9582 ≈ 94.9.
                GradeStudents(a, R, gndr) = Intake - Intakemod * (a - 1)
                For i As Integer = 2 To a
                    GradeStudents(a, R, gndr) = GradeStudents(a, R, gndr) * (1 - GradeDropOutRate(i - 1))
                Next i
                ' Floor of 0.5 percent keeps deep grades from reaching zero.
                GradeStudents(a, R, gndr) = Commons.AMAX(0.5, GradeStudents(a, R, gndr))     'prevent dropping to 0
                TotStudents = TotStudents + Population.fagedst(CInt(startcycle + a - 1), R, gndr) * GradeStudents(a, R, gndr) / 100
            Next a
        Else
            For a As Integer = 2 To CInt(lencycle)
                GradeStudents(a, R, gndr) = (Intake - Intakemod * (a - 1)) * (1 - AvgDropOutRate) ^ (a - 1)
                GradeStudents(a, R, gndr) = Commons.AMAX(0.5, GradeStudents(a, R, gndr))     'prevent dropping to 0
                TotStudents = TotStudents + Population.fagedst(CInt(startcycle + a - 1), R, gndr) * GradeStudents(a, R, gndr) / 100
            Next a
        End If


    End Sub

    Private Sub ProcessPriNet(R As Integer,
                              gndr As Integer,
                              ByRef PriIntNShift As Single,
                              ByRef PriEnrNShift As Single,
                              ByRef savepridropoutnet As Single,
                              ByRef PristudentsNet(,,) As Single,
                              ByRef drpoutgr() As Single,
                              pripopgndr As Single,
                              context As IForecastContext)

        Dim PriIntNShiftRet As Single
        Dim MY_pridropoutnet As Single


        'Pri Net Converted to specific Dropouts
        'Must do this separately each gender
        ' Calculate GDPPCP axis mapping name for graph
        Dim GrphName As String
        If (gndr = 1) Then
            If context.HistoricMode Then
                Commons.XYTABL("GDP/Capita (PPP) Versus Primary Net Intake Rate Male(1992)", GDPPCP(R), PriIntNShiftRet, context)
            Else
                GrphName = "GDP/Capita (PPP 2011) Versus Primary Net Intake Rate Male (" & Commons.BaseYear & ") Log"
                GrphName = Commons.getFunctionNameYrOrMstRct(GrphName, Commons.BaseYear, context)
                Commons.XYTABL(GrphName, GDPPCP(R), PriIntNShiftRet, context)
            End If
        Else
            If context.HistoricMode Then
                Commons.XYTABL("GDP/Capita (PPP) Versus Primary Net Intake Rate Female(1992)", GDPPCP(R), PriIntNShiftRet, context)
            Else
                GrphName = "GDP/Capita (PPP 2011) Versus Primary Net Intake Rate Female (" & Commons.BaseYear & ") Log"
                GrphName = Commons.getFunctionNameYrOrMstRct(GrphName, Commons.BaseYear, context)
                Commons.XYTABL(GrphName, GDPPCP(R), PriIntNShiftRet, context)
            End If
        End If

        ' Same shift rule for net intake.
        PriIntNShift = EDPRIINTN(R, gndr) - PriIntNShiftRet

        MY_pridropoutnet = CalcDropoutFromEnrNIntk(edprilen(R), EDPRIINTN(R, gndr), EDPRIENRN(R, gndr))  'Net


        savepridropoutnet = MY_pridropoutnet

        Dim TotalEnrollmentNet As Single
        'distributes the net dropouts over the length of the primary cycle. Notice that this is just an initialization process
        'at a later stage the net dropout is recalculated from the net intake rate net enrollment rate and net completion rate (i.e Pop*survival prob).
        Call GradeWiseEnrollmentInit(R, gndr, _
         edpristart(R), _
         edprilen(R), _
         EDPRIINTN(R, gndr), _
         PristudentsNet, _
         MY_pridropoutnet, _
         drpoutgr, _
         TotalEnrollmentNet)

        'final output in EDPRIENRN is net. So to assess the difference (between xyTabl and catalogued values)
        '/ We need to compare Net to Net
        PriEnrNShift = EDPRIENRN(R, gndr) - 100 * TotalEnrollmentNet / pripopgndr


    End Sub
    Private Function CalcDropoutFromEnrNIntk(lencycle As Single,
                                             Intk As Single,
                                             Enr As Single) As Single
        'Given enrollment rate (Enr) and intake rate (Intk) solves quadratic equation
        'to get the dropout rate (relative to population cohort size) that is consistent
        'with age specific enrollment and gross intake rates Enr and Intk.  Used
        'only to get initial first-guess dropout rate if time-consuming
        'recursive dropout calculation is used (SeekDropout).

        Dim e As Integer
        Dim PPP(CInt(lencycle)) As Double
        Dim qPPP(CInt(lencycle)) As Double
        Dim ePPP(CInt(lencycle)) As Double

        If CInt(lencycle) > 0 Then
            ' PPP(1) holds the constant term 1 - lencycle·Enr/Intk and the higher terms are 1.
            ' For lencycle 6, Enr 90 and Intk 100 the constant is -4.4. With lencycle 0 or
            ' less, every coefficient stays 0.
            PPP(1) = 1 - lencycle * Enr / Intk
            For e = 2 To CInt(lencycle)
                PPP(e) = 1
            Next
        End If

        Dim x As Single
        x = Root_NR(PPP, CInt(lencycle - 1), 1, 0.00001, 100)


        'If the dropout rate calculated by the root-solving process is the correct solution, then return it.
        'Otherwise return a missing flag and let the flag tell the model to run the whole solution
        '(SeekDropout).
        If x <> 9999 Then
            ' The root is a per-grade keep fraction, so the dropout rate is its complement.
            ' 9999 from the solver is passed through unchanged as the flag.
            CalcDropoutFromEnrNIntk = 1 - x
        Else
            CalcDropoutFromEnrNIntk = 9999
        End If

    End Function


End Module
