' Holds the state for EconomicAggregator, a class that extends
' Commons.GdpWeightedAverageAggregator, and does no computation of its own. Almost every member is
' a private auto-implemented property that maps a String key to a nullable Single, to a
' one-dimensional array of them, or to a two-dimensional array of them. Because the values are
' Single?, a key can be present while its value is Nothing, so readers must tell a missing key
' apart from a key with no value. Two Boolean properties and four fixed-size arrays complete the
' state, and none of it is given a value here.
Imports IFs.Data

Partial Public Module Economy

    Partial Public Class EconomicAggregator
        Inherits Commons.GdpWeightedAverageAggregator

        ''' <summary>
        ''' These are private auto-properties rather than fields: each has a hidden backing field,
        ''' and being Private, each can be read or set only from within EconomicAggregator.
        ''' </summary>
        Private Property CGDPPCP As IDictionary(Of String, Single?)
        Private Property CPOP As IDictionary(Of String, Single?)
        Private Property CGDPPCP2005 As IDictionary(Of String, Single?)
        Private Property CPOPURBAN As IDictionary(Of String, Single?)

        Private Property AGMCropValueTrade As IDictionary(Of String, Single?)
        Private Property AGXCropValueTrade As IDictionary(Of String, Single?)
        Private Property AGMMeatValueTrade As IDictionary(Of String, Single?)
        Private Property AGXMeatValueTrade As IDictionary(Of String, Single?)
        Private Property AGMFishValueTrade As IDictionary(Of String, Single?)
        Private Property AGXFishValueTrade As IDictionary(Of String, Single?)
        Private Property CENX As IDictionary(Of String, Single?)
        Private Property CENM As IDictionary(Of String, Single?)
        Private Property ENPOIL As IDictionary(Of String, Single?)
        Private Property ENPGAS As IDictionary(Of String, Single?)
        Private Property ENPCOAL As IDictionary(Of String, Single?)
        Private Property ENPHyd As IDictionary(Of String, Single?)
        Private Property ENPNUC As IDictionary(Of String, Single?)
        Private Property ENPOthRen As IDictionary(Of String, Single?)
        Private Property CLAB As IDictionary(Of String, Single?)
        Private Property CLABUNEMPR As IDictionary(Of String, Single?)
        Private Property CEDYRSAGE25T As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Unlike the scalar entries above, each key here maps to a Single? array, so a lookup
        ''' yields an array whose length this declaration does not fix; the array itself and each of
        ''' its elements can be Nothing.
        ''' </summary>
        Private Property cINFRAINVESTNEW As IDictionary(Of String, Single?())
        Private Property cINFRAINVESTMAINT As IDictionary(Of String, Single?())
        Private Property GExpDef As IDictionary(Of String, Single?)
        Private Property GExpHl As IDictionary(Of String, Single?)
        Private Property PrivExpHl As IDictionary(Of String, Single?)

        Private Property TExpHl As IDictionary(Of String, Single?)
        Private Property GExpEd As IDictionary(Of String, Single?)
        Private Property GExpRandD As IDictionary(Of String, Single?)
        Private Property ExpRandDTot As IDictionary(Of String, Single?)

        Private Property GExpHlCen As IDictionary(Of String, Single?)
        Private Property GExpHlTot As IDictionary(Of String, Single?)
        Private Property GExpEdCen As IDictionary(Of String, Single?)
        Private Property GExpEdTot As IDictionary(Of String, Single?)
        Private Property GExpInfra As IDictionary(Of String, Single?)
        Private Property GExpInfraOther As IDictionary(Of String, Single?)
        Private Property GExpOt As IDictionary(Of String, Single?)
        Private Property GExpHlLocal As IDictionary(Of String, Single?)
        Private Property GExpEdLocal As IDictionary(Of String, Single?)
        Private Property CXARMS As IDictionary(Of String, Single?)
        Private Property CMARMS As IDictionary(Of String, Single?)
        Private Property CMILEXPSTOCK As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Boolean properties default to False, so both processed flags read False on a new
        ''' instance until something sets them.
        ''' </summary>
        Private Property processedGovCon As Boolean

        Private Property processedGovConAdj As Boolean

        Private Property exports As IDictionary(Of String, Single?)
        Private Property cimports As IDictionary(Of String, Single?)
        Private Property CCurAct As IDictionary(Of String, Single?)
        Private Property CAIDREC As IDictionary(Of String, Single?)

        ''' <summary>
        ''' The constructor is empty, and VB still runs the parameterless base constructor first. No
        ''' dictionary is created here, so every property starts as Nothing, and calling a member
        ''' such as Item or ContainsKey on one before it is assigned throws a
        ''' NullReferenceException.
        ''' </summary>
        Public Sub New()

        End Sub

        Private Property XAG As IDictionary(Of String, Single?)
        Private Property MAG As IDictionary(Of String, Single?)
        Private Property XEN As IDictionary(Of String, Single?)
        Private Property MEN As IDictionary(Of String, Single?)

        ''' <summary>
        ''' Like the other array-valued entries, each key maps to a whole Single? array rather than
        ''' one value, so callers index twice: once by key and once by position.
        ''' </summary>
        Private Property CENP As IDictionary(Of String, Single?())
        Private Property MerchEx As IDictionary(Of String, Single?)
        Private Property ServiceEx As IDictionary(Of String, Single?)
        Private Property XSR As IDictionary(Of String, Single?)
        Private Property MerchIm As IDictionary(Of String, Single?)
        Private Property ServiceIm As IDictionary(Of String, Single?)
        Private Property MSR As IDictionary(Of String, Single?)
        Private Property ArmsIm As IDictionary(Of String, Single?)
        Private Property XIC As IDictionary(Of String, Single?)
        Private Property MIC As IDictionary(Of String, Single?)
        Private Property goodsXIC As IDictionary(Of String, Single?)
        Private Property goodsMIC As IDictionary(Of String, Single?)
        Private Property ICTShare As IDictionary(Of String, Single?)
        Private Property RemEx As IDictionary(Of String, Single?)
        Private Property RemIm As IDictionary(Of String, Single?)

        Private Property XMA As IDictionary(Of String, Single?)
        Private Property MMA As IDictionary(Of String, Single?)
        Private Property XMN As IDictionary(Of String, Single?)
        Private Property MMN As IDictionary(Of String, Single?)

        Private Property ValAdd As IDictionary(Of String, Single?())
        Private Property CPCON As IDictionary(Of String, Single?)
        Private Property CGCon As IDictionary(Of String, Single?)
        Private Property CINVEST As IDictionary(Of String, Single?)
        Private Property CGovCon As IDictionary(Of String, Single?)

        Private Property CGovConLocal As IDictionary(Of String, Single?)
        Private Property CGDPSHADOWSHR As IDictionary(Of String, Single?)
        Private Property CGDPINFORMSHR As IDictionary(Of String, Single?)

        Private Property CLABINFORMSHR As IDictionary(Of String, Single?)
        Private Property CLABINFORMSECINFTOTAL As IDictionary(Of String, Single?)
        Private Property CLABINFORMSECINFFEMALE As IDictionary(Of String, Single?)
        Private Property CLABINFORMSECINFMALE As IDictionary(Of String, Single?)
        Private Property CLABINFORMSECOTHTHANINFTOTAL As IDictionary(Of String, Single?)
        Private Property CLABINFORMSECOTHTHANINFMALE As IDictionary(Of String, Single?)
        Private Property CLABINFORMSECOTHTHANINFFEMALE As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Single?(,) values are two-dimensional: each key maps to a rectangular grid read as
        ''' value(i, j), with both bounds set wherever the array is built, not by this declaration.
        ''' </summary>
        Private Property CLABEMPS As IDictionary(Of String, Single?(,))
        Private Property CLABWAGESSHRSKL As IDictionary(Of String, Single?(,))
        Private Property CLABSUP As IDictionary(Of String, Single?())
        Private Property CGovRevLocal As IDictionary(Of String, Single?)
        Private Property GovRevPerSave As IDictionary(Of String, Single?)
        Private Property CGovExpLocal As IDictionary(Of String, Single?)
        Private Property CGovExp As IDictionary(Of String, Single?)
        Private Property CFirmTaxR As IDictionary(Of String, Single?)
        Private Property CSSWelTaxR As IDictionary(Of String, Single?)
        Private Property CIndirectTaxR As IDictionary(Of String, Single?)
        Private Property CTariffTaxR As IDictionary(Of String, Single?)
        Private Property CTariffTaxRSec As IDictionary(Of String, Single?())
        Private Property CHHTaxR As IDictionary(Of String, Single?)
        Private Property CGovSSWel As IDictionary(Of String, Single?)
        Private Property CGovHHPenT As IDictionary(Of String, Single?)


        Private Property GMN As IDictionary(Of String, Single?)
        Private Property GSR As IDictionary(Of String, Single?)

        Private Property IMN As IDictionary(Of String, Single?)
        Private Property ISR As IDictionary(Of String, Single?)

        ''' <summary>
        ''' Unlike its neighbours, this is declared as the concrete Dictionary rather than
        ''' IDictionary, so Dictionary-specific members are available on it and only a Dictionary or
        ''' a subclass of it can be assigned.
        ''' </summary>
        Private Property AMatCountry As Dictionary(Of String, Single?(,))
        Private Property AppConEn As IDictionary(Of String, Single?)

        ''' <summary>
        ''' Dim at class level declares Private instance fields, so each new EconomicAggregator gets
        ''' its own arrays. iothresh(0 To 10) allocates 11 Single elements, all 0 at first.
        ''' </summary>
        Dim iothresh(0 To 10) As Single
        ''' <summary>
        ''' agStart, agEnd and AGName share the bounds 0 To 11, so each holds 12 elements and any
        ''' index valid for one is valid for the others; the Integer elements start at 0 and the
        ''' String elements of AGName start as Nothing.
        ''' </summary>
        Dim agStart(0 To 11) As Integer
        Dim agEnd(0 To 11) As Integer
        Dim AGName(0 To 11) As String
    End Class

End Module
