' Loads one year's actor–partner parameters from the database into module-level arrays. It also
' holds economy helpers: a technology-competition premium that depends on a region's GDPPCP
' relative to the tech-lead region, a sum of single age cohorts into flexible age groups, and
' several passes that rescale poverty rates and counts in place. The poverty routines share one
' layout. Age groups 1 to 10 are real groups and 11 is the all-ages aggregate; gender slots 1 and
' 2 are the two genders and slot 3 is their total, and POPPOVAG supplies the matching populations.
' PovertyNormalizeAgeGroup pins the slot-3 counts to a national headcount, and
' PovertyNormalizeGender splits each slot-3 count across slots 1 and 2, so the gender pass expects
' slot-3 counts to be set already. Arrays passed in are changed in place, and callers see the
' changes.
Imports Microsoft.EntityFrameworkCore
Imports System.Math
Imports IFs.Data


Partial Public Module Economy

    ''' <summary>
    ''' Fills the module's dyadic parameter arrays from ParametersDetail rows. Each row's
    ''' ParameterName picks the target array, and its Actor, Partner and Sector give the indices.
    ''' </summary>
    Public Sub LoadDetailedDyadPars()

        Dim actor, partner, sector As Integer
        Using db As New IFsForDyadicContext
            Dim DetailedData As List(Of ParametersDetail)
            ' In the second model year (IY = 2) every row up to that year is loaded in ascending
            ' year order. A later year then overwrites an earlier value for the same cell, and the
            ' latest value wins.
            If IY = 2 Then
                DetailedData = db.ParametersDetail _
                    .Where(Function(XD) XD.Year <= FirstYear + IY - 1) _
                    .OrderBy(Function(XD) XD.Year).ToList
            Else
                ' In every other year only that year's rows are read, so cells with no row for the
                ' year keep their previous values.
                DetailedData = db.ParametersDetail _
                    .Where(Function(XD) XD.Year = FirstYear + IY - 1).ToList
            End If

            ' A row whose ParameterName matches no Case is skipped without error.
            For Each DD As ParametersDetail In DetailedData
                actor = DD.Actor
                partner = DD.Partner
                ' Sector 0 is kept as index 0, which is what the two-index parameters below ignore
                ' and the sector-indexed ones treat as their own slot.
                If Not DD.Sector = 0 Then
                    sector = DD.Sector
                Else
                    sector = 0
                End If

                Select Case DD.ParameterName
                    Case "tradeexportdyadm"
                        tradeexportdyadm(actor, partner, sector) = DD.ParameterValue
                    Case "tradecostgeneral"
                        tradecostgeneral(actor, partner, sector) = DD.ParameterValue
                    Case "tradeelastpriceexportsdyad"
                        tradeelastpriceexportsdyad(actor, partner, sector) = DD.ParameterValue
                    Case "xdyadmilm"
                        ' These five names share one array, and each name is mapped to a fixed
                        ' third index from 1 to 5 rather than using the row's Sector.
                        tradeexportdyadm2(actor, partner, 1) = DD.ParameterValue
                    Case "xdyadfdim"
                        tradeexportdyadm2(actor, partner, 2) = DD.ParameterValue
                    Case "xdyadaidm"
                        tradeexportdyadm2(actor, partner, 3) = DD.ParameterValue
                    Case "xdyadmigrantm"
                        tradeexportdyadm2(actor, partner, 4) = DD.ParameterValue
                    Case "xdyadlorm"
                        tradeexportdyadm2(actor, partner, 5) = DD.ParameterValue
                    Case "dyadalliancem"
                        ' From here the targets are two-dimensional, so any Sector on the row is
                        ' not used.
                        alliancem(actor, partner) = DD.ParameterValue
                    Case "dyadallianceadd"
                        allianceadd(actor, partner) = DD.ParameterValue
                    Case "dyadloradd"
                        loradd(actor, partner) = DD.ParameterValue
                    Case "dyadmilmstockadd"
                        dyadmilmstockadd(actor, partner) = DD.ParameterValue
                    Case "xdyadaidadd"
                        xdyadaidadd(actor, partner) = DD.ParameterValue
                    Case "dyadigom"
                        igom(actor, partner) = DD.ParameterValue
                    Case "dyadtreatym"
                        treatym(actor, partner) = DD.ParameterValue

                    Case "dyadtradeagreementindexadd"
                        dyadtradeagreementindexadd(actor, partner) = DD.ParameterValue

                    Case "migsharenativem"
                        migsharenativem(actor, partner) = DD.ParameterValue
                    Case "migdeathratesw"
                        migdeathratesw(actor, partner) = DD.ParameterValue
                    Case "limit4returningmigs"
                        limit4returningmigs(actor, partner) = DD.ParameterValue
                    Case "migrantsmissingm"
                        migrantsmissingm(actor, partner) = DD.ParameterValue
                    Case "dyadmigforcedreturnadd"
                        dyadmigforcedreturnadd(actor, partner) = DD.ParameterValue
                    Case "dyadforcedreturnlimitm"
                        dyadforcedreturnlimitm(actor, partner) = DD.ParameterValue
                    Case "dyadmigvoltargetsw"
                        dyadmigvoltargetsw(actor, partner) = DD.ParameterValue
                    Case "dyadforcedreturnsignal"
                        dyadforcedreturnsignal(actor, partner) = DD.ParameterValue
                    Case "dyadmigrantforcedm"
                        dyadmigrantforcedm(actor, partner) = DD.ParameterValue

                    Case "dyadtariffratem"
                        dyadtariffratem(actor, partner, sector) = DD.ParameterValue

                    Case "dyadtariffrateadd"
                        dyadtariffrateadd(actor, partner, sector) = DD.ParameterValue

                    Case "dyadtradecomplementm"
                        dyadtradecomplementm(actor, partner, sector) = DD.ParameterValue

                    Case "dyadaidexoadd"
                        dyadaidexoadd(actor, partner) = DD.ParameterValue

                End Select
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Returns a correction for region R by linear interpolation of GDPPCP(R) across the
    ''' WBGroupGDPPCP thresholds, with the WBGroupCorrect values at the breakpoints. Regions above
    ''' the tech-lead region's GDPPCP get a negative value down to -2.
    ''' </summary>
    Public Function PremTechComp(R As Int32) As Single
        Dim R1 As Int32
        R1 = TechLeadRegion
        Dim techcompwb As Single
        Dim GDPPCP_TechComp As Single

        ' The leader's GDPPCP is floored at 0.1 so that the divisions by it below stay finite.
        GDPPCP_TechComp = Amax(0.1, GDPPCP(R1))

        ' Below the first threshold the value runs from 0.8*WBGroupCorrect(1) at zero income up to
        ' WBGroupCorrect(1) at the threshold. For example, income at half the threshold gives
        ' 0.9*WBGroupCorrect(1).
        If GDPPCP(R) <= WBGroupGDPPCP(1) Then
            techcompwb = WBGroupCorrect(1) * 0.8 + WBGroupCorrect(1) * 0.2 * GDPPCP(R) / WBGroupGDPPCP(1)
        ElseIf GDPPCP(R) <= WBGroupGDPPCP(2) Then
            techcompwb = WBGroupCorrect(1) + (WBGroupCorrect(2) - WBGroupCorrect(1)) * (GDPPCP(R) - WBGroupGDPPCP(1)) / (WBGroupGDPPCP(2) - WBGroupGDPPCP(1))
        ElseIf GDPPCP(R) <= WBGroupGDPPCP(3) Then
            techcompwb = WBGroupCorrect(2) + (WBGroupCorrect(3) - WBGroupCorrect(2)) * (GDPPCP(R) - WBGroupGDPPCP(2)) / (WBGroupGDPPCP(3) - WBGroupGDPPCP(2))
        ElseIf GDPPCP(R) <= GDPPCP_TechComp Then
            techcompwb = WBGroupCorrect(3) + (WBGroupCorrect(4) - WBGroupCorrect(3)) * (GDPPCP(R) - WBGroupGDPPCP(3)) / (GDPPCP_TechComp - WBGroupGDPPCP(3))
        ElseIf (GDPPCP(R) > GDPPCP_TechComp And GDPPCP(R) <= (2 * GDPPCP_TechComp)) Then
            techcompwb = -2 * (GDPPCP(R) - GDPPCP_TechComp) / GDPPCP_TechComp
        Else
            techcompwb = -2
        End If

        ' Regions still below the leader never go under -0.5, whatever the interpolation gave.
        If GDPPCP(R) < GDPPCP_TechComp Then techcompwb = Amax(-0.5, techcompwb)

        ' Values above 2 are handed to ConvergeOverTime with target 2 and a span of 100 instead of
        ' being cut off at once.
        If (techcompwb > 2) Then
            techcompwb = ConvergeOverTime(techcompwb, 2, 100)
        End If

        Return techcompwb
    End Function

    ''' <summary>
    ''' For each region, sums agedst over single-cohort indices agStart(ag) to agEnd(ag) into
    ''' aggregate group ag. Slots 1 and 2 are summed separately and slot 3 is their total.
    ''' </summary>
    Public Sub Aggagedstflex(agStart() As Single, agEnd() As Single, ByRef agedstflex(,,) As Single)
        Dim X, ag, max, R As Integer

        ' Group index 0 of agStart is never used; groups run from 1 to the last index of agStart,
        ' and agEnd must be at least as long.
        max = agStart.Length - 1
        For R = 1 To NR
            For ag = 1 To max
                agedstflex(R, ag, 1) = 0
                agedstflex(R, ag, 2) = 0
                agedstflex(R, ag, 3) = 0
                ' Bounds are rounded by CInt. If agEnd(ag) is below agStart(ag) the loop does not
                ' run and the group stays 0. With agStart(1)=1 and agEnd(1)=3, cohorts 1, 2 and 3
                ' are added.
                For X = CInt(agStart(ag)) To CInt(agEnd(ag))
                    agedstflex(R, ag, 1) = agedstflex(R, ag, 1) + agedst(X, R, 1)
                    agedstflex(R, ag, 2) = agedstflex(R, ag, 2) + agedst(X, R, 2)
                Next
                agedstflex(R, ag, 3) = agedstflex(R, ag, 1) + agedstflex(R, ag, 2)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Double-precision overload with the same summing logic, reading the same agedst source.
    ''' </summary>
    Public Sub Aggagedstflex(agStart() As Single, agEnd() As Single, ByRef agedstflex(,,) As Double)
        Dim X, ag, max, R As Integer

        max = agStart.Length - 1
        For R = 1 To NR
            For ag = 1 To max
                agedstflex(R, ag, 1) = 0
                agedstflex(R, ag, 2) = 0
                agedstflex(R, ag, 3) = 0
                For X = CInt(agStart(ag)) To CInt(agEnd(ag))
                    agedstflex(R, ag, 1) = agedstflex(R, ag, 1) + agedst(X, R, 1)
                    agedstflex(R, ag, 2) = agedstflex(R, ag, 2) + agedst(X, R, 2)
                Next
                agedstflex(R, ag, 3) = agedstflex(R, ag, 1) + agedstflex(R, ag, 2)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Rescales the module's age-by-gender poverty rates so that counts over age groups 1 to 10 add
    ''' up to the national headcount. Each total rate is then split into gender rates using
    ''' POVGNDRATIO, and group 11 is rebuilt as the all-ages aggregate.
    ''' </summary>
    Private Sub NormalizePoverty(R As Int32, povnational_hc As Single)
        Dim age, Gender As Integer
        Dim MRscaler As Single
        ' A zero headcount clears every rate and count, including group 11, and resets the gender
        ' ratio to 1.
        If povnational_hc = 0 Then
            For age = 1 To 11
                For Gender = 1 To NGender
                    POVRATE(R, age, Gender) = 0
                    POVCOUNT(R, age, Gender) = 0
                Next
                POVGNDRATIO(R, age) = 1
            Next
            Return
        End If

        Dim MRsumpov, MRpov_ma, MRpov_fa As Single
        MRsumpov = 0
        ' Total counts per age group come from rate percent times population, floored at 0, and
        ' their sum is the base that gets rescaled.
        For age = 1 To 10
            POVCOUNT(R, age, 3) = Amax(0, POVRATE(R, age, 3) * POPPOVAG(R, age, 3) / 100)
            MRsumpov = MRsumpov + POVCOUNT(R, age, 3)
        Next
        ' If no group has poor people the counts are cleared, but the existing rates are left
        ' unchanged.
        If MRsumpov = 0 Then
            For age = 1 To 11
                For Gender = 1 To NGender
                    POVCOUNT(R, age, Gender) = 0
                Next
                POVGNDRATIO(R, age) = 1
            Next
            Return
        End If

        ' For example, a national headcount of 5 against a summed count of 10 gives a scaler of
        ' 0.5, which halves every total rate.
        MRscaler = povnational_hc / MRsumpov
        MRpov_ma = 0
        MRpov_fa = 0

        POVCOUNT(R, 11, 1) = 0
        POVCOUNT(R, 11, 2) = 0
        For age = 1 To 10
            POVRATE(R, age, 3) = POVRATE(R, age, 3) * MRscaler
            ' Gender 1's rate is chosen so that rate1*pop1 + ratio*rate1*pop2 equals the total
            ' rate times the total population. For example, a total rate of 20, populations of
            ' 100, 50 and 50 and a ratio of 1.5 give rates of 16 and 24 and counts of 8 and 12,
            ' summing to 20.
            POVRATE(R, age, 1) = POVRATE(R, age, 3) * POPPOVAG(R, age, 3) / ((POPPOVAG(R, age, 1)) + POVGNDRATIO(R, age) * POPPOVAG(R, age, 2))
            POVRATE(R, age, 2) = POVGNDRATIO(R, age) * POVRATE(R, age, 1)

            MRpov_fa = MRpov_fa + POPPOVAG(R, age, 2)
            MRpov_ma = MRpov_ma + POPPOVAG(R, age, 1)
            POVCOUNT(R, age, 1) = POVRATE(R, age, 1) * POPPOVAG(R, age, 1) / 100
            POVCOUNT(R, age, 2) = POVRATE(R, age, 2) * POPPOVAG(R, age, 2) / 100
            POVCOUNT(R, age, 3) = POVCOUNT(R, age, 1) + POVCOUNT(R, age, 2)

            POVCOUNT(R, 11, 1) = POVCOUNT(R, 11, 1) + POVCOUNT(R, age, 1)
            POVCOUNT(R, 11, 2) = POVCOUNT(R, 11, 2) + POVCOUNT(R, age, 2)
        Next
        POVCOUNT(R, 11, 3) = POVCOUNT(R, 11, 2) + POVCOUNT(R, 11, 1)
        ' Group 11 rates are derived from the summed counts over its own populations, so the
        ' aggregate gender ratio below follows from the age-group results.
        POVRATE(R, 11, 1) = 100 * POVCOUNT(R, 11, 1) / POPPOVAG(R, 11, 1)
        POVRATE(R, 11, 2) = 100 * POVCOUNT(R, 11, 2) / POPPOVAG(R, 11, 2)

        POVGNDRATIO(R, 11) = POVRATE(R, 11, 2) / POVRATE(R, 11, 1)
        POVRATE(R, 11, 3) = 100 * POVCOUNT(R, 11, 3) / POPPOVAG(R, 11, 3)
    End Sub

    ''' <summary>
    ''' Limits how far the two gender rates of each age group may differ. The gap between slot 2 and
    ''' slot 1 is held within ±1.5 times the total rate by moving half the excess from one slot to
    ''' the other.
    ''' </summary>
    Private Sub PovertyAdjGenderRatio(R As Int32, PovRateVec(,,) As Single, AGCount As Int32)
        Dim DespRatioNew As Single
        Dim age As Int32
        For age = 1 To AGCount
            ' For example, a total of 10, slot 2 at 30 and slot 1 at 5 give a gap of 25 against a
            ' limit of 15. The excess of 10 is split, leaving 25 and 10.
            If PovRateVec(R, age, 2) - PovRateVec(R, age, 1) > 1.5 * PovRateVec(R, age, 3) Then
                DespRatioNew = PovRateVec(R, age, 2) - PovRateVec(R, age, 1) - 1.5 * PovRateVec(R, age, 3)
                PovRateVec(R, age, 2) = PovRateVec(R, age, 2) - (DespRatioNew / 2)
                PovRateVec(R, age, 1) = PovRateVec(R, age, 1) + (DespRatioNew / 2)
            ElseIf PovRateVec(R, age, 2) - PovRateVec(R, age, 1) < -1.5 * PovRateVec(R, age, 3) Then
                DespRatioNew = PovRateVec(R, age, 2) - PovRateVec(R, age, 1) + 1.5 * PovRateVec(R, age, 3)
                PovRateVec(R, age, 2) = PovRateVec(R, age, 2) - (DespRatioNew / 2)
                PovRateVec(R, age, 1) = PovRateVec(R, age, 1) + (DespRatioNew / 2)
            End If

            ' After that, neither gender's rate may fall below 20% of the other's.
            PovRateVec(R, age, 1) = Amax(PovRateVec(R, age, 2) * 0.2, PovRateVec(R, age, 1))
            PovRateVec(R, age, 2) = Amax(PovRateVec(R, age, 1) * 0.2, PovRateVec(R, age, 2))
        Next
    End Sub


    ''' <summary>
    ''' Rescales slot-3 poverty counts for age groups 1 to 10 to match the national headcount and
    ''' recomputes their rates. Group 11 holds the headcount itself.
    ''' </summary>
    Private Sub PovertyNormalizeAgeGroup(R As Int32, PovRateVec(,,) As Single, PovCountVec(,,) As Single, povnational_hc As Single)
        Dim age As Int32
        ' Headcounts under 0.000002 are treated as zero, and every slot-3 rate and count is
        ' cleared.
        If povnational_hc < 0.000002 Then
            PovCountVec(R, 11, 3) = 0
            PovRateVec(R, 11, 3) = 0
            For age = 1 To 11
                PovRateVec(R, age, 3) = 0
                PovCountVec(R, age, 3) = 0
            Next age
        Else
            Dim sumpov As Single
            sumpov = 0
            For age = 1 To 10
                PovCountVec(R, age, 3) = Amax(0, PovRateVec(R, age, 3) * POPPOVAG(R, age, 3) / 100)
                sumpov = sumpov + PovCountVec(R, age, 3)
            Next
            If sumpov = 0 Then
                PovCountVec(R, 11, 3) = 0
                PovRateVec(R, 11, 3) = 0
                For age = 1 To 11
                    PovRateVec(R, age, 3) = 0
                    PovCountVec(R, age, 3) = 0
                Next
            Else
                Dim scaler As Single
                scaler = povnational_hc / sumpov
                PovCountVec(R, 11, 3) = povnational_hc

                Dim sumpov_notage1 As Single
                sumpov_notage1 = 0
                For age = 2 To 10
                    ' Groups 2 to 10 are scaled and rounded to 6 decimals, and counts under
                    ' 0.000002 become 0. Populations are floored at 0.000001 so that a rate never
                    ' divides by zero.
                    PovCountVec(R, age, 3) = Round(PovCountVec(R, age, 3) * scaler, 6)
                    If PovCountVec(R, age, 3) < 0.000002 Then PovCountVec(R, age, 3) = 0
                    PovRateVec(R, age, 3) = 100 * PovCountVec(R, age, 3) / Amax(0.000001, POPPOVAG(R, age, 3))
                    sumpov_notage1 = sumpov_notage1 + PovCountVec(R, age, 3)
                Next
                ' Group 1 takes the residual, so groups 1 to 10 add up exactly to the headcount
                ' despite rounding, unless the residual is negative and is floored at 0.
                PovCountVec(R, 1, 3) = Amax(0, Round(PovCountVec(R, 11, 3) - sumpov_notage1, 6))
                PovRateVec(R, 1, 3) = 100 * PovCountVec(R, 1, 3) / Amax(0.000001, POPPOVAG(R, 1, 3))
                PovRateVec(R, 11, 3) = 100 * PovCountVec(R, 11, 3) / Amax(0.000001, POPPOVAG(R, 11, 3))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits each age group's slot-3 count between genders. The current gender rates give the
    ''' proportions, and the slot-3 count stays the total. Rates and the gender ratio are then
    ''' recomputed, and group 11 is rebuilt from groups 1 to 10.
    ''' </summary>
    Private Sub PovertyNormalizeGender(R As Int32, PovRateVec(,,) As Single, PovCountVec(,,) As Single, PovGndRatioVec(,) As Single, Optional StartAG As Int32 = 1, Optional EndAG As Int32 = 11)
        Dim age As Int32
        Dim scaler As Single
        For age = StartAG To EndAG
            ' With no total or no gender rates to apportion by, the group is cleared and its ratio
            ' is set to 1.
            If PovCountVec(R, age, 3) = 0 Or (PovRateVec(R, age, 1) = 0 And PovRateVec(R, age, 2) = 0) Then
                PovCountVec(R, age, 1) = 0
                PovCountVec(R, age, 2) = 0
                PovRateVec(R, age, 1) = 0
                PovRateVec(R, age, 2) = 0
                PovGndRatioVec(R, age) = 1
                Continue For
            End If

            PovCountVec(R, age, 2) = PovRateVec(R, age, 2) * POPPOVAG(R, age, 2) / 100
            PovCountVec(R, age, 1) = PovRateVec(R, age, 1) * POPPOVAG(R, age, 1) / 100
            ' The gender counts are scaled to the slot-3 total. For example, a total of 10 with
            ' counts of 3 and 2 gives a scaler of 2, which makes them 6 and 4.
            scaler = PovCountVec(R, age, 3) / Amax(0.000001, PovCountVec(R, age, 1) + PovCountVec(R, age, 2))
            PovCountVec(R, age, 2) = Amin(POPPOVAG(R, age, 2), Round(PovCountVec(R, age, 2) * scaler, 6))
            ' Slot 1 is taken as the remainder, and slot 2 is then recomputed from it. The two
            ' counts are capped at their populations and floored at 0, and after rounding they
            ' still add up to the total.
            PovCountVec(R, age, 1) = Amin(POPPOVAG(R, age, 1), Amax(0.0, Round(PovCountVec(R, age, 3) - PovCountVec(R, age, 2), 6)))
            PovCountVec(R, age, 2) = Amax(0.0, Round(PovCountVec(R, age, 3) - PovCountVec(R, age, 1), 6))

            PovRateVec(R, age, 2) = 100 * PovCountVec(R, age, 2) / Amax(0.000001, POPPOVAG(R, age, 2))
            PovRateVec(R, age, 1) = 100 * PovCountVec(R, age, 1) / Amax(0.000001, POPPOVAG(R, age, 1))
            ' Both rates are floored at 0.005 so that the ratio stays finite when one gender's
            ' rate is zero.
            PovGndRatioVec(R, age) = Amax(0.005, PovRateVec(R, age, 2)) / Amax(0.005, PovRateVec(R, age, 1))
        Next

        ' Group 11 is handled again here. With the default EndAG of 11 the loop above also touched
        ' it, and its counts are now replaced by sums over groups 1 to 10.
        If PovCountVec(R, 11, 3) = 0 Then
            PovCountVec(R, 11, 1) = 0
            PovCountVec(R, 11, 2) = 0
            PovRateVec(R, 11, 1) = 0
            PovRateVec(R, 11, 2) = 0
            PovGndRatioVec(R, 11) = 1
            Return
        End If

        PovCountVec(R, 11, 1) = 0.0
        PovCountVec(R, 11, 2) = 0.0
        For age = 1 To 10
            PovCountVec(R, 11, 1) = PovCountVec(R, 11, 1) + PovCountVec(R, age, 1)
            PovCountVec(R, 11, 2) = PovCountVec(R, 11, 2) + PovCountVec(R, age, 2)
        Next

        PovRateVec(R, 11, 1) = 100 * PovCountVec(R, 11, 1) / Amax(0.000001, POPPOVAG(R, 11, 1))
        PovRateVec(R, 11, 2) = 100 * PovCountVec(R, 11, 2) / Amax(0.000001, POPPOVAG(R, 11, 2))
        PovGndRatioVec(R, 11) = Amax(0.005, PovRateVec(R, 11, 2)) / Amax(0.005, PovRateVec(R, 11, 1))
    End Sub

End Module
