/*
 * Maps a row of mor_det_base_case: time, cohort and region ids followed by nullable mortality
 * values per cause, each split into a male and a female column. Three pairs are broad aggregates
 * (communicable, non-communicable, injuries), and the remaining pairs name finer causes. The
 * injury and mental health comments only group the declarations; the columns are flat, and no code
 * here sums the detail into the aggregates.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("mor_det_base_case")]
public class MorDetBaseCase
{
    /// <summary>
    /// Ids come in time, cohort, region order here, while the population and education entities
    /// list region before cohort.
    /// </summary>
    [ForeignKey(nameof(GridDimension.TimeBucket))]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    public short TimeId { get; set; }
    
    [ForeignKey(nameof(GridDimension.CohortBucket))]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    public short CohortId { get; set; }
    
    [ForeignKey(nameof(GridDimension.RegionBucket))]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    public short RegionId { get; set; }
    
    [Column("MortPerMalesComDis")]
    public float? MortPerMalesComDis { get; set; }
    
    /// <summary>
    /// The column name is spelled FeMales; the Column attribute fixes that exact string, so
    /// renaming the property would not rename the database column.
    /// </summary>
    [Column("MortPerFeMalesComDis")]
    public float? MortPerFeMalesComDis { get; set; }
    
    /// <summary>
    /// Together with the ComDis and Injuries pairs, this NonComDis pair forms the three broad
    /// categories; the factor entity carries only the ComDis pair of them.
    /// </summary>
    [Column("MortPerMalesNonComDis")]
    public float? MortPerMalesNonComDis { get; set; }
    
    [Column("MortPerFeMalesNonComDis")]
    public float? MortPerFeMalesNonComDis { get; set; }
    
    [Column("MortPerMalesInjuries")]
    public float? MortPerMalesInjuries { get; set; }
    
    [Column("MortPerFeMalesInjuries")]
    public float? MortPerFeMalesInjuries { get; set; }
    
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
    
    [Column("DiabetesMales")]
    public float? DiabetesMales { get; set; }
    
    [Column("DiabetesFemales")]
    public float? DiabetesFemales { get; set; }
    
    /// <summary>
    /// The AIDS and ComDisNoAIDS pairs appear here and in the morbidity entity but not in the
    /// factor entity.
    /// </summary>
    [Column("AIDSMales")]
    public float? AIDSMales { get; set; }
    
    [Column("AIDSFemales")]
    public float? AIDSFemales { get; set; }
    
    [Column("ComDisNoAIDSMales")]
    public float? ComDisNoAIDSMales { get; set; }
    
    [Column("ComDisNoAIDSFemales")]
    public float? ComDisNoAIDSFemales { get; set; }
    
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
    /// Every value column is a nullable float, so a missing value reads back as null rather than
    /// zero.
    /// </summary>
    [Column("MentalHealthFemales")]
    public float? MentalHealthFemales { get; set; }
}
