/*
 * Maps the HealthGBDYLD table with the same age-band columns, Total, Gender and GroupName as
 * HealthGBDDeaths. Here three properties carry [Key], so a row is identified by Code together with
 * Gender and GroupName. Only code in this assembly can set the age-band values.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    [Table("HealthGBDYLD")]
    public class HealthGBDYLD
    {
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Code")]
        public string Code { get; set; }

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

        /// <summary>
        /// Gender and GroupName are marked as key parts here, so the same Code may occur once per
        /// Gender and GroupName pair.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Gender")]
        public int Gender { get; set; }

        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("GroupName")]
        public string GroupName { get; set; }
    }
}
