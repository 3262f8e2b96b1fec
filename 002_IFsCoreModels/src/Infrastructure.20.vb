' Two private helpers for INFRAAggregator: one interpolates a unit cost between two driver
' endpoints, the other splits water and sanitation household shares by population group. Both
' write their results through ByRef parameters or shared dictionaries rather than returning
' values.
Imports System.Collections.Concurrent
Imports IFs.Data
Imports System.Threading.Tasks.Dataflow

Partial Public Module Infrastructure
   ''' <summary>
   ''' Calculates Infrastructures-related Inputs
   ''' </summary>
   Partial Public Class INFRAAggregator
      Inherits Commons.DefaultSumAggregator

      ''' <summary>
      ''' Linear interpolation with the driver clamped above at Drvr_UpVal; for example, driver
      ''' bounds 10–20 and cost bounds 100–200 with a driver of 15 give 150, and a driver of 25
      ''' gives 200.
      ''' </summary>
      Private Sub CalcInfraUnitCost(Drvr_UpVal As Single?,
                        Drvr_LowVal As Single?,
                        UCost_UpVal As Single?,
                        UCost_LowVal As Single?,
                        Drvr_CurVal As Single?,
                        ByRef UCost_CurVal As Single?,
                        Optional Increasing As Boolean = True)

         If Increasing = True Then
            If Drvr_CurVal <= Drvr_LowVal Then
               UCost_CurVal = UCost_LowVal
            Else
               UCost_CurVal = UCost_LowVal + (UCost_UpVal - UCost_LowVal) * (Amin(Drvr_CurVal, Drvr_UpVal) - Drvr_LowVal) / (Drvr_UpVal - Drvr_LowVal)
            End If
         Else
            ' When decreasing, the cost runs the other way: a driver at or below the low bound
            ' gets the upper cost, and a driver of 15 in the example above gives 200 − 50 = 150.
            If Drvr_CurVal <= Drvr_LowVal Then
               UCost_CurVal = UCost_UpVal
            Else
               UCost_CurVal = UCost_UpVal - (UCost_UpVal - UCost_LowVal) * (Amin(Drvr_CurVal, Drvr_UpVal) - Drvr_LowVal) / (Drvr_UpVal - Drvr_LowVal)
            End If
         End If

      End Sub

      ''' <summary>
      ''' Column 1 is weighted by CPOPURBAN and column 2 by CPOPRURAL, and every result is clamped
      ''' to 0–100.
      ''' </summary>
      Private Sub ComputeFromAtLeastBasic(sCountry As String,
                        CAtLeastBasic() As IDictionary(Of String, Single?),
                        CWatSanHH(,) As IDictionary(Of String, Single?))

         If CAtLeastBasic(1)(sCountry).HasValue Then
            CWatSanHH(5, 1)(sCountry) = AMAX(0, Amin(100, CAtLeastBasic(1)(sCountry) * CWatSanHH(5, 3)(sCountry) / CAtLeastBasic(3)(sCountry)))
            CWatSanHH(4, 1)(sCountry) = AMAX(0, Amin(100, CAtLeastBasic(1)(sCountry) - CWatSanHH(5, 1)(sCountry)))
            ' Chosen so the population-weighted mean of columns 1 and 2 equals column 3; for
            ' example, 60 overall, population 100, urban 40 and column 1 at 75 give (6000 − 3000)
            ' / 60 = 50.
            CWatSanHH(5, 2)(sCountry) = AMAX(0, Amin(100, (CWatSanHH(5, 3)(sCountry) * CPOP(sCountry) - CWatSanHH(5, 1)(sCountry) * CPOPURBAN(sCountry)) / CPOPRURAL(sCountry)))
            If CAtLeastBasic(2)(sCountry).HasValue Then
               CWatSanHH(4, 2)(sCountry) = AMAX(0, Amin(100, CAtLeastBasic(2)(sCountry) - CWatSanHH(5, 2)(sCountry)))
            End If
         Else
            ' Mirrors the branch above, starting from the column 2 value when the column 1 input
            ' is missing.
            If CAtLeastBasic(2)(sCountry).HasValue Then
               CWatSanHH(5, 2)(sCountry) = AMAX(0, Amin(100, CAtLeastBasic(2)(sCountry) * CWatSanHH(5, 3)(sCountry) / CAtLeastBasic(3)(sCountry)))
               CWatSanHH(4, 2)(sCountry) = AMAX(0, Amin(100, CAtLeastBasic(2)(sCountry) - CWatSanHH(5, 2)(sCountry)))
               CWatSanHH(5, 1)(sCountry) = AMAX(0, Amin(100, (CWatSanHH(5, 3)(sCountry) * CPOP(sCountry) - CWatSanHH(5, 2)(sCountry) * CPOPRURAL(sCountry)) / CPOPURBAN(sCountry)))
               If CAtLeastBasic(1)(sCountry).HasValue Then
                  CWatSanHH(4, 1)(sCountry) = AMAX(0, Amin(100, CAtLeastBasic(1)(sCountry) - CWatSanHH(5, 1)(sCountry)))
               End If
            End If
         End If

      End Sub

   End Class
End Module
