' Fills each region's informal-economy shares: shadow-economy and informal GDP shares, the
' informal labor share, and the split of informal employment into informal-sector and other work
' by gender. In historic mode the GDP shares come from historic series. Otherwise they come from
' base-year most-recent slices. Log regressions on CGDPPCP fill any gaps. A per-region flag, set
' when blended informal data was found, works with a stored flag from the context to decide
' whether the labor share is derived from the GDP share or the reverse, through a clamped ratio.
' The gender split runs last because its regression reads the finished CLABINFORMSHR.
Imports System.Runtime.CompilerServices
Imports IFs.Data
Imports IFs.Core.Models.Commons

Partial Public Module Economy
#Region "Economic Sector"

    ' ReSharper disable once ClassNeverInstantiated.Global
    ' ReSharper disable UnusedMember.Global
    ' ReSharper disable once MemberCanBePrivate.Global
    Partial Public Class EconomicAggregator
        Inherits Commons.GdpWeightedAverageAggregator

        ''' <summary>
        ''' Every estimator here is evaluated on CGDPPCP, so that dictionary must be filled first.
        ''' Results are inserted with Add, so the output dictionaries are expected not to hold these
        ''' regions yet.
        ''' </summary>
        Private Sub ReadInformalEconomy(ByVal cntx As IRebuildFacade)

            ' Per-region flag: True means an observed value was found, and False means the
            ' regression supplied it.
            Dim needFit As New Dictionary(Of String, Boolean)

            ' if in historic mode, get historic values, else if in projection mode, 
            If cntx.HistoricMode Then
                Dim r As String
                Dim useFit As SeriesEstimator
                Dim useFitInform As SeriesEstimator

                ' first check if data is present
                useFit = cntx.GetRegression("GDP/Capita (PPP 2011) Versus Shadow Economy Share of Total(Earliest) Log").ToEstimator(CGDPPCP)
                useFitInform = cntx.GetRegression("GDP/Capita (PPP 2011) Versus Informal Economy Share of Total(1960) Log").ToEstimator(CGDPPCP)

                ' Years are sorted ascending, and the dice is built for exactly those years before
                ' the closest-year lookup receives both.
                Dim years = cntx.GetYears("SeriesGDPInformalElgin").OrderBy(Function(y) y).ToArray()
                Dim dice = cntx.GetDice("SeriesGDPInformalElgin", years)
                For Each r In cntx.Regionalization.Keys
                    needFit.Add(r, False)
                    CGDPSHADOWSHR.Add(r, getClosestYrVal(dice, years, r, cntx.FirstYear, Commons.HistDist, 0))
                    ' With no usable historic value near the first year, the shadow share falls
                    ' back to the earliest-data regression at the region's GDP per capita.
                    If CGDPSHADOWSHR(r) Is Nothing Then
                        CGDPSHADOWSHR(r) = useFit(r)
                    Else
                        needFit(r) = True
                    End If
                Next

                Dim yearsInform = cntx.GetYears("SeriesGDPInformalBlended").OrderBy(Function(y) y).ToArray()
                Dim diceInform = cntx.GetDice("SeriesGDPInformalBlended", yearsInform)
                For Each r In cntx.Regionalization.Keys
                    ' The flag is overwritten here, so after this loop it reflects only whether
                    ' the blended informal series had a value.
                    needFit(r) = False
                    CGDPINFORMSHR.Add(r, getClosestYrVal(diceInform, yearsInform, r, cntx.FirstYear, Commons.HistDist, 0))
                    If CGDPINFORMSHR(r) Is Nothing Then
                        CGDPINFORMSHR(r) = useFitInform(r)
                    Else
                        needFit(r) = True
                    End If
                Next
            Else
                Dim useFit As SeriesEstimator
                Dim useFitInform As SeriesEstimator

                useFit = cntx.GetRegression("GDP/Capita (PPP 2011) Versus Shadow Economy Share of Total(MOSTRECENT) Log").ToEstimator(CGDPPCP)
                useFitInform = cntx.GetRegression("GDP/Capita (PPP 2011) Versus Informal Economy Share of Total(MOSTRECENT) Log").ToEstimator(CGDPPCP)

                ' Declaring r beforehand gives the loop variable an anonymous type matching the
                ' query rows; its initial values are replaced on the first iteration.
                Dim r = New With {Key .Key = "", Key .Value = New Single?, Key .Value2 = New Single?} ' row of the query below
                ' The join keeps only regions present in both slices, so regions missing from
                ' either one get no entry in these dictionaries.
                For Each r In From s In cntx.GetSlice("SeriesGDPInformalElgin", cntx.BaseYear, CoalescePolicy.MostRecent)
                              Join s2 In cntx.GetSlice("SeriesGDPInformalBlended", cntx.BaseYear, CoalescePolicy.MostRecent) On s.Key Equals s2.Key
                              Select s.Key, s.Value, Value2 = s2.Value
                    needFit.Add(r.Key, False)
                    CGDPSHADOWSHR.Add(r.Key, r.Value)
                    If CGDPSHADOWSHR(r.Key) Is Nothing Then
                        CGDPSHADOWSHR(r.Key) = useFit(r.Key)
                    Else
                        needFit(r.Key) = True
                    End If
                    ' As in historic mode, the flag is reset so that only the blended informal
                    ' value decides it.
                    needFit(r.Key) = False
                    CGDPINFORMSHR.Add(r.Key, r.Value2)
                    If CGDPINFORMSHR(r.Key) Is Nothing Then
                        CGDPINFORMSHR(r.Key) = useFitInform(r.Key)
                    Else
                        needFit(r.Key) = True
                    End If
                Next
            End If

            ' calculate CGDPINFORMSHR if in PER mode with the base year
            Dim name = "GDP/Capita (PPP 2011) Versus LabInformal/GDPInformal (" & cntx.BaseYear & ") Log"
            name = getFunctionNameYrOrMstRct(name, cntx.BaseYear, cntx)
            ' Estimates the ratio of informal labor share to informal GDP share from GDP per
            ' capita.
            Dim useFit2 As SeriesEstimator = cntx.GetRegression(name).ToEstimator(CGDPPCP)
            Dim EverFitted As IDictionary(Of String, Boolean) = cntx.Fetch(Of IDictionary(Of String, Boolean))("CLABINFORMSHRFromData")
            ' if we are in historic mode, use the interpolated value, if in projection and not in the base year, use the port func value / lifts the series back to life at initialization time

            CLABINFORMSHR = cntx.Fetch(Of IDictionary(Of String, Single?))("LABINFORMSHR")
            Dim temp As Single?
            For Each r As String In cntx.Regionalization.Keys
                temp = useFit2(r) ' use 100% port func value
                ' For example, an estimate of 3.4 becomes 3 and 0.7 becomes 1, so labor share
                ' always lies between one and three times GDP share at this step.
                temp = Amin(3.0F, AMAX(1.0F, temp)) ' base-year interpolated ratio truncated here
                ' With observed GDP data, the labor share is derived from it unless the stored
                ' flag is set. Without data, a flagged region instead derives the GDP share back
                ' from its existing labor share.
                If needFit(r) Then
                    If Not EverFitted(r) Then
                        CLABINFORMSHR(r) = CGDPINFORMSHR(r) * temp
                    End If
                Else
                    If EverFitted(r) Then
                        ' For example, a labor share of 45 with ratio 1.5 gives a GDP share of 30.
                        CGDPINFORMSHR(r) = CLABINFORMSHR(r) / temp
                    Else
                        CLABINFORMSHR(r) = CGDPINFORMSHR(r) * temp
                    End If
                End If
                If cntx.HistoricMode Then
                    ' In historic mode a still-missing labor share is taken from CLABINFORMSHREXT
                    ' before clamping.
                    If CLABINFORMSHR(r) Is Nothing Then CLABINFORMSHR(r) = CLABINFORMSHREXT(r)
                End If
                CGDPINFORMSHR(r) = AMAX(1.0F, Amin(85.0F, CGDPINFORMSHR(r)))
                CLABINFORMSHR(r) = AMAX(1.0F, Amin(85.0F, CLABINFORMSHR(r)))
                ' Keeps GDP share at least one eighth of labor share: labor 80 with GDP 6 raises
                ' GDP to 10.
                CGDPINFORMSHR(r) = AMAX(CLABINFORMSHR(r) / 8, CGDPINFORMSHR(r))
            Next
            ' calculate CLabinfsecinfTotal by keeping the gender definitions consistent:
            Dim LECLABINFORMSHR As SeriesEstimator = cntx.GetRegression("Informal Employment Versus Share of Inf Emp Working at Inf Enterprises(MOSTRECENT) Linear").ToEstimator(CLABINFORMSHR)

            ' Only regions with entries in all nine base-year slices are processed, and the rest
            ' get no sector breakdown.
            For Each dataRow In From s In cntx.GetSlice("SeriesLaborInformalInfSecTotalInformal", cntx.BaseYear, CoalescePolicy.MostRecent)
                                Join s2 In cntx.GetSlice("SeriesLaborInformalFemaleInformalSec", cntx.BaseYear, CoalescePolicy.MostRecent) On s.Key Equals s2.Key
                                Join s3 In cntx.GetSlice("SeriesLaborInformalMaleInformalSec", cntx.BaseYear, CoalescePolicy.MostRecent) On s.Key Equals s3.Key
                                Join s4 In cntx.GetSlice("SeriesLaborInformalMaleHHInformal", cntx.BaseYear, CoalescePolicy.MostRecent) On s.Key Equals s4.Key
                                Join s5 In cntx.GetSlice("SeriesLaborInformalMaleFormalSec", cntx.BaseYear, CoalescePolicy.MostRecent) On s.Key Equals s5.Key
                                Join s6 In cntx.GetSlice("SeriesLaborInformalFemaleHHInformal", cntx.BaseYear, CoalescePolicy.MostRecent) On s.Key Equals s6.Key
                                Join s7 In cntx.GetSlice("SeriesLaborInformalFemaleFormalSec", cntx.BaseYear, CoalescePolicy.MostRecent) On s.Key Equals s7.Key
                                Join s8 In cntx.GetSlice("SeriesLaborInformalHHTotalInformal", cntx.BaseYear, CoalescePolicy.MostRecent) On s.Key Equals s8.Key
                                Join s9 In cntx.GetSlice("SeriesLaborInformalFormSecTotalInformal", cntx.BaseYear, CoalescePolicy.MostRecent) On s.Key Equals s9.Key
                                Select s.Key, s.Value, Value2 = s2.Value, Value3 = s3.Value, Value4 = s4.Value, Value5 = s5.Value, Value6 = s6.Value, Value7 = s7.Value, Value8 = s8.Value, Value9 = s9.Value
                CLABINFORMSECINFTOTAL.Add(dataRow.Key, dataRow.Value)
                If CLABINFORMSECINFTOTAL(dataRow.Key) Is Nothing Then CLABINFORMSECINFTOTAL(dataRow.Key) = LECLABINFORMSHR(dataRow.Key)
                ' The total is clamped to 1–95 whether it came from data or from the regression.
                CLABINFORMSECINFTOTAL(dataRow.Key) = AMAX(1.0F, Amin(95.0F, CLABINFORMSECINFTOTAL(dataRow.Key)))
                CLABINFORMSECINFFEMALE.Add(dataRow.Key, dataRow.Value2)
                If CLABINFORMSECINFFEMALE(dataRow.Key) Is Nothing Then
                    ' Missing gender shares default by GDP per capita: below 10 both are 50;
                    ' otherwise female is 30 and male 70.
                    If CGDPPCP(dataRow.Key) < 10 Then
                        CLABINFORMSECINFFEMALE(dataRow.Key) = 50.0F
                    Else
                        CLABINFORMSECINFFEMALE(dataRow.Key) = 30.0F
                    End If
                End If
                CLABINFORMSECINFMALE.Add(dataRow.Key, dataRow.Value3)
                If CLABINFORMSECINFMALE(dataRow.Key) Is Nothing Then
                    If CGDPPCP(dataRow.Key) < 10 Then
                        CLABINFORMSECINFMALE(dataRow.Key) = 50.0F
                    Else
                        CLABINFORMSECINFMALE(dataRow.Key) = 70.0F
                    End If
                End If
                ' The male and female values are only weights. Rescaling makes them sum to the
                ' total: total 60 with male 70 and female 30 gives male 42 and female 18.
                temp = CLABINFORMSECINFMALE(dataRow.Key) + CLABINFORMSECINFFEMALE(dataRow.Key)
                CLABINFORMSECINFMALE(dataRow.Key) = CLABINFORMSECINFTOTAL(dataRow.Key) * CLABINFORMSECINFMALE(dataRow.Key) / temp
                CLABINFORMSECINFFEMALE(dataRow.Key) = CLABINFORMSECINFTOTAL(dataRow.Key) * CLABINFORMSECINFFEMALE(dataRow.Key) / temp
                ' Employment outside the informal sector is the complement of the clamped total,
                ' e.g. 100 − 60 = 40.
                CLABINFORMSECOTHTHANINFTOTAL.Add(dataRow.Key, 100.0F - CLABINFORMSECINFTOTAL(dataRow.Key))
                Dim temp2 As Single? = Nothing, temp3 As Single? = Nothing
                temp2 = dataRow.Value4
                temp3 = dataRow.Value5
                Dim temp6 As Single? = Nothing, temp7 As Single? = Nothing
                temp6 = dataRow.Value6
                temp7 = dataRow.Value7
                Dim temp8 As Single? = Nothing, temp9 As Single? = Nothing
                temp8 = dataRow.Value8
                temp9 = dataRow.Value9

                ' 2 of 4 are there - add up our inf by gender:
                If temp2 IsNot Nothing And temp3 IsNot Nothing And temp8 IsNot Nothing And temp9 IsNot Nothing Then
                    ' This is the male household plus formal-sector count as a percentage of the
                    ' household plus formal-sector totals. Only its ratio to the female value
                    ' matters, because of the rescaling below.
                    CLABINFORMSECOTHTHANINFMALE.Add(dataRow.Key, 100.0F * (temp2 + temp3) / (temp8 + temp9))
                Else
                    ' A 30 for men and 70 for women is used whenever any of the four needed counts
                    ' is missing.
                    CLABINFORMSECOTHTHANINFMALE.Add(dataRow.Key, 30.0F)
                End If
                If temp6 IsNot Nothing And temp7 IsNot Nothing And temp8 IsNot Nothing And temp9 IsNot Nothing Then
                    CLABINFORMSECOTHTHANINFFEMALE.Add(dataRow.Key, 100.0F * (temp6 + temp7) / (temp8 + temp9))
                Else
                    CLABINFORMSECOTHTHANINFFEMALE.Add(dataRow.Key, 70.0F)
                End If

                ' now renormalize men and women to the total
                temp = CLABINFORMSECOTHTHANINFMALE(dataRow.Key) + CLABINFORMSECOTHTHANINFFEMALE(dataRow.Key)
                ' Same rescaling as above: with the defaults and an other-than-informal total of
                ' 40, men get 12 and women get 28.
                CLABINFORMSECOTHTHANINFMALE(dataRow.Key) = CLABINFORMSECOTHTHANINFTOTAL(dataRow.Key) * CLABINFORMSECOTHTHANINFMALE(dataRow.Key) / temp
                CLABINFORMSECOTHTHANINFFEMALE(dataRow.Key) = CLABINFORMSECOTHTHANINFTOTAL(dataRow.Key) * CLABINFORMSECOTHTHANINFFEMALE(dataRow.Key) / temp
            Next

            Return
        End Sub
    End Class

#End Region
End Module
