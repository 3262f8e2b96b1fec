' Builds the all-gender (NTot) values of primary and secondary education indicators from their
' male (NM) and female (NF) values, and prepares per-grade primary student rates and first-grade
' overage figures. Most totals are population-weighted averages taken from Population.fagedst at
' the matching age, or from CalcPopFrom1Year over a whole cycle; student and graduate counts are
' simple sums. Each weighted average divides by Commons.AMAX(small constant, weight sum), so when
' both genders have zero weight the total comes out as zero instead of failing.
' ProcessPriNet_new_init fills the PristudentsNet grades that OverAgeCalcNew_new_init later reads
' for the same region and gender. GradeSpread turns cycle intake, survival and enrollment into
' per-grade rates and dropout fractions.
Option Strict Off
Option Explicit On

Partial Public Module Education

    ' Replacement in New_Init
    Private Sub PrimaryTotals_new_init(ByVal R As Integer, ByVal AdultMales As Single, ByVal AdultFemales As Single,
                                       ByVal AdultMales15to24 As Single, ByVal AdultFemales15to24 As Single)
        ' Combines male and female primary indicators for region R into the NTot slot, using the
        ' population at the relevant age as each gender's weight; the gender values must already
        ' be filled in, because each one is read here.
        Dim k As Integer
        Dim MalePopGrade As Single
        Dim FemalePopGrade As Single

        ' Intake rate is weighted by the population at the primary starting age, e.g. male 90 with
        ' 100 people and female 80 with 120 people gives (9000+9600)/220 = 84.55.
        DeclareVars.EDPRIINT(R, Commons.NTot) = (DeclareVars.EDPRIINT(R, Commons.NM) * Population.fagedst(DeclareVars.edpristart(R), R, Commons.NM) +
                DeclareVars.EDPRIINT(R, Commons.NF) * Population.fagedst(DeclareVars.edpristart(R), R, Commons.NF)) /
                Commons.AMAX(0.0000001, Population.fagedst(DeclareVars.edpristart(R), R, Commons.NM) +
                Population.fagedst(DeclareVars.edpristart(R), R, Commons.NF))

        ' Net intake uses the same starting-age weights as gross intake.
        DeclareVars.EDPRIINTN(R, Commons.NTot) = (DeclareVars.EDPRIINTN(R, Commons.NM) * Population.fagedst(DeclareVars.edpristart(R), R, Commons.NM) +
                DeclareVars.EDPRIINTN(R, Commons.NF) * Population.fagedst(DeclareVars.edpristart(R), R, Commons.NF)) /
                Commons.AMAX(0.0000001, Population.fagedst(DeclareVars.edpristart(R), R, Commons.NM) +
                Population.fagedst(DeclareVars.edpristart(R), R, Commons.NF))

        ' Survival is weighted by the number of entrants (intake times starting-age population),
        ' not by population alone, e.g. M 70 with intake 90 and pop 100, F 80 with intake 80 and
        ' pop 120 gives 1398000/18600 = 75.16.
        DeclareVars.EDPRISUR(R, Commons.NTot) = (DeclareVars.EDPRISUR(R, Commons.NM) * DeclareVars.EDPRIINT(R, Commons.NM) *
                Population.fagedst(DeclareVars.edpristart(R), R, Commons.NM) + DeclareVars.EDPRISUR(R, Commons.NF) *
                DeclareVars.EDPRIINT(R, Commons.NF) * Population.fagedst(DeclareVars.edpristart(R), R, Commons.NF)) /
                Commons.AMAX(0.0000001, DeclareVars.EDPRIINT(R, Commons.NM) *
                Population.fagedst(DeclareVars.edpristart(R), R, Commons.NM) + DeclareVars.EDPRIINT(R, Commons.NF) *
                Population.fagedst(DeclareVars.edpristart(R), R, Commons.NF))

        ' Population across the whole primary cycle for each gender, used below as the weight for
        ' the cycle-level gross and net enrollment rates.
        MalePopGrade = CalcPopFrom1Year(CInt(DeclareVars.edpristart(R)), DeclareVars.edprilen(R), R, Commons.NM)

        FemalePopGrade = CalcPopFrom1Year(CInt(DeclareVars.edpristart(R)), DeclareVars.edprilen(R), R, Commons.NF)

        For k = 1 To DeclareVars.edprilen(R)

            Dim TotalStudentsGenM As Double
            Dim TotalStudentsGenF As Double
            Dim TotalPopGradeByAge As Double
            Dim TotalStudentsByAge As Double

            ' Students at grade k per gender, taken as the grade enrollment rate times the
            ' population at age start + k - 1, so grade k is tied to a single age.
            TotalStudentsGenM = DeclareVars.EDPRIENRGGRD(R, k, Commons.NM) * Population.fagedst(DeclareVars.edpristart(R) + k - 1, R, Commons.NM)

            TotalStudentsGenF = DeclareVars.EDPRIENRGGRD(R, k, Commons.NF) * Population.fagedst(DeclareVars.edpristart(R) + k - 1, R, Commons.NF)

            TotalPopGradeByAge = Population.fagedst(DeclareVars.edpristart(R) + k - 1, R, Commons.NM) + Population.fagedst(DeclareVars.edpristart(R) + k - 1, R, Commons.NF)

            TotalStudentsByAge = TotalStudentsGenM + TotalStudentsGenF

            ' The total grade rate is all students over all people of that age, which equals a
            ' population-weighted average of the two gender rates.
            DeclareVars.EDPRIENRGGRD(R, k, Commons.NTot) = (TotalStudentsGenM + TotalStudentsGenF) / Commons.AMAX(0.00001, TotalPopGradeByAge)


            ' The last grade has no dropout entry, so dropout totals run only to edprilen - 1 and
            ' are weighted by students rather than by population.
            If (k < DeclareVars.edprilen(R)) Then
                DeclareVars.EDPRIDRPGRD(R, k, Commons.NTot) = (DeclareVars.EDPRIDRPGRD(R, k, Commons.NM) * TotalStudentsGenM +
                    DeclareVars.EDPRIDRPGRD(R, k, Commons.NF) * TotalStudentsGenF) / Commons.AMAX(0.000001, TotalStudentsByAge)

            End If
        Next

        DeclareVars.EDPRIENRG(R, Commons.NTot) = (DeclareVars.EDPRIENRG(R, Commons.NM) * MalePopGrade +
            DeclareVars.EDPRIENRG(R, Commons.NF) * FemalePopGrade) / Commons.AMAX(0.0000001, MalePopGrade + FemalePopGrade)

        ' Persistence is weighted by the adult counts the caller passes in, not by school-age
        ' population.
        DeclareVars.EDPRIPER(R, Commons.NTot) = (DeclareVars.EDPRIPER(R, Commons.NM) * AdultMales + DeclareVars.EDPRIPER(R, Commons.NF) * AdultFemales) /
            Commons.AMAX(0.0000001, AdultMales + AdultFemales)

        DeclareVars.EDPRIPER15TO24(R, Commons.NTot) = (DeclareVars.EDPRIPER15TO24(R, Commons.NM) * AdultMales15to24 + DeclareVars.EDPRIPER15TO24(R, Commons.NF) * AdultFemales15to24) /
            Commons.AMAX(0.0000001, AdultMales15to24 + AdultFemales15to24)

        ' The combined net enrollment is capped at 100 so that rounding in the weighting cannot
        ' push a percentage above the limit.
        DeclareVars.EDPRIENRN(R, Commons.NTot) = Commons.Amin(100.0!, (DeclareVars.EDPRIENRN(R, Commons.NM) * MalePopGrade + DeclareVars.EDPRIENRN(R, Commons.NF) * FemalePopGrade) /
           Commons.AMAX(0.0000001, MalePopGrade + FemalePopGrade))

        ' Completion is weighted by the population at the first age after primary (start +
        ' length).
        DeclareVars.EDPRICR(R, Commons.NTot) = (DeclareVars.EDPRICR(R, Commons.NM) * Population.fagedst(DeclareVars.edpristart(R) + DeclareVars.edprilen(R), R, Commons.NM) +
                DeclareVars.EDPRICR(R, Commons.NF) * Population.fagedst(DeclareVars.edpristart(R) + DeclareVars.edprilen(R), R, Commons.NF)) /
                Commons.AMAX(0.0000001, Population.fagedst(DeclareVars.edpristart(R) + DeclareVars.edprilen(R), R, Commons.NM) + Population.fagedst(DeclareVars.edpristart(R) + DeclareVars.edprilen(R), R, Commons.NF))

    End Sub
    ' Replacement in New_Init
    Private Sub ProcessPriNet_new_init(ByVal R As Integer, ByVal gndr As Integer, ByRef PriIntNShift As Single,
                ByRef PriEnrNShift As Single, ByVal savepridropoutnet As Single, ByRef PristudentsNet(,,) As Single,
                ByVal drpoutgr() As Single, ByVal pripopgndr As Single, ByVal context As IFs.Data.IForecastContext)
        ' For one region and gender, measures how far the data's net intake sits from the
        ' GDP-per-capita model value, then converts gross per-grade student rates into net rates
        ' whose weighted sum matches the net enrollment rate.
        Dim MdlStdPriNShift As Single
        Dim Prienroll As Single
        Dim PriProjGradeLmt As Double
        Dim ScDumPriStudentsByGender As Double
        Dim IGrade As Integer

        'IF PS-NETINTAKE AND PS-INTAKE USED, THIS WILL REFLECT CHANGES IN OVERAGE
        If gndr = 1 Then

            ' Historic mode reads a fixed-name table; otherwise the table name carries the base
            ' year and is passed through getFunctionNameYrOrMstRct before the lookup, and the
            ' looked-up value is returned in MdlStdPriNShift.
            If context.HistoricMode Then
                Commons.XYTABL("GDP/Capita (PPP) Versus Primary Net Intake Rate Male(1992)", DeclareVars.GDPPCP(R), MdlStdPriNShift, context)
            Else
                TbName =
                "GDP/Capita (PPP 2011) Versus Primary Net Intake Rate Male (" & Commons.BaseYear & ") Log"
                TbName = Commons.getFunctionNameYrOrMstRct(TbName, Commons.BaseYear, context)
                Commons.XYTABL(TbName, DeclareVars.GDPPCP(R), MdlStdPriNShift, context)
            End If

        Else

            If context.HistoricMode Then
                Commons.XYTABL("GDP/Capita (PPP) Versus Primary Net Intake Rate Female(1992)", DeclareVars.GDPPCP(R), MdlStdPriNShift, context)
            Else
                TbName =
                "GDP/Capita (PPP 2011) Versus Primary Net Intake Rate Female (" & Commons.BaseYear & ") Log"
                TbName = Commons.getFunctionNameYrOrMstRct(TbName, Commons.BaseYear, context)
                Commons.XYTABL(TbName, DeclareVars.GDPPCP(R), MdlStdPriNShift, context)
            End If

        End If

        ' The shift is the gap between observed net intake and the model value for this GDP per
        ' capita; it is returned ByRef to the caller.
        PriIntNShift = DeclareVars.EDPRIINTN(R, gndr) - MdlStdPriNShift
        ' The net-to-gross ratio is capped at 1 so that net grade rates never exceed the gross
        ' ones; a zero gross enrollment value is not guarded here.
        Prienroll = Commons.Amin(1.0!, (DeclareVars.EDPRIENRN(R, gndr) / DeclareVars.EDPRIENRG(R, gndr)))
        ' First-grade net rate is the larger of net intake and the scaled gross first-grade rate,
        ' so it can never fall below net intake.
        PristudentsNet(1, R, gndr) = Commons.AMAX(DeclareVars.EDPRIINTN(R, gndr), (pristudents(1, R, gndr) * Prienroll))
        'Adjust NonIntake Grades if necessary
        Dim PriNonIntakeGrades As Single

        PriNonIntakeGrades = 0.0

        ' Grades 2 onward are first scaled by the same ratio, and their population-weighted
        ' student sum is kept as the base for the rescaling below.
        For IGrade = 2 To DeclareVars.edprilen(R)
            PristudentsNet(IGrade, R, gndr) = pristudents(IGrade, R, gndr) * Prienroll
            PriNonIntakeGrades = PriNonIntakeGrades + Population.fagedst(DeclareVars.edpristart(R) + IGrade - 1, R, gndr) * PristudentsNet(IGrade, R, gndr)
        Next IGrade

        ' Net students still to be placed outside grade 1: total net enrolled (rate times
        ' primary-age population) less the students already placed in grade 1.
        ScDumPriStudentsByGender = DeclareVars.EDPRIENRN(R, gndr) * DeclareVars.POPEDPRI(R, gndr) - Population.fagedst(DeclareVars.edpristart(R), R, gndr) * PristudentsNet(1, R, gndr)

        For IGrade = 2 To DeclareVars.edprilen(R)
            ' Rescales grades 2 onward so their weighted sum equals that residual, e.g. a residual
            ' of 39000 against a sum of 30000 multiplies each grade by 1.3; grade 1 is left
            ' unchanged.
            PristudentsNet(IGrade, R, gndr) = (PristudentsNet(IGrade, R, gndr) * ScDumPriStudentsByGender / Commons.AMAX(0.0000001, PriNonIntakeGrades))
        Next IGrade

        'TO INCLUDE PRIMARY STUDENTS ENROLLED IN GRADES NOT SPECIFIED
        PriProjGradeLmt = 0

        For IGrade = 1 To DeclareVars.edprilen(R)
            PriProjGradeLmt = PriProjGradeLmt + Population.fagedst(DeclareVars.edpristart(R) + IGrade - 1, R, gndr) * PristudentsNet(IGrade, R, gndr) / 100
        Next IGrade

    End Sub
    ''' <summary>
    ''' For one region and gender, estimates how many primary-age people are out of school and turns
    ''' that count into a first-grade overage count and percentage; it reads PristudentsNet, so
    ''' ProcessPriNet_new_init must already have run for the same region and gender.
    ''' </summary>
    Private Sub OverAgeCalcNew_new_init(ByVal R As Integer, ByVal gndr As Integer)
        Dim popby7 As Double
        Dim popin7thgr As Double
        Dim drpoutover5 As Double
        Dim popin6thgr As Double
        Dim drpoutunder5 As Double
        Dim popuptoby17 As Double
        Dim oisch As Double
        Dim IGrade As Integer

        ' Computing poverage to accommodate changes in PrimaryNetIntakeAssumptions

        'counting population present by starting age of 6
        'this is needed to account for changes in the intake and the intake net

        'pop already enrolled in 7th grade that didn't enroll by age 7
        popby7 = Population.fagedst(DeclareVars.edpristart(R), R, gndr) * (100 - sedpriintn(R, gndr)) / 100

        'pop still enrolled by age 7
        popin7thgr = Population.fagedst(DeclareVars.edpristart(R), R, gndr) * (PristudentsNet(1, R, gndr) - sedpriintn(R, gndr)) / 100

        ' Population of the ages for grades 2 onward, compared below with the net students counted
        ' in those grades.
        popuptoby17 = 0

        ' Each grade adds its net students (rate times population at its age / 100) to the running
        ' enrolled count.
        For IGrade = 2 To DeclareVars.edprilen(R)
            popin6thgr = Population.fagedst(DeclareVars.edpristart(R) + IGrade - 1, R, gndr) * PristudentsNet(IGrade, R, gndr) / 100
            popin7thgr = popin7thgr + popin6thgr
            popuptoby17 = popuptoby17 + Population.fagedst(DeclareVars.edpristart(R) + IGrade - 1, R, gndr)
        Next IGrade

        'pop who will not transition to age 7 because they will drop out by age 6
        drpoutover5 = Commons.AMAX(0, popuptoby17 - popin7thgr)

        'pop dropping out by age 6 which we'll multiply by the percentage of students who are overage in 7th grade
        'current student enrollment*overage pct.
        drpoutunder5 = 0
        ' Dropouts are summed over every grade except the last, each as gross rate times dropout
        ' rate times population at that grade's age, divided by 100.
        For IGrade = 1 To DeclareVars.edprilen(R) - 1
            drpoutunder5 = drpoutunder5 + (pristudents(IGrade, R, gndr) * EdPriDropoutByGrade(IGrade, R, gndr) *
            Population.fagedst(CInt(DeclareVars.edpristart(R)) + IGrade - 1, R, gndr)) / 100
        Next IGrade

        ' The overage pool counts late non-entrants plus both dropout groups, while the
        ' out-of-school total stored next leaves out the late non-entrants.
        oisch = popby7 + drpoutover5 + drpoutunder5
        sOutofSchoolTot(R, gndr) = drpoutover5 + drpoutunder5

        ' RetGr1Pcnt above 1 passes 1 and 5 to ConvergeOverTime1; otherwise the target passed is
        ' 1.5 times RetGr1Pcnt capped at 1, over 10.
        If RetGr1Pcnt(R, gndr) > 1 Then
            'calc overage pct constraint
            OverageInGr1Count(R, gndr) = CSng(oisch * Commons.ConvergeOverTime1(RetGr1Pcnt(R, gndr), 1, 5))
        Else

            OverageInGr1Count(R, gndr) =
                oisch * Commons.ConvergeOverTime1(RetGr1Pcnt(R, gndr), Commons.Amin(1.0#,
                (RetGr1Pcnt(R, gndr)) * 1.5), 10)

            ' The count is multiplied by the net intake multiplier, taking the NGender entry
            ' unless it equals 1 and the gender's own entry otherwise, then held between 1% and
            ' 90% of the overage pool.
            OverageInGr1Count(R, gndr) =
                CSng(Commons.Amin(oisch * 0.9,
                Commons.AMAX(0.01 * oisch,
                OverageInGr1Count(R, gndr) * If(DeclareVars.edpriintnm(R, Commons.NGender) <> 1.0F, DeclareVars.edpriintnm(R, Commons.NGender), DeclareVars.edpriintnm(R, gndr)))))
        End If

        ' Expressed as a percentage of the population at the primary starting age.
        OverageInGr1Pcnt(R, gndr) = 100 * (OverageInGr1Count(R, gndr)) / Population.fagedst(DeclareVars.edpristart(R), R, gndr)

        ' Copies the current age distribution of every age for this region and gender into
        ' sfagedst.
        For IAge = 1 To Commons.NAges
            sfagedst(IAge, R, gndr) = Population.fagedst(IAge, R, gndr)
        Next IAge

    End Sub
    ''' <summary>
    ''' Spreads a cycle's intake, survival and average enrollment into per-grade student rates and
    ''' dropout fractions; grades sit in a 0 to 10 array, so lencycle can be at most 10.
    ''' </summary>
    Private Sub GradeSpread(ByVal R As Integer, ByVal gndr As Integer, ByVal startcycle As Single, ByVal lencycle As Integer, ByVal Intake As Single, ByVal Survival As Single,
            ByVal Enrollment As Single, ByRef GradeStudents(,,) As Single, ByRef GradeDropout(,,) As Single)

        ' this routine spreads students and drop out fractions into grade levels
        ' intake reflects the intake at startcycle
        ' assumption is linear increase in enrollment across all grades up to the last grade
        ' last grade is set equal to the intake times the survival

        Dim Students(10) As Single
        Dim AvgStudents As Single
        Dim BaseGrade As Integer
        Dim Grade1 As Integer
        Dim Grade2 As Integer
        Dim Incr As Integer

        ' Grade 1 always equals the intake at the start of the cycle.
        Students(1) = Intake

        ' With two grades, grade 2 is set so that the mean of both grades equals Enrollment, with
        ' a floor of 1.
        If lencycle = 2 Then
            Students(lencycle) = Commons.AMAX(1.0!, 2.0! * Enrollment - Students(1))
        Else

            'initial basis is linear increase to final grade where students = intake*survival
            Students(lencycle) = Intake * Survival / 100
            ' Average of the middle grades that keeps the cycle mean at Enrollment, e.g. length 6,
            ' intake 100, survival 80, enrollment 90: last grade 80 and average (540-100-80)/4 =
            ' 90.
            AvgStudents = (Enrollment * lencycle - Students(1) - Students(lencycle)) / (lencycle - 2)
            'AvgStudents reflects average number of students in the intervening grades
            BaseGrade = (lencycle \ 2) + 1
            ' An odd length has one middle grade, while an even length has two adjacent middle
            ' grades that straddle the average.
            Grade1 = BaseGrade
            Grade2 = Grade1
            If (lencycle Mod 2 = 0) Then
                Grade1 = lencycle \ 2
                Grade2 = (lencycle \ 2) + 1
            End If
            ' Incr is the fixed step between neighbouring grades; lower grades gain it and higher
            ' grades lose it.
            Incr = 5

            Dim Tot As Single

            ' In the worked example, Incr 5 gives 100,100,95,85,80,80 with mean 90, so the loop
            ' exits after one pass; the steps are symmetric around the average, so only the 0.5
            ' floor or the first test can move the mean away from Enrollment.
            Do
                'counts up from the base grade in both directions - applies the increment (linear slope) equally in both directions
                If Grade1 <> Grade2 Then
                    Students(Grade1) = AvgStudents + Incr
                    Students(Grade2) = AvgStudents - Incr
                Else 'odd number of grades - final value set below
                    Students(Grade1) = AvgStudents
                    Students(Grade2) = Students(Grade1)
                End If
                For IGrade = Grade1 - 1 To 2 Step -1
                    Students(IGrade) = Students(IGrade + 1) + Incr
                Next

                For IGrade = Grade2 + 1 To lencycle - 1
                    ' Grades past the middle are floored at 0.5, which raises the total whenever
                    ' the slope would drive them lower.
                    Students(IGrade) = Commons.AMAX(0.5, Students(IGrade - 1) - Incr)
                Next

                Tot = 0.0

                For IGrade = 1 To lencycle
                    Tot = Tot + Students(IGrade)
                Next IGrade

                'test for convergence
                If (Tot / lencycle > Enrollment + 1) Then
                    ' Incr is an integer changed by 1 on each pass until the mean lies within 1 of
                    ' Enrollment; it can become zero or negative.
                    Incr = Incr - 1
                ElseIf (Tot / lencycle < Enrollment - 1) Then
                    Incr = Incr + 1
                Else
                    Exit Do
                End If
            Loop

        End If

        ' Dropout for each grade is the fractional drop to the next grade, e.g. 100 to 95 gives
        ' 0.05, floored at -0.5 when the next grade is larger; the last grade gets none.
        For IGrade = 1 To lencycle - 1
            GradeDropout(IGrade, R, gndr) = Commons.AMAX(-0.5, 1 - Students(IGrade + 1) / Students(IGrade))
        Next

        For IGrade = 1 To lencycle
            GradeStudents(IGrade, R, gndr) = Students(IGrade)
        Next IGrade

    End Sub
    'For singles
    'Replacement in New_Init and Intall should have identical results, with tolerances
    Private Sub GradeSpread(ByVal sCountryName As String, ByVal gndr As Integer,
        ByVal startcycle As Single?, ByVal lencycle As Integer, ByVal Intake As Single?,
        ByVal Survival As Single?, ByVal Enrollment As Single?,
        ByVal GradeStudents As Dictionary(Of String, Single?(,)), ByVal GradeDropout As Dictionary(Of String, Single?(,)))

        ' this routine spreads students and drop out fractions into grade levels
        ' intake reflects the intake at startcycle
        ' assumption is linear increase in enrollment across all grades up to the last grade
        ' last grade is set equal to the intake times the survival

        Dim Students(10) As Single
        ' Uses the same algorithm as the array overload, but takes nullable inputs and writes into
        ' arrays looked up by country name and indexed by (grade, gender).
        Dim AvgStudents As Single?
        Dim BaseGrade As Integer
        Dim Grade1 As Integer
        Dim Grade2 As Integer
        Dim Incr As Integer

        ' Intake must have a value: .Value on an empty nullable throws InvalidOperationException,
        ' and arithmetic with a Nothing operand yields Nothing, so Survival and Enrollment need
        ' values too.
        Students(1) = Intake.Value

        If lencycle = 2 Then
            Students(lencycle) = Commons.AMAX(1.0!, 2.0! * Enrollment - Students(1)).Value
        Else

            'initial basis is linear increase to final grade where students = intake*survival
            Students(lencycle) = (Intake * Survival / 100.0!).Value
            ' Nullable arithmetic here gives a Single?, which is read back through .Value in the
            ' loop.
            AvgStudents = (Enrollment * lencycle - Students(1) - Students(lencycle)) / (lencycle - 2)
            'AvgStudents reflects average number of students in the intervening grades
            BaseGrade = (lencycle \ 2) + 1
            Grade1 = BaseGrade
            Grade2 = Grade1
            If (lencycle Mod 2 = 0) Then
                Grade1 = lencycle \ 2
                Grade2 = (lencycle \ 2) + 1
            End If
            Incr = 5

            Dim Tot As Single

            Do
                'counts up from the base grade in both directions - applies the increment (linear slope) equally in both directions
                If Grade1 <> Grade2 Then
                    Students(Grade1) = (AvgStudents + Incr).Value
                    Students(Grade2) = (AvgStudents - Incr).Value
                Else 'odd number of grades - final value set below
                    Students(Grade1) = AvgStudents.Value
                    Students(Grade2) = Students(Grade1)
                End If
                For IGrade = Grade1 - 1 To 2 Step -1
                    Students(IGrade) = Students(IGrade + 1) + Incr
                Next

                For IGrade = Grade2 + 1 To lencycle - 1
                    Students(IGrade) = Commons.AMAX(0.5, Students(IGrade - 1) - Incr)
                Next

                Tot = 0.0

                For IGrade = 1 To lencycle
                    Tot = Tot + Students(IGrade)
                Next IGrade

                'test for convergence
                If (Tot / lencycle > Enrollment + 1) Then
                    Incr = Incr - 1
                ElseIf (Tot / lencycle < Enrollment - 1) Then
                    Incr = Incr + 1
                Else
                    Exit Do
                End If
            Loop

        End If

        For IGrade = 1 To lencycle - 1
            ' sCountryName must already be a key in both dictionaries, or the indexer throws
            ' KeyNotFoundException.
            GradeDropout(sCountryName)(IGrade, gndr) = Commons.AMAX(-0.5, 1 - Students(IGrade + 1) / Students(IGrade))
        Next

        For IGrade = 1 To lencycle
            GradeStudents(sCountryName)(IGrade, gndr) = Students(IGrade)
        Next IGrade

    End Sub
    'Replacement in New_Init
    Private Sub SecondaryTotals_New_Init(ByVal R As Integer, ByVal AdultMales As Single, ByVal AdultFemales As Single,
                 ByVal SecLowrLGGenM As Single, ByVal SecLowrLGGenF As Single, ByVal AdultMales15to24 As Single, ByVal AdultFemales15to24 As Single,
                 ByVal AdultMales20to24 As Single, ByVal AdultFemales20to24 As Single)
        ' Combines male and female lower secondary, upper secondary and overall secondary
        ' indicators for region R into NTot, weighting each by the population at the age or ages
        ' where it applies.
        Dim MFstudy As Single
        Dim FFStudy As Single
        Dim SkewMF As Single
        Dim SkewFF As Single
        Dim MalePopGrade As Single
        Dim FemalePopGrade As Single
        Dim MalePopGradeSecE As Single
        Dim FemalePopGradeSecE As Single
        Dim TotalDenom As Single
        Dim DataYr As Integer
        Dim DataYrEnd As Integer
        Dim SecUpprGrRateGenM As Double
        Dim SecUpprGrRateGenF As Double
        Dim SecLowrCmTrnSattGenM As Single
        Dim SecLowrCmTrnSattGenF As Single
        Dim IGrade As Integer

        ' DataYr here is an age: the first lower-secondary age, just after primary ends.
        DataYr = DeclareVars.edpristart(R) + DeclareVars.edprilen(R)

        ' Student and graduate counts are simple male plus female sums, not averages.
        DeclareVars.EDSECLOWRTOT(R, Commons.NTot) = DeclareVars.EDSECLOWRTOT(R, Commons.NM) + DeclareVars.EDSECLOWRTOT(R, Commons.NF)

        DeclareVars.EDSECLOWRGRADS(R, Commons.NTot) = DeclareVars.EDSECLOWRGRADS(R, Commons.NM) + DeclareVars.EDSECLOWRGRADS(R, Commons.NF)

        ' Lower-secondary transition is weighted by the population at the first lower-secondary
        ' age.
        DeclareVars.EDSECLOWRTRAN(R, Commons.NTot) = (DeclareVars.EDSECLOWRTRAN(R, Commons.NM) * Population.fagedst(DataYr, R, Commons.NM) +
                   DeclareVars.EDSECLOWRTRAN(R, Commons.NF) * Population.fagedst(DataYr, R, Commons.NF)) /
                   Commons.AMAX(0.0000001, Population.fagedst(DataYr, R, Commons.NM) + Population.fagedst(DataYr, R, Commons.NF))

        MFstudy = DeclareVars.EDSECLOWRTRAN(R, Commons.NM) * DeclareVars.EDPRICR(R, Commons.NM)

        FFStudy = DeclareVars.EDSECLOWRTRAN(R, Commons.NF) * DeclareVars.EDPRICR(R, Commons.NF)

        ' Lower-secondary cycle populations weight its gross enrollment, its vocational share and,
        ' together with the primary cycle, the basic enrollment.
        MalePopGrade = CalcPopFrom1Year(DataYr, DeclareVars.edseclowrlen(R), R, Commons.NM)
        FemalePopGrade = CalcPopFrom1Year(DataYr, DeclareVars.edseclowrlen(R), R, Commons.NF)

        DeclareVars.EDSECLOWRENRG(R, Commons.NTot) = ((DeclareVars.EDSECLOWRENRG(R, Commons.NM) * MalePopGrade + DeclareVars.EDSECLOWRENRG(R, Commons.NF) * FemalePopGrade) /
                    Commons.AMAX(0.0000001, MalePopGrade + FemalePopGrade))

        For IGrade = 1 To DeclareVars.edseclowrlen(R)

            Dim TotalStudentsGenM As Double
            Dim TotalStudentsGenF As Double
            Dim TotalPopGradeByAge As Double
            Dim TotalStudentsByAge As Double

            TotalStudentsGenM = DeclareVars.EDSECLOWRENRGGRD(R, IGrade, Commons.NM) * Population.fagedst(DataYr + IGrade - 1, R, Commons.NM)

            TotalStudentsGenF = DeclareVars.EDSECLOWRENRGGRD(R, IGrade, Commons.NF) * Population.fagedst(DataYr + IGrade - 1, R, Commons.NF)

            TotalPopGradeByAge = Population.fagedst(DataYr + IGrade - 1, R, Commons.NM) + Population.fagedst(DataYr + IGrade - 1, R, Commons.NF)

            TotalStudentsByAge = TotalStudentsGenM + TotalStudentsGenF

            ' As in primary, each grade is tied to one age, DataYr + IGrade - 1, and dropout
            ' totals skip the last grade.
            DeclareVars.EDSECLOWRENRGGRD(R, IGrade, Commons.NTot) = (TotalStudentsGenM + TotalStudentsGenF) / Commons.AMAX(0.00001, TotalPopGradeByAge)

            If (IGrade < DeclareVars.edseclowrlen(R)) Then
                DeclareVars.EDSECLOWRDRPGRD(R, IGrade, Commons.NTot) = (DeclareVars.EDSECLOWRDRPGRD(R, IGrade, Commons.NM) * TotalStudentsGenM +
                    DeclareVars.EDSECLOWRDRPGRD(R, IGrade, Commons.NF) * TotalStudentsGenF) / Commons.AMAX(0.000001, TotalStudentsByAge)
            End If
        Next IGrade

        DeclareVars.EDSECLOWRVOC(R, Commons.NTot) = (DeclareVars.EDSECLOWRVOC(R, Commons.NM) * MalePopGrade + DeclareVars.EDSECLOWRVOC(R, Commons.NF) * FemalePopGrade) /
              Commons.AMAX(0.0000001, MalePopGrade + FemalePopGrade)

        ' Basic-education weights are the primary cycle population plus the lower-secondary cycle
        ' population for each gender.
        SkewMF = CalcPopFrom1Year(DeclareVars.edpristart(R), DeclareVars.edprilen(R), R, Commons.NM)
        SkewFF = CalcPopFrom1Year(DeclareVars.edpristart(R), DeclareVars.edprilen(R), R, Commons.NF)

        SkewMF = SkewMF + MalePopGrade
        SkewFF = SkewFF + FemalePopGrade

        DeclareVars.EDBASENRG(R, Commons.NTot) = (DeclareVars.EDBASENRG(R, Commons.NM) * SkewMF + DeclareVars.EDBASENRG(R, Commons.NF) * SkewFF) /
            Commons.AMAX(0.0000001, SkewMF + SkewFF)

        ' Lower-secondary graduation is weighted by the population at the first age after lower
        ' secondary.
        SecUpprGrRateGenM = Population.fagedst(DataYr + DeclareVars.edseclowrlen(R), R, Commons.NM)
        SecUpprGrRateGenF = Population.fagedst(DataYr + DeclareVars.edseclowrlen(R), R, Commons.NF)

        DeclareVars.EDSECLOWRGRATE(R, Commons.NTot) = (DeclareVars.EDSECLOWRGRATE(R, Commons.NM) * SecUpprGrRateGenM +
            DeclareVars.EDSECLOWRGRATE(R, Commons.NF) * SecUpprGrRateGenF) / Commons.AMAX(0.0000001, SecUpprGrRateGenM + SecUpprGrRateGenF)

        ' First upper-secondary age: primary start plus primary length plus lower-secondary
        ' length.
        DataYrEnd = DeclareVars.edpristart(R) + DeclareVars.edprilen(R) + DeclareVars.edseclowrlen(R)

        DeclareVars.EDSECUPPRTRAN(R, Commons.NTot) = (DeclareVars.EDSECUPPRTRAN(R, Commons.NM) * Population.fagedst(DataYrEnd, R, Commons.NM) +
                    DeclareVars.EDSECUPPRTRAN(R, Commons.NF) * Population.fagedst(DataYrEnd, R, Commons.NF)) /
                      Commons.AMAX(0.0000001, Population.fagedst(DataYrEnd, R, Commons.NM) + Population.fagedst(DataYrEnd, R, Commons.NF))

        SecLowrCmTrnSattGenM = DeclareVars.EDSECUPPRTRAN(R, Commons.NM) * SecLowrLGGenM
        SecLowrCmTrnSattGenF = DeclareVars.EDSECUPPRTRAN(R, Commons.NF) * SecLowrLGGenF

        ' Upper-secondary cycle populations weight its gross enrollment and vocational share.
        MalePopGradeSecE = CalcPopFrom1Year(DataYrEnd, DeclareVars.edsecupprlen(R), R, Commons.NM)
        FemalePopGradeSecE = CalcPopFrom1Year(DataYrEnd, DeclareVars.edsecupprlen(R), R, Commons.NF)

        DeclareVars.EDSECUPPRENRG(R, Commons.NTot) = (DeclareVars.EDSECUPPRENRG(R, Commons.NM) * MalePopGradeSecE +
                              DeclareVars.EDSECUPPRENRG(R, Commons.NF) * FemalePopGradeSecE) / Commons.AMAX(0.0000001, MalePopGradeSecE + FemalePopGradeSecE)

        DeclareVars.EDSECUPPRVOC(R, Commons.NTot) = (DeclareVars.EDSECUPPRVOC(R, Commons.NM) * MalePopGradeSecE + DeclareVars.EDSECUPPRVOC(R, Commons.NF) * FemalePopGradeSecE) /
                               Commons.AMAX(0.0000001, MalePopGradeSecE + FemalePopGradeSecE)

        ' Upper-secondary graduation is weighted by the population at the first age after upper
        ' secondary.
        SecUpprGrRateGenM = Population.fagedst(DataYrEnd + DeclareVars.edsecupprlen(R), R, Commons.NM)
        SecUpprGrRateGenF = Population.fagedst(DataYrEnd + DeclareVars.edsecupprlen(R), R, Commons.NF)

        DeclareVars.EDSECUPPRGRATE(R, Commons.NTot) =
        (DeclareVars.EDSECUPPRGRATE(R, Commons.NM) * SecUpprGrRateGenM + DeclareVars.EDSECUPPRGRATE(R, Commons.NF) * SecUpprGrRateGenF) /
                                                            Commons.AMAX(0.0000001, SecUpprGrRateGenM + SecUpprGrRateGenF)

        DeclareVars.EDSECUPPRTOT(R, Commons.NTot) = DeclareVars.EDSECUPPRTOT(R, Commons.NM) + DeclareVars.EDSECUPPRTOT(R, Commons.NF)
        DeclareVars.EDSECUPPRGRADS(R, Commons.NTot) = DeclareVars.EDSECUPPRGRADS(R, Commons.NM) + DeclareVars.EDSECUPPRGRADS(R, Commons.NF)

        Dim EnrollByGenderTempM As Single
        Dim EnrollByGenderTempF As Single
        Dim EnrollByGenderTot As Single

        EnrollByGenderTempM = DeclareVars.EDSECENRN(R, Commons.NM)
        EnrollByGenderTempF = DeclareVars.EDSECENRN(R, Commons.NF)

        ' DataYr is reused as the combined secondary length, so overall secondary enrollment is
        ' weighted by the population from secStart(R) across both secondary cycles.
        DataYr = DeclareVars.edseclowrlen(R) + DeclareVars.edsecupprlen(R)
        MalePopGrade = CalcPopFrom1Year(secStart(R), DataYr, R, Commons.NM)
        FemalePopGrade = CalcPopFrom1Year(secStart(R), DataYr, R, Commons.NF)

        DeclareVars.EDSECENRN(R, Commons.NTot) = ((EnrollByGenderTempM * MalePopGrade) + (EnrollByGenderTempF * FemalePopGrade)) /
            Commons.AMAX(0.0000001, MalePopGrade + FemalePopGrade)

        ' Gross secondary enrollment uses the same whole-secondary population weights as net
        ' enrollment.
        EnrollByGenderTot = ((DeclareVars.EDSECENRG(R, Commons.NM) * MalePopGrade) + (DeclareVars.EDSECENRG(R, Commons.NF) * FemalePopGrade)) /
            Commons.AMAX(0.0000001, MalePopGrade + FemalePopGrade)

        DeclareVars.EDSECENRG(R, Commons.NTot) = EnrollByGenderTot

        ' Persistence totals use the adult counts passed in for each age band, with each
        ' denominator guarded against zero.
        TotalDenom = Commons.AMAX(0.0000001, AdultMales + AdultFemales)

        DeclareVars.EDSECPER(R, Commons.NTot) = (DeclareVars.EDSECPER(R, Commons.NM) * AdultMales + DeclareVars.EDSECPER(R, Commons.NF) * AdultFemales) / TotalDenom

        TotalDenom = Commons.AMAX(0.0000001, AdultMales15to24 + AdultFemales15to24)

        DeclareVars.EDSECPER15TO24(R, Commons.NTot) = (DeclareVars.EDSECPER15TO24(R, Commons.NM) * AdultMales15to24 + DeclareVars.EDSECPER15TO24(R, Commons.NF) * AdultFemales15to24) / TotalDenom

        TotalDenom = Commons.AMAX(0.0000001, AdultMales20to24 + AdultFemales20to24)

        DeclareVars.EDSECPER20TO24(R, Commons.NTot) = (DeclareVars.EDSECPER20TO24(R, Commons.NM) * AdultMales20to24 + DeclareVars.EDSECPER20TO24(R, Commons.NF) * AdultFemales20to24) / TotalDenom

    End Sub

End Module
