' Reads relative-risk rows for one proximate driver and one disease type from a database table
' picked by name, and adds them to a dictionary the caller passes in. Each branch of the name
' switch queries a different entity set with the same filter and the same key recipe. The caller
' therefore gets one lookup format whichever table supplies the data. The caller must create the
' dictionary beforehand; the routine only adds entries to it.
Imports Microsoft.EntityFrameworkCore
Imports IFs.Data

Partial Public Module HealthMod
    ''' <summary>
    ''' A table name that matches no Case label falls through the Select without an error and leaves
    ''' rr unchanged. A misspelled name therefore only shows up later as missing keys.
    ''' </summary>
    Private Sub LoadMultiDimRRs(ByVal sProxDriv As String, ByVal sDisType As String, ByRef rr As Dictionary(Of String, Single), ByVal sTblName As String)
        ' The context is disposed when the Using block ends. Each query is enumerated inside the
        ' block, which is needed because the LINQ query is deferred and would fail if it were
        ' first run after disposal.
        Using context As New IFsContext
            Select Case sTblName
                Case "HealthProxDrivRRs"
                    ' Keeps only rows matching both the driver and the disease type. The key is
                    ' DistributionIdx passed through CInt and turned into text, followed by Gender
                    ' and Age with no separator. For example, index 2, gender "M" and age "3" give
                    ' "2M3". Code that reads rr must build its keys in the same way.
                    Dim rrs = From PD In context.HealthProxDrivRRs Where (PD.ProxDriver = sProxDriv) And (PD.DiseaseType = sDisType)
                              Select New With {.Key = String.Concat(CStr(CInt(PD.DistributionIdx)), PD.Gender, PD.Age),
                                               .Value = PD.RRValue}
                    ' The database query actually runs here, as the loop enumerates it.
                    For Each rrItem In rrs
                        ' CSng narrows RRValue to Single. Dictionary.Add throws if the key already
                        ' exists. That happens with two rows that produce the same key, or with a
                        ' key left in rr by an earlier call. Reusing one dictionary across calls
                        ' therefore needs key sets that do not overlap.
                        rr.Add(rrItem.Key, CSng(rrItem.Value))
                    Next

                ' This branch and the ones after it repeat the same filter and key recipe against
                ' a different entity set. A change to the filter or the key has to be made in
                ' every branch, or lookups will differ by table.
                Case "HealthProxDrivRRs-Black"
                    Dim rrs = From PD In context.HealthProxDrivRRsBlack Where (PD.ProxDriver = sProxDriv) And (PD.DiseaseType = sDisType)
                              Select New With {.Key = String.Concat(CStr(CInt(PD.DistributionIdx)), PD.Gender, PD.Age),
                                               .Value = PD.RRValue}
                    For Each rrItem In rrs
                        rr.Add(rrItem.Key, CSng(rrItem.Value))
                    Next

                Case "HealthProxDrivRRs-HH"
                    Dim rrs = From PD In context.HealthProxDrivRRsHH Where (PD.ProxDriver = sProxDriv) And (PD.DiseaseType = sDisType)
                              Select New With {.Key = String.Concat(CStr(CInt(PD.DistributionIdx)), PD.Gender, PD.Age),
                                               .Value = PD.RRValue}
                    For Each rrItem In rrs
                        rr.Add(rrItem.Key, CSng(rrItem.Value))
                    Next

                Case "HealthProxDrivRRs-HL"
                    Dim rrs = From PD In context.HealthProxDrivRRsHL Where (PD.ProxDriver = sProxDriv) And (PD.DiseaseType = sDisType)
                              Select New With {.Key = String.Concat(CStr(CInt(PD.DistributionIdx)), PD.Gender, PD.Age),
                                               .Value = PD.RRValue}
                    For Each rrItem In rrs
                        rr.Add(rrItem.Key, CSng(rrItem.Value))
                    Next

                Case "HealthProxDrivRRs-HM"
                    Dim rrs = From PD In context.HealthProxDrivRRsHM Where (PD.ProxDriver = sProxDriv) And (PD.DiseaseType = sDisType)
                              Select New With {.Key = String.Concat(CStr(CInt(PD.DistributionIdx)), PD.Gender, PD.Age),
                                               .Value = PD.RRValue}
                    For Each rrItem In rrs
                        rr.Add(rrItem.Key, CSng(rrItem.Value))
                    Next

                Case "HealthProxDrivRRs-LH"
                    Dim rrs = From PD In context.HealthProxDrivRRsLH Where (PD.ProxDriver = sProxDriv) And (PD.DiseaseType = sDisType)
                              Select New With {.Key = String.Concat(CStr(CInt(PD.DistributionIdx)), PD.Gender, PD.Age),
                                               .Value = PD.RRValue}
                    For Each rrItem In rrs
                        rr.Add(rrItem.Key, CSng(rrItem.Value))
                    Next

                Case "HealthProxDrivRRs-LL"
                    Dim rrs = From PD In context.HealthProxDrivRRsLL Where (PD.ProxDriver = sProxDriv) And (PD.DiseaseType = sDisType)
                              Select New With {.Key = String.Concat(CStr(CInt(PD.DistributionIdx)), PD.Gender, PD.Age),
                                               .Value = PD.RRValue}
                    For Each rrItem In rrs
                        rr.Add(rrItem.Key, CSng(rrItem.Value))
                    Next

                Case "HealthProxDrivRRs-ML"
                    Dim rrs = From PD In context.HealthProxDrivRRsML Where (PD.ProxDriver = sProxDriv) And (PD.DiseaseType = sDisType)
                              Select New With {.Key = String.Concat(CStr(CInt(PD.DistributionIdx)), PD.Gender, PD.Age),
                                               .Value = PD.RRValue}
                    For Each rrItem In rrs
                        rr.Add(rrItem.Key, CSng(rrItem.Value))
                    Next

                ' The Olofin variants below follow the same pattern. Each reads its own entity
                ' set, so rows are never merged across tables in one call.
                Case "HealthProxDrivRRs-Olofin"
                    Dim rrs = From PD In context.HealthProxDrivRRsOlofin Where (PD.ProxDriver = sProxDriv) And (PD.DiseaseType = sDisType)
                              Select New With {.Key = String.Concat(CStr(CInt(PD.DistributionIdx)), PD.Gender, PD.Age),
                                               .Value = PD.RRValue}
                    For Each rrItem In rrs
                        rr.Add(rrItem.Key, CSng(rrItem.Value))
                    Next

                Case "HealthProxDrivRRs-Olofin-High"
                    Dim rrs = From PD In context.HealthProxDrivRRsOlofinHigh Where (PD.ProxDriver = sProxDriv) And (PD.DiseaseType = sDisType)
                              Select New With {.Key = String.Concat(CStr(CInt(PD.DistributionIdx)), PD.Gender, PD.Age),
                                               .Value = PD.RRValue}
                    For Each rrItem In rrs
                        rr.Add(rrItem.Key, CSng(rrItem.Value))
                    Next

                Case "HealthProxDrivRRs-Olofin-Low"
                    Dim rrs = From PD In context.HealthProxDrivRRsOlofinLow Where (PD.ProxDriver = sProxDriv) And (PD.DiseaseType = sDisType)
                              Select New With {.Key = String.Concat(CStr(CInt(PD.DistributionIdx)), PD.Gender, PD.Age),
                                               .Value = PD.RRValue}
                    For Each rrItem In rrs
                        rr.Add(rrItem.Key, CSng(rrItem.Value))
                    Next

                ' To add another table, add a Case with its own entity set and copy the filter and
                ' key recipe unchanged.
                Case "HealthProxDrivRRs-Olofin-W4A"
                    Dim rrs = From PD In context.HealthProxDrivRRsOlofinW4A Where (PD.ProxDriver = sProxDriv) And (PD.DiseaseType = sDisType)
                              Select New With {.Key = String.Concat(CStr(CInt(PD.DistributionIdx)), PD.Gender, PD.Age),
                                               .Value = PD.RRValue}
                    For Each rrItem In rrs
                        rr.Add(rrItem.Key, CSng(rrItem.Value))
                    Next

            End Select

        End Using

    End Sub

End Module
