/*
 * Pairs a diagnostic text with a severity category; the diagnostic handlers below print only its
 * Message.
 */
namespace PLCSketch
{
  public struct DiagnosticMessage
  {
    public string Message;
    public enum Categories
    {
      NONE = 0,
      ALARM = 1,
      WARNING = 2,
      MESSAGE = 3
    }
    public Categories Category;
    public DiagnosticMessage(string message, Categories cat)
    {
      Message = message;
      Category = cat;
    }
  }
}
