using System;
using System.Threading;
using System.Threading.Tasks;

namespace DRARODOR.GarnoDor.WebApi
{
    /// <summary>
    /// Holds the options and reuses the last successful connection until a minute before its
    /// ValidUntil; then it logs in again. Failed logins are not kept, the next call tries again.
    /// </summary>
    public class ApiConnectionProvider : IApiConnectionProvider
    {
        private readonly ApiConnectionOptions options;
        private readonly IApiConnectionFactory factory;
        private readonly SemaphoreSlim sync = new(1, 1);
        private ApiConnectionResult current;

        public ApiConnectionProvider(ApiConnectionOptions options, IApiConnectionFactory? factory = null)
        {
            this.options = options ?? throw new ArgumentNullException(nameof(options));
            this.factory = factory ?? new ApiConnectionFactory();
        }

        public async Task<ApiConnectionResult> GetApiConnectionAsync()
        {
            await sync.WaitAsync();
            try
            {
                if (current.IsSuccess() && current.ValidUntil > DateTime.UtcNow.AddMinutes(1))
                {
                    return current;
                }
                var result = await factory.GetApiConnectionAsync(options);
                current = result.IsSuccess() ? result : default;
                return result;
            }
            finally
            {
                sync.Release();
            }
        }
    }
}
