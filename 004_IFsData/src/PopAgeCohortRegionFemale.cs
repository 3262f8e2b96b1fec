/*
 * Binds CohortRegion's inherited columns to table PopAgeCohortRegionFemale; declares nothing
 * itself.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("PopAgeCohortRegionFemale")]
public class PopAgeCohortRegionFemale : CohortRegion
{
 
}
