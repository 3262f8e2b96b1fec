' Provides numeric support routines in the shared Commons module: a complementary error function
' built from Chebyshev series in the SLATEC style, the helpers it relies on, a file-copy guard,
' and two routines that fold per-region values into a two-dimensional array. DERFC fills its
' coefficient tables and limits on its first call. It then uses INITDS to decide how many terms of
' each series to keep, and reports out-of-range input through RaiseError, which turns any error of
' level 1 or above into an ApplicationException. The two region routines follow one pattern: they
' read each region's value for one column key, add it into the row given by that region's index in
' cntx.Regionalization, and write the row results into the column indexed by that key.
#Region "Imports"

Imports System.IO

#End Region

Partial Public Module Commons

#Region "Feedback Loop Region Constants"

#End Region

#Region "SFC Functions"

#Region "Mathematical Functions"
    ' Computes the complementary error function erfc(x) = 1 - erf(x).
    Public Function DERFC(ByRef X As Double) As Double

        ' The coefficient arrays and derived limits are Static, so they persist across calls and
        ' are filled only while FIRST is False; element 0 of each array is never set because the
        ' tables are indexed from 1.
        Static ERFCS(21) As Double
        Static ERFCCS(59) As Double
        Static ERC2CS(49) As Double
        Static SQEPS As Double, SQRTPI As Double, XBIG As Double
        Static XMAX As Double, XSML As Double, Y As Double
        Static NTERF As Long, NTERFC As Long, NTERC2 As Long
        Static FIRST As Boolean
        Static ETA As Single
        Const ErrorSource As String = "SLATEC"
        Const ErrorRoutine As String = "DERFC"

        If Not FIRST Then

            ' ERFCS serves |X| <= 1, ERC2CS serves 1 < |X| <= 2 and ERFCCS serves |X| > 2; the
            ' constants Telephone, Mobile, Broadband, BroadbandMobile and InfraTot appear here
            ' only as indices filling the positions between 11 and 17.
            ERFCS(1) = -0.0490461212346918
            ERFCS(2) = -0.142261205103714
            ERFCS(3) = 0.0100355821875998
            ERFCS(4) = -0.000576876469976749
            ERFCS(5) = 0.0000274199312521961
            ERFCS(6) = -1.10431755073445E-06
            ERFCS(7) = 3.8488755420345E-08
            ERFCS(8) = -1.18085825338755E-09
            ERFCS(9) = 3.23342158260509E-11
            ERFCS(10) = -7.99101594700455E-13
            ERFCS(11) = 1.79907251139615E-14
            ERFCS(Telephone) = -3.71863548781869E-16
            ERFCS(Mobile) = 7.10359900371425E-18
            ERFCS(Broadband) = -1.26124551191552E-19
            ERFCS(BroadbandMobile) = 2.09164069417693E-21
            ERFCS(InfraTot) = -3.25397310293141E-23
            ERFCS(17) = 4.76686720979767E-25
            ERFCS(18) = -6.59801207828513E-27
            ERFCS(19) = 8.65501146996376E-29
            ERFCS(20) = -1.07889251774981E-30
            ERFCS(21) = 1.2811883993017E-32

            ERC2CS(1) = -0.0696013466023095
            ERC2CS(2) = -0.0411013393626209
            ERC2CS(3) = 0.00391449586668963
            ERC2CS(4) = -0.000490639565054898
            ERC2CS(5) = 0.0000715747900137704
            ERC2CS(6) = -0.0000115307163413123
            ERC2CS(7) = 0.000001994670590202
            ERC2CS(8) = -3.64266647159922E-07
            ERC2CS(9) = 6.94437261000501E-08
            ERC2CS(10) = -1.37122090210437E-08
            ERC2CS(11) = 2.78838966100714E-09
            ERC2CS(Telephone) = -5.81416472433116E-10
            ERC2CS(Mobile) = 1.23892049175275E-10
            ERC2CS(Broadband) = -2.69063914530674E-11
            ERC2CS(BroadbandMobile) = 5.94261435084791E-12
            ERC2CS(InfraTot) = -1.33238673575812E-12
            ERC2CS(17) = 3.02804680617713E-13
            ERC2CS(18) = -6.96664881494103E-14
            ERC2CS(19) = 1.62085454105392E-14
            ERC2CS(20) = -3.80993446525049E-15
            ERC2CS(21) = 9.04048781597883E-16
            ERC2CS(22) = -2.16400619508961E-16
            ERC2CS(23) = 5.22210223399586E-17
            ERC2CS(24) = -1.26972960236456E-17
            ERC2CS(25) = 3.1091455042762E-18
            ERC2CS(26) = -7.66376292032039E-19
            ERC2CS(27) = 1.90081925136275E-19
            ERC2CS(28) = -4.74220727906904E-20
            ERC2CS(29) = 1.18964920007653E-20
            ERC2CS(30) = -3.00003559032578E-21
            ERC2CS(31) = 7.60299345304325E-22
            ERC2CS(32) = -1.93590944760687E-22
            ERC2CS(33) = 4.95139912477334E-23
            ERC2CS(34) = -1.27180748133637E-23
            ERC2CS(35) = 3.28004960046951E-24
            ERC2CS(36) = -8.4923201768229E-25
            ERC2CS(37) = 2.20691789280756E-25
            ERC2CS(38) = -5.75561724569653E-26
            ERC2CS(39) = 1.50619153363923E-26
            ERC2CS(40) = -3.9545029590188E-27
            ERC2CS(41) = 1.0415297041515E-27
            ERC2CS(42) = -2.75148779527877E-28
            ERC2CS(43) = 7.29005820549756E-29
            ERC2CS(44) = -1.93693964591595E-29
            ERC2CS(45) = 5.16035711205149E-30
            ERC2CS(46) = -1.37841932219309E-30
            ERC2CS(47) = 3.69132679310707E-31
            ERC2CS(48) = -9.90938959062437E-32
            ERC2CS(49) = 2.66649170519539E-32

            ERFCCS(1) = 0.0715179310202925
            ERFCCS(2) = -0.0265324343376067
            ERFCCS(3) = 0.00171115397792086
            ERFCCS(4) = -0.000163751663458518
            ERFCCS(5) = 0.000019871293500552
            ERFCCS(6) = -0.00000284371241276656
            ERFCCS(7) = 4.60616130896313E-07
            ERFCCS(8) = -8.22775302587921E-08
            ERFCCS(9) = 1.5921418727709E-08
            ERFCCS(10) = -3.29507136225284E-09
            ERFCCS(11) = 7.22343976040056E-10
            ERFCCS(Telephone) = -1.66485581339873E-10
            ERFCCS(Mobile) = 4.01039258823766E-11
            ERFCCS(Broadband) = -1.00481621442573E-11
            ERFCCS(BroadbandMobile) = 2.60827591330033E-12
            ERFCCS(InfraTot) = -6.99111056040402E-13
            ERFCCS(17) = 1.92949233326171E-13
            ERFCCS(18) = -5.47013118875433E-14
            ERFCCS(19) = 1.5896633097627E-14
            ERFCCS(20) = -4.72689398019756E-15
            ERFCCS(21) = 1.43587337678498E-15
            ERFCCS(22) = -4.44951056181736E-16
            ERFCCS(23) = 1.40481088476823E-16
            ERFCCS(24) = -4.51381838776421E-17
            ERFCCS(25) = 1.47452154104513E-17
            ERFCCS(26) = -4.89262140694578E-18
            ERFCCS(27) = 1.64761214141065E-18
            ERFCCS(28) = -5.62681717632941E-19
            ERFCCS(29) = 1.94744338223208E-19
            ERFCCS(30) = -6.82630564294842E-20
            ERFCCS(31) = 2.42198888729865E-20
            ERFCCS(32) = -8.69341413350307E-21
            ERFCCS(33) = 3.15518034622809E-21
            ERFCCS(34) = -1.15737232404961E-21
            ERFCCS(35) = 4.28894716160565E-22
            ERFCCS(36) = -1.60503074205762E-22
            ERFCCS(37) = 6.0632987574538E-23
            ERFCCS(38) = -2.31140425169796E-23
            ERFCCS(39) = 8.88877854066189E-24
            ERFCCS(40) = -3.44726057665138E-24
            ERFCCS(41) = 1.34786546020697E-24
            ERFCCS(42) = -5.31179407112502E-25
            ERFCCS(43) = 2.10934105861978E-25
            ERFCCS(44) = -8.43836558792379E-26
            ERFCCS(45) = 3.39998252494521E-26
            ERFCCS(46) = -1.37945238807324E-26
            ERFCCS(47) = 5.63449031183325E-27
            ERFCCS(48) = -2.31649043447707E-27
            ERFCCS(49) = 9.58446284460181E-28
            ERFCCS(50) = -3.99072288033011E-28
            ERFCCS(51) = 1.67212922594448E-28
            ERFCCS(52) = -7.04599152276601E-29
            ERFCCS(53) = 2.97976840286421E-29
            ERFCCS(54) = -1.26252246646062E-29
            ERFCCS(55) = 5.39543870454249E-30
            ERFCCS(56) = -2.38099288253146E-30
            ERFCCS(57) = 1.09905283010276E-30
            ERFCCS(58) = -4.86771374164497E-31
            ERFCCS(59) = 1.52587726411036E-31

            SQRTPI = 1.77245385090552

            ' ETA is a tenth of D1MACH(3), narrowed to Single. INITDS then picks, for each table,
            ' the count of leading terms whose dropped tail sums to no more than ETA, so later
            ' DCSEVL calls use NTERF, NTERFC and NTERC2 terms rather than the full tables.
            ETA = 0.1 * REAL(CSng(D1MACH(3)))
            NTERF = INITDS(ERFCS, 21, ETA)
            NTERFC = INITDS(ERFCCS, 59, ETA)
            NTERC2 = INITDS(ERC2CS, 49, ETA)

            ' XSML satisfies exp(-XSML*XSML) = SQRTPI*D1MACH(3) and is negative. XMAX satisfies
            ' exp(-XMAX*XMAX) = SQRTPI*D1MACH(1). XBIG sits below XMAX by 0.5*LOG(XMAX)/XMAX plus
            ' 0.01.
            XSML = -SQRT_(-LOG_(SQRTPI * D1MACH(3)))
            XMAX = SQRT_(-LOG_(SQRTPI * D1MACH(1)))
            XBIG = XMAX - 0.5 * LOG_(XMAX) / XMAX - 0.01
            ' SQEPS is sqrt(2*D1MACH(3)); for |X| under it the series for small arguments is
            ' skipped in favour of a linear formula.
            SQEPS = SQRT_(2 * D1MACH(3))
            FIRST = True

        End If

        ' Because XSML is negative, this branch only catches large negative X, where erfc is 2 to
        ' working precision, and no series is evaluated.
        If X <= XSML Then

            ' ERFC(X) = 1.0 - ERF(X)  FOR  X .LT. XSML

            DERFC = 2
            Return DERFC
        End If

        ' Above XBIG, RaiseError is called with level 1, which throws an ApplicationException
        ' carrying number 30096.
        If X <= XBIG Then GoTo 20

        ' ERFC(X) = 0.0  FOR  X .GE. XBIG

        RaiseError(30096, ErrorSource, ErrorRoutine, _
            "X SO BIG ERFC UNDERFLOWS", 1, 1)
        DERFC = 0.0
        Return DERFC

20:         Y = ABS_(X)
        If Y <= 1.0 Then GoTo 90
        Y = Y * Y

        ' For 1 < |X| <= 2, Y lies in (1, 4] and (8/Y - 5)/3 maps it onto [-1, 1): Y near 1 gives
        ' near 1 and Y = 4 gives -1; for example X = 1.5 gives Y = 2.25 and an argument of about
        ' -0.48.
        If Y <= 4.0 Then DERFC = EXP_(-Y) / ABS_(X) * _
            (0.5 + DCSEVL((8.0 / Y - 5.0) / 3.0, ERC2CS, NTERC2))
        ' For |X| > 2, 8/Y - 1 maps Y in (4, infinity) onto (-1, 1); X = 3 gives Y = 9 and an
        ' argument of about -0.11. Both branches scale the series by exp(-X*X)/|X|.
        If Y > 4.0 Then DERFC = EXP_(-Y) / ABS_(X) * _
            (0.5 + DCSEVL(8.0 / Y - 1.0, ERFCCS, NTERFC))
        ' The series yields erfc(|X|); the reflection erfc(-x) = 2 - erfc(x) recovers negative X
        ' between XSML and -1.
        If X < 0.0 Then DERFC = 2.0 - DERFC
        Return DERFC

90:         If Y < SQEPS Then DERFC = 1.0 - 2.0 * X / SQRTPI
        If Y >= SQEPS Then _
            DERFC = 1.0 - X * (1.0 + DCSEVL(2.0 * X * X - 1.0, ERFCS, NTERF))

        Return DERFC

    End Function

    ' COMPUTE THE MINIMUM NUMBER OF TERMS NEEDED IN A CHEBYSHEV
    ' SERIES TO BE APPROXIMATELY EQUAL TO A GIVEN NUMBER OF
    ' SIGNIFICANT DIGITS.

    ' INPUT.

    ' OS     DOUBLE PRECISION(NOS)
    '        THE ARRAY OF DOUBLE PRECISION CHEBYSHEV COEFFICIENTS.
    ' NOS    INTEGER
    '        THE NUMBER OF TERMS IN OS.
    ' ETA    Single PRECISION
    '        ONE-HALF TIMES THE NUMBER OF SIGNIFICANT DIGITS
    '        DESIRED.  IF T SIGNIFICANT DIGITS ARE PROVIDED AND
    '        1.0E+MT RESPRESENTS THE MAGNITUDE OF THE SMALLEST
    '        SIGNIFICANT COEFFICIENT, THEN PASS ETA AS
    '                 ETA = 0.1*1.0E+MT
    '        INVOKED WITH ETA LESS THAN THE SPECIFIED VALUE,
    '        INITS IS RETURNED AS ZERO.  ETA SHOULD BE NO
    '        SMALLER THAN ONE-HALF TIMES THE NUMBER OF RELIABLE
    '        DIGITS THE SYSTEM PROVIDES, I.E., FOR A MACHINE
    '        WITH T SIGNIFICANT FORTRAN Double PRECISION
    '        NUMBERS ETA SHOULD NOT BE LESS THAN 0.5*1.0E-T.

    ' OUTPUT.

    ' INITS Integer
    '        AN INTEGER IN THE RANGE 1 .LE. INITS .LE. NOS WHICH
    '        GIVES THE NUMBER OF TERMS OF THE SERIES NEEDED TO INSURE
    '        THE ERROR IS NO LARGER THAN THAT SPECIFIED BY ETA.  IF
    '        THE SERIES IS NEVER AS SMALL AS ETA, THEN INITS IS SET TO  NOS.

    Public Function INITDS(ByRef OS() As Double, ByRef NOS As Long, _
                           ByRef ETA As Single) As Long

        ' These locals are Static, but ERR is reset and NTERMS is overwritten on the first pass of
        ' the loop, so earlier calls do not affect the result.
        Static I As Long, Ii As Long, ERR As Double, NTERMS As Long

        ' Level 1 makes RaiseError throw, so an empty coefficient count never reaches the loop.
        If NOS < 1 Then

            RaiseError(30128, "SLATEC", "INITDS", _
                "Number of coefficients is less than 1", _
                2, 1)
        End If
        ERR = 0.0
        ' Walks from OS(NOS) down to OS(1), summing magnitudes, and stops at the first index whose
        ' addition pushes the tail above ETA; that index becomes the term count. Example: NOS = 3,
        ' OS(3) = 1E-5, OS(2) = 1E-3, ETA = 1E-4 gives ERR = 1E-5 at I = 3 and about 1.01E-3 at I
        ' = 2, so 2 is returned. If the total never exceeds ETA, the loop ends with NTERMS = 1.
        For Ii = 1 To NOS
            I = NOS + 1 - Ii
            NTERMS = I
            ERR = ERR + ABS_(REAL(OS(I)))
            If ERR > ETA Then Exit For
        Next Ii

        ' When the last coefficient alone already exceeds ETA, no term can be dropped and this
        ' level-1 call throws.
        If NTERMS = NOS Then

            RaiseError(30129, "SLATEC", "INITDS", _
                "Chebyshev series too short for specified accuracy", _
                1, 1)
        End If

        INITDS = NTERMS

    End Function

#Region "More of the SLATEC Error Routines"

    ''' <summary>
    ''' Returns an entry of a fixed integer table that is filled on the first call. Index 0 is never
    ''' assigned and reads 0, and an index above 16 lies outside the array and throws. The entries
    ''' between 11 and 17 are addressed through the same named constants used in DERFC.
    ''' </summary>
    Public Function I1MACH(vI As Byte) As Long

        Static HAVE1 As Boolean
        Static IMACH(16) As Long

        If Not HAVE1 Then

            HAVE1 = True

            IMACH(1) = 5
            IMACH(2) = 6
            IMACH(3) = 0
            IMACH(4) = 0
            IMACH(5) = 32
            IMACH(6) = 4
            IMACH(7) = 2
            IMACH(8) = 31
            IMACH(9) = 2147483647
            IMACH(10) = 2
            IMACH(11) = 24
            IMACH(Telephone) = -125
            IMACH(Mobile) = 128
            IMACH(Broadband) = 53
            IMACH(BroadbandMobile) = -1021
            IMACH(InfraTot) = 1024

        End If

        I1MACH = IMACH(vI)

    End Function

    ''' <summary>
    ''' An ErrLevel below 1 returns without effect, so the caller carries on. Any level of 1 or more
    ''' throws an ApplicationException whose message reads as ErrNum, ErrLibrary.ErrRoutine,
    ''' ErrMessage, for example "30096, SLATEC.DERFC, X SO BIG ERFC UNDERFLOWS".
    ''' </summary>
    Public Sub RaiseError(ByRef ErrNum As Long, ByRef ErrLibrary As String, _
        ByRef ErrRoutine As String, ByRef ErrMessage As String, _
        ByRef vErrorNumber As Long, ByRef ErrLevel As Long)

        'Raise an application exception and add the ErrNum to the error message
        If ErrLevel < 1 Then
            Exit Sub
        Else
            Throw New ApplicationException( _
                ErrNum & ", " & ErrLibrary & "." & ErrRoutine & ", " & ErrMessage)
        End If

    End Sub

    ''' <summary>
    ''' EXP_, ABS_, LOG_ and SQRT_ each pass their argument straight to the matching System.Math
    ''' function, so the SLATEC-style call names in this file map onto .NET math.
    ''' </summary>
    Friend Function EXP_(ByRef vX As Double) As Double

        Return Math.Exp(vX)

    End Function

    ''' <summary>
    ''' REAL returns its argument unchanged, so REAL(...) in DERFC and INITDS does not convert or
    ''' round.
    ''' </summary>
    Friend Function REAL(ByRef vX As Double) As Double

        Return vX

    End Function

    Friend Function ABS_(ByRef vX As Double) As Double

        Return Math.Abs(vX)

    End Function

    Friend Function LOG_(ByRef vX As Double) As Double

        Return Math.Log(vX)

    End Function

    Friend Function SQRT_(ByRef vX As Double) As Double

        Return Math.Sqrt(vX)

    End Function

    ''' <summary>
    ''' Returns |vX| with the sign of vY, treating vY = 0 as positive: SIGN_(-3, 0) gives 3 and
    ''' SIGN_(3, -2) gives -3.
    ''' </summary>
    Friend Function SIGN_(ByRef vX As Double, ByRef vY As Double) As Double

        If vY >= 0 Then
            If vX >= 0.0 Then
                Return vX
            Else
                Return -vX
            End If
        Else
            If vX >= 0.0 Then
                Return -vX
            Else
                Return vX
            End If
        End If

    End Function

#End Region

#End Region

#End Region

    ''' <summary>
    ''' Copies InFile over OutFile unless both report the same creation time. Any exception while
    ''' reading the times is swallowed, so the copy is then attempted anyway, and exceptions from
    ''' File.Copy itself reach the caller.
    ''' </summary>
    Friend Sub FileCopyCheck(InFile As String, OutFile As String)

        Try

            If File.GetCreationTime(OutFile) = _
                File.GetCreationTime(InFile) Then

                Exit Sub

            End If
        Catch ex As Exception

        End Try

        File.Copy(InFile, OutFile, True)

    End Sub

    ''' <summary>
    ''' For one column key Sec, sums each region's value into the row given by that region's index
    ''' in cntx.Regionalization, then writes rows 1 to NR into the column indexed by Sec. Example:
    ''' with indices A = 1, B = 1, C = 2, G = 3, Sec = G and values A 2, B 3, C 4, the result is
    ''' DumTwo(1,3) = 5, DumTwo(2,3) = 4 and DumTwo(3,3) = 0.
    ''' </summary>
    Public Sub RegXRegSUMTwoDimInMem(CVars As _
                Dictionary(Of String, Dictionary(Of String, Single?)), _
                    ByRef DumTwo(,) As Single?, _
                Sec As String, VarName As String, _
                Warned As Boolean, ByVal cntx As IFs.Data.IRebuildFacade)

        Dim TempSum() As Single, DumSub As String, I As Integer
        Dim InputVal As Single?

        ' TempSum runs from 0 to NR, so every region index used for a value must fall in that
        ' range or the addition throws.
        ReDim TempSum(NR)

        For I = 1 To NR
            TempSum(I) = 0
        Next I

        For Each Region As String In cntx.Regionalization.Keys

            InputVal = Nothing

            'Don't look for value of CVars (2nd arg) if it does not exist.
            'It will not exist for the highest level of aggregation (G11).
            'So, skip G11, the for statement below takes care of G11 for TempSum.

            If CVars.ContainsKey(Region) Then

                If CVars(Region).ContainsKey(Sec) Then
                    InputVal = CVars(Region)(Sec)
                End If

            End If


            ' Warned is passed ByVal, so setting it only silences further warnings for the rest of
            ' this call. A missing value for the Sec region itself is never reported, and a
            ' missing value adds nothing to any row.
            If Not InputVal.HasValue And Not Warned And Region <> Sec Then
                DumSub = "Warning:  Value for " & VarName
                DumSub = DumSub & " of " & Region & ", " & Sec & " is "
                DumSub = DumSub & _
                         "Null (Missing Data) - Not including in average.  "
                DumSub = DumSub & _
                         "You will not be warned about other null values "
                DumSub = DumSub & "for this variable."
                Debug.Print(DumSub)
                Warned = True
            ElseIf InputVal.HasValue Then
                ' Scans Regionalization for the entry keyed Region and takes its value as the row.
                ' This reuses I, which held the bound of the earlier zeroing loop.
                For Each RegPair In cntx.Regionalization.Where(Function(s) s.Key = Region).Select(Function(s) New With {s.Key, s.Value})
                    I = RegPair.Value
                Next
                TempSum(I) = TempSum(I) + InputVal.Value
            End If

        Next

        Dim RegIndex As Integer

        For I = 1 To NR
            ' Sec's column index is looked up again on every row and yields the same value each
            ' time; if Sec is not a key, RegIndex stays 0 and column 0 is written.
            For Each RegPair In cntx.Regionalization.Where(Function(s) s.Key = Sec).Select(Function(s) New With {s.Key, s.Value})
                RegIndex = RegPair.Value
            Next
            DumTwo(I, RegIndex) = TempSum(I)
        Next I

    End Sub

    ''' <summary>
    ''' Follows the same walk as the sum routine, but multiplies each value by Weight(Region) and
    ''' writes the weighted mean per row. For example, A with value 2 and weight 1 plus B with value
    ''' 4 and weight 3 in one row give (2 + 12) / 4 = 3.5.
    ''' </summary>
    Public Sub RegXRegAvgTwoDimInMem(CVars As _
                Dictionary(Of String, Dictionary(Of String, Single?)), Weight As _
                    IDictionary(Of String, Single?), ByRef DumTwo(,) As Single?, _
                Sec As String, VarName As String, _
                Warned As Boolean, ByVal cntx As IFs.Data.IRebuildFacade)

        Dim TempAver(), TempWeit() As Single, DumSub As String, I As Integer
        Dim InputVal As Single?
        ReDim TempAver(NR), TempWeit(NR)

        For I = 1 To NR
            TempAver(I) = 0
            TempWeit(I) = 0
        Next I

        For Each Region As String In cntx.Regionalization.Keys

            InputVal = Nothing

            'Don't look for value of CVars (2nd arg) if it does not exist.
            'It will not exist for the highest level of aggregation (G11).
            'So, skip G11, the for statement below takes care of G11 for TempAver.

            If CVars.ContainsKey(Region) Then

                If CVars(Region).ContainsKey(Sec) Then
                    InputVal = CVars(Region)(Sec)
                End If

            End If

            If Not InputVal.HasValue And Not Warned And Region <> Sec Then
                DumSub = "Warning:  Value for " & VarName
                DumSub = DumSub & " of " & Region & ", " & Sec & " is "
                DumSub = DumSub & _
                    "Null (Missing Data) - Not including in average.  "
                DumSub = DumSub & _
                    "You will not be warned about other null values "
                DumSub = DumSub & "for this variable."
                Debug.Print(DumSub)
                Warned = True
            ElseIf InputVal.HasValue Then
                For Each RegPair In cntx.Regionalization.Where(Function(s) s.Key = Region).Select(Function(s) New With {s.Key, s.Value})
                    I = RegPair.Value
                Next
                ' Weight is read only for regions that have a value, and it must hold each of
                ' them, since indexing a missing key throws.
                TempAver(I) = TempAver(I) + InputVal * Weight(Region)
                TempWeit(I) = TempWeit(I) + Weight(Region)
            End If

        Next

        Dim RegIndex As Integer

        For I = 1 To NR
            For Each RegPair In cntx.Regionalization.Where(Function(s) s.Key = Sec).Select(Function(s) New With {s.Key, s.Value})
                RegIndex = RegPair.Value
            Next
            ' A row with zero total weight receives 0 instead of a division. The warning is
            ' skipped when the row index equals Sec's column index or after any earlier warning in
            ' this call, and it names the row through GetDimension(1).Buckets(I).
            If TempWeit(I) > 0 Then
                DumTwo(I, RegIndex) = TempAver(I) / TempWeit(I)
            Else
                'Small region problem that leads to an average of zero.
                If RegIndex <> I And Not Warned Then
                    DumSub = "Important Warning:  No non-null members of " _
                     & "Region "
                    DumSub = DumSub & cntx.GetDimension(1).Buckets(I) & " for variable "
                    DumSub = DumSub & VarName & " - average set to zero"
                    Debug.Print(DumSub)
                End If
                DumTwo(I, RegIndex) = 0
            End If

        Next I

    End Sub

End Module
