/*
 * Maps mor_det_norm_factors: one nullable male and one nullable female value per cohort and
 * region, with no time id and no breakdown by cause.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("mor_det_norm_factors")]
public class MorDetNormFactors
{
    [ForeignKey(nameof(GridDimension.CohortBucket))]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    public short CohortId { get; set; }
    
    [ForeignKey(nameof(GridDimension.RegionBucket))]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    public short RegionId { get; set; }
    
    [Column("Males")]
    public float? Males { get; set; }
    
    [Column("Females")]
    public float? Females { get; set; }
}
