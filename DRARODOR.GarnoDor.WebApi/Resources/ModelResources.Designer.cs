#nullable enable
using System.Globalization;
using System.Resources;

namespace DRARODOR.GarnoDor.WebApi.Resources
{
    /// <summary>
    /// Accessor of the texts in ModelResources.resx (written in the style of the generated class).
    /// </summary>
    internal static class ModelResources
    {
        private static ResourceManager? resourceMan;

        internal static ResourceManager ResourceManager
            => resourceMan ??= new ResourceManager("DRARODOR.GarnoDor.WebApi.Resources.ModelResources", typeof(ModelResources).Assembly);

        internal static CultureInfo? Culture { get; set; }

        internal static string PersonType_Customer => ResourceManager.GetString("PersonType_Customer", Culture)!;

        internal static string PersonType_Supplier => ResourceManager.GetString("PersonType_Supplier", Culture)!;

        internal static string Unknown => ResourceManager.GetString("Unknown", Culture)!;
    }
}
