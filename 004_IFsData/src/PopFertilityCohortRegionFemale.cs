/*
 * Uses CohortRegion4 rather than CohortRegion as the shape for table
 * PopFertilityCohortRegionFemale.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("PopFertilityCohortRegionFemale")]
public class PopFertilityCohortRegionFemale : CohortRegion4
{
   
}
