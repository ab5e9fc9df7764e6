/*
 * Describes one REST request: a relative address, optional headers, an HTTP method and body
 * content. Headers start out null, and AddHeader creates the header set on its first call, then
 * appends each key and value as a single-value entry.
 */
namespace DRARODOR.WebCommunication.Data
{
  public class ApiRestCallData
  {
    private string m_relativeAddress;
    private ApiRestCallHeaders m_headers = null;
    private ApiRestCallHttpMethod m_httpMethod = ApiRestCallHttpMethod.Unknown;
    private System.Net.Http.HttpContent m_httpContent = null;

    public string RelativeAddress { get => m_relativeAddress; set => m_relativeAddress = value; }
    public ApiRestCallHeaders Headers { get => m_headers; set => m_headers = value; }
    public ApiRestCallHttpMethod HttpMethod { get => m_httpMethod; set => m_httpMethod = value; }
    public System.Net.Http.HttpContent HttpContent { get => m_httpContent; set => m_httpContent = value; }


    public void AddHeader(string key, string value)
    {
      // Because the set is created only here, Headers stays null until a header is added or
      // assigned, so callers reading it must handle null.
      if (m_headers == null)
      {
        m_headers = new ApiRestCallHeaders();
      }
      m_headers.AddHeader(key, value);
    }
  }
}
