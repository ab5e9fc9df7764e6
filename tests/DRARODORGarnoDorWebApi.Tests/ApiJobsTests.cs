using DRARODOR.Common.Mappings;
using DRARODOR.Common.Mappings.Validation;
using DRARODOR.GarnoDor.WebApi.Models;
using DRARODOR.GarnoDor.WebApi.Models.Master;
using GarnoDorServer;
using System;
using System.Linq;
using System.Threading.Tasks;
using Xunit;

namespace DRARODOR.GarnoDor.WebApi.Tests
{
    /// <summary>
    /// The public jobs of the client against the GarnoDor stand-in, started in-process on 127.0.0.1.
    /// </summary>
    public class ApiJobsTests : IDisposable
    {
        /// <summary>
        /// The asserts below depend on the records in the default seed file, such as customer 1
        /// with contact Hans Müller, customer K-2 and supplier 1 "Holzbau Weber AG".
        /// </summary>
        private readonly StandInServer server = new(StandInServer.DefaultSeedFile);

        public ApiJobsTests() => server.Start();

        public void Dispose() => server.Stop();

        /// <summary>
        /// A minimal IFieldSearchInfo for passing a search text or a field filter. A
        /// default-constructed one has a null Field and SearchTerm and the default SearchType, and
        /// one such empty filter is sent in the field search below.
        /// </summary>
        private class Search : IFieldSearchInfo
        {
            public string? Field { get; set; }
            public string? SearchTerm { get; set; }
            public SearchType SearchType { get; set; }
        }

        /// <summary>
        /// Each call builds a new provider, so a connection is shared only between calls made on
        /// the same provider object.
        /// </summary>
        private ApiConnectionProvider Provider(string user = "demo", string password = "demo123")
            => new(new ApiConnectionOptions { BaseUrl = server.BaseUrl, User = user, Password = password });

        /// <summary>
        /// Logs in through a fresh provider and unwraps the ApiConnection that the repositories
        /// take.
        /// </summary>
        private async Task<ApiConnection> Connect(string user = "demo", string password = "demo123")
            => (await Provider(user, password).GetApiConnectionAsync()).EnsureConnection();

        [Fact]
        public async Task Connect_LogsInAndProviderReusesConnection()
        {
            var provider = Provider();
            var first = await provider.GetApiConnectionAsync();

            Assert.True(first.IsSuccess());
            Assert.Equal(DateTimeKind.Utc, first.ValidUntil.Kind);
            // The login must be valid for about one hour, counted in UTC; the window from 59 to 61
            // minutes allows for the time the call takes.
            Assert.InRange(first.ValidUntil, DateTime.UtcNow.AddMinutes(59), DateTime.UtcNow.AddMinutes(61));
            // A second request on the same provider returns the very same connection object, so
            // the provider reuses it instead of logging in again.
            Assert.Same(first.Connection, (await provider.GetApiConnectionAsync()).Connection);
        }

        [Fact]
        public async Task ConfigAndUserContext_CheckAccessWalksUpThePath()
        {
            var config = await new ApiFeatureConfigProvider(Provider()).Get();
            // The server reports German as its language and has the phone search option switched
            // on.
            Assert.Equal("de-DE", config!.ServerLang.Name);
            Assert.Contains(config.Options, o => o.Key == "PersonSearchByPhone" && o.Value);

            var demo = await new ApiUserConfigProvider(Provider()).Get();
            Assert.Equal("demo", demo!.UserName);
            Assert.True(demo.CheckAccess(MasterAccessTargets.DefinitionsTarget, AccessRights.Write));   // from "master"
            Assert.True(demo.CheckAccess("./archive/docs", AccessRights.Search));                     // from "."
            Assert.False(demo.CheckAccess("archive/docs", AccessRights.Write));

            // The read-only user may read and search below the customer target, but may not write
            // to it.
            var reader = await new ApiUserConfigProvider(Provider("leser", "leser123")).Get();
            Assert.True(reader!.CheckAccess(MasterAccessTargets.CustomerTarget + "/7", AccessRights.Read | AccessRights.Search));
            Assert.False(reader.CheckAccess(MasterAccessTargets.CustomerTarget, AccessRights.Write));
            Assert.False(reader.CheckAccess(MasterAccessTargets.SupplierTarget));                      // no "." entry
        }

        [Fact]
        public async Task SearchPerson_ByTextAndField()
        {
            var repo = new PersonSearchRepository(await Connect());

            // The lower-case "mül" matches "Müller". The customer itself comes first with no
            // Contact, followed by its contact 1 of customer 1. With IncludeSuppliers set there is
            // still no supplier hit.
            var res = await repo.SearchPerson(new Search { SearchTerm = "mül" }, null, new PersonSearchOptions { IncludeSuppliers = true });
            Assert.Equal(new IPersonRef[] { new PersonRef(PersonType.Customer, 1), new ContactRef(PersonType.Customer, 1, 1) },
                res.Items.Select(e => e.Reference).ToArray());
            Assert.Null(res.Items[0].Contact);
            Assert.Equal("Hans Müller", res.Items[1].Contact.Name);

            // There is no free text here, only two filters, one of them empty. Only customer K-2
            // comes back, and PersonsOnly keeps contacts out of the result.
            var byCity = await repo.SearchPerson(null, new[] { new Search(), new Search { Field = "cityCode2", SearchTerm = "münchen", SearchType = SearchType.Exact } },
                new PersonSearchOptions { ContactSearchMode = ContactSearchMode.PersonsOnly });
            Assert.Equal("K-2", Assert.Single(byCity.Items).Reference.ToPersonRefString());
        }

        [Fact]
        public async Task SearchPhone_FindsContactByNationalNumber()
        {
            // The number is given in national form, with a space, and it finds contact 2 of
            // customer 1.
            var res = await new PersonSearchRepository(await Connect()).SearchPhone("040 1234562");

            Assert.Equal(new ContactRef(PersonType.Customer, 1, 2), Assert.Single(res.Items).Reference);
        }

        [Fact]
        public async Task SearchMail_ByAddressAndDomain()
        {
            var repo = new PersonSearchRepository(await Connect());

            // The address is written in upper case and still finds the contact, so the address
            // search ignores case. The domain search returns two entries.
            Assert.Equal("Eva Weber", Assert.Single((await repo.SearchMail("EVA.WEBER@holzbau-weber.example", MailSearchMode.Address)).Items).Contact.Name);
            Assert.Equal(2, (await repo.SearchMail("holzbau-weber.example", MailSearchMode.Domain)).Items.Count);
        }

        [Fact]
        public async Task Customer_ReadUpdateCreateDelete()
        {
            var repo = new CustomerRepository(await Connect());

            var customer = (await repo.GetById(1)).Data!.Customer;
            Assert.Equal(Indicator.Office, customer.Indicator);
            // The changed telephone number must be saved by Update and read back by a new GetById.
            customer.Telephone = "040 111";
            Assert.Equal(ServiceResultType.Success, (await repo.Update(customer)).ResultType);
            Assert.Equal("040 111", (await repo.GetById(1)).Data!.Customer.Telephone);

            // The Id 99 passed in is not used. The server hands out 3.
            var created = await repo.Create(new Customer { Id = 99, Name1 = "Neu GmbH", SortName = "NEU" });
            Assert.Equal(3, created.Data!.Customer.Id);
            // A customer without Name1 is rejected as Invalid, and the model state names the field
            // as "customer.name1".
            var invalid = await repo.Create(new Customer { SortName = "OHNE" });
            Assert.Equal(ServiceResultType.Invalid, invalid.ResultType);
            Assert.True(invalid.ModelState.ContainsKey("customer.name1"));

            Assert.Equal(ServiceResultType.Success, (await repo.Delete(3)).ResultType);
            // After a successful delete, the record can no longer be read.
            Assert.Equal(ServiceResultType.NotFound, (await repo.GetById(3)).ResultType);

            var readOnly = new CustomerRepository(await Connect("leser", "leser123"));
            // The same update that demo may make is Forbidden for the read-only user.
            Assert.Equal(ServiceResultType.Forbidden, (await readOnly.Update(customer)).ResultType);
        }

        [Fact]
        public async Task Supplier_ReadUpdateCreateDelete()
        {
            var repo = new SupplierRepository(await Connect());

            var supplier = (await repo.GetById(1)).Data!.Supplier;
            Assert.Equal("Holzbau Weber AG", supplier.Name1);
            supplier.Name2 = "Werk 2";
            // Update returns the saved supplier, so the new Name2 can be checked without a second
            // read.
            Assert.Equal("Werk 2", (await repo.Update(supplier)).Data!.Supplier.Name2);

            var created = await repo.Create(new Supplier { Name1 = "Neu AG" });
            Assert.Equal(2, created.Data!.Supplier.Id);
            Assert.Equal(ServiceResultType.Success, (await repo.Delete(2)).ResultType);
            // Deleting the same id a second time gives NotFound, not Success.
            Assert.Equal(ServiceResultType.NotFound, (await repo.Delete(2)).ResultType);
        }
    }
}
