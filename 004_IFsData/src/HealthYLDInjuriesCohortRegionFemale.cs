/*
 * Maps CohortRegion's inherited shape onto table HealthYLDInjuriesCohortRegionFemale, adding no
 * members.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("HealthYLDInjuriesCohortRegionFemale")]
public class HealthYLDInjuriesCohortRegionFemale : CohortRegion
{
}
