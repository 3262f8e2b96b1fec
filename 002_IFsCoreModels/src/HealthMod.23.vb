' Prepares the health model's starting mortality data. LoadMortdist reads cohort mortality
' distributions for each sex. For every region it splits the combined infant and child death rates
' into male and female rates and asks matchMortWLifeExp for a scale factor for each sex. It then
' fills the caller's dictionaries with the scaled cohort rates and writes the distributions to
' either the historic or the forecast tables. LoadInitData fills a cohort-by-region-by-slot array
' from detailed death rows and merges two cause slots. RegSum totals values over the
' Regionalization mapping.
Imports IFs.Data
Imports Microsoft.EntityFrameworkCore
Imports SD = System.Double
Imports SS = System.Single

Partial Public Module HealthMod
    Partial Public Class HealthAggregator
        Inherits IFs.Core.Models.Commons.DefaultSumAggregator

        ''' <summary>
        ''' Results go into modmordstM and modmordstF through Add, one entry per region, so neither
        ''' dictionary may already hold a region key or Add throws.
        ''' </summary>
        Private Sub LoadMortdist(ByRef modmordstM As Dictionary(Of String, Dictionary(Of String, Single?)),
                                 ByRef modmordstF As Dictionary(Of String, Dictionary(Of String, Single?)),
                                 cntx As IRebuildFacade)
            Dim DO70, DO35, mort5, mort35, mm15, mf15 As SS
            Dim agel As Integer
            Dim rn As Integer
            Dim justone As Boolean

            Dim MorM As New Dictionary(Of String, Dictionary(Of String, Single?))
            Dim MorF As New Dictionary(Of String, Dictionary(Of String, Single?))

            ' MorM and MorF are keyed by region and then by "CohortN". DO70 and DO35 index them
            ' directly before the ContainsKey checks below, so every region must be present in
            ' them.
            ReadMortCohortDist(MorM, MorF, cntx)

            justone = False
            For rn = 1 To NR
                Dim reg As String = cntx.GetDimension(1).Buckets(CShort(rn))
                ' DO70 is the female-to-male ratio of cohort 0 mortality.
                DO70 = (MorF(reg)("Cohort0") / MorM(reg)("Cohort0")).Value
                ' Turns the combined infant rate into a male rate so that the population-weighted
                ' average of male and female rates still equals INFMOR. For example, with 100
                ' males, 100 females, DO70 = 0.8 and INFMOR = 50: mort5 = 50 * 200 / 180 = 55.56
                ' for males and 44.44 for females.
                mort5 = (INFMOR(rn) * (agedstM(reg)("Cohort0") + agedstF(reg)("Cohort0")) / (agedstM(reg)("Cohort0") + agedstF(reg)("Cohort0") * DO70)).Value

                ' Cohort 1 is weighted four times as heavily as cohort 0 in this ratio.
                DO35 = ((MorF(reg)("Cohort0") + 4 * MorF(reg)("Cohort1")) / (MorM(reg)("Cohort0") + 4 * MorM(reg)("Cohort1"))).Value
                ' Splits the child death rate the same way, using the populations of cohorts 0 and
                ' 1 combined.
                mort35 = (CHILDDTHR(rn) * (agedstM(reg)("Cohort0") + agedstF(reg)("Cohort0") + agedstM(reg)("Cohort1") + agedstF(reg)("Cohort1")) / (agedstM(reg)("Cohort0") + agedstM(reg)("Cohort1") + (agedstF(reg)("Cohort0") + agedstF(reg)("Cohort1")) * DO35)).Value

                mm15 = CSng(matchMortWLifeExp(MorM, reg, LIFEXP_Male(rn).Value, 0, 14, justone, cntx, mort5, mort35))
                ' The male match must run before these two lines, because they convert the male
                ' rates into female rates for the female match.
                mort5 = mort5 * DO70
                mort35 = mort35 * DO35
                mf15 = CSng(matchMortWLifeExp(MorF, reg, LIFEXP_Female(rn).Value, 0, 16, justone, cntx, mort5, mort35))

                Dim masmrr = New Dictionary(Of String, Single?)
                Dim fasmrr = New Dictionary(Of String, Single?)
                ' The loop runs through NCohorts inclusive. Each rate is multiplied by 1000 and by
                ' the sex's factor, and a cohort with no value contributes 0.
                For agel = 0 To cntx.NCohorts
                    If MorM.ContainsKey(reg) Then
                        masmrr.Add("Cohort" & agel.ToString, MorM(reg)("Cohort" & agel.ToString).GetValueOrDefault * 1000 * mm15)
                    Else
                        masmrr.Add("Cohort" & agel.ToString, 0.0)
                    End If
                    If MorF.ContainsKey(reg) Then
                        fasmrr.Add("Cohort" & agel.ToString, MorF(reg)("Cohort" & agel.ToString).GetValueOrDefault * 1000 * mf15)
                    Else
                        fasmrr.Add("Cohort" & agel.ToString, 0.0)
                    End If
                Next
                modmordstM.Add(reg, masmrr)
                modmordstF.Add(reg, fasmrr)
            Next

            Using md As New IFs2Context
                ' HistoricMode chooses the target tables, and Flush writes both sexes in a single
                ' context.
                If cntx.HistoricMode Then
                    SaveMortCohortDist(MorM, md.PopMortalityCohortRegionMaleHist, cntx)
                    SaveMortCohortDist(MorF, md.PopMortalityCohortRegionFemaleHist, cntx)
                Else
                    SaveMortCohortDist(MorM, md.PopMortalityCohortRegionMale, cntx)
                    SaveMortCohortDist(MorF, md.PopMortalityCohortRegionFemale, cntx)
                End If
                md.Flush()
            End Using

        End Sub

        Public Sub LoadInitData(ByRef modmordstdet(,,) As Single?, cntx As IRebuildFacade)
            Dim sex, tmpi, rn As Integer
            Dim REGN As String

            '  1) load modmordst
            Using md As New IFs2Context
                ' CauseID 11 is skipped. The slot is 2*(CauseID-1)+sex, so CauseID 6 gives slot 11
                ' for sex 1 and slot 12 for sex 2.
                For Each h In (From x In md.HealthDetailedDeathsRegs Where x.CauseID <> 11)
                    sex = CInt(h.sex)
                    rn = CInt(h.RegNum)
                    REGN = h.RegName
                    '  Calculate cause #
                    tmpi = CInt(2 * (h.CauseID - 1) + sex)
                    modmordstdet(0, rn, tmpi) = h.R0
                    modmordstdet(1, rn, tmpi) = h.R1
                    ' Column R2 is never read: ages 2 to 17 take R3 to R18.
                    For ages = 2 To 17
                        Select Case ages
                            Case 2
                                modmordstdet(ages, rn, tmpi) = h.R3
                            Case 3
                                modmordstdet(ages, rn, tmpi) = h.R4
                            Case 4
                                modmordstdet(ages, rn, tmpi) = h.R5
                            Case 5
                                modmordstdet(ages, rn, tmpi) = h.R6
                            Case 6
                                modmordstdet(ages, rn, tmpi) = h.R7
                            Case 7
                                modmordstdet(ages, rn, tmpi) = h.R8
                            Case 8
                                modmordstdet(ages, rn, tmpi) = h.R9
                            Case 9
                                modmordstdet(ages, rn, tmpi) = h.R10
                            Case 10
                                modmordstdet(ages, rn, tmpi) = h.R11
                            Case 11
                                modmordstdet(ages, rn, tmpi) = h.R12
                            Case 12
                                modmordstdet(ages, rn, tmpi) = h.R13
                            Case 13
                                modmordstdet(ages, rn, tmpi) = h.R14
                            Case 14
                                modmordstdet(ages, rn, tmpi) = h.R15
                            Case 15
                                modmordstdet(ages, rn, tmpi) = h.R16
                            Case 16
                                modmordstdet(ages, rn, tmpi) = h.R17
                            Case 17
                                modmordstdet(ages, rn, tmpi) = h.R18
                        End Select
                    Next
                    ' Every cohort from 18 up to NCohorts gets the same R19 value.
                    For ages = 18 To cntx.NCohorts
                        modmordstdet(ages, rn, tmpi) = h.R19
                    Next
                Next
            End Using

            '  sum DEATHS and MORE
            For rn = 1 To NR
                For ages = 0 To cntx.NCohorts
                    For sex = 1 To 2
                        ' Slots 10+sex and 28+sex hold CauseIDs 6 and 15. The sum is stored only
                        ' when both values exist; otherwise the slot becomes Nothing, so a missing
                        ' CauseID 15 row erases the CauseID 6 value.
                        Dim tmp1 = modmordstdet(ages, rn, 10 + sex)
                        Dim tmp2 = modmordstdet(ages, rn, 28 + sex)
                        modmordstdet(ages, rn, 10 + sex) = If(tmp1.HasValue AndAlso tmp2.HasValue, tmp1.Value + tmp2.Value, CType(Nothing, Single?))
                    Next
                Next
            Next

        End Sub

        Private Function RegSum(CHold As Dictionary(Of String, Single?), cntx As IRebuildFacade) As SS()
            ' The array is indexed by region number, and slot 0 is left at 0.
            Dim sums(0 To NR) As SS
            Dim rn As Integer
            Dim Checknan As Boolean

            For rn = 1 To NR
                sums(rn) = 0
            Next
            Checknan = False
            For Each kv In cntx.Regionalization
                ' Every Regionalization key must exist in CHold or the lookup throws. Null values
                ' are skipped, and each value is added to the region that kv.Value names.
                Dim tmp = CHold(kv.Key)
                If tmp.HasValue Then
                    sums(kv.Value) += tmp
                End If
            Next
            Return sums
        End Function

    End Class

End Module
