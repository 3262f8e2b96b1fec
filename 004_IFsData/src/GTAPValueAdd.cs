/*
 * Maps per-country value-added rows to database tables through data-annotation attributes. An
 * abstract base declares a string key and twenty-four nullable double columns, and two empty
 * subclasses bind that shape to a current table and a history table.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;

namespace IFs.Data
{
    /// <summary>
    /// Declares no members, so it only marks both table types with one shared interface.
    /// </summary>
    public interface IGTAPValueAdd
    {

    }

    /// <summary>
    /// Being abstract, it is used through the table classes below, which inherit every column so
    /// both tables share one schema.
    /// </summary>
    public abstract class GTAPValueAdd : IGTAPValueAdd
    {
        // Regular properties
        // This is abbreviated from the original, because defining explicit columns for all rows and columns
        // involves massive amounts of boilerplate code.

        #region properties

        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string Country { get; set; }

        /// <summary>
        /// Not part of the key, and nothing here makes it unique.
        /// </summary>
        [Column("FIPS_CODE")]
        public string FIPS_CODE { get; set; }

        /// <summary>
        /// Six numbered columns follow for each factor (land, unskilled labor, skilled labor,
        /// capital). Nullable doubles let a missing value stay NULL instead of reading as zero.
        /// </summary>
        [Column("Land1")]
        public double? Land1 { get; set; }
        [Column("Land2")]
        public double? Land2 { get; set; }
        [Column("Land3")]
        public double? Land3 { get; set; }
        [Column("Land4")]
        public double? Land4 { get; set; }
        [Column("Land5")]
        public double? Land5 { get; set; }
        [Column("Land6")]
        public double? Land6 { get; set; }
        [Column("UnskilledLabor1")]
        public double? UnskilledLabor1 { get; set; }
        [Column("UnskilledLabor2")]
        public double? UnskilledLabor2 { get; set; }
        [Column("UnskilledLabor3")]
        public double? UnskilledLabor3 { get; set; }
        [Column("UnskilledLabor4")]
        public double? UnskilledLabor4 { get; set; }
        [Column("UnskilledLabor5")]
        public double? UnskilledLabor5 { get; set; }
        [Column("UnskilledLabor6")]
        public double? UnskilledLabor6 { get; set; }
        [Column("SkilledLabor1")]
        public double? SkilledLabor1 { get; set; }
        [Column("SkilledLabor2")]
        public double? SkilledLabor2 { get; set; }
        [Column("SkilledLabor3")]
        public double? SkilledLabor3 { get; set; }
        [Column("SkilledLabor4")]
        public double? SkilledLabor4 { get; set; }
        [Column("SkilledLabor5")]
        public double? SkilledLabor5 { get; set; }
        [Column("SkilledLabor6")]
        public double? SkilledLabor6 { get; set; }
        [Column("Capital1")]
        public double? Capital1 { get; set; }
        [Column("Capital2")]
        public double? Capital2 { get; set; }
        [Column("Capital3")]
        public double? Capital3 { get; set; }
        [Column("Capital4")]
        public double? Capital4 { get; set; }
        [Column("Capital5")]
        public double? Capital5 { get; set; }
        [Column("Capital6")]
        public double? Capital6 { get; set; }
        #endregion properties
    }

    [Table("GTAPValueAddedCountry")]
    public class GTAPValueAddedCountry : GTAPValueAdd
    {
       
    }

    /// <summary>
    /// Same columns as the current table, so a country can have a current row and a history row at
    /// once.
    /// </summary>
    [Table("GTAPValueAddedCountryHist")]
    public class GTAPValueAddedCountryHist : GTAPValueAdd
    {

    }
}
