/*
 * Attribute types that tag model classes and their members with the assets they import or export
 * and the variables they rebuild, forecast or consume, plus a marker for initialization methods.
 * Each keeps the name or stage given to its constructor read-only, while Description and other
 * extras are set as named arguments. Inherited is false on all of them, so a tag on a base member
 * is not reported for an override or subclass.
 */
using System;

namespace IFs.Data
{
    /// <summary>
    /// The only one here allowed on properties and fields as well as methods; several may stack on
    /// one member.
    /// </summary>
    [AttributeUsage(AttributeTargets.Method | AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = true, Inherited = false)]
    public sealed class ImportsAssetAttribute : Attribute
    {
        readonly string assetName;

        public ImportsAssetAttribute(string assetName)
        {
            this.assetName = assetName;
        }

        public string AssetName { get => assetName; }
        public string Description { get; set; }
    }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true, Inherited = false)]
    public sealed class ExportsAssetAttribute : Attribute
    {
        readonly string assetName;

        public ExportsAssetAttribute(string assetName)
        {
            this.assetName = assetName;
        }

        public string AssetName { get => assetName; }
        public string Description { get; set; }
    }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true, Inherited = false)]
    public sealed class RebuildsVariableAttribute : Attribute
    {
        readonly string variableName;

        public RebuildsVariableAttribute(string variableName)
        {
            this.variableName = variableName;
        }

        public string VariableName { get => variableName; }
        /// <summary>
        /// Optional, and null unless set as a named argument.
        /// </summary>
        public Type AggregatorType { get; set; }
        public string Description { get; set; }
    }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true, Inherited = false)]
    public sealed class ForecastsVariableAttribute : Attribute
    {
        readonly string variableName;

        public ForecastsVariableAttribute(string variableName)
        {
            this.variableName = variableName;
            // Scope defaults to FullHorizon; a named Scope argument replaces it after
            // construction.
            Scope = ProducerScope.FullHorizon;
        }

        public string VariableName { get => variableName; }
        public ProducerScope Scope { get; set; }
        public string Description { get; set; }
    }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true, Inherited = false)]
    public sealed class ConsumesVariableAttribute : Attribute
    {
        readonly string variableName;

        public ConsumesVariableAttribute(string variableName)
        {
            this.variableName = variableName;
        }

        public string VariableName { get => variableName; }
        public string Description { get; set; }
    }

    /// <summary>
    /// At most one per class, holding the model's name.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false, Inherited = false)]
    public sealed class IFsModelAttribute : Attribute
    {
        readonly string name;

        public IFsModelAttribute(string name)
        {
            this.name = name;
        }

        public string Name { get => name; }
        public string Description { get; set; }
    }

    /// <summary>
    /// At most one per method, holding the ExecutionStage it is tied to.
    /// </summary>
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = false, Inherited = false)]
    public sealed class IFsModelInitAttribute : Attribute
    {
        readonly ExecutionStage stage;

        public IFsModelInitAttribute(ExecutionStage stage)
        {
            this.stage = stage;
        }

        public ExecutionStage Stage { get => stage; }
        public string Description { get; set; }
    }
}
