/*
 * Binds CohortRegion's inherited columns to table PopAgeCohortRegionMaleHist; declares nothing
 * itself.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("PopAgeCohortRegionMaleHist")]
public class PopAgeCohortRegionMaleHist : CohortRegion
{
  
}
