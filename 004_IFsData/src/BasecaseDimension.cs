using System.ComponentModel.DataAnnotations.Schema;
using System.ComponentModel.DataAnnotations;

namespace IFs.Data;

/// <summary>
/// Represents a dimension of the parameter grid in IFs
/// </summary>
public abstract class BasecaseDimension
{
    /// <summary>
    /// Keys are assigned by the source data, not by the database; inserts must supply Seq
    /// explicitly.
    /// </summary>
    [Key]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    public short Seq { get; set; }
    
    /// <summary>
    /// Required makes EF Core map this column as non-nullable even though the property type allows
    /// null.
    /// </summary>
    [Column("Name")]
    [Required]
    public string? Name { get; set; }
}
