using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

/// <summary>
/// A class for interacting with the CountryParameters in the datastore.
/// </summary>
/// <remarks>
/// Calculated values that are not stored in the datastore are not included here.
/// </remarks>
[Table("CountryParameters")]
public class CountryParameters
{
    /// <summary>
    /// Gets or sets the Primary Key - Country
    /// </summary>
    [Key]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    [Column("Country")]
    public string? Country { get; set; }

    /// <summary>
    /// Gets or sets the FIPS_CODE
    /// </summary>
    [Column("FIPS_CODE")]
    public string? FIPS_CODE { get; set; }

    /// <summary>
    /// Gets or sets the CultReg
    /// </summary>
    [Column("CultReg")]
    public float? CultReg { get; set; }

    /// <summary>
    /// Gets or sets the ENPCOALMAX
    /// </summary>
    [Column("ENPCOALMAX")]
    public float? ENPCOALMAX { get; set; }

    /// <summary>
    /// Gets or sets the ENPGASMAX
    /// </summary>
    [Column("ENPGASMAX")]
    public float? ENPGASMAX { get; set; }

    /// <summary>
    /// Gets or sets the ENPOILMAX
    /// </summary>
    [Column("ENPOILMAX")]
    public float? ENPOILMAX { get; set; }

    /// <summary>
    /// Gets or sets the ENRESUNCE
    /// </summary>
    [Column("ENRESUNCE")]
    public float? ENRESUNCE { get; set; }
}
