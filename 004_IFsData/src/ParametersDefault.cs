/*
 * Maps rows of ParametersDefault by ParameterName; the key is not database-generated, so callers
 * must supply it, and Dim3 may be null.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("ParametersDefault")]
internal class ParametersDefault
{
    [Key]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    [Column("ParameterName")]
    public string ParameterName { get; set; }

    [Column("DefaultValue")]
    public float DefaultValue { get; set; }

    [Column("Dim3")]
    public float? Dim3 { get; set; }
}
