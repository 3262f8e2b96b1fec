/*
 * Maps one database row of per-region cohort values to an object: a region name, a numeric key and
 * nullable columns Cohort3 through Cohort41. The Cohorts property turns the columns that hold a
 * value into a dictionary keyed by column name. It does this by walking allCohorts, an iterator
 * that pairs each name with its property. The class is abstract, so rows are read and written
 * through derived types.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;

namespace IFs.Data
{
    /// <summary>
    /// The data-annotation attributes tie each property to the column name given, so renaming a
    /// property does not change the column it maps to.
    /// </summary>
    public abstract class CohortRegion4 : ICohortRegion4
    {
        [Column("Region")]
        public string RegionName { get; set; }

        /// <summary>
        /// Because generation is None, the database does not create this key, and code must set
        /// RegionId before a row is inserted. Two rows with the same number clash on the primary
        /// key.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Number")]
        public int RegionId { get; set; }

        /// <summary>
        /// The cohort columns are nullable doubles, and null means the row has no value for that
        /// cohort. Such entries are left out of Cohorts rather than reported as zero.
        /// </summary>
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
        /// NotMapped keeps this computed view from being treated as a column of its own.
        /// </summary>
        [NotMapped]
        public IReadOnlyDictionary<string, double> Cohorts
        {
            get
            {
                // Each read builds a new dictionary from the current property values, so later
                // changes to the properties show up on the next read. Entries whose value is null
                // are filtered out before Value.Value is taken, so the unwrap cannot fail. For
                // example, with Cohort3 = 1.5, Cohort4 = null and every other cohort null, the
                // result is {"Cohort3": 1.5}. With all cohorts null it is an empty dictionary, not
                // null.
                return allCohorts().Where(kv => kv.Value.HasValue).ToDictionary(kv => kv.Key, kv => kv.Value.Value);
            }
        }

        /// <summary>
        /// The iterator yields 39 pairs in fixed order, Cohort3 to Cohort41. Each property is read
        /// only when its pair is enumerated. A cohort column that has a property but no yield line
        /// here never appears in Cohorts.
        /// </summary>
        private IEnumerable<KeyValuePair<string, double?>> allCohorts()
        {
            yield return new KeyValuePair<string, double?>("Cohort3", Cohort3);
            yield return new KeyValuePair<string, double?>("Cohort4", Cohort4);
            yield return new KeyValuePair<string, double?>("Cohort5", Cohort5);
            yield return new KeyValuePair<string, double?>("Cohort6", Cohort6);
            yield return new KeyValuePair<string, double?>("Cohort7", Cohort7);
            yield return new KeyValuePair<string, double?>("Cohort8", Cohort8);
            yield return new KeyValuePair<string, double?>("Cohort9", Cohort9);
            yield return new KeyValuePair<string, double?>("Cohort10", Cohort10);
            yield return new KeyValuePair<string, double?>("Cohort11", Cohort11);
            yield return new KeyValuePair<string, double?>("Cohort12", Cohort12);
            yield return new KeyValuePair<string, double?>("Cohort13", Cohort13);
            yield return new KeyValuePair<string, double?>("Cohort14", Cohort14);
            yield return new KeyValuePair<string, double?>("Cohort15", Cohort15);
            yield return new KeyValuePair<string, double?>("Cohort16", Cohort16);
            yield return new KeyValuePair<string, double?>("Cohort17", Cohort17);
            yield return new KeyValuePair<string, double?>("Cohort18", Cohort18);
            yield return new KeyValuePair<string, double?>("Cohort19", Cohort19);
            yield return new KeyValuePair<string, double?>("Cohort20", Cohort20);
            yield return new KeyValuePair<string, double?>("Cohort21", Cohort21);
            yield return new KeyValuePair<string, double?>("Cohort22", Cohort22);
            yield return new KeyValuePair<string, double?>("Cohort23", Cohort23);
            yield return new KeyValuePair<string, double?>("Cohort24", Cohort24);
            yield return new KeyValuePair<string, double?>("Cohort25", Cohort25);
            yield return new KeyValuePair<string, double?>("Cohort26", Cohort26);
            yield return new KeyValuePair<string, double?>("Cohort27", Cohort27);
            yield return new KeyValuePair<string, double?>("Cohort28", Cohort28);
            yield return new KeyValuePair<string, double?>("Cohort29", Cohort29);
            yield return new KeyValuePair<string, double?>("Cohort30", Cohort30);
            yield return new KeyValuePair<string, double?>("Cohort31", Cohort31);
            yield return new KeyValuePair<string, double?>("Cohort32", Cohort32);
            yield return new KeyValuePair<string, double?>("Cohort33", Cohort33);
            yield return new KeyValuePair<string, double?>("Cohort34", Cohort34);
            yield return new KeyValuePair<string, double?>("Cohort35", Cohort35);
            yield return new KeyValuePair<string, double?>("Cohort36", Cohort36);
            yield return new KeyValuePair<string, double?>("Cohort37", Cohort37);
            yield return new KeyValuePair<string, double?>("Cohort38", Cohort38);
            yield return new KeyValuePair<string, double?>("Cohort39", Cohort39);
            yield return new KeyValuePair<string, double?>("Cohort40", Cohort40);
            // Cohort41 is the last pair. A new pair needs a key distinct from every other, because
            // ToDictionary throws on a duplicate key.
            yield return new KeyValuePair<string, double?>("Cohort41", Cohort41);
        }
    }
}
