/*
 * Uses CohortRegion4 rather than CohortRegion as the shape for table
 * PopFertilityCohortRegionFemaleHist.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("PopFertilityCohortRegionFemaleHist")]
public class PopFertilityCohortRegionFemaleHist : CohortRegion4
{
 
}
