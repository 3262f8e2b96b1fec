' Helpers for forecast setup: one turns a 1-based Single array into a dictionary, one measures the
' span of a year list, and one loads the exogenous variable tables of a model from the SQLite
' history database. The loader joins the model's exogenous variables to their general entries. It
' then temporarily renames each source table to its general name and hands it to
' LoadTable4ExogenousForecast. It also resets the shared Commons dictionaries IFsVarsExTbls and
' IFsVarsExTblsYrs before loading.
Imports System.Net.Mail
Imports System.Reflection
Imports IFs.Data
Imports Microsoft.Data.Sqlite
Imports System.Transactions

Partial Public Module Commons
#Region "fields"

#End Region
    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="Arr"></param>
    ''' <param name="Dim1Count"></param>
    ''' <returns></returns>
    ''' <remarks>ONLY of 1 dimension</remarks>
    Public Function ConvertArrayToDict(Arr() As Single, Dim1Count As Integer) As Dictionary(Of Integer, Single?)
        ' Keys run from 1 to Dim1Count and index 0 of Arr is skipped, so Arr needs at least
        ' Dim1Count+1 elements; a Dim1Count of 0 or less returns an empty dictionary.
        Dim i As Integer
        Dim dict As Dictionary(Of Integer, Single?) = New Dictionary(Of Integer, Single?)
        For i = 1 To Dim1Count
            dict.Add(i, Arr(i))
        Next
        Return dict
    End Function
    Public Function getInterval(tbl As IDictionary(Of String, Single?()), ByRef years() As Short, ByRef context As IRebuildFacade, Optional CompareWithFirstYearHist As Boolean = False) As Integer
        Dim i As Integer
        Dim s As Integer
        Dim hFirstYear As Integer
        Dim hLastYear As Integer
        Dim tFirstYear As Integer
        Dim dLastYear As Integer
        ' The result is the last year minus a start year, e.g. years {1990,2000,2010} give
        ' 2010-1990 = 20; an empty list gives 0.
        getInterval = 0
        tFirstYear = 0 : hLastYear = 0
        With tbl
            For i = 0 To years.Count - 1
                s = years(i)
                ' The start year comes from the first element only, since tFirstYear stays fixed
                ' once it is nonzero, so years is expected to be in ascending order.
                If tFirstYear = 0 Then
                    ' With the flag set, a start year before context.FirstYear is clamped to it:
                    ' for {1990,2000,2010} and FirstYear 1995 the result becomes 2010-1995 = 15.
                    If CompareWithFirstYearHist Then
                        'Compare with the FirstYear (the minimum year in the database file with Historical data)
                        If s < context.FirstYear Then
                            tFirstYear = context.FirstYear
                        Else
                            tFirstYear = s
                        End If
                    Else
                        tFirstYear = s
                    End If
                End If
                ' hLastYear tracks the maximum year, not the last element.
                If s > hLastYear Then hLastYear = s
            Next
        End With


        getInterval = hLastYear - tFirstYear
        If CompareWithFirstYearHist Then
            If hLastYear - context.FirstYear < getInterval Then
            End If
        End If

    End Function
    Public Sub LoadTableSET4ExogenousForecast(ExogenousModelId As Integer, context As IForecastContext)
        With context
            Dim _ExogenousModelId = ExogenousModelId
            ' A model id of zero or less loads nothing and leaves the shared tables untouched.
            If _ExogenousModelId > 0 Then
                ' Both shared dictionaries are replaced with empty ones before loading, so earlier
                ' tables are discarded.
                Commons.IFsVarsExTbls = New Dictionary(Of String, IDictionary(Of String, Single?()))
                IFsVarsExTblsYrs = New Dictionary(Of String, Short())
                Dim SQLHistSerieConnection As SqliteConnection
                Dim SQLHistSerieCommand As SqliteCommand
                Dim DefaultValues As Dictionary(Of String, Single?)

                SQLHistSerieConnection = New SqliteConnection("DataSource=" & PutFdrvRun & "ifsHistSeries.db;")
                SQLHistSerieConnection.Open()
                SQLHistSerieCommand = SQLHistSerieConnection.CreateCommand

                Try
                Using ifsContext As New IFsContext
                    With ifsContext
                        Dim IFsExogenousVars = ifsContext.IFsExogenousVars
                        Dim IFsExogenousVarsGral = ifsContext.IFsExogenousVarsGral
                        Dim q = (From EV In IFsExogenousVars
                                Join GR In IFsExogenousVarsGral On EV.VarName Equals GR.VarName And EV.Dim2 Equals GR.Dim2 And EV.Dim3 Equals GR.Dim3
                                    Where EV.ExogenousModelId = _ExogenousModelId
                                    Select VarName = EV.VarName, EV.Dim2, EV.Dim3, TableName = GR.TableName, TableNameOrg = EV.TableName, AdjustmentTable = EV.AdjustmentTable, Adjustment = EV.Adjustment)
                        ' Default values are built from the POP slice at BaseYear only when NR
                        ' differs from the region count; otherwise DefaultValues stays Nothing
                        ' when passed to the loader.
                        If NR <> context.Regionalization.Count Then
                            DefaultValues = New Dictionary(Of String, Single?)
                            For Each item In From s In context.GetSlice("POP", BaseYear, CoalescePolicy.Null) Select s.Key, s.Value
                                DefaultValues.Add(item.Key, item.Value)
                            Next
                        End If
                        For Each EV In q
                            Dim Dim2 As String = EV.Dim2
                            Dim Dim3 As String = EV.Dim3
                            Dim TableName As String = EV.TableName
                            Try
                                ' The original table is renamed to the general table name so it is
                                ' read under that name; closing brackets are doubled so names stay
                                ' valid inside [ ] quoting.
                                SQLHistSerieCommand.CommandText = "ALTER TABLE [" & EV.TableNameOrg.Replace("]", "]]") & "] RENAME TO [" & EV.TableName.Replace("]", "]]") & "]"
                                SQLHistSerieCommand.ExecuteNonQuery()
                            Catch ex As Exception
                                ' If the rename fails, the table is loaded under its original name
                                ' and no restore is attempted.
                                TableName = EV.TableNameOrg
                            End Try
                            Try
                                LoadTable4ExogenousForecast(EV.VarName, Dim2, Dim3, TableName, DefaultValues, context, EV.Adjustment, EV.AdjustmentTable)
                            Finally
                                Try
                                    If TableName <> EV.TableNameOrg Then
                                        SQLHistSerieCommand.CommandText = "ALTER TABLE [" & EV.TableName.Replace("]", "]]") & "] RENAME TO [" & EV.TableNameOrg.Replace("]", "]]") & "]"
                                        SQLHistSerieCommand.ExecuteNonQuery()
                                    End If
                                Catch ex As Exception
                                    ' A failed restore is only printed, so the loop continues with
                                    ' the next variable.
                                    Debug.Print("There was an error restoring Exogenous Table " & TableName)
                                End Try
                            End Try
                        Next

                    End With
                End Using
                Finally
                    ' The command and connection are released even when the query or a load
                    ' throws.
                    SQLHistSerieCommand.Dispose()
                    SQLHistSerieConnection.Close()
                End Try
            End If
        End With
    End Sub

End Module
