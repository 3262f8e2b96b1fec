/*
 * Maps IOEngelAlphaCoefs rows, keyed by coefficient name, each with a nullable float per economic
 * sector column. The column names contain spaces, so the properties drop them; for example, "AG
 * Sector" binds to AGSector.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    [Table("IOEngelAlphaCoefs")]
    public class IOEngelAlphaCoefs
    {
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Coefficient")]
        public string Coefficient { get; set; }

        [Column("AG Sector")]
        public float? AGSector { get; set; }

        [Column("RM Sector")]
        public float? RMSector { get; set; }

        [Column("PE Sector")]
        public float? PESector { get; set; }

        [Column("MN Sector")]
        public float? MNSector { get; set; }

        [Column("SR Sector")]
        public float? SRSector { get; set; }

        [Column("IC Sector")]
        public float? ICSector { get; set; }
    }
}
