/*
 * Abstract base for typed repositories: it holds the ApiConnection passed at construction, exposes
 * it to subclasses, and offers one helper that runs a RestRequest through it.
 */
using DRARODOR.Common.Mappings.Validation;

using RestSharp;

using System.Threading.Tasks;

namespace DRARODOR.GarnoDor.WebApi.Models
{    
    public abstract class DataRepositoryBase<TData>
    {
        /// <summary>
        /// Relative path prefix for requests under api/master, shared with derived repositories.
        /// </summary>
        internal const string MasterPrefix = "api/master/";

        private readonly ApiConnection conn;

        public DataRepositoryBase(ApiConnection conn)
        {
            this.conn = conn;
        }

        protected ApiConnection Conn => conn;

        protected Task<ServiceResult<T>> ExecuteContentAction<T>(RestRequest req)
        {
            // The connection's second argument is always null here.
            return Conn.ExecuteContentAction<T>(req, null);
        }
    }
}
