/*
 * Every property comes from CohortRegion; the attribute only names table
 * PopMortalityCohortRegionFemaleHist.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("PopMortalityCohortRegionFemaleHist")]
public class PopMortalityCohortRegionFemaleHist : CohortRegion
{
  
}
