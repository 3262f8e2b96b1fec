using System.Text.RegularExpressions;

namespace IFs.Data.Make;

/// <summary>One made-up country: 2015 population in millions, GDP in billion dollars, GDP per
/// capita at PPP in thousand dollars, a development level 0..1 and land in million hectares, its
/// Correlates of War code, and the region it lies in where that is another country's.</summary>
internal record Country(string Name, string Fips, double Pop, double Gdp, double GdpPcp, double Dev, double Land, string Cow, string Region = null);

/// <summary>
/// The small world: seven regions, each a country, in four continental groups, with two more
/// countries in China's region; the dimensions of DATA/IFs.grp, the variable dictionary of
/// IFSVAR.txt and the regression names of REGRESSIONS.txt, and the
/// plain rules that give every series and table cell its value.
/// </summary>
internal static class World
{
    internal const int FirstHistory = 1960, LastHistory = 2015, LastForecast = 2100, NCohorts = 21;

    /// <summary>Region ids are the positions here, from 1, in alphabetical order of the names (the
    /// forecast walks growth rates sorted by name along the region ids). The model looks some
    /// names up.</summary>
    internal static readonly Country[] Countries =
    {
        new("China", "CH", 1300, 8570, 13.5, 0.55, 926, "CHN"),
        new("India", "IN", 1310, 2100, 5.7, 0.35, 297, "IND"),
        new("Japan", "JA", 127, 5900, 37, 0.95, 36, "JPN"),
        new("Netherlands", "NL", 17, 830, 47, 0.98, 3.4, "NTH"),
        new("Nigeria", "NI", 181, 500, 5.6, 0.2, 91, "NIG"),
        new("Sweden", "SW", 9.8, 500, 48, 0.97, 41, "SWD"),
        new("United States of America", "US", 321, 17000, 53, 1.0, 915, "USA"),
    };

    /// <summary>Countries the model names that lie in a region of the list above; their values add
    /// to that region's (China's region: 1375 million people, GDP 10500).</summary>
    internal static readonly Country[] Members =
    {
        new("Korea, Republic of", "KS", 51, 1400, 36, 0.9, 10, "ROK", "China"),
        new("Taiwan, China", "TW", 24, 530, 47, 0.9, 4, "TAW", "China"),
    };

    /// <summary>Every country of the world, the regions first.</summary>
    internal static readonly Country[] AllCountries = Countries.Concat(Members).ToArray();

    /// <summary>Groups and their members by region id; every group needs at least one member.</summary>
    internal static readonly (string Name, int[] Members)[] Groups =
    {
        ("World", new[] { 1, 2, 3, 4, 5, 6, 7 }),
        ("Africa", new[] { 5 }),
        ("Americas", new[] { 7 }),
        ("Asia", new[] { 1, 2, 3 }),
        ("Europe", new[] { 4, 6 }),
        ("OECD", new[] { 3, 4, 6, 7 }),
        ("WB Developing Economies", new[] { 1, 2, 5 }),
        ("WHO Afro D", new[] { 5 }),
        ("WHO Amro A", new[] { 7 }),
        ("WHO Euro A", new[] { 4, 6 }),
        ("WHO Searo D", new[] { 2 }),
        ("WHO Wpro A", new[] { 3 }),
        ("WHO Wpro B", new[] { 1 }),
    };

    /// <summary>Dimension id to bucket names (ids 2.. from IFs.grp).</summary>
    internal static Dictionary<int, string[]> Dimensions = new();
    /// <summary>IFSVAR.txt: name, type, dimensions 1-3, the base value of a parameter, minimum and
    /// maximum ("-" for none) and the display name where it is not the name.</summary>
    internal static List<(string Name, int Type, int D1, int D2, int D3, double? Base, double? Min, double? Max, string Display)> Variables = new();
    internal static List<(string Name, string[] Inputs)> Regressions = new();
    /// <summary>GLOBALPARAMETERS.txt: global parameters the code reads by name, spelled as it reads
    /// them, with a value where the variable has no base value.</summary>
    internal static Dictionary<string, (string Spelling, double? Value)> Parameters = new(StringComparer.OrdinalIgnoreCase);

    internal static void Load()
    {
        var lines = File.ReadAllLines("../DATA/IFs.grp");
        for (int i = 1; i < lines.Length; i++)
            Dimensions[i + 1] = lines[i].Split(',').Skip(1).Select(s => s.Trim()).ToArray();
        foreach (var l in File.ReadAllLines("IFSVAR.txt").Where(l => l.Length > 0))
        {
            var f = l.Split(' ', 9);
            double? Num(string s) => s == "-" ? null : double.Parse(s);
            Variables.Add((f[0], int.Parse(f[1]), int.Parse(f[2]), int.Parse(f[3]), int.Parse(f[4]),
                Num(f[5]), Num(f[6]), Num(f[7]), f.Length > 8 ? f[8] : f[0]));
        }
        foreach (var f in File.ReadAllLines("GLOBALPARAMETERS.txt").Where(l => l.Length > 0).Select(l => l.Split(' ')))
            Parameters[f[0]] = (f[0], f.Length > 1 ? double.Parse(f[1]) : null);
        foreach (var l in File.ReadAllLines("REGRESSIONS.txt").Where(l => l.Length > 0))
        {
            var f = l.Split('\t');
            // Names the code completes at run time: a year in brackets, a cohort, a car or truck type.
            IEnumerable<string> names =
                f[0].EndsWith("(") ? from y in new[] { "2015", "MostRecent", "MOSTRECENT" } from s in new[] { ")", ") Log", ") - log", ") Logarithmic", ") Lin", ") Linear", ") - linear", ") Cubic", ") Quadratic" } select f[0] + y + s
                : f[0].EndsWith("Cohort") ? Enumerable.Range(1, 6).Select(i => f[0] + i)
                : f[0] == "CarsTot Versus Cars" ? Dimensions[11].Select(b => f[0] + b)
                : f[0] == "TrucksTot Versus Trucks" ? Dimensions[12].Select(b => f[0] + b)
                : new[] { f[0] };
            foreach (var n in names.Where(n => !Regressions.Any(r => r.Name == n))) Regressions.Add((n, f.Skip(1).Where(s => s.Length > 0).ToArray()));
        }
    }

    /// <summary>Lower age of cohort k (1 = 0-4, 2 = 5-9, ... 21 = 100+; 0 = infants).</summary>
    static int AgeOf(int k) => k <= 1 ? 0 : 5 * (k - 1);

    /// <summary>Share of the population in cohort k: younger populations where development is low.</summary>
    internal static double CohortShare(Country c, int k)
    {
        double Weight(int j) => Math.Exp(-(0.035 * (1 - c.Dev) + 0.004) * AgeOf(j)) * (AgeOf(j) < 60 ? 1 : Math.Exp(-0.08 * (AgeOf(j) - 60)));
        double total = Enumerable.Range(1, NCohorts).Sum(Weight);
        return k == 0 ? Weight(1) / total / 5 : Weight(k) / total;
    }

    /// <summary>Annual death rate per person in cohort k.</summary>
    internal static double DeathRate(Country c, int k) =>
        k == 0 ? 0.004 + 0.06 * (1 - c.Dev) : Math.Min(0.5, 0.0004 * (1 + 2 * (1 - c.Dev)) * Math.Exp(0.085 * Math.Max(0, AgeOf(k) - 10)));

    /// <summary>Survivors to the end of cohort k out of 100000 births (a life table's l), with the
    /// death rates scaled by the given factor; cohort 0 spans 1 year, 1 four and the others five.</summary>
    internal static double Survivors(Country c, int k, double factor) =>
        100000 * Enumerable.Range(0, k + 1).Aggregate(1.0, (l, j) => l * (1 - Math.Min(0.9, (j == 0 ? 1 : j == 1 ? 4 : 5) * factor * DeathRate(c, j))));

    /// <summary>Births per woman a year in cohort k; five times the sum is the fertility rate.</summary>
    internal static double BirthRate(Country c, int k)
    {
        double tfr = 1.5 + 4.0 * (1 - c.Dev) * (1 - c.Dev);
        int age = AgeOf(k);
        return age < 15 || age > 45 ? 0 : tfr / 5 * Math.Exp(-Math.Pow((age - 27) / 9.0, 2)) / 2.2;
    }

    /// <summary>Energy production by type (the series whose names start so, whatever their source)
    /// and energy exports and imports, and the other renewables' annual production potential
    /// (RESORRENEW), in billion barrels of oil equivalent a year, by region in the order above
    /// (none for the member countries); trade is balanced within the world.</summary>
    static readonly Dictionary<string, double[]> Energy = new()
    {
        ["ENPOIL"] = new[] { 1.5, 0.3, 0.003, 0.01, 0.75, 0, 4.5 },
        ["ENPGAS"] = new[] { 0.9, 0.2, 0.02, 0.3, 0.3, 0, 4.3 },
        ["ENPCOAL"] = new[] { 12.0, 2.8, 0, 0, 0, 0, 3.0 },
        ["ENPHYD"] = new[] { 0.75, 0.1, 0.05, 0, 0.005, 0.05, 0.15 },
        ["ENPNUC"] = new[] { 0.1, 0.03, 0.03, 0.003, 0, 0.1, 0.55 },
        ["ENPGEO"] = new[] { 0.01, 0, 0.02, 0, 0, 0, 0.02 },
        ["ENPSOLAR"] = new[] { 0.05, 0.01, 0.03, 0.003, 0, 0, 0.02 },
        ["ENPPHOTO"] = new[] { 0.05, 0.01, 0.03, 0.003, 0, 0, 0.02 },
        ["ENPWIND"] = new[] { 0.1, 0.03, 0.005, 0.005, 0, 0.01, 0.1 },
        ["ENPTIDEWAVE"] = new double[7],
        ["ENX"] = new[] { 0.05, 0.05, 0, 0.3, 0.85, 0.05, 2.7 },
        ["ENM"] = new[] { 0.55, 0.85, 1.85, 0.5, 0.04, 0.19, 0.02 },
        ["RESORRENEW"] = new[] { 2.0, 1.0, 0.5, 0.1, 0.5, 0.2, 2.0 },
    };

    /// <summary>Value of a history series in a year: its 2015 level moved back by its growth rate.</summary>
    internal static double? Series(string name, Country c, int year)
    {
        var (level, growth) = Level(name, c);
        double v = level * Math.Pow(1 + growth, year - LastHistory);
        return Percent.IsMatch(name) ? Math.Min(v, 100) : v;
    }

    static readonly Regex Percent = new("%|Pcnt|Percent|Rate|Shr|Share|Access|Enroll|Prevalence|Literacy|Lit\\b", RegexOptions.IgnoreCase);

    /// <summary>2015 level and annual growth of a series, by the plain meaning of its name.</summary>
    static (double Level, double Growth) Level(string name, Country c)
    {
        string n = name.StartsWith("Series") ? name.Substring(6) : name;
        double rich = 0.3 + c.Dev, poor = 1.3 - c.Dev, popGr = 0.004 + 0.025 * (1 - c.Dev);
        var energy = Energy.FirstOrDefault(e => n.StartsWith(e.Key)).Value;
        if (energy != null) return (c.Region == null ? energy[Array.IndexOf(Countries, c)] : 0, 0.01);
        switch (n)
        {
            case "LABPARR_Male": return (72, 0);
            case "LABPARR_Female": return (35 + 20 * c.Dev, 0.003);
            case "POP": case "ExoPOP": return (c.Pop, popGr);
            case "GDP": case "GDP2011": case "GDPMER": return (c.Gdp, 0.03);
            case "GDPPCP": case "GDP2011PCPPP": case "ExoGDPPCP": return (c.GdpPcp, 0.02);
            case "LIFEXP_Male": return (55 + 25 * c.Dev, 0.002);
            case "LIFEXP_Female": return (59 + 25 * c.Dev, 0.002);
            case "TFR": case "ExoTFR": return (1.5 + 4 * poor * poor / 1.7, -0.01);
            case "CBR": return (10 + 30 * poor, -0.01);
            case "CDR": return (7 + 5 * poor, -0.005);
            case "INFMOR": return (4 + 80 * (1 - c.Dev), -0.02);
            case "POPURBAN": return (30 + 50 * c.Dev, 0.005);
            case "LANDAREA": case "LandTotal": return (c.Land, 0);
            case "LD_Crop": return (c.Land * 0.12, 0.002);
            case "LD_Grazing": return (c.Land * 0.2, 0);
            case "LD_Forest": return (c.Land * 0.3, -0.002);
            case "LD_Urban": return (c.Land * 0.02, 0.01);
            case "LD_Other": return (c.Land * 0.36, 0);
            case "HIVRATE": return (0.1 + 2 * (1 - c.Dev), 0);
            case "AIDSDTHS": return (c.Pop * 0.001 * (1.1 - c.Dev), -0.02);
            case "GINIExtended": return (30 + 20 * (1 - c.Dev), 0);
            case "IncBelow3D20cPovcal": return (60 * poor * poor / 1.7, -0.02);
            case "GovConGDP": return (12 + 8 * c.Dev, 0);
            case "GovtMilGDP": return (1.5 + c.Dev, 0);
            case "GDP2005PCPPP": return (c.GdpPcp * 1000, 0.02);
            // Government and external finance in percent of GDP, taxes in percent of revenue.
            case "GovTotalOutlaysGDP": case "GovtCalcExpendTotGDP": case "GovExpenseGDP": case "GovtGenExpGDPFM": return (25 + 20 * c.Dev, 0);
            case "GovtCalcExpendCenGDP": return (17 + 13 * c.Dev, 0);
            case "GovtCalcHealthCenGDP": case "GovtCalcEdCenGDP": return (3.5 * rich, 0);
            case "TotRevGDPIMF": case "GovtCalcRevTotGDP": case "GovRevOECDGDP": case "GovtCurRevGDP": case "GovtGenRevGDPFM": return (20 + 20 * c.Dev, 0);
            case "GovtCalcRevCenGDP": return (15 + 13 * c.Dev, 0);
            case "TaxCorpTot": return (25 - 10 * c.Dev, 0);
            case "TaxSocSecCurRev": return (5 + 25 * c.Dev, 0);
            case "TaxGoodSerCurRev": return (40 - 15 * c.Dev, 0);
            case "GovtPensionGDP": return (1 + 8 * c.Dev, 0);
            case "GovtDebtGDP": case "GovtDebtGDPIMF": case "GovtDebtGenGDPIMF": return (40 + 50 * c.Dev, 0);
            case "XDEBTPPGGDP": return (8 + 12 * c.Dev, 0);
            case "XDEBTPNGGDP": return (5 + 25 * c.Dev, 0);
            case "XWBLoansGDP": case "XIMFCreditGDP": return (3 * Math.Max(0, 0.6 - c.Dev), 0);
            case "XFlowsIBRDGDP": case "XFlowsIDAGDP": case "XFlowsIMFConGDP": case "XFlowsIMFNonConGDP": return (0.3 * Math.Max(0, 0.6 - c.Dev), 0);
            case "XFDIInflowsGDP": return (2.5, 0);
            case "XFDIOutflowsGDP": return (0.5 + 2 * c.Dev, 0);
            case "XPortBondsGDP": case "XPortEquityGDP": return (0.5, 0);
            case "XReservesGDP": return (20 - 10 * c.Dev, 0);
            case "VaddMan": return (c.Gdp * 0.15, 0.03);
            // Value added by sector in percent of GDP (agriculture, industry and services add up to
            // 100; industry holds the manufactures above), and investment in percent of GDP.
            case "VaddAg": return (2 + 25 * (1 - c.Dev), 0);
            case "VaddInd": return (20 + 20 * (1 - c.Dev), 0);
            case "VaddSer": return (78 - 45 * (1 - c.Dev), 0);
            case "VaddICTGDP": return (3 + 3 * c.Dev, 0);
            case "InvestGrCapFormGDP": return (20 + 15 * (1 - c.Dev), 0);
            // Agricultural trade in percent of GDP.
            case "AgCropExportValueGDPFAOTrade": case "AgCropImportValueGDPFAOTrade": return (1, 0);
            case "AgMeatExportValueGDPFAOTrade": case "AgMeatImportValueGDPFAOTrade": return (0.3, 0);
            case "AgFishExportValueGDPFAOTrade": case "AgFishImportValueGDPFAOTrade": return (0.1, 0);
        }
        if (Regex.IsMatch(n, "^(Ex|Im)?(POP|Pop)") || n.EndsWith("POP") || n.Contains("Population")) return (c.Pop * (n == "POP" ? 1 : 0.1), popGr);
        if (Regex.IsMatch(n, "GDP.*(PC|PerCap)|PCPPP", RegexOptions.IgnoreCase)) return (c.GdpPcp, 0.02);
        if (Percent.IsMatch(n)) return (Math.Min(95, 20 + 60 * c.Dev) * (n.Contains("Fem") ? 0.9 : 1), 0.003);
        if (Regex.IsMatch(n, "Ratio|Index|Indx|Score|Scr", RegexOptions.IgnoreCase)) return (0.5 * rich, 0.002);
        // Shares of GDP (of GNI, of government revenue, of trade in goods and services) in percent.
        if (Regex.IsMatch(n, "GDP(WDI|SIPRI|IMF|FM)?$|GNI|GoodSer|TotRev|Informal|^aiddon$")) return (5 * rich, 0.003);
        if (Regex.IsMatch(n, "^(GDP|Gov|Ex|Im|Trade|Aid|Fdi|FDI|Invest|Cons|Mil|Debt|Remit)", RegexOptions.IgnoreCase)) return (c.Gdp * 0.05, 0.03);
        if (Regex.IsMatch(n, "^(En|AG|Ag|Wat|Water|Env|Emissions|Infra)", RegexOptions.IgnoreCase)) return (c.Pop * 0.05 * rich, 0.02);
        return (5 * rich, 0.005);
    }

    /// <summary>
    /// Value of a cell of a non-series table, from what the table holds (by its name) and what the
    /// column counts (cohort, age or sector columns); the row gives country, sex and cause.
    /// </summary>
    internal static double? Cell(string table, string column, Country c, int sex, int cause)
    {
        var m = Regex.Match(column, @"^(Cohort|Age|AgeGroup|p|R|Deaths|Pop)(\d+)$");
        int k = m.Success ? int.Parse(m.Groups[2].Value) : -1;
        // Cohort columns past the last cohort stay empty: the code reads every non-null one.
        if (m.Success && m.Groups[1].Value == "Cohort" && k > NCohorts) return null;
        if (table.StartsWith("PopAgeCohort") && k >= 0) return c.Pop * 500 * CohortShare(c, k);
        if (table.StartsWith("PopAgeSingle") && k >= 0) return c.Pop * 500 * CohortShare(c, k / 5 + 1) / 5;
        if (table.StartsWith("PopFertility") && k >= 0) return BirthRate(c, k);
        if (table.StartsWith("PopMortality") && k >= 0) return DeathRate(c, k) * 1000;
        if (table.StartsWith("HealthDetailedDeaths") && k >= 0) return DeathRate(c, k) / 15;
        if (table.StartsWith("HealthDetailed5Years")) return m.Success && m.Groups[1].Value == "Pop" ? c.Pop * 10 : 100;
        if (table.StartsWith("HealthYLD") && k >= 0) return 0.01 + 0.0005 * k;
        if (table.StartsWith("EducAttain")) return 25 * (table.Contains("NoEduc") ? 1 - c.Dev : c.Dev);
        if (table.StartsWith("PovRate") || table.StartsWith("PovAgeSex")) return 40 * (1 - c.Dev);
        // Mortality regressions: exp(Constant + terms) / 100 is the death rate; only the constant.
        if (table.StartsWith("HealthMortFactor")) return column == "Constant" ? -1 : 0;
        if (Regex.IsMatch(column, @"^Ints\d\d$")) return column[4] == column[5] ? 0.1 : 0.04;
        if (Regex.IsMatch(column, @"^(Capital|Land|SkilledLabor|UnSkilledLabor|UnskilledLabor)\d$")) return column.StartsWith("Land") ? 0.05 : 0.3;
        if (Regex.IsMatch(column, "Sector$")) return 0.1;
        if (table.Contains("Tariff")) return 5 * (1.2 - c.Dev);
        if (k >= 0 || column == "Total" || column == "All ages") return 40 + 10 * c.Dev;
        return 1;
    }
}
