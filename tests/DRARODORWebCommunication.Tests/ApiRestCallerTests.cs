/*
 * Starts an HttpListener on a free loopback port that echoes each request's method, path, X-Test
 * header and body, and answers 404 for paths ending in "fehlt". The tests then check the status,
 * content, headers, call result and log file lines that ApiRestCaller produces for successful
 * calls, wrong input and an unreachable server.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using DRARODOR.WebCommunication.Communicator;
using DRARODOR.WebCommunication.Data;
using Xunit;

namespace DRARODOR.WebCommunication.Tests
{
  public class ApiRestCallerTests : IDisposable
  {
    private readonly HttpListener m_listener = new HttpListener();
    private readonly string m_baseUrl;

    public ApiRestCallerTests()
    {
      // A TcpListener on port 0 borrows a free port from the operating system and releases it
      // again, so that HttpListener can bind to it.
      var socket = new TcpListener(IPAddress.Loopback, 0);
      socket.Start();
      int port = ((IPEndPoint)socket.LocalEndpoint).Port;
      socket.Stop();

      m_baseUrl = string.Format("http://127.0.0.1:{0}/", port);
      m_listener.Prefixes.Add(m_baseUrl);
      m_listener.Start();
      // The answer loop runs in the background until the listener closes.
      Task.Run(() => Antworten());
    }

    /// <summary>
    /// Antwortet mit Methode, Pfad, dem Header X-Test und dem Body der Anfrage.
    /// </summary>
    private void Antworten()
    {
      while (m_listener.IsListening)
      {
        HttpListenerContext context;
        // GetContext throws once the listener is closed, and that ends the loop.
        try { context = m_listener.GetContext(); }
        catch (Exception) { return; }

        string body = new StreamReader(context.Request.InputStream).ReadToEnd();
        // The four parts are joined by spaces even when one is empty. A GET without a body
        // therefore ends in a space, and a request without X-Test has two spaces in a row.
        byte[] answer = Encoding.UTF8.GetBytes(string.Format("{0} {1} {2} {3}", context.Request.HttpMethod, context.Request.Url.AbsolutePath, context.Request.Headers["X-Test"], body));
        context.Response.StatusCode = context.Request.Url.AbsolutePath.EndsWith("fehlt") ? 404 : 200;
        context.Response.AddHeader("X-Antwort", "ja");
        context.Response.OutputStream.Write(answer, 0, answer.Length);
        context.Response.Close();
      }
    }

    public void Dispose()
    {
      // Closing the listener also ends the answer loop.
      m_listener.Close();
    }

    [Fact]
    public void GetUndPostLiefernStatusInhaltUndHeader()
    {
      string logFile = Path.GetTempFileName();
      // The log goes to a temp file so that the asserts can read the logged lines.
      var caller = new ApiRestCaller(m_baseUrl, false) { LogFilePath = logFile };

      var getData = new ApiRestCallData { RelativeAddress = "api/daten", HttpMethod = ApiRestCallHttpMethod.Get };
      getData.AddHeader("X-Test", "eins");
      ApiRestCallResultData getResult = caller.DoApiRestCall(getData);

      Assert.Equal(ApiRestCallCallResult.CallDone, getResult.CallResult);
      Assert.Equal(HttpStatusCode.OK, getResult.StatusCode);
      Assert.Equal("GET /api/daten eins ", getResult.Content.ReadAsStringAsync().Result);
      Assert.Contains("ja", getResult.Headers.GetValues("X-Antwort"));

      var postData = new ApiRestCallData { RelativeAddress = "api/fehlt", HttpMethod = ApiRestCallHttpMethod.Post, HttpContent = new StringContent("inhalt") };
      ApiRestCallResultData postResult = caller.DoApiRestCall(postData);

      // A 404 still counts as CallDone. CallResult only reports whether the call was made, and the
      // HTTP failure shows in the status.
      Assert.Equal(ApiRestCallCallResult.CallDone, postResult.CallResult);
      Assert.False(postResult.IsSuccessStatusCode);
      Assert.Equal(HttpStatusCode.NotFound, postResult.StatusCode);
      Assert.Equal("POST /api/fehlt  inhalt", postResult.Content.ReadAsStringAsync().Result);
      Assert.Contains("Information: ApiRestCaller.DoApiRestCall Post ausgeführt, Ergebnis erhalten.", File.ReadAllText(logFile));
      File.Delete(logFile);
    }

    [Fact]
    public void FalscheMethodeKeineDatenUndServerNichtErreichbar()
    {
      string logFile = Path.GetTempFileName();
      var caller = new ApiRestCaller(m_baseUrl, false) { LogFilePath = logFile };

      // A Delete is refused before any request as a wrong method, and null data gives ErrorNoData.
      // The Delete error is written to the log.
      Assert.Equal(ApiRestCallCallResult.ErrorWrongCallMethod, caller.DoApiRestCall(new ApiRestCallData { RelativeAddress = "x", HttpMethod = ApiRestCallHttpMethod.Delete }).CallResult);
      Assert.Equal(ApiRestCallCallResult.ErrorNoData, caller.DoApiRestCall(null).CallResult);
      Assert.Contains("Error: ApiRestCaller.DoApiRestCall Fehler: Falsche Http-Methode: Delete", File.ReadAllText(logFile));

      // Closing the listener now makes the next request fail, which is reported as
      // ErrorHttpRequest.
      m_listener.Close();
      ApiRestCallResultData result = caller.DoApiRestCall(new ApiRestCallData { RelativeAddress = "x", HttpMethod = ApiRestCallHttpMethod.Get });
      Assert.Equal(ApiRestCallCallResult.ErrorHttpRequest, result.CallResult);
      File.Delete(logFile);
    }
  }
}
