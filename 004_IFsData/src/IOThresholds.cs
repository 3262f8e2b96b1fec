/*
 * Maps two tables, IOThresholds and IOThresholdsHist, to one shape through an abstract base whose
 * only column, Threshold, is an integer key the caller supplies.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    public abstract class IOThrhld : IIOThrhld
    {
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Threshold")]
        public int    Threshold  { get; set; }
    }

    [Table("IOThresholds")]
    public class IOThresholds : IOThrhld
    {
    }

    [Table("IOThresholdsHist")]
    public class IOThresholdsHist : IOThrhld
    {
    }
}
