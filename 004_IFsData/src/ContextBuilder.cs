/*
 * Declares entity classes that map rows of SQLite tables to objects for Entity Framework Core
 * through data annotation attributes, one class per table named in its Table attribute. Every
 * class is keyed by a Country string and carries an integer FIPS_CODE column plus nullable float
 * value columns, so a missing cell reads as null rather than zero. Several classes have identical
 * shapes and differ only in the table they map to, which keeps each table a separate entity type.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using Microsoft.Data.Sqlite;
#nullable disable

namespace IFs.Data;

/// <summary>
/// Three-column shape: a key, a code and one nullable Total. SurvSelfExpLoadsLatestW3 and
/// TradSecRatLoadsLatestW3 below repeat this shape for their own tables.
/// </summary>
[Table("AutonPercentW3")]
class AutonPercentW3
{
    /// <summary>
    /// DatabaseGeneratedOption.None means the Country key is written as the caller supplies it and
    /// is never generated by the database, so every inserted row must carry a Country value that is
    /// not already present.
    /// </summary>
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    [Column("Country")]
    [Key]
    public string Country { get; set; }
    [Column("FIPS_CODE")]
    public int FIPS_CODE { get; set; }
    [Column("Total")]
    public float? Total { get; set; }
}

[Table("SurvSelfExpLoadsLatestW3")]
class SurvSelfExpLoadsLatestW3
{
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    [Column("Country")]
    [Key]
    public string Country { get; set; }
    [Column("FIPS_CODE")]
    public int FIPS_CODE { get; set; }
    [Column("Total")]
    public float? Total { get; set; }
}

/// <summary>
/// Cohort shape: the key and code, six nullable cohort columns and a nullable Total. SurvSelfExpW3
/// and the TradSecRat classes below map further tables with the same columns.
/// </summary>
[Table("SurvSelfExpW4")]
class SurvSelfExpW4
{
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    [Column("Country")]
    [Key]
    public string Country { get; set; }
    [Column("FIPS_CODE")]
    public int FIPS_CODE { get; set; }
    [Column("Cohort1")]
    public float? Cohort1 { get; set; }
    [Column("Cohort2")]
    public float? Cohort2 { get; set; }
    [Column("Cohort3")]
    public float? Cohort3 { get; set; }
    [Column("Cohort4")]
    public float? Cohort4 { get; set; }
    [Column("Cohort5")]
    public float? Cohort5 { get; set; }
    [Column("Cohort6")]
    public float? Cohort6 { get; set; }
    /// <summary>
    /// Total is a separate stored column, and nothing here computes it from the six cohorts, so it
    /// can disagree with them if the values are written independently.
    /// </summary>
    [Column("Total")]
    public float? Total { get; set; }
}

[Table("SurvSelfExpW3")]
class SurvSelfExpW3
{
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    [Column("Country")]
    [Key]
    public string Country { get; set; }
    [Column("FIPS_CODE")]
    public int FIPS_CODE { get; set; }
    [Column("Cohort1")]
    public float? Cohort1 { get; set; }
    [Column("Cohort2")]
    public float? Cohort2 { get; set; }
    [Column("Cohort3")]
    public float? Cohort3 { get; set; }
    [Column("Cohort4")]
    public float? Cohort4 { get; set; }
    [Column("Cohort5")]
    public float? Cohort5 { get; set; }
    [Column("Cohort6")]
    public float? Cohort6 { get; set; }
    [Column("Total")]
    public float? Total { get; set; }
}

/// <summary>
/// TradSecRatW5, TradSecRatW4 and TradSecRatW3 differ only in the table named in the attribute.
/// </summary>
[Table("TradSecRatW5")]
class TradSecRatW5
{
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    [Column("Country")]
    [Key]
    public string Country { get; set; }
    [Column("FIPS_CODE")]
    public int FIPS_CODE { get; set; }
    [Column("Cohort1")]
    public float? Cohort1 { get; set; }
    [Column("Cohort2")]
    public float? Cohort2 { get; set; }
    [Column("Cohort3")]
    public float? Cohort3 { get; set; }
    [Column("Cohort4")]
    public float? Cohort4 { get; set; }
    [Column("Cohort5")]
    public float? Cohort5 { get; set; }
    [Column("Cohort6")]
    public float? Cohort6 { get; set; }
    [Column("Total")]
    public float? Total { get; set; }
}

[Table("TradSecRatW4")]
class TradSecRatW4
{
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    [Column("Country")]
    [Key]
    public string Country { get; set; }
    [Column("FIPS_CODE")]
    public int FIPS_CODE { get; set; }
    [Column("Cohort1")]
    public float? Cohort1 { get; set; }
    [Column("Cohort2")]
    public float? Cohort2 { get; set; }
    [Column("Cohort3")]
    public float? Cohort3 { get; set; }
    [Column("Cohort4")]
    public float? Cohort4 { get; set; }
    [Column("Cohort5")]
    public float? Cohort5 { get; set; }
    [Column("Cohort6")]
    public float? Cohort6 { get; set; }
    [Column("Total")]
    public float? Total { get; set; }
}

[Table("TradSecRatW3")]
class TradSecRatW3
{
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    [Column("Country")]
    [Key]
    public string Country { get; set; }
    [Column("FIPS_CODE")]
    public int FIPS_CODE { get; set; }
    [Column("Cohort1")]
    public float? Cohort1 { get; set; }
    [Column("Cohort2")]
    public float? Cohort2 { get; set; }
    [Column("Cohort3")]
    public float? Cohort3 { get; set; }
    [Column("Cohort4")]
    public float? Cohort4 { get; set; }
    [Column("Cohort5")]
    public float? Cohort5 { get; set; }
    [Column("Cohort6")]
    public float? Cohort6 { get; set; }
    [Column("Total")]
    public float? Total { get; set; }
}

/// <summary>
/// Same three-column shape as AutonPercentW3, mapped to its own table.
/// </summary>
[Table("TradSecRatLoadsLatestW3")]
class TradSecRatLoadsLatestW3
{
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    [Column("Country")]
    [Key]
    public string Country { get; set; }
    [Column("FIPS_CODE")]
    public int FIPS_CODE { get; set; }
    [Column("Total")]
    public float? Total { get; set; }
}
