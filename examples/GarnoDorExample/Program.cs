// Short example of the GarnoDor web API client (DRARODOR.GarnoDor.WebApi): login, feature config and user
// context, person search, customer and supplier read/update/create/delete, and the error texts for a wrong
// password and an unreachable server.
// Call: GarnoDorExample.exe <url> <user> <password>   e.g. http://127.0.0.1:5080/ demo demo123
using DRARODOR.Common.Mappings;
using DRARODOR.Common.Mappings.Validation;
using DRARODOR.GarnoDor.WebApi;
using DRARODOR.GarnoDor.WebApi.Models;
using DRARODOR.GarnoDor.WebApi.Models.Master;
using System;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading.Tasks;

namespace GarnoDorExample
{
    /// <summary>
    /// Runs each step against the server once, in a fixed order, and writes every outcome to the
    /// console. Every step after the login reuses the connection that the login returned.
    /// </summary>
    internal static class Program
    {
        /// <summary>
        /// The smallest ISearchInfo for the person search. Callers set only SearchTerm, so
        /// SearchType keeps its enum default.
        /// </summary>
        private class TextSearch : ISearchInfo
        {
            public string? SearchTerm { get; set; }
            public SearchType SearchType { get; set; }
        }

        /// <summary>
        /// Exit code 2 means too few arguments, 1 a failed login and 0 that all steps ran. Failed
        /// steps after the login are only printed and never change the exit code.
        /// </summary>
        private static async Task<int> Main(string[] args)
        {
            if (args.Length < 3)
            {
                Console.WriteLine("Aufruf: GarnoDorExample.exe <url> <benutzer> <passwort>");
                return 2;
            }
            // The same three arguments are used again below for the wrong-password and
            // unreachable-server attempts.
            var options = new ApiConnectionOptions { BaseUrl = args[0], User = args[1], Password = args[2] };
            var provider = new ApiConnectionProvider(options);

            var login = await provider.GetApiConnectionAsync();
            Console.WriteLine($"Anmeldung: {login.Result} {login.Message} (gültig bis {login.ValidUntil:u})");
            // Without a successful login there is no connection to give the repositories, so the
            // run stops here.
            if (!login.IsSuccess())
            {
                return 1;
            }
            var conn = login.EnsureConnection();

            // Both configuration providers take the provider, not the connection. The ! operators
            // assume the server returned a configuration and a user.
            var config = await new ApiFeatureConfigProvider(provider).Get();
            Console.WriteLine($"Konfiguration: Sprache {config!.ServerLang.Name}, Datumstrenner '{config.ServerLang.DateSeparator}', Länder {string.Join(",", config.OwnCountryCodes)}, "
                + $"Optionen {string.Join(", ", config.Options.Select(o => o.Key + "=" + o.Value))}");
            var user = await new ApiUserConfigProvider(provider).Get();
            Console.WriteLine($"Benutzer: {user!.UserName} ({user.Type}), Admin: {user.IsAdmin}");
            Console.WriteLine($"  Kunden lesen/schreiben: {user.CheckAccess(MasterAccessTargets.CustomerTarget, AccessRights.Read | AccessRights.Write)}, "
                + $"Lieferanten suchen: {user.CheckAccess(MasterAccessTargets.SupplierTarget, AccessRights.Search)}, Definitionen schreiben: {user.CheckAccess(MasterAccessTargets.DefinitionsTarget, AccessRights.Write)}");

            var search = new PersonSearchRepository(conn);
            // The second argument is passed as null, and IncludeSuppliers is the only search
            // option set.
            Print("Suche 'mül'", await search.SearchPerson(new TextSearch { SearchTerm = "mül" }, null, new PersonSearchOptions { IncludeSuppliers = true }));
            Print("Suche Telefon 040 1234562", await search.SearchPhone("040 1234562"));
            // Domain mode is given the part after the @, without the @ itself.
            Print("Suche Mail @holzbau-weber.example", await search.SearchMail("holzbau-weber.example", MailSearchMode.Domain));

            var customers = new CustomerRepository(conn);
            // Print returns the data only on success, so a failed read leaves customer null and
            // skips the update.
            var customer = Print("Kunde 1 lesen", await customers.GetById(1), c => c?.Customer?.Name1)?.Customer;
            if (customer is not null)
            {
                // The object that was read is changed in place and sent back whole.
                customer.Telephone = "+49 40 7654321";
                Print("Kunde 1 ändern", await customers.Update(customer), c => c?.Customer?.Telephone);
            }
            var newCustomer = Print("Kunde anlegen", await customers.Create(new Customer { Name1 = "Beispiel Kunde GmbH", SortName = "BEISPIEL", CityCode2 = "Köln" }), c => "Id " + c?.Customer?.Id)?.Customer;
            // The customer is created without Name1. describe runs only on success; otherwise the
            // ModelState loop in Print lists any field messages the server returns.
            Print("Kunde ohne Name anlegen", await customers.Create(new Customer { SortName = "OHNENAME" }), c => c?.Customer?.Id.ToString());
            if (newCustomer is not null)
            {
                // Deletes and then reads the same id, so the second line shows the result type the
                // server gives for a deleted customer.
                Print($"Kunde {newCustomer.Id} löschen", await customers.Delete(newCustomer.Id), c => c?.Customer?.Name1);
                Print($"Kunde {newCustomer.Id} lesen", await customers.GetById(newCustomer.Id), c => c?.Customer?.Name1);
            }

            var suppliers = new SupplierRepository(conn);
            var supplier = Print("Lieferant 1 lesen", await suppliers.GetById(1), s => s?.Supplier?.Name1)?.Supplier;
            if (supplier is not null)
            {
                supplier.Name2 = "Niederlassung Süd";
                Print("Lieferant 1 ändern", await suppliers.Update(supplier), s => s?.Supplier?.Name2);
            }
            var newSupplier = Print("Lieferant anlegen", await suppliers.Create(new Supplier { Name1 = "Beispiel Lieferant AG", SortName = "BEISPIELLIEF" }), s => "Id " + s?.Supplier?.Id)?.Supplier;
            if (newSupplier is not null)
            {
                Print($"Lieferant {newSupplier.Id} löschen", await suppliers.Delete(newSupplier.Id), s => s?.Supplier?.Name1);
            }

            // A factory with its own options, separate from the provider above. Adding a suffix to
            // the real password makes it wrong while user and URL stay valid.
            var factory = new ApiConnectionFactory();
            var wrong = await factory.GetApiConnectionAsync(new ApiConnectionOptions { BaseUrl = args[0], User = args[1], Password = args[2] + "-falsch" });
            Console.WriteLine($"Falsches Passwort: {wrong.Result}: {wrong.Message}");
            // FreePort gives a loopback port that had no listener a moment earlier, so this login
            // shows the text for a failed connection.
            var unreachable = await factory.GetApiConnectionAsync(new ApiConnectionOptions { BaseUrl = $"http://127.0.0.1:{FreePort()}/", User = args[1], Password = args[2] });
            Console.WriteLine($"Server nicht erreichbar: {unreachable.Result}: {unreachable.Message}");
            return 0;
        }

        /// <summary>
        /// Prints the total count, then one line per item in Items.
        /// </summary>
        private static void Print(string title, SearchResult<ContactSearchEntry> result)
        {
            Console.WriteLine($"{title}: {result.TotalCount} Treffer");
            foreach (var entry in result.Items)
            {
                // The contact part is added only when the entry has a Contact; otherwise the line
                // ends after the person's Name1.
                Console.WriteLine($"  {entry.Reference.ToPersonRefString()} {entry.Reference.PersonType.GetDisplayName()}: {entry.Person.Name1}"
                    + (entry.Contact is null ? "" : $" / Ansprechpartner {entry.Contact.ContactCode} {entry.Contact.Name} {entry.Contact.Email} {entry.Contact.Telephone}"));
            }
        }

        /// <summary>
        /// Used by every repository call. The describe text appears only for Success, and each
        /// ModelState key is listed with its messages joined by semicolons. It returns Data on
        /// Success and null otherwise, which callers use to skip follow-up steps.
        /// </summary>
        private static T? Print<T>(string title, ServiceResult<T> result, Func<T?, string?> describe) where T : class
        {
            Console.WriteLine($"{title}: {result.ResultType} {(result.ResultType == ServiceResultType.Success ? describe(result.Data) : "")}");
            foreach (var field in result.ModelState)
            {
                Console.WriteLine($"  [{field.Key}] {string.Join("; ", field.Value)}");
            }
            return result.ResultType == ServiceResultType.Success ? result.Data : null;
        }

        /// <summary>A port on 127.0.0.1 nobody listens on (taken and given back at once).</summary>
        private static int FreePort()
        {
            // Port 0 lets the operating system pick an unused port. The port is read from
            // LocalEndpoint, and stopping the listener frees it before it is returned.
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            var port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }
    }
}
