/*
 * Holds request headers in two lists: one pairs a key with a single value, the other pairs a key
 * with a sequence of values. AddHeader fills only the single-value list and creates it on first
 * use.
 */
using System.Collections.Generic;

namespace DRARODOR.WebCommunication.Data
{
  public class ApiRestCallHeaders
  {
    private List<KeyValuePair<string, string>> m_headersSingleValue;
    private List<KeyValuePair<string, IEnumerable<string>>> m_headersValueLists = null;

    public List<KeyValuePair<string, string>> HeadersSingleValue { get => m_headersSingleValue; set => m_headersSingleValue = value; }
    public List<KeyValuePair<string, IEnumerable<string>>> HeadersValueLists { get => m_headersValueLists; set => m_headersValueLists = value; }

    internal void AddHeader(string key, string value)
    {
      if (m_headersSingleValue == null)
      {
        m_headersSingleValue = new List<KeyValuePair<string, string>>();
      }
      // Add appends without a duplicate check, so adding the same key twice yields two entries.
      m_headersSingleValue.Add(new KeyValuePair<string, string>(key, value));
    }
  }


}
