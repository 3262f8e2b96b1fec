/*
 * Maps CohortRegion's inherited shape onto table HealthYLDComMatPerCohortRegionFemale, adding no
 * members.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("HealthYLDComMatPerCohortRegionFemale")]
public class HealthYLDComMatPerCohortRegionFemale : CohortRegion
{
   
}
