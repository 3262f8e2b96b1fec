' Regional migration for one forecast year is computed here, either as a single net rate per
' region or as separate gross inflows and outflows. Each routine turns rates into people, allows
' exogenous forecasts to override them, caps them, and rescales so world inflows equal world
' outflows. It then derives the net migrants and rate and calls MigrationDyadic with those totals.
' Finally it copies results into the s-prefixed arrays, which the next year reads as its starting
' values.
Imports IFs.Data
Imports NLog
Imports IFs.Core

Partial Public Module Population

    Public Sub Migration(ByVal context As IForecastContext)
        Dim totinmigrants As Single = 0
        Dim totoutmigrants As Single = 0
        ' The cap on the net rate falls by 0.1 point per year from 6 percent and stops at 1
        ' percent; for example, IY=10 gives 5.
        Dim MaxMigRate As Single = AMAX(1, CSng(6 - 0.1 * IY))
        Dim MaxMigRateIn As Single = AMAX(0.5, CSng(4 - 0.1 * IY))
        Dim totmigrants As Single
        For r As Integer = 1 To NR
            If IY = 1 Then
                smigrater(r) = migrater(r)
            End If

            If ifsexomodelid > 0 Then
                ' With an exogenous model active, the rate read here replaces the computed one
                ' before it is stored and used.
                ReplaceVarWithExogenousForecastxReg("migrater", "", "", (FirstYear + IY) - 1, r, context, False, 0, -5)
            End If
            smigrater(r) = migrater(r)
            MIGRATE(r) = migrater(r) * wmigrm
            If Math.Abs(MIGRATE(r)) > MaxMigRate Then
                If MIGRATE(r) < 0 Then MIGRATE(r) = -MaxMigRate Else MIGRATE(r) = MaxMigRate
            End If
            If MIGRATE(r) > 0 Then
                totinmigrants += MIGRATE(r) / 100 * POP(r)
            Else
                totoutmigrants -= MIGRATE(r) / 100 * POP(r)
            End If
        Next

        ' Balancing uses the smaller of total outflow and the mean of both totals; with 100 in and
        ' 60 out this gives 60, so inflows scale by 0.6 and outflows are unchanged.
        totmigrants = Amin(totoutmigrants, (totinmigrants + totoutmigrants) / 2)

        For r As Integer = 1 To NR
            If MIGRATE(r) > 0 Then
                MIGRANTS(r) = MIGRATE(r) / 100 * POP(r) * totmigrants / AMAX(0.001, totinmigrants)
            Else
                ' Outflow regions have a negative rate, so MIGRANTS stays negative; totoutmigrants
                ' was accumulated as a positive value.
                MIGRANTS(r) = MIGRATE(r) / 100 * POP(r) * totmigrants / AMAX(0.001, totoutmigrants)
            End If
            If IY = 1 Then smigrants(r) = MIGRANTS(r)
            If ifsexomodelid > 0 Then
                ReplaceVarWithExogenousForecastxReg("MIGRANTS", "", "", (FirstYear + IY) - 1, r, context, False, 0, -5)
            End If

            ' The rate is recomputed from migrants because balancing or exogenous replacement may
            ' have changed them.
            MIGRATE(r) = MIGRANTS(r) / POP(r) * 100
        Next

        Call MigrationDyadic(context)

        For r As Integer = 1 To NR
            ' Stored after MigrationDyadic so next year starts from the final regional values.
            smigrants(r) = MIGRANTS(r)
        Next
    End Sub

    Public Sub MigrationGross(ByVal context As IForecastContext)
        Dim r As Integer
        Dim totinmigrants As Single = 0
        Dim totoutmigrants As Single = 0
        Dim totmigrants As Single

        Dim ratpop As Single
        Dim ENTRYlimit As Single
        ' Entry limit in percent; for example, MaxMIGRATEIN=4 and IY=10 gives max(2, 3) = 3.
        ENTRYlimit = AMAX(MaxMIGRATEIN / 2, MaxMIGRATEIN - 0.1 * IY)

        Dim macnt As Single
        Dim MaxMigRate As Single


        For r = 1 To NR
            If IY = 1 Then
                SMigrateIn(r) = MIGRATEIN(r)
                SMigrateOut(r) = MIGRATEOUT(r)
            End If


            If ifsexomodelid > 0 Then
                ReplaceVarWithExogenousForecastxReg("MIGRATEIN", "", "", (FirstYear + IY) - 1, r, context, False, 0, -5)
                ReplaceVarWithExogenousForecastxReg("MIGRATEOUT", "", "", (FirstYear + IY) - 1, r, context, False, 0, -5)
            End If

            SMigrateIn(r) = MIGRATEIN(r)
            SMigrateOut(r) = MIGRATEOUT(r)

            MIGRANTSIN(r) = MIGRATEIN(r) / 100 * POP(r)
            MIGRANTSOUT(r) = MIGRATEOUT(r) / 100 * POP(r)

            If IY > 1 Then
                ' The global and regional multipliers apply only from the second year, so the
                ' first year matches the initial data.
                MIGRANTSIN(r) = MIGRANTSIN(r) * wmigrm * migrateinm(r)
                MIGRANTSOUT(r) = MIGRANTSOUT(r) * wmigrm * migrateoutm(r)
            End If

            ' Each gross flow is capped at ENTRYlimit percent of population.
            If MIGRANTSIN(r) / POP(r) > ENTRYlimit / 100 Then MIGRANTSIN(r) = POP(r) * ENTRYlimit / 100
            If MIGRANTSOUT(r) / POP(r) > ENTRYlimit / 100 Then MIGRANTSOUT(r) = POP(r) * ENTRYlimit / 100

            If IY = 1 Then
                SMigrantsIn(r) = MIGRANTSIN(r)
                SMigrantsOut(r) = MIGRANTSOUT(r)
                smigrants(r) = MIGRANTS(r)
            End If


            If ifsexomodelid > 0 Then
                ReplaceVarWithExogenousForecastxReg("MIGRANTSIN", "", "", (FirstYear + IY) - 1, r, context, False, 0, -5)
                ReplaceVarWithExogenousForecastxReg("MIGRANTSOUT", "", "", (FirstYear + IY) - 1, r, context, False, 0, -5)
            End If

            ratpop = SPopForeignIn(r) / POP(r)
            ' The year-20 foreign-born share is the base for the later cap on that share.
            If IY = 20 Then PopForInRatioI(r) = ratpop

            If IY >= 20 Then
                MaxMigRate = Amin(ratpop, ConvergeOverTimeStartX(PopForInRatioI(r), Amin(0.1, PopForInRatioI(r)), 50, 20))
            Else
                MaxMigRate = 1
            End If

            ' Projected foreign-born stock is the survivors under the crude death rate per
            ' thousand, plus inflow, minus outflow.
            macnt = SPopForeignIn(r) * (1 - SCDR(r) / 1000) + MIGRANTSIN(r) * MigInflowMul(r) - MIGRANTSOUT(r) * MigOutFlowMul(r)
            macnt = AMAX(0.0001, macnt)
            MaxMigRate = AMAX(0.0001, MaxMigRate)

            If macnt / POP(r) > MaxMigRate And IY >= 20 Then
                macnt = AMAX(0.0001, macnt)
                MaxMigRate = AMAX(0.0001, MaxMigRate)
                MigInflowMul(r) = MigInflowMul(r) * (0.97 * MaxMigRate / (macnt / POP(r)))
                ' For a projected share of 0.12 against a cap of 0.1, the inflow multiplier scales
                ' by about 0.81 and the outflow multiplier by about 1.22.
                MigOutFlowMul(r) = MigOutFlowMul(r) * (1.02 * (macnt / POP(r)) / MaxMigRate)
            End If

            MigInflowMul(r) = 1
            MigOutFlowMul(r) = 1

            MIGRANTSIN(r) = MIGRANTSIN(r) * MigInflowMul(r)
            MIGRANTSOUT(r) = MIGRANTSOUT(r) * MigOutFlowMul(r)

            totinmigrants += MIGRANTSIN(r)
            totoutmigrants += MIGRANTSOUT(r)

        Next
        ' Both sides scale to the smaller world total; with 100 in and 80 out, inflows scale by
        ' 0.8.
        totmigrants = Amin(totinmigrants, totoutmigrants)
        For r = 1 To NR
            MIGRANTSIN(r) = MIGRANTSIN(r) * totmigrants / AMAX(0.001, totinmigrants)
            MIGRANTSOUT(r) = MIGRANTSOUT(r) * totmigrants / AMAX(0.001, totoutmigrants)

            MIGRANTS(r) = MIGRANTSIN(r) - MIGRANTSOUT(r)
            MIGRATE(r) = MIGRANTS(r) / POP(r) * 100

            POPFOREIGNIN(r) = SPopForeignIn(r)
            POPFOREIGNOUT(r) = SPopForeignOut(r)
            POPFOREIGN(r) = SPopForeign(r)


            ' The inflow stock becomes the survivors of last year's stock plus this year's inflow.
            SPopForeignIn(r) = POPFOREIGNIN(r) * (1 - SCDR(r) / 1000) + MIGRANTSIN(r)

            ratpop = SPopForeignIn(r) / POP(r)

            ' The part of outflow taken from foreign-born residents is the smallest of three
            ' bounds, and it is removed from the inflow stock; the remaining outflow adds to the
            ' outflow stock.
            macnt = Amin(ratpop * SPopForeignOut(r), Amin(ratpop * POP(r), MIGRANTSOUT(r) * SPopForeignIn(r) / POP(r)))
            SPopForeignIn(r) = SPopForeignIn(r) - macnt


            SPopForeignOut(r) = POPFOREIGNOUT(r) * (1 - SCDR(r) / 1000) + (MIGRANTSOUT(r) - macnt)

            SPopForeign(r) = SPopForeignIn(r) - SPopForeignOut(r)

        Next

        ' Dyadic flows are computed after regional totals and foreign-born stocks are final.
        Call MigrationDyadic(context)

        For r = 1 To NR
            SMigrantsIn(r) = MIGRANTSIN(r)
            SMigrantsOut(r) = MIGRANTSOUT(r)
            smigrants(r) = MIGRANTS(r)
        Next
    End Sub

End Module
