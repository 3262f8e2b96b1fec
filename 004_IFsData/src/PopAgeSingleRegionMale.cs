/*
 * Binds AgeSingleRegion's inherited columns to table PopAgeSingleRegionMale; declares nothing
 * itself.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("PopAgeSingleRegionMale")]
public class PopAgeSingleRegionMale : AgeSingleRegion
{

}
