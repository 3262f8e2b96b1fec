/*
 * Maps CohortRegion's inherited shape onto table HealthYLDComMatPerCohortRegionMale, adding no
 * members.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("HealthYLDComMatPerCohortRegionMale")]
public class HealthYLDComMatPerCohortRegionMale : CohortRegion
{
    
}
