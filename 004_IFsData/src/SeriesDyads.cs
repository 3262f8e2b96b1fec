/*
 * Declares one entity class per dyadic series table. Each is mapped by [Table] to its table name
 * and adds no members, so every series has the columns of SeriesDyad. IFsHistSeriesDyadicContext
 * registers these types with an (Actor, Partner) key and reads the mapped table name to build its
 * SQL.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;



/// <summary>
///     Exports of goods and services - from the DOTS series
/// </summary>
[Table("SeriesExportsDOTSDyadic")]
internal class SeriesExportsDOTSDyadic : SeriesDyad
{
}

/// <summary>
/// As for most classes here, the table name repeats the class name.
/// </summary>
[Table("SeriesExportsAg")]
internal class SeriesExportsAg : SeriesDyad
{
}

[Table("SeriesExportsEn")]
internal class SeriesExportsEn : SeriesDyad
{
}

[Table("SeriesExportsICT")]
internal class SeriesExportsICT : SeriesDyad
{
}

[Table("SeriesExportsMan")]
internal class SeriesExportsMan : SeriesDyad
{
}

[Table("SeriesExportsMat")]
internal class SeriesExportsMat : SeriesDyad
{
}

[Table("SeriesExportsServ")]
internal class SeriesExportsServ : SeriesDyad
{
}

[Table("SeriesWtTariffAgri")]
internal class SeriesWtTariffAgri : SeriesDyad
{
}

[Table("SeriesWtTariffEner")]
internal class SeriesWtTariffEner : SeriesDyad
{
}

[Table("SeriesWtTariffICT")]
internal class SeriesWtTariffICT : SeriesDyad
{
}

[Table("SeriesWtTariffManu")]
internal class SeriesWtTariffManu : SeriesDyad
{
}

[Table("SeriesWtTariffMate")]
internal class SeriesWtTariffMate : SeriesDyad
{
}

[Table("SeriesDistanceCEPII")]
internal class SeriesDistanceCEPII : SeriesDyad
{
}

[Table("SeriesMilitaryExportsTotal")]
internal class SeriesMilitaryExportsTotal : SeriesDyad
{
}

[Table("SeriesFDISent")]
internal class SeriesFDISent : SeriesDyad
{
}

[Table("SeriesAIDSent")]
internal class SeriesAIDSent : SeriesDyad
{
}

[Table("SeriesMigrationFlowOut")]
internal class SeriesMigrationFlowOut : SeriesDyad
{
}

[Table("SeriesMigrationForcedOut")]
internal class SeriesMigrationForcedOut : SeriesDyad
{
}

[Table("SeriesMigrationForcedReturn")]
internal class SeriesMigrationForcedReturn : SeriesDyad
{
}

[Table("SeriesMigrationForcedStock")]
internal class SeriesMigrationForcedStock : SeriesDyad
{
}

[Table("SeriesMigTotal")]
internal class SeriesMigTotal : SeriesDyad
{
}

/// <summary>
/// Here the class name ends in Dyad but the table is SeriesDiploEmbassyOut, so SQL built from the
/// model targets that table.
/// </summary>
[Table("SeriesDiploEmbassyOut")]
internal class SeriesDiploEmbassyOutDyad : SeriesDyad
{
}

[Table("SeriesDiploIGOSharedWeighted")]
internal class SeriesDiploIGOSharedWeighted : SeriesDyad
{
}

[Table("SeriesDiploTreatySharedWeighted")]
internal class SeriesDiploTreatySharedWeighted : SeriesDyad
{
}

[Table("SeriesDiploAllianceSharedWeighted_ATOP")]
internal class SeriesDiploAllianceSharedWeighted_ATOP : SeriesDyad
{
}

[Table("SeriesBandwidth")]
internal class SeriesBandwidth : SeriesDyad
{
}

[Table("SeriesDependence")]
internal class SeriesDependence : SeriesDyad
{
}

[Table("SeriesInfluence")]
internal class SeriesInfluence : SeriesDyad
{
}

[Table("SeriesMIDsEventBinaryMovAvg")]
internal class SeriesMIDsEventBinaryMovAvg : SeriesDyad
{
}

[Table("SeriesMIDsEventBinary")]
internal class SeriesMIDsEventBinary : SeriesDyad
{
}

/// <summary>
/// Its columns come from SeriesDyad and its key from OnModelCreating; changing its [Table] name
/// changes the table every raw query for this series reads.
/// </summary>
[Table("SeriesArmsExportsAtoBStock")]
internal class SeriesArmsExportsAtoBStock : SeriesDyad
{
}
