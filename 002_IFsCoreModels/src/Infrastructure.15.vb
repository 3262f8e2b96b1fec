' Part of the partial Infrastructure module, it declares the partial class INFRAAggregator, which
' inherits Commons.DefaultSumAggregator. Its private Single fields are grouped by asset kind:
' roads, land, water, electricity, sanitation, ICT and telecom. Each kind has a lifetime plus a
' lower and an upper cost bound. Six Single arrays hold component weights for those groups.
Partial Public Module Infrastructure
    Partial Public Class INFRAAggregator
        Inherits Commons.DefaultSumAggregator

        'Road Vars
        Dim infraroadunpavedlife As Single
        ''' <summary>
        ''' Each asset kind repeats the same trio of a lifetime, a lower cost bound and an upper
        ''' cost bound, and each starts at 0 until it is assigned.
        ''' </summary>
        Dim infraroadunpavedcostlower As Single
        Dim infraroadunpavedcostupper As Single
        Dim infraroadpavedlife As Single
        Dim infraroadpavedcostlower As Single
        Dim infraroadpavedcostupper As Single
        Dim landirlife As Single
        Dim landircostlower As Single
        Dim landircostupper As Single
        Dim watwastetreatlife As Single
        Dim watwastetreatcostlower As Single
        Dim watwastetreatcostupper As Single

        'Electricity Generation Vars
        Dim infraelecgenlife As Single
        Dim infraelecgencostlower As Single
        Dim infraelecgencostupper As Single
        ''' <summary>
        ''' Rural and urban electricity access keep separate trios, so a change to one leaves the
        ''' other unchanged.
        ''' </summary>
        Dim infraelecaccrurallife As Single
        Dim infraelecaccruralcostlower As Single
        Dim infraelecaccruralcostupper As Single
        Dim infraelecaccurbanlife As Single
        Dim infraelecaccurbancostlower As Single
        Dim infraelecaccurbancostupper As Single
        Dim watsafeimplife As Single
        Dim watsafeimpcostlower As Single
        Dim watsafeimpcostupper As Single
        Dim sanitationimplife As Single
        Dim sanitationimpcostlower As Single
        Dim sanitationimpcostupper As Single
        Dim sanitationlife As Single
        Dim sanitationcostlower As Single
        Dim sanitationcostupper As Single
        Dim watsafelife As Single
        Dim watsafecostlower As Single
        Dim watsafecostupper As Single

        'ICT Vars
        Dim ictbroadlife As Single
        Dim ictbroadcostlower As Single
        Dim ictbroadcostupper As Single
        Dim ictbroadmobillife As Single
        Dim ictbroadmobilcostlower As Single
        Dim ictbroadmobilcostupper As Single
        Dim ictmobillife As Single
        Dim ictmobilcostlower As Single
        Dim ictmobilcostupper As Single

        'Tele Vars
        Dim infratelelife As Single
        Dim infratelecostlower As Single
        Dim infratelecostupper As Single

        'INFRA WEIGHT VARS
        Dim infraindtradcompwt() As Single
        ''' <summary>
        ''' The weight arrays are declared without bounds, so each is Nothing until an array is
        ''' assigned to it, and indexing one before then throws a NullReferenceException.
        ''' </summary>
        Dim infraindictcompwt() As Single
        Dim infraindictzcompwt() As Single
        Dim infraindtrancompwt() As Single
        Dim infraindeleccompwt() As Single
        Dim infraindwatsancompwt() As Single
    End Class

End Module
