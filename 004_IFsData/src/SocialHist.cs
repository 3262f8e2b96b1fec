/*
 * Maps SocialHist rows, keyed by country name, each carrying a FIPS_CODE string and a nullable
 * integer CultReg that is null when the cell is empty.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    [Table("SocialHist")]
    public class SocialHist
    {
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string Country { get; set; }

        [Column("FIPS_CODE")]
        public string FIPS_CODE { get; set; }

        [Column("CultReg")]
        public int? CultReg { get; set; }
    }
}
