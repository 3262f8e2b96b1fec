/*
 * Binds each of a long list of database tables to its own class. Every class here is empty, so all
 * of its columns and behaviour come from Series, and the Table attribute supplies the exact table
 * name it maps to. The types share one base and add nothing of their own, so code written against
 * Series can treat any of them alike. The only thing that sets one apart from another is the table
 * it reads or writes. No class refers to another or holds state, so the order of declaration has
 * no effect.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data {
    /// <summary>
    /// Where a table name has no '%' character, as here, the class name matches it exactly. The
    /// attribute still fixes the name, so renaming the class alone leaves the mapping unchanged.
    /// </summary>
    [Table("SeriesVehiclesper1000")]
    class SeriesVehiclesper1000 : Series {
    }

    /// <summary>
    /// '%' cannot appear in a C# identifier, so the class name drops it: table
    /// "SeriesExportGoodSer%" becomes class SeriesExportGoodSer, and only the attribute string
    /// carries the real name.
    /// </summary>
    [Table("SeriesExportGoodSer%")]
    class SeriesExportGoodSer : Series {
    }

    [Table("SeriesImportGoodSer%")]
    class SeriesImportGoodSer : Series {
    }

    [Table("SeriesAIDRec%GNI")]
    class SeriesAIDRecGNI : Series {
    }

    /// <summary>
    /// Text after the '%' is kept and only the sign is removed, so table "SeriesXCurActBal%GDP"
    /// becomes class SeriesXCurActBalGDP.
    /// </summary>
    [Table("SeriesXCurActBal%GDP")]
    class SeriesXCurActBalGDP : Series {
    }

    [Table("SeriesVaddAg%")]
    class SeriesVaddAg : Series {
    }

    [Table("SeriesVaddMan%")]
    class SeriesVaddMan : Series {
    }

    [Table("SeriesVaddInd%")]
    class SeriesVaddInd : Series {
    }

    [Table("SeriesVaddSer%")]
    class SeriesVaddSer : Series {
    }

    [Table("SeriesVaddICT%GDP")]
    class SeriesVaddICTGDP : Series {
    }

    [Table("SeriesIncBelow1D25c%WDI2011")]
    class SeriesIncBelow1D25cWDI2011 : Series {
    }

    /// <summary>
    /// This table and "SeriesXWorkerRemitPaid%GDP" below are separate tables. The second class ends
    /// in GDP so the two names stay distinct once '%' is removed, since two classes in one
    /// namespace cannot share a name.
    /// </summary>
    [Table("SeriesXWorkerRemitPaid")]
    class SeriesXWorkerRemitPaid : Series {
    }

    [Table("SeriesXWorkerRemitPaid%GDP")]
    class SeriesXWorkerRemitPaidGDP : Series {
    }

    [Table("SeriesXWorkerRemitReceived")]
    class SeriesXWorkerRemitReceived : Series {
    }

    [Table("SeriesXWorkerRemitReceived%GDP")]
    class SeriesXWorkerRemitReceivedGDP : Series {
    }

    [Table("SeriesExportsMerchandise")]
    class SeriesExportsMerchandise : Series {
    }

    [Table("SeriesExportsMerchandise%GDP")]
    class SeriesExportsMerchandiseGDP : Series {
    }

    [Table("SeriesImportsMerchandise")]
    class SeriesImportsMerchandise : Series {
    }

    [Table("SeriesImportsMerchandise%GDP")]
    class SeriesImportsMerchandiseGDP : Series {
    }

    [Table("SeriesExportServices")]
    class SeriesExportServices : Series {
    }

    [Table("SeriesExportServices%GDP")]
    class SeriesExportServicesGDP : Series {
    }

    [Table("SeriesImportServices")]
    class SeriesImportServices : Series {
    }

    [Table("SeriesImportServices%GDP")]
    class SeriesImportServicesGDP : Series {
    }

    [Table("SeriesArmsImp%TotImp")]
    class SeriesArmsImpTotImp : Series {
    }

    [Table("SeriesICTGoodsExport%ExpGoods")]
    class SeriesICTGoodsExportExpGoods : Series {
    }

    [Table("SeriesICTGoodsImport%ImpGoods")]
    class SeriesICTGoodsImportImpGoods : Series {
    }

    [Table("SeriesICTSerExport%ExpSer")]
    class SeriesICTSerExportExpSer : Series {
    }

    [Table("SeriesICTSerImport%ImpSer")]
    class SeriesICTSerImportImpSer : Series {
    }

    [Table("SeriesOresMetsEx%MerchEx")]
    class SeriesOresMetsExMerchEx : Series {
    }

    [Table("SeriesOresMetsIm%MerchIm")]
    class SeriesOresMetsImMerchIm : Series {
    }

    [Table("SeriesHouseCon%GDP")]
    class SeriesHouseConGDP : Series {
    }

    [Table("SeriesGovCon%GDP")]
    class SeriesGovConGDP : Series {
    }

    [Table("SeriesInvestGrCapForm%GDP")]
    class SeriesInvestGrCapFormGDP : Series {
    }

    [Table("SeriesGDPInformal%Elgin")]
    class SeriesGDPInformalElgin : Series {
    }

    [Table("SeriesGDPInformal%Blended")]
    class SeriesGDPInformalBlended : Series {
    }

    /// <summary>
    /// These nine tables share one prefix and differ only in the text around '%'. Each still needs
    /// its own class, because a class maps to exactly one table.
    /// </summary>
    [Table("SeriesLaborInformalInfSec%TotalInformal")]
    class SeriesLaborInformalInfSecTotalInformal : Series {
    }

    [Table("SeriesLaborInformalFemale%InformalSec")]
    class SeriesLaborInformalFemaleInformalSec : Series {
    }

    [Table("SeriesLaborInformalMale%InformalSec")]
    class SeriesLaborInformalMaleInformalSec : Series {
    }

    [Table("SeriesLaborInformalHH%TotalInformal")]
    class SeriesLaborInformalHHTotalInformal : Series {
    }

    [Table("SeriesLaborInformalFemale%HHInformal")]
    class SeriesLaborInformalFemaleHHInformal : Series {
    }

    [Table("SeriesLaborInformalMale%HHInformal")]
    class SeriesLaborInformalMaleHHInformal : Series {
    }

    [Table("SeriesLaborInformalFormSec%TotalInformal")]
    class SeriesLaborInformalFormSecTotalInformal : Series {
    }

    [Table("SeriesLaborInformalFemale%FormalSec")]
    class SeriesLaborInformalFemaleFormalSec : Series {
    }

    [Table("SeriesLaborInformalMale%FormalSec")]
    class SeriesLaborInformalMaleFormalSec : Series {
    }

    [Table("SeriesGovSSWelBen%Exp")]
    class SeriesGovSSWelBenExp : Series {
    }

    [Table("SeriesGovtPension%GDP")]
    class SeriesGovtPensionGDP : Series {
    }

    [Table("SeriesTaxCorp%Tot")]
    class SeriesTaxCorpTot : Series {
    }

    [Table("SeriesTaxSocSec%CurRev")]
    class SeriesTaxSocSecCurRev : Series {
    }

    [Table("SeriesTaxGoodSer%CurRev")]
    class SeriesTaxGoodSerCurRev : Series {
    }

    [Table("SeriesTotRev%GDPIMF")]
    class SeriesTotRevGDPIMF : Series {
    }

    [Table("SeriesGovRevOECD%GDP")]
    class SeriesGovRevOECDGDP : Series {
    }

    [Table("SeriesGovtCalcRevTot%GDP")]
    class SeriesGovtCalcRevTotGDP : Series {
    }

    [Table("SeriesGovtCurRev%GDP")]
    class SeriesGovtCurRevGDP : Series {
    }

    [Table("SeriesGovtCalcRevCen%GDP")]
    class SeriesGovtCalcRevCenGDP : Series {
    }

    [Table("SeriesGovtGenRev%GDPFM")]
    class SeriesGovtGenRevGDPFM : Series {
    }

    [Table("SeriesGovTotalOutlays%GDP")]
    class SeriesGovTotalOutlaysGDP : Series {
    }

    [Table("SeriesGovtCalcExpendTot%GDP")]
    class SeriesGovtCalcExpendTotGDP : Series {
    }

    [Table("SeriesGovExpense%GDP")]
    class SeriesGovExpenseGDP : Series {
    }

    [Table("SeriesGovtCalcExpendCen%GDP")]
    class SeriesGovtCalcExpendCenGDP : Series {
    }

    [Table("SeriesGovtGenExp%GDPFM")]
    class SeriesGovtGenExpGDPFM : Series {
    }

    [Table("SeriesXWBLoans%GDP")]
    class SeriesXWBLoansGDP : Series {
    }

    [Table("SeriesXIMFCredit%GDP")]
    class SeriesXIMFCreditGDP : Series {
    }

    [Table("SeriesXDEBTPPG%GDP")]
    class SeriesXDEBTPPGGDP : Series {
    }

    [Table("SeriesXDEBTPNG%GDP")]
    class SeriesXDEBTPNGGDP : Series {
    }

    /// <summary>
    /// SeriesXDEBT and SeriesXDEBT%GDP follow the same pattern as the remittance pair: the plain
    /// class name maps to the table without a suffix.
    /// </summary>
    [Table("SeriesXDEBT")]
    class SeriesXDEBT : Series {
    }

    [Table("SeriesXDEBT%GDP")]
    class SeriesXDEBTGDP : Series {
    }

    [Table("SeriesAidRecGrant%Total")]
    class SeriesAidRecGrantTotal : Series {
    }

    [Table("SeriesAidRecGrant%TotRev")]
    class SeriesAidRecGrantTotRev : Series {
    }

    /// <summary>
    /// Three debt tables differ only in their endings, and removing '%' yields SeriesGovtDebtGDP,
    /// SeriesGovtDebtGDPIMF and SeriesGovtDebtGenGDPIMF, which are still unique. When adding a
    /// class, check that the stripped name does not clash, since tables "A%B" and "AB" would both
    /// produce class AB.
    /// </summary>
    [Table("SeriesGovtDebt%GDP")]
    class SeriesGovtDebtGDP : Series {
    }

    [Table("SeriesGovtDebt%GDPIMF")]
    class SeriesGovtDebtGDPIMF : Series {
    }

    [Table("SeriesGovtDebtGen%GDPIMF")]
    class SeriesGovtDebtGenGDPIMF : Series {
    }

    [Table("SeriesXFDIInflows%GDP")]
    class SeriesXFDIInflowsGDP : Series {
    }

    [Table("SeriesXFDIOutflows%GDP")]
    class SeriesXFDIOutflowsGDP : Series {
    }

    [Table("SeriesXPortBonds%GDP")]
    class SeriesXPortBondsGDP : Series {
    }

    [Table("SeriesXPortEquity%GDP")]
    class SeriesXPortEquityGDP : Series {
    }

    [Table("SeriesXReserves%GDP")]
    class SeriesXReservesGDP : Series {
    }

    [Table("SeriesXFlowsIBRD%GDP")]
    class SeriesXFlowsIBRDGDP : Series {
    }

    [Table("SeriesXFlowsIDA%GDP")]
    class SeriesXFlowsIDAGDP : Series {
    }

    [Table("SeriesXFlowsIMFCon%GDP")]
    class SeriesXFlowsIMFConGDP : Series {
    }

    [Table("SeriesXFlowsIMFNonCon%GDP")]
    class SeriesXFlowsIMFNonConGDP : Series {
    }

    [Table("SeriesPopForeign%")]
    class SeriesPopForeign : Series {
    }

    [Table("SeriesXIncPayments%GDP")]
    class SeriesXIncPaymentsGDP : Series {
    }

    [Table("SeriesXIncReceipts%GDP")]
    class SeriesXIncReceiptsGDP : Series {
    }

    /// <summary>
    /// Classes declared without an access modifier, like all of these, are internal, so only code
    /// in this assembly can name them directly.
    /// </summary>
    [Table("SeriesIncShareL20%")]
    class SeriesIncShareL20 : Series {
    }

    [Table("SeriesGINIExtended")]
    class SeriesGINIExtended : Series {
    }

    [Table("SeriesIncBelow2Dollar%PovCal2015")]
    class SeriesIncBelow2DollarPovCal2015 : Series {
    }

    [Table("SeriesIncBelow1D90c%WDI")]
    class SeriesIncBelow1D90cWDI : Series {
    }

    [Table("SeriesIncBelow1D90c%Povcal")]
    class SeriesIncBelow1D90cPovcal : Series {
    }

    [Table("SeriesIncBelow2D15c%")]
    class SeriesIncBelow2D15c : Series {
    }

    [Table("SeriesIncBelow3D65c%")]
    class SeriesIncBelow3D65c : Series {
    }

    /// <summary>
    /// New tables are added the same way: an empty Series subclass with the exact table string, '%'
    /// and letter case included, in the attribute. A typo there changes which table the class
    /// points to, and the compiler does not catch it.
    /// </summary>
    [Table("SeriesIncBelow6D85c%")]
    class SeriesIncBelow6D85c : Series {
    }

}
