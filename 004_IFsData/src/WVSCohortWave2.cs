/*
 * Maps WVSCohortWave2 rows keyed by country name, each with a FIPS_CODE string, six nullable float
 * cohort values (MPRCo1 to MPRCo6) and a nullable MPRTotal. Any of these cells may be empty and
 * read as null.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    [Table("WVSCohortWave2")]
    public class WVSCohortWave2
    {
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string Country { get; set; }

        [Column("FIPS_CODE")]
        public string FIPS_CODE { get; set; }

        [Column("MPRCo1")]
        public float? MPRCo1 { get; set; }

        [Column("MPRCo2")]
        public float? MPRCo2 { get; set; }

        [Column("MPRCo3")]
        public float? MPRCo3 { get; set; }

        [Column("MPRCo4")]
        public float? MPRCo4 { get; set; }

        [Column("MPRCo5")]
        public float? MPRCo5 { get; set; }

        [Column("MPRCo6")]
        public float? MPRCo6 { get; set; }

        /// <summary>
        /// MPRTotal is read as stored; nothing in this class derives it from or checks it against
        /// the six cohort values.
        /// </summary>
        [Column("MPRTotal")]
        public float? MPRTotal { get; set; }
    }
}
