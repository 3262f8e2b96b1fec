/*
 * Maps one nullable fertility value per time, region and cohort id to the snake_case fer_base_case
 * table.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

/// <summary>
/// The Table attribute pins the table name, so renaming the class leaves the mapping unchanged.
/// </summary>
[Table("fer_base_case")]
public class FerBasecase
{
    [ForeignKey(nameof(GridDimension.TimeBucket))]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    public short TimeId { get; set; }
    
    [ForeignKey(nameof(GridDimension.RegionBucket))]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    public short RegionId { get; set; }
    
    [ForeignKey(nameof(GridDimension.CohortBucket))]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    public short CohortId { get; set; }
    
    [Column("Fertility")]
    public float? Fertility { get; set; }
}
