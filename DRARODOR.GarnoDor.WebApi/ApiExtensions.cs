/*
 * Sends requests over an ApiConnection's client and turns the responses into a service result with
 * model-state messages, a plain value, or a search result. The last two throw when no response
 * arrived or the HTTP status is not a success. The first records errors in model state instead.
 */
using DRARODOR.Common.Mappings;
using DRARODOR.Common.Mappings.Validation;
using DRARODOR.GarnoDor.WebApi.Models;
using RestSharp;
using System;
using System.Threading.Tasks;

namespace DRARODOR.GarnoDor.WebApi
{
    static class ApiExtensions
    {
        /// <summary>
        /// Returns true only when the response is not Completed, with a message such as "Response
        /// Status: TimedOut: " plus the inner error text.
        /// </summary>
        public static bool TryGetResponseError(RestResponseBase res, out Exception? ex)
        {
            if (res.ResponseStatus == ResponseStatus.Completed)
            {
                ex = null;
                return false;
            }
            string errorMsg = $"Response Status: {res.ResponseStatus}";
            if (res.ErrorException is not null)
            {
                errorMsg += ": " + res.ErrorException.Message;
            }
            ex = new Exception(errorMsg, res.ErrorException);
            return true;
        }

        /// <summary>
        /// The reply is a ContentResult envelope: its Status becomes the result type and its
        /// per-field message lists are copied into ms, so a caller's ms gathers them alongside its
        /// own errors.
        /// </summary>
        public static async Task<ServiceResult<T>> ExecuteContentAction<T>(
            this ApiConnection conn,
            RestRequest req,
            IModelStateDictionary? ms = null)
        {
            var rsp = await conn.client.ExecuteAsync<ContentResult<T>>(req);

            if (ms is null)
            {
                ms = new SimpleModelStateDictionary();
            }

            // Transport exceptions go under the empty key, as model-level rather than field
            // errors.
            if (rsp.ErrorException is not null)
            {
                ms.AddErrorForField("", rsp.ErrorException);
            }

            if (rsp.ResponseStatus != ResponseStatus.Completed)
            {
                return new ServiceResult<T>(ServiceResultType.InternalError, default, ms);
            }

            if (rsp.Data.Messages is not null)
            {
                foreach (var pair in rsp.Data.Messages)
                {
                    foreach (var msg in pair.Value)
                    {
                        ms.AddErrorForField(pair.Key, msg);
                    }
                }
            }

            return new ServiceResult<T>(rsp.Data.Status, rsp.Data.Data, ms);
        }

        public static async Task<T> ExecuteAction<T>(
            this ApiConnection conn,
            RestRequest req)
        {
            var rsp = await conn.client.ExecuteAsync<T>(req);

            if (TryGetResponseError(rsp, out var ex))
            {
                throw ex!;
            }

            // Needed because the factory's options report every received response as Completed, so
            // 4xx and 5xx replies reach this point.
            if (rsp.IsSuccessStatusCode)
            {
                return rsp.Data;
            }
            throw new Exception("Status: " + rsp.StatusCode);
        }

        public static async Task<SearchResult<T>> ExecuteSearchAction<T>(
            this ApiConnection conn,
            RestRequest req)
        {
            var rsp = await conn.client.ExecuteAsync<SearchResult<T>>(req);

            if (TryGetResponseError(rsp, out var ex))
            {
                throw ex!;
            }

            if (rsp.IsSuccessStatusCode)
            {
                // A successful reply with no body gives an empty result rather than null.
                return rsp.Data ?? SearchResult<T>.Empty();
            }
            throw new Exception("Status: " + rsp.StatusCode);
        }
    }
}
