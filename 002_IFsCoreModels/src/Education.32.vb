Partial Public Module Education

    Partial Public Class EDUAggregator
        Inherits Commons.DefaultSumAggregator

#Region "Grade spread"
        Private Sub GradeSpread(ByVal sCtry As String, ByVal gndr As Integer, ByVal startcycle As Single, ByVal lencycle As Integer, ByVal Intake As Single?, ByVal Survival As Single?, ByVal Enrollment As Single?, ByRef GradeStudents As Dictionary(Of String, Single?(,)), ByRef GradeDropout As Dictionary(Of String, Single?(,)))

            ' Grades use indices 1 to lencycle, so lencycle cannot exceed 10.
            Dim Stocks(10) As Single?
            Dim a1, a2 As Single?
            Dim base, stockoffset As Single?
            Dim up, down, midinf As Integer
            Dim far As Integer

            'Grade spreading
            Stocks(1) = Intake   'first grade holds the whole intake

            If lencycle = 2 Then
                'In two-year cycles, the second grade holds the rest of twice the enrollment
                Stocks(lencycle) = Commons.AMAX(1, 2 * Enrollment - Stocks(1))
            Else
                'Last grade stock is the share of the intake that survives the cycle
                Stocks(lencycle) = Intake * Survival / 100

                ' Middle grades share what the first and last grades leave of the total.
                ' Example: Enrollment 100, lencycle 4, Intake 120, Survival 80 gives a last
                ' grade of 96, a1 = 280 and a2 = 92.
                a1 = Enrollment * lencycle - Stocks(1)
                a2 = a1 - Stocks(lencycle)  'REMAINING STUDENTS FROM INTERMEDIATE GRADES
                a2 = a2 / (lencycle - 2)

                If lencycle = 3 Then
                    'Three-year cycles: move students from the first and last grades into the middle one when it falls short
                    If (a2 / Intake < Survival / 100) AndAlso ((Enrollment - a2) > 0) Then
                        Stocks(1) = Stocks(1) - CSng(0.5 * (Enrollment - a2))
                        Stocks(lencycle) = Stocks(lencycle) - CSng(0.5 * (Enrollment - a2))
                        a2 = Enrollment
                    End If

                    'Middle grade far above the last one: raise the last grade and recompute the middle one
                    If a2 > Stocks(lencycle) + 30 Then
                        ' Example: a2 150 and last grade 100 give a new last grade of 115.
                        Stocks(lencycle) = (a2 + Stocks(lencycle)) / 2 - 10
                        a2 = (Enrollment * lencycle - Stocks(1) - Stocks(lencycle)) / (lencycle - 2)
                    End If
                End If

                ' An odd cycle has one middle grade, so lencycle 5 gives 3 and 3. An even
                ' cycle has two, so lencycle 4 gives 2 and 3.
                midinf = lencycle \ 2 + 1
                up = midinf
                If lencycle Mod 2 = 0 Then
                    midinf = lencycle \ 2       'LOWER MIDDLE GRADE
                    up = lencycle \ 2 + 1       'UPPER MIDDLE GRADE
                End If

                far = 5  'STEP IN STUDENTS BETWEEN NEIGHBOURING GRADES

                ' Each pass rebuilds the middle grades with a step of far and moves far by 1
                ' until the average grade is within 1 student of Enrollment. Far may go
                ' negative, which makes grades rise through the cycle.
                Do
                    If midinf <> up Then
                        Stocks(midinf) = a2 + far
                        Stocks(up) = a2 - far
                    Else
                        Stocks(midinf) = a2
                        Stocks(up) = Stocks(midinf)
                    End If

                    For down = midinf - 1 To 2 Step -1
                        'INCREASE BACKWARDS FOR GRADES BEFORE THE MIDDLE ONE
                        Stocks(down) = Stocks(down + 1) + far
                    Next

                    ' Keeping later grades at 0.5 or more keeps the dropout divisor above
                    ' zero.
                    For down = up + 1 To lencycle - 1
                        'DECLINE FORWARDS FOR GRADES AFTER THE MIDDLE ONE
                        Stocks(down) = CSng(Commons.AMAX(0.5, Stocks(down - 1) - far))
                    Next

                    'VERIFY IF FAR IS ADEQUATE
                    base = 0
                    For down = 1 To lencycle
                        base = base + Stocks(down)
                    Next down

                    'ADJUST FAR WHILE THE AVERAGE GRADE MISSES ENROLLMENT
                    stockoffset = base / lencycle
                    If stockoffset > (Enrollment + 1) Then
                        far = far - 1
                    ElseIf (base / lencycle) < (Enrollment - 1) Then
                        far = far + 1
                    Else
                        Exit Do
                    End If
                Loop
            End If

            ' Dropout is 1 minus next over current, so 100 then 90 gives 0.10.
            For down = 1 To lencycle - 1
                'Dropout between grades, at least 0.01
                GradeDropout(sCtry)(down, gndr) = CSng(Commons.AMAX(0.01, 1.0! - Stocks(down + 1) / Stocks(down)))
            Next

            For down = 1 To lencycle
                GradeStudents(sCtry)(down, gndr) = Stocks(down)
            Next down

        End Sub
#End Region

    End Class

End Module
