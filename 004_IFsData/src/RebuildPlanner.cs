/*
 * Orders the rebuild-stage producers of a set of models by the assets they pass to each other,
 * then binds them for the first year. The constructor collects which assets each rebuilder and its
 * aggregators import and export. It rejects assets with two exporters or none and adds an edge
 * from each exporter to each importer. Plan registers aggregators in the context, sorts the graph
 * topologically and wraps each rebuilder through Bind. Each bound producer first runs jobs that
 * fetch imported assets from the context into aggregator properties, then calls the rebuilder with
 * the context.
 */
using System.Diagnostics;
using System.Reflection;
using QuikGraph;
using QuikGraph.Algorithms.TopologicalSort;

namespace IFs.Data;

internal sealed class RebuildPlanner : IModelPlanner<IRebuildContext> {
    /**
     * <summary>Execution context.</summary>
     */
    public readonly IRebuildContext Context;
    /**
     * <summary>Dependency graph.</summary>
     */
    public readonly BidirectionalGraph<RebuilderInfo, RebuilderDependency> Graph;
    /**
     * <summary>Dependency index by variable.</summary>
     */
    public readonly IReadOnlyDictionary<VariableInfo, RebuilderInfo> VerticesIndex;

    public RebuildPlanner(IEnumerable<KeyValuePair<string, ModelInfo>> models, IRebuildContext context) {
        Context = context;

        Debug.WriteLine("computing rebuild graph");
        // outs maps produced variables to their rebuilder, exps each asset to its single exporter,
        // and imps each asset to all rebuilders importing it.
        var outs = new Dictionary<VariableInfo, RebuilderInfo>();
        var exps = new Dictionary<AssetInfo, RebuilderInfo>();
        var imps = new Dictionary<AssetInfo, ISet<RebuilderInfo>>();
        Debug.Indent();
        foreach (var it in models) {
            Debug.WriteLine("finding dependencies in " + it.Key);
            Debug.Indent();
            foreach (var rebuilder in it.Value.Producers.Where(p => (p.Stage & ExecutionStage.Rebuild) != 0)
                    .Select(p => p as RebuilderInfo)) {
                Debug.WriteLine("- " + rebuilder.Method.Name);
                Debug.Indent();
                foreach (var asset in rebuilder.ImportedAssets) {
                    if (!imps.ContainsKey(asset))
                        imps.Add(asset, new HashSet<RebuilderInfo>());
                    imps[asset].Add(rebuilder);
                    Debug.WriteLine("[IMP] " + asset.Name);
                }
                // Distinct lets a rebuilder list the same export twice; only a second rebuilder
                // exporting that asset throws.
                foreach (var asset in rebuilder.ExportedAssets.Distinct()) {
                    if (exps.ContainsKey(asset))
                        throw new ArgumentException("Series " + asset.Name + " has more than one source.");
                    exps.Add(asset, rebuilder);
                    Debug.WriteLine("[EXP] " + asset.Name);
                }
                // An aggregator's imports and exports are credited to the rebuilder that owns it,
                // so edges end at the rebuilder, not at the aggregator.
                foreach (var aggregator in rebuilder.Aggregators.Distinct()) {
                    foreach (var asset in aggregator.ImportsAssets) {
                        if (!imps.ContainsKey(asset))
                            imps.Add(asset, new HashSet<RebuilderInfo>());
                        imps[asset].Add(rebuilder);
                        Debug.WriteLine($"[IMP] {asset.Name} (via {aggregator.AggregatorType.Name})");
                    }
                    foreach (var asset in aggregator.ExportsAsset) {
                        if (exps.ContainsKey(asset))
                            throw new ArgumentException("Series " + asset.Name + " has more than one source.");
                        exps.Add(asset, rebuilder);
                        Debug.WriteLine($"[EXP] {asset.Name} (via {aggregator.AggregatorType.Name})");
                    }
                }
                foreach (var variable in rebuilder.ProducesVariables) {
                    // Dictionary.Add throws if two rebuilders produce the same variable.
                    outs.Add(variable, rebuilder);
                    Debug.WriteLine("[OUT] " + variable.Name);
                }
                Debug.Unindent();
            }
            Debug.Unindent();
        }

        // These are imported assets with no exporter; the first one found is logged with its
        // importers and then thrown.
        var missing = new HashSet<AssetInfo>(imps.Keys.Except(exps.Keys));
        if (missing.Count > 0) {
            Debug.WriteLine("found broken dependency");
            Debug.Indent();
            foreach (var it in missing) {
                foreach (var imp in imps[it])
                    Debug.WriteLine($"{it.Name}: imported by {imp.ModelType.Name}/{imp.Method.Name}");
                throw new KeyNotFoundException("Broken dependency: " + it.Name);
            }
            Debug.Unindent();
        }

        // The inner join on the asset makes one edge per exporter and importer pair, pointing from
        // exporter to importer; an exported asset that nobody imports adds no edge.
        var deps = exps.Join(imps.SelectMany(s => s.Value, (s, r) => new KeyValuePair<AssetInfo, RebuilderInfo>(s.Key, r)),
            s1 => s1.Key, s2 => s2.Key, (s1, s2) => new RebuilderDependency { Source = s1.Value, Target = s2.Value, Asset = s1.Key });

        Graph = new BidirectionalGraph<RebuilderInfo, RebuilderDependency>(true);
        // Vertices come from rebuilders that produce at least one variable. One that only
        // exports assets still enters the graph through its edges, because edge endpoints are
        // added as vertices.
        Graph.AddVertexRange(outs.Values.Distinct());
        Graph.AddVerticesAndEdgeRange(deps);
        VerticesIndex = outs;

        Debug.Unindent();
    }

    public IEnumerable<VariableProducer> Plan(short year) {
        // Rebuild runs only for the first year of the context.
        Trace.Assert(year == Context.FirstYear);

        Debug.WriteLine("registering aggregators");
        // Zip pairs variables with aggregators by position and stops at the shorter list. With
        // three variables and two aggregators, two names are registered, each mapped to its
        // aggregator's type.
        foreach (var rebuilder in Graph.Vertices)
            foreach (var it in rebuilder.ProducesVariables.Zip(rebuilder.Aggregators, (v, agg) => new KeyValuePair<VariableInfo, AggregatorInfo>(v, agg)))
                Context.PutAggregator(it.Key.Name, it.Value.AggregatorType);

        Debug.WriteLine($"planning for {year}");
        Debug.Indent();
        var algo = new TopologicalSortAlgorithm<RebuilderInfo, RebuilderDependency>(Graph);
        // A cycle among asset exchanges makes the sort fail here.
        algo.Compute();

        foreach (var vertex in algo.SortedVertices) {
            Debug.WriteLine("- " + vertex.ModelType.Name + "." + vertex.Method.Name);
            Debug.Indent();
            foreach (var import in Graph.InEdges(vertex))
                Debug.WriteLine($"[IMP] {import.Asset.Name} (from {import.Source.ModelType}.{import.Source.Method.Name})");
            foreach (var export in Graph.OutEdges(vertex))
                Debug.WriteLine($"[EXP] {export.Asset.Name} (to {export.Target.ModelType}.{export.Target.Method.Name})");
            foreach (var output in vertex.ProducesVariables)
                Debug.WriteLine("[OUT] " + output.Name);
            Debug.Unindent();
            // Yielded in topological order, so each asset's exporter comes before its importers.
            yield return Bind(vertex, Context);
        }
        Debug.Unindent();
    }

    /// <summary>
    /// Builds one job per writable aggregator property marked with ImportsAssetAttribute. The
    /// aggregator instance is resolved from context.Components at this point, and every job sets
    /// properties on that same instance. A property with more than one such attribute throws when
    /// enumeration reaches its second attribute.
    /// </summary>
    private IEnumerable<Action> BeforeRebuildJobs(RebuilderInfo rebuilder, IRebuildContext context) {
        foreach (var agg in rebuilder.Aggregators) {
            var aggInst = context.Components.GetService(agg.AggregatorType);
            foreach (var prop in agg.AggregatorType.GetProperties().Where(p => p.CanWrite)) {
                var importCount = 0;
                foreach (var attr in prop.FindAttributes<ImportsAssetAttribute>()) {
                    // Passing true also returns a nonpublic setter, so a property with a private
                    // setter can be wired.
                    var setter = prop.GetSetMethod(true);
                    if (importCount > 0)
                        throw new ArgumentException($"Property {agg.AggregatorType.Name}.{prop.Name} is wired to multiple assets.");
                    importCount++;
                    yield return () => {
                        // The asset is fetched by name only when the job runs, and its runtime
                        // type must fit the property type or the job throws.
                        var val = context.Fetch<object>(attr.AssetName);
                        if (!prop.PropertyType.IsAssignableFrom(val.GetType()))
                            throw new ArgumentException("Invalid type for asset " + attr.AssetName + ", expected " + prop.PropertyType.Name);
                        setter.Invoke(aggInst, [val]);
                    };
                }
            }
        }
    }

    /// <summary>
    /// Yields no jobs, so the after loops in Bind invoke nothing.
    /// </summary>
    private IEnumerable<Action> AfterRebuildJobs(RebuilderInfo rebuilder, IRebuildContext context) {
        yield break;
    }

    private VariableProducer Bind(RebuilderInfo rebuilder, IRebuildContext context) {
        // ToArray runs the job builders now, so wiring errors such as a doubly wired property
        // surface while Plan is enumerated, and the same job arrays are reused on each call.
        var beforeJobs = BeforeRebuildJobs(rebuilder, context).ToArray();
        var afterJobs = AfterRebuildJobs(rebuilder, context).ToArray();
        var args = new object[] { context };

        if (typeof(IEnumerable<IDataframe>).IsAssignableFrom(rebuilder.Method.ReturnType))
            return new VariableProducer(() => {
                // The before-jobs run first so that the aggregator properties hold the fetched
                // assets when the rebuilder runs.
                foreach (var job in beforeJobs)
                    job.Invoke();
                var result = rebuilder.Method.Invoke(rebuilder.ModelType, args) as IEnumerable<IDataframe>;
                foreach (var job in afterJobs)
                    job.Invoke();
                return result;
            });
        else if (typeof(IDataframe).IsAssignableFrom(rebuilder.Method.ReturnType))
            return new VariableProducer(() => {
                foreach (var job in beforeJobs)
                    job.Invoke();
                // A single IDataframe result is wrapped into a one-element sequence, matching the
                // sequence case above.
                var result = Enumerable.Repeat(rebuilder.Method.Invoke(rebuilder.ModelType, args) as IDataframe, 1);
                foreach (var job in afterJobs)
                    job.Invoke();
                return result;
            });
        else
            throw new ArgumentException($"Unexpected return type {rebuilder.Method.ReturnType} of producer {rebuilder.Method.Name}.");
    }
}
