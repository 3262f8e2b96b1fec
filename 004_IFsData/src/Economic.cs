using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    /// <summary>
    /// The Economic table lists for each country:
    /// The logarithmic and difference three-year moving average of each countryís per capita 
    ///    GDP real growth rate (GDPGRBal) 
    /// and the logarithmic and difference three-year moving average of each countryís GDP 
    /// real growth (IGDPR).
    /// </summary>
    /// <remarks>
    /// Both GDPGRBal and IGDPR are annual, Table Economic countains one record per 182 countries/regions.
    /// </remarks>
    [Table("Economic")]
    public class Economic
    {
        /// <summary>
        /// Country is the key and is set by the caller; one row per country.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string Country { get; set; }

        [Column("FIPS_CODE")]
        public string? FIPS_CODE { get; set; }

        /// <summary>
        /// float here holds about seven significant digits, less precision than the double columns
        /// in other tables.
        /// </summary>
        [Column("GDPGRBal")]
        public float? GDPGRBal { get; set; }

        [Column("IGDPR")]
        public float? IGDPR { get; set; }


	}


    /// <summary>
    /// The Swing States table holds, for each country, one value per swing state.
    /// </summary>
    [Table("SwingStates")]
    public class SwingStates
    {
        /// <summary>
        /// Country is the key and is set by the caller, so a country appears at most once in this
        /// table.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string Country { get; set; }

        [Column("FIPS_CODE")]
        public string? FIPS_CODE { get; set; }


        /// <summary>
        /// Each swing-state column belongs to the row's country and may be null; adding a swing
        /// state needs a new column here as well as in the table.
        /// </summary>
        [Column("Brazil")]
        public float? Brazil { get; set; }


        [Column("Indonesia")]
        public float? Indonesia { get; set; }


        [Column("Mexico")]
        public float? Mexico { get; set; }


        [Column("Nigeria")]
        public float? Nigeria { get; set; }


        [Column("Pakistan")]
        public float? Pakistan { get; set; }


        [Column("Russia")]
        public float? Russia { get; set; }


        [Column("SouthAfrica")]
        public float? SouthAfrica { get; set; }


        [Column("Turkey")]
        public float? Turkey { get; set; }


        [Column("Ukraine")]
        public float? Ukraine { get; set; }
    }
}
