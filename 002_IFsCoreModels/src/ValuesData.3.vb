Imports System.Runtime.CompilerServices

Imports IFs.Core
Imports IFs.Data
Imports IFs.Data.ValuesDataModel

Partial Public Module ValuesData

  Partial Public Class ValDatAggregator
    Inherits Commons.DefaultSumAggregator

    Public Overrides Function Regionalize(seriesName As String, cntx As IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Integer, Nullable(Of Single)))

      ' Runs before CPOP or any country dictionary below is read, so keep it first.
      PreProcess(cntx)

      Dim rVal As IEnumerable(Of KeyValuePair(Of Integer, Nullable(Of Single)))

      Dim datWrkDic As IDictionary(Of String, Nullable(Of Single)) =
          New Dictionary(Of String, Nullable(Of Single))
      ' CPOP supplies the population weights by country key, matched on the same keys as the
      ' series dictionaries.
      Dim cpopDic As IDictionary(Of String, Nullable(Of Single)) = CPOP

      Dim IsWeightedAverage As Boolean = False
      Dim MustNormalize As Boolean = False

      Dim MinA As Single
      Dim MaxA As Single

      Dim i As Integer

      ' CULTREG returns from inside its case, so the averaging after the selection never applies
      ' to it.
      Select Case seriesName

        Case "CULTREG"
          ' segnalati e strutturali
          '*****************************************
          Dim dic As New Dictionary(Of Integer, Nullable(Of Single))
          ' Seeds every region 1..NR with 0. Regions that no country maps to are returned as 0,
          ' and a region id outside 1..NR makes the dictionary indexer throw.
          For i = 1 To Commons.NR
            dic.Add(i, 0)
          Next
          ' Regionalization maps each country key to its region id, and several countries can
          ' share a region. The order of countries does not change the outcome, since any mismatch
          ' ends at NumbCulReg.
          For Each kv In cntx.Regionalization
            Dim regId As Integer = kv.Value
            Dim valKV = CCultReg(kv.Key)
            ' A country without a zone pushes its region to NumbCulReg. A later country with a
            ' real zone then differs from it and keeps NumbCulReg.
            If valKV Is Nothing Then
              'serie presente per area specifica ma non per kv.key (cntx=scenario):
              dic(regId) = cntx.NumbCulReg
            Else
              ' Zero marks a region that no country has set yet, so a zone of 0 from CCultReg is
              ' also treated as unset. The first country fixes the zone, and a later country with
              ' a different zone turns the region into NumbCulReg. Example: two countries in zone
              ' 2 give 2, and adding a country in zone 4 gives NumbCulReg.
              If dic(regId) = 0 Then
                'non ancora estratto da alcuna area specifica
                dic(regId) = valKV
              ElseIf dic(regId) <> valKV Then
                'piu' di un area specifica
                dic(regId) = cntx.NumbCulReg
              End If
            End If
            ' Keeps the zone within 0..NumbCulReg whatever CCultReg holds.
            dic(regId) = Commons.ApplyLimits(dic(regId), 0, cntx.NumbCulReg)
          Next

          ' Unlike the averaged series, this result always has one entry for each region 1..NR.
          rVal = dic
          Return rVal

        Case Else
          ' solo strutturali
          '*****************************************
          Select Case seriesName
            '********************************************************************************************************************
            ' SURVSELD e TRADSRATLD SARANNO FILTRATE !!!!
            '********************************************************************************************************************
            Case "SURVSELD"
              ' segnalati e strutturali
              '*****************************************
              ' nuova denominazione di CSurvSE da e nella camnex senza etá
              '*****************************************
              datWrkDic = CSurvSELd
              ' Each named series picks its country dictionary and clamp range. SURVSE and
              ' TRADSRAT indices stay within -2..2, and MATPOSTR within 1..5. Every named series
              ' is averaged by population.
              IsWeightedAverage = True
              MinA = -2
              MaxA = 2
            Case "TRADSRATLD"
              ' segnalati e strutturali
              '*****************************************
              ' nuova denominazione di TradSRate da e nella camnex senza etá
              '*****************************************
              datWrkDic = CTradSRatLd
              IsWeightedAverage = True
              MinA = -2
              MaxA = 2
            Case "MATPOSTR_Age18_24"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CMatPostR da usare in sostituzione nella camnex
              ' (questa classe non viene più usata per regionalizzare)
              '*****************************************
              datWrkDic = CMPRCo1
              IsWeightedAverage = True
              MinA = 1
              MaxA = 5
            Case "MATPOSTR_Age25_34"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CMatPostR da usare in sostituzione nella camnex
              ' (questa classe non viene più usata per regionalizzare)
              '*****************************************
              datWrkDic = CMPRCo2
              IsWeightedAverage = True
              MinA = 1
              MaxA = 5
            Case "MATPOSTR_Age35_44"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CMatPostR da usare in sostituzione nella camnex
              ' (questa classe non viene più usata per regionalizzare)
              '*****************************************
              datWrkDic = CMPRCo3
              IsWeightedAverage = True
              MinA = 1
              MaxA = 5
            Case "MATPOSTR_Age45_54"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CMatPostR da usare in sostituzione nella camnex
              ' (questa classe non viene più usata per regionalizzare)
              '*****************************************
              datWrkDic = CMPRCo4
              IsWeightedAverage = True
              MinA = 1
              MaxA = 5
            Case "MATPOSTR_Age55_64"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CMatPostR da usare in sostituzione nella camnex
              ' (questa classe non viene più usata per regionalizzare)
              '*****************************************
              datWrkDic = CMPRCo5
              IsWeightedAverage = True
              MinA = 1
              MaxA = 5
            Case "MATPOSTR_Age65Plus"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CMatPostR da usare in sostituzione nella camnex
              ' (questa classe non viene più usata per regionalizzare)
              '*****************************************
              datWrkDic = CMPRCo6
              IsWeightedAverage = True
              MinA = 1
              MaxA = 5
            Case "MATPOSTR_Total"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CMatPostR da usare in sostituzione nella camnex
              ' (questa classe non viene più usata per regionalizzare)
              '*****************************************
              datWrkDic = CMPRCoTotal
              IsWeightedAverage = True
              MinA = 1
              MaxA = 5
            Case "SURVSE_Age18_24"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CSurvSE da usare in sostituzione nella camnex
              ' (questa classe non viene piú usata per regionalizzare)
              '*****************************************
              datWrkDic = SURVSECo1
              IsWeightedAverage = True
              MinA = -2
              MaxA = 2
            Case "SURVSE_Age25_34"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CSurvSE da usare in sostituzione nella camnex
              ' (questa classe non viene piú usata per regionalizzare)
              '*****************************************
              datWrkDic = SURVSECo2
              IsWeightedAverage = True
              MinA = -2
              MaxA = 2
            Case "SURVSE_Age35_44"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CSurvSE da usare in sostituzione nella camnex
              ' (questa classe non viene piú usata per regionalizzare)
              '*****************************************
              datWrkDic = SURVSECo3
              IsWeightedAverage = True
              MinA = -2
              MaxA = 2
            Case "SURVSE_Age45_54"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CSurvSE da usare in sostituzione nella camnex
              ' (questa classe non viene piú usata per regionalizzare)
              '*****************************************
              datWrkDic = SURVSECo4
              IsWeightedAverage = True
              MinA = -2
              MaxA = 2
            Case "SURVSE_Age55_64"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CSurvSE da usare in sostituzione nella camnex
              ' (questa classe non viene piú usata per regionalizzare)
              '*****************************************
              datWrkDic = SURVSECo5
              IsWeightedAverage = True
              MinA = -2
              MaxA = 2
            Case "SURVSE_Age65Plus"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CSurvSE da usare in sostituzione nella camnex
              ' (questa classe non viene piú usata per regionalizzare)
              '*****************************************
              datWrkDic = SURVSECo6
              IsWeightedAverage = True
              MinA = -2
              MaxA = 2
            Case "SURVSE_Total"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CSurvSE da usare in sostituzione nella camnex
              ' (questa classe non viene piú usata per regionalizzare)
              '*****************************************
              datWrkDic = SURVSECoTotal
              IsWeightedAverage = True
              MinA = -2
              MaxA = 2
            Case "TRADSRAT_Age18_24"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CTradSRate da usare in sostituzione nella camnex
              ' (questa classe non viene piú usata per regionalizzare)
              '*****************************************
              datWrkDic = TradSecRCo1
              IsWeightedAverage = True
              MinA = -2
              MaxA = 2
            Case "TRADSRAT_Age25_34"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CTradSRate da usare in sostituzione nella camnex
              ' (questa classe non viene piú usata per regionalizzare)
              '*****************************************
              datWrkDic = TradSecRCo2
              IsWeightedAverage = True
              MinA = -2
              MaxA = 2
            Case "TRADSRAT_Age35_44"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CTradSRate da usare in sostituzione nella camnex
              ' (questa classe non viene piú usata per regionalizzare)
              '*****************************************
              datWrkDic = TradSecRCo3
              IsWeightedAverage = True
              MinA = -2
              MaxA = 2
            Case "TRADSRAT_Age45_54"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CTradSRate da usare in sostituzione nella camnex
              ' (questa classe non viene piú usata per regionalizzare)
              '*****************************************
              datWrkDic = TradSecRCo4
              IsWeightedAverage = True
              MinA = -2
              MaxA = 2
            Case "TRADSRAT_Age55_64"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CTradSRate da usare in sostituzione nella camnex
              ' (questa classe non viene piú usata per regionalizzare)
              '*****************************************
              datWrkDic = TradSecRCo5
              IsWeightedAverage = True
              MinA = -2
              MaxA = 2
            Case "TRADSRAT_Age65Plus"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CTradSRate da usare in sostituzione nella camnex
              ' (questa classe non viene piú usata per regionalizzare)
              '*****************************************
              datWrkDic = TradSecRCo6
              IsWeightedAverage = True
              MinA = -2
              MaxA = 2
            Case "TRADSRAT_Total"
              ' solo strutturali !!!
              '*****************************************
              ' nuova denominazione di CTradSRate da usare in sostituzione nella camnex
              ' (questa classe non viene piú usata per regionalizzare)
              '*****************************************
              datWrkDic = TradSecRCoTotal
              IsWeightedAverage = True
              MinA = -2
              MaxA = 2
            Case Else
              ' Unknown series get an entry for every regionalized country with no value, so the
              ' joins below still form one group for each region that has population data.
              datWrkDic = New Dictionary(Of String, Nullable(Of Single))
              For Each k As String In cntx.Regionalization.Keys
                datWrkDic.Add(k, Nothing)
              Next
          End Select
      End Select

      If IsWeightedAverage Then
        If MustNormalize Then
          rVal = (From s In datWrkDic
                  Join r In cntx.Regionalization On s.Key Equals r.Key
                  Group s.Value By RegionId = r.Value Into Data = Group, TotalVal = Sum(Value)
                  ).ToDictionary(
            Function(grp) grp.RegionId, Function(grp) Commons.ApplyLimits(grp.TotalVal, MinA, MaxA))
        Else
          ' Population-weighted mean per region: sum(value × population) / sum(population), then
          ' clamped to MinA..MaxA. Example: country A has 1 with population 10 and B has -1 with
          ' population 30, both in one region, giving (10 - 30) / 40 = -0.5. Countries missing
          ' from the regionalization or from CPOP drop out of the joins. Regions with no matched
          ' country get no entry at all. A null value gives a null product, which Sum skips, but
          ' that country's population still counts in TotalWeight.
          rVal = (From s In datWrkDic
                  Join r In cntx.Regionalization On s.Key Equals r.Key
                  Join w In cpopDic On s.Key Equals w.Key
                  Group Value = s.Value, Weight = w.Value By RegionId = r.Value Into Data = Group, TotalWeight = Sum(Weight)
                  ).ToDictionary(
            Function(grp) grp.RegionId, Function(grp) Commons.ApplyLimits(grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight, MinA, MaxA))
        End If
      Else
        If MustNormalize Then
          rVal = (From s In datWrkDic
                  Join r In cntx.Regionalization On s.Key Equals r.Key
                  Group s.Value By RegionId = r.Value Into Data = Group, TotalVal = Sum(Value)
                  ).ToDictionary(
            Function(grp) grp.RegionId, Function(grp) grp.TotalVal)
        Else
          ' This path applies no MinA..MaxA limits, unlike the averaged series above.
          rVal = (From s In datWrkDic
                  Join r In cntx.Regionalization On s.Key Equals r.Key
                  Join w In cpopDic On s.Key Equals w.Key
                  Group Value = s.Value, Weight = w.Value By RegionId = r.Value Into Data = Group, TotalWeight = Sum(Weight)
                  ).ToDictionary(
            Function(grp) grp.RegionId, Function(grp) grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight)
        End If
      End If

      Return rVal

    End Function
  End Class
End Module
