/*
 * Maps a row of the HealthDetailed5YearsDeathsRegs table, identified jointly by region, type and
 * sex, to an object carrying 46 numbered death counts and 46 numbered population counts. A Deaths
 * column and a Pop column with the same number belong together, so slot n of one lines up with
 * slot n of the other. DeathPop turns a slot number into a key–value pair of those two columns, so
 * callers can loop over slots instead of naming each property. Every numbered value is nullable,
 * so an empty cell shows up as null, not zero.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    [Table("HealthDetailed5YearsDeathsRegs")]
    public class HealthDetailed5YearsDeathsRegs
    {
        /// <summary>
        /// RegionId, TypeId and Sex each carry Key, so together they form the row's identity. The
        /// database generates none of them, so all three must be set before a row is added.
        /// </summary>
        [Key, Column("RegionId"), DatabaseGenerated(DatabaseGeneratedOption.None)]
        public int RegionId { get; set; }

        /// <summary>
        /// RegionName is a plain column stored beside the id and is not part of the key.
        /// </summary>
        [Column("RegionName")]
        public string RegionName { get; set; }

        /// <summary>
        /// TypeId is the middle key part; Type holds text beside it that is not part of the key.
        /// </summary>
        [Key, Column("TypeId"), DatabaseGenerated(DatabaseGeneratedOption.None)]
        public int TypeId { get; set; }

        [Column("Type")]
        public string Type { get; set; }

        /// <summary>
        /// Sex is stored as an int and is the third key part, so one region and type can hold one
        /// row per Sex value.
        /// </summary>
        [Key, Column("Sex"), DatabaseGenerated(DatabaseGeneratedOption.None)]
        public int Sex { get; set; }

        /// <summary>
        /// Frmat and PopFrmat are non-nullable, unlike the numbered slots, so each row reads a
        /// concrete int for them; nothing in this class reads them.
        /// </summary>
        [Column("Frmat")]
        public int Frmat { get; set; }

        [Column("PopFrmat")]
        public int PopFrmat { get; set; }

        /// <summary>
        /// Deaths1 to Deaths46 form a series of slots numbered from 1. DeathPop reaches them by
        /// number, so a new slot needs both a property here and a matching case in its switch.
        /// </summary>
        [Column("Deaths1")]
        public int? Deaths1 { get; set; }

        [Column("Deaths2")]
        public int? Deaths2 { get; set; }

        [Column("Deaths3")]
        public int? Deaths3 { get; set; }

        [Column("Deaths4")]
        public int? Deaths4 { get; set; }

        [Column("Deaths5")]
        public int? Deaths5 { get; set; }

        [Column("Deaths6")]
        public int? Deaths6 { get; set; }

        [Column("Deaths7")]
        public int? Deaths7 { get; set; }

        [Column("Deaths8")]
        public int? Deaths8 { get; set; }

        [Column("Deaths9")]
        public int? Deaths9 { get; set; }

        [Column("Deaths10")]
        public int? Deaths10 { get; set; }

        [Column("Deaths11")]
        public int? Deaths11 { get; set; }

        [Column("Deaths12")]
        public int? Deaths12 { get; set; }

        [Column("Deaths13")]
        public int? Deaths13 { get; set; }

        [Column("Deaths14")]
        public int? Deaths14 { get; set; }

        [Column("Deaths15")]
        public int? Deaths15 { get; set; }

        [Column("Deaths16")]
        public int? Deaths16 { get; set; }

        [Column("Deaths17")]
        public int? Deaths17 { get; set; }

        [Column("Deaths18")]
        public int? Deaths18 { get; set; }

        [Column("Deaths19")]
        public int? Deaths19 { get; set; }

        [Column("Deaths20")]
        public int? Deaths20 { get; set; }

        [Column("Deaths21")]
        public int? Deaths21 { get; set; }

        [Column("Deaths22")]
        public int? Deaths22 { get; set; }

        [Column("Deaths23")]
        public int? Deaths23 { get; set; }

        [Column("Deaths24")]
        public int? Deaths24 { get; set; }

        [Column("Deaths25")]
        public int? Deaths25 { get; set; }

        [Column("Deaths26")]
        public int? Deaths26 { get; set; }

        [Column("Deaths27")]
        public int? Deaths27 { get; set; }

        [Column("Deaths28")]
        public int? Deaths28 { get; set; }

        [Column("Deaths29")]
        public int? Deaths29 { get; set; }

        [Column("Deaths30")]
        public int? Deaths30 { get; set; }

        [Column("Deaths31")]
        public int? Deaths31 { get; set; }

        [Column("Deaths32")]
        public int? Deaths32 { get; set; }

        [Column("Deaths33")]
        public int? Deaths33 { get; set; }

        [Column("Deaths34")]
        public int? Deaths34 { get; set; }

        [Column("Deaths35")]
        public int? Deaths35 { get; set; }

        [Column("Deaths36")]
        public int? Deaths36 { get; set; }

        [Column("Deaths37")]
        public int? Deaths37 { get; set; }

        [Column("Deaths38")]
        public int? Deaths38 { get; set; }

        [Column("Deaths39")]
        public int? Deaths39 { get; set; }

        [Column("Deaths40")]
        public int? Deaths40 { get; set; }

        [Column("Deaths41")]
        public int? Deaths41 { get; set; }

        [Column("Deaths42")]
        public int? Deaths42 { get; set; }

        [Column("Deaths43")]
        public int? Deaths43 { get; set; }

        [Column("Deaths44")]
        public int? Deaths44 { get; set; }

        /// <summary>
        /// Deaths45 and Deaths46 end the series, and DeathPop's upper bound of 46 relies on
        /// Deaths46 being the last Deaths column.
        /// </summary>
        [Column("Deaths45")]
        public int? Deaths45 { get; set; }
        [Column("Deaths46")]
        public int? Deaths46 { get; set; }

        /// <summary>
        /// Pop1 to Pop46 match the Deaths series one for one. DeathPop returns Pop n as the Value
        /// beside Deaths n as the Key, so renumbering one series without the other would pair
        /// counts from different slots.
        /// </summary>
        [Column("Pop1")]
        public int? Pop1 { get; set; }

        [Column("Pop2")]
        public int? Pop2 { get; set; }

        [Column("Pop3")]
        public int? Pop3 { get; set; }

        [Column("Pop4")]
        public int? Pop4 { get; set; }

        [Column("Pop5")]
        public int? Pop5 { get; set; }

        [Column("Pop6")]
        public int? Pop6 { get; set; }

        [Column("Pop7")]
        public int? Pop7 { get; set; }

        [Column("Pop8")]
        public int? Pop8 { get; set; }

        [Column("Pop9")]
        public int? Pop9 { get; set; }

        [Column("Pop10")]
        public int? Pop10 { get; set; }

        [Column("Pop11")]
        public int? Pop11 { get; set; }

        [Column("Pop12")]
        public int? Pop12 { get; set; }

        [Column("Pop13")]
        public int? Pop13 { get; set; }

        [Column("Pop14")]
        public int? Pop14 { get; set; }

        [Column("Pop15")]
        public int? Pop15 { get; set; }

        [Column("Pop16")]
        public int? Pop16 { get; set; }

        [Column("Pop17")]
        public int? Pop17 { get; set; }

        [Column("Pop18")]
        public int? Pop18 { get; set; }

        [Column("Pop19")]
        public int? Pop19 { get; set; }

        [Column("Pop20")]
        public int? Pop20 { get; set; }

        [Column("Pop21")]
        public int? Pop21 { get; set; }

        [Column("Pop22")]
        public int? Pop22 { get; set; }

        [Column("Pop23")]
        public int? Pop23 { get; set; }

        [Column("Pop24")]
        public int? Pop24 { get; set; }

        [Column("Pop25")]
        public int? Pop25 { get; set; }

        [Column("Pop26")]
        public int? Pop26 { get; set; }

        [Column("Pop27")]
        public int? Pop27 { get; set; }

        [Column("Pop28")]
        public int? Pop28 { get; set; }

        [Column("Pop29")]
        public int? Pop29 { get; set; }

        [Column("Pop30")]
        public int? Pop30 { get; set; }

        [Column("Pop31")]
        public int? Pop31 { get; set; }

        [Column("Pop32")]
        public int? Pop32 { get; set; }

        [Column("Pop33")]
        public int? Pop33 { get; set; }

        [Column("Pop34")]
        public int? Pop34 { get; set; }

        [Column("Pop35")]
        public int? Pop35 { get; set; }

        [Column("Pop36")]
        public int? Pop36 { get; set; }

        [Column("Pop37")]
        public int? Pop37 { get; set; }

        [Column("Pop38")]
        public int? Pop38 { get; set; }

        [Column("Pop39")]
        public int? Pop39 { get; set; }

        [Column("Pop40")]
        public int? Pop40 { get; set; }

        [Column("Pop41")]
        public int? Pop41 { get; set; }

        [Column("Pop42")]
        public int? Pop42 { get; set; }

        [Column("Pop43")]
        public int? Pop43 { get; set; }

        [Column("Pop44")]
        public int? Pop44 { get; set; }

        [Column("Pop45")]
        public int? Pop45 { get; set; }

        /// <summary>
        /// Pop46 is the last slot DeathPop reads; its case 46 pairs it with Deaths46.
        /// </summary>
        [Column("Pop46")]
        public int? Pop46 { get; set; }

        /// <summary>
        /// Returns the Deaths and Pop values for slot idx as the Key and Value of a pair; for
        /// example, DeathPop(3) gives Key = Deaths3 and Value = Pop3. Valid indexes run from 1 to
        /// 46 inclusive, so a caller looping over slots should start at 1, not 0.
        /// </summary>
        public KeyValuePair<int?, int?> DeathPop(int idx)
        {
            // Each number is mapped to its own pair of properties because the columns are separate
            // properties rather than an array. There is no reflection or lookup table, so the
            // cases must be kept in step with the properties by hand.
            switch (idx)
            {
                case 1: return new(Deaths1, Pop1);
                case 2: return new(Deaths2, Pop2);
                case 3: return new(Deaths3, Pop3);
                case 4: return new(Deaths4, Pop4);
                case 5: return new(Deaths5, Pop5);
                case 6: return new(Deaths6, Pop6);
                case 7: return new(Deaths7, Pop7);
                case 8: return new(Deaths8, Pop8);
                case 9: return new(Deaths9, Pop9);
                case 10: return new(Deaths10, Pop10);
                case 11: return new(Deaths11, Pop11);
                case 12: return new(Deaths12, Pop12);
                case 13: return new(Deaths13, Pop13);
                case 14: return new(Deaths14, Pop14);
                case 15: return new(Deaths15, Pop15);
                case 16: return new(Deaths16, Pop16);
                case 17: return new(Deaths17, Pop17);
                case 18: return new(Deaths18, Pop18);
                case 19: return new(Deaths19, Pop19);
                case 20: return new(Deaths20, Pop20);
                case 21: return new(Deaths21, Pop21);
                case 22: return new(Deaths22, Pop22);
                case 23: return new(Deaths23, Pop23);
                case 24: return new(Deaths24, Pop24);
                case 25: return new(Deaths25, Pop25);
                case 26: return new(Deaths26, Pop26);
                case 27: return new(Deaths27, Pop27);
                case 28: return new(Deaths28, Pop28);
                case 29: return new(Deaths29, Pop29);
                case 30: return new(Deaths30, Pop30);
                case 31: return new(Deaths31, Pop31);
                case 32: return new(Deaths32, Pop32);
                case 33: return new(Deaths33, Pop33);
                case 34: return new(Deaths34, Pop34);
                case 35: return new(Deaths35, Pop35);
                case 36: return new(Deaths36, Pop36);
                case 37: return new(Deaths37, Pop37);
                case 38: return new(Deaths38, Pop38);
                case 39: return new(Deaths39, Pop39);
                case 40: return new(Deaths40, Pop40);
                case 41: return new(Deaths41, Pop41);
                case 42: return new(Deaths42, Pop42);
                case 43: return new(Deaths43, Pop43);
                case 44: return new(Deaths44, Pop44);
                case 45: return new(Deaths45, Pop45);
                case 46: return new(Deaths46, Pop46);
                // Any idx outside 1 to 46, such as 0, -1 or 47, yields a pair of two nulls instead
                // of throwing. That result cannot be told apart from a valid slot whose Deaths and
                // Pop cells are both empty, so callers that need the difference must check the
                // range themselves.
                default: return new(null, null);
            }
        }
    }
}
