/*
 * Maps a row of morb_det_base_case: time, cohort and region ids with nullable morbidity values per
 * cause, each split by sex. Its cause columns match the mortality base case one for one, with
 * MorbPer replacing MortPer in the three aggregate names, so the two tables can be paired column
 * by column by name. The injury and mental health comments only group the declarations; the table
 * itself is flat.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

[Table("morb_det_base_case")]
public class MorbDetBaseCase
{
    /// <summary>
    /// Id order is time, cohort, region, as in the mortality base case; the population and
    /// education entities put region before cohort.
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
    
    /// <summary>
    /// The three MorbPer pairs hold the broad communicable, non-communicable and injury categories;
    /// no code here relates them to the detailed pairs below.
    /// </summary>
    [Column("MorbPerMalesComDis")]
    public float? MorbPerMalesComDis { get; set; }
    
    /// <summary>
    /// The FeMales spelling is fixed by the Column attribute, so a property rename keeps the
    /// existing column name.
    /// </summary>
    [Column("MorbPerFeMalesComDis")]
    public float? MorbPerFeMalesComDis { get; set; }
    
    [Column("MorbPerMalesNonComDis")]
    public float? MorbPerMalesNonComDis { get; set; }
    
    [Column("MorbPerFeMalesNonComDis")]
    public float? MorbPerFeMalesNonComDis { get; set; }
    
    [Column("MorbPerMalesInjuries")]
    public float? MorbPerMalesInjuries { get; set; }
    
    [Column("MorbPerFeMalesInjuries")]
    public float? MorbPerFeMalesInjuries { get; set; }
    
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
    /// The AIDS and ComDisNoAIDS pairs exist in both base-case tables but not in mor_det_factors.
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
    /// Like every value column here, this is a nullable float, so absent entries read back as null
    /// instead of zero.
    /// </summary>
    [Column("MentalHealthFemales")]
    public float? MentalHealthFemales { get; set; }
}
