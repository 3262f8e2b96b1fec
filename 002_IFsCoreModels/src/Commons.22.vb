' Sets a per-region flag for the regions of dimension 1, then clears it for regions whose
' countries have the all-provinces setting. It first joins province settings to regionalization
' and walks the result alongside the dimension's sorted buckets. It then resolves each flagged
' country to a region index through getRegionFromCtry and gRegionIdx. That second pass sets
' bAllProvinces, which getRegionFromCtry reads to choose its fallback lookup. Two helpers sum
' age-cohort populations by sex and use them as weights.
Imports IFs.Data

Partial Public Module Commons


    Public Sub LoadProvinces(context As IForecastContext)
        Dim indexOfprov As Integer
        ' Every region starts out True; only regions matched below are overwritten.
        For indexOfprov = 1 To MaxVal(1) - 1
            RegiontoSum(indexOfprov) = True
        Next indexOfprov
        Dim iRow, iCol As Integer
        Dim AllCtrys As New Dictionary(Of String, String)


        Using apcontext As New ProvincesContext
            'Get the list of All my countries for possible Regional later
            Dim ApList = (From AP In apcontext.AllProvinces
                          Join R In apcontext.Regionalization On AP.Country Equals R.Country
                          Order By R.Region
                          Select Key = R.Region & ";" & AP.Country, Value = AP.AllProvs)

            Dim indexnr As Integer = 1
            Dim apString As String
            Dim nCtnrys As Integer
            For Each Reg In ApList
                If indexnr >= MaxVal(1) Then Exit For 'No need to continue once the index number is reached
                nCtnrys = Reg.Key.IndexOf(";")
                Dim sReg As String = Reg.Key.Substring(0, nCtnrys)
                Dim CtryList As String = Reg.Key.Substring(nCtnrys + 1)

                ' Skips buckets that sort before this region, so a region name absent from Buckets
                ' leaves indexnr on the next larger bucket and matches nothing.
                Do While indexnr < MaxVal(1) AndAlso sReg > context.GetDimension(1).Buckets(indexnr)
                    indexnr += 1
                Loop
                If indexnr >= MaxVal(1) Then Exit For
                ' Only an exact name match copies the country's AllProvs value into the flag and
                ' records the country once in AllCtrys.
                If sReg = context.GetDimension(1).Buckets(indexnr) Then
                    RegiontoSum(indexnr) = Reg.Value
                    ' Removing the "Region;" prefix leaves the country, e.g. "Africa;Kenya" gives
                    ' "Kenya".
                    apString = Reg.Key.Replace(context.GetDimension(1).Buckets(indexnr) & ";", "")
                    If Not AllCtrys.ContainsKey(apString) Then
                        AllCtrys.Add(apString, apString)
                    End If
                End If
            Next Reg
        End Using

        ' Builds a quoted list, e.g. countries A and B give "'A', 'B', ", trimmed to "'A', 'B'";
        ' below it serves only as a non-empty test.
        Dim sCtryLine As String = ""
        For Each ctryName As String In AllCtrys.Keys
            sCtryLine &= "'" & ctryName & "', "
        Next ctryName
        If sCtryLine.EndsWith("', ") Then sCtryLine = sCtryLine.Substring(0, sCtryLine.Length - 2)

        ' Reset before the second pass because getRegionFromCtry reads this flag.
        bAllProvinces = False
        If sCtryLine > "" Then
            Using apcontext As New ProvincesContext
                'Get the list of All my providences for possible Regional later
                Dim myCntrys = (From AP In apcontext.AllProvinces.AsEnumerable()
                                Join R In AllCtrys On AP.Country Equals R.Key
                                Order By AP.Country
                                Select Key = AP.Country, Value = AP.AllProvs)

                For Each Reg In myCntrys
                    If Reg.Value Then
                        ' bAllProvinces becomes True only after this lookup, so the first flagged
                        ' country is resolved without the group fallback. An unresolved country
                        ' maps to index 0.
                        RegiontoSum(gRegionIdx(getRegionFromCtry(Reg.Key, context))) = False
                        bAllProvinces = True
                    End If
                Next Reg
            End Using
        End If
    End Sub


    ' Get a region name from a country short name for this forecast
    Function getRegionFromCtry(ByVal sCtry As String, context As IForecastContext) As String
        Dim RegionNum As Integer

        Dim esriCountryLike As String = sCtry
        Dim sFullCtryName As String = esriCountryLike

        Dim sFullCtryDataName As String = sFullCtryName
        Dim sCountryLine As String
        Using ifcontext As New IFsContext
            ' If several translation rows match, the last one read wins.
            Dim grpQuery = (From CT In ifcontext.CountryTranslation Where CT.ESRICountries = esriCountryLike
                            Select Key = CT.Country, Value = CT.Country)
            For Each tupleResult In grpQuery
                sFullCtryDataName = tupleResult.Key
            Next tupleResult
        End Using


        ' Keys are matched with Like, so sCtry acts as a pattern; the first hit returns the bucket
        ' name at that entry's index.
        Dim regQuery = context.Regionalization.Where(Function(R) R.Key Like sCtry).Select(Function(R) New With {.Key = R.Key, .Value = R.Value})
        For Each gFieldInfo In regQuery
            ' Find the field name that is used and work from it
            Dim sRegName As String
            sRegName = context.GetDimension(1).Buckets(gFieldInfo.Value)
            Return sRegName
        Next gFieldInfo

        ' The fallback runs only when bAllProvinces is set; otherwise sCountryLine stays Nothing.
        If Commons.bAllProvinces Then
            Using ifcontext As New IFsContext
                Dim GrpList = (From GI In ifcontext.GroupIDNewFull Where GI.GroupName = sFullCtryDataName Select Key = GI.GroupNum, Value = GI.GroupName)
                If GrpList.Count > 0 Then
                    sCountryLine = sFullCtryDataName
                End If
                ' In Visual Basic, Nothing compares equal to "", so this also runs when the group
                ' check left the variable unassigned.
                If sCountryLine = "" Then
                    Dim forecastQuery = (From CT In ifcontext.CountryTranslation Where CT.Country = sFullCtryDataName Select Key = CT.Country, Value = CT.IFsCountriesForecast)
                    For Each forecastResult In forecastQuery
                        ' A null forecast name falls back to the original short name.
                        sCountryLine = If(forecastResult.Value, esriCountryLike)
                    Next forecastResult
                End If
            End Using
        End If
        Return sCountryLine
    End Function

    ''' <summary>
    ''' Matches case-insensitively against GRPS(1, i) for i from 1 through MaxVal(1). It returns 0
    ''' for Nothing or for no match.
    ''' </summary>
    Function gRegionIdx(ByVal sReg As String) As Integer
        Dim indexofRegion As Integer = 0
        If sReg Is Nothing Then Return indexofRegion
        For i As Integer = 1 To Commons.MaxVal(1)
            If sReg.ToUpper = GRPS(1, i).ToUpper Then
                indexofRegion = i
                Exit For
            End If
        Next
        Return indexofRegion
    End Function


    ''' <summary>
    ''' Averages male and female values weighted by each sex's population (third index 1 and 2),
    ''' summed over the inclusive cohort range. Example: male 10 with 30 people, female 20 with 10
    ''' people gives 500/40 = 12.5. With zero population the result is 0/0, which is NaN.
    ''' </summary>
    Public Function pop_wt_avg(ByVal R As Integer, ByVal male_val As Single, ByVal fem_val As Single, ByVal agedst(,,) As Double _
                                , ByVal from_cohort As Integer, ByVal to_cohort As Integer) As Double
        Dim wt As Double = 0.0#

        Dim t As Integer
        Dim m_sum, h_sum As Double
        m_sum = 0
        h_sum = 0
        For t = from_cohort To to_cohort
            m_sum += agedst(t, R, 1)
            h_sum += agedst(t, R, 2)
        Next t
        wt = ((male_val * m_sum) + (fem_val * h_sum)) / (m_sum + h_sum)
        Return wt
    End Function

    Public Function pop_by_cohort(ByVal R As Integer, ByVal agedst(,,) As Double _
                                                    , ByVal from_cohort As Integer _
                                                    , Optional ByVal to_cohort As Integer = 0) As Double
        Dim sum As Double
        ' A to_cohort of 0 means "through the last cohort".
        If to_cohort = 0 Then to_cohort = NCohorts

        sum = 0
        Dim c As Integer
        For c = from_cohort To to_cohort
            ' Adds both sexes for each cohort in the inclusive range.
            sum += agedst(c, R, 1) + agedst(c, R, 2)
        Next c

        Return sum
    End Function



End Module
