/*
 * Entity mapping the GlobalParametersTimeSeriesLong table, one row per year, with nullable numeric
 * values and an optional source text.
 */
namespace IFs.Data;

using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

[Table("GlobalParametersTimeSeriesLong")]
public class GlobalParametersTimeSeriesLong
{
    /// <summary>
    /// The year itself is the key, and the caller must set it.
    /// </summary>
    [Key]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    [Column("DataYear")]
    public int DataYear { get; set; }

    [Column("AtmosphericCO2PPM")]
    public double? AtmosphericCO2PPM { get; set; }

    [Column("Source")]
    public string? Source { get; set; }

    [Column("AnnWorldEmsC")]
    public double? AnnWorldEmsC { get; set; }
}
