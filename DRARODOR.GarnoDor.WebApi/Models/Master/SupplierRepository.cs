using System.Threading.Tasks;
using DRARODOR.Common.Mappings.Validation;
using RestSharp;

namespace DRARODOR.GarnoDor.WebApi.Models.Master
{
    /// <summary>
    /// Handler for all <see cref="Supplier"/> related actions.
    /// </summary>
    public class SupplierRepository : DataRepositoryBase<SupplierContainer>
    {
        /// <summary>
        /// Ends in a slash so that idRoute appends the id segment directly.
        /// </summary>
        internal const string baseRoute = "api/master/supplier/";

        /// <summary>
        /// The {id} placeholder is filled by AddUrlSegment in each request that targets one record.
        /// </summary>
        internal const string idRoute = baseRoute + "{id}";

        /// <summary>
        /// Initializes a new instance of the <see cref="SupplierRepository"/> class.
        /// </summary>
        /// <param name="conn">The connection.</param>
        public SupplierRepository(ApiConnection conn) : base(conn)
        {
        }

        /// <summary>
        /// Gets the <see cref="Supplier"/> by Id.
        /// </summary>
        /// <param name="id">The Id identifier.</param>
        /// <returns></returns>
        public Task<ServiceResult<SupplierContainer>> GetById(int id)
        {
            // Ids of zero or below never reach the server and are reported as NotFound straight
            // away.
            if (id <= 0)
            {
                // Wrapped in a completed task because this method is not async but must still
                // return a task.
                return Task.FromResult(new ServiceResult<SupplierContainer>(ServiceResultType.NotFound));
            }

            var request = new RestRequest(idRoute, Method.Get);
            request.AddUrlSegment("id", id);
            return this.ExecuteContentAction<SupplierContainer>(request);
        }

        /// <summary>
        /// Updates the <see cref="Supplier"/>.
        /// </summary>
        /// <param name="supplier">The supplier.</param>
        /// <returns></returns>
        public Task<ServiceResult<SupplierContainer>> Update(Supplier supplier)
        {
            // Wraps the bare supplier so it is sent in the same container shape the server
            // returns.
            return Update(new SupplierContainer { Supplier = supplier });
        }

        /// <summary>
        /// Updates the <see cref="SupplierContainer"/>.
        /// </summary>
        /// <param name="supplier">The supplier.</param>
        /// <returns></returns>
        public async Task<ServiceResult<SupplierContainer>> Update(SupplierContainer supplier)
        {
            // A missing container, missing supplier or non-positive id is rejected as BadRequest
            // before any request is built.
            if (supplier?.Supplier == null || supplier.Supplier.Id <= 0)
            {
                return new ServiceResult<SupplierContainer>(ServiceResultType.BadRequest);
            }

            var request = new RestRequest(idRoute, Method.Put);
            // The id in the route is taken from the body, so route and body always name the same
            // record.
            request.AddUrlSegment("id", supplier.Supplier.Id);
            request.AddJsonBody(supplier);
            return await this.ExecuteContentAction<SupplierContainer>(request);
        }

        /// <summary>
        /// Creates the <see cref="Supplier"/>.
        /// </summary>
        /// <param name="supplier">The supplier.</param>
        /// <returns></returns>
        public Task<ServiceResult<SupplierContainer>> Create(Supplier supplier)
        {
            return Create(new SupplierContainer { Supplier = supplier });
        }

        /// <summary>
        /// Creates the specified <see cref="SupplierContainer"/>.
        /// </summary>
        /// <param name="supplier">The supplier.</param>
        /// <returns></returns>
        public async Task<ServiceResult<SupplierContainer>> Create(SupplierContainer supplier)
        {
            // Only a missing supplier is rejected here; the id is not checked because it is
            // overwritten below.
            if (supplier?.Supplier == null)
            {
                return new ServiceResult<SupplierContainer>(ServiceResultType.BadRequest);
            }

            // Resets the id before posting, so the caller's object is changed and any id it held
            // is never sent.
            supplier.Supplier.Id = 0;

            // Posts to the base route without an id segment, since the new record has no id yet.
            var request = new RestRequest(baseRoute, Method.Post);
            request.AddJsonBody(supplier);
            return await this.ExecuteContentAction<SupplierContainer>(request);
        }

        /// <summary>
        /// Deletes the <see cref="Supplier"/>.
        /// </summary>
        /// <param name="id">The Id identifier.</param>
        /// <returns></returns>
        public async Task<ServiceResult<SupplierContainer>> Delete(int id)
        {
            // Non-positive ids are answered as NotFound locally, the same way GetById treats them.
            if (id <= 0)
            {
                return new ServiceResult<SupplierContainer>(ServiceResultType.NotFound);
            }

            var request = new RestRequest(idRoute, Method.Delete);
            request.AddUrlSegment("id", id);
            return await this.ExecuteContentAction<SupplierContainer>(request);
        }
    }
}
