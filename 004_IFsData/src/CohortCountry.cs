/*
 * Maps one database row of per-country cohort figures to an entity, and exposes the non-null
 * figures as a dictionary keyed by column name. The country name is the row key, followed by a
 * code column and forty-two nullable numeric columns named Cohort0 through Cohort41. The Cohorts
 * property reads every figure through the private allCohorts iterator, drops the nulls and copies
 * the rest into a new dictionary. That dictionary is not stored, so callers see the property
 * values as they stand at the moment they read it.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;

namespace IFs.Data;

/// <summary>
/// Abstract, so only derived types are instantiated. They inherit the key, the column mappings and
/// the Cohorts view, which is computed and not persisted.
/// </summary>
public abstract class CohortCountry
{
    /// <summary>
    /// Primary key. DatabaseGeneratedOption.None means the database never assigns it, so the caller
    /// must set the country name before inserting a row. The property is declared nullable, but a
    /// row still needs a value here to be saved.
    /// </summary>
    [Key]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    [Column("Country")]
    public string? CountryName { get; set; }

    /// <summary>
    /// Stored as given. Nothing in this class reads it or checks its format.
    /// </summary>
    [Column("FIPS_CODE")]
    public string? FipsCode { get; set; }

    /// <summary>
    /// Cohort0 through Cohort41 form one contiguous run of 42 columns. A null means the row holds
    /// no figure for that cohort, and such entries are left out of Cohorts.
    /// </summary>
    [Column("Cohort0")]
    public double? Cohort0 { get; set; }

    [Column("Cohort1")]
    public double? Cohort1 { get; set; }

    [Column("Cohort2")]
    public double? Cohort2 { get; set; }

    [Column("Cohort3")]
    public double? Cohort3 { get; set; }

    [Column("Cohort4")]
    public double? Cohort4 { get; set; }

    [Column("Cohort5")]
    public double? Cohort5 { get; set; }

    [Column("Cohort6")]
    public double? Cohort6 { get; set; }

    [Column("Cohort7")]
    public double? Cohort7 { get; set; }

    [Column("Cohort8")]
    public double? Cohort8 { get; set; }

    [Column("Cohort9")]
    public double? Cohort9 { get; set; }

    [Column("Cohort10")]
    public double? Cohort10 { get; set; }

    [Column("Cohort11")]
    public double? Cohort11 { get; set; }

    [Column("Cohort12")]
    public double? Cohort12 { get; set; }

    [Column("Cohort13")]
    public double? Cohort13 { get; set; }

    [Column("Cohort14")]
    public double? Cohort14 { get; set; }

    [Column("Cohort15")]
    public double? Cohort15 { get; set; }

    [Column("Cohort16")]
    public double? Cohort16 { get; set; }

    [Column("Cohort17")]
    public double? Cohort17 { get; set; }

    [Column("Cohort18")]
    public double? Cohort18 { get; set; }

    [Column("Cohort19")]
    public double? Cohort19 { get; set; }

    [Column("Cohort20")]
    public double? Cohort20 { get; set; }

    [Column("Cohort21")]
    public double? Cohort21 { get; set; }

    [Column("Cohort22")]
    public double? Cohort22 { get; set; }

    [Column("Cohort23")]
    public double? Cohort23 { get; set; }

    [Column("Cohort24")]
    public double? Cohort24 { get; set; }

    [Column("Cohort25")]
    public double? Cohort25 { get; set; }

    [Column("Cohort26")]
    public double? Cohort26 { get; set; }

    [Column("Cohort27")]
    public double? Cohort27 { get; set; }

    [Column("Cohort28")]
    public double? Cohort28 { get; set; }

    [Column("Cohort29")]
    public double? Cohort29 { get; set; }

    [Column("Cohort30")]
    public double? Cohort30 { get; set; }

    [Column("Cohort31")]
    public double? Cohort31 { get; set; }

    [Column("Cohort32")]
    public double? Cohort32 { get; set; }

    [Column("Cohort33")]
    public double? Cohort33 { get; set; }

    [Column("Cohort34")]
    public double? Cohort34 { get; set; }

    [Column("Cohort35")]
    public double? Cohort35 { get; set; }

    [Column("Cohort36")]
    public double? Cohort36 { get; set; }

    [Column("Cohort37")]
    public double? Cohort37 { get; set; }

    [Column("Cohort38")]
    public double? Cohort38 { get; set; }

    [Column("Cohort39")]
    public double? Cohort39 { get; set; }

    [Column("Cohort40")]
    public double? Cohort40 { get; set; }

    [Column("Cohort41")]
    public double? Cohort41 { get; set; }

    /// <summary>
    /// NotMapped keeps Entity Framework from treating this computed property as a column. Each read
    /// builds a fresh dictionary, so repeated reads in a loop repeat the full scan. For example, if
    /// Cohort0 = 1.5, Cohort1 is null and Cohort2 = 3.0, with the rest null, the result is
    /// {"Cohort0": 1.5, "Cohort2": 3.0}. If every column is null, the result is an empty
    /// dictionary, not null. Keys are unique because each name is yielded once, so ToDictionary
    /// cannot throw on a duplicate.
    /// </summary>
    [NotMapped]
    public IReadOnlyDictionary<string, double> Cohorts => allCohorts().Where(kv => kv.Value.HasValue)
                                                                      .ToDictionary(kv => kv.Key, kv => kv.Value!.Value);
                              
    /// <summary>
    /// Lazy iterator. Each property is read only as the enumeration reaches it, in index order 0 to
    /// 41. The string keys are written by hand to match the Column attribute names, so renaming or
    /// adding a cohort column means editing both places.
    /// </summary>
    private IEnumerable<KeyValuePair<string, double?>> allCohorts() {
        yield return new KeyValuePair<string, double?>("Cohort0", Cohort0);
        yield return new KeyValuePair<string, double?>("Cohort1", Cohort1);
        yield return new KeyValuePair<string, double?>("Cohort2", Cohort2);
        yield return new KeyValuePair<string, double?>("Cohort3", Cohort3);
        yield return new KeyValuePair<string, double?>("Cohort4", Cohort4);
        yield return new KeyValuePair<string, double?>("Cohort5", Cohort5);
        yield return new KeyValuePair<string, double?>("Cohort6", Cohort6);
        yield return new KeyValuePair<string, double?>("Cohort7", Cohort7);
        yield return new KeyValuePair<string, double?>("Cohort8", Cohort8);
        yield return new KeyValuePair<string, double?>("Cohort9", Cohort9);
        yield return new KeyValuePair<string, double?>("Cohort10", Cohort10);
        yield return new KeyValuePair<string, double?>("Cohort11", Cohort11);
        yield return new KeyValuePair<string, double?>("Cohort12", Cohort12);
        yield return new KeyValuePair<string, double?>("Cohort13", Cohort13);
        yield return new KeyValuePair<string, double?>("Cohort14", Cohort14);
        yield return new KeyValuePair<string, double?>("Cohort15", Cohort15);
        yield return new KeyValuePair<string, double?>("Cohort16", Cohort16);
        yield return new KeyValuePair<string, double?>("Cohort17", Cohort17);
        yield return new KeyValuePair<string, double?>("Cohort18", Cohort18);
        yield return new KeyValuePair<string, double?>("Cohort19", Cohort19);
        yield return new KeyValuePair<string, double?>("Cohort20", Cohort20);
        yield return new KeyValuePair<string, double?>("Cohort21", Cohort21);
        yield return new KeyValuePair<string, double?>("Cohort22", Cohort22);
        yield return new KeyValuePair<string, double?>("Cohort23", Cohort23);
        yield return new KeyValuePair<string, double?>("Cohort24", Cohort24);
        yield return new KeyValuePair<string, double?>("Cohort25", Cohort25);
        yield return new KeyValuePair<string, double?>("Cohort26", Cohort26);
        yield return new KeyValuePair<string, double?>("Cohort27", Cohort27);
        yield return new KeyValuePair<string, double?>("Cohort28", Cohort28);
        yield return new KeyValuePair<string, double?>("Cohort29", Cohort29);
        yield return new KeyValuePair<string, double?>("Cohort30", Cohort30);
        yield return new KeyValuePair<string, double?>("Cohort31", Cohort31);
        yield return new KeyValuePair<string, double?>("Cohort32", Cohort32);
        yield return new KeyValuePair<string, double?>("Cohort33", Cohort33);
        yield return new KeyValuePair<string, double?>("Cohort34", Cohort34);
        yield return new KeyValuePair<string, double?>("Cohort35", Cohort35);
        yield return new KeyValuePair<string, double?>("Cohort36", Cohort36);
        yield return new KeyValuePair<string, double?>("Cohort37", Cohort37);
        yield return new KeyValuePair<string, double?>("Cohort38", Cohort38);
        yield return new KeyValuePair<string, double?>("Cohort39", Cohort39);
        yield return new KeyValuePair<string, double?>("Cohort40", Cohort40);
        // Last entry of the sequence. A Cohort42 property would not appear in Cohorts unless a
        // matching yield is added after this line.
        yield return new KeyValuePair<string, double?>("Cohort41", Cohort41);
    }
}
