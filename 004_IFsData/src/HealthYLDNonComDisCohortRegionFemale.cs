/*
 * Maps CohortRegion's inherited shape onto table HealthYLDNonComDisCohortRegionFemale, adding no
 * members.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("HealthYLDNonComDisCohortRegionFemale")]
public class HealthYLDNonComDisCohortRegionFemale : CohortRegion
{
   
}
