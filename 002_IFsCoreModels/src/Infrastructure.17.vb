' Reads nine named global parameter values from the database's GlobalParameters table and stores
' each in a matching shared DeclareVars field, where later model code can read them without
' another database query.
Imports IFs.Data
Imports Microsoft.EntityFrameworkCore
Imports NLog

Partial Public Module Infrastructure
    Partial Public Class INFRAAggregator
        Inherits Commons.DefaultSumAggregator

        ''' <summary>
        ''' Single throws when a name matches no row or several rows, so a missing or duplicated
        ''' parameter stops the read partway; fields assigned before the failure keep their new
        ''' values.
        ''' </summary>
        Private Sub ReadGlobalInfraParametersNew()
            ' Each Single runs its own lookup on this context, which is disposed at End Using.
            Using ctx = New IFsContext
                'Global parameters
                DeclareVars.sanithhmodel2sw = ctx.GlobalParameters.Single(Function(g) g.ParameterName = "sanithhmodel2sw").Value
                DeclareVars.waterhhlifepiped = ctx.GlobalParameters.Single(Function(g) g.ParameterName = "waterhhlifepiped").Value
                DeclareVars.waterhhlifeboreholetubewell = ctx.GlobalParameters.Single(Function(g) g.ParameterName = "waterhhlifeboreholetubewell").Value
                DeclareVars.waterhhlifedugwell = ctx.GlobalParameters.Single(Function(g) g.ParameterName = "waterhhlifedugwell").Value
                DeclareVars.sanithhlifesst = ctx.GlobalParameters.Single(Function(g) g.ParameterName = "sanithhlifesst").Value
                DeclareVars.sanithhlifepitlatrinebasic = ctx.GlobalParameters.Single(Function(g) g.ParameterName = "sanithhlifepitlatrinebasic").Value
                DeclareVars.sanithhlifepitlatrinetrad = ctx.GlobalParameters.Single(Function(g) g.ParameterName = "sanithhlifepitlatrinetrad").Value
                DeclareVars.watsafenewsw = ctx.GlobalParameters.Single(Function(g) g.ParameterName = "watsafenewsw").Value
                DeclareVars.watsafefwdsw = ctx.GlobalParameters.Single(Function(g) g.ParameterName = "watsafefwdsw").Value
            End Using
        End Sub

    End Class
End Module
