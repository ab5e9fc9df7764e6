/*
 * Carries what came back from a REST call: success flag, status code, reason phrase, response
 * headers, body content, transfer time and an outcome code. Until set, the fields describe no
 * response: not successful, status 500, empty reason phrase, DateTime.MinValue as the date, and
 * Unknown as the call result.
 */
using System;
using System.Net;
using System.Net.Http.Headers;

namespace DRARODOR.WebCommunication.Data
{
  public class ApiRestCallResultData
  {
    private bool m_isSuccessStatusCode = false;
    private HttpResponseHeaders m_headers = null;
    private System.Net.Http.HttpContent m_content = null;
    private DateTime m_transferDate = DateTime.MinValue;
    /// <summary>
    /// An unfilled result therefore reports InternalServerError, matching the false
    /// IsSuccessStatusCode default.
    /// </summary>
    private HttpStatusCode m_statusCode = HttpStatusCode.InternalServerError;
    private string m_reasonPhrase = "";
    private ApiRestCallCallResult m_callResult = ApiRestCallCallResult.Unknown;

    public DateTime TransferDate { get => m_transferDate; set => m_transferDate = value; }
    public HttpStatusCode StatusCode { get => m_statusCode; set => m_statusCode = value; }
    public bool IsSuccessStatusCode { get => m_isSuccessStatusCode; set => m_isSuccessStatusCode = value; }
    public HttpResponseHeaders Headers { get => m_headers; set => m_headers = value; }
    public System.Net.Http.HttpContent Content { get => m_content; set => m_content = value; }
    public string ReasonPhrase { get => m_reasonPhrase; set => m_reasonPhrase = value; }
    public ApiRestCallCallResult CallResult { get => m_callResult; set => m_callResult = value; }
  }
}
