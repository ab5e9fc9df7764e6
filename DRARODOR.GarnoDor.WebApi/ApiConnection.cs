/*
 * Holds the RestSharp client that the request extension methods use; only code in this assembly
 * can construct it.
 */
using RestSharp;
using System;

namespace DRARODOR.GarnoDor.WebApi
{
    public class ApiConnection
    {
        public const string ApiPrefix = "api/";

        internal readonly RestClient client;

        internal ApiConnection(RestClient client)
        {
            this.client = client ?? throw new ArgumentNullException(nameof(client));
        }
    }
}
