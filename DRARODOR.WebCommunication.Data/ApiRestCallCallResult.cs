/*
 * Outcome codes for a REST call: 10 marks completion, values from 50 upward mark errors.
 */
namespace DRARODOR.WebCommunication.Data
{
  public enum ApiRestCallCallResult
  {
    Unknown = 0,
    CallDone = 10,
    Error = 50,
    ErrorNoData = 51,
    ErrorWrongCallMethod = 52,
    ErrorNoResult = 55,
    ErrorInvalidOperation = 56,
    ErrorHttpRequest = 57
  }
}
