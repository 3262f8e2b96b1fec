/*
 * Maps each row of the Currency table to an object keyed by country, holding its code, name,
 * symbol, an optional float value and a flag.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    [Table("Currency")]
    public class Currency
    {
        /// <summary>
        /// The database never generates Country, so callers must set it before adding a row.
        /// </summary>
        [Key, Column("Country"), DatabaseGenerated(DatabaseGeneratedOption.None)]
        public string Country { get; set; }

        [Column("FIPS_CODE")]
        public string FIPS_CODE { get; set; }

        [Column("Currency Name")]
        public string CurrencyName { get; set; }

        [Column("Symbol")]
        public string Symbol { get; set; }

        [Column("Currency Value")]
        public float? CurrencyValue { get; set; }

        [Column("Currency Flag")]
        public bool CurrencyFlag { get; set; }
    }
}
