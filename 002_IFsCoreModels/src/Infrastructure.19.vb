' Loads infrastructure settings from the parameter tables into fields of the aggregator. A single
' private routine opens its own database context and reads scalar settings one at a time by exact
' parameter name. These come in groups of three per infrastructure kind: a life value, a lower
' cost bound and an upper cost bound. It then fills six per-dimension weight arrays. The caller's
' rebuild context decides which table supplies those arrays: the historic multi-dimension table or
' the regular one. Everything is read inside one Using block, so the context is disposed as soon
' as the last array is filled.
Imports IFs.Data
Imports IFs.Data.Change
Imports IFs.Data.IFsAttribute
Imports IFs.Data.Extensions
Imports IFs.Core.Commons.Units
Imports IFs.Data.Misc

Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations
Imports System.Reflection
Imports Microsoft.EntityFrameworkCore

Partial Public Module Infrastructure
    Partial Public Class INFRAAggregator
        Inherits Commons.DefaultSumAggregator

        ' INFRAROADUNPAVEDCOSTLOWER	per Kmile_of_unpaved_road (min)
        ' INFRAROADUNPAVEDCOSTUPPER	per Kmile_of_unpaved_road (max)
        ' INFRAROADPAVEDCOSTLOWER	per Kmile_of_paved_road (min)
        ' INFRAROADPAVEDCOSTUPPER	per Kmile_of_paved_road (max)
        ' LANDIRCOSTLOWER  $ per 1000 Hectares irrigated area 
        ' LANDIRCOSTUPPER  
        ' WATWASTETREATCOSTLOWER	per 1000 m3 per day
        ' WATWASTETREATCOSTUPPER	per 1000 m3 per day
        'ICTBROADCOSTLOWER	 (for laying cable for fibre optic) $ per Kmile_of_cable (min)
        'ICTBROADCOSTUPPER	 (for laying cable for fibre optic) $ per Kmile_of_cable (max)
        'ICTMOBILCOSTUPPER	$ per Kmile_of_backhaul_cable (max; for laying cable for fibre optic backhaul)
        'ICTMOBILCOSTLOWER	$ per Kmile_of_backhaul_cable (min; for laying cable for fibre optic backhaul))
        'INFRATELECOSTLOWER	$ per hectare_of_forest (integrated telecom infrastructure)
        'INFRATELECOSTUPPER	$ per hectare_of_forest (integrated telecom infrastructure)

        Private Sub ReadGlobalInfraParameters(ByVal cntx As IRebuildFacade)
            ' One GlobalParameters variable is reused for every scalar lookup. Each lookup
            ' replaces it, and only its Value is copied into the matching field.
            Dim param As GlobalParameters
            ' The context is created and disposed locally, so every deferred query below must be
            ' fully enumerated before End Using. The weight-array loops run inside the block for
            ' that reason.
            Using source As New IFsContext
                ' Single requires exactly one row with this name. A missing name or a duplicated
                ' name throws InvalidOperationException, which ends the routine and leaves the
                ' remaining fields with whatever values they already held. Assignments made before
                ' the failing name are kept.
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "INFRAROADUNPAVEDLIFE").Single
                ' Fields are written in the same order as the queries, so a partial run leaves an
                ' unbroken prefix of this list filled in.
                infraroadunpavedlife = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "INFRAROADUNPAVEDCOSTLOWER").Single
                infraroadunpavedcostlower = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "INFRAROADUNPAVEDCOSTUPPER").Single
                infraroadunpavedcostupper = param.Value
                ' The paved-road group follows the same pattern as the unpaved group: a life
                ' value, then the lower cost bound, then the upper cost bound. The lower and upper
                ' values are stored separately and are not checked against each other, so a lower
                ' value larger than the upper one is accepted as is.
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "INFRAROADPAVEDLIFE").Single
                infraroadpavedlife = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "INFRAROADPAVEDCOSTLOWER").Single
                infraroadpavedcostlower = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "INFRAROADPAVEDCOSTUPPER").Single
                infraroadpavedcostupper = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "LANDIRLIFE").Single
                landirlife = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "LANDIRCOSTLOWER").Single
                landircostlower = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "LANDIRCOSTUPPER").Single
                landircostupper = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "WATWASTETREATLIFE").Single
                watwastetreatlife = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "WATWASTETREATCOSTLOWER").Single
                watwastetreatcostlower = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "WATWASTETREATCOSTUPPER").Single
                watwastetreatcostupper = param.Value
                ' The electricity generation, rural access and urban access groups have no unit
                ' note in the header above. Their values are stored exactly as held in the table,
                ' with no unit conversion applied here.
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "INFRAELECGENLIFE").Single
                infraelecgenlife = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "INFRAELECGENCOSTLOWER").Single
                infraelecgencostlower = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "INFRAELECGENCOSTUPPER").Single
                infraelecgencostupper = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "INFRAELECACCRURALLIFE").Single
                infraelecaccrurallife = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "INFRAELECACCRURALCOSTLOWER").Single
                infraelecaccruralcostlower = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "INFRAELECACCRURALCOSTUPPER").Single
                infraelecaccruralcostupper = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "INFRAELECACCURBANLIFE").Single
                infraelecaccurbanlife = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "INFRAELECACCURBANCOSTLOWER").Single
                infraelecaccurbancostlower = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "INFRAELECACCURBANCOSTUPPER").Single
                infraelecaccurbancostupper = param.Value
                ' Safe water and sanitation each come in two groups: an improvement group (the IMP
                ' names) and a plain group. The six reads are six distinct parameter names, and
                ' each one needs its own row.
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "WATSAFEIMPLIFE").Single
                watsafeimplife = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "WATSAFEIMPCOSTLOWER").Single
                watsafeimpcostlower = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "WATSAFEIMPCOSTUPPER").Single
                watsafeimpcostupper = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "SANITATIONIMPLIFE").Single
                sanitationimplife = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "SANITATIONIMPCOSTLOWER").Single
                sanitationimpcostlower = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "SANITATIONIMPCOSTUPPER").Single
                sanitationimpcostupper = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "SANITATIONLIFE").Single
                sanitationlife = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "SANITATIONCOSTLOWER").Single
                sanitationcostlower = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "SANITATIONCOSTUPPER").Single
                sanitationcostupper = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "WATSAFELIFE").Single
                watsafelife = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "WATSAFECOSTLOWER").Single
                watsafecostlower = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "WATSAFECOSTUPPER").Single
                watsafecostupper = param.Value
                ' There are three separate broadband and mobile groups: ICTBROAD, ICTBROADMOBIL
                ' and ICTMOBIL. Each is read under its own names, so renaming one row in the table
                ' only affects its own three fields.
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "ICTBROADLIFE").Single
                ictbroadlife = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "ICTBROADCOSTLOWER").Single
                ictbroadcostlower = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "ICTBROADCOSTUPPER").Single
                ictbroadcostupper = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "ICTBROADMOBILLIFE").Single
                ictbroadmobillife = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "ICTBROADMOBILCOSTLOWER").Single
                ictbroadmobilcostlower = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "ICTBROADMOBILCOSTUPPER").Single
                ictbroadmobilcostupper = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "ICTMOBILLIFE").Single
                ictmobillife = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "ICTMOBILCOSTLOWER").Single
                ictmobilcostlower = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "ICTMOBILCOSTUPPER").Single
                ictmobilcostupper = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "INFRATELELIFE").Single
                infratelelife = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "INFRATELECOSTLOWER").Single
                infratelecostlower = param.Value
                param = (From g As GlobalParameters In source.GlobalParameters Where g.ParameterName = "INFRATELECOSTUPPER").Single
                infratelecostupper = param.Value
                ' HistoricMode on the rebuild context chooses the source table for the six weight
                ' arrays only. The scalar values above are read from the same table in both modes.
                If cntx.HistoricMode Then
                    Dim params As IEnumerable(Of GlobalParametersMultHist)
                    ' AsEnumerable makes the following Count and For Each run as LINQ to Objects
                    ' over the query. Each call enumerates the query again, so each array costs
                    ' two reads of the table.
                    params = (From g As GlobalParametersMultHist In source.GlobalParametersMultHist Where g.ParameterName = "INFRAINDTRADCOMPWT").AsEnumerable
                    ' ReDim without Preserve discards any previous array. In Visual Basic the
                    ' number given is the upper bound, so the array gets Count + 1 slots. For
                    ' example, three rows give an array with indexes 0 to 3.
                    ReDim infraindtradcompwt(params.Count)
                    ' Rows are placed by their Dimension value, not by their order in the result.
                    ' Any slot that no row names stays at zero. For example, Dimensions 1, 2 and 3
                    ' with a Count of 3 leave index 0 at zero.
                    For Each p As GlobalParametersMultHist In params
                        ' A Dimension greater than the row count is out of range and throws
                        ' IndexOutOfRangeException. A negative Dimension does the same. If two
                        ' rows share a Dimension, the one enumerated last overwrites the other.
                        infraindtradcompwt(p.Dimension) = p.Value
                    Next
                    ' The same sizing and filling rule applies to each weight name that follows.
                    ' Each array's length depends only on how many rows carry that name.
                    params = (From g As GlobalParametersMultHist In source.GlobalParametersMultHist Where g.ParameterName = "INFRAINDICTCOMPWT").AsEnumerable
                    ReDim infraindictcompwt(params.Count)
                    For Each p As GlobalParametersMultHist In params
                        infraindictcompwt(p.Dimension) = p.Value
                    Next
                    ' INFRAINDICTZCOMPWT is a separate name from INFRAINDICTCOMPWT. It needs its
                    ' own rows and fills its own array.
                    params = (From g As GlobalParametersMultHist In source.GlobalParametersMultHist Where g.ParameterName = "INFRAINDICTZCOMPWT").AsEnumerable
                    ReDim infraindictzcompwt(params.Count)
                    For Each p As GlobalParametersMultHist In params
                        infraindictzcompwt(p.Dimension) = p.Value
                    Next
                    params = (From g As GlobalParametersMultHist In source.GlobalParametersMultHist Where g.ParameterName = "INFRAINDTRANCOMPWT").AsEnumerable
                    ReDim infraindtrancompwt(params.Count)
                    For Each p As GlobalParametersMultHist In params
                        infraindtrancompwt(p.Dimension) = p.Value
                    Next
                    ' If a name has no rows, Count is zero and ReDim leaves a one-slot array
                    ' holding zero. The array is still replaced in that case.
                    params = (From g As GlobalParametersMultHist In source.GlobalParametersMultHist Where g.ParameterName = "INFRAINDELECCOMPWT").AsEnumerable
                    ReDim infraindeleccompwt(params.Count)
                    For Each p As GlobalParametersMultHist In params
                        infraindeleccompwt(p.Dimension) = p.Value
                    Next
                    params = (From g As GlobalParametersMultHist In source.GlobalParametersMultHist Where g.ParameterName = "INFRAINDWATSANCOMPWT").AsEnumerable
                    ReDim infraindwatsancompwt(params.Count)
                    For Each p As GlobalParametersMultHist In params
                        infraindwatsancompwt(p.Dimension) = p.Value
                    Next
                Else
                    ' The non-historic branch declares its own params of type
                    ' GlobalParametersMult. Its filling logic matches the historic branch line for
                    ' line; only the source table differs.
                    Dim params As IEnumerable(Of GlobalParametersMult)
                    ' This query filters GlobalParametersMult by the same names as the historic
                    ' branch. The same parameter must therefore exist in both tables for the
                    ' arrays to be filled in either mode.
                    params = (From g As GlobalParametersMult In source.GlobalParametersMult Where g.ParameterName = "INFRAINDTRADCOMPWT").AsEnumerable
                    ' The array is sized the same way as in the historic branch: its upper bound
                    ' is the row count. Dimensions are expected to run from one up to that count,
                    ' or from zero below it.
                    ReDim infraindtradcompwt(params.Count)
                    For Each p As GlobalParametersMult In params
                        ' The value is stored at the row's own Dimension index. A missing
                        ' Dimension leaves a zero gap, and an index past the row count throws.
                        infraindtradcompwt(p.Dimension) = p.Value
                    Next
                    params = (From g As GlobalParametersMult In source.GlobalParametersMult Where g.ParameterName = "INFRAINDICTCOMPWT").AsEnumerable
                    ReDim infraindictcompwt(params.Count)
                    For Each p As GlobalParametersMult In params
                        infraindictcompwt(p.Dimension) = p.Value
                    Next
                    params = (From g As GlobalParametersMult In source.GlobalParametersMult Where g.ParameterName = "INFRAINDICTZCOMPWT").AsEnumerable
                    ReDim infraindictzcompwt(params.Count)
                    For Each p As GlobalParametersMult In params
                        infraindictzcompwt(p.Dimension) = p.Value
                    Next
                    params = (From g As GlobalParametersMult In source.GlobalParametersMult Where g.ParameterName = "INFRAINDTRANCOMPWT").AsEnumerable
                    ReDim infraindtrancompwt(params.Count)
                    For Each p As GlobalParametersMult In params
                        infraindtrancompwt(p.Dimension) = p.Value
                    Next
                    params = (From g As GlobalParametersMult In source.GlobalParametersMult Where g.ParameterName = "INFRAINDELECCOMPWT").AsEnumerable
                    ReDim infraindeleccompwt(params.Count)
                    For Each p As GlobalParametersMult In params
                        infraindeleccompwt(p.Dimension) = p.Value
                    Next
                    ' This is the last of the six arrays. Once it is filled, the Using block ends
                    ' and the context is disposed, so no query from this routine may be enumerated
                    ' after this point.
                    params = (From g As GlobalParametersMult In source.GlobalParametersMult Where g.ParameterName = "INFRAINDWATSANCOMPWT").AsEnumerable
                    ReDim infraindwatsancompwt(params.Count)
                    For Each p As GlobalParametersMult In params
                        ' Like the other five arrays, this one is fully replaced on every call.
                        ' Calling the routine again after the table changes reloads both the
                        ' scalar fields and every weight array from scratch.
                        infraindwatsancompwt(p.Dimension) = p.Value
                    Next
                End If
            End Using
        End Sub

    End Class

End Module
