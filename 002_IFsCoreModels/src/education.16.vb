Imports IFs.Data.IFsModelAttribute
Imports NLog
Imports System.Runtime.InteropServices

Partial Public Module Education

#Region "AGGREGATORS"

  Partial Public Class EDUAggregator
    Inherits Commons.DefaultSumAggregator

    '*****Education participation and distribution
    ''' <summary>
    ''' These names have no leading underscore, unlike the fields above. CEDPRIPER15TO19M and
    ''' _CEDPRIPER15TO19M would therefore be two separate fields, because ignoring case does not
    ''' make the underscore optional.
    ''' </summary>
    Private CEDPRIPER15TO19M As IDictionary(Of String, Single?)
    ''' <summary>
    ''' Each map is keyed by a string and holds a Single? value, so a lookup can fail in two ways:
    ''' the key may be absent, which makes the indexer throw KeyNotFoundException, or the key may be
    ''' present with a value of Nothing, which arithmetic then carries forward as Nothing.
    ''' </summary>
    Private CEDPRIPER15TO19F As IDictionary(Of String, Single?)
    ''' <summary>
    ''' The fields in this run come in sets of three that differ only in their final letter. Each is
    ''' its own map, so assigning one member of a set leaves the other two Nothing until they are
    ''' assigned too.
    ''' </summary>
    Private CEDPRIPER15TO19T As IDictionary(Of String, Single?)
    Private CEDSECLOWRPER20TO24M As IDictionary(Of String, Single?)
    Private CEDSECLOWRPER20TO24F As IDictionary(Of String, Single?)
    Private CEDSECLOWRPER20TO24T As IDictionary(Of String, Single?)
    ''' <summary>
    ''' The 20TO24 fields keep the same final-letter pattern as the 15TO19 fields above. A key
    ''' present in one map is not thereby present in any sibling, so code that reads across a set
    ''' needs a check on each map.
    ''' </summary>
    Private CEDSECUPPRPER20TO24M As IDictionary(Of String, Single?)
    Private CEDSECUPPRPER20TO24F As IDictionary(Of String, Single?)
    Private CEDSECUPPRPER20TO24T As IDictionary(Of String, Single?)
    Private CEDTERPER25TO29M As IDictionary(Of String, Single?)
    Private CEDTERPER25TO29F As IDictionary(Of String, Single?)
    Private CEDTERPER25TO29T As IDictionary(Of String, Single?)
    ''' <summary>
    ''' This set shares its age band with the first set, but it is a separate set of maps. Nothing
    ''' in the types ties its keys or values to CEDPRIPER15TO19M and its siblings.
    ''' </summary>
    Private CEDSECUPPRPER15TO19M As IDictionary(Of String, Single?)
    Private CEDSECUPPRPER15TO19F As IDictionary(Of String, Single?)
    Private CEDSECUPPRPER15TO19T As IDictionary(Of String, Single?)
    ''' <summary>
    ''' From here the TOT sets are declared in the order T, F, M rather than M, F, T. Declaration
    ''' order has no effect on how the fields are reached, since each is read by name.
    ''' </summary>
    Private CEDPRIPERTOTT As IDictionary(Of String, Single?)
    Private CEDSECLOWRPERTOTT As IDictionary(Of String, Single?)
    Private CEDSECUPPRPERTOTT As IDictionary(Of String, Single?)
    Private CEDTERPERTOTT As IDictionary(Of String, Single?)
    Private CEDPRIPERTOTF As IDictionary(Of String, Single?)
    Private CEDSECLOWRPERTOTF As IDictionary(Of String, Single?)
    Private CEDSECUPPRPERTOTF As IDictionary(Of String, Single?)
    Private CEDTERPERTOTF As IDictionary(Of String, Single?)
    ''' <summary>
    ''' These maps hold one Single? per key, unlike the Tbl fields below, which hold an array per
    ''' key. Code that moves values between the two kinds must pick one element of the array.
    ''' </summary>
    Private CEDPRIPERTOTM As IDictionary(Of String, Single?)
    Private CEDSECLOWRPERTOTM As IDictionary(Of String, Single?)
    Private CEDSECUPPRPERTOTM As IDictionary(Of String, Single?)
    Private CEDTERPERTOTM As IDictionary(Of String, Single?)

    '***Education input data tables
    Private EDPriLenTbl As IDictionary(Of String, Single?())
    ''' <summary>
    ''' Each table maps a key to an array of Single? and is declared beside a Short array of
    ''' years. The types do not force the two arrays to the same length, so an index valid in one
    ''' is not thereby valid in the other.
    ''' </summary>
    Private yrsEDPriLen() As Short
    'primary school entry age
    Private EDPriStartTbl As IDictionary(Of String, Single?())
    ''' <summary>
    ''' This year array and the table above it are separate fields, and each can be assigned or left
    ''' Nothing on its own. Reading one does not check that the other exists.
    ''' </summary>
    Private yrsEDPriStart() As Short
    Private EDPriPTRTbl As IDictionary(Of String, Single?())
    ''' <summary>
    ''' The year array's name ends in PTRT while the table's name ends in PTR. The pairing rests on
    ''' where the two are declared, so a search by matching name will not find it.
    ''' </summary>
    Private yrsEDPriPTRT() As Short
    Private EDPriEnrGTotTbl As IDictionary(Of String, Single?())
    ''' <summary>
    ''' Short holds years from -32768 to 32767, so any year value lies in that range. Widening to
    ''' Integer happens implicitly when the value is compared with an Integer.
    ''' </summary>
    Private yrsEDPriEnrGTot() As Short
    Private EDPriEnrNTotTbl As IDictionary(Of String, Single?())
    Private yrsEDPriEnrNTot() As Short
    Private EDPriIntNTotTbl As IDictionary(Of String, Single?())
    Private yrsEDPriIntNTot() As Short
    Private EDPriIntTotTbl As IDictionary(Of String, Single?())
    Private yrsEDPriIntTot() As Short
    Private EDPriSurTotTbl As IDictionary(Of String, Single?())
    Private yrsEDPriSurTot() As Short
    Private EDPriCRTotTbl As IDictionary(Of String, Single?())
    Private yrsEDPriCRTot() As Short
    Private EDPriPerTotTbl As IDictionary(Of String, Single?())
    Private yrsEDPriPerTot() As Short
    ''' <summary>
    ''' Visual Basic identifiers ignore case, so a reference written EDPriPerTot15to24Tbl reaches
    ''' this same field. Two names that differ only in case cannot be declared side by side in this
    ''' class.
    ''' </summary>
    Private EdPriPerTot15to24Tbl As IDictionary(Of String, Single?())
    Private yrsEdPriPerTot15to24() As Short
    ''' <summary>
    ''' The UAge1 and OAge1 tables are separate maps from EDPriIntNTotTbl above. Filling the
    ''' combined table does not fill either of these, nor the reverse.
    ''' </summary>
    Private EdPriIntNTotUAge1Tbl As IDictionary(Of String, Single?())
    Private yrsEdPriIntNTotUAge1() As Short
    Private EdPriIntNTotOAge1Tbl As IDictionary(Of String, Single?())
    Private yrsEdPriIntNTotOAge1() As Short
    Private EDPriTranSecTotTbl As IDictionary(Of String, Single?())
    Private yrsEDPriTranSecTot() As Short
    Private EDPriEnrGMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDPriEnrGMale() As Short
    Private EDPriEnrNMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDPriEnrNMale() As Short
    Private EDPriIntNMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDPriIntNMale() As Short
    ''' <summary>
    ''' The same UAge1 and OAge1 split repeats for the Male and Fem tables, each with its own year
    ''' array. That gives six maps and six year arrays that can be assigned independently.
    ''' </summary>
    Private EdPriIntNMaleUAge1Tbl As IDictionary(Of String, Single?())
    Private yrsEdPriIntNMaleUAge1() As Short
    Private EdPriIntNMaleOAge1Tbl As IDictionary(Of String, Single?())
    Private yrsEdPriIntNMaleOAge1() As Short
    Private EDPriIntMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDPriIntMale() As Short
    Private EDPriSurMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDPriSurMale() As Short
    Private EDPriCRMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDPriCRMale() As Short
    Private EDPriTranSecMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDPriTranSecMale() As Short
    Private EDPriPerMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDPriPerMale() As Short
    Private EdPriPerMale15to24Tbl As IDictionary(Of String, Single?())
    Private yrsEdPriPerMale15to24() As Short
    Private EDPriEnrGFemTbl As IDictionary(Of String, Single?())
    Private yrsEDPriEnrGFem() As Short
    Private EDPriEnrNFemTbl As IDictionary(Of String, Single?())
    Private yrsEDPriEnrNFem() As Short
    Private EDPriIntNFemTbl As IDictionary(Of String, Single?())
    Private yrsEDPriIntNFem() As Short
    Private EDPriIntFemTbl As IDictionary(Of String, Single?())
    Private yrsEDPriIntFem() As Short
    Private EDPriSurFemTbl As IDictionary(Of String, Single?())
    Private yrsEDPriSurFem() As Short
    Private EDPriCRFemTbl As IDictionary(Of String, Single?())
    Private yrsEDPriCRFem() As Short
    Private EDPriTranSecFemTbl As IDictionary(Of String, Single?())
    Private yrsEDPriTranSecFem() As Short
    Private EDPriPerFemTbl As IDictionary(Of String, Single?())
    Private yrsEDPriPerFem() As Short
    Private EdPriIntNFemUAge1Tbl As IDictionary(Of String, Single?())
    Private yrsEdPriIntNFemUAge1() As Short
    Private EdPriIntNFemOAge1Tbl As IDictionary(Of String, Single?())
    Private yrsEdPriIntNFemOAge1() As Short
    Private EdPriPerFem15to24Tbl As IDictionary(Of String, Single?())
    Private yrsEdPriPerFem15to24() As Short
    ''' <summary>
    ''' The two length tables below stand alone, without Male, Fem and Tot variants. Each still has
    ''' its own year array.
    ''' </summary>
    Private EDSecLowrLenTbl As IDictionary(Of String, Single?())
    Private yrsEDSecLowrLen() As Short
    Private EDSecUpprLenTbl As IDictionary(Of String, Single?())
    Private yrsEDSecUpprLen() As Short
    Private EDSecLowrVocMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDSecLowrVocMale() As Short
    ''' <summary>
    ''' The SecLowr and SecUppr tables are declared once per suffix, Male here and then Fem and Tot
    ''' further down. Every table keeps its own year array, so the years for one suffix need not
    ''' match those for another.
    ''' </summary>
    Private EDSecLowrEnrGMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDSecLowrEnrGMale() As Short
    Private EDSecLowr2UpprMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDSecLowr2UpprMale() As Short
    Private EDSecLowrGRateMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDSecLowrGRateMale() As Short
    Private EDSecUpprVocMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDSecUpprVocMale() As Short
    Private EDSecUpprGRateMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDSecUpprGRateMale() As Short
    Private EDSecUpprEnrGMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDSecUpprEnrGMale() As Short
    ''' <summary>
    ''' EDSecPerMaleTbl and EdSecPerMale15to24Tbl are distinct fields. They differ by more than
    ''' case, so the case-insensitive rule does not merge them.
    ''' </summary>
    Private EDSecPerMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDSecPerMale() As Short
    Private EdSecPerMale15to24Tbl As IDictionary(Of String, Single?())
    Private yrsEdSecPerMale15to24() As Short
    Private EDSecEnrNMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDSecEnrNMale() As Short
    ' For Education Distributions
    Private EDSecEnrNMaleOlderTbl As IDictionary(Of String, Single?())  'Enrollment of older males in Secondary
    ''' <summary>
    ''' This year array belongs to the Older table on the line above. Older enrollment is stored in
    ''' its own map, apart from EDSecEnrNMaleTbl.
    ''' </summary>
    Private yrsEDSecEnrNMaleOlder() As Short
    Private EDSecEnrGMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDSecEnrGMale() As Short
    Private EDSecLowrVocFemTbl As IDictionary(Of String, Single?())
    Private yrsEDSecLowrVocFem() As Short
    Private EDSecLowrEnrGFemTbl As IDictionary(Of String, Single?())
    Private yrsEDSecLowrEnrGFem() As Short
    Private EDSecLowr2UpprFemTbl As IDictionary(Of String, Single?())
    Private yrsEDSecLowr2UpprFem() As Short
    Private EDSecLowrGRateFemTbl As IDictionary(Of String, Single?())
    Private yrsEDSecLowrGRateFem() As Short
    Private EDSecUpprVocFemTbl As IDictionary(Of String, Single?())
    Private yrsEDSecUpprVocFem() As Short
    Private EDSecUpprGRateFemTbl As IDictionary(Of String, Single?())
    Private yrsEDSecUpprGRateFem() As Short
    Private EDSecUpprEnrGFemTbl As IDictionary(Of String, Single?())
    Private yrsEDSecUpprEnrGFem() As Short
    Private EDSecPerFemTbl As IDictionary(Of String, Single?())
    Private yrsEDSecPerFem() As Short
    Private EdSecPerFem15to24Tbl As IDictionary(Of String, Single?())
    Private yrsEdSecPerFem15to24() As Short
    Private EDSecEnrNFemTbl As IDictionary(Of String, Single?())
    Private yrsEDSecEnrNFem() As Short
    ' For Education Distributions
    Private EDSecEnrNFemOlderTbl As IDictionary(Of String, Single?())  'Enrollment of older females in Secondary
    Private yrsEDSecEnrNFemOlder() As Short
    ''' <summary>
    ''' Each Tot table in this block is its own map. It is not computed from the Male and Fem tables
    ''' in any code here, so a Tot value and the sum of its Male and Fem values can differ.
    ''' </summary>
    Private EDSecEnrGFemTbl As IDictionary(Of String, Single?())
    Private yrsEDSecEnrGFem() As Short
    Private EDSecLowrVocTotTbl As IDictionary(Of String, Single?())
    Private yrsEDSecLowrVocTot() As Short
    Private EDSecLowrEnrGTotTbl As IDictionary(Of String, Single?())
    Private yrsEDSecLowrEnrGTot() As Short
    Private EDSecLowr2UpprTotTbl As IDictionary(Of String, Single?())
    Private yrsEDSecLowr2UpprTot() As Short
    Private EDSecLowrGRateTotTbl As IDictionary(Of String, Single?())
    Private yrsEDSecLowrGRateTot() As Short
    Private EDSecUpprVocTotTbl As IDictionary(Of String, Single?())
    Private yrsEDSecUpprVocTot() As Short
    Private EDSecUpprGRateTotTbl As IDictionary(Of String, Single?())
    Private yrsEDSecUpprGRateTot() As Short
    Private EDSecUpprEnrGTotTbl As IDictionary(Of String, Single?())
    Private yrsEDSecUpprEnrGTot() As Short
    Private EDSecPerTotTbl As IDictionary(Of String, Single?())
    Private yrsEDSecPerTot() As Short
    Private EdSecPerTot15to24Tbl As IDictionary(Of String, Single?())
    Private yrsEdSecPerTot15to24() As Short
    Private EDSecEnrNTotTbl As IDictionary(Of String, Single?())
    Private yrsEDSecEnrNTot() As Short
    ' For Education Distributions
    Private EDSecEnrNTotOlderTbl As IDictionary(Of String, Single?())  'Enrollment of older students in Secondary
    ''' <summary>
    ''' As with Male and Fem, the Older Tot table and its year array stand apart from
    ''' EDSecEnrNTotTbl.
    ''' </summary>
    Private yrsEDSecEnrNTotOlder() As Short
    Private EDSecEnrGTotTbl As IDictionary(Of String, Single?())
    Private yrsEDSecEnrGTot() As Short
    Private EDTerIntGMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDTerIntGMale() As Short
    ''' <summary>
    ''' Because case is ignored, EDTerEnrGMaleTbl and EDTerEnrgMaleTbl name the same field. The
    ''' lowercase g here has no effect on how it is reached.
    ''' </summary>
    Private EDTerEnrgMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDTerEnrgMale() As Short
    Private EDTerGRateMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDTerGRateMale() As Short
    Private EDTerPerMaleTbl As IDictionary(Of String, Single?())
    Private yrsEDTerPerMale() As Short
    Private EDTerIntGFemTbl As IDictionary(Of String, Single?())
    Private yrsEDTerIntGFem() As Short
    Private EDTerEnrgFemTbl As IDictionary(Of String, Single?())
    Private yrsEDTerEnrgFem() As Short
    Private EDTerGRateFemTbl As IDictionary(Of String, Single?())
    Private yrsEDTerGRateFem() As Short
    Private EDTerPerFemTbl As IDictionary(Of String, Single?())
    Private yrsEDTerPerFem() As Short
    Private EDTerIntGTotTbl As IDictionary(Of String, Single?())
    Private yrsEDTerIntGTot() As Short
    Private EDTerEnrgTotTbl As IDictionary(Of String, Single?())
    Private yrsEDTerEnrgTot() As Short
    Private EDTerGRateTotTbl As IDictionary(Of String, Single?())
    Private yrsEDTerGRateTot() As Short
    ''' <summary>
    ''' This tertiary table has no Male or Fem counterpart among the fields. It is a single map with
    ''' its own year array.
    ''' </summary>
    Private EDTerGrSciEnTbl As IDictionary(Of String, Single?())
    Private yrsEDTerGrSciEn() As Short
    Private EDTerPerTotTbl As IDictionary(Of String, Single?())
    Private yrsEDTerPerTot() As Short
    ''' <summary>
    ''' The years-of-schooling and attainment tables from here down have no year array declared
    ''' beside them, unlike the tables above.
    ''' </summary>
    Private EdYearsAge15MaleTbl As IDictionary(Of String, Single?())
    ''' <summary>
    ''' With no year array beside it, this table's element positions cannot be turned into years
    ''' through any field of this class.
    ''' </summary>
    Private EdYearsAge15FemTbl As IDictionary(Of String, Single?())
    Private EdYearsAge15TotTbl As IDictionary(Of String, Single?())
    ''' <summary>
    ''' The IIASA tables are a separate set of maps with the same shape as the three above.
    ''' Assigning one set leaves the other Nothing.
    ''' </summary>
    Private EdYearsAge15MaleTblIIASA As IDictionary(Of String, Single?())
    Private EdYearsAge15FemTblIIASA As IDictionary(Of String, Single?())
    Private EdYearsAge15TotTblIIASA As IDictionary(Of String, Single?())
    ''' <summary>
    ''' The Age25 tables follow the same pattern as the Age15 ones: three ordinary maps, then three
    ''' IIASA maps below them, assigned separately.
    ''' </summary>
    Private EdYearsAge25MaleTbl As IDictionary(Of String, Single?())
    Private EdYearsAge25FemTbl As IDictionary(Of String, Single?())
    Private EdYearsAge25TotTbl As IDictionary(Of String, Single?())
    Private EdYearsAge25MaleTblIIASA As IDictionary(Of String, Single?())
    Private EdYearsAge25FemTblIIASA As IDictionary(Of String, Single?())
    Private EdYearsAge25TotTblIIASA As IDictionary(Of String, Single?())
    ''' <summary>
    ''' The 15to24 and 20to29 tables have no IIASA counterparts among these fields.
    ''' </summary>
    Private EdYearsAge15to24MaleTbl As IDictionary(Of String, Single?())
    Private EdYearsAge15to24FemTbl As IDictionary(Of String, Single?())
    Private EdYearsAge15to24TotTbl As IDictionary(Of String, Single?())
    Private EdYearsAge20to29MaleTbl As IDictionary(Of String, Single?())
    Private EdYearsAge20to29FemTbl As IDictionary(Of String, Single?())
    Private EdYearsAge20to29TotTbl As IDictionary(Of String, Single?())
    ''' <summary>
    ''' The attainment tables come in four levels (Pri, SecLowr, SecUppr and PostSec), each with
    ''' Male, Fem and Tot, for twelve maps in all. None has a year array.
    ''' </summary>
    Private EdAttnAge15PriMaleTbl As IDictionary(Of String, Single?())
    Private EdAttnAge15PriFemTbl As IDictionary(Of String, Single?())
    Private EdAttnAge15PriTotTbl As IDictionary(Of String, Single?())
    Private EdAttnAge15SecLowrMaleTbl As IDictionary(Of String, Single?())
    Private EdAttnAge15SecLowrFemTbl As IDictionary(Of String, Single?())
    Private EdAttnAge15SecLowrTotTbl As IDictionary(Of String, Single?())
    Private EdAttnAge15SecUpprMaleTbl As IDictionary(Of String, Single?())
    Private EdAttnAge15SecUpprFemTbl As IDictionary(Of String, Single?())
    Private EdAttnAge15SecUpprTotTbl As IDictionary(Of String, Single?())
    Private EdAttnAge15PostSecMaleTbl As IDictionary(Of String, Single?())
    Private EdAttnAge15PostSecFemTbl As IDictionary(Of String, Single?())
    Private EdAttnAge15PostSecTotTbl As IDictionary(Of String, Single?())
    'Education Distribution extrapolated series (input series extrapolated to avoid impossible values)
    Private EdSecPerMale20to24Tbl As IDictionary(Of String, Single?())
    ''' <summary>
    ''' The 20to24 tables are declared apart from the 15to24 ones above, each with its own year
    ''' array.
    ''' </summary>
    Private yrsEdSecPerMale20to24() As Short
    Private EdSecPerFem20to24Tbl As IDictionary(Of String, Single?())
    Private yrsEdSecPerFem20to24() As Short
    Private EdSecPerTot20to24Tbl As IDictionary(Of String, Single?())
    Private yrsEdSecPerTot20to24() As Short
    'assoc with GDP and SUBnat3 productivity
    Private EDExpPStudPriTbl As IDictionary(Of String, Single?())
    Private yrsEDExpPStudPri() As Short
    ''' <summary>
    ''' This combined Sec table is separate from the SecLowr and SecUppr tables below it. Nothing
    ''' here keeps the three consistent with one another.
    ''' </summary>
    Private EDExpPStudSecTbl As IDictionary(Of String, Single?())
    Private yrsEDExpPStudSec() As Short
    Private EDExpPStudSecLowrTbl As IDictionary(Of String, Single?())
    Private yrsEDExpPStudSecLowr() As Short
    Private EDExpPStudSecUpprTbl As IDictionary(Of String, Single?())
    Private yrsEDExpPStudSecUppr() As Short
    Private EDExpPStudTerTbl As IDictionary(Of String, Single?())
    Private yrsEDExpPStudTer() As Short
    'gdp per cap func for exp
    Private GDPPCPPPTbl As IDictionary(Of String, Single?())
    ''' <summary>
    ''' This year array pairs with GDPPCPPPTbl by position, even though its name is shorter than the
    ''' table's name.
    ''' </summary>
    Private yrsGDPPCP() As Short

    'age data for CEDYearsAge15 relations (for Males, Females, and Totals)
    Private CPopEdPri As Dictionary(Of String, Single?()), CPopEdPriInt As Dictionary(Of String, Single?()), CPopEdPriGrad As Dictionary(Of String, Single?()),
      CPopEdSecLowr As Dictionary(Of String, Single?()), CPopEdSecLowrGrad As Dictionary(Of String, Single?()),
      CPopEdSecUppr As Dictionary(Of String, Single?()), CPopEdSecUpprGrad As Dictionary(Of String, Single?()),
      CPopEdTer As Dictionary(Of String, Single?()), CPopEdTerGrad As Dictionary(Of String, Single?())
    '***Attainment data for ages 25 and above by sex
    Private cfagedstM As Dictionary(Of String, Dictionary(Of String, Single?))
    ''' <summary>
    ''' This map and cfagedstM are two-level maps: an outer string key, then an inner string key
    ''' that holds a nullable value. Reading through both indexers throws KeyNotFoundException at
    ''' whichever level lacks the key, and a found value may still be Nothing.
    ''' </summary>
    Private cfagedstF As Dictionary(Of String, Dictionary(Of String, Single?))
    'flag for data at lower levels (if data at higher levels only)
    Private PriCRFFromData As Boolean
    ''' <summary>
    ''' These twelve flags form four groups (PriCR, GradSL, GradSU and GRateT), each followed by a
    ''' final letter. All of them start False, so a flag stays False unless code sets it.
    ''' </summary>
    Private GradSLFfromData As Boolean
    Private GradSUFfromData As Boolean
    Private GRateTFfromData As Boolean
    Private PriCRMFromData As Boolean
    Private GradSLMfromData As Boolean
    Private GradSUMfromData As Boolean
    Private GRateTMfromData As Boolean
    Private PriCRTFromData As Boolean
    Private GradSLTfromData As Boolean
    Private GradSUTfromData As Boolean
    Private GRateTTfromData As Boolean

    ''' <summary>
    ''' These Integer fields start at 0 until assigned, and that default cannot be told apart from
    ''' a value deliberately set to 0.
    ''' </summary>
    Private primalefile As Integer
    ''' <summary>
    ''' The file fields follow a pattern of Pri, SecLowr, SecUppr and Ter crossed with male, female
    ''' and total, giving twelve Integers that match the flag groups above.
    ''' </summary>
    Private prifemalefile As Integer
    Private pritotalfile As Integer
    Private seclowrmalefile As Integer
    Private seclowrfemalefile As Integer
    Private seclowrtotalfile As Integer
    Private secupprmalefile As Integer
    Private secupprfemalefile As Integer
    Private secupprtotalfile As Integer
    Private termalefile As Integer
    Private terfemalefile As Integer
    Private tertotalfile As Integer

    ''' <summary>
    ''' Starts False on every new instance.
    ''' </summary>
    Public Property Processed As Boolean
    ' ******general EDU variables*****

    '*****Education enrollment -in gross rate format
    'ED ENrollment - secondary lower
    Private CEdPriDrpGrd As Dictionary(Of String, Single?(,))
    ''' <summary>
    ''' Each Grd map holds a two-dimensional array of Single? per key. Visual Basic array bounds
    ''' are inclusive, so a declaration such as (9, 4) gives 10 by 5 cells. Sizing must therefore
    ''' use the last index, not the count.
    ''' </summary>
    Private CEdSecLowrEnrGGrd As Dictionary(Of String, Single?(,))
    ''' <summary>
    ''' Like CEdSecLowrEnrGGrd, this map holds two-dimensional arrays per key. Use GetUpperBound(0)
    ''' and GetUpperBound(1) to find the last index of each dimension.
    ''' </summary>
    Private CEdSecLowrDrpGrd As Dictionary(Of String, Single?(,))

  End Class

#End Region

End Module
