' Holds the private state of SocPolAggregator, a subclass of DefaultSumAggregator. It has a
' parameterless constructor that only delegates to the base, a Boolean flag, and a long series of
' private properties, each typed as a dictionary from String keys to nullable Single values. Every
' dictionary shares that shape, so code that fills or reads one can treat them all alike. None is
' created here, so each starts as Nothing until it is assigned.
Imports IFs.Data
Imports IFs.Core.Commons
Imports Microsoft.EntityFrameworkCore
Imports System.Text.Json.Serialization

Partial Public Module SocioPol


    Partial Public Class SocPolAggregator : Inherits DefaultSumAggregator


        ''' <summary>
        ''' Passes straight to the DefaultSumAggregator constructor and assigns nothing itself, so
        ''' processed begins as False and every dictionary property begins as Nothing. Code that
        ''' indexes a dictionary before assigning it will raise a NullReferenceException.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' This Boolean auto-property keeps its default of False from construction until some code
        ''' sets it.
        ''' </summary>
        Private Property processed As Boolean

        ''' <summary>
        ''' The property is typed as the IDictionary interface, so any dictionary implementation can
        ''' be assigned to it. The Single? value type lets a key be present with Nothing as its
        ''' value, which differs from the key being absent.
        ''' </summary>
        Private Property CFreedom As IDictionary(Of String, Single?)

        Private Property CEconFree As IDictionary(Of String, Single?)

        Private Property CGovEffect As IDictionary(Of String, Single?)

        Private Property CGovRegQual As IDictionary(Of String, Single?)

        Private Property CGovCorrupt As IDictionary(Of String, Single?)

        Private Property CGovBusCost As IDictionary(Of String, Single?)

        Private Property CGovBusRegInd As IDictionary(Of String, Single?)

        Private Property CEthnic1 As IDictionary(Of String, Single?)

        Private Property CEthnic2 As IDictionary(Of String, Single?)

        Private Property CDemoc As IDictionary(Of String, Single?)

        Private Property CAutoc As IDictionary(Of String, Single?)

        Private Property CDemocPolity As IDictionary(Of String, Single?)

        Private Property CDemocPolyarchy As IDictionary(Of String, Single?)

        Private Property CGEM As IDictionary(Of String, Single?)

        Private Property CGII As IDictionary(Of String, Single?)

        Private Property CDRUGUSEAMPHETAMINE As IDictionary(Of String, Single?)

        Private Property CDRUGUSECOCAINE As IDictionary(Of String, Single?)

        Private Property CDRUGUSEOPIATES As IDictionary(Of String, Single?)

        Private Property CDRUGUSEPRESCRIPTOPIOID As IDictionary(Of String, Single?)

        ''' <summary>
        ''' This property has the same String-to-Single? shape as the C-prefixed properties around
        ''' it, although it is named without that prefix.
        ''' </summary>
        Private Property PopOver65 As IDictionary(Of String, Single?)

        Private Property CINCOMELTMID As IDictionary(Of String, Single?)

        Private Property CGCon As IDictionary(Of String, Single?)

        Private Property GExpDef As IDictionary(Of String, Single?)

        Private Property Ythblgtemp As IDictionary(Of String, Single?)

        Private Property Healthexptemp As IDictionary(Of String, Single?)

        Private Property ConsumptionperCapitatemp As IDictionary(Of String, Single?)

        Private Property AmphetamineIHME As IDictionary(Of String, Single?)

        Private Property CocaineIHME As IDictionary(Of String, Single?)

        Private Property OpioidIHME As IDictionary(Of String, Single?)

        Private Property Amph3 As IDictionary(Of String, Single?)

        Private Property Cocaine3 As IDictionary(Of String, Single?)

        Private Property Opiate3 As IDictionary(Of String, Single?)

        Private Property PresOp3 As IDictionary(Of String, Single?)

        Private Property CSVDTHSSELFHARM As IDictionary(Of String, Single?)

        Private Property CSVDTHSCONFLICT As IDictionary(Of String, Single?)

        Private Property CSVDTHSPOLICS As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Although it follows the previous declaration with no blank line, this is an independent
        ''' auto-property with its own backing storage.
        ''' </summary>
        Private Property CSVDTHSWOMENCHILDREN As IDictionary(Of String, Single?)

        Private Property CSVDTHSOTHERINTERPERSON As IDictionary(Of String, Single?)

        Private Property CSOCIETALVIOLENCEDEATHS As IDictionary(Of String, Single?)

        Private Property CSOCIETALVIOLENCEMEASURE As IDictionary(Of String, Single?)

        Private Property CSVDTHSWOMEN As IDictionary(Of String, Single?)

        Private Property CSVDTHSCHIL As IDictionary(Of String, Single?)

        Private Property CNPow As IDictionary(Of String, Single?)

        Private Property CCPowF As IDictionary(Of String, Single?)

        Private Property CNMilF As IDictionary(Of String, Single?)

        Private Property CEmbeddedness As IDictionary(Of String, Single?)

        Private Property CEmbeddednessGR As IDictionary(Of String, Single?)

        Private Property druginitsw As IDictionary(Of String, Single?)

        Private Property CNumNWP As IDictionary(Of String, Single?)

        Private Property CNumNWPGR As IDictionary(Of String, Single?)

        Private Property CEUMembSw As IDictionary(Of String, Single?)

        Private Property CGDPPCP As IDictionary(Of String, Single?)

        Private Property CGINIDOM As IDictionary(Of String, Single?)

        Private Property CPOP As IDictionary(Of String, Single?)

        Private Property CPOPURBAN As IDictionary(Of String, Single?)

        ''' <summary>
        ''' This is the last of the dictionary properties. Like the rest it is Private, so only code
        ''' inside SocPolAggregator can read or assign it, not subclasses or the base aggregator.
        ''' </summary>
        Private Property CGDP As IDictionary(Of String, Single?)

    End Class

End Module
