/*
 * Maps CohortRegion's inherited shape onto table HealthYLDNonComDisCohortRegionMale, adding no
 * members.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("HealthYLDNonComDisCohortRegionMale")]
public class HealthYLDNonComDisCohortRegionMale : CohortRegion
{
   
}
