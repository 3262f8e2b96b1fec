namespace IFs.Data;

internal class IFsGrpContext : IDisposable
{
    public IFsGrpContext()
    {
        IFsGrp = new SortedList<int, IDimension>();

        // Loading in the constructor means a malformed group file makes construction itself throw.
        Reload();
    }

    public IEnumerable<IDimension> All => IFsGrp.Select(d => d.Value);

    private void Reload()
    {
        IFsGrp.Clear();

        var path = AppConfig.ConnectionStrings["IFs.grp"].ConnectionString;

        // NOTE normally IFs data are in --Data.IFs, so we need to trim the data
        // directory to find the .grp file.
        path = path.Replace("Source=", "Source=../");

        using StreamReader sr = File.OpenText(AppConfig.GetFilePathFromConnectionString(path));

        try
        {
            string s = sr.ReadLine(); // First line = number of groups
            int numGroups = int.Parse(s.Trim());

            // Ids 0 and 1 are never read from the file, so a count of 5 reads four lines with ids
            // 2 to 5 and a count below 2 reads none.
            for (int i = 2; i <= numGroups; i++) // 0 is "Playing Field" and 1 is "All"
            {
                s = sr.ReadLine();

                if (s is null)
                {
                    throw new ArgumentException("Invalid IFs.grp: unexpected EOF.");
                }

                var ary = s.Split(',');

                // a line must hold at least the sub-group count
                if (ary.Length < 1)
                {
                    throw new ArgumentException("Invalid IFs.grp: insufficient values.");
                }

                // Name is never set here, so every loaded dimension has a null Name.
                DimensionBind d = new()
                {
                    Id = i, // also used as the dictionary key
                    Buckets = new SortedList<short, string>()
                };

                // Example: "3,A,B,ALL" gives n = 3 and needs exactly 4 fields.
                var n = int.Parse(ary[0]); // after index, describes the number of sub-groups within a group

                // column count should match the indicated # of columns in the file -- we pay no
                // heed to the actual values themselves
                if (ary.Length != n + 1)
                {
                    throw new ArgumentException("Invalid IFs.grp: invalid number of values.");
                }

                for (short j = 1; j < n + 1; j++) // Sub-Group Data
                {
                    var b = ary[j].Trim();

                    // A trailing "ALL" is dropped rather than stored, so the line above yields
                    // buckets 1 = A and 2 = B and n drops to 2.
                    if ((j == n) && (b == "ALL"))
                    {
                        n--;
                        break;
                    }

                    d.Buckets.Add(j, b);
                }

                // Data format validation
                if (d.Buckets.Count != n)
                {
                    throw new ArgumentException("Invalid IFs.grp: invald number of values.");
                }

                // Add throws on a duplicate key, but i increases on each pass so keys stay unique.
                IFsGrp.Add(i, d);
            }
        }
        catch (Exception e)
        {
            // Parse failures and format errors alike surface as ArgumentException carrying only
            // the message; the original exception type and stack are not kept.
            throw new ArgumentException(e.Message);
        }
    }

    protected SortedList<int, IDimension> IFsGrp { get; set; }

    public void Dispose()
    {
        IFsGrp.Clear();
    }
}

internal class DimensionBind : IDimension
{
    public int Id { get; set; }

    public string Name { get; set; }

    public SortedList<short, string> Buckets { get; set; }

    /// <summary>
    /// Callers get the buckets as a read-only view of the same list, ordered by sub-group number
    /// from 1.
    /// </summary>
    IReadOnlyDictionary<short, string> IDimension.Buckets => Buckets;
}
