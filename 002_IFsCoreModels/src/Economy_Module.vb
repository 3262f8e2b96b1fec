Option Explicit On
Option Strict Off
Imports System
Imports System.Math
Imports Microsoft.EntityFrameworkCore
Imports IFs.Core.DeclareVars
Imports IFs.Core.Statistics
Imports IFs.Data

Partial Public Module Economy
    'Economy into Demography

    'Economy - Dyadic

    ''' <summary>
    ''' Runs the dyadic influence step first, then rebuilds the monadic tariff revenue from the dyad
    ''' table.
    ''' </summary>
    Public Sub ifsEcoDyadic1AllYears(context As IForecastContext)
        ifsEcoDyadicINF(context)

        'Add Exogenous Tariff Revenues to Monadic
        Dim r, r2, s As Integer
        ' The totals are accumulated with +=, so they must be cleared each year or they would
        ' carry over.
        For r = 1 To NR
            For s = 1 To NSec
                MTARIFFREV(r, s) = 0
                XTARIFFREV(r, s) = 0
            Next
        Next
        For r = 1 To NR
            For r2 = 1 To NR
                For s = 1 To NSec
                    ' The importer total r2 sums over all exporters r, and the exporter total r
                    ' sums over all importers r2. Both are converted from base units to billions,
                    ' and the diagonal is included.
                    MTARIFFREV(r2, s) += DYADTARIFFREV(r, r2, s) / 1000000000
                    XTARIFFREV(r, s) += DYADTARIFFREV(r, r2, s) / 1000000000
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Only runs when bilateralsw &gt; 0. Each call adds to slot 3 of XDYAD2 again, so calling it
    ''' twice in one year doubles the addition.
    ''' </summary>
    Public Sub ifsEcoDyadicExo2MonadicAid(context As IForecastContext)
        'This sub adds the exogenous aid that is specified through the dyadicaid.xlsb to the monadic aid
        Dim r, r2 As Integer

        If bilateralsw > 0 Then
            For r = 1 To NR
                For r2 = 1 To NR
                    'Miscellaneous exogenous aid
                    XDYAD2(r, r2, 3) += dyadaidexoadd(r, r2) * 1000000000
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds three-year moving averages of dyadic aid, trade, arms, diplomatic and alliance
    ''' measures. From these it forms DEPENDENCE and BANDWIDTH, and their product INFLUENCE, then
    ''' replaces this year's rows in the database.
    ''' </summary>
    Public Sub ifsEcoDyadicINF(context As IForecastContext)
        'This sub calculates the influence stocks
        'Theoretical range of variation for monadic variables
        Dim DEP_min_MIN As Single = 0      'Default min
        Dim DEP_max_MAX As Single = 4.133662   'Default max
        Dim BANDWIDTH_min_MIN As Single = 0      'Default min
        Dim BANDWIDTH_max_MAX As Single = 3.207063   'Default max
        Dim INFLUENCE_min_MIN As Single = 0      'Default min
        Dim INFLUENCE_max_MAX As Single = 0.56966   'Default max

        'Variables holding values for normalization of variables in the dyadic range
        Dim LOR_MAX As Single = 372052.5  'Line of responsibility max, 2023-03-01
        Dim IGO_MAX As Single = 366000000  'International organization memberships max, 2024-05-28
        Dim AVCE_ALC_DYADS_MAX As Single = 1845908  'Arms total stocks ln max, 2024-04-29
        Dim TT_DYADS_MAX As Single = 3039668  'Total trade	ln max, 2024-05-01
        Dim ALLIANCE_MAX As Single = 12200000  'Alliance dummy	max, 2024-05-28
        Dim MILIMPSTOCK_MAX As Single = 276653.6 '2024-08-05

        ' Reallocating at year 1 zeroes all three-year histories, so a run restarted at year 1
        ' begins with an empty window. DEPENDENCEShift, BANDWIDTHShift and INFLUENCEShift are not
        ' reallocated here, so they must already be allocated when this runs.
        If IY = 1 Then
            ReDim DEPENDENCE(NR, NR) 'Dyad influence stocks
            ReDim BANDWIDTH(NR, NR)
            ReDim INFLUENCE(NR, NR)


            'these tmp matrices start at idx 1, so if not careful they may contain a zero (might be good to make sure)
            ReDim aid_a_gdp_b(NR, NR, 3)
            ReDim aid_a_allaid_b(NR, NR, 3)
            ReDim totaltrade_per_gdp_b(NR, NR, 3)
            ReDim totaltrade_per_trade_b(NR, NR, 3)
            ReDim arms_import_stock_tot_b(NR, NR, 3)
            ReDim arms_import_stock_milstock(NR, NR, 3)
            ReDim lor_avg(NR, NR, 3)
            ReDim igo_count(NR, NR, 3)
            ReDim ln_totaltrade(NR, NR, 3)
            ReDim allianceindex(NR, NR, 3)
            ReDim arms_total_stock_ln(NR, NR, 3)
            ReDim tradeagreementindex(NR, NR, 3)

        End If

        ' The window grows until it is full. Year 1 averages one slot, year 2 averages two and
        ' later years three. Example: 2, 4 and 6 average to 4.
        Dim movereach As Integer = Commons.Amin(IY, 3) '3 yrs mov ave

        Dim aid_a_gdp_b_ave As Single       'Aid donated as a share of A gdp that goes to b, 2024-05-1
        Dim aid_a_allaid_b_ave As Single    'Aid donated as a share of A total aid outlays that goes to b, 2024-05-1
        Dim totaltrade_per_gdp_b_ave As Single      'Total trade (exports+imports) from partner as a share of trader’s GDP, 2024-05-31
        Dim totaltrade_per_trade_b_ave As Single    'Total trade (exports) from partner as a share of trader’s total monadic exports, 2024-06-04
        Dim arms_import_stock_tot_b_ave As Single   'Arms transfers from partner as a share of recipient’s total arms imports, 2024-06-05
        Dim arms_import_stock_milstock_ave As Single    'Arms transfers from partner as a share of recipient’s total military budget, 2024-06-07
        Dim lor_avg_ave As Single           'Average of above thress to conform with things, 2024-06-12
        Dim igo_count_ave, tradeagreementindex_ave As Single   'Dyadic Overlapping Membership in International Governmental Organizations, 2024-07-26
        Dim ln_totaltrade_ave As Single     'Total trade flow by weight, 2024-06-10
        Dim allianceindex_ave As Single     'Dyadic Military Alliance Index, 2024-06-12
        Dim arms_total_stock_ln_ave As Single   'Total arms stocks	, 2024-06-12
        Dim r1, r2, IY2 As Integer
        Dim tmp3 As Single

        ' This is a column sum: the stock received by r2 from every r1, including r2 itself.
        Dim DYADMILMSTOCK_tot(NR) As Single
        For r1 = 1 To NR
            For r2 = 1 To NR
                DYADMILMSTOCK_tot(r2) += DYADMILMSTOCK(r1, r2)
            Next
        Next

        ' Despite its name, this total sums flows in both directions over categories 1 to 4 and 6,
        ' leaving out slots 0 and 5. When r1 equals r2, that pair is added twice.
        Dim ARMSIMPORT_tot(NR) As Single
        For r1 = 1 To NR
            For r2 = 1 To NR
                ARMSIMPORT_tot(r2) += (XDYAD(r1, r2, 1) + XDYAD(r1, r2, 2) + XDYAD(r1, r2, 3) + XDYAD(r1, r2, 4) + XDYAD(r1, r2, 6)) / 1000000000
                ARMSIMPORT_tot(r2) += (XDYAD(r2, r1, 1) + XDYAD(r2, r1, 2) + XDYAD(r2, r1, 3) + XDYAD(r2, r1, 4) + XDYAD(r2, r1, 6)) / 1000000000
            Next
        Next

        For r1 = 1 To NR
            For r2 = 1 To NR
                ' Diagonal pairs are skipped, so a country's own DEPENDENCE, BANDWIDTH and
                ' INFLUENCE keep their allocated zero.
                If Not r1 = r2 Then
                    ' Shift the window oldest first: slot 2 moves to 3, then slot 1 moves to 2, so
                    ' no year is overwritten before it is copied. Slot 1 then takes the current
                    ' year. Slot 0 is never touched by the shift.
                    IY2 = 2
                    Do
                        aid_a_gdp_b(r1, r2, IY2 + 1) = aid_a_gdp_b(r1, r2, IY2)
                        IY2 = IY2 - 1
                    Loop While IY2 >= 1
                    ' This divides by SGDP of the receiving country r2, which must be nonzero
                    ' because this ratio has no guard.
                    aid_a_gdp_b(r1, r2, 1) = XDYAD2(r1, r2, 3) / 1000000000 / SGDP(r2) * 100 'Aid donated as a share of A gdp that goes to b, 2024-05-1
                    aid_a_gdp_b_ave = 0.0#
                    For IY2 = 1 To movereach
                        aid_a_gdp_b_ave = aid_a_gdp_b_ave + aid_a_gdp_b(r1, r2, IY2)
                    Next
                    aid_a_gdp_b_ave = aid_a_gdp_b_ave / movereach

                    IY2 = 2
                    Do
                        aid_a_allaid_b(r1, r2, IY2 + 1) = aid_a_allaid_b(r1, r2, IY2)
                        IY2 = IY2 - 1
                    Loop While IY2 >= 1
                    ' A country with no aid receipts gets a zero share instead of a division by
                    ' zero.
                    If AIDRECEIPT(r2) > 0 Then
                        aid_a_allaid_b(r1, r2, 1) = XDYAD2(r1, r2, 3) / 1000000000 / AIDRECEIPT(r2) * 100   'Aid donated as a share of A total aid outlays that goes to b, 2024-05-1
                    Else
                        aid_a_allaid_b(r1, r2, 1) = 0
                    End If

                    aid_a_allaid_b_ave = 0.0#
                    For IY2 = 1 To movereach
                        aid_a_allaid_b_ave = aid_a_allaid_b_ave + aid_a_allaid_b(r1, r2, IY2)
                    Next
                    aid_a_allaid_b_ave = aid_a_allaid_b_ave / movereach

                    IY2 = 2
                    Do
                        totaltrade_per_gdp_b(r1, r2, IY2 + 1) = totaltrade_per_gdp_b(r1, r2, IY2)
                        IY2 = IY2 - 1
                    Loop While IY2 >= 1
                    totaltrade_per_gdp_b(r1, r2, 1) = ((XDYAD(r1, r2, 1) + XDYAD(r2, r1, 1)) / 1000000000 +
                            (XDYAD(r1, r2, 2) + XDYAD(r2, r1, 2)) / 1000000000 +
                            (XDYAD(r1, r2, 3) + XDYAD(r2, r1, 3)) / 1000000000 +
                            (XDYAD(r1, r2, 4) + XDYAD(r2, r1, 4)) / 1000000000 +
                            (XDYAD(r1, r2, 6) + XDYAD(r2, r1, 6)) / 1000000000) / SGDP(r2) * 100 'Total trade (exports+imports) from partner as a share of trader’s GDP, 2024-05-31
                    totaltrade_per_gdp_b_ave = 0.0#
                    For IY2 = 1 To movereach
                        totaltrade_per_gdp_b_ave = totaltrade_per_gdp_b_ave + totaltrade_per_gdp_b(r1, r2, IY2)
                    Next
                    totaltrade_per_gdp_b_ave = totaltrade_per_gdp_b_ave / movereach

                    IY2 = 2
                    Do
                        totaltrade_per_trade_b(r1, r2, IY2 + 1) = totaltrade_per_trade_b(r1, r2, IY2)
                        IY2 = IY2 - 1
                    Loop While IY2 >= 1
                    totaltrade_per_trade_b(r1, r2, 1) = ((XDYAD(r1, r2, 1) + XDYAD(r2, r1, 1)) / 1000000000 +
                                                         (XDYAD(r1, r2, 2) + XDYAD(r2, r1, 2)) / 1000000000 +
                                                         (XDYAD(r1, r2, 3) + XDYAD(r2, r1, 3)) / 1000000000 +
                                                         (XDYAD(r1, r2, 4) + XDYAD(r2, r1, 4)) / 1000000000 +
                                                         (XDYAD(r1, r2, 6) + XDYAD(r2, r1, 6)) / 1000000000) / ARMSIMPORT_tot(r2) * 100 'Total trade (exports) from partner as a share of trader’s total monadic exports, 2024-06-04
                    totaltrade_per_trade_b_ave = 0.0#
                    For IY2 = 1 To movereach
                        totaltrade_per_trade_b_ave = totaltrade_per_trade_b_ave + totaltrade_per_trade_b(r1, r2, IY2)
                    Next
                    totaltrade_per_trade_b_ave = totaltrade_per_trade_b_ave / movereach

                    IY2 = 2
                    Do
                        arms_import_stock_tot_b(r1, r2, IY2 + 1) = arms_import_stock_tot_b(r1, r2, IY2)
                        IY2 = IY2 - 1
                    Loop While IY2 >= 1
                    ' A recipient with no arms stock from any partner gets a zero share instead of
                    ' a division by zero.
                    If Not DYADMILMSTOCK_tot(r2) = 0 Then
                        arms_import_stock_tot_b(r1, r2, 1) = DYADMILMSTOCK(r1, r2) / DYADMILMSTOCK_tot(r2) * 100 ' Arms transfers from partner as a share of recipient’s total arms imports, 2024-06-05
                    Else
                        arms_import_stock_tot_b(r1, r2, 1) = 0
                    End If
                    arms_import_stock_tot_b_ave = 0.0#
                    For IY2 = 1 To movereach
                        arms_import_stock_tot_b_ave = arms_import_stock_tot_b_ave + arms_import_stock_tot_b(r1, r2, IY2)
                    Next
                    arms_import_stock_tot_b_ave = arms_import_stock_tot_b_ave / movereach

                    IY2 = 2
                    Do
                        arms_import_stock_milstock(r1, r2, IY2 + 1) = arms_import_stock_milstock(r1, r2, IY2)
                        IY2 = IY2 - 1
                    Loop While IY2 >= 1
                    ' SMILEXPSTOCK(r2) must be nonzero because this ratio has no guard.
                    arms_import_stock_milstock(r1, r2, 1) = DYADMILMSTOCK(r1, r2) / 1000000000 / SMILEXPSTOCK(r2) * 100 ' Arms transfers from partner as a share of recipient’s total military budget, 2024-06-07
                    arms_import_stock_milstock_ave = 0.0#
                    For IY2 = 1 To movereach
                        arms_import_stock_milstock_ave = arms_import_stock_milstock_ave + arms_import_stock_milstock(r1, r2, IY2)
                    Next
                    arms_import_stock_milstock_ave = arms_import_stock_milstock_ave / movereach

                    DEPENDENCE(r1, r2) = 0

                    ' Each share enters as Log(x + 1), so a zero share adds nothing and small
                    ' shares add roughly linearly. The six weights sum to 1.00. Example: an
                    ' average of 1.718 adds 0.21 * Log(2.718), which is 0.21.
                    If aid_a_gdp_b_ave > 0 Then
                        DEPENDENCE(r1, r2) += 0.21 * Log(aid_a_gdp_b_ave + 1) ' Aid donated as a share of A gdp that goes to b, 2024-05-1
                    End If
                    If aid_a_allaid_b_ave > 0 Then
                        DEPENDENCE(r1, r2) += 0.12 * Log(aid_a_allaid_b_ave + 1) '* Aid donated as a share of A total aid outlays that goes to b, 2024-05-1
                    End If
                    If totaltrade_per_gdp_b_ave > 0 Then
                        DEPENDENCE(r1, r2) += 0.28 * Log(totaltrade_per_gdp_b_ave + 1) '* Total trade (exports+imports) from partner as a share of trader’s GDP, 2024-05-31
                    End If
                    If totaltrade_per_trade_b_ave > 0 Then
                        DEPENDENCE(r1, r2) += 0.16 * Log(totaltrade_per_trade_b_ave + 1) '* Total trade (exports) from partner as a share of trader’s total monadic exports, 2024-06-04
                    End If
                    If arms_import_stock_tot_b_ave > 0 Then
                        DEPENDENCE(r1, r2) += 0.13 * Log(arms_import_stock_tot_b_ave + 1) '* Arms transfers from partner as a share of recipient’s total arms imports, 2024-06-05
                    End If
                    If arms_import_stock_milstock_ave > 0 Then
                        DEPENDENCE(r1, r2) += 0.1 * Log(arms_import_stock_milstock_ave + 1) '* Arms transfers from partner as a share of recipient’s total military budget, 2024-06-07
                    Else
                    End If

                    'Lines of Responsibility (LOR), by taking the average of  the source and target
                    IY2 = 2
                    Do
                        lor_avg(r1, r2, IY2 + 1) = lor_avg(r1, r2, IY2)
                        IY2 = IY2 - 1
                    Loop While IY2 >= 1
                    ' Averaging both directions makes the value the same for (r1, r2) and (r2,
                    ' r1). Example: 10 and 30 give 20.
                    lor_avg(r1, r2, 1) = (XDYAD2(r1, r2, 5) + XDYAD2(r2, r1, 5)) / 2 'Line of responsibility, taken from XDYAD2 as of October 2022.
                    lor_avg_ave = 0.0#
                    For IY2 = 1 To movereach
                        lor_avg_ave = lor_avg_ave + lor_avg(r1, r2, IY2)
                    Next
                    lor_avg_ave = lor_avg_ave / movereach
                    lor_avg(r1, r2, 0) = lor_avg_ave

                    IY2 = 2
                    Do
                        igo_count(r1, r2, IY2 + 1) = igo_count(r1, r2, IY2)
                        IY2 = IY2 - 1
                    Loop While IY2 >= 1
                    ' The count is capped by both countries' DIPLOIGO and by the read-in dyad
                    ' value.
                    igo_count(r1, r2, 1) = Min(Min(DIPLOIGO(r1), DIPLOIGO(r2)), IGO(r1, r2)) '2023-07-02
                    igo_count_ave = 0.0#
                    For IY2 = 1 To movereach
                        igo_count_ave = igo_count_ave + igo_count(r1, r2, IY2)
                    Next
                    igo_count_ave = igo_count_ave / movereach
                    igo_count(r1, r2, 0) = igo_count_ave


                    'Trade agreement index
                    IY2 = 2
                    Do
                        tradeagreementindex(r1, r2, IY2 + 1) = tradeagreementindex(r1, r2, IY2)
                        IY2 = IY2 - 1
                    Loop While IY2 >= 1
                    tradeagreementindex_ave = 0.0#
                    For IY2 = 1 To movereach
                        tradeagreementindex_ave = tradeagreementindex_ave + tradeagreementindex(r1, r2, IY2)
                    Next
                    tradeagreementindex_ave = tradeagreementindex_ave / movereach
                    tradeagreementindex(r1, r2, 0) = tradeagreementindex_ave

                    ' Year 1 stores the read-in index as the base. Later years report base plus
                    ' the exogenous add. Example: a base of 0.4 plus an add of 0.1 gives 0.5.
                    If IY = 1 Then
                        SDYADTRADEAGREEMENTINDEX(r1, r2) = DYADTRADEAGREEMENTINDEX(r1, r2)
                    Else
                        DYADTRADEAGREEMENTINDEX(r1, r2) = SDYADTRADEAGREEMENTINDEX(r1, r2) + dyadtradeagreementindexadd(r1, r2)
                    End If

                    IY2 = 2
                    Do
                        ln_totaltrade(r1, r2, IY2 + 1) = ln_totaltrade(r1, r2, IY2)
                        IY2 = IY2 - 1
                    Loop While IY2 >= 1
                    ' The test uses slot 0 of both directions, while the log sums slots 1 to 4 and
                    ' 6 in millions. Adding 1 keeps zero trade at a log of 0.
                    If XDYAD(r1, r2, 0) + XDYAD(r2, r1, 0) > 0 Then
                        ln_totaltrade(r1, r2, 1) = Log((XDYAD(r1, r2, 1) + XDYAD(r2, r1, 1)) / 1000000 +
                                                        (XDYAD(r1, r2, 2) + XDYAD(r2, r1, 2)) / 1000000 +
                                                        (XDYAD(r1, r2, 3) + XDYAD(r2, r1, 3)) / 1000000 +
                                                        (XDYAD(r1, r2, 4) + XDYAD(r2, r1, 4)) / 1000000 +
                                                        (XDYAD(r1, r2, 6) + XDYAD(r2, r1, 6)) / 1000000 + 1) 'Total trade ln, 2024-06-10
                    Else
                        ln_totaltrade(r1, r2, 1) = 0
                    End If
                    ln_totaltrade_ave = 0
                    For IY2 = 1 To movereach
                        ln_totaltrade_ave += ln_totaltrade(r1, r2, IY2)
                    Next
                    ln_totaltrade_ave /= movereach
                    ln_totaltrade(r1, r2, 0) = ln_totaltrade_ave

                    IY2 = 2
                    Do
                        allianceindex(r1, r2, IY2 + 1) = allianceindex(r1, r2, IY2)
                        IY2 = IY2 - 1
                    Loop While IY2 >= 1
                    allianceindex(r1, r2, 1) = ALLIANCE(r1, r2) 'Military Alliance Index, 2024-06-12
                    allianceindex_ave = 0.0#
                    For IY2 = 1 To movereach
                        allianceindex_ave = allianceindex_ave + allianceindex(r1, r2, IY2)
                    Next
                    allianceindex_ave = allianceindex_ave / movereach
                    allianceindex(r1, r2, 0) = allianceindex_ave

                    IY2 = 2
                    Do
                        arms_total_stock_ln(r1, r2, IY2 + 1) = arms_total_stock_ln(r1, r2, IY2)
                        IY2 = IY2 - 1
                    Loop While IY2 >= 1

                    ' The sum is in base units and the log takes it in millions, so sums between 1
                    ' and 1000000 give a negative value. Example: 5000000 gives Log(5), about
                    ' 1.609.
                    If (DYADMILMSTOCK(r1, r2) + DYADMILMSTOCK(r2, r1)) > 1 Then
                        arms_total_stock_ln(r1, r2, 1) = Log((DYADMILMSTOCK(r1, r2) + DYADMILMSTOCK(r2, r1)) / 1000000)
                    Else
                        arms_total_stock_ln(r1, r2, 1) = 0
                    End If
                    arms_total_stock_ln_ave = 0.0#
                    For IY2 = 1 To movereach
                        arms_total_stock_ln_ave = arms_total_stock_ln_ave + arms_total_stock_ln(r1, r2, IY2)
                    Next
                    arms_total_stock_ln_ave = arms_total_stock_ln_ave / movereach
                    arms_total_stock_ln(r1, r2, 0) = arms_total_stock_ln_ave
                End If
            Next
        Next

        'Find normalizer
        If IY = 1 Then
            ' The bounds are set only in year 1 and persist at module level, so every later year
            ' normalizes against the same range. Example: 2.0667 / 4.133662 gives 0.5.
            DEP_min = DEP_min_MIN    'Default Min
            DEP_max = DEP_max_MAX    'Default Max
        End If
        For r1 = 1 To NR
            For r2 = 1 To NR
                If Not r1 = r2 Then

                    DEPENDENCE(r1, r2) = (DEPENDENCE(r1, r2) - DEP_min) / (DEP_max - DEP_min) 'Before the shock, all goes w/r/t just the theoretical range
                    If IY > 1 Then
                        DEPENDENCE(r1, r2) = DEPENDENCE(r1, r2) + DEPENDENCEShift(r1, r2) 'After the shock, what you do is shift
                        DEPENDENCE(r1, r2) = Max(DEPENDENCE(r1, r2), 0)
                    Else 'Right at the shock, find the shift value
                        ' In year 1 the reported value becomes the preloaded shift value, and the
                        ' shift is reset to that value minus this year's normalized value. Later
                        ' years then move by the change since year 1. Example: preloaded 0.3 and
                        ' year-1 normalized 0.5 give a shift of -0.2, so a year-2 normalized 0.6
                        ' reports 0.4.
                        tmp3 = DEPENDENCEShift(r1, r2)
                        If DEPENDENCE(r1, r2) <> 0 Then
                            DEPENDENCEShift(r1, r2) = tmp3 - DEPENDENCE(r1, r2) 'need to shift enough to bring the value to 0
                        Else
                            ' A year-1 normalized value of exactly zero leaves a zero shift, so
                            ' later years report the normalized value unshifted even though year 1
                            ' reported the preloaded value.
                            DEPENDENCEShift(r1, r2) = 0
                        End If
                        DEPENDENCE(r1, r2) = tmp3 'add back in the shock (keeps the steady-state same)
                    End If
                End If
            Next
        Next

        '------------------------Normalize the BANDWIDTH components ------------------------
        For r1 = 1 To NR
            For r2 = 1 To NR
                If Not r1 = r2 Then
                    lor_avg(r1, r2, 0) = lor_avg(r1, r2, 0) * LOR_MAX / LOR_MAX 'Normalize from theoretical variation zero to one, are all same variables so linear function
                End If
            Next
        Next

        For r1 = 1 To NR
            For r2 = 1 To NR
                If Not r1 = r2 Then
                    ' Slot 0 is rewritten from the fresh average every year before this scaling,
                    ' so the factor applies only once per year. Example: 372052.5 / 366000000 is
                    ' about 0.001017.
                    igo_count(r1, r2, 0) = igo_count(r1, r2, 0) * LOR_MAX / IGO_MAX 'Normalize from theoretical variation zero to one, are all same variables so linear function
                End If
            Next
        Next

        For r1 = 1 To NR
            For r2 = 1 To NR
                If Not r1 = r2 Then
                    tradeagreementindex(r1, r2, 0) = tradeagreementindex(r1, r2, 0) * LOR_MAX / AVCE_ALC_DYADS_MAX 'Normalize from theoretical variation zero to one, are all same variables so linear function
                End If
            Next
        Next

        For r1 = 1 To NR
            For r2 = 1 To NR
                If Not r1 = r2 Then
                    ' Example factor: 372052.5 / 3039668 is about 0.1224.
                    ln_totaltrade(r1, r2, 0) = ln_totaltrade(r1, r2, 0) * LOR_MAX / TT_DYADS_MAX 'Normalize from theoretical variation zero to one, are all same variables so linear function
                End If
            Next
        Next

        For r1 = 1 To NR
            For r2 = 1 To NR
                If Not r1 = r2 Then
                    allianceindex(r1, r2, 0) = allianceindex(r1, r2, 0) * LOR_MAX / ALLIANCE_MAX 'Normalize from theoretical variation zero to one, are all same variables so linear function
                End If
            Next
        Next

        For r1 = 1 To NR
            For r2 = 1 To NR
                If Not r1 = r2 Then
                    arms_total_stock_ln(r1, r2, 0) = arms_total_stock_ln(r1, r2, 0) * LOR_MAX / MILIMPSTOCK_MAX 'Normalize from theoretical variation zero to one, are all same variables so linear function
                End If
            Next
        Next

        '-------------------------------Combine the BANDWIDTH components ------------------------------------------------------------------
        For r1 = 1 To NR
            For r2 = 1 To NR
                If Not r1 = r2 Then
                    ' The weights sum to 1.00. Every term reads the slot-0 averages rescaled
                    ' above, except the trade agreement term, which reads DYADTRADEAGREEMENTINDEX
                    ' directly.
                    BANDWIDTH(r1, r2) = 0.11 * lor_avg(r1, r2, 0) + 0.19 * igo_count(r1, r2, 0) + 0.14 * DYADTRADEAGREEMENTINDEX(r1, r2) + 0.35 * ln_totaltrade(r1, r2, 0) + 0.13 * allianceindex(r1, r2, 0) + 0.08 * arms_total_stock_ln(r1, r2, 0)
                End If
            Next
        Next

        'Find normalizer after components are combined
        If IY = 1 Then
            BANDWIDTH_min = BANDWIDTH_min_MIN    'Default Min
            BANDWIDTH_max = BANDWIDTH_max_MAX    'Default Max
        End If
        For r1 = 1 To NR
            For r2 = 1 To NR
                If Not r1 = r2 Then
                    BANDWIDTH(r1, r2) = (BANDWIDTH(r1, r2) - BANDWIDTH_min) / (BANDWIDTH_max - BANDWIDTH_min) 'Before the shock, all goes w/r/t just the theoretical range
                    If IY > 1 Then
                        BANDWIDTH(r1, r2) = BANDWIDTH(r1, r2) + BANDWIDTHShift(r1, r2) 'After the shock, what you do is shift
                        BANDWIDTH(r1, r2) = Max(BANDWIDTH(r1, r2), 0)
                    Else 'Right at the shock, find the shift value
                        tmp3 = BANDWIDTHShift(r1, r2)
                        If BANDWIDTH(r1, r2) <> 0 Then
                            BANDWIDTHShift(r1, r2) = tmp3 - BANDWIDTH(r1, r2) 'need to shift enough to bring the value to 0
                        Else
                            BANDWIDTHShift(r1, r2) = 0
                        End If
                        BANDWIDTH(r1, r2) = tmp3 'add back in the shock (keeps the steady-state same)
                    End If
                End If
            Next
        Next

        'Create influence
        For r1 = 1 To NR
            For r2 = 1 To NR
                If Not r1 = r2 Then
                    ' This uses the shifted and floored values of both indices, so INFLUENCE is
                    ' never negative after year 1.
                    INFLUENCE(r1, r2) = DEPENDENCE(r1, r2) * BANDWIDTH(r1, r2)
                End If
            Next
        Next

        'Renormalize Influence
        If IY = 1 Then
            INFLUENCE_min = INFLUENCE_min_MIN   'Default Min
            INFLUENCE_max = INFLUENCE_max_MAX   'Default Max
        End If
        For r1 = 1 To NR
            For r2 = 1 To NR
                If Not r1 = r2 Then
                    INFLUENCE(r1, r2) = (INFLUENCE(r1, r2) - INFLUENCE_min) / (INFLUENCE_max - INFLUENCE_min) 'Before the shock, all goes w/r/t just the theoretical range
                    If IY > 1 Then
                        INFLUENCE(r1, r2) = INFLUENCE(r1, r2) + INFLUENCEShift(r1, r2) 'After the shock, what you do is shift
                        INFLUENCE(r1, r2) = Max(INFLUENCE(r1, r2), 0)
                    Else 'Right at the shock, find the shift value
                        tmp3 = INFLUENCEShift(r1, r2)
                        If INFLUENCE(r1, r2) <> 0 Then
                            INFLUENCEShift(r1, r2) = tmp3 - INFLUENCE(r1, r2) 'need to shift enough to bring the value to 0
                        Else
                            INFLUENCEShift(r1, r2) = 0
                        End If
                        INFLUENCE(r1, r2) = tmp3 'add back in the shock (keeps the steady-state same)
                    End If
                End If
            Next
        Next

        ' Rows for this year are deleted first, so rerunning a year replaces its results instead
        ' of duplicating them.
        Using ctx = New IFsForDyadicContext()
            Dim dbcon = ctx.Database.GetDbConnection()
            If dbcon.State = ConnectionState.Closed Then dbcon.Open()

            Using cmd = dbcon.CreateCommand()
                cmd.CommandText =
                    "PRAGMA foreign_keys = OFF;
                        PRAGMA ignore_check_constraints = ON;
                        PRAGMA journal_mode = MEMORY;
                        PRAGMA synchronous = OFF;"
                cmd.ExecuteNonQuery()

                ' The single @year parameter stays attached to the command and is reused by every
                ' DELETE. Year 1 maps to FirstYear.
                Dim yearParam = cmd.CreateParameter()
                yearParam.ParameterName = "@year"
                yearParam.Value = FirstYear + IY - 1S
                cmd.Parameters.Add(yearParam)

                For Each table In New String() {
                    "DYADDEPENDENCE",
                    "DYADBANDWIDTH",
                    "DYADINFLUENCE",
                    "DYADINF_AID_PCTGDP",
                    "DYADINF_AID_PCTTOTALAID",
                    "DYADINF_ARMS_PCTGDSMIL",
                    "DYADINF_ARMS_PCTMONADICARMS",
                    "DYADINF_ARMSBANDWIDTH",
                    "DYADINF_LOR_AVG",
                    "DYADINF_TOTALTRADE_PCTGDP",
                    "DYADINF_TOTALTRADE_PCTMONADICTRADE",
                    "DYADINF_TRADEBANDWIDTH",
                    "DYADTRADEAGREEMENTINDEX"
                }
                    ' Table names come only from the fixed list above and are concatenated in,
                    ' because a table name cannot be bound as a parameter.
                    Dim qry = "DELETE FROM " & table & " where Year = @year"
                    cmd.CommandText = qry
                    cmd.ExecuteNonQuery()
                Next
            End Using
            ctx.Flush()
        End Using

        Using ctx = New IFsForDyadicContext()
            Dim dbcon = ctx.Database.GetDbConnection()
            If dbcon.State = ConnectionState.Closed Then dbcon.Open()

            Using cmd = dbcon.CreateCommand()
                cmd.CommandText =
                    "PRAGMA foreign_keys = OFF;
                        PRAGMA ignore_check_constraints = ON;
                        PRAGMA journal_mode = MEMORY;
                        PRAGMA synchronous = OFF;"
                cmd.ExecuteNonQuery()
            End Using

            ' Automatic transactions and change detection are turned off because the bulk inserts
            ' bypass tracked entities.
            ctx.Database.AutoTransactionsEnabled = False
            ctx.ChangeTracker.AutoDetectChangesEnabled = False
            ctx.ChangeTracker.LazyLoadingEnabled = False

            ctx.BulkInsertDYADDEPENDENCE(DEPENDENCE, FirstYear + IY - 1S, NR)
            ctx.BulkInsertDYADBANDWIDTH(BANDWIDTH, FirstYear + IY - 1S, NR)
            ctx.BulkInsertDYADINFLUENCE(INFLUENCE, FirstYear + IY - 1S, NR)
            ctx.BulkInsertDYADINF_AID_PCTGDP(aid_a_gdp_b, FirstYear + IY - 1S, NR)
            ctx.BulkInsertDYADINF_AID_PCTTOTALAID(aid_a_allaid_b, FirstYear + IY - 1S, NR)
            ctx.BulkInsertDYADINF_TOTALTRADE_PCTGDP(totaltrade_per_gdp_b, FirstYear + IY - 1S, NR)
            ctx.BulkInsertDYADINF_TOTALTRADE_PCTMONADICTRADE(totaltrade_per_trade_b, FirstYear + IY - 1S, NR)
            ctx.BulkInsertDYADINF_ARMS_PCTMONADICARMS(arms_import_stock_tot_b, FirstYear + IY - 1S, NR)
            ctx.BulkInsertDYADINF_ARMS_PCTGDSMIL(arms_import_stock_milstock, FirstYear + IY - 1S, NR)
            ctx.BulkInsertDYADINF_LOR_AVG(lor_avg, FirstYear + IY - 1S, NR)
            ctx.BulkInsertDYADINF_TRADEBANDWIDTH(ln_totaltrade, FirstYear + IY - 1S, NR)
            ctx.BulkInsertDYADINF_ARMSBANDWIDTH(arms_total_stock_ln, FirstYear + IY - 1S, NR)
            ctx.BulkInsertDYADTRADEAGREEMENTINDEX(DYADTRADEAGREEMENTINDEX, FirstYear + IY - 1S, NR)
        End Using
    End Sub

End Module
