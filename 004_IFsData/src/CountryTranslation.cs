/*
 * Maps rows of the Country Translation table, keyed by a caller-supplied Country string. Its table
 * name and several column names contain spaces, so Table and Column give the stored names.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    [Table("Country Translation")]
    public class CountryTranslation
    {
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string Country { get; set; }

        /// <summary>
        /// Every column except the key is a nullable string, so a row may carry only some of the
        /// code systems.
        /// </summary>
        [Column("FIPS_CODE")]
        public string? FIPS_CODE { get; set; }

        [Column("GTAP Country Codes")]
        public string? GTAPCountryCodes { get; set; }

        [Column("COW Codes")]
        public string? COWCodes { get; set; }

        [Column("COW Numbers")]
        public string? COWNumbers { get; set; }

        [Column("ESRI Countries")]
        public string? ESRICountries { get; set; }

        [Column("IFs Countries Forecast")]
        public string? IFsCountriesForecast { get; set; }


    }

}
