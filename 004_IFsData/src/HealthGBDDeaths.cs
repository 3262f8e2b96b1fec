/*
 * Maps the HealthGBDDeaths table: one row per Code, with a nullable double for each age band plus
 * Total, an integer Gender and a GroupName. Column names such as "0-4" and "80+" are not valid C#
 * identifiers, so each is bound to an F-prefixed property through its Column attribute.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    [Table("HealthGBDDeaths")]
    public class HealthGBDDeaths
    {
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Code")]
        public string Code { get; set; }

        /// <summary>
        /// The age-band setters are internal, so only code in this assembly can assign them, while
        /// Total, Gender and GroupName stay publicly settable.
        /// </summary>
        [Column("0-4")]
        public double? F0_4 { get; internal set; }

        [Column("5-14")]
        public double? F5_14 { get; internal set; }

        [Column("15-29")]
        public double? F15_29 { get; internal set; }

        [Column("30-44")]
        public double? F30_44 { get; internal set; }

        [Column("45-59")]
        public double? F45_59 { get; internal set; }

        [Column("60-69")]
        public double? F60_69 { get; internal set; }

        [Column("70-79")]
        public double? F70_79 { get; internal set; }

        [Column("80+")]
        public double? F80P { get; internal set; }

        [Column("Total")]
        public double? Total { get; set; }

        [Column("Gender")]
        public int Gender { get; set; }

        [Column("GroupName")]
        public string GroupName { get; set; }
    }
}
