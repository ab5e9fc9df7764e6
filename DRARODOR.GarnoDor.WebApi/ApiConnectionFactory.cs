/*
 * Checks connection options, then asks the server's "Token" endpoint for a password-grant token.
 * On success it returns a connection whose client sends that token as a JWT bearer. Two clients
 * are built from one options object: the first has no authenticator and only makes the token
 * request, and the second adds the authenticator and is the one returned. The checked failures
 * come back as error results with a type and message, not as exceptions. The static helpers supply
 * the shared response handling, timeouts, certificate check and JSON settings.
 */
using DRARODOR.Common.Mappings;
using DRARODOR.GarnoDor.WebApi.Converters;
using DRARODOR.GarnoDor.WebApi.Resources;
using RestSharp;
using RestSharp.Authenticators;
using RestSharp.Serializers;
using RestSharp.Serializers.Json;
using System;
using System.Net;
using System.Net.Security;
using System.Security.Cryptography.X509Certificates;
using System.Text.Json;
using System.Text.Json.Serialization;
using System.Threading;
using System.Threading.Tasks;

namespace DRARODOR.GarnoDor.WebApi
{
    /// <summary>
    /// Passes the certificate, chain and policy errors of a rejected server certificate to the
    /// OnCertError callback.
    /// </summary>
    public class CertErrorEventArgs : EventArgs
    {
        public CertErrorEventArgs(X509Certificate? cert, X509Chain? chain, SslPolicyErrors err)
        {
            Certificate = cert;
            Chain = chain;
            Errors = err;
        }

        public X509Certificate? Certificate { get; }
        public X509Chain? Chain { get; }
        public SslPolicyErrors Errors { get; }
    }

    /// <summary>
    /// The token endpoint's JSON reply; ExpiresIn is a lifetime in seconds.
    /// </summary>
    class TokenResponseModel
    {
        [JsonPropertyName("access_token")]
        public string? AccessToken { get; set; }
        [JsonPropertyName("token_type")]
        public string? TokenType { get; set; }
        [JsonPropertyName("expires_in")]
        public int ExpiresIn { get; set; }
    }

    public class ApiConnectionFactory : IApiConnectionFactory
    {
        public Task<ApiConnectionResult> GetApiConnectionAsync(ApiConnectionOptions? options)
            => GetApiConnectionAsync(options, default);
        public async Task<ApiConnectionResult> GetApiConnectionAsync(ApiConnectionOptions? options, CancellationToken tkn)
        {
            // Checks stop at the first failure, so a missing URL is reported before a missing user
            // or password.
            if (string.IsNullOrEmpty(options?.BaseUrl))
            {
                return ApiConnectionResult.Error(ApiConnectionResultType.InvalidConfiguration, ConnectionResources.NoEndpoint);
            }
            if (!Uri.TryCreate(options.BaseUrl, UriKind.Absolute, out var baseUri) ||
                (!string.Equals(baseUri.Scheme, Uri.UriSchemeHttp, StringComparison.OrdinalIgnoreCase) &&
                !string.Equals(baseUri.Scheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase)))
            {
                return ApiConnectionResult.Error(ApiConnectionResultType.InvalidConfiguration, ConnectionResources.InvalidEndpoint);
            }

            if (string.IsNullOrEmpty(options.User))
            {
                return ApiConnectionResult.Error(ApiConnectionResultType.InvalidConfiguration, ConnectionResources.NoUser);
            }
            if (string.IsNullOrEmpty(options.Password))
            {
                return ApiConnectionResult.Error(ApiConnectionResultType.InvalidConfiguration, ConnectionResources.NoPassword);
            }


            var clientOptions = GetDefaultOptions(baseUri, options.CertHash, options.OnCertError);

            var client = createClient(clientOptions);

            // Taken before the token request, so the computed expiry errs early: with dtNow
            // 10:00:00 and expires_in 3600, ValidUntil is 11:00:00 UTC.
            var dtNow = DateTime.UtcNow;

            var response = await ExecuteAuthRequest(client, options.User, options.Password, tkn);

            // Not Completed means no HTTP response arrived. Aborted maps to Cancelled and keeps
            // the library's message, a timeout gets its own message, and other failures append the
            // exception text to the generic connection error.
            if (response.ResponseStatus != ResponseStatus.Completed)
            {
                var resType = ApiConnectionResultType.NetworkError;

                var msg = ConnectionResources.ConnError;
                if (response.ResponseStatus == ResponseStatus.Aborted)
                {
                    resType = ApiConnectionResultType.Cancelled;
                    msg = response.ErrorMessage;
                }
                else if (response.ResponseStatus == ResponseStatus.TimedOut)
                {
                    resType = ApiConnectionResultType.NetworkError;
                    msg = ConnectionResources.RequestTimeout;
                }
                else if (response.ErrorException is not null)
                {
                    msg += "\n" + response.ErrorException.Message;
                }

                return ApiConnectionResult.Error(resType, msg);
            }

            // A 200 without access_token falls through to the status checks and, being neither 5xx
            // nor 400, ends as InvalidServer.
            if (response.IsSuccessStatusCode && response.Data?.AccessToken is not null)
            {
                // Reuses the same options, so the returned client keeps the base URL, certificate
                // callback and default timeout.
                clientOptions.Authenticator = new JwtAuthenticator(response.Data.AccessToken);
                var resultClient = new ApiConnection(createClient(clientOptions));

                var expTime = dtNow.AddSeconds(response.Data.ExpiresIn);
                expTime.ConvertKind(DateTimeKind.Local);

                return ApiConnectionResult.Success(resultClient, expTime);
            }

            // Integer division groups codes by hundreds: 503 / 100 is 5, so any code from 500 to
            // 599 gives ServiceNotAvailable.
            if ((int)response.StatusCode / 100 == 5)
            {
                return ApiConnectionResult.Error(ApiConnectionResultType.ServiceNotAvailable, ConnectionResources.ServiceNotAvailable);
            }

            // A 400 is taken as rejected credentials, and any other non-success code, such as 404,
            // as the wrong server.
            if (response.StatusCode != HttpStatusCode.BadRequest)
            {
                return ApiConnectionResult.Error(ApiConnectionResultType.InvalidServer, ConnectionResources.InvalidServer);
            }

            return ApiConnectionResult.Error(ApiConnectionResultType.AuthenticationError, ConnectionResources.AuthenticationFailed);
        }

        /// <summary>
        /// Every received response reports Completed whatever its HTTP status, so ResponseStatus
        /// only signals transport problems and callers must check the status code; MaxTimeout is in
        /// milliseconds.
        /// </summary>
        internal static RestClientOptions GetDefaultOptions() => new()
        {
            CalculateResponseStatus = _ => ResponseStatus.Completed,
            MaxTimeout = 120000, // 2 mins
        };

        internal static RestClientOptions GetDefaultOptions(Uri baseUrl, string? certFingerPrint, Action<CertErrorEventArgs>? triggerAction = null)
        {
            var res = GetDefaultOptions();
            res.RemoteCertificateValidationCallback = GetRemoteCertificateValidationCallback(certFingerPrint, triggerAction);
            res.BaseUrl = baseUrl;

            return res;
        }

        internal static RestClient createClient(RestClientOptions options) => new(options, configureSerialization: configureSerialization);

        internal static void SetRemoteCertificateValidationCallback(RestClientOptions options, string? certFingerPrint, Action<CertErrorEventArgs>? triggerAction = null)
            => options.RemoteCertificateValidationCallback = GetRemoteCertificateValidationCallback(certFingerPrint, triggerAction);

        /// <summary>
        /// Removes spaces and colons, so "AB:CD EF" becomes "ABCDEF"; input made only of separators
        /// becomes null, so no certificate can match it.
        /// </summary>
        internal static RemoteCertificateValidationCallback GetRemoteCertificateValidationCallback(string? certFingerPrint, Action<CertErrorEventArgs>? triggerAction = null)
        {
            if (certFingerPrint is not null)
            {
                certFingerPrint = certFingerPrint.Replace(" ", "").Replace(":", "");
                if (string.IsNullOrEmpty(certFingerPrint))
                {
                    certFingerPrint = null;
                }
            }

            // Accepts a certificate without policy errors, otherwise one whose SHA-1 hash hex
            // equals the fingerprint ignoring case; anything else is reported through
            // triggerAction and rejected.
            return (s, cert, chain, err) =>
            {
                if (err == SslPolicyErrors.None)
                {
                    return true;
                }

                if (certFingerPrint is not null
                    && cert is not null
                    && string.Equals(certFingerPrint, cert.GetCertHashString(), StringComparison.OrdinalIgnoreCase))
                {
                    return true;
                }

                triggerAction?.Invoke(new CertErrorEventArgs(cert, chain, err));

                return false;
            };
        }


        /// <summary>
        /// Web defaults give camelCase names and case-insensitive property matching for every
        /// client built by createClient.
        /// </summary>
        private static JsonSerializerOptions jOptions = new JsonSerializerOptions(JsonSerializerDefaults.Web)
        {
            Converters = {
                new JsonEnumMapConverter(),
                new PersonRefConverter(),
                new PendingEntryMetaConverter(),
            }
        };

        private static void configureSerialization(SerializerConfig config)
        {
            config.UseSystemTextJson(jOptions);
        }


        /// <summary>
        /// Posts the credentials as form fields; the 8-second timeout overrides the two-minute
        /// client default for this request only.
        /// </summary>
        internal static Task<RestResponse<TokenResponseModel>> ExecuteAuthRequest(RestClient client, string user, string password, CancellationToken tkn = default)
        {
            RestRequest req = new("Token", Method.Post);
            req.RequestFormat = DataFormat.None;

            req.AddParameter("grant_type", "password", ParameterType.GetOrPost);
            req.AddParameter("username", user, ParameterType.GetOrPost);
            req.AddParameter("password", password, ParameterType.GetOrPost);
            req.Timeout = TimeSpan.FromSeconds(8); // 8 Secs.

            return client.ExecuteAsync<TokenResponseModel>(req, tkn);
        }
    }
}
