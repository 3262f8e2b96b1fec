Imports IFs.Data
Imports System.Collections.Generic
Imports NLog

Partial Public Module Commons


    ''' <summary>
    ''' Initializes global parameters.
    ''' </summary>
    ''' <param name="context">The forecast context.</param>
    <IFsModelInit(ExecutionStage.Beginning)>
    Public Sub Configure(context As IForecastContext)
        Dim i As Integer
        Debug.WriteLine("- global variables for forecast.")

        ' Sets globals from parameters to avoid dependency on these parameters in the rest of the base IFs code
        NR = context.GetDimension(DimensionType.Region).Buckets.Count
        NCohorts = context.NCohorts
        LastCohortFert = context.LastCohortFert
        NSec = context.NSec
        bShowMsg = context.ShowMsg
        FirstYear = context.FirstYear
        LastYear = context.LastYear
        NAges = context.NAges

        PutFdrvRun = context.PutFdrvRun

        ' BaseYear holds the first forecast year, not FirstYear.
        BaseYear = context.FirstYearForecast
        FirstYearHistory = context.FirstYearHistory
        ConstantDollarsYear = context.ConstantDollarsYear
        NGender = context.NGender
        NPriGr = context.NPriGr


        NIOMatrices = context.NIOMatrices
        NGovExp = context.NGovExp
        NSkill = context.NSkill
        NHHTypes = context.NHHTypes
        NWBTar = context.NWBTar
        WVSCohorts = context.WVSCohorts
        NInfraIndexICTComp = context.NInfraIndexICTComp
        NInfraType = context.NInfraType
        NInfraIndexComp = context.NInfraIndexComp
        NInfraIndWatSanComp = context.NInfraIndWatSanComp
        NInfraIndElecComp = context.NInfraIndElecComp
        NInfraIndTranComp = context.NInfraIndTranComp
        NInfraIndexTradComp = context.NInfraIndexTradComp
        NLocation = context.NLocation

        ScenarioFileDir = context.ScenarioFileDir
        DataFileDir = context.DataFileDir

        ConstantDollarsYear = context.ConstantDollarsYear
        NET = context.NET
        NEP = context.NEP
        NER = context.NER
        MultiThreading = context.MultiThreading

        '-------------------------------'
        '    Sets the values of params' Elasticities of labor supply in each region
        ReDim salphas(NR + 1, NSec)

        ' ReDim takes an upper bound, so these arrays hold Count + 1 entries and can be indexed by
        ' every dimension number.
        ReDim MaxVal(context.Dimensions.Count)
        ReDim MAXCOM(context.Dimensions.Count)
        ' The region entry is one more than the region count; with 12 regions it is 13. No other
        ' entry of MaxVal or MAXCOM is set here, so they stay 0.
        MaxVal(CInt(DimensionType.Region)) = CShort(context.Dimensions(CInt(DimensionType.Region)).Buckets.Count + 1)
        MAXCOM(CInt(DimensionType.Region)) = CShort(context.Dimensions(CInt(DimensionType.Region)).Buckets.Count + 1)

        ' The second bound is at least 20 even with few regions, so with 12 regions (MaxVal 13)
        ' columns run 0 to 20, or to the bucket count of the largest dimension.
        ReDim GRPS(context.Dimensions.Count, AMAX(AMAX(20, MaxVal(CInt(DimensionType.Region))), context.Dimensions.Max(Function(d) d.Buckets.Count)))

        ' Row 0 and column 0 of GRPS stay Nothing, because dimensions are read from index 1 and
        ' buckets by keys 1 to their count.
        For i = 1 To (context.Dimensions.Count - 1)
            Dim NumBuckets = context.Dimensions(i).Buckets.Count
            For b = 1 To NumBuckets
                GRPS(i, b) = context.Dimensions(i).Buckets(CShort(b))
            Next
        Next

        ReDim MFPCorSI(NR, EP_TPESI)
        ReDim RegiontoSum(NR)

        Call LoadProvinces(context)

        'load all regression equation coefficients and points for all regressions (in a dictionary)
        RegCoeffs = New Dictionary(Of String, Dictionary(Of String, Double))
        RegArrays = New Dictionary(Of String, IRegression())
        RegPoints = New Dictionary(Of String, IPoint(Of Double)())
        For Each sr In context.RegressionNames
            ' Coefficients are keyed "sequence-name"; sequence 2 and name "a" give "2-a". A
            ' repeated key, or a regression name listed twice, throws.
            RegCoeffs.Add(sr, context.GetRegressionCoefficients(sr).ToDictionary(Function(grp) $"{grp.RegressionSeq}-{grp.Name}", Function(grp) grp.Value))
            RegArrays.Add(sr, context.GetRegression(sr).ToArray())
            RegPoints.Add(sr, context.GetRegressionPoints(sr).ToArray())
        Next

        '  Load IFsGroups dictionary as module-level variable
        IFsGroups = New Dictionary(Of String, List(Of Integer))(StringComparer.OrdinalIgnoreCase)

        'load the groups from the scenario file - gets the regionID numbers associated with the groups specified for the SSPGroup(1 thru 8)
        Dim Groups = New Dictionary(Of Integer, List(Of Integer))


        ' Rows are appended per GroupId in query order, and a region listed twice stays twice.
        Using db As New IFsContext
            For Each group In db.GroupingFull
                If (Not Groups.ContainsKey(group.GroupId)) Then
                    Groups.Add(group.GroupId, New List(Of Integer))
                End If
                Groups(group.GroupId).Add(group.RegionId)
            Next

            For Each groupID In db.GroupIDNewFull

                ' IFsGroups ignores case, so two group names differing only in case throw here.
                IFsGroups.Add(groupID.GroupName, New List(Of Integer))
                ' Every GroupNum must have rows in GroupingFull, otherwise the lookup throws.
                For Each regionInGroup In Groups(groupID.GroupNum)
                    IFsGroups(groupID.GroupName).Add(regionInGroup)
                Next
            Next
        End Using
        Debug.WriteLine("After Load GroupIDNewFull")

        Using db As New IFsContext
            Try
                ' Single needs exactly one row with the flag set. With none or several, the error
                ' goes to the console and is thrown again, so the forecast does not go on.
                CurrencyVal = (From g In db.Currency
                               Where g.CurrencyFlag = True Select g.CurrencyValue).Single
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
                Console.WriteLine("---")
                Console.WriteLine(ex.Message)
                Throw
            End Try
        End Using

        Debug.WriteLine("After CurrencyVal")

        'to load the IFsAggRules- stores the AggregateList variable names (Vars to the lhs of the aggregation rule) and their associated ForecastVar  (Forecast variable name ) in a dictionary(str,str)
        IFsAggRules = New Dictionary(Of String, String)

        Using dbIFsVar As New IFsVarContext()
            For Each AggVar In dbIFsVar.AggRules
                ' Each AggName may appear only once, or Add throws.
                IFsAggRules.Add(AggVar.AggName, AggVar.ForecastVar)
            Next
        End Using
        'MaxMIGRATEIN is required so set here instead of referencing in module level variables
        MaxMIGRATEIN = CSng(context.GetVariable("MIGRATEIN").Max)

        Debug.WriteLine("- default settings for context.")

    End Sub

    ''' <summary>
    ''' A Nothing value makes the comparison not True, so Nothing is returned unchanged. The same
    ''' holds for the other bound helpers.
    ''' </summary>
    Public Function ApplyUpperBound(value As Single?, maxValue As Single) As Single?
        Return If(value > maxValue, maxValue, value)
    End Function

    Public Function ApplyLowerBound(value As Single?, minValue As Single) As Single?
        Return If(value < minValue, minValue, value)
    End Function

    Public Function ApplyBounds(value As Single?, minValue As Single, maxValue As Single) As Single?
        Return If(value < minValue, minValue, If(value > maxValue, maxValue, value))
    End Function

    Public Function ApplyLimits(MyValue As Single?, Min As Single, Max As Single) As Single?
        Return If(MyValue < Min, Min, If(MyValue > Max, Max, MyValue))
    End Function

    'returns minimim value of two values
    Public Function Amin(Value As Double, limit As Double) As Double
        If Value > limit Then
            Return limit
        Else
            Return Value
        End If
    End Function

    ''' <summary>
    ''' If Value is Nothing the limit is returned. If only limit is Nothing the comparison is not
    ''' True, so Value is returned.
    ''' </summary>
    Public Function Amin(Value As Double?, limit As Double?) As Double?
        If Value Is Nothing Then
            Return limit
        Else
            If Value > limit Then
                Return limit
            Else
                Return Value
            End If
        End If
    End Function

    Public Function Amin(Value As Single, limit As Single) As Single
        If Value > limit Then
            Return limit
        Else
            Return Value
        End If
    End Function
    Public Function Amin(Value As Single?, limit As Single?) As Single?
        If Value Is Nothing Then
            Return limit
        Else
            If Value > limit Then
                Return limit
            Else
                Return Value
            End If
        End If
    End Function
    Public Function Amin(Value As Integer, limit As Integer) As Integer
        If Value > limit Then
            Return limit
        Else
            Return Value
        End If
    End Function

    'returns maximum value of two values
    Public Function AMAX(MyValue As Integer, Limit As Integer) As Integer
        If MyValue < Limit Then
            Return (Limit)
        Else
            Return (MyValue)
        End If
    End Function

    ''' <summary>
    ''' If MyValue is Nothing the limit is returned. If only Limit is Nothing, MyValue is returned.
    ''' </summary>
    Public Function AMAX(MyValue As Single?, Limit As Single?) As Single?
        If MyValue Is Nothing Then
            Return (Limit)
        Else
            If MyValue < Limit Then
                Return (Limit)
            Else
                Return (MyValue)
            End If
        End If
    End Function

    Public Function AMAX(MyValue As Double?, Limit As Double?) As Double?
        ' Unlike the other nullable overloads, this one returns Nothing when either argument is
        ' Nothing.
        Return If(MyValue Is Nothing Or Limit Is Nothing, Nothing, If(MyValue < Limit, Limit, MyValue))
    End Function

    Public Function AMAX(MyValue As Double, Limit As Double) As Double
        If MyValue < Limit Then
            Return (Limit)
        Else
            Return (MyValue)
        End If
    End Function
    ''' <summary>
    ''' The result is Single, so a Double MyValue above the limit is narrowed. For example, 0.1
    ''' comes back as the nearest Single.
    ''' </summary>
    Public Function AMAX(MyValue As Double, Limit As Single) As Single
        If MyValue < Limit Then
            Return (Limit)
        Else
            Return (MyValue)
        End If
    End Function

    Public Function AMAX(MyValue As Single, Limit As Single) As Single
        If MyValue < Limit Then
            Return (Limit)
        Else
            Return (MyValue)
        End If
    End Function

End Module
