/*
 * Binds CohortRegion's inherited columns to table PopAgeCohortRegionMale; declares nothing itself.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("PopAgeCohortRegionMale")]
public class PopAgeCohortRegionMale : CohortRegion
{
 
}
