/*
 * Entity mapping each row of the GlobalParametersPolityRegions table, one per SwingStateRegion,
 * with three nullable float columns that may hold no value.
 */
namespace IFs.Data;

using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

[Table("GlobalParametersPolityRegions")]
public class GlobalParametersPolityRegions
{
    /// <summary>
    /// Callers must assign this key themselves, because the database generates none.
    /// </summary>
    [Key]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    [Column("SwingStateRegion")]
    public int SwingStateRegion { get; set; }

    [Column("GlobalAverage")]
    public float? GlobalAverage { get; set; }

    [Column("SwingState")]
    public float? SwingState { get; set; }

    [Column("RegionalAverage")]
    public float? RegionalAverage { get; set; }
}
