/*
 * Maps each row of the TariffRatePerSectorCountry table to one object per country, holding an
 * optional float tariff value for each of six sectors.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    [Table("TariffRatePerSectorCountry")]
    public class TariffRatePerSectorCountry
    {
        /// <summary>
        /// Country is the only key and is not generated, so each country appears at most once and
        /// must be set before saving.
        /// </summary>
        [Key, Column("Country"), DatabaseGenerated(DatabaseGeneratedOption.None)]
        public string Country { get; set; }

        [Column("Agriculture")]
        public float? Agriculture { get; set; }

        [Column("Energy")]
        public float? Energy { get; set; }

        [Column("Materials")]
        public float? Materials { get; set; }

        [Column("Manufactures")]
        public float? Manufactures { get; set; }

        [Column("Services")]
        public float? Services { get; set; }

        [Column("ICT")]
        public float? ICT { get; set; }
    }
}
