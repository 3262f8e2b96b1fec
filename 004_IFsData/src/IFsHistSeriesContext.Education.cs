/*
 * Declares the education part of the historical-series EF Core context: one protected virtual
 * DbSet property per series entity type, each property named exactly as its type. The properties
 * hold no logic of their own; EF Core supplies querying and change tracking through them because
 * the class derives from DbContext. Being protected, the sets can be used only from this context
 * class or a class derived from it, and being virtual, a derived context can override any of them.
 * Unless model configuration names a table for an entity, EF Core's convention takes the table
 * name from the DbSet property name, so renaming a property can change the mapped table.
 */
using Microsoft.EntityFrameworkCore;

namespace IFs.Data;

internal partial class IFsHistSeriesContext : DbContext
{

	#region HistSeries DbSet Collections

	// HistSeries DbSet Collections Declaration
	protected virtual DbSet<SeriesEdPriDrpGr1BothSexes> SeriesEdPriDrpGr1BothSexes { get; set; }
	/// <summary>
	/// With the set on the line above, this run covers Gr1 through Gr6 of the BothSexes variant,
	/// six sets in all; these primary Drp series appear only in that BothSexes form, with no Male
	/// or Female runs in this file.
	/// </summary>
	protected virtual DbSet<SeriesEdPriDrpGr2BothSexes> SeriesEdPriDrpGr2BothSexes { get; set; }
	protected virtual DbSet<SeriesEdPriDrpGr3BothSexes> SeriesEdPriDrpGr3BothSexes { get; set; }
	protected virtual DbSet<SeriesEdPriDrpGr4BothSexes> SeriesEdPriDrpGr4BothSexes { get; set; }
	protected virtual DbSet<SeriesEdPriDrpGr5BothSexes> SeriesEdPriDrpGr5BothSexes { get; set; }
	protected virtual DbSet<SeriesEdPriDrpGr6BothSexes> SeriesEdPriDrpGr6BothSexes { get; set; }
	/// <summary>
	/// The MaleNo enrollment run goes from Gr1 to Gr7, seven sets, one more than the Drp run above;
	/// every set needs a matching entity class of the same name for the file to compile, so adding
	/// a grade means adding both.
	/// </summary>
	protected virtual DbSet<SeriesEdPriEnrGr1MaleNo> SeriesEdPriEnrGr1MaleNo { get; set; }
	protected virtual DbSet<SeriesEdPriEnrGr2MaleNo> SeriesEdPriEnrGr2MaleNo { get; set; }
	protected virtual DbSet<SeriesEdPriEnrGr3MaleNo> SeriesEdPriEnrGr3MaleNo { get; set; }
	protected virtual DbSet<SeriesEdPriEnrGr4MaleNo> SeriesEdPriEnrGr4MaleNo { get; set; }
	protected virtual DbSet<SeriesEdPriEnrGr5MaleNo> SeriesEdPriEnrGr5MaleNo { get; set; }
	protected virtual DbSet<SeriesEdPriEnrGr6MaleNo> SeriesEdPriEnrGr6MaleNo { get; set; }
	protected virtual DbSet<SeriesEdPriEnrGr7MaleNo> SeriesEdPriEnrGr7MaleNo { get; set; }
	/// <summary>
	/// The FemaleNo run mirrors MaleNo grade for grade, so each grade number from 1 to 7 has
	/// exactly one Male and one Female set, for example SeriesEdPriEnrGr3MaleNo and
	/// SeriesEdPriEnrGr3FemaleNo.
	/// </summary>
	protected virtual DbSet<SeriesEdPriEnrGr1FemaleNo> SeriesEdPriEnrGr1FemaleNo { get; set; }
	protected virtual DbSet<SeriesEdPriEnrGr2FemaleNo> SeriesEdPriEnrGr2FemaleNo { get; set; }
	protected virtual DbSet<SeriesEdPriEnrGr3FemaleNo> SeriesEdPriEnrGr3FemaleNo { get; set; }
	protected virtual DbSet<SeriesEdPriEnrGr4FemaleNo> SeriesEdPriEnrGr4FemaleNo { get; set; }
	protected virtual DbSet<SeriesEdPriEnrGr5FemaleNo> SeriesEdPriEnrGr5FemaleNo { get; set; }
	protected virtual DbSet<SeriesEdPriEnrGr6FemaleNo> SeriesEdPriEnrGr6FemaleNo { get; set; }
	protected virtual DbSet<SeriesEdPriEnrGr7FemaleNo> SeriesEdPriEnrGr7FemaleNo { get; set; }
	/// <summary>
	/// Lower-secondary Drp sets use the Lowr spelling and only Gr1 to Gr5; unlike the primary Drp
	/// run, they come in Male, Female and BothSexes forms, declared in that order as separate
	/// blocks.
	/// </summary>
	protected virtual DbSet<SeriesEdSecLowrDrpGr1Male> SeriesEdSecLowrDrpGr1Male { get; set; }
	protected virtual DbSet<SeriesEdSecLowrDrpGr2Male> SeriesEdSecLowrDrpGr2Male { get; set; }
	protected virtual DbSet<SeriesEdSecLowrDrpGr3Male> SeriesEdSecLowrDrpGr3Male { get; set; }
	protected virtual DbSet<SeriesEdSecLowrDrpGr4Male> SeriesEdSecLowrDrpGr4Male { get; set; }
	protected virtual DbSet<SeriesEdSecLowrDrpGr5Male> SeriesEdSecLowrDrpGr5Male { get; set; }
	/// <summary>
	/// The Female run repeats Gr1 to Gr5; each variant is listed as one contiguous block rather
	/// than interleaved by grade.
	/// </summary>
	protected virtual DbSet<SeriesEdSecLowrDrpGr1Female> SeriesEdSecLowrDrpGr1Female { get; set; }
	protected virtual DbSet<SeriesEdSecLowrDrpGr2Female> SeriesEdSecLowrDrpGr2Female { get; set; }
	protected virtual DbSet<SeriesEdSecLowrDrpGr3Female> SeriesEdSecLowrDrpGr3Female { get; set; }
	protected virtual DbSet<SeriesEdSecLowrDrpGr4Female> SeriesEdSecLowrDrpGr4Female { get; set; }
	protected virtual DbSet<SeriesEdSecLowrDrpGr5Female> SeriesEdSecLowrDrpGr5Female { get; set; }
	/// <summary>
	/// BothSexes closes the lower-secondary Drp block, bringing it to fifteen sets, three variants
	/// of five grades each.
	/// </summary>
	protected virtual DbSet<SeriesEdSecLowrDrpGr1BothSexes> SeriesEdSecLowrDrpGr1BothSexes { get; set; }
	protected virtual DbSet<SeriesEdSecLowrDrpGr2BothSexes> SeriesEdSecLowrDrpGr2BothSexes { get; set; }
	protected virtual DbSet<SeriesEdSecLowrDrpGr3BothSexes> SeriesEdSecLowrDrpGr3BothSexes { get; set; }
	protected virtual DbSet<SeriesEdSecLowrDrpGr4BothSexes> SeriesEdSecLowrDrpGr4BothSexes { get; set; }
	protected virtual DbSet<SeriesEdSecLowrDrpGr5BothSexes> SeriesEdSecLowrDrpGr5BothSexes { get; set; }
	/// <summary>
	/// Lower-secondary enrollment keeps the No suffix used by primary enrollment but runs only Gr1
	/// to Gr6, six sets against primary's seven.
	/// </summary>
	protected virtual DbSet<SeriesEdSecLowrEnrGr1MaleNo> SeriesEdSecLowrEnrGr1MaleNo { get; set; }
	protected virtual DbSet<SeriesEdSecLowrEnrGr2MaleNo> SeriesEdSecLowrEnrGr2MaleNo { get; set; }
	protected virtual DbSet<SeriesEdSecLowrEnrGr3MaleNo> SeriesEdSecLowrEnrGr3MaleNo { get; set; }
	protected virtual DbSet<SeriesEdSecLowrEnrGr4MaleNo> SeriesEdSecLowrEnrGr4MaleNo { get; set; }
	protected virtual DbSet<SeriesEdSecLowrEnrGr5MaleNo> SeriesEdSecLowrEnrGr5MaleNo { get; set; }
	protected virtual DbSet<SeriesEdSecLowrEnrGr6MaleNo> SeriesEdSecLowrEnrGr6MaleNo { get; set; }
	/// <summary>
	/// The FemaleNo run again mirrors MaleNo from Gr1 to Gr6, giving twelve lower-secondary
	/// enrollment sets in all.
	/// </summary>
	protected virtual DbSet<SeriesEdSecLowrEnrGr1FemaleNo> SeriesEdSecLowrEnrGr1FemaleNo { get; set; }
	protected virtual DbSet<SeriesEdSecLowrEnrGr2FemaleNo> SeriesEdSecLowrEnrGr2FemaleNo { get; set; }
	protected virtual DbSet<SeriesEdSecLowrEnrGr3FemaleNo> SeriesEdSecLowrEnrGr3FemaleNo { get; set; }
	protected virtual DbSet<SeriesEdSecLowrEnrGr4FemaleNo> SeriesEdSecLowrEnrGr4FemaleNo { get; set; }
	protected virtual DbSet<SeriesEdSecLowrEnrGr5FemaleNo> SeriesEdSecLowrEnrGr5FemaleNo { get; set; }
	protected virtual DbSet<SeriesEdSecLowrEnrGr6FemaleNo> SeriesEdSecLowrEnrGr6FemaleNo { get; set; }
	/// <summary>
	/// These EDPRINIRENTRN names are written in capitals, unlike the mixed-case names around them;
	/// C# identifiers and default reflection lookups are case-sensitive, so any code that refers to
	/// them must match that case exactly.
	/// </summary>
	protected virtual DbSet<SeriesEDPRINIRENTRNP1Female> SeriesEDPRINIRENTRNP1Female { get; set; }
	protected virtual DbSet<SeriesEDPRINIRENTRNM1Female> SeriesEDPRINIRENTRNM1Female { get; set; }
	protected virtual DbSet<SeriesEDPRINIRENTRNFemale> SeriesEDPRINIRENTRNFemale { get; set; }
	/// <summary>
	/// The Male group declares M1 before P1, the reverse of the Female group above, so the position
	/// of a set in the list is not a reliable guide to its suffix.
	/// </summary>
	protected virtual DbSet<SeriesEDPRINIRENTRNM1Male> SeriesEDPRINIRENTRNM1Male { get; set; }
	protected virtual DbSet<SeriesEDPRINIRENTRNP1Male> SeriesEDPRINIRENTRNP1Male { get; set; }
	protected virtual DbSet<SeriesEDPRINIRENTRNMale> SeriesEDPRINIRENTRNMale { get; set; }
	/// <summary>
	/// The Total group declares the P1 and M1 forms, with P1 first as in the Female group.
	/// </summary>
	protected virtual DbSet<SeriesEDPRINIRENTRNP1Total> SeriesEDPRINIRENTRNP1Total { get; set; }
	protected virtual DbSet<SeriesEDPRINIRENTRNM1Total> SeriesEDPRINIRENTRNM1Total { get; set; }
	/// <summary>
	/// Every AttnShr set ends in 15IIASASSP2, kept verbatim; within BothSexes the levels step Pri,
	/// SecLowr, SecUppr, PostSec.
	/// </summary>
	protected virtual DbSet<SeriesEdAttnShrBothSexesPri15IIASASSP2> SeriesEdAttnShrBothSexesPri15IIASASSP2 { get; set; }
	protected virtual DbSet<SeriesEdAttnShrBothSexesSecLowr15IIASASSP2> SeriesEdAttnShrBothSexesSecLowr15IIASASSP2 { get; set; }
	protected virtual DbSet<SeriesEdAttnShrBothSexesSecUppr15IIASASSP2> SeriesEdAttnShrBothSexesSecUppr15IIASASSP2 { get; set; }
	protected virtual DbSet<SeriesEdAttnShrBothSexesPostSec15IIASASSP2> SeriesEdAttnShrBothSexesPostSec15IIASASSP2 { get; set; }
	/// <summary>
	/// The Female run repeats the same four levels in the same order as BothSexes.
	/// </summary>
	protected virtual DbSet<SeriesEdAttnShrFemalePri15IIASASSP2> SeriesEdAttnShrFemalePri15IIASASSP2 { get; set; }
	protected virtual DbSet<SeriesEdAttnShrFemaleSecLowr15IIASASSP2> SeriesEdAttnShrFemaleSecLowr15IIASASSP2 { get; set; }
	protected virtual DbSet<SeriesEdAttnShrFemaleSecUppr15IIASASSP2> SeriesEdAttnShrFemaleSecUppr15IIASASSP2 { get; set; }
	protected virtual DbSet<SeriesEdAttnShrFemalePostSec15IIASASSP2> SeriesEdAttnShrFemalePostSec15IIASASSP2 { get; set; }
	/// <summary>
	/// The Male run follows the same level order, Pri then SecLowr then SecUppr, and closes the
	/// AttnShr block.
	/// </summary>
	protected virtual DbSet<SeriesEdAttnShrMalePri15IIASASSP2> SeriesEdAttnShrMalePri15IIASASSP2 { get; set; }
	protected virtual DbSet<SeriesEdAttnShrMaleSecLowr15IIASASSP2> SeriesEdAttnShrMaleSecLowr15IIASASSP2 { get; set; }
	protected virtual DbSet<SeriesEdAttnShrMaleSecUppr15IIASASSP2> SeriesEdAttnShrMaleSecUppr15IIASASSP2 { get; set; }
	/// <summary>
	/// Duration, EntranceAge and PTR carry no sex suffix, so each is a single set rather than a
	/// Male, Female and Total triple.
	/// </summary>
	protected virtual DbSet<SeriesEdPriDuration> SeriesEdPriDuration { get; set; }
	protected virtual DbSet<SeriesEdPriEntranceAge> SeriesEdPriEntranceAge { get; set; }
	protected virtual DbSet<SeriesEdPriPTR> SeriesEdPriPTR { get; set; }
	/// <summary>
	/// From here the primary block groups by sex: nine Male sets, then nine Female, then nine
	/// Total, with the sex word after the measure; only the two Enroll sets add Pcnt after the sex.
	/// </summary>
	protected virtual DbSet<SeriesEdPriEnrollGrossMalePcnt> SeriesEdPriEnrollGrossMalePcnt { get; set; }
	protected virtual DbSet<SeriesEdPriEnrollNetMalePcnt> SeriesEdPriEnrollNetMalePcnt { get; set; }
	protected virtual DbSet<SeriesEdPriNIRMale> SeriesEdPriNIRMale { get; set; }
	protected virtual DbSet<SeriesEdPriAIRMale> SeriesEdPriAIRMale { get; set; }
	protected virtual DbSet<SeriesEdPriSurvivalMale> SeriesEdPriSurvivalMale { get; set; }
	protected virtual DbSet<SeriesEdPriCompletionMale> SeriesEdPriCompletionMale { get; set; }
	protected virtual DbSet<SeriesEdPriTransition2SecMale> SeriesEdPriTransition2SecMale { get; set; }
	protected virtual DbSet<SeriesEdPriAdultGrads15Male> SeriesEdPriAdultGrads15Male { get; set; }
	protected virtual DbSet<SeriesEdPriAdultGrads15to24Male> SeriesEdPriAdultGrads15to24Male { get; set; }
	/// <summary>
	/// Female repeats the nine Male measures in the same order, so the fourth Female set,
	/// SeriesEdPriAIRFemale, lines up with the fourth Male set, SeriesEdPriAIRMale.
	/// </summary>
	protected virtual DbSet<SeriesEdPriEnrollGrossFemalePcnt> SeriesEdPriEnrollGrossFemalePcnt { get; set; }
	protected virtual DbSet<SeriesEdPriEnrollNetFemalePcnt> SeriesEdPriEnrollNetFemalePcnt { get; set; }
	protected virtual DbSet<SeriesEdPriNIRFemale> SeriesEdPriNIRFemale { get; set; }
	protected virtual DbSet<SeriesEdPriAIRFemale> SeriesEdPriAIRFemale { get; set; }
	protected virtual DbSet<SeriesEdPriSurvivalFemale> SeriesEdPriSurvivalFemale { get; set; }
	protected virtual DbSet<SeriesEdPriCompletionFemale> SeriesEdPriCompletionFemale { get; set; }
	protected virtual DbSet<SeriesEdPriTransition2SecFemale> SeriesEdPriTransition2SecFemale { get; set; }
	protected virtual DbSet<SeriesEdPriAdultGrads15Female> SeriesEdPriAdultGrads15Female { get; set; }
	protected virtual DbSet<SeriesEdPriAdultGrads15to24Female> SeriesEdPriAdultGrads15to24Female { get; set; }
	/// <summary>
	/// The Total run has the same nine measures, but AdultGrads15Total comes before
	/// Transition2SecTotal, so pairing sets by position across the three runs would mismatch those
	/// two; pair them by name instead.
	/// </summary>
	protected virtual DbSet<SeriesEdPriEnrollGrossTotalPcnt> SeriesEdPriEnrollGrossTotalPcnt { get; set; }
	protected virtual DbSet<SeriesEdPriEnrollNetTotalPcnt> SeriesEdPriEnrollNetTotalPcnt { get; set; }
	protected virtual DbSet<SeriesEdPriNIRTotal> SeriesEdPriNIRTotal { get; set; }
	protected virtual DbSet<SeriesEdPriAIRTotal> SeriesEdPriAIRTotal { get; set; }
	protected virtual DbSet<SeriesEdPriSurvivalTotal> SeriesEdPriSurvivalTotal { get; set; }
	protected virtual DbSet<SeriesEdPriCompletionTotal> SeriesEdPriCompletionTotal { get; set; }
	protected virtual DbSet<SeriesEdPriAdultGrads15Total> SeriesEdPriAdultGrads15Total { get; set; }
	protected virtual DbSet<SeriesEdPriTransition2SecTotal> SeriesEdPriTransition2SecTotal { get; set; }
	protected virtual DbSet<SeriesEdPriAdultGrads15to24Total> SeriesEdPriAdultGrads15to24Total { get; set; }
	/// <summary>
	/// The two Duration sets have no sex suffix. From here secondary names spell out Lower and
	/// Upper, whereas the Drp, Enr and AttnShr sets above use Lowr and Uppr, so a search for a
	/// secondary series should try both spellings.
	/// </summary>
	protected virtual DbSet<SeriesEdSecLowerDuration> SeriesEdSecLowerDuration { get; set; }
	protected virtual DbSet<SeriesEdSecUpperDuration> SeriesEdSecUpperDuration { get; set; }
	/// <summary>
	/// The secondary Male run holds twelve sets; its two GradRate names end in Mal rather than
	/// Male, and must be written exactly that way wherever they are referenced.
	/// </summary>
	protected virtual DbSet<SeriesEdSecLowerVocAllMale> SeriesEdSecLowerVocAllMale { get; set; }
	protected virtual DbSet<SeriesEdSecLowerEnrollGrossMale> SeriesEdSecLowerEnrollGrossMale { get; set; }
	protected virtual DbSet<SeriesEdSecLower2UpperMale> SeriesEdSecLower2UpperMale { get; set; }
	protected virtual DbSet<SeriesEdSecLowerGradRateAllMal> SeriesEdSecLowerGradRateAllMal { get; set; }
	protected virtual DbSet<SeriesEdSecUpperVocAllMale> SeriesEdSecUpperVocAllMale { get; set; }
	protected virtual DbSet<SeriesEdSecUpperGradRateAllMal> SeriesEdSecUpperGradRateAllMal { get; set; }
	protected virtual DbSet<SeriesEdSecUpperEnrollGrossMale> SeriesEdSecUpperEnrollGrossMale { get; set; }
	protected virtual DbSet<SeriesEdSecAdultGrads15Male> SeriesEdSecAdultGrads15Male { get; set; }
	protected virtual DbSet<SeriesEdSecAdultGrads15to24Male> SeriesEdSecAdultGrads15to24Male { get; set; }
	protected virtual DbSet<SeriesEdSecEnrollNetMale> SeriesEdSecEnrollNetMale { get; set; }
	protected virtual DbSet<SeriesEdSecEnrollNetMaleOlder> SeriesEdSecEnrollNetMaleOlder { get; set; }
	protected virtual DbSet<SeriesEdSecEnrollGrossMale> SeriesEdSecEnrollGrossMale { get; set; }
	/// <summary>
	/// Female mirrors the twelve Male sets in the same order, with the GradRate names ending in
	/// Fem.
	/// </summary>
	protected virtual DbSet<SeriesEdSecLowerVocAllFemale> SeriesEdSecLowerVocAllFemale { get; set; }
	protected virtual DbSet<SeriesEdSecLowerEnrollGrossFemale> SeriesEdSecLowerEnrollGrossFemale { get; set; }
	protected virtual DbSet<SeriesEdSecLower2UpperFemale> SeriesEdSecLower2UpperFemale { get; set; }
	protected virtual DbSet<SeriesEdSecLowerGradRateAllFem> SeriesEdSecLowerGradRateAllFem { get; set; }
	protected virtual DbSet<SeriesEdSecUpperVocAllFemale> SeriesEdSecUpperVocAllFemale { get; set; }
	protected virtual DbSet<SeriesEdSecUpperGradRateAllFem> SeriesEdSecUpperGradRateAllFem { get; set; }
	protected virtual DbSet<SeriesEdSecUpperEnrollGrossFemale> SeriesEdSecUpperEnrollGrossFemale { get; set; }
	protected virtual DbSet<SeriesEdSecAdultGrads15Female> SeriesEdSecAdultGrads15Female { get; set; }
	protected virtual DbSet<SeriesEdSecAdultGrads15to24Female> SeriesEdSecAdultGrads15to24Female { get; set; }
	protected virtual DbSet<SeriesEdSecEnrollNetFemale> SeriesEdSecEnrollNetFemale { get; set; }
	protected virtual DbSet<SeriesEdSecEnrollNetFemaleOlder> SeriesEdSecEnrollNetFemaleOlder { get; set; }
	protected virtual DbSet<SeriesEdSecEnrollGrossFemale> SeriesEdSecEnrollGrossFemale { get; set; }
	/// <summary>
	/// Total keeps the same twelve-measure order, with the GradRate names ending in Tot.
	/// </summary>
	protected virtual DbSet<SeriesEdSecLowerVocAllTotal> SeriesEdSecLowerVocAllTotal { get; set; }
	protected virtual DbSet<SeriesEdSecLowerEnrollGrossTotal> SeriesEdSecLowerEnrollGrossTotal { get; set; }
	protected virtual DbSet<SeriesEdSecLower2UpperTotal> SeriesEdSecLower2UpperTotal { get; set; }
	protected virtual DbSet<SeriesEdSecLowerGradRateAllTot> SeriesEdSecLowerGradRateAllTot { get; set; }
	protected virtual DbSet<SeriesEdSecUpperVocAllTotal> SeriesEdSecUpperVocAllTotal { get; set; }
	protected virtual DbSet<SeriesEdSecUpperGradRateAllTot> SeriesEdSecUpperGradRateAllTot { get; set; }
	protected virtual DbSet<SeriesEdSecUpperEnrollGrossTotal> SeriesEdSecUpperEnrollGrossTotal { get; set; }
	protected virtual DbSet<SeriesEdSecAdultGrads15Total> SeriesEdSecAdultGrads15Total { get; set; }
	protected virtual DbSet<SeriesEdSecAdultGrads15to24Total> SeriesEdSecAdultGrads15to24Total { get; set; }
	/// <summary>
	/// The net enrollment pair in the Total run carries no sex word, SeriesEdSecEnrollNet and
	/// SeriesEdSecEnrollNetOlder, while the gross set after it keeps the Total suffix.
	/// </summary>
	protected virtual DbSet<SeriesEdSecEnrollNet> SeriesEdSecEnrollNet { get; set; }
	protected virtual DbSet<SeriesEdSecEnrollNetOlder> SeriesEdSecEnrollNetOlder { get; set; }
	protected virtual DbSet<SeriesEdSecEnrollGrossTotal> SeriesEdSecEnrollGrossTotal { get; set; }
	/// <summary>
	/// The tertiary Male run has four sets: IntakeGross, EnrollGross, GradRate1stDegree and
	/// AdultGrads15.
	/// </summary>
	protected virtual DbSet<SeriesEdTerIntakeGrossMale> SeriesEdTerIntakeGrossMale { get; set; }
	protected virtual DbSet<SeriesEdTerEnrollGrossMale> SeriesEdTerEnrollGrossMale { get; set; }
	protected virtual DbSet<SeriesEdTerGradRate1stDegreeMale> SeriesEdTerGradRate1stDegreeMale { get; set; }
	protected virtual DbSet<SeriesEdTerAdultGrads15Male> SeriesEdTerAdultGrads15Male { get; set; }
	/// <summary>
	/// Female repeats the four tertiary measures in the Male order.
	/// </summary>
	protected virtual DbSet<SeriesEdTerIntakeGrossFemale> SeriesEdTerIntakeGrossFemale { get; set; }
	protected virtual DbSet<SeriesEdTerEnrollGrossFemale> SeriesEdTerEnrollGrossFemale { get; set; }
	protected virtual DbSet<SeriesEdTerGradRate1stDegreeFemale> SeriesEdTerGradRate1stDegreeFemale { get; set; }
	protected virtual DbSet<SeriesEdTerAdultGrads15Female> SeriesEdTerAdultGrads15Female { get; set; }
	/// <summary>
	/// The Total run adds SeriesEdTerGradsSciEngg between GradRate1stDegreeTotal and
	/// AdultGrads15Total, making five sets; that one has no Male or Female counterpart here.
	/// </summary>
	protected virtual DbSet<SeriesEdTerIntakeGrossTotal> SeriesEdTerIntakeGrossTotal { get; set; }
	protected virtual DbSet<SeriesEdTerEnrollGrossTotal> SeriesEdTerEnrollGrossTotal { get; set; }
	protected virtual DbSet<SeriesEdTerGradRate1stDegreeTotal> SeriesEdTerGradRate1stDegreeTotal { get; set; }
	protected virtual DbSet<SeriesEdTerGradsSciEngg> SeriesEdTerGradsSciEngg { get; set; }
	protected virtual DbSet<SeriesEdTerAdultGrads15Total> SeriesEdTerAdultGrads15Total { get; set; }
	/// <summary>
	/// The five Exp sets share the GDPPC suffix and have no sex split; Sec appears both as one
	/// combined set and split into SecLowr and SecUppr, and all three are distinct entity types
	/// with their own sets.
	/// </summary>
	protected virtual DbSet<SeriesEdExpPriGDPPC> SeriesEdExpPriGDPPC { get; set; }
	protected virtual DbSet<SeriesEdExpSecGDPPC> SeriesEdExpSecGDPPC { get; set; }
	protected virtual DbSet<SeriesEdExpSecLowrGDPPC> SeriesEdExpSecLowrGDPPC { get; set; }
	protected virtual DbSet<SeriesEdExpSecUpprGDPPC> SeriesEdExpSecUpprGDPPC { get; set; }
	protected virtual DbSet<SeriesEdExpTerGDPPC> SeriesEdExpTerGDPPC { get; set; }
	/// <summary>
	/// The Years sets come in Male, Female, Total triples for three age bands, declared as Age2029,
	/// then Age1524, then Age15, with a secondary AdultGrads20to24 triple placed between the first
	/// two bands.
	/// </summary>
	protected virtual DbSet<SeriesEdYearsAge2029Male> SeriesEdYearsAge2029Male { get; set; }
	protected virtual DbSet<SeriesEdYearsAge2029Female> SeriesEdYearsAge2029Female { get; set; }
	protected virtual DbSet<SeriesEdYearsAge2029Total> SeriesEdYearsAge2029Total { get; set; }
	/// <summary>
	/// This AdultGrads20to24 triple follows the SeriesEdSec naming of the other secondary
	/// AdultGrads sets but is declared apart from them, in Male, Female, Total order.
	/// </summary>
	protected virtual DbSet<SeriesEdSecAdultGrads20to24Male> SeriesEdSecAdultGrads20to24Male { get; set; }
	protected virtual DbSet<SeriesEdSecAdultGrads20to24Female> SeriesEdSecAdultGrads20to24Female { get; set; }
	protected virtual DbSet<SeriesEdSecAdultGrads20to24Total> SeriesEdSecAdultGrads20to24Total { get; set; }
	/// <summary>
	/// The Age1524 triple uses the same Male, Female, Total order as Age2029.
	/// </summary>
	protected virtual DbSet<SeriesEdYearsAge1524Male> SeriesEdYearsAge1524Male { get; set; }
	protected virtual DbSet<SeriesEdYearsAge1524Female> SeriesEdYearsAge1524Female { get; set; }
	protected virtual DbSet<SeriesEdYearsAge1524Total> SeriesEdYearsAge1524Total { get; set; }
	/// <summary>
	/// The Age15 triple is the last of the Years sets.
	/// </summary>
	protected virtual DbSet<SeriesEdYearsAge15Male> SeriesEdYearsAge15Male { get; set; }
	protected virtual DbSet<SeriesEdYearsAge15Female> SeriesEdYearsAge15Female { get; set; }
	protected virtual DbSet<SeriesEdYearsAge15Total> SeriesEdYearsAge15Total { get; set; }
	/// <summary>
	/// This is the only set whose name starts with SeriesForecast rather than SeriesEd, and its
	/// IIASASSP1 ending differs from the IIASASSP2 ending of the AttnShr sets, so it is a separate
	/// entity type with its own set.
	/// </summary>
	protected virtual DbSet<SeriesForecastMYSMaleAbove15YRsIIASASSP1> SeriesForecastMYSMaleAbove15YRsIIASASSP1 { get; set; }
	#endregion






}
