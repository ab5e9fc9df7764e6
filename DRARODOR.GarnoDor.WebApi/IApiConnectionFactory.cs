using System.Threading;
using System.Threading.Tasks;

namespace DRARODOR.GarnoDor.WebApi
{
    public interface IApiConnectionFactory
    {
        Task<ApiConnectionResult> GetApiConnectionAsync(ApiConnectionOptions? options);

        Task<ApiConnectionResult> GetApiConnectionAsync(ApiConnectionOptions? options, CancellationToken tkn);
    }

    /// <summary>
    /// Hands out a logged-in connection to whoever needs one (e.g. the config providers).
    /// </summary>
    public interface IApiConnectionProvider
    {
        Task<ApiConnectionResult> GetApiConnectionAsync();
    }
}
