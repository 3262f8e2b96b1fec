/*
 * Maps database tables onto C# classes using data-annotation attributes that set table names,
 * column names and key handling. PopCohortGlobal and IncConSav each read one fixed-layout table.
 * Twelve relative-risk classes share one abstract base that holds every column, and each subclass
 * only names its own table, so choosing a class chooses the table. The six mortality-factor
 * classes build on MortFactors in the same way, and four of them add a Group column.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    /* Macro Models */
    [Table("PopCohortGlobal")]
    public class PopCohortGlobal
    {
        /// <summary>
        /// The key is a string that the database does not generate, so each inserted row must carry
        /// its own distinct Variable value.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Variable")]
        public string Variable { get; set; }

        /// <summary>
        /// Cohort0 through Cohort41 make 42 nullable columns, and an empty cell reads as null.
        /// Reaching a cohort by number means going through its property name, for example 5 goes to
        /// Cohort5.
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

        /// <summary>
        /// Adding a cohort needs both a new property and a matching column in the table.
        /// </summary>
        [Column("Cohort41")]
        public double? Cohort41 { get; set; }

    }

    /// <summary>
    /// Has one row per age category, with income, consumption and savings columns in two sets,
    /// suffixed MDC and LDC.
    /// </summary>
    [Table("IncConSav")]
    public class IncConSav
    {
        /// <summary>
        /// The key is an application-assigned double, so looking up a row compares exact
        /// floating-point values, such as 3.0.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Age Category")]
        public double AgeC { get; set; }

        [Column("Ages")]
        public string Ages { get; set; }

        /// <summary>
        /// These columns are non-nullable doubles, unlike the Cohort columns, so a row with an
        /// empty cell here cannot fill the property.
        /// </summary>
        [Column("Income MDCs")]
        public double IncomeMDC { get; set; }

        /// <summary>
        /// The column text contains two spaces between the words. The attribute must match the
        /// database name character for character, so collapsing it to one space would point at a
        /// different column.
        /// </summary>
        [Column("Consumption  MDCs")]
        public double ConsumptionMDC { get; set; }

        [Column("Savings  MDCs")]
        public double SavingsMDC { get; set; }

        [Column("Income LDCs")]
        public double IncomeLDC { get; set; }

        [Column("Consumption  LDCs")]
        public double ConsumptionLDC { get; set; }

        [Column("Savings  LDCs")]
        public double SavingsLDC { get; set; }
    }


    /*Health Proximate Driver Models */

    public abstract class ProxDrivRRs : IProxDrivRRs
    {
        /// <summary>
        /// Id is generated by the database (Identity), so a new entity is saved without setting it
        /// and the value is read back afterwards.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.Identity)]
        [Column("Id")]
        public int Id { get; set; }
        /// <summary>
        /// Properties without a Column attribute map to columns of the same name.
        /// </summary>
        public string ProxDriver { get; set; }
        public string DiseaseType { get; set; }
        public string Age { get; set; }
        public string Gender { get; set; }
        public short DistributionIdx { get; set; }
        /// <summary>
        /// RRValue, RRMin and RRMax are each nullable on their own. Nothing here requires RRMin
        /// &lt;= RRValue &lt;= RRMax.
        /// </summary>
        public double? RRValue { get; set; }
        public double? RRMin { get; set; }
        public double? RRMax { get; set; }
        public string Comments { get; set; }
    }

    /// <summary>
    /// Each subclass adds no members, so all twelve tables are read with the same row shape.
    /// </summary>
    [Table("HealthProxDrivRRs")]
    public class HealthProxDrivRRs : ProxDrivRRs
    {

    }

    [Table("HealthProxDrivRRs-Black")]
    public class HealthProxDrivRRsBlack : ProxDrivRRs
    {

    }

    [Table("HealthProxDrivRRs-HH")]
    public class HealthProxDrivRRsHH : ProxDrivRRs
    {

    }

    [Table("HealthProxDrivRRs-HL")]
    public class HealthProxDrivRRsHL : ProxDrivRRs
    {

    }

    [Table("HealthProxDrivRRs-HM")]
    public class HealthProxDrivRRsHM : ProxDrivRRs
    {

    }

    [Table("HealthProxDrivRRs-LH")]
    public class HealthProxDrivRRsLH : ProxDrivRRs
    {

    }

    [Table("HealthProxDrivRRs-LL")]
    public class HealthProxDrivRRsLL : ProxDrivRRs
    {

    }

    [Table("HealthProxDrivRRs-ML")]
    public class HealthProxDrivRRsML : ProxDrivRRs
    {

    }

    /// <summary>
    /// The table names contain hyphens that the class names leave out. The Table attribute holds
    /// the exact name.
    /// </summary>
    [Table("HealthProxDrivRRs-Olofin")]
    public class HealthProxDrivRRsOlofin : ProxDrivRRs
    {

    }

    [Table("HealthProxDrivRRs-Olofin-High")]
    public class HealthProxDrivRRsOlofinHigh : ProxDrivRRs
    {

    }

    [Table("HealthProxDrivRRs-Olofin-Low")]
    public class HealthProxDrivRRsOlofinLow : ProxDrivRRs
    {

    }

    [Table("HealthProxDrivRRs-Olofin-W4A")]
    public class HealthProxDrivRRsOlofinW4A : ProxDrivRRs
    {

    }


    //---------------------------------------
    //--------Mortality Factors--------------
    //---------------------------------------
    [Table("HealthMortFactorCommDisMale")]
    public class HealthMortFactorCommDisMale : MortFactors
    {
    }

    /// <summary>
    /// The male and female classes map separate tables, and this pair adds nothing beyond
    /// MortFactors.
    /// </summary>
    [Table("HealthMortFactorCommDisFemale")]
    public class HealthMortFactorCommDisFemale : MortFactors
    {
    }

    [Table("HealthMortFactorNonCommDisMale")]
    public class HealthMortFactorNonCommDisMale : MortFactors
    {
        /// <summary>
        /// Only the non-communicable-disease and injury classes declare Group. Code that handles
        /// all six classes through MortFactors cannot reach it. It is a non-nullable int, so each
        /// row needs a value.
        /// </summary>
        public int Group {get; set;}
    }

    [Table("HealthMortFactorNonCommDisFemale")]
    public class HealthMortFactorNonCommDisFemale : MortFactors
    {
        public int Group {get; set;}
    }

    [Table("HealthMortFactorInjuryMale")]
    public class HealthMortFactorInjuryMale : MortFactors
    {
        public int Group {get; set;}
    }

    [Table("HealthMortFactorInjuryFemale")]
    public class HealthMortFactorInjuryFemale : MortFactors
    {
        public int Group {get; set;}
    }
}
