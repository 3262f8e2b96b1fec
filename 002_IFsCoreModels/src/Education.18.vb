Partial Public Module Education

#Region "Aggregator"
    Partial Public Class EDUAggregator
        Inherits Commons.DefaultSumAggregator

        ''' <summary>
        ''' Every table maps a String key to a nullable value, so a key can be present with the
        ''' value Nothing. Readers must treat that case separately from a key that is absent.
        ''' </summary>
        Private Property CEDSECENRNT As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Each auto-implemented property here starts as Nothing until a dictionary is assigned, so
        ''' reading or adding through one before then throws NullReferenceException instead of
        ''' acting as an empty table.
        ''' </summary>
        Private Property CEDSECPERT As IDictionary(Of String, Single?)
        Private Property CEDSECPER15TO24T As IDictionary(Of String, Single?)
        Private Property CEDSECPER20TO24T As IDictionary(Of String, Single?)
        ''' <summary>
        ''' The tables from here through CEdBasEnrGM share a trailing M, and the F block that
        ''' follows repeats the same fourteen stems in the same order. The T forms, where declared,
        ''' sit elsewhere in the class, so a new stem must be added to each block separately.
        ''' </summary>
        Private Property CEDSECLowrTRANM As IDictionary(Of String, Single?)
        Private Property CEDSECLowrENRGM As IDictionary(Of String, Single?)
        Private Property CEDSECLowrGRateM As IDictionary(Of String, Single?)
        ''' <summary>
        ''' VB identifiers ignore case, so CEdSecLowrVocM and CEDSECLowrTRANM compile alike. Any
        ''' lookup by name string is case-sensitive, though, and needs the exact mixed casing;
        ''' reflection with default flags is one such lookup.
        ''' </summary>
        Private Property CEdSecLowrVocM As IDictionary(Of String, Single?)
        Private Property CEDSECENRGM As IDictionary(Of String, Single?)
        Private Property CEDSECENRNM As IDictionary(Of String, Single?)
        Private Property CEDSECUpprTRANM As IDictionary(Of String, Single?)
        Private Property CEDSECUpprENRGM As IDictionary(Of String, Single?)
        Private Property CEDSECUpprGRateM As IDictionary(Of String, Single?)
        Private Property CEdSecUpprVocM As IDictionary(Of String, Single?)
        Private Property CEDSECPERM As IDictionary(Of String, Single?)
        Private Property CEDSECPER15TO24M As IDictionary(Of String, Single?)
        Private Property CEDSECPER20TO24M As IDictionary(Of String, Single?)
        Private Property CEdBasEnrGM As IDictionary(Of String, Single?)
        Private Property CEDSECLowrTRANF As IDictionary(Of String, Single?)
        Private Property CEDSECLowrENRGF As IDictionary(Of String, Single?)
        Private Property CEDSECLowrGRateF As IDictionary(Of String, Single?)
        Private Property CEdSecLowrVocF As IDictionary(Of String, Single?)
        Private Property CEDSECENRGF As IDictionary(Of String, Single?)
        Private Property CEDSECENRNF As IDictionary(Of String, Single?)
        Private Property CEDSECUpprTRANF As IDictionary(Of String, Single?)
        Private Property CEDSECUpprENRGF As IDictionary(Of String, Single?)
        Private Property CEDSECUpprGRateF As IDictionary(Of String, Single?)
        Private Property CEdSecUpprVocF As IDictionary(Of String, Single?)
        Private Property CEDSECPERF As IDictionary(Of String, Single?)
        Private Property CEDSECPER15TO24F As IDictionary(Of String, Single?)
        Private Property CEDSECPER20TO24F As IDictionary(Of String, Single?)
        Private Property CEdBasEnrGF As IDictionary(Of String, Single?)
        ''' <summary>
        ''' This T table for the LowrTRAN stem sits apart from its M and F forms, directly before
        ''' the GR table whose name spells the same stem as Tran.
        ''' </summary>
        Private Property CEDSECLowrTRANT As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Each GR table sits beside a value table with the same stem and differs only in
        ''' suffix. Any code that pairs them by name has to keep that naming intact when a table
        ''' is added or renamed.
        ''' </summary>
        Private Property CEdSecLowrTranGR As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Unlike their neighbours, the year tables here and at 47, 49, 50, 52 and 53 hold
        ''' Short? rather than Single?. Their values are whole numbers limited to -32768 through
        ''' 32767. Arithmetic that mixes them with the Single? tables widens them to Single.
        ''' Converting a result back to Short throws OverflowException outside that range.
        ''' </summary>
        Private Property CEdSecLowrTranIYR As IDictionary(Of String, Short?)
        ''' <summary>
        ''' Subtracting two Short? values gives Short? in VB. For example, 2015 - 2005 gives 10, and
        ''' Nothing on either side gives Nothing. Under default overflow checking, a difference past
        ''' 32767 throws OverflowException.
        ''' </summary>
        Private Property CEdSecLowrTranFYR As IDictionary(Of String, Short?)
        ''' <summary>
        ''' The IVal tables hold Single? while their IYR and FYR neighbours hold Short?. Dividing an
        ''' IVal value by a Short? span therefore yields Single?.
        ''' </summary>
        Private Property CEdSecLowrTranIVal As IDictionary(Of String, Single?)
        Private Property CEdSecLowrEnrgIYR As IDictionary(Of String, Short?)
        Private Property CEdSecLowrEnrgFYR As IDictionary(Of String, Short?)
        Private Property CEdSecLowrEnrgIVal As IDictionary(Of String, Single?)
        Private Property CEdSecLowrGradIYR As IDictionary(Of String, Short?)
        Private Property CEdSecLowrGradFYR As IDictionary(Of String, Short?)
        Private Property CEdSecLowrGradIVal As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Each T table from here to CEdSecUpprGradGR is followed by its GR table. Only the three
        ''' Lowr stems also carry IYR, FYR and IVal tables. The graduation pair is spelled GRate in
        ''' the T name and Grad in the GR name.
        ''' </summary>
        Private Property CEDSECLowrENRGT As IDictionary(Of String, Single?)
        Private Property CEdSecLowrEnrgGR As IDictionary(Of String, Single?)
        Private Property CEDSECLowrGRateT As IDictionary(Of String, Single?)
        Private Property CEdSecLowrGradGR As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Both Voc stems, lower and upper, have M, F and T tables but no GR or year tables.
        ''' </summary>
        Private Property CEdSecLowrVocT As IDictionary(Of String, Single?)
        Private Property CEDSECUpprTRANT As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Single division never throws: 5 / 0 gives Infinity and 0 / 0 gives NaN. A ratio stored
        ''' here can therefore be a non-finite value rather than Nothing.
        ''' </summary>
        Private Property CEdSecUpprTranGR As IDictionary(Of String, Single?)
        Private Property CEDSECUpprENRGT As IDictionary(Of String, Single?)
        Private Property CEdSecUpprEnrgGR As IDictionary(Of String, Single?)
        Private Property CEDSECUpprGRateT As IDictionary(Of String, Single?)
        Private Property CEdSecUpprGradGR As IDictionary(Of String, Single?)
        Private Property CEdSecUpprVocT As IDictionary(Of String, Single?)
        Private Property CEdBasEnrGT As IDictionary(Of String, Single?)
        ''' <summary>
        ''' The CEDTER tables run T, then M, then F, each with INT, ENRG, GRATE and PER stems.
        ''' CEdTerGrSciEn has no suffix and no M or F counterpart.
        ''' </summary>
        Private Property CEDTERINTT As IDictionary(Of String, Single?)
        Private Property CEDTERENRGT As IDictionary(Of String, Single?)
        Private Property CEDTERGRATET As IDictionary(Of String, Single?)
        Private Property CEdTerGrSciEn As IDictionary(Of String, Single?)
        Private Property CEDTERPERT As IDictionary(Of String, Single?)
        Private Property CEDTERINTM As IDictionary(Of String, Single?)
        Private Property CEDTERENRGM As IDictionary(Of String, Single?)
        Private Property CEDTERGRATEM As IDictionary(Of String, Single?)
        Private Property CEDTERPERM As IDictionary(Of String, Single?)
        Private Property CEDTERINTF As IDictionary(Of String, Single?)
        Private Property CEDTERENRGF As IDictionary(Of String, Single?)
        Private Property CEDTERGRATEF As IDictionary(Of String, Single?)
        Private Property CEDTERPERF As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Single keeps about seven significant digits. Large per-student spending values added
        ''' across many keys can therefore lose their low-order digits. For example, 16777216 +
        ''' 1 stays 16777216 in Single.
        ''' </summary>
        Private Property CEDEXPPSTUDPRI As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Nothing propagates through Single? arithmetic in VB. For example, 1200 + Nothing is
        ''' Nothing, so one missing entry turns a running total into Nothing unless HasValue is
        ''' checked first.
        ''' </summary>
        Private Property CEDEXPPSTUDSEC As IDictionary(Of String, Single?)
        Private Property CEDEXPPSTUDSECLOWR As IDictionary(Of String, Single?)
        Private Property CEDEXPPSTUDSECUPPR As IDictionary(Of String, Single?)
        Private Property CEDEXPPSTUDTER As IDictionary(Of String, Single?)
        ''' <summary>
        ''' The CEDYRSAGE tables form M, F, T triples for the 15, 25, 20to29 and 15to24 stems. The
        ''' lowercase "to" differs from the "TO" in CEDSECPER15TO24T, which matters for name-string
        ''' lookups.
        ''' </summary>
        Private Property CEDYRSAGE15M As IDictionary(Of String, Single?)
        Private Property CEDYRSAGE15F As IDictionary(Of String, Single?)
        Private Property CEDYRSAGE15T As IDictionary(Of String, Single?)
        Private Property CEDYRSAGE25M As IDictionary(Of String, Single?)
        Private Property CEDYRSAGE25F As IDictionary(Of String, Single?)
        Private Property CEDYRSAGE25T As IDictionary(Of String, Single?)
        Private Property CEDYRSAGE20to29M As IDictionary(Of String, Single?)
        Private Property CEDYRSAGE20to29F As IDictionary(Of String, Single?)
        Private Property CEDYRSAGE20to29T As IDictionary(Of String, Single?)
        Private Property CEDYRSAGE15to24M As IDictionary(Of String, Single?)
        Private Property CEDYRSAGE15to24F As IDictionary(Of String, Single?)
        Private Property CEDYRSAGE15to24T As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Only this GR table keeps the T before the suffix; the others, such as CEdSecLowrEnrgGR,
        ''' drop it. Pairing by stripping GR would therefore look for CEDYRSAGE25T here.
        ''' </summary>
        Private Property CEDYRSAGE25TGR As IDictionary(Of String, Single?)
        ''' <summary>
        ''' The CEDQUALPRI tables run T, M, F for each of the READ, SCI and MATH stems, which is the
        ''' reverse of the CEDYRSAGE order.
        ''' </summary>
        Private Property CEDQUALPRIREADT As IDictionary(Of String, Single?)
        Private Property CEDQUALPRIREADM As IDictionary(Of String, Single?)
        Private Property CEDQUALPRIREADF As IDictionary(Of String, Single?)
        Private Property CEDQUALPRISCIT As IDictionary(Of String, Single?)
        Private Property CEDQUALPRISCIM As IDictionary(Of String, Single?)
        Private Property CEDQUALPRISCIF As IDictionary(Of String, Single?)
        Private Property CEDQUALPRIMATHT As IDictionary(Of String, Single?)
        Private Property CEDQUALPRIMATHM As IDictionary(Of String, Single?)
        Private Property CEDQUALPRIMATHF As IDictionary(Of String, Single?)
        ''' <summary>
        ''' A Single? holding NaN has HasValue True, and every comparison with it is False,
        ''' including NaN = NaN. Such a value passes a check for Nothing yet fails equality tests
        ''' against itself.
        ''' </summary>
        Private Property CEDQUALSECREADT As IDictionary(Of String, Single?)

    End Class
#End Region

End Module
