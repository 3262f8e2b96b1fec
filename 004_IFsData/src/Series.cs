/*
 * Maps each statistical series to its own database table through a CLR type, so each series can be
 * queried through its own class while all of them share the row shape they inherit from Series.
 * Every class here is an empty internal subclass, and its only content is a Table attribute naming
 * its table. That attribute, not the class name, decides which table is read or written. Because
 * no class adds members, a column change belongs in Series and reaches every class at once.
 */
using System.ComponentModel.DataAnnotations.Schema;
using IFs.Data;

namespace IFs.Data;

/// <summary>
/// The Table attribute from System.ComponentModel.DataAnnotations.Schema sets the table name
/// explicitly. With no Schema argument, the schema is left to the store's default. Renaming this
/// class leaves its table unchanged, while editing the string points the type at a different table.
/// </summary>
[Table("SeriesEdQualSecAllAvgScrWBGA")]
class SeriesEdQualSecAllAvgScrWBGA : Series
{
}

/// <summary>
/// The eight NAEK classes form a grid: Pri and Sec, each with Math, Sci, Read and Total. Each table
/// name equals its class name, so the attribute and the class must be edited together to keep that
/// match.
/// </summary>
[Table("SeriesEdQualPriMathRatioNAEK")]
class SeriesEdQualPriMathRatioNAEK : Series
{
}

[Table("SeriesEdQualPriSciRatioNAEK")]
class SeriesEdQualPriSciRatioNAEK : Series
{
}

[Table("SeriesEdQualPriReadRatioNAEK")]
class SeriesEdQualPriReadRatioNAEK : Series
{
}

[Table("SeriesEdQualPriTotalRatioNAEK")]
class SeriesEdQualPriTotalRatioNAEK : Series
{
}

[Table("SeriesEdQualSecMathRatioNAEK")]
class SeriesEdQualSecMathRatioNAEK : Series
{
}

[Table("SeriesEdQualSecSciRatioNAEK")]
class SeriesEdQualSecSciRatioNAEK : Series
{
}

[Table("SeriesEdQualSecReadRatioNAEK")]
class SeriesEdQualSecReadRatioNAEK : Series
{
}

[Table("SeriesEdQualSecTotalRatioNAEK")]
class SeriesEdQualSecTotalRatioNAEK : Series
{
}

/// <summary>
/// Table names in this run contain a plus sign, which a C# identifier cannot hold, so the class
/// name drops it. For example, SeriesEdAttnShrMalePostSec15IIASASSP2 maps to the table
/// SeriesEdAttnShrMalePostSec15+IIASASSP2. Code that built a table name from the type name instead
/// of reading this attribute would look for a table without the plus. The twelve classes cover
/// Male, Female and BothSexes, each with PostSec, SecUppr, SecLowr and Pri.
/// </summary>
[Table("SeriesEdAttnShrMalePostSec15+IIASASSP2")]
class SeriesEdAttnShrMalePostSec15IIASASSP2 : Series
{
}

[Table("SeriesEdAttnShrMaleSecUppr15+IIASASSP2")]
class SeriesEdAttnShrMaleSecUppr15IIASASSP2 : Series
{
}

[Table("SeriesEdAttnShrMaleSecLowr15+IIASASSP2")]
class SeriesEdAttnShrMaleSecLowr15IIASASSP2 : Series
{
}

[Table("SeriesEdAttnShrMalePri15+IIASASSP2")]
class SeriesEdAttnShrMalePri15IIASASSP2 : Series
{
}

[Table("SeriesEdAttnShrFemalePostSec15+IIASASSP2")]
class SeriesEdAttnShrFemalePostSec15IIASASSP2 : Series
{
}

[Table("SeriesEdAttnShrFemaleSecUppr15+IIASASSP2")]
class SeriesEdAttnShrFemaleSecUppr15IIASASSP2 : Series
{
}

[Table("SeriesEdAttnShrFemaleSecLowr15+IIASASSP2")]
class SeriesEdAttnShrFemaleSecLowr15IIASASSP2 : Series
{
}

[Table("SeriesEdAttnShrFemalePri15+IIASASSP2")]
class SeriesEdAttnShrFemalePri15IIASASSP2 : Series
{
}

[Table("SeriesEdAttnShrBothSexesPostSec15+IIASASSP2")]
class SeriesEdAttnShrBothSexesPostSec15IIASASSP2 : Series
{
}

[Table("SeriesEdAttnShrBothSexesSecUppr15+IIASASSP2")]
class SeriesEdAttnShrBothSexesSecUppr15IIASASSP2 : Series
{
}

[Table("SeriesEdAttnShrBothSexesSecLowr15+IIASASSP2")]
class SeriesEdAttnShrBothSexesSecLowr15IIASASSP2 : Series
{
}

[Table("SeriesEdAttnShrBothSexesPri15+IIASASSP2")]
class SeriesEdAttnShrBothSexesPri15IIASASSP2 : Series
{
}

/// <summary>
/// This group is irregular: only P1 has a Total table, while Male and Female each have a plain, an
/// M1 and a P1 table, giving seven classes.
/// </summary>
[Table("SeriesEDPRINIRENTRNP1Total")]
class SeriesEDPRINIRENTRNP1Total : Series
{
}

[Table("SeriesEDPRINIRENTRNMale")]
class SeriesEDPRINIRENTRNMale : Series
{
}

[Table("SeriesEDPRINIRENTRNM1Male")]
class SeriesEDPRINIRENTRNM1Male : Series
{
}

[Table("SeriesEDPRINIRENTRNP1Male")]
class SeriesEDPRINIRENTRNP1Male : Series
{
}

[Table("SeriesEDPRINIRENTRNFemale")]
class SeriesEDPRINIRENTRNFemale : Series
{
}

[Table("SeriesEDPRINIRENTRNM1Female")]
class SeriesEDPRINIRENTRNM1Female : Series
{
}

[Table("SeriesEDPRINIRENTRNP1Female")]
class SeriesEDPRINIRENTRNP1Female : Series
{
}

/// <summary>
/// The Pri enrollment tables run Gr1 through Gr7 for Male and for Female, fourteen classes in all,
/// each ending in No and with no BothSexes variant.
/// </summary>
[Table("SeriesEdPriEnrGr1MaleNo")]
class SeriesEdPriEnrGr1MaleNo : Series
{
}

[Table("SeriesEdPriEnrGr2MaleNo")]
class SeriesEdPriEnrGr2MaleNo : Series
{
}

[Table("SeriesEdPriEnrGr3MaleNo")]
class SeriesEdPriEnrGr3MaleNo : Series
{
}

[Table("SeriesEdPriEnrGr4MaleNo")]
class SeriesEdPriEnrGr4MaleNo : Series
{
}

[Table("SeriesEdPriEnrGr5MaleNo")]
class SeriesEdPriEnrGr5MaleNo : Series
{
}

[Table("SeriesEdPriEnrGr6MaleNo")]
class SeriesEdPriEnrGr6MaleNo : Series
{
}

[Table("SeriesEdPriEnrGr7MaleNo")]
class SeriesEdPriEnrGr7MaleNo : Series
{
}

[Table("SeriesEdPriEnrGr1FemaleNo")]
class SeriesEdPriEnrGr1FemaleNo : Series
{
}

[Table("SeriesEdPriEnrGr2FemaleNo")]
class SeriesEdPriEnrGr2FemaleNo : Series
{
}

[Table("SeriesEdPriEnrGr3FemaleNo")]
class SeriesEdPriEnrGr3FemaleNo : Series
{
}

[Table("SeriesEdPriEnrGr4FemaleNo")]
class SeriesEdPriEnrGr4FemaleNo : Series
{
}

[Table("SeriesEdPriEnrGr5FemaleNo")]
class SeriesEdPriEnrGr5FemaleNo : Series
{
}

[Table("SeriesEdPriEnrGr6FemaleNo")]
class SeriesEdPriEnrGr6FemaleNo : Series
{
}

[Table("SeriesEdPriEnrGr7FemaleNo")]
class SeriesEdPriEnrGr7FemaleNo : Series
{
}

/// <summary>
/// The drop tables have no No suffix and do include BothSexes: Gr1 through Gr6 for each of Male,
/// Female and BothSexes, eighteen classes. Each of the three sexes is read from its own table and
/// type.
/// </summary>
[Table("SeriesEdPriDrpGr1Male")]
class SeriesEdPriDrpGr1Male : Series
{
}

[Table("SeriesEdPriDrpGr2Male")]
class SeriesEdPriDrpGr2Male : Series
{
}

[Table("SeriesEdPriDrpGr3Male")]
class SeriesEdPriDrpGr3Male : Series
{
}

[Table("SeriesEdPriDrpGr4Male")]
class SeriesEdPriDrpGr4Male : Series
{
}

[Table("SeriesEdPriDrpGr5Male")]
class SeriesEdPriDrpGr5Male : Series
{
}

[Table("SeriesEdPriDrpGr6Male")]
class SeriesEdPriDrpGr6Male : Series
{
}

[Table("SeriesEdPriDrpGr1Female")]
class SeriesEdPriDrpGr1Female : Series
{
}

[Table("SeriesEdPriDrpGr2Female")]
class SeriesEdPriDrpGr2Female : Series
{
}

[Table("SeriesEdPriDrpGr3Female")]
class SeriesEdPriDrpGr3Female : Series
{
}

[Table("SeriesEdPriDrpGr4Female")]
class SeriesEdPriDrpGr4Female : Series
{
}

[Table("SeriesEdPriDrpGr5Female")]
class SeriesEdPriDrpGr5Female : Series
{
}

[Table("SeriesEdPriDrpGr6Female")]
class SeriesEdPriDrpGr6Female : Series
{
}

[Table("SeriesEdPriDrpGr1BothSexes")]
class SeriesEdPriDrpGr1BothSexes : Series
{
}

[Table("SeriesEdPriDrpGr2BothSexes")]
class SeriesEdPriDrpGr2BothSexes : Series
{
}

[Table("SeriesEdPriDrpGr3BothSexes")]
class SeriesEdPriDrpGr3BothSexes : Series
{
}

[Table("SeriesEdPriDrpGr4BothSexes")]
class SeriesEdPriDrpGr4BothSexes : Series
{
}

[Table("SeriesEdPriDrpGr5BothSexes")]
class SeriesEdPriDrpGr5BothSexes : Series
{
}

[Table("SeriesEdPriDrpGr6BothSexes")]
class SeriesEdPriDrpGr6BothSexes : Series
{
}

/// <summary>
/// The SecLowr enrollment run is one grade shorter than the Pri one, Gr1 through Gr6 per sex, and
/// its drop tables below stop at Gr5. Because every table name here is a literal string, a grade
/// added to either run needs its own class and attribute.
/// </summary>
[Table("SeriesEdSecLowrEnrGr1MaleNo")]
class SeriesEdSecLowrEnrGr1MaleNo : Series
{
}

[Table("SeriesEdSecLowrEnrGr2MaleNo")]
class SeriesEdSecLowrEnrGr2MaleNo : Series
{
}

[Table("SeriesEdSecLowrEnrGr3MaleNo")]
class SeriesEdSecLowrEnrGr3MaleNo : Series
{
}

[Table("SeriesEdSecLowrEnrGr4MaleNo")]
class SeriesEdSecLowrEnrGr4MaleNo : Series
{
}

[Table("SeriesEdSecLowrEnrGr5MaleNo")]
class SeriesEdSecLowrEnrGr5MaleNo : Series
{
}

[Table("SeriesEdSecLowrEnrGr6MaleNo")]
class SeriesEdSecLowrEnrGr6MaleNo : Series
{
}

[Table("SeriesEdSecLowrEnrGr1FemaleNo")]
class SeriesEdSecLowrEnrGr1FemaleNo : Series
{
}

[Table("SeriesEdSecLowrEnrGr2FemaleNo")]
class SeriesEdSecLowrEnrGr2FemaleNo : Series
{
}

[Table("SeriesEdSecLowrEnrGr3FemaleNo")]
class SeriesEdSecLowrEnrGr3FemaleNo : Series
{
}

[Table("SeriesEdSecLowrEnrGr4FemaleNo")]
class SeriesEdSecLowrEnrGr4FemaleNo : Series
{
}

[Table("SeriesEdSecLowrEnrGr5FemaleNo")]
class SeriesEdSecLowrEnrGr5FemaleNo : Series
{
}

[Table("SeriesEdSecLowrEnrGr6FemaleNo")]
class SeriesEdSecLowrEnrGr6FemaleNo : Series
{
}

/// <summary>
/// These SecLowr drop tables follow the Pri drop layout with one grade fewer: Gr1 through Gr5 for
/// each of Male, Female and BothSexes, fifteen classes.
/// </summary>
[Table("SeriesEdSecLowrDrpGr1Male")]
class SeriesEdSecLowrDrpGr1Male : Series
{
}

[Table("SeriesEdSecLowrDrpGr2Male")]
class SeriesEdSecLowrDrpGr2Male : Series
{
}

[Table("SeriesEdSecLowrDrpGr3Male")]
class SeriesEdSecLowrDrpGr3Male : Series
{
}

[Table("SeriesEdSecLowrDrpGr4Male")]
class SeriesEdSecLowrDrpGr4Male : Series
{
}

[Table("SeriesEdSecLowrDrpGr5Male")]
class SeriesEdSecLowrDrpGr5Male : Series
{
}

[Table("SeriesEdSecLowrDrpGr1Female")]
class SeriesEdSecLowrDrpGr1Female : Series
{
}

[Table("SeriesEdSecLowrDrpGr2Female")]
class SeriesEdSecLowrDrpGr2Female : Series
{
}

[Table("SeriesEdSecLowrDrpGr3Female")]
class SeriesEdSecLowrDrpGr3Female : Series
{
}

[Table("SeriesEdSecLowrDrpGr4Female")]
class SeriesEdSecLowrDrpGr4Female : Series
{
}

[Table("SeriesEdSecLowrDrpGr5Female")]
class SeriesEdSecLowrDrpGr5Female : Series
{
}

[Table("SeriesEdSecLowrDrpGr1BothSexes")]
class SeriesEdSecLowrDrpGr1BothSexes : Series
{
}

[Table("SeriesEdSecLowrDrpGr2BothSexes")]
class SeriesEdSecLowrDrpGr2BothSexes : Series
{
}

[Table("SeriesEdSecLowrDrpGr3BothSexes")]
class SeriesEdSecLowrDrpGr3BothSexes : Series
{
}

[Table("SeriesEdSecLowrDrpGr4BothSexes")]
class SeriesEdSecLowrDrpGr4BothSexes : Series
{
}

[Table("SeriesEdSecLowrDrpGr5BothSexes")]
class SeriesEdSecLowrDrpGr5BothSexes : Series
{
}

/// <summary>
/// The forecast block runs SSP1 through SSP5 for each age cutoff and sex, and every table name
/// carries the Rev23 suffix. A table under another suffix would need its own class, since no class
/// here is shared across names.
/// </summary>
[Table("SeriesForecastMYSBothSexesAbove15YRsIIASASSP1Rev23")]
class SeriesForecastMYSBothSexesAbove15YRsIIASASSP1Rev23 : Series
{
}

[Table("SeriesForecastMYSBothSexesAbove15YRsIIASASSP2Rev23")]
class SeriesForecastMYSBothSexesAbove15YRsIIASASSP2Rev23 : Series
{
}

[Table("SeriesForecastMYSBothSexesAbove15YRsIIASASSP3Rev23")]
class SeriesForecastMYSBothSexesAbove15YRsIIASASSP3Rev23 : Series
{
}

[Table("SeriesForecastMYSBothSexesAbove15YRsIIASASSP4Rev23")]
class SeriesForecastMYSBothSexesAbove15YRsIIASASSP4Rev23 : Series
{
}

[Table("SeriesForecastMYSBothSexesAbove15YRsIIASASSP5Rev23")]
class SeriesForecastMYSBothSexesAbove15YRsIIASASSP5Rev23 : Series
{
}

/// <summary>
/// The Above25 run mirrors the Above15 run just before it, keeping the same SSP order, so each
/// BothSexes cutoff has five classes.
/// </summary>
[Table("SeriesForecastMYSBothSexesAbove25YRsIIASASSP1Rev23")]
class SeriesForecastMYSBothSexesAbove25YRsIIASASSP1Rev23 : Series
{
}

[Table("SeriesForecastMYSBothSexesAbove25YRsIIASASSP2Rev23")]
class SeriesForecastMYSBothSexesAbove25YRsIIASASSP2Rev23 : Series
{
}

[Table("SeriesForecastMYSBothSexesAbove25YRsIIASASSP3Rev23")]
class SeriesForecastMYSBothSexesAbove25YRsIIASASSP3Rev23 : Series
{
}

[Table("SeriesForecastMYSBothSexesAbove25YRsIIASASSP4Rev23")]
class SeriesForecastMYSBothSexesAbove25YRsIIASASSP4Rev23 : Series
{
}

[Table("SeriesForecastMYSBothSexesAbove25YRsIIASASSP5Rev23")]
class SeriesForecastMYSBothSexesAbove25YRsIIASASSP5Rev23 : Series
{
}

/// <summary>
/// Female rows repeat the BothSexes layout, Above15 and Above25 with SSP1 through SSP5 each, for
/// ten classes.
/// </summary>
[Table("SeriesForecastMYSFemaleAbove15YRsIIASASSP1Rev23")]
class SeriesForecastMYSFemaleAbove15YRsIIASASSP1Rev23 : Series
{
}

[Table("SeriesForecastMYSFemaleAbove15YRsIIASASSP2Rev23")]
class SeriesForecastMYSFemaleAbove15YRsIIASASSP2Rev23 : Series
{
}

[Table("SeriesForecastMYSFemaleAbove15YRsIIASASSP3Rev23")]
class SeriesForecastMYSFemaleAbove15YRsIIASASSP3Rev23 : Series
{
}

[Table("SeriesForecastMYSFemaleAbove15YRsIIASASSP4Rev23")]
class SeriesForecastMYSFemaleAbove15YRsIIASASSP4Rev23 : Series
{
}

[Table("SeriesForecastMYSFemaleAbove15YRsIIASASSP5Rev23")]
class SeriesForecastMYSFemaleAbove15YRsIIASASSP5Rev23 : Series
{
}

[Table("SeriesForecastMYSFemaleAbove25YRsIIASASSP1Rev23")]
class SeriesForecastMYSFemaleAbove25YRsIIASASSP1Rev23 : Series
{
}

[Table("SeriesForecastMYSFemaleAbove25YRsIIASASSP2Rev23")]
class SeriesForecastMYSFemaleAbove25YRsIIASASSP2Rev23 : Series
{
}

[Table("SeriesForecastMYSFemaleAbove25YRsIIASASSP3Rev23")]
class SeriesForecastMYSFemaleAbove25YRsIIASASSP3Rev23 : Series
{
}

[Table("SeriesForecastMYSFemaleAbove25YRsIIASASSP4Rev23")]
class SeriesForecastMYSFemaleAbove25YRsIIASASSP4Rev23 : Series
{
}

[Table("SeriesForecastMYSFemaleAbove25YRsIIASASSP5Rev23")]
class SeriesForecastMYSFemaleAbove25YRsIIASASSP5Rev23 : Series
{
}

/// <summary>
/// Male forecasts here cover only Above15, SSP1 through SSP5, which brings the forecast block to
/// twenty-five classes in all.
/// </summary>
[Table("SeriesForecastMYSMaleAbove15YRsIIASASSP1Rev23")]
class SeriesForecastMYSMaleAbove15YRsIIASASSP1Rev23 : Series
{
}

[Table("SeriesForecastMYSMaleAbove15YRsIIASASSP2Rev23")]
class SeriesForecastMYSMaleAbove15YRsIIASASSP2Rev23 : Series
{
}

[Table("SeriesForecastMYSMaleAbove15YRsIIASASSP3Rev23")]
class SeriesForecastMYSMaleAbove15YRsIIASASSP3Rev23 : Series
{
}

[Table("SeriesForecastMYSMaleAbove15YRsIIASASSP4Rev23")]
class SeriesForecastMYSMaleAbove15YRsIIASASSP4Rev23 : Series
{
}

/// <summary>
/// Like every other entry, this class's type name equals its table string, and no two attributes in
/// this file name the same table.
/// </summary>
[Table("SeriesForecastMYSMaleAbove15YRsIIASASSP5Rev23")]
class SeriesForecastMYSMaleAbove15YRsIIASASSP5Rev23 : Series
{
}
