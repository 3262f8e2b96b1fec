/*
 * Declares a long run of classes that each bind the shared Series shape to one differently named
 * database table. None of the classes adds a field, property or logic. Each exists so that a
 * mapper reading the Table attribute can treat one table as its own type, with columns and
 * behaviour coming entirely from Series. The attribute string on every class equals its class
 * name, and class names in one namespace must differ, so no two classes here point at the same
 * table. Apart from the common base class, the types do not refer to one another and share no
 * state.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    /// <summary>
    /// The string in the attribute, not the class name, decides which table this type maps to.
    /// Renaming the class leaves the mapping on SeriesForecastGDP2011PCPPPOECDSSP3RCP45TP, while
    /// editing the string moves it to another table with no compile error. When adding a table,
    /// copy one block and change the class name and the string together, so they stay equal like
    /// every other pair in this file.
    /// </summary>
    [Table("SeriesForecastGDP2011PCPPPOECDSSP3RCP45TP")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP3RCP45TP : Series
    {
        /// <summary>
        /// An explicit public constructor with no parameters and an empty body. Because it has no
        /// initializer, C# runs the parameterless constructor of Series first, so Series must keep
        /// one that is accessible here or every class in this file stops compiling. It gives code
        /// that builds objects from rows a no-argument way to create them, and all state then goes
        /// through members inherited from Series.
        /// </summary>
        public SeriesForecastGDP2011PCPPPOECDSSP3RCP45TP()
        {
        }
    }

    /// <summary>
    /// This TP group varies only in the tokens after OECD. For example, this class and the one
    /// above differ only in RCP60 against RCP45. A wrong pick still compiles, because both expose
    /// the same Series members, and it resolves to the neighbouring table instead.
    /// </summary>
    [Table("SeriesForecastGDP2011PCPPPOECDSSP3RCP60TP")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP3RCP60TP : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP3RCP60TP()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP3RCP85TP")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP3RCP85TP : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP3RCP85TP()
        {
        }
    }

    /// <summary>
    /// Each combination of tokens needs a class of its own, because the attribute fixes one table
    /// per type and a single class cannot carry two table names. The SSP4 run below covers RCP26,
    /// RCP45, RCP60 and RCP85 in that order.
    /// </summary>
    [Table("SeriesForecastGDP2011PCPPPOECDSSP4RCP26TP")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP4RCP26TP : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP4RCP26TP()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP4RCP45TP")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP4RCP45TP : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP4RCP45TP()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP4RCP60TP")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP4RCP60TP : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP4RCP60TP()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP4RCP85TP")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP4RCP85TP : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP4RCP85TP()
        {
        }
    }

    /// <summary>
    /// The SSP5 TP run uses the same four RCP endings as SSP4, so the two runs differ only in the
    /// digit after SSP, for example SSP4RCP26TP against SSP5RCP26TP.
    /// </summary>
    [Table("SeriesForecastGDP2011PCPPPOECDSSP5RCP26TP")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP5RCP26TP : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP5RCP26TP()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP5RCP45TP")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP5RCP45TP : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP5RCP45TP()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP5RCP60TP")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP5RCP60TP : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP5RCP60TP()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP5RCP85TP")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP5RCP85TP : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP5RCP85TP()
        {
        }
    }

    /// <summary>
    /// The Das classes form a grid: SSP1 to SSP5, each with RCP26, RCP45, RCP60 and RCP85, ordered
    /// by SSP first and RCP second. A duplicated class name is rejected by the compiler, but a
    /// duplicated table string under a new class name is not, so check the string when extending
    /// the grid.
    /// </summary>
    [Table("SeriesForecastGiniRaoSSP1RCP26Das")]
    internal class SeriesForecastGiniRaoSSP1RCP26Das : Series
    {
        public SeriesForecastGiniRaoSSP1RCP26Das()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP1RCP45Das")]
    internal class SeriesForecastGiniRaoSSP1RCP45Das : Series
    {
        public SeriesForecastGiniRaoSSP1RCP45Das()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP1RCP60Das")]
    internal class SeriesForecastGiniRaoSSP1RCP60Das : Series
    {
        public SeriesForecastGiniRaoSSP1RCP60Das()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP1RCP85Das")]
    internal class SeriesForecastGiniRaoSSP1RCP85Das : Series
    {
        public SeriesForecastGiniRaoSSP1RCP85Das()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP2RCP26Das")]
    internal class SeriesForecastGiniRaoSSP2RCP26Das : Series
    {
        public SeriesForecastGiniRaoSSP2RCP26Das()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP2RCP45Das")]
    internal class SeriesForecastGiniRaoSSP2RCP45Das : Series
    {
        public SeriesForecastGiniRaoSSP2RCP45Das()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP2RCP60Das")]
    internal class SeriesForecastGiniRaoSSP2RCP60Das : Series
    {
        public SeriesForecastGiniRaoSSP2RCP60Das()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP2RCP85Das")]
    internal class SeriesForecastGiniRaoSSP2RCP85Das : Series
    {
        public SeriesForecastGiniRaoSSP2RCP85Das()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP3RCP26Das")]
    internal class SeriesForecastGiniRaoSSP3RCP26Das : Series
    {
        public SeriesForecastGiniRaoSSP3RCP26Das()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP3RCP45Das")]
    internal class SeriesForecastGiniRaoSSP3RCP45Das : Series
    {
        public SeriesForecastGiniRaoSSP3RCP45Das()
        {
        }
    }

    /// <summary>
    /// Within each SSP row of the grid the RCP tokens run 26, 45, 60, 85, so SSP3RCP60 sits third
    /// in the SSP3 block; keeping that order makes a given combination quick to locate.
    /// </summary>
    [Table("SeriesForecastGiniRaoSSP3RCP60Das")]
    internal class SeriesForecastGiniRaoSSP3RCP60Das : Series
    {
        public SeriesForecastGiniRaoSSP3RCP60Das()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP3RCP85Das")]
    internal class SeriesForecastGiniRaoSSP3RCP85Das : Series
    {
        public SeriesForecastGiniRaoSSP3RCP85Das()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP4RCP26Das")]
    internal class SeriesForecastGiniRaoSSP4RCP26Das : Series
    {
        public SeriesForecastGiniRaoSSP4RCP26Das()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP4RCP45Das")]
    internal class SeriesForecastGiniRaoSSP4RCP45Das : Series
    {
        public SeriesForecastGiniRaoSSP4RCP45Das()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP4RCP60Das")]
    internal class SeriesForecastGiniRaoSSP4RCP60Das : Series
    {
        public SeriesForecastGiniRaoSSP4RCP60Das()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP4RCP85Das")]
    internal class SeriesForecastGiniRaoSSP4RCP85Das : Series
    {
        public SeriesForecastGiniRaoSSP4RCP85Das()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP5RCP26Das")]
    internal class SeriesForecastGiniRaoSSP5RCP26Das : Series
    {
        public SeriesForecastGiniRaoSSP5RCP26Das()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP5RCP45Das")]
    internal class SeriesForecastGiniRaoSSP5RCP45Das : Series
    {
        public SeriesForecastGiniRaoSSP5RCP45Das()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP5RCP60Das")]
    internal class SeriesForecastGiniRaoSSP5RCP60Das : Series
    {
        public SeriesForecastGiniRaoSSP5RCP60Das()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP5RCP85Das")]
    internal class SeriesForecastGiniRaoSSP5RCP85Das : Series
    {
        public SeriesForecastGiniRaoSSP5RCP85Das()
        {
        }
    }

    /// <summary>
    /// The Hall classes repeat the same twenty-cell grid as the Das ones with only the trailing
    /// word changed. SeriesForecastGiniRaoSSP1RCP26Das and SeriesForecastGiniRaoSSP1RCP26Hall are
    /// therefore two separate tables, even though they share every other token and the same Series
    /// members.
    /// </summary>
    [Table("SeriesForecastGiniRaoSSP1RCP26Hall")]
    internal class SeriesForecastGiniRaoSSP1RCP26Hall : Series
    {
        public SeriesForecastGiniRaoSSP1RCP26Hall()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP1RCP45Hall")]
    internal class SeriesForecastGiniRaoSSP1RCP45Hall : Series
    {
        public SeriesForecastGiniRaoSSP1RCP45Hall()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP1RCP60Hall")]
    internal class SeriesForecastGiniRaoSSP1RCP60Hall : Series
    {
        public SeriesForecastGiniRaoSSP1RCP60Hall()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP1RCP85Hall")]
    internal class SeriesForecastGiniRaoSSP1RCP85Hall : Series
    {
        public SeriesForecastGiniRaoSSP1RCP85Hall()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP2RCP26Hall")]
    internal class SeriesForecastGiniRaoSSP2RCP26Hall : Series
    {
        public SeriesForecastGiniRaoSSP2RCP26Hall()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP2RCP45Hall")]
    internal class SeriesForecastGiniRaoSSP2RCP45Hall : Series
    {
        public SeriesForecastGiniRaoSSP2RCP45Hall()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP2RCP60Hall")]
    internal class SeriesForecastGiniRaoSSP2RCP60Hall : Series
    {
        public SeriesForecastGiniRaoSSP2RCP60Hall()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP2RCP85Hall")]
    internal class SeriesForecastGiniRaoSSP2RCP85Hall : Series
    {
        public SeriesForecastGiniRaoSSP2RCP85Hall()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP3RCP26Hall")]
    internal class SeriesForecastGiniRaoSSP3RCP26Hall : Series
    {
        public SeriesForecastGiniRaoSSP3RCP26Hall()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP3RCP45Hall")]
    internal class SeriesForecastGiniRaoSSP3RCP45Hall : Series
    {
        public SeriesForecastGiniRaoSSP3RCP45Hall()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP3RCP60Hall")]
    internal class SeriesForecastGiniRaoSSP3RCP60Hall : Series
    {
        public SeriesForecastGiniRaoSSP3RCP60Hall()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP3RCP85Hall")]
    internal class SeriesForecastGiniRaoSSP3RCP85Hall : Series
    {
        public SeriesForecastGiniRaoSSP3RCP85Hall()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP4RCP26Hall")]
    internal class SeriesForecastGiniRaoSSP4RCP26Hall : Series
    {
        public SeriesForecastGiniRaoSSP4RCP26Hall()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP4RCP45Hall")]
    internal class SeriesForecastGiniRaoSSP4RCP45Hall : Series
    {
        public SeriesForecastGiniRaoSSP4RCP45Hall()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP4RCP60Hall")]
    internal class SeriesForecastGiniRaoSSP4RCP60Hall : Series
    {
        public SeriesForecastGiniRaoSSP4RCP60Hall()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP4RCP85Hall")]
    internal class SeriesForecastGiniRaoSSP4RCP85Hall : Series
    {
        public SeriesForecastGiniRaoSSP4RCP85Hall()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP5RCP26Hall")]
    internal class SeriesForecastGiniRaoSSP5RCP26Hall : Series
    {
        public SeriesForecastGiniRaoSSP5RCP26Hall()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP5RCP45Hall")]
    internal class SeriesForecastGiniRaoSSP5RCP45Hall : Series
    {
        public SeriesForecastGiniRaoSSP5RCP45Hall()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP5RCP60Hall")]
    internal class SeriesForecastGiniRaoSSP5RCP60Hall : Series
    {
        public SeriesForecastGiniRaoSSP5RCP60Hall()
        {
        }
    }

    [Table("SeriesForecastGiniRaoSSP5RCP85Hall")]
    internal class SeriesForecastGiniRaoSSP5RCP85Hall : Series
    {
        public SeriesForecastGiniRaoSSP5RCP85Hall()
        {
        }
    }

    /// <summary>
    /// This name matches SeriesForecastGDP2011PCPPPOECDSSP5RCP85TP at the top of the file minus the
    /// trailing TP, so it is a different type bound to a different table. Code that needs one of
    /// the two must name the exact class, since nothing here relates them beyond both deriving from
    /// Series.
    /// </summary>
    [Table("SeriesForecastGDP2011PCPPPOECDSSP5RCP85")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP5RCP85 : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP5RCP85()
        {
        }
    }

    /// <summary>
    /// Unlike its neighbours, this type carries no SSP or RCP token, yet it is declared the same
    /// way, as an empty Series subclass. The attribute string is used as written, upper-case FLAT
    /// included, so its letter case must agree with the table name wherever the database compares
    /// names case-sensitively.
    /// </summary>
    [Table("SeriesForecastEnvTempChgFLAT")]
    internal class SeriesForecastEnvTempChgFLAT : Series
    {
        public SeriesForecastEnvTempChgFLAT()
        {
        }
    }

    /// <summary>
    /// The groups of five from here on share one pattern. Each has the four-digit token after GDP,
    /// an optional PCPPP token, then IIASA or OECD, then SSP1 to SSP5, and every 2017 name ends in
    /// Rev23. For example, SeriesForecastGDP2017PCPPPIIASASSP2Rev23 is the 2017, PCPPP, IIASA, SSP2
    /// entry.
    /// </summary>
    [Table("SeriesForecastGDP2011PCPPPIIASASSP1")]
    internal class SeriesForecastGDP2011PCPPPIIASASSP1 : Series
    {
        public SeriesForecastGDP2011PCPPPIIASASSP1()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPIIASASSP2")]
    internal class SeriesForecastGDP2011PCPPPIIASASSP2 : Series
    {
        public SeriesForecastGDP2011PCPPPIIASASSP2()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPIIASASSP3")]
    internal class SeriesForecastGDP2011PCPPPIIASASSP3 : Series
    {
        public SeriesForecastGDP2011PCPPPIIASASSP3()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPIIASASSP4")]
    internal class SeriesForecastGDP2011PCPPPIIASASSP4 : Series
    {
        public SeriesForecastGDP2011PCPPPIIASASSP4()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPIIASASSP5")]
    internal class SeriesForecastGDP2011PCPPPIIASASSP5 : Series
    {
        public SeriesForecastGDP2011PCPPPIIASASSP5()
        {
        }
    }

    /// <summary>
    /// Any name built from parts for a 2017 entry must end in Rev23.
    /// SeriesForecastGDP2017PCPPPIIASASSP1 without that suffix matches no class or table string in
    /// this file.
    /// </summary>
    [Table("SeriesForecastGDP2017PCPPPIIASASSP1Rev23")]
    internal class SeriesForecastGDP2017PCPPPIIASASSP1Rev23 : Series
    {
        public SeriesForecastGDP2017PCPPPIIASASSP1Rev23()
        {
        }
    }

    [Table("SeriesForecastGDP2017PCPPPIIASASSP2Rev23")]
    internal class SeriesForecastGDP2017PCPPPIIASASSP2Rev23 : Series
    {
        public SeriesForecastGDP2017PCPPPIIASASSP2Rev23()
        {
        }
    }

    [Table("SeriesForecastGDP2017PCPPPIIASASSP3Rev23")]
    internal class SeriesForecastGDP2017PCPPPIIASASSP3Rev23 : Series
    {
        public SeriesForecastGDP2017PCPPPIIASASSP3Rev23()
        {
        }
    }

    [Table("SeriesForecastGDP2017PCPPPIIASASSP4Rev23")]
    internal class SeriesForecastGDP2017PCPPPIIASASSP4Rev23 : Series
    {
        public SeriesForecastGDP2017PCPPPIIASASSP4Rev23()
        {
        }
    }

    [Table("SeriesForecastGDP2017PCPPPIIASASSP5Rev23")]
    internal class SeriesForecastGDP2017PCPPPIIASASSP5Rev23 : Series
    {
        public SeriesForecastGDP2017PCPPPIIASASSP5Rev23()
        {
        }
    }

    /// <summary>
    /// These names share their stem with the TP and ConflictAdj classes elsewhere in the file, for
    /// example SeriesForecastGDP2011PCPPPOECDSSP1, SeriesForecastGDP2011PCPPPOECDSSP1ConflictAdj
    /// and SeriesForecastGDP2011PCPPPOECDSSP1ConflictAdjHi. Only the tail tells them apart, so
    /// check it when choosing a type.
    /// </summary>
    [Table("SeriesForecastGDP2011PCPPPOECDSSP1")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP1 : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP1()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP2")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP2 : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP2()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP3")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP3 : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP3()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP4")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP4 : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP4()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP5")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP5 : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP5()
        {
        }
    }

    /// <summary>
    /// The 2017 counterparts of the group above add Rev23 after the SSP digit rather than before
    /// it, so the SSP token is not the last part of these names.
    /// </summary>
    [Table("SeriesForecastGDP2017PCPPPOECDSSP1Rev23")]
    internal class SeriesForecastGDP2017PCPPPOECDSSP1Rev23 : Series
    {
        public SeriesForecastGDP2017PCPPPOECDSSP1Rev23()
        {
        }
    }

    [Table("SeriesForecastGDP2017PCPPPOECDSSP2Rev23")]
    internal class SeriesForecastGDP2017PCPPPOECDSSP2Rev23 : Series
    {
        public SeriesForecastGDP2017PCPPPOECDSSP2Rev23()
        {
        }
    }

    [Table("SeriesForecastGDP2017PCPPPOECDSSP3Rev23")]
    internal class SeriesForecastGDP2017PCPPPOECDSSP3Rev23 : Series
    {
        public SeriesForecastGDP2017PCPPPOECDSSP3Rev23()
        {
        }
    }

    [Table("SeriesForecastGDP2017PCPPPOECDSSP4Rev23")]
    internal class SeriesForecastGDP2017PCPPPOECDSSP4Rev23 : Series
    {
        public SeriesForecastGDP2017PCPPPOECDSSP4Rev23()
        {
        }
    }

    [Table("SeriesForecastGDP2017PCPPPOECDSSP5Rev23")]
    internal class SeriesForecastGDP2017PCPPPOECDSSP5Rev23 : Series
    {
        public SeriesForecastGDP2017PCPPPOECDSSP5Rev23()
        {
        }
    }

    /// <summary>
    /// Dropping the PCPPP token gives a separate family. SeriesForecastGDP2011IIASASSP1 and
    /// SeriesForecastGDP2011PCPPPIIASASSP1 are distinct types and distinct tables with identical
    /// Series members, so swapping one for the other compiles and resolves to the other table.
    /// </summary>
    [Table("SeriesForecastGDP2011IIASASSP1")]
    internal class SeriesForecastGDP2011IIASASSP1 : Series
    {
        public SeriesForecastGDP2011IIASASSP1()
        {
        }
    }

    [Table("SeriesForecastGDP2011IIASASSP2")]
    internal class SeriesForecastGDP2011IIASASSP2 : Series
    {
        public SeriesForecastGDP2011IIASASSP2()
        {
        }
    }

    [Table("SeriesForecastGDP2011IIASASSP3")]
    internal class SeriesForecastGDP2011IIASASSP3 : Series
    {
        public SeriesForecastGDP2011IIASASSP3()
        {
        }
    }

    [Table("SeriesForecastGDP2011IIASASSP4")]
    internal class SeriesForecastGDP2011IIASASSP4 : Series
    {
        public SeriesForecastGDP2011IIASASSP4()
        {
        }
    }

    [Table("SeriesForecastGDP2011IIASASSP5")]
    internal class SeriesForecastGDP2011IIASASSP5 : Series
    {
        public SeriesForecastGDP2011IIASASSP5()
        {
        }
    }

    /// <summary>
    /// This is the 2017 IIASA family without PCPPP, again with Rev23 on every name; it mirrors the
    /// 2011 group above one for one by SSP digit.
    /// </summary>
    [Table("SeriesForecastGDP2017IIASASSP1Rev23")]
    internal class SeriesForecastGDP2017IIASASSP1Rev23 : Series
    {
        public SeriesForecastGDP2017IIASASSP1Rev23()
        {
        }
    }

    [Table("SeriesForecastGDP2017IIASASSP2Rev23")]
    internal class SeriesForecastGDP2017IIASASSP2Rev23 : Series
    {
        public SeriesForecastGDP2017IIASASSP2Rev23()
        {
        }
    }

    [Table("SeriesForecastGDP2017IIASASSP3Rev23")]
    internal class SeriesForecastGDP2017IIASASSP3Rev23 : Series
    {
        public SeriesForecastGDP2017IIASASSP3Rev23()
        {
        }
    }

    [Table("SeriesForecastGDP2017IIASASSP4Rev23")]
    internal class SeriesForecastGDP2017IIASASSP4Rev23 : Series
    {
        public SeriesForecastGDP2017IIASASSP4Rev23()
        {
        }
    }

    [Table("SeriesForecastGDP2017IIASASSP5Rev23")]
    internal class SeriesForecastGDP2017IIASASSP5Rev23 : Series
    {
        public SeriesForecastGDP2017IIASASSP5Rev23()
        {
        }
    }

    /// <summary>
    /// This is the OECD family without PCPPP. Its names are the shortest of the GDP forms, so every
    /// longer OECD name in this file contains one of them only after inserting PCPPP, never as a
    /// plain prefix.
    /// </summary>
    [Table("SeriesForecastGDP2011OECDSSP1")]
    internal class SeriesForecastGDP2011OECDSSP1 : Series
    {
        public SeriesForecastGDP2011OECDSSP1()
        {
        }
    }

    [Table("SeriesForecastGDP2011OECDSSP2")]
    internal class SeriesForecastGDP2011OECDSSP2 : Series
    {
        public SeriesForecastGDP2011OECDSSP2()
        {
        }
    }

    [Table("SeriesForecastGDP2011OECDSSP3")]
    internal class SeriesForecastGDP2011OECDSSP3 : Series
    {
        public SeriesForecastGDP2011OECDSSP3()
        {
        }
    }

    [Table("SeriesForecastGDP2011OECDSSP4")]
    internal class SeriesForecastGDP2011OECDSSP4 : Series
    {
        public SeriesForecastGDP2011OECDSSP4()
        {
        }
    }

    [Table("SeriesForecastGDP2011OECDSSP5")]
    internal class SeriesForecastGDP2011OECDSSP5 : Series
    {
        public SeriesForecastGDP2011OECDSSP5()
        {
        }
    }

    /// <summary>
    /// This is the last Rev23 family, pairing 2017 with OECD and no PCPPP token, for SSP1 to SSP5.
    /// </summary>
    [Table("SeriesForecastGDP2017OECDSSP1Rev23")]
    internal class SeriesForecastGDP2017OECDSSP1Rev23 : Series
    {
        public SeriesForecastGDP2017OECDSSP1Rev23()
        {
        }
    }

    [Table("SeriesForecastGDP2017OECDSSP2Rev23")]
    internal class SeriesForecastGDP2017OECDSSP2Rev23 : Series
    {
        public SeriesForecastGDP2017OECDSSP2Rev23()
        {
        }
    }

    [Table("SeriesForecastGDP2017OECDSSP3Rev23")]
    internal class SeriesForecastGDP2017OECDSSP3Rev23 : Series
    {
        public SeriesForecastGDP2017OECDSSP3Rev23()
        {
        }
    }

    [Table("SeriesForecastGDP2017OECDSSP4Rev23")]
    internal class SeriesForecastGDP2017OECDSSP4Rev23 : Series
    {
        public SeriesForecastGDP2017OECDSSP4Rev23()
        {
        }
    }

    [Table("SeriesForecastGDP2017OECDSSP5Rev23")]
    internal class SeriesForecastGDP2017OECDSSP5Rev23 : Series
    {
        public SeriesForecastGDP2017OECDSSP5Rev23()
        {
        }
    }

    /// <summary>
    /// The ConflictAdj classes come in threes per SSP, with the plain name plus Hi and Lo endings,
    /// each bound to its own table. The plain name is a prefix of the other two, so matching type
    /// or table names by prefix would pick up all three, whereas exact names keep them apart.
    /// </summary>
    [Table("SeriesForecastGDP2011PCPPPOECDSSP1ConflictAdj")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP1ConflictAdj : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP1ConflictAdj()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP1ConflictAdjHi")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP1ConflictAdjHi : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP1ConflictAdjHi()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP1ConflictAdjLo")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP1ConflictAdjLo : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP1ConflictAdjLo()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP2ConflictAdj")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP2ConflictAdj : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP2ConflictAdj()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP2ConflictAdjHi")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP2ConflictAdjHi : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP2ConflictAdjHi()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP2ConflictAdjLo")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP2ConflictAdjLo : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP2ConflictAdjLo()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP3ConflictAdj")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP3ConflictAdj : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP3ConflictAdj()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP3ConflictAdjHi")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP3ConflictAdjHi : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP3ConflictAdjHi()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP3ConflictAdjLo")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP3ConflictAdjLo : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP3ConflictAdjLo()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP4ConflictAdj")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP4ConflictAdj : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP4ConflictAdj()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP4ConflictAdjHi")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP4ConflictAdjHi : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP4ConflictAdjHi()
        {
        }
    }

    [Table("SeriesForecastGDP2011PCPPPOECDSSP4ConflictAdjLo")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP4ConflictAdjLo : Series
    {
        public SeriesForecastGDP2011PCPPPOECDSSP4ConflictAdjLo()
        {
        }
    }

    /// <summary>
    /// Like every class above, this type is internal, so only code inside this assembly can name
    /// it.
    /// </summary>
    [Table("SeriesForecastGDP2011PCPPPOECDSSP5ConflictAdj")]
    internal class SeriesForecastGDP2011PCPPPOECDSSP5ConflictAdj : Series
    {
        /// <summary>
        /// This is the same empty constructor as the rest. Any setup an instance needs must live in
        /// Series, since nothing here runs beyond the base constructor.
        /// </summary>
        public SeriesForecastGDP2011PCPPPOECDSSP5ConflictAdj()
        {
        }
    }
}
