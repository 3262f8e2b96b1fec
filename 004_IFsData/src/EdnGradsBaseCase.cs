/*
 * Maps a row of the EdnGradsBaseCase table, keyed by time, region and cohort ids, to six nullable
 * graduate figures split by school level and sex.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("EdnGradsBaseCase")]
public class EdnGradsBaseCase
{
    /// <summary>
    /// The database never generates these ids, so all three must be assigned before a row is saved.
    /// </summary>
    [ForeignKey(nameof(GridDimension.TimeBucket))]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    public short TimeId { get; set; }
    
    [ForeignKey(nameof(GridDimension.RegionBucket))]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    public short RegionId { get; set; }
    
    [ForeignKey(nameof(GridDimension.CohortBucket))]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    public short CohortId { get; set; }
    
    [Column("PriGradMales")]
    public float? PriGradMales { get; set; }
    
    [Column("PriGradFemales")]
    public float? PriGradFemales { get; set; }
    
    [Column("SecGradMales")]
    public float? SecGradMales { get; set; }
    
    [Column("SecGradFemales")]
    public float? SecGradFemales { get; set; }
    
    [Column("TerGradMales")]
    public float? TerGradMales { get; set; }
    [Column("TerGradFemales")]
    public float? TerGradFemales { get; set; }
}
