/*
 * Maps matrix calculation rows to a current table and a history table. An abstract base carries
 * the columns, and a getter-only interface exposes them for reading.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    public interface IIOMatCalc
    {
        int Matrix { get; }
        int RowSector { get; }
        double? AGSector { get; }
        double? RMSector { get; }
        double? PESector { get; }
        double? MNSector { get; }
        double? SRSector { get; }
        double? ICSector { get; }
        double? Threshold { get; }
    }

    public abstract class IOMatCalc : IIOMatCalc
    {
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Matrix")]
        public int Matrix { get; set; }

        /// <summary>
        /// Together with Matrix it forms the key, so each (Matrix, RowSector) pair names one row.
        /// Neither value is generated by the database, so both must be set before saving.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("RowSector")]
        public int RowSector { get; set; }

        /// <summary>
        /// The database column names contain spaces, so these attributes are what link each
        /// property to its column.
        /// </summary>
        [Column("AG Sector")]
        public double? AGSector { get; set; }

        [Column("RM Sector")]
        public double? RMSector { get; set; }

        [Column("PE Sector")]
        public double? PESector { get; set; }

        [Column("MN Sector")]
        public double? MNSector { get; set; }

        [Column("SR Sector")]
        public double? SRSector { get; set; }

        [Column("IC Sector")]
        public double? ICSector { get; set; }

        [Column("Threshold")]
        public double? Threshold { get; set; }
    }

    [Table("IOMatricesCalc")]
    public class IOMatricesCalc : IOMatCalc
    {
    }

    [Table("IOMatricesCalcHist")]
    public class IOMatricesCalcHist : IOMatCalc
    {

    }
} 
