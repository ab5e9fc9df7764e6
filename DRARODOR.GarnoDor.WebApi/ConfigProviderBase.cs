/*
 * Caches one asynchronous load and shares its task with callers for ten minutes, then starts a
 * fresh load and cancels the old one's token. The cached load is only touched under a lock on the
 * instance. Subclasses supply LoadAsync.
 */
using System;
using System.Threading;
using System.Threading.Tasks;

namespace DRARODOR.GarnoDor.WebApi
{
    public abstract class ConfigProviderBase<T>
    {
        private readonly IApiConnectionProvider conn;

        private LoadTaskWrapper? loadTask = null;

        private TimeSpan refreshInterval = TimeSpan.FromMinutes(10);


        public ConfigProviderBase(IApiConnectionProvider conn)
        {
            this.conn = conn;
        }

        public Task<T?> Get()
        {
            lock (this)
            {
                // Age counts from the load's start: a load begun at 10:00 is reused until 10:10.
                if (loadTask is not null && loadTask.StartTime + refreshInterval > DateTime.Now)
                {
                    return loadTask.LoadTask;
                }

                loadTask?.CancellationTokenSource.Cancel();

                // The field is assigned before the helper runs, so the helper gets the new wrapper
                // to compare against later.
                return (loadTask = new LoadTaskWrapper()).LoadTask = helperDoLoadAsync(loadTask);
            }
        }


        public void Invalidate()
        {
            lock (this)
            {
                loadTask?.CancellationTokenSource.Cancel();
                loadTask = null;
            }
        }


        private async Task<T?> helperDoLoadAsync(LoadTaskWrapper ctx)
        {
            try
            {
                var result = await conn.GetApiConnectionAsync();

                // A failed connection gives default, which stays cached until the interval passes
                // or Invalidate runs.
                if (!result.IsSuccess())
                {
                    return default;
                }

                return await LoadAsync(result.Connection!, ctx.CancellationTokenSource.Token);
            }
            catch
            {
                lock (this)
                {
                    // Only the current wrapper is cleared, so a failing stale load can't drop a
                    // newer one, and the next Get retries at once.
                    if (loadTask == ctx)
                    {
                        loadTask = null;
                    }
                }

                throw;
            }
        }


        protected abstract Task<T?> LoadAsync(ApiConnection conn, CancellationToken tkn);


        private class LoadTaskWrapper
        {
            public DateTime StartTime { get; } = DateTime.Now;

            public CancellationTokenSource CancellationTokenSource { get; } = new();

            public Task<T?> LoadTask { get; set; } = null!;
        }
    }
}
