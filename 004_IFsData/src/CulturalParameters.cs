/*
 * Maps each row of the CulturalParameters table to an object keyed by its parameter name, with one
 * nullable float for each of the eleven region columns. The key value comes from the data itself,
 * not from the database, and an empty region cell reads as null rather than zero.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    [Table("CulturalParameters")]
    public class CulturalParameters
    {
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("ParameterName")]
        public string ParameterName { get; set; }

        [Column("Region1")]
        public float? Region1 { get; set; }

        [Column("Region2")]
        public float? Region2 { get; set; }

        [Column("Region3")]
        public float? Region3 { get; set; }

        [Column("Region4")]
        public float? Region4 { get; set; }

        [Column("Region5")]
        public float? Region5 { get; set; }

        [Column("Region6")]
        public float? Region6 { get; set; }

        [Column("Region7")]
        public float? Region7 { get; set; }

        [Column("Region8")]
        public float? Region8 { get; set; }

        [Column("Region9")]
        public float? Region9 { get; set; }

        [Column("Region10")]
        public float? Region10 { get; set; }

        [Column("Region11")]
        public float? Region11 { get; set; }
    }
}
