/*
 * Defines the common shape of a forecast dyad row: an actor-partner pair with a year and a float
 * value, mapped to the columns Actor, Partner, Year and Val.
 */
using System.ComponentModel.DataAnnotations.Schema;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Metadata;

#nullable disable

namespace IFs.Data;

public abstract class ForecastDyad: IForecastDyad
{
    /// <summary>
    /// Actor and Partner both carry the Key attribute and are not generated by the database, so
    /// callers must set both values themselves.
    /// </summary>
    [System.ComponentModel.DataAnnotations.Key]
    [DatabaseGenerated(System.ComponentModel.DataAnnotations.Schema.DatabaseGeneratedOption.None)]
    [Column("Actor")]
    public int Actor { get; set; }

    [System.ComponentModel.DataAnnotations.Key]
    [DatabaseGenerated(System.ComponentModel.DataAnnotations.Schema.DatabaseGeneratedOption.None)]
    [Column("Partner")]
    public int Partner { get; set; }

    [Column("Year")]
    public int Year { get; set; }

    [Column("Val")]
    public float Val { get; set; }
}
