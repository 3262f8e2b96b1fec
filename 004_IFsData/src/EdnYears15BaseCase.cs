/*
 * Maps a row of the EdnYears15BaseCase table: time, region and cohort ids plus male, female and
 * total values, each a nullable float.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("EdnYears15BaseCase")]
public class EdnYears15BaseCase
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
    
    [Column("EdnYears15Males")]
    public float? EdnYears15Males { get; set; }
    [Column("EdnYears15Females")]
    public float? EdnYears15Females { get; set; }
    /// <summary>
    /// Total is stored as its own column; nothing here derives it from the male and female values.
    /// </summary>
    [Column("EdnYears15Total")]
    public float? EdnYears15Total { get; set; }
}
