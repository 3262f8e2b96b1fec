/*
 * Binds the inherited GTAPIOAgg layout to four tables, current and history, each plain and
 * energy-adjusted. The classes add no members.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    [Table("IFsIOCoefCalcCountry")]
    public class IFsIOCoefCalcCountry : GTAPIOAgg
    {
       
    }


    [Table("IFsIOCoefCalcCountryHist")]
    public class IFsIOCoefCalcCountryHist : GTAPIOAgg
    {

    }

    [Table("IFsIOCoefCalcCountryEnAdj")]
    public class IFsIOCoefCalcCountryEnAdj : GTAPIOAgg
    {

    }


    [Table("IFsIOCoefCalcCountryEnAdjHist")]
    public class IFsIOCoefCalcCountryEnAdjHist : GTAPIOAgg
    {

    }
}
