/*
 * Maps PopCohortAIDSRegion rows, one per region number and sex, each holding forty-two nullable
 * cohort values named Cohort0 through Cohort41. Besides the stored columns, the class offers a
 * computed Cohorts view. That view walks every cohort property in a fixed order through a private
 * iterator, then keeps only the cells that have a value. It is built from the current property
 * values each time it is read.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;

namespace IFs.Data
{
    [Table("PopCohortAIDSRegion")]
    public class PopCohortAIDSRegion
    {
        /// <summary>
        /// The region name is only a descriptive column; it takes no part in identifying the row.
        /// </summary>
        [Column("Region")]
        public string RegionName { get; set; }

        /// <summary>
        /// Number and Sex both carry [Key], so together they identify a row, and neither value is
        /// generated by the database.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Number")]
        public int RegionId { get; set; }

        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Sex")]
        public int Sex { get; set; }

        /// <summary>
        /// Each cohort column is nullable, so an empty cell stays null and is left out of Cohorts
        /// instead of being read as zero.
        /// </summary>
        [Column("Cohort0")]
        public double? Cohort0 { get; set; }

        [Column("Cohort1")]
        public double? Cohort1 { get; set; }

        [Column("Cohort2")]
        public double? Cohort2 { get; set; }

        [Column("Cohort3")]
        public double? Cohort3 { get; set; }

        [Column("Cohort4")]
        public double? Cohort4 { get; set; }

        [Column("Cohort5")]
        public double? Cohort5 { get; set; }

        [Column("Cohort6")]
        public double? Cohort6 { get; set; }

        [Column("Cohort7")]
        public double? Cohort7 { get; set; }

        [Column("Cohort8")]
        public double? Cohort8 { get; set; }

        [Column("Cohort9")]
        public double? Cohort9 { get; set; }

        [Column("Cohort10")]
        public double? Cohort10 { get; set; }

        [Column("Cohort11")]
        public double? Cohort11 { get; set; }

        [Column("Cohort12")]
        public double? Cohort12 { get; set; }

        [Column("Cohort13")]
        public double? Cohort13 { get; set; }

        [Column("Cohort14")]
        public double? Cohort14 { get; set; }

        [Column("Cohort15")]
        public double? Cohort15 { get; set; }

        [Column("Cohort16")]
        public double? Cohort16 { get; set; }

        [Column("Cohort17")]
        public double? Cohort17 { get; set; }

        [Column("Cohort18")]
        public double? Cohort18 { get; set; }

        [Column("Cohort19")]
        public double? Cohort19 { get; set; }

        [Column("Cohort20")]
        public double? Cohort20 { get; set; }

        [Column("Cohort21")]
        public double? Cohort21 { get; set; }

        [Column("Cohort22")]
        public double? Cohort22 { get; set; }

        [Column("Cohort23")]
        public double? Cohort23 { get; set; }

        [Column("Cohort24")]
        public double? Cohort24 { get; set; }

        [Column("Cohort25")]
        public double? Cohort25 { get; set; }

        [Column("Cohort26")]
        public double? Cohort26 { get; set; }

        [Column("Cohort27")]
        public double? Cohort27 { get; set; }

        [Column("Cohort28")]
        public double? Cohort28 { get; set; }

        [Column("Cohort29")]
        public double? Cohort29 { get; set; }

        [Column("Cohort30")]
        public double? Cohort30 { get; set; }

        [Column("Cohort31")]
        public double? Cohort31 { get; set; }

        [Column("Cohort32")]
        public double? Cohort32 { get; set; }

        [Column("Cohort33")]
        public double? Cohort33 { get; set; }

        [Column("Cohort34")]
        public double? Cohort34 { get; set; }

        [Column("Cohort35")]
        public double? Cohort35 { get; set; }

        [Column("Cohort36")]
        public double? Cohort36 { get; set; }

        [Column("Cohort37")]
        public double? Cohort37 { get; set; }

        [Column("Cohort38")]
        public double? Cohort38 { get; set; }

        [Column("Cohort39")]
        public double? Cohort39 { get; set; }

        [Column("Cohort40")]
        public double? Cohort40 { get; set; }

        [Column("Cohort41")]
        public double? Cohort41 { get; set; }

        /// <summary>
        /// [NotMapped] keeps this property out of the table schema, because it is derived from the
        /// Cohort columns and has no column of its own.
        /// </summary>
        [NotMapped]
        public IReadOnlyDictionary<string, double> Cohorts
        {
            get
            {
                // Drops null cohorts and unwraps the rest into a new dictionary on every read. For
                // example, if Cohort0 is 1.5, Cohort1 is null and Cohort2 is 2.0, with all others
                // null, the result is {"Cohort0": 1.5, "Cohort2": 2.0}. A row with every cohort
                // null gives an empty dictionary, not null. ToDictionary cannot hit a duplicate
                // key, because each key comes from a distinct property name. Changes made to
                // properties after the read do not show up in a dictionary that was already
                // returned.
                return allCohorts().Where(kv => kv.Value.HasValue).ToDictionary(kv => kv.Key, kv => kv.Value.Value);
            }
        }
    
        /// <summary>
        /// Lazy iterator: each property is read only when the sequence is enumerated, so values
        /// reflect the object's state at that moment. Items come in cohort order 0 to 41, but
        /// callers of Cohorts should look values up by key rather than rely on the dictionary's
        /// enumeration order.
        /// </summary>
        private IEnumerable<KeyValuePair<string, double?>> allCohorts()
        {
            // The nameof keys follow any rename of the property, so the dictionary keys always
            // match the property names. A new CohortN property needs its own yield line here, or
            // it will never appear in Cohorts.
            yield return new KeyValuePair<string, double?>(nameof(Cohort0), Cohort0);
            yield return new KeyValuePair<string, double?>(nameof(Cohort1), Cohort1);
            yield return new KeyValuePair<string, double?>(nameof(Cohort2), Cohort2);
            yield return new KeyValuePair<string, double?>(nameof(Cohort3), Cohort3);
            yield return new KeyValuePair<string, double?>(nameof(Cohort4), Cohort4);
            yield return new KeyValuePair<string, double?>(nameof(Cohort5), Cohort5);
            yield return new KeyValuePair<string, double?>(nameof(Cohort6), Cohort6);
            yield return new KeyValuePair<string, double?>(nameof(Cohort7), Cohort7);
            yield return new KeyValuePair<string, double?>(nameof(Cohort8), Cohort8);
            yield return new KeyValuePair<string, double?>(nameof(Cohort9), Cohort9);
            yield return new KeyValuePair<string, double?>(nameof(Cohort10), Cohort10);
            yield return new KeyValuePair<string, double?>(nameof(Cohort11), Cohort11);
            yield return new KeyValuePair<string, double?>(nameof(Cohort12), Cohort12);
            yield return new KeyValuePair<string, double?>(nameof(Cohort13), Cohort13);
            yield return new KeyValuePair<string, double?>(nameof(Cohort14), Cohort14);
            yield return new KeyValuePair<string, double?>(nameof(Cohort15), Cohort15);
            yield return new KeyValuePair<string, double?>(nameof(Cohort16), Cohort16);
            yield return new KeyValuePair<string, double?>(nameof(Cohort17), Cohort17);
            yield return new KeyValuePair<string, double?>(nameof(Cohort18), Cohort18);
            yield return new KeyValuePair<string, double?>(nameof(Cohort19), Cohort19);
            yield return new KeyValuePair<string, double?>(nameof(Cohort20), Cohort20);
            yield return new KeyValuePair<string, double?>(nameof(Cohort21), Cohort21);
            yield return new KeyValuePair<string, double?>(nameof(Cohort22), Cohort22);
            yield return new KeyValuePair<string, double?>(nameof(Cohort23), Cohort23);
            yield return new KeyValuePair<string, double?>(nameof(Cohort24), Cohort24);
            yield return new KeyValuePair<string, double?>(nameof(Cohort25), Cohort25);
            yield return new KeyValuePair<string, double?>(nameof(Cohort26), Cohort26);
            yield return new KeyValuePair<string, double?>(nameof(Cohort27), Cohort27);
            yield return new KeyValuePair<string, double?>(nameof(Cohort28), Cohort28);
            yield return new KeyValuePair<string, double?>(nameof(Cohort29), Cohort29);
            yield return new KeyValuePair<string, double?>(nameof(Cohort30), Cohort30);
            yield return new KeyValuePair<string, double?>(nameof(Cohort31), Cohort31);
            yield return new KeyValuePair<string, double?>(nameof(Cohort32), Cohort32);
            yield return new KeyValuePair<string, double?>(nameof(Cohort33), Cohort33);
            yield return new KeyValuePair<string, double?>(nameof(Cohort34), Cohort34);
            yield return new KeyValuePair<string, double?>(nameof(Cohort35), Cohort35);
            yield return new KeyValuePair<string, double?>(nameof(Cohort36), Cohort36);
            yield return new KeyValuePair<string, double?>(nameof(Cohort37), Cohort37);
            yield return new KeyValuePair<string, double?>(nameof(Cohort38), Cohort38);
            yield return new KeyValuePair<string, double?>(nameof(Cohort39), Cohort39);
            yield return new KeyValuePair<string, double?>(nameof(Cohort40), Cohort40);
            yield return new KeyValuePair<string, double?>(nameof(Cohort41), Cohort41);
        }
    }
}
