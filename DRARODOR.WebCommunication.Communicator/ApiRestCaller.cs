/*
 * Sends synchronous GET and POST requests through one HttpClient that the constructor builds once
 * and reuses for every call. The constructor fixes TLS 1.2, the base address and the timeout. It
 * can also load client certificates from files and can replace server certificate validation with
 * a callback. For each request, DoApiRestCall clears the client's default headers and rebuilds
 * them from the stored Basic credentials and the caller's headers. It then blocks until the
 * request finishes and copies the response parts into an ApiRestCallResultData with a CallResult
 * code. Request exceptions are logged along their inner-exception chain and mapped to codes; log
 * lines go to the ILogger if one was given, otherwise to LogFilePath if set.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Net.Http;

using System.Security.Cryptography.X509Certificates;
using System.Net.Security;
using System.Net;
using System.Net.Http.Headers;
using Microsoft.Extensions.Logging;
using DRARODOR.WebCommunication.Data;
using System.IO;
using System.Security.Authentication;

namespace DRARODOR.WebCommunication.Communicator
{
    /// <summary>
    /// Die Klasse übernimmt die Api-Rest-Calls.
    /// </summary>
    public class ApiRestCaller
    {

        #region private Felder

        /// <summary>
        /// Der HttpClient für die Kommunikation.
        /// </summary>
        private HttpClient m_httpClient = null;

        /// <summary>
        /// Der Logger für das Logging.
        /// </summary>
        private readonly ILogger m_logger = null;

        /// <summary>
        /// Target file for log lines when no logger was injected; it stays empty until LogFilePath
        /// is set, so by default nothing is written to a file.
        /// </summary>
        private string m_logFilePath = "";

        /// <summary>
        /// true, wenn Zertifikate verwendet werden sollen.
        /// </summary>
        private readonly bool m_useCertificates = false;

        /// <summary>
        /// Die Pfade zu den Client-Zertifkaten.
        /// </summary>
        private readonly IEnumerable<string> m_certificateFilePathes = null;

        /// <summary>
        /// true, wenn User und Passwort verwendet werden sollen.
        /// </summary>
        private readonly bool m_useUserPassword = false;

        /// <summary>
        /// User name for the Basic Authorization header; it is used only when m_useUserPassword is
        /// true and both it and m_password are non-blank.
        /// </summary>
        private readonly string m_userName = "";

        /// <summary>
        /// Password that is joined with m_userName as "user:password" before Base64 encoding in
        /// DoApiRestCall.
        /// </summary>
        private readonly string m_password = "";

        #endregion

        /// <summary>
        /// Der Konstruktor.
        /// </summary>
        /// <param name="loggerSet">Der Logger für das Logging.</param>
        /// <param name="baseAddressSet">Die Basisadresse.</param>
        public ApiRestCaller(ILogger loggerSet, string baseAddressSet, bool useUserPasswordSet, string userNameSet, string passwordSet, bool useCertificatesSet, IEnumerable<string> certificateFilePathesSet)
            : this(baseAddressSet, useUserPasswordSet, userNameSet, passwordSet, useCertificatesSet, certificateFilePathesSet, false)
        {
            // The chained constructor receives false for accepting all server certificates and the
            // default timeout of zero, so this overload always validates server certificates
            // normally and keeps HttpClient's default timeout.
            this.m_logger = loggerSet;
        }

        /// <summary>
        /// Der Konstruktor.
        /// </summary>
        /// <param name="baseAddressSet">Die Basisauresse.</param>
        public ApiRestCaller(string baseAddressSet, bool acceptAllServerCertificatesSet)
            : this(baseAddressSet, false, "", "", false, null, acceptAllServerCertificatesSet)
        {
        }

        /// <summary>
        /// Der Konstruktor.
        /// </summary>
        /// <param name="baseAddressSet">Die Basisauresse.</param>
        public ApiRestCaller(string baseAddressSet, bool useUserPasswordSet, string userNameSet, string passwordSet, bool useCertificatesSet, IEnumerable<string> certificateFilePathesSet, 
            bool acceptAllServerCertificatesSet, int timeoutSeconds = 0)
        {
            // Credentials are only stored here; the Authorization header is built again on each
            // call in DoApiRestCall.
            this.m_useUserPassword = useUserPasswordSet;
            this.m_userName = userNameSet;
            this.m_password = passwordSet;

            this.m_useCertificates = useCertificatesSet;
            this.m_certificateFilePathes = certificateFilePathesSet;

            // With SslProtocols limited to Tls12, a server that offers only other TLS versions
            // fails the handshake when the first request is sent.
            var handler = new HttpClientHandler()
            {
                SslProtocols = SslProtocols.Tls12
            };

            // Zertifikate prüfen.
            if ((this.m_useCertificates == true) && (this.m_certificateFilePathes != null) && (this.m_certificateFilePathes.Count() > 0))
            {
                // Manual mode makes the handler present the certificates added to
                // ClientCertificates instead of choosing one itself.
                handler.ClientCertificateOptions = ClientCertificateOption.Manual;

                foreach (var dateiPfad in this.m_certificateFilePathes)
                {
                    // Paths that do not exist are skipped without notice, so a wrong path leaves
                    // fewer or no client certificates. A file that exists but cannot be read as a
                    // certificate makes the X509Certificate2 constructor throw out of this
                    // constructor.
                    if (File.Exists(dateiPfad) == true)
                    {
                        handler.ClientCertificates.Add(new X509Certificate2(dateiPfad));
                    }
                }
            }

            // Alle Serverzertifikate akzeptieren.
            if (acceptAllServerCertificatesSet == true)
            {
                // The callback ignores sslPolicyErrors, so name mismatches, untrusted chains and
                // expired server certificates all pass the handshake.
                handler.ServerCertificateCustomValidationCallback = AcceptAllCertifications;
            }

            this.m_httpClient = new HttpClient(handler);
            this.m_httpClient.BaseAddress = new Uri(baseAddressSet);

            // Timeout setzen.
            if (timeoutSeconds > 0)
            {
                // Zero or a negative value keeps HttpClient's default timeout. When a timeout
                // expires, the resulting cancellation exception reaches the general catch blocks
                // in DoApiRestCall and ends as Error.
                this.m_httpClient.Timeout = TimeSpan.FromSeconds(timeoutSeconds);
            }
        }

        /// <summary>
        /// Der Callback für die Zertifikatsvalidierung iwmmer auf true setzen.
        /// </summary>
        /// <param name="sender">Das Sender-Object.</param>
        /// <param name="certificate">Das Zertifikat.</param>
        /// <param name="chain">Die X509Chain.</param>
        /// <param name="sslPolicyErrors">Die SslPolicyErrors.</param>
        /// <returns>true, wenn das Zertifikat akzeptiert wird, ansonsten false.</returns>
        private bool AcceptAllCertifications(object sender, X509Certificate certificate, X509Chain chain, SslPolicyErrors sslPolicyErrors)
        {
            // Returning true for every input makes the handler treat any server certificate as
            // valid.
            return true;
        }

        /// <summary>
        /// Die Methode führt den API-Rest-Call aus.
        /// </summary>
        /// <param name="callData">Die Daten für den Api-Rest-Call.</param>
        /// <returns>Die Ergebnisdaten des Api-Rest-Calls.</returns>
        public ApiRestCallResultData DoApiRestCall(ApiRestCallData callData)
        {
            // The result object is returned on every path through the switch. Callers learn about
            // failures by reading CallResult, not by catching exceptions from the request itself.
            var callResultData = new ApiRestCallResultData();

            if (callData != null)
            {
                // The default headers belong to the shared client, so they are cleared first to
                // drop the Authorization and custom headers of the previous call. They stay on the
                // client until the next call clears them again.
                this.m_httpClient.DefaultRequestHeaders.Clear();

                // Basic-Authentication, wenn gefordert.
                if (this.m_useUserPassword == true)
                {
                    // If either value is blank, no Authorization header is sent even though
                    // m_useUserPassword is true.
                    if ((string.IsNullOrWhiteSpace(this.m_userName) == false) && (string.IsNullOrWhiteSpace(this.m_password) == false))
                    {
                        // Example: user "a" and password "b" give the bytes of "a:b", which encode
                        // to "YTpi" and produce the header "Basic YTpi"; characters outside ASCII
                        // become '?' under Encoding.ASCII.
                        var user_pass = Encoding.ASCII.GetBytes(String.Format("{0}:{1}", this.m_userName, this.m_password));
                        var authenticationHeaderValue = new AuthenticationHeaderValue("Basic", Convert.ToBase64String(user_pass));
                        this.m_httpClient.DefaultRequestHeaders.Authorization = authenticationHeaderValue;
                    }
                }

                // Headers setzen, wenn gefordert.
                if (callData.Headers != null)
                {
                    // Einfache Header.
                    if (callData.Headers.HeadersSingleValue != null)
                    {
                        foreach (var headerEntry in callData.Headers.HeadersSingleValue)
                        {
                            // Add throws for invalid header names and for names that HttpClient
                            // keeps on the content, such as Content-Type. These Add calls run
                            // before the try blocks below, so such an exception leaves
                            // DoApiRestCall uncaught.
                            this.m_httpClient.DefaultRequestHeaders.Add(headerEntry.Key, headerEntry.Value);
                        }
                    }

                    // Listen von Header mit mehreren Werten.
                    if (callData.Headers.HeadersValueLists != null)
                    {
                        foreach (var headerEntry in callData.Headers.HeadersValueLists)
                        {
                            // The enumerable overload sends every value of the list under the same
                            // header name; a name already added above gets these values appended.
                            this.m_httpClient.DefaultRequestHeaders.Add(headerEntry.Key, headerEntry.Value);
                        }
                    }
                }

                // Only Get and Post send a request; any other method value goes to the default
                // branch without touching the network.
                switch (callData.HttpMethod)
                {
                    case ApiRestCallHttpMethod.Get:

                        try
                        {
                            this.WriteLogInformation("ApiRestCaller.DoApiRestCall Get ausführen.");
                            callResultData.TransferDate = DateTime.Now;
                            // GetAwaiter().GetResult() blocks the calling thread until the
                            // response arrives. It rethrows the original exception instead of an
                            // AggregateException, which is what lets the typed catch blocks below
                            // match.
                            var response = this.m_httpClient.GetAsync(callData.RelativeAddress).GetAwaiter().GetResult();

                            if (response != null)
                            {
                                this.WriteLogInformation("ApiRestCaller.DoApiRestCall Get ausgeführt, Ergebnis erhalten.");

                                IEnumerable<string> conentTypen = null;

                                if ((response.Content.Headers.TryGetValues("Content-Type", out conentTypen) == true) &&
                                    (conentTypen != null) && (conentTypen.Count() > 0))
                                {
                                    string contentType = conentTypen.First();
                                }

                                // The response is not disposed here; its Content and headers are
                                // handed to the caller, who has to read the body. Any received
                                // status, including 404 or 500, counts as CallDone, and the caller
                                // decides by IsSuccessStatusCode and StatusCode.
                                callResultData.Content = response.Content;
                                callResultData.Headers = response.Headers;
                                callResultData.IsSuccessStatusCode = response.IsSuccessStatusCode;
                                callResultData.ReasonPhrase = response.ReasonPhrase;
                                callResultData.StatusCode = response.StatusCode;

                                callResultData.CallResult = ApiRestCallCallResult.CallDone;
                            }
                            else
                            {
                                this.WriteLogError("ApiRestCaller.DoApiRestCall Get ausgeführt, kein Ergebnis erhalten.");
                                callResultData.CallResult = ApiRestCallCallResult.ErrorNoResult;
                            }
                        }
                        catch (InvalidOperationException ioEx)
                        {
                            // The loop logs the message of the exception and then of each inner
                            // exception, so the underlying cause of a wrapped error also appears
                            // in the log.
                            for (Exception ex = ioEx; ex != null; ex = ex.InnerException)
                            {
                                this.WriteLogError("ApiRestCaller.DoApiRestCall Get Fehler Invalid Operation: {0}", ex.Message);
                            }

                            callResultData.CallResult = ApiRestCallCallResult.ErrorInvalidOperation;
                        }
                        catch (HttpRequestException httpEx)
                        {
                            // HttpRequestException covers connection, name resolution and TLS
                            // failures. HTTP error statuses do not arrive here, because the status
                            // code is never turned into an exception.
                            for (Exception ex = httpEx; ex != null; ex = ex.InnerException)
                            {
                                this.WriteLogError("ApiRestCaller.DoApiRestCall Get Fehler Http Request: {0}", ex.Message);
                            }

                            callResultData.CallResult = ApiRestCallCallResult.ErrorHttpRequest;
                        }
                        catch (Exception ex)
                        {
                            // Any other exception, including the cancellation raised by a timeout,
                            // ends as the general Error code.
                            for (Exception exInt = ex; exInt != null; exInt = exInt.InnerException)
                            {
                                this.WriteLogError("ApiRestCaller.DoApiRestCall Get Fehler: {0}", exInt.Message);
                            }

                            callResultData.CallResult = ApiRestCallCallResult.Error;
                        }

                        break;

                    case ApiRestCallHttpMethod.Post:

                        try
                        {
                            this.WriteLogInformation("ApiRestCaller.DoApiRestCall Post ausführen.");
                            callResultData.TransferDate = DateTime.Now;
                            // The caller supplies the body and its content headers through
                            // callData.HttpContent; the blocking wait and the exception mapping
                            // work as in the Get branch.
                            var response = this.m_httpClient.PostAsync(callData.RelativeAddress, callData.HttpContent).GetAwaiter().GetResult(); // Result wait auf die Ausführung.

                            if (response != null)
                            {
                                this.WriteLogInformation("ApiRestCaller.DoApiRestCall Post ausgeführt, Ergebnis erhalten.");

                                IEnumerable<string> conentTypen = null;

                                if ((response.Content.Headers.TryGetValues("Content-Type", out conentTypen) == true) &&
                                    (conentTypen != null) && (conentTypen.Count() > 0))
                                {
                                    string contentType = conentTypen.First();
                                }

                                // As for Get, the undisposed response parts are passed to the
                                // caller, and every received status code counts as CallDone.
                                callResultData.Content = response.Content;
                                callResultData.Headers = response.Headers;
                                callResultData.IsSuccessStatusCode = response.IsSuccessStatusCode;
                                callResultData.ReasonPhrase = response.ReasonPhrase;
                                callResultData.StatusCode = response.StatusCode;

                                callResultData.CallResult = ApiRestCallCallResult.CallDone;
                            }
                            else
                            {
                                this.WriteLogError("ApiRestCaller.DoApiRestCall Post ausgeführt, kein Ergebnis erhalten.");
                                callResultData.CallResult = ApiRestCallCallResult.ErrorNoResult;
                            }
                        }
                        catch (InvalidOperationException ioEx)
                        {
                            for (Exception ex = ioEx; ex != null; ex = ex.InnerException)
                            {
                                this.WriteLogError("ApiRestCaller.DoApiRestCall Fehler Invalid Operation: {0}", ex.Message);
                            }

                            callResultData.CallResult = ApiRestCallCallResult.ErrorInvalidOperation;
                        }
                        catch (HttpRequestException httpEx)
                        {
                            for (Exception ex = httpEx; ex != null; ex = ex.InnerException)
                            {
                                this.WriteLogError("ApiRestCaller.DoApiRestCall Fehler Http Request: {0}", ex.Message);
                            }

                            callResultData.CallResult = ApiRestCallCallResult.ErrorHttpRequest;
                        }
                        catch (Exception ex)
                        {
                            for (Exception exInt = ex; exInt != null; exInt = exInt.InnerException)
                            {
                                this.WriteLogError("ApiRestCaller.DoApiRestCall Fehler: {0}", exInt.Message);
                            }

                            callResultData.CallResult = ApiRestCallCallResult.Error;
                        }
                        break;

                    default:

                        // The method is logged by name, and TransferDate is still set so the
                        // result carries the time of the rejected call.
                        this.WriteLogError("ApiRestCaller.DoApiRestCall Fehler: Falsche Http-Methode: {0}", callData.HttpMethod.ToString());
                        callResultData.TransferDate = DateTime.Now;
                        callResultData.CallResult = ApiRestCallCallResult.ErrorWrongCallMethod;
                        break;
                }
            }
            else
            {
                // A null callData yields ErrorNoData without clearing or changing the client's
                // headers.
                this.WriteLogError("ApiRestCaller.DoApiRestCall Fehler: Keine Daten für den Aufruf vorhanden.");
                callResultData.TransferDate = DateTime.Now;
                callResultData.CallResult = ApiRestCallCallResult.ErrorNoData;
            }

            return callResultData;
        }

        /// <summary>
        /// Die Methode schreibt eine Information ins Log.
        /// </summary>
        /// <param name="logText">Das zu logende Ereignis.</param>
        /// <param name="args">Die Argumente.</param>
        private void WriteLogInformation(string logText, params object[] args)
        {
            // An injected logger takes precedence, and the file is then never written. The text
            // goes to the logger as a message template with args, while the file path fills the
            // same {0} placeholders with string.Format.
            if (this.m_logger != null)
            {
                this.m_logger.LogInformation(logText, args);
                return;
            }

            if (string.IsNullOrWhiteSpace(this.m_logFilePath) == false)
            {
                this.WriteToLogfile("Information: " + string.Format(logText, args));
            }
        }

        /// <summary>
        /// Die Methode schreibt einen Fehler ins Log.
        /// </summary>
        /// <param name="logText">Das zu logende Ereignis.</param>
        /// <param name="args">Die Argumente.</param>
        private void WriteLogError(string logText, params object[] args)
        {
            // Same precedence as WriteLogInformation: logger first, log file only when there is no
            // logger.
            if (m_logger != null)
            {
                m_logger.LogError(logText, args);
                return;
            }

            if (string.IsNullOrWhiteSpace(this.m_logFilePath) == false)
            {
                this.WriteToLogfile("Error: " + string.Format(logText, args));
            }
        }

        /// <summary>
        /// Die Methode schreibt etwas in ein Logfile.
        /// </summary>
        /// <param name="logText">Der zu loggende Text.</param>
        private void WriteToLogfile(string logText)
        {
            try
            {
                if (string.IsNullOrWhiteSpace(this.LogFilePath) == false)
                {
                    // Each line is the local time in round-trip "o" format, a space, the text and
                    // CRLF. Any write failure, such as a missing directory or a locked file, is
                    // swallowed so that logging never interrupts a request.
                    File.AppendAllText(this.LogFilePath, String.Format("{0} {1}\r\n", DateTime.Now.ToString("o"), logText));
                }
            }
            catch (Exception)
            {

            }

        }

        #region Properties

        /// <summary>
        /// Die Basisadresse, die aufgerufen wird.
        /// </summary>
        /// <remarks>Für Testzwecke.</remarks>
        public string BaseUrl
        {
            get { return this.m_httpClient.BaseAddress.AbsoluteUri; }
        }

        /// <summary>
        /// Der Pfad für die Logdatei, sonst null.
        /// </summary>
        public string LogFilePath
        {
            // May be set at any time after construction; an empty or whitespace value turns file
            // logging off.
            get { return this.m_logFilePath; }
            set { this.m_logFilePath = value; }
        }

        #endregion
    }
}
