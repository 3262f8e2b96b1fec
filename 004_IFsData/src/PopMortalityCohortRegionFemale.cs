/*
 * Every property comes from CohortRegion; the attribute only names table
 * PopMortalityCohortRegionFemale.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("PopMortalityCohortRegionFemale")]
public class PopMortalityCohortRegionFemale : CohortRegion
{
  
}
