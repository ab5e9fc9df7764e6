/*
 * Fetches the feature configuration and user context from fixed routes through the content
 * envelope, and throws on any non-success result.
 */
using DRARODOR.Common.Mappings;
using DRARODOR.Common.Mappings.Validation;
using DRARODOR.GarnoDor.WebApi.Converters;
using DRARODOR.GarnoDor.WebApi.Models;
using RestSharp;
using System;
using System.Threading.Tasks;

namespace DRARODOR.GarnoDor.WebApi
{
    public static class FeatureConfigHelper
    {
        private const string configRoute = "api/config";
        private const string userCtxRoute = "api/config/userContext";

        public static async Task<FeatureConfigModel> GetFeatureConfigAsync(ApiConnection conn)
        {
            RestRequest req = new(configRoute);
            var result = await conn.ExecuteContentAction<FeatureConfigModel>(req);

            // The messages that ExecuteContentAction collected are dropped, and callers see only
            // this generic exception.
            if (result.ResultType != ServiceResultType.Success)
            {
                throw new Exception("Error obtaining feature config");
            }

            return result.Data;
        }

        public static async Task<UserContextModel> GetUserContextAsync(ApiConnection conn)
        {
            RestRequest req = new(userCtxRoute);
            var result = await conn.ExecuteContentAction<UserContextModel>(req);

            if (result.ResultType != ServiceResultType.Success)
            {
                throw new Exception("Error obtaining user config");
            }

            return result.Data;
        }
    }
}
