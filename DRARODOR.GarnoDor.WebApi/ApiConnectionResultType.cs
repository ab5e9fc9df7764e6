namespace DRARODOR.GarnoDor.WebApi
{
    /// <summary>
    /// Success must stay 0: a default ApiConnectionResult counts as Success without a connection.
    /// </summary>
    public enum ApiConnectionResultType
    {
        Success = 0,
        InvalidConfiguration,
        NetworkError,
        AuthenticationError,
        ServiceNotAvailable,
        InvalidServer,
        Cancelled,
        Unknown,
    }
}
