using System.ComponentModel.DataAnnotations.Schema;
using System.ComponentModel.DataAnnotations;

namespace IFs.Data;

/// <summary>
/// Base case parameter. Represents parameters in the IFs platform
/// directly.
/// </summary>
public abstract class BasecaseVariable
{
    /// <summary>
    /// Nullable so a missing cell in the source table loads as null rather than failing or becoming
    /// zero.
    /// </summary>
    [Column("Value")]
    public float? Value { get; set; }
}
