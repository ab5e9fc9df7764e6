/*
 * Sends customer create, read, update and delete calls over REST through the inherited base
 * repository, always wrapping the customer in a CustomerContainer. Each method first checks its
 * input and, if that check fails, returns a NotFound or Invalid result without any request.
 * Otherwise it builds a RestRequest on the customer routes and hands it to the inherited
 * ExecuteContentAction.
 */
using System.Threading.Tasks;
using DRARODOR.Common.Mappings.Validation;
using RestSharp;

namespace DRARODOR.GarnoDor.WebApi.Models.Master
{
    public class CustomerRepository : DataRepositoryBase<CustomerContainer>
    {
        internal const string baseRoute = "api/master/customer/";
        /// <summary>
        /// The "{id}" placeholder is filled in by AddUrlSegment, giving for example
        /// "api/master/customer/42" for id 42.
        /// </summary>
        internal const string idRoute = baseRoute+"{id}";

        public CustomerRepository(ApiConnection conn) : base(conn)
        {
        }

        public Task<ServiceResult<CustomerContainer>> GetById(int id)
        {
            // Ids of zero or below never reach the server. The result is an already completed task
            // that carries NotFound.
            if (id <= 0)
                return Task.FromResult(new ServiceResult<CustomerContainer>(ServiceResultType.NotFound));
            var request = new RestRequest(idRoute);
            request.AddUrlSegment("id",id);
            return ExecuteContentAction<CustomerContainer>(request);
        }

        public Task<ServiceResult<CustomerContainer>> Update(Customer customer)
        {
            // A null customer still becomes a container, but one whose Customer is null, so the
            // overload below rejects it as Invalid.
            return Update(new CustomerContainer{Customer=customer});
        }

        public async Task<ServiceResult<CustomerContainer>> Update(CustomerContainer customer)
        {
            if (customer?.Customer==null || customer.Customer.Id <= 0)
                return new ServiceResult<CustomerContainer>(ServiceResultType.Invalid);

            var request = new RestRequest(idRoute, Method.Put);
            request.AddUrlSegment("id", customer.Customer.Id);
            request.AddJsonBody(customer);

            return await ExecuteContentAction<CustomerContainer>(request);
        }

        public Task<ServiceResult<CustomerContainer>> Create(Customer customer)
        {
            return Create(new CustomerContainer{Customer=customer});
        }

        public async Task<ServiceResult<CustomerContainer>> Create(CustomerContainer customer)
        {
            if (customer?.Customer == null)
                return new ServiceResult<CustomerContainer>(ServiceResultType.Invalid);
            // The reset changes the caller's own object before it is serialised, so any key it
            // held is replaced by 0 in the request body. The route also carries no id.
            customer.Customer.Id = 0;
            
            var request = new RestRequest(baseRoute, Method.Post);
            request.AddJsonBody(customer);

            return await ExecuteContentAction<CustomerContainer>(request);
        }

        public async Task<ServiceResult<CustomerContainer>> Delete(int id)
        {
            if (id <= 0)
                return new ServiceResult<CustomerContainer>(ServiceResultType.NotFound);
            var request = new RestRequest(idRoute, Method.Delete);
            request.AddUrlSegment("id",id);
            return await ExecuteContentAction<CustomerContainer>(request);
        }
    }
}
