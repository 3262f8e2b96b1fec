' Holds the private state of an aggregator derived from DefaultSumAggregator, placed inside a
' partial class within a partial module. It declares no methods, only auto-implemented dictionary
' properties keyed by strings. Their values are nullable Single, nullable Short, Boolean or
' nullable Boolean. Because every property is Private, only code inside EDUAggregator can assign
' or read it.
Imports ifs.data
Imports IFs.Core.Commons

Partial Public Module Education

    ''' <summary>
    ''' Education aggregator
    ''' </summary>
    Partial Public Class EDUAggregator
        Inherits DefaultSumAggregator


        ''' <summary>
        ''' Each auto-implemented property of interface type starts as Nothing until something
        ''' assigns a dictionary to it, so a read before assignment raises a NullReferenceException
        ''' rather than returning an empty map.
        ''' </summary>
        Private Property CPOP As IDictionary(Of String, Single?)
        Private Property CGDPPCPL20 As IDictionary(Of String, Single?)

        ''' <summary>
        ''' The nullable value type lets a key be present while holding no number, which differs
        ''' from an absent key. Under IDictionary, the indexer throws KeyNotFoundException for an
        ''' absent key, while TryGetValue returns False.
        ''' </summary>
        Private Property CEdprilen As IDictionary(Of String, Single?)
        Private Property CEdpristart As IDictionary(Of String, Single?)
        Private Property CEdPriPTR As IDictionary(Of String, Single?)
        Private Property CEDPRIINTT As IDictionary(Of String, Single?)
        Private Property CEDPRIINTGR As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Every name in this class ending in IYR or FYR holds Short?, whose range is -32768 to
        ''' 32767. Storing a wider integer here fails to convert instead of wrapping.
        ''' </summary>
        Private Property CEDPRIENRGIYR As IDictionary(Of String, Short?)
        Private Property CEDPRIENRGFYR As IDictionary(Of String, Short?)
        ''' <summary>
        ''' Across these groups, names ending in T, GR and IVal hold Single? values, and the IYR and
        ''' FYR names beside them hold Short?.
        ''' </summary>
        Private Property CEDPRIINTIVAL As IDictionary(Of String, Single?)
        Private Property CEDPRIENRGT As IDictionary(Of String, Single?)
        Private Property CEDPRIENRGGR As IDictionary(Of String, Single?)
        Private Property CEDPRIINTIYR As IDictionary(Of String, Short?)
        Private Property CEDPRIINTFYR As IDictionary(Of String, Short?)
        Private Property CEDPRIENRGIVal As IDictionary(Of String, Single?)
        Private Property CEDPRIENRNT As IDictionary(Of String, Single?)
        Private Property CEDPRIENRNGR As IDictionary(Of String, Single?)
        Private Property CEDPRIENRNIYR As IDictionary(Of String, Short?)
        Private Property CEDPRIENRNFYR As IDictionary(Of String, Short?)
        Private Property CEDPRIENRNIVal As IDictionary(Of String, Single?)
        Private Property CEDPRIINTNT As IDictionary(Of String, Single?)
        Private Property CEDPRIINTNGR As IDictionary(Of String, Single?)
        Private Property CEDPRIINTNIYR As IDictionary(Of String, Short?)
        Private Property CEDPRIINTNFYR As IDictionary(Of String, Short?)
        Private Property CEDPRIINTNIVAL As IDictionary(Of String, Single?)
        Private Property CEDPRISURT As IDictionary(Of String, Single?)
        Private Property CEDPRISURGR As IDictionary(Of String, Single?)
        Private Property CEDPRISURIYR As IDictionary(Of String, Short?)
        Private Property CEDPRISURFYR As IDictionary(Of String, Short?)
        Private Property CEDPRISURIVal As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Visual Basic identifiers are case-insensitive, so this mixed-case name would clash with
        ''' any new member that differs from it only in letter case, for example CEDPRICRT.
        ''' </summary>
        Private Property CEdPriCRT As IDictionary(Of String, Single?)
        Private Property CEDPRICRGR As IDictionary(Of String, Single?)
        Private Property CEDPRICRIYR As IDictionary(Of String, Short?)
        Private Property CEDPRICRFYR As IDictionary(Of String, Short?)
        Private Property CEDPRICRIVal As IDictionary(Of String, Single?)
        ''' <summary>
        ''' Three triplets follow, each an IYR and an FYR of type Short? followed by an IVal of type
        ''' Single?.
        ''' </summary>
        Private Property CEdSecUpprTranIYR As IDictionary(Of String, Short?)
        Private Property CEdSecUpprTranFYR As IDictionary(Of String, Short?)
        Private Property CEdSecUpprTranIVal As IDictionary(Of String, Single?)
        Private Property CEdSecUpprGradIYR As IDictionary(Of String, Short?)
        Private Property CEdSecUpprGradFYR As IDictionary(Of String, Short?)
        Private Property CEdSecUpprGradIVal As IDictionary(Of String, Single?)
        Private Property CEdSecUpprEnrgIYR As IDictionary(Of String, Short?)
        Private Property CEdSecUpprEnrgFYR As IDictionary(Of String, Short?)
        Private Property CEdSecUpprEnrgIVal As IDictionary(Of String, Single?)
        ''' <summary>
        ''' These two Single? dictionaries end the series of T-suffixed names.
        ''' </summary>
        Private Property CEDPRIPERT As IDictionary(Of String, Single?)
        Private Property CEDPRIPER15TO24T As IDictionary(Of String, Single?)
        ''' <summary>
        ''' These eight names repeat the eight T-suffixed Single? names above, in the same order,
        ''' with a final M in place of T.
        ''' </summary>
        Private Property CEDPRIINTM As IDictionary(Of String, Single?)
        Private Property CEDPRIENRGM As IDictionary(Of String, Single?)
        Private Property CEDPRIENRNM As IDictionary(Of String, Single?)
        Private Property CEDPRIINTNM As IDictionary(Of String, Single?)
        Private Property CEDPRISURM As IDictionary(Of String, Single?)
        Private Property CEdPriCRM As IDictionary(Of String, Single?)
        Private Property CEDPRIPERM As IDictionary(Of String, Single?)
        Private Property CEDPRIPER15TO24M As IDictionary(Of String, Single?)
        ''' <summary>
        ''' The same eight names appear again, ending in F.
        ''' </summary>
        Private Property CEDPRIINTF As IDictionary(Of String, Single?)
        Private Property CEDPRIENRGF As IDictionary(Of String, Single?)
        Private Property CEDPRIENRNF As IDictionary(Of String, Single?)
        Private Property CEDPRIINTNF As IDictionary(Of String, Single?)
        Private Property CEDPRISURF As IDictionary(Of String, Single?)
        Private Property CEdPriCRF As IDictionary(Of String, Single?)
        Private Property CEDPRIPERF As IDictionary(Of String, Single?)
        Private Property CEDPRIPER15TO24F As IDictionary(Of String, Single?)

        ''' <summary>
        ''' Values here are non-nullable Boolean. A missing key read through TryGetValue yields
        ''' False, so a stored False and an absent entry look the same to that call.
        ''' </summary>
        Private Property CEDPRIINTFImp As IDictionary(Of String, Boolean)
        Private Property CEDPRIINTMImp As IDictionary(Of String, Boolean)
        Private Property CEDPRIINTTImp As IDictionary(Of String, Boolean)
        Private Property CEDPRIENRFImp As IDictionary(Of String, Boolean)
        Private Property CEDPRIENRMImp As IDictionary(Of String, Boolean)
        Private Property CEDPRIENRTImp As IDictionary(Of String, Boolean)
        Private Property CEDPRISURFImp As IDictionary(Of String, Boolean)
        Private Property CEDPRISURMImp As IDictionary(Of String, Boolean)
        Private Property CEDPRISURTImp As IDictionary(Of String, Boolean)
        Private Property CEDPRICRFImp As IDictionary(Of String, Boolean)
        Private Property CEDPRICRMImp As IDictionary(Of String, Boolean)
        Private Property CEDPRICRTImp As IDictionary(Of String, Boolean)

        ''' <summary>
        ''' Six more non-nullable Boolean flags, covering the INTN and ENRN names, each with F, M
        ''' and T endings.
        ''' </summary>
        Private Property CEDPRIINTNFImp As IDictionary(Of String, Boolean)
        Private Property CEDPRIINTNMImp As IDictionary(Of String, Boolean)
        Private Property CEDPRIINTNTImp As IDictionary(Of String, Boolean)
        Private Property CEDPRIENRNFImp As IDictionary(Of String, Boolean)
        Private Property CEDPRIENRNMImp As IDictionary(Of String, Boolean)
        Private Property CEDPRIENRNTImp As IDictionary(Of String, Boolean)

        ''' <summary>
        ''' These three Single? dictionaries carry the Ext suffix on the same INTN names with F, M
        ''' and T endings.
        ''' </summary>
        Private Property CEDPRIINTNFExt As IDictionary(Of String, Single?)
        Private Property CEDPRIINTNMExt As IDictionary(Of String, Single?)
        Private Property CEDPRIINTNTExt As IDictionary(Of String, Single?)

        ''' <summary>
        ''' Unlike the other Imp-suffixed dictionaries, these four hold Single? numbers rather than
        ''' flags, so code that reads them gets values that can be Nothing.
        ''' </summary>
        Private Property CSECLOWRTRANFImp As IDictionary(Of String, Single?)
        Private Property CSECLOWRTRANMImp As IDictionary(Of String, Single?)
        Private Property CSECLOWRGRADFImp As IDictionary(Of String, Single?)
        Private Property CSECLOWRGRADMImp As IDictionary(Of String, Single?)

        ''' <summary>
        ''' Boolean? gives three states: True, False and Nothing. In a Visual Basic If condition, a
        ''' Nothing value is treated as False, so a test that must tell Nothing apart from False has
        ''' to check HasValue first.
        ''' </summary>
        Private Property CEdSecLowrTRANFImp As IDictionary(Of String, Boolean?)
        Private Property CEdSecLowrTRANMImp As IDictionary(Of String, Boolean?)
        Private Property CEdSecLowrTRANTImp As IDictionary(Of String, Boolean?)
        Private Property CEdSecLowrENRGFImp As IDictionary(Of String, Boolean?)
        Private Property CEdSecLowrENRGMImp As IDictionary(Of String, Boolean?)
        Private Property CEdSecLowrENRGTImp As IDictionary(Of String, Boolean?)
        Private Property CEdSecLowrGRateFImp As IDictionary(Of String, Boolean?)
        Private Property CEdSecLowrGRateMImp As IDictionary(Of String, Boolean?)
        Private Property CEdSecLowrGRateTImp As IDictionary(Of String, Boolean?)

        ''' <summary>
        ''' Two Single? dictionaries whose names differ only in lowr versus uppr.
        ''' </summary>
        Private Property CEdseclowrlen As IDictionary(Of String, Single?)
        Private Property CEdsecupprlen As IDictionary(Of String, Single?)

        ''' <summary>
        ''' A single Single? dictionary that stands apart from the lower and upper triplets declared
        ''' above.
        ''' </summary>
        Private Property CEDSECENRGT As IDictionary(Of String, Single?)

    End Class

End Module
