/*
 * Maps country-level database tables to entity classes through attribute-based object-relational
 * mapping. Two abstract bases each describe a row for one country. FertCohortCountry holds
 * nullable columns Cohort3 to Cohort41. EduCohortCountry reads columns AgeGroup4 to AgeGroup21
 * through properties Cohort4 to Cohort21. Each base offers a computed Cohorts dictionary that
 * walks a fixed list of its columns in order and keeps only the non-null values; the empty
 * subclasses add nothing but a [Table] name, so one row shape is reused across several tables, and
 * the last class, AnnualGrowthRates, stands alone with four key columns and one float value.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;

namespace IFs.Data
{
    /// <summary>
    /// Shared row shape for tables keyed by country, with one nullable double per cohort column,
    /// Cohort3 through Cohort41 (39 columns). It is abstract, so it is only mapped through the
    /// subclasses that name a table.
    /// </summary>
    public abstract class FertCohortCountry
    {
        /// <summary>
        /// CountryName is the single key, so a table built on this shape holds at most one row per
        /// country string. DatabaseGeneratedOption.None means the caller writes the value and the
        /// database never generates it.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string? CountryName { get; set; }

        /// <summary>
        /// Stored beside the key but not part of it, so two rows cannot share a country name even
        /// if their codes differ.
        /// </summary>
        [Column("FIPS_CODE")]
        public string? FipsCode { get; set; }

        /// <summary>
        /// Nullable because a cohort cell may be empty; a null here is dropped from Cohorts rather
        /// than read as zero. For every cohort in this class the property name matches the column
        /// name, so the dictionary keys equal the column names.
        /// </summary>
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
        /// Not mapped, so the mapper ignores it. Each read rebuilds a fresh dictionary from
        /// allCohorts, filters out nulls, then casts the rest to double; the cast never meets a
        /// null because of the filter. For example, Cohort3 = 0.5, Cohort4 = null, Cohort5 = 1.2
        /// with the rest null yields {"Cohort3": 0.5, "Cohort5": 1.2}, and all null yields an empty
        /// dictionary. Repeated reads repeat the whole walk, so a caller in a loop may want to keep
        /// the result.
        /// </summary>
        [NotMapped]
        public IReadOnlyDictionary<string, double> Cohorts => allCohorts().Where(kv => kv.Value != null).ToDictionary(kv => kv.Key, kv => (double)kv.Value!);

        /// <summary>
        /// Lazily yields one pair per cohort column, from Cohort3 to Cohort41, and nameof keeps
        /// each key tied to its property name if the property is renamed. A cohort property added
        /// to the class shows up in Cohorts only if a matching yield line is added here.
        /// </summary>
        private IEnumerable<KeyValuePair<string, double?>> allCohorts()
        {
            yield return new KeyValuePair<string, double?>(nameof(Cohort3), Cohort3);
            yield return new KeyValuePair<string, double?>(nameof(Cohort4), Cohort4);
            yield return new KeyValuePair<string, double?>(nameof(Cohort5), Cohort5);
            yield return new KeyValuePair<string, double?>(nameof(Cohort6), Cohort6);
            yield return new KeyValuePair<string, double?>(nameof(Cohort7), Cohort7);
            yield return new KeyValuePair<string, double?>(nameof(Cohort8), Cohort8);
            yield return new KeyValuePair<string, double?>(nameof(Cohort9), Cohort9);
            yield return new KeyValuePair<string, double?>(nameof(Cohort10), Cohort10);
            yield return new KeyValuePair<string, double?>(nameof(Cohort11), Cohort11);
            yield return new KeyValuePair<string, double?>(nameof(Cohort12), Cohort12);
            yield return new KeyValuePair<string, double?>(nameof(Cohort13), Cohort13);
            yield return new KeyValuePair<string, double?>(nameof(Cohort14), Cohort14);
            yield return new KeyValuePair<string, double?>(nameof(Cohort15), Cohort15);
            yield return new KeyValuePair<string, double?>(nameof(Cohort16), Cohort16);
            yield return new KeyValuePair<string, double?>(nameof(Cohort17), Cohort17);
            yield return new KeyValuePair<string, double?>(nameof(Cohort18), Cohort18);
            yield return new KeyValuePair<string, double?>(nameof(Cohort19), Cohort19);
            yield return new KeyValuePair<string, double?>(nameof(Cohort20), Cohort20);
            yield return new KeyValuePair<string, double?>(nameof(Cohort21), Cohort21);
            yield return new KeyValuePair<string, double?>(nameof(Cohort22), Cohort22);
            yield return new KeyValuePair<string, double?>(nameof(Cohort23), Cohort23);
            yield return new KeyValuePair<string, double?>(nameof(Cohort24), Cohort24);
            yield return new KeyValuePair<string, double?>(nameof(Cohort25), Cohort25);
            yield return new KeyValuePair<string, double?>(nameof(Cohort26), Cohort26);
            yield return new KeyValuePair<string, double?>(nameof(Cohort27), Cohort27);
            yield return new KeyValuePair<string, double?>(nameof(Cohort28), Cohort28);
            yield return new KeyValuePair<string, double?>(nameof(Cohort29), Cohort29);
            yield return new KeyValuePair<string, double?>(nameof(Cohort30), Cohort30);
            yield return new KeyValuePair<string, double?>(nameof(Cohort31), Cohort31);
            yield return new KeyValuePair<string, double?>(nameof(Cohort32), Cohort32);
            yield return new KeyValuePair<string, double?>(nameof(Cohort33), Cohort33);
            yield return new KeyValuePair<string, double?>(nameof(Cohort34), Cohort34);
            yield return new KeyValuePair<string, double?>(nameof(Cohort35), Cohort35);
            yield return new KeyValuePair<string, double?>(nameof(Cohort36), Cohort36);
            yield return new KeyValuePair<string, double?>(nameof(Cohort37), Cohort37);
            yield return new KeyValuePair<string, double?>(nameof(Cohort38), Cohort38);
            yield return new KeyValuePair<string, double?>(nameof(Cohort39), Cohort39);
            yield return new KeyValuePair<string, double?>(nameof(Cohort40), Cohort40);
            yield return new KeyValuePair<string, double?>(nameof(Cohort41), Cohort41);
        }
    }

    /// <summary>
    /// The same country-keyed shape for education attainment tables, holding columns AgeGroup4
    /// through AgeGroup21 (18 columns) behind properties named Cohort4 through Cohort21.
    /// </summary>
    public abstract class EduCohortCountry
    {
        /// <summary>
        /// As in FertCohortCountry, the country name is the only key and is supplied by the caller,
        /// not generated.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string? CountryName { get; set; }

        [Column("FIPS_CODE")]
        public string? FipsCode { get; set; }

        /// <summary>
        /// Property name and column name differ here: Cohort4 reads the AgeGroup4 column. Code that
        /// derives column names from property names will not match this class.
        /// </summary>
        [Column("AgeGroup4")]
        public double? Cohort4 { get; set; }

        [Column("AgeGroup5")]
        public double? Cohort5 { get; set; }

        [Column("AgeGroup6")]
        public double? Cohort6 { get; set; }

        [Column("AgeGroup7")]
        public double? Cohort7 { get; set; }

        [Column("AgeGroup8")]
        public double? Cohort8 { get; set; }

        [Column("AgeGroup9")]
        public double? Cohort9 { get; set; }

        [Column("AgeGroup10")]
        public double? Cohort10 { get; set; }

        [Column("AgeGroup11")]
        public double? Cohort11 { get; set; }

        [Column("AgeGroup12")]
        public double? Cohort12 { get; set; }

        [Column("AgeGroup13")]
        public double? Cohort13 { get; set; }

        [Column("AgeGroup14")]
        public double? Cohort14 { get; set; }

        [Column("AgeGroup15")]
        public double? Cohort15 { get; set; }

        [Column("AgeGroup16")]
        public double? Cohort16 { get; set; }

        [Column("AgeGroup17")]
        public double? Cohort17 { get; set; }

        [Column("AgeGroup18")]
        public double? Cohort18 { get; set; }

        [Column("AgeGroup19")]
        public double? Cohort19 { get; set; }

        [Column("AgeGroup20")]
        public double? Cohort20 { get; set; }

        [Column("AgeGroup21")]
        public double? Cohort21 { get; set; }

        /// <summary>
        /// Works like the FertCohortCountry version, but its keys are column names such as
        /// "AgeGroup4", not property names. With Cohort4 = 2.0 and all others null, the result is
        /// {"AgeGroup4": 2.0}.
        /// </summary>
        [NotMapped]
        public IReadOnlyDictionary<string, double> Cohorts => allCohorts().Where(kv => kv.Value != null).ToDictionary(kv => kv.Key, kv => (double)kv.Value!);

        /// <summary>
        /// Keys are string literals rather than nameof. Renaming a column in its [Column] attribute
        /// therefore needs the matching literal changed too, or the dictionary key and the column
        /// name drift apart.
        /// </summary>
        private IEnumerable<KeyValuePair<string, double?>> allCohorts()
        {
            yield return new KeyValuePair<string, double?>("AgeGroup4", Cohort4);
            yield return new KeyValuePair<string, double?>("AgeGroup5", Cohort5);
            yield return new KeyValuePair<string, double?>("AgeGroup6", Cohort6);
            yield return new KeyValuePair<string, double?>("AgeGroup7", Cohort7);
            yield return new KeyValuePair<string, double?>("AgeGroup8", Cohort8);
            yield return new KeyValuePair<string, double?>("AgeGroup9", Cohort9);
            yield return new KeyValuePair<string, double?>("AgeGroup10", Cohort10);
            yield return new KeyValuePair<string, double?>("AgeGroup11", Cohort11);
            yield return new KeyValuePair<string, double?>("AgeGroup12", Cohort12);
            yield return new KeyValuePair<string, double?>("AgeGroup13", Cohort13);
            yield return new KeyValuePair<string, double?>("AgeGroup14", Cohort14);
            yield return new KeyValuePair<string, double?>("AgeGroup15", Cohort15);
            yield return new KeyValuePair<string, double?>("AgeGroup16", Cohort16);
            yield return new KeyValuePair<string, double?>("AgeGroup17", Cohort17);
            yield return new KeyValuePair<string, double?>("AgeGroup18", Cohort18);
            yield return new KeyValuePair<string, double?>("AgeGroup19", Cohort19);
            yield return new KeyValuePair<string, double?>("AgeGroup20", Cohort20);
            yield return new KeyValuePair<string, double?>("AgeGroup21", Cohort21);
        }
    }

    /// <summary>
    /// Each empty subclass binds an inherited row shape to the table named in its [Table]
    /// attribute. The classes differ only in that name, so they map to separate tables with the
    /// same columns. These four use the CohortCountry base.
    /// </summary>
    [Table("PopAgeCohortCountryMale")]
    public class PopAgeCohortCountryMale : CohortCountry
    { }

    [Table("PopAgeCohortCountryMaleHist")]
    public class PopAgeCohortCountryMaleHist : CohortCountry
    { }

    [Table("PopAgeCohortCountryFemale")]
    public class PopAgeCohortCountryFemale : CohortCountry
    { }

    [Table("PopAgeCohortCountryFemaleHist")]
    public class PopAgeCohortCountryFemaleHist : CohortCountry
    { }



    /// <summary>
    /// Same pattern over the AgeSingleCountry base: one class per sex, each with a Hist variant.
    /// </summary>
    [Table("PopAgeSingleCountryMale")]
    public class PopAgeSingleCountryMale : AgeSingleCountry
    { }

    [Table("PopAgeSingleCountryMaleHist")]
    public class PopAgeSingleCountryMaleHist : AgeSingleCountry
    { }

    [Table("PopAgeSingleCountryFemale")]
    public class PopAgeSingleCountryFemale : AgeSingleCountry
    { }

    [Table("PopAgeSingleCountryFemaleHist")]
    public class PopAgeSingleCountryFemaleHist : AgeSingleCountry
    { }



    /// <summary>
    /// Fertility tables use FertCohortCountry, so their rows expose Cohort3 through Cohort41 and
    /// the Cohorts dictionary keyed by property name.
    /// </summary>
    [Table("PopFertilityCohortCountryFemale")]
    public class PopFertilityCohortCountryFemale : FertCohortCountry
    { }

    [Table("PopFertilityCohortCountryFemaleHist")]
    public class PopFertilityCohortCountryFemaleHist : FertCohortCountry
    { }



    /// <summary>
    /// The base chosen for each mortality class sets which cohort columns the mapper reads from its
    /// table. The two non-Hist classes use CohortCountry, and the two Hist classes use
    /// FertCohortCountry with Cohort3 to Cohort41.
    /// </summary>
    [Table("PopMortalityCohortCountryMale")]
    public class PopMortalityCohortCountryMale : CohortCountry
    { }

    [Table("PopMortalityCohortCountryMaleHist")]
    public class PopMortalityCohortCountryMaleHist : FertCohortCountry
    { }

    [Table("PopMortalityCohortCountryFemale")]
    public class PopMortalityCohortCountryFemale : CohortCountry
    { }

    [Table("PopMortalityCohortCountryFemaleHist")]
    public class PopMortalityCohortCountryFemaleHist : FertCohortCountry
    { }



    /// <summary>
    /// Health tables, one class per category and sex as named in each [Table] attribute, all on the
    /// CohortCountry base.
    /// </summary>
    [Table("HealthYLDComMatPerCohortCountryMale")]
    public class HealthYLDComMatPerCohortCountryMale : CohortCountry
    { }

    [Table("HealthYLDComMatPerCohortCountryFemale")]
    public class HealthYLDComMatPerCohortCountryFemale : CohortCountry
    { }

    [Table("HealthYLDNonComDisCohortCountryMale")]
    public class HealthYLDNonComDisCohortCountryMale : CohortCountry
    { }

    [Table("HealthYLDNonComDisCohortCountryFemale")]
    public class HealthYLDNonComDisCohortCountryFemale : CohortCountry
    { }

    [Table("HealthYLDInjuriesCohortCountryMale")]
    public class HealthYLDInjuriesCohortCountryMale : CohortCountry
    { }

    [Table("HealthYLDInjuriesCohortCountryFemale")]
    public class HealthYLDInjuriesCohortCountryFemale : CohortCountry
    { }


    // Education
    [Table("EducAttainNoEducMaleCountry")]
    public class EducAttainNoEducMaleCountry : EduCohortCountry
    { }

    /// <summary>
    /// Education attainment tables come in male, female and total variants for each attainment
    /// level. All use EduCohortCountry, so their Cohorts keys are AgeGroup column names.
    /// </summary>
    [Table("EducAttainNoEducFemaleCountry")]
    public class EducAttainNoEducFemaleCountry : EduCohortCountry
    { }

    [Table("EducAttainNoEducTotalCountry")]
    public class EducAttainNoEducTotalCountry : EduCohortCountry
    { }

    [Table("EducAttainPriIncompleteMaleCountry")]
    public class EducAttainPriIncompleteMaleCountry : EduCohortCountry
    { }

    [Table("EducAttainPriIncompleteFemaleCountry")]
    public class EducAttainPriIncompleteFemaleCountry : EduCohortCountry
    { }

    [Table("EducAttainPriIncompleteTotalCountry")]
    public class EducAttainPriIncompleteTotalCountry : EduCohortCountry
    { }

    [Table("EducAttainPriCompleteMaleCountry")]
    public class EducAttainPriCompleteMaleCountry : EduCohortCountry
    { }

    [Table("EducAttainPriCompleteFemaleCountry")]
    public class EducAttainPriCompleteFemaleCountry : EduCohortCountry
    { }

    [Table("EducAttainPriCompleteTotalCountry")]
    public class EducAttainPriCompleteTotalCountry : EduCohortCountry
    { }

    [Table("EducAttainSecLowerMaleCountry")]
    public class EducAttainSecLowerMaleCountry : EduCohortCountry
    { }

    [Table("EducAttainSecLowerFemaleCountry")]
    public class EducAttainSecLowerFemaleCountry : EduCohortCountry
    { }

    [Table("EducAttainSecLowerTotalCountry")]
    public class EducAttainSecLowerTotalCountry : EduCohortCountry
    { }

    [Table("EducAttainSecUpperMaleCountry")]
    public class EducAttainSecUpperMaleCountry : EduCohortCountry
    { }

    [Table("EducAttainSecUpperFemaleCountry")]
    public class EducAttainSecUpperFemaleCountry : EduCohortCountry
    { }

    [Table("EducAttainSecUpperTotalCountry")]
    public class EducAttainSecUpperTotalCountry : EduCohortCountry
    { }

    [Table("EducAttainTertiaryMaleCountry")]
    public class EducAttainTertiaryMaleCountry : EduCohortCountry
    { }

    [Table("EducAttainTertiaryFemaleCountry")]
    public class EducAttainTertiaryFemaleCountry : EduCohortCountry
    { }

    [Table("EducAttainTertiaryTotalCountry")]
    public class EducAttainTertiaryTotalCountry : EduCohortCountry
    { }

    // AnnualGrowthRates table
    [Table("AnnualGrowthRates")]
    public class AnnualGrowthRates
    {
        /// <summary>
        /// Four string properties carry [Key], so a row is identified by the combination of
        /// VarName, RegName, Dim2 and Dim3. Every part is supplied by the caller, and none is
        /// generated by the database.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("VarName")]
        public string? VarName { get; set; }

        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("RegName")]
        public string? RegName { get; set; }

        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Dim2")]
        public string? Dim2 { get; set; }

        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Dim3")]
        public string? Dim3 { get; set; }

        /// <summary>
        /// A float rather than the double used by the cohort tables, and nullable, so a row may
        /// exist with no rate.
        /// </summary>
        [Column("GrowthRate")]
        public float? GrowthRate { get; set; }
    }
}
