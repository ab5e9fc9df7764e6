/*
 * Two cached configuration sources that fetch the feature configuration and the user context from
 * the API; the base class handles connection lookup, ten-minute caching and invalidation.
 */
using DRARODOR.GarnoDor.WebApi.Models;
using System.Threading;
using System.Threading.Tasks;

namespace DRARODOR.GarnoDor.WebApi
{
    public class ApiFeatureConfigProvider : ConfigProviderBase<FeatureConfigModel>
    {
        public ApiFeatureConfigProvider(IApiConnectionProvider conn) : base(conn)
        {
        }

        protected override Task<FeatureConfigModel?> LoadAsync(ApiConnection conn, CancellationToken tkn)
            => FeatureConfigHelper.GetFeatureConfigAsync(conn);
    }

    public class ApiUserConfigProvider : ConfigProviderBase<UserContextModel>
    {
        public ApiUserConfigProvider(IApiConnectionProvider conn) : base(conn)
        {
        }

        protected override Task<UserContextModel?> LoadAsync(ApiConnection conn, CancellationToken tkn)
            => FeatureConfigHelper.GetUserContextAsync(conn);
    }
}
