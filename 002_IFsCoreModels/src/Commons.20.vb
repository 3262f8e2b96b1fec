Imports System.Math

Imports NLog

Imports IFs.Data

Partial Public Module Commons

    ' IFParms which control various aspects of the simulation.
    ' Dictionaries of coefficients, arrays of IRegression elements,
    ' and arrays of IPoint structures, keyed by TableFunctionName (TFs).

    ''' <summary>
    ''' Builds a flat offset into data laid out year-major, then Dim1, Dim2, Dim3, each
    ''' dimension 1-based. A dimension of 0 means "not given" and also stops the deeper ones
    ''' from counting, so Dim2 is ignored when Dim1 is 0.
    ''' </summary>
    Public Function getDataFrameIdxFromDims(
            ByVal [Year] As Short, ByVal FirstYear As Short,
            Optional ByVal Dim1 As Short = 0, Optional ByVal Dim1Size As Short = 1,
            Optional ByVal Dim2 As Short = 0, Optional ByVal Dim2Size As Short = 1,
            Optional ByVal Dim3 As Short = 0, Optional ByVal Dim3Size As Short = 1) As Integer

        ' Each year spans Dim1Size*Dim2Size*Dim3Size slots, and a Year before FirstYear yields
        ' a negative offset. Example: Year = FirstYear+2, sizes 3,4,1 and dims 2,3,0 give 2*12
        ' + 4*1 + 1*2 = 30.
        getDataFrameIdxFromDims = CInt([Year] - FirstYear) * Dim1Size * Dim2Size * Dim3Size

        If Dim1 > 0 Then
            ' Dim2Size*Dim3Size is multiplied as Short, so the product must stay within 32767
            ' or an OverflowException is thrown.
            getDataFrameIdxFromDims = getDataFrameIdxFromDims + CShort(Dim2Size * Dim3Size) * (Dim1 - 1)
            If Dim2 > 0 Then
                getDataFrameIdxFromDims = getDataFrameIdxFromDims + Dim3Size * (Dim2 - 1)
                If Dim3 > 0 Then
                    getDataFrameIdxFromDims = getDataFrameIdxFromDims + (Dim3 - 1)
                End If
            End If
        End If

    End Function

#Region "IRegressions and IPoints"

    ''' <summary>
    ''' Nullable and Double inputs: IndVar is converted to Single and the Single forms below are
    ''' used. A missing IndVar throws InvalidOperationException before any lookup.
    ''' </summary>
    Public Sub XYTABL(ByVal TFName As String, ByVal IndVar As Single?, ByRef DepVar As Single, ByVal context As IRebuildFacade)
        XYTABL(TFName, IndVar.Value, DepVar, context)
    End Sub

    Public Sub XYTABL(ByVal TFName As String, ByVal IndVar As Double, ByRef DepVar As Single, ByVal context As IForecastContext)
        XYTABL(TFName, CSng(IndVar), DepVar, context)
    End Sub

    ''' <summary>
    ''' Evaluates single-input function TFName at IndVar into DepVar, reading coefficients
    ''' stored under sequence 1 ("1-a", "1-b1".."1-b9") from RegCoeffs. On an empty point list
    ''' or any exception, DepVar keeps the value passed in.
    ''' </summary>
    Public Sub XYTABL(
            ByVal TFName As String,
            ByVal IndVar As Single,
            ByRef DepVar As Single,
            ByVal context As IForecastContext)

        Try

            'XYTABL Module
            'The subroutine begins by getting the functional form
            'of the table. The function first checks if the form has a
            'non-zero value for the coefficient b9. If b9 <> 0 then
            'a logit transformation function is used.  The logit version
            'also checks to see if there is a constant coefficient a.
            'If no constant is present a zero is assigned to that term.
            'Next the coeffiecents for the table are loaded and tested
            'against zero.  If a coeffiecent in not present then it has
            'the value of zero, i.e. the polynomail is truncated. All
            'coeffiecents that have a value of one or more defined a
            'polynomial that ends at the leading coeff.  In this manner
            'any polynomial form from 1 to 8 can be evaluated.
            'Once all the values have been assigned the logic returns
            'to check if b9 was zero.  If it is zero the program will
            'used piecewise linear interpolation to calculate the
            'Y values.  First it checks for values that are out of
            'bounds.  In this case a value outside the limit is
            'assigned the Y value of the bound. Inbounds x values
            ' are processed linearly.

            Dim Parms As Dictionary(Of String, Double) = RegCoeffs(TFName)

            Dim blnAllOK As Boolean = True
            Dim tempb9 As Double? = If(Parms.ContainsKey("1-b9"), Parms("1-b9"), 0.0)
            If Not tempb9.HasValue Then tempb9 = 0.0

            Dim tempa As Double? = 0.0
            If Parms.ContainsKey("1-a") Then
                tempa = Parms("1-a")
                If Not tempa.HasValue Then tempa = 0.0
            End If
            Dim tempb(8) As Double?
            For idx = 1 To 8
                'note this is an additive adjustment of the regression coefficients
                If Parms.ContainsKey("1-b" & idx.ToString) Then
                    tempb(idx) = Parms("1-b" & idx.ToString)
                    If Not tempb(idx).HasValue Then tempb(idx) = 0.0
                    ' Any non-zero b1..b8 selects the analytic form. b9 or a on their own do
                    ' not, so a table holding only those falls through to interpolation.
                    If blnAllOK AndAlso tempb(idx) <> 0 Then
                        blnAllOK = False
                    End If
                Else
                    tempb(idx) = 0.0
                End If

            Next

            If blnAllOK = False Then

                ' y = a + b1x + b2x² + b3x³ + b4·ln x + b5·x^b6 + b7·e^(b8x). The log is taken
                ' of 1 when x <= 0, so that term becomes 0 instead of failing.
                DepVar = tempa + tempb(1) * IndVar + tempb(2) * IndVar ^ 2 + tempb(3) * IndVar ^ 3 +
                    tempb(4) * Log(If(IndVar <= 0, 1, IndVar), E) + tempb(5) * IndVar ^ tempb(6) +
                    tempb(7) * Exp(tempb(8) * IndVar)
                ' Logistic wrapper b9/(1+e^y): y = 0 gives b9/2, and the result moves from b9
                ' toward 0 as y grows.
                If tempb9 <> 0 Then
                    DepVar = tempb9 / (1.0 + Exp(DepVar))
                End If

            Else
                ' Piecewise Linear Interpolation
                Dim pts() As IPoint(Of Double) = RegPoints(TFName)
                ' Points must be sorted by ascending X. Outside that range the end Y is held
                ' flat.
                If pts.Count = 0 Then Exit Sub

                'Interpolate and assign...
                If IndVar - pts(0).X <= 0 Then
                    DepVar = pts(0).Y
                    Exit Sub
                End If
                If IndVar - pts(pts.Count - 1).X >= 0 Then
                    DepVar = pts(pts.Count - 1).Y
                    Exit Sub
                End If
                For idx = 1 To pts.Count - 1
                    ' Reached only with X(idx-1) < IndVar <= X(idx), so XX is positive even
                    ' when two points share an X. Example: points (0,10) and (10,30) at IndVar
                    ' 4 give 10 + 20*4/10 = 18.
                    If IndVar - pts(idx).X <= 0 Then
                        'interpolate between the two points
                        Dim XY As Single = pts(idx).Y - pts(idx - 1).Y
                        XY *= (IndVar - pts(idx - 1).X)
                        Dim XX As Single = pts(idx).X - pts(idx - 1).X
                        ' XY and XX are Single, so the slope is computed at single precision
                        ' even though the points hold Double.
                        DepVar = CSng(pts(idx - 1).Y) + (XY / XX)
                        Exit Sub
                    End If
                Next

            End If

        Catch ex As Exception
            Dim msg = "Error occurred processing XYTABL, using Function '" & TFName
            msg &= "'.  You will need to reverse changes made in bivariate "
            msg &= "functions or reload the original TablFunc.mdb."
            Debug.Print(msg)
            _logger.Error(ex, msg)
        End Try

    End Sub

    ''' <summary>
    ''' Same evaluation, but coefficients come from the first regression returned by
    ''' context.GetRegression, with unprefixed keys ("a", "b1".."b9"). Interpolation points
    ''' still come from RegPoints. If there are no regressions for TFName, the error is logged
    ''' and DepVar stays unchanged.
    ''' </summary>
    Public Sub XYTABL(
            ByVal TFName As String,
            ByVal IndVar As Single,
            ByRef DepVar As Single,
            ByVal context As IRebuildFacade)

        Try

            'XYTABL Module
            'The subroutine begins by getting the functional form
            'of the table. The function first checks if the form has a
            'non-zero value for the coefficient b9. If b9 <> 0 then
            'a logit transformation function is used.  The logit version
            'also checks to see if there is a constant coefficient a.
            'If no constant is present a zero is assigned to that term.
            'Next the coeffiecents for the table are loaded and tested
            'against zero.  If a coeffiecent in not present then it has
            'the value of zero, i.e. the polynomail is truncated. All
            'coeffiecents that have a value of one or more defined a
            'polynomial that ends at the leading coeff.  In this manner
            'any polynomial form from 1 to 8 can be evaluated.
            'Once all the values have been assigned the logic returns
            'to check if b9 was zero.  If it is zero the program will
            'used piecewise linear interpolation to calculate the
            'Y values.  First it checks for values that are out of
            'bounds.  In this case a value outside the limit is
            'assigned the Y value of the bound. Inbounds x values
            ' are processed linearly.

            Dim reg As IRegression() = context.GetRegression(TFName).ToArray

            'Assume that the version numbers are all the same...

            Dim Parms As IReadOnlyDictionary(Of String, Double) = reg(0).Coefficients

            Dim blnAllOK As Boolean = True
            Dim tempb9 As Double? = If(Parms.ContainsKey("b9"), Parms("b9"), 0.0)
            If Not tempb9.HasValue Then tempb9 = 0.0

            Dim tempa As Double? = 0.0
            If Parms.ContainsKey("a") Then
                tempa = Parms("a")
                If Not tempa.HasValue Then tempa = 0.0
            End If
            Dim tempb(8) As Double?
            For idx = 1 To 8
                'note this is an additive adjustment of the regression coefficients
                If Parms.ContainsKey("b" & idx.ToString) Then
                    tempb(idx) = Parms("b" & idx.ToString)
                    If Not tempb(idx).HasValue Then tempb(idx) = 0.0
                    If blnAllOK AndAlso tempb(idx) <> 0 Then
                        blnAllOK = False
                    End If
                Else
                    tempb(idx) = 0.0
                End If

            Next

            If blnAllOK = False Then

                DepVar = tempa + tempb(1) * IndVar + tempb(2) * IndVar ^ 2 + tempb(3) * IndVar ^ 3 +
                    tempb(4) * Log(If(IndVar <= 0, 1, IndVar), E) + tempb(5) * IndVar ^ tempb(6) +
                    tempb(7) * Exp(tempb(8) * IndVar)
                If tempb9 <> 0 Then DepVar = tempb9 / (1.0 + Exp(DepVar))

            Else
                ' Piecewise Linear Interpolation
                Dim pts() As IPoint(Of Double) = RegPoints(TFName)
                If pts.Count = 0 Then Exit Sub

                'Interpolate and assign...
                If IndVar - pts(0).X <= 0 Then
                    DepVar = pts(0).Y
                    Exit Sub
                End If
                If IndVar - pts(pts.Count - 1).X >= 0 Then
                    DepVar = pts(pts.Count - 1).Y
                    Exit Sub
                End If
                For idx = 1 To pts.Count - 1
                    If IndVar - pts(idx).X <= 0 Then
                        'interpolate between the two points
                        Dim XY As Single = pts(idx).Y - pts(idx - 1).Y
                        XY *= (IndVar - pts(idx - 1).X)
                        Dim XX As Single = pts(idx).X - pts(idx - 1).X
                        DepVar = CSng(pts(idx - 1).Y) + XY / XX
                        Exit Sub
                    End If
                Next

            End If


        Catch ex As Exception

            Dim msg = "Error occurred processing XYTABL, using Function '" & TFName
            msg &= "'.  You will need to reverse changes made in bivariate "
            msg &= "functions or reload the original TablFunc.mdb."
            Debug.Print(msg)
            _logger.Error(ex, msg)

        End Try

    End Sub

    ''' <summary>
    ''' Double inputs, as array literals with Double terms give them: each is converted to Single
    ''' and the Single form below is used.
    ''' </summary>
    Public Sub AnalFunc(
            ByVal TFName As String,
            ByVal IndVar() As Double,
            ByRef DepVar As Single, ByVal IndVarNames() As String,
            ByVal context As IForecastContext)
        AnalFunc(TFName, Array.ConvertAll(IndVar, Function(v) CSng(v)), DepVar, IndVarNames, context)
    End Sub

    ''' <summary>
    ''' Multi-input function: DepVar = a plus, for each regression in RegArrays(TFName), the
    ''' same term set applied to the input whose name matches InputName. Coefficients are keyed
    ''' by that regression's Seq ("Seq-b1".."Seq-b8"). IndVar and IndVarNames must be parallel
    ''' arrays.
    ''' </summary>
    Public Sub AnalFunc(
            ByVal TFName As String,
            ByVal IndVar() As Single,
            ByRef DepVar As Single, ByVal IndVarNames() As String,
            ByVal context As IForecastContext)

        Dim Hit As Boolean = False

        Try
            Dim Regs = RegArrays(TFName)
            Dim Parms As Dictionary(Of String, Double) = RegCoeffs(TFName)

            Dim tempb9 As Double? = If(Parms.ContainsKey("1-b9"), Parms("1-b9"), 0.0)
            If Not tempb9.HasValue Then tempb9 = 0.0
            Dim tempa As Double? = 0.0
            If Parms.ContainsKey("1-a") Then
                tempa = Parms("1-a")
                If Not tempa.HasValue Then tempa = 0.0
            End If
            Dim tempb(8) As Double?

            ' The constant a and the logistic b9 are read only from sequence 1 and applied
            ' once, not per regression.
            DepVar = tempa

            Dim i, j As Integer
            Dim intVarCtr As Integer = 0
            Dim intVarCounter As Integer = 0
            ' intVarCtr is kept between regressions, so each name search starts at the last
            ' match and wraps around; inputs listed in the same order as Regs are found with
            ' one comparison each.
            For j = 0 To Regs.Length - 1

                intVarCounter = 0

                'one adjustment is that the input and output variables of a reg Func
                'do not appear in the same order as in bivariate relationships
                'so, for example, when calculating birth rates the input variables
                'for the dependent variable
                'birthrate can appear in any order
                'here, we find the ordering for this relationship...
                Do While Regs(j).InputName <> IndVarNames(intVarCtr) AndAlso intVarCounter < IndVarNames.Length
                    intVarCtr += 1
                    If intVarCtr = IndVarNames.Length Then intVarCtr = 0
                    intVarCounter += 1
                Loop
                If intVarCounter = IndVarNames.Length Then
                    Debug.Print("InputVariable " & Regs(j).InputName & " not found in " & TFName)
                    _logger.Error("InputVariable " & Regs(j).InputName & " not found in " & TFName)
                    Debugger.Break()
                    Continue For
                End If

                ' All eight slots are rewritten on each pass, so no coefficient carries over
                ' from one regression into the next.
                For i = 1 To 8
                    'note this is an additive adjustment of the regression coefficients
                    If Parms.ContainsKey(Regs(j).Seq.ToString & "-b" & i.ToString) Then
                        tempb(i) = Parms(Regs(j).Seq.ToString & "-b" & i.ToString)
                        If Not tempb(i).HasValue Then tempb(i) = 0.0
                    Else
                        tempb(i) = 0.0
                    End If
                Next

                DepVar += CSng(tempb(1) * IndVar(intVarCtr) + tempb(2) * IndVar(intVarCtr) ^ 2 + tempb(3) * IndVar(intVarCtr) ^ 3 +
                           tempb(4) * Log(If(IndVar(intVarCtr) <= 0, 1, IndVar(intVarCtr)), E) +
                           tempb(5) * IndVar(intVarCtr) ^ tempb(6) + tempb(7) * Exp(tempb(8) * IndVar(intVarCtr)))

            Next


            ' The logistic is applied to the summed value, after all regressions.
            If tempb9 <> 0 Then DepVar = tempb9 / (1.0 + Exp(DepVar))

        Catch ex As Exception
            ' Failures here are reported through Debug.Print and the logger. DepVar keeps whatever
            ' partial sum was built before the error.
            Dim msg = "Error occurred processing AnalFunc, using Function " & TFName
            msg &= ".  You will need to reverse changes made in multivariate "
            msg &= "functions or reload the original AnalFunc.mdb."
            Debug.Print(msg)
            _logger.Error(ex, msg)
        End Try

    End Sub

#End Region


End Module
