/*
 * HTTP verbs a request can use; Unknown is the zero default.
 */
namespace DRARODOR.WebCommunication.Data
{
  public enum ApiRestCallHttpMethod
  {
    Unknown = 0,
    Get = 1,
    Put = 2,
    Post = 3,
    Delete = 4,
    Head = 5,
    Options = 6,
    Trace = 7
  }

}
