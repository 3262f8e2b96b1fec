/*
 * Every property comes from CohortRegion; the attribute only names table
 * PopMortalityCohortRegionMaleHist.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("PopMortalityCohortRegionMaleHist")]
public class PopMortalityCohortRegionMaleHist : CohortRegion
{
   
}
