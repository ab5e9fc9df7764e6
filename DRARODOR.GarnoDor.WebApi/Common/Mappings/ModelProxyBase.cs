using System.Collections.Generic;

namespace DRARODOR.Common.Mappings
{
    /// <summary>
    /// Keeps the values of its properties in a bag, so that only properties that were set (even to
    /// null) are known and sent.
    /// </summary>
    public abstract class ModelProxyBase
    {
        private readonly Dictionary<string, object?> values = new();

        public IReadOnlyDictionary<string, object?> SetProperties => values;

        protected T GetProperty<T>(string name)
            => values.TryGetValue(name, out var value) && value is T typed ? typed : default!;

        protected void SetProperty(string name, object? value) => values[name] = value;
    }
}
