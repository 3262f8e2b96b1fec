' Estimates missing per-capita fish values for each region and copies the results into the _Fish
' collections. A first pass sums CCLPCFISH, CPROTEINPCFISH and CGRAMSPCFISH, weighted by CPOP. A
' second pass fills each missing measure from another measure the same region has, scaled by the
' ratio of the weighted totals.
Imports IFs.Data
Imports IFs.Core.Models.Commons

Partial Public Module Agriculture
    Partial Public Class AGRIAggregator
        Inherits DefaultSumAggregator

        Private Sub FillFishNutritionHolesIfCan(cntx As IRebuildFacade)
            Dim tCGRAMSPCFISH As Single, tCPROTEINPCFISH As Single, tCCLPCFISH As Single
            ' Only regions with all three values count toward the totals, so every ratio comes
            ' from the same set of regions.
            For Each region In cntx.Regionalization.Keys
                If CCLPCFISH(region) IsNot Nothing And
                        CPROTEINPCFISH(region) IsNot Nothing And
                        CGRAMSPCFISH(region) IsNot Nothing Then
                    tCCLPCFISH += CCLPCFISH(region) * CPOP(region)
                    tCPROTEINPCFISH += CPROTEINPCFISH(region) * CPOP(region)
                    tCGRAMSPCFISH += CGRAMSPCFISH(region) * CPOP(region)
                End If
            Next
            ' Example: with tCCLPCFISH 200 and tCPROTEINPCFISH 10, a region lacking CCLPCFISH but
            ' having CPROTEINPCFISH 2 gets 2 * 200 / 10 = 40.
            For Each region In cntx.Regionalization.Keys
                If CCLPCFISH(region) Is Nothing Then
                    If CPROTEINPCFISH(region) IsNot Nothing Then
                        CCLPCFISH.Remove(region)
                        CCLPCFISH.Add(region, CPROTEINPCFISH(region) * tCCLPCFISH / tCPROTEINPCFISH)
                    ElseIf CGRAMSPCFISH(region) IsNot Nothing Then
                        CCLPCFISH.Remove(region)
                        CCLPCFISH.Add(region, CGRAMSPCFISH(region) * tCCLPCFISH / tCGRAMSPCFISH)
                    End If
                End If
                ' Later blocks see values filled by earlier ones, so a CCLPCFISH estimated from
                ' grams can then feed CPROTEINPCFISH.
                If CPROTEINPCFISH(region) Is Nothing Then
                    If CCLPCFISH(region) IsNot Nothing Then
                        CPROTEINPCFISH.Remove(region)
                        CPROTEINPCFISH.Add(region, CCLPCFISH(region) * tCPROTEINPCFISH / tCCLPCFISH)
                    ElseIf CGRAMSPCFISH(region) IsNot Nothing Then
                        CPROTEINPCFISH.Remove(region)
                        CPROTEINPCFISH.Add(region, CGRAMSPCFISH(region) * tCPROTEINPCFISH / tCGRAMSPCFISH)
                    End If
                End If
                If CGRAMSPCFISH(region) Is Nothing Then
                    If CCLPCFISH(region) IsNot Nothing Then
                        CGRAMSPCFISH.Remove(region)
                        CGRAMSPCFISH.Add(region, CCLPCFISH(region) * tCGRAMSPCFISH / tCCLPCFISH)
                    ElseIf CPROTEINPCFISH(region) IsNot Nothing Then
                        CGRAMSPCFISH.Remove(region)
                        CGRAMSPCFISH.Add(region, CPROTEINPCFISH(region) * tCGRAMSPCFISH / tCPROTEINPCFISH)
                    End If
                End If
                ' Regions that have none of the three measures are still added here, carrying
                ' Nothing.
                CCLPC_Fish.Add(region, CCLPCFISH(region))
                CPROTEINPC_Fish.Add(region, CPROTEINPCFISH(region))
                CGRAMSPC_Fish.Add(region, CGRAMSPCFISH(region))
            Next
        End Sub
    End Class
End Module
