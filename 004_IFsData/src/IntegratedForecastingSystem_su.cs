/*
 * Maps a long list of database tables onto entity types, one empty internal class per table, each
 * deriving from Series and naming its table through the Table data-annotation attribute. No class
 * adds members, so every table here is read and written through the shape Series defines, and only
 * the mapped table name tells the classes apart. Each class name is its table name with any % or -
 * removed, because those characters cannot appear in a C# identifier but can appear in the
 * attribute's string. The file holds no state and calls nothing.
 */
namespace IFs.Data;

using System.ComponentModel.DataAnnotations.Schema;


/// <summary>
/// The Hi and Lo variants are separate types over separate tables with identical bodies, so
/// swapping their attribute strings would swap which data each type reads and still compile.
/// </summary>
[Table("SeriesForecastGDP2011PCPPPOECDSSP5ConflictAdjHi")]
internal class SeriesForecastGDP2011PCPPPOECDSSP5ConflictAdjHi : Series { }

[Table("SeriesForecastGDP2011PCPPPOECDSSP5ConflictAdjLo")]
internal class SeriesForecastGDP2011PCPPPOECDSSP5ConflictAdjLo : Series { }

/// <summary>
/// These paired GDPPCP and Investment classes differ only in suffix; the table string, not the
/// class name, decides which table the type touches, so renaming a class alone leaves its data
/// source unchanged.
/// </summary>
[Table("SeriesGDPPCPIMAGELIFETP")]
internal class SeriesGDPPCPIMAGELIFETP : Series { }

[Table("SeriesInvestmentIMAGELIFETP")]
internal class SeriesInvestmentIMAGELIFETP : Series { }

[Table("SeriesGDPPCPIMAGETECHTP")]
internal class SeriesGDPPCPIMAGETECHTP : Series { }

[Table("SeriesInvestmentIMAGETECHTP")]
internal class SeriesInvestmentIMAGETECHTP : Series { }

[Table("SeriesGDPPCPIMAGEREFTP")]
internal class SeriesGDPPCPIMAGEREFTP : Series { }

[Table("SeriesInvestmentIMAGEREFTP")]
internal class SeriesInvestmentIMAGEREFTP : Series { }

[Table("SeriesGDPPCPIMAGEREF1P5C")]
internal class SeriesGDPPCPIMAGEREF1P5C : Series { }

[Table("SeriesInvestmentIMAGEREF1P5C")]
internal class SeriesInvestmentIMAGEREF1P5C : Series { }

/// <summary>
/// A column needed by one table beyond what Series provides would have to be added to Series, which
/// changes the shape of every class in this file at once.
/// </summary>
[Table("SeriesExoGDPPCP")]
internal class SeriesExoGDPPCP : Series { }

[Table("SeriesExoGINIDOM")]
internal class SeriesExoGINIDOM : Series { }


[Table("SeriesEdPriDuration")]
internal class SeriesEdPriDuration : Series { }

[Table("SeriesEdPriEntranceAge")]
internal class SeriesEdPriEntranceAge : Series { }

[Table("SeriesEdPriPTR")]
internal class SeriesEdPriPTR : Series { }


/// <summary>
/// These table names spell Pcnt where most neighbours end in a literal %, and the attribute string
/// is used exactly as written, so the spellings cannot be made uniform without renaming the tables
/// themselves.
/// </summary>
[Table("SeriesEdPriEnrollGrossMalePcnt")]
internal class SeriesEdPriEnrollGrossMalePcnt : Series { }

[Table("SeriesEdPriEnrollNetMalePcnt")]
internal class SeriesEdPriEnrollNetMalePcnt : Series { }

/// <summary>
/// An example of the naming rule: table SeriesEdPriNIRMale% maps to class SeriesEdPriNIRMale, and
/// the trailing % exists only in the attribute.
/// </summary>
[Table("SeriesEdPriNIRMale%")]
internal class SeriesEdPriNIRMale : Series { }

[Table("SeriesEdPriAIRMale%")]
internal class SeriesEdPriAIRMale : Series { }

[Table("SeriesEdPriSurvivalMale%")]
internal class SeriesEdPriSurvivalMale : Series { }

[Table("SeriesEdPriCompletionMale%")]
internal class SeriesEdPriCompletionMale : Series { }

/// <summary>
/// Here the % sits mid-name, after Transition2Sec, so dropping it joins Sec directly to the sex
/// suffix in the class name.
/// </summary>
[Table("SeriesEdPriTransition2Sec%Male")]
internal class SeriesEdPriTransition2SecMale : Series { }

[Table("SeriesEdPriAdultGrads15Male%")]
internal class SeriesEdPriAdultGrads15Male : Series { }

[Table("SeriesEdPriAdultGrads15to24Male%")]
internal class SeriesEdPriAdultGrads15to24Male : Series { }


[Table("SeriesEdPriEnrollGrossFemalePcnt")]
internal class SeriesEdPriEnrollGrossFemalePcnt : Series { }

[Table("SeriesEdPriEnrollNetFemalePcnt")]
internal class SeriesEdPriEnrollNetFemalePcnt : Series { }

[Table("SeriesEdPriNIRFemale%")]
internal class SeriesEdPriNIRFemale : Series { }

[Table("SeriesEdPriAIRFemale%")]
internal class SeriesEdPriAIRFemale : Series { }

[Table("SeriesEdPriSurvivalFemale%")]
internal class SeriesEdPriSurvivalFemale : Series { }

[Table("SeriesEdPriCompletionFemale%")]
internal class SeriesEdPriCompletionFemale : Series { }

[Table("SeriesEdPriTransition2Sec%Female")]
internal class SeriesEdPriTransition2SecFemale : Series { }

[Table("SeriesEdPriAdultGrads15Female%")]
internal class SeriesEdPriAdultGrads15Female : Series { }

[Table("SeriesEdPriAdultGrads15to24Female%")]
internal class SeriesEdPriAdultGrads15to24Female : Series { }


[Table("SeriesEdPriEnrollGrossTotalPcnt")]
internal class SeriesEdPriEnrollGrossTotalPcnt : Series { }

[Table("SeriesEdPriEnrollNetTotalPcnt")]
internal class SeriesEdPriEnrollNetTotalPcnt : Series { }

[Table("SeriesEdPriNIRTotal%")]
internal class SeriesEdPriNIRTotal : Series { }

[Table("SeriesEdPriAIRTotal%")]
internal class SeriesEdPriAIRTotal : Series { }

[Table("SeriesEdPriSurvivalTotal%")]
internal class SeriesEdPriSurvivalTotal : Series { }

[Table("SeriesEdPriCompletionTotal%")]
internal class SeriesEdPriCompletionTotal : Series { }

[Table("SeriesEdPriAdultGrads15Total%")]
internal class SeriesEdPriAdultGrads15Total : Series { }

/// <summary>
/// This table name uses all-capital EDPRI where its neighbours use EdPri; the string is kept as
/// written, and whether the case matters depends on how the database matches names.
/// </summary>
[Table("SeriesEDPRINIRENTRNM1Total")]
internal class SeriesEDPRINIRENTRNM1Total : Series { }

[Table("SeriesEdPriTransition2Sec%Total")]
internal class SeriesEdPriTransition2SecTotal : Series { }

[Table("SeriesEdPriAdultGrads15to24Total%")]
internal class SeriesEdPriAdultGrads15to24Total : Series { }


[Table("SeriesEdSecLowerDuration")]
internal class SeriesEdSecLowerDuration : Series { }

[Table("SeriesEdSecUpperDuration")]
internal class SeriesEdSecUpperDuration : Series { }

/// <summary>
/// The secondary tables split into Lower and Upper sets besides the unsplit ones, so
/// SeriesEdSecLowerEnrollGross%Male and SeriesEdSecEnrollGross%Male are distinct tables with
/// distinct classes.
/// </summary>
[Table("SeriesEdSecLowerVoc%AllMale")]
internal class SeriesEdSecLowerVocAllMale : Series { }

[Table("SeriesEdSecLowerEnrollGross%Male")]
internal class SeriesEdSecLowerEnrollGrossMale : Series { }

[Table("SeriesEdSecLower2UpperMale%")]
internal class SeriesEdSecLower2UpperMale : Series { }

/// <summary>
/// The GradRate tables end in Mal, Fem and Tot rather than Male, Female and Total, in both table
/// and class names, so a search for the full suffix misses them.
/// </summary>
[Table("SeriesEdSecLowerGradRateAllMal")]
internal class SeriesEdSecLowerGradRateAllMal : Series { }

[Table("SeriesEdSecUpperVoc%AllMale")]
internal class SeriesEdSecUpperVocAllMale : Series { }

[Table("SeriesEdSecUpperGradRateAllMal")]
internal class SeriesEdSecUpperGradRateAllMal : Series { }

[Table("SeriesEdSecUpperEnrollGross%Male")]
internal class SeriesEdSecUpperEnrollGrossMale : Series { }

[Table("SeriesEdSecAdultGrads15Male%")]
internal class SeriesEdSecAdultGrads15Male : Series { }

[Table("SeriesEdSecAdultGrads15to24Male%")]
internal class SeriesEdSecAdultGrads15to24Male : Series { }

[Table("SeriesEdSecEnrollNetMale")]
internal class SeriesEdSecEnrollNetMale : Series { }

[Table("SeriesEdSecEnrollNetMaleOlder")]
internal class SeriesEdSecEnrollNetMaleOlder : Series { }

[Table("SeriesEdSecEnrollGross%Male")]
internal class SeriesEdSecEnrollGrossMale : Series { }


[Table("SeriesEdSecLowerVoc%AllFemale")]
internal class SeriesEdSecLowerVocAllFemale : Series { }

[Table("SeriesEdSecLowerEnrollGross%Female")]
internal class SeriesEdSecLowerEnrollGrossFemale : Series { }

[Table("SeriesEdSecLower2UpperFemale%")]
internal class SeriesEdSecLower2UpperFemale : Series { }

[Table("SeriesEdSecLowerGradRateAllFem")]
internal class SeriesEdSecLowerGradRateAllFem : Series { }

[Table("SeriesEdSecUpperVoc%AllFemale")]
internal class SeriesEdSecUpperVocAllFemale : Series { }

[Table("SeriesEdSecUpperGradRateAllFem")]
internal class SeriesEdSecUpperGradRateAllFem : Series { }

[Table("SeriesEdSecUpperEnrollGross%Female")]
internal class SeriesEdSecUpperEnrollGrossFemale : Series { }

[Table("SeriesEdSecAdultGrads15Female%")]
internal class SeriesEdSecAdultGrads15Female : Series { }

[Table("SeriesEdSecAdultGrads15to24Female%")]
internal class SeriesEdSecAdultGrads15to24Female : Series { }

[Table("SeriesEdSecEnrollNetFemale")]
internal class SeriesEdSecEnrollNetFemale : Series { }

[Table("SeriesEdSecEnrollNetFemaleOlder")]
internal class SeriesEdSecEnrollNetFemaleOlder : Series { }

[Table("SeriesEdSecEnrollGross%Female")]
internal class SeriesEdSecEnrollGrossFemale : Series { }


[Table("SeriesEdSecLowerVoc%AllTotal")]
internal class SeriesEdSecLowerVocAllTotal : Series { }

[Table("SeriesEdSecLowerEnrollGross%Total")]
internal class SeriesEdSecLowerEnrollGrossTotal : Series { }

[Table("SeriesEdSecLower2UpperTotal%")]
internal class SeriesEdSecLower2UpperTotal : Series { }

[Table("SeriesEdSecLowerGradRateAllTot")]
internal class SeriesEdSecLowerGradRateAllTot : Series { }

[Table("SeriesEdSecUpperVoc%AllTotal")]
internal class SeriesEdSecUpperVocAllTotal : Series { }

[Table("SeriesEdSecUpperGradRateAllTot")]
internal class SeriesEdSecUpperGradRateAllTot : Series { }

[Table("SeriesEdSecUpperEnrollGross%Total")]
internal class SeriesEdSecUpperEnrollGrossTotal : Series { }

[Table("SeriesEdSecAdultGrads15Total%")]
internal class SeriesEdSecAdultGrads15Total : Series { }

[Table("SeriesEdSecAdultGrads15to24Total%")]
internal class SeriesEdSecAdultGrads15to24Total : Series { }

/// <summary>
/// The two net-enrolment tables in this set carry no Total suffix, while the gross one closing the
/// set does.
/// </summary>
[Table("SeriesEdSecEnrollNet")]
internal class SeriesEdSecEnrollNet : Series { }

[Table("SeriesEdSecEnrollNetOlder")]
internal class SeriesEdSecEnrollNetOlder : Series { }

[Table("SeriesEdSecEnrollGross%Total")]
internal class SeriesEdSecEnrollGrossTotal : Series { }


[Table("SeriesEdTerIntakeGrossMale%")]
internal class SeriesEdTerIntakeGrossMale : Series { }

[Table("SeriesEdTerEnrollGross%Male")]
internal class SeriesEdTerEnrollGrossMale : Series { }

/// <summary>
/// Digits after the first character are legal in an identifier, so 1stDegree stays unchanged in the
/// class name.
/// </summary>
[Table("SeriesEdTerGradRate1stDegreeMale%")]
internal class SeriesEdTerGradRate1stDegreeMale : Series { }

[Table("SeriesEdTerAdultGrads15Male%")]
internal class SeriesEdTerAdultGrads15Male : Series { }


[Table("SeriesEdTerIntakeGrossFemale%")]
internal class SeriesEdTerIntakeGrossFemale : Series { }

[Table("SeriesEdTerEnrollGross%Female")]
internal class SeriesEdTerEnrollGrossFemale : Series { }

[Table("SeriesEdTerGradRate1stDegreeFemale%")]
internal class SeriesEdTerGradRate1stDegreeFemale : Series { }

[Table("SeriesEdTerAdultGrads15Female%")]
internal class SeriesEdTerAdultGrads15Female : Series { }


[Table("SeriesEdTerIntakeGrossTotal%")]
internal class SeriesEdTerIntakeGrossTotal : Series { }

[Table("SeriesEdTerEnrollGross%Total")]
internal class SeriesEdTerEnrollGrossTotal : Series { }

[Table("SeriesEdTerGradRate1stDegreeTotal%")]
internal class SeriesEdTerGradRate1stDegreeTotal : Series { }

[Table("SeriesEdTerGrads%SciEngg")]
internal class SeriesEdTerGradsSciEngg : Series { }

[Table("SeriesEdTerAdultGrads15Total%")]
internal class SeriesEdTerAdultGrads15Total : Series { }


/// <summary>
/// In these expenditure tables the % separates the level from GDPPC; removing it turns
/// SeriesEdExpSecLowr%GDPPC into SeriesEdExpSecLowrGDPPC.
/// </summary>
[Table("SeriesEdExpPri%GDPPC")]
internal class SeriesEdExpPriGDPPC : Series { }

[Table("SeriesEdExpSec%GDPPC")]
internal class SeriesEdExpSecGDPPC : Series { }

[Table("SeriesEdExpSecLowr%GDPPC")]
internal class SeriesEdExpSecLowrGDPPC : Series { }

[Table("SeriesEdExpSecUppr%GDPPC")]
internal class SeriesEdExpSecUpprGDPPC : Series { }

[Table("SeriesEdExpTer%GDPPC")]
internal class SeriesEdExpTerGDPPC : Series { }


/// <summary>
/// The range 20-29 cannot appear in an identifier, so the class becomes SeriesEdYearsAge2029Male
/// while the table keeps the hyphen.
/// </summary>
[Table("SeriesEdYearsAge20-29Male")]
internal class SeriesEdYearsAge2029Male : Series { }

[Table("SeriesEdYearsAge20-29Female")]
internal class SeriesEdYearsAge2029Female : Series { }

[Table("SeriesEdYearsAge20-29Total")]
internal class SeriesEdYearsAge2029Total : Series { }

/// <summary>
/// These tables spell the range as 20to24, so apart from the trailing % the table name is already a
/// valid identifier.
/// </summary>
[Table("SeriesEdSecAdultGrads20to24Male%")]
internal class SeriesEdSecAdultGrads20to24Male : Series { }

[Table("SeriesEdSecAdultGrads20to24Female%")]
internal class SeriesEdSecAdultGrads20to24Female : Series { }

[Table("SeriesEdSecAdultGrads20to24Total%")]
internal class SeriesEdSecAdultGrads20to24Total : Series { }


[Table("SeriesEdYearsAge15-24Male")]
internal class SeriesEdYearsAge1524Male : Series { }

[Table("SeriesEdYearsAge15-24Female")]
internal class SeriesEdYearsAge1524Female : Series { }

[Table("SeriesEdYearsAge15-24Total")]
internal class SeriesEdYearsAge1524Total : Series { }


[Table("SeriesEdYearsAge15Male")]
internal class SeriesEdYearsAge15Male : Series { }

[Table("SeriesEdYearsAge15Female")]
internal class SeriesEdYearsAge15Female : Series { }

[Table("SeriesEdYearsAge15Total")]
internal class SeriesEdYearsAge15Total : Series { }

/// <summary>
/// The Forecast MYS tables use Male, Female and BothSexes suffixes rather than the Total suffix of
/// the EdYears groups above them.
/// </summary>
[Table("SeriesForecastMYSMaleAbove15YRsIIASASSP1")]
internal class SeriesForecastMYSMaleAbove15YRsIIASASSP1 : Series { }

[Table("SeriesForecastMYSFemaleAbove15YRsIIASASSP1")]
internal class SeriesForecastMYSFemaleAbove15YRsIIASASSP1 : Series { }

[Table("SeriesForecastMYSBothSexesAbove15YRsIIASASSP1")]
internal class SeriesForecastMYSBothSexesAbove15YRsIIASASSP1 : Series { }


[Table("SeriesEdYearsAge25Male")]
internal class SeriesEdYearsAge25Male : Series { }

[Table("SeriesEdYearsAge25Female")]
internal class SeriesEdYearsAge25Female : Series { }

/// <summary>
/// This table has no suffix at all, unlike its Male and Female siblings and the Total-suffixed
/// tables of the Age15 and Age15-24 groups.
/// </summary>
[Table("SeriesEdYearsAge25")]
internal class SeriesEdYearsAge25 : Series { }

[Table("SeriesForecastMYSMaleAbove25YRsIIASASSP1")]
internal class SeriesForecastMYSMaleAbove25YRsIIASASSP1 : Series { }

[Table("SeriesForecastMYSFemaleAbove25YRsIIASASSP1")]
internal class SeriesForecastMYSFemaleAbove25YRsIIASASSP1 : Series { }

[Table("SeriesForecastMYSBothSexesAbove25YRsIIASASSP1")]
internal class SeriesForecastMYSBothSexesAbove25YRsIIASASSP1 : Series { }


/// <summary>
/// The average-score table names contain no % or -, so class and table names here are identical.
/// </summary>
[Table("SeriesEdQualPriSciAvgScrWBGA")]
internal class SeriesEdQualPriSciAvgScrWBGA : Series { }

[Table("SeriesEdQualPriReadAvgScrWBGA")]
internal class SeriesEdQualPriReadAvgScrWBGA : Series { }

[Table("SeriesEdQualPriMathAvgScrWBGA")]
internal class SeriesEdQualPriMathAvgScrWBGA : Series { }

[Table("SeriesEdQualPriAllAvgScrWBGA")]
internal class SeriesEdQualPriAllAvgScrWBGA : Series { }


[Table("SeriesEdQualSecSciAvgScrWBGA")]
internal class SeriesEdQualSecSciAvgScrWBGA : Series { }

[Table("SeriesEdQualSecReadAvgScrWBGA")]
internal class SeriesEdQualSecReadAvgScrWBGA : Series { }

/// <summary>
/// This class declares nothing, like every class here, so it differs from the neighbouring science
/// and reading types only in the table it maps to.
/// </summary>
[Table("SeriesEdQualSecMathAvgScrWBGA")]
internal class SeriesEdQualSecMathAvgScrWBGA : Series { }
