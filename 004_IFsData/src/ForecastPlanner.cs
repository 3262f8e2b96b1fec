/*
 * Turns the forecast-stage producers of a set of models into one dependency graph per year scope,
 * then replays them in dependency order for a given year. The constructor splits each consumed and
 * produced variable into single-scope keys. It rejects duplicate producers and unmet inputs, then
 * links each producer to the consumers of its variables. Plan picks the graph for the year, sorts
 * it topologically and wraps each forecaster through Bind, which calls the method by reflection
 * with the year and the shared context.
 */
using System.Diagnostics;
using System.Reflection;
using QuikGraph;
using QuikGraph.Algorithms.TopologicalSort;

namespace IFs.Data;

internal sealed class ForecastPlanner : IModelPlanner<IForecastContext> {
    /// <summary>
    /// The two scopes every variable is split into; the first year and later years get separate
    /// graphs, so a variable whose Scope flags cover both is keyed once under each.
    /// </summary>
    private static ProducerScope[] NON_OVERLAP_SCOPES =
        [ProducerScope.FirstYearOnly, ProducerScope.SecondYearOnward];
    /**
     * <summary>Execution context.</summary>
     */
    public readonly IForecastContext Context;
    /**
     * <summary>Dependency graph.</summary>
     */
    public readonly IDictionary<ProducerScope, BidirectionalGraph<ForecasterInfo, ForecasterDependency>> Graph;
    /**
     * <summary>Dependency index by variable.</summary>
     */
    public readonly IReadOnlyDictionary<VariableInfo, ForecasterInfo> VerticesIndex;

    public ForecastPlanner(IEnumerable<KeyValuePair<string, ModelInfo>> models, IForecastContext context) {
        Context = context;

        Debug.WriteLine("computing forecast graph");
        // outs maps each normalized variable to its one producer, exps to every forecaster that
        // consumes it.
        var outs = new Dictionary<VariableInfo, ForecasterInfo>();
        var exps = new Dictionary<VariableInfo, ISet<ForecasterInfo>>();
        Debug.Indent();
        foreach (var it in models) {
            Debug.WriteLine("finding dependencies in " + it.Key);
            Debug.Indent();
            // Only producers flagged for the Forecast stage are taken, each cast to
            // ForecasterInfo.
            foreach (var forecaster in it.Value.Producers.Where(p => (p.Stage & ExecutionStage.Forecast) != 0)
                    .Select(p => p as ForecasterInfo)) {
                Debug.WriteLine("- " + forecaster.Method.Name);
                Debug.Indent();
                foreach (var scope in NON_OVERLAP_SCOPES)
                    foreach (var variable in forecaster.ConsumesVariables.Where(v => (v.Scope & scope) != 0)) {
                        // Scope is replaced by the single scope being iterated, so a variable
                        // declared for both scopes yields two keys, e.g. X/FirstYearOnly and
                        // X/SecondYearOnward.
                        var normVar = new VariableInfo { Name = variable.Name, Scope = scope, Description = variable.Description };
                        if (!exps.ContainsKey(normVar))
                            exps.Add(normVar, new HashSet<ForecasterInfo>());
                        exps[normVar].Add(forecaster);
                        Debug.WriteLine($"[IN] {variable.Name}/{scope}");
                    }
                foreach (var scope in NON_OVERLAP_SCOPES)
                    foreach (var variable in forecaster.ProducesVariables.Where(v => (v.Scope & scope) != 0)) {
                        var normVar = new VariableInfo { Name = variable.Name, Scope = scope, Description = variable.Description };
                        // A second producer of the same name and scope is rejected, but one model
                        // may produce X for the first year and another for later years.
                        if (outs.ContainsKey(normVar))
                            throw new ArgumentException($"Variable {normVar.Name}/{scope} has more than one source.");
                        outs.Add(normVar, forecaster);
                        Debug.WriteLine($"[OUT] {variable.Name}/{scope}");
                    }
                Debug.Unindent();
            }
            Debug.Unindent();
        }

        // These are inputs that no forecaster produces; the loop throws on the first such variable
        // after logging which forecasters need it.
        var missing = new HashSet<VariableInfo>(exps.Keys.Except(outs.Keys));
        if (missing.Count > 0) {
            Debug.WriteLine("found broken dependency");
            Debug.Indent();
            foreach (var kv in missing) {
                foreach (var imp in exps[kv])
                    Debug.WriteLine($"{kv.Name}/{kv.Scope}: required by {imp.ModelType.Name}/{imp.Method.Name}");
                throw new KeyNotFoundException($"Broken dependency: {kv.Name}/{kv.Scope}");
            }
            Debug.Unindent();
        }

        var vertices = outs.Values.Distinct();
        // Pairs each producer entry with each consumer entry of the same name whose scopes
        // overlap; both sides carry one normalized scope, so overlap means the same scope. Each
        // match is an edge from producer to consumer. The query is deferred and re-run for each
        // scope below.
        var edges = from v1 in outs
            join v2 in exps.SelectMany(v => v.Value, (v, f) => new KeyValuePair<VariableInfo, ForecasterInfo>(v.Key, f))
                on v1.Key.Name equals v2.Key.Name
            let a = new { v1, v2 }
            where (a.v1.Key.Scope & a.v2.Key.Scope) != 0
            let e = new ForecasterDependency { Source = a.v1.Value, Target = a.v2.Value, Asset = a.v1.Key, Scope = a.v1.Key.Scope & a.v2.Key.Scope }
            select e;

        Graph = new Dictionary<ProducerScope, BidirectionalGraph<ForecasterInfo, ForecasterDependency>>();
        foreach (var scope in NON_OVERLAP_SCOPES) {
            // Parallel edges are allowed, so two variables passed between the same pair of
            // forecasters give two edges.
            var graph = new BidirectionalGraph<ForecasterInfo, ForecasterDependency>(true);
            // Vertices are forecasters producing something in this scope; AddVerticesAndEdgeRange
            // also adds any edge endpoint not yet present.
            graph.AddVertexRange(vertices.Where(v => v.ProducesVariables.Any(pv => (pv.Scope & scope) != 0)));
            graph.AddVerticesAndEdgeRange(edges.Where(e => (e.Scope & scope) != 0));
            Graph.Add(scope, graph);
        }
        // The index keeps the normalized keys, so lookups need a single-scope VariableInfo.
        VerticesIndex = outs;

        Debug.Unindent();
    }

    /// <summary>
    /// Maps a year to its graph scope: with FirstYear 2020 and LastYear 2050, 2020 gives
    /// FirstYearOnly, 2021 to 2050 give SecondYearOnward, and 2019 or 2051 throws.
    /// </summary>
    private ProducerScope GetNonOverlapScope(short year) {
        if (year == Context.FirstYear)
            return ProducerScope.FirstYearOnly;
        if (year > Context.FirstYear && year <= Context.LastYear)
            return ProducerScope.SecondYearOnward;
        throw new ArgumentOutOfRangeException(
            $"Year {year} exceeded time horizon [{Context.FirstYear}, {Context.LastYear}]");
    }

    /// <summary>
    /// This is an iterator, so nothing is sorted or bound until the caller enumerates; the yielded
    /// order puts every producer before its consumers.
    /// </summary>
    public IEnumerable<VariableProducer> Plan(short year) {
        Trace.Assert(year >= Context.FirstYear && year <= Context.LastYear);
        Debug.WriteLine($"planning for {year}");
        Debug.Indent();
        var scope = GetNonOverlapScope(year);
        Debug.WriteLine($"scope: {scope}");
        var graph = Graph[scope];
        var algo = new TopologicalSortAlgorithm<ForecasterInfo, ForecasterDependency>(graph);
        // A dependency cycle in the selected graph makes the sort fail here.
        algo.Compute();

        foreach (var vertex in algo.SortedVertices) {
            Debug.WriteLine("- " + vertex.ModelType.Name + "." + vertex.Method.Name);
            Debug.Indent();
            foreach (var input in graph.InEdges(vertex).Where(dep => (dep.Scope & scope) != 0))
                Debug.WriteLine($"[INP] {input.Asset.Name}/{input.Scope} (from {input.Source.ModelType}.{input.Source.Method.Name})");
            foreach (var output in vertex.ProducesVariables.Where(pv => (pv.Scope & scope) != 0))
                Debug.WriteLine($"[OUT] {output.Name}/{output.Scope}");
            Debug.Unindent();
            // Bind only builds the delegate; the forecaster itself runs when the VariableProducer
            // invokes it.
            yield return Bind(vertex, year, Context);
        }
        Debug.Unindent();
    }

    /// <summary>
    /// The return type is checked while Plan is enumerated, not when the producer runs. The
    /// sequence case is tested first, and a single IDataframe is wrapped into a one-element
    /// sequence. The args array is shared by every call of the returned delegate.
    /// </summary>
    private VariableProducer Bind(ForecasterInfo forecaster, short year, IForecastContext context) {
        var args = new object[] { year, context };

        if (typeof(IEnumerable<IDataframe>).IsAssignableFrom(forecaster.Method.ReturnType))
            return new VariableProducer(() => forecaster.Method.Invoke(forecaster.ModelType, args) as IEnumerable<IDataframe>);
        if (typeof(IDataframe).IsAssignableFrom(forecaster.Method.ReturnType))
            return new VariableProducer(() => Enumerable.Repeat(forecaster.Method.Invoke(forecaster.ModelType, args) as IDataframe, 1));
        throw new ArgumentException(
            $"Unexpected return type {forecaster.Method.ReturnType} of producer {forecaster.Method.Name}.");
    }
}
