/*
 * Maps another set of database tables to empty Series subclasses, one class per table, with the
 * Table attribute holding each exact table name. The classes carry no members or state of their
 * own and do not refer to each other, so the order of declaration has no effect.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data {
    /// <summary>
    /// Each class name copies the letter case of its table string. So "SeriesAGMeatIm" keeps
    /// capital AG, while "SeriesAgCropImportValue%GDPFAOTrade" further down keeps Ag; match the
    /// attribute string exactly when adding to this file.
    /// </summary>
    [Table("SeriesAGFruVegEx")]
    class SeriesAGFruVegEx : Series {
    }

    [Table("SeriesAGMeatImportsFAO")]
    class SeriesAGMeatImportsFAO : Series {
    }

    [Table("SeriesAGMeatExportsFAO")]
    class SeriesAGMeatExportsFAO : Series {
    }

    /// <summary>
    /// SeriesAGMeatIm and SeriesAGMeatImportsFAO are separate tables with separate classes even
    /// though their names begin alike. Each class is tied only to the table named in its own
    /// attribute.
    /// </summary>
    [Table("SeriesAGMeatIm")]
    class SeriesAGMeatIm : Series {
    }

    [Table("SeriesAGMeatEx")]
    class SeriesAGMeatEx : Series {
    }

    [Table("SeriesAGCropDomesticSupplyFAO")]
    class SeriesAGCropDomesticSupplyFAO : Series {
    }

    [Table("SeriesAGMeatDomesticSupplyFAO")]
    class SeriesAGMeatDomesticSupplyFAO : Series {
    }

    [Table("SeriesAGCropImportQuantityFAOTrade")]
    class SeriesAGCropImportQuantityFAOTrade : Series {
    }

    [Table("SeriesAGCropExportQuantityFAOTrade")]
    class SeriesAGCropExportQuantityFAOTrade : Series {
    }

    /// <summary>
    /// As elsewhere, '%' is removed for the class name only, so this table becomes class
    /// SeriesAgCropImportValueGDPFAOTrade while the attribute keeps the sign.
    /// </summary>
    [Table("SeriesAgCropImportValue%GDPFAOTrade")]
    class SeriesAgCropImportValueGDPFAOTrade : Series {
    }

    [Table("SeriesAgCropExportValue%GDPFAOTrade")]
    class SeriesAgCropExportValueGDPFAOTrade : Series {
    }

    [Table("SeriesAGMeatImportQuantityFAOTrade")]
    class SeriesAGMeatImportQuantityFAOTrade : Series {
    }

    [Table("SeriesAGMeatExportQuantityFAOTrade")]
    class SeriesAGMeatExportQuantityFAOTrade : Series {
    }

    [Table("SeriesAgMeatImportValue%GDPFAOTrade")]
    class SeriesAgMeatImportValueGDPFAOTrade : Series {
    }

    [Table("SeriesAgMeatExportValue%GDPFAOTrade")]
    class SeriesAgMeatExportValueGDPFAOTrade : Series {
    }

    [Table("SeriesAgFishImportQuantityFAOTrade")]
    class SeriesAgFishImportQuantityFAOTrade : Series {
    }

    [Table("SeriesAgFishExportQuantityFAOTrade")]
    class SeriesAgFishExportQuantityFAOTrade : Series {
    }

    [Table("SeriesAgFishImportValue%GDPFAOTrade")]
    class SeriesAgFishImportValueGDPFAOTrade : Series {
    }

    [Table("SeriesAgFishExportValue%GDPFAOTrade")]
    class SeriesAgFishExportValueGDPFAOTrade : Series {
    }

    [Table("SeriesWaterAnRenResources")]
    class SeriesWaterAnRenResources : Series {
    }

    /// <summary>
    /// The Old variant is its own table, and the class name keeps that suffix so it can sit beside
    /// SeriesWaterAnRenResources in the same namespace.
    /// </summary>
    [Table("SeriesWaterAnRenResourcesOld")]
    class SeriesWaterAnRenResourcesOld : Series {
    }

    [Table("SeriesWaterAnWithdrawals")]
    class SeriesWaterAnWithdrawals : Series {
    }

    [Table("SeriesMalnCaloricDistribution")]
    class SeriesMalnCaloricDistribution : Series {
    }

    [Table("SeriesMalnMinNutrRequired")]
    class SeriesMalnMinNutrRequired : Series {
    }

    [Table("SeriesPotArableLandEitelbergHigh")]
    class SeriesPotArableLandEitelbergHigh : Series {
    }

    [Table("SeriesYieldIntWtMueller")]
    class SeriesYieldIntWtMueller : Series {
    }

    /// <summary>
    /// The next sixteen classes form four groups of four tables. Each group uses the same four base
    /// names with a different ending (LIFETP, TECHTP, REFTP, REF1P5C), so another group would need
    /// four more classes.
    /// </summary>
    [Table("SeriesAgriculturalProductionIMAGELIFETP")]
    class SeriesAgriculturalProductionIMAGELIFETP : Series {
    }

    [Table("SeriesLandcoverCroplandIMAGELIFETP")]
    class SeriesLandcoverCroplandIMAGELIFETP : Series {
    }

    [Table("SeriesYieldcerealCropYieldperHectareIMAGELIFETP")]
    class SeriesYieldcerealCropYieldperHectareIMAGELIFETP : Series {
    }

    [Table("SeriesFooddemandCaloriesIMAGELIFETP")]
    class SeriesFooddemandCaloriesIMAGELIFETP : Series {
    }

    [Table("SeriesAgriculturalProductionIMAGETECHTP")]
    class SeriesAgriculturalProductionIMAGETECHTP : Series {
    }

    [Table("SeriesLandcoverCroplandIMAGETECHTP")]
    class SeriesLandcoverCroplandIMAGETECHTP : Series {
    }

    [Table("SeriesYieldcerealCropYieldperHectareIMAGETECHTP")]
    class SeriesYieldcerealCropYieldperHectareIMAGETECHTP : Series {
    }

    [Table("SeriesFooddemandCaloriesIMAGETECHTP")]
    class SeriesFooddemandCaloriesIMAGETECHTP : Series {
    }

    [Table("SeriesAgriculturalProductionIMAGEREFTP")]
    class SeriesAgriculturalProductionIMAGEREFTP : Series {
    }

    [Table("SeriesLandcoverCroplandIMAGEREFTP")]
    class SeriesLandcoverCroplandIMAGEREFTP : Series {
    }

    [Table("SeriesYieldcerealCropYieldperHectareIMAGEREFTP")]
    class SeriesYieldcerealCropYieldperHectareIMAGEREFTP : Series {
    }

    [Table("SeriesFooddemandCaloriesIMAGEREFTP")]
    class SeriesFooddemandCaloriesIMAGEREFTP : Series {
    }

    [Table("SeriesAgriculturalProductionIMAGEREF1P5C")]
    class SeriesAgriculturalProductionIMAGEREF1P5C : Series {
    }

    [Table("SeriesLandcoverCroplandIMAGEREF1P5C")]
    class SeriesLandcoverCroplandIMAGEREF1P5C : Series {
    }

    [Table("SeriesYieldcerealCropYieldperHectareIMAGEREF1P5C")]
    class SeriesYieldcerealCropYieldperHectareIMAGEREF1P5C : Series {
    }

    [Table("SeriesFooddemandCaloriesIMAGEREF1P5C")]
    class SeriesFooddemandCaloriesIMAGEREF1P5C : Series {
    }

    [Table("SeriesExoLDCROP")]
    class SeriesExoLDCROP : Series {
    }

    /// <summary>
    /// The last two tables keep the Exo prefix in both table and class name. As with every class
    /// here, nothing but the attribute string links the type to its data.
    /// </summary>
    [Table("SeriesExoYL")]
    class SeriesExoYL : Series {
    }
}
