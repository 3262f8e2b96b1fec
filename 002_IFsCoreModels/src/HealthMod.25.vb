' Fills HealthRatioYLDYLLRegion with YLD-to-YLL ratios per region, cause and sex by running raw
' SQL on the database connection of an IFs2Context. Most causes take the ratio of GBD group
' totals, mapped to regions through GroupIDNewFull and GroupingFull. Causes 1, 6 and 8 first
' subtract listed sub-cause totals from a parent code in work tables, then take the ratio of the
' remainders. Ratios summed from the country tables through RegionalizationFull then replace the
' group-based rows that share their region, cause and sex. Work tables are created, filled and
' dropped in sequence on one connection, so the steps must run in the order written.
Option Explicit On
Imports IFs.Data
Imports Microsoft.EntityFrameworkCore
Partial Public Module HealthMod
    Partial Public Class HealthAggregator
        Inherits Commons.DefaultSumAggregator

        'RatioYLDYLL all regions and sex and cause
        Private Sub LoadRatioYLDtoYLL()

            Dim sql As String
            ' Maps cause index 1 to 14 to its GBD code string; element 0 is never read because
            ' every loop starts at 1. The index, not the string, is written to the Code column of
            ' the ratio table: cause 3 is read from rows with Code 'U104' and stored as Code 3.
            Dim t As String() = New String(14) {}

            t(1) = "U001"
            t(2) = "U060"
            t(3) = "U104"
            t(4) = "U115"
            t(5) = "U111"
            t(6) = "U059"
            t(7) = "U150"
            t(8) = "U149"
            t(9) = "U156"
            t(10) = "U079"
            t(11) = "U009"
            t(12) = "U010"
            t(13) = "U020"
            t(14) = "U038"

            ' Sub-cause codes subtracted from the parent codes t(1), t(6) and t(8). Element v
            ' pairs with codes(v) below, so q(1) 'U009' is taken from 'U001', q(2) 'U060' from
            ' 'U059', and q(3) 'U150' from 'U149'.
            Dim q As String() = New String(3) {}
            q(1) = "U009"
            q(2) = "U060"
            q(3) = "U150"
            ' Extra codes subtracted only from cause 1 ('U001'), along with q(1).
            Dim r As String() = New String(3) {}
            r(1) = "U010"
            r(2) = "U020"
            r(3) = "U038"
            ' Extra codes subtracted only from cause 6 ('U059'), along with q(2); 'U081' is the
            ' one entry that is not also a t code.
            Dim p As String() = New String(5) {}
            p(1) = "U104"
            p(2) = "U115"
            p(3) = "U111"
            p(4) = "U079"
            p(5) = "U081"


            Using ifscontext As New IFs2Context

                ifscontext.Clear(GetType(HealthRatioYLDYLLRegion))

                ' Every command below is built on the context's own DbConnection. It is opened
                ' only when closed, so an open connection is reused, and all work tables live on
                ' this one connection.
                Dim cn As Common.DbConnection = ifscontext.Database.GetDbConnection()

                If cn.State = ConnectionState.Closed Then
                    cn.Open()
                End If


                'Measels and Malaria: no females since sex is zero (sum without Females)
                For v As Integer = 2 To 14          'CausesID between 2 and 14

                    ' Cause 1 is left out by the loop start, and causes 6 and 8 by this test,
                    ' because their ratios are built later from parent totals minus sub-cause
                    ' totals.
                    If Not v = 6 And Not v = 8 Then

                        For s As Integer = 1 To 2           'Sex

                            Using cmdthe As Common.DbCommand = cn.CreateCommand()

                                ' For each GBD group other than World, the YLD total is divided by
                                ' the YLL total with the same code, gender and group. The row is
                                ' written once for every RegionNo that GroupingFull links to the
                                ' group's GroupNum. For example, v=3 with s=1 reads 'U104' rows of
                                ' gender 1 and stores Code 3, Gender 1.
                                sql = "INSERT INTO HealthRatioYLDYLLRegion " &
                                    "SELECT GroupingFull.RegionNo as RegionId, " & v.ToString & " AS Code, HealthGBDYLD.Gender, [HealthGBDYLD].[Total]/[HealthGBDYLL].[Total] AS RatioYLDYLL " &
                                    "FROM HealthGBDYLD, HealthGBDYLL, GroupIDNewFull, GroupingFull " &
                                    "WHERE HealthGBDYLD.Code = HealthGBDYLL.Code AND (HealthGBDYLD.Gender = HealthGBDYLL.Gender) AND (HealthGBDYLD.GroupName = HealthGBDYLL.GroupName) " &
                                    "AND HealthGBDYLL.GroupName = GroupIDNewFull.GroupName AND GroupIDNewFull.GroupNum = GroupingFull.GroupNo " &
                                    "AND (((HealthGBDYLD.gender) = " & s.ToString & ") And ((HealthGBDYLD.GroupName) <> 'World') And ((HealthGBDYLD.Code) = '" & t(v) & "')) " &
                                    "ORDER BY GroupingFull.RegionNo"

                                cmdthe.CommandText = sql
                                cmdthe.ExecuteNonQuery()

                            End Using

                        Next

                    End If

                Next

                ' Indices into t for the causes handled by subtraction. codes(v) and q(v) share
                ' the loop index 1 to 3, and element 0 is unused.
                Dim codes As Integer() = New Integer(3) {}
                codes(1) = 1
                codes(2) = 6
                codes(3) = 8

                'Measels and Malaria: add regions World - regions non world to a new table
                Using cmd1f As Common.DbCommand = cn.CreateCommand()
                    ' Each work table is dropped and recreated, so tables left by an earlier run
                    ' cannot add rows to the sums.
                    cmd1f.CommandText = "DROP TABLE IF EXISTS TMPHealthGBDYLD"
                    cmd1f.ExecuteNonQuery()

                    ' CREATE TABLE AS SELECT copies the column layout of HealthGBDYLD. The
                    ' GroupName IS NULL filter keeps only rows with no group name, so the table
                    ' starts empty when every source row has one. Later SELECT * inserts rely on
                    ' this matching layout.
                    sql = "CREATE TABLE TMPHealthGBDYLD as " &
                                            "SELECT HealthGBDYLD.* From HealthGBDYLD WHERE HealthGBDYLD.GroupName is Null"

                    cmd1f.CommandText = sql
                    cmd1f.ExecuteNonQuery()

                End Using
                Using cmd1ff As Common.DbCommand = cn.CreateCommand()
                    cmd1ff.CommandText = "DROP TABLE IF EXISTS TMPHealthGBDYLD2"
                    cmd1ff.ExecuteNonQuery()
                    ' The tables ending in 2 receive the summed remainders; the unsuffixed tables
                    ' hold the signed rows being summed.
                    sql = "CREATE TABLE TMPHealthGBDYLD2 as " &
                                            "SELECT HealthGBDYLD.* From HealthGBDYLD WHERE HealthGBDYLD.GroupName is Null"

                    cmd1ff.CommandText = sql
                    cmd1ff.ExecuteNonQuery()

                End Using

                Using cmd1f As Common.DbCommand = cn.CreateCommand()
                    cmd1f.CommandText = "DROP TABLE IF EXISTS TMPHealthGBDYLL"
                    cmd1f.ExecuteNonQuery()

                    ' The YLL pair mirrors the YLD pair and is built the same way from
                    ' HealthGBDYLL.
                    sql = "CREATE TABLE TMPHealthGBDYLL as " &
                                            "SELECT HealthGBDYLL.* From HealthGBDYLL WHERE HealthGBDYLL.GroupName is Null"

                    cmd1f.CommandText = sql
                    cmd1f.ExecuteNonQuery()

                End Using
                Using cmd1ff As Common.DbCommand = cn.CreateCommand()
                    cmd1ff.CommandText = "DROP TABLE IF EXISTS TMPHealthGBDYLL2"
                    cmd1ff.ExecuteNonQuery()
                    sql = "CREATE TABLE TMPHealthGBDYLL2 as " &
                                            "SELECT HealthGBDYLL.* From HealthGBDYLL WHERE HealthGBDYLL.GroupName is Null"

                    cmd1ff.CommandText = sql
                    cmd1ff.ExecuteNonQuery()

                End Using


                ' For each subtracted cause, the parent's non-World rows go in with their stored
                ' totals. The sub-cause rows go in negated and relabelled with the parent code, so
                ' grouping by code, gender and group gives parent minus sub-causes. Example for
                ' codes(2)=6 in one group and gender: 'U059' 100, 'U060' 30 and the five p codes
                ' totalling 50 leave 20.
                For v As Integer = 1 To 3

                    Using cmd3 As Common.DbCommand = cn.CreateCommand()

                        sql = "INSERT INTO TMPHealthGBDYLD " &
                            "SELECT HealthGBDYLD.* " &
                            "FROM HealthGBDYLD " &
                            "WHERE (((HealthGBDYLD.Code)='" & t(codes(v)) & "') AND ((HealthGBDYLD.GroupName)<>'World'))"

                        cmd3.CommandText = sql
                        cmd3.ExecuteNonQuery()

                    End Using
                    Using cmd3 As Common.DbCommand = cn.CreateCommand()

                        ' Only the four named columns are set on negated rows. This is enough
                        ' because the sum below groups on these four alone.
                        sql = "INSERT INTO TMPHealthGBDYLD(Code, [Total], Gender, GroupName) " &
                              "SELECT '" & t(codes(v)) & "',  -1*[Total], Gender, GroupName " &
                              "FROM HealthGBDYLD " &
                              "WHERE (((HealthGBDYLD.Code)='" & q(v) & "') AND ((HealthGBDYLD.GroupName)<>'World'))"

                        cmd3.CommandText = sql
                        cmd3.ExecuteNonQuery()

                    End Using

                    ' Cause 6 also subtracts the five p codes and cause 1 the three r codes; cause
                    ' 8 subtracts only q(3).
                    If codes(v) = 6 Then
                        For w As Integer = 1 To 5
                            Using cmd3 As Common.DbCommand = cn.CreateCommand()

                                sql = "INSERT INTO TMPHealthGBDYLD(Code, [Total], Gender, GroupName) " &
                                      "SELECT '" & t(codes(v)) & "',  -1*[Total], Gender, GroupName " &
                                      "FROM HealthGBDYLD " &
                                      "WHERE (((HealthGBDYLD.Code)='" & p(w) & "') AND ((HealthGBDYLD.GroupName)<>'World'))"

                                cmd3.CommandText = sql
                                cmd3.ExecuteNonQuery()

                            End Using

                        Next
                    ElseIf codes(v) = 1 Then
                        For w As Integer = 1 To 3
                            Using cmd3 As Common.DbCommand = cn.CreateCommand()

                                sql = "INSERT INTO TMPHealthGBDYLD(Code, [Total], Gender, GroupName) " &
                                      "SELECT '" & t(codes(v)) & "',  -1*[Total], Gender, GroupName " &
                                      "FROM HealthGBDYLD " &
                                      "WHERE (((HealthGBDYLD.Code)='" & r(w) & "') AND ((HealthGBDYLD.GroupName)<>'World'))"

                                cmd3.CommandText = sql
                                cmd3.ExecuteNonQuery()

                            End Using

                        Next
                    End If

                    Using cmd3 As Common.DbCommand = cn.CreateCommand()

                        ' Collapses the parent and negated rows into one remainder row per code,
                        ' gender and group. A sub-cause key with no parent row still yields a row,
                        ' holding only the negated sum.
                        sql = "INSERT INTO TMPHealthGBDYLD2(Code, [Total], Gender, GroupName) " &
                            "SELECT Code, SUM([Total]), Gender, GroupName FROM TMPHealthGBDYLD WHERE Code = '" & t(codes(v)) & "' GROUP BY Code, Gender, GroupName"

                        cmd3.CommandText = sql
                        cmd3.ExecuteNonQuery()

                    End Using

                    Using cmd3 As Common.DbCommand = cn.CreateCommand()

                        ' The same three steps are repeated for YLL, so both sides of the ratio
                        ' subtract the same sub-causes.
                        sql = "INSERT INTO TMPHealthGBDYLL " &
                              "SELECT HealthGBDYLL.* " &
                              "FROM HealthGBDYLL " &
                              "WHERE (((HealthGBDYLL.Code)='" & t(codes(v)) & "') AND ((HealthGBDYLL.GroupName)<>'World'))"

                        cmd3.CommandText = sql
                        cmd3.ExecuteNonQuery()

                    End Using

                    Using cmd3 As Common.DbCommand = cn.CreateCommand()

                        sql = "INSERT INTO TMPHealthGBDYLL(Code, [Total], Gender, GroupName) " &
                              "SELECT '" & t(codes(v)) & "',  -1*[Total], Gender, GroupName " &
                              "FROM HealthGBDYLL " &
                              "WHERE (((HealthGBDYLL.Code)='" & q(v) & "') AND ((HealthGBDYLL.GroupName)<>'World'))"

                        cmd3.CommandText = sql
                        cmd3.ExecuteNonQuery()

                    End Using

                    If codes(v) = 6 Then
                        For w As Integer = 1 To 5
                            Using cmd3 As Common.DbCommand = cn.CreateCommand()

                                sql = "INSERT INTO TMPHealthGBDYLL(Code, [Total], Gender, GroupName) " &
                                      "SELECT '" & t(codes(v)) & "',  -1*[Total], Gender, GroupName " &
                                      "FROM HealthGBDYLL " &
                                      "WHERE (((HealthGBDYLL.Code)='" & p(w) & "') AND ((HealthGBDYLL.GroupName)<>'World'))"

                                cmd3.CommandText = sql
                                cmd3.ExecuteNonQuery()

                            End Using

                        Next
                    ElseIf codes(v) = 1 Then
                        For w As Integer = 1 To 3
                            Using cmd3 As Common.DbCommand = cn.CreateCommand()

                                sql = "INSERT INTO TMPHealthGBDYLL(Code, [Total], Gender, GroupName) " &
                                      "SELECT '" & t(codes(v)) & "',  -1*[Total], Gender, GroupName " &
                                      "FROM HealthGBDYLL " &
                                      "WHERE (((HealthGBDYLL.Code)='" & r(w) & "') AND ((HealthGBDYLL.GroupName)<>'World'))"

                                cmd3.CommandText = sql
                                cmd3.ExecuteNonQuery()

                            End Using

                        Next
                    End If

                    Using cmd3 As Common.DbCommand = cn.CreateCommand()

                        sql = "INSERT INTO TMPHealthGBDYLL2(Code, [Total], Gender, GroupName) " &
                            "SELECT Code, SUM([Total]), Gender, GroupName FROM TMPHealthGBDYLL WHERE Code = '" & t(codes(v)) & "' GROUP BY Code, Gender, GroupName"

                        cmd3.CommandText = sql
                        cmd3.ExecuteNonQuery()

                    End Using


                Next

                ' The signed-row tables can go once their sums are in the tables ending in 2,
                ' which stay for the ratio step.
                Using drop As Common.DbCommand = cn.CreateCommand()

                    drop.CommandText = "DROP TABLE " & "[TMPHealthGBDYLD]"
                    drop.ExecuteNonQuery()

                End Using

                Using drop As Common.DbCommand = cn.CreateCommand()

                    drop.CommandText = "DROP TABLE " & "[TMPHealthGBDYLL]"
                    drop.ExecuteNonQuery()

                End Using


                ' Writes ratios for causes 1, 6 and 8 from the remainders, joining and mapping
                ' groups to regions exactly as the first loop, with Code set to codes(v). For
                ' example, codes(3)=8 reads the 'U149' remainders and stores Code 8.
                For v As Integer = 1 To 3
                    For s As Integer = 1 To 2           'Sex

                        Using cmdthe As Common.DbCommand = cn.CreateCommand()

                            sql = "INSERT INTO HealthRatioYLDYLLRegion " &
                                "SELECT GroupingFull.RegionNo as RegionId, " & codes(v).ToString & " AS Code, TMPHealthGBDYLD2.Gender, [TMPHealthGBDYLD2].[Total]/[TMPHealthGBDYLL2].[Total] AS RatioYLDYLL " &
                                "FROM TMPHealthGBDYLD2, TMPHealthGBDYLL2, GroupIDNewFull, GroupingFull " &
                                "WHERE TMPHealthGBDYLD2.Code = TMPHealthGBDYLL2.Code AND (TMPHealthGBDYLD2.Gender = TMPHealthGBDYLL2.Gender) AND (TMPHealthGBDYLD2.GroupName = TMPHealthGBDYLL2.GroupName) " &
                                "AND TMPHealthGBDYLL2.GroupName = GroupIDNewFull.GroupName AND GroupIDNewFull.GroupNum = GroupingFull.GroupNo " &
                                "AND (((TMPHealthGBDYLD2.gender) = " & s.ToString & ") And ((TMPHealthGBDYLD2.GroupName) <> 'World') And ((TMPHealthGBDYLD2.Code) = '" & t(codes(v)) & "')) " &
                                "ORDER BY GroupingFull.RegionNo"

                            cmdthe.CommandText = sql
                            cmdthe.ExecuteNonQuery()

                        End Using
                    Next
                Next

                Using cmdf As Common.DbCommand = cn.CreateCommand()
                    ' Sets missing ratios, such as those from a NULL total, to 0. It runs before
                    ' the country-based rows are merged in, so it touches only the GBD-group
                    ' ratios written so far.
                    cmdf.CommandText = "UPDATE HealthRatioYLDYLLRegion SET RatioYLDYLL = 0 WHERE RatioYLDYLL IS NULL"
                    cmdf.ExecuteNonQuery()

                End Using

                ' The remainder tables are dropped only after the ratio loop and the NULL pass
                ' have used them.
                Using drop As Common.DbCommand = cn.CreateCommand()
                    drop.CommandText = "DROP TABLE TMPHealthGBDYLD2"
                    drop.ExecuteNonQuery()

                End Using
                Using drop As Common.DbCommand = cn.CreateCommand()
                    drop.CommandText = "DROP TABLE TMPHealthGBDYLL2"
                    drop.ExecuteNonQuery()

                End Using

                'Start Regionalization and sum lost 14 folders
                Using cmd1f As Common.DbCommand = cn.CreateCommand()
                    ' Empty copy of the ratio table's layout, so its rows can later be copied back
                    ' with SELECT *.
                    cmd1f.CommandText = "DROP TABLE IF EXISTS TMPHealthRatioYLDYLLRegion"
                    cmd1f.ExecuteNonQuery()

                    sql = "CREATE TABLE TMPHealthRatioYLDYLLRegion as " &
                                            "SELECT HealthRatioYLDYLLRegion.* From HealthRatioYLDYLLRegion WHERE HealthRatioYLDYLLRegion.RegionId is Null"

                    cmd1f.CommandText = sql
                    cmd1f.ExecuteNonQuery()

                End Using

                ' Covers causes 1 to 15 and both sexes. A key is written only when some country
                ' mapped to that region has matching YLD and YLL rows with a positive YLL total.
                For v As Integer = 1 To 15
                    For s As Integer = 1 To 2           'Sex

                        Using cmdthe As Common.DbCommand = cn.CreateCommand()

                            ' Rows with a YLL total of zero or less are left out, so no
                            ' country ratio divides by zero and those keys keep their GBD
                            ' value. Causes 1–15 here are CauseID values of the country
                            ' tables, not indices into t. Matching countries are grouped, so
                            ' each NewRegion gets one row from its summed YLD and YLL totals.
                            sql = "INSERT INTO TMPHealthRatioYLDYLLRegion " &
                                    "SELECT RegionalizationFull.NewRegion as RegionId, " & v.ToString & " AS Code, HealthGBDCtryYLD.sex as Gender, SUM([HealthGBDCtryYLD].[Total])/SUM([HealthGBDCtryYLL].[Total]) AS RatioYLDYLL " &
                                    "FROM HealthGBDCtryYLD, HealthGBDCtryYLL, RegionalizationFull " &
                                    "WHERE HealthGBDCtryYLD.CauseID = HealthGBDCtryYLL.CauseID AND (HealthGBDCtryYLD.sex = HealthGBDCtryYLL.sex) AND (HealthGBDCtryYLD.Country = HealthGBDCtryYLL.Country) " &
                                    "AND HealthGBDCtryYLL.Country = RegionalizationFull.Country AND " &
                                    "(((HealthGBDCtryYLD.sex) = " & s.ToString & ") And ((HealthGBDCtryYLD.CauseId) = " & v.ToString & "))  AND [HealthGBDCtryYLL].[Total] > 0 " &
                                    "GROUP BY RegionalizationFull.NewRegion, HealthGBDCtryYLD.sex " &
                                    "ORDER BY RegionalizationFull.NewRegion"

                            cmdthe.CommandText = sql
                            cmdthe.ExecuteNonQuery()

                        End Using
                    Next
                Next

                ' Deleting every group-based row whose region, cause and sex match a country-based
                ' row lets the insert below replace those values rather than sit beside them. Keys
                ' with no country data keep their GBD-group ratios.
                Using cmd1 As Common.DbCommand = cn.CreateCommand()
                    'Delete redundant info
                    sql = "DELETE FROM HealthRatioYLDYLLRegion Where Exists(Select * from TMPHealthRatioYLDYLLRegion as T where T.RegionId = HealthRatioYLDYLLRegion.RegionId AND T.Code = HealthRatioYLDYLLRegion.Code AND " &
                           " T.Gender = HealthRatioYLDYLLRegion.Gender)"

                    cmd1.CommandText = sql
                    cmd1.ExecuteNonQuery()

                End Using

                ' SELECT * relies on the column order copied when TMPHealthRatioYLDYLLRegion was
                ' created from this table.
                Using cmd1 As Common.DbCommand = cn.CreateCommand()
                    'Add regional values calculated from countries
                    sql = "INSERT INTO HealthRatioYLDYLLRegion SELECT * FROM TMPHealthRatioYLDYLLRegion"

                    cmd1.CommandText = sql
                    cmd1.ExecuteNonQuery()

                End Using

                ' Drops the last work table. The context is disposed when the outer Using ends.
                Using drop As Common.DbCommand = cn.CreateCommand()
                    drop.CommandText = "DROP TABLE " & "TMPHealthRatioYLDYLLRegion"
                    drop.ExecuteNonQuery()

                End Using

            End Using

        End Sub
    End Class

End Module
