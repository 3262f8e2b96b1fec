/*
 * Same layout as the years-15 entity, mapped to the EdnYears25BaseCase table with its own column
 * names.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("EdnYears25BaseCase")]
public class EdnYears25BaseCase
{
    /// <summary>
    /// nameof yields the plain string TimeBucket at compile time, so the attribute carries a member
    /// name, not a reference to the GridDimension type.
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
    
    [Column("EdnYears25Males")]
    public float? EdnYears25Males { get; set; }
    
    [Column("EdnYears25Females")]
    public float? EdnYears25Females { get; set; }
    
    [Column("EdnYears25Total")]
    public float? EdnYears25Total { get; set; }
}
