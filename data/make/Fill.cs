using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;
using Microsoft.EntityFrameworkCore;
using static IFs.Data.Make.Program;
using static IFs.Data.Make.World;

namespace IFs.Data.Make;

/// <summary>
/// Fills the tables of one file. The settings and the lists the model keys on are written row
/// by row; every other table gets one row per key the world has (country, region, sex, cohort,
/// cause, ...) with the values of <see cref="World.Cell"/>; a table whose key is none of these
/// stays empty.
/// </summary>
internal static class Fill
{
    static int Id(Country c) => Array.IndexOf(Countries, Countries.Single(r => r.Name == (c.Region ?? c.Name))) + 1;

    internal static void Init(SqliteConnection conn, DbContext[] dbs)
    {
        string[] init =
        {
            "DevelopmentMode$=1", "MultiThreading=0", "FirstYearHistory%=1960", "LastYearHistory%=2015",
            "FirstYearForecast%=2015", "LastYearForecast%=2100", "ConstantDollarsYear=2011", "Ncohorts=21",
            "LastCohortFert=11", "LastYearMigration=2100", "Nages=100", "Ngender=3", "NPriGr=6", "NSec%=6",
            "Nskill%=3", "NIOMatrices=4", "NumbCulReg=5", "NHHTypes%=2", "NWBTar%=5", "NGovExp%=7", "NET%=6",
            "NEP%=6", "NER%=6", "WVSCohorts=7", "Nlocation=3", "NInfraIndexComp%=9", "NInfraType%=16",
            "NInfraIndexTradComp%=7", "NInfraIndexICTComp%=4", "NInfraIndTranComp%=4", "NInfraIndElecComp%=4",
            "NInfraIndWatSanComp%=3", "DataFileSubDir$=DATA/", "ResFileSubDir$=RUNFILES/",
            "ScenarioFileSubDir$=Scenario/", "ActiveBase$=IFsBase",
        };
        foreach (var s in init) Insert(conn, "IFsInit", ("Name", s.Split('=')[0]), ("Value", s.Split('=')[1]));
        foreach (var s in new[] { "SupplementalDataFile$=IFsSupplemental.dat", "SupplementalHistoricDataFile$=IFsSupplementalHist.dat", "MaxReg=" + Countries.Length })
            Insert(conn, "LoadFull", ("Name", s.Split('=')[0]), ("Value", s.Split('=')[1]));
    }

    internal static void IFs(SqliteConnection conn, DbContext[] dbs)
    {
        foreach (var c in AllCountries)
        {
            if (c.Region == null) Insert(conn, "RegionIdNewFull", ("Id", Id(c)), ("RegionName", c.Name));
            Insert(conn, "RegionalizationFull", ("Country", c.Name), ("FIPS_CODE", c.Fips), ("NewRegion", Id(c)));
            Insert(conn, "Currency", ("Country", c.Name), ("FIPS_CODE", c.Fips), ("Currency Name", c.Fips + " currency"), ("Symbol", c.Fips),
                ("Currency Value", c.Fips == "US" ? 1.0 : 1.0 + Id(c)), ("Currency Flag", c.Fips == "US"));
            Insert(conn, "Country Translation", ("Country", c.Name), ("FIPS_CODE", c.Fips), ("COW Codes", c.Cow), ("IFs Countries Forecast", c.Name));
            Insert(conn, "SocialHist", ("Country", c.Name), ("FIPS_CODE", c.Fips), ("CultReg", Id(c) % 5 + 1));
            Insert(conn, "CountryParameters", ("Country", c.Name), ("FIPS_CODE", c.Fips), ("CultReg", Id(c) % 5 + 1),
                ("ENPOILMAX", c.Pop * 0.02), ("ENPGASMAX", c.Pop * 0.02), ("ENPCOALMAX", c.Pop * 0.02), ("ENRESUNCE", 1.0));
        }
        for (int g = 0; g < Groups.Length; g++)
        {
            Insert(conn, "GroupIDNewFull", ("GroupNum", g + 1), ("GroupName", Groups[g].Name));
            foreach (int r in Groups[g].Members)
                Insert(conn, "GroupingFull", ("GroupNo", g + 1), ("RegionNo", r), ("RegionName", Countries[r - 1].Name));
        }
        // Years lived with disability and of life lost by cause, read by raw SQL: by GBD code,
        // sex and WHO group (a YLL table beside the mapped YLD one; each country is in one of
        // these groups) and by cause id, sex and country (only where the country is its region:
        // the rebuild writes a row a country under its region).
        Execute(conn, "CREATE TABLE [HealthGBDYLL] AS SELECT * FROM [HealthGBDYLD] WHERE 0");
        foreach (var t in new[] { "HealthGBDCtryYLD", "HealthGBDCtryYLL" })
            Execute(conn, $"CREATE TABLE [{t}] ([Country] TEXT, [CauseID] INTEGER, [sex] INTEGER, [Total] REAL)");
        string[] gbd = { "U001", "U009", "U010", "U020", "U038", "U059", "U060", "U079", "U081", "U104", "U111", "U115", "U149", "U150", "U156" };
        for (int i = 0; i < gbd.Length; i++)
            for (int sex = 1; sex <= 2; sex++)
            {
                foreach (var g in Groups.Where(g => g.Name == "World" || g.Name.StartsWith("WHO ")))
                {
                    Insert(conn, "HealthGBDYLD", ("Code", gbd[i]), ("Gender", sex), ("GroupName", g.Name), ("Total", 100.0 + 10 * i));
                    Insert(conn, "HealthGBDYLL", ("Code", gbd[i]), ("Gender", sex), ("GroupName", g.Name), ("Total", 400.0 + 20 * i));
                }
                foreach (var c in Countries)
                {
                    Insert(conn, "HealthGBDCtryYLD", ("Country", c.Name), ("CauseID", i + 1), ("sex", sex), ("Total", (100.0 + 10 * i) * c.Pop / 100));
                    Insert(conn, "HealthGBDCtryYLL", ("Country", c.Name), ("CauseID", i + 1), ("sex", sex), ("Total", (400.0 + 40 * i * (1 - c.Dev)) * c.Pop / 100));
                }
            }
        // Artificial intelligence tasks: capability index in the first year and its growth.
        var ai = Dimensions[World.Variables.Single(v => v.Name == "AITASK").D1];
        for (int i = 0; i < ai.Length; i++)
            Insert(conn, "AIInit", ("AIType", ai[i]), ("AITypeIdx", i + 1), ("Year", LastHistory), ("Value", 10.0 + 5 * i), ("GrowthRate", 0.05));
        // GTAP sectors of the input-output files (DATA/GTAP Data), one to each model sector.
        string[] gtap = { "Agri", "Ener", "Mate", "Manu", "Serv", "ICT" };
        for (int s = 0; s < gtap.Length; s++)
            Insert(conn, "GTAPSectorConversion", ("SectorNumber", s + 1), ("SectorAbbreviation", gtap[s]), ("SectorName", Dimensions[2][s]), ("IFsSector", gtap[s]));
        // GDP per capita (dollars) above which a country takes the next input-output matrix;
        // each matrix has members.
        foreach (var table in new[] { "IOThresholds", "IOThresholdsHist" })
            foreach (var t in new[] { 1000.0, 2500, 5000, 25000 })
                Insert(conn, table, ("Threshold", t));
        // Poverty by age and sex where a country has no survey: every age group at the national
        // rate and as many women as men, for each poverty line.
        string[] ageGroups = { "0-4", "5-9", "10-14", "15-24", "25-34", "35-39", "40-49", "50-54", "55-59", "60 and over", "All ages" };
        foreach (var line in new[] { "", " 32", " 55", " NPL" })
            foreach (var name in new[] { "Multiple of All Ages", "Sex Ratio (Female/Male)" })
                Insert(conn, "PovAgeSexGeneric", new[] { "Name" }.Concat(ageGroups).ToList(), new object[] { name + line }.Concat(ageGroups.Select(a => (object)1.0)).ToList());
        // Weights of the infrastructure index components (Dimension = component), as the index
        // rebuild reads them.
        foreach (var table in new[] { "GlobalParametersMult", "GlobalParametersMultHist" })
            foreach (var name in new[] { "INFRAINDTRADCOMPWT", "INFRAINDICTCOMPWT", "INFRAINDICTZCOMPWT", "INFRAINDTRANCOMPWT", "INFRAINDELECCOMPWT", "INFRAINDWATSANCOMPWT" })
                for (int d = 1; d <= Dimensions[World.Variables.Single(v => v.Name == name.ToLowerInvariant()).D1].Length; d++)
                    Insert(conn, table, ("ParameterName", name), ("Dimension", d), ("Dimension2", 0), ("Value", 1.0));
        // Weights of the swing states' pull on their neighbours' democracy.
        for (int r = 1; r <= 9; r++)
            Insert(conn, "GlobalParametersPolityRegions", ("SwingStateRegion", r), ("GlobalAverage", 0.3), ("SwingState", 0.5), ("RegionalAverage", 0.2));
        // The carbon cycle starts from the year before the first year a run computes.
        for (int y = FirstHistory - 1; y <= LastHistory; y++)
            Insert(conn, "GlobalParametersTimeSeriesLong", ("DataYear", y), ("AtmosphericCO2PPM", 317 + 1.5 * (y - FirstHistory)),
                ("AnnWorldEmsC", 2.5 + 0.12 * (y - FirstHistory)), ("Source", "made up"));
        // Age profiles the population model reads by name, one value per cohort.
        var rich = Countries[3];
        var profiles = new Dictionary<string, Func<int, double>>
        {
            ["Clage"] = k => k <= 2 ? 0.5 : k <= 4 ? 0.8 : 1.0,
            ["Clmage"] = k => k <= 2 ? 0.5 : k <= 4 ? 0.8 : 1.0,
            ["MigrateByAgeM"] = k => k >= 4 && k <= 8 ? 0.15 : 0.2 / 17,
            ["MigrateByAgeF"] = k => k >= 4 && k <= 8 ? 0.15 : 0.2 / 17,
            ["UltimateFertility"] = k => BirthRate(rich, k),
            ["UltimateSurvByAgeM"] = k => Survivors(rich, k, 1.2),
            ["UltimateSurvByAgeF"] = k => Survivors(rich, k, 1.0),
            ["AIDSDeathsByAgeM"] = k => k >= 4 && k <= 11 ? 0.12 : 0.04 / 14,
            ["AIDSDeathsByAgeF"] = k => k >= 4 && k <= 11 ? 0.12 : 0.04 / 14,
            ["AIDSDeathsByAgeMHeavy"] = k => k >= 4 && k <= 11 ? 0.12 : 0.04 / 14,
            ["AIDSDeathsByAgeFHeavy"] = k => k >= 4 && k <= 11 ? 0.12 : 0.04 / 14,
        };
        foreach (var (name, f) in profiles)
            Insert(conn, "PopCohortGlobal", new[] { "Variable" }.Concat(Enumerable.Range(0, 42).Select(k => "Cohort" + k)).ToList(),
                new object[] { name }.Concat(Enumerable.Range(0, 42).Select(k => k > NCohorts ? null : (object)f(k))).ToList());
        // Labour per unit of output by sector for each input-output matrix (matrix m serves
        // countries up to its GDP per capita threshold).
        foreach (var table in new[] { "IOLaborCoefs", "IOLaborCoefsHist" })
            for (int m = 1; m <= 4; m++)
                foreach (var skill in new[] { "Skilled", "Unskilled" })
                    Insert(conn, table, new[] { "Coefficient", "Threshold", "AG Sector", "PE Sector", "RM Sector", "MN Sector", "SR Sector", "IC Sector" },
                        new object[] { skill + m, new[] { 3.0, 10, 25, 100 }[m - 1] }.Concat(Enumerable.Repeat((object)((skill == "Skilled" ? 2.0 : 8.0) / m), 6)).ToList());
        // Parameters with a base value other than 0 (multipliers 1, time constants and bounds
        // plain numbers) and those the code reads by name; the rebuild makes a frame of that
        // value for every cell.
        foreach (var v in World.Variables.Where(v => v.Base.HasValue || Parameters.ContainsKey(v.Name)))
        {
            var p = Parameters.TryGetValue(v.Name, out var q) ? q : (v.Name, null);
            Insert(conn, "GlobalParameters", ("ParameterName", p.Spelling), ("Dimension", 0), ("Dimension2", 0), ("Value", p.Value ?? v.Base.Value));
        }
        Generic(conn, dbs);
    }

    internal static void Variables(SqliteConnection conn, DbContext[] dbs)
    {
        foreach (var v in World.Variables)
            Insert(conn, "IFSVAR", ("NAME", v.Name), ("DISPLAY NAME", v.Display), ("TYPE", v.Type),
                ("DIMENSION1", v.D1), ("DIMENSION2", v.D2), ("DIMENSION3", v.D3), ("MINIMUM", v.Min), ("MAXIMUM", v.Max), ("CommonTarget", 0));
    }

    /// <summary>
    /// Every regression the model names: one input gives a table function of two points, several
    /// inputs an analytic function, one row per input. Each gives the constant 1, so the model's
    /// ratios to its estimates keep the history they start from; the FDI and portfolio stocks over
    /// GDP give 0.3, and the tables of <see cref="Plain"/> their plain level.
    /// </summary>
    internal static void Regressions(SqliteConnection conn, DbContext[] dbs)
    {
        bool table = Exists(conn, "Tablfunc");
        double Y(string name) => name.Contains("Stock") && name.Contains("Over GDP") ? 0.3 : 1.0;
        foreach (var (name, inputs) in World.Regressions.Where(r => (r.Inputs.Length == 0) == table))
        {
            var (x1, y1, x2, y2) = Plain.TryGetValue(name, out var p) ? p : (0.0, Y(name), 100000.0, Y(name));
            if (table)
                Insert(conn, "Tablfunc", ("Function Name", name), ("XVariable", "X"), ("YVariable", "Y"), ("TFuncPoints", 2),
                    ("X1", x1), ("Y1", y1), ("X2", x2), ("Y2", y2));
            else
                foreach (var input in inputs.Distinct())
                    Insert(conn, "AnalFunc", ("Function Name", name), ("XVariable", input), ("YVariable", "Y"), ("a", 1.0), ("b1", 0.0));
        }
    }

    /// <summary>Tables (two points x1, y1, x2, y2) whose level the forecast takes as it is, where 1
    /// would be out of all proportion: the sector shares of household consumption (they must leave
    /// room for one another), capital growth in percent (halved) by the investment share of GDP,
    /// and the informal share of GDP in percent by GDP per capita (the data set's shares).</summary>
    static readonly Dictionary<string, (double, double, double, double)> Plain = new()
    {
        ["GDP/Capita (PPP 2011) Versus CS Share of C, AG (2015 Model) Log"] = (0, 0.1, 100000, 0.1),
        ["GDP/Capita (PPP 2011) Versus CS Share of C, EN (2015 Model) Linear"] = (0, 0.04, 100000, 0.04),
        ["GDP/Capita (PPP 2011) Versus CS Share of C, MN (2015 Model) Linear"] = (0, 0.15, 100000, 0.15),
        ["GDP/Capita (PPP 2011) Versus CS Share of C, SR (2015 Model) Log"] = (0, 0.6, 100000, 0.6),
        ["GDP/Capita (PPP 2011) Versus CS Share of C, IC (2015 Model) Log"] = (0, 0.05, 100000, 0.05),
        ["Investment Ratio Versus Capital Growth Rate"] = (0.1, 0, 0.35, 20),
        ["GDP/Capita (PPP 2011) Versus Informal Share of GDP (2015) Log"] = (5, 4, 53, 10),
    };

    /// <summary>
    /// History series tables: Country (or Actor and Partner), FIPS_CODE, one column a year and
    /// Earliest and MostRecent, as the raw queries read them; forecast series run to 2100.
    /// </summary>
    internal static void Series(SqliteConnection conn, DbContext[] dbs)
    {
        // The code asks for a series by the name of its set, which may differ from the table's.
        var sets = dbs[0].GetType().GetProperties(System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic)
            .Where(p => p.PropertyType.IsGenericType && p.PropertyType.GetGenericTypeDefinition() == typeof(DbSet<>))
            .GroupBy(p => p.PropertyType.GetGenericArguments()[0]).ToDictionary(g => g.Key, g => g.OrderBy(p => p.Name.StartsWith("Series")).First().Name);
        foreach (var (et, table, columns) in Tables(dbs[0]))
        {
            string series = sets.TryGetValue(et.ClrType, out var set) ? set : table;
            bool dyad = columns.Any(c => c.Name == "Actor");
            int last = table.Contains("Forecast") ? LastForecast : LastHistory;
            // The state failure rebuild reads the conflict series from 1955 on.
            int first = table.StartsWith("SeriesSF") ? 1955 : FirstHistory;
            var extra = (dyad ? new[] { "FIPS_CODEA", "FIPS_CODEB" } : new[] { "FIPS_CODE" }).Select(f => (Name: f, Type: "TEXT", Key: false))
                .Concat(Enumerable.Range(first, last - first + 1).Select(y => (Name: y.ToString(), Type: "REAL", Key: false)))
                // ... and writes its averages over the last years into these.
                .Concat((first < FirstHistory && (table.EndsWith("Prob") || table.EndsWith("Avg")) ? new[] { "Last 10 Years", "Last 20 Years", "Last 30 Years", "All Years" } : new string[0])
                    .Select(f => (Name: f, Type: "REAL", Key: false)));
            var all = columns.Concat(extra.Where(e => !columns.Any(c => c.Name == e.Name))).ToList();
            // Rewritten in one statement: a column a year added one by one is slow.
            Execute(conn, $"DROP TABLE [{table}]");
            Execute(conn, $"CREATE TABLE [{table}] ({string.Join(", ", all.Select(c => $"[{c.Name}] {c.Type}"))}, PRIMARY KEY ({string.Join(", ", all.Where(c => c.Key).Select(c => $"[{c.Name}]"))}))");
            var keys = dyad ? (from a in AllCountries from b in AllCountries select (a, b)) : AllCountries.Select(a => (a, a))
                .Concat(Named.Where(n => n.Key == series || n.Key == table).SelectMany(n => n.Value).Select(n => (Countries[0] with { Name = n, Fips = null }, Countries[0])));
            foreach (var (a, b) in keys)
            {
                var row = new Dictionary<string, object>();
                if (dyad) { row["Actor"] = a.Name; row["Partner"] = b.Name; row["FIPS_CODEA"] = a.Fips; row["FIPS_CODEB"] = b.Fips; }
                else { row["Country"] = a.Name; row["FIPS_CODE"] = a.Fips; }
                for (int y = first; y <= last; y++) row[y.ToString()] = World.Series(series, a, y) * (dyad ? 0.05 : 1);
                row["Earliest"] = row[first.ToString()];
                row["MostRecent"] = row[LastHistory.ToString()];
                Insert(conn, table, row.Keys.ToList(), row.Values.ToList());
            }
        }
    }

    /// <summary>
    /// Countries outside the world that the rebuild reads by name in a series or in the tables
    /// whose names start so (to fill in a neighbour), with the values of the first country.
    /// </summary>
    static readonly Dictionary<string, string[]> Named = new()
    {
        ["SeriesForecastEnvTempMedianRCP45"] = new[] { "Kosovo", "Hong Kong", "Taiwan", "Kiribati", "Sahrawi Arab Democratic Republic" },
        ["EducAttain"] = new[] { "Serbia", "Kosovo" },
    };

    /// <summary>Each country is a province list of its own; Nigeria also has three provinces. AllProvinces
    /// stays empty: no country's provinces are regions of the run (a listed country leaves the world sums).</summary>
    internal static void Provinces(SqliteConnection conn, DbContext[] dbs)
    {
        foreach (var c in AllCountries)
        {
            Insert(conn, "Regionalization", ("Region", c.Region ?? c.Name), ("Country", c.Name), ("Province", c.Name));
        }
        foreach (var p in new[] { "Lagos", "Kano", "Rivers" })
            Insert(conn, "Regionalization", ("Region", "Nigeria"), ("Country", "Nigeria"), ("Province", p));
    }

    static readonly string[] Regions = { "country", "regname", "regionname", "number", "regionid", "region", "regnum", "regionno", "newregion", "countryidx" };

    /// <summary>Row keys the world has, by key column name.</summary>
    static object[] KeyValues(string column, string table)
    {
        switch (column.ToLowerInvariant())
        {
            case "country": return AllCountries.Select(c => c.Name).Concat(Named.Where(n => table.StartsWith(n.Key)).SelectMany(n => n.Value)).ToArray();
            case "regname": case "regionname": return Countries.Select(c => (object)c.Name).ToArray();
            case "number": case "regionid": case "region": case "regnum": case "regionno": case "newregion": case "countryidx":
                return Countries.Select(c => (object)Id(c)).ToArray();
            case "sex": case "gender": return new object[] { 1, 2 };
            case "cohort": return Enumerable.Range(0, NCohorts + 1).Cast<object>().ToArray();
            case "causeid": case "typeid": case "code": return Enumerable.Range(1, 15).Cast<object>().ToArray();
            case "year": return Enumerable.Range(table.StartsWith("Smoking") ? 1990 : LastHistory, table.StartsWith("Smoking") ? 26 : 1).Cast<object>().ToArray();
            case "matrix": case "threshold": return Enumerable.Range(1, 4).Cast<object>().ToArray();
            case "rowsector": case "sectornumber": return Enumerable.Range(1, 6).Cast<object>().ToArray();
            case "incometype": return Enumerable.Range(1, 2).Cast<object>().ToArray();
            case "group": return Enumerable.Range(1, 3).Cast<object>().ToArray();
            case "position": return Enumerable.Range(1, 11).Cast<object>().ToArray();
            default: return null;
        }
    }

    /// <summary>Every still empty table whose key the world knows.</summary>
    internal static void Generic(SqliteConnection conn, DbContext[] dbs)
    {
        foreach (var db in dbs)
            foreach (var (et, table, columns) in Tables(db))
            {
                if (Scalar(conn, $"SELECT count(*) FROM [{table}]") > 0 || table == "AX" || table == "ParametersDetail") continue;
                var keys = columns.Where(c => c.Key).Select(c => (c.Name, Values: KeyValues(c.Name, table))).ToList();
                if (keys.Count == 0 || keys.Any(k => k.Values == null)) continue;
                IEnumerable<Dictionary<string, object>> rows = new[] { new Dictionary<string, object>() };
                foreach (var k in keys)
                    rows = rows.SelectMany(r => k.Values.Select(v => new Dictionary<string, object>(r) { [k.Name] = v })).ToList();
                foreach (var row in rows)
                {
                    var c = keys.Where(k => Regions.Contains(k.Name.ToLowerInvariant()))
                        .Select(k => row[k.Name] is string n ? AllCountries.FirstOrDefault(x => x.Name == n) : Countries[Convert.ToInt32(row[k.Name]) - 1]).FirstOrDefault() ?? Countries[0];
                    int sex = row.TryGetValue("Sex", out var s) || row.TryGetValue("sex", out s) || row.TryGetValue("Gender", out s) ? Convert.ToInt32(s) : 0;
                    foreach (var col in columns.Where(x => !x.Key))
                        row[col.Name] = col.Name == "FIPS_CODE" ? (col.Type == "TEXT" ? c.Fips : Id(c))
                            : col.Type == "TEXT" ? (col.Name.StartsWith("Reg") ? c.Name : null)
                            : col.Name == "CultReg" ? Id(c) % 5 + 1
                            : Cell(table, col.Name, c, sex, 0);
                    Insert(conn, table, row.Keys.ToList(), row.Values.ToList());
                }
            }
    }

    /// <summary>
    /// DATA/IFs.Dat (and IFsHist.Dat) name regions whose migration rates are given ("migrater," from
    /// the second character of a line on); none is given here, so the population rebuild writes
    /// every region's rates into the supplemental data file. One sample scenario for batch runs.
    /// </summary>
    internal static void Texts()
    {
        File.WriteAllText("../DATA/IFs.Dat", "\"IFs base data: no migration rate lines, the rebuild writes them\"\n");
        File.WriteAllText("../DATA/IFsHist.Dat", "\"IFs history data: no migration rate lines, the rebuild writes them\"\n");
        // Probabilities of a militarized dispute between two states (COW codes), as the
        // international conflict rebuild reads them.
        Directory.CreateDirectory("../DATA/MIDsInitialValues");
        File.WriteAllText("../DATA/MIDsInitialValues/MIDsHistoryProbabilities.csv",
            "CHN,2014,JPN,2014,0.3\nCHN,2014,IND,2014,0.2\nUSA,2014,CHN,2014,0.1\nIND,2014,NIG,2014,0.05\n");
        // Input-output flows, value added and workers of the GTAP sectors; a country without a
        // GTAP code reads the XSS files.
        Directory.CreateDirectory("../DATA/GTAP Data/Labor");
        string Csv(Func<int, int, double> v, int rows) => "Row," + string.Join(",", Enumerable.Range(1, 6).Select(j => "S" + j)) + "\n"
            + string.Concat(Enumerable.Range(1, rows).Select(i => "R" + i + "," + string.Join(",", Enumerable.Range(1, 6).Select(j => v(i, j))) + "\n"));
        File.WriteAllText("../DATA/GTAP Data/XSSFlows.csv", Csv((i, j) => i == j ? 10 : 4, 6));
        File.WriteAllText("../DATA/GTAP Data/XSSImptFlows.csv", Csv((i, j) => 1, 6));
        // Value added: sales, the parts the model sums into skilled (rows 2 and 5) and unskilled
        // (rows 3, 4 and 6) wages, and output taxes.
        File.WriteAllText("../DATA/GTAP Data/XSSFactors.csv", Csv((i, j) => new[] { 20.0, 10, 10, 10, 10, 0, 4 }[i - 1], 7));
        // Workers: skilled rows 1 and 4, unskilled rows 2, 3 and 5.
        File.WriteAllText("../DATA/GTAP Data/Labor/XSSLabor.csv", Csv((i, j) => new[] { 1.0, 3, 3, 1, 0 }[i - 1], 5));
        File.WriteAllText("../Scenario/LowFertility.sce", "CUSTOM,tfrm,Nigeria,0.9\nCUSTOM,tfrm,India,0.95\n");
    }
}
