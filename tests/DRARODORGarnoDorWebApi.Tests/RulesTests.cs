using DRARODOR.Common.Mappings;
using DRARODOR.Common.Mappings.Validation;
using DRARODOR.GarnoDor.WebApi.Converters;
using DRARODOR.GarnoDor.WebApi.Models.Master;
using DRARODOR.GarnoDor.WebApi.Resources;
using RestSharp;
using System;
using System.Globalization;
using System.Net;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Text.Json;
using System.Threading.Tasks;
using Xunit;

namespace DRARODOR.GarnoDor.WebApi.Tests
{
    public class RulesTests
    {
        /// <summary>
        /// Parts are split at the first two slashes and the first space, and every part comes out
        /// in upper case. For example "m/s/x/y" gives M, S and "X/Y", because everything after the
        /// second slash up to a space stays in ScanType1. ToString always writes both slashes and
        /// the space, so "a" becomes "A// ".
        /// </summary>
        [Theory]
        [InlineData("a/b/c d e", "A", "B", "C", "D E", "A/B/C D E")]
        [InlineData("a", "A", "", "", "", "A// ")]
        [InlineData("m/s/x/y", "M", "S", "X/Y", "", "M/S/X/Y ")]
        public void ArchiveDocumentType_ParsesAndFormats(string raw, string main, string sub, string scan1, string scan2, string text)
        {
            Assert.True(ArchiveDocumentType.TryParse(raw, out var t));
            Assert.Equal(new[] { main, sub, scan1, scan2 }, new[] { t.MainType, t.SubType, t.ScanType1, t.ScanType2 });
            Assert.Equal(text, t.ToString());
            Assert.False(ArchiveDocumentType.TryParse(null, out _));
        }

        /// <summary>
        /// A bare number takes defaultType and fails when that type is Unknown, though the code 42
        /// is still set. Code 0 fails even with a valid prefix. An unknown prefix such as "Z" fails
        /// with type Unknown, ignoring the default of Customer. Empty text gives Unknown and 0.
        /// </summary>
        [Theory]
        [InlineData("K-42", PersonType.Unknown, true, PersonType.Customer, 42)]
        [InlineData("Supplier-7", PersonType.Unknown, true, PersonType.Supplier, 7)]
        [InlineData("42", PersonType.Supplier, true, PersonType.Supplier, 42)]
        [InlineData("42", PersonType.Unknown, false, PersonType.Unknown, 42)]
        [InlineData("K-0", PersonType.Unknown, false, PersonType.Customer, 0)]
        [InlineData("Z-5", PersonType.Customer, false, PersonType.Unknown, 5)]
        [InlineData("", PersonType.Customer, false, PersonType.Unknown, 0)]
        public void PersonRef_TryParse(string raw, PersonType defaultType, bool ok, PersonType type, int code)
        {
            Assert.Equal(ok, PersonRef.TryParse(raw, CultureInfo.InvariantCulture, out var pRef, defaultType));
            Assert.Equal(new PersonRef(type, code), pRef);
        }

        [Fact]
        public void PersonRef_FormatsAsParsed()
        {
            var pRef = new PersonRef(PersonType.Supplier, 12);

            // The default format writes the short code "L". Long writes the name and Numeric
            // writes the number 2. For a ContactRef, the person reference string leaves out
            // contact code 3.
            Assert.Equal("L-12", pRef.ToString());
            Assert.Equal("Supplier-12", pRef.ToPersonRefString(EnumValueFormat.Long));
            Assert.Equal("2-12", new ContactRef(PersonType.Supplier, 12, 3).ToPersonRefString(EnumValueFormat.Numeric));
            Assert.Equal("Lieferant", PersonType.Supplier.GetDisplayName());
            // Display names are German texts, and an undefined enum value falls back to
            // "Unbekannt".
            Assert.Equal("Unbekannt", ((PersonType)9).GetDisplayName());
        }

        /// <summary>
        /// Web defaults give camelCase property names, as in "personType" below. The two converters
        /// handle the enum codes and the person references.
        /// </summary>
        private static readonly JsonSerializerOptions json = new(JsonSerializerDefaults.Web)
        {
            Converters = { new JsonEnumMapConverter(), new PersonRefConverter() },
        };

        /// <summary>
        /// Short codes are read without regard to case, and so are English names. Numbers map to
        /// the enum value, so 2 gives Supplier and 0 gives Unknown.
        /// </summary>
        [Theory]
        [InlineData("\"L\"", PersonType.Supplier)]
        [InlineData("\"l\"", PersonType.Supplier)]
        [InlineData("\"supplier\"", PersonType.Supplier)]
        [InlineData("2", PersonType.Supplier)]
        [InlineData("0", PersonType.Unknown)]
        public void EnumConverter_ReadsCodesNamesAndNumbers(string raw, PersonType expected)
            => Assert.Equal(expected, JsonSerializer.Deserialize<PersonType>(raw, json));

        [Fact]
        public void EnumConverter_WritesCodesAndRejectsUnknown()
        {
            // PersonType and Indicator are written as their code letters, but ServiceResultType is
            // written as the number 1. A null nullable enum is written as null.
            Assert.Equal("{\"personType\":\"K\",\"indicator\":\"B\",\"status\":1,\"mode\":null}",
                JsonSerializer.Serialize(new { PersonType = PersonType.Customer, Indicator = Indicator.Office, Status = ServiceResultType.Success, Mode = (SearchType?)null }, json));
            Assert.Equal("x", SearchType.Exact.GetEnumCodeString());
            // A code that maps to no value throws instead of giving Unknown.
            Assert.Throws<JsonException>(() => JsonSerializer.Deserialize<PersonType>("\"Z\"", json));
            // Because a contactCode is present, the interface is read as a ContactRef rather than
            // a PersonRef.
            Assert.Equal(new ContactRef(PersonType.Customer, 4, 2), JsonSerializer.Deserialize<IPersonRef>("{\"personType\":\"K\",\"personCode\":4,\"contactCode\":2}", json));
        }

        /// <summary>
        /// A fixed certificate given in DER form as Base64. The pin cases below are checked against
        /// it.
        /// </summary>
        private static readonly X509Certificate cert = new(Convert.FromBase64String("MIICDDCCAXWgAwIBAgIUUZXLZnS+c7908XxnmJyDsi+exfswDQYJKoZIhvcNAQELBQAwGDEWMBQGA1UEAwwNZ2Fybm9kb3IudGVzdDAeFw0yNjEyMTUxNjI2MDJaFw0zNjEyMTIxNjI2MDJaMBgxFjAUBgNVBAMMDWdhcm5vZG9yLnRlc3QwgZ8wDQYJKoZIhvcNAQEBBQADgY0AMIGJAoGBAPfnEEXsd/UVmEMYeCIsidR7FpB8mpM+9iXvTydHgNueBNSTmj73Ks5/oBBBt80qfJ7Id73IUP9EiY9bxaZEcFU4NpkIq9tjZB17uETTrsEDfTG1+y+Erw2+NBrgvRv3npPz4U3ZTY/zj8g19F1rC2oNzdvs9S6Yj1sqJhmwxZY/AgMBAAGjUzBRMB0GA1UdDgQWBBQBXBFyj2kZRfZCEtsGa8L6wDxI3jAfBgNVHSMEGDAWgBQBXBFyj2kZRfZCEtsGa8L6wDxI3jAPBgNVHRMBAf8EBTADAQH/MA0GCSqGSIb3DQEBCwUAA4GBAKCoZ9sh1D3WvDUuR5MbuDIRvIiN6+QIbfn4CnNqsZp8IshANk39CYO+EUroeEiVd5LUQnevw/Oym1JDZdXa77dZ/+8mIz/+LOBrJ865gyDKnEHerJmbR9Py/aEfmEQ1xpI+gTiWfspzeddzCiEQ6vBapja4FGq9TC9JwV7d896p"));

        /// <summary>
        /// Without a pin, only a certificate with no policy errors passes. A pin equal to the
        /// certificate's hash passes despite chain or name errors, whether written lower case with
        /// colons or upper case with spaces. A pin that differs in its last digit fails, and so
        /// does one made only of separators.
        /// </summary>
        [Theory]
        [InlineData(null, SslPolicyErrors.None, true)]
        [InlineData("6f:99:b8:74:58:e6:d4:48:ad:51:38:74:41:47:b9:33:45:27:e8:fe", SslPolicyErrors.RemoteCertificateChainErrors, true)]
        [InlineData("6F99 B874 58E6 D448 AD51 3874 4147 B933 4527 E8FE", SslPolicyErrors.RemoteCertificateNameMismatch, true)]
        [InlineData("6F99B87458E6D448AD5138744147B9334527E8FF", SslPolicyErrors.RemoteCertificateChainErrors, false)]
        [InlineData(" : ", SslPolicyErrors.RemoteCertificateChainErrors, false)]
        public void CertificatePin_AcceptsOnlyValidOrMatchingHash(string? pin, SslPolicyErrors errors, bool accepted)
        {
            CertErrorEventArgs? reported = null;
            var callback = ApiConnectionFactory.GetRemoteCertificateValidationCallback(pin, e => reported = e);

            Assert.Equal(accepted, callback(this, cert, null, errors));
            // The error callback must fire only on rejection, carrying the policy errors passed
            // in. Accepted certificates report nothing.
            Assert.Equal(accepted ? null : (SslPolicyErrors?)errors, reported?.Errors);
        }

        /// <summary>
        /// These cases cover a missing URL, a non-HTTP scheme, an empty user and a null password.
        /// Each must give InvalidConfiguration with the matching resource text before any request
        /// is made.
        /// </summary>
        [Theory]
        [InlineData(null, "u", "p", nameof(ConnectionResources.NoEndpoint))]
        [InlineData("ftp://127.0.0.1/", "u", "p", nameof(ConnectionResources.InvalidEndpoint))]
        [InlineData("http://127.0.0.1:1/", "", "p", nameof(ConnectionResources.NoUser))]
        [InlineData("http://127.0.0.1:1/", "u", null, nameof(ConnectionResources.NoPassword))]
        public async Task Connect_ChecksOptionsBeforeTheNetwork(string? url, string user, string? password, string text)
        {
            var res = await new ApiConnectionFactory().GetApiConnectionAsync(new ApiConnectionOptions { BaseUrl = url, User = user, Password = password });

            Assert.Equal(ApiConnectionResultType.InvalidConfiguration, res.Result);
            Assert.Equal(ConnectionResources.ResourceManager.GetString(text), res.Message);
        }

        /// <summary>
        /// A 400 reply carrying invalid_grant means wrong credentials. Any 5xx means the service is
        /// down and 404 means a wrong server. A 200 whose body holds no token also counts as a
        /// wrong server.
        /// </summary>
        [Theory]
        [InlineData(400, "{\"error\":\"invalid_grant\"}", ApiConnectionResultType.AuthenticationError)]
        [InlineData(500, "", ApiConnectionResultType.ServiceNotAvailable)]
        [InlineData(503, "", ApiConnectionResultType.ServiceNotAvailable)]
        [InlineData(404, "", ApiConnectionResultType.InvalidServer)]
        [InlineData(200, "{\"token_type\":\"bearer\"}", ApiConnectionResultType.InvalidServer)]
        public async Task Connect_MapsTokenReplies(int status, string body, ApiConnectionResultType expected)
        {
            // Port 0 makes the operating system pick a free port.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var reply = Task.Run(async () =>
            {
                using var client = await listener.AcceptTcpClientAsync();
                var stream = client.GetStream();
                // The request is read once, up to 8192 bytes, and not parsed. This only drains it
                // before the canned reply is sent.
                await stream.ReadAsync(new byte[8192], 0, 8192);
                // Content-Length uses the character count, which equals the byte count because the
                // bodies are ASCII. Connection: close ends the exchange after one reply.
                var bytes = Encoding.ASCII.GetBytes($"HTTP/1.1 {status} X\r\nContent-Type: application/json\r\nContent-Length: {body.Length}\r\nConnection: close\r\n\r\n{body}");
                await stream.WriteAsync(bytes, 0, bytes.Length);
            });

            var res = await Connect(((IPEndPoint)listener.LocalEndpoint).Port);
            // Awaiting the reply task makes any failure in the scripted server show up in the test
            // before the listener is stopped.
            await reply;
            listener.Stop();

            Assert.Equal(expected, res.Result);
            Assert.Equal(expected.GetDefaultError(), res.Message);
        }

        [Fact]
        public async Task Connect_MapsTimeoutAndRefusedConnection()
        {
            // The listener is started but never accepts. The operating system still completes the
            // TCP handshake, so the client connects and then waits for an answer that never comes.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            try
            {
                var silent = await Connect(port);   // accepted, never answered: the 8 s token timeout
                Assert.Equal((ApiConnectionResultType.NetworkError, ConnectionResources.RequestTimeout), (silent.Result, silent.Message));
            }
            finally
            {
                listener.Stop();
            }

            // Once the listener is stopped the port is closed, so this connection is refused. The
            // message starts with the ConnError text and a line break, followed by further detail.
            var refused = await Connect(port);
            Assert.Equal(ApiConnectionResultType.NetworkError, refused.Result);
            Assert.StartsWith(ConnectionResources.ConnError + "\n", refused.Message);
        }

        private static Task<ApiConnectionResult> Connect(int port) => new ApiConnectionFactory().GetApiConnectionAsync(
            new ApiConnectionOptions { BaseUrl = $"http://127.0.0.1:{port}/", User = "demo", Password = "demo123" });

        [Fact]
        public async Task Repositories_AnswerBadInputLocally()
        {
            // A request would fail with InternalError: nothing listens on port 1.
            var conn = new ApiConnection(new RestClient("http://127.0.0.1:1/"));
            var customers = new CustomerRepository(conn);
            var suppliers = new SupplierRepository(conn);

            // Ids of zero or below give NotFound. Empty or null customer data gives Invalid, while
            // empty supplier data gives BadRequest.
            Assert.Equal(ServiceResultType.NotFound, (await customers.GetById(0)).ResultType);
            Assert.Equal(ServiceResultType.NotFound, (await customers.Delete(-1)).ResultType);
            Assert.Equal(ServiceResultType.Invalid, (await customers.Update(new Customer())).ResultType);
            Assert.Equal(ServiceResultType.Invalid, (await customers.Update((CustomerContainer)null!)).ResultType);
            Assert.Equal(ServiceResultType.Invalid, (await customers.Create((Customer)null!)).ResultType);
            Assert.Equal(ServiceResultType.NotFound, (await suppliers.GetById(-3)).ResultType);
            Assert.Equal(ServiceResultType.NotFound, (await suppliers.Delete(0)).ResultType);
            Assert.Equal(ServiceResultType.BadRequest, (await suppliers.Update(new Supplier())).ResultType);
            Assert.Equal(ServiceResultType.BadRequest, (await suppliers.Create(new SupplierContainer())).ResultType);
        }
    }
}
