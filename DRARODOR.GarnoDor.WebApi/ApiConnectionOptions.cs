/*
 * Settings read by the connection factory: the endpoint, the optional certificate fingerprint, the
 * credentials and the certificate-failure callback.
 */
using System;

namespace DRARODOR.GarnoDor.WebApi
{
    public class ApiConnectionOptions
    {
        public string? BaseUrl { get; set; }
        public string? CertHash { get; set; }
        public string? User { get; set; }
        public string? Password { get; set; }
        public Action<CertErrorEventArgs>? OnCertError { get; set; }
    }
}
