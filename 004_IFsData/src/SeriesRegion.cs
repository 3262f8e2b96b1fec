/*
 * Maps three tables to classes through data annotation attributes: yearly regional values keyed by
 * RegionId, yearly ratios keyed by a fish category string, and a sector conversion list keyed by
 * sector number. Yearly values sit in columns named by the bare year, and each Val property is
 * tied to its column by a Column attribute because a C# identifier cannot begin with a digit.
 * Every key is marked as not database generated, so the caller sets it before an insert. No logic
 * runs here; the classes only carry rows.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
#region "Regional Time Series"
    /// <summary>
    /// One row per region, with a nullable float for each year from 1960 through 2022 and two
    /// summary columns; a null stands for a year with no value stored.
    /// </summary>
    [Table("SeriesGDP2011")]
    public class SeriesRegGDP2011
    {
        /// <summary>
        /// RegionId is the primary key and is never assigned by the database, so a new row needs an
        /// id not yet in the table.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("RegionId")]
        public int    RegionId  { get; set; }
        /// <summary>
        /// Property names follow ValYYYY and the Column attribute carries the year itself, so
        /// Val1960 reads column 1960; a year added later needs both a property and a column name
        /// that exists in the table.
        /// </summary>
        [Column("1960")]
        public float? Val1960 { get; set; }
        [Column("1961")]
        public float? Val1961 { get; set; }
        [Column("1962")]
        public float? Val1962 { get; set; }
        [Column("1963")]
        public float? Val1963 { get; set; }
        [Column("1964")]
        public float? Val1964 { get; set; }
        [Column("1965")]
        public float? Val1965 { get; set; }
        [Column("1966")]
        public float? Val1966 { get; set; }
        [Column("1967")]
        public float? Val1967 { get; set; }
        [Column("1968")]
        public float? Val1968 { get; set; }
        [Column("1969")]
        public float? Val1969 { get; set; }
        [Column("1970")]
        public float? Val1970 { get; set; }
        [Column("1971")]
        public float? Val1971 { get; set; }
        [Column("1972")]
        public float? Val1972 { get; set; }
        [Column("1973")]
        public float? Val1973 { get; set; }
        [Column("1974")]
        public float? Val1974 { get; set; }
        [Column("1975")]
        public float? Val1975 { get; set; }
        [Column("1976")]
        public float? Val1976 { get; set; }
        [Column("1977")]
        public float? Val1977 { get; set; }
        [Column("1978")]
        public float? Val1978 { get; set; }
        [Column("1979")]
        public float? Val1979 { get; set; }
        [Column("1980")]
        public float? Val1980 { get; set; }
        [Column("1981")]
        public float? Val1981 { get; set; }
        [Column("1982")]
        public float? Val1982 { get; set; }
        [Column("1983")]
        public float? Val1983 { get; set; }
        [Column("1984")]
        public float? Val1984 { get; set; }
        [Column("1985")]
        public float? Val1985 { get; set; }
        [Column("1986")]
        public float? Val1986 { get; set; }
        [Column("1987")]
        public float? Val1987 { get; set; }
        [Column("1988")]
        public float? Val1988 { get; set; }
        [Column("1989")]
        public float? Val1989 { get; set; }
        [Column("1990")]
        public float? Val1990 { get; set; }
        [Column("1991")]
        public float? Val1991 { get; set; }
        [Column("1992")]
        public float? Val1992 { get; set; }
        [Column("1993")]
        public float? Val1993 { get; set; }
        [Column("1994")]
        public float? Val1994 { get; set; }
        [Column("1995")]
        public float? Val1995 { get; set; }
        [Column("1996")]
        public float? Val1996 { get; set; }
        [Column("1997")]
        public float? Val1997 { get; set; }
        [Column("1998")]
        public float? Val1998 { get; set; }
        [Column("1999")]
        public float? Val1999 { get; set; }
        [Column("2000")]
        public float? Val2000 { get; set; }
        [Column("2001")]
        public float? Val2001 { get; set; }
        [Column("2002")]
        public float? Val2002 { get; set; }
        [Column("2003")]
        public float? Val2003 { get; set; }
        [Column("2004")]
        public float? Val2004 { get; set; }
        [Column("2005")]
        public float? Val2005 { get; set; }
        [Column("2006")]
        public float? Val2006 { get; set; }
        [Column("2007")]
        public float? Val2007 { get; set; }
        [Column("2008")]
        public float? Val2008 { get; set; }
        [Column("2009")]
        public float? Val2009 { get; set; }
        [Column("2010")]
        public float? Val2010 { get; set; }
        /// <summary>
        /// The year columns run without gaps, so 2011 is the fifty-second of the sixty-three year
        /// properties counting from 1960.
        /// </summary>
        [Column("2011")]
        public float? Val2011 { get; set; }
        [Column("2012")]
        public float? Val2012 { get; set; }
        [Column("2013")]
        public float? Val2013 { get; set; }
        [Column("2014")]
        public float? Val2014 { get; set; }
        [Column("2015")]
        public float? Val2015 { get; set; }
        [Column("2016")]
        public float? Val2016 { get; set; }
        [Column("2017")]
        public float? Val2017 { get; set; }
        [Column("2018")]
        public float? Val2018 { get; set; }
        [Column("2019")]
        public float? Val2019 { get; set; }
        [Column("2020")]
        public float? Val2020 { get; set; }
        [Column("2021")]
        public float? Val2021 { get; set; }
        /// <summary>
        /// 2022 is the last year column in this table, eleven years past the last year of
        /// AgGlobalFeedtoDomSuppRatios.
        /// </summary>
        [Column("2022")]
        public float? Val2022 { get; set; }
        /// <summary>
        /// Earliest is read and written as stored; no code here derives it from the year columns,
        /// so it can differ from the first non-null year.
        /// </summary>
        [Column("Earliest")]
        public float? Earliest { get; set; }
        /// <summary>
        /// MostRecent, like Earliest, is a plain stored column and is not kept in step with the
        /// year properties by this class.
        /// </summary>
        [Column("MostRecent")]
        public float? MostRecent { get; set; }
    }
#endregion

#region "Regional Animal Feed supply ratios"
    /// <summary>
    /// One row per fish category with a nullable ratio for each year from 1961 through 2011, plus
    /// the same two summary columns as the regional series.
    /// </summary>
    [Table("AgGlobalFeedtoDomSuppRatios")]
    public class AgGlobalFeedtoDomSuppRatios
    {
        /// <summary>
        /// The key is a string, not an int, and is set by the caller; a null or repeated category
        /// cannot be stored as a primary key.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("FishCategory")]
        public string FishCategory { get; set; }
        /// <summary>
        /// This series starts at 1961, so unlike SeriesRegGDP2011 it has no Val1960 property, and
        /// code that walks both classes by year must allow for the differing ranges.
        /// </summary>
        [Column("1961")]
        public float? Val1961 { get; set; }
        [Column("1962")]
        public float? Val1962 { get; set; }
        [Column("1963")]
        public float? Val1963 { get; set; }
        [Column("1964")]
        public float? Val1964 { get; set; }
        [Column("1965")]
        public float? Val1965 { get; set; }
        [Column("1966")]
        public float? Val1966 { get; set; }
        [Column("1967")]
        public float? Val1967 { get; set; }
        [Column("1968")]
        public float? Val1968 { get; set; }
        [Column("1969")]
        public float? Val1969 { get; set; }
        [Column("1970")]
        public float? Val1970 { get; set; }
        [Column("1971")]
        public float? Val1971 { get; set; }
        [Column("1972")]
        public float? Val1972 { get; set; }
        [Column("1973")]
        public float? Val1973 { get; set; }
        [Column("1974")]
        public float? Val1974 { get; set; }
        [Column("1975")]
        public float? Val1975 { get; set; }
        [Column("1976")]
        public float? Val1976 { get; set; }
        [Column("1977")]
        public float? Val1977 { get; set; }
        [Column("1978")]
        public float? Val1978 { get; set; }
        [Column("1979")]
        public float? Val1979 { get; set; }
        [Column("1980")]
        public float? Val1980 { get; set; }
        [Column("1981")]
        public float? Val1981 { get; set; }
        [Column("1982")]
        public float? Val1982 { get; set; }
        [Column("1983")]
        public float? Val1983 { get; set; }
        [Column("1984")]
        public float? Val1984 { get; set; }
        [Column("1985")]
        public float? Val1985 { get; set; }
        [Column("1986")]
        public float? Val1986 { get; set; }
        [Column("1987")]
        public float? Val1987 { get; set; }
        [Column("1988")]
        public float? Val1988 { get; set; }
        [Column("1989")]
        public float? Val1989 { get; set; }
        [Column("1990")]
        public float? Val1990 { get; set; }
        [Column("1991")]
        public float? Val1991 { get; set; }
        [Column("1992")]
        public float? Val1992 { get; set; }
        [Column("1993")]
        public float? Val1993 { get; set; }
        [Column("1994")]
        public float? Val1994 { get; set; }
        [Column("1995")]
        public float? Val1995 { get; set; }
        [Column("1996")]
        public float? Val1996 { get; set; }
        [Column("1997")]
        public float? Val1997 { get; set; }
        [Column("1998")]
        public float? Val1998 { get; set; }
        [Column("1999")]
        public float? Val1999 { get; set; }
        [Column("2000")]
        public float? Val2000 { get; set; }
        [Column("2001")]
        public float? Val2001 { get; set; }
        [Column("2002")]
        public float? Val2002 { get; set; }
        [Column("2003")]
        public float? Val2003 { get; set; }
        [Column("2004")]
        public float? Val2004 { get; set; }
        [Column("2005")]
        public float? Val2005 { get; set; }
        [Column("2006")]
        public float? Val2006 { get; set; }
        [Column("2007")]
        public float? Val2007 { get; set; }
        [Column("2008")]
        public float? Val2008 { get; set; }
        [Column("2009")]
        public float? Val2009 { get; set; }
        [Column("2010")]
        public float? Val2010 { get; set; }
        [Column("2011")]
        public float? Val2011 { get; set; }
        /// <summary>
        /// Earliest and MostRecent follow 2011 here, the last year column of this table.
        /// </summary>
        [Column("Earliest")]
        public float? Earliest { get; set; }
        [Column("MostRecent")]
        public float? MostRecent { get; set; }
    }
#endregion

#region "GTAP14 Macro Sector Converstion
    /// <summary>
    /// Lookup rows that pair a numbered sector, with its abbreviation and name, to an IFsSector
    /// string, so several sectors can share one IFsSector value.
    /// </summary>
    [Table("GTAPSectorConversion")]
    public class GTAPSectorConversion
    {
        /// <summary>
        /// SectorNumber is the caller-assigned primary key, so each sector number appears at most
        /// once.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("SectorNumber")]
        public int    SectorNumber  { get; set; }
        /// <summary>
        /// The abbreviation and name are plain strings with no key or uniqueness attribute, so
        /// nothing here stops two sector numbers from sharing them.
        /// </summary>
        [Column("SectorAbbreviation")]
        public string SectorAbbreviation { get; set; }
        [Column("SectorName")]
        public string SectorName { get; set; }
        /// <summary>
        /// IFsSector holds the target sector as text rather than as a key into another table, and
        /// no foreign key is declared for it.
        /// </summary>
        [Column("IFsSector")]
        public string IFsSector  { get; set; }
    }
#endregion
}
