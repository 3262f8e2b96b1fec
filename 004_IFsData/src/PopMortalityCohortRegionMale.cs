/*
 * Every property comes from CohortRegion; the attribute only names table
 * PopMortalityCohortRegionMale.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("PopMortalityCohortRegionMale")]
public class PopMortalityCohortRegionMale : CohortRegion
{
 
}
