/*
 * Maps a stunting table to a row type keyed by year, cohort and region codes, with nullable male
 * and female values, and declares four dimension tables that take all their columns from
 * BasecaseDimension.
 */
using System;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    [Table("StuntingByAge")]
    public class StuntingByAge
    {
        /// <summary>
        /// The value is stored as the caller sets it; the database does not generate it.
        /// </summary>
        [ForeignKey("TimeBucket")]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        public Int16 Years { get; set; }
        [ForeignKey("CohortBucket")]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        public Int16 NCohorts { get; set; }
        [ForeignKey("RegionBucket")]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        public Int16 Region { get; set; }
        /// <summary>
        /// Nullable, so a row can hold one sex's value without the other.
        /// </summary>
        [Column("StuntingMales")]
        public float? StuntingMales { get; set; }
        [Column("StuntingFemales")]
        public float? StuntingFemales { get; set; }
    }

    [Table("dim_time")]
    public class TimeBucket : BasecaseDimension
    {
    }

    [Table("dim_region")]
    public class RegionBucket : BasecaseDimension
    {
    }

    [Table("dim_cohort")]
    public class CohortBucket : BasecaseDimension
    {
    }

    [Table("dim_gender")]
    public class GenderBucket : BasecaseDimension
    {
    }
}
