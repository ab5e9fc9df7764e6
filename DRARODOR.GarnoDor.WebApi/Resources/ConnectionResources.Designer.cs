#nullable enable
using System.Globalization;
using System.Resources;

namespace DRARODOR.GarnoDor.WebApi.Resources
{
    /// <summary>
    /// Accessor of the texts in ConnectionResources.resx (written in the style of the generated class).
    /// </summary>
    internal static class ConnectionResources
    {
        private static ResourceManager? resourceMan;

        internal static ResourceManager ResourceManager
            => resourceMan ??= new ResourceManager("DRARODOR.GarnoDor.WebApi.Resources.ConnectionResources", typeof(ConnectionResources).Assembly);

        internal static CultureInfo? Culture { get; set; }

        internal static string NoEndpoint => ResourceManager.GetString("NoEndpoint", Culture)!;

        internal static string InvalidEndpoint => ResourceManager.GetString("InvalidEndpoint", Culture)!;

        internal static string NoUser => ResourceManager.GetString("NoUser", Culture)!;

        internal static string NoPassword => ResourceManager.GetString("NoPassword", Culture)!;

        internal static string ConnError => ResourceManager.GetString("ConnError", Culture)!;

        internal static string RequestTimeout => ResourceManager.GetString("RequestTimeout", Culture)!;

        internal static string ServiceNotAvailable => ResourceManager.GetString("ServiceNotAvailable", Culture)!;

        internal static string InvalidServer => ResourceManager.GetString("InvalidServer", Culture)!;

        internal static string AuthenticationFailed => ResourceManager.GetString("AuthenticationFailed", Culture)!;

        internal static string InvalidConfiguration => ResourceManager.GetString("InvalidConfiguration", Culture)!;

        internal static string UnknownError => ResourceManager.GetString("UnknownError", Culture)!;
    }
}
