/*
 * Builds person searches for a general route, a phone route and a mail route, and runs them as
 * search actions that return contact entries. Query parameters are added only when they differ
 * from the values the code treats as defaults, so default options add none.
 */
using DRARODOR.Common.Mappings;
using DRARODOR.GarnoDor.WebApi.Models.Master;
using RestSharp;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace DRARODOR.GarnoDor.WebApi
{
    public class PersonSearchRepository
    {
        const string routeDefault = "api/search/Person";
        const string routeByPhone = "api/search/Person/byPhone";
        const string routeByMail = "api/search/Person/byMail";

        readonly ApiConnection conn;

        public PersonSearchRepository(ApiConnection conn)
        {
            this.conn = conn;
        }

        /// <summary>
        /// Free text and field filters are optional; a null search or null fields add no
        /// parameters.
        /// </summary>
        public Task<SearchResult<ContactSearchEntry>> SearchPerson(ISearchInfo? search, IEnumerable<IFieldSearchInfo>? fields, PersonSearchOptions? options = null)
        {
            RestRequest req = new(routeDefault);
            req.AddSearch(search);
            req.AddSearch(fields);

            addSearchOptions(req, options);

            return conn.ExecuteSearchAction<ContactSearchEntry>(req);
        }

        public Task<SearchResult<ContactSearchEntry>> SearchPhone(string phoneNumber)
        {
            RestRequest req = new(routeByPhone);
            req.AddQueryParameter("telNo", phoneNumber);

            return conn.ExecuteSearchAction<ContactSearchEntry>(req);
        }

        public Task<SearchResult<ContactSearchEntry>> SearchMail(string mailAddr, MailSearchMode mode)
        {
            RestRequest req = new(routeByMail);
            req.AddQueryParameter("addr", mailAddr);
            // Mode 0 sends no mode parameter.
            if (mode != 0)
            {
                req.AddQueryParameter("mode", mode.GetEnumCodeString());
            }

            return conn.ExecuteSearchAction<ContactSearchEntry>(req);
        }

        /// <summary>
        /// Only deviations are sent: MaxResults 20, IncludeCustomers false and IncludeSuppliers
        /// true add three parameters, while MaxResults 50 with ContactSearchMode.All adds none.
        /// </summary>
        static void addSearchOptions(RestRequest req, PersonSearchOptions? options)
        {
            if (options is not null)
            {
                if (options.MaxResults != 50)
                {
                    req.AddQueryParameter("maxResults", options.MaxResults);
                }
                if (options.IncludeCustomers == false)
                {
                    req.AddQueryParameter("includeCustomers", options.IncludeCustomers);
                }
                if (options.IncludeSuppliers == true)
                {
                    req.AddQueryParameter("includeSuppliers", options.IncludeSuppliers);
                }

                if (options.ContactSearchMode != ContactSearchMode.All)
                {
                    var strMode = options.ContactSearchMode.GetEnumCodeString();
                    req.AddQueryParameter("contactSearchMode", strMode);
                }
            }
        }
    }
}
