/*
 * Maps one database table per class onto the shared Series base type, for any mapping layer that
 * reads the DataAnnotations Table attribute to choose a table. No class here adds fields,
 * properties or methods: each has only an empty public parameterless constructor and gets all its
 * state and behaviour from Series, so the table string in its attribute is the only thing that
 * tells two classes apart. That string, not the class name, decides the table, which is why names
 * holding '%' or a different letter case still resolve. The classes carry no access modifier, so
 * they are internal to their assembly.
 */
using System.ComponentModel.DataAnnotations.Schema;

using NLog;

namespace IFs.Data
{
    //E14WSS

    [Table("SeriesEnElecAccess%Urban")]
    class SeriesEnElecAccessUrban : Series
    {
        /// <summary>
        /// C# identifiers cannot hold '%', so the class name drops it while the attribute keeps it:
        /// SeriesEnElecAccessUrban maps to "SeriesEnElecAccess%Urban". Renaming the class leaves
        /// the mapping as it is, but editing the string points the type at a different table.
        /// </summary>
        public SeriesEnElecAccessUrban() { }
    }

    //E13PWR

    [Table("SeriesEnElecAccess%Rural")]
    class SeriesEnElecAccessRural : Series
    {
        /// <summary>
        /// The explicit constructor is not strictly needed while no other constructor exists,
        /// because C# then supplies an implicit public parameterless one. If a constructor with
        /// parameters is ever added, that implicit one disappears, and this explicit one keeps
        /// no-argument creation, such as Activator.CreateInstance(type), working.
        /// </summary>
        public SeriesEnElecAccessRural() { }
    }

    //E13PWR

    [Table("SeriesEnElecAccess%National")]
    class SeriesEnElecAccessNational : Series
    {
        /// <summary>
        /// Urban, Rural and National each get their own type and table rather than sharing one
        /// class, so code that needs all three must name three concrete classes or handle them
        /// through Series.
        /// </summary>
        public SeriesEnElecAccessNational() { }
    }

    //E13PWR

    [Table("SeriesEnElecTransLoss%")]
    class SeriesEnElecTransLoss : Series
    {
        /// <summary>
        /// Here the '%' is the last character of the table name, "SeriesEnElecTransLoss%", and the
        /// class name simply stops before it.
        /// </summary>
        public SeriesEnElecTransLoss() { }
    }

    //E13PWR

    [Table("SeriesEnProdElec")]
    class SeriesEnProdElec : Series
    {
        /// <summary>
        /// The table string equals the class name, yet the attribute still fixes the table, so a
        /// rename of the class would not move the mapping.
        /// </summary>
        public SeriesEnProdElec() { }
    }

    //E13PWR

    [Table("SeriesEnElecShrEnDem")]
    class SeriesEnElecShrEnDem : Series
    {
        /// <summary>
        /// Because the bodies are identical and the base is shared, the concrete type is the only
        /// way a caller selects which table a Series instance belongs to.
        /// </summary>
        public SeriesEnElecShrEnDem() { }
    }

    //E13PWR

    [Table("SeriesEnElecConsPerCap")]
    class SeriesEnElecConsPerCap : Series
    {
        public SeriesEnElecConsPerCap() { }
    }

    //E06Macro

    [Table("SeriesRoadsTotalNetwork")]
    class SeriesRoadsTotalNetwork : Series
    {
        /// <summary>
        /// The roads tables mix "Roads" and "Road" as prefixes, as in SeriesRoadsTotalNetwork and
        /// SeriesRoadPavedKm, so any lookup by name must match each attribute exactly.
        /// </summary>
        public SeriesRoadsTotalNetwork() { }
    }

    //E06Macro

    [Table("SeriesRoadsPaved%")]
    class SeriesRoadsPaved : Series
    {
        /// <summary>
        /// Table "SeriesRoadsPaved%" maps to class SeriesRoadsPaved, following the same rule of
        /// deleting only the '%'.
        /// </summary>
        public SeriesRoadsPaved() { }
    }

    //E06Macro

    [Table("SeriesRoadPavedKm")]
    class SeriesRoadPavedKm : Series
    {
        /// <summary>
        /// Singular "Road" here, plural in the two classes above; the table strings keep that
        /// difference.
        /// </summary>
        public SeriesRoadPavedKm() { }
    }

    //E15WSSJMP

    [Table("SeriesWSSJMPSanitationTotal%Improved")]
    class SeriesWSSJMPSanitationTotalImproved : Series
    {
        /// <summary>
        /// In the WSSJMP tables the '%' sits mid-name: deleting only that one character from
        /// "SeriesWSSJMPSanitationTotal%Improved" gives SeriesWSSJMPSanitationTotalImproved, and
        /// every WSSJMP class with a '%' in its table follows that rule.
        /// </summary>
        public SeriesWSSJMPSanitationTotalImproved() { }
    }

    //E15n16WSSJMPs

    [Table("SeriesWSSJMPSanitationTotal%Shared")]
    class SeriesWSSJMPSanitationTotalShared : Series
    {
        public SeriesWSSJMPSanitationTotalShared() { }
    }

    //E15WSSJMP

    [Table("SeriesWSSJMPSanitationTotal%OpenDefecation")]
    class SeriesWSSJMPSanitationTotalOpenDefecation : Series
    {
        /// <summary>
        /// Like its neighbours, the constructor takes nothing and sets nothing, so a fresh instance
        /// holds only the defaults Series provides.
        /// </summary>
        public SeriesWSSJMPSanitationTotalOpenDefecation() { }
    }

    //E15WSSJMP

    [Table("SeriesWSSJMPSanitationTotal%OtherUnimproved")]
    class SeriesWSSJMPSanitationTotalOtherUnimproved : Series
    {
        public SeriesWSSJMPSanitationTotalOtherUnimproved() { }
    }

    //E15WSSJMP

    [Table("SeriesWSSJMPWaterTotal%Piped")]
    class SeriesWSSJMPWaterTotalPiped : Series
    {
        /// <summary>
        /// The water totals start here and follow the sanitation pattern, one type per category
        /// with the '%' removed from the class name.
        /// </summary>
        public SeriesWSSJMPWaterTotalPiped() { }
    }

    //E15WSSJMP

    [Table("SeriesWSSJMPWaterTotal%OtherImproved")]
    class SeriesWSSJMPWaterTotalOtherImproved : Series
    {
        public SeriesWSSJMPWaterTotalOtherImproved() { }
    }

    //E15WSSJMP

    [Table("SeriesWSSJMPWaterTotal%OtherUnImproved")]
    class SeriesWSSJMPWaterTotalOtherUnImproved : Series
    {
        /// <summary>
        /// Spelled "OtherUnImproved" with a capital I, while the sanitation table uses
        /// "OtherUnimproved" and the later water table uses "Unimproved"; the attribute string is
        /// used as written, so changing its case changes which name is looked up.
        /// </summary>
        public SeriesWSSJMPWaterTotalOtherUnImproved() { }
    }


    //E15WSSJMP

    [Table("SeriesWSSJMPWaterTotal%Surface")]
    class SeriesWSSJMPWaterTotalSurface : Series
    {
        public SeriesWSSJMPWaterTotalSurface() { }
    }

    //E15WSSJMP
    [Table("SeriesWasteWaterColConnect%")]
    class SeriesWasteWaterColConnect : Series
    {
        /// <summary>
        /// These two wastewater tables end in '%' with nothing after it, the same shape as
        /// "SeriesEnElecTransLoss%".
        /// </summary>
        public SeriesWasteWaterColConnect() { }
    }

    //E15WSSJMP
    [Table("SeriesWasteWaterTreatConnect%")]
    class SeriesWasteWaterTreatConnect : Series
    {
        public SeriesWasteWaterTreatConnect() { }
    }

    //E10ICT

    [Table("SeriesICTTelephoneLinesPer100")]
    class SeriesICTTelephoneLinesPer100 : Series
    {
        /// <summary>
        /// The ICT tables with no '%' keep table and class names identical, as here.
        /// </summary>
        public SeriesICTTelephoneLinesPer100() { }
    }

    //E10ICT

    [Table("SeriesICTComputerHousehold%")]
    class SeriesICTComputerHousehold : Series
    {
        /// <summary>
        /// "SeriesICTComputerHousehold%" becomes SeriesICTComputerHousehold by dropping the
        /// trailing '%'.
        /// </summary>
        public SeriesICTComputerHousehold() { }
    }

    //E10ICT

    [Table("SeriesICTInternetHousehold%")]
    class SeriesICTInternetHousehold : Series
    {
        public SeriesICTInternetHousehold() { }
    }

    //E06Macro

    [Table("SeriesRoadRuralAccessIndex")]
    class SeriesRoadRuralAccessIndex : Series
    {
        /// <summary>
        /// Another singular "Road" prefix, placed after the ICT classes rather than beside the
        /// other road types; order in the file has no effect on the mapping.
        /// </summary>
        public SeriesRoadRuralAccessIndex() { }
    }

    //E09LandWater

    [Table("SeriesLandAgri")]
    class SeriesLandAgri : Series
    {
        /// <summary>
        /// The four land tables carry no '%', so each class name matches its table exactly.
        /// </summary>
        public SeriesLandAgri() { }
    }

    //E09LandWater

    [Table("SeriesLandIrPotential")]
    class SeriesLandIrPotential : Series
    {
        public SeriesLandIrPotential() { }
    }

    //E09LandWater

    [Table("SeriesLandIrPotentialReached")]
    class SeriesLandIrPotentialReached : Series
    {
        /// <summary>
        /// Differs from SeriesLandIrPotential only by the "Reached" suffix, so each is a separate
        /// table.
        /// </summary>
        public SeriesLandIrPotentialReached() { }
    }

    //E09LandWater

    [Table("SeriesLandIrAreaEquip")]
    class SeriesLandIrAreaEquip : Series
    {
        public SeriesLandIrAreaEquip() { }
    }

    /// <summary>
    /// From here through SeriesHouseholds no section marker comment sits above the attribute, but
    /// the mapping pattern is unchanged.
    /// </summary>
    [Table("SeriesICTTelephoneCellSubscribersPer100")]
    class SeriesICTTelephoneCellSubscribersPer100 : Series
    {
        public SeriesICTTelephoneCellSubscribersPer100() { }
    }

    [Table("SeriesICTBroadbandSubscribersPer100ITU")]
    class SeriesICTBroadbandSubscribersPer100ITU : Series
    {
        public SeriesICTBroadbandSubscribersPer100ITU() { }
    }

    [Table("SeriesICTBroadbandMobileSubsPer100")]
    class SeriesICTBroadbandMobileSubsPer100 : Series
    {
        public SeriesICTBroadbandMobileSubsPer100() { }
    }

    [Table("SeriesICTCYBICTDevelopmentIndexITU")]
    class SeriesICTCYBICTDevelopmentIndexITU : Series
    {
        public SeriesICTCYBICTDevelopmentIndexITU() { }
    }

    /// <summary>
    /// "SeriesICTExpend%GDP" shows the '%' can sit between two words as well as at the end; the
    /// class joins the parts as SeriesICTExpendGDP.
    /// </summary>
    [Table("SeriesICTExpend%GDP")]
    class SeriesICTExpendGDP : Series
    {
        public SeriesICTExpendGDP() { }
    }

    [Table("SeriesGovernanceEffect")]
    class SeriesGovernanceEffect : Series
    {
        /// <summary>
        /// The two governance tables, like the ones after them, have table strings equal to their
        /// class names.
        /// </summary>
        public SeriesGovernanceEffect() { }
    }

    [Table("SeriesGovernanceRegQual")]
    class SeriesGovernanceRegQual : Series
    {
        public SeriesGovernanceRegQual() { }
    }

    [Table("SeriesEnConTotalWDI")]
    class SeriesEnConTotalWDI : Series
    {
        public SeriesEnConTotalWDI() { }
    }

    [Table("SeriesHouseholds")]
    class SeriesHouseholds : Series
    {
        /// <summary>
        /// Same empty-constructor shape as every other type; no table-specific logic lives in any
        /// class here.
        /// </summary>
        public SeriesHouseholds() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterRural%Surface")]
    class SeriesWSSJMPWaterRuralSurface : Series
    {
        /// <summary>
        /// The next block spans Rural, Urban and Total for both water and sanitation, each crossed
        /// with several categories, and every combination is its own class and table.
        /// </summary>
        public SeriesWSSJMPWaterRuralSurface() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterRural%Unimproved")]
    class SeriesWSSJMPWaterRuralUnimproved : Series
    {
        public SeriesWSSJMPWaterRuralUnimproved() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterRural%Limited")]
    class SeriesWSSJMPWaterRuralLimited : Series
    {
        public SeriesWSSJMPWaterRuralLimited() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterRural%Basic")]
    class SeriesWSSJMPWaterRuralBasic : Series
    {
        public SeriesWSSJMPWaterRuralBasic() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterRural%SafelyManaged")]
    class SeriesWSSJMPWaterRuralSafelyManaged : Series
    {
        /// <summary>
        /// Rural water ends its basic ladder here; the Urban set that follows repeats the same five
        /// suffixes, Surface through SafelyManaged.
        /// </summary>
        public SeriesWSSJMPWaterRuralSafelyManaged() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterUrban%Surface")]
    class SeriesWSSJMPWaterUrbanSurface : Series
    {
        public SeriesWSSJMPWaterUrbanSurface() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterUrban%Unimproved")]
    class SeriesWSSJMPWaterUrbanUnimproved : Series
    {
        public SeriesWSSJMPWaterUrbanUnimproved() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterUrban%Limited")]
    class SeriesWSSJMPWaterUrbanLimited : Series
    {
        public SeriesWSSJMPWaterUrbanLimited() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterUrban%Basic")]
    class SeriesWSSJMPWaterUrbanBasic : Series
    {
        public SeriesWSSJMPWaterUrbanBasic() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterUrban%SafelyManaged")]
    class SeriesWSSJMPWaterUrbanSafelyManaged : Series
    {
        public SeriesWSSJMPWaterUrbanSafelyManaged() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterTotal%Unimproved")]
    class SeriesWSSJMPWaterTotalUnimproved : Series
    {
        /// <summary>
        /// The Total water set adds Unimproved beside the earlier OtherUnImproved and OtherImproved
        /// tables; all three are distinct table names.
        /// </summary>
        public SeriesWSSJMPWaterTotalUnimproved() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterTotal%Limited")]
    class SeriesWSSJMPWaterTotalLimited : Series
    {
        public SeriesWSSJMPWaterTotalLimited() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterTotal%Basic")]
    class SeriesWSSJMPWaterTotalBasic : Series
    {
        public SeriesWSSJMPWaterTotalBasic() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterTotal%SafelyManaged")]
    class SeriesWSSJMPWaterTotalSafelyManaged : Series
    {
        public SeriesWSSJMPWaterTotalSafelyManaged() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationRural%OpenDefecation")]
    class SeriesWSSJMPSanitationRuralOpenDefecation : Series
    {
        /// <summary>
        /// Sanitation uses OpenDefecation where the water sets use Surface as the first category,
        /// and then continues with the same Unimproved, Limited, Basic and SafelyManaged suffixes.
        /// </summary>
        public SeriesWSSJMPSanitationRuralOpenDefecation() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationRural%Unimproved")]
    class SeriesWSSJMPSanitationRuralUnimproved : Series
    {
        public SeriesWSSJMPSanitationRuralUnimproved() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationRural%Limited")]
    class SeriesWSSJMPSanitationRuralLimited : Series
    {
        public SeriesWSSJMPSanitationRuralLimited() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationRural%Basic")]
    class SeriesWSSJMPSanitationRuralBasic : Series
    {
        public SeriesWSSJMPSanitationRuralBasic() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationRural%SafelyManaged")]
    class SeriesWSSJMPSanitationRuralSafelyManaged : Series
    {
        public SeriesWSSJMPSanitationRuralSafelyManaged() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationUrban%OpenDefecation")]
    class SeriesWSSJMPSanitationUrbanOpenDefecation : Series
    {
        public SeriesWSSJMPSanitationUrbanOpenDefecation() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationUrban%Unimproved")]
    class SeriesWSSJMPSanitationUrbanUnimproved : Series
    {
        public SeriesWSSJMPSanitationUrbanUnimproved() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationUrban%Limited")]
    class SeriesWSSJMPSanitationUrbanLimited : Series
    {
        public SeriesWSSJMPSanitationUrbanLimited() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationUrban%Basic")]
    class SeriesWSSJMPSanitationUrbanBasic : Series
    {
        public SeriesWSSJMPSanitationUrbanBasic() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationUrban%SafelyManaged")]
    class SeriesWSSJMPSanitationUrbanSafelyManaged : Series
    {
        public SeriesWSSJMPSanitationUrbanSafelyManaged() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationTotal%Unimproved")]
    class SeriesWSSJMPSanitationTotalUnimproved : Series
    {
        public SeriesWSSJMPSanitationTotalUnimproved() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationTotal%Limited")]
    class SeriesWSSJMPSanitationTotalLimited : Series
    {
        public SeriesWSSJMPSanitationTotalLimited() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationTotal%Basic")]
    class SeriesWSSJMPSanitationTotalBasic : Series
    {
        public SeriesWSSJMPSanitationTotalBasic() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationTotal%SafelyManaged")]
    class SeriesWSSJMPSanitationTotalSafelyManaged : Series
    {
        /// <summary>
        /// Completes the Total sanitation ladder; no two classes in the file share a table string,
        /// so each type writes to its own table.
        /// </summary>
        public SeriesWSSJMPSanitationTotalSafelyManaged() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterCostRuralDugWell")]
    class SeriesWSSJMPWaterCostRuralDugwell : Series
    {
        /// <summary>
        /// The cost tables have no '%', but this table is spelled "DugWell" while the class is
        /// spelled Dugwell; the attribute is the only place the exact table spelling is kept.
        /// </summary>
        public SeriesWSSJMPWaterCostRuralDugwell() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterCostRuralTubewellBorehole")]
    class SeriesWSSJMPWaterCostRuralTubewellBorehole : Series
    {
        public SeriesWSSJMPWaterCostRuralTubewellBorehole() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterCostRuralPipedOnPlot")]
    class SeriesWSSJMPWaterCostRuralPipedOnPlot : Series
    {
        public SeriesWSSJMPWaterCostRuralPipedOnPlot() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterCostUrbanDugWell")]
    class SeriesWSSJMPWaterCostUrbanDugwell : Series
    {
        /// <summary>
        /// The Urban counterpart has the same "DugWell" versus Dugwell case difference as the Rural
        /// one.
        /// </summary>
        public SeriesWSSJMPWaterCostUrbanDugwell() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterCostUrbanTubewellBorehole")]
    class SeriesWSSJMPWaterCostUrbanTubewellBorehole : Series
    {
        public SeriesWSSJMPWaterCostUrbanTubewellBorehole() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterCostUrbanPipedOnPlot")]
    class SeriesWSSJMPWaterCostUrbanPipedOnPlot : Series
    {
        public SeriesWSSJMPWaterCostUrbanPipedOnPlot() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationCostRuralUnimprovedPitLatrine")]
    class SeriesWSSJMPSanitationCostRuralUnimprovedPitLatrine : Series
    {
        /// <summary>
        /// The sanitation cost tables have no '%', and their class names match the table strings
        /// exactly.
        /// </summary>
        public SeriesWSSJMPSanitationCostRuralUnimprovedPitLatrine() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationCostRuralDryPitLatrine")]
    class SeriesWSSJMPSanitationCostRuralDryPitLatrine : Series
    {
        public SeriesWSSJMPSanitationCostRuralDryPitLatrine() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationCostRuralWetPitLatrine")]
    class SeriesWSSJMPSanitationCostRuralWetPitLatrine : Series
    {
        public SeriesWSSJMPSanitationCostRuralWetPitLatrine() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationCostRuralPitLatrineWithFSM")]
    class SeriesWSSJMPSanitationCostRuralPitLatrineWithFSM : Series
    {
        public SeriesWSSJMPSanitationCostRuralPitLatrineWithFSM() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationCostRuralPitLatrineWST")]
    class SeriesWSSJMPSanitationCostRuralPitLatrineWST : Series
    {
        public SeriesWSSJMPSanitationCostRuralPitLatrineWST() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationCostUrbanWetPitLatrine")]
    class SeriesWSSJMPSanitationCostUrbanWetPitLatrine : Series
    {
        public SeriesWSSJMPSanitationCostUrbanWetPitLatrine() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationCostUrbanLatrineWithSepticTank")]
    class SeriesWSSJMPSanitationCostUrbanLatrineWithSepticTank : Series
    {
        public SeriesWSSJMPSanitationCostUrbanLatrineWithSepticTank() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationCostUrbanSepticTankWithFSM")]
    class SeriesWSSJMPSanitationCostUrbanSepticTankWithFSM : Series
    {
        public SeriesWSSJMPSanitationCostUrbanSepticTankWithFSM() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationCostUrbanSewerageWithTreatment")]
    class SeriesWSSJMPSanitationCostUrbanSewerageWithTreatment : Series
    {
        /// <summary>
        /// Last cost type; the Urban sanitation cost set uses different suffixes from the Rural
        /// set, so the two are not one-to-one.
        /// </summary>
        public SeriesWSSJMPSanitationCostUrbanSewerageWithTreatment() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterRural%SMOnPremise")]
    class SeriesWSSJMPWaterRuralSMOnPremise : Series
    {
        /// <summary>
        /// The SM tables come in three suffixes, SMOnPremise, SMAsNeeded and SMNotContam, each for
        /// Rural, Urban and Total, which gives nine classes.
        /// </summary>
        public SeriesWSSJMPWaterRuralSMOnPremise() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterRural%SMAsNeeded")]
    class SeriesWSSJMPWaterRuralSMAsNeeded : Series
    {
        public SeriesWSSJMPWaterRuralSMAsNeeded() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterRural%SMNotContam")]
    class SeriesWSSJMPWaterRuralSMNotContam : Series
    {
        public SeriesWSSJMPWaterRuralSMNotContam() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterUrban%SMOnPremise")]
    class SeriesWSSJMPWaterUrbanSMOnPremise : Series
    {
        public SeriesWSSJMPWaterUrbanSMOnPremise() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterUrban%SMAsNeeded")]
    class SeriesWSSJMPWaterUrbanSMAsNeeded : Series
    {
        public SeriesWSSJMPWaterUrbanSMAsNeeded() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterUrban%SMNotContam")]
    class SeriesWSSJMPWaterUrbanSMNotContam : Series
    {
        public SeriesWSSJMPWaterUrbanSMNotContam() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterTotal%SMOnPremise")]
    class SeriesWSSJMPWaterTotalSMOnPremise : Series
    {
        public SeriesWSSJMPWaterTotalSMOnPremise() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterTotal%SMAsNeeded")]
    class SeriesWSSJMPWaterTotalSMAsNeeded : Series
    {
        public SeriesWSSJMPWaterTotalSMAsNeeded() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterTotal%SMNotContam")]
    class SeriesWSSJMPWaterTotalSMNotContam : Series
    {
        public SeriesWSSJMPWaterTotalSMNotContam() { }
    }

    //WSS apparently new

    [Table("SeriesWSSJMPWaterRural%Piped")]
    class SeriesWSSJMPWaterRuralPiped : Series
    {
        /// <summary>
        /// The Rural and Urban Piped tables complete the Total Piped table declared earlier in the
        /// file.
        /// </summary>
        public SeriesWSSJMPWaterRuralPiped() { }
    }

    //WSS apparently new

    [Table("SeriesWSSJMPWaterUrban%Piped")]
    class SeriesWSSJMPWaterUrbanPiped : Series
    {
        public SeriesWSSJMPWaterUrbanPiped() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterRural%AtLeastBasic")]
    class SeriesWSSJMPWaterRuralAtLeastBasic : Series
    {
        /// <summary>
        /// AtLeastBasic is defined for Rural, Urban and Total water, and further down for the same
        /// three sanitation groups.
        /// </summary>
        public SeriesWSSJMPWaterRuralAtLeastBasic() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterUrban%AtLeastBasic")]
    class SeriesWSSJMPWaterUrbanAtLeastBasic : Series
    {
        public SeriesWSSJMPWaterUrbanAtLeastBasic() { }
    }

    //WSS new

    [Table("SeriesWSSJMPWaterTotal%AtLeastBasic")]
    class SeriesWSSJMPWaterTotalAtLeastBasic : Series
    {
        public SeriesWSSJMPWaterTotalAtLeastBasic() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationRural%SMDisposedInSitu")]
    class SeriesWSSJMPSanitationRuralSMDisposedInSitu : Series
    {
        /// <summary>
        /// The sanitation SM tables use the suffixes SMDisposedInSitu, SMEmpTreated and
        /// SMWastewaterTreated, each for Rural, Urban and Total.
        /// </summary>
        public SeriesWSSJMPSanitationRuralSMDisposedInSitu() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationRural%SMEmpTreated")]
    class SeriesWSSJMPSanitationRuralSMEmpTreated : Series
    {
        public SeriesWSSJMPSanitationRuralSMEmpTreated() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationRural%SMWastewaterTreated")]
    class SeriesWSSJMPSanitationRuralSMWastewaterTreated : Series
    {
        public SeriesWSSJMPSanitationRuralSMWastewaterTreated() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationUrban%SMDisposedInSitu")]
    class SeriesWSSJMPSanitationUrbanSMDisposedInSitu : Series
    {
        public SeriesWSSJMPSanitationUrbanSMDisposedInSitu() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationUrban%SMEmpTreated")]
    class SeriesWSSJMPSanitationUrbanSMEmpTreated : Series
    {
        public SeriesWSSJMPSanitationUrbanSMEmpTreated() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationUrban%SMWastewaterTreated")]
    class SeriesWSSJMPSanitationUrbanSMWastewaterTreated : Series
    {
        public SeriesWSSJMPSanitationUrbanSMWastewaterTreated() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationTotal%SMDisposedInSitu")]
    class SeriesWSSJMPSanitationTotalSMDisposedInSitu : Series
    {
        public SeriesWSSJMPSanitationTotalSMDisposedInSitu() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationTotal%SMEmpTreated")]
    class SeriesWSSJMPSanitationTotalSMEmpTreated : Series
    {
        public SeriesWSSJMPSanitationTotalSMEmpTreated() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationTotal%SMWastewaterTreated")]
    class SeriesWSSJMPSanitationTotalSMWastewaterTreated : Series
    {
        /// <summary>
        /// Last of the nine sanitation SM types.
        /// </summary>
        public SeriesWSSJMPSanitationTotalSMWastewaterTreated() { }
    }


    //WSS new

    [Table("SeriesWSSJMPSanitationRural%AtLeastBasic")]
    class SeriesWSSJMPSanitationRuralAtLeastBasic : Series
    {
        public SeriesWSSJMPSanitationRuralAtLeastBasic() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationUrban%AtLeastBasic")]
    class SeriesWSSJMPSanitationUrbanAtLeastBasic : Series
    {
        public SeriesWSSJMPSanitationUrbanAtLeastBasic() { }
    }

    //WSS new

    [Table("SeriesWSSJMPSanitationTotal%AtLeastBasic")]
    class SeriesWSSJMPSanitationTotalAtLeastBasic : Series
    {
        /// <summary>
        /// Closes the WSSJMP block; the remaining classes use a scenario suffix in place of a
        /// Rural, Urban or Total group.
        /// </summary>
        public SeriesWSSJMPSanitationTotalAtLeastBasic() { }
    }

    //IMAGE LIFE TP
    [Table("SeriesElectricityAccessPerIMAGELIFETP")]
    class SeriesElectricityAccessPerIMAGELIFETP : Series
    {
        /// <summary>
        /// The LIFE TP, TECH TP and REF TP groups each declare electricity, sanitation and water
        /// tables, and the suffix on each name ties it to its group.
        /// </summary>
        public SeriesElectricityAccessPerIMAGELIFETP() { }
    }
    [Table("SeriesSanitationAccessImprovedPerIMAGELIFETP")]
    class SeriesSanitationAccessImprovedPerIMAGELIFETP : Series
    {
        public SeriesSanitationAccessImprovedPerIMAGELIFETP() { }
    }
    /// <summary>
    /// Water here uses "WaterImprovedAccess" while sanitation uses "SanitationAccessImproved"; the
    /// word order differs between the two, and the strings are used as written.
    /// </summary>
    [Table("SeriesWaterImprovedAccessPerIMAGELIFETP")]
    class SeriesWaterImprovedAccessPerIMAGELIFETP : Series
    {
        public SeriesWaterImprovedAccessPerIMAGELIFETP() { }
    }
    //IMAGE TECH TP
    [Table("SeriesElectricityAccessPerIMAGETECHTP")]
    class SeriesElectricityAccessPerIMAGETECHTP : Series
    {
        public SeriesElectricityAccessPerIMAGETECHTP() { }
    }
    [Table("SeriesSanitationAccessImprovedPerIMAGETECHTP")]
    class SeriesSanitationAccessImprovedPerIMAGETECHTP : Series
    {
        public SeriesSanitationAccessImprovedPerIMAGETECHTP() { }
    }
    /// <summary>
    /// The TECH TP water table follows the same naming as the LIFE TP one, with only the suffix
    /// changed.
    /// </summary>
    [Table("SeriesWaterImprovedAccessPerIMAGETECHTP")]
    class SeriesWaterImprovedAccessPerIMAGETECHTP : Series
    {
        public SeriesWaterImprovedAccessPerIMAGETECHTP() { }
    }
    //IMAGE REF TP
    [Table("SeriesElectricityAccessPerIMAGEREFTP")]
    class SeriesElectricityAccessPerIMAGEREFTP : Series
    {
        public SeriesElectricityAccessPerIMAGEREFTP() { }
    }
    [Table("SeriesSanitationAccessImprovedPerIMAGEREFTP")]
    class SeriesSanitationAccessImprovedPerIMAGEREFTP : Series
    {
        public SeriesSanitationAccessImprovedPerIMAGEREFTP() { }
    }
    /// <summary>
    /// Unlike the LIFE TP and TECH TP water tables, this name uses "Millions" in place of "Per", in
    /// both the table string and the class name.
    /// </summary>
    [Table("SeriesWaterImprovedAccessMillionsIMAGEREFTP")]
    class SeriesWaterImprovedAccessMillionsIMAGEREFTP : Series
    {
        public SeriesWaterImprovedAccessMillionsIMAGEREFTP() { }
    }

    //IMAGE REF 1.5 C
    [Table("SeriesElectricityAccessPerIMAGEREF1P5C")]
    class SeriesElectricityAccessPerIMAGEREF1P5C : Series
    {
        /// <summary>
        /// The REF 1.5 C group has only the electricity and sanitation tables; table string and
        /// class name match exactly.
        /// </summary>
        public SeriesElectricityAccessPerIMAGEREF1P5C() { }
    }
    [Table("SeriesSanitationAccessImprovedPerIMAGEREF1P5C")]
    class SeriesSanitationAccessImprovedPerIMAGEREF1P5C : Series
    {
        /// <summary>
        /// Last type in the file; like all the others, it inherits all of its behaviour from
        /// Series.
        /// </summary>
        public SeriesSanitationAccessImprovedPerIMAGEREF1P5C() { }
    }
}
