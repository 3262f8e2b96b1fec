/*
 * Maps pop_base_case rows: a time, region and cohort id triple with nullable male and female
 * population values.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("pop_base_case")]
public class PopBasecase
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
    
    /// <summary>
    /// Unlike the education tables, there is no total column; only the two sex-specific values are
    /// stored.
    /// </summary>
    [Column("PopulationMales")]
    public float? PopulationMales { get; set; }
    
    [Column("PopulationFemales")]
    public float? PopulationFemales { get; set; }
}
