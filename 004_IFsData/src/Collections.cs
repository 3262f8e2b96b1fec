/*
 * Maps database tables to entity classes through data annotations, so each class is the shape of
 * one table row, and Table and Column fix the stored names whatever the property is called. Every
 * key is marked DatabaseGenerated None, so callers must set key values themselves before
 * inserting. Four classes put Key on more than one property and so declare composite keys. The
 * only behaviour is in HealthDetailedDeathsCtry, where Cohorts filters the pairs produced by
 * allCohorts down to the filled cohort columns. No state is shared between the classes.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;

namespace IFs.Data
{
    /// <summary>
    /// Keyed by AIType alone, so the table holds at most one row per AIType string even though it
    /// also has Year and AITypeIdx columns. Value and GrowthRate are nullable, so empty cells load
    /// as null rather than as zero.
    /// </summary>
    [Table("AIInit")]
    public class AIInit
    {
        /// <summary>
        /// With DatabaseGeneratedOption.None the database supplies no value, so an AIType must be
        /// assigned before the row is added.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("AIType")]
        public string AIType { get; set; }

        [Column("AITypeIdx")]
        public int AITypeIdx { get; set; }

        [Column("Year")]
        public int Year { get; set; }

        [Column("Value")]
        public float? Value { get; set; }

        [Column("GrowthRate")]
        public float? GrowthRate { get; set; }
    }


    /// <summary>
    /// Region and Region_Adjacent together form the key, so each ordered pair carries one Distance;
    /// (A, B) and (B, A) are separate rows and neither implies the other.
    /// </summary>
    [Table("Contiguity")]
    public class Contiguity
    {
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Region")]
        public string Region { get; set; }

        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Region_Adjacent")]
        public string Region_Adjacent { get; set; }

        [Column("Distance")]
        public int Distance { get; set; }
    }

    /// <summary>
    /// Same shape as Contiguity: one Magnitude per ordered pair of Region and Region_Dispute, with
    /// both strings supplied by the caller.
    /// </summary>
    [Table("TerritorialDisputes")]
    public class TerritorialDisputes
    {
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Region")]
        public string Region { get; set; }

        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Region_Dispute")]
        public string Region_Dispute { get; set; }

        [Column("Magnitude")]
        public int Magnitude { get; set; }
    }

    /// <summary>
    /// One row per Country string. The seven nullable double columns are repeated in
    /// RegionWasColonyOf, which keys the same columns by an integer RegionId instead of a name.
    /// </summary>
    [Table("CountryWasColonyOf")]
    public class CountryWasColonyOf
    {
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string Country { get; set; }

        /// <summary>
        /// Property names match the lower-case column names exactly. A null means no value is
        /// stored, which differs from a stored 0.
        /// </summary>
        [Column("ukcol")]
        public double? ukcol { get; set; }

        [Column("fracol")]
        public double? fracol { get; set; }

        [Column("gercol")]
        public double? gercol { get; set; }

        [Column("porcol")]
        public double? porcol { get; set; }

        [Column("spacol")]
        public double? spacol { get; set; }

        [Column("netcol")]
        public double? netcol { get; set; }

        [Column("ruscol")]
        public double? ruscol { get; set; }
    }


    [Table("RegionWasColonyOf")]
    public class RegionWasColonyOf
    {
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("RegionId")]
        public int RegionId { get; set; }

        [Column("ukcol")]
        public double? ukcol { get; set; }

        [Column("fracol")]
        public double? fracol { get; set; }

        [Column("gercol")]
        public double? gercol { get; set; }

        [Column("porcol")]
        public double? porcol { get; set; }

        [Column("spacol")]
        public double? spacol { get; set; }

        [Column("netcol")]
        public double? netcol { get; set; }

        [Column("ruscol")]
        public double? ruscol { get; set; }
    }




    /// <summary>
    /// The table is a detailed list of deaths mapped with IFs cohorts.
    /// Note: the list includes Country rows where a region is entered. 
    /// This is to comply with calibration routine, but accessing DB via the Country object will not reveal this, 
    /// only un-nesting of the output.
    /// </summary>
    [Table("HealthDetailedDeathsCtry")]
    public class HealthDetailedDeathsCtry
    {

        /// <summary>
        /// Country, sex and CauseID together form the key. sex and CauseID are doubles, so a lookup
        /// matches only when the stored double is equal exactly.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string Country { get; set; }

        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("sex")]
        public double sex { get; set; }

        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("CauseID")]
        public double CauseID { get; set; }

        /// <summary>
        /// Cause is not part of the key, so one Country, sex and CauseID combination can hold only
        /// one Cause text.
        /// </summary>
        [Column("Cause")]
        public string Cause { get; set; }


        /// <summary>
        /// p1 to p21 are nullable, and Cohorts drops the null ones instead of reporting them as
        /// zero. For example, with p1 = 2.0, p3 = 5.0 and all others null, Cohorts holds "p1" → 2.0
        /// and "p3" → 5.0. With all 21 null it is an empty dictionary, not null. Cohorts builds a
        /// new dictionary on every read, so a caller that reads it repeatedly should keep the
        /// result.
        /// </summary>
        [Column("p1")]
        public double? p1 { get; set; }

        [Column("p2")]
        public double? p2 { get; set; }

        [Column("p3")]
        public double? p3 { get; set; }

        [Column("p4")]
        public double? p4 { get; set; }

        [Column("p5")]
        public double? p5 { get; set; }

        [Column("p6")]
        public double? p6 { get; set; }

        [Column("p7")]
        public double? p7 { get; set; }

        [Column("p8")]
        public double? p8 { get; set; }

        [Column("p9")]
        public double? p9 { get; set; }

        [Column("p10")]
        public double? p10 { get; set; }

        [Column("p11")]
        public double? p11 { get; set; }

        [Column("p12")]
        public double? p12 { get; set; }

        [Column("p13")]
        public double? p13 { get; set; }

        [Column("p14")]
        public double? p14 { get; set; }

        [Column("p15")]
        public double? p15 { get; set; }

        [Column("p16")]
        public double? p16 { get; set; }

        [Column("p17")]
        public double? p17 { get; set; }

        [Column("p18")]
        public double? p18 { get; set; }

        [Column("p19")]
        public double? p19 { get; set; }

        [Column("p20")]
        public double? p20 { get; set; }

        [Column("p21")]
        public double? p21 { get; set; }

        /// <summary>
        /// Return all non-empty cohorts as a dictionary, column name are the keys, ascending.
        /// Key is column name e.g. p1;p2;...;p21
        /// Value is double
        /// </summary>
        [NotMapped]
        public IReadOnlyDictionary<string, double> Cohorts =>
            allCohorts().Where(kv => kv.Value != null).ToDictionary(kv => kv.Key, kv => kv.Value.Value);

        // Function returns a Enumerable of KeyValuePair of all cohorts.
        // Key is column name e.g. p1;p2;...;p21
        // Value is double?
        private IEnumerable<KeyValuePair<string, double?>> allCohorts()
        {
            // allCohorts is an iterator, so each property is read only when the sequence is
            // enumerated, not when the method is called. Cohorts therefore reflects the values at
            // the moment it is read.
            yield return new KeyValuePair<string, double?>("p1", p1);
            yield return new KeyValuePair<string, double?>("p2", p2);
            yield return new KeyValuePair<string, double?>("p3", p3);
            yield return new KeyValuePair<string, double?>("p4", p4);
            yield return new KeyValuePair<string, double?>("p5", p5);
            yield return new KeyValuePair<string, double?>("p6", p6);
            yield return new KeyValuePair<string, double?>("p7", p7);
            yield return new KeyValuePair<string, double?>("p8", p8);
            yield return new KeyValuePair<string, double?>("p9", p9);
            yield return new KeyValuePair<string, double?>("p10", p10);
            yield return new KeyValuePair<string, double?>("p11", p11);
            yield return new KeyValuePair<string, double?>("p12", p12);
            yield return new KeyValuePair<string, double?>("p13", p13);
            yield return new KeyValuePair<string, double?>("p14", p14);
            yield return new KeyValuePair<string, double?>("p15", p15);
            yield return new KeyValuePair<string, double?>("p16", p16);
            yield return new KeyValuePair<string, double?>("p17", p17);
            yield return new KeyValuePair<string, double?>("p18", p18);
            yield return new KeyValuePair<string, double?>("p19", p19);
            yield return new KeyValuePair<string, double?>("p20", p20);
            // Adding a cohort column needs both a property and a matching yield line here. Without
            // the yield line, Cohorts leaves the column out without any error.
            yield return new KeyValuePair<string, double?>("p21", p21);
        }


    }

    /// <summary>
    /// The table is a detailed list of deaths mapped with IFs cohorts by Region
    /// </summary>
    [Table("HealthDetailedDeathsRegs")]
    public class HealthDetailedDeathsRegs
    {

        /// <summary>
        /// RegNum, sex and CauseID form the key. RegName and Cause only describe the row and can
        /// repeat across keys.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("RegNum")]
        public double RegNum { get; set; }

        [Column("RegName")]
        public string RegName { get; set; }

        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("sex")]
        public double sex { get; set; }

        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("CauseID")]
        public double CauseID { get; set; }

        [Column("Cause")]
        public string Cause { get; set; }


        /// <summary>
        /// The R columns have no Cohorts-style helper, so callers read each nullable value by its
        /// property name.
        /// </summary>
        [Column("R0")]
        public double? R0 { get; set; }

        [Column("R1")]
        public double? R1 { get; set; }

        [Column("R3")]
        public double? R3 { get; set; }

        [Column("R4")]
        public double? R4 { get; set; }

        [Column("R5")]
        public double? R5 { get; set; }

        [Column("R6")]
        public double? R6 { get; set; }

        [Column("R7")]
        public double? R7 { get; set; }

        [Column("R8")]
        public double? R8 { get; set; }

        [Column("R9")]
        public double? R9 { get; set; }

        [Column("R10")]
        public double? R10 { get; set; }

        [Column("R11")]
        public double? R11 { get; set; }

        [Column("R12")]
        public double? R12 { get; set; }

        [Column("R13")]
        public double? R13 { get; set; }

        [Column("R14")]
        public double? R14 { get; set; }

        [Column("R15")]
        public double? R15 { get; set; }

        [Column("R16")]
        public double? R16 { get; set; }

        [Column("R17")]
        public double? R17 { get; set; }

        [Column("R18")]
        public double? R18 { get; set; }

        [Column("R19")]
        public double? R19 { get; set; }

        [Column("R20")]
        public double? R20 { get; set; }

        [Column("R21")]
        public double? R21 { get; set; }

    }

    /// <summary>
    /// The table is a list of countries who are classified as ïLowGDPvî by WHO in 2017
    /// </summary>
    [Table("HealthWHOLowGDPModel")]
    public class HealthWHOLowGDPModel
    {

        /// <summary>
        /// A country's presence is shown by a row keyed by its Country string. Code and Code4 are
        /// nullable, so a row can exist with neither set.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string Country { get; set; }

        [Column("Code")]
        public int? Code { get; set; }

        [Column("Code4")]
        public int? Code4 { get; set; }

    }


}
