/*
 * Records a connection attempt's outcome as a value: either success with a connection and a UTC
 * expiry, or an error with a type and message. An error result with no message gets a default text
 * for its type, and EnsureConnection turns an error into an ApiConnectionException of the same
 * type.
 */
using DRARODOR.Common.Mappings;
using System;
using DRARODOR.GarnoDor.WebApi.Resources;

namespace DRARODOR.GarnoDor.WebApi
{
    public struct ApiConnectionResult
    {
        public ApiConnectionResultType Result { get; private set; }

        public ApiConnection? Connection { get; private set; }

        public DateTime ValidUntil { get; private set; }

        public string? Message { get; private set; }

        /// <summary>
        /// ValidUntil is stored as UTC whatever kind expTime has; Message stays null on success.
        /// </summary>
        public static ApiConnectionResult Success(ApiConnection conn, DateTime expTime)
        {
            if (conn is null)
            {
                throw new ArgumentNullException(nameof(conn));
            }
            return new ApiConnectionResult
            {
                Result = ApiConnectionResultType.Success,
                Connection = conn,
                ValidUntil = expTime.ConvertKind(DateTimeKind.Utc),
            };
        }

        /// <summary>
        /// Success is rejected here, and a null or empty message is replaced by the type's default,
        /// so Error(NetworkError) gets the connection error text.
        /// </summary>
        public static ApiConnectionResult Error(ApiConnectionResultType type, string? error = null)
        {
            if (type == ApiConnectionResultType.Success)
            {
                throw new ArgumentException("Success can't be used for errors", nameof(type));
            }

            if (string.IsNullOrEmpty(error))
            {
                error = type.GetDefaultError();
            }

            return new ApiConnectionResult
            {
                Result = type,
                Message = error,
            };
        }
    }

    public static class ApiConnectionResultExtensions
    {
        public static ApiConnection EnsureConnection(this ApiConnectionResult result)
        {
            if (result.Result != ApiConnectionResultType.Success)
            {
                throw new ApiConnectionException(result.Result, result.Message);
            }

            // A success result with no connection is reported as Unknown rather than returning
            // null.
            if (result.Connection is null)
            {
                throw new ApiConnectionException(ApiConnectionResultType.Unknown, null);
            }

            return result.Connection;
        }


        /// <summary>
        /// Cancelled reuses the framework's standard cancellation text; unlisted types such as
        /// Unknown fall back to the generic unknown error.
        /// </summary>
        public static string GetDefaultError(this ApiConnectionResultType type) => type switch
        {
            ApiConnectionResultType.InvalidConfiguration => ConnectionResources.InvalidConfiguration,
            ApiConnectionResultType.NetworkError => ConnectionResources.ConnError,
            ApiConnectionResultType.AuthenticationError => ConnectionResources.AuthenticationFailed,
            ApiConnectionResultType.ServiceNotAvailable => ConnectionResources.ServiceNotAvailable,
            ApiConnectionResultType.InvalidServer => ConnectionResources.InvalidServer,
            ApiConnectionResultType.Cancelled => new OperationCanceledException().Message,
            _ => ConnectionResources.UnknownError,
        };

        /// <summary>
        /// Also requires a connection, so a success-typed result with no connection counts as a
        /// failure.
        /// </summary>
        public static bool IsSuccess(this ApiConnectionResult result) => result.Result == ApiConnectionResultType.Success && result.Connection is not null;
    }


    public class ApiConnectionException : Exception
    {
        /// <summary>
        /// A null or empty message is replaced with the type's default text, as Error does.
        /// </summary>
        public ApiConnectionException(ApiConnectionResultType type, string? message)
            : base(string.IsNullOrEmpty(message)
                  ? type.GetDefaultError()
                  : message!
            )
        {
            this.Type = type;
        }

        public ApiConnectionResultType Type { get; }
    }
}
