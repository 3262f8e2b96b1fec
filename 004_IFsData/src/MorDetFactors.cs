/*
 * Maps rows of mor_det_factors, which vary only by cohort and region and have no time id, to
 * nullable male and female float values per cause of death. The cause columns reuse the names of
 * the detailed mortality base case, so the same column name appears in both tables. Of the three
 * aggregate pairs only the communicable one is present, and the AIDS split is absent.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("mor_det_factors")]
public class MorDetFactors
{
    /// <summary>
    /// Both ids are supplied by the application, since DatabaseGeneratedOption.None stops the
    /// database from generating them.
    /// </summary>
    [ForeignKey(nameof(GridDimension.CohortBucket))]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    public short CohortId { get; set; }
    
    [ForeignKey(nameof(GridDimension.RegionBucket))]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    public short RegionId { get; set; }
    /// <summary>
    /// The FeMales spelling matches the base-case column exactly; the Column attribute keeps that
    /// name even if the property is renamed.
    /// </summary>
    [Column("MortPerMalesComDis")]
    public float? MortPerMalesComDis { get; set; }
    
    [Column("MortPerFeMalesComDis")]
    public float? MortPerFeMalesComDis { get; set; }
    
    [Column("MaligNeoPlasMales")]
    public float? MaligNeoPlasMales { get; set; }
    
    [Column("MaligNeoPlasFemales")]
    public float? MaligNeoPlasFemales { get; set; }
    
    [Column("CardioVascMales")]
    public float? CardioVascMales { get; set; }
    
    [Column("CardioVascFemales")]
    public float? CardioVascFemales { get; set; }
    
    [Column("DigestiveMales")]
    public float? DigestiveMales { get; set; }
    
    [Column("DigestiveFemales")]
    public float? DigestiveFemales { get; set; }
    
    [Column("RespiratoryMales")]
    public float? RespiratoryMales { get; set; }
    
    [Column("RespiratoryFemales")]
    public float? RespiratoryFemales { get; set; }
    
    [Column("OtherG2Males")]
    public float? OtherG2Males { get; set; }
    
    [Column("OtherG2Females")]
    public float? OtherG2Females { get; set; }
    
    /* Injuries */    
    [Column("RoadTrafficAccMales")]
    public float? RoadTrafficAccMales { get; set; }
    
    [Column("RoadTrafficAccFemales")]
    public float? RoadTrafficAccFemales { get; set; }
    
    [Column("OtherunintInjMales")]
    public float? OtherunintInjMales { get; set; }
    
    [Column("OtherunintInjFemales")]
    public float? OtherunintInjFemales { get; set; }
    
    [Column("IntenInjMales")]
    public float? IntenInjMales { get; set; }
    
    [Column("IntenInjFemales")]
    public float? IntenInjFemales { get; set; }
    
    /// <summary>
    /// The diabetes pair comes right after the intentional injury pair, matching the column order
    /// of the base-case entity.
    /// </summary>
    [Column("DiabetesMales")]
    public float? DiabetesMales { get; set; }
    
    [Column("DiabetesFemales")]
    public float? DiabetesFemales { get; set; }
    
    [Column("DiarrheaMales")]
    public float? DiarrheaMales { get; set; }
    
    [Column("DiarrheaFemales")]
    public float? DiarrheaFemales { get; set; }
    
    [Column("MalariaMales")]
    public float? MalariaMales { get; set; }
    
    [Column("MalariaFemales")]
    public float? MalariaFemales { get; set; }
    
    [Column("RespInfMales")]
    public float? RespInfMales { get; set; }
    
    [Column("RespInfFemales")]
    public float? RespInfFemales { get; set; }
    
    /* Mental Health + Substance Use */
    [Column("MentalHealthMales")]
    public float? MentalHealthMales { get; set; }
    
    /// <summary>
    /// Nullable, like every value column here, so unset entries are stored as null.
    /// </summary>
    [Column("MentalHealthFemales")]
    public float? MentalHealthFemales { get; set; }
}
