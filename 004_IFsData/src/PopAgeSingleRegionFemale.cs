/*
 * Binds AgeSingleRegion's inherited columns to table PopAgeSingleRegionFemale; declares nothing
 * itself.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("PopAgeSingleRegionFemale")]
public class PopAgeSingleRegionFemale : AgeSingleRegion
{

}
