/*
 * Maps CohortRegion's inherited shape onto table HealthYLDInjuriesCohortRegionMale, adding no
 * members.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("HealthYLDInjuriesCohortRegionMale")]
public class HealthYLDInjuriesCohortRegionMale : CohortRegion
{
   
}
