/*
 * Implements ILogger with a Log method whose body is empty, so entries are not recorded.
 */
namespace Telerik.WinForms.Documents.PerformanceTools
{
    public class DebugLogger : ILogger  
    {
        private static readonly object lockObject = new object();

        public void Log(string logEntry)
        {
        }
    }
}
