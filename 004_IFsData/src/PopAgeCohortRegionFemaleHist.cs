/*
 * Binds CohortRegion's inherited columns to table PopAgeCohortRegionFemaleHist; declares nothing
 * itself.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("PopAgeCohortRegionFemaleHist")]
public class PopAgeCohortRegionFemaleHist : CohortRegion
{
}
